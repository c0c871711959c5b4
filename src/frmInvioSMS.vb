' Lets the user pick a contact that has a phone number, choose a stored message from one group
' folder or from all groups, edit its text and note, and send it as an SMS through Pocket Outlook,
' optionally keeping it in the loaded list. The group, message and recipient indices live in
' shared fields: they are read from the application registry key once per process and written back
' whenever the form closes, so a new instance reopens on the same choices. Load fills recipients
' and groups, FillList rebuilds the message list for a group name, and SetMenu syncs the text
' boxes and menu states to nSelectedSMS. Send and save first compare the typed description and
' text against the loaded list, ask how to resolve clashes, and then change the list and reload it
' through FillList.
Imports System.ComponentModel
Imports Microsoft.WindowsCE.Forms
Imports Microsoft.WindowsMobile.PocketOutlook

Partial Public Class frmInvioSMS

#Region "Variables"
    ''' <summary>
    ''' Soft input panel, turned on when an editable field gets focus and turned off only in the
    ''' Closing handler.
    ''' </summary>
    Private InputPanel1 As New InputPanel()
    ''' <summary>
    ''' Messages of the group shown in cmbGroup, replaced on every FillList call; its Name is passed
    ''' back to FillList to reload, and an empty Name marks the all-groups list.
    ''' </summary>
    Private aSMSs As SMSs
    ''' <summary>
    ''' Index into both aSMSs and cmbDescription, which FillList fills in the same order; -1 means
    ''' no message is selected.
    ''' </summary>
    Private nSelectedSMS As Integer
    ''' <summary>
    ''' Filled together with cmbRecipient in FillRecipients, so the combo's SelectedIndex is used
    ''' directly as an index into this list.
    ''' </summary>
    Private aRecipients As List(Of MRContacts.Contact)                      'Destinatari che hanno un numero di telefono
#End Region

#Region "Saved preference"
    ''' <summary>
    ''' Shared so the value outlives a single form instance; -1 is both the "nothing chosen yet"
    ''' marker and the default used when the registry has no value.
    ''' </summary>
    Private Shared nLastSelectedSMSIndex As Integer = -1
    Private Shared nLastSelectedSMSsIndex As Integer = -1
    Private Shared nLastSelectedRecipientIndex As Integer = -1

    ''' <summary>
    ''' Runs once, before the first use of the class, so the values are read from the registry only
    ''' once per process; Convert.ToInt32 turns the stored object back into an Integer.
    ''' </summary>
    Shared Sub New()
        nLastSelectedSMSIndex = Convert.ToInt32(Main.AppRegistryKey.GetValue("LastSelectedSMSIndex", nLastSelectedSMSIndex))                       'Indice dell'ultimo SMS selezionato
        nLastSelectedSMSsIndex = Convert.ToInt32(Main.AppRegistryKey.GetValue("LastSelectedSMSsIndex", nLastSelectedSMSsIndex))                     'Indice dell'ultimo SMSs selezionato
        nLastSelectedRecipientIndex = Convert.ToInt32(Main.AppRegistryKey.GetValue("LastSelectedRecipientIndex", nLastSelectedRecipientIndex))      'Indice dell'ultimo destinatario selezionato
    End Sub

    Private Sub frmInvioSMS_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The panel is hidden only when the close actually goes ahead.
        If (e.Cancel = False) Then
            InputPanel1.Enabled = False
        End If
        ' The indices are written even when another handler cancels the close, so the registry
        ' always holds the latest choices.
        Main.AppRegistryKey.SetValue("LastSelectedSMSIndex", nLastSelectedSMSIndex)
        Main.AppRegistryKey.SetValue("LastSelectedSMSsIndex", nLastSelectedSMSsIndex)
        Main.AppRegistryKey.SetValue("LastSelectedRecipientIndex", nLastSelectedRecipientIndex)
    End Sub
#End Region

