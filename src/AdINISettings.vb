Public Class AdINISettings
	Implements System.Collections.IEnumerable

	Private sFileName As String
	Private aSections As New SectionCollection
	Private oCurrentEncoding As System.Text.Encoding

	Private Class SectionCollection
		Inherits System.Collections.CollectionBase

		'Aggiungi la sezione 'Section' alla collezione
		Public Function Add(ByVal Section As INISection) As Integer
			Return MyBase.InnerList.Add(Section)
		End Function

		'Aggiungi una nuova sezione 'Name' alla collezione
		Public Function Add(ByVal Name As String) As INISection
			Dim oRet As New INISection(Name)
			MyBase.InnerList.Add(oRet)
			Return oRet
		End Function

		''' <summary>
		''' Reading a section that does not exist creates and registers an empty one, so lookups
		''' never return Nothing. Save skips sections without keys, so such probes are not written
		''' out.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal Name As String) As INISection
			Get
				For Each oSection As INISection In MyBase.InnerList
					If String.Compare(oSection.Name, Name, True) = 0 Then
						Return oSection
					End If
				Next

				Return Add(Name)
			End Get
		End Property
	End Class

	Public Class INISection
		Private aKeys() As String
		Private aValues() As String
		Private nItemsCount As Integer
		Private sName As String

		Public Function BoolINI(ByVal bln As Boolean) As String
			If bln Then
				Return "1"
			Else
				Return "0"
			End If
		End Function

		''' <summary>
		''' Any nonzero integer reads as True and "0" as False. Text that is not an integer throws
		''' FormatException.
		''' </summary>
		Public Function INIBool(ByVal s As String) As Boolean
			Return CBool(Int32.Parse(s))
		End Function

		Public Sub New(ByVal Name As String)
			sName = Name
			nItemsCount = 0
			ReDim aKeys(-1)
			ReDim aValues(-1)
		End Sub

		'Il nome della sezione
		Public ReadOnly Property Name() As String
			Get
				Return sName
			End Get
		End Property

		'L'elenco delle chiavi
		Public ReadOnly Property Keys() As String()
			Get
				' Copies only the used slots. With no keys the result is an empty array, not
				' Nothing.
				Dim aRet(nItemsCount - 1) As String
				Array.Copy(aKeys, aRet, nItemsCount)
				Return aRet
			End Get
		End Property

		'L'elenco dei valori
		Public ReadOnly Property Values() As String()
			Get
				Dim aRet(nItemsCount - 1) As String
				Array.Copy(aValues, aRet, nItemsCount)
				Return aRet
			End Get
		End Property

		'La chiave numero 'n'
		Public ReadOnly Property Key(ByVal n As Integer) As String
			Get
				If (n < 0) OrElse (n >= nItemsCount) Then Return Nothing
				Return aKeys(n)
			End Get
		End Property

		'Il valore della chiave numero 'n'
		Public ReadOnly Property Value(ByVal n As Integer) As String
			Get
				If (n < 0) OrElse (n >= nItemsCount) Then Return Nothing
				Return aValues(n)
			End Get
		End Property

		'Controlla che nell'array vi sia spazio sufficiente e, in caso contrario, lo incrementa
		Private Sub EnsureCapacity(ByVal min As Integer)
			If aKeys.Length < min Then
				Dim nLunghezza As Integer = aKeys.Length + 16
				Dim aTemp(nLunghezza - 1) As String

				Array.Copy(aKeys, 0, aTemp, 0, aKeys.Length)
				Me.aKeys = aTemp
				ReDim aTemp(nLunghezza - 1)
				Array.Copy(aValues, 0, aTemp, 0, aValues.Length)
				Me.aValues = aTemp
			End If
		End Sub

		'Aggiungi una chiave
		Public Sub Add(ByVal Key As String, ByVal Value As String)
			' Appends without checking for duplicates. The Item setter is the path that replaces
			' an existing key.
			If nItemsCount = aKeys.Length Then EnsureCapacity(nItemsCount + 1)

			aKeys(nItemsCount) = Key
			aValues(nItemsCount) = Value
			nItemsCount += 1
		End Sub

		'Rimuovi la chiave 'Key'
		Public Sub Remove(ByVal Key As String)
			For n As Integer = nItemsCount - 1 To 0 Step -1
				If String.Compare(aKeys(n), Key, True) = 0 Then
					Me.nItemsCount -= 1
					If n < Me.nItemsCount Then
						Array.Copy(aKeys, n + 1, aKeys, n, Me.nItemsCount - n)
						Array.Copy(aValues, n + 1, aValues, n, Me.nItemsCount - n)
					End If
					aKeys(nItemsCount) = Nothing
					aValues(nItemsCount) = Nothing
				End If
			Next
		End Sub

		'Accedi ad una chiave per nome
		Default Public ReadOnly Property Item(ByVal Key As String, ByVal [Default] As String) As String
			Get
				For n As Integer = 0 To nItemsCount - 1
					If String.Compare(aKeys(n), Key, True) = 0 Then
						Return aValues(n)
					End If
				Next

				Return [Default]
			End Get
		End Property

		Default Public Property Item(ByVal Key As String) As String
			Get
				Return Me.Item(Key, "")
			End Get
			Set(ByVal Value As String)
				For n As Integer = 0 To nItemsCount - 1
					If String.Compare(aKeys(n), Key, True) = 0 Then
						aValues(n) = Value
						Exit Property
					End If
				Next
				'Se la chiave non esiste, la creiamo !!!
				Add(Key, Value)
			End Set
		End Property

		'Il numero di elementi
		Public ReadOnly Property Count() As Integer
			Get
				Return nItemsCount
			End Get
		End Property

		Public ReadOnly Property SyncRoot() As Object
			Get
				Return Me.aKeys.SyncRoot
			End Get
		End Property

		'Svuota la collezione
		Public Sub Clear()
			nItemsCount = 0
			ReDim aKeys(-1)
			ReDim aValues(-1)
		End Sub
	End Class

	'Costruttore generico
	Public Sub New()
		Me.New(String.Empty, String.Empty)
	End Sub

	'Costruttore da file specificato
	Public Sub New(ByVal FileName As String)
		Me.New(FileName, String.Empty)
	End Sub

	'Costruttore da un file specificato, caricando una sola sezione
	Public Sub New(ByVal FileName As String, ByVal OnlySection As String)
		sFileName = FileName
		' A blank or nonexistent file gives an object with no sections. The name is still stored
		' for Save().
		If (FileName.Trim.Length = 0) OrElse (Not System.IO.File.Exists(FileName)) Then Return

		Dim fs As New System.IO.FileStream(sFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
		Dim sr As New System.IO.StreamReader(fs, True)
		Dim oCurrent As INISection = Nothing

		Do
			Dim s As String = sr.ReadLine()
			If s Is Nothing Then Exit Do
			s = s.Trim()

			If s.Length > 0 Then
				If s.StartsWith("[") AndAlso s.EndsWith("]") Then
					'Siamo su un nuovo etichetta
					Dim sSectionName As String = s.Substring(1, s.Length - 2).Trim()
					If sSectionName.Length > 0 Then
						oCurrent = New INISection(sSectionName)
						' A repeated header adds a second section with the same name, and lookups
						' by name always find the first one.
						aSections.Add(oCurrent)
					End If
				Else
					If oCurrent Is Nothing Then
						'Siamo in presenza di opzioni prima del tag [PRIMA SEZIONE]
					ElseIf Not s.StartsWith(";") Then
						' When OnlySection names a section, the other sections are still created
						' but keep no keys. The name comparison ignores case.
						If Utility.IsEmptyValue(OnlySection) OrElse (String.Compare(OnlySection, oCurrent.Name, True) = 0) Then
							'Cerchiamo il segno "="
							Dim n As Integer = s.IndexOf("="c)
							' A line with no "=", or with "=" as its first character, is skipped.
							' The value keeps any further "=" characters.
							If n > 0 Then
								' Goes through the Item setter, so a key repeated within a section
								' keeps only its last value, stored at the position of its first
								' occurrence.
								oCurrent.Item(s.Substring(0, n).Trim()) = s.Substring(n + 1).Trim()
							End If
						End If
					End If
				End If
			End If
		Loop While True
		' Remembered so that Save without an encoding writes the file back in it. Read once the
		' reader has looked at the byte order mark; when no file was read it stays Nothing, and
		' Save then falls back to UTF-16.
		oCurrentEncoding = sr.CurrentEncoding

		sr = Nothing
		fs.Close()
	End Sub

	'Accedi ad una sezione per nome (senza distinizione tra maiuscola e minuscola)
	Default Public ReadOnly Property Section(ByVal Name As String) As INISection
		Get
			Return Me.aSections.Item(Name)
		End Get
	End Property

	Public Sub Save(ByVal FileName As String)
		Me.Save(FileName, Me.oCurrentEncoding)
	End Sub

	Public Sub Save(ByVal FileName As String, ByVal Encoding As System.Text.Encoding)
		' With no sections at all, the file is neither created nor truncated.
		If aSections.Count <= 0 Then Exit Sub

		Dim fs As New System.IO.FileStream(FileName, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None)
		If Encoding Is Nothing Then Encoding = System.Text.Encoding.Unicode
		Dim buffer() As Byte = Encoding.GetPreamble()
		fs.Write(buffer, 0, buffer.Length)
		Dim sw As New System.IO.StreamWriter(fs, Encoding)

		'Sezione
		For Each oSection As INISection In Me.aSections
			If oSection.Count > 0 Then
				sw.WriteLine("[" & oSection.Name & "]")
				For nValue As Integer = 0 To oSection.Count - 1
					sw.WriteLine(oSection.Key(nValue) & "=" & oSection.Value(nValue))
				Next
			End If
		Next

		sw.Flush()
		sw = Nothing
		fs.Close()
	End Sub

	Public Sub Save(ByVal Encoding As System.Text.Encoding)
		Me.Save(sFileName, Encoding)
	End Sub

	'Salva il file
	Public Sub Save()
		Me.Save(sFileName, Me.oCurrentEncoding)
	End Sub

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return Me.aSections.GetEnumerator()
	End Function
End Class
