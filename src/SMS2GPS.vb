' Turns incoming SMS text from tracking devices into positions and alarm events. One SMSClient per
' contact raises SMSReceived; this class first runs AnalyzeSMS on the message and then passes the
' event on to its own subscribers. AnalyzeSMS tries the shared list of configured regex patterns
' in order and reads named groups for time, coordinates, speed, battery and status bits, then
' falls back to keyword patterns to classify the message. The result plays a sound, is appended to
' an in-memory log and saved through SMSLog, and a position is also forwarded to the virtual port.
' Messages starting with #KEY or #ERR drive license activation while in demo mode. Counters are
' persisted in the application registry key, and the text log is loaded in the constructor and
' written back only in Dispose.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.VisualBasic

''' <summary>
''' Owns the SMSClient instances it creates through Contacts, and disposes them in Dispose together
''' with saving the text log.
''' </summary>
Public Class SMS2GPS
    Implements IDisposable

    ''' <summary>
    ''' Full paths of the sounds played by AnalyzeSMS, one per recognised message type plus plain
    ''' message and invalid fix. They are filled once by the shared constructor from files next to
    ''' the application.
    ''' </summary>
    Private Shared WAV_FILE_MSG As String
    Private Shared WAV_FILE_POSITION As String
    Private Shared WAV_FILE_INVALID As String
    Private Shared WAV_FILE_START As String
    Private Shared WAV_FILE_STOP As String
    Private Shared WAV_FILE_SOS As String
    Private Shared WAV_FILE_LOWBATTERY As String
    Private Shared WAV_FILE_OVERSPEED As String
    Private Shared WAV_FILE_GEOFENCING As String
    Private Shared WAV_FILE_GEOFENCING_IN As String
    Private Shared WAV_FILE_GEOFENCING_OUT As String
    Private Shared WAV_FILE_SLEEPMODE As String
    Private Shared WAV_FILE_INPUT As String
    Private Shared WAV_FILE_FALLING As String

    ''' <summary>
    ''' Position patterns tried in order by AnalyzeSMS, where the first successful match wins. Being
    ''' Shared, the list and the runtime reordering AnalyzeSMS applies to it are common to every
    ''' instance.
    ''' </summary>
    Private Shared aRegEx As New List(Of Regex)

    '00SOS
    Private Shared rexSOS As Regex

    ''' <summary>
    ''' Keyword patterns used only as a fallback, after the configured patterns, when the message
    ''' type is still Undefined.
    ''' </summary>
    Private Shared rexSTART, rexSTOP As Regex

    '05LOW BATTERY
    Private Shared rexLOWBATTERY As Regex

    '06OVER SPEED
    Private Shared rexOVERSPEED As Regex

    '07GEOFENCING
    Private Shared rexGEOFENCING As Regex
    ''' <summary>
    ''' Checked after rexGEOFENCING, so a message that also contains a generic geofence word is
    ''' classified as GeoFencing, not as in or out.
    ''' </summary>
    Private Shared rexGEOFENCE_IN As Regex
    Private Shared rexGEOFENCE_OUT As Regex

    '08SLEEP MODE
    Private Shared rexSLEEPMODE As Regex

    '09INPUT, 10LONG INPUT
    Private Shared rexINPUT As Regex

    '11FALLING
    '12MANDOWN
    Private Shared rexFALLING As Regex

    '19TIMER
    Private Shared rexTIMER As Regex

    ''' <summary>
    ''' Classification of one message. Undefined means no rule fired yet; each rule in AnalyzeSMS
    ''' only sets a value while it is still Undefined, so the first rule that fires decides.
    ''' </summary>
    Private Enum enumSMSType
        Undefined
        Position
        Start
        [Stop]
        Sos
        LowBattery
        OverSpeed
        GeoFencing
        SleepMode
        Input
        GeoFenceIn
        GeoFenceOut
        Falling
        Timer
    End Enum

    ''' <summary>
    ''' Runs once before first use of the class: builds the sound paths, loads the configured
    ''' patterns and compiles the case-insensitive keyword patterns with whole-word boundaries.
    ''' </summary>
    Shared Sub New()
        WAV_FILE_POSITION = Path.Combine(Utility.ApplicationPath(), "posizione.wav")
        WAV_FILE_INVALID = Path.Combine(Utility.ApplicationPath(), "invalid.wav")
        WAV_FILE_MSG = Path.Combine(Utility.ApplicationPath(), "messaggio.wav")
        WAV_FILE_SOS = Path.Combine(Utility.ApplicationPath(), "sos.wav")
        WAV_FILE_START = Path.Combine(Utility.ApplicationPath(), "start.wav")
        WAV_FILE_STOP = Path.Combine(Utility.ApplicationPath(), "stop.wav")
        WAV_FILE_LOWBATTERY = Path.Combine(Utility.ApplicationPath(), "lowbattery.wav")
        WAV_FILE_OVERSPEED = Path.Combine(Utility.ApplicationPath(), "overspeed.wav")
        WAV_FILE_GEOFENCING = Path.Combine(Utility.ApplicationPath(), "geofencing.wav")
        WAV_FILE_GEOFENCING_IN = Path.Combine(Utility.ApplicationPath(), "geofencing_in.wav")
        WAV_FILE_GEOFENCING_OUT = Path.Combine(Utility.ApplicationPath(), "geofencing_out.wav")
        WAV_FILE_SLEEPMODE = Path.Combine(Utility.ApplicationPath(), "sleep.wav")
        WAV_FILE_FALLING = Path.Combine(Utility.ApplicationPath(), "falling.wav")
        WAV_FILE_INPUT = Path.Combine(Utility.ApplicationPath(), "input.wav")

        ' Replaces the empty list created by the field initializer with the configured patterns;
        ' their order is the initial match priority.
        aRegEx = Config.GetSMSProtocols()

        'from 00
        rexSOS = New Regex("\bSOS\b|\bEMERGENCY\b|\bHELP\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 03
        rexSTART = New Regex("\bSTART\b|\bGO\b|\bMOVE\b|\bMOVING\b|\bPOWER ON\b|\bVIBRAZIONE\b|\bMOTION\b|\bMOVIMENTO\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 04
        rexSTOP = New Regex("\bSTOP\b|\bSTABLE\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 05
        rexLOWBATTERY = New Regex("\bLOW BATTERY\b|\bLOWBATTERY\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 06
        rexOVERSPEED = New Regex("\bOVER SPEED\b|\bOVERSPEED\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 07
        rexGEOFENCING = New Regex("\bGEOFENCING\b|\bDISTANCE\b|\bGEO-FENCE\b|\bGEO-FENSE\b|\bSTOCKADE\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        ' Besides the English words, the Italian words for entry and exit are accepted.
        rexGEOFENCE_IN = New Regex("\bINSIDE\b|\bINGRESSO\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        rexGEOFENCE_OUT = New Regex("\bOUTSIDE\b|\bUSCITA\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 08
        rexSLEEPMODE = New Regex("\bSLEEP\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 09
        rexINPUT = New Regex("\bINPUT\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 11
        rexFALLING = New Regex("\bFALLING\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'from 19
        rexTIMER = New Regex("\bTIMER\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

    End Sub

    ''' <summary>
    ''' Restores the text log saved by a previous Dispose and the two counters from the registry,
    ''' each defaulting to 0 when absent.
    ''' </summary>
    Sub New(ByVal frmMain As frmMain)
        oFrmMain = frmMain
        If File.Exists(LogFile()) Then
            ' UTF-16 is used here because Dispose writes the file with the same encoding.
            Dim sr As New StreamReader(LogFile(), System.Text.Encoding.Unicode)
            sLog = sr.ReadToEnd
            sr.Close()
            sr = Nothing
        Else
            sLog = String.Empty
        End If
        nNumSMSReceived = Convert.ToInt32(Main.AppRegistryKey.GetValue("NumSMSReceived", 0))
        ' The demo-mode message counter lives under the registry value named "width"; AnalyzeSMS
        ' increments it and refuses further processing once it exceeds 10.
        nNumSMSForLicense = Convert.ToInt32(Main.AppRegistryKey.GetValue("width", 0))
    End Sub

    ''' <summary>
    ''' Same path is read by the constructor and overwritten by Dispose.
    ''' </summary>
    Private Shared Function LogFile() As String
        Return Path.Combine(Config.GetApplicationDataFolder(), "log.txt")
    End Function

    ''' <summary>
    ''' Only clears the memory copy; the file on disk keeps its text until Dispose overwrites it
    ''' with the now empty log.
    ''' </summary>
    Public Sub DeleteLog()
        sLog = String.Empty
    End Sub

    ''' <summary>
    ''' Persists immediately so the reset survives a restart.
    ''' </summary>
    Public Sub ResetNumSMSReceived()
        nNumSMSReceived = 0
        Main.AppRegistryKey.SetValue("NumSMSReceived", nNumSMSReceived)
    End Sub

    'Viene bloccato il threading su oSMSClients
    'visto che sono operazioni solo su memoria, e che un oggetto SMSReceived è un BackgroundWorker
    'e procede immediatamente dopo la chiamata della funzione AddNewMessage,
    'vengono evitati inutili e rischiosi blocchi

    Public ReadOnly Property NumSMSReceived() As Integer
        Get
            Return nNumSMSReceived
        End Get
    End Property

    ''' <summary>
    ''' The getter returns a snapshot list built under the lock, skipping clients without a contact.
    ''' The setter reconciles the running clients with the given contacts: clients whose contact is
    ''' no longer listed are stopped and disposed, and a started client is added for each new
    ''' contact. Matching uses Contact.Equals.
    ''' </summary>
    Public Property Contacts() As ICollection(Of MRContacts.Contact)
        Get
            Dim aList As New List(Of MRContacts.Contact)
            SyncLock aSMSClients
                For Each oSMSClient As SMSClient In aSMSClients
                    If oSMSClient.Contact IsNot Nothing Then
                        aList.Add(oSMSClient.Contact)
                    End If
                Next
            End SyncLock
            Return aList
        End Get
        Set(ByVal value As ICollection(Of MRContacts.Contact))
            SyncLock aSMSClients
                ' If any contact has an empty phone number, the whole requested set is replaced by
                ' that single contact, the first such one found, before reconciling.
                For Each oContact As MRContacts.Contact In value
                    If Utility.IsEmptyValue(oContact.PhoneNumber) Then
                        Dim aValue(0) As MRContacts.Contact
                        aValue(0) = oContact
                        value = aValue
                        Exit For
                    End If
                Next

                'rimuove gli sc non piu' richiesti
                Dim i As Integer = 0
                ' i only advances when the client is kept, because RemoveAt shifts the following
                ' clients down into position i.
                While i < aSMSClients.Count
                    Dim blnFound As Boolean = False
                    Dim oSMSClient As SMSClient = aSMSClients(i)
                    For Each oContact As MRContacts.Contact In value
                        If oSMSClient.Contact.Equals(oContact) Then
                            blnFound = True
                            Exit For
                        End If
                    Next
                    If blnFound Then
                        i += 1
                    Else
                        aSMSClients.RemoveAt(i)
                        ' The handler is detached before stopping so a stopping client no longer
                        ' reaches AnalyzeSMS.
                        RemoveHandler oSMSClient.SMSReceived, AddressOf oSMSClient_SMSReceived
                        oSMSClient.Stop()
                        oSMSClient.Dispose()
                    End If
                End While
                'aggiunge gli sc nuovi
                For Each oContact As MRContacts.Contact In value
                    ' A contact listed twice finds the client created on its first occurrence, so
                    ' no duplicate client is started.
                    Dim blnFound As Boolean = False
                    For Each oSMSClient As SMSClient In aSMSClients
                        If oSMSClient.Contact.Equals(oContact) Then
                            blnFound = True
                            Exit For
                        End If
                    Next
                    If Not blnFound Then
                        Dim oNewSMSClient As New SMSClient
                        oNewSMSClient.Contact = oContact
                        AddHandler oNewSMSClient.SMSReceived, AddressOf oSMSClient_SMSReceived
                        ' Started before being added to the list, while the lock is still held.
                        oNewSMSClient.Start()
                        aSMSClients.Add(oNewSMSClient)
                    End If
                Next
            End SyncLock
        End Set
    End Property

    'Returns true if is catching an SMS message
    Public ReadOnly Property CapturingSMS() As Boolean
        Get
            SyncLock aSMSClients
                ' True as soon as at least one contact has a running client.
                Return aSMSClients.Count > 0
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Analysis runs before the event is re-raised, so subscribers of SMSReceived see the log,
    ''' counters and last position already updated.
    ''' </summary>
    Private Sub oSMSClient_SMSReceived(ByVal sender As Object, ByVal e As SMSClient.SMSReceivedArgs)
        AnalyzeSMS(e.Message, e.PhoneNumber)
        OnSMSReceived(e)
    End Sub

    Protected Sub OnSMSReceived(ByVal e As SMSClient.SMSReceivedArgs)
        RaiseEvent SMSReceived(Me, e)
    End Sub

    Public Event SMSReceived As SMSClient.SMSReceivedHandler

    ''' <summary>
    ''' Handles license messages first; any other message is matched against the configured patterns
    ''' to build a Position and a type, counted, checked against the demo limit, classified by
    ''' keywords if still untyped, announced with a sound and logged. A message with coordinates is
    ''' saved as a position and forwarded; otherwise it is saved as plain text.
    ''' </summary>
    Public Sub AnalyzeSMS(ByVal Message As String, ByVal Sender As String)

        ' A #KEY or #ERR message outside demo mode falls through both branches and is ignored
        ' entirely: it is not counted, logged or parsed as a position.
        If Message.StartsWith("#KEY") Then
            If Main.DemoMode Then
                'invio del codice di attivazione
                Dim aValue() As String = Message.Split(New [Char]() {" "c})
                ' The first word selects the slot and the second word is the key fragment; a
                ' message without a second word changes nothing.
                If aValue.Length > 1 Then
                    Dim sLicence As String = aValue(1)
                    'determina l'offset di inserimento nella licenza
                    Dim nOffset As Integer
                    ' Exactly "#KEY" writes at offset 0; "#KEY2" writes at 240 * (2 - 1) = 240,
                    ' "#KEY3" at 480, so each fragment fills its own 240-character slot.
                    If aValue(0) = "#KEY" Then
                        nOffset = 0
                    ElseIf aValue(0).Length > 4 Then
                        nOffset = 240 * (Integer.Parse(aValue(0).Substring(4)) - 1)
                    End If

                    Dim sCurrentLicense As String = Convert.ToString(Main.AppRegistryKey.GetValue("License_Key5", String.Empty))
                    Dim sSerialNumber As String = Convert.ToString(Main.AppRegistryKey.GetValue("SerialNumber5", String.Empty))
                    sSerialNumber = sSerialNumber.Replace("-", "")

                    ' Splice the fragment into the stored key. With a stored length of 100 and
                    ' offset 240, 140 spaces are padded and the fragment appended. With length
                    ' 600, offset 240 and a 240-character fragment, 600 > 480 so characters 240 to
                    ' 479 are replaced and the tail kept. Otherwise the key is cut at the offset
                    ' and the fragment becomes its end.
                    If sCurrentLicense.Length < nOffset Then
                        sCurrentLicense &= New [String](" "c, nOffset - sCurrentLicense.Length) & aValue(1)
                    ElseIf sCurrentLicense.Length > nOffset + aValue(1).Length Then
                        sCurrentLicense = sCurrentLicense.Substring(0, nOffset) & aValue(1) & sCurrentLicense.Substring(nOffset + aValue(1).Length)
                    Else
                        sCurrentLicense = sCurrentLicense.Substring(0, nOffset) & aValue(1)
                    End If
                    ' The partial key is stored before verification, so fragments sent in separate
                    ' messages accumulate across calls.
                    Main.AppRegistryKey.SetValue("License_Key5", sCurrentLicense)

                    Dim blnWarning As Boolean
                    ' The serial number comparison only runs when this call sets its ByRef flag to
                    ' True; otherwise nothing is logged and demo mode stays unchanged.
                    Dim sCheckSerialNumber As String = GestioneLicenza.VerifyAndDecrypt(sCurrentLicense, My.Resources.ServerPublicLicense, My.Resources.ClientPrivateLicense, blnWarning)
                    If blnWarning Then
                        ' Case-insensitive comparison against the stored serial number with its
                        ' dashes removed.
                        If String.Compare(sSerialNumber, sCheckSerialNumber, True) = 0 Then
                            Me.AddLog(Language.LRS(121, "Validazione licenza correttamente conclusa !") & Chars.CRLF)
                            Main.DemoMode = False
                        Else
                            Me.AddLog(Language.LRS(6, "Riavviare l'applicazione, e inserire il Codice di attivazione !") & Chars.CRLF)
                        End If
                    End If
                End If
                Exit Sub
            End If
        ElseIf Message.StartsWith("#ERR") Then
            ' The text after "#ERR" is logged as the activation error; a bare "#ERR" logs nothing.
            If Main.DemoMode Then
                If Message.Length > 4 Then
                    Me.AddLog(Language.LRS(7, "Errore su attivazione licenza:") & Chars.CRLF & Message.Substring(4).Trim & Chars.CRLF & Language.LRS(8, "Per rifare la procedura di attivazione, riavviare l'applicazione.") & Chars.CRLF)
                End If
                Exit Sub
            End If
        Else

            ' One Position is shared by every pattern attempt in the loop, so fields set by a
            ' pattern that later throws stay set when the next pattern is tried.
            Dim oPosition As New Position
            Dim nRexIndex As Integer = -1 'memorizza il pattern di riconoscimento usato
            Dim nSMSType As enumSMSType = enumSMSType.Undefined

            ' Fallback for every date or time part the matching pattern does not supply.
            Dim dtMessage As Date = DateTime.Now.ToUniversalTime
            Dim blnDateTimeDefined As Boolean = False
            Dim blnDateTimeUTC As Boolean ' to suppert NMEA position calculation

            ' Defaults to 5 unless the pattern has a satellites group, so the receiving apps show
            ' a usable GPS state.
            oPosition.NumSatelliti = 5 'valore usato dalle app per visualizzare lo stato gps
            oPosition.IsValid = Position.enumPositionValid.Unknown
            oPosition.State = Position.enumPositionState.Unknown

            ' NaN marks values not present in the message; the log section below prints only the
            ' ones that are not NaN.
            oPosition.Direzione = Double.NaN
            oPosition.Altitudine = Double.NaN
            oPosition.Velocita = Double.NaN

            ' Each pattern is tried in list order and the first successful match ends the loop,
            ' whether or not coordinates were found.
            For i As Integer = 0 To aRegEx.Count - 1

                Dim oRex As Regex = aRegEx(i)
                ' Any parse or DateTime construction failure inside a match is logged with its
                ' stack trace and the loop continues with the next pattern.
                Try
                    Dim mtch As Match = oRex.Match(Message)
                    If mtch.Success Then
                        ' Timezone offset of the message in hours: gmt_hour "+2" with gmt_min "30"
                        ' gives 2.5. It is reset to 0 below if the hour, minute or second is
                        ' missing, so it only applies to complete times.
                        Dim gmt_correction As Double = 0
                        If Utility.IsFullValue(mtch.Groups("gmt_hour").Value) Then
                            gmt_correction += Double.Parse(mtch.Groups("gmt_hour").Value.Replace(" ", ""))
                        End If
                        If Utility.IsFullValue(mtch.Groups("gmt_min").Value) Then
                            gmt_correction += Double.Parse(mtch.Groups("gmt_min").Value.Replace(" ", "")) / 60
                        End If

                        Dim nYear, nMonth, nDay, nHour, nMin, nSec As Integer
                        If Utility.IsFullValue(mtch.Groups("year").Value) Then
                            nYear = Integer.Parse(mtch.Groups("year").Value.Replace(" ", ""))
                            ' Two-digit years are placed in the current century unless that lands
                            ' more than one year ahead: "24" becomes 2024, while "98" becomes 2098
                            ' and then 1998.
                            If nYear < 100 Then
                                nYear += 2000
                                If nYear > Date.Now.Year + 1 Then
                                    nYear -= 100
                                End If
                            End If
                            blnDateTimeDefined = True
                        Else
                            nYear = dtMessage.Year
                        End If
                        If Utility.IsFullValue(mtch.Groups("month").Value) Then
                            nMonth = Integer.Parse(mtch.Groups("month").Value.Replace(" ", ""))
                            blnDateTimeDefined = True
                        Else
                            nMonth = dtMessage.Month
                        End If
                        If Utility.IsFullValue(mtch.Groups("day").Value) Then
                            nDay = Integer.Parse(mtch.Groups("day").Value.Replace(" ", ""))
                            ' Month and day are clamped only when a day is present: day 31 with
                            ' month 2 becomes 28 or 29 according to DaysInMonth for that year.
                            If nMonth < 1 Then
                                nMonth = 1
                            End If
                            If nMonth > 12 Then
                                nMonth = 12
                            End If
                            If nDay < 1 Then
                                nDay = 1
                            End If
                            If nDay > Date.DaysInMonth(nYear, nMonth) Then
                                nDay = Date.DaysInMonth(nYear, nMonth)
                            End If
                            blnDateTimeDefined = True
                        Else
                            nDay = dtMessage.Day
                        End If
                        ' The hour group is taken as local device time; the hourloc group sets
                        ' blnDateTimeUTC so the result is converted with ToUniversalTime
                        ' afterwards.
                        If Utility.IsFullValue(mtch.Groups("hour").Value) Then
                            nHour = Integer.Parse(mtch.Groups("hour").Value.Replace(" ", ""))
                            If (nHour < 0) Then nHour = 0
                            If (nHour > 23) Then nHour = 23
                            blnDateTimeDefined = True
                            blnDateTimeUTC = False
                        ElseIf Utility.IsFullValue(mtch.Groups("hourloc").Value) Then
                            nHour = Integer.Parse(mtch.Groups("hourloc").Value.Replace(" ", ""))
                            If (nHour < 0) Then nHour = 0
                            If (nHour > 23) Then nHour = 23
                            blnDateTimeDefined = True
                            blnDateTimeUTC = True
                        Else
                            nHour = dtMessage.Hour
                            ' Without an hour the current hour is used, and a timezone offset from
                            ' the message would no longer match it, so it is dropped.
                            gmt_correction = 0
                        End If
                        If Utility.IsFullValue(mtch.Groups("minute").Value) Then
                            nMin = Integer.Parse(mtch.Groups("minute").Value.Replace(" ", ""))
                            If (nMin < 0) Then nMin = 0
                            If (nMin > 59) Then nMin = 59
                            blnDateTimeDefined = True
                        Else
                            nMin = dtMessage.Minute
                            gmt_correction = 0
                        End If
                        If Utility.IsFullValue(mtch.Groups("second").Value) Then
                            nSec = Integer.Parse(mtch.Groups("second").Value.Replace(" ", ""))
                            If (nSec < 0) Then nSec = 0
                            If (nSec > 59) Then nSec = 59
                            blnDateTimeDefined = True
                        Else
                            ' A missing second becomes 0 rather than the current second.
                            nSec = 0
                            gmt_correction = 0
                        End If
                        ' Shifts from the message timezone to the configured one: 12:00:00 with a
                        ' message offset of 2.5 and Main.GMT_Correction of 0 gives 09:30:00.
                        oPosition.DataOra = (New DateTime(nYear, nMonth, nDay, nHour, nMin, nSec)).AddHours(-gmt_correction + Main.GMT_Correction)
                        If blnDateTimeUTC Then oPosition.DataOra = oPosition.DataOra.ToUniversalTime

                        ' Degrees plus decimal minutes plus optional seconds, parsed with
                        ' invariant culture: 45 and 30.5 give 45 + 30.5 / 60 = 45.5083, and a
                        ' latsec of 18 adds 0.005.
                        If Utility.IsFullValue(mtch.Groups("latgradi").Value) AndAlso Utility.IsFullValue(mtch.Groups("latmin").Value) Then
                            'posizione espressa come gradi + minuti [+ secondi]
                            oPosition.Latitudine = (Integer.Parse(mtch.Groups("latgradi").Value.Replace(" ", ""), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture) + Double.Parse(mtch.Groups("latmin").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture) / 60)
                            If Utility.IsFullValue(mtch.Groups("latsec").Value) Then
                                oPosition.Latitudine += Double.Parse(mtch.Groups("latsec").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture) / 3600
                            End If
                        ElseIf Utility.IsFullValue(mtch.Groups("latitudeNMEA").Value) Then
                            'posizione espressa come stringa [-]GGGMM.mm
                            'conversione in [-]GGG.gg
                            oPosition.Latitudine = NMEA.NMEALatitudeToDouble(mtch.Groups("latitudeNMEA").Value)
                        ElseIf Utility.IsFullValue(mtch.Groups("latitude").Value) Then
                            'posizione espressa come stringa [-]GGG.gg
                            oPosition.Latitudine = Double.Parse(mtch.Groups("latitude").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        If Utility.IsFullValue(mtch.Groups("longgradi").Value) AndAlso Utility.IsFullValue(mtch.Groups("longmin").Value) Then
                            'posizione espressa come gradi + minuti [+ secondi]
                            oPosition.Longitudine = (Integer.Parse(mtch.Groups("longgradi").Value.Replace(" ", ""), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture) + Double.Parse(mtch.Groups("longmin").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture) / 60)
                            If Utility.IsFullValue(mtch.Groups("longsec").Value) Then
                                oPosition.Longitudine += Double.Parse(mtch.Groups("longsec").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture) / 3600
                            End If
                        ElseIf Utility.IsFullValue(mtch.Groups("longitudeNMEA").Value) Then
                            'posizione espressa come stringa [-]GGGMM.mm
                            'conversione in [-]GGG.gg
                            oPosition.Longitudine = NMEA.NMEALongitudeToDouble(mtch.Groups("longitudeNMEA").Value)
                        ElseIf Utility.IsFullValue(mtch.Groups("longitude").Value) Then
                            'posizione espressa come stringa [-]GGG.gg
                            oPosition.Longitudine = Double.Parse(mtch.Groups("longitude").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        ' The hemisphere letter only flips the sign: any value other than "E" or
                        ' "N" makes the coordinate negative, so "W" and "S" give negative values.
                        If Utility.IsFullValue(mtch.Groups("long_EW").Value) AndAlso mtch.Groups("long_EW").Value <> "E" Then oPosition.Longitudine = -oPosition.Longitudine
                        If Utility.IsFullValue(mtch.Groups("lat_NS").Value) AndAlso mtch.Groups("lat_NS").Value <> "N" Then oPosition.Latitudine = -oPosition.Latitudine


                        ' Speed is kept in knots: the speed group is stored as is, while speedkm
                        ' is converted from km/h; the log converts back to km/h for display.
                        If Utility.IsFullValue(mtch.Groups("speed").Value) Then
                            oPosition.Velocita = Double.Parse(mtch.Groups("speed").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                        ElseIf Utility.IsFullValue(mtch.Groups("speedkm").Value) Then
                            oPosition.Velocita = Convert.ToSingle(NMEA.KmhToKnots(Double.Parse(mtch.Groups("speedkm").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)))
                        End If

                        If Utility.IsFullValue(mtch.Groups("altitude").Value) Then
                            oPosition.Altitudine = Double.Parse(mtch.Groups("altitude").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        ' Bearing is only accepted when the speed is known and above 0, so a
                        ' stationary device keeps Direzione as NaN and no direction is logged.
                        If Not Double.IsNaN(oPosition.Velocita) AndAlso oPosition.Velocita > 0 Then
                            If Utility.IsFullValue(mtch.Groups("bearing").Value) Then
                                oPosition.Direzione = Double.Parse(mtch.Groups("bearing").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        End If

                        If Utility.IsFullValue(mtch.Groups("satellites").Value) Then
                            oPosition.NumSatelliti = Integer.Parse(mtch.Groups("satellites").Value.Replace(" ", ""), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        ' Battery is stored positive for a percentage and negative for volts; when
                        ' both groups are present the volts value wins. The log uses the sign to
                        ' choose "%" or "V", and 0 is not shown.
                        If Utility.IsFullValue(mtch.Groups("battery").Value) Then
                            oPosition.Batteria = Single.Parse(mtch.Groups("battery").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        If Utility.IsFullValue(mtch.Groups("batteryV").Value) Then
                            oPosition.Batteria = -Single.Parse(mtch.Groups("batteryV").Value.Replace(" ", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        If Utility.IsFullValue(mtch.Groups("track").Value) Then
                            oPosition.Track = Integer.Parse(mtch.Groups("track").Value.Replace(" ", ""), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        If Utility.IsFullValue(mtch.Groups("gsmcell").Value) Then
                            oPosition.GSMCell = mtch.Groups("gsmcell").Value
                        End If

                        ' nofix is checked after fix, so when both groups match the position is
                        ' Invalid.
                        If Utility.IsFullValue(mtch.Groups("fix").Value) Then oPosition.IsValid = Position.enumPositionValid.Valid
                        If Utility.IsFullValue(mtch.Groups("nofix").Value) Then oPosition.IsValid = Position.enumPositionValid.Invalid

                        ' As with the fix groups, notmoving overrides moving when both are
                        ' present.
                        If Utility.IsFullValue(mtch.Groups("moving").Value) Then oPosition.State = Position.enumPositionState.Moving
                        If Utility.IsFullValue(mtch.Groups("notmoving").Value) Then oPosition.State = Position.enumPositionState.NotMoving

                        ' The first character's ASCII code minus 48 is its digit value, read as
                        ' bit flags in priority order: "5" has bit 1 set and gives LowBattery; "6"
                        ' lacks bit 1, has bit 2 and gives Stop. Bit 4 gives Start only when
                        ' Main.StartPosition is AsStart, and bit 8 gives Stop.
                        If nSMSType = enumSMSType.Undefined AndAlso Utility.IsFullValue(mtch.Groups("status1").Value) Then
                            Dim nStatus As Integer = Encoding.ASCII.GetBytes(mtch.Groups("status1").Value)(0) - 48
                            If (nStatus And 1) = 1 Then
                                nSMSType = enumSMSType.LowBattery
                            ElseIf (nStatus And 2) = 2 Then
                                nSMSType = enumSMSType.Stop
                            ElseIf (nStatus And 4) = 4 AndAlso Main.StartPosition = Main.enumSMSStart.AsStart Then
                                nSMSType = enumSMSType.Start
                            ElseIf (nStatus And 8) = 8 Then
                                nSMSType = enumSMSType.Stop
                            End If
                        End If

                        ' Read only when status1 did not decide: bit 1 gives Sos, and bit 4 gives
                        ' Start under the same StartPosition setting.
                        If nSMSType = enumSMSType.Undefined AndAlso Utility.IsFullValue(mtch.Groups("status2").Value) Then
                            Dim nStatus As Integer = Encoding.ASCII.GetBytes(mtch.Groups("status2").Value)(0) - 48
                            If (nStatus And 1) = 1 Then
                                nSMSType = enumSMSType.Sos
                            ElseIf (nStatus And 4) = 4 AndAlso Main.StartPosition = Main.enumSMSStart.AsStart Then
                                nSMSType = enumSMSType.Start
                            End If
                        End If

                        ' Bit 1 gives OverSpeed only when Main.OverSpeedAlarm is AsAlarm, and bit
                        ' 2 gives Input.
                        If nSMSType = enumSMSType.Undefined AndAlso Utility.IsFullValue(mtch.Groups("status3").Value) Then
                            Dim nStatus As Integer = Encoding.ASCII.GetBytes(mtch.Groups("status3").Value)(0) - 48
                            If (nStatus And 1) = 1 AndAlso Main.OverSpeedAlarm = Main.enumSMSAlarm.AsAlarm Then
                                nSMSType = enumSMSType.OverSpeed
                            ElseIf (nStatus And 2) = 2 Then
                                nSMSType = enumSMSType.Input
                            End If
                        End If

                        ' Named marker groups are checked in fixed priority, Sos first and
                        ' Position last; Start, OverSpeed and the geofence types also depend on
                        ' their settings in Main.
                        If nSMSType = enumSMSType.Undefined Then
                            If Utility.IsFullValue(mtch.Groups("sos").Value) Then
                                nSMSType = enumSMSType.Sos
                            ElseIf Utility.IsFullValue(mtch.Groups("start").Value) AndAlso Main.StartPosition = Main.enumSMSStart.AsStart Then
                                nSMSType = enumSMSType.Start
                            ElseIf Utility.IsFullValue(mtch.Groups("stop").Value) Then
                                nSMSType = enumSMSType.Stop
                            ElseIf Utility.IsFullValue(mtch.Groups("lowbattery").Value) Then
                                nSMSType = enumSMSType.LowBattery
                            ElseIf Utility.IsFullValue(mtch.Groups("overspeed").Value) AndAlso Main.OverSpeedAlarm = Main.enumSMSAlarm.AsAlarm Then
                                nSMSType = enumSMSType.OverSpeed
                            ElseIf Utility.IsFullValue(mtch.Groups("geofencing").Value) AndAlso Main.GeoFenceAlarm = Main.enumSMSAlarm.AsAlarm Then
                                nSMSType = enumSMSType.GeoFencing
                            ElseIf Utility.IsFullValue(mtch.Groups("geofencein").Value) AndAlso Main.GeoFenceAlarm = Main.enumSMSAlarm.AsAlarm Then
                                nSMSType = enumSMSType.GeoFenceIn
                            ElseIf Utility.IsFullValue(mtch.Groups("geofenceout").Value) AndAlso Main.GeoFenceAlarm = Main.enumSMSAlarm.AsAlarm Then
                                nSMSType = enumSMSType.GeoFenceOut
                            ElseIf Utility.IsFullValue(mtch.Groups("sleep").Value) Then
                                nSMSType = enumSMSType.SleepMode
                            ElseIf Utility.IsFullValue(mtch.Groups("falling").Value) Then
                                nSMSType = enumSMSType.Falling
                            ElseIf Utility.IsFullValue(mtch.Groups("timer").Value) Then
                                nSMSType = enumSMSType.Timer
                            ElseIf Utility.IsFullValue(mtch.Groups("input").Value) Then
                                nSMSType = enumSMSType.Input
                            ElseIf Utility.IsFullValue(mtch.Groups("position").Value) Then
                                nSMSType = enumSMSType.Position
                            End If
                        End If

                        ' The pattern only counts as a position match when at least one coordinate
                        ' is non-zero; a match at exactly 0,0 leaves nRexIndex at -1 and the
                        ' message is handled as plain text.
                        If (oPosition.Latitudine <> 0 OrElse oPosition.Longitudine <> 0) Then 'da sosotituire con la verifica del successo della conversione della data e ora
                            nRexIndex = i
                        End If
                        ' Reached on any successful match, so later patterns are never tried even
                        ' when this one found no coordinates.
                        Exit For
                    End If
                    mtch = Nothing
                Catch ex As Exception
                    'ignora il match
                    Me.AddLog(ex.Message & Chars.CRLF() & ex.StackTrace())
                End Try
            Next

            ' Moves the matching pattern to the front so the next message from the same kind of
            ' device matches on the first try. Patterns at or after Config.FirstGenericIndex keep
            ' their place, and index 0 is already first.
            If nRexIndex > 0 AndAlso nRexIndex < Config.FirstGenericIndex Then
                Dim oRex As Regex = aRegEx(nRexIndex)
                aRegEx.RemoveAt(nRexIndex)
                aRegEx.Insert(0, oRex)
            End If

            ' Every non-license message is counted and persisted, matched or not.
            nNumSMSReceived += 1
            Main.AppRegistryKey.SetValue("NumSMSReceived", nNumSMSReceived)

            ' In demo mode each message also counts toward the limit; from the 11th message on,
            ' the method stops here with only the expiry notice logged, so no sound, SMSLog entry
            ' or position forwarding happens.
            If Main.DemoMode Then
                nNumSMSForLicense += 1
                Main.AppRegistryKey.SetValue("width", nNumSMSForLicense)
            End If

            If Main.DemoMode AndAlso nNumSMSForLicense > 10 Then
                AddLog(Language.LRS(9, "Licenza scaduta.") & Chars.CRLF() & Chars.CRLF())
                Exit Sub
            End If

            'Match non trovato
            If nSMSType = enumSMSType.Undefined AndAlso rexSOS.Match(Message).Success Then nSMSType = enumSMSType.Sos
            ' Keyword fallback applied to the whole message text when nothing above set a type.
            ' The order gives priority: "STOP SOS" becomes Sos. Word boundaries mean "STOPPED"
            ' does not match STOP, while "GO" inside "GO HOME" does match START.
            If Main.StartPosition = Main.enumSMSStart.AsStart AndAlso nSMSType = enumSMSType.Undefined AndAlso rexSTART.Match(Message).Success Then nSMSType = enumSMSType.Start
            If nSMSType = enumSMSType.Undefined AndAlso rexSTOP.Match(Message).Success Then nSMSType = enumSMSType.Stop
            If nSMSType = enumSMSType.Undefined AndAlso rexLOWBATTERY.Match(Message).Success Then nSMSType = enumSMSType.LowBattery
            If Main.OverSpeedAlarm = Main.enumSMSAlarm.AsAlarm AndAlso nSMSType = enumSMSType.Undefined AndAlso rexOVERSPEED.Match(Message).Success Then nSMSType = enumSMSType.OverSpeed
            ' All three geofence keyword checks are skipped unless Main.GeoFenceAlarm is AsAlarm.
            If Main.GeoFenceAlarm = Main.enumSMSAlarm.AsAlarm Then
                If nSMSType = enumSMSType.Undefined AndAlso rexGEOFENCING.Match(Message).Success Then nSMSType = enumSMSType.GeoFencing
                If nSMSType = enumSMSType.Undefined AndAlso rexGEOFENCE_IN.Match(Message).Success Then nSMSType = enumSMSType.GeoFenceIn
                If nSMSType = enumSMSType.Undefined AndAlso rexGEOFENCE_OUT.Match(Message).Success Then nSMSType = enumSMSType.GeoFenceOut
            End If
            If nSMSType = enumSMSType.Undefined AndAlso rexSLEEPMODE.Match(Message).Success Then nSMSType = enumSMSType.SleepMode
            If nSMSType = enumSMSType.Undefined AndAlso rexFALLING.Match(Message).Success Then nSMSType = enumSMSType.Falling
            If nSMSType = enumSMSType.Undefined AndAlso rexTIMER.Match(Message).Success Then nSMSType = enumSMSType.Timer
            If nSMSType = enumSMSType.Undefined AndAlso rexINPUT.Match(Message).Success Then nSMSType = enumSMSType.Input

            Dim sType As String
            ' Each alarm type has its own sound and label; Undefined, Position and Timer share the
            ' Case Else branch.
            Select Case nSMSType
                Case enumSMSType.Start
                    Sound.PlayFileWAV(WAV_FILE_START)
                    sType = Language.LRS(10, "START") 'START
                Case enumSMSType.Stop
                    Sound.PlayFileWAV(WAV_FILE_STOP)
                    sType = Language.LRS(11, "STOP") 'STOP
                Case enumSMSType.Sos
                    Sound.PlayFileWAV(WAV_FILE_SOS)
                    sType = Language.LRS(12, "SOS") 'SOS
                Case enumSMSType.LowBattery
                    Sound.PlayFileWAV(WAV_FILE_LOWBATTERY)
                    sType = Language.LRS(13, "LOW BATTERY") 'LOW BATTERY
                Case enumSMSType.OverSpeed
                    Sound.PlayFileWAV(WAV_FILE_OVERSPEED)
                    sType = Language.LRS(14, "OVER SPEED") 'OVER SPEED
                Case enumSMSType.GeoFencing
                    Sound.PlayFileWAV(WAV_FILE_GEOFENCING)
                    sType = Language.LRS(15, "ALLARME AREA") 'ALLARME AREA
                Case enumSMSType.GeoFenceIn
                    Sound.PlayFileWAV(WAV_FILE_GEOFENCING_IN)
                    'ALLARME AREA (in)
                    sType = Language.LRS(15, "ALLARME AREA") & " (IN)"
                Case enumSMSType.GeoFenceOut
                    Sound.PlayFileWAV(WAV_FILE_GEOFENCING_OUT)
                    'ALLARME AREA (out)
                    sType = Language.LRS(15, "ALLARME AREA") & " (OUT)"
                Case enumSMSType.SleepMode
                    Sound.PlayFileWAV(WAV_FILE_SLEEPMODE)
                    sType = Language.LRS(159, "SLEEP MODE") 'sleep mode
                Case enumSMSType.Falling
                    Sound.PlayFileWAV(WAV_FILE_FALLING)
                    sType = Language.LRS(180, "UOMO A TERRA") 'falling
                Case enumSMSType.Input
                    Sound.PlayFileWAV(WAV_FILE_INPUT)
                    sType = Language.LRS(161, "INPUT") 'input
                Case Else
                    ' With coordinates, the sound depends on the fix: Valid or Unknown plays the
                    ' position sound, Invalid the invalid one. Without coordinates even a Timer
                    ' message is announced and labelled as a plain message.
                    If nRexIndex >= 0 Then
                        If oPosition.IsValid = Position.enumPositionValid.Valid OrElse oPosition.IsValid = Position.enumPositionValid.Unknown Then
                            Sound.PlayFileWAV(WAV_FILE_POSITION)
                        Else
                            Sound.PlayFileWAV(WAV_FILE_INVALID)
                        End If
                        If nSMSType = enumSMSType.Timer Then
                            sType = Language.LRS(185, "TIMER") '"TIMER"
                        Else
                            sType = Language.LRS(16, "POSIZIONE") 'posizione
                        End If
                    Else
                        Sound.PlayFileWAV(WAV_FILE_MSG)
                        sType = Language.LRS(17, "Messaggio") 'messaggio
                    End If
            End Select

            If nRexIndex >= 0 Then
                ' DataOra is converted to local time for display only; the stored Position keeps
                ' its own value.
                Dim strDataOra As String = oPosition.DataOra.ToLocalTime.ToShortDateString & " " & oPosition.DataOra.ToLocalTime.ToLongTimeString
                ' Parentheses mark a time taken from the receiving clock rather than from the
                ' message.
                If Not blnDateTimeDefined Then strDataOra = "(" & strDataOra & ")"
                AddLog(Chars.CRLF() & Chars.CRLF() & sType & " " & Language.LRS(18, "da") & " " & Sender & Chars.CRLF() & " " & strDataOra & Chars.CRLF() & " " & Language.LRS(22, "Latitudine") & ": " & NMEA.LatitudeToString(oPosition.Latitudine) & Chars.CRLF() & " " & Language.LRS(23, "Longitudine") & ": " & NMEA.LongitudeToString(oPosition.Longitudine) & Chars.CRLF())
                If Not Double.IsNaN(oPosition.Velocita) Then AddLog(" " & Language.LRS(19, "Velocità") & ": " & NMEA.KnotsToKmh(oPosition.Velocita).ToString("0.0") & " km/h" & Chars.CRLF())
                If oPosition.Batteria > 0 Then AddLog(" " & Language.LRS(24, "Batteria") & ": " & oPosition.Batteria.ToString("0") & " %" & Chars.CRLF())
                If oPosition.Batteria < 0 Then AddLog(" " & Language.LRS(24, "Batteria") & ": " & (-oPosition.Batteria).ToString("0.00") & "V" & Chars.CRLF())
                If Not Double.IsNaN(oPosition.Direzione) Then AddLog(" " & Language.LRS(20, "Direzione") & ": " & oPosition.Direzione.ToString("0") & "°" & Chars.CRLF())
                If Not Double.IsNaN(oPosition.Altitudine) Then AddLog(" " & Language.LRS(151, "Altitudine") & ": " & oPosition.Altitudine.ToString("0.0") & "m" & Chars.CRLF())
                If oPosition.Track <> 0 Then AddLog(" " & Language.LRS(25, "Track") & ": " & oPosition.Track.ToString() & Chars.CRLF())
                If oPosition.GSMCell.Trim.Length > 0 Then AddLog(" " & Language.LRS(178, "Cella GSM") & ": " & oPosition.GSMCell & Chars.CRLF())
                Select Case oPosition.IsValid
                    Case Position.enumPositionValid.Invalid
                        AddLog(" " & Language.LRS(179, "Segnale gps") & ": " & Language.LRS(175, "NON VALIDO") & Chars.CRLF())
                    Case Position.enumPositionValid.Valid
                        AddLog(" " & Language.LRS(179, "Segnale gps") & ": " & Language.LRS(174, "VALIDO") & Chars.CRLF())
                End Select
                Select Case oPosition.State
                    Case Position.enumPositionState.Moving
                        AddLog(" " & Language.LRS(182, "Stato") & ": " & Language.LRS(183, "IN MOVIMENTO") & Chars.CRLF())
                    Case Position.enumPositionState.NotMoving
                        AddLog(" " & Language.LRS(182, "Stato") & ": " & Language.LRS(184, "FERMO") & Chars.CRLF())
                End Select

                ' Kept so SendLastPosition can resend it later.
                oLastPosition = oPosition

                Dim oSMSLog As New SMSLog(Sender, sType, oPosition)
                oSMSLog.Save()
                oSMSLog = Nothing

                ' While SendPosition has frozen forwarding, incoming positions are still logged
                ' and saved but not sent to the virtual port.
                If Not blnFreezeSendPosition Then
                    Main.oVirtualPort.SendPosition(oPosition)
                End If
            Else
                ' Messages without coordinates are saved with their raw text and the label, and
                ' the log shows the receive time instead of a message time.
                Dim oSMSLog As New SMSLog(Sender, Message, sType)
                oSMSLog.Save()
                oSMSLog = Nothing
                AddLog(Chars.CRLF() & Chars.CRLF() & sType & " " & Language.LRS(18, "da") & " " & Sender & Chars.CRLF() & " " & System.DateTime.Now.ToShortDateString() & " " & System.DateTime.Now.ToLongTimeString() & Chars.CRLF() & Utility.CleanCrLf(Message))
                If Main.SaveSMSError Then
                    Dim dirpath As New DirectoryInfo(Path.Combine(Config.GetApplicationDataFolder(), "SMSError"))
                    If Not dirpath.Exists Then
                        dirpath.Create()
                    End If
                    ' One file per message named with the receive time to the second and the
                    ' sender; a second message from the same sender within the same second
                    ' overwrites it, since append is False.
                    Dim sw As New IO.StreamWriter(Path.Combine(dirpath.FullName, "SMSError_" & DateTime.Now.ToString("yyMMddHHmmss") & "_" & Sender & ".txt"), False, Encoding.UTF8)
                    sw.Write(Message)
                    sw.Flush()
                    sw.Close()
                    sw = Nothing
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Set by SendPosition and cleared by SendLastPosition; while set, AnalyzeSMS stops forwarding
    ''' new positions.
    ''' </summary>
    Private blnFreezeSendPosition As Boolean = False

    ''' <summary>
    ''' Sends a caller-supplied position and freezes automatic forwarding so it is not immediately
    ''' replaced by the next received SMS.
    ''' </summary>
    Public Sub SendPosition(ByVal Position As Position)
        blnFreezeSendPosition = True
        Main.oVirtualPort.SendPosition(Position)
    End Sub

    'reinvia l'ultima posizione
    Public Sub SendLastPosition()
        ' Resumes automatic forwarding. oLastPosition has no value until AnalyzeSMS has handled a
        ' message with coordinates.
        blnFreezeSendPosition = False
        Main.oVirtualPort.SendPosition(oLastPosition)
    End Sub

    ''' <summary>
    ''' When appending would pass 30000 characters, the whole log is discarded first. Line ends are
    ''' then unified to CRLF.
    ''' </summary>
    Private Sub AddLog(ByVal Message As String)
        ' The limit is checked against the message before line ends are unified, so the stored log
        ' can end slightly above 30000 characters.
        If sLog.Length + Message.Length > 30000 Then
            sLog = String.Empty
        End If
        ' The log lives only in memory between the constructor and Dispose.
        sLog &= Utility.UnifyCrLf(Message)
    End Sub

    Public ReadOnly Property Log() As String
        Get
            ' Returns the whole in-memory log, including any text restored from the previous
            ' session.
            Return sLog
        End Get
    End Property

    'contatore messaggi ricevuti
    Private nNumSMSReceived As Integer

    'frm
    Private oFrmMain As frmMain

    'testo di log aperto
    Private sLog As String

    'invio ultima posizione
    Private oLastPosition As Position

    ''' <summary>
    ''' Also serves as the lock object for every access to the client list.
    ''' </summary>
    Private aSMSClients As New List(Of SMSClient)

    Private nNumSMSForLicense As Integer

    Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated calls do nothing; the client list and the log file are only
        ' touched when called with disposing True.
        If Not Me.disposedValue Then
            If disposing Then
                SyncLock aSMSClients
                    For Each oSMSClient As SMSClient In aSMSClients
                        oSMSClient.Dispose()
                    Next
                    aSMSClients.Clear()
                End SyncLock
                ' Overwrites the log file with the in-memory text in UTF-16, the encoding the
                ' constructor reads back.
                Dim sw As New IO.StreamWriter(LogFile(), False, System.Text.Encoding.Unicode)
                sw.Write(sLog)
                sw.Flush()
                sw.Close()
                sw = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later call with True will not save the log.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' No finalizer is shown for this class, so this call only matters for derived types that
        ' add one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