#Region "Form Management"
    ''' <summary>
    ''' Every caption goes through Language.LRS with a numeric key and an Italian fallback text;
    ''' Load calls this first, before any list is filled.
    ''' </summary>
    Private Sub SetLanguage()
        'Form name
        Me.Text = Language.LRS(68, "Invio SMS")

        'Labels
        Me.lblRecipient.Text = Language.LRS(69, "Destinatario")
        Me.lblGroup.Text = Language.LRS(168, "Dispositivo")
        Me.lblDescription.Text = Language.LRS(70, "Descrizione comando")
        Me.lblMessage.Text = Language.LRS(71, "Stringa di comando")
        Me.lblNote.Text = Language.LRS(72, "Note")

        ' Menu & Menu Items
        Me.mnuExit.Text = Language.LRS(61, "Esci")
        Me.mnuMenu.Text = Language.LRS(62, "Menu")
        Me.mnuMenuCut.Text = Language.LRS(63, "Taglia")
        Me.mnuMenuCopy.Text = Language.LRS(64, "Copia")
        Me.mnuMenuPaste.Text = Language.LRS(65, "Incolla")
        Me.mnuMenuSendSMS.Text = Language.LRS(73, "Invia SMS")
        Me.mnuMenuSaveSMS.Text = Language.LRS(110, "Salva SMS senza inviare")
        Me.mnuMenuDeleteSMS.Text = Language.LRS(111, "Elimina SMS visualizzato")
        Me.mnuMenuTasks.Text = Language.LRS(83, "Operazioni pianificate")
        Me.mnuMenuAddGroup.Text = Language.LRS(169, "Aggiungi nuovo gruppo")
        Me.mnuMenuDeleteGroup.Text = Language.LRS(170, "Elimina gruppo")
    End Sub ' SetLanguage

    Private Sub frmInvioSMS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLanguage()
        ' The list must exist before FillRecipients, which clears it before refilling.
        aRecipients = New List(Of MRContacts.Contact)
        FillRecipients()

        ' Carica nella ComboBox la lista di tutti i  dispositivi
        With Me.cmbGroup
            Dim DirInfo As IO.DirectoryInfo
            Dim DirInfo2 As IO.DirectoryInfo

            ' Item 0 is always the all-groups entry, so each folder sits one position later than
            ' in GetDirectories and any index above 0 means a real group.
            .Items.Clear()

            'Aggiunge ai dispositivi la voce 'tutti i dispositivi' in prima posizione
            .Items.Add(Language.LRS(173, "Tutti i dispositivi"))

            'Aggiunge ai dispositivi tutte le directories presenti
            DirInfo = New IO.DirectoryInfo(SMSs.SMSsFolder)

            'Aggiunge ai dispositivi gli eventuali sotto-dispositivi in quanto al momento non ve ne sono che non comportano il doppio inserimento
            For Each DirInfo2 In DirInfo.GetDirectories()
                .Items.Add(DirInfo2.Name)
            Next

            ' Indice dell'ultimo dispositivo selezionato in altre schermate per lo stesso device
            If nLastSelectedSMSsIndex < 0 OrElse nLastSelectedSMSsIndex >= .Items.Count Then
                ' A stored index outside the current items, e.g. 5 after folders were removed
                ' leaving 3 entries, falls back to the all-groups entry.
                nLastSelectedSMSsIndex = 0
            End If

            ' Seleziona in questa schermata il dispositivo selezionato nell'altra
            .SelectedIndex = nLastSelectedSMSsIndex
        End With

        ' Indice dell'ultimo SMS selezionato in altre schermate
        nSelectedSMS = nLastSelectedSMSIndex
        ' Selecting the group above raises cmbGroup_SelectedIndexChanged, but that handler sees
        ' nLastSelectedSMSsIndex already equal to the new index and loads nothing, so the list is
        ' loaded here; nSelectedSMS is restored first because FillList clamps it and selects it.
        If nLastSelectedSMSsIndex = 0 Then      ' Visualizza tutti i gruppi
            FillList(String.Empty)
        Else
            ' Group items other than item 0 are folder names, so the selected item is the group
            ' name FillList expects.
            FillList(CType(cmbGroup.SelectedItem, String))
        End If
        ' DropDown lets the user type a description that is not in the list; send and save read
        ' cmbDescription.Text, not the selected item.
        cmbDescription.DropDownStyle = ComboBoxStyle.DropDown
        txtNote.ScrollBars = ScrollBars.Both

        ' The multi-send item is taken out of the menu on load, so it never appears on this form.
        mnuMenu.MenuItems.Remove(mnuMenuSendMultiSMS)
        SetMenu()
    End Sub

    ''' <summary>
    ''' An empty name loads the all-groups list; any other name loads that group.
    ''' </summary>
    Private Sub FillList(ByVal name As String)
        Dim sms As SMS

        aSMSs = New SMSs(name)

        With cmbDescription
            .Items.Clear()
            ' Descriptions are added in the list's own order, which keeps combo indices equal to
            ' aSMSs indices.
            For Each sms In aSMSs
                .Items.Add(sms.Description)
            Next
        End With

        ' An out-of-range index becomes the last item: with 3 messages an index of 7 becomes 2,
        ' and with no messages it becomes -1, leaving nothing selected.
        If nSelectedSMS < 0 OrElse nSelectedSMS >= cmbDescription.Items.Count Then nSelectedSMS = cmbDescription.Items.Count - 1
        ' A new index here raises cmbDescription_SelectedIndexChanged, which also copies it into
        ' the shared field and calls SetMenu.
        cmbDescription.SelectedIndex = nSelectedSMS
        SetMenu()
    End Sub

    ''' <summary>
    ''' Shows the selected message and note, or clears the combo text and both boxes when
    ''' nSelectedSMS is outside aSMSs, and recomputes which menu items are enabled.
    ''' </summary>
    Private Sub SetMenu()
        If (nSelectedSMS >= 0 AndAlso nSelectedSMS < aSMSs.Count) Then
            txtMessage.Text = aSMSs.Item(nSelectedSMS).Message
            txtNote.Text = aSMSs.Item(nSelectedSMS).Note
        Else
            cmbDescription.SelectedIndex = -1
            cmbDescription.Text = String.Empty
            txtMessage.Text = String.Empty
            txtNote.Text = String.Empty
        End If
        Me.mnuMenuDeleteSMS.Enabled = (nSelectedSMS >= 0)
        ' Sending is turned off in demo mode whatever the selection.
        Me.mnuMenuSendSMS.Enabled = Not Main.DemoMode
        ' Only a real group can be deleted; index 0 is the all-groups entry.
        Me.mnuMenuDeleteGroup.Enabled = (Me.cmbGroup.SelectedIndex > 0)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
#End Region

#Region "Manage Recipients"
    ''' <summary>
    ''' Contacts without a phone number are skipped, so aRecipients and the combo can be shorter
    ''' than Main.aMRContacts.
    ''' </summary>
    Private Sub FillRecipients()                  ' Riempie la combo dei destinatari
        Dim oContact As MRContacts.Contact

        aRecipients.Clear()

        ' Dopo aver annullato il contenuto precedente carica nella ComboBox la lista dei destinatari
        Me.cmbRecipient.Items().Clear()
        For Each oContact In Main.aMRContacts
            If (IsFullValue(oContact.PhoneNumber)) Then
                aRecipients.Add(oContact)
                ' Entries read "Name (Number)"; the number comes from aRecipients when sending,
                ' not from this text.
                Me.cmbRecipient.Items.Add(oContact.Name & " (" & oContact.PhoneNumber & ")")
            End If
        Next

        ' Seleziona il precedente destinatario selezionato, se non vi è alcuna selezione effettuata
        If (nLastSelectedRecipientIndex < 0) Then
            ' With no recipients, the next check turns this 0 into -1, so the combo is left with
            ' no selection.
            nLastSelectedRecipientIndex = 0
        End If
        If (nLastSelectedRecipientIndex >= Me.cmbRecipient.Items.Count) Then
            ' A stored index past the end moves to the last contact, e.g. 4 becomes 1 when only 2
            ' contacts have numbers.
            nLastSelectedRecipientIndex = Me.cmbRecipient.Items.Count - 1
        End If
        Me.cmbRecipient.SelectedIndex = nLastSelectedRecipientIndex
    End Sub
#End Region

#Region "Select SMS"
    Private Sub cmbDescription_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDescription.SelectedIndexChanged
        ' The instance and shared indices are kept in step so the next form opened restores this
        ' message.
        nSelectedSMS = cmbDescription.SelectedIndex
        nLastSelectedSMSIndex = nSelectedSMS
        SetMenu()
    End Sub
#End Region

#Region "InputPanel control"
    ''' <summary>
    ''' One handler serves all three editable controls.
    ''' </summary>
    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.GotFocus, cmbDescription.GotFocus, txtMessage.GotFocus
        InputPanel1.Enabled = True
    End Sub

    Private Sub txtMessage_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMessage.KeyPress, txtNote.KeyPress
        ' The SMS.SEPARATOR character is swallowed, so it can't be typed into the message or the
        ' note.
        If (e.KeyChar = SMS.SEPARATOR) Then
            e.Handled = True
            Exit Sub
        End If
    End Sub
