''' <summary>The About, License, Support and Help jobs, each from its button.</summary>
Friend Class ButtonTests

    <Test()>
    Shared Sub AboutShowsNameVersionAndHomepage()
        ' StartHost fills addin through its argument, so it starts as Nothing and is usable only
        ' after that call.
        Dim addin As Connect = Nothing
        StartTests.StartHost(addin)
        Try
            Dim text As String = Nothing
            ' The handler is registered before the click because the button shows the form and
            ' MyButtonClick returns only after the handler clicks OK; the text is read first,
            ' while the form is still open.
            Ui.WhenShown(Of PrideTorAboutForm)(Function(f)
                                                   text = f.Info.Text
                                                   Return Ui.Click(f, "OK")
                                               End Function)
            addin.MyButtonClick(New Ui.RibbonControl("About"))
            IsTrue(text.Contains(ThisApp.DisplayName) AndAlso text.Contains(ThisApp.Homepage), "name and homepage: " & text)
            IsTrue(text.Contains(GetType(ThisApp).Assembly.GetName.Version.ToString), "version: " & text)
        Finally
            ' Disconnecting in Finally shuts the host down even when an assertion fails, so later
            ' tests start from a fresh host.
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub SupportShowsARequestMailToTheSupportAddress()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Try
            addin.MyButtonClick(New Ui.RibbonControl("Support"))
            ' The Support button opens a new mail in an inspector rather than a form, so the test
            ' reads the item shown there.
            IsTrue(host.ActiveInspector IsNot Nothing, "support mail shown")
            Dim mail = host.ActiveInspector.CurrentItem
            AreEqual(ThisApp.SupportAddress, mail.To, "to")
            IsTrue(mail.Body.Contains(ThisApp.DisplayName & " Version: "), "system info: " & mail.Body)
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub LicenseShowsTheTrialStateAndItsRequestMail()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Try
            Dim text As String = Nothing
            ' Clicking Request both closes the license form and opens the request mail that the
            ' lines after the click check.
            Ui.WhenShown(Of PrideTorLicenseForm)(Function(f)
                                                     text = f.Info.Text
                                                     Return Ui.Click(f, "Request")
                                                 End Function)
            addin.MyButtonClick(New Ui.RibbonControl("License"))
            ' The expected text is built from the same DaysRemaining value, so the check holds on
            ' any day of the trial.
            AreEqual("Trial version: " & PrideTorLicense.License.DaysRemaining & " days remaining.", text, "state")
            IsTrue(host.ActiveInspector IsNot Nothing, "request mail shown")
            AreEqual(ThisApp.SupportAddress, host.ActiveInspector.CurrentItem.To, "to")
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub HelpWithoutTheDocumentationShowsTheError()
        Dim addin As Connect = Nothing
        StartTests.StartHost(addin)
        Try
            ' The test depends on the PDF being absent from the common application data folder,
            ' which is the case it covers.
            IsTrue(Not IO.File.Exists(PrideTor.Folder.GetFolderCommonAppData() & "ReplyAll Dokumentation.pdf"), "documentation not installed")
            Dim shown As Boolean
            ' The handler takes any form and closes it, but it records success only when that
            ' form's type name is MessageBoxForm.
            Ui.WhenShown(Of Form)(Function(f)
                                      shown = f.GetType().Name = "MessageBoxForm"
                                      f.Close()
                                      Return True
                                  End Function)
            addin.MyButtonClick(New Ui.RibbonControl("Help"))
            IsTrue(shown, "error message shown")
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

End Class
