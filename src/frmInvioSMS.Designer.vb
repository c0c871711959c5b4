<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvioSMS
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuMenuSendSMS = New System.Windows.Forms.MenuItem
        Me.mnuMenuSaveSMS = New System.Windows.Forms.MenuItem
        Me.mnuMenuDeleteSMS = New System.Windows.Forms.MenuItem
        Me.mnuMenuSep2 = New System.Windows.Forms.MenuItem
        Me.mnuMenuCut = New System.Windows.Forms.MenuItem
        Me.mnuMenuCopy = New System.Windows.Forms.MenuItem
        Me.mnuMenuPaste = New System.Windows.Forms.MenuItem
        Me.mnuMenuSep3 = New System.Windows.Forms.MenuItem
        Me.mnuMenuAddGroup = New System.Windows.Forms.MenuItem
        Me.mnuMenuDeleteGroup = New System.Windows.Forms.MenuItem
        Me.mnuMenuSep4 = New System.Windows.Forms.MenuItem
        Me.mnuMenuTasks = New System.Windows.Forms.MenuItem
        Me.mnuMenuSendMultiSMS = New System.Windows.Forms.MenuItem
        Me.lblRecipient = New System.Windows.Forms.Label
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.cmbRecipient = New System.Windows.Forms.ComboBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.cmbDescription = New System.Windows.Forms.ComboBox
        Me.lblNote = New System.Windows.Forms.Label
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.cmbGroup = New System.Windows.Forms.ComboBox
        Me.lblGroup = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuExit)
        Me.mainMenu1.MenuItems.Add(Me.mnuMenu)
        '
        'mnuExit
        '
        Me.mnuExit.Text = "&Esci"
        '
        'mnuMenu
        '
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSendSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSaveSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep2)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCut)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCopy)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuPaste)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep3)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuAddGroup)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteGroup)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep4)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuTasks)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSendMultiSMS)
        Me.mnuMenu.Text = "&Menu"
        '
        'mnuMenuSendSMS
        '
        Me.mnuMenuSendSMS.Text = "&Invia SMS"
        '
        'mnuMenuSaveSMS
        '
        Me.mnuMenuSaveSMS.Text = "Sal&va SMS senza inviare"
        '
        'mnuMenuDeleteSMS
        '
        Me.mnuMenuDeleteSMS.Text = "&Elimina SMS visualizzato"
        '
        'mnuMenuSep2
        '
        Me.mnuMenuSep2.Text = "-"
        '
        'mnuMenuCut
        '
        Me.mnuMenuCut.Text = "&Taglia"
        '
        'mnuMenuCopy
        '
        Me.mnuMenuCopy.Text = "&Copia"
        '
        'mnuMenuPaste
        '
        Me.mnuMenuPaste.Text = "&Incolla"
        '
        'mnuMenuSep3
        '
        Me.mnuMenuSep3.Text = "-"
        '
        'mnuMenuAddGroup
        '
        Me.mnuMenuAddGroup.Text = "Aggiungi nuovo dispositivo"
        '
        'mnuMenuDeleteGroup
        '
        Me.mnuMenuDeleteGroup.Text = "Elimina dispositivo"
        '
        'mnuMenuSep4
        '
        Me.mnuMenuSep4.Text = "-"
        '
        'mnuMenuTasks
        '
        Me.mnuMenuTasks.Text = "&SMS pianificati"
        '
        'mnuMenuSendMultiSMS
        '
        Me.mnuMenuSendMultiSMS.Text = "Invia &sequenza di SMS"
        '
        'lblRecipient
        '
        Me.lblRecipient.Location = New System.Drawing.Point(3, 4)
        Me.lblRecipient.Name = "lblRecipient"
        Me.lblRecipient.Size = New System.Drawing.Size(234, 15)
        Me.lblRecipient.Text = "Destinatario"
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(3, 130)
        Me.txtMessage.MaxLength = 512
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(234, 25)
        Me.txtMessage.TabIndex = 2
        Me.txtMessage.WordWrap = False
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(3, 115)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(234, 15)
        Me.lblMessage.Text = "Stringa di comando"
        '
        'cmbRecipient
        '
        Me.cmbRecipient.Location = New System.Drawing.Point(3, 19)
        Me.cmbRecipient.Name = "cmbRecipient"
        Me.cmbRecipient.Size = New System.Drawing.Size(234, 26)
        Me.cmbRecipient.TabIndex = 0
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(3, 78)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(234, 15)
        Me.lblDescription.Text = "Descrizione comando"
        '
        'cmbDescription
        '
        Me.cmbDescription.Location = New System.Drawing.Point(3, 93)
        Me.cmbDescription.Name = "cmbDescription"
        Me.cmbDescription.Size = New System.Drawing.Size(234, 26)
        Me.cmbDescription.TabIndex = 1
        '
        'lblNote
        '
        Me.lblNote.Location = New System.Drawing.Point(3, 151)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(234, 15)
        Me.lblNote.Text = "Note"
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(3, 166)
        Me.txtNote.Multiline = True
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(234, 99)
        Me.txtNote.TabIndex = 3
        '
        'cmbGroup
        '
        Me.cmbGroup.Location = New System.Drawing.Point(3, 56)
        Me.cmbGroup.Name = "cmbGroup"
        Me.cmbGroup.Size = New System.Drawing.Size(234, 26)
        Me.cmbGroup.TabIndex = 8
        '
        'lblGroup
        '
        Me.lblGroup.Location = New System.Drawing.Point(3, 41)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(234, 15)
        Me.lblGroup.Text = "Dispositivo"
        '
        'frmInvioSMS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblGroup)
        Me.Controls.Add(Me.cmbGroup)
        Me.Controls.Add(Me.lblNote)
        Me.Controls.Add(Me.txtNote)
        Me.Controls.Add(Me.cmbDescription)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.cmbRecipient)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.lblRecipient)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmInvioSMS"
        Me.Text = "Invio SMS"
        Me.ResumeLayout(False)

    End Sub
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblRecipient As System.Windows.Forms.Label
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmbRecipient As System.Windows.Forms.ComboBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents cmbDescription As System.Windows.Forms.ComboBox
    Friend WithEvents mnuMenuSendSMS As System.Windows.Forms.MenuItem
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents mnuMenuDeleteSMS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSep4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuTasks As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSaveSMS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSendMultiSMS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuAddGroup As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDeleteGroup As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSep3 As System.Windows.Forms.MenuItem
    Friend WithEvents cmbGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblGroup As System.Windows.Forms.Label
End Class
