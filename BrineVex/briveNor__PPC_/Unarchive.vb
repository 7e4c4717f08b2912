' Shows archived clients and projects in a checkable list view and restores the checked ones
' through the data layer. On load, LoadArchivedList reads the archived rows and fills the list.
' The Unarchive button asks for confirmation, restores each checked row according to its Type
' column, sets Changed and reloads the list.
Imports BrineVex
Namespace Global.briveNor__PPC_
Public Class Unarchive

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Set to True after any confirmed unarchive pass, even when no row was checked.
    ''' </summary>
    Public Changed As Boolean = False
    Private Sub Unarchive_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LoadArchivedList()

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Flips the list between the detailed column layout and a small-icon layout.
    ''' </summary>
    Private Sub cmdToggle_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If lsvArchivedItems.View = View.Details Then
            lsvArchivedItems.View = View.SmallIcon
        Else
            lsvArchivedItems.View = View.Details
        End If

    End Sub

    Private Sub LoadArchivedList()
        Dim l As New ListViewItem
        Dim col As New ColumnHeader

        Dim briveNor As New brineVexClass.briveNorClass
        Dim dr As SqlServerCe.SqlCeDataReader = briveNor.ListArchivedItems

        ' Headers are only added when fewer than two columns exist, so reloading after an
        ' unarchive doesn't duplicate them.
        If Me.lsvArchivedItems.Columns.Count < 2 Then

            Dim cols() As Object = {"Client", "Project", "Type"}
            For i As Int32 = 0 To 2
                col = New ColumnHeader
                col.Text = CType(cols(i), String)
                If i = 2 Then
                    col.Width = 60
                Else
                    col.Width = 80
                End If

                Me.lsvArchivedItems.Columns.Add(col)
            Next
        End If

        Me.lsvArchivedItems.Items.Clear()

        ' Each reader record becomes one row. An empty Projname marks an archived client (icon 0,
        ' type "Client"); otherwise the row is a project (icon 1). For example, clientname "A"
        ' with Projname "" gives the row A, "", Client.
        Do While dr.Read

            l = New ListViewItem
            Dim ItemName As String = CType(dr.Item("clientname"), String)
            Dim ItemType As String


            l.Text = CType(dr.Item("clientname"), String)

            If dr.Item("Projname") = "" Then
                l.ImageIndex = 0
                ItemType = "Client"
            Else
                l.ImageIndex = 1
                ItemType = "Project"
            End If

            ItemName = CType(dr.Item("Projname"), String)

            ' Sub-item order matters: index 1 holds the project name and index 2 the type, which
            ' cmdUnarchive_Click reads back.
            l.SubItems.Add(ItemName)
            l.SubItems.Add(ItemType)


            Me.lsvArchivedItems.Items.Add(l)

        Loop

        ' The reader is closed only after every record has been read.
        dr.Close()

    End Sub

    Private Sub cmdUnarchive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUnarchive.Click

        Dim briveNor As New brineVexClass.briveNorClass

        Dim msgres As MsgBoxResult
        msgres = MsgBox("Are you sure you want to unarchive all checked items?", MsgBoxStyle.YesNo, "Unarchive Checked Items")

        If msgres = MsgBoxResult.Yes Then

            Dim lvi As ListViewItem
            For Each lvi In Me.lsvArchivedItems.Items
                If lvi.Checked Then
                    ' The Type column text picks the table. Projects are restored by project name
                    ' under their client, and clients by client name.
                    If lvi.SubItems.Item(2).Text = "Project" Then
                        briveNor.UnArchiveItem("Projects", lvi.SubItems(1).Text, lvi.Text)
                    Else
                        briveNor.UnArchiveItem("Clients", lvi.Text)
                    End If
                End If
            Next
            Me.Changed = True
            ' Reloading drops the restored rows from the list.
            LoadArchivedList()
        End If


    End Sub
End Class
End Namespace
