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

End Class
