' Keeps an ordered list of contacts, each with a name, a phone number and a Connected flag, and
' mirrors it in contacts.txt in the application data folder. The constructor loads the list from
' that file, or from values under AppRegistryKey when the file is absent, and then writes the
' file. Add, RemoveAt and Sort each rewrite the whole file through Save right after changing the
' list. Each contact is one key, Contact0 to ContactN-1, written by Contact.ToString and read back
' by Contact.FromString.
Imports System
Imports System.Collections.Generic
Imports System.IO

Public Class MRContacts
    Implements IEnumerable(Of MRContacts.Contact)

    Private Const SEPARATOR As String = ";"

    ''' <summary>
    ''' Equals ignores case on both name and number. CompareTo orders by name and then by number,
    ''' and is the ordering Sort uses.
    ''' </summary>
    Public Class Contact
        Implements IComparable(Of MRContacts.Contact)

        Private sPhoneNumber As String
        Private sName As String
        Public Connected As Boolean = False

        Public Sub New(ByVal Name As String, ByVal PhoneNumber As String)
            sName = Name
            sPhoneNumber = PhoneNumber
        End Sub

        ''' <summary>
        ''' Used when a stored line splits into neither two nor three fields, so the whole trimmed
        ''' text becomes both the name and the number.
        ''' </summary>
        Public Sub New(ByVal PhoneNumber As String)
            sName = PhoneNumber.Trim
            sPhoneNumber = PhoneNumber.Trim
        End Sub

        Public Property Name() As String
            Get
                Return sName
            End Get
            Set(ByVal value As String)
                sName = value
            End Set
        End Property

        Public Property PhoneNumber() As String
            Get
                Return sPhoneNumber
            End Get
            Set(ByVal value As String)
                Me.sPhoneNumber = value
            End Set
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not (TypeOf obj Is Contact) Then Return False
            Dim oContact As Contact = CType(obj, Contact)
            If String.Compare(sName, oContact.Name, True) <> 0 Then Return False
            If String.Compare(sPhoneNumber, oContact.PhoneNumber, True) <> 0 Then Return False
            Return True
        End Function

        Public Function CompareTo(ByVal other As Contact) As Integer Implements System.IComparable(Of Contact).CompareTo
            Dim r As Integer = sName.CompareTo(other.Name)
            If r = 0 Then r = sPhoneNumber.CompareTo(other.PhoneNumber)
            Return r
        End Function

        Public Overrides Function ToString() As String
            ' Produces "name;number;flag". For example, Name "Home", PhoneNumber "333" and
            ' Connected True give "Home;333;1".
            Return sName & SEPARATOR & sPhoneNumber & SEPARATOR & Utility.IIF(Me.Connected, "1", "0")
        End Function

        Public Shared Function FromString(ByVal s As String) As Contact
            If IsEmptyValue(s) Then Return Nothing
            ' The token count picks the case. "Home;333;1" gives three tokens and Connected True,
            ' and "Home;333" gives two with Connected False. "333", or a name holding a semicolon
            ' such as "A;B;333;0", falls through to the one-argument constructor.
            Dim sTokens() As String = s.Split(SEPARATOR.ToCharArray)
            Dim oContact As Contact
            If sTokens.Length = 3 Then
                oContact = New Contact(sTokens(0), sTokens(1))
                oContact.Connected = (sTokens(2) = "1")
            ElseIf sTokens.Length = 2 Then
                oContact = New Contact(sTokens(0), sTokens(1))
            Else
                oContact = New Contact(s)
            End If
            Return oContact
        End Function

    End Class

    ''' <summary>
    ''' The list order is the order of the Contact keys in the file and of the integer indexer.
    ''' </summary>
    Private aList As List(Of Contact)

    Public Sub New()

        aList = New List(Of Contact)
        ' Set when any loaded contact has a number that IsEmptyValue reports empty. If none does,
        ' one "Tutti" entry with an empty number is appended, so that entry is added only once
        ' across runs.
        Dim bInsertedMe As Boolean = False

        If IO.File.Exists(DataFile) Then

            ' Caricamento da file
            Dim oINI As New AdINISettings(DataFile)
            Dim oSection As AdINISettings.INISection = oINI("Data")
            ' A missing ContactsCount gives an empty list. A missing Contact key reads as an empty
            ' string and goes to FromString.
            Dim nCount As Integer = Convert.ToInt32(oSection("ContactsCount", "0"))
            For i As Integer = 0 To nCount - 1
                Dim oContact As Contact = Contact.FromString(oSection("Contact" & i.ToString, String.Empty))
                If Not oContact Is Nothing Then
                    If IsEmptyValue(oContact.PhoneNumber) Then bInsertedMe = True
                    aList.Add(oContact)
                End If
            Next
            oSection = Nothing
            oINI = Nothing

        Else

            ' Migrazione a file
            Dim nCount As Integer = Convert.ToInt32(AppRegistryKey.GetValue("ContactsCount", 0))
            ' Registry values use the same key names and text format as the file. The Save below
            ' writes them out, so the next run takes the file branch.
            For i As Integer = 0 To nCount - 1
                Dim oContact As Contact
                oContact = Contact.FromString(Convert.ToString(AppRegistryKey.GetValue("Contact" & i.ToString, String.Empty)))
                If Not oContact Is Nothing Then
                    If IsEmptyValue(oContact.PhoneNumber) Then bInsertedMe = True
                    aList.Add(oContact)
                End If
            Next

            ' Salvataggio a file
            Save()

        End If

        If Not bInsertedMe Then
            aList.Add(New Contact("Tutti", ""))
            ' In the migration path this is a second save, needed so the added entry also reaches
            ' the file.
            Me.Save()
        End If

    End Sub

    ''' <summary>
    ''' Returns a new list, so changing that list leaves this collection alone, though the Contact
    ''' objects themselves are shared.
    ''' </summary>
    Public Function ConnectedContacts() As ICollection(Of Contact)
        Dim c As New Generic.List(Of Contact)
        For Each p As Contact In aList
            If p.Connected Then c.Add(p)
        Next
        Return c
    End Function

    Private Shared Function DataFile() As String
        Return Path.Combine(Config.GetApplicationDataFolder, "contacts.txt")
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return aList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Contact
        Get
            Return aList(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Name As String) As Contact
        Get
            For Each oContact As Contact In aList
                If String.Compare(oContact.Name, Name, True) = 0 Then Return oContact
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Add(ByVal Contact As Contact)

        aList.Add(Contact)
        Save()

    End Sub

    Public Sub RemoveAt(ByVal index As Integer)

        aList.RemoveAt(index)
        Save()

    End Sub

    Public Sub Sort()

        aList.Sort()
        Save()

    End Sub

    ''' <summary>
    ''' Builds a fresh settings object holding only the count and one key per contact, in current
    ''' list order, then saves it to DataFile.
    ''' </summary>
    Public Sub Save()

        Dim oINI As New AdINISettings
        Dim oSection As AdINISettings.INISection = oINI("Data")
        oSection("ContactsCount") = aList.Count.ToString
        For i As Integer = 0 To aList.Count - 1
            oSection("Contact" & i.ToString) = aList(i).ToString
        Next
        oSection = Nothing
        oINI.Save(DataFile)
        oINI = Nothing

    End Sub

#Region "IEnumerable Implementation"

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Contact) Implements _
        System.Collections.Generic.IEnumerable(Of Contact).GetEnumerator
        Return aList.GetEnumerator()
    End Function

    ''' <summary>
    ''' Backs the non-generic IEnumerable implementation. Both enumerators walk aList directly, so
    ''' Add, RemoveAt or Sort during a For Each makes the enumerator throw.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator
        Return aList.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator1()
    End Function

#End Region

End Class
