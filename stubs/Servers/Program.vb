' Stand-in servers for what the add-in talks to and cannot have here: SQL Server holding the
' Project Server database (TDS, backed by SQLite), Project Server's logon pages and PDS web
' service, and the vendor's registration/update web service. All listen on loopback only.
'   mono Servers.exe [--sql-port 14330] [--http-port 8380] [--store FILE] [--outbox DIR]
'                    [--latest-version 1.0.0.5] [--keep]
' --keep reuses an existing store; without it the store is made anew from schema.sql.
Imports System.IO

Namespace StandIn

    Public Class ServerOptions
        Public SqlPort As Integer = 14330
        Public HttpPort As Integer = 8380
        Public StorePath As String = Path.Combine(Path.GetTempPath(), "projectserver-standin.db")
        Public OutboxPath As String = Path.Combine(Path.GetTempPath(), "projectserver-standin-outbox")
        Public LatestVersion As String = "1.0.0.5"
        Public DatabaseName As String = "ProjectServer"
        Public Keep As Boolean = False
    End Class

    Public Module Program

        Private tds As TdsServer
        Private web As WebServer

        ''' <summary>Starts both servers in this process (the tests use this).</summary>
        Public Sub Start(ByVal options As ServerOptions)
            Store.Configure(options.StorePath, options.DatabaseName)
            If Not options.Keep OrElse Not File.Exists(options.StorePath) Then Store.Reset()
            Directory.CreateDirectory(options.OutboxPath)
            StartSql(options.SqlPort)
            web = New WebServer(options)
            web.Start()
        End Sub

        ''' <summary>Starts the SQL listener, unless it runs.</summary>
        Public Sub StartSql(ByVal port As Integer)
            If tds IsNot Nothing Then Exit Sub
            tds = New TdsServer(port)
            tds.Start()
        End Sub

        ''' <summary>Stops the SQL listener alone, so the database is out of reach.</summary>
        Public Sub StopSql()
            If tds IsNot Nothing Then tds.Stop()
            tds = Nothing
        End Sub

        Public Sub StopAll()
            StopSql()
            If web IsNot Nothing Then web.Stop()
            web = Nothing
        End Sub

        Public Function Main(ByVal args() As String) As Integer
            Dim options As New ServerOptions
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i)
                    Case "--sql-port" : i += 1 : options.SqlPort = CInt(args(i))
                    Case "--http-port" : i += 1 : options.HttpPort = CInt(args(i))
                    Case "--store" : i += 1 : options.StorePath = args(i)
                    Case "--outbox" : i += 1 : options.OutboxPath = args(i)
                    Case "--latest-version" : i += 1 : options.LatestVersion = args(i)
                    Case "--keep" : options.Keep = True
                    Case Else
                        Console.Error.WriteLine("unknown argument: " & args(i))
                        Return 2
                End Select
                i += 1
            End While
            Start(options)
            Console.WriteLine("SQL Server stand-in on 127.0.0.1," & options.SqlPort & " (database " & options.DatabaseName & ", store " & options.StorePath & ")")
            Console.WriteLine("Project Server and vendor service stand-ins on http://127.0.0.1:" & options.HttpPort & "/ (outbox " & options.OutboxPath & ")")
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
            Return 0
        End Function

    End Module

End Namespace
