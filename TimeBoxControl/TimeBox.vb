''' <summary>
''' Time of day entry: an hour part (0-23) and a minute part (0-59) side by side. The minute
''' part steps by MinuteIncrement, the time block size.
''' </summary>
Public Class TimeBox
    Inherits Control

    Private WithEvents m_Hours As New NumericUpDown
    Private WithEvents m_Minutes As New NumericUpDown
    ''' <summary>
    ''' True only while the Time setter writes both parts, so their ValueChanged events raise no
    ''' TimeChanged of their own.
    ''' </summary>
    Private m_Setting As Boolean

    Public Event TimeChanged As EventHandler

    Public Sub New()
        m_Hours.Name = "Hours"
        m_Hours.Maximum = 23
        m_Hours.Dock = DockStyle.Left
        m_Minutes.Name = "Minutes"
        m_Minutes.Maximum = 59
        m_Minutes.Dock = DockStyle.Fill
        ' WinForms docks from the last-added control backwards, so adding Minutes first lets Hours
        ' take its left strip before Fill takes the rest.
        Controls.Add(m_Minutes)
        Controls.Add(m_Hours)
    End Sub

    Public Property Time() As Time
        Get
            Return New Time(CInt(m_Hours.Value), CInt(m_Minutes.Value))
        End Get
        Set(ByVal value As Time)
            ' Read before writing, so one event is raised after both parts are set, and none when
            ' the time is unchanged.
            Dim old As Time = Me.Time
            m_Setting = True
            Try
                m_Hours.Value = value.Hours
                m_Minutes.Value = value.Minutes
            Finally
                m_Setting = False
            End Try
            If value.Hours <> old.Hours Or value.Minutes <> old.Minutes Then
                RaiseEvent TimeChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property MinuteIncrement() As Integer
        Get
            Return CInt(m_Minutes.Increment)
        End Get
        Set(ByVal value As Integer)
            m_Minutes.Increment = value
        End Set
    End Property

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Hours take half the width, rounded down: 101 pixels gives 50, and the Fill part gets the
        ' other 51.
        m_Hours.Width = Width \ 2
    End Sub

    Private Sub Part_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Hours.ValueChanged, m_Minutes.ValueChanged
        If Not m_Setting Then RaiseEvent TimeChanged(Me, EventArgs.Empty)
    End Sub
End Class