#End Region

#Region "Menu"
    Private Sub mnuMenuSendSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuSendSMS.Click

        ' The recipient is checked first, so aRecipients is never indexed with -1 below.
        If Me.cmbRecipient.SelectedIndex < 0 Then                                               ' ... se non vi è un destinatario selezionato
            MessageBox.Show(Language.LRS(26, "Specificare un destinatario!"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        Dim oContact As MRContacts.Contact = aRecipients(Me.cmbRecipient.SelectedIndex)             'Recupera il numero di telefono a cui inviare l'SMS
        Dim sms As SMS
        Dim sDescription As String = Me.cmbDescription.Text.Trim
        ' An empty description is allowed, but the message is then sent without being added to the
        ' list.
        If (sDescription.Length <= 0) Then                                                      'Se la descrizione non è specificata ... 
            Select Case MessageBox.Show(Language.LRS(27, "Se non si specifica una descrizione il messaggio non verrà inserito tra quelli inviati. Continuare ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Case Windows.Forms.DialogResult.Yes                                             ' le scelta fatta non permette di estrapolare le istruzioni per l'invio dell'SMS
                    sDescription = String.Empty
                Case Windows.Forms.DialogResult.No
                    Exit Sub
            End Select
        End If

        Dim sMessage As String = txtMessage.Text.Trim
        If (sMessage.Length <= 0) Then                                                          ' ... se non vi è un testo ...
            MessageBox.Show(Language.LRS(28, "Specificare un messaggio da inviare !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        Dim sNote As String = txtNote.Text.Trim
        Dim smsToUpdate As SMS = Nothing
        Dim bCancelYesNo As Boolean = False
        ' Controllo nomi già presenti 
        If (IsFullValue(sDescription)) Then
            ' Comparisons are case-insensitive; only the first clash is reported, because the loop
            ' exits after the prompt.
            For Each sms In aSMSs
                If (String.Compare(sms.Message, sMessage, True) <> 0 AndAlso String.Compare(sms.Description, sDescription, True) = 0) Then
                    ' ... esiste già un messaggio con la stessa descrizione ma un testo diverso
                    Select Case MessageBox.Show(Language.LRS(29, "Esiste già un messaggio con la stessa descrizione, ma un testo diverso. Sovrascrivere comunque quello esistente ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        ' Yes keeps the description, so the new text is added under it after
                        ' sending.
                        Case Windows.Forms.DialogResult.Yes                                             'Sovrascrive
                        Case Windows.Forms.DialogResult.No
                            bCancelYesNo = True
                            ' Blanking the description also skips the second clash check and the
                            ' save after sending.
                            sDescription = String.Empty                                             ' e non salva il messaggio
                    End Select
                    Exit For
                End If
            Next sms
        End If
        ' Runs only while a description remains, so a No in the first check never leads to a
        ' second prompt.
        If (IsFullValue(sDescription)) AndAlso IsFullValue(sMessage) Then
            For Each sms In aSMSs
                If (String.Compare(sms.Description, sDescription, True) <> 0 AndAlso String.Compare(sms.Message, sMessage, True) = 0) Then
                    ' ... esiste già un messaggio con lo stesso testo ma una descrizione diversa
                    Select Case MessageBox.Show(Language.LRS(30, "Esiste già un messaggio con la stesso testo, ma una descrizione diversa. Sovrascrivere comunque quello esistente ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        Case Windows.Forms.DialogResult.Yes                                             'Lo elimina
                            ' The old entry is only marked here; it is deleted after a successful
                            ' send.
                            smsToUpdate = sms
                        Case Windows.Forms.DialogResult.No
                            bCancelYesNo = True
                            smsToUpdate = Nothing
                    End Select
                    Exit For
                End If
            Next sms
        End If
        ' Any No above means part of the save was declined, so the user decides whether the SMS
        ' still goes out.
        If (bCancelYesNo = True) Then
            Select Case MessageBox.Show(Language.LRS(181, "Inviare comunque il messaggio ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Case Windows.Forms.DialogResult.Yes                                             'Invia comunque il messaggio
                Case Windows.Forms.DialogResult.No
                    Exit Sub
            End Select
        End If

        ' Crea il messaggio sms
        Dim objSMS As SmsMessage = Nothing
        Try
            ' If building or sending the message throws, the catch is reached before any list
            ' change, so a failed send leaves the saved messages untouched.
            objSMS = New SmsMessage(oContact.PhoneNumber, sMessage)
            objSMS.Send()
            If (Not (smsToUpdate Is Nothing)) Then
                aSMSs.Delete(smsToUpdate)
            End If
            If (IsFullValue(sDescription)) Then                                 ' Salva solo SMS con descrizione
                ' Add returns the new message's index, which becomes the selection; FillList
                ' reloads the same group and clamps that index if needed.
                nSelectedSMS = aSMSs.Add(New SMS(sDescription, sMessage, sNote))
                FillList(aSMSs.Name)
                SetMenu()
            End If
            MessageBox.Show(Language.LRS(31, "Messaggio correttamente inviato."), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Catch ex As Exception
            ' The localized text is followed by the exception text on a new line.
            MessageBox.Show(Language.LRS(32, "Impossibile inviare il messaggio.") & Chars.CRLF & ex.Message, Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike sending, saving needs a description and text, and any No aborts the whole save
    ''' instead of asking to go on.
    ''' </summary>
    Private Sub mnuMenuSaveSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuSaveSMS.Click
        Dim sms As SMS
        Dim sDescription As String = Me.cmbDescription.Text.Trim
        Dim sMessage As String = txtMessage.Text.Trim
        Dim sNote As String
        Dim oldsms As SMS = Nothing

        ' Controllo nomi già presenti 
        If (IsFullValue(sDescription)) Then
            For Each sms In aSMSs
                ' Same description with different text: Yes lets the new entry be added under that
                ' description, No stops the save.
                If (String.Compare(sms.Message, sMessage, True) <> 0 AndAlso String.Compare(sms.Description, sDescription, True) = 0) Then
                    ' ... esiste già un messaggio con questa descrizione
                    Select Case MessageBox.Show(Language.LRS(29, "Esiste già un messaggio con la stessa descrizione, ma un testo diverso. Sovrascrivere comunque quello esistente ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        Case Windows.Forms.DialogResult.Yes                                                 'Sovrascrive
                        Case Windows.Forms.DialogResult.No
                            Exit Sub
                    End Select
                    Exit For
                End If
            Next sms
        Else
            MessageBox.Show(Language.LRS(101, "E' necessario specificare una descrizione per il messaggio."), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) ' ... per salvare il testo è obbligatorio specificare una descrizione 
            Exit Sub
        End If

        ' Il testo da inviare è obbligatorio per salvare
        If (sMessage.Length <= 0) Then                                                                      '... se non vi è un testo ...
            MessageBox.Show(Language.LRS(102, "Specificare un messaggio da salvare !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        sNote = txtNote.Text.Trim

        ' Salva il precedente SMS: dovrebbe perdersi per l'aggiornamento ma per l'utente non è chiaro che si aggiorni un determinato messaggio
        If (IsFullValue(sMessage)) Then
            For Each sms In aSMSs
                ' Same text under a different description: Yes marks the old entry to be deleted
                ' after the new one is added, No stops the save.
                If (String.Compare(sms.Description, sDescription, True) <> 0 AndAlso String.Compare(sms.Message, sMessage, True) = 0) Then
                    Select Case MessageBox.Show(Language.LRS(30, "Esiste già un messaggio con la stesso testo, ma una descrizione diversa. Eliminare il messaggio precedente ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        Case Windows.Forms.DialogResult.Yes                                                 'Sovrascrive
                            oldsms = sms
                        Case Windows.Forms.DialogResult.No
                            Exit Sub
                    End Select
                    Exit For
                End If
            Next sms
        End If

        ' Crea il messaggio sms
        aSMSs.Add(New SMS(sDescription, sMessage, sNote))
        nSelectedSMS = 0                                        'Mette in testa il nuovo messaggio
        ' The old entry is deleted only after the new one has been added.
        If (Not (oldsms Is Nothing)) Then
            aSMSs.Delete(oldsms)
        End If
        ' Reloading rebuilds the combo from the stored list and clamps the head index 0 to -1 if
        ' the list ended up empty.
        FillList(aSMSs.Name)
        SetMenu()
        MessageBox.Show(Language.LRS(103, "Messaggio correttamente salvato."), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Sub

    Private Sub mnuMenuDeleteSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteSMS.Click
        ' Button2 makes No the default answer, so pressing enter does not delete.
        If MessageBox.Show(Language.LRS(33, "Eliminare il messaggio selezionato ?"), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then Exit Sub
        If (nSelectedSMS >= 0 AndAlso nSelectedSMS < aSMSs.Count) Then
            aSMSs.RemoveAt(nSelectedSMS)
            ' After removal the selection stays at the same position or moves to the new last
            ' item: deleting index 4 of 5 gives 3, deleting the only message gives -1.
            If (nSelectedSMS >= aSMSs.Count) Then nSelectedSMS = aSMSs.Count - 1
            FillList(aSMSs.Name)
            ' With nothing left to select, the description, text and note are cleared.
            If (nSelectedSMS < 0) Then
                cmbDescription.SelectedIndex = -1
                cmbDescription.Text = String.Empty
                txtMessage.Text = String.Empty
                txtNote.Text = String.Empty
            End If
            SetMenu()
        End If
    End Sub

    Private Sub mnuMenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuCut.Click
        ' Only the message and note boxes take part; cmbDescription is never the target of cut,
        ' copy or paste.
        Dim focusedText As TextBox = Nothing
        If (txtMessage.Focused()) Then
            focusedText = txtMessage
        ElseIf (txtNote.Focused()) Then
            focusedText = txtNote
        End If
        If (Not (focusedText Is Nothing)) Then
            Clipboard.SetDataObject(focusedText.SelectedText())
            ' The selection is copied even from a read-only or disabled box, but text is removed
            ' only from an editable one.
            If (focusedText.ReadOnly = False AndAlso focusedText.Enabled = True) Then
                focusedText.SelectedText = String.Empty
            End If
        End If
    End Sub

    Private Sub mnuMenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuCopy.Click
        Dim focusedText As TextBox = Nothing
        If (txtMessage.Focused()) Then
            focusedText = txtMessage
        ElseIf (txtNote.Focused()) Then
            focusedText = txtNote
        End If
        If (Not (focusedText Is Nothing)) Then
            Clipboard.SetDataObject(focusedText.SelectedText())
        End If
    End Sub

    Private Sub mnuMenuPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuPaste.Click
        Dim focusedText As TextBox = Nothing
        If (txtMessage.Focused()) Then
            focusedText = txtMessage
        ElseIf (txtNote.Focused()) Then
            focusedText = txtNote
        End If
        If (Not (focusedText Is Nothing)) Then
            ' Pasting replaces the current selection, or inserts at the caret when nothing is
            ' selected.
            If (focusedText.ReadOnly = False AndAlso focusedText.Enabled = True) Then
                focusedText.SelectedText = Clipboard.GetText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Evaluated each time the menu opens, so item states follow the current focus, selection and
    ''' clipboard.
    ''' </summary>
    Private Sub mnuMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenu.Popup
        Dim focusedText As TextBox = Nothing
        If (txtMessage.Focused()) Then
            focusedText = txtMessage
        ElseIf (txtNote.Focused()) Then
            focusedText = txtNote
        End If
        Me.mnuMenuCut.Enabled = Not (focusedText Is Nothing) AndAlso focusedText.SelectionLength > 0
        Me.mnuMenuCopy.Enabled = Not (focusedText Is Nothing) AndAlso focusedText.SelectionLength > 0
        Me.mnuMenuPaste.Enabled = Not (focusedText Is Nothing) AndAlso Clipboard.ContainsText()

        ' Una pianificazione ha senso solo se ...
        mnuMenuTasks.Enabled = (aSMSs.Count > 0 AndAlso Main.aMRContacts.Count > 0) ' ... vi sono messaggi nella lista e contatti a cui poterli inviare
    End Sub

    Private Sub mnuMenuTasks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuTasks.Click
        ' Shown modally with this form as owner, then disposed as soon as it closes.
        Dim tasks As New frmSMSTasks
        tasks.Owner = Me
        tasks.Icon = Icon
        tasks.ShowDialog()
        tasks.Dispose()
        tasks = Nothing
    End Sub

    Private Sub cmbGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGroup.SelectedIndexChanged
        ' Does nothing when the index equals the stored one, which is what happens when Load
        ' selects the saved group.
        If (nLastSelectedSMSsIndex <> Me.cmbGroup.SelectedIndex) Then
            nLastSelectedSMSsIndex = Me.cmbGroup.SelectedIndex
            If (nLastSelectedSMSsIndex = 0) Then            ' Tutti i gruppi
                ' The all-groups list is reloaded only if the current list belongs to a named
                ' group or none is loaded yet, and its selection restarts at the first message.
                If (aSMSs Is Nothing OrElse aSMSs.Name.Trim.Length > 0) Then       'Lista vuota o diversa da quella che si cerca
                    nSelectedSMS = 0
                    FillList(String.Empty)
                End If
            Else
                Dim sSMSsGroup As String = CType(Me.cmbGroup.SelectedItem, String)
                ' Group names are compared case-insensitively; a reload keeps nSelectedSMS, which
                ' FillList then clamps to the new list.
                If (aSMSs Is Nothing OrElse String.Compare(aSMSs.Name, sSMSsGroup, True) <> 0) Then       'Lista vuota o diversa da quella che si cerca
                    FillList(sSMSsGroup)
                End If
            End If
        End If
    End Sub

    Private Sub mnuMenuAddGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuAddGroup.Click
        Dim myFrmInputBox As New frmInputBox
        Dim sGroupName As String

        myFrmInputBox.Value = String.Empty
        myFrmInputBox.InputType = TypeCode.String
        myFrmInputBox.Message = "Inserire nome del nuovo gruppo"

        If (myFrmInputBox.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' Names are trimmed and uppercased before the folder is created and shown in the
            ' combo.
            sGroupName = myFrmInputBox.Value.Trim.ToUpper
            If (sGroupName.Trim.Length > 0) Then
                ' Crea le directory per l'SMSs
                Try
                    ' Directory.CreateDirectory does nothing when the folder already exists, so an
                    ' existing group name does not raise an error here.
                    IO.Directory.CreateDirectory(SMSs.DataFolder(sGroupName))
                    ' Add returns the new entry's index; selecting it raises the change handler,
                    ' which loads the new group's list.
                    cmbGroup.SelectedIndex = cmbGroup.Items.Add(sGroupName)
                    SetMenu()
                Catch ex As Exception
                    ' Any folder creation error is shown with its own message and the combo is
                    ' left unchanged.
                    MessageBox.Show(ex.Message, Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End Try
            Else
                MessageBox.Show("E' obbligatorio specificare un nome per il gruppo", Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        End If
        myFrmInputBox.Dispose()
        myFrmInputBox = Nothing
    End Sub

    Private Sub mnuMenuDeleteGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteGroup.Click
        ' Guards the all-groups entry at index 0, matching the enabled state SetMenu gives this
        ' item.
        If (Me.cmbGroup.SelectedIndex > 0) Then
            ' aSMSs.Name fills the %1 placeholder; it names the group being deleted because the
            ' change handler loaded that group when it was selected.
            If (MessageBox.Show(Language.LRS(171, "Si conferma di voler eliminare il dispositivo %1 ?", aSMSs.Name), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes) Then Exit Sub

            ' Elimina il gruppo selezionato
            Dim nCurrentSelectedGroupIndex As Integer = Me.cmbGroup.SelectedIndex
            ' Removing the selected entry shifts later groups down. The clamp makes deleting the
            ' last group fall back to the previous one, or to index 0 when no groups remain.
            ' Removing it leaves no group selected: the change handler has nothing to load then.
            nLastSelectedSMSsIndex = -1
            Me.cmbGroup.Items.RemoveAt(nCurrentSelectedGroupIndex)
            If (nCurrentSelectedGroupIndex >= Me.cmbGroup.Items.Count) Then
                nCurrentSelectedGroupIndex = Me.cmbGroup.Items.Count - 1
            End If
            ' The group's stored data is deleted before the selection moves to another entry. The
            ' selection is cleared first, so the entry that took the deleted group's index is
            ' loaded as a change too.
            aSMSs.Delete()
            Me.cmbGroup.SelectedIndex = -1
            Me.cmbGroup.SelectedIndex = nCurrentSelectedGroupIndex
            ' SetMenu recomputes the delete-group item for the new selection, turning it off when
            ' the fallback is the all-groups entry.
            SetMenu()
        End If
    End Sub

    Private Sub cmbRecipient_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRecipient.SelectedIndexChanged
        ' Stored in the shared field so the Closing handler writes it to the registry and the next
        ' form opens on the same contact.
        nLastSelectedRecipientIndex = cmbRecipient.SelectedIndex
    End Sub
#End Region

End Class
