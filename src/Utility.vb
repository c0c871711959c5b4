''' <summary>
''' Funzioni di utilità condivise.
''' </summary>
Public Module Utility

    ''' <summary>
    ''' True when the text is neither Nothing nor blank.
    ''' </summary>
    Public Function IsFullValue(ByVal Value As String) As Boolean
        Return Not IsEmptyValue(Value)
    End Function

    Public Function IsEmptyValue(ByVal Value As String) As Boolean
        Return Value Is Nothing OrElse Value.Trim.Length = 0
    End Function

    Public Function IIF(ByVal Condition As Boolean, ByVal TruePart As String, ByVal FalsePart As String) As String
        If Condition Then Return TruePart
        Return FalsePart
    End Function

    ''' <summary>
    ''' The folder of the running program, where the language, PhoneNumber.txt and .wav files are.
    ''' </summary>
    Public Function ApplicationPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Line breaks become spaces, so the text stands on one line of the log.
    ''' </summary>
    Public Function CleanCrLf(ByVal Value As String) As String
        Return Value.Replace(Chars.CRLF(), " ").Replace(Chars.Return(), " ").Replace(Chars.LineFeed(), " ")
    End Function

    ''' <summary>
    ''' Every line break becomes CRLF. CRLF and lone CR become LF first, then every LF becomes CRLF;
    ''' replacing lone CR first would turn each CRLF into two breaks. For example "a\rb\nc\r\nd"
    ''' becomes "a\r\nb\r\nc\r\nd".
    ''' </summary>
    Public Function UnifyCrLf(ByVal Value As String) As String
        Return Value.Replace(Chars.CRLF(), Chars.LineFeed()).Replace(Chars.Return(), Chars.LineFeed()).Replace(Chars.LineFeed(), Chars.CRLF())
    End Function

    ''' <summary>
    ''' Manda la form in secondo piano.
    ''' </summary>
    Public Sub MinimizeForm(ByVal Form As Form)
        Form.SendToBack()
    End Sub

End Module
