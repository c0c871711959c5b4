Imports System.Text.RegularExpressions

''' <summary>
''' Product constants, data folder and the tracker message patterns.
''' </summary>
Public Class Config

    Public Const AppName As String = "LiveTrackSMS"

    ' Codice prodotto inviato con la richiesta di licenza
    Public Const AppKey As String = "LTSMS5"

    ''' <summary>
    ''' Main.DataFolder combined with AppName, created when missing.
    ''' </summary>
    Public Shared Function GetApplicationDataFolder() As String
        Dim sFolder As String = System.IO.Path.Combine(Main.DataFolder, AppName)
        If Not System.IO.Directory.Exists(sFolder) Then System.IO.Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>
    ''' Index of the first generic pattern in GetSMSProtocols: the ones before it are trackers' own
    ''' forms.
    ''' </summary>
    Public Const FirstGenericIndex As Integer = 2

    Public Shared Function GetSMSProtocols() As List(Of Regex)
        Dim aList As New List(Of Regex)
        Const OPTIONS As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Compiled

        'lat: 45.464211 long: 9.191383 speed: 036.0 15/12/26 10:20 bat:F signal:F imei:...
        aList.Add(New Regex("lat:\s*(?<latitude>-?\d+(\.\d+)?)\s*long?:\s*(?<longitude>-?\d+(\.\d+)?)\s*speed:\s*(?<speedkm>\d+(\.\d+)?)\s*(?<day>\d{1,2})/(?<month>\d{1,2})/(?<year>\d{2,4})\s+(?<hour>\d{1,2}):(?<minute>\d{2})", OPTIONS))
        '$GPRMC,102030.000,A,4527.8526,N,00911.4830,E,19.4,90.0,151226,,,A*63
        aList.Add(New Regex("\$GPRMC,(?<hour>\d{2})(?<minute>\d{2})(?<second>\d{2})(\.\d*)?,((?<fix>A)|(?<nofix>V)),(?<latitudeNMEA>\d{4}\.\d+),(?<lat_NS>[NS]),(?<longitudeNMEA>\d{5}\.\d+),(?<long_EW>[EW]),(?<speed>\d+(\.\d+)?)?,(?<bearing>\d+(\.\d+)?)?,(?<day>\d{2})(?<month>\d{2})(?<year>\d{2})", RegexOptions.Compiled))
        'Generici: http://maps.google.com/maps?q=45.464211,9.191383
        aList.Add(New Regex("maps\?q=(?<latitude>-?\d+(\.\d+)?),\s*(?<longitude>-?\d+(\.\d+)?)", OPTIONS))

        Return aList
    End Function

End Class
