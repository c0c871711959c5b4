' Holds one vehicle GPS fix, and a list of fixes that can be split into routes and stops. Position
' reads and writes a semicolon-separated record, with Parse and ToString mirroring each other. It
' compares by value with small tolerances in Equals and orders by DataOra through CompareTo.
' PositionCollection keeps the fixes in a List. Sort without a comparer uses the DataOra order,
' which CalcSoste needs when it measures time gaps between neighbours and merges stops with
' NMEA.Distance2P.
Imports System.Globalization

Public Class Position
    Implements System.ICloneable, IComparable(Of Position)

    Public Shared Function Empty() As Position
        Return New Position()
    End Function

    Public Enum enumPositionValid As Integer
        Unknown = 0
        Valid = 1
        Invalid = 2
    End Enum

    Public Enum enumPositionState As Integer
        Unknown = 0
        Moving = 1
        NotMoving = 2
    End Enum

    ''' <summary>
    ''' Values are bit flags combined with Or in CalcSoste: 3 is a one-point route (start and end),
    ''' 4 is a stop in mid-route, and 7 is a stop that both starts and ends its route.
    ''' </summary>
    Public Enum enumPositionType As Integer
        Normale = 0
        InizioPercorso = 1
        FinePercorso = 2
        Sosta = 4
    End Enum

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Measurements must match within 0.1, and coordinates within 0.00001 degrees. A NaN only
    ''' matches a NaN; when both are NaN the difference is NaN, so each &gt;= test is false. Every
    ''' other field, DataOra2 and PositionType included, must match exactly.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf (obj) IsNot Position Then Return False
        Dim other As Position = obj
        If Double.IsNaN(Direzione) <> Double.IsNaN(other.Direzione) Then Return False
        If Not Double.IsNaN(Direzione) AndAlso Math.Abs(Direzione - other.Direzione) >= 0.1 Then Return False
        If Double.IsNaN(Altitudine) <> Double.IsNaN(other.Altitudine) Then Return False
        If Not Double.IsNaN(Altitudine) AndAlso Math.Abs(Altitudine - other.Altitudine) >= 0.1 Then Return False
        If Not Me.VehicleName.Equals(other.VehicleName) Then Return False
        If Not Me.NumSatelliti.Equals(other.NumSatelliti) Then Return False
        If Not Me.DataOra.Equals(other.DataOra) Then Return False
        If Not Me.DataOra2.Equals(other.DataOra2) Then Return False
        If Math.Abs(Me.Longitudine - other.Longitudine) >= 0.00001 Then Return False
        If Math.Abs(Me.Latitudine - other.Latitudine) >= 0.00001 Then Return False
        If Double.IsNaN(Velocita) <> Double.IsNaN(other.Velocita) Then Return False
        If Math.Abs(Me.Velocita - other.Velocita) >= 0.1 Then Return False
        If Math.Abs(Me.Altitudine - other.Altitudine) >= 0.1 Then Return False
        If Double.IsNaN(Batteria) <> Double.IsNaN(other.Batteria) Then Return False
        If Math.Abs(Me.Batteria - other.Batteria) >= 0.1 Then Return False
        If Not Me.AlimentazioneEsterna = other.AlimentazioneEsterna Then Return False
        If Not Me.Track.Equals(other.Track) Then Return False
        If Not Me.PositionType.Equals(other.PositionType) Then Return False
        If Not Me.IsValid.Equals(other.IsValid) Then Return False
        If Not Me.GSMCell.Equals(other.GSMCell) Then Return False
        If Not Me.State.Equals(other.State) Then Return False
        Return True
    End Function

    Protected Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Copies every field; they are all value types or strings, so the copy can be changed without
    ''' touching the original.
    ''' </summary>
    Public Function Clone() As Position
        Dim result As New Position()
        result.VehicleName = Me.VehicleName
        result.NumSatelliti = Me.NumSatelliti
        result.DataOra = Me.DataOra
        result.DataOra2 = Me.DataOra2
        result.Longitudine = Me.Longitudine
        result.Latitudine = Me.Latitudine
        result.Direzione = Me.Direzione
        result.Velocita = Me.Velocita
        result.Altitudine = Me.Altitudine
        result.Batteria = Me.Batteria
        result.AlimentazioneEsterna = Me.AlimentazioneEsterna
        result.Track = Me.Track
        result.PositionType = Me.PositionType
        result.IsValid = Me.IsValid
        result.GSMCell = Me.GSMCell
        result.State = Me.State
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when there are fewer than ten fields, but a malformed number or timestamp
    ''' throws instead. Fields 10 to 13 are optional, and unknown letters in 11 and 13 leave the
    ''' value Unknown. Direzione, Velocita, Altitudine and Batteria are read as Single, so they keep
    ''' about seven significant digits. PositionType and DataOra2 are not part of the record.
    ''' </summary>
    Public Shared Function Parse(s As String) As Position
        Dim aFields() As String = s.Split(";"c)
        If aFields.Length < 10 Then Return Nothing

        'DataType 1 = GPRS ( EST;11;20090220110622;13.44732;38.08648;138.1;0.42;0;1.111;E )

        '0: nome veicolo
        '1: N.satelliti
        '2: TimeStamp
        '3: longitudine
        '4: latitudine
        '5: direzione
        '6: velocita
        '7: altitudine
        '8: batteria
        '9: alimentazione

        '10: track
        '11: IsValid
        '12: GSM Cell

        Dim p As New Position()
        p.VehicleName = aFields(0)
        p.NumSatelliti = Integer.Parse(aFields(1), System.Globalization.CultureInfo.InvariantCulture)
        p.DataOra = DateTime.ParseExact(aFields(2), "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture)
        p.Longitudine = Double.Parse(aFields(3), System.Globalization.CultureInfo.InvariantCulture)
        p.Latitudine = Double.Parse(aFields(4), System.Globalization.CultureInfo.InvariantCulture)
        p.Direzione = Single.Parse(aFields(5), System.Globalization.CultureInfo.InvariantCulture)
        p.Velocita = Single.Parse(aFields(6), System.Globalization.CultureInfo.InvariantCulture)
        p.Altitudine = Single.Parse(aFields(7), System.Globalization.CultureInfo.InvariantCulture)
        p.Batteria = Single.Parse(aFields(8), System.Globalization.CultureInfo.InvariantCulture)
        ' Only the exact text "E" means external power.
        p.AlimentazioneEsterna = (aFields(9) = "E")
        If aFields.Length > 10 Then
            p.Track = Integer.Parse(aFields(10), System.Globalization.CultureInfo.InvariantCulture)
        End If
        p.IsValid = enumPositionValid.Unknown
        If aFields.Length > 11 Then
            Select Case aFields(11)
                Case "A"
                    p.IsValid = enumPositionValid.Valid
                Case "V"
                    p.IsValid = enumPositionValid.Invalid
            End Select
        End If
        If aFields.Length > 12 Then
            p.GSMCell = aFields(12)
        End If
        p.State = enumPositionState.Unknown
        If aFields.Length > 13 Then
            Select Case aFields(13)
                Case "M"
                    p.State = enumPositionState.Moving
                Case "F"
                    p.State = enumPositionState.NotMoving
            End Select
        End If

        Return p
    End Function

    Public VehicleName As String = String.Empty
    Public NumSatelliti As Integer
    Public DataOra As DateTime


    ''' <summary>
    ''' CalcSoste sets this to the time of the last point merged into a stop; otherwise it keeps its
    ''' default value.
    ''' </summary>
    Public DataOra2 As DateTime
    Public Longitudine As Double
    Public Latitudine As Double
    Public Direzione As Double
    ''' <summary>
    ''' Knots, as GetVTGLine and GetRMCLine write it.
    ''' </summary>
    Public Velocita As Double
    Public Altitudine As Double
    Public Batteria As Double
    Public AlimentazioneEsterna As Boolean
    Public Track As Integer
    Public GSMCell As String = String.Empty
    Public PositionType As enumPositionType
    Public IsValid As enumPositionValid
    Public State As enumPositionState

    ''' <summary>
    ''' Writes the layout that Parse reads and ends with a ";" after the state field. An Unknown
    ''' validity or state is written as an empty field, which Parse maps back to Unknown.
    ''' PositionType and DataOra2 are not written, so a round trip resets them.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim result As String = Me.VehicleName & ";" & _
                               Me.NumSatelliti.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Me.DataOra.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture) & ";" & _
                               Me.Longitudine.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Me.Latitudine.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Me.Direzione.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Me.Velocita.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Me.Altitudine.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Me.Batteria.ToString(CultureInfo.InvariantCulture) & ";" & _
                               Utility.IIF(Me.AlimentazioneEsterna, "E", "B") & ";" & _
                               Me.Track.ToString(CultureInfo.InvariantCulture) & ";"
        'IsValid
        Select Case IsValid
            Case enumPositionValid.Unknown
                result &= ";"
            Case enumPositionValid.Invalid
                result &= "V;"
            Case enumPositionValid.Valid
                result &= "A;"
        End Select

        'GSMCell
        result &= Me.GSMCell & ";"
        'Posizione
        Select Case State
            Case enumPositionState.Unknown
                result &= ";"
            Case enumPositionState.Moving
                result &= "M;"
            Case enumPositionState.NotMoving
                result &= "F;"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Orders by DataOra only, so positions with the same time compare as 0. List.Sort is not
    ''' stable, so their order after Sort can change.
    ''' </summary>
    Public Function CompareTo(other As Position) As Integer Implements System.IComparable(Of Position).CompareTo
        Return Me.DataOra.CompareTo(other.DataOra)
    End Function
End Class

Public Class PositionCollection
    Private aList As List(Of Position)

    Public Sub New()
        aList = New List(Of Position)
    End Sub

    ''' <summary>
    ''' Returns the index of the new item, which is always the last one.
    ''' </summary>
    Public Function Add(ByVal Position As Position) As Integer
        aList.Add(Position)
        Return aList.Count - 1
    End Function

    ''' <summary>
    ''' An out-of-range index is ignored here, while Item throws for one.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer)
        If index >= 0 AndAlso index < aList.Count Then
            aList.RemoveAt(index)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Position
        Get
            Return aList(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return aList.Count
        End Get
    End Property

    Public Sub Clear()
        aList.Clear()
    End Sub

    ''' <summary>
    ''' Copies only the list of references. Both collections share the same Position objects, so
    ''' CalcSoste on either one changes fields seen by both.
    ''' </summary>
    Public Function Clone() As PositionCollection
        Dim Result As PositionCollection = New PositionCollection()
        For I As Integer = 0 To aList.Count - 1
            Result.Add(aList(I))
        Next
        Return Result
    End Function

    Public Sub Sort()
        aList.Sort()
    End Sub

    Public Sub Sort(comparer As IComparer(Of Position))
        aList.Sort(comparer)
    End Sub

    ''' <summary>
    ''' On sorted positions: marks where routes start and end (a gap over Main.tsNewTrackMinTime
    ''' ends one and starts the next), and joins the points of each stop (within
    ''' Main.SostaMaxDistance km of its first point, not faster than Main.SostaMaxSpeed knots,
    ''' lasting at least MinTime) into its first point, which then runs from DataOra to DataOra2.
    ''' </summary>
    Public Sub CalcSoste(ByVal MinTime As TimeSpan)
        ' The first pass resets every type to Normale, so repeated calls don't keep old flags, and
        ' then marks route starts and ends. OrElse stops IsNewTrack from reading index −1 or
        ' Count, and a lone point in its route gets InizioPercorso Or FinePercorso = 3.
        For i As Integer = 0 To aList.Count - 1
            aList(i).PositionType = Position.enumPositionType.Normale
            If i = 0 OrElse IsNewTrack(i) Then aList(i).PositionType = Position.enumPositionType.InizioPercorso
            If i = aList.Count - 1 OrElse IsNewTrack(i + 1) Then aList(i).PositionType = aList(i).PositionType Or Position.enumPositionType.FinePercorso
        Next

        Dim nStart As Integer = 0
        Do While nStart < aList.Count
            Dim oStart As Position = aList(nStart)
            Dim nEnd As Integer = nStart
            ' A speed that is not known (NaN) does not count as moving.
            If Not oStart.Velocita > Main.SostaMaxSpeed Then
                ' Distance is measured from the stop's first point, not from the previous point,
                ' so a slow drift ends the stop once it passes SostaMaxDistance.
                Do While nEnd + 1 < aList.Count AndAlso Not IsNewTrack(nEnd + 1) _
                AndAlso Not aList(nEnd + 1).Velocita > Main.SostaMaxSpeed _
                AndAlso NMEA.Distance2P(oStart, aList(nEnd + 1)) <= Main.SostaMaxDistance
                    nEnd += 1
                Loop
            End If
            ' Example: points at 0, 5, 10 and 15 minutes, all slow and close together, with
            ' MinTime of 10 minutes. nEnd reaches 3 and 15 ≥ 10, so the first point gets DataOra2
            ' at 15 minutes and the other three are removed. A run that is too short isn't merged,
            ' and each of its later points is tried again as a start.
            If nEnd > nStart AndAlso aList(nEnd).DataOra.Subtract(oStart.DataOra) >= MinTime Then
                oStart.DataOra2 = aList(nEnd).DataOra
                ' OR-ing in the last point's type carries FinePercorso over when the stop closes a
                ' route.
                oStart.PositionType = oStart.PositionType Or Position.enumPositionType.Sosta Or aList(nEnd).PositionType
                aList.RemoveRange(nStart + 1, nEnd - nStart)
            End If
            ' After a merge this lands on the first point past the stop, because the merged points
            ' were removed.
            nStart += 1
        Loop
    End Sub

    Private Function IsNewTrack(ByVal index As Integer) As Boolean
        ' The gap must be strictly larger than Main.tsNewTrackMinTime, and index must be at least
        ' 1. In a list not sorted by DataOra, negative gaps never start a route.
        Return aList(index).DataOra.Subtract(aList(index - 1).DataOra) > Main.tsNewTrackMinTime
    End Function
End Class
