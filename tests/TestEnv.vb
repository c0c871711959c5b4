Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test runs in demo mode on a registry key and a data folder of its own, made once per run,
''' with the virtual GPS port open on a socat pty pair (COM1 here, GPS1 read into NMEA()).
''' </summary>
Public Module TestEnv

    Private blnReady As Boolean
    Private oNMEA As New System.Text.StringBuilder

    Public Sub Init()
        If blnReady Then Return
        blnReady = True
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "LocalizzatoreGPS.Tests." & Guid.NewGuid.ToString("N"))
        Environment.SetEnvironmentVariable("SMS_FOLDER", Path.Combine(sFolder, "sms"))
        Main.AppRegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\LocalizzatoreGPS.Tests\" & Path.GetFileName(sFolder))
        Main.AppRegistryKey.SetValue("SaveSMSError", 1)
        Main.AppRegistryKey.SetValue("CurrentSostaMinTime", 1)
        Main.DataFolder = sFolder
        Main.DemoMode = True
        Main.SostaMaxDistance = 0.1
        Main.SostaMaxSpeed = 3
        Main.SostaMinTime = New TimeSpan() {New TimeSpan(0, 5, 0), New TimeSpan(0, 15, 0), New TimeSpan(0, 30, 0)}
        Main.tsNewTrackMinTime = New TimeSpan(1, 0, 0)
        Main.Google_TrackIconRef = "icon{0}_{1}.png"

        File.Delete("COM1")
        File.Delete("GPS1")
        Dim oSocat As Process = Process.Start("socat", "pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=GPS1")
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() oSocat.Kill()
        Do Until File.Exists("COM1") AndAlso File.Exists("GPS1")
            Threading.Thread.Sleep(50)
        Loop
        Dim oReader As New Threading.Thread(AddressOf ReadGPS1)
        oReader.IsBackground = True
        oReader.Start()
        Main.oVirtualPort = New VirtualPort()
        Main.oVirtualPort.Start()
    End Sub

    Private Sub ReadGPS1()
        Using oStream As New FileStream("GPS1", FileMode.Open, FileAccess.Read)
            Dim aBuffer(4095) As Byte
            Do
                Dim n As Integer = oStream.Read(aBuffer, 0, aBuffer.Length)
                SyncLock oNMEA
                    oNMEA.Append(Text.Encoding.ASCII.GetString(aBuffer, 0, n))
                End SyncLock
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' What GPS1 carries from now on, once it holds the text looked for (at most 15 s).
    ''' </summary>
    Public Function NMEAUntil(ByVal sText As String) As String
        Dim nStart As Integer
        SyncLock oNMEA
            nStart = oNMEA.Length
        End SyncLock
        For i As Integer = 1 To 150
            Threading.Thread.Sleep(100)
            SyncLock oNMEA
                Dim s As String = oNMEA.ToString(nStart, oNMEA.Length - nStart)
                If s.Contains(sText) Then Return s
            End SyncLock
        Next
        SyncLock oNMEA
            Return oNMEA.ToString(nStart, oNMEA.Length - nStart)
        End SyncLock
    End Function

    ''' <summary>
    ''' A receiver as frmMain makes it, with the demo counter back at zero.
    ''' </summary>
    Public Function Receiver() As SMS2GPS
        Main.AppRegistryKey.SetValue("width", 0)
        Return New SMS2GPS(Nothing)
    End Function

    ''' <summary>
    ''' Moves a message into the SMS stand-in's inbox, as a phone would receive it.
    ''' </summary>
    Public Sub Receive(ByVal sSender As String, ByVal sBody As String)
        Dim sRoot As String = Environment.GetEnvironmentVariable("SMS_FOLDER")
        Directory.CreateDirectory(Path.Combine(sRoot, "inbox"))
        Dim sTemp As String = Path.Combine(sRoot, Guid.NewGuid.ToString("N"))
        File.WriteAllText(sTemp, sSender & vbLf & sBody & vbLf)
        File.Move(sTemp, Path.Combine(sRoot, "inbox", DateTime.Now.Ticks.ToString & ".txt"))
    End Sub

    ''' <summary>
    ''' Files that the SMS stand-in's outbox holds now.
    ''' </summary>
    Public Function Outbox() As String()
        Dim sFolder As String = Path.Combine(Environment.GetEnvironmentVariable("SMS_FOLDER"), "outbox")
        If Not Directory.Exists(sFolder) Then Return New String() {}
        Dim aFiles() As String = Directory.GetFiles(sFolder)
        Array.Sort(aFiles)
        Return aFiles
    End Function

    ''' <summary>
    ''' Waits up to 5 s for a condition that another thread makes true.
    ''' </summary>
    Public Function WaitFor(ByVal oCondition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 50
            If oCondition() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return oCondition()
    End Function

End Module
