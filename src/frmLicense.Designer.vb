<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicense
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicense))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuMenuCut = New System.Windows.Forms.MenuItem
        Me.mnuMenuCopy = New System.Windows.Forms.MenuItem
        Me.mnuMenuPaste = New System.Windows.Forms.MenuItem
        Me.mnuMenuSep1 = New System.Windows.Forms.MenuItem
        Me.mnuMenuCreateLicenseFile = New System.Windows.Forms.MenuItem
        Me.mnuMenuReadLicenseFile = New System.Windows.Forms.MenuItem
        Me.mnuMenuSep2 = New System.Windows.Forms.MenuItem
        Me.mnuMenuDemoMode = New System.Windows.Forms.MenuItem
        Me.lblSerialNumber = New System.Windows.Forms.Label
        Me.txtSerialNumber = New System.Windows.Forms.TextBox
        Me.lblMain = New System.Windows.Forms.Label
        Me.btnInviaSMS = New System.Windows.Forms.Button
        Me.mnuMenuLanguage = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuCancel)
        Me.mainMenu1.MenuItems.Add(Me.mnuMenu)
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "&Annulla"
        '
        'mnuMenu
        '
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCut)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCopy)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuPaste)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep1)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCreateLicenseFile)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuReadLicenseFile)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep2)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuLanguage)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDemoMode)
        Me.mnuMenu.Text = "&Menu"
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
        'mnuMenuSep1
        '
        Me.mnuMenuSep1.Text = "-"
        '
        'mnuMenuCreateLicenseFile
        '
        Me.mnuMenuCreateLicenseFile.Text = "&Genera file Richiesta Attivazione"
        '
        'mnuMenuReadLicenseFile
        '
        Me.mnuMenuReadLicenseFile.Text = "&Elabora file di Attivazione"
        '
        'mnuMenuSep2
        '
        Me.mnuMenuSep2.Text = "-"
        '
        'mnuMenuDemoMode
        '
        Me.mnuMenuDemoMode.Text = "&Avvia in modalità Demo"
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSerialNumber.Location = New System.Drawing.Point(3, 123)
        Me.lblSerialNumber.Name = "lblSerialNumber"
        Me.lblSerialNumber.Size = New System.Drawing.Size(234, 30)
        Me.lblSerialNumber.Text = "Codice di attivazione fornito dal venditore:"
        '
        'txtSerialNumber
        '
        Me.txtSerialNumber.Location = New System.Drawing.Point(3, 156)
        Me.txtSerialNumber.Name = "txtSerialNumber"
        Me.txtSerialNumber.Size = New System.Drawing.Size(234, 21)
        Me.txtSerialNumber.TabIndex = 1
        '
        'lblMain
        '
        Me.lblMain.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblMain.Location = New System.Drawing.Point(3, 0)
        Me.lblMain.Name = "lblMain"
        Me.lblMain.Size = New System.Drawing.Size(234, 123)
        Me.lblMain.Text = resources.GetString("lblMain.Text")
        '
        'btnInviaSMS
        '
        Me.btnInviaSMS.Location = New System.Drawing.Point(3, 183)
        Me.btnInviaSMS.Name = "btnInviaSMS"
        Me.btnInviaSMS.Size = New System.Drawing.Size(234, 36)
        Me.btnInviaSMS.TabIndex = 3
        Me.btnInviaSMS.Text = "Invia SMS di Richiesta Attivazione"
        '
        'mnuMenuLanguage
        '
        Me.mnuMenuLanguage.Text = "&Scegli lingua/Select language"
        '
        'frmLicense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnInviaSMS)
        Me.Controls.Add(Me.lblMain)
        Me.Controls.Add(Me.txtSerialNumber)
        Me.Controls.Add(Me.lblSerialNumber)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmLicense"
        Me.Text = "Licenza di utilizzo"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblMain As System.Windows.Forms.Label
    Friend WithEvents btnInviaSMS As System.Windows.Forms.Button
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuMenuSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDemoMode As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCreateLicenseFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuReadLicenseFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuLanguage As System.Windows.Forms.MenuItem
End Class
