''' <summary>
''' Dialog that edits the scheduled SMS task in SelectedTask: on load it fills the recipient,
''' message-group, message and task-type combos, then copies the task's fields into the controls
''' with UpdateFields. SetMenu shows or enables controls to suit the chosen task type. On OK,
''' CheckModified validates the inputs, writes changed values back onto the task and saves the
''' shared task list only when something changed. The last chosen recipient and message-group
''' indices live in shared fields, are loaded from the registry once per process and are written
''' back each time the form closes.
''' </summary>
Public Class frmSMSTask
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Soft keyboard; txtDescription's GotFocus turns it on, and the Closing handler turns it off
    ''' unless the close is cancelled.
    ''' </summary>
    Private InputPanel1 As New Microsoft.WindowsCE.Forms.InputPanel

    ''' <summary>
    ''' Message set currently shown in cmbMessage. FillList rebuilds it and the combo together, so
    ''' combo index N is item N of this collection.
    ''' </summary>
    Private aSMSs As SMSs
    ''' <summary>
    ''' Task being edited; it must be set before the form loads. When it is Nothing, UpdateFields
    ''' blanks the controls, SetMenu disables the inputs and CheckModified returns True without
    ''' saving.
    ''' </summary>
    Private oSelectedTask As SMSTask
    ''' <summary>
    ''' Contacts with a usable phone number, kept in the same order as the cmbRecipient items so a
    ''' combo index can be mapped back to its contact.
    ''' </summary>
    Private aRecipients As List(Of MRContacts.Contact)

    ''' <summary>
    ''' Shared, so the remembered selections outlive each form instance; -1 means nothing
    ''' remembered, and is also the registry default used when no value is stored.
    ''' </summary>
    Private Shared nLastSelectedRecipientIndex As Integer = -1
    Private Shared nLastSelectedSMSsIndex As Integer = -1

    ''' <summary>
    ''' Runs once, before the first form instance is built, and seeds both remembered indices from
    ''' the registry.
    ''' </summary>
    Shared Sub New()
        nLastSelectedRecipientIndex = Convert.ToInt32(AppRegistryKey.GetValue("LastSelectedRecipientIndex2", nLastSelectedRecipientIndex))

        nLastSelectedSMSsIndex = Convert.ToInt32(AppRegistryKey.GetValue("LastSelectedSMSsIndex2", nLastSelectedSMSsIndex))
    End Sub

    Public Property SelectedTask() As SMSTask
        Get
            Return oSelectedTask
        End Get
        Set(ByVal Value As SMSTask)
            oSelectedTask = Value
        End Set
    End Property

