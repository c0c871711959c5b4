Imports ICSharpCode.SharpZipLib.Zip

Public Class HistoryTests

    Private Shared ReadOnly dtStart As New DateTime(2026, 12, 14, 8, 0, 0)

    Public Sub New()
        TestEnv.Init()
    End Sub

    ''' <summary>
    ''' Builds a point at the given minute after dtStart with a fixed longitude of 9.19, so each
    ''' test varies only time, latitude and speed.
    ''' </summary>
    Private Shared Function At(ByVal nMinutes As Integer, ByVal nLatitude As Double, ByVal nSpeed As Double) As Position
        Dim oPosition As New Position
        oPosition.DataOra = dtStart.AddMinutes(nMinutes)
        oPosition.Latitudine = nLatitude
        oPosition.Longitudine = 9.19
        oPosition.Velocita = nSpeed
        ' No altitude, as the parser leaves it for a message without one.
        oPosition.Altitudine = Double.NaN
        Return oPosition
    End Function

    ''' <summary>
    ''' Route 1: moving, stopped from minute 10 to 30, moving; two hours later route 2, two points.
    ''' </summary>
    Private Shared Function TwoRoutes() As PositionCollection
        ' The points fall at minutes 0, 10, 20, 30 and 40, then 160 and 170. The 120-minute gap
        ' after minute 40 is what the tests expect to split route 1 from route 2.
        Dim aPositions As New PositionCollection
        For Each oPosition As Position In New Position() {
                At(0, 45.4, 20), At(10, 45.45, 0), At(20, 45.4502, 1), At(30, 45.4501, 0), At(40, 45.5, 25),
                At(160, 45.6, 30), At(170, 45.7, 30)}
            aPositions.Add(oPosition)
        Next
        Return aPositions
    End Function

    <Fact>
    Public Sub CalcSosteMarksTheRoutesAndJoinsAStopIntoOnePoint()
        Dim aPositions As PositionCollection = TwoRoutes()
        ' With a 15-minute minimum, the stopped points at minutes 10, 20 and 30 (speeds 0, 1, 0,
        ' latitudes within 0.0002°) span 20 minutes and merge into one Sosta. The 7 points become
        ' 5: start, stop, end at 40, start at 160, end at 170.
        aPositions.CalcSoste(New TimeSpan(0, 15, 0))
        Assert.Equal(5, aPositions.Count)
        Assert.Equal(Position.enumPositionType.InizioPercorso, aPositions(0).PositionType)
        Assert.Equal(Position.enumPositionType.Sosta, aPositions(1).PositionType)
        Assert.Equal(dtStart.AddMinutes(10), aPositions(1).DataOra)
        Assert.Equal(dtStart.AddMinutes(30), aPositions(1).DataOra2)
        Assert.Equal(Position.enumPositionType.FinePercorso, aPositions(2).PositionType)
        Assert.Equal(Position.enumPositionType.InizioPercorso, aPositions(3).PositionType)
        Assert.Equal(Position.enumPositionType.FinePercorso, aPositions(4).PositionType)
    End Sub

    <Fact>
    Public Sub AStopShorterThanTheMinimumOrTooFarOrTooFastIsNoStop()
        Dim aPositions As PositionCollection = TwoRoutes()
        ' The same stop lasts 20 minutes, which is under the 30-minute minimum, so nothing merges.
        aPositions.CalcSoste(New TimeSpan(0, 30, 0))
        Assert.Equal(7, aPositions.Count)

        aPositions = New PositionCollection
        ' Two stopped points lie 0.002° of latitude apart, followed by one moving point, and the
        ' test expects none of them to become a stop.
        aPositions.Add(At(0, 45.4, 0))
        aPositions.Add(At(20, 45.402, 0))
        aPositions.Add(At(40, 45.4, 10))
        aPositions.CalcSoste(New TimeSpan(0, 5, 0))
        Assert.Equal(3, aPositions.Count)
        For i As Integer = 0 To aPositions.Count - 1
            ' PositionType holds flags, so the Sosta bit is tested with And.
            Assert.Equal(0, aPositions(i).PositionType And Position.enumPositionType.Sosta)
        Next
    End Sub

    <Fact>
    Public Sub AStopAtTheEndOfARouteIsAlsoItsEnd()
        Dim aPositions As New PositionCollection
        aPositions.Add(At(0, 45.4, 20))
        aPositions.Add(At(10, 45.45, 0))
        aPositions.Add(At(30, 45.45, 0))
        ' Points at minutes 10 and 30 stand at one place for 20 minutes and merge into a single
        ' point that is both Sosta and FinePercorso, so 3 points become 2.
        aPositions.CalcSoste(New TimeSpan(0, 15, 0))
        Assert.Equal(2, aPositions.Count)
        Assert.Equal(Position.enumPositionType.Sosta Or Position.enumPositionType.FinePercorso, aPositions(1).PositionType)
    End Sub

    <Fact>
    Public Sub ATrackIsExportedAsKmzAndAsKml()
        Dim aPositions As PositionCollection = TwoRoutes()
        aPositions.CalcSoste(New TimeSpan(0, 15, 0))
        Dim sFile As String = Path.Combine(Config.GetApplicationDataFolder(), "Viaggio.kmz")
        Assert.True(Google.GeneraFilePercorso(sFile, "Viaggio & ritorno", aPositions, Nothing))

        Dim sKml As String
        Using oZip As New ZipFile(sFile)
            Assert.Equal(1, oZip.Count)
            Assert.Equal("Viaggio.kml", oZip(0).Name)
            Using oReader As New StreamReader(oZip.GetInputStream(oZip(0)))
                sKml = oReader.ReadToEnd
            End Using
        End Using
        Dim aNames() As String = Text.RegularExpressions.Regex.Matches(sKml, "<name>([^<]*)</name>").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToArray
        Assert.Equal(New String() {"INIZIO PERCORSO 1", "SOSTA 1.1", "FINE PERCORSO 1", "INIZIO PERCORSO 2", "FINE PERCORSO 2"}, aNames.Skip(aNames.Length - 5).ToArray)
        ' Well-formed, with the name's "&" escaped, and a missing altitude written as 0.
        Dim oKml As New Xml.XmlDocument
        oKml.LoadXml(sKml)
        Assert.Equal("Viaggio & ritorno", oKml.GetElementsByTagName("name")(0).InnerText)
        Assert.DoesNotContain("NaN", sKml)
        ' Each coordinate is written as longitude, latitude, altitude, followed by a carriage
        ' return.
        Assert.Contains("9.19,45.4,0" & Chars.Return, sKml)

        Dim sKmlFile As String = Path.ChangeExtension(sFile, ".kml")
        Assert.True(Google.GeneraFilePercorso(sKmlFile, "Viaggio & ritorno", aPositions, Nothing))
        ' A .kml name gives the same text as the zip entry, written unzipped.
        Assert.Equal(sKml, File.ReadAllText(sKmlFile))
    End Sub

    <Fact>
    Public Sub TheHistoryIsWalkedAndDeletedRecordByRecord()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        For Each sText As String In New String() {"uno", "due", "tre"}
            oSMS2GPS.AnalyzeSMS(sText, "+393331112222")
        Next
        Dim oLast As SMSLog = SMSLog.LastSMS
        Dim oMiddle As SMSLog = oLast.Previous
        ' EndsWith is used because the stored Message starts with a header.
        Assert.EndsWith("due", oMiddle.Message)
        Assert.False(oLast.HasNext)
        Assert.Null(oLast.Next)

        ' Deleting the middle record joins its neighbours, so the last record's Previous is now
        ' "uno".
        Assert.True(oMiddle.Delete())
        Assert.EndsWith("uno", oLast.Previous.Message)
        Assert.EndsWith("tre", oLast.Previous.Next.Message)
    End Sub

End Class
