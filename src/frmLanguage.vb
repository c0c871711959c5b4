' Lets the user choose a display language from the files named Language_???.CFG in the application
' folder, reading an ID and a Description from each file's GENERAL section. On load, the list box
' rows and aLanguages are filled in the same order, so a row index also indexes its entry. If no
' file supplies ITA, an Italian entry is appended. OK stores the chosen ID in Language.Lingua and
' in the "Lingua" registry value; Cancel changes neither.
Imports System.IO

Partial Public Class frmLanguage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Immutable pair of a language code and the text shown for it in the list.
    ''' </summary>
    Private Class LanguageInfo

        Private sID As String
        Private sDescription As String


        Public Sub New(ID As String, Description As String)
            Me.sID = ID
            Me.sDescription = Description
        End Sub

        Public ReadOnly Property ID As String
            Get
                Return sID
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return sDescription
            End Get
        End Property

    End Class

#Region "Local Variables"
    ''' <summary>
    ''' Parallel to lstLanguages.Items: entry n describes list row n. It is rebuilt on each load.
    ''' </summary>
    Private aLanguages As List(Of LanguageInfo)
#End Region

    Private Sub mnuOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        ' With no row selected, nothing is saved and the dialog stays open.
        If lstLanguages.SelectedIndex < 0 Then Return
        Language.Lingua = aLanguages(lstLanguages.SelectedIndex).ID
        Main.AppRegistryKey.SetValue("Lingua", Language.Lingua)

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmLanguage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        aLanguages = New List(Of LanguageInfo)

        With Me.lstLanguages.Items
            .Clear()
            Dim languageFiles() As FileInfo
            ' Any failure reading the folder gives an empty array, so the list then holds only the
            ' Italian entry.
            Try
                Dim directoryInfo As New DirectoryInfo(Utility.ApplicationPath())
                languageFiles = directoryInfo.GetFiles("Language_???.CFG")
            Catch ex As Exception
                languageFiles = New FileInfo() {}
            End Try

            Dim i As Integer
            Dim iLanguageIndex As Integer = -1

            Dim bITAAdded As Boolean = False
            For Each fi As FileInfo In languageFiles
                Dim sDescription As String = Nothing
                Dim s As String

                With New AdINISettings(fi.FullName, "GENERAL")
                    With .Section("GENERAL")
                        Const defaultValue As String = ""
                        ' Both values are trimmed and upper-cased, so an ID of "ita " in a file
                        ' compares equal to "ITA".
                        s = .Item("ID", defaultValue).Trim.ToUpper
                        sDescription = .Item("Description", defaultValue).Trim.ToUpper
                    End With
                End With

                ' Files without an ID add no row and no entry, which keeps the two lists aligned.
                If s <> String.Empty Then
                    Dim li As LanguageInfo = New LanguageInfo(s, sDescription)
                    If li.ID = "ITA" Then bITAAdded = True
                    aLanguages.Add(li)
                    i = .Add(li.Description)

                    ' Only the first file whose ID matches the current language is preselected.
                    If iLanguageIndex < 0 Then
                        If li.ID = Language.Lingua Then
                            iLanguageIndex = i
                        End If
                    End If
                End If
            Next

            If Not bITAAdded Then
                Dim langInfo As New LanguageInfo("ITA", "ITALIANO")
                Dim j As Integer = .Add(langInfo.Description)
                aLanguages.Add(langInfo)
                ' Italian is preselected whenever no file matched the current language.
                If iLanguageIndex < 0 Then iLanguageIndex = j
            End If

            ' The index stays -1, leaving no row selected, when a file supplied ITA but no ID
            ' matched the current language.
            If iLanguageIndex >= 0 Then lstLanguages.SelectedIndex = iLanguageIndex
        End With

    End Sub

End Class
