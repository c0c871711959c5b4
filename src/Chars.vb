' Shared helpers return fixed control characters, convert between characters and numeric codes,
' and read the current culture's decimal separator.
Option Strict Off

'Classe di caratteri di controllo
Public Class Chars
    Public Shared Function CRLF() As String
        ' Carriage return followed by line feed, joined by & into a two-character String, while
        ' the other helpers return a single Char.
        Return System.Convert.ToChar(13) & System.Convert.ToChar(10)
    End Function

    Public Shared Function BACK() As Char
        Return System.Convert.ToChar(8)
    End Function

    Public Shared Function NullChar() As Char
        Return System.Convert.ToChar(0)
    End Function

    Public Shared Function [Return]() As Char
        Return System.Convert.ToChar(13)
    End Function

    Public Shared Function LineFeed() As Char
        Return System.Convert.ToChar(10)
    End Function

    Public Shared Function Tab() As Char
        Return System.Convert.ToChar(9)
    End Function

    ''' <summary>
    ''' The Byte parameter restricts codes to 0 through 255.
    ''' </summary>
    Public Shared Function Chr(ByVal Code As Byte) As Char
        Return System.Convert.ToChar(Code)
    End Function

    Public Shared Function Asc(ByVal c As Char) As Integer
        Return System.Convert.ToInt32(c)
    End Function

    Public Shared Function DecimalSeparator() As Char
        ' Only the first character of the culture's separator string is kept.
        Return System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Chars(0)
    End Function
End Class
