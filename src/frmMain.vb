''' <summary>
''' Main window of an SMS-to-GPS bridge that creates the shared Main.oVirtualPort and Main.oSMS2GPS
''' objects on load, lists the address-book contacts as checkable senders, and keeps a status label,
''' received counter and reception log in step with them. Every change goes through one path: edit
''' the contact (or the SMS2GPS state), hand ConnectedContacts() back to oSMS2GPS, then call SetMenu
''' to repaint. SMSReceived can arrive off the UI thread and is marshalled back before touching
''' controls. Closing detaches the handler, disposes both shared objects and ends the application.
''' </summary>
Public Class frmMain

  Private blnFormClosing As Boolean = False

#Region " Eventi form principale "
  Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    ' Static keeps its value across calls, so the scroll to the newest log line happens only on
    ' the first activation.
    Static FormFirstActivate As Boolean = True

    If FormFirstActivate Then
      FormFirstActivate = False

      Me.txtLog.SelectionStart = Me.txtLog.Text.Length
      Me.txtLog.ScrollToCaret()
    End If

  End Sub

  Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    ' The first column fills the list width less 50 pixels, e.g. a 300-pixel client area gives a
    ' 250-pixel column.
    Me.lstFrom.Columns(0).Width = Me.lstFrom.ClientSize.Width - 50
  End Sub

  Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    ' Application.Exit below closes this form again: the second call has nothing left to do.
    If Me.blnFormClosing Then Return
    Me.blnFormClosing = True

    ' Either object may be Nothing if Load failed part-way, e.g. the port was built but the
    ' SMS2GPS constructor threw.
    If Not Main.oVirtualPort Is Nothing Then
      Main.oVirtualPort.Dispose()
    End If

    If Not Main.oSMS2GPS Is Nothing Then
      ' The handler is detached before Dispose so no SMSReceived call reaches this form during
      ' teardown.
      RemoveHandler Main.oSMS2GPS.SMSReceived, AddressOf oSMS2GPS_SMSReceived
      Main.oSMS2GPS.Dispose()
    End If

    System.Windows.Forms.Application.Exit()
  End Sub
#End Region

  

#Region " Traduzione della form "
  Private Sub SetLanguage()
    Me.Text = Config.AppName
    Me.lblFrom.Text = Language.LRS(87, "Mittente")
    Me.lblSMSRec.Text = Language.LRS(88, "Messaggi SMS ricevuti")
    Me.lblLog.Text = Language.LRS(89, "Log di ricezione")

    Me.mnuExit.Text = Language.LRS(61, "Esci")
    Me.mnuMenu.Text = Language.LRS(62, "Menu")
    Me.mnuMenuSendSMS.Text = Language.LRS(68, "Invio SMS")
    Me.mnuMenuDeleteLog.Text = Language.LRS(91, "Elimina Log di ricezione")
    Me.mnuMenuResetNumSMSReceived.Text = Language.LRS(92, "Reset contatore SMS ricevuti")
    Me.mnuMenuSMSLog.Text = Language.LRS(104, "Storico SMS ricevuti")
    Me.mnuMenuOptions.Text = Language.LRS(155, "Opzioni")
    Me.mnuMenuAddressBook.Text = Language.LRS(57, "Rubrica")
    Me.mnuMenuUpdateSoftware.Text = Language.LRS(176, "Cerca aggiornamenti") & "..."
    Me.mnuMenuAbout.Text = Language.LRS(93, "Informazioni su") & "..."
  End Sub
#End Region


