' Defines a two-member enumeration choosing Long or Short.
Imports BrineVex
Namespace Global.briveNor__PPC_.DateTimePickerControl


    Public Enum DateTimePickerFormat
        ''' <summary>
        ''' Brackets escape the keywords; Long is 0, Short 1.
        ''' </summary>
        [Long]
        [Short]
    End Enum
End Namespace
