''' <summary>The ShowSettings job: options and address lists are edited, kept and used.</summary>
Friend Class SettingsTests

    <Test()>
    Shared Sub ShowSettingsKeepsOptionsAndAddressListForTheNextReply()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        ' A licence reminder may come up when the settings open. This timer clicks it away and is
        ' disposed after the click.
        Dim reminder = Ui.WhenShown(Of PrideTorLicenseForm)(Function(l) Ui.Click(l, "Close"))
        Ui.WhenShown(Of frmOption)(Function(f)
                                       ' The address-list handler must be registered before
                                       ' cmdBlackAddressList is clicked. That dialog is modal, and
                                       ' the click does not return until it closes.
                                       Ui.WhenShown(Of frmAddressList)(Function(a)
                                                                           a.Controls.Find("txtAddresses", True)(0).Text = "team@example.com"
                                                                           Ui.Click(a, "cmdApply")
                                                                           Return Ui.Click(a, "cmdOK")
                                                                       End Function)
                                       Ui.Click(f, "cmdBlackAddressList")
                                       ' Clearing optEditDlg turns off the address-list dialog,
                                       ' which is checked below as DisplayAddressList read back as
                                       ' False.
                                       CType(f.Controls.Find("optEditDlg", True)(0), RadioButton).Checked = False
                                       Return Ui.Click(f, "cmdOK")
                                   End Function)
        addin.MyButtonClick(New Ui.RibbonControl("ShowSettings"))
        reminder.Dispose()
        ' The add-in is shut down and started again so that the checks below see values read from
        ' storage, not the ones held in memory.
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)

        host = StartTests.StartHost(addin)
        Try
            IsTrue(ThisApp.Settings.BlackList.AddressExists("team@example.com"), "address list read back")
            IsTrue(Not ThisApp.Settings.DisplayAddressList, "option read back")
            host.ActiveExplorer.SelectItems(ReplyTests.Mail(host, "Project meeting on Monday"))
            ' With the address list off, the simple dialog appears, and cmdReplyAll lets the reply
            ' go ahead.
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
                                       ' Choosing the simple dialog before customising makes
                                       ' cmdCustomize configure that dialog and makes the next
                                       ' reply show it.
                                       CType(f.Controls.Find("optSimpleDlg", True)(0), RadioButton).Checked = True
                                       Ui.WhenShown(Of frmDlgConfig)(Function(d)
                                                                         d.Controls.Find("txtMsg", True)(0).Text = message
                                                                         ' The test button shows a preview of the simple
                                                                         ' dialog. The handler reads its message and closes
                                                                         ' it, which returns control to cmdTest.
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
        ' tested was set inside the nested handlers while the options dialog was open, so it is
        ' only checked once that dialog has closed.
        AreEqual(message, tested, "test button shows the configured dialog")

        host = StartTests.StartHost(addin)
        Try
            AreEqual(message, ThisApp.Settings.ReplyDlgSimple.PromptMessage, "message read back")
            host.ActiveExplorer.SelectItems(ReplyTests.Mail(host, "Project meeting on Monday"))
            Dim shown As String = Nothing
            Ui.WhenShown(Of frmReplySimple)(Function(f)
                                                shown = f.Controls.Find("lblMsg", True)(0).Text
                                                ' Cancel ends the test without creating a reply.
                                                Return Ui.Click(f, "cmdCancel")
                                            End Function)
            Dim cancel As Boolean
            addin.MsoButtonClick(New Ui.RibbonControl("ReplyAll"), cancel)
            AreEqual(message, shown, "next reply to all")
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    ''' <summary>Reads the given settings file into new settings; the file in place is restored.</summary>
    Private Shared Function ReadFile(ByVal content As String, Optional ByVal writeBack As Boolean = False) As Settings
        ' The settings file sits in the common application data folder. Its current content is
        ' saved so that Finally can put it back, or delete the file if there was none, even when
        ' reading throws.
        Dim file = PrideTor.Folder.GetFolderCommonAppData() & "settings.xml"
        Dim saved = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Try
            IO.File.WriteAllText(file, content)
            Dim sett As New Settings()
            sett.Read()
            ' With writeBack, the settings are written out and read into a fresh instance, which
            ' checks that what Write produces reads back the same.
            If writeBack Then
                sett.Write()
                sett = New Settings()
                sett.Read()
            End If
            Return sett
        Finally
            If saved Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, saved)
        End Try
    End Function

    <Test()>
    Shared Sub SettingsVersion1AreReadAndWrittenBackAsVersion2()
        Dim addin As Connect = Nothing
        StartTests.StartHost(addin)
        Dim v1 = "<?xml version=""1.0""?><Settings version=""1""><DisplayAddressList>0</DisplayAddressList><PromptTitle>Reply</PromptTitle>" &
                 "<PromptMessage>First line" & vbLf & "second line</PromptMessage><MaxRecipients>7</MaxRecipients></Settings>"
        Dim sett = ReadFile(v1)
        AreEqual("First line" & vbCrLf & "second line", sett.ReplyDlgSimple.PromptMessage, "line break of the simple dialog's message")
        AreEqual(sett.ReplyDlgSimple.PromptMessage, sett.ReplyDlgAdrList.PromptMessage, "one message for both dialogs")
        ' The loop checks the settings read once and those written back and read again. The loop
        ' variable reuses sett.
        For Each sett In {sett, ReadFile(v1, True)}
            IsTrue(Not sett.DisplayAddressList, "DisplayAddressList")
            AreEqual(7, sett.MaxRecipients, "MaxRecipients")
            AreEqual("Reply", sett.ReplyDlgAdrList.PromptTitle, "title")
        Next
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
    End Sub

    <Test()>
    Shared Sub SettingsOfAnUnknownVersionOrBrokenFileKeepTheDefaults()
        Dim addin As Connect = Nothing
        StartTests.StartHost(addin)
        Dim defaults As New Settings()
        ' One file has an unknown version number and the other breaks off mid-element. In both,
        ' the MaxRecipients value of 7 must be ignored and the defaults kept.
        For Each content In {"<Settings version=""9""><MaxRecipients>7</MaxRecipients></Settings>", "<Settings version=""2""><MaxRecipients>7"}
            Dim sett = ReadFile(content)
            AreEqual(defaults.MaxRecipients, sett.MaxRecipients, "MaxRecipients from " & content)
            AreEqual(defaults.DisplayAddressList, sett.DisplayAddressList, "DisplayAddressList from " & content)
        Next
        addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
    End Sub

End Class
