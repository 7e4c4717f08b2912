Namespace DateTimePickerControl
    ''' <summary>
    ''' Date picker taking the program's own DateTimePickerFormat. Value, ValueChanged (also when
    ''' code sets Value) and CloseUp (only when the user closes the drop-down) come from the
    ''' Windows Forms picker.
    ''' </summary>
    Public Class DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        ''' <summary>
        ''' Mono's picker never raises CloseUp: it is raised here when its drop-down calendar hides.
        ''' </summary>
        Public Sub New()
            Dim calendar = GetType(System.Windows.Forms.DateTimePicker).GetField("month_calendar", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
            If Not IsNothing(calendar) Then
                AddHandler CType(calendar.GetValue(Me), Control).VisibleChanged, AddressOf CalendarVisibleChanged
            End If
        End Sub

        Private Sub CalendarVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not CType(sender, Control).Visible Then OnCloseUp(EventArgs.Empty)
        End Sub

        Public Shadows Property Format() As DateTimePickerFormat
            Get
                If MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Long Then
                    Return DateTimePickerFormat.Long
                End If
                Return DateTimePickerFormat.Short
            End Get
            Set(ByVal value As DateTimePickerFormat)
                If value = DateTimePickerFormat.Long Then
                    MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Long
                Else
                    MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Short
                End If
            End Set
        End Property
    End Class
End Namespace
