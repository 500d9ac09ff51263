''' <summary>The ShowSettings job: options and address lists are edited, kept and used.</summary>
Friend Class SettingsTests

    <Test()>
    Shared Sub ShowSettingsKeepsOptionsAndAddressListForTheNextReply()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Dim reminder = Ui.WhenShown(Of PrideTorLicenseForm)(Function(l) Ui.Click(l, "Close"))
        Ui.WhenShown(Of frmOption)(Function(f)
                                       Ui.WhenShown(Of frmAddressList)(Function(a)
                                                                           a.Controls.Find("txtAddresses", True)(0).Text = "team@example.com"
                                                                           Ui.Click(a, "cmdApply")
                                                                           Return Ui.Click(a, "cmdOK")
                                                                       End Function)
                                       Ui.Click(f, "cmdBlackAddressList")
                                       CType(f.Controls.Find("optEditDlg", True)(0), RadioButton).Checked = False
                                       Return Ui.Click(f, "cmdOK")
                                   End Function)
        addin.MyButtonClick(New Ui.RibbonControl("ShowSettings"))
        reminder.Dispose()
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)

        host = StartTests.StartHost(addin)
        Try
            IsTrue(ThisApp.Settings.BlackList.AddressExists("team@example.com"), "address list read back")
            IsTrue(Not ThisApp.Settings.DisplayAddressList, "option read back")
            host.ActiveExplorer.SelectItems(ReplyTests.Mail(host, "Project meeting on Monday"))
            Ui.WhenShown(Of frmReplySimple)(Function(f) Ui.Click(f, "cmdReplyAll"))
            Dim cancel As Boolean
            addin.MsoButtonClick(New Ui.RibbonControl("ReplyAll"), cancel)
            IsTrue(Ui.WaitFor(Function() host.ActiveInspector IsNot Nothing), "reply shown")
            IsTrue(Not ReplyTests.RecipientList(host.ActiveInspector.CurrentItem).Contains("team@example.com"), "blacklisted address left out")
        Finally
            ThisApp.Settings.BlackList.Clear()
            ThisApp.Settings.SaveBlackList()
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub DialogConfigurationIsTestedKeptAndShownOnTheNextReply()
        Const message As String = "Really reply to everybody?"
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Dim reminder = Ui.WhenShown(Of PrideTorLicenseForm)(Function(l) Ui.Click(l, "Close"))
        Dim tested As String = Nothing
        Ui.WhenShown(Of frmOption)(Function(f)
                                       CType(f.Controls.Find("optSimpleDlg", True)(0), RadioButton).Checked = True
                                       Ui.WhenShown(Of frmDlgConfig)(Function(d)
                                                                         d.Controls.Find("txtMsg", True)(0).Text = message
                                                                         Ui.WhenShown(Of frmReplySimple)(Function(t)
                                                                                                             tested = t.Controls.Find("lblMsg", True)(0).Text
                                                                                                             t.Close()
                                                                                                             Return True
                                                                                                         End Function)
                                                                         Ui.Click(d, "cmdTest")
                                                                         Return Ui.Click(d, "cmdOK")
                                                                     End Function)
                                       Ui.Click(f, "cmdCustomize")
                                       Return Ui.Click(f, "cmdOK")
                                   End Function)
        addin.MyButtonClick(New Ui.RibbonControl("ShowSettings"))
        reminder.Dispose()
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        AreEqual(message, tested, "test button shows the configured dialog")

        host = StartTests.StartHost(addin)
        Try
            AreEqual(message, ThisApp.Settings.ReplyDlgSimple.PromptMessage, "message read back")
            host.ActiveExplorer.SelectItems(ReplyTests.Mail(host, "Project meeting on Monday"))
            Dim shown As String = Nothing
            Ui.WhenShown(Of frmReplySimple)(Function(f)
                                                shown = f.Controls.Find("lblMsg", True)(0).Text
                                                Return Ui.Click(f, "cmdCancel")
                                            End Function)
            Dim cancel As Boolean
            addin.MsoButtonClick(New Ui.RibbonControl("ReplyAll"), cancel)
            AreEqual(message, shown, "next reply to all")
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

End Class
