' Names the two display formats, long and short, for the date-time picker.
Namespace DateTimePickerControl
    Public Enum DateTimePickerFormat
        [Long]
        [Short]
    End Enum
End Namespace
