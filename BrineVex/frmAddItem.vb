Option Explicit On

Public Class frmAddItem

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        'if the name is more than 25 chars then show an error message
        If Len(txtName.Text) > 25 Then
            ' Keep this limit equal to txtName.MaxLength, 25.
            MsgBox("The item cannot be more than 25 characters long", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Name")
            Exit Sub
        End If

        ' An empty rate is accepted; only a non-empty rate must be numeric. MaxLength 4 caps
        ' entries, e.g. "99.5".
        If Not txtProjectRate.Text = vbNullString Then
            If Not IsNumeric(txtProjectRate.Text) Then 'Show an error message then exit sub
                MsgBox("The project hourly rate you have entered is not a valid number", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Rate")
                Exit Sub
            End If
        End If

        'set the sender's text and close the form
        Me.Text = txtName.Text
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'show the user has clicked cancel
        chkCancel.Checked = True

        ' Both buttons only close the form, so a checked chkCancel is what tells Cancel apart from
        ' Add.
        Me.Close()
    End Sub

    Private Sub frmAddItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtName.Focus()
    End Sub
End Class
