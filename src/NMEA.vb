Imports System.Text

Public Class NMEA

    ''' <summary>
    ''' XORs the ASCII code of every character and returns "*" plus two upper-case hex digits, e.g.
    ''' "AB" gives &amp;H41 Xor &amp;H42 = 3, so "*03". Characters outside ASCII count as "?"
    ''' (&amp;H3F). Pass only the text between $ and *, as GetNMEALine does.
    ''' </summary>
    Public Shared Function CalcCRC(ByVal Command As String) As String
        Dim nCRC As Byte
        nCRC = 0
        For i As Integer = 0 To Command.Length - 1
            nCRC = nCRC Xor Encoding.ASCII.GetBytes(Command.Chars(i))(0)
        Next i
        Return "*" & nCRC.ToString("x").PadLeft(2, "0"c).ToUpper
    End Function

    ''' <summary>
    ''' Returns 0.0 when the text is blank or unreadable, which can't be told apart from the
    ''' equator; use the Boolean overload to detect a failure.
    ''' </summary>
    Public Shared Function NMEALatitudeToDouble(s As String) As Double
        Dim result As Double
        If NMEALatitudeToDouble(s, result) Then
            Return result
        Else
            Return 0.0
        End If
    End Function

    ''' <summary>
    ''' The invariant culture keeps "." as the decimal separator when NMEA numbers are parsed and
    ''' formatted, whatever the device's regional settings.
    ''' </summary>
    Private Shared provider As System.IFormatProvider = System.Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Reads ddmm.mmmm with an optional leading "-": two digits of degrees, and the rest is
    ''' minutes. Example: "4500.8120" gives 45 + 0.812/60 = 45.013533. Hemisphere letters aren't
    ''' read, so south must arrive as a sign. Returns False on blank text or on any parse or
    ''' Substring failure, and Value is then left as the caller set it.
    ''' </summary>
    Public Shared Function NMEALatitudeToDouble(s As String, ByRef Value As Double) As Boolean
        If s.Trim.Length = 0 Then Return False
        Try
            If s.StartsWith("-") Then
                Value = -(Integer.Parse(s.Substring(1, 2)) + Double.Parse(s.Substring(3), provider) / 60.0)
            Else
                Value = Integer.Parse(s.Substring(0, 2)) + Double.Parse(s.Substring(2), provider) / 60.0
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' As with latitude, 0.0 also stands for blank or unreadable text.
    ''' </summary>
    Public Shared Function NMEALongitudeToDouble(s As String) As Double
        Dim result As Double
        If NMEALongitudeToDouble(s, result) Then
            Return result
        Else
            Return 0.0
        End If
    End Function

    ''' <summary>
    ''' Same scheme with three digits of degrees: "00950.4666" gives 9 + 50.4666/60 = 9.84111.
    ''' </summary>
    Public Shared Function NMEALongitudeToDouble(s As String, ByRef Value As Double) As Boolean
        If s.Trim.Length = 0 Then Return False
        Try
            If s.StartsWith("-") Then
                Value = -(Integer.Parse(s.Substring(1, 3)) + Double.Parse(s.Substring(4), provider) / 60.0)
            Else
                Value = Integer.Parse(s.Substring(0, 3)) + Double.Parse(s.Substring(3), provider) / 60.0
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Emits the hemisphere as a separate ",N" or ",S" field instead of a sign, so its output can't
    ''' be passed straight back to NMEALatitudeToDouble; 45.013533 gives "4500.8120,N", and 0 counts
    ''' as N.
    ''' </summary>
    Public Shared Function DoubleToNMEALatitude(n As Double) As String
        Dim sign As String
        If n < 0.0 Then
            n = -n
            sign = "S"
        Else
            sign = "N"
        End If
        Dim gradi As String = Math.Floor(n).ToString("00", provider)
        Dim minuti As Double = (n - Math.Floor(n)) * 60.0
        Return gradi & minuti.ToString("00.0000", provider) & "," & sign
    End Function

    ''' <summary>
    ''' Longitude version with three degree digits and E/W; -9.84111 gives "00950.4666,W".
    ''' </summary>
    Public Shared Function DoubleToNMEALongitude(n As Double) As String
        Dim sign As String
        If n < 0.0 Then
            n = -n
            sign = "W"
        Else
            sign = "E"
        End If
        Dim gradi As String = Math.Floor(n).ToString("000", provider)
        Dim minuti As Double = (n - Math.Floor(n)) * 60.0
        Return gradi & minuti.ToString("00.0000", provider) & "," & sign
    End Function

    Public Shared Function DateTimeToNMEADateTime(d As DateTime) As String
        ' Writes "ddMMyy,HHmmss", the NMEA order that NMEADateTimeToDateTime reads.
        Return d.ToString("ddMMyy") & "," & d.ToString("HHmmss")
    End Function

    Public Shared Function NMEADateTimeToDateTime(sDate As String, sTime As String) As Date
        ' A missing date reads as 1 January 2000, a missing time as midnight.
        If sDate.Trim.Length = 0 Then sDate = "010100"
        If sTime.Trim.Length = 0 Then sTime = "000000"
        ' Rearranges ddMMyy into MM/dd/yy because the invariant culture reads the month first.
        ' Substring(4) keeps the seconds with any fraction, so "145958.000" becomes 14:59:58.000.
        ' A non-blank date shorter than six characters, or a time shorter than four, throws from
        ' Substring.
        Return Convert.ToDateTime(sDate.Substring(2, 2) & "/" & sDate.Substring(0, 2) & "/" & sDate.Substring(4, 2) & " " & _
                      sTime.Substring(0, 2) & ":" & sTime.Substring(2, 2) & ":" & sTime.Substring(4), provider)
    End Function

    Public Shared Function GetNMEALine(ByVal Data As String) As String
        ' Example: Data "AB" gives "$AB*03" plus CRLF. Data must not start with "$", or the
        ' checksum would include it.
        Return ("$" & Data & CalcCRC(Data)) & Chars.CRLF
    End Function

    ''' <summary>
    ''' GGA body: time with milliseconds, then latitude and longitude with three decimals of
    ''' minutes. It continues with fix quality 1, a two-digit satellite count, dilution 1.0 and
    ''' altitude in metres. The geoid and differential fields are left blank and the station is
    ''' 0000.
    ''' </summary>
    Public Shared Function GetGGALine(Position As Position) As String
        Dim s As String
        s = "GPGGA," & Position.DataOra.ToString("HHmmss.fff", System.Globalization.CultureInfo.InvariantCulture) & ","
        Dim temp_latitude As Double
        temp_latitude = Math.Abs(Position.Latitudine) ' degrees into minutes
        Dim sign As String
        If Position.Latitudine < 0 Then sign = "S" Else sign = "N"
        ' Degrees are the whole part of the absolute value, and minutes are the fraction times 60;
        ' -33.5 writes "3330.000,S".
        s = s & Math.Floor(temp_latitude).ToString("00", System.Globalization.CultureInfo.InvariantCulture) _
                & (((temp_latitude - Math.Floor(temp_latitude)) * 60.0).ToString("00.000", System.Globalization.CultureInfo.InvariantCulture)) & "," & sign & ","
        Dim temp_longitude As Double
        temp_longitude = Math.Abs(Position.Longitudine) ' degrees into minutes
        If Position.Longitudine < 0 Then sign = "W" Else sign = "E"
        ' NMEA longitudes have 3 digits of degrees
        s = s & Math.Floor(temp_longitude).ToString("000", System.Globalization.CultureInfo.InvariantCulture) & _
                (((temp_longitude - Math.Floor(temp_longitude)) * 60.0).ToString("00.000", System.Globalization.CultureInfo.InvariantCulture)) & "," & sign & ","

        ' NMEA fixed quality/satellite/etc fields
        s = s & "1," & Position.NumSatelliti.ToString("00") & ",1.0," & Position.Altitudine.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & ",M" & _
            ",,,,0000"
        Return s
    End Function

    'GPGSA,A,3,05,24,17,30,02,,,,,,,,5.6,3.3,4.5 * 1D
    Public Shared Function GetGSALine(Position As Position) As String

        ' Returns the same fixed body whatever Position holds: automatic mode, a 3D fix, five
        ' satellite IDs and fixed dilution values.
        Return "GPGSA,A,3,05,24,17,30,02,,,,,,,,5.6,3.3,4.5"

    End Function

    Public Shared Function GetGSVLine(Position As Position, index As Integer) As String
        Dim result As String

        ' Index 0, 1 or 2 picks one of the three fixed messages of a set that describes 12
        ' satellites; any other index returns an empty string, and Position is not read.
        Select Case index
            Case 0
                'GPGSV,3,1,12,30,72,254,30,05,70,125,39,24,37,083,43,02,36,113,45 * 7C()
                result = "GPGSV,3,1,12,30,72,254,30,05,70,125,39,24,37,083,43,02,36,113,45"
            Case 1
                result = "GPGSV,3,2,12,04,32,059,34,01,27,307,00,14,26,256,00,06,24,219,00"
            Case 2
                result = "GPGSV,3,3,12,17,22,135,40,25,20,311,31,09,19,159,25,20,08,346,34"
            Case Else


                result = String.Empty
        End Select

        Return result
    End Function

    ''' <summary>
    ''' GLL body: latitude and longitude with four decimals of minutes, then the time with
    ''' milliseconds and the status A.
    ''' </summary>
    Public Shared Function GetGLLLine(Position As Position) As String
        Dim s As String
        'GPGLL,4500.8120,N,00950.4666,E,145958.000,A,A
        s = "GPGLL,"

        Dim temp_latitude As Double
        temp_latitude = Math.Abs(Position.Latitudine) ' degrees into minutes
        Dim sign As String
        If Position.Latitudine < 0 Then sign = "S" Else sign = "N"
        s = s & Math.Floor(temp_latitude).ToString("00", System.Globalization.CultureInfo.InvariantCulture) _
                & (((temp_latitude - Math.Floor(temp_latitude)) * 60.0).ToString("00.0000", System.Globalization.CultureInfo.InvariantCulture)) & "," & sign & ","
        Dim temp_longitude As Double
        temp_longitude = Math.Abs(Position.Longitudine) ' degrees into minutes
        If Position.Longitudine < 0 Then sign = "W" Else sign = "E"
        ' NMEA longitudes have 3 digits of degrees
        s = s & Math.Floor(temp_longitude).ToString("000", System.Globalization.CultureInfo.InvariantCulture) & _
                (((temp_longitude - Math.Floor(temp_longitude)) * 60.0).ToString("00.0000", System.Globalization.CultureInfo.InvariantCulture)) & "," & sign & ","

        s = s & Position.DataOra.ToString("HHmmss.fff") & ",A"

        Return s
    End Function

    'GPRMC,145958.000,A,4500.812 ,N,00950.4666,E,0.05,287.23,140624,,, * 32()
    'GPVTG,0.0,T,287.2,M,0.1,N,0.2,K * 6C()
    Public Shared Function GetVTGLine(Position As Position) As String
        Dim s As String
        s = "GPVTG," & Position.Direzione.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & ",T," & _
                     Position.Direzione.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & ",M," & _
                     Position.Velocita.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ",N," & _
                    (Position.Velocita * 1.852).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ",K"
        Return s
    End Function

    ' GPS sentence "$GPRMC,144326,A,5107.0013,N,11402.3279,W,0.0,0.0,130102,17.0,E*75"
    Public Shared Function GetRMCLine(ByVal Position As Position) As String
        Dim s As String
        s = "GPRMC," & Position.DataOra.ToString("HHmmss.fff") & ",A,"
        Dim temp_latitude As Double
        temp_latitude = Math.Abs(Position.Latitudine) ' degrees into minutes
        Dim sign As String
        If Position.Latitudine < 0 Then sign = "S" Else sign = "N"
        s = s & Math.Floor(temp_latitude).ToString("00", System.Globalization.CultureInfo.InvariantCulture) _
                & (((temp_latitude - Math.Floor(temp_latitude)) * 60.0).ToString("00.0000", System.Globalization.CultureInfo.InvariantCulture)) & "," & sign & ","
        Dim temp_longitude As Double
        temp_longitude = Math.Abs(Position.Longitudine) ' degrees into minutes
        If Position.Longitudine < 0 Then sign = "W" Else sign = "E"
        ' NMEA longitudes have 3 digits of degrees
        s = s & Math.Floor(temp_longitude).ToString("000", System.Globalization.CultureInfo.InvariantCulture) & _
                (((temp_longitude - Math.Floor(temp_longitude)) * 60.0).ToString("00.0000", System.Globalization.CultureInfo.InvariantCulture)) & "," & sign & ","

        s = s & Position.Velocita.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & "," & _
                Position.Direzione.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & "," & _
                Position.DataOra.ToString("ddMMyy") & ",,"

        Return s
    End Function

    'Knots to Kilometers a/h
    Public Shared Function KnotsToKmh(ByVal Knots As Double) As Double
        ' One knot is 1.852 km/h, so 10 knots give 18.52.
        Return Knots * 1.852
    End Function


    ' Kilometers a/h to knots
    Public Shared Function KmhToKnots(ByVal km As Double) As Double
        ' Inverse of KnotsToKmh: 18.52 km/h gives 10 knots.
        Return km / 1.852
    End Function

    ''' <summary>
    ''' Display text with Italian hemisphere names; exactly 0 shows as Sud, since only a positive
    ''' value is Nord. Example: 45.5 gives "45° 30' Nord". Minutes are rounded to four decimals and
    ''' printed with the current culture's separator.
    ''' </summary>
    Public Shared Function LatitudeToString(ByVal n As Double) As String
        Dim degrees As Integer
        Dim minutes As Single
        Dim Description As String
        If n > 0 Then
            Description = "Nord"
        Else
            n = -n
            Description = "Sud"
        End If
        degrees = System.Convert.ToInt32(Math.Floor(n))
        minutes = System.Convert.ToSingle(Math.Round(((n - degrees) * 60.0), 4))
        Return degrees.ToString & "° " & minutes.ToString & "' " & Description
    End Function

    ''' <summary>
    ''' Longitude version with Est and Ovest; 0 shows as Ovest.
    ''' </summary>
    Public Shared Function LongitudeToString(ByVal n As Double) As String
        Dim degrees As Integer
        Dim minutes As Single
        Dim Description As String
        If n > 0 Then
            Description = "Est"
        Else
            n = -n
            Description = "Ovest"
        End If
        degrees = System.Convert.ToInt32(Math.Floor(n))
        minutes = System.Convert.ToSingle(Math.Round(((n - degrees) * 60.0), 4))
        Return degrees.ToString & "° " & minutes.ToString & "' " & Description
    End Function

    ''' <summary>
    ''' Kilometres, so Distance2P returns km and GetPolarPosition takes its distance in km.
    ''' </summary>
    Private Const MEAN_EARTH_RADIUS As Double = 6378.135

    Public Shared Function Distance2P(ByVal Pos1 As Position, ByVal Pos2 As Position) As Double
        'Per le costanti considera Gradi Sessadecimali
        'Per le variabili delle formule considera Radianti
        'Distaza in KM
        Return Distance2P(Pos1.Latitudine, Pos1.Longitudine, Pos2.Latitudine, Pos2.Longitudine)
    End Function

    ''' <summary>
    ''' Spherical law of cosines: cos c = sin φ1 sin φ2 + cos φ1 cos φ2 cos Δλ, and the distance is
    ''' the radius × c. Example: one degree of latitude along a meridian gives 6378.135 × π/180 ≈
    ''' 111.32 km.
    ''' </summary>
    Public Shared Function Distance2P(ByVal Lat1 As Double, ByVal Long1 As Double, ByVal Lat2 As Double, ByVal Long2 As Double) As Double
        'Per le costanti considera Gradi Sessadecimali
        'Per le variabili delle formule considera Radianti
        'Distaza in KM

        Const SomiglianzaMax As Double = 0.00001
        'Verifico che i punti siano simili, in questo caso rendo 0 (area molto piccola con coincidenza totale)
        If (Math.Abs(Lat1 - Lat2) < (SomiglianzaMax)) AndAlso (Math.Abs(Long1 - Long2) < (SomiglianzaMax)) Then
            ' Returning early for near-identical points also keeps Acos away from arguments that
            ' rounding pushes just above 1, where it returns NaN.
            Return 0
        End If
        '
        Dim DegreeLatitudine1, DegreeLatitudine2 As Double
        Dim DegreeLongitudine1, DegreeLongitudine2 As Double
        DegreeLatitudine1 = Lat1 * Math.PI / 180
        DegreeLongitudine1 = Long1 * Math.PI / 180
        DegreeLatitudine2 = Lat2 * Math.PI / 180
        DegreeLongitudine2 = Long2 * Math.PI / 180

        Dim Distanza As Double
        Distanza = (Math.Sin(DegreeLatitudine1) * Math.Sin(DegreeLatitudine2)) + (Math.Cos(DegreeLatitudine1) * Math.Cos(DegreeLatitudine2) * Math.Cos(DegreeLongitudine1 - DegreeLongitudine2))

        'Calcolo la distanza
        Return MEAN_EARTH_RADIUS * Math.Acos(Distanza)
    End Function

    Public Shared Function GetAzimuth2P(ByVal Pos1 As Position, ByVal Pos2 As Position) As Double
        'Per le costanti considera Gradi Sessadecimali
        'Per le variabili delle formule considera Radianti
        'Distaza in KM
        Return GetAzimuth2P(Pos1.Latitudine, Pos1.Longitudine, Pos2.Latitudine, Pos2.Longitudine)
    End Function

    ''' <summary>
    ''' Returns the initial bearing in degrees clockwise from north. Inputs are rounded to integer
    ''' units of 1/360000 degree, and those units are used only to compare positions; 180 × 360000
    ''' still fits in an Int32.
    ''' </summary>
    Public Shared Function GetAzimuth2P(ByVal Lat1 As Double, ByVal Long1 As Double, ByVal Lat2 As Double, ByVal Long2 As Double) As Double
        'Per le costanti considera Gradi Sessadecimali
        'Per le variabili delle formule considera Radianti
        'Distaza in KM

        Dim theta_degrees As Double = 0.0
        Dim la1 As Integer
        Dim lo1 As Integer
        Dim la2 As Integer
        Dim lo2 As Integer

        ' roughen inputs
        ' in AVR - is there a fast way to do this more accurately, without using floats+rounding?

        la1 = Convert.ToInt32(((Lat1 * 360000.0) + 0.5))
        lo1 = Convert.ToInt32(((Long1 * 360000.0) + 0.5))
        la2 = Convert.ToInt32(((Lat2 * 360000.0) + 0.5))
        lo2 = Convert.ToInt32(((Long2 * 360000.0) + 0.5))

        '
        Dim DegreeLatitudine1, DegreeLatitudine2 As Double
        Dim DegreeLongitudine1, DegreeLongitudine2 As Double
        DegreeLatitudine1 = Lat1 * Math.PI / 180
        DegreeLongitudine1 = Long1 * Math.PI / 180
        DegreeLatitudine2 = Lat2 * Math.PI / 180
        DegreeLongitudine2 = Long2 * Math.PI / 180

        ' A point that rounds to the same spot gives bearing 0. On the same meridian the bearing
        ' is 0 going north and 180 going south.
        If ((la1 = la2) AndAlso (lo1 = lo2)) Then
            Return theta_degrees
        End If

        If (lo1 = lo2) Then
            If (la2 < la1) Then
                theta_degrees = (180)
            End If
            Return theta_degrees
        End If

        '*************************************************************************************************************
        Dim delta_phi As Double
        Dim theta_radians As Double

        delta_phi = (Math.Acos(Math.Sin(DegreeLatitudine2) * Math.Sin(DegreeLatitudine1) + Math.Cos(DegreeLatitudine2) * Math.Cos(DegreeLatitudine1) * Math.Cos(DegreeLongitudine2 - DegreeLongitudine1)))

        ' Asin of cos φ2 sin Δλ / sin c only covers −90..90, so the quadrant is fixed below. From
        ' (0,0) to (0,1), c is 1° and the result is 90.
        theta_radians = (Math.Asin(Math.Cos(DegreeLatitudine2) * Math.Sin(DegreeLongitudine2 - DegreeLongitudine1) / Math.Sin(delta_phi)))

        theta_degrees = (theta_radians * 180 / Math.PI)

        ' now fix up for cases where we must add to the bearing so we get the right quadrant
        ' and account for negatives. Conventions...

        ' -90 is 270 degrees
        ' -180 is 180 degrees
        ' -270 is 90 degrees
        ' -360 is zero

        If ((la2 > la1) AndAlso (lo2 > lo1)) Then
            theta_degrees = (theta_degrees)
        ElseIf ((la2 < la1) AndAlso (lo2 > lo1)) Then
            theta_degrees = (180 - theta_degrees)

        ElseIf ((la2 < la1) AndAlso (lo2 < lo1)) Then
            theta_degrees = (180 - theta_degrees)

        ElseIf ((la2 >= la1) AndAlso (lo2 < lo1)) Then
            theta_degrees += 360
        End If

        '*************************************************************************************************************
        Return theta_degrees
    End Function


    Public Shared Function GetPolarPosition(ByVal PositionFrom As Position, ByVal Distance As Double, ByVal Azimuth As Double) As Position
        'Per le costanti considera Gradi Sessadecimali
        'Per le variabili delle formule considera Radianti
        'Distaza in KM
        Return GetPolarPosition(PositionFrom.Latitudine, PositionFrom.Longitudine, Distance, Azimuth)
    End Function

    ''' <summary>
    ''' Destination from a start point, a distance in km and a bearing in degrees. The Acos gives
    ''' the destination's angle from the north pole, and 90° minus that angle is its latitude. The
    ''' Asin gives the change in longitude, limited to ±90°. Example: from (0,0), 111.32 km at 90
    ''' gives (0, 1). Only Latitudine and Longitudine are set on the new Position.
    ''' </summary>
    Public Shared Function GetPolarPosition(ByVal Latitudine As Double, ByVal Longitudine As Double, ByVal Distance As Double, ByVal Azimuth As Double) As Position
        'Per le costanti considera Gradi Sessadecimali
        'Per le variabili delle formule considera Radianti
        'Distaza in KM
        Dim DegreeLatitudine1, DegreeLongitudine1 As System.Double

        '
        DegreeLatitudine1 = Latitudine * Math.PI / 180
        DegreeLongitudine1 = Longitudine * Math.PI / 180
        Dim Azimuth2 As Double = Azimuth * Math.PI / 180

        Dim Distance2 As Double = Distance / MEAN_EARTH_RADIUS
        Dim DegreeLatitudine2, DegreeLongitudine2 As Double

        DegreeLatitudine2 = (Math.Acos(Math.Cos(Distance2) * Math.Sin(DegreeLatitudine1) + Math.Cos(DegreeLatitudine1) * Math.Sin(Distance2) * Math.Cos(Azimuth2)))
        DegreeLongitudine2 = (Math.Asin(Math.Sin(Distance2) * Math.Sin(Azimuth2) / Math.Sin(DegreeLatitudine2)))

        DegreeLatitudine2 = (Math.PI / 2 - DegreeLatitudine2) * 180 / Math.PI
        DegreeLongitudine2 = (DegreeLongitudine2 + DegreeLongitudine1) * 180 / Math.PI


        Dim p As New Position()
        p.Latitudine = DegreeLatitudine2
        p.Longitudine = DegreeLongitudine2

        Return p
    End Function

End Class
