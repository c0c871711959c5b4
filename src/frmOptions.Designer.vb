<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents lblOverSpeedAlarm As System.Windows.Forms.Label
    Friend WithEvents optOverSpeedAsAlarm As System.Windows.Forms.RadioButton
    Friend WithEvents optOverSpeedAsPosition As System.Windows.Forms.RadioButton
    Friend WithEvents chkSaveSMSError As System.Windows.Forms.CheckBox
    Friend WithEvents pnlOverSpeedAlarm As System.Windows.Forms.Panel
    Friend WithEvents pnlGeoFenceAlarm As System.Windows.Forms.Panel
    Friend WithEvents lblGeoFenceAlarm As System.Windows.Forms.Label
    Friend WithEvents optGeoFenceAsAlarm As System.Windows.Forms.RadioButton
    Friend WithEvents optGeoFenceAsPosition As System.Windows.Forms.RadioButton
    Friend WithEvents lblDataFolder As System.Windows.Forms.Label
    Friend WithEvents btnDataFolder As System.Windows.Forms.Button
    Friend WithEvents txtDataFolder As System.Windows.Forms.TextBox
    Friend WithEvents chkStartPosition As System.Windows.Forms.CheckBox
    Friend WithEvents lblGMT As System.Windows.Forms.Label
    Friend WithEvents nudGMT As System.Windows.Forms.NumericUpDown
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuOK = New System.Windows.Forms.MenuItem
        Me.lblOverSpeedAlarm = New System.Windows.Forms.Label
        Me.optOverSpeedAsAlarm = New System.Windows.Forms.RadioButton
        Me.optOverSpeedAsPosition = New System.Windows.Forms.RadioButton
        Me.chkSaveSMSError = New System.Windows.Forms.CheckBox
        Me.pnlOverSpeedAlarm = New System.Windows.Forms.Panel
        Me.pnlGeoFenceAlarm = New System.Windows.Forms.Panel
        Me.lblGeoFenceAlarm = New System.Windows.Forms.Label
        Me.optGeoFenceAsAlarm = New System.Windows.Forms.RadioButton
        Me.optGeoFenceAsPosition = New System.Windows.Forms.RadioButton
        Me.lblDataFolder = New System.Windows.Forms.Label
        Me.btnDataFolder = New System.Windows.Forms.Button
        Me.txtDataFolder = New System.Windows.Forms.TextBox
        Me.chkStartPosition = New System.Windows.Forms.CheckBox
        Me.lblGMT = New System.Windows.Forms.Label
        Me.nudGMT = New System.Windows.Forms.NumericUpDown
        Me.pnlOverSpeedAlarm.SuspendLayout()
        Me.pnlGeoFenceAlarm.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuCancel)
        Me.mainMenu1.MenuItems.Add(Me.mnuOK)
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "&Annulla"
        '
        'mnuOK
        '
        Me.mnuOK.Text = "&OK"
        '
        'lblOverSpeedAlarm
        '
        Me.lblOverSpeedAlarm.Location = New System.Drawing.Point(0, 0)
        Me.lblOverSpeedAlarm.Name = "lblOverSpeedAlarm"
        Me.lblOverSpeedAlarm.Size = New System.Drawing.Size(234, 24)
        Me.lblOverSpeedAlarm.Text = "Considera allarme di velocità come:"
        '
        'optOverSpeedAsAlarm
        '
        Me.optOverSpeedAsAlarm.Location = New System.Drawing.Point(3, 27)
        Me.optOverSpeedAsAlarm.Name = "optOverSpeedAsAlarm"
        Me.optOverSpeedAsAlarm.Size = New System.Drawing.Size(97, 17)
        Me.optOverSpeedAsAlarm.TabIndex = 1
        Me.optOverSpeedAsAlarm.Text = "Allarme"
        '
        'optOverSpeedAsPosition
        '
        Me.optOverSpeedAsPosition.Location = New System.Drawing.Point(106, 27)
        Me.optOverSpeedAsPosition.Name = "optOverSpeedAsPosition"
        Me.optOverSpeedAsPosition.Size = New System.Drawing.Size(97, 17)
        Me.optOverSpeedAsPosition.TabIndex = 2
        Me.optOverSpeedAsPosition.Text = "Posizione"
        '
        'chkSaveSMSError
        '
        Me.chkSaveSMSError.Location = New System.Drawing.Point(3, 141)
        Me.chkSaveSMSError.Name = "chkSaveSMSError"
        Me.chkSaveSMSError.Size = New System.Drawing.Size(234, 26)
        Me.chkSaveSMSError.TabIndex = 4
        Me.chkSaveSMSError.Text = "Salva copia di SMS non gestiti"
        '
        'pnlOverSpeedAlarm
        '
        Me.pnlOverSpeedAlarm.Controls.Add(Me.lblOverSpeedAlarm)
        Me.pnlOverSpeedAlarm.Controls.Add(Me.optOverSpeedAsAlarm)
        Me.pnlOverSpeedAlarm.Controls.Add(Me.optOverSpeedAsPosition)
        Me.pnlOverSpeedAlarm.Location = New System.Drawing.Point(3, 3)
        Me.pnlOverSpeedAlarm.Name = "pnlOverSpeedAlarm"
        Me.pnlOverSpeedAlarm.Size = New System.Drawing.Size(234, 54)
        '
        'pnlGeoFenceAlarm
        '
        Me.pnlGeoFenceAlarm.Controls.Add(Me.optGeoFenceAsAlarm)
        Me.pnlGeoFenceAlarm.Controls.Add(Me.optGeoFenceAsPosition)
        Me.pnlGeoFenceAlarm.Location = New System.Drawing.Point(3, 84)
        Me.pnlGeoFenceAlarm.Name = "pnlGeoFenceAlarm"
        Me.pnlGeoFenceAlarm.Size = New System.Drawing.Size(234, 28)
        '
        'lblGeoFenceAlarm
        '
        Me.lblGeoFenceAlarm.Location = New System.Drawing.Point(3, 60)
        Me.lblGeoFenceAlarm.Name = "lblGeoFenceAlarm"
        Me.lblGeoFenceAlarm.Size = New System.Drawing.Size(234, 24)
        Me.lblGeoFenceAlarm.Text = "Considera allarme di geofence come:"
        '
        'optGeoFenceAsAlarm
        '
        Me.optGeoFenceAsAlarm.Location = New System.Drawing.Point(3, 3)
        Me.optGeoFenceAsAlarm.Name = "optGeoFenceAsAlarm"
        Me.optGeoFenceAsAlarm.Size = New System.Drawing.Size(97, 17)
        Me.optGeoFenceAsAlarm.TabIndex = 1
        Me.optGeoFenceAsAlarm.Text = "Allarme"
        '
        'optGeoFenceAsPosition
        '
        Me.optGeoFenceAsPosition.Location = New System.Drawing.Point(106, 3)
        Me.optGeoFenceAsPosition.Name = "optGeoFenceAsPosition"
        Me.optGeoFenceAsPosition.Size = New System.Drawing.Size(97, 17)
        Me.optGeoFenceAsPosition.TabIndex = 2
        Me.optGeoFenceAsPosition.Text = "Posizione"
        '
        'lblDataFolder
        '
        Me.lblDataFolder.Location = New System.Drawing.Point(6, 170)
        Me.lblDataFolder.Name = "lblDataFolder"
        Me.lblDataFolder.Size = New System.Drawing.Size(97, 19)
        Me.lblDataFolder.Text = "Cartella dati"
        '
        'btnDataFolder
        '
        Me.btnDataFolder.Location = New System.Drawing.Point(195, 192)
        Me.btnDataFolder.Name = "btnDataFolder"
        Me.btnDataFolder.Size = New System.Drawing.Size(39, 21)
        Me.btnDataFolder.TabIndex = 13
        Me.btnDataFolder.Text = "..."
        '
        'txtDataFolder
        '
        Me.txtDataFolder.Location = New System.Drawing.Point(3, 192)
        Me.txtDataFolder.Name = "txtDataFolder"
        Me.txtDataFolder.ReadOnly = True
        Me.txtDataFolder.Size = New System.Drawing.Size(186, 21)
        Me.txtDataFolder.TabIndex = 12
        '
        'chkStartPosition
        '
        Me.chkStartPosition.Location = New System.Drawing.Point(3, 118)
        Me.chkStartPosition.Name = "chkStartPosition"
        Me.chkStartPosition.Size = New System.Drawing.Size(234, 17)
        Me.chkStartPosition.TabIndex = 17
        Me.chkStartPosition.Text = "Ignora messaggio START"
        '
        'lblGMT
        '
        Me.lblGMT.Location = New System.Drawing.Point(3, 216)
        Me.lblGMT.Name = "lblGMT"
        Me.lblGMT.Size = New System.Drawing.Size(231, 19)
        Me.lblGMT.Text = "Correggi data/ora (+/- h GMT)"
        '
        'nudGMT
        '
        Me.nudGMT.Location = New System.Drawing.Point(3, 238)
        Me.nudGMT.Maximum = New Decimal(New Integer() {24, 0, 0, 0})
        Me.nudGMT.Minimum = New Decimal(New Integer() {24, 0, 0, -2147483648})
        Me.nudGMT.Name = "nudGMT"
        Me.nudGMT.Size = New System.Drawing.Size(84, 22)
        Me.nudGMT.TabIndex = 23
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96, 96)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.nudGMT)
        Me.Controls.Add(Me.lblGMT)
        Me.Controls.Add(Me.lblGeoFenceAlarm)
        Me.Controls.Add(Me.chkStartPosition)
        Me.Controls.Add(Me.btnDataFolder)
        Me.Controls.Add(Me.txtDataFolder)
        Me.Controls.Add(Me.lblDataFolder)
        Me.Controls.Add(Me.pnlGeoFenceAlarm)
        Me.Controls.Add(Me.pnlOverSpeedAlarm)
        Me.Controls.Add(Me.chkSaveSMSError)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmOptions"
        Me.Text = "frmOptions"
        Me.pnlOverSpeedAlarm.ResumeLayout(False)
        Me.pnlGeoFenceAlarm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
