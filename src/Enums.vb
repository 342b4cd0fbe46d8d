''' <summary>
''' Groups two option sets: error reporting detail and export file format.
''' </summary>
Public Class Enums
    Public Enum ErrorMode
        ErrorOnly
        Detailed
    End Enum

    Public Enum Export
        EXCEL
        CSV
    End Enum

End Class