#Region " Load form principale "
  Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' The current language doubles as the default when the registry has no stored value.
    Language.Lingua = Convert.ToString(Main.AppRegistryKey.GetValue("Lingua", Language.Lingua))


    Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.lblConnectionState.Visible = True

    If Not ConvalidaLicenza.Verifica() Then
      ' Close is queued with BeginInvoke so it runs after Load has returned, not from inside it.
      Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
      Return
    End If
    ' After the licence dialog, whose menu may have chosen another language.
    Me.SetLanguage()

    Me.mnuMenu.MenuItems.Remove(Me.mnuMenuTest)

    'Creo l'oggetto che gestisce i messaggi SMS
    Try
      Main.oVirtualPort = New VirtualPort()
      Main.oSMS2GPS = New SMS2GPS(Me)
      AddHandler Main.oSMS2GPS.SMSReceived, AddressOf oSMS2GPS_SMSReceived
    Catch exp As System.Exception
      System.Windows.Forms.MessageBox.Show(exp.Message, Config.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
      Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
      Return
    End Try


    Main.aMRContacts = New MRContacts
    Main.aSMSTasks = New SMSTasks

    If DemoMode Then

      'In demo mode vengono selezionati tutti i contatti senza numero di telefono
      For Each oContact As MRContacts.Contact In Main.aMRContacts
        ' In demo mode a contact ends up connected exactly when it has no phone number; all others
        ' are unchecked.
        oContact.Connected = Utility.IsEmptyValue(oContact.PhoneNumber)
      Next

    End If

    ' SMS2GPS gets the connected contacts before the port starts; ItemCheck repeats this
    ' assignment whenever the selection changes.
    Main.oSMS2GPS.Contacts = Main.aMRContacts.ConnectedContacts()
    Main.oVirtualPort.Start()

    Me.FillSenders()
    Me.SetMenu()

  End Sub

  ''' <summary>
  ''' Repaints the connection label, received counter and log from the shared objects, skipping any
  ''' part whose object is Nothing.
  ''' </summary>
  Private Sub SetMenu()

    If Not Main.oVirtualPort Is Nothing Then

      If Main.oVirtualPort.IsOpen Then
        Me.lblConnectionState.ForeColor = System.Drawing.Color.White
        Me.lblConnectionState.BackColor = System.Drawing.Color.Green
        ' The port name fills the %1 placeholder of the translated text.
        Me.lblConnectionState.Text = Language.LRS(41, "PORTA VIRTUALE:%1", Main.oVirtualPort.PortName)
      Else
        Me.lblConnectionState.ForeColor = System.Drawing.Color.White
        Me.lblConnectionState.BackColor = System.Drawing.Color.Red
        Me.lblConnectionState.Text = Language.LRS(42, "PORTA VIRTUALE: DISCONNESSA")
      End If
    End If

    If Not Main.oSMS2GPS Is Nothing Then

      Me.lblSMSReceived.Text = Main.oSMS2GPS.NumSMSReceived.ToString

      Me.txtLog.Text = Main.oSMS2GPS.Log
      ' Putting the caret at the end and scrolling keeps the newest log entry visible after the
      ' text is replaced.
      Me.txtLog.SelectionStart = Me.txtLog.Text.Length
      Me.txtLog.ScrollToCaret()
    End If

  End Sub

  Private Sub oSMS2GPS_SMSReceived(ByVal sender As System.Object, ByVal e As SMSClient.SMSReceivedArgs)
    If Me.InvokeRequired Then
      ' When raised on another thread, the call is re-posted to the UI thread with the same
      ' arguments; that second call sees InvokeRequired as False and repaints.
      BeginInvoke(New SMSClient.SMSReceivedHandler(AddressOf oSMS2GPS_SMSReceived), New Object() {sender, e})
    Else
      Me.SetMenu()
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Rebuilds the sender list from Main.aMRContacts; each item's Tag holds its contact so ItemCheck
  ''' can reach it.
  ''' </summary>
  Private Sub FillSenders()
    Me.lstFrom.Items.Clear()

    Dim oLVI As ListViewItem
    For Each oMrContact As MRContacts.Contact In Main.aMRContacts
      oLVI = Nothing
      ' The number is appended only when it is present and differs from the name, e.g. name
      ' "Truck" with number "12345" shows "Truck (12345)".
      If oMrContact.Name.Equals(oMrContact.PhoneNumber) _
      OrElse Utility.IsEmptyValue(oMrContact.PhoneNumber) Then
        oLVI = New ListViewItem(oMrContact.Name)
      Else
        oLVI = New ListViewItem(oMrContact.Name & " (" & oMrContact.PhoneNumber & ")")
      End If
      oLVI.Tag = oMrContact
      oLVI.Checked = oMrContact.Connected
      Me.lstFrom.Items.Add(oLVI)
    Next

    Me.SetMenu()
  End Sub

#Region " Handles per le voci di menu "

  ''' <summary>
  ''' ItemCheck fires before the check state changes, so e.NewValue is the state being applied.
  ''' </summary>
  Private Sub lstFrom_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstFrom.ItemCheck
    Dim oLvi As ListViewItem = Me.lstFrom.Items(e.Index)
    Dim oMrContact As MRContacts.Contact = DirectCast(oLvi.Tag, MRContacts.Contact)

    ' Setting Checked on other items below raises this event again; this guard ends such nested
    ' calls when the contact already matches.
    If oMrContact.Connected = (e.NewValue = CheckState.Checked) Then
      Return
    End If

    oMrContact.Connected = e.NewValue = CheckState.Checked

    ' A contact without a phone number cannot be connected alongside others: checking one clears
    ' every other item, and checking a numbered contact clears every number-less one.
    If oMrContact.Connected Then
      If Utility.IsEmptyValue(oMrContact.PhoneNumber) Then
        For i As Integer = 0 To Me.lstFrom.Items.Count - 1
          If Not i = e.Index Then
            Me.lstFrom.Items(i).Checked = False
            DirectCast(Me.lstFrom.Items(i).Tag, MRContacts.Contact).Connected = False
          End If
        Next
      Else
        For i As Integer = 0 To Me.lstFrom.Items.Count - 1
          If Utility.IsEmptyValue(DirectCast(Me.lstFrom.Items(i).Tag, MRContacts.Contact).PhoneNumber) Then
            ' Unchecking here re-enters this handler for that item, which clears its Connected
            ' flag and saves.
            Me.lstFrom.Items(i).Checked = False
          End If
        Next
      End If

    End If

    ' The new selection is saved and pushed to SMS2GPS on every change, not only on close.
    Main.aMRContacts.Save()

    Main.oSMS2GPS.Contacts = Main.aMRContacts.ConnectedContacts()

    Me.SetMenu()
  End Sub

  Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
    ' No is the default button, and any answer other than Yes leaves the application open.
    If System.Windows.Forms.MessageBox.Show(Language.LRS(43, "Chiudere l'applicazione ?"), Config.AppName, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
      Return
    End If

    Me.Close()
  End Sub

  Private Sub mnuMenuSendSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuSendSMS.Click
    Dim oSendSMS As New frmInvioSMS
    oSendSMS.Owner = Me
    oSendSMS.Icon = Me.Icon
    oSendSMS.ShowDialog()
    oSendSMS.Dispose()
    ' The list is rebuilt after the dialog closes so it shows the current contents of
    ' Main.aMRContacts.
    Me.FillSenders()
    oSendSMS = Nothing
  End Sub

  Private Sub mnuMenuDeleteLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteLog.Click
    If System.Windows.Forms.MessageBox.Show(Language.LRS(138, "Si conferma di voler eliminare il log di ricezione ?"), Config.AppName, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
      Return
    End If

    Main.oSMS2GPS.DeleteLog()
    Me.SetMenu()
  End Sub

  Private Sub mnuMenuAddressBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuAddressBook.Click
    Dim oAddressBook As New frmAddressBook
    oAddressBook.Owner = Me
    oAddressBook.Icon = Me.Icon
    oAddressBook.ShowDialog()
    oAddressBook.Dispose()
    Me.FillSenders()
    oAddressBook = Nothing
  End Sub

  Private Sub mnuMenuResetNumSMSReceived_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuResetNumSMSReceived.Click
    If System.Windows.Forms.MessageBox.Show(Language.LRS(137, "Si conferma di voler azzerare il contatore SMS ricevuti ?"), Config.AppName, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
      Return
    End If

    Main.oSMS2GPS.ResetNumSMSReceived()
    Me.SetMenu()
  End Sub

  Private Sub mnuMenuSMSLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuSMSLog.Click
    Dim oSMSLog As New frmSMSLog
    oSMSLog.Owner = Me
    oSMSLog.Icon = Me.Icon
    oSMSLog.ShowDialog()
    oSMSLog.Dispose()
    ' SendLastPosition is called once the history dialog has been closed and disposed.
    Main.oSMS2GPS.SendLastPosition()
    oSMSLog = Nothing
  End Sub

#Region " Informazioni sul programma "
  Private Sub mnuMenuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuAbout.Click
    Dim oVersion As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version

    Dim szAbout As String = Config.AppName & Chars.CRLF() & Chars.CRLF() & "Versione: " & oVersion.Major.ToString & "." & oVersion.Minor.ToString
    If (oVersion.Build <> 0) OrElse (oVersion.Revision <> 0) Then
      szAbout &= "." & oVersion.Build.ToString
    End If
    If oVersion.Revision <> 0 Then
      szAbout &= "." & oVersion.Revision.ToString
    End If
    System.Windows.Forms.MessageBox.Show(szAbout, Config.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1)
  End Sub
#End Region

  Private Sub mnuMenuLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuLanguage.Click
    Dim oLanguage As New frmLanguage
    oLanguage.Owner = Me
    ' Texts are refreshed only on OK; SetMenu is needed too because the connection label is
    ' translated text.
    If oLanguage.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Me.SetLanguage()
      Me.SetMenu()
    End If
    oLanguage.Dispose()
    oLanguage = Nothing
  End Sub

  Private Sub mnuMenuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuOptions.Click
    Dim oOptions As New frmOptions
    oOptions.Owner = Me
    oOptions.ShowDialog()
    oOptions.Dispose()
    oOptions = Nothing
  End Sub

  Private Sub mnuMenuUpdateSoftware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuUpdateSoftware.Click
    Dim szFilePath As String = "http://www.vendor.example/downloads/LiveTrackSMS.zip"
    ' Starting a URL as a process hands it to the shell, which opens it with the default browser.
    System.Diagnostics.Process.Start(szFilePath, String.Empty)
  End Sub
#End Region

End Class
