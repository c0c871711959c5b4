<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputBox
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
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuOK = New System.Windows.Forms.MenuItem
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.lblMessage = New System.Windows.Forms.Label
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
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(3, 50)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(234, 21)
        Me.txtValue.TabIndex = 0
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(3, 9)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(234, 38)
        Me.lblMessage.Text = "Label1"
        '
        'frmInputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.txtValue)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmInputBox"
        Me.ResumeLayout(False)

    End Sub

    Private InputPanel1 As New Microsoft.WindowsCE.Forms.InputPanel
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
End Class
