''' <summary>
''' A time of day, hours and minutes, held by value so that copying it from one TimeBox to
''' another leaves the two independent.
''' </summary>
Public Structure Time
    Private m_Hours As Integer
    Private m_Minutes As Integer

    Public Sub New(ByVal hour As Integer, ByVal minute As Integer)
        m_Hours = hour
        m_Minutes = minute
    End Sub

    Public ReadOnly Property Hours() As Integer
        Get
            Return m_Hours
        End Get
    End Property

    Public ReadOnly Property Minutes() As Integer
        Get
            Return m_Minutes
        End Get
    End Property

    Public Shared Operator >(ByVal a As Time, ByVal b As Time) As Boolean
        Return a.m_Hours * 60 + a.m_Minutes > b.m_Hours * 60 + b.m_Minutes
    End Operator

    Public Shared Operator <(ByVal a As Time, ByVal b As Time) As Boolean
        Return b > a
    End Operator
End Structure
