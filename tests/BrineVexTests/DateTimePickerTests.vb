Imports Xunit

Public Class DateTimePickerTests
    <Fact>
    Public Sub ShortFormatShowsShortDateAndCodeSetValueRaisesValueChanged()
        Dim dp As New BrineVex.DateTimePickerControl.DateTimePicker
        dp.Format = BrineVex.DateTimePickerControl.DateTimePickerFormat.Short
        ' The wrapper's Format is checked through the base WinForms DateTimePicker it is cast to,
        ' so Short must reach the base control.
        Assert.Equal(System.Windows.Forms.DateTimePickerFormat.Short, CType(dp, System.Windows.Forms.DateTimePicker).Format)

        Dim changes As Integer = 0
        AddHandler dp.ValueChanged, Sub(sender, e) changes += 1
        dp.Value = New Date(2007, 3, 14)
        ' Setting Value from code raises ValueChanged exactly once.
        Assert.Equal(1, changes)
        Assert.Equal(New Date(2007, 3, 14), dp.Value)
    End Sub
End Class
