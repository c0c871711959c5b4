<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSMSTasks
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
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuMenu = New System.Windows.Forms.MenuItem()
        Me.mnuMenuAdd = New System.Windows.Forms.MenuItem()
        Me.mnuMenuModify = New System.Windows.Forms.MenuItem()
        Me.mnuMenuDelete = New System.Windows.Forms.MenuItem()
        Me.mnuMenuSep2 = New System.Windows.Forms.MenuItem()
        Me.mnuMenuStart = New System.Windows.Forms.MenuItem()
        Me.mnuMenuStop = New System.Windows.Forms.MenuItem()
        Me.lstTasks = New System.Windows.Forms.ListBox()
        Me.lblTasks = New System.Windows.Forms.Label()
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
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuStart)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuStop)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuSep2)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuAdd)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuModify)
        Me.mnuMenu.MenuItems.Add(Me.mnuMenuDelete)
        Me.mnuMenu.Text = "&Menu"
        '
        'mnuMenuAdd
        '
        Me.mnuMenuAdd.Text = "&Aggiungi"
        '
        'mnuMenuModify
        '
        Me.mnuMenuModify.Text = "&Modifica"
        '
        'mnuMenuDelete
        '
        Me.mnuMenuDelete.Text = "&Elimina"
        '
        'mnuMenuSep2
        '
        Me.mnuMenuSep2.Text = "-"
        '
        'mnuMenuStart
        '
        Me.mnuMenuStart.Text = "A&vvia"
        '
        'mnuMenuStop
        '
        Me.mnuMenuStop.Text = "&Stop"
        '
        'lstTasks
        '
        Me.lstTasks.Location = New System.Drawing.Point(3, 31)
        Me.lstTasks.Name = "lstTasks"
        Me.lstTasks.Size = New System.Drawing.Size(234, 212)
        Me.lstTasks.TabIndex = 0
        '
        'lblTasks
        '
        Me.lblTasks.Location = New System.Drawing.Point(3, 0)
        Me.lblTasks.Name = "lblTasks"
        Me.lblTasks.Size = New System.Drawing.Size(234, 28)
        Me.lblTasks.Text = "Operazioni pianificate"
        '
        'frmSMSTasks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTasks)
        Me.Controls.Add(Me.lstTasks)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmSMSTasks"
        Me.Text = "Operazioni pianificate"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuModify As System.Windows.Forms.MenuItem
    Friend WithEvents lstTasks As System.Windows.Forms.ListBox
    Friend WithEvents lblTasks As System.Windows.Forms.Label
End Class
