' Integer-backed outcome code for a connection attempt, with failure below zero.
Namespace DAL.Connections


    Public Enum ConnectionStatus As Integer
        Failed = -1
        Success = 0
    End Enum

End Namespace
