Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
	Inherits System.Windows.Forms.Form
	
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
    Me.lblConnectionState = New System.Windows.Forms.Label
    Me.lblSMSReceived = New System.Windows.Forms.Label
    Me.lblSMSRec = New System.Windows.Forms.Label
    Me.lblLog = New System.Windows.Forms.Label
    Me.txtLog = New System.Windows.Forms.TextBox
    Me.lblFrom = New System.Windows.Forms.Label
    Me.mnuMain = New System.Windows.Forms.MainMenu
    Me.mnuExit = New System.Windows.Forms.MenuItem
    Me.mnuMenu = New System.Windows.Forms.MenuItem
    Me.mnuMenuSendSMS = New System.Windows.Forms.MenuItem
    Me.mnuMenuSep1 = New System.Windows.Forms.MenuItem
    Me.mnuMenuDeleteLog = New System.Windows.Forms.MenuItem
    Me.mnuMenuResetNumSMSReceived = New System.Windows.Forms.MenuItem
    Me.mnuMenuSep2 = New System.Windows.Forms.MenuItem
    Me.mnuMenuSMSLog = New System.Windows.Forms.MenuItem
    Me.mnuMenuSep3 = New System.Windows.Forms.MenuItem
    Me.mnuMenuAddressBook = New System.Windows.Forms.MenuItem
    Me.mnuMenuOptions = New System.Windows.Forms.MenuItem
    Me.mnuMenuTest = New System.Windows.Forms.MenuItem
    Me.mnuMenuSep4 = New System.Windows.Forms.MenuItem
    Me.mnuMenuLanguage = New System.Windows.Forms.MenuItem
    Me.mnuMenuUpdateSoftware = New System.Windows.Forms.MenuItem
    Me.mnuMenuAbout = New System.Windows.Forms.MenuItem
    Me.lstFrom = New System.Windows.Forms.ListView
    Me.colName = New System.Windows.Forms.ColumnHeader
    Me.SuspendLayout()
    '
    'lblConnectionState
    '
    Me.lblConnectionState.BackColor = System.Drawing.Color.Black
    Me.lblConnectionState.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold)
    Me.lblConnectionState.ForeColor = System.Drawing.Color.White
    Me.lblConnectionState.Location = New System.Drawing.Point(4, 244)
    Me.lblConnectionState.Name = "lblConnectionState"
    Me.lblConnectionState.Size = New System.Drawing.Size(232, 19)
    Me.lblConnectionState.Text = "Attesa ..."
    Me.lblConnectionState.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'lblSMSReceived
    '
    Me.lblSMSReceived.BackColor = System.Drawing.Color.Black
    Me.lblSMSReceived.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold)
    Me.lblSMSReceived.ForeColor = System.Drawing.Color.Yellow
    Me.lblSMSReceived.Location = New System.Drawing.Point(179, 78)
    Me.lblSMSReceived.Name = "lblSMSReceived"
    Me.lblSMSReceived.Size = New System.Drawing.Size(56, 19)
    Me.lblSMSReceived.Text = "0"
    Me.lblSMSReceived.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblSMSRec
    '
    Me.lblSMSRec.Location = New System.Drawing.Point(4, 78)
    Me.lblSMSRec.Name = "lblSMSRec"
    Me.lblSMSRec.Size = New System.Drawing.Size(172, 19)
    Me.lblSMSRec.Text = "Messaggi SMS ricevuti:"
    '
    'lblLog
    '
    Me.lblLog.Location = New System.Drawing.Point(4, 97)
    Me.lblLog.Name = "lblLog"
    Me.lblLog.Size = New System.Drawing.Size(222, 19)
    Me.lblLog.Text = "Log di ricezione"
    '
    'txtLog
    '
    Me.txtLog.Font = New System.Drawing.Font("Courier New", 8.0!, System.Drawing.FontStyle.Regular)
    Me.txtLog.Location = New System.Drawing.Point(4, 119)
    Me.txtLog.Multiline = True
    Me.txtLog.Name = "txtLog"
    Me.txtLog.ReadOnly = True
    Me.txtLog.Size = New System.Drawing.Size(233, 122)
    Me.txtLog.TabIndex = 15
    '
    'lblFrom
    '
    Me.lblFrom.Location = New System.Drawing.Point(4, 3)
    Me.lblFrom.Name = "lblFrom"
    Me.lblFrom.Size = New System.Drawing.Size(231, 24)
    Me.lblFrom.Text = "Mittente"
    '
    'mnuMain
    '
    Me.mnuMain.MenuItems.Add(Me.mnuExit)
    Me.mnuMain.MenuItems.Add(Me.mnuMenu)
    '
    'mnuExit
    '
    Me.mnuExit.Text = "&Esci"
    '
    'mnuMenu
    '
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuSendSMS)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep1)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteLog)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuResetNumSMSReceived)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep2)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuSMSLog)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep3)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuAddressBook)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuOptions)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuTest)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep4)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuLanguage)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuUpdateSoftware)
    Me.mnuMenu.MenuItems.Add(Me.mnuMenuAbout)
    Me.mnuMenu.Text = "&Menu"
    '
    'mnuMenuSendSMS
    '
    Me.mnuMenuSendSMS.Text = "&Invio SMS"
    '
    'mnuMenuSep1
    '
    Me.mnuMenuSep1.Text = "-"
    '
    'mnuMenuDeleteLog
    '
    Me.mnuMenuDeleteLog.Text = "&Elimina Log di ricezione"
    '
    'mnuMenuResetNumSMSReceived
    '
    Me.mnuMenuResetNumSMSReceived.Text = "&Reset contatore SMS ricevuti"
    '
    'mnuMenuSep2
    '
    Me.mnuMenuSep2.Text = "-"
    '
    'mnuMenuSMSLog
    '
    Me.mnuMenuSMSLog.Text = "&Storico SMS ricevuti"
    '
    'mnuMenuSep3
    '
    Me.mnuMenuSep3.Text = "-"
    '
    'mnuMenuAddressBook
    '
    Me.mnuMenuAddressBook.Text = "&Rubrica"
    '
    'mnuMenuOptions
    '
    Me.mnuMenuOptions.Text = "Opzioni"
    '
    'mnuMenuTest
    '
    Me.mnuMenuTest.Text = "&Test"
    '
    'mnuMenuSep4
    '
    Me.mnuMenuSep4.Text = "-"
    '
    'mnuMenuLanguage
    '
    Me.mnuMenuLanguage.Text = "&Scegli lingua/Select language"
    '
    'mnuMenuUpdateSoftware
    '
    Me.mnuMenuUpdateSoftware.Text = "Cerca a&ggiornamenti ..."
    '
    'mnuMenuAbout
    '
    Me.mnuMenuAbout.Text = "In&formazioni su ..."
    '
    'lstFrom
    '
    Me.lstFrom.CheckBoxes = True
    Me.lstFrom.Columns.Add(Me.colName)
    Me.lstFrom.FullRowSelect = True
    Me.lstFrom.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
    Me.lstFrom.Location = New System.Drawing.Point(3, 20)
    Me.lstFrom.Name = "lstFrom"
    Me.lstFrom.Size = New System.Drawing.Size(232, 55)
    Me.lstFrom.TabIndex = 46
    Me.lstFrom.View = System.Windows.Forms.View.Details
    '
    'colName
    '
    Me.colName.Text = "Nome"
    Me.colName.Width = 60
    '
    'frmMain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.AutoScroll = True
    Me.ClientSize = New System.Drawing.Size(240, 268)
    Me.Controls.Add(Me.lstFrom)
    Me.Controls.Add(Me.lblFrom)
    Me.Controls.Add(Me.lblSMSReceived)
    Me.Controls.Add(Me.lblSMSRec)
    Me.Controls.Add(Me.lblLog)
    Me.Controls.Add(Me.txtLog)
    Me.Controls.Add(Me.lblConnectionState)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Menu = Me.mnuMain
    Me.Name = "frmMain"
    Me.Text = "LiveTrack.SMS"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents lblConnectionState As System.Windows.Forms.Label
  Friend WithEvents lblSMSReceived As System.Windows.Forms.Label
  Friend WithEvents lblSMSRec As System.Windows.Forms.Label
  Friend WithEvents lblLog As System.Windows.Forms.Label
  Friend WithEvents txtLog As System.Windows.Forms.TextBox
  Friend WithEvents lblFrom As System.Windows.Forms.Label
  Private WithEvents mnuMain As System.Windows.Forms.MainMenu
  Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
  Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuSendSMS As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuDeleteLog As System.Windows.Forms.MenuItem
  Friend WithEvents lstFrom As System.Windows.Forms.ListView
  Friend WithEvents colName As System.Windows.Forms.ColumnHeader
  Friend WithEvents mnuMenuAddressBook As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuTest As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuSep1 As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuSep2 As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuResetNumSMSReceived As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuSMSLog As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuSep3 As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuSep4 As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuAbout As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuLanguage As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuOptions As System.Windows.Forms.MenuItem
  Friend WithEvents mnuMenuUpdateSoftware As System.Windows.Forms.MenuItem

End Class
