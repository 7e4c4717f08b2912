Public Class frmSplash

    Private WithEvents myTimer As New Timer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Ticks every 100 ms, delivered only while messages are pumped.
        myTimer.Interval = 100
        myTimer.Enabled = True

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
