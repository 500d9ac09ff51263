' StartHost brings the add-in up the way the host does. It creates the host from the sample
' mailbox, displays one explorer, creates the add-in through its COM ProgID, and then calls
' OnConnection and OnStartupComplete in that order. Every test that uses it pairs it with
' OnDisconnection. The test here checks what the first start stores and what the ribbon offers,
' then starts again to check that the stored version is read back.
Imports Microsoft.Office.Interop

''' <summary>The start job: the host loads the add-in through its connect class.</summary>
Friend Class StartTests

    ''' <summary>
    ''' The sample mailbox is expected next to the test binaries.
    ''' </summary>
    Friend Shared ReadOnly MailboxPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-mailbox.txt")

    ''' <summary>Starts the add-in in a host stand-in with the sample mailbox and one explorer.</summary>
    Friend Shared Function StartHost(ByRef addin As Connect) As Outlook.Application
        Dim host As New Outlook.Application(MailboxPath)
        host.Explorers.Add().Display()
        ' The add-in is created by its ProgID so that it is loaded through COM registration as a
        ' host would load it.
        addin = CType(CreateObject("ReplyAll.Connect"), Connect)
        addin.OnConnection(host, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        Return host
    End Function

    <Test()>
    Shared Sub StartShowsButtonsAndSecondStartReadsBack()
        Dim addin As Connect = Nothing
        StartHost(addin)
        Dim version = PrideTor.Registry.CurrentUser.AppRoot.GetValueString("Version")
        AreEqual(PrideTor.App.GetVersion(True, True), version, "version kept by the first start")
        IsTrue(ThisApp.Settings IsNot Nothing, "settings created")
        ' The ribbon XML for the explorer quotes ids in single quotes, which is what the Contains
        ' checks below rely on.
        Dim xml = addin.GetCustomUI("Microsoft.Outlook.Explorer")
        For Each id In {"ShowSettings", "About", "License", "Support", "Help"}
            IsTrue(xml.Contains("id='" & id & "'"), id & " button in the ribbon")
        Next
        IsTrue(xml.Contains("idMso='ReplyAll'"), "ReplyAll command")
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)

        StartHost(addin)
        ' PreviousVersion on the second start must equal the version the first start stored.
        AreEqual(version, PrideTorOutlook.Application.PreviousVersion, "second start reads the stored version")
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
    End Sub

End Class
