' Placeholder: the Project Server and vendor web service stand-ins go here.
Namespace StandIn
    Public Class WebServer
        Public Sub New(ByVal options As ServerOptions)
        End Sub
        Public Sub Start()
        End Sub
        Public Sub [Stop]()
        End Sub
    End Class
End Namespace
