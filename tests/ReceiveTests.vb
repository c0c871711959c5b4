''' <summary>
''' Feeds the three message forms that Config.GetSMSProtocols recognizes to SMS2GPS.AnalyzeSMS: a
''' tracker's text report, an NMEA RMC sentence and a map link. The tests then check what ends up in
''' SMSLog.LastSMS, in the receiver's Log text, in the SMSError folder and on the virtual COM port.
''' Each test starts with TestEnv.Init and takes a receiver from TestEnv.Receiver, and each
''' assertion reads state written by earlier calls in the same test. Some tests dispose and recreate
''' the receiver or the port to check what survives a restart, and the contact test drops messages
''' into the simulated inbox through TestEnv.Receive.
''' </summary>
Public Class ReceiveTests

    Private Const TEXT_REPORT As String = "lat: 45.464211 long: 9.191383 speed: 036.0 15/12/26 10:20 bat:F signal:F imei:359586015829802"
    ''' <summary>
    ''' The NMEA coordinates are degrees and decimal minutes: 4527.8526 N gives 45 + 27.8526/60 =
    ''' 45.46421, and 00911.4830 E gives 9 + 11.483/60 = 9.191383. The time 102030 gives 10:20:30.
    ''' </summary>
    Private Const RMC As String = "$GPRMC,102030.000,A,4527.8526,N,00911.4830,E,19.4,90.0,151226,,,A*63"
    ''' <summary>
    ''' Only the generic pattern matches this form, and it carries no time of its own.
    ''' </summary>
    Private Const MAP_LINK As String = "http://maps.google.com/maps?q=45.464211,9.191383"

    Public Sub New()
        TestEnv.Init()
    End Sub

    <Fact>
    Public Sub TheThreeMessageFormsGiveAPositionWithTypeAndTime()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()

        oSMS2GPS.AnalyzeSMS(TEXT_REPORT, "+393331112222")
        Dim oLog As SMSLog = SMSLog.LastSMS
        Assert.Equal("POSIZIONE", oLog.Key)
        Assert.Equal(45.464211, oLog.Position.Latitudine, 6)
        Assert.Equal(9.191383, oLog.Position.Longitudine, 6)
        Assert.Equal(36.0, NMEA.KnotsToKmh(oLog.Position.Velocita), 3)
        Assert.Equal(New DateTime(2026, 12, 15, 10, 20, 0), oLog.Position.DataOra)

        oSMS2GPS.AnalyzeSMS(RMC, "+393334445555")
        oLog = SMSLog.LastSMS
        Assert.Equal(45.46421, oLog.Position.Latitudine, 5)
        Assert.Equal(9.191383, oLog.Position.Longitudine, 5)
        ' The RMC speed field is already in knots, so 19.4 is stored unchanged.
        Assert.Equal(19.4, oLog.Position.Velocita, 3)
        Assert.Equal(90.0, oLog.Position.Direzione)
        Assert.Equal(Position.enumPositionValid.Valid, oLog.Position.IsValid)
        Assert.Equal(New DateTime(2026, 12, 15, 10, 20, 30), oLog.Position.DataOra)

        oSMS2GPS.AnalyzeSMS(MAP_LINK, "+393331112222")
        Assert.Equal(45.464211, SMSLog.LastSMS.Position.Latitudine, 6)
        ' Without a time of its own the clock's time is shown in brackets.
        Assert.Contains("POSIZIONE da +393331112222" & Chars.CRLF & " (", oSMS2GPS.Log)
        ' Log holds all three messages. This text matches the RMC minutes 27.8526 and 11.4830,
        ' written in degrees and minutes.
        Assert.Contains("Latitudine: 45° 27.8526' Nord" & Chars.CRLF & " Longitudine: 9° 11.483' Est", oSMS2GPS.Log)
    End Sub

    <Fact>
    Public Sub AlarmWordsAroundAPositionSetTheType()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        oSMS2GPS.AnalyzeSMS("help me! " & TEXT_REPORT, "+393331112222")
        Assert.Equal("SOS", SMSLog.LastSMS.Key)
        oSMS2GPS.AnalyzeSMS("low battery! " & TEXT_REPORT, "+393331112222")
        Assert.Equal("LOW BATTERY", SMSLog.LastSMS.Key)
        Assert.True(SMSLog.LastSMS.HasPosition)
    End Sub

    <Fact>
    Public Sub AMessageWithoutPositionIsLoggedOnOneLineAndSavedAsError()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        oSMS2GPS.AnalyzeSMS("Credito residuo" & vbCrLf & "5 euro", "+393331112222")
        Assert.False(SMSLog.LastSMS.HasPosition)
        ' The stored Message keeps the original CRLF under a "Messaggio" header, while the Log
        ' line turns each break into a space.
        Assert.Equal("Messaggio" & Chars.CRLF & Chars.CRLF & "Credito residuo" & vbCrLf & "5 euro", SMSLog.LastSMS.Message)
        Assert.EndsWith(Chars.CRLF & "Credito residuo 5 euro", oSMS2GPS.Log)
        Dim sErrors As String = Path.Combine(Config.GetApplicationDataFolder(), "SMSError")
        ' The error file's name ends with an underscore and the sender's number.
        Assert.Contains(Directory.GetFiles(sErrors, "*_+393331112222.txt"), Function(s) File.ReadAllText(s).StartsWith("Credito residuo"))
    End Sub

    <Fact>
    Public Sub InDemoModeTheEleventhMessageOnlyLogsTheExpiry()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        For i As Integer = 1 To 10
            oSMS2GPS.AnalyzeSMS(TEXT_REPORT, "+393331112222")
        Next
        Dim nCount As Integer = SMSLog.SMSCount()
        ' After ten accepted messages, the eleventh adds only the expiry notice to Log, and the
        ' number of logged messages stays the same.
        oSMS2GPS.AnalyzeSMS(TEXT_REPORT, "+393331112222")
        Assert.EndsWith("Licenza scaduta." & Chars.CRLF & Chars.CRLF, oSMS2GPS.Log)
        Assert.Equal(nCount, SMSLog.SMSCount())
    End Sub

    <Fact>
    Public Sub APositionReachesTheVirtualPortAsNMEA()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        oSMS2GPS.AnalyzeSMS(RMC, "+393334445555")
        Dim sNMEA As String = TestEnv.NMEAUntil("$GPGSA")
        ' The RMC speed is written with two decimals (19.40), while GGA rounds the latitude
        ' minutes to three (4527.853).
        Assert.Matches("\$GPRMC,\d{6}\.\d{3},A,4527\.8526,N,00911\.4830,E,19\.40,90\.0,\d{6},,\*[0-9A-F]{2}\r\n", sNMEA)
        Assert.Matches("\$GPGGA,\d{6}\.\d{3},4527\.853,N,00911\.483,E,1,05,1\.0,", sNMEA)
        Assert.Contains("$GPGLL,4527.8526,N,00911.4830,E,", sNMEA)
        ' VTG gives the speed in both units: 19.40 knots × 1.852 = 35.93 km/h.
        Assert.Contains("$GPVTG,90.0,T,90.0,M,19.40,N,35.93,K*", sNMEA)
        Assert.Contains("$GPGSV,3,3,", sNMEA)
    End Sub

    <Fact>
    Public Sub TheLastPositionIsReplayedAfterARestart()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        ' A longitude of 7.5 is 7° 30.0000', so the replayed RMC must show 00730.0000 after the
        ' port is disposed and started again.
        oSMS2GPS.AnalyzeSMS(MAP_LINK.Replace("9.191383", "7.5"), "+393331112222")
        Main.oVirtualPort.Dispose()
        Main.oVirtualPort = New VirtualPort()
        Main.oVirtualPort.Start()
        Assert.Contains(",00730.0000,E,", TestEnv.NMEAUntil(",00730.0000,E,"))
    End Sub

    <Fact>
    Public Sub TheLogAndTheCounterSurviveARestart()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        oSMS2GPS.AnalyzeSMS(TEXT_REPORT, "+393331112222")
        Dim sLog As String = oSMS2GPS.Log
        Dim nReceived As Integer = oSMS2GPS.NumSMSReceived
        oSMS2GPS.Dispose()
        oSMS2GPS = TestEnv.Receiver()
        Assert.Equal(sLog, oSMS2GPS.Log)
        Assert.Equal(nReceived, oSMS2GPS.NumSMSReceived)
        oSMS2GPS.ResetNumSMSReceived()
        oSMS2GPS.DeleteLog()
        oSMS2GPS.Dispose()
        oSMS2GPS = TestEnv.Receiver()
        Assert.Equal(0, oSMS2GPS.NumSMSReceived)
        Assert.Equal(String.Empty, oSMS2GPS.Log)
    End Sub

    <Fact>
    Public Sub OnlyTheConnectedContactsAreHeardAndANumberlessOneHearsAll()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        Dim nReceived As Integer = oSMS2GPS.NumSMSReceived
        oSMS2GPS.Contacts = New MRContacts.Contact() {New MRContacts.Contact("Auto", "3331112222")}
        TestEnv.Receive("+393334445555", TEXT_REPORT)
        TestEnv.Receive("+393331112222", TEXT_REPORT)
        ' The number 3331112222 matches the sender +393331112222, so only the second message is
        ' counted. The one-second sleep lets a late delivery of the first message show up before
        ' the count is checked again.
        Assert.True(TestEnv.WaitFor(Function() oSMS2GPS.NumSMSReceived = nReceived + 1))
        Threading.Thread.Sleep(1000)
        Assert.Equal(nReceived + 1, oSMS2GPS.NumSMSReceived)

        oSMS2GPS.Contacts = New MRContacts.Contact() {New MRContacts.Contact("Auto", "3331112222"), New MRContacts.Contact("Tutti", "")}
        ' Adding a contact with an empty number leaves only that contact, and after that a message
        ' from any sender is counted.
        Assert.Equal("Tutti", oSMS2GPS.Contacts.Single.Name)
        TestEnv.Receive("+393334445555", TEXT_REPORT)
        Assert.True(TestEnv.WaitFor(Function() oSMS2GPS.NumSMSReceived = nReceived + 2))
        oSMS2GPS.Dispose()
    End Sub

End Class
