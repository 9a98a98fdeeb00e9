' Connects to the host as an IDTExtensibility2 add-in and keeps the host's application object.
' OnConnection stores that object, and OnStartupComplete then casts it to the Microsoft Project
' Application. It puts the result into a new Msp kept on the shared GlobalData, and sets up the
' command bar. OnDisconnection later resets the command bar through that same shared instance.
' OnConnection must therefore run before OnStartupComplete.
Imports System
Imports System.Runtime.InteropServices
Imports Extensibility
<GuidAttribute("393FC853-D7CC-44E1-AC9D-F1B61BE5627E"), ProgId("ProjectDoctor2003.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' Holds the untyped host object given to OnConnection until OnStartupComplete casts it.
    ''' </summary>
    Private applicationObject As Object
    Private addInInstance As Object

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        '#########################################################################
        ' when the project loaded ........
        '#########################################################################
        Try
            GlobalData.objmsp = New Msp
            ' A host object that isn't a Project Application throws here, and the catch shows the
            ' message.
            GlobalData.objmsp.CurrProject = CType(applicationObject, Microsoft.Office.Interop.MSProject.Application)
            GlobalData.objmsp.SetCommandBar()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        '#########################################################################
        ' when the project close ........
        '#########################################################################
        Try
            ' If startup never assigned objmsp, this throws, and the empty catch swallows it and
            ' every other error so disconnection continues silently.
            GlobalData.objmsp.ResetCommandBar()

        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Try
            applicationObject = application

            addInInstance = addInInst

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
