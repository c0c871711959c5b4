' Lists the scheduled SMS tasks held in aSMSTasks and lets the user add, edit, delete, start and
' stop them from a menu. The list box is filled in aSMSTasks order, and every handler relies on a
' list box index equalling the task's index in that collection. Active tasks show " (Attivo)"
' after their description. SetMenu offers only Stop for an active task and the other commands only
' for an inactive one. Delete, Start and Stop save the collection after changing it.
Imports System
Imports System.Windows.Forms

Public Class frmSMSTasks

    ''' <summary>
    ''' Each caption comes from LRS with a numeric id and an Italian text. The window title and
    ''' lblTasks share id 83.
    ''' </summary>
    Private Sub SetLanguage()

        Me.Text = LRS(83, "Operazioni pianificate")
        lblTasks.Text = LRS(83, "Operazioni pianificate")
        mnuExit.Text = LRS(61, "Esci")
        mnuMenu.Text = LRS(62, "Menu")
        mnuMenuAdd.Text = LRS(66, "Aggiungi")
        mnuMenuModify.Text = LRS(84, "Modifica")
        mnuMenuDelete.Text = LRS(67, "Elimina")
        mnuMenuStart.Text = LRS(85, "Avvia")
        mnuMenuStop.Text = LRS(86, "Arresta")

    End Sub

    Private Sub frmSMSTasks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLanguage()

        With lstTasks

            ' Riempimento lista
            .Items.Clear()
            ' Filling in collection order keeps list item i pointing at aSMSTasks(i).
            For Each oTask As SMSTask In aSMSTasks
                If oTask.Active Then
                    .Items.Add(oTask.Description & " (" & LRS(119, "Attivo") & ")")
                Else
                    .Items.Add(oTask.Description)
                End If
            Next

            ' Seleziona il primo elemento della lista
            If .Items.Count > 0 Then .SelectedIndex = 0

        End With

        ' Abilitazione/disabilitazione voci del menu
        SetMenu()

    End Sub

    ''' <summary>
    ''' Runs on each selection change, including the one raised when Load selects item 0. Load also
    ''' calls it directly, so an empty list, which raises no selection change, still gets every
    ''' command but Add disabled.
    ''' </summary>
    Private Sub SetMenu() Handles lstTasks.SelectedIndexChanged

        If lstTasks.SelectedIndex < 0 Then
            mnuMenuDelete.Enabled = False
            mnuMenuStart.Enabled = False
            mnuMenuStop.Enabled = False
            mnuMenuModify.Enabled = False
        Else
            ' An active task can only be stopped, while an inactive one can be modified, deleted
            ' or started.
            Dim oTask As SMSTask = aSMSTasks(lstTasks.SelectedIndex)
            mnuMenuDelete.Enabled = Not oTask.Active
            mnuMenuStart.Enabled = Not oTask.Active
            mnuMenuStop.Enabled = oTask.Active
            mnuMenuModify.Enabled = Not oTask.Active
        End If

    End Sub

    Private Sub mnuMenuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuAdd.Click

        ' Ricerca di un nome non utilizzato per il nuovo task
        Dim nCount As Integer = 1
        Dim sName As String
        ' Takes the first name not already in use, compared case-insensitively: "SMS", then "SMS
        ' 02", "SMS 03" and so on. For example, if "SMS" and "sms 02" exist, the result is "SMS
        ' 03". From nCount = 100 the format gives three digits.
        Do
            sName = "SMS"
            If nCount > 1 Then sName = sName & " " & nCount.ToString("00")
            Dim bFound As Boolean = False
            For Each oTask As SMSTask In aSMSTasks
                If String.Compare(oTask.Description, sName, True) = 0 Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then Exit Do
            nCount += 1
        Loop

        ' Creazione del task e scrittura delle impostazioni
        Dim oNewTask As New SMSTask
        With oNewTask
            .Description = sName
        End With

        ' Modifica del task
        Dim oDlg As New frmSMSTask
        With oDlg
            .Owner = Me
            .SelectedTask = oNewTask
            ' The new task is shown in the dialog before it is in the collection. It is added to
            ' aSMSTasks and the list only when the dialog returns OK, and on cancel it is dropped.
            If .ShowDialog() = DialogResult.OK Then
                aSMSTasks.Add(oNewTask)
                With lstTasks
                    ' Items.Add returns the new index, which matches the task's position from
                    ' aSMSTasks.Add while both stay aligned. Selecting it raises
                    ' SelectedIndexChanged.
                    .SelectedIndex = .Items.Add(oNewTask.Description)
                    .Items(.SelectedIndex) = oNewTask.Description
                End With
            End If
        End With
        oDlg = Nothing

        ' Aggiornamento voci di menu
        SetMenu()

    End Sub

    Private Sub mnuMenuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDelete.Click

        ' Verifica dell'elemento selezionato
        If lstTasks.SelectedIndex < 0 Then Exit Sub
        Dim oTask As SMSTask = aSMSTasks(lstTasks.SelectedIndex)

        With lstTasks

            ' An active task is left in place, so a call made despite the disabled menu item
            ' changes nothing.
            If oTask.Active Then Exit Sub

            ' Both removals read the same SelectedIndex, since it is read before the list item
            ' goes, so the collection and the list box drop the same position.
            aSMSTasks.RemoveAt(.SelectedIndex)
            .Items.RemoveAt(.SelectedIndex)

            ' Aggiornamento delle impostazioni
            aSMSTasks.Save()

            ' Aggiornamento voci di menu
            SetMenu()

        End With

    End Sub

    Private Sub mnuMenuStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuStart.Click

        ' Verifica dell'elemento selezionato
        If lstTasks.SelectedIndex < 0 Then Exit Sub
        ' The list box is hidden during the start and shown again at the end, also when the task
        ' was already active.
        lstTasks.Visible = False
        Dim oTask As SMSTask = aSMSTasks(lstTasks.SelectedIndex)

        ' Avvio del task
        With lstTasks
            If Not oTask.Active Then
                oTask.Start()
                ' Active changes while the selection stays put, so SetMenu is called explicitly
                ' below to swap Start and Stop.
                .Items(.SelectedIndex) = oTask.Description & " (" & LRS(119, "Attivo") & ")"

                ' Aggiornamento delle impostazioni
                aSMSTasks.Save()

                ' Aggiornamento voci di menu
                SetMenu()
            End If
        End With

        lstTasks.Visible = True

    End Sub

    Private Sub mnuMenuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuStop.Click

        ' Verifica dell'elemento selezionato
        If lstTasks.SelectedIndex < 0 Then Exit Sub
        lstTasks.Visible = False
        Dim oTask As SMSTask = aSMSTasks(lstTasks.SelectedIndex)

        ' Arresto del task
        With lstTasks
            If oTask.Active Then
                ' Mirrors Start: the suffix is dropped from the text, the collection is saved and
                ' the menu is refreshed.
                oTask.Stop()
                .Items(.SelectedIndex) = oTask.Description

                ' Aggiornamento delle impostazioni
                aSMSTasks.Save()

                ' Aggiornamento voci di menu
                SetMenu()
            End If
        End With

        lstTasks.Visible = True

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        Me.Close()
    End Sub

    Private Sub mnuMenuModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuModify.Click

        ' Verifica dell'elemento selezionato
        If lstTasks.SelectedIndex < 0 Then Exit Sub
        Dim oTask As SMSTask = aSMSTasks(lstTasks.SelectedIndex)
        ' Active tasks cannot be edited, matching the disabled Modify item.
        If oTask.Active Then Exit Sub

        ' Modifica del task
        Dim oDlg As New frmSMSTask
        With oDlg
            .Owner = Me
            .SelectedTask = oTask
            .ShowDialog()
            ' The text is refreshed from oTask.Description whatever the dialog returned, since the
            ' dialog was handed the task object from the collection.
            lstTasks.Items(lstTasks.SelectedIndex) = oTask.Description
        End With
        oDlg = Nothing

    End Sub
End Class
