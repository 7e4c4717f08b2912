Namespace DateTimePickerControl
    ''' <summary>
    ''' Date picker taking the program's own DateTimePickerFormat. Value, ValueChanged (also when
    ''' code sets Value) and CloseUp (only when the user closes the drop-down) come from the
    ''' Windows Forms picker.
    ''' </summary>
    Public Class DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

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
