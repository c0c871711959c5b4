<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSMSTask
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuOK = New System.Windows.Forms.MenuItem
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblRecipient = New System.Windows.Forms.Label
        Me.cmbRecipient = New System.Windows.Forms.ComboBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.cmbMessage = New System.Windows.Forms.ComboBox
        Me.lblTaskType = New System.Windows.Forms.Label
        Me.cmbTaskType = New System.Windows.Forms.ComboBox
        Me.lblTime = New System.Windows.Forms.Label
        Me.dtpTime = New System.Windows.Forms.DateTimePicker
        Me.lblStep = New System.Windows.Forms.Label
        Me.udStep = New System.Windows.Forms.NumericUpDown
        Me.lblStepDescription = New System.Windows.Forms.Label
        Me.lsvDaysOfWeek = New System.Windows.Forms.ListView
        Me.colDay = New System.Windows.Forms.ColumnHeader
        Me.udDayOfMonth = New System.Windows.Forms.NumericUpDown
        Me.lblDayOfMonth = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.udMaxIterations = New System.Windows.Forms.NumericUpDown
        Me.lblMaxIterations = New System.Windows.Forms.Label
        Me.cmbGroup = New System.Windows.Forms.ComboBox
        Me.lblGroup = New System.Windows.Forms.Label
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
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(4, 6)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(46, 21)
        Me.lblDescription.Text = "Nome"
        '
        'lblRecipient
        '
        Me.lblRecipient.Location = New System.Drawing.Point(4, 27)
        Me.lblRecipient.Name = "lblRecipient"
        Me.lblRecipient.Size = New System.Drawing.Size(75, 22)
        Me.lblRecipient.Text = "Destinatario"
        '
        'cmbRecipient
        '
        Me.cmbRecipient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cmbRecipient.Location = New System.Drawing.Point(85, 27)
        Me.cmbRecipient.Name = "cmbRecipient"
        Me.cmbRecipient.Size = New System.Drawing.Size(152, 22)
        Me.cmbRecipient.TabIndex = 1
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(4, 71)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(75, 22)
        Me.lblMessage.Text = "Messaggio"
        '
        'cmbMessage
        '
        Me.cmbMessage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cmbMessage.Location = New System.Drawing.Point(85, 71)
        Me.cmbMessage.Name = "cmbMessage"
        Me.cmbMessage.Size = New System.Drawing.Size(152, 22)
        Me.cmbMessage.TabIndex = 2
        '
        'lblTaskType
        '
        Me.lblTaskType.Location = New System.Drawing.Point(4, 93)
        Me.lblTaskType.Name = "lblTaskType"
        Me.lblTaskType.Size = New System.Drawing.Size(75, 22)
        Me.lblTaskType.Text = "Tipo"
        '
        'cmbTaskType
        '
        Me.cmbTaskType.Location = New System.Drawing.Point(85, 93)
        Me.cmbTaskType.Name = "cmbTaskType"
        Me.cmbTaskType.Size = New System.Drawing.Size(152, 22)
        Me.cmbTaskType.TabIndex = 3
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(4, 159)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(75, 22)
        Me.lblTime.Text = "Ora di invio"
        '
        'dtpTime
        '
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpTime.Location = New System.Drawing.Point(110, 159)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(127, 22)
        Me.dtpTime.TabIndex = 4
        '
        'lblStep
        '
        Me.lblStep.Location = New System.Drawing.Point(4, 115)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(75, 22)
        Me.lblStep.Text = "Ogni"
        '
        'udStep
        '
        Me.udStep.Location = New System.Drawing.Point(111, 115)
        Me.udStep.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udStep.Name = "udStep"
        Me.udStep.Size = New System.Drawing.Size(50, 22)
        Me.udStep.TabIndex = 5
        Me.udStep.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(167, 115)
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Size = New System.Drawing.Size(70, 22)
        Me.lblStepDescription.Text = "giorni"
        '
        'lsvDaysOfWeek
        '
        Me.lsvDaysOfWeek.CheckBoxes = True
        Me.lsvDaysOfWeek.Columns.Add(Me.colDay)
        Me.lsvDaysOfWeek.FullRowSelect = True
        Me.lsvDaysOfWeek.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        ListViewItem1.Tag = "1"
        ListViewItem1.Text = "Lunedì"
        ListViewItem2.Tag = "2"
        ListViewItem2.Text = "Martedì"
        ListViewItem3.Tag = "3"
        ListViewItem3.Text = "Mercoledì"
        ListViewItem4.Tag = "4"
        ListViewItem4.Text = "Giovedì"
        ListViewItem5.Tag = "5"
        ListViewItem5.Text = "Venerdì"
        ListViewItem6.Tag = "6"
        ListViewItem6.Text = "Sabato"
        ListViewItem7.Tag = "0"
        ListViewItem7.Text = "Domenica"
        Me.lsvDaysOfWeek.Items.Add(ListViewItem1)
        Me.lsvDaysOfWeek.Items.Add(ListViewItem2)
        Me.lsvDaysOfWeek.Items.Add(ListViewItem3)
        Me.lsvDaysOfWeek.Items.Add(ListViewItem4)
        Me.lsvDaysOfWeek.Items.Add(ListViewItem5)
        Me.lsvDaysOfWeek.Items.Add(ListViewItem6)
        Me.lsvDaysOfWeek.Items.Add(ListViewItem7)
        Me.lsvDaysOfWeek.Location = New System.Drawing.Point(4, 203)
        Me.lsvDaysOfWeek.Name = "lsvDaysOfWeek"
        Me.lsvDaysOfWeek.Size = New System.Drawing.Size(233, 62)
        Me.lsvDaysOfWeek.TabIndex = 7
        Me.lsvDaysOfWeek.View = System.Windows.Forms.View.Details
        '
        'colDay
        '
        Me.colDay.Text = "Giorno"
        Me.colDay.Width = 100
        '
        'udDayOfMonth
        '
        Me.udDayOfMonth.Location = New System.Drawing.Point(111, 181)
        Me.udDayOfMonth.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.udDayOfMonth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udDayOfMonth.Name = "udDayOfMonth"
        Me.udDayOfMonth.Size = New System.Drawing.Size(50, 22)
        Me.udDayOfMonth.TabIndex = 6
        Me.udDayOfMonth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblDayOfMonth
        '
        Me.lblDayOfMonth.Location = New System.Drawing.Point(3, 181)
        Me.lblDayOfMonth.Name = "lblDayOfMonth"
        Me.lblDayOfMonth.Size = New System.Drawing.Size(131, 22)
        Me.lblDayOfMonth.Text = "Giorno del mese"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(46, 6)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(191, 21)
        Me.txtDescription.TabIndex = 15
        '
        'udMaxIterations
        '
        Me.udMaxIterations.Location = New System.Drawing.Point(111, 137)
        Me.udMaxIterations.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.udMaxIterations.Name = "udMaxIterations"
        Me.udMaxIterations.Size = New System.Drawing.Size(77, 22)
        Me.udMaxIterations.TabIndex = 25
        Me.udMaxIterations.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblMaxIterations
        '
        Me.lblMaxIterations.Location = New System.Drawing.Point(4, 140)
        Me.lblMaxIterations.Name = "lblMaxIterations"
        Me.lblMaxIterations.Size = New System.Drawing.Size(92, 19)
        Me.lblMaxIterations.Text = "Max ripetizioni"
        '
        'cmbGroup
        '
        Me.cmbGroup.Location = New System.Drawing.Point(85, 49)
        Me.cmbGroup.Name = "cmbGroup"
        Me.cmbGroup.Size = New System.Drawing.Size(152, 22)
        Me.cmbGroup.TabIndex = 28
        '
        'lblGroup
        '
        Me.lblGroup.Location = New System.Drawing.Point(4, 49)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(75, 22)
        Me.lblGroup.Text = "Dispositivo"
        '
        'frmSMSTask
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblGroup)
        Me.Controls.Add(Me.cmbGroup)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.udDayOfMonth)
        Me.Controls.Add(Me.lblDayOfMonth)
        Me.Controls.Add(Me.lsvDaysOfWeek)
        Me.Controls.Add(Me.lblStepDescription)
        Me.Controls.Add(Me.udStep)
        Me.Controls.Add(Me.lblStep)
        Me.Controls.Add(Me.dtpTime)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblTaskType)
        Me.Controls.Add(Me.cmbTaskType)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmbMessage)
        Me.Controls.Add(Me.lblRecipient)
        Me.Controls.Add(Me.cmbRecipient)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.udMaxIterations)
        Me.Controls.Add(Me.lblMaxIterations)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmSMSTask"
        Me.Text = "Operazioni pianificate"
        Me.ResumeLayout(False)


        Me.Controls.Add(Me.cmbRecipient)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.udMaxIterations)
        Me.Controls.Add(Me.lblMaxIterations)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmSMSTask"
        Me.Text = "Operazioni pianificate"
        Me.ResumeLayout(False)

    End Sub
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblRecipient As System.Windows.Forms.Label
    Friend WithEvents cmbRecipient As System.Windows.Forms.ComboBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmbMessage As System.Windows.Forms.ComboBox
    Friend WithEvents lblTaskType As System.Windows.Forms.Label
    Friend WithEvents cmbTaskType As System.Windows.Forms.ComboBox
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents udStep As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblStepDescription As System.Windows.Forms.Label
    Friend WithEvents lsvDaysOfWeek As System.Windows.Forms.ListView
    Friend WithEvents lblGroup As System.Windows.Forms.Label
    Friend WithEvents colDay As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents udDayOfMonth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDayOfMonth As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents udMaxIterations As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxIterations As System.Windows.Forms.Label
    Friend WithEvents cmbGroup As System.Windows.Forms.ComboBox
End Class
