' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Windows CE soft keyboard, which no
' machine here has. It holds what form1 sets: whether the keyboard is shown.
Public Class InputPanel
    Public Property Enabled As Boolean
End Class
