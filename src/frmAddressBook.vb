' Windows CE form for viewing and editing the shared contact collection Main.aMRContacts. The list
' view mirrors the collection row by row, and other handlers rely on list index i being collection
' index i. Selection changes run UpdateFields and SetMenu, which allow editing and deletion only
' when exactly one contact is selected and that contact is not Connected. CheckModified commits
' edits after the user confirms. It runs on text box validation, before closing and before adding.
' Add and delete change the collection and the list together, and the cut/copy/paste items act on
' whichever text box has focus.
Imports Microsoft.WindowsCE.Forms

Public Class frmAddressBook

    ''' <summary>
    ''' Soft input panel, enabled whenever a text box gains focus and turned off only when the form
    ''' actually closes.
    ''' </summary>
    Dim InputPanel1 As New InputPanel

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Closing is cancelled when CheckModified returns False, which means the edited name
    ''' duplicates another contact's name.
    ''' </summary>
    Private Sub frmAddressBook_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '
        e.Cancel = Not CheckModified()
        ' The panel is hidden only if the close goes ahead, so it stays available for correcting a
        ' rejected name.
        If Not e.Cancel Then InputPanel1.Enabled = False
        '
    End Sub
    '
    Private Sub SetLanguage()
        '
        Text = Language.LRS(57, "Rubrica")
        '
        lblName.Text = Language.LRS(58, "Nome")
        lblPhoneNumber.Text = Language.LRS(59, "N. Telefono")
        lblSenders.Text = Language.LRS(60, "Elenco contatti")
        '
        mnuExit.Text = Language.LRS(61, "Esci")
        mnuMenu.Text = Language.LRS(62, "Menu")
        mnuMenuCut.Text = Language.LRS(63, "Taglia")
        mnuMenuCopy.Text = Language.LRS(64, "Copia")
        mnuMenuPaste.Text = Language.LRS(65, "Incolla")
        mnuMenuAdd.Text = Language.LRS(66, "Aggiungi")
        mnuMenuDelete.Text = Language.LRS(67, "Elimina")
        '
    End Sub
    '
    Private Sub frmAddressBook_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        SetLanguage()

        ' Sorting must come before the rows are filled, because later handlers use the list view
        ' indices directly as indices into aMRContacts.
        Main.aMRContacts.Sort()

        Dim Contact As MRContacts.Contact
        With lsvSenders
            .Items.Clear()
            For Each Contact In Main.aMRContacts
                .Items.Add(New ListViewItem(New String() {Contact.Name, Contact.PhoneNumber}))
            Next
            If .Items.Count > 0 Then
                ' Selecting the first row makes the fields show the first contact. An empty
                ' collection leaves nothing selected, so UpdateFields clears and disables both
                ' fields.
                .Items(0).Selected = True
            End If
            ' Each column gets half of the client width minus 20, using integer division. For
            ' example, a width of 240 gives 110 per column.
            .Columns(0).Width = (.ClientSize.Width - 20) \ 2
            .Columns(1).Width = (.ClientSize.Width - 20) \ 2
        End With
        '
        UpdateFields()
        '
    End Sub
    '
    Private Sub SetMenu()
        ' Delete is allowed only for exactly one selected contact that is not Connected. Zero or
        ' several selections disable it.
        If lsvSenders.SelectedIndices.Count <> 1 Then
            mnuMenuDelete.Enabled = False
        Else
            mnuMenuDelete.Enabled = Not Main.aMRContacts(lsvSenders.SelectedIndices(0)).Connected
        End If
    End Sub
    '
    Private Sub UpdateFields()
        ' Any selection count other than one clears and disables both fields.
        If lsvSenders.SelectedIndices.Count <> 1 Then
            txtName.Text = String.Empty
            txtName.Enabled = False
            txtPhoneNumber.Text = String.Empty
            txtPhoneNumber.Enabled = False
        Else
            Dim bRO As Boolean
            '
            bRO = Main.aMRContacts(lsvSenders.SelectedIndices(0)).Connected
            txtName.Text = Main.aMRContacts(lsvSenders.SelectedIndices(0)).Name
            txtName.Enabled = Not bRO
            txtPhoneNumber.Text = Main.aMRContacts(lsvSenders.SelectedIndices(0)).PhoneNumber
            txtPhoneNumber.Enabled = Not bRO
        End If
        '
        SetMenu()
    End Sub
    '
    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus, txtPhoneNumber.GotFocus
        '
        InputPanel1.Enabled = True
        '
    End Sub
    '
    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress, txtPhoneNumber.KeyPress
        '
        If e.KeyChar = ";"c Then ' Il carattere ; è usato come separatore nel file dei contatti
            ' Marking the key as handled discards the typed semicolon so it never reaches the
            ' text.
            e.Handled = True
        End If
        '
    End Sub
    '
    Private Function CheckModified() As Boolean
        '
        If lsvSenders.SelectedIndices.Count = 1 Then
            '
            Dim bModified As Boolean
            Dim Contact As MRContacts.Contact
            Dim sName As String
            Dim sPhoneNumber As String
            Dim OtherContact As MRContacts.Contact
            '
            bModified = False
            ' Values are trimmed before comparing, so added leading or trailing spaces alone do
            ' not count as a change.
            sName = txtName.Text.Trim()
            Contact = Main.aMRContacts(lsvSenders.SelectedIndices(0))
            ' The comparison ignores case, so changing only the case, such as "anna" to "Anna", is
            ' not treated as a modification.
            If String.Compare(Contact.Name, sName, True) <> 0 Then
                ' A renamed contact is rejected if any other contact, checked by reference, has
                ' the same name ignoring case. The function then returns False without a message,
                ' which cancels validation or closing and aborts Add.
                For Each OtherContact In Main.aMRContacts
                    If Not OtherContact Is Contact Then
                        If String.Compare(OtherContact.Name, sName, True) = 0 Then
                            Return False
                        End If
                    End If
                Next
                bModified = True
            End If
            sPhoneNumber = txtPhoneNumber.Text.Trim()
            If String.Compare(Contact.PhoneNumber, sPhoneNumber, True) <> 0 Then
                bModified = True
            End If
            If bModified Then
                ' The default button is No. Answering No writes nothing but still returns True, so
                ' focus or closing proceeds and the stored contact keeps its old values.
                Select Case MessageBox.Show("Conferma modifica del contatto?", Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    Case DialogResult.Yes
                        ' Prosegui
                    Case DialogResult.No
                        Return True
                    Case Else
                        Return True
                End Select
                ' The trimmed values go back into the contact and into the selected row at the
                ' same index, and then the whole collection is saved.
                Contact.Name = sName
                Contact.PhoneNumber = sPhoneNumber
                With lsvSenders.Items(lsvSenders.SelectedIndices(0))
                    .SubItems(0).Text = Contact.Name
                    .SubItems(1).Text = Contact.PhoneNumber
                End With
                Main.aMRContacts.Save()
            End If
        End If
        '
        Return True
        '
    End Function
    '
    Private Sub txt_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating, txtPhoneNumber.Validating
        '
        e.Cancel = Not CheckModified()
        '
    End Sub
    '
    Private Sub lsvSenders_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvSenders.SelectedIndexChanged
        '
        UpdateFields()
        '
    End Sub
    '
    Private Sub mnuMenuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuAdd.Click

        ' A pending edit is settled first. If it fails the duplicate-name check, no contact is
        ' added.
        If Not CheckModified() Then Exit Sub
        '
        Dim iC As Integer
        Dim sName As String
        Dim sPhoneNumber As String
        Dim Exists As Boolean
        Dim Contact As MRContacts.Contact
        '
        iC = 0
        ' Placeholder phone text that the user is expected to overwrite.
        sPhoneNumber = "Inserire numero"
        ' Searches for the first unused name, checked case-insensitively: "Nome", then "Nome02",
        ' "Nome03" and so on. For example, if "Nome" and "Nome02" exist, the loop stops at iC = 3
        ' with "Nome03".
        Do
            iC = iC + 1
            sName = "Nome"
            If iC > 1 Then sName = sName & iC.ToString("00")
            Exists = False
            For Each Contact In Main.aMRContacts
                If String.Compare(Contact.Name, sName, True) = 0 Then
                    Exists = True
                    Exit For
                End If
            Next
            If Not Exists Then Exit Do
        Loop
        Contact = New MRContacts.Contact(sName, sPhoneNumber)
        ' The contact is appended to the collection and its row is appended to the list, keeping
        ' list and collection indices aligned.
        Main.aMRContacts.Add(Contact)
        '
        Dim oLVI As ListViewItem
        '
        For Each oLVI In lsvSenders.Items
            ' Clearing every other selection leaves exactly one selected row, so UpdateFields
            ' loads the new contact into editable fields.
            oLVI.Selected = False
        Next
        '
        With lsvSenders.Items.Add(New ListViewItem(New String() {Contact.Name, Contact.PhoneNumber}))
            .Selected = True
        End With
        '
        UpdateFields()
        '
    End Sub
    '
    Private Sub mnuMenuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDelete.Click
        ' Delete needs exactly one selection, since its index is used for both the collection and
        ' the list.
        If lsvSenders.SelectedIndices.Count <> 1 Then Exit Sub
        '
        If MessageBox.Show(Language.LRS(172, "Si conferma di voler eliminare il contatto selezionato ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then Exit Sub
        '
        Main.aMRContacts.RemoveAt(lsvSenders.SelectedIndices(0))
        ' SelectedIndices is read again before this row is removed, so it still gives the index
        ' used for the collection removal.
        lsvSenders.Items.RemoveAt(lsvSenders.SelectedIndices(0))
        ' With the row gone, UpdateFields sees no single selection and clears and disables the
        ' fields.
        UpdateFields()
        '
    End Sub
    '
    Private Sub mnuMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenu.Popup
        '
        Dim oTB As TextBox
        '
        oTB = Nothing
        ' Only the focused text box is a clipboard target. With neither focused, all three items
        ' are disabled.
        If txtName.Focused Then
            oTB = txtName
        ElseIf txtPhoneNumber.Focused Then
            oTB = txtPhoneNumber
        End If
        '
        mnuMenuCut.Enabled = (Not oTB Is Nothing) AndAlso (oTB.SelectionLength > 0)
        mnuMenuCopy.Enabled = (Not oTB Is Nothing) AndAlso (oTB.SelectionLength > 0)
        ' Paste needs a focused box and text on the clipboard. Cut and Copy need a non-empty
        ' selection.
        mnuMenuPaste.Enabled = (Not oTB Is Nothing) AndAlso (Clipboard.ContainsText())
        '
    End Sub
    '
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Closing raises the Closing event, whose handler can cancel the close if a pending edit
        ' is rejected.
        Me.Close()
    End Sub
    '
    Private Sub mnuMenuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuCut.Click
        '
        Dim oTB As TextBox
        '
        oTB = Nothing
        If txtName.Focused Then
            oTB = txtName
        ElseIf txtPhoneNumber.Focused Then
            oTB = txtPhoneNumber
        Else
            Exit Sub
        End If
        '
        Clipboard.SetDataObject(oTB.SelectedText)
        ' The selection is always copied, but it is removed only from an enabled, writable box, so
        ' on such a box Cut acts like Copy.
        If Not oTB.ReadOnly AndAlso oTB.Enabled Then oTB.SelectedText = String.Empty
        '
    End Sub
    '
    Private Sub mnuMenuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuCopy.Click
        '
        Dim oTB As TextBox
        '
        oTB = Nothing
        If txtName.Focused Then
            oTB = txtName
        ElseIf txtPhoneNumber.Focused Then
            oTB = txtPhoneNumber
        Else
            Exit Sub
        End If
        '
        Clipboard.SetDataObject(oTB.SelectedText)
        '
    End Sub
    '
    Private Sub mnuMenuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuPaste.Click
        '
        Dim oTB As TextBox
        '
        oTB = Nothing
        ' Paste replaces the current selection, or inserts at the caret when nothing is selected,
        ' and only in an enabled, writable box.
        If txtName.Focused Then
            oTB = txtName
        ElseIf txtPhoneNumber.Focused Then
            oTB = txtPhoneNumber
        Else
            Exit Sub
        End If
        '
        If Not oTB.ReadOnly AndAlso oTB.Enabled Then oTB.SelectedText = Clipboard.GetText()
        '
    End Sub
    '
End Class
