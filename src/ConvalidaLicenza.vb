Imports System.Runtime.InteropServices
Public Class ConvalidaLicenza

    ''' <summary>
    ''' Returns True when the stored key verifies and decrypts to the stored serial number;
    ''' otherwise the license dialog decides the result.
    ''' </summary>
    Public Shared Function Verifica() As Boolean

        ' Missing registry values default to an empty string, so an absent key skips straight to
        ' the dialog.
        Dim licenseKey As String = Convert.ToString(AppRegistryKey.GetValue("License_Key5", String.Empty))
        Dim SerialNumber As String = Convert.ToString(AppRegistryKey.GetValue("SerialNumber5", String.Empty))

        If Utility.IsFullValue(licenseKey) Then

            ' Dashes are stripped so a serial such as "AB-12-CD" compares as "AB12CD" against the
            ' decrypted text.
            SerialNumber = SerialNumber.Replace("-", "")

            Dim Verified As Boolean
            Dim decryptedMessage As String
            Try
                ' Any exception counts as an unverified key, so control falls through to the
                ' dialog.
                decryptedMessage = GestioneLicenza.VerifyAndDecrypt(licenseKey, My.Resources.ServerPublicLicense, _
                                                                    My.Resources.ClientPrivateLicense, Verified)
            Catch ex As Exception
                Verified = False
                decryptedMessage = Nothing
            End Try

            ' Both the verification flag and a case-insensitive match with the serial are
            ' required.
            If Verified AndAlso String.Compare(SerialNumber, decryptedMessage, True) = 0 Then
                Return True
            End If
        End If

        ' The form is disposed on both the OK and non-OK paths.
        Dim frm As New frmLicense
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            frm.Dispose()
            Return True
        End If
        frm.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Platform invoke into coredll.dll, which the device ID code below calls with a 20-byte output
    ''' buffer.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Private Shared Function GetDeviceUniqueID _
     (ByVal appdata() As Byte, _
      ByVal cbApplicationData As Int32, _
      ByVal dwDeviceIDVersion As Int32, _
      ByVal deviceIDOutput() As Byte, _
      ByRef pcbDeviceIDOutput As Int32) As Int32

    End Function

    ' Return a hashed, hardware-dependent device ID. 
    Public Shared Function GetDeviceID() As Byte()
        ' Application data is arbitrary. Use the 
        ' assembly name. 
        Dim appdata As Byte() = System.Text.Encoding.ASCII.GetBytes("LiveTrack.SMS")

        ' The output is a 20-byte SHA-1 hashed value. 
        Dim deviceIDOutput As Byte() = New Byte(19) {}
        ' Get the ID. 
        GetDeviceUniqueID( _
            appdata, appdata.Length, 1, _
            deviceIDOutput, deviceIDOutput.Length)

        Return deviceIDOutput
    End Function
End Class
