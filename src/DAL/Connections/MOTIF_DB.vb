' Opens a connection from the application-wide connection string. TestConnection reports Success
' if construction does not throw and Failed if it does.
Namespace DAL.Connections

    Public Class MOTIF_DB

        Inherits _DataAccess

        Friend Sub New()
            MyBase.New(Globals.ApplicationGlobals.ConnectionString)
        End Sub

        Public Shared Function TestConnection() As ConnectionStatus
            Dim myConnection As MOTIF_DB
            Try
                myConnection = New MOTIF_DB()
                Return ConnectionStatus.Success
            Catch ex As Exception
                Return ConnectionStatus.Failed
            Finally
                ' myConnection stays Nothing when the constructor throws, so disposal runs only
                ' when a connection was built; the Finally also runs after the Return in the
                ' success path.
                If myConnection IsNot Nothing Then
                    myConnection.Dispose()
                End If
            End Try
        End Function

    End Class
End Namespace
