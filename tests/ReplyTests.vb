' These tests run the ReplyAll command through the add-in's ribbon callbacks in a host started
' with the sample mailbox, and check the dialogs the add-in shows and the recipients the reply
' keeps. Every dialog is modal, so each test registers a Ui.WhenShown handler before the click;
' the handler then reads or clicks the form from inside its modal loop. Options in
' ThisApp.Settings carry over between tests, so each test sets the options it relies on and writes
' them first, and some reset them in Finally. Mail picks a sample message by subject, and
' RecipientList turns a reply's recipients into one comparable string.
Imports Microsoft.Office.Interop
Imports C1.Win.C1FlexGrid.Classic

''' <summary>The ReplyAll job: the dialog before a reply to all and the recipients it leaves.</summary>
Friend Class ReplyTests

    ''' <summary>
    ''' Mail searches the inbox item by item and returns the first message with exactly this
    ''' subject, or Nothing if none matches. Subject is read late-bound.
    ''' </summary>
    Friend Shared Function Mail(ByVal host As Outlook.Application, ByVal subject As String) As Outlook.MailItem
        For Each item In host.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items
            If item.Subject = subject Then Return item
        Next
        Return Nothing
    End Function

    <Test()>
    Shared Sub ReplyAllKeepsOnlyTheCheckedRecipients()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        ' The timer is kept outside Try so that Finally can dispose it; otherwise it would keep
        ' polling for error boxes during later tests.
        Dim errorBox As Timer = Nothing
        Try
            ThisApp.Settings.DisplayAddressList = True
            ThisApp.Settings.GroupAddresses = True
            ' The blacklist is emptied and saved so that no address hidden by an earlier test
            ' drops out of the expected recipients.
            ThisApp.Settings.BlackList.Clear()
            ThisApp.Settings.SaveBlackList()
            ThisApp.Settings.Write()
            host.ActiveExplorer.SelectItems(Mail(host, "Project meeting on Monday"))
            Dim shown, failed As Boolean
            ' The handler watches the last visible form of any type. It returns False for anything
            ' other than a message box, so polling goes on until an error box appears. Then it
            ' records the failure and closes the box.
            errorBox = Ui.WhenShown(Of Form)(Function(m)
                                                 If m.GetType().Name <> "MessageBoxForm" Then Return False
                                                 failed = True
                                                 m.Close()
                                                 Return True
                                             End Function)
            Ui.WhenShown(Of frmReplyAdrList)(Function(f)
                                                 Dim fg = CType(f.Controls.Find("fg", True)(0), C1FlexGridClassic)
                                                 ' A grid with only fixed rows has no recipients
                                                 ' loaded yet. Activate raises Activated as a focus
                                                 ' change would and returns False, so the handler
                                                 ' runs again 50 ms later.
                                                 If fg.Rows <= fg.FixedRows Then Return Ui.Activate(f)
                                                 Dim r = fg.FindRow("Jan Koch", 0, 3, False)
                                                 ' Clearing the check box in column 2 of the row that
                                                 ' holds "Jan Koch" leaves that recipient out of the
                                                 ' reply.
                                                 fg.Cell(CellPropertySettings.flexcpChecked, r, 2) = CellCheckedSettings.flexUnchecked
                                                 shown = Ui.Click(f, "cmdReplySelection")
                                                 ' If an error box appeared, the dialog is closed as
                                                 ' well so that the modal loop ends and the test
                                                 ' fails instead of waiting.
                                                 If failed Then f.Close()
                                                 Return True
                                             End Function)
            Dim cancel As Boolean
            addin.MsoButtonClick(New Ui.RibbonControl("ReplyAll"), cancel)
            IsTrue(shown AndAlso Not failed, "address-list dialog confirmed")
            ' The add-in sets cancel to True when it stops the built-in reply and builds the reply
            ' itself.
            IsTrue(cancel, "the add-in makes the reply itself")
            IsTrue(Ui.WaitFor(Function() host.ActiveInspector IsNot Nothing), "reply shown")
            Dim reply = host.ActiveInspector.CurrentItem
            ' Jan Koch, unchecked above, must be missing, and the remaining three must appear in
            ' this order.
            AreEqual("Tom Brown <tom.brown@partner.example.org>; Lisa Meyer <lisa.meyer@example.com>; Team <team@example.com>", RecipientList(reply), "recipients left")
        Finally
            errorBox?.Dispose()
            ' GroupAddresses is turned off again and written so that later tests see the ungrouped
            ' list.
            ThisApp.Settings.GroupAddresses = False
            ThisApp.Settings.Write()
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub ReplyAllWarnsAHiddenRecipientAndCancelStopsTheReply()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Try
            ' With the address list off, the simple dialog is shown. The address added to the Bcc
            ' list is the one the test expects the dialog to warn about for the newsletter.
            ThisApp.Settings.DisplayAddressList = False
            ThisApp.Settings.PromptForBCC = True
            ThisApp.Settings.BccList.Append("anna.weber@example.com")
            ThisApp.Settings.SaveBccList()
            ThisApp.Settings.Write()
            host.ActiveExplorer.SelectItems(Mail(host, "Newsletter December"))
            Dim bccShown As Boolean
            Ui.WhenShown(Of frmReplySimple)(Function(f)
                                                ' The warning is taken as shown when the first panel
                                                ' of SplitContainer1 is not collapsed.
                                                bccShown = Not CType(f.Controls.Find("SplitContainer1", True)(0), SplitContainer).Panel1Collapsed
                                                Return Ui.Click(f, "cmdCancel")
                                            End Function)
            Dim cancel As Boolean
            addin.MsoButtonClick(New Ui.RibbonControl("ReplyAll"), cancel)
            IsTrue(bccShown, "Bcc warning shown")
            IsTrue(cancel, "Cancel stops the built-in reply")
            ' Only 500 ms are waited here because the assertion expects no reply window at all.
            IsTrue(Not Ui.WaitFor(Function() host.ActiveInspector IsNot Nothing, 500), "no reply made")
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub TwoRepliesInARowInTheHostEachTakeTheSelectedMail()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        ' This test goes through the host's own main window and ribbon button instead of calling
        ' the add-in's callback directly. Each reply must use the mail selected at that moment.
        Dim window As New Global.Host.MainWindow(host.ActiveExplorer, addin)
        Dim dialog As Timer = Nothing
        Try
            ThisApp.Settings.DisplayAddressList = True
            ThisApp.Settings.PromptForBCC = True
            ThisApp.Settings.BccList.Append("anna.weber@example.com")
            ThisApp.Settings.Write()
            window.Show()
            For Each subject In {"Project meeting on Monday", "Newsletter December"}
                window.Mails.Items.Cast(Of ListViewItem).First(Function(i) i.Text = subject).Selected = True
                ' The timer is replaced on each pass. Each handler stops itself once it clicks,
                ' and Finally stops only the last one.
                dialog = Ui.WhenShown(Of frmReplyAdrList)(Function(f)
                                                               ' One row or fewer means only the header row exists,
                                                               ' so the list is activated again and checked on the
                                                               ' next tick.
                                                               If CType(f.Controls.Find("fg", True)(0), C1FlexGridClassic).Rows <= 1 Then Return Ui.Activate(f)
                                                               Return Ui.Click(f, "cmdReplySelection")
                                                           End Function)
                window.Ribbon.Items("ReplyAll").PerformClick()
                IsTrue(Ui.WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of Global.Host.InspectorWindow).Any(Function(w) w.Text = "RE: " & subject)), "reply window for " & subject)
            Next
            Dim reply = System.Windows.Forms.Application.OpenForms.OfType(Of Global.Host.InspectorWindow).First(Function(w) w.Text = "RE: Newsletter December")
            ' The newsletter's reply must address its own recipients, not those of the first mail.
            IsTrue(reply.Content.Text.Contains("To: News; Customers"), reply.Content.Text)
        Finally
            dialog?.Stop()
            ' ToArray copies the open windows first, because closing a form changes OpenForms
            ' while it is being walked.
            For Each w In System.Windows.Forms.Application.OpenForms.OfType(Of Global.Host.InspectorWindow).ToArray()
                w.Close()
            Next
            window.Close()
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub AddressListDialogShownAgainShowsTheRecipientsAndTheBccWarning()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Try
            ThisApp.Settings.DisplayAddressList = True
            ThisApp.Settings.PromptForBCC = True
            ThisApp.Settings.BccList.Append("anna.weber@example.com")
            ThisApp.Settings.SaveBccList()
            ThisApp.Settings.Write()
            ' One dialog instance is shown for both mails to check that a second display refills
            ' the grid and the warning.
            Dim dlg As New frmReplyAdrList
            For Each subject In {"Project meeting on Monday", "Newsletter December"}
                host.ActiveExplorer.SelectItems(Mail(host, subject))
                Dim rows, tries As Integer
                Dim bcc As Boolean
                Ui.WhenShown(Of frmReplyAdrList)(Function(f)
                                                     Dim fg = CType(f.Controls.Find("fg", True)(0), C1FlexGridClassic)
                                                     tries += 1
                                                     ' tries caps the retries at 20 ticks, about one
                                                     ' second. After that the rows are recorded anyway,
                                                     ' so an empty grid fails the assertion instead of
                                                     ' keeping the dialog open.
                                                     If fg.Rows <= fg.FixedRows AndAlso tries < 20 Then Return Ui.Activate(f)
                                                     rows = fg.Rows - fg.FixedRows
                                                     bcc = Not CType(f.Controls.Find("SplitContainer1", True)(0), SplitContainer).Panel1Collapsed
                                                     Return Ui.Click(f, "cmdCancel")
                                                 End Function)
                Dim cancel As Boolean
                ' Each display gets a new ReplyHandler, which reads the mail selected just above.
                dlg.Display(New ReplyHandler(), cancel)
                IsTrue(rows > 0, "recipients shown for " & subject)
                AreEqual(subject = "Newsletter December", bcc, "Bcc warning for " & subject)
            Next
        Finally
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    <Test()>
    Shared Sub AddressListMatchesEntriesAndDomainPatterns()
        Dim app As New Application()
        Dim list As New AddressList(AddressListEnum.Blacklist)
        ' ValidateAddress trims the spaces. An entry with a local part counts as a plain entry,
        ' while "@Example.COM" and "%@news.example.net" count as patterns, which gives the counts
        ' 1 and 2 below.
        list.Append(app.ValidateAddress(" tom.brown@partner.example.org "))
        list.Append(app.ValidateAddress("@Example.COM"))
        list.Append(app.ValidateAddress("%@news.example.net"))
        AreEqual(1, list.Count, "plain entries")
        AreEqual(2, list.CountSubstring, "patterns")
        IsTrue(list.AddressExists("tom.brown@partner.example.org"), "whole entry")
        IsTrue(Not list.AddressExists("jan.koch@partner.example.org"), "other address of the same domain")
        IsTrue(list.AddressExists("Lisa.Meyer@EXAMPLE.com"), "domain pattern, any case")
        ' A domain pattern matches only that exact domain, so "sub.example.com" falls outside
        ' "@example.com".
        IsTrue(Not list.AddressExists("lisa@sub.example.com"), "subdomain is another domain")
        IsTrue(list.AddressExists("info@news.example.net"), "% stored as *")
        IsTrue(Not list.AddressExists("  "), "empty")
        AreEqual("", app.ValidateAddress(Nothing), "Nothing")
        ' Removing position 1 from a list with one plain entry empties it, so the test expects
        ' positions to count from 1 and patterns to be held apart from plain entries.
        list.Remove(1)
        AreEqual(0, list.Count, "plain entry removed by its position")
        AreEqual(2, list.CountSubstring, "patterns kept")
    End Sub

    <Test()>
    Shared Sub RecipientsFallIntoInternalExternalAndNeverReply()
        Dim addin As Connect = Nothing
        Dim host = StartTests.StartHost(addin)
        Try
            ThisApp.Settings.BlackList.Clear()
            ' The blacklisted address is left out of both counts.
            ThisApp.Settings.BlackList.Append("jan.koch@partner.example.org")
            ThisApp.Settings.SaveBlackList()
            host.ActiveExplorer.SelectItems(Mail(host, "Project meeting on Monday"))
            Dim handler As New ReplyHandler()
            AreEqual(1, handler.Recipients.CountExternalRecipients, "external: the sender; the never-reply address left out")
            AreEqual(3, handler.Recipients.CountInternalRecipients, "internal: the addresses of the user's own domain, the user included")
        Finally
            ' The blacklist is cleared and saved so that later tests do not lose this address from
            ' their recipients.
            ThisApp.Settings.BlackList.Clear()
            ThisApp.Settings.SaveBlackList()
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' RecipientList reads the recipients late-bound and writes each as "Name &lt;Address&gt;",
    ''' joined by "; " in the item's recipient order.
    ''' </summary>
    Friend Shared Function RecipientList(ByVal item As Object) As String
        Dim l As New List(Of String)
        For Each r In item.Recipients
            l.Add(r.Name & " <" & r.Address & ">")
        Next
        Return String.Join("; ", l)
    End Function

End Class
