' Stand-in for VirtualCOMPort, the wrapper of the Windows Mobile virtual COM port driver
' (VirtualComPort.dll) that VirtualPort creates. It loads no driver: a port is there when its
' device, the name without its colon, exists in the working folder (the README's start makes
' COM1 as one end of a socat pty pair).
Public Class VirtualCOMPort
    Implements IDisposable

    Private sPortName As String = "Unknown"
    Private blnDriverLoaded As Boolean

    ''' <summary>
    ''' Takes the first of COM1: to COM9: that exists.
    ''' </summary>
    Public Sub New(ByVal RootKey As Microsoft.Win32.RegistryKey, ByVal DriverDll As String, ByVal FriendlyName As String)
        For n As Integer = 1 To 9
            If PortExists("COM" & n.ToString & ":") Then Exit For
        Next
    End Sub

    Public Sub New(ByVal RootKey As Microsoft.Win32.RegistryKey, ByVal DriverDll As String, ByVal FriendlyName As String, ByVal PortName As String)
        PortExists(PortName)
    End Sub

    Private Function PortExists(ByVal PortName As String) As Boolean
        blnDriverLoaded = System.IO.File.Exists(PortName.Replace(":", ""))
        If blnDriverLoaded Then sPortName = PortName
        Return blnDriverLoaded
    End Function

    Public ReadOnly Property DriverLoaded() As Boolean
        Get
            Return blnDriverLoaded
        End Get
    End Property

    Public ReadOnly Property PortName() As String
        Get
            Return sPortName
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
