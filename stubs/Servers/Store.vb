' The stand-ins' one data store: a SQLite file made from schema.sql, shared by the SQL Server,
' Project Server and vendor service stand-ins.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace StandIn

    Public Module Store

        Private storeFile As String
        Public DatabaseName As String = "ProjectServer"

        Public Sub Configure(ByVal file As String, ByVal database As String)
            storeFile = file
            DatabaseName = database
        End Sub

        ''' <summary>Makes the store anew from schema.sql (beside the program), with {USER} as this login.
        ''' The tables are dropped and made again in the same file, so open connections see the new data.</summary>
        Public Sub Reset()
            Dim schema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql"))
            schema = schema.Replace("{USER}", Environment.UserName)
            Dim drop As String = ""
            For Each row As DataRow In Table("SELECT name FROM sqlite_master WHERE type = 'table'").Rows
                drop &= "DROP TABLE [" & CStr(row(0)) & "];"
            Next
            Execute(drop & schema)
        End Sub

        ''' <summary>A new open connection to the store; the caller disposes it.</summary>
        Public Function Open() As SqliteConnection
            Dim cn As New SqliteConnection("Data Source=" & storeFile & ";Version=3;Pooling=False;Journal Mode=WAL")
            cn.Open()
            Using cmd As New SqliteCommand("PRAGMA busy_timeout=5000;", cn)
                cmd.ExecuteNonQuery()
            End Using
            Return cn
        End Function

        ''' <summary>Runs one statement with @-named parameters and returns the first value.</summary>
        Public Function Scalar(ByVal sql As String, ParamArray nameValues() As Object) As Object
            Using cn As SqliteConnection = Open()
                Using cmd As SqliteCommand = Command(cn, sql, nameValues)
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function

        ''' <summary>Runs one statement with @-named parameters and returns its rows.</summary>
        Public Function Table(ByVal sql As String, ParamArray nameValues() As Object) As DataTable
            Using cn As SqliteConnection = Open()
                Using cmd As SqliteCommand = Command(cn, sql, nameValues)
                    Dim dt As New DataTable
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        dt.Load(reader)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        Public Function Execute(ByVal sql As String, ParamArray nameValues() As Object) As Integer
            Using cn As SqliteConnection = Open()
                Using cmd As SqliteCommand = Command(cn, sql, nameValues)
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

        Private Function Command(ByVal cn As SqliteConnection, ByVal sql As String, ByVal nameValues() As Object) As SqliteCommand
            Dim cmd As New SqliteCommand(sql, cn)
            For i As Integer = 0 To nameValues.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
            Return cmd
        End Function

    End Module

End Namespace
