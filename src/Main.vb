' Holds the program's shared settings and starts the user interface. Main opens a per-user
' registry key, fills the map-track and stop-detection defaults in code, then runs frmMain on the
' calling thread until that form closes. Each remaining property keeps a private field that is
' loaded from the same registry key on its first read, and it writes back only when a set changes
' the value. AppRegistryKey must therefore be assigned by Main before any of these properties is
' touched. The shared object fields such as oVirtualPort and oSMS2GPS are not set in this class.
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class Main                                                           'CODICE CONDIVISO CLIENT/SERVER

    ''' <summary>
    ''' Every property below reads or writes through this key, so touching one before Main assigns
    ''' it fails on a null reference.
    ''' </summary>
    Public Shared AppRegistryKey As RegistryKey
    Public Shared oVirtualPort As VirtualPort
    Public Shared oSMS2GPS As SMS2GPS
    Public Shared DemoMode As Boolean
    Public Shared rulename As String
    Public Shared aMRContacts As MRContacts
    Public Shared aSMSTasks As SMSTasks

    'Percorso delle RouteIcon nei Tracking Points
    Public Shared Google_TrackIcon_Start As Integer
    Public Shared Google_TrackIcon_Default As Integer
    Public Shared Google_TrackIcon_Stop As Integer
    Public Shared Google_TrackIcon_End As Integer

    'Caratteristiche del Colore della Polilinea (tracciato fra due posizioni)
    Public Shared Google_TrackWidth As Integer
    Public Shared Google_TrackColor As Color
    Public Shared Google_TrackIconRef As String

    Public Shared SostaMaxDistance As Single
    Public Shared SostaMaxSpeed As Single
    Public Shared SostaMinTime() As TimeSpan
    Public Shared tsNewTrackMinTime As TimeSpan

    ''' <summary>
    ''' Avvio del programma: apre la chiave del registro, imposta i valori condivisi e avvia la
    ''' form principale, che carica lingua, licenza, porta, SMS, contatti e operazioni pianificate.
    ''' </summary>
    Public Shared Sub Main()
        ' CreateSubKey opens the key if it already exists, so stored settings carry over between
        ' runs, and it returns the key writable, which the setters need.
        AppRegistryKey = Registry.CurrentUser.CreateSubKey("Software\" & Config.AppName)

        Google_TrackIcon_Start = 64 + 9
        Google_TrackIcon_Default = 128 + 56
        Google_TrackIcon_Stop = 64 + 7
        Google_TrackIcon_End = 64 + 8
        Google_TrackWidth = 4
        Google_TrackColor = Color.Blue
        Google_TrackIconRef = "http://maps.google.com/mapfiles/kml/pal{0}/icon{1}.png"

        SostaMaxDistance = 0.1
        SostaMaxSpeed = 3
        ' Three fixed choices with indexes 0 to 2: 5, 15 and 30 minutes.
        SostaMinTime = New TimeSpan() {New TimeSpan(0, 5, 0), New TimeSpan(0, 15, 0), New TimeSpan(0, 30, 0)}
        tsNewTrackMinTime = New TimeSpan(1, 0, 0)

        ' Application.Run blocks until frmMain closes, so nothing placed after it runs before
        ' shutdown.
        Application.Run(New frmMain)
    End Sub

#Region " SMS "

    ''' <summary>
    ''' -1 marks "not read yet". Because the getter treats any negative value this way, setting a
    ''' negative value makes the next read go back to the registry, which defaults to 0.
    ''' </summary>
    Private Shared nCurrentSostaMinTime As Integer = -1

    Public Shared Property CurrentSostaMinTime() As Integer
        Get
            If nCurrentSostaMinTime < 0 Then
                'Eseguito una sola volta, alla prima richiesta
                nCurrentSostaMinTime = Convert.ToInt32(AppRegistryKey.GetValue("CurrentSostaMinTime", 0))
            End If
            Return nCurrentSostaMinTime
        End Get
        Set(ByVal value As Integer)
            ' The registry is written only on a real change; setting the current value again costs
            ' nothing.
            If nCurrentSostaMinTime <> value Then
                nCurrentSostaMinTime = value
                AppRegistryKey.SetValue("CurrentSostaMinTime", nCurrentSostaMinTime)
            End If
        End Set
    End Property

    Private Shared nStartPosition As enumSMSStart
    Public Enum enumSMSStart
        Undefined = 0
        AsStart = 1
        AsPosition = 2
    End Enum
    Public Shared Property StartPosition() As enumSMSStart
        Get
            ' Undefined (0) also serves as the "not loaded" marker. If the registry holds 0, or
            ' Undefined is assigned, every read goes back to the registry, and AsStart is used
            ' only when the value is missing.
            If nStartPosition = enumSMSStart.Undefined Then
                'Eseguito una sola volta, alla prima richiesta
                nStartPosition = Convert.ToInt32(AppRegistryKey.GetValue("StartPosition", enumSMSStart.AsStart))
            End If
            Return nStartPosition
        End Get
        Set(ByVal value As enumSMSStart)
            If nStartPosition <> value Then
                nStartPosition = value
                ' The "d" format writes the numeric value as a string, so AsPosition is stored as
                ' "2". Convert.ToInt32 in the getter reads it back whether the stored value is a
                ' string or a number.
                AppRegistryKey.SetValue("StartPosition", nStartPosition.ToString("d"))
            End If
        End Set
    End Property

    Private Shared nOverSpeedAlarm As enumSMSAlarm
    Public Enum enumSMSAlarm
        Undefined = 0
        AsAlarm = 1
        AsPosition = 2
    End Enum
    Public Shared Property OverSpeedAlarm() As enumSMSAlarm
        Get
            If nOverSpeedAlarm = enumSMSAlarm.Undefined Then
                'Eseguito una sola volta, alla prima richiesta
                nOverSpeedAlarm = Convert.ToInt32(AppRegistryKey.GetValue("OverSpeedAlarm", enumSMSAlarm.AsAlarm))
            End If
            Return nOverSpeedAlarm
        End Get
        Set(ByVal value As enumSMSAlarm)
            If nOverSpeedAlarm <> value Then
                nOverSpeedAlarm = value
                AppRegistryKey.SetValue("OverSpeedAlarm", nOverSpeedAlarm.ToString("d"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same enumSMSAlarm and the same Undefined-as-unloaded rule as OverSpeedAlarm, but
    ''' keeps its own registry value.
    ''' </summary>
    Private Shared nGeoFenceAlarm As enumSMSAlarm
    Public Shared Property GeoFenceAlarm() As enumSMSAlarm
        Get
            If nGeoFenceAlarm = enumSMSAlarm.Undefined Then
                'Eseguito una sola volta, alla prima richiesta
                nGeoFenceAlarm = Convert.ToInt32(AppRegistryKey.GetValue("GeoFenceAlarm", enumSMSAlarm.AsAlarm))
            End If
            Return nGeoFenceAlarm
        End Get
        Set(ByVal value As enumSMSAlarm)
            If nGeoFenceAlarm <> value Then
                nGeoFenceAlarm = value
                AppRegistryKey.SetValue("GeoFenceAlarm", nGeoFenceAlarm.ToString("d"))
            End If
        End Set
    End Property

    Private Shared blnSaveSMSError As Boolean
    ''' <summary>
    ''' A separate first-read flag is needed because False is a valid stored value and cannot mark
    ''' "not loaded".
    ''' </summary>
    Private Shared blnSaveSMSErrorFirst As Boolean = True

    Public Shared Property SaveSMSError() As Boolean
        Get
            If blnSaveSMSErrorFirst Then
                blnSaveSMSErrorFirst = False
                'Eseguito una sola volta, alla prima richiesta
                blnSaveSMSError = Convert.ToInt32(AppRegistryKey.GetValue("SaveSMSError", 0)) <> 0
            End If
            Return blnSaveSMSError
        End Get
        Set(ByVal value As Boolean)
            If blnSaveSMSError <> value Then
                blnSaveSMSError = value
                ' Stored as the integer 1 or 0; the getter treats any non-zero value as True.
                If blnSaveSMSError Then
                    AppRegistryKey.SetValue("SaveSMSError", 1)
                Else
                    AppRegistryKey.SetValue("SaveSMSError", 0)
                End If
            End If
        End Set
    End Property



#End Region

    Private Shared sDataFolder As String
    Public Shared Property DataFolder() As String
        Get
            If sDataFolder Is Nothing Then
                ' When the registry has no value, the current user's ApplicationData folder is
                ' used.
                sDataFolder = Convert.ToString(AppRegistryKey.GetValue("DataFolder", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)))
            End If
            Return sDataFolder
        End Get
        Set(ByVal value As String)
            ' Comparing through the property rather than the field loads the stored folder first,
            ' so assigning the folder already saved writes nothing.
            If DataFolder <> value Then
                sDataFolder = value
                AppRegistryKey.SetValue("DataFolder", sDataFolder)
            End If
        End Set
    End Property

#Region " GMT "

    Private Shared nGMT_Correction As Integer
    ''' <summary>
    ''' Zero is a valid correction, so a flag rather than a marker value records the first read.
    ''' </summary>
    Private Shared blnSaveGMT_CorrectionFirst As Boolean = True

    Public Shared Property GMT_Correction() As Integer
        Get
            If blnSaveGMT_CorrectionFirst Then
                blnSaveGMT_CorrectionFirst = False
                'Eseguito una sola volta, alla prima richiesta
                nGMT_Correction = Convert.ToInt32(AppRegistryKey.GetValue("GMT_Correction", nGMT_Correction))
            End If
            Return nGMT_Correction
        End Get
        Set(ByVal value As Integer)
            If nGMT_Correction <> value Then
                nGMT_Correction = value
                AppRegistryKey.SetValue("GMT_Correction", nGMT_Correction)
            End If
        End Set
    End Property

#End Region

End Class
