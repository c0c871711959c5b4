' Runs a license activation dialog on a Windows Mobile device. The user enters an activation code,
' which is normalized and checked for 32 hex digits. The code is then joined with the app key and
' the device's hex-encoded ID into a request, which is sent by SMS to a number read from
' PhoneNumber.txt or saved as a .license file. A returned .activation file is verified and
' decrypted, and its result is compared with the code stored under the registry value
' SerialNumber5; on a match the file's text is stored and demo mode ends. SerialNumber5 is shared
' state: it is loaded on open, written on request and on close, and read back when validating.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Threading
Imports System.Text.RegularExpressions

Public Class frmLicense

    ''' <summary>
    ''' Destination number for the SMS request, holding the whole content of PhoneNumber.txt as read
    ''' at load.
    ''' </summary>
    Private sPhoneNumber As String

    Private Sub frmLicense_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Saves the typed code whenever the form closes, unless it is blank or only whitespace, so
        ' it survives a cancel and is the value later read back by mnuMenuReadLicenseFile_Click;
        ' the saved text is the original, not the trimmed one.
        If Me.txtSerialNumber.Text.Trim.Length > 0 Then Main.AppRegistryKey.SetValue("SerialNumber5", Me.txtSerialNumber.Text)
    End Sub

    '-- inserisce le traduzioni nei controlli
    Private Sub SetLanguage()
        ' Called at load and again after a language change in mnuMenuLanguage_Click, so every
        ' caption here is simply overwritten; each call passes a text id and an Italian default
        ' text.
        Me.Text = Language.LRS(94, "Licenza di utilizzo")
        lblMain.Text = Language.LRS(95, "Il programma risulta ancora sprovvisto di licenza di utilizzo.%CPer attivare la procedura di richiesta licenza inserire il codice di attivazione nella casella sottostante e premere 'Invia richiesta'.%CE' sufficiente attivare questa procedura una sola volta, quindi attendere la successiva conferma.")
        lblSerialNumber.Text = Language.LRS(96, "Codice di attivazione fornito dal venditore.")
        btnInviaSMS.Text = Language.LRS(97, "Invia SMS di Richiesta Attivazione")
        'menu
        Me.mnuCancel.Text = Language.LRS(105, "Annulla") 'Cancel
        Me.mnuMenu.Text = Language.LRS(62, "Menu") 'Menu
        Me.mnuMenuCut.Text = Language.LRS(63, "Taglia") 'Cut
        Me.mnuMenuCopy.Text = Language.LRS(64, "Copia") 'Copy
        Me.mnuMenuPaste.Text = Language.LRS(65, "Incolla") 'Paste
        Me.mnuMenuCreateLicenseFile.Text = Language.LRS(98, "Genera file Richiesta Attivazione")
        Me.mnuMenuReadLicenseFile.Text = Language.LRS(99, "Elabora file di Attivazione")
        Me.mnuMenuDemoMode.Text = Language.LRS(100, "Avvia in modalità Demo")
    End Sub


    Private Sub frmLicense_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sConfigFile As String

        Me.SetLanguage()
        ' Prefills the code from the registry; when the value is missing, the String.Empty default
        ' leaves the box empty.
        Me.txtSerialNumber.Text = Convert.ToString(Main.AppRegistryKey.GetValue("SerialNumber5", String.Empty))

        ' The phone number file lives in the application folder; if it cannot be read, the form
        ' warns and closes, so no request can be made without it.
        sConfigFile = Path.Combine(Utility.ApplicationPath, "PhoneNumber.txt")
        Try
            Dim mySR As StreamReader = New StreamReader(sConfigFile, Encoding.UTF8)
            Me.sPhoneNumber = mySR.ReadToEnd()
            mySR.Close()
            mySR = Nothing
        Catch ex As Exception
            MessageBox.Show(Language.LRS(34, "Impossibile accedere al file %1", sConfigFile), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Me.Close()
        End Try
    End Sub

    Private Sub mnuMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenu.Popup

        Dim txtCurrent As TextBox = Nothing
        If Me.txtSerialNumber.Focused Then txtCurrent = Me.txtSerialNumber

        ' Cut and copy need a selection in the code box, and paste needs text on the clipboard;
        ' all three stay disabled while the code box lacks focus.
        Me.mnuMenuCut.Enabled = (Not txtCurrent Is Nothing AndAlso txtCurrent.SelectionLength > 0)
        Me.mnuMenuCopy.Enabled = (Not txtCurrent Is Nothing AndAlso txtCurrent.SelectionLength > 0)
        Me.mnuMenuPaste.Enabled = (Not txtCurrent Is Nothing AndAlso Clipboard.ContainsText())
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub mnuMenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuCut.Click
        Dim txtCurrent As TextBox = Nothing
        If Me.txtSerialNumber.Focused Then txtCurrent = Me.txtSerialNumber
        If Not txtCurrent Is Nothing Then
            Clipboard.SetDataObject(txtCurrent.SelectedText)
            ' The selection is copied before it is cleared, and it is cleared only when the box is
            ' editable, so on a read-only box cut acts as copy.
            If Not txtCurrent.ReadOnly AndAlso txtCurrent.Enabled Then txtCurrent.SelectedText = String.Empty
        End If
    End Sub

    Private Sub mnuMenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuCopy.Click
        Dim txtCurrent As TextBox = Nothing
        If Me.txtSerialNumber.Focused Then txtCurrent = Me.txtSerialNumber
        If Not txtCurrent Is Nothing Then Clipboard.SetDataObject(txtCurrent.SelectedText)
    End Sub

    Private Sub mnuMenuPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuPaste.Click
        Dim txtCurrent As TextBox = Nothing
        If Me.txtSerialNumber.Focused Then txtCurrent = Me.txtSerialNumber
        If Not txtCurrent Is Nothing Then
            ' Assigning SelectedText replaces the selection, or inserts at the caret when nothing
            ' is selected.
            If Not txtCurrent.ReadOnly AndAlso txtCurrent.Enabled Then txtCurrent.SelectedText = Clipboard.GetText()
        End If
    End Sub

    Private Sub RichiestaAttivazione(ByVal SendSMS As Boolean)
        Dim sMsg As String
        ' Example: "ab12-cd34 ef56…" becomes "AB12CD34EF56…", with case raised and dashes and
        ' spaces removed.
        Dim sLicenseKey As String = Me.txtSerialNumber.Text.ToUpper.Replace("-", String.Empty).Replace(" ", String.Empty)

        ' The pattern is not anchored, so any text containing a run of 32 hex digits passes the
        ' check.
        Dim r As Regex = New Regex("[a-fA-F0-9]{32}")
        If Not r.IsMatch(sLicenseKey) Then
            MessageBox.Show(Language.LRS(35, "Inserire un codice di attivazione valido !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        ' The request reads "LICENSE <AppKey> <device hex> <code>", with single spaces between the
        ' parts.
        sMsg = "LICENSE " & Config.AppKey & " "
        Dim DeviceID() As Byte = ConvalidaLicenza.GetDeviceID
        Dim sDeviceID As String = String.Empty

        ' Each byte becomes two uppercase hex digits, so {0x0A, 0xFF} gives "0AFF"; the same
        ' encoding is used when reading activation files, so the default file names match.
        For i As Integer = 0 To DeviceID.Length - 1
            sDeviceID &= DeviceID(i).ToString("X2")
        Next
        sMsg = sMsg & sDeviceID & " " & sLicenseKey

        ' The raw typed code is saved before sending, so it is available for later validation even
        ' if the send fails.
        Main.AppRegistryKey.SetValue("SerialNumber5", Me.txtSerialNumber.Text)
        Try
            If SendSMS Then

                ' A send failure falls to the outer Catch, which shows the error and leaves the
                ' form open with demo mode unchanged.
                Dim SMS As New Microsoft.WindowsMobile.PocketOutlook.SmsMessage(Me.sPhoneNumber, sMsg)
                SMS.Send()

            Else

                Dim sSF As New SaveFileDialog
                ' The default name is AppKey_devicehex.license, which pairs with the .activation
                ' name proposed when reading the reply.
                sSF.FileName = Config.AppKey & "_" & sDeviceID & ".license"
                sSF.Filter = Language.LRS(36, "File richiesta attivazione") & "|*.license"
                If sSF.ShowDialog() = DialogResult.OK Then
                    Dim fs As FileStream
                    Dim DataByte() As Byte

                    Try
                        'apre il file in scrittura
                        fs = New FileStream(sSF.FileName, FileMode.Create)
                        'converte la stringa in array di bytes
                        DataByte = Encoding.ASCII.GetBytes(sMsg)
                        'scrive il Byte Array nel file
                        fs.Write(DataByte, 0, DataByte.Length)
                        fs.Flush()
                        fs.Close()
                        fs = Nothing
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        ' A write error exits before the confirmation, so demo mode is not set.
                        Exit Sub
                    End Try

                    sSF.Dispose()
                Else
                    sSF.Dispose()
                    ' Cancelling the save dialog returns with nothing sent and no state changed.
                    Exit Sub
                End If

                sSF = Nothing

            End If

            ' Reached only after the SMS is sent or the file is written; a confirmation shows with
            ' a 3000 timeout, then demo mode is set and the form closes with OK.
            Dim frmInfo As New frmMessageBox
            With frmInfo
                .TimeOut = 3000
                .Title = Config.AppName
                .Message = Language.LRS(37, "Richiesta correttamente inviata.%CIl programma verrà adesso eseguito in modalità Demo.")
                .ShowDialog()
                .Dispose()
            End With
            frmInfo = Nothing
            Main.DemoMode = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch excp As Exception
            MessageBox.Show(excp.Message, Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub btnInviaSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInviaSMS.Click

        Me.RichiestaAttivazione(True)

    End Sub

    Private Sub mnuMenuCreateLicenseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuCreateLicenseFile.Click
        Me.RichiestaAttivazione(False)
    End Sub

    Private Sub mnuMenuReadLicenseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuReadLicenseFile.Click
        Dim DeviceID() As Byte = ConvalidaLicenza.GetDeviceID
        Dim sDeviceID As String = String.Empty

        For i As Integer = 0 To DeviceID.Length - 1
            sDeviceID &= DeviceID(i).ToString("X2")
        Next
        ' Uses the code saved in the registry, not the text box, so it must have been stored by an
        ' earlier request or by closing the form; dashes and spaces are stripped but case is kept,
        ' since the later comparison ignores case.
        Dim sLicenseKey As String = Convert.ToString(Main.AppRegistryKey.GetValue("SerialNumber5", String.Empty)).Replace("-", String.Empty).Replace(" ", String.Empty)

        Dim sOF As New OpenFileDialog()
        sOF.FileName = Config.AppKey & "_" & sDeviceID & ".activation"
        sOF.Filter = Language.LRS(38, "File attivazione") & "|*.activation"
        If sOF.ShowDialog() = DialogResult.OK Then
            Dim fs As FileStream
            Dim DataByte() As Byte
            Dim sData As String

            Try
                fs = New FileStream(sOF.FileName, FileMode.Open)

                ' The buffer is sized to the whole file length and filled by a single Read, and
                ' the bytes are decoded as ASCII.
                ReDim DataByte(Convert.ToInt32(fs.Length) - 1)
                fs.Read(DataByte, 0, DataByte.Length)

                sData = Encoding.ASCII.GetString(DataByte, 0, DataByte.Length)
                fs.Close()
                fs = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message, Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End Try

            Dim bCorrect As Boolean
            Dim sResult As String
            Try
                ' VerifyAndDecrypt takes the file text and two embedded key resources, reports
                ' validity through bCorrect and returns the decrypted text; any exception is
                ' treated as an invalid file.
                sResult = GestioneLicenza.VerifyAndDecrypt(sData, My.Resources.ServerPublicLicense, My.Resources.ClientPrivateLicense, bCorrect)
            Catch ex As Exception
                bCorrect = False
                sResult = Nothing
            End Try

            If bCorrect Then
                ' A case-insensitive match with the stored code stores the entire activation file
                ' text under License_Key5 and turns demo mode off.
                If String.Compare(sLicenseKey, sResult, True) = 0 Then
                    Main.AppRegistryKey.SetValue("License_Key5", sData)
                    MessageBox.Show(Language.LRS(121, "Validazione licenza correttamente conclusa !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Main.DemoMode = False
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    MessageBox.Show(Language.LRS(40, "Impossibile validare la licenza !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
            Else
                MessageBox.Show("Impossibile validare la licenza !", Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        End If

        sOF.Dispose()
        sOF = Nothing

    End Sub

    Private Sub mnuMenuDemoMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuDemoMode.Click
        ' Skips activation entirely; the caller gets OK with demo mode on, the same outcome as a
        ' successful request.
        Main.DemoMode = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ' riconfigura la lingua
    Private Sub mnuMenuLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuLanguage.Click
        ' The language dialog is owned by this form, and the captions are reapplied only when it
        ' returns OK.
        Dim myLanguage As New frmLanguage
        myLanguage.Owner = Me
        If myLanguage.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.SetLanguage()
        End If
        myLanguage.Dispose()
        myLanguage = Nothing
    End Sub
End Class
