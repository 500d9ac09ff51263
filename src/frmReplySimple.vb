Friend Class frmReplySimple
    Implements PrideTor.IControlResource
    Implements ReplyHandler.ReplyDialog


    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False
    Private _isTest As Boolean
    Private _ReplyHandler As ReplyHandler = Nothing

    ''' <summary>
    ''' Display the form with the TestSettings
    ''' </summary>
    ''' <param name="TestSettings"></param>
    ''' <remarks></remarks>
    Friend Sub DisplayTest(ByVal TestSettings As frmDlgConfig.TestSettings)
        Try
            ' The flag makes the click handler skip the reply handler, which is not set in test
            ' mode. Finally clears it for later real displays.
            Me._isTest = True
            Me.InitControls(TestSettings.PromptBCC, TestSettings.ReplyDlg)

            Me.ShowDialog()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Me._isTest = False
        End Try
    End Sub

    Private Sub DisplayDummyForm()
        Try
            Dim dlg = New frmDummy
            dlg.ShowDialog()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Displays the ReplyAll form and either adds an action to the reply handler
    ''' or stops the processing if the user wants to cancel his mail or
    ''' the Never send a mail to this recipient.
    ''' </summary>
    ''' <param name="rh">The reply item.</param>
    ''' <param name="Cancel">Returns True if the user wants to cancel the email.</param>
    ''' <remarks></remarks>
    Friend Sub Display(ByVal rh As ReplyHandler, ByRef Cancel As Boolean) Implements ReplyHandler.ReplyDialog.Display
        Me.Display(rh, False, Cancel)
    End Sub

    ''' <summary>
    ''' Displays the ReplyAll form and either adds an action to the reply handler
    ''' or stops the processing if the user wants to cancel his mail or
    ''' the Never send a mail to this recipient.
    ''' </summary>
    ''' <param name="rh">The reply item.</param>
    ''' <param name="ReSend">If there are no hidden recipients then ReSend set to False.</param>
    ''' <param name="Cancel">Returns True if the user wants to cancel the email.</param>
    ''' <remarks>If ReSend = true, then the email will be marked as unread and 
    ''' we have to prevent recursive calls.</remarks>
    Friend Sub Display(ByVal rh As ReplyHandler _
            , ByRef ReSend As Boolean, ByRef Cancel As Boolean) Implements ReplyHandler.ReplyDialog.Display

        ' Static locals in an instance method are kept per form instance. A nested call on the
        ' same form, for example while the reply is processed again after being marked unread,
        ' cancels at once instead of opening the dialog a second time.
        Static isBusy As Boolean
        If isBusy Then
            Cancel = True
            Exit Sub
        End If

        isBusy = True
        Try
            Me._ReplyHandler = rh
            Dim dlgResult As System.Windows.Forms.DialogResult
            Dim Sett = ThisApp.Settings
            Sett.Read()

            If rh.DoPrompt Then
                ReSend = True
                Me.InitControls(rh.PromptBCC, Sett.ReplyDlgSimple)
                ' This must run after InitControls, because IsHiddenRecipient reads the collapsed
                ' state that InitControls sets.
                Me.EnableControls(False)
                If frmDummy.ShowRibbonSetting <> frmDummy.ShowRibbonEnum.Visible Then
                    frmDummy.DisplayDummyForm()
                End If

                dlgResult = Me.ShowDialog
                ' Only an OK result lets the reply proceed. The Cancel button, Escape (the form's
                ' CancelButton) and closing the window all set Cancel to True.
                Cancel = dlgResult <> System.Windows.Forms.DialogResult.OK
            Else

                ' Without a prompt, ReSend is True only when blacklisted recipients exist. The
                ' reply is never cancelled here.
                If rh.Recipients.Blacklist.Count <> 0 Then
                    ReSend = True
                    Cancel = False
                Else
                    ReSend = False
                    Cancel = False
                End If
            End If

        Finally
            ' This is reset in Finally so that an exception in the dialog does not block every
            ' later call.
            isBusy = False
        End Try
    End Sub

    Private Sub InitControls(ByVal promptBCC As Boolean, ByVal dlg As Settings.DlgSimple)
        Dim App = ThisApp.Application
        Dim i As Integer
        Dim cntOffset As Integer
        Dim minWidth As Integer
        Dim minHeight As Integer
        Dim btnList As ButtonList = dlg.Buttons
        Dim btn As ButtonList.Button = Nothing
        Dim defBtn As Button
        Dim formBtn As Button
        Dim toolTip As New ToolTip

        Me.Text = dlg.PromptTitle
        Me.lblMsg.Text = dlg.PromptMessage
        Me.lblBCC.Text = dlg.BCCMessage
        ' A visible BCC panel is what marks the user as a hidden recipient for the rest of the
        ' dialog.
        Me.SplitContainer1.Panel1Collapsed = Not promptBCC

        toolTip = New ToolTip

        App.SetButtonProps(btnList(Me.cmdReplyAll.Name), Me.cmdReplyAll, toolTip)
        App.SetButtonProps(btnList(Me.cmdReplySender.Name), Me.cmdReplySender, toolTip)
        App.SetButtonProps(btnList(Me.cmdCancel.Name), Me.cmdCancel, toolTip)

        'Get the default button
        For i = 1 To btnList.Count
            btn = btnList(i)
            formBtn = Me.GetFormButton(btn)
            ' FlowPanel1 flows right to left, so child index 0 is the rightmost button. The first
            ' button in the settings list appears on the right. Every list entry must name one of
            ' the three form buttons.
            Me.FlowPanel1.Controls.SetChildIndex(formBtn, i - 1)
        Next

        minWidth = Me.Width
        minHeight = Me.Height

        'Calculate the with of the form
        If Me.lblMsg.PreferredWidth > Me.FlowPanel1.PreferredSize.Width Then
            'The message is larger than the buttons
            If Me.lblBCC.PreferredWidth > Me.lblMsg.PreferredWidth Then
                ' The form only grows, by the widest of the message, the BCC text or the button
                ' row. For example, a message with a preferred width of 400 against its width of
                ' 271 adds 129 pixels.
                cntOffset = Me.lblBCC.PreferredWidth - Me.lblBCC.Width
            Else
                cntOffset = Me.lblMsg.PreferredWidth - Me.lblMsg.Width
            End If
        ElseIf Me.lblBCC.PreferredWidth > Me.FlowPanel1.PreferredSize.Width Then
            cntOffset = Me.lblBCC.PreferredWidth - Me.lblBCC.Width
        Else
            cntOffset = Me.FlowPanel1.PreferredSize.Width - Me.FlowPanel1.Width
        End If

        If cntOffset > 0 Then
            minWidth += cntOffset
            Me.Size = New Size(minWidth, minHeight)
        End If

        ''Calculate the height of the form
        Dim a As AnchorStyles
        cntOffset = Me.lblMsg.PreferredHeight - Me.lblMsg.Height
        If cntOffset > 0 Then
            minHeight += cntOffset
            a = Me.lblMsg.Anchor
            ' All four anchors make the label stretch by the same offset as the form. The original
            ' anchor is restored afterwards.
            Me.lblMsg.Anchor = AnchorStyles.Left Or AnchorStyles.Right _
                Or AnchorStyles.Top Or AnchorStyles.Bottom
            Me.Size = New Size(minWidth, minHeight)
            Me.lblMsg.Anchor = a
        End If

        'Set the position of the Hidden Button cmdDummy
        Me.cmdDummy.Location = New Point(lblMsg.Location.X, lblMsg.Location.Y)

        'Set the default button
        defBtn = Me.GetFormButton(btnList.GetDefaultButton)
        Me.AcceptButton = defBtn

        ' Set the TabIndex of the dialog buttons.
        For i = 1 To btnList.Count
            btn = btnList(i)
            If btn.IsDefault Then Exit For
        Next
        ' After Exit For, i holds the default button's position. When no button is default, i ends
        ' at Count + 1.
        If i > btnList.Count Then
            For i = 1 To btnList.Count
                formBtn = Me.GetFormButton(btnList(i))
                formBtn.TabIndex = i
            Next
        Else
            ' With a default button, the dummy button is disabled. Focus then goes to the button
            ' with TabIndex 1, which is the default.
            Me.cmdDummy.Enabled = False
            cntOffset = 1
            ' The tab order starts at the default button and wraps around. With three buttons and
            ' the default at position 2, the buttons at positions 2, 3 and 1 get TabIndex 1, 2 and
            ' 3.
            Do
                formBtn = Me.GetFormButton(btnList(i))
                formBtn.TabIndex = cntOffset
                i = i + 1
                If i > btnList.Count Then i = 1
                cntOffset = cntOffset + 1
            Loop While cntOffset <= btnList.Count
        End If

    End Sub

    ''' <summary>
    ''' Return the form's button according to the button number.
    ''' </summary>
    ''' <param name="btn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFormButton(ByVal btn As ButtonList.Button) As Button
        ' Nothing is returned for a missing button or an unknown name.
        If Not btn Is Nothing Then
            Select Case btn.Name
                Case "cmdReplyAll" : Return Me.cmdReplyAll
                Case "cmdReplySender" : Return Me.cmdReplySender
                Case "cmdCancel" : Return Me.cmdCancel
            End Select
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks if any recipients TB removed.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>FlowPanel lists all checked recipients in 
    ''' ascending order of their Index</remarks>
    Private Function GetRecipientsToBeRemoved() As Microsoft.VisualBasic.Collection

        Dim i As Integer
        Dim rcpt As Recipient
        Dim recips As New Microsoft.VisualBasic.Collection
        With Me._ReplyHandler.Recipients
            ' Every recipient except the From entry is flagged on the recipient object itself and
            ' collected. Answering only the sender removes everyone else.
            For i = 1 To .Count
                rcpt = .Item(i)
                If rcpt.EmailAddressType <> Recipient.raEmailAddressType.raFrom Then
                    rcpt.RemoveThisAddress = True
                    recips.Add(rcpt)
                End If
            Next
        End With
        Return recips

    End Function

    ''' <summary>
    ''' Returns true if Recipient selected by the user is a hidden recipient.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsHiddenRecipient() As Boolean
        Return Not SplitContainer1.Panel1Collapsed
    End Function


    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReplyAll.Click, cmdReplySender.Click
        Try
            ' Replying to all leaves the recipient list unchanged.
            If Not _isTest AndAlso sender Is Me.cmdReplySender Then
                Me._ReplyHandler.SetRecipientsToBeRemoved(GetRecipientsToBeRemoved)
            End If

            ' Setting DialogResult makes ShowDialog return OK.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' This is True only between the Load and FormClosed events.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return Me._isLoaded
        End Get
    End Property

    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)

        Try
            If IsHiddenRecipient() AndAlso Not ThisApp.Settings.BCCSendAllowed Then
                Me.cmdReplyAll.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me._isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me._isLoaded = True
    End Sub

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim id As Integer = 0
        Dim Value As String = ""
        If Tag <> 0 Then
            ' Tag 0 and unmatched ids return an empty string. The German and English blocks lie
            ' 10000 apart, so an offset 10000 higher turns the German id 2005 into the English id
            ' 12005.
            id = Tag + PrideTor.Language.Offset
            Select Case id
                Case 2000 : Value = "PrideTor - ReplyAll"
                Case 2001 : Value = "Abbrechen"
                Case 2002 : Value = "Senden"
                Case 2003 : Value = "Name"
                Case 2004 : Value = "Adresse"
                Case 2005 : Value = "Achtung: Sie sind ein versteckter Empfänger!"
                Case 2006 : Value = "An: "
                Case 2007 : Value = "CC: "
                Case 2008 : Value = "BCC: "
                Case 2024 : Value = "Absender der Nachricht"
                Case 2025 : Value = "Empfänger der Nachricht"
                Case 2026 : Value = "Vom Absender festgelegte Antwortadresse"

                Case 12000 : Value = "&OK"
                Case 12001 : Value = "Cancel"
                Case 12002 : Value = "Send"
                Case 12003 : Value = "Name"
                Case 12004 : Value = "Address"
                Case 12005 : Value = "Attention: You are a hidden recipient!"
                Case 12006 : Value = "To: "
                Case 12007 : Value = "CC: "
                Case 12008 : Value = "BCC: "
                Case 12009 : Value = "Internal Recipients"
                Case 12010 : Value = "External Recipients"
                Case 12011 : Value = "&Never Reply"
                Case 12012 : Value = "Never send a reply to the selected addresses."
                Case 12013 : Value = "&That's Me"
                Case 12014 : Value = "Create a list of your own addresses. If an email was not sent to one of your addresses, then you are a hidden recipient (BCC)."
                Case 12015 : Value = "Added #0 addresses"
                Case 12016 : Value = "&Select all recipients"
                Case 12017 : Value = "&Unselect all recipients"
                Case 12018 : Value = "Selects all recipients with a single click."
                Case 12019 : Value = "Unselects all recipients except the sender."
                Case 12020 : Value = "from"
                Case 12021 : Value = "to"
                Case 12022 : Value = "cc"
                Case 12023 : Value = "re"
                Case 12024 : Value = "Sender of the message"
                Case 12025 : Value = "Recipient of the message"
                Case 12026 : Value = "Reply address set by the sender"

            End Select
        End If
        Return Value
    End Function


End Class
