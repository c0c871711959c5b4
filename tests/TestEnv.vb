''' <summary>
''' Every test runs in demo mode on a registry key and a data folder of its own, made once per run.
''' </summary>
Public Module TestEnv

    Private blnReady As Boolean

    Public Sub Init()
        If blnReady Then Return
        blnReady = True
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "LocalizzatoreGPS.Tests." & Guid.NewGuid.ToString("N"))
        Environment.SetEnvironmentVariable("SMS_FOLDER", Path.Combine(sFolder, "sms"))
        Main.AppRegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\LocalizzatoreGPS.Tests\" & Path.GetFileName(sFolder))
        Main.AppRegistryKey.SetValue("GMT_Correction", 2)
        Main.AppRegistryKey.SetValue("CurrentSostaMinTime", 1)
        Main.DataFolder = sFolder
        Main.DemoMode = True
        Main.SostaMaxDistance = 0.1
        Main.SostaMaxSpeed = 3
        Main.SostaMinTime = New TimeSpan() {New TimeSpan(0, 5, 0), New TimeSpan(0, 15, 0), New TimeSpan(0, 30, 0)}
        Main.tsNewTrackMinTime = New TimeSpan(1, 0, 0)
        Main.Google_TrackIconRef = "icon{0}_{1}.png"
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

End Module
