' Placeholder: the SQL Server (TDS) stand-in goes here.
Namespace StandIn
    Public Class TdsServer
        Public Sub New(ByVal port As Integer)
        End Sub
        Public Sub Start()
        End Sub
        Public Sub [Stop]()
        End Sub
    End Class
End Namespace
