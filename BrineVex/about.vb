''' <summary>
''' The About box (Help, About BriveNor): the version text frmMain gives it, and the copyright.
''' </summary>
Public Class about
    Inherits System.Windows.Forms.Form

    Private lblVersion As New Label

    Public Sub New()
        MyBase.New()
        Me.Text = "About BriveNor"
        lblVersion.Dock = DockStyle.Fill
        lblVersion.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lblVersion)
    End Sub

    Public Property VersionString() As String
        Get
            Return lblVersion.Text
        End Get
        Set(ByVal Value As String)
            lblVersion.Text = Value & ControlChars.NewLine & BriveNor.BriveNorData.CopyrightString
        End Set
    End Property
End Class
