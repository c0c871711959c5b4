<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLanguage
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents lstLanguages As System.Windows.Forms.ListBox

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuCancel = New System.Windows.Forms.MenuItem()
        Me.mnuOK = New System.Windows.Forms.MenuItem()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.lstLanguages = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuCancel)
        Me.mainMenu1.MenuItems.Add(Me.mnuOK)
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "C&ancel"
        '
        'mnuOK
        '
        Me.mnuOK.Text = "&OK"
        '
        'lblLanguage
        '
        Me.lblLanguage.Location = New System.Drawing.Point(3, 0)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(234, 23)
        Me.lblLanguage.Text = "Lingua/Language"
        '
        'lstLanguages
        '
        Me.lstLanguages.Location = New System.Drawing.Point(3, 26)
        Me.lstLanguages.Name = "lstLanguages"
        Me.lstLanguages.Size = New System.Drawing.Size(234, 114)
        Me.lstLanguages.TabIndex = 1
        '
        'frmLanguage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.lstLanguages)
        Me.Controls.Add(Me.lblLanguage)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmLanguage"
        Me.Text = "Scegli lingua/Select language"
        Me.ResumeLayout(False)

    End Sub
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
End Class
