' Stand-in for the mail client's add-in interface assembly Extensibility: only the members ReplyAll uses.
' Plain .NET code, no COM. A host may implement IDTExtensibility2 on an add-in class and call it directly.

Namespace Extensibility

    ''' <summary>How the host loaded the add-in (passed to OnConnection).</summary>
    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
        ext_cm_External = 2
        ext_cm_CommandLine = 3
    End Enum

    ''' <summary>Why the host unloads the add-in (passed to OnDisconnection).</summary>
    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
    End Enum

    ''' <summary>The add-in's connection interface, called by the host.</summary>
    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        Sub OnAddInsUpdate(ByRef custom As System.Array)
        Sub OnStartupComplete(ByRef custom As System.Array)
        Sub OnBeginShutdown(ByRef custom As System.Array)
    End Interface

End Namespace
