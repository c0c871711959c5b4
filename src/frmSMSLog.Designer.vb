<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSMSLog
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
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata mediante Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuMenu = New System.Windows.Forms.MenuItem()
        Me.mnuMenuDeleteOldSMS = New System.Windows.Forms.MenuItem()
        Me.mnuMenuDeleteNewSMS = New System.Windows.Forms.MenuItem()
        Me.mnuMenuDeleteSMSSameDay = New System.Windows.Forms.MenuItem()
        Me.mnuMenuDeleteSelectedSMS = New System.Windows.Forms.MenuItem()
        Me.mnuMenuDeleteAllSMS = New System.Windows.Forms.MenuItem()
        Me.mnuMenuGoogle = New System.Windows.Forms.MenuItem()
        Me.mnuMenuVelocitàSimulatore = New System.Windows.Forms.MenuItem()
        Me.mnuMenuVelocitàSimulatore_2 = New System.Windows.Forms.MenuItem()
        Me.mnuMenuVelocitàSimulatore_5 = New System.Windows.Forms.MenuItem()
        Me.mnuMenuVelocitàSimulatore_10 = New System.Windows.Forms.MenuItem()
        Me.mnuMenuSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuMenuGotoStart = New System.Windows.Forms.MenuItem()
        Me.mnuMenuGotoEnd = New System.Windows.Forms.MenuItem()
        Me.lblSender = New System.Windows.Forms.Label()
        Me.lblDateTime = New System.Windows.Forms.Label()
        Me.txtSender = New System.Windows.Forms.TextBox()
        Me.txtDateTime = New System.Windows.Forms.TextBox()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.btnGoToPreviousDay = New System.Windows.Forms.Button()
        Me.btnGoToNextDay = New System.Windows.Forms.Button()
        Me.btnPrevious = New System.Windows.Forms.Panel()
        Me.btnNext = New System.Windows.Forms.Panel()
        Me.btnPlay = New System.Windows.Forms.Panel()
        Me.btnShowPosition = New System.Windows.Forms.Panel()
        Me.btnStop = New System.Windows.Forms.Panel()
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
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteOldSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteNewSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteSMSSameDay)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteSelectedSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDeleteAllSMS)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuGoogle)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuVelocitàSimulatore)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep1)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuGotoStart)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuGotoEnd)
        Me.mnuMenu.Text = "&Menu"
        '
        'mnuMenuDeleteOldSMS
        '
        Me.mnuMenuDeleteOldSMS.Text = "&Cancella SMS più vecchi di questo"
        '
        'mnuMenuDeleteNewSMS
        '
        Me.mnuMenuDeleteNewSMS.Text = "Cancella SMS da questo in poi"
        '
        'mnuMenuDeleteSMSSameDay
        '
        Me.mnuMenuDeleteSMSSameDay.Text = "Cancella SMS dello stesso &giorno di questo"
        '
        'mnuMenuDeleteSelectedSMS
        '
        Me.mnuMenuDeleteSelectedSMS.Text = "Cancella SMS visualizzato"
        '
        'mnuMenuDeleteAllSMS
        '
        Me.mnuMenuDeleteAllSMS.Text = "Cancella tutti gli SMS"
        '
        'mnuMenuGoogle
        '
        Me.mnuMenuGoogle.Text = "Genera tracciato per Google Earth"
        '
        'mnuMenuVelocitàSimulatore
        '
        Me.mnuMenuVelocitàSimulatore.MenuItems.Add(Me.mnuMenuVelocitàSimulatore_2)
        Me.mnuMenuVelocitàSimulatore.MenuItems.Add(Me.mnuMenuVelocitàSimulatore_5)
        Me.mnuMenuVelocitàSimulatore.MenuItems.Add(Me.mnuMenuVelocitàSimulatore_10)
        Me.mnuMenuVelocitàSimulatore.Text = "Velocità player"
        '
        'mnuMenuVelocitàSimulatore_2
        '
        Me.mnuMenuVelocitàSimulatore_2.Text = "2 secondi"
        '
        'mnuMenuVelocitàSimulatore_5
        '
        Me.mnuMenuVelocitàSimulatore_5.Text = "5 secondi"
        '
        'mnuMenuVelocitàSimulatore_10
        '
        Me.mnuMenuVelocitàSimulatore_10.Text = "10 secondi"
        '
        'mnuMenuSep1
        '
        Me.mnuMenuSep1.Text = "-"
        '
        'mnuMenuGotoStart
        '
        Me.mnuMenuGotoStart.Text = "Vai al primo SMS di posizione"
        '
        'mnuMenuGotoEnd
        '
        Me.mnuMenuGotoEnd.Text = "Vai all'ultimo SMS di posizione"
        '
        'lblSender
        '
        Me.lblSender.Location = New System.Drawing.Point(3, 0)
        Me.lblSender.Name = "lblSender"
        Me.lblSender.Size = New System.Drawing.Size(234, 15)
        Me.lblSender.Text = "Messaggio inviato da:"
        '
        'lblDateTime
        '
        Me.lblDateTime.Location = New System.Drawing.Point(3, 36)
        Me.lblDateTime.Name = "lblDateTime"
        Me.lblDateTime.Size = New System.Drawing.Size(234, 15)
        Me.lblDateTime.Text = "In data e ora:"
        '
        'txtSender
        '
        Me.txtSender.Location = New System.Drawing.Point(3, 15)
        Me.txtSender.Name = "txtSender"
        Me.txtSender.ReadOnly = True
        Me.txtSender.Size = New System.Drawing.Size(234, 21)
        Me.txtSender.TabIndex = 5
        Me.txtSender.WordWrap = False
        '
        'txtDateTime
        '
        Me.txtDateTime.Location = New System.Drawing.Point(3, 51)
        Me.txtDateTime.Name = "txtDateTime"
        Me.txtDateTime.ReadOnly = True
        Me.txtDateTime.Size = New System.Drawing.Size(234, 21)
        Me.txtDateTime.TabIndex = 6
        Me.txtDateTime.WordWrap = False
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(3, 72)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ReadOnly = True
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessage.Size = New System.Drawing.Size(234, 162)
        Me.txtMessage.TabIndex = 7
        '
        'btnGoToPreviousDay
        '
        Me.btnGoToPreviousDay.Location = New System.Drawing.Point(3, 240)
        Me.btnGoToPreviousDay.Name = "btnGoToPreviousDay"
        Me.btnGoToPreviousDay.Size = New System.Drawing.Size(29, 25)
        Me.btnGoToPreviousDay.TabIndex = 10
        Me.btnGoToPreviousDay.Text = "|<"
        '
        'btnGoToNextDay
        '
        Me.btnGoToNextDay.Location = New System.Drawing.Point(207, 240)
        Me.btnGoToNextDay.Name = "btnGoToNextDay"
        Me.btnGoToNextDay.Size = New System.Drawing.Size(29, 25)
        Me.btnGoToNextDay.TabIndex = 11
        Me.btnGoToNextDay.Text = ">|"
        '
        'btnPrevious
        '
        Me.btnPrevious.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrevious.Location = New System.Drawing.Point(37, 240)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(29, 25)
        '
        'btnNext
        '
        Me.btnNext.BackColor = System.Drawing.SystemColors.Control
        Me.btnNext.Location = New System.Drawing.Point(173, 240)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(29, 25)
        '
        'btnPlay
        '
        Me.btnPlay.BackColor = System.Drawing.SystemColors.Control
        Me.btnPlay.Location = New System.Drawing.Point(139, 240)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(29, 25)
        '
        'btnShowPosition
        '
        Me.btnShowPosition.BackColor = System.Drawing.SystemColors.Control
        Me.btnShowPosition.Location = New System.Drawing.Point(71, 240)
        Me.btnShowPosition.Name = "btnShowPosition"
        Me.btnShowPosition.Size = New System.Drawing.Size(29, 25)
        '
        'btnStop
        '
        Me.btnStop.BackColor = System.Drawing.SystemColors.Control
        Me.btnStop.Location = New System.Drawing.Point(105, 240)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(29, 25)
        '
        'frmSMSLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnShowPosition)
        Me.Controls.Add(Me.btnPlay)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnPrevious)
        Me.Controls.Add(Me.btnGoToNextDay)
        Me.Controls.Add(Me.btnGoToPreviousDay)
        Me.Controls.Add(Me.txtDateTime)
        Me.Controls.Add(Me.txtSender)
        Me.Controls.Add(Me.lblDateTime)
        Me.Controls.Add(Me.lblSender)
        Me.Controls.Add(Me.txtMessage)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmSMSLog"
        Me.Text = "Storico SMS ricevuti"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents lblSender As System.Windows.Forms.Label
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents txtSender As System.Windows.Forms.TextBox
    Friend WithEvents txtDateTime As System.Windows.Forms.TextBox
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents mnuMenuDeleteOldSMS As System.Windows.Forms.MenuItem
    Friend WithEvents btnGoToPreviousDay As System.Windows.Forms.Button
    Friend WithEvents btnGoToNextDay As System.Windows.Forms.Button
    Friend WithEvents btnPrevious As System.Windows.Forms.Panel
    Friend WithEvents btnNext As System.Windows.Forms.Panel
    Friend WithEvents btnPlay As System.Windows.Forms.Panel
    Friend WithEvents btnShowPosition As System.Windows.Forms.Panel
    Friend WithEvents mnuMenuSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuGotoStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuGotoEnd As System.Windows.Forms.MenuItem
    Friend WithEvents btnStop As System.Windows.Forms.Panel
    Friend WithEvents mnuMenuDeleteSMSSameDay As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDeleteSelectedSMS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDeleteAllSMS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuGoogle As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDeleteNewSMS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuVelocitàSimulatore As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuVelocitàSimulatore_2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuVelocitàSimulatore_5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuVelocitàSimulatore_10 As System.Windows.Forms.MenuItem
End Class
