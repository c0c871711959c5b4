' Plays sounds through two functions of coredll.dll, the Windows CE core library: MessageBeep for
' the system sound tied to a message-box icon, and PlaySound for a WAV file. PlayFileWAV does
' nothing for a missing file, returns at once because of SND_ASYNC, and ignores any exception from
' the call.
Imports System
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Sound
    ''' <summary>
    ''' Of these flags, only SND_ASYNC and SND_FILENAME are passed.
    ''' </summary>
    Private Enum PlaySoundFlags
        SND_SYNC = &H0
        SND_ASYNC = &H1
        SND_NODEFAULT = &H2
        SND_MEMORY = &H4
        SND_LOOP = &H8
        SND_NOSTOP = &H10
        SND_NOWAIT = &H2000
        SND_ALIAS = &H10000
        SND_ALIAS_ID = &H110000
        SND_FILENAME = &H20000
        SND_RESOURCE = &H40004
    End Enum

    <DllImport("coredll.dll")> _
    Private Shared Function MessageBeep(ByVal wType As MessageBoxIcon) As Boolean
    End Function

    ''' <summary>
    ''' The exclamation sound is the default.
    ''' </summary>
    Public Shared Function Beep() As Boolean
        Return MessageBeep(MessageBoxIcon.Exclamation)
    End Function

    Public Shared Function Beep(ByVal Type As MessageBoxIcon) As Boolean
        Return MessageBeep(Type)
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Function PlaySound(ByVal szSound As String, ByVal hModule As IntPtr, ByVal flags As PlaySoundFlags) As Integer
    End Function


    Public Shared Sub PlayFileWAV(ByVal FileName As String)
        If File.Exists(FileName) Then
            Try
                PlaySound(FileName, IntPtr.Zero, PlaySoundFlags.SND_ASYNC Or PlaySoundFlags.SND_FILENAME)
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
