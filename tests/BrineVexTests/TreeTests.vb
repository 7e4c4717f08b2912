Imports BriveNor
Imports Xunit

''' <summary>
''' The main window's jobs on clients, projects and tasks, through its menu items as the program
''' joins them, checked in the tree and in the files.
''' </summary>
Public Class TreeTests
    ''' <summary>
    ''' Each test assigns main before use, so that Root and Popup can reach the window.
    ''' </summary>
    Private main As BrineVex.frmMain

    ''' <summary>
    ''' Single throws if no root node, or more than one, has this text, so it also checks that the
    ''' name is unique at the top level.
    ''' </summary>
    Private Function Root(name As String) As TreeNode
        Return main.tvClients.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = name)
    End Function

    ''' <summary>The rows of a table as the program last wrote its file.</summary>
    Private Shared Function Rows(file As String, table As String) As DataRow()
        ' The file is read fresh on each call, so the rows show what is on disk after the last
        ' save, not the program's memory.
        Dim ds As New DataSet
        ds.ReadXml(MainWindow.Docs & file)
        Return ds.Tables(table).Rows.Cast(Of DataRow).ToArray
    End Function

    ''' <summary>The form of this type that the main window opened last.</summary>
    Private Shared Function Opened(Of T As Form)() As T
        ' OpenForms keeps forms in the order they were shown, so Last gives the newest form of the
        ' type.
        Return Application.OpenForms.OfType(Of T).Last
    End Function

    ''' <summary>Opens the tree's context menu as far as its Popup event.</summary>
    Private Sub Popup()
        ' ContextMenu's OnPopup is not public, so it is called by reflection on ctxTasks; this
        ' runs the Popup handling that sets the items' Enabled state without showing the menu.
        GetType(ContextMenu).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(main.ctxTasks, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub NewClientProjectAndTaskAreSavedAndShownAndADuplicateClientIsRefused()
        main = MainWindow.Start("trNew")
        Try
            ' Each dialog is fetched through Opened, because the menu item opens it without
            ' returning it.
            main.mnuNewClient2.PerformClick()
            Opened(Of BrineVex.frmAddItem).txtName.Text = "Cobalt"
            Opened(Of BrineVex.frmAddItem).cmdAdd.PerformClick()
            Dim cobalt = Root("Cobalt")
            Assert.Same(cobalt, main.tvClients.SelectedNode)

            ' Popup runs first so that the context items match the selected client before New
            ' Project is clicked.
            Popup()
            main.mnuNewProject.PerformClick()
            Dim pp = Opened(Of BrineVex.frmProjectProperties)
            pp.txtName.Text = "Roof"
            pp.txtBudgetHours.Text = "20"
            pp.cmdAdd.PerformClick()
            Assert.Equal("Roof", main.tvClients.SelectedNode.Text)
            Assert.Same(cobalt, main.tvClients.SelectedNode.Parent)

            ' The new project is selected, so the main menu's New Task is enabled.
            Assert.True(main.mnuNewTask2.Enabled)
            main.mnuNewTask2.PerformClick()
            Opened(Of BrineVex.frmTaskDetails).txtName.Text = "Tiles"
            Opened(Of BrineVex.frmTaskDetails).cmdAdd.PerformClick()
            ' FullPath joins the client, project and task texts with the tree's separator, here a
            ' backslash.
            Assert.Equal("Cobalt\Roof\Tiles", main.tvClients.SelectedNode.FullPath)

            ' The project file links its rows by ID: Roof's ClientID matches Cobalt's row, Tiles'
            ' ProjectID matches Roof's, and the budget of 20 is stored as a number.
            Dim client = Rows("trNew.bpf", "Clients").Single(Function(r) r!ClientName = "Cobalt")
            Dim project = Rows("trNew.bpf", "Projects").Single(Function(r) r!ProjectName = "Roof")
            Assert.Equal(client!ClientID, project!ClientID)
            Assert.Equal(20.0, CDbl(project!BudgetHours))
            Assert.Equal(project!ProjectID, Rows("trNew.bpf", "Tasks").Single(Function(r) r!TaskName = "Tiles")!ProjectID)

            ' Bolt already exists in the fixture, so adding it again is refused, and neither the
            ' file nor the tree gains a second Bolt.
            Popup()
            main.mnuNewClient.PerformClick()
            Opened(Of BrineVex.frmAddItem).txtName.Text = "Bolt"
            Opened(Of BrineVex.frmAddItem).cmdAdd.PerformClick()
            Assert.Contains("Duplicate Client", Messages)
            Assert.Single(Rows("trNew.bpf", "Clients").Where(Function(r) r!ClientName = "Bolt"))
            Assert.Single(main.tvClients.Nodes.Cast(Of TreeNode).Where(Function(n) n.Text = "Bolt"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PropertiesSaveRenamesBudgetsAndChargeabilityDownToTheTasksJobs()
        main = MainWindow.Start("trProps")
        Try
            ' Acme's first child is the Site project, and Site's first child is the Design task.
            Dim site = Root("Acme").Nodes(0), design = site.Nodes(0)
            main.tvClients.SelectedNode = site
            main.mnuEditItem.PerformClick()
            Dim pp = Opened(Of BrineVex.frmProjectProperties)
            Assert.Equal("Site", pp.txtName.Text)
            pp.txtName.Text = "Site2"
            pp.txtBudgetHours.Text = "30"
            ' Pre Sales is stored as ChargableType.PreSales, an integer in the NonChargable
            ' column.
            pp.cmbChargable.Text = "Pre Sales"
            pp.cmdAdd.PerformClick()
            Assert.Equal("Site2", site.Text)
            Dim project = Rows("trProps.bpf", "Projects").Single()
            Assert.Equal("Site2", project!ProjectName)
            Assert.Equal(30.0, CDbl(project!BudgetHours))
            Assert.Equal(BriveNorData.ChargableType.PreSales, CType(CInt(project!NonChargable), BriveNorData.ChargableType))

            ' Changing a task's chargeability asks "Change Jobs?" and rewrites its job too:
            ' Operational is stored as 3 in both the task row and the job row.
            main.tvClients.SelectedNode = design
            Popup()
            main.mnuEditItem2.PerformClick()
            Opened(Of BrineVex.frmTaskDetails).txtName.Text = "UX Design"
            Opened(Of BrineVex.frmTaskDetails).cmbChargable.Text = "Operational"
            Opened(Of BrineVex.frmTaskDetails).cmdAdd.PerformClick()
            Assert.Contains("Change Jobs?", Messages)
            Assert.Equal(3, CInt(Rows("trProps.bpf", "Tasks").Single()!NonChargable))
            Assert.Equal(3, CInt(Rows("trProps.bjf", "Jobs").Single()!NonChargable))
            ' Properties opened again and updated unchanged keep the new name.
            main.tvClients.SelectedNode = design
            main.mnuEditItem.PerformClick()
            Opened(Of BrineVex.frmTaskDetails).cmdAdd.PerformClick()
            Assert.Equal("UX Design", design.Text)
            Assert.Equal("UX Design", Rows("trProps.bpf", "Tasks").Single()!TaskName)

            ' The renamed client keeps "Bolts" when its dialog is opened and saved again, and the
            ' file then holds exactly Acme and Bolts.
            main.tvClients.SelectedNode = Root("Bolt")
            main.mnuEditItem.PerformClick()
            Opened(Of BrineVex.frmAddItem).txtName.Text = "Bolts"
            Opened(Of BrineVex.frmAddItem).cmdAdd.PerformClick()
            main.mnuEditItem.PerformClick()
            Opened(Of BrineVex.frmAddItem).cmdAdd.PerformClick()
            Assert.Equal("Bolts", main.tvClients.SelectedNode.Text)
            Assert.Equal({"Acme", "Bolts"}, Rows("trProps.bpf", "Clients").Select(Function(r) CStr(r!ClientName)).OrderBy(Function(n) n))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheItemItsChildrenAndTheirJobsFromTheFilesAndTheTree()
        main = MainWindow.Start("trDel")
        Try
            ' A completed job is added directly on the project, so the delete must also remove
            ' project-level jobs, along with the tasks and their jobs.
            BrineVex.frmMain.BClass.AddJob(New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .ParentID = Project.ProjectID, .ParentType = BriveNorData.ObjectType.Project, .Description = "Survey", .StartTime = Today, .EndTime = Today.AddHours(1), .Duration = 60, .JobStatus = BriveNorData.JobStatus.Completed})
            Dim acme = Root("Acme")
            main.tvClients.SelectedNode = acme.Nodes(0)
            ' Delete asks "Delete Item?" first; afterwards Acme has no children, and the project,
            ' task and job tables are empty on disk.
            main.mnuDelete2.PerformClick()
            Assert.Contains("Delete Item?", Messages)
            Assert.Empty(acme.Nodes)
            Assert.Empty(Rows("trDel.bpf", "Projects"))
            Assert.Empty(Rows("trDel.bpf", "Tasks"))
            Assert.Empty(Rows("trDel.bjf", "Jobs"))

            ' Deleting Bolt from the context menu leaves Acme as the only client, in both the tree
            ' and the file.
            main.tvClients.SelectedNode = Root("Bolt")
            Popup()
            main.mnuDelete.PerformClick()
            Assert.Equal({"Acme"}, main.tvClients.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal({"Acme"}, Rows("trDel.bpf", "Clients").Select(Function(r) CStr(r!ClientName)))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MarkInactiveHidesClientsAndProjectsAndReactivateBringsThemBack()
        main = MainWindow.Start("trArc")
        Try
            ' Marking Site and then Bolt inactive removes them from the tree, while their rows
            ' stay in the file flagged Archived.
            main.tvClients.SelectedNode = Root("Acme").Nodes(0)
            main.mnuArchive2.PerformClick()
            Assert.Contains("Mark Inactive?", Messages)
            Assert.Empty(Root("Acme").Nodes)
            main.tvClients.SelectedNode = Root("Bolt")
            Popup()
            main.mnuArchive.PerformClick()
            Assert.Equal({"Acme"}, main.tvClients.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.True(CBool(Rows("trArc.bpf", "Projects").Single()!Archived))
            Assert.True(CBool(Rows("trArc.bpf", "Clients").Single(Function(r) r!ClientName = "Bolt")!Archived))

            ' The Inactive dialog lists each archived item as a name and a type. The bounds check
            ' makes sure the Unarchive button lies inside the dialog's client area.
            main.mnuUnarchive.PerformClick()
            Dim inactive = Opened(Of BrineVex.Inactive)
            Assert.InRange(inactive.cmdUnarchive.Bottom, 1, inactive.ClientSize.Height)
            Assert.Equal({"Bolt Client", "Site Project"}, inactive.lsvArchivedItems.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(1).Text))
            ' With every item checked, Unarchive clears Archived on all the rows, and Site and
            ' Bolt come back in the tree.
            For Each item As ListViewItem In inactive.lsvArchivedItems.Items
                item.Checked = True
            Next
            inactive.cmdUnarchive.PerformClick()
            inactive.cmdClose.PerformClick()
            Assert.False(Rows("trArc.bpf", "Projects").Concat(Rows("trArc.bpf", "Clients")).Any(Function(r) CBool(r!Archived)))
            main.tvClients.SelectedNode = Root("Acme")
            Assert.Equal("Site", Root("Acme").Nodes(0).Text)
            Assert.NotNull(Root("Bolt"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CopyCutAndPasteMoveProjectsAndJobsToOtherParents()
        main = MainWindow.Start("trCopy")
        Try
            ' Copying Site onto Bolt makes a second Site project with its own ID, and a copied
            ' Design task whose ProjectID is that new ID.
            Dim site = Root("Acme").Nodes(0), design = site.Nodes(0), bolt = Root("Bolt")
            main.tvClients.SelectedNode = site
            main.mnuCopyItem2.PerformClick()
            main.tvClients.SelectedNode = bolt
            Assert.True(main.mnuPaste2.Enabled)
            main.mnuPaste2.PerformClick()
            Dim copy = bolt.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Site")
            Assert.Equal("Design", copy.Nodes(0).Text)
            Dim copyID = CType(copy.Tag, BriveNorData.TreeParentInfo).ItemID.ToString
            Assert.Equal(2, Rows("trCopy.bpf", "Projects").Count(Function(r) r!ProjectName = "Site"))
            Assert.Single(Rows("trCopy.bpf", "Tasks").Where(Function(r) r!ProjectID = copyID))

            ' The fixture's job is cut from Design and pasted on the copied project, which sets
            ' its ParentID to copyID and its ParentType to Project.
            main.tvClients.SelectedNode = design.Nodes(0)
            Popup()
            main.mnuCut.PerformClick()
            Assert.Empty(design.Nodes)
            main.tvClients.SelectedNode = copy
            Popup()
            Assert.True(main.mnuPaste.Enabled)
            main.mnuPaste.PerformClick()
            Dim job = Rows("trCopy.bjf", "Jobs").Single()
            Assert.Equal(copyID, job!ParentID)
            Assert.Equal(BriveNorData.ObjectType.Project, CType(CInt(job!ParentType), BriveNorData.ObjectType))
            ' The moved job's node carries its new parent, as its Properties show it.
            Dim moved = copy.Nodes.Cast(Of TreeNode).Single(Function(n) TypeOf n.Tag Is BriveNorData.JobDetails)
            Assert.Equal(copyID, CType(moved.Tag, BriveNorData.JobDetails).ParentID.ToString)

            ' Copying the moved job and pasting it onto Design makes a new job parented by the
            ' fixture's task.
            main.tvClients.SelectedNode = moved
            Popup()
            main.mnuCopyItem.PerformClick()
            main.tvClients.SelectedNode = design
            main.mnuPaste2.PerformClick()
            Dim pasted = CType(design.Nodes(0).Tag, BriveNorData.JobDetails)
            ' The pasted job's ID must differ from the fixture job's ID.
            Assert.NotEqual(RunningJob.JobID, pasted.JobID)
            Assert.Equal(Task.TaskID.ToString, Rows("trCopy.bjf", "Jobs").Single(Function(r) r!JobID = pasted.JobID.ToString)!ParentID)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ViewItemsShapeTheTreeAndTheContextMenuFollowsTheSelectedType()
        main = MainWindow.Start("trView")
        Try
            Dim acme = Root("Acme"), site = acme.Nodes(0), design = site.Nodes(0)
            ' Collapse All folds Acme, and Expand All opens every level down to the task.
            main.mnuCollapse2.PerformClick()
            Assert.False(acme.IsExpanded)
            main.mnuExpand.PerformClick()
            Assert.True(acme.IsExpanded AndAlso site.IsExpanded AndAlso design.IsExpanded)

            ' Clients take new projects, projects new tasks; tasks and jobs can be cut; only
            ' clients and projects can be marked inactive; only jobs copied to a new job.
            For Each e In {(acme, "TFFTF"), (site, "FTTTF"), (design, "FFTFF"), (design.Nodes(0), "FFTFT")}
                main.tvClients.SelectedNode = e.Item1
                Popup()
                Assert.Equal(e.Item2, String.Concat({main.mnuNewProject, main.mnuNewTask, main.mnuCut, main.mnuArchive, main.mnuCopyJob}.Select(Function(m) If(m.Enabled, "T", "F"))))
            Next

            ' Rebuilding the tree leaves just the two clients at the root, with no children loaded
            ' under Acme.
            main.mnuRebuildTree.PerformClick()
            Assert.Equal({"Acme", "Bolt"}, main.tvClients.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Empty(Root("Acme").Nodes)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ARightPressSelectsTheNodeItOpensTheContextMenuOn()
        main = MainWindow.Start("trRight")
        Try
            main.tvClients.SelectedNode = Root("Acme").Nodes(0)
            Dim bolt = Root("Bolt")
            ' A right press two pixels inside Bolt's bounds is sent through the non-public
            ' OnMouseDown by reflection, and the selection must move from Site to Bolt.
            Dim press As New MouseEventArgs(MouseButtons.Right, 1, bolt.Bounds.X + 2, bolt.Bounds.Y + 2, 0)
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(main.tvClients, {press})
            Assert.Same(bolt, main.tvClients.SelectedNode)
        Finally
            main.Close()
        End Try
    End Sub
End Class
