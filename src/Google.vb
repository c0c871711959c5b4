Imports System.IO

''' <summary>
''' Shared helpers that turn a vehicle's list of positions into a KML document and save it either as
''' plain text or zipped as KMZ, with progress reports that a caller can use to cancel.
''' </summary>
Public Class Google
    ''' <summary>
    ''' Progress data passed to a ProgressHandler: the index just written, the total point count,
    ''' and a flag the handler can set to ask the writer to stop.
    ''' </summary>
    Public Class ProgressEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Current and Total are fixed here and read-only afterwards. Only UserStop can change once
        ''' the object exists.
        ''' </summary>
        Sub New(ByVal Current As Integer, ByVal Total As Integer)
            Me.nCurrent = Current
            Me.nTotal = Total
        End Sub

        ''' <summary>
        ''' The one writable member. GeneraFilePercorso reads it right after each handler call, so
        ''' setting it inside the handler is enough to cancel.
        ''' </summary>
        Public UserStop As Boolean

        Public ReadOnly Property Current() As Integer
            Get
                Return Me.nCurrent
            End Get
        End Property

        Public ReadOnly Property Total() As Integer
            Get
                Return Me.nTotal
            End Get
        End Property

        Private nCurrent As Integer
        Private nTotal As Integer
    End Class
    ''' <summary>
    ''' Passed to GeneraFilePercorso as an argument rather than raised as an event. The sender
    ''' argument is Nothing on every call made there.
    ''' </summary>
    Public Delegate Sub ProgressHandler(ByVal sender As Object, ByVal e As ProgressEventArgs)

    Public Shared Function GetIconRef(ByVal IconIndex As Integer) As String
        ' Icons come in pages of 64, numbered from 2. Index 70 gives page 3, icon 6, and index
        ' 63 gives page 2, icon 63.
        Dim nPage As Integer = IconIndex \ 64 + 2
        ' For a non-negative index this is the remainder of dividing by 64, so nIcon stays in the
        ' range 0 to 63.
        Dim nIcon As Integer = IconIndex - (((nPage - 2) * 64))

        ' The page is passed as format argument {0} and the icon as {1}, so the configured format
        ' string decides how they appear in the link.
        Return String.Format(Main.Google_TrackIconRef, nPage, nIcon)
    End Function

    ''' <summary>
    ''' Writes the XML declaration and opens the kml and Document elements without closing them, so
    ''' the caller must write the closing tags. It also defines four icon styles and four style
    ''' maps. Placemarks pick one of these through styleUrl "#PointStyleMap_Default", "_Start",
    ''' "_End" or "_Stop", so renaming an id here means changing the matching styleUrl text in
    ''' GeneraFilePercorso.
    ''' </summary>
    Private Shared Sub InsertHeader(ByVal VehicleName As String, ByVal Writer As StreamWriter)
        With Writer
            .WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
            .WriteLine("<kml xmlns=""http://earth.google.com/kml/2.1"">")
            .WriteLine("    <Document>")
            ' Escaping turns characters such as & and < into entities, so a vehicle name like
            ' "A&B" does not break the XML.
            .WriteLine("        <name>" & System.Security.SecurityElement.Escape(VehicleName) & "</name>")
            .WriteLine("        <visibility>1</visibility>")

            .WriteLine("        <Style id=""icon_Default"">")
            .WriteLine("                <IconStyle>")
            .WriteLine("                    <Icon>")
            ' Each of the four styles gets its icon from a configured index in Main, turned into a
            ' link by GetIconRef.
            .WriteLine("                        <href>" & GetIconRef(Main.Google_TrackIcon_Default) & "</href>")
            .WriteLine("                    </Icon>")
            .WriteLine("                </IconStyle>")
            .WriteLine("        </Style>")

            .WriteLine("        <Style id=""icon_Start"">")
            .WriteLine("                <IconStyle>")
            .WriteLine("                    <Icon>")
            .WriteLine("                        <href>" & GetIconRef(Main.Google_TrackIcon_Start) & "</href>")
            .WriteLine("                    </Icon>")
            .WriteLine("                </IconStyle>")
            .WriteLine("        </Style>")

            .WriteLine("        <Style id=""icon_End"">")
            .WriteLine("                <IconStyle>")
            .WriteLine("                    <Icon>")
            .WriteLine("                        <href>" & GetIconRef(Main.Google_TrackIcon_End) & "</href>")
            .WriteLine("                    </Icon>")
            .WriteLine("                </IconStyle>")
            .WriteLine("        </Style>")

            .WriteLine("        <Style id=""icon_Stop"">")
            .WriteLine("                <IconStyle>")
            .WriteLine("                    <Icon>")
            .WriteLine("                        <href>" & GetIconRef(Main.Google_TrackIcon_Stop) & "</href>")
            .WriteLine("                    </Icon>")
            .WriteLine("                </IconStyle>")
            .WriteLine("        </Style>")

            ' Normal and highlight point to the same style, so the icon does not change on
            ' hover.
            .WriteLine("        <StyleMap id=""PointStyleMap_Default"">")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>normal</key>")
            .WriteLine("                <styleUrl>#icon_Default</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>highlight</key>")
            .WriteLine("                <styleUrl>#icon_Default</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("        </StyleMap>")

            .WriteLine("        <StyleMap id=""PointStyleMap_Start"">")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>normal</key>")
            .WriteLine("                <styleUrl>#icon_Start</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>highlight</key>")
            .WriteLine("                <styleUrl>#icon_Start</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("        </StyleMap>")

            .WriteLine("        <StyleMap id=""PointStyleMap_End"">")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>normal</key>")
            .WriteLine("                <styleUrl>#icon_End</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>highlight</key>")
            .WriteLine("                <styleUrl>#icon_End</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("        </StyleMap>")

            .WriteLine("        <StyleMap id=""PointStyleMap_Stop"">")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>normal</key>")
            .WriteLine("                <styleUrl>#icon_Stop</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("            <Pair>")
            .WriteLine("                <key>highlight</key>")
            .WriteLine("                <styleUrl>#icon_Stop</styleUrl>")
            .WriteLine("            </Pair>")
            .WriteLine("        </StyleMap>")
        End With
    End Sub

    ''' <summary>
    ''' Adds a screen overlay that shows logo.png. KML resolves that relative href against the
    ''' location of the KML file, so the image must sit next to it.
    ''' </summary>
    Private Shared Sub InsertLogo(ByVal Writer As StreamWriter)
        With Writer
            .WriteLine("        <ScreenOverlay>")
            .WriteLine("            <name>" & Config.AppName & "</name>")
            .WriteLine("            <visibility>1</visibility>")
            .WriteLine("            <Icon><href>logo.png</href></Icon>")
            ' Anchors the logo's top-left corner to the top-left of the screen.
            .WriteLine("            <overlayXY x=""0"" y=""1"" xunits=""fraction"" yunits=""fraction""/>")
            .WriteLine("            <screenXY x=""0"" y=""1"" xunits=""fraction"" yunits=""fraction""/>")
            .WriteLine("        </ScreenOverlay>")
        End With
    End Sub

    ''' <summary>
    ''' Each channel becomes exactly two lowercase hex digits, so the result is always eight
    ''' characters long.
    ''' </summary>
    Private Shared Function GetColorName(ByVal Color As System.Drawing.Color) As String
        ' KML colours are aabbggrr, that is alpha, blue, green, red. Opaque red (A=255, R=255)
        ' gives "ff0000ff".
        Return Color.A.ToString("x2") & Color.B.ToString("x2") & Color.G.ToString("x2") & Color.R.ToString("x2")
    End Function

    ''' <summary>
    ''' Used for both the track line and each point placemark, so a point always sits exactly on the
    ''' drawn track.
    ''' </summary>
    Private Shared Function GetCoordinates(ByVal Position As Position) As String
        ' KML wants longitude before latitude. InvariantCulture keeps the decimal point a "." on
        ' any locale, since "," separates the values. A missing altitude (NaN) is written as 0, the
        ' ground the track is clamped to.
        With Position
            Return .Longitudine.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & .Latitudine.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & If(Double.IsNaN(.Altitudine), 0d, .Altitudine).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End With
    End Function

    ''' <summary>
    ''' Builds the document in three parts. First comes the header, then a folder with one line
    ''' through all positions plus total time and length, then a folder with one placemark per
    ''' position, described by its type. The text is then written to FileName, zipped when the
    ''' extension is .kmz. Returns True only when the file was fully written. It returns False when
    ''' a progress handler cancels or when writing the file throws.
    ''' </summary>
    Public Shared Function GeneraFilePercorso(ByVal FileName As String, ByVal VehicleName As String, ByVal Positions As PositionCollection, ByVal ProcessProc As ProgressHandler) As Boolean
        Dim bIsKMZ As Boolean
        Dim fs As FileStream
        ' The whole document is built in memory first, so the target file is created only
        ' after generation ends. A cancelled run leaves an existing file untouched.
        Dim ms As New MemoryStream()
        ' Encoding.UTF8 puts a byte-order mark at the start of the stream, and the text matches
        ' the UTF-8 encoding declared in the header.
        Dim sw As New StreamWriter(ms, System.Text.Encoding.UTF8)
        Dim sDescr As String
        Dim sCaption As String
        Dim sStyleUrl As String
        Dim sVisibility As String
        Dim dtInizio As Date
        Dim dtInizioPercorso As Date
        ' Length of the current route only. It is reset at each route start and reported at the
        ' route's end, while nLunghezza sums the whole track.
        Dim nLunghezzaPercorso As Double
        ' Stops counted inside the current route. A route start resets it, and a route end reports
        ' it.
        Dim nSosteTotali As Integer
        ' Number of route starts seen so far. It numbers start, end and stop captions, so every
        ' point after the first start carries that route's number.
        Dim nPercorsiTotali As Integer
        Dim nPercorsoCorrente As Integer
        Dim nLunghezza As Double = 0d
        Dim tsInterval As TimeSpan
        Dim sColor As String

        ' Lines end with a carriage return only.
        sw.NewLine = Chars.Return

        ' Case-insensitive. Any extension other than .kmz gets plain KML.
        bIsKMZ = Path.GetExtension(FileName).Trim().ToUpper = ".KMZ"
        ' Computed once and used for both LineStyle and PolyStyle, so the line and any filled area
        ' share one colour.
        sColor = GetColorName(Main.Google_TrackColor)

        'Inserisci l'header
        InsertHeader(VehicleName, sw)
        ' Everything from here on is written inside the Document element that InsertHeader left
        ' open.
        With sw
            'Inserisci il pprimo folder
            .WriteLine("        <Folder>")
            .WriteLine("            <name>" & Language.LRS(146, "Percorso") & "</name>")
            'Metti il tratto
            .WriteLine("            <Placemark>")
            .WriteLine("                <name>" & Language.LRS(147, "Percorso del veicolo") & " " & System.Security.SecurityElement.Escape(VehicleName) & "</name>")
            .WriteLine("                <Style>")
            .WriteLine("                    <LineStyle>")
            .WriteLine("                        <color>" & sColor & "</color>")
            .WriteLine("                        <width>" & Main.Google_TrackWidth.ToString() & "</width>")
            .WriteLine("                    </LineStyle>")
            .WriteLine("                    <PolyStyle>")
            .WriteLine("                        <color>" & sColor & "</color>")
            .WriteLine("                    </PolyStyle>")
            .WriteLine("                </Style>")
            .WriteLine("                <LineString>")
            .WriteLine("                    <extrude>0</extrude>")
            ' Tessellate together with clampToGround makes the line follow the terrain between
            ' points instead of cutting straight through it.
            .WriteLine("                    <tessellate>1</tessellate>")
            .WriteLine("                    <altitudeMode>clampToGround</altitudeMode>")
            .WriteLine("                    <coordinates>")

            ' The first pass writes every position as one coordinate line, in collection order,
            ' while summing the total distance and taking the time span from first to last point.
            ' With an empty collection the coordinates element stays empty, the time is 0h 0min
            ' 0sec and the length is 0.0km.
            For nPercorsoCorrente = 0 To Positions.Count - 1
                With Positions.Item(nPercorsoCorrente)
                    If nPercorsoCorrente = 0 Then
                        dtInizio = .DataOra
                    ElseIf nPercorsoCorrente = Positions.Count - 1 Then
                        ' Total time spans from the first to the last point. With a single
                        ' point it stays zero.
                        tsInterval = .DataOra.Subtract(dtInizio)
                    End If
                    If nPercorsoCorrente > 0 Then
                        ' The distance between each pair of neighbouring points is added,
                        ' including the step into a route start. The per-route lengths in the
                        ' second pass leave that step out, so they can add up to less than this
                        ' total.
                        nLunghezza += NMEA.Distance2P(Positions.Item(nPercorsoCorrente), Positions.Item(nPercorsoCorrente - 1))
                    End If
                    sw.WriteLine("                        " & GetCoordinates(Positions.Item(nPercorsoCorrente)))
                End With
            Next

            .WriteLine("                    </coordinates>")
            .WriteLine("                </LineString>")

            .WriteLine("                <description>")
            ' Hours come from TotalHours, so a day does not wrap: 1 day 2 h 5 min prints as
            ' "26h 5min 0sec".
            .WriteLine("                    " & Language.LRS(148, "Tempo totale") & " = " & Math.Floor(tsInterval.TotalHours).ToString("0") & "h " & tsInterval.Minutes.ToString("0") & "min " & tsInterval.Seconds.ToString("0") & "sec - " & Language.LRS(149, "Lunghezza percorso") & " " & nLunghezza.ToString("0.0") & "km")
            .WriteLine("                </description>")
            .WriteLine("            </Placemark>")
            .WriteLine("        </Folder>")

            'Metti i punti
            .WriteLine("        <Folder>")
            ' The second pass writes one placemark for every position, whatever its type, inside a
            ' folder of points.
            .WriteLine("            <name>" & Language.LRS(150, "Punti") & "</name>")
            ' Both counters restart at zero here. nLunghezzaPercorso relies on its default of zero
            ' until the first route start resets it.
            nSosteTotali = 0
            nPercorsiTotali = 0
            For nPercorsoCorrente = 0 To Positions.Count - 1
                With Positions.Item(nPercorsoCorrente)
                    ' sDescr is cleared for each point so text never carries over. Caption, style
                    ' and visibility are set in every branch below.
                    sDescr = String.Empty
                    ' The segment leading into a route start is not counted, so each route's
                    ' length covers only its own points.
                    If .PositionType <> Position.enumPositionType.InizioPercorso AndAlso nPercorsoCorrente > 0 Then
                        ' Adds the step from the previous point unless this point starts a route.
                        ' For points A, B, C where C starts a route, the A-B step counts and the
                        ' B-C step does not.
                        nLunghezzaPercorso += NMEA.Distance2P(Positions.Item(nPercorsoCorrente), Positions.Item(nPercorsoCorrente - 1))
                    End If

                    ' PositionType is a set of flags and the checks below run in order. With
                    ' several flags the last match sets caption and style, and a start resets
                    ' the stop count before a stop on the same point is counted.
                    Select Case .PositionType
                        ' Select Case compares the whole value, so this branch runs only when
                        ' PositionType is exactly Normale. Any combination of flags goes to Case
                        ' Else. Points are numbered from 1, so index 0 is captioned "PUNTO 1".
                        Case Position.enumPositionType.Normale
                            sVisibility = "1"
                            sCaption = Language.LRS(145, "PUNTO") & " " & (nPercorsoCorrente + 1).ToString()
                            ' DataOra is converted with ToLocalTime before formatting, and the
                            ' same conversion is used for the timestamp of start, end and stop
                            ' points.
                            sDescr = .DataOra.ToLocalTime().ToShortDateString() & " " & .DataOra.ToLocalTime().ToLongTimeString() & Chars.CRLF()
                            ' NaN marks a missing reading, and that line is left out.
                            If Not Double.IsNaN(.Velocita) Then
                                ' Speed is stored in knots and shown in km/h.
                                sDescr &= Language.LRS(19, "Velocità") & ": " & NMEA.KnotsToKmh(.Velocita).ToString("0") & " km/h" & Chars.CRLF()
                            End If
                            If Not Double.IsNaN(.Altitudine) Then
                                ' Altitude is shown in metres with one decimal, for example
                                ' 123.456 as "123.5".
                                sDescr &= Language.LRS(151, "Altitudine") & ": " & .Altitudine.ToString("0.0") & " m (s.l.m.)" & Chars.CRLF()
                            End If

                            sStyleUrl = "PointStyleMap_Default"

                        ' Caption and style start empty, so a point with none of the start, end or
                        ' stop flags gets an empty name and the styleUrl "#".
                        Case Else
                            sVisibility = "1"
                            sCaption = String.Empty
                            sStyleUrl = String.Empty

                            ' A route start increases the route number and resets the stop count
                            ' and length. It also records the start time that the matching end
                            ' uses to compute the duration.
                            If (.PositionType And Position.enumPositionType.InizioPercorso) = Position.enumPositionType.InizioPercorso Then
                                nPercorsiTotali += 1
                                sCaption = Language.LRS(142, "INIZIO PERCORSO") & " " & nPercorsiTotali.ToString()
                                sDescr = String.Empty
                                nSosteTotali = 0
                                nLunghezzaPercorso = 0d
                                dtInizioPercorso = Positions.Item(nPercorsoCorrente).DataOra

                                sStyleUrl = "PointStyleMap_Start"
                            End If

                            If (.PositionType And Position.enumPositionType.FinePercorso) = Position.enumPositionType.FinePercorso Then
                                ' Uses the current route number, so an end shares its number with
                                ' the start before it.
                                sCaption = Language.LRS(143, "FINE PERCORSO") & " " & nPercorsiTotali.ToString()
                                sDescr = Language.LRS(149, "Lunghezza percorso") & ": " & nLunghezzaPercorso.ToString("0.0") & " km" & Chars.CRLF()
                                ' TimeSpan.ToString gives "hh:mm:ss" below a day, for example
                                ' "01:02:03". From one day up it adds a day prefix, as in
                                ' "1.02:03:04".
                                sDescr &= Language.LRS(152, "Durata del percorso") & " (hh:mm:ss): " & Positions.Item(nPercorsoCorrente).DataOra.Subtract(dtInizioPercorso).ToString() & Chars.CRLF()
                                sDescr &= Language.LRS(153, "Numero di soste") & ": " & nSosteTotali.ToString() & Chars.CRLF()

                                sStyleUrl = "PointStyleMap_End"
                            End If

                            ' Checked after the start block, so a point flagged as both start and
                            ' stop is counted as stop 1 of the new route.
                            If (.PositionType And Position.enumPositionType.Sosta) = Position.enumPositionType.Sosta Then
                                nSosteTotali += 1
                                ' Numbered as route.stop, so "SOSTA 2.3" is the third stop of
                                ' the second route.
                                sCaption = "SOSTA " & nPercorsiTotali.ToString() & "." & nSosteTotali.ToString()
                                ' The stop lasts from DataOra to DataOra2.
                                sDescr = Language.LRS(154, "Durata della sosta") & " (hh:mm:ss): " & .DataOra2.Subtract(.DataOra).ToString() & Chars.CRLF()

                                ' The stop style overrides any start or end style set above on the
                                ' same point, matching the caption it overrides.
                                sStyleUrl = "PointStyleMap_Stop"
                            End If

                            ' Every non-normal point ends its description with its local date and
                            ' time, after any start, end or stop text.
                            sDescr &= .DataOra.ToLocalTime().ToShortDateString() & " " & .DataOra.ToLocalTime().ToLongTimeString() & Chars.CRLF()
                    End Select

                    sw.WriteLine("            <Placemark>")
                    sw.WriteLine("                <name>" & sCaption & "</name>")
                    sw.WriteLine("                <description>")
                    ' The description text may span several lines, since each part above ends with
                    ' its own line break.
                    sw.WriteLine("                    " & sDescr)
                    sw.WriteLine("                </description>")
                    ' Every branch sets this to "1", so all points are visible when the file
                    ' opens.
                    sw.WriteLine("                <visibility>" & sVisibility & "</visibility>")
                    sw.WriteLine("                <styleUrl>#" & sStyleUrl & "</styleUrl>")
                    sw.WriteLine("                <Point>")
                    sw.WriteLine("                    <coordinates>")
                    sw.WriteLine("                        " & GetCoordinates(Positions.Item(nPercorsoCorrente)))
                    sw.WriteLine("                    </coordinates>")
                    sw.WriteLine("                </Point>")
                    sw.WriteLine("            </Placemark>")
                End With
                'Invia gli eventi di notifica del processo
                If nPercorsoCorrente / 25d = nPercorsoCorrente \ 25 AndAlso Not ProcessProc Is Nothing Then
                    ' A new argument object is made for each report, so a UserStop value never
                    ' carries over from an earlier call.
                    Dim e As New ProgressEventArgs(nPercorsoCorrente, Positions.Count)
                    ProcessProc.Invoke(Nothing, e)
                    ' A listener sets UserStop to cancel. The function then returns False and
                    ' the file is never opened.
                    If e.UserStop Then
                        ' Closing the writer also closes the memory stream. No FileStream has been
                        ' created yet, so nothing reaches disk.
                        sw.Flush()
                        sw.Close()
                        Return False
                    End If
                End If
            Next
            .WriteLine("        </Folder>")

            .WriteLine("    </Document>")
            .WriteLine("</kml>")
        End With
        ' Pushes any text still buffered in the writer into ms. Without this, ms.Length below
        ' would miss the end of the document.
        sw.Flush()

        Dim bRet As Boolean = False
        fs = Nothing
        Try

            ' FileMode.Create replaces an existing file, and FileShare.None keeps other processes
            ' from opening it while it is being written.
            fs = New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.None)
            If bIsKMZ Then
                ' A KMZ holds a single entry, named after the target file with a .kml
                ' extension.
                Dim zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(Path.GetFileNameWithoutExtension(FileName) & ".kml")
                Dim zipStream As ICSharpCode.SharpZipLib.Zip.ZipOutputStream = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(fs)

                zipStream.PutNextEntry(zipEntry)
                ' GetBuffer may return more bytes than were written, so only ms.Length bytes
                ' are copied.
                zipStream.Write(ms.GetBuffer(), 0, Convert.ToInt32(ms.Length))
                zipStream.Flush()
                ' Finish writes the zip's central directory. Without it the archive cannot be
                ' read.
                zipStream.Finish()
                zipStream.Close()
            Else
                ' Plain KML is the memory buffer copied byte for byte, including the UTF-8
                ' byte-order mark.
                fs.Write(ms.GetBuffer(), 0, Convert.ToInt32(ms.Length))
                fs.Flush()
            End If
            ' Reached only after every write above has succeeded, so any exception leaves the
            ' result False.
            bRet = True

        Catch ex As Exception
            ' Errors are shown to the user and become a False result instead of propagating.
            MessageBox.Show(ex.Message, Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

        End Try

        ' Runs after both success and a caught failure, so the memory buffer is released either
        ' way.
        If Not sw Is Nothing Then
            ' Closing the writer also closes the memory stream.
            sw.Close()
        End If
        ' fs is still Nothing when the FileStream constructor itself threw, for example because
        ' the path is invalid or the file is locked.
        If Not fs Is Nothing Then
            fs.Close()
        End If

        ' True means the file was fully written. False covers both a failed write and, through the
        ' earlier return, a cancelled run.
        Return bRet
    End Function

End Class
