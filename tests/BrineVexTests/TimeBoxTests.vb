Imports Xunit

Public Class TimeBoxTests
    <Fact>
    Public Sub CopiedTimeIsIndependentAndOrdered()
        Dim tbStartTime As New TimeBoxControl.TimeBox
        Dim tbEndTime As New TimeBoxControl.TimeBox
        tbStartTime.Time = New TimeBoxControl.Time(9, 30)
        ' Assigning one box's Time to the other and then replacing it must leave the first box at
        ' 9:30, and the times must order with > and <, a time never being greater than itself.
        tbEndTime.Time = tbStartTime.Time
        tbEndTime.Time = New TimeBoxControl.Time(10, 15)

        Assert.Equal(9, tbStartTime.Time.Hours)
        Assert.Equal(30, tbStartTime.Time.Minutes)
        Assert.True(tbEndTime.Time > tbStartTime.Time)
        Assert.True(tbStartTime.Time < tbEndTime.Time)
        Assert.False(tbStartTime.Time > tbStartTime.Time)
    End Sub

    <Fact>
    Public Sub MinuteStepMovesByBlockSizeAndRaisesTimeChanged()
        Dim tb As New TimeBoxControl.TimeBox
        Dim changes As Integer = 0
        AddHandler tb.TimeChanged, Sub(sender, e) changes += 1
        tb.MinuteIncrement = 15
        tb.Time = New TimeBoxControl.Time(8, 0)
        Assert.Equal(1, changes)

        ' One press of the minutes spinner from 8:00, with MinuteIncrement 15, must give 8:15 and
        ' raise TimeChanged a second time after the one raised by setting Time.
        CType(tb.Controls("Minutes"), System.Windows.Forms.NumericUpDown).UpButton()

        Assert.Equal(8, tb.Time.Hours)
        Assert.Equal(15, tb.Time.Minutes)
        Assert.Equal(2, changes)
    End Sub
End Class
