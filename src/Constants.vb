''' <summary>
''' Groups the process-status enum with a settings enum whose single member sets a row cap of 65000.
''' </summary>
Public Class Constants

    Public Enum ProcessStatus As Integer
        Suspended
        Executing
        Success
        Failed
    End Enum
    Public Enum Settings As Integer
        MAX_EXCEL_ROW_COUNT = 65000
    End Enum
End Class
