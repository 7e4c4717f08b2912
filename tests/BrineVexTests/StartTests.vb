Imports BriveNor
Imports Xunit

Public Class StartTests
    <Fact>
    Public Sub StartLoadsTheFilesShowsTheClientsAndFindsTheRunningJob()
        ' The running job's row has no end time, as a job still running may have.
        Dim main = MainWindow.Start("mwStart", Sub(bc)
                                                   ' Rows(0) is WriteFiles' running job, the only job
                                                   ' at this point. Its end time is cleared before the
                                                   ' program starts.
                                                   BriveNorData.DataManager.dsJobData.Tables("Jobs").Rows(0)("EndTime") = DBNull.Value
                                                   ' The job file is written again, so the file the
                                                   ' program loads lacks the end time too.
                                                   BriveNorData.DataManager.WriteJobFile()
                                               End Sub)
        Try
            ' The trial notice appears at each start and is answered by the module's timer.
            Assert.Contains("Trial in progress", Messages)
            Assert.False(BriveNorData.DataManager.StartInProgress)
            Assert.Equal({"Acme", "Bolt"}, main.tvClients.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t))
            ' At start the tree's selection is the running job found in the file, so the asserts
            ' below check that node.
            Dim jobNode = main.tvClients.SelectedNode
            Assert.Equal(BriveNorData.ObjectType.Job, BrineVex.frmMain.BClass.GetObjectType(jobNode.Tag))
            Assert.Equal(RunningJob.JobID, CType(jobNode.Tag, BriveNorData.JobDetails).JobID)
            ' The running job's node sits under the Design task.
            Assert.Equal("Design", jobNode.Parent.Text)
            Assert.True(main.cmdStartStop.Enabled)
            ' With a job running, the Start/Stop button is enabled and reads "Stop".
            Assert.Equal("Stop", main.cmdStartStop.Text)
        Finally
            main.Close()
        End Try
    End Sub
End Class
