' Lets the user edit the title, message and BCC texts and the per-button settings of one of two
' reply dialogs, chosen once from the parent options form's optEditDlg box. Display labels the
' controls, loads the texts from the matching settings section, fills cboControl with that
' section's buttons and selects the first. That selection runs cboControl_SelectedIndexChanged,
' which loads the button's fields and fills cboOrder. Check box and text box edits are written to
' the selected Button object at once, while the three message texts are copied back only by OK or
' Test. The flags _ignoreEvent and _ignoreOrderEvent silence handlers while the code refills and
' reselects the combos itself.
Imports ReplyAll.PrideTor

Partial Friend Class frmDlgConfig
    Implements PrideTor.IControlResource

    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    ''' <summary>
    ''' The options form that opened this dialog; EnableControls reads its chkBCC and cmdTest reads
    ''' its optEditDlg and chkBCC through MyParent.
    ''' </summary>
    Private _parent As frmOption = Nothing

    ''' <summary>
    ''' Set by the Load handler and cleared by the FormClosed handler, so IsLoaded is True only
    ''' while the dialog is open.
    ''' </summary>
    Private _isLoaded As Boolean = False
    ''' <summary>
    ''' Verhindert gegenseitige Events.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ignoreEvent As Boolean = False
    ''' <summary>
    ''' Weitere Verhinderung der Events.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ignoreOrderEvent As Boolean = False
    ''' <summary>
    ''' Fixed in Display and never changed afterwards; it picks ReplyDlgAdrList or ReplyDlgSimple
    ''' for every read and write, and in address-list mode it splits the buttons into two order
    ''' groups.
    ''' </summary>
    Private _isAdrList As Boolean


    '''<exclude></exclude>
    Friend Function Display(ByVal parent As frmOption, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As System.Windows.Forms.DialogResult
        Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None

        Try
            _owner = owner
            _parent = parent
            _isAdrList = parent.optEditDlg.Checked

            ' Each Tag holds resource ids that GetResource resolves; where two ids are given, the
            ' second is the odd id that GetResource maps to an explanatory sentence.
            Tag = New PrideTor.ControlsTT.ControlDescription(2000)
            cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
            cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2002)

            cmdTest.Tag = New PrideTor.ControlsTT.ControlDescription(3016, 3017)
            gbDialog.Tag = New PrideTor.ControlsTT.ControlDescription(3022)
            lblTitle.Tag = New PrideTor.ControlsTT.ControlDescription(3000, 3001)
            lblMsg.Tag = New PrideTor.ControlsTT.ControlDescription(3002, 3003)
            lblBCC.Tag = New PrideTor.ControlsTT.ControlDescription(3020, 3021)

            gbButton.Tag = New PrideTor.ControlsTT.ControlDescription(3004)
            lblButton.Tag = New PrideTor.ControlsTT.ControlDescription(3006)
            chkDisplay.Tag = New PrideTor.ControlsTT.ControlDescription(3008, 3009)
            chkDefault.Tag = New PrideTor.ControlsTT.ControlDescription(3010, 3011)
            lblOrder.Tag = New PrideTor.ControlsTT.ControlDescription(3012, 3013)
            lblButtonText.Tag = New PrideTor.ControlsTT.ControlDescription(3014, 3015)
            chkTooltip.Tag = New PrideTor.ControlsTT.ControlDescription(3018, 3019)

            ' Must run after all tags are set, because it receives the form that carries them.
            ControlsTT.LabelControls(Me, New ToolTip)

            If _isAdrList Then
                With ThisApp.Settings.ReplyDlgAdrList
                    txtCaption.Text = .PromptTitle
                    txtMsg.Text = .PromptMessage
                    txtBCC.Text = .BCCMessage
                End With
            Else
                With ThisApp.Settings.ReplyDlgSimple
                    txtCaption.Text = .PromptTitle
                    txtMsg.Text = .PromptMessage
                    txtBCC.Text = .BCCMessage
                End With
            End If

            ' Fills cboControl before any index is chosen; cboOrder stays empty until a button is
            ' selected.
            LabelCboControl()

            ' Raises cboControl_SelectedIndexChanged, which loads the first button and fills
            ' cboOrder. An empty button list makes this throw, and the Catch below closes the
            ' form.
            cboControl.SelectedIndex = 0
            result = ShowDialog(owner)

        Catch ex As Exception
            ' Closes the form and rethrows, so the caller gets the original exception instead of a
            ' result.
            Close()
            Throw
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Adds the Button objects themselves, so combo index i holds list item i + 1, because
    ''' ButtonList is read from index 1 up to Count. Other code relies on this: a combo index plus
    ''' one is the button's order.
    ''' </summary>
    Private Sub LabelCboControl()
        Dim buttons As ButtonList = GetButtonList()

        With cboControl.Items
            .Clear()
            For i As Integer = 1 To buttons.Count
                .Add(buttons(i))
            Next
        End With

    End Sub

    ''' <summary>
    ''' In address-list mode, positions 1 to 3 and 4 to Count form separate groups, and only the
    ''' group of the selected button is offered. For example, with six buttons and combo index 4
    ''' selected, the entries are "4", "5" and "6". In simple mode, the entries run from 1 to Count.
    ''' </summary>
    Private Sub LabelCboOrder()
        Dim buttons As ButtonList = GetButtonList()
        Dim endValue As Integer = buttons.Count
        Dim startValue As Integer

        With cboOrder.Items
            If _isAdrList Then
                If cboControl.SelectedIndex < 3 Then
                    startValue = 1
                    endValue = 3
                Else
                    startValue = 4
                End If
            Else
                startValue = 1
            End If
            .Clear()
            For i As Integer = startValue To endValue
                .Add(i.ToString)
            Next
        End With
    End Sub

    Private Function GetButtonList() As ButtonList
        With ThisApp.Settings
            If _isAdrList Then
                Return .ReplyDlgAdrList.Buttons
            Else
                Return .ReplyDlgSimple.Buttons
            End If
        End With
    End Function

    ''' <summary>
    ''' Items(-1) raises ArgumentOutOfRangeException when nothing is selected; every caller runs
    ''' inside a Try.
    ''' </summary>
    Private Function GetSelectedButton() As ButtonList.Button
        Return DirectCast(cboControl.Items(cboControl.SelectedIndex), ButtonList.Button)
    End Function

    ''' <summary>
    ''' Copies the three text boxes into the section chosen by _isAdrList; the button settings are
    ''' not touched here.
    ''' </summary>
    Private Sub SaveMessages()
        With ThisApp.Settings
            If _isAdrList Then
                With .ReplyDlgAdrList
                    .PromptMessage = Me.txtMsg.Text
                    .PromptTitle = Me.txtCaption.Text
                    .BCCMessage = txtBCC.Text
                End With
            Else
                With .ReplyDlgSimple
                    .PromptMessage = txtMsg.Text
                    .PromptTitle = txtCaption.Text
                    .BCCMessage = txtBCC.Text
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only saves the message texts. Errors are logged and shown, and the dialog is left as it is.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdOK.Click
        Try
            SaveMessages()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
    End Sub


    '''<exclude></exclude>
    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdTest.Click
        Dim [option] As frmOption = MyParent
        Dim settings As TestSettings

        Try
            ' Saves first, so the preview shows the texts now in the boxes.
            SaveMessages()

            ' Chooses the section from the parent's optEditDlg as it is now, not from _isAdrList.
            If [option].optEditDlg.Checked Then
                settings = New TestSettings([option].chkBCC.Checked, ThisApp.Settings.ReplyDlgAdrList)
                Dim dlg As New frmReplyAdrList
                dlg.DisplayTest(settings)
            Else
                settings = New TestSettings([option].chkBCC.Checked, ThisApp.Settings.ReplyDlgSimple)
                Dim dlg As New frmReplySimple
                dlg.DisplayTest(settings)
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub cboControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboControl.SelectedIndexChanged
        Dim button As ButtonList.Button
        Dim buttonOffset As Integer
        ' A Static local is created once and then reused by every call, so repeated selections
        ' update one tooltip instead of creating new ones.
        Static toolTip As New ToolTip

        ' Returns while cboOrder_SelectedIndexChanged or this handler is reselecting cboControl
        ' itself.
        If _ignoreOrderEvent Then Return

        Try
            button = GetSelectedButton()
            toolTip.SetToolTip(cboControl, button.ControlDescription)

            chkDisplay.Checked = button.Display
            chkDefault.Checked = button.IsDefault
            txtControlCaption.Text = button.Caption
            chkTooltip.Checked = button.ShowTooltip
            txtTooltip.Text = button.Tooltip

            ' Set before cboOrder is refilled and selected, so cboOrder's handler does not treat
            ' these changes as a user reorder.
            _ignoreOrderEvent = True

            LabelCboOrder()

            ' The combo position equals the button's order, so the order entry is found relative
            ' to the first value in cboOrder. The second address-list group starts at 4, which
            ' takes away 3 in address-list mode.
            buttonOffset = cboControl.SelectedIndex
            If _isAdrList AndAlso buttonOffset > 2 Then
                buttonOffset = buttonOffset - 3
            End If
            ' Example in address-list mode: combo index 4 holds order 5 and gives offset 1.
            ' cboOrder holds "4", "5" and "6", so entry 1 is "5".
            cboOrder.SelectedIndex = buttonOffset
            EnableControls()

        Catch ex As Exception
            Log.WriteMsg(ex)
        Finally
            ' Cleared even after an exception, so later events are not silenced for good.
            _ignoreOrderEvent = False
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub cboOrder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOrder.SelectedIndexChanged
        Dim order As Integer
        Dim index As Integer

        ' Both flags are checked, so neither a caption refill nor a selection reload can start a
        ' reorder.
        If _ignoreEvent Then Return
        If _ignoreOrderEvent Then Return

        Try
            ' Base 3 for the second address-list group, because its cboOrder entries start at 4;
            ' in every other case the base stays 0.
            If _isAdrList AndAlso cboControl.SelectedIndex > 2 Then
                index = 3
            End If
            order = cboControl.SelectedIndex + 1

            ' Turns the chosen entry into a 1-based order. Example: cboControl index 3 (order 4)
            ' and cboOrder entry 2 ("6") give 2 + 1 + 3 = 6, which differs from 4, so the button
            ' is moved.
            index = cboOrder.SelectedIndex + 1 + index
            If index <> order Then
                Dim button As ButtonList.Button = GetSelectedButton()
                Dim buttons As ButtonList = GetButtonList()

                ' The reselect below assumes SetOrder leaves the button at position index, so that
                ' combo index index - 1 selects the same button.
                buttons.SetOrder(button, index)
                ' Makes the cboControl handler return early during the refill and reselect, so
                ' cboOrder is not rebuilt while its own event is running.
                _ignoreOrderEvent = True
                LabelCboControl()
                cboControl.SelectedIndex = index - 1
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
        Finally
            _ignoreOrderEvent = False
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub chkDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefault.CheckedChanged
        ' The guard keeps programmatic refills from writing values back to the button.
        If _ignoreEvent Then Return
        If _ignoreOrderEvent Then Return

        Try
            Dim button As ButtonList.Button = GetSelectedButton()
            button.IsDefault = chkDefault.Checked
        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub chkDisplay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplay.CheckedChanged
        If _ignoreEvent Then Return
        If _ignoreOrderEvent Then Return

        Try
            Dim button As ButtonList.Button = GetSelectedButton()
            button.Display = chkDisplay.Checked
            ' Refreshes the controls that depend on Display, because hiding a button disables its
            ' other editors.
            EnableControls()
        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub chkTooltip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTooltip.CheckedChanged
        If _ignoreEvent Then Return
        If _ignoreOrderEvent Then Return

        Try
            Dim button As ButtonList.Button = GetSelectedButton()
            button.ShowTooltip = chkTooltip.Checked
            ' Refreshes txtTooltip, which is enabled only when the tooltip box is both enabled and
            ' checked.
            EnableControls()
        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub txtControlCaption_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtControlCaption.TextChanged
        Dim index As Integer

        If _ignoreEvent Then Return
        If _ignoreOrderEvent Then Return

        Try
            Dim button As ButtonList.Button = GetSelectedButton()
            ' The new caption is stored first, so the refilled combo shows the new text for this
            ' entry.
            button.Caption = txtControlCaption.Text

            ' Silences the handlers that check _ignoreEvent while the list is cleared, refilled
            ' and reselected at the same index.
            _ignoreEvent = True

            index = cboControl.SelectedIndex
            LabelCboControl()
            cboControl.SelectedIndex = index
        Catch ex As Exception
            Log.WriteMsg(ex)
        Finally
            ' Cleared in Finally, so a failed refill cannot leave the text and check handlers
            ' silenced.
            _ignoreEvent = False
        End Try
    End Sub

    '''<exclude></exclude>
    Private Sub txtTooltip_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTooltip.TextChanged
        If _ignoreEvent Then Return
        If _ignoreOrderEvent Then Return

        Try
            Dim button As ButtonList.Button = GetSelectedButton()
            button.Tooltip = txtTooltip.Text
        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Friend ReadOnly Property MyParent() As frmOption
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Every per-button editor follows chkDisplay. txtBCC follows the parent's chkBCC, and
    ''' chkDisplay itself is disabled for a button named "cmdCancel", so that button's Display
    ''' cannot be changed here. Any exception, for example from having no selection, is ignored.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Dim button As ButtonList.Button

        Try
            Dim enabled As Boolean = chkDisplay.Checked

            cboOrder.Enabled = enabled
            chkDefault.Enabled = enabled
            txtControlCaption.Enabled = enabled
            chkTooltip.Enabled = enabled

            txtBCC.Enabled = MyParent.chkBCC.Checked
            txtTooltip.Enabled = chkTooltip.Enabled AndAlso chkTooltip.Checked

            button = GetSelectedButton()
            ' Set last, so the other controls are already updated if GetSelectedButton throws.
            chkDisplay.Enabled = Not button.Name = "cmdCancel"
        Catch
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isLoaded = True
    End Sub

    ''' <summary>
    ''' Returns this form as the form behind the IControlResource interface.
    ''' </summary>
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Looks up Tag + Language.Offset. German texts sit in the 2000 and 3000 ranges, and English
    ''' texts sit 10000 higher, so an offset of 0 gives German and 10000 gives English. Tag 0, and
    ''' any id without a case such as 3005, return an empty string.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim tagValue As Integer = 0
        Dim retValue As String = ""

        If Tag <> 0 Then
            tagValue = Tag + Language.Offset

            Select Case tagValue
                Case 2000 : retValue = "Schaltflächen konfigurieren"
                Case 2001 : retValue = "&OK"
                Case 2002 : retValue = "Abbrechen"

                Case 3000 : retValue = "T&itel:"
                Case 3001 : retValue = "Die Titelzeile des Dialogs."
                Case 3002 : retValue = "T&ext:"
                Case 3003 : retValue = "Die Meldung, die angezeigt wird."
                Case 3004 : retValue = "Schaltfläche konfigurieren"
                Case 3006 : retValue = "Schalt&fläche:"
                Case 3008 : retValue = "An&zeigen"
                Case 3009 : retValue = "Wählen Sie diese Option, wenn die Schaltfläche angezeigt werden soll."
                Case 3010 : retValue = "&Standard"
                Case 3011 : retValue = "Wählen Sie diese Option, wenn die Schaltfläche durch Drücken von Enter geklickt werden soll."
                Case 3012 : retValue = "&Reihenfolge:"
                Case 3013 : retValue = "Legen Sie hier die Reihenfolge fest, in der die Schaltflächen angezeigt werden sollen."
                Case 3014 : retValue = "&Beschriftung:"
                Case 3015 : retValue = "Text für die Schaltfläche."
                Case 3016 : retValue = "&Test"
                Case 3017 : retValue = "Testen Sie hier das Aussehen des Dialogs."
                Case 3018 : retValue = "&Hinweis"
                Case 3019 : retValue = "Info anzeigen, wenn der Mauszeiger über der Schaltfläche ist."
                Case 3020 : retValue = "B&CC:"
                Case 3021 : retValue = "Diese zusätzliche Meldung kann angezeigt werden, wenn Sie ein versteckter Empfänger sind."
                Case 3022 : retValue = "Dialog-Meldungen"

                Case 12000 : retValue = "Configure dialog controls"
                Case 12001 : retValue = "&OK"
                Case 12002 : retValue = "Cancel"

                Case 13000 : retValue = "T&itle:"
                Case 13001 : retValue = "The title of the dialog window."
                Case 13002 : retValue = "T&ext:"
                Case 13003 : retValue = "The message displayed to the user."
                Case 13004 : retValue = "Configure dialog control"
                Case 13006 : retValue = "&Control:"
                Case 13008 : retValue = "Dis&play"
                Case 13009 : retValue = "Check this option if the button should be displayed."
                Case 13010 : retValue = "&Default"
                Case 13011 : retValue = "Check this option if the button should be clicked by pressing Enter."
                Case 13012 : retValue = "&Order:"
                Case 13013 : retValue = "Choose the order of the buttons here."
                Case 13014 : retValue = "&Label:"
                Case 13015 : retValue = "Caption of the button."
                Case 13016 : retValue = "&Test"
                Case 13017 : retValue = "Here test the look of the dialog."
                Case 13018 : retValue = "Toolti&p"
                Case 13019 : retValue = "Display tooltip if the cursor is placed over the button."
                Case 13020 : retValue = "&BCC:"
                Case 13021 : retValue = "This additional message can be displayed if you´re a hidden recipient."
                Case 13022 : retValue = "Dialog messages"
            End Select
        End If

        Return retValue
    End Function

#Region "Nested type: TestSettings"
    '''<exclude></exclude>
    Friend Class TestSettings
        ''' <summary>
        ''' Copied from the parent's chkBCC when the test dialog is built.
        ''' </summary>
        Friend PromptBCC As Boolean
        ''' <summary>
        ''' Typed Object so that either settings section, ReplyDlgAdrList or ReplyDlgSimple, can be
        ''' passed to DisplayTest.
        ''' </summary>
        Friend ReplyDlg As Object

        Public Sub New(ByVal _prompt As Boolean, ByVal dlg As Object)
            PromptBCC = _prompt
            ReplyDlg = dlg
        End Sub
    End Class
#End Region
End Class
