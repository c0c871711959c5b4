<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddressBook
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
        Me.mnuAddressBook = New System.Windows.Forms.MainMenu
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuMenuCut = New System.Windows.Forms.MenuItem
        Me.mnuMenuCopy = New System.Windows.Forms.MenuItem
        Me.mnuMenuPaste = New System.Windows.Forms.MenuItem
        Me.mnuMenuSep1 = New System.Windows.Forms.MenuItem
        Me.mnuMenuAdd = New System.Windows.Forms.MenuItem
        Me.mnuMenuDelete = New System.Windows.Forms.MenuItem
        Me.lsvSenders = New System.Windows.Forms.ListView
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.colPhoneNumber = New System.Windows.Forms.ColumnHeader
        Me.lblSenders = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.lblPhoneNumber = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtPhoneNumber = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'mnuAddressBook
        '
        Me.mnuAddressBook.MenuItems.Add(Me.mnuExit)
        Me.mnuAddressBook.MenuItems.Add(Me.mnuMenu)
        '
        'mnuExit
        '
        Me.mnuExit.Text = "&Esci"
        '
        'mnuMenu
        '
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCut)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuCopy)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuPaste)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep1)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuAdd)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDelete)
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
        'mnuMenuAdd
        '
        Me.mnuMenuAdd.Text = "&Aggiungi"
        '
        'mnuMenuDelete
        '
        Me.mnuMenuDelete.Text = "&Elimina"
        '
        'lsvSenders
        '
        Me.lsvSenders.Columns.Add(Me.colName)
        Me.lsvSenders.Columns.Add(Me.colPhoneNumber)
        Me.lsvSenders.FullRowSelect = True
        Me.lsvSenders.Location = New System.Drawing.Point(3, 72)
        Me.lsvSenders.Name = "lsvSenders"
        Me.lsvSenders.Size = New System.Drawing.Size(234, 193)
        Me.lsvSenders.TabIndex = 2
        Me.lsvSenders.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Nome"
        Me.colName.Width = 100
        '
        'colPhoneNumber
        '
        Me.colPhoneNumber.Text = "N.telefono"
        Me.colPhoneNumber.Width = 102
        '
        'lblSenders
        '
        Me.lblSenders.Location = New System.Drawing.Point(3, 51)
        Me.lblSenders.Name = "lblSenders"
        Me.lblSenders.Size = New System.Drawing.Size(234, 18)
        Me.lblSenders.Text = "Elenco contatti"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(3, 3)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(77, 21)
        Me.lblName.Text = "Nome"
        '
        'lblPhoneNumber
        '
        Me.lblPhoneNumber.Location = New System.Drawing.Point(3, 30)
        Me.lblPhoneNumber.Name = "lblPhoneNumber"
        Me.lblPhoneNumber.Size = New System.Drawing.Size(77, 21)
        Me.lblPhoneNumber.Text = "N.Telefono"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(87, 3)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(150, 21)
        Me.txtName.TabIndex = 7
        '
        'txtPhoneNumber
        '
        Me.txtPhoneNumber.Location = New System.Drawing.Point(87, 30)
        Me.txtPhoneNumber.Name = "txtPhoneNumber"
        Me.txtPhoneNumber.Size = New System.Drawing.Size(150, 21)
        Me.txtPhoneNumber.TabIndex = 8
        '
        'frmAddressBook
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtPhoneNumber)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblPhoneNumber)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblSenders)
        Me.Controls.Add(Me.lsvSenders)
        Me.Menu = Me.mnuAddressBook
        Me.Name = "frmAddressBook"
        Me.Text = "Rubrica"
        Me.ResumeLayout(False)

    End Sub
    Private mnuAddressBook As System.Windows.Forms.MainMenu
    Friend WithEvents lsvSenders As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPhoneNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblSenders As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblPhoneNumber As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtPhoneNumber As System.Windows.Forms.TextBox
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSep1 As System.Windows.Forms.MenuItem
End Class
