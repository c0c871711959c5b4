''' <summary>
''' A message template held as one line of text: fields are joined by SEPARATOR, and backslash, LF,
''' CR and SEPARATOR are escaped as \\, \n, \r and \p.
''' </summary>
Public Class SMS
    Implements System.IComparable(Of SMS)

    Public Const SEPARATOR As Char = "|"c

    Private sDescription As String
    Private sMessage As String
    Private sNote As String

    Public Sub New(ByVal Description As String, ByVal Message As String, ByVal Note As String)
        sDescription = Description.Trim
        sMessage = Message
        sNote = Note
    End Sub

    Public ReadOnly Property Description As String
        Get
            Return sDescription
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            Return sMessage
        End Get
    End Property

    Public ReadOnly Property Note As String
        Get
            Return sNote
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Each field is escaped before the fields are joined, so a SEPARATOR inside one stays in it.
        Return Escape(sDescription) & SEPARATOR & Escape(sMessage) & SEPARATOR & Escape(sNote)
    End Function

    Public Shared Function FromString(ByVal s As String) As SMS
        ' Empty input or fewer than two fields gives Nothing. A missing note becomes an empty
        ' string, and the constructor trims the description.
        If Utility.IsEmptyValue(s) Then Return Nothing
        Dim aFields As String() = s.Split(SEPARATOR)
        Dim Description, Message, Note As String
        If aFields.Length >= 2 Then
            Description = aFields(0)
            Message = aFields(1)
            If aFields.Length >= 3 Then
                Note = aFields(2)
            Else
                Note = String.Empty
            End If
            Description = Unescape(Description)
            Message = Unescape(Message)
            Note = Unescape(Note)
            Return New SMS(Description, Message, Note)
        Else
            Return Nothing
        End If
    End Function

    Private Shared Function Escape(ByVal sField As String) As String
        ' Backslashes are escaped first; otherwise the backslashes added for \p, \n and \r would
        ' be doubled as well.
        Return sField.Replace("\", "\\").Replace(SEPARATOR, "\p").Replace(Chars.LineFeed, "\n").Replace(Chars.Return, "\r")
    End Function

    Private Shared Function Unescape(ByVal sField As String) As String
        ' Read left to right, so the second "\" of an escaped backslash never starts a \n or \r.
        Return System.Text.RegularExpressions.Regex.Replace(sField, "\\[\\nrp]", AddressOf UnescapeMatch)
    End Function

    Private Shared Function UnescapeMatch(ByVal oMatch As System.Text.RegularExpressions.Match) As String
        Select Case oMatch.Value
            Case "\n" : Return Chars.LineFeed
            Case "\r" : Return Chars.Return
            Case "\p" : Return SEPARATOR
            Case Else : Return "\"
        End Select
    End Function

    Public Function CompareTo(ByVal other As SMS) As Integer Implements System.IComparable(Of SMS).CompareTo
        ' Orders by description using String.CompareTo; other must not be Nothing.
        Return sDescription.CompareTo(other.Description)
    End Function

End Class
