''' <summary>The licence rules the buttons rest on: the trial days and the expired trial.</summary>
Friend Class LicenseTests

    <Test()>
    Shared Sub FreshTrialRunsWithItsDaysLeft()
        ' StartHost fills this variable through its ByRef parameter.
        Dim addin As Connect = Nothing
        StartTests.StartHost(addin)
        Try
            ' The first-run date is the start of the trial that the day count below is measured
            ' from.
            Dim started = PrideTorLicense.License.AppFirstInstalled.AppFirstRun
            IsTrue(PrideTorLicense.License.IsDemo, "trial")
            IsTrue(Not PrideTorLicense.License.IsDemoExpiredOrLocked(True), "not expired")
            ' Days left are 30 minus the whole days since the first run. For example, a first run
            ' three days ago gives 30 - 3 = 27.
            AreEqual(30 - CInt((Today - CDate(started).Date).TotalDays), PrideTorLicense.License.DaysRemaining, "days left")
            IsTrue(PrideTor.Registry.CurrentUser.AppSettings.GetValueString("VersionInfo").StartsWith("#pridetor"), "trial start stored")
        Finally
            ' The add-in is shut down in Finally so that the next test starts a fresh host even if
            ' an assertion failed.
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub ExpiredTrialRefusesReplyDialogAndSettings()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        ' The real first-run date is saved before it is moved back, and it is restored in Finally.
        Dim started = PrideTorLicense.License.AppFirstInstalled.AppFirstRun
        Try
            ' Thirty-one days back is one day past the 30-day trial.
            PrideTorLicense.License.AppFirstInstalled.AppFirstRun = Today.AddDays(-31)
            IsTrue(PrideTorLicense.License.IsDemoExpiredOrLocked(True), "expired after 30 days")
            host.ActiveExplorer.SelectItems(ReplyTests.Mail(host, "Project meeting on Monday"))
            Dim cancel As Boolean = True
            ' cancel starts as True, so the assertion below proves the add-in cleared it and left
            ' the built-in reply to run.
            addin.MsoButtonClick(New Ui.RibbonControl("ReplyAll"), cancel)
            IsTrue(Not cancel, "the built-in reply goes ahead without the prompt")
            Dim notice As String = Nothing
            ' The handler is registered before the click because the licence form is modal. The
            ' timer then acts from inside its modal loop, reads the notice and closes the form.
            Ui.WhenShown(Of PrideTorLicenseForm)(Function(f)
                                                     notice = f.Info.Text
                                                     Return Ui.Click(f, "Close")
                                                 End Function)
            Dim optionsShown As Boolean
            ' The returned timer is kept so it can be disposed after the click. Because the
            ' options form is expected never to show, it would otherwise keep polling into later
            ' tests.
            Dim options = Ui.WhenShown(Of frmOption)(Function(f)
                                                         optionsShown = True
                                                         Return Ui.Click(f, "cmdCancel")
                                                     End Function)
            addin.MyButtonClick(New Ui.RibbonControl("ShowSettings"))
            options.Dispose()
            AreEqual("The trial has expired.", notice, "expiry notice")
            IsTrue(Not optionsShown, "no settings")
        Finally
            PrideTorLicense.License.AppFirstInstalled.AppFirstRun = started
            ' The licence check is evaluated again with the restored date. Its result is
            ' discarded, and ToString only lets the call stand as a statement.
            PrideTorLicense.License.IsDemoExpiredOrLocked(True).ToString()
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

End Class
