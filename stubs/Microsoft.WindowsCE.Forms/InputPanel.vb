' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Pocket PC soft input panel (on-screen keyboard).
' A plain stand-in: the forms only show and hide the panel through Enabled, which keeps the value last set.
Public Class InputPanel
    Inherits System.ComponentModel.Component

    Public Property Enabled As Boolean
End Class
