''' <summary>
''' Translates message IDs into text read from a per-language CFG file in the application folder.
''' The file is loaded once, on first use, into two parallel arrays. Changing Lingua clears
''' LanguageFile, and changing LanguageFile clears the loaded flag, so the next LRS call rereads the
''' "Text" entries of the new file. LRS then fills the %1, %2… placeholders from its arguments.
''' </summary>
Public Class Language


    Private Const DefaultLanguage As String = "ITA"
    Private Const DefaultLanguageDescription As String = "Italiano"

    Private Shared sLanguageFile As String
    Private Shared sDefaultLanguageFile As String

    Private Shared sLingua As String = "ITA"

    Public Shared Property Lingua As String
        Get
            Return sLingua
        End Get
        Set(value As String)
            ' Clearing LanguageFile makes its getter rebuild the path and, through its setter,
            ' makes LRS reload the text.
            If sLingua <> value Then
                sLingua = value
                LanguageFile = Nothing
            End If
        End Set
    End Property

    Public Shared Property LanguageFile As String
        Get
            If sLanguageFile Is Nothing Then
                sLanguageFile = LanguageFile(sLingua)
            End If
            Return sLanguageFile
        End Get
        Set(value As String)
            If sLanguageFile <> value Then
                sLanguageFile = value
                blnStringLoaded = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: Lingua "ITA" gives Language_ITA.CFG in the folder returned by
    ''' Utility.ApplicationPath().
    ''' </summary>
    Public Shared ReadOnly Property LanguageFile(Lingua As String) As String
        Get
            Return System.IO.Path.Combine(Utility.ApplicationPath(), "Language_" & Lingua & ".CFG")
        End Get
    End Property

    Private Shared blnStringLoaded As Boolean

    Private Shared aIDs(), aMessages() As String

    Public Shared Function LRS(ID As Integer, DefaultString As String, ParamArray args() As String) As String
        Dim result, s As String
        Dim LanguageIndex As Integer

        ' The file is read only once; later calls reuse the arrays until Lingua or LanguageFile
        ' changes.
        If blnStringLoaded = False Then
            'LEGGO FILE
            Dim INI As New AdINISettings(LanguageFile)
            aMessages = INI("Text").Values
            aIDs = INI("Text").Keys

            INI = Nothing
            blnStringLoaded = True
        End If

        ' Keys and Values are read with one shared index, so they must come back in the same
        ' order; IDs are matched as decimal text.
        LanguageIndex = Array.IndexOf(aIDs, ID.ToString)
        If LanguageIndex >= 0 Then
            s = aMessages(LanguageIndex)
        Else
            s = String.Empty
        End If

        ' DefaultString is used only while the language is ITA; in other languages a missing or
        ' blank text gives the marker, e.g. ID 7 gives "#7# Message".
        If (s.Trim.Length = 0) AndAlso (Lingua = DefaultLanguage) Then
            s = DefaultString
        End If
        If s.Length > 0 Then
            For I = 0 To args.Length - 1
                ' Example: the text "File %1 not found" with the argument "a.txt" gives "File
                ' a.txt not found"; %C then becomes a line break.
                s = s.Replace("%" & (I + 1).ToString, args(I))
            Next
            s = s.Replace("%C", Chars.CRLF)

            result = s
        Else
            result = "#" & ID.ToString() & "# Message"
        End If
        Return result
    End Function

End Class
