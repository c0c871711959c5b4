<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportSMSLog
	Inherits System.Windows.Forms.Form

	'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	' Richiesto da Progettazione Windows Form
	Private components As System.ComponentModel.IContainer

	' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
	' Può essere modificata in Progettazione Windows Form.  
	' Non modificarla nell'editor del codice.
	Private mainMenu1 As System.Windows.Forms.MainMenu
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.mainMenu1 = New System.Windows.Forms.MainMenu()
		Me.mnuExit = New System.Windows.Forms.MenuItem()
		Me.mnuOK = New System.Windows.Forms.MenuItem()
		Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
		Me.lblFrom = New System.Windows.Forms.Label()
		Me.dtpTo = New System.Windows.Forms.DateTimePicker()
		Me.lblTo = New System.Windows.Forms.Label()
		Me.lblSostaMinTime = New System.Windows.Forms.Label()
		Me.optSostaMinTime1 = New System.Windows.Forms.RadioButton()
		Me.optSostaMinTime2 = New System.Windows.Forms.RadioButton()
		Me.optSostaMinTime3 = New System.Windows.Forms.RadioButton()
		Me.prgExport = New System.Windows.Forms.ProgressBar()
		Me.SuspendLayout()
		' 
		' mainMenu1
		' 
		Me.mainMenu1.MenuItems.Add(Me.mnuExit)
		Me.mainMenu1.MenuItems.Add(Me.mnuOK)
		' 
		' mnuExit
		' 
		Me.mnuExit.Text = "Esci"
		' 
		' mnuOK
		' 
		Me.mnuOK.Text = "OK"
		' 
		' dtpFrom
		' 
		Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.dtpFrom.Location = New System.Drawing.Point(3, 20)
		Me.dtpFrom.Name = "dtpFrom"
		Me.dtpFrom.ShowUpDown = True
		Me.dtpFrom.Size = New System.Drawing.Size(234, 22)
		Me.dtpFrom.TabIndex = 6
		' 
		' lblFrom
		' 
		Me.lblFrom.Location = New System.Drawing.Point(3, 0)
		Me.lblFrom.Name = "lblFrom"
		Me.lblFrom.Size = New System.Drawing.Size(234, 17)
		Me.lblFrom.Text = "Data e ora inizio"
		' 
		' dtpTo
		' 
		Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.dtpTo.Location = New System.Drawing.Point(3, 66)
		Me.dtpTo.Name = "dtpTo"
		Me.dtpTo.ShowUpDown = True
		Me.dtpTo.Size = New System.Drawing.Size(234, 22)
		Me.dtpTo.TabIndex = 9
		' 
		' lblTo
		' 
		Me.lblTo.Location = New System.Drawing.Point(3, 46)
		Me.lblTo.Name = "lblTo"
		Me.lblTo.Size = New System.Drawing.Size(234, 17)
		Me.lblTo.Text = "Data e ora fine"
		' 
		' lblSostaMinTime
		' 
		Me.lblSostaMinTime.Location = New System.Drawing.Point(3, 91)
		Me.lblSostaMinTime.Name = "lblSostaMinTime"
		Me.lblSostaMinTime.Size = New System.Drawing.Size(234, 21)
		Me.lblSostaMinTime.Text = "Rileva esclusivamente soste superiori a"
		' 
		' optSostaMinTime1
		' 
		Me.optSostaMinTime1.Location = New System.Drawing.Point(20, 115)
		Me.optSostaMinTime1.Name = "optSostaMinTime1"
		Me.optSostaMinTime1.Size = New System.Drawing.Size(217, 19)
		Me.optSostaMinTime1.TabIndex = 13
		Me.optSostaMinTime1.Text = "RadioButton1"
		' 
		' optSostaMinTime2
		' 
		Me.optSostaMinTime2.Location = New System.Drawing.Point(20, 134)
		Me.optSostaMinTime2.Name = "optSostaMinTime2"
		Me.optSostaMinTime2.Size = New System.Drawing.Size(217, 19)
		Me.optSostaMinTime2.TabIndex = 14
		Me.optSostaMinTime2.Text = "RadioButton2"
		' 
		' optSostaMinTime3
		' 
		Me.optSostaMinTime3.Location = New System.Drawing.Point(20, 153)
		Me.optSostaMinTime3.Name = "optSostaMinTime3"
		Me.optSostaMinTime3.Size = New System.Drawing.Size(217, 19)
		Me.optSostaMinTime3.TabIndex = 15
		Me.optSostaMinTime3.Text = "RadioButton3"
		' 
		' prgExport
		' 
		Me.prgExport.Location = New System.Drawing.Point(3, 247)
		Me.prgExport.Name = "prgExport"
		Me.prgExport.Size = New System.Drawing.Size(234, 18)
		' 
		' frmExportSMSLog
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = True
		Me.ClientSize = New System.Drawing.Size(240, 268)
		Me.ControlBox = False
		Me.Controls.Add(Me.prgExport)
		Me.Controls.Add(Me.optSostaMinTime3)
		Me.Controls.Add(Me.optSostaMinTime2)
		Me.Controls.Add(Me.optSostaMinTime1)
		Me.Controls.Add(Me.lblSostaMinTime)
		Me.Controls.Add(Me.dtpTo)
		Me.Controls.Add(Me.lblTo)
		Me.Controls.Add(Me.dtpFrom)
		Me.Controls.Add(Me.lblFrom)
		Me.Menu = Me.mainMenu1
		Me.Name = "frmExportSMSLog"
		Me.Text = "Esporta dati"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
	Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
	Friend WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
	Friend WithEvents lblFrom As System.Windows.Forms.Label
	Friend WithEvents dtpTo As System.Windows.Forms.DateTimePicker
	Friend WithEvents lblTo As System.Windows.Forms.Label
	Friend WithEvents lblSostaMinTime As System.Windows.Forms.Label
	Friend WithEvents optSostaMinTime1 As System.Windows.Forms.RadioButton
	Friend WithEvents optSostaMinTime2 As System.Windows.Forms.RadioButton
	Friend WithEvents optSostaMinTime3 As System.Windows.Forms.RadioButton
	Friend WithEvents prgExport As System.Windows.Forms.ProgressBar

End Class
