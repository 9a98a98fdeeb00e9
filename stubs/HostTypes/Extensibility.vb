' Stands in for Extensibility (the COM add-in interface of the Office hosts): the interface a
' host calls on every add-in it loads, and the modes it passes.
Namespace Extensibility

    ''' <summary>How the host came to connect the add-in.</summary>
    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
        ext_cm_External = 2
        ext_cm_CommandLine = 3
    End Enum

    ''' <summary>Why the host disconnects the add-in.</summary>
    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
    End Enum

    ''' <summary>
    ''' Called by the host on each add-in: OnConnection, then OnStartupComplete when the host has
    ''' started; OnBeginShutdown, then OnDisconnection when it closes.
    ''' </summary>
    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        Sub OnAddInsUpdate(ByRef custom As System.Array)
        Sub OnStartupComplete(ByRef custom As System.Array)
        Sub OnBeginShutdown(ByRef custom As System.Array)
    End Interface

End Namespace