#Region " Form "

    ''' <summary>
    ''' The recipient index is read from the combo at close time, while the group index already
    ''' holds whatever cmbGroup_SelectedIndexChanged last stored; both are persisted even when the
    ''' close is cancelled.
    ''' </summary>
    Private Sub frmSMSTask_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not e.Cancel Then
            InputPanel1.Enabled = False
        End If

        ' Memorizza le selezioni fatte
        nLastSelectedRecipientIndex = Me.cmbRecipient.SelectedIndex
        AppRegistryKey.SetValue("LastSelectedRecipientIndex2", nLastSelectedRecipientIndex)

        AppRegistryKey.SetValue("LastSelectedSMSsIndex2", nLastSelectedSMSsIndex)
    End Sub

    ''' <summary>
    ''' Each LRS call takes a string id and an Italian fallback text. The seven weekday items are
    ''' relabelled by position, so the designer must list them in that order.
    ''' </summary>
    Private Sub SetLanguage()
        Me.Text = Language.LRS(83, "Operazioni pianificate")
        Me.lblDescription.Text = Language.LRS(58, "Nome")
        Me.lblRecipient.Text = Language.LRS(69, "Destinatario")
        Me.lblGroup.Text = Language.LRS(168, "Dispositivo")
        Me.lblMessage.Text = Language.LRS(17, "Messaggio")
        Me.lblTaskType.Text = Language.LRS(106, "Tipo")
        Me.lblTime.Text = Language.LRS(107, "Ora di invio")
        Me.lblStep.Text = Language.LRS(108, "Ogni")
        Me.lblMaxIterations.Text = Language.LRS(164, "Max ripetizioni")
        Me.lblDayOfMonth.Text = Language.LRS(109, "Giorno del mese")

        Me.lsvDaysOfWeek.Items(0).Text = Language.LRS(74, "Lunedì")
        Me.lsvDaysOfWeek.Items(1).Text = Language.LRS(75, "Martedì")
        Me.lsvDaysOfWeek.Items(2).Text = Language.LRS(76, "Mercoledì")
        Me.lsvDaysOfWeek.Items(3).Text = Language.LRS(77, "Giovedì")
        Me.lsvDaysOfWeek.Items(4).Text = Language.LRS(78, "Venerdì")
        Me.lsvDaysOfWeek.Items(5).Text = Language.LRS(79, "Sabato")
        Me.lsvDaysOfWeek.Items(6).Text = Language.LRS(80, "Domenica")

        Me.mnuCancel.Text = Language.LRS(105, "Annulla")
        Me.mnuOK.Text = Language.LRS(82, "OK")
    End Sub

    ''' <summary>
    ''' The order matters: aRecipients and aSMSs must exist before the Fill methods run. The groups
    ''' combo must be built before its remembered index is restored. UpdateFields comes last because
    ''' it reads the filled combos.
    ''' </summary>
    Private Sub frmSMSTask_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLanguage()

        ' Sorting first makes the recipient combo alphabetical and keeps the saved recipient index
        ' pointing at the same position it had last time.
        aMRContacts.Sort()

        aRecipients = New List(Of MRContacts.Contact)

        ' Placeholder set so the group-change handler never sees Nothing; FillList replaces it at
        ' once with the unnamed (all devices) set.
        aSMSs = New SMSs(String.Empty)

        FillRecipients()

        FillList(String.Empty)


        With Me.cmbGroup
            .Items.Clear()

            ' Entry 0 stands for the unnamed set; entries 1 and up are the subfolder names of
            ' SMSs.SMSsFolder, and the selected name is passed to FillList to load that folder's
            ' messages.
            .Items.Add(Language.LRS(173, "Tutti i dispositivi"))

            Dim di As New System.IO.DirectoryInfo(SMSs.SMSsFolder)
            Dim diChild As System.IO.DirectoryInfo
            For Each diChild In di.GetDirectories
                .Items.Add(diChild.Name)
            Next

            ' A stored index can go out of range if folders were removed since it was saved; for
            ' example, a saved 3 with only two subfolders (Count 3) falls back to 0.
            If nLastSelectedSMSsIndex < 0 OrElse nLastSelectedSMSsIndex >= .Items.Count Then
                nLastSelectedSMSsIndex = 0
            End If
            ' The change handler compares against nLastSelectedSMSsIndex, which already equals
            ' this index, so a named group's messages are loaded here.
            .SelectedIndex = nLastSelectedSMSsIndex
            If nLastSelectedSMSsIndex > 0 Then FillList(CType(.SelectedItem, String))
        End With

        ' The order of these items must match GetTaskTypeFromIndex and the Select Case in
        ' UpdateFields. Selecting index 0 raises SelectedIndexChanged, which calls SetMenu.
        With Me.cmbTaskType
            .Items.Clear()

            .Items.Add(Language.LRS(163, "Ogni minuto"))
            .Items.Add(Language.LRS(162, "Ogni ora"))
            .Items.Add(Language.LRS(48, "Ogni giorno"))
            .Items.Add(Language.LRS(49, "Ogni settimana"))
            .Items.Add(Language.LRS(50, "Ogni mese"))

            .SelectedIndex = 0
        End With

        UpdateFields()
    End Sub

    ''' <summary>
    ''' An empty name loads the unnamed set. The first message is preselected whenever the set has
    ''' any, and SetMenu is called again because it runs after every list change.
    ''' </summary>
    Private Sub FillList(ByVal name As String)
        aSMSs = New SMSs(name)

        Dim oSMS As SMS

        With Me.cmbMessage
            .Items.Clear()

            For Each oSMS In aSMSs
                .Items.Add(oSMS.Description)
            Next

            If .Items.Count > 0 Then
                .SelectedIndex = 0
            End If
        End With

        SetMenu()
    End Sub

    ''' <summary>
    ''' Maps a cmbTaskType position to the enum. Any other index, including -1 when nothing is
    ''' selected, matches no case, so the function returns the enum type's default value.
    ''' </summary>
    Private Function GetTaskTypeFromIndex(ByVal index As Integer) As SMSTask.enumTaskType
        Select Case index
            Case 0 : Return SMSTask.enumTaskType.EveryMinute
            Case 1 : Return SMSTask.enumTaskType.EveryHour
            Case 2 : Return SMSTask.enumTaskType.EveryDay
            Case 3 : Return SMSTask.enumTaskType.EveryWeek
            Case 4 : Return SMSTask.enumTaskType.EveryMonth
        End Select
    End Function

    ''' <summary>
    ''' Only contacts whose phone number passes Utility.IsFullValue are listed, with the label "Name
    ''' (number)". That label format is matched again in UpdateFields.
    ''' </summary>
    Private Sub FillRecipients()
        aRecipients.Clear()
        Me.cmbRecipient.Items.Clear()

        Dim oContact As MRContacts.Contact

        For Each oContact In aMRContacts
            If Utility.IsFullValue(oContact.PhoneNumber) Then
                aRecipients.Add(oContact)
                Me.cmbRecipient.Items.Add(oContact.Name & " (" & oContact.PhoneNumber & ")")
            End If
        Next

        ' Clamps the remembered index into range. With no usable contacts, Count - 1 gives -1,
        ' which leaves the combo with no selection instead of throwing.
        If nLastSelectedRecipientIndex < 0 Then nLastSelectedRecipientIndex = 0
        If nLastSelectedRecipientIndex >= Me.cmbRecipient.Items.Count Then nLastSelectedRecipientIndex = Me.cmbRecipient.Items.Count - 1
        Me.cmbRecipient.SelectedIndex = nLastSelectedRecipientIndex
    End Sub

    ''' <summary>
    ''' The time picker shows only for daily, weekly and monthly tasks, the weekday list only for
    ''' weekly ones, and the day-of-month field only for monthly ones. lblStepDescription names the
    ''' unit that udStep counts; for example, EveryHour with step 2 reads as every 2 hours.
    ''' </summary>
    Private Sub SetMenu()
        If oSelectedTask Is Nothing Then
            Me.cmbMessage.Enabled = False
            Me.cmbRecipient.Enabled = False
            Me.cmbTaskType.Enabled = False

            Me.lblTime.Visible = False
            Me.dtpTime.Visible = False
            Me.udStep.Enabled = False
            Me.lsvDaysOfWeek.Visible = False
            Me.lblDayOfMonth.Visible = False
            Me.udDayOfMonth.Visible = False
            Me.udMaxIterations.Enabled = False
        Else
            Dim type As SMSTask.enumTaskType = GetTaskTypeFromIndex(Me.cmbTaskType.SelectedIndex)

            Me.cmbMessage.Enabled = True
            Me.cmbRecipient.Enabled = True
            Me.cmbTaskType.Enabled = True

            Me.lblTime.Visible = type = SMSTask.enumTaskType.EveryWeek OrElse type = SMSTask.enumTaskType.EveryDay OrElse type = SMSTask.enumTaskType.EveryMonth
            Me.dtpTime.Visible = type = SMSTask.enumTaskType.EveryWeek OrElse type = SMSTask.enumTaskType.EveryDay OrElse type = SMSTask.enumTaskType.EveryMonth
            Me.udStep.Enabled = True

            Select Case type
                Case SMSTask.enumTaskType.EveryDay
                    Me.lblStepDescription.Text = Language.LRS(51, "giorni")

                Case SMSTask.enumTaskType.EveryWeek
                    Me.lblStepDescription.Text = Language.LRS(52, "settimane")

                Case SMSTask.enumTaskType.EveryMonth
                    Me.lblStepDescription.Text = Language.LRS(53, "mesi")

                Case SMSTask.enumTaskType.EveryHour
                    Me.lblStepDescription.Text = Language.LRS(128, "ore")

                Case SMSTask.enumTaskType.EveryMinute
                    Me.lblStepDescription.Text = Language.LRS(129, "minuti")
            End Select

            Me.lsvDaysOfWeek.Enabled = True
            Me.lsvDaysOfWeek.Visible = type = SMSTask.enumTaskType.EveryWeek

            Me.lblDayOfMonth.Visible = type = SMSTask.enumTaskType.EveryMonth
            Me.udDayOfMonth.Visible = type = SMSTask.enumTaskType.EveryMonth
            Me.udDayOfMonth.Enabled = True

            Me.udMaxIterations.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' For an existing task, the message and recipient combos are set through Text using the same
    ''' strings their items show. If that text matches no item, the combo's index stays unchanged,
    ''' and CheckModified's lookup by text must then resolve it.
    ''' </summary>
    Private Sub UpdateFields()
        If oSelectedTask Is Nothing Then
            ' Nuovo SMSTask

            Me.txtDescription.Text = String.Empty

            Me.cmbMessage.Text = String.Empty
            Me.cmbRecipient.Text = String.Empty

            ' Setting -1 raises SelectedIndexChanged, so SetMenu runs here as well as at the end
            ' of this method.
            Me.cmbTaskType.SelectedIndex = -1

            Me.dtpTime.Value = Date.Now

            Me.udStep.Value = 1

            Me.udMaxIterations.Value = 0
        Else
            ' SMSTask esistente
            Me.txtDescription.Text = oSelectedTask.Description

            If oSelectedTask.SMS Is Nothing Then
                Me.cmbMessage.SelectedIndex = -1
            Else
                Me.cmbMessage.Text = oSelectedTask.SMS.Description
            End If

            If oSelectedTask.Recipient Is Nothing Then
                Me.cmbRecipient.SelectedIndex = -1
            Else
                Me.cmbRecipient.Text = oSelectedTask.Recipient.Name & " (" & oSelectedTask.Recipient.PhoneNumber & ")"
            End If

            Select Case oSelectedTask.TaskType
                Case SMSTask.enumTaskType.EveryMinute : Me.cmbTaskType.SelectedIndex = 0
                Case SMSTask.enumTaskType.EveryHour : Me.cmbTaskType.SelectedIndex = 1
                Case SMSTask.enumTaskType.EveryDay : Me.cmbTaskType.SelectedIndex = 2
                Case SMSTask.enumTaskType.EveryWeek : Me.cmbTaskType.SelectedIndex = 3
                Case SMSTask.enumTaskType.EveryMonth : Me.cmbTaskType.SelectedIndex = 4
            End Select
            ' Writes the combo's type back onto the task. If the stored type matched no case
            ' above, the combo keeps its earlier index (0 when called from Load), and the task
            ' takes that type.
            oSelectedTask.TaskType = GetTaskTypeFromIndex(Me.cmbTaskType.SelectedIndex)

            ' Only the time of day matters, so today's date is combined with the task's stored
            ' hours, minutes and seconds.
            Me.dtpTime.Value = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, oSelectedTask.Time.Hours, oSelectedTask.Time.Minutes, oSelectedTask.Time.Seconds)

            Me.udStep.Value = oSelectedTask.Step

            Dim oItem As ListViewItem
            Dim nDay As DayOfWeek

            Select Case oSelectedTask.TaskType
                Case SMSTask.enumTaskType.EveryWeek
                    For Each oItem In Me.lsvDaysOfWeek.Items
                        ' Each weekday item's Tag holds the integer value of its DayOfWeek, which
                        ' keys the task's per-day flags.
                        nDay = Integer.Parse(Convert.ToString(oItem.Tag))

                        oItem.Checked = oSelectedTask.WeekDayEnabled(nDay)

                    Next

                Case SMSTask.enumTaskType.EveryMonth
                    Me.udDayOfMonth.Value = oSelectedTask.DayOfMonth
            End Select

            Me.udMaxIterations.Value = oSelectedTask.MaxIterations
        End If

        SetMenu()
    End Sub

    Private Sub txtDescription_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.GotFocus
        InputPanel1.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns False to keep the dialog open: when the description duplicates another task's (no
    ''' message is shown), when no recipient or message can be resolved, or when a weekly task has
    ''' no day checked. Each field is compared before it is assigned, so the task list is saved only
    ''' if at least one value really changed.
    ''' </summary>
    Private Function CheckModified() As Boolean
        If oSelectedTask Is Nothing Then Return True

        Dim bChanged As Boolean = False
        Dim nIterations As Integer
        Dim nStep As Integer
        Dim nTaskType As SMSTask.enumTaskType
        Dim oContact As MRContacts.Contact
        Dim oSMS As SMS

        Dim sDescription As String = Me.txtDescription.Text.Trim

        'Descrizione
        If String.Compare(oSelectedTask.Description, sDescription, True) <> 0 Then
            Dim task As SMSTask

            For Each task In aSMSTasks
                If Object.ReferenceEquals(task, oSelectedTask) = False Then
                    If String.Compare(task.Description, sDescription, True) = 0 Then
                        Return False
                    End If
                End If
            Next

            oSelectedTask.Description = sDescription
            bChanged = True
        End If

        ' A selected item maps through aRecipients; if no item is selected, the typed text is
        ' looked up in the full contact list instead. A failed lookup keeps the task's current
        ' recipient, and only a task that has none gets the warning.
        If Me.cmbRecipient.SelectedIndex >= 0 Then
            oContact = aRecipients.Item(Me.cmbRecipient.SelectedIndex)
        Else
            oContact = aMRContacts.Item(Me.cmbRecipient.Text)
        End If
        If oContact Is Nothing AndAlso oSelectedTask.Recipient Is Nothing Then
            MessageBox.Show(Language.LRS(54, "Selezionare un destinatario valido !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            Return False
        End If

        If Not oContact Is Nothing Then
            If oSelectedTask.Recipient Is Nothing OrElse oSelectedTask.Recipient.Equals(oContact) = False Then
                oSelectedTask.Recipient = oContact
                bChanged = True
            End If
        End If

        ' Same rule as for the recipient: a selected index maps into aSMSs, and otherwise the
        ' combo text is looked up by name in the loaded set.
        If Me.cmbMessage.SelectedIndex >= 0 Then
            oSMS = aSMSs.Item(Me.cmbMessage.SelectedIndex)
        Else
            oSMS = aSMSs.Item(Me.cmbMessage.Text)
        End If
        If oSMS Is Nothing AndAlso oSelectedTask.SMS Is Nothing Then
            MessageBox.Show(Language.LRS(55, "Selezionare un messaggio SMS valido !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            Return False
        End If

        If Not oSMS Is Nothing Then
            If oSelectedTask.SMS Is Nothing OrElse oSelectedTask.SMS.Equals(oSMS) = False Then
                oSelectedTask.SMS = oSMS
                bChanged = True
            End If
        End If

        'Task type
        nTaskType = GetTaskTypeFromIndex(Me.cmbTaskType.SelectedIndex)
        If oSelectedTask.TaskType <> nTaskType Then
            oSelectedTask.TaskType = nTaskType
            bChanged = True
        End If

        'Ora esecuzione
        Dim tsTime As TimeSpan = New TimeSpan(dtpTime.Value.Hour, dtpTime.Value.Minute, dtpTime.Value.Second)
        If oSelectedTask.Time <> tsTime Then
            oSelectedTask.Time = tsTime
            bChanged = True
        End If

        'Step
        nStep = Convert.ToInt32(Me.udStep.Value)
        If oSelectedTask.Step <> nStep Then
            oSelectedTask.Step = nStep
            bChanged = True
        End If

        'Max iterations
        nIterations = Convert.ToInt32(Me.udMaxIterations.Value)
        If oSelectedTask.MaxIterations <> nIterations Then
            oSelectedTask.MaxIterations = nIterations
            bChanged = True
        End If

        Dim bAtLeastOneDay As Boolean
        Dim oItem As ListViewItem
        Dim nDay As DayOfWeek

        ' The branch follows the task type just assigned above. Weekday flags are read and written
        ' through the task's default indexed property, keyed by DayOfWeek. Weekday and
        ' day-of-month values are compared only for the type they belong to.
        Select Case oSelectedTask.TaskType
            Case SMSTask.enumTaskType.EveryWeek
                bAtLeastOneDay = False
                For Each oItem In Me.lsvDaysOfWeek.Items
                    nDay = Integer.Parse(Convert.ToString(oItem.Tag))

                    If oItem.Checked Then
                        bAtLeastOneDay = True
                        If oSelectedTask(nDay) = False Then
                            oSelectedTask(nDay) = True
                            bChanged = True
                        End If
                    Else
                        If oSelectedTask(nDay) Then
                            oSelectedTask(nDay) = False
                            bChanged = True
                        End If
                    End If

                Next

                If bAtLeastOneDay = False Then
                    MessageBox.Show(Language.LRS(56, "Selezionare almeno un giorno della settimana !"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                    Return False
                End If

            Case SMSTask.enumTaskType.EveryMonth
                Dim nDayOfMonth As Integer = Convert.ToInt32(Me.udDayOfMonth.Value)
                If oSelectedTask.DayOfMonth <> nDayOfMonth Then
                    oSelectedTask.DayOfMonth = nDayOfMonth
                    bChanged = True
                End If
            Case Else
        End Select

        If bChanged Then
            ' The whole shared task list is saved, not just this task.
            aSMSTasks.Save()
        End If

        Return True
    End Function

#End Region

#Region " Menu "

    Private Sub cmbTaskType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTaskType.SelectedIndexChanged
        SetMenu()
    End Sub

    ''' <summary>
    ''' Closes without setting DialogResult, and writes nothing back to the task.
    ''' </summary>
    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' The form closes with OK only after CheckModified accepts the inputs; otherwise it stays open
    ''' for correction.
    ''' </summary>
    Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        If CheckModified() Then
            Me.DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

#End Region

#Region " Combos "

    ''' <summary>
    ''' The index guard skips reselecting the same entry. Index 0 reloads the unnamed set only if a
    ''' named set is loaded (or none at all). Other indices reload only when the folder name
    ''' differs, ignoring case, from the loaded set's name.
    ''' </summary>
    Private Sub cmbGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGroup.SelectedIndexChanged
        With Me.cmbGroup
            If nLastSelectedSMSsIndex <> .SelectedIndex Then
                nLastSelectedSMSsIndex = .SelectedIndex
                If nLastSelectedSMSsIndex = 0 Then
                    If aSMSs Is Nothing OrElse aSMSs.Name.Trim.Length > 0 Then
                        FillList(String.Empty)
                    End If
                Else
                    Dim name As String = CType(.SelectedItem, String)
                    If aSMSs Is Nothing OrElse String.Compare(aSMSs.Name, name, True) <> 0 Then
                        FillList(name)
                    End If
                End If
            End If
        End With
    End Sub

#End Region

End Class
