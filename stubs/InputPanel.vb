' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the soft keyboard of Windows Mobile. A desktop
' has a real keyboard, so Enabled only keeps the value that the forms set.
Namespace Global.Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Public Enabled As Boolean
    End Class

End Namespace
