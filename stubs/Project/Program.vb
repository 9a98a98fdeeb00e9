' Stands in for Microsoft Project 2003's executable (WINPROJ.EXE): starts the application object
' with its blank plan, the main window, and the add-ins.
'   mono Project.exe [--open NAME [--readonly]]
' --open opens the Project Server plan NAME (e.g. Alpha.Published) once the add-ins are connected.
Imports MSProject = Microsoft.Office.Interop.MSProject

Namespace StandIn.ProjectApp

    Public Module Program

        <STAThread>
        Public Function Main(ByVal args() As String) As Integer
            Dim openName As String = Nothing
            Dim openReadOnly As Boolean = False
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i).ToLowerInvariant()
                    Case "--open", "/open"
                        i += 1
                        If i < args.Length Then openName = args(i)
                    Case "--readonly", "/readonly", "/r"
                        openReadOnly = True
                    Case Else
                        Console.Error.WriteLine("usage: Project.exe [--open NAME [--readonly]]")
                        Return 2
                End Select
                i += 1
            End While

            System.Windows.Forms.Application.EnableVisualStyles()
            System.Windows.Forms.Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler System.Windows.Forms.Application.ThreadException,
                Sub(sender As Object, e As Threading.ThreadExceptionEventArgs)
                    Console.Error.WriteLine("Project stand-in: unhandled exception: " & e.Exception.ToString())
                End Sub

            Dim app As New MSProject.Application()
            Using window As New ProjectWindow(app, openName, openReadOnly)
                System.Windows.Forms.Application.Run(window)
            End Using
            Return 0
        End Function

    End Module

End Namespace
