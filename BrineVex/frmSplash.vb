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

    ''' <summary>
    ''' Moves the bar while the files load, and closes the splash once the job file has loaded.
    ''' </summary>
    Private Sub myTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles myTimer.Tick
        ProgressBar1.Value = (ProgressBar1.Value + 1) Mod (ProgressBar1.Maximum + 1)
        If Not BriveNor.BriveNorData.DataManager.StartInProgress Then
            myTimer.Enabled = False
            Dispose()
        End If
    End Sub

End Class
