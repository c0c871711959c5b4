<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrowseForFolder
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
		Me.mainMenu1 = New System.Windows.Forms.MainMenu
		Me.mnuCancel = New System.Windows.Forms.MenuItem
		Me.mnuOK = New System.Windows.Forms.MenuItem
		Me.trvFolders = New System.Windows.Forms.TreeView
		Me.SuspendLayout()
		' 
		' mainMenu1
		' 
		Me.mainMenu1.MenuItems.Add(Me.mnuCancel)
		Me.mainMenu1.MenuItems.Add(Me.mnuOK)
		' 
		' mnuCancel
		' 
		Me.mnuCancel.Text = "&Annulla"
		' 
		' mnuOK
		' 
		Me.mnuOK.Text = "&OK"
		' 
		' trvFolders
		' 
		Me.trvFolders.Dock = System.Windows.Forms.DockStyle.Fill
		Me.trvFolders.Location = New System.Drawing.Point(0, 0)
		Me.trvFolders.Name = "trvFolders"
		Me.trvFolders.Size = New System.Drawing.Size(240, 268)
		Me.trvFolders.TabIndex = 0
		' 
		' frmBrowseForFolder
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = True
		Me.ClientSize = New System.Drawing.Size(240, 268)
		Me.Controls.Add(Me.trvFolders)
		Me.Menu = Me.mainMenu1
		Me.Name = "frmBrowseForFolder"
		Me.Text = "Seleziona cartella"
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents trvFolders As System.Windows.Forms.TreeView
	Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
	Friend WithEvents mnuOK As System.Windows.Forms.MenuItem

End Class
