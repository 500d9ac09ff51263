' Shows a modal reply dialog that lists a reply's recipients in a grid, with one check box per
' row, so the user can choose which addresses stay on the reply. Display calls InitControls to set
' up the captions, buttons and layout, then shows the form. The first Activated event after that
' builds the grid in InitGrid, and the reply-selection button passes the unchecked recipients back
' to the ReplyHandler. Mouse, keyboard and button edits keep _toggleShowAll in step through
' ToggleCmdSelect, and _ignoreEvent mutes selection events while the grid is rebuilt. Selected
' addresses can also be appended to the saved blacklist or BCC list.
Imports System.Windows.Forms
Imports ReplyAll.PrideTor
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports ReplyAll.PrideTorFlexGrid
Imports ReplyAll.Settings

Friend Class frmReplyAdrList
    Inherits System.Windows.Forms.Form
    Implements ReplyHandler.ReplyDialog
    Implements IControlResource

    Private _isLoaded As Boolean = False
    ''' <summary>
    ''' When True, fg_SelChange returns at once, so grid resets and rebuilds do not run
    ''' EnableControls part way through.
    ''' </summary>
    Private _ignoreEvent As Boolean = False
    ''' <summary>
    ''' Cleared by InitControls and set by the first Activated event, so each Display builds the
    ''' grid exactly once.
    ''' </summary>
    Private _isActivated As Boolean
    ''' <summary>
    ''' When set, InitGrid reads no recipients and the OK button skips the ReplyHandler, so the
    ''' dialog can be shown without a reply behind it.
    ''' </summary>
    Private _isTest As Boolean
    ''' <summary>
    ''' True when no recipient row is unchecked. cmdSelect then unchecks rows; otherwise it checks
    ''' them all.
    ''' </summary>
    Private _toggleShowAll As Boolean = True
    Private _ReplyHandler As ReplyHandler = Nothing

    ''' <summary>
    ''' Column layout of fg: outline bar, icon, Send check box, name, address, and a hidden
    ''' "smtp"/"ex" key used for grouping.
    ''' </summary>
    Private Const col_Outline As Integer = 0
    Private Const col_Type As Integer = 1
    Private Const col_Send As Integer = 2
    Private Const col_Name As Integer = 3
    Private Const col_Adr As Integer = 4
    Private Const col_Exchange As Integer = 5

    ''' <summary>
    ''' Shows the dialog with the given test settings. _isTest is cleared in Finally, so a later
    ''' real Display is not treated as a test even if ShowDialog throws.
    ''' </summary>
    Friend Sub DisplayTest(ByVal TestSettings As frmDlgConfig.TestSettings)
        Try
            _isTest = True
            InitControls(TestSettings.PromptBCC, TestSettings.ReplyDlg)
            Me.ShowDialog()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            _isTest = False
        End Try
    End Sub

    Friend Overloads Sub Display(ByVal rh As ReplyHandler, ByRef Cancel As Boolean) Implements ReplyHandler.ReplyDialog.Display
        ' ReSend is passed as a literal, so whatever the three-argument overload writes to it is
        ' discarded.
        Display(rh, False, Cancel)
    End Sub

    Friend Overloads Sub Display(ByVal rh As ReplyHandler, ByRef ReSend As Boolean, ByRef Cancel As Boolean) Implements ReplyHandler.ReplyDialog.Display
        ' Static flag shared by every call. A call that arrives while a Display is still running
        ' gets Cancel = True and returns without touching ReSend.
        Static disp_in_progress As Boolean

        If disp_in_progress Then
            Cancel = True
            Exit Sub
        Else
            disp_in_progress = True
        End If

        Try
            Dim rslt As DialogResult
            Dim appSettings As Settings

            _ReplyHandler = rh

            appSettings = ThisApp.Settings
            appSettings.Read()

            ' With prompting off, the dialog is not shown. ReSend is True only when the recipients
            ' include blacklisted addresses, and Cancel is always False.
            If rh.DoPrompt Then
                ReSend = True
                InitControls(rh.PromptBCC, appSettings.ReplyDlgAdrList)
                EnableControls()
                If frmDummy.ShowRibbonSetting = frmDummy.ShowRibbonEnum.Visible Then
                Else
                    frmDummy.DisplayDummyForm()
                End If
                rslt = Me.ShowDialog(Me.Owner)
                ' Only the reply-selection button sets DialogResult.OK, so closing the form any
                ' other way cancels.
                Cancel = Not (rslt = Windows.Forms.DialogResult.OK)
            Else
                If rh.Recipients.Blacklist.Count <> 0 Then
                    ReSend = True
                    Cancel = False
                Else
                    ReSend = False
                    Cancel = False
                End If
            End If
        Finally
            disp_in_progress = False
        End Try
    End Sub

    ''' <summary>
    ''' Resets the grid to an empty header row, sets captions from the dialog settings, places and
    ''' sizes the buttons, then grows or shrinks the form to fit the labels and visible button rows.
    ''' </summary>
    Private Sub InitControls(ByVal promptBCC As Boolean, ByVal dlg As Settings.DlgAdrList)
        Dim tip As ToolTip
        Dim btn As ButtonList.Button
        Dim btns As ButtonList
        Dim formBtn As Button
        Dim cc As Control.ControlCollection
        Dim i, row, col As Integer
        Dim app As Application
        Dim gridAnchor As AnchorStyles

        app = ThisApp.Application
        btns = dlg.Buttons
        btn = Nothing

        tip = New ToolTip()

        ' _ignoreEvent keeps SelChange from calling EnableControls while the grid is reset. The
        ' grid keeps one header row and one column per col_ constant, and the next activation
        ' fills it again.
        _isActivated = False
        _ignoreEvent = True
        fg.Cols = 6
        fg.FixedCols = 0
        fg.Rows = 1
        fg.FixedRows = 1
        _ignoreEvent = False

        ' The three non-zero ids become the Send, Name and Address column captions through
        ' GetResource. GetResource returns an empty string for 0.
        fg.Tag = New ControlsTT.GridColDescription(0, New Integer() {0, 0, 2002, 2003, 2004, 0})
        ControlsTT.LabelGridColumns(Me, fg, New ToolTip)

        Me.Text = dlg.PromptTitle
        lblMsg.Text = dlg.PromptMessage
        lblBCC.Text = dlg.BCCMessage

        ' Without the BCC prompt, the top panel is collapsed while the grid is anchored on all
        ' sides so it takes up the freed space. The grid's original anchor is then restored.
        If Not promptBCC Then
            gridAnchor = fg.Anchor
            fg.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            SplitContainer1.Panel1Collapsed = True
            fg.Anchor = gridAnchor
        Else
            SplitContainer1.Panel1Collapsed = False
        End If

        tip = New ToolTip
        app.SetButtonProps(btns.Item(cmdSelect.Name), cmdSelect, tip)
        app.SetButtonProps(btns.Item(cmdNeverReply.Name), cmdNeverReply, tip)
        app.SetButtonProps(btns.Item(cmdThatsMe.Name), cmdThatsMe, tip)
        app.SetButtonProps(btns.Item(cmdReplySelection.Name), cmdReplySelection, tip)
        app.SetButtonProps(btns.Item(cmdCancel.Name), cmdCancel, tip)

        Dim upperRowShown, lowerRowShown As Boolean

        ' Buttons 1 to 3 go into FlowPanel1 in reverse order: child index 2, 1, 0. Button 4 goes
        ' to index 1 and any later button to index 0 of FlowPanel2. A button row whose buttons all
        ' have Display off is collapsed.
        For i = 1 To btns.Count
            btn = btns.Item(i)
            formBtn = GetFormButton(btn)
            If i < 4 Then
                cc = FlowPanel1.Controls
                col = i - 1
                If col = 0 Then
                    col = 2
                ElseIf col = 2 Then
                    col = 0
                End If
                cc.SetChildIndex(formBtn, col)
                If btn.Display Then upperRowShown = True
            Else
                cc = FlowPanel2.Controls
                col = i - 4
                If col = 0 Then
                    col = 1
                Else
                    col = 0
                End If
                cc.SetChildIndex(formBtn, col)
                If btn.Display Then lowerRowShown = True
            End If
        Next
        SplitContainer2.Panel1Collapsed = Not upperRowShown
        SplitContainer2.Panel2Collapsed = Not lowerRowShown

        Dim cx, cy, cxDiff, cyDiff As Integer

        cx = Me.Width
        cy = Me.Height

        ' cxDiff is how far the widest of the two labels and FlowPanel1 falls short of its
        ' preferred width. Example: lblMsg prefers 400 but is 300 wide, FlowPanel1 prefers 350,
        ' and lblBCC prefers less than 400, so cxDiff = 100. A larger shortfall in FlowPanel2
        ' replaces it.
        If lblMsg.PreferredWidth > FlowPanel1.PreferredSize.Width Then
            If lblBCC.PreferredWidth > lblMsg.PreferredWidth Then
                cxDiff = lblBCC.PreferredWidth - lblBCC.Width
            Else
                cxDiff = lblMsg.PreferredWidth - lblMsg.Width
            End If
        ElseIf lblBCC.PreferredWidth > FlowPanel1.PreferredSize.Width Then
            cxDiff = lblBCC.PreferredWidth - lblBCC.Width
        Else
            cxDiff = FlowPanel1.PreferredSize.Width - FlowPanel1.Width
        End If

        If cxDiff < FlowPanel2.PreferredSize.Width - FlowPanel2.Width Then
            cxDiff = FlowPanel2.PreferredSize.Width - FlowPanel2.Width
        End If

        If cxDiff > 0 Then
            cx += cxDiff
            Me.Size = New System.Drawing.Size(cx, cy)
        End If

        ' When the message needs more height, the label is anchored on all four sides so it
        ' stretches, and the grid is anchored without Top so it moves down instead of shrinking.
        ' Both anchors are restored after the resize.
        cyDiff = lblMsg.PreferredHeight - lblMsg.Height
        If cyDiff > 0 Then
            cy += cyDiff

            Dim lblAnchor As AnchorStyles

            lblAnchor = lblMsg.Anchor
            lblMsg.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            Dim fgAnchor As AnchorStyles

            fgAnchor = fg.Anchor
            fg.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Me.Size = New System.Drawing.Size(cx, cy)

            lblMsg.Anchor = lblAnchor
            fg.Anchor = fgAnchor
        End If

        ' With the upper button row hidden, the form shrinks by that row's height. The split
        ' containers are anchored to the top so they keep their place, and the grid is anchored on
        ' all sides so it absorbs the change.
        If Not upperRowShown Then
            cy -= SplitContainer2.SplitterDistance
            Dim s1Anchor, s2Anchor, fgAnchor As AnchorStyles
            s1Anchor = SplitContainer1.Anchor
            SplitContainer1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            s2Anchor = SplitContainer2.Anchor
            SplitContainer2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            fgAnchor = fg.Anchor
            fg.Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.Size = New System.Drawing.Size(cx, cy)
            SplitContainer1.Anchor = s1Anchor
            SplitContainer2.Anchor = s2Anchor
            fg.Anchor = fgAnchor
        End If

        formBtn = GetFormButton(btns.GetDefaultButton)
        Me.AcceptButton = formBtn

        Dim offset1 As Integer

        offset1 = 0

        ' Finds the position of the default button. If no button is the default, i ends one past
        ' Count.
        For i = 1 To btns.Count
            btn = btns.Item(i)
            If btn.IsDefault Then Exit For
        Next

        If i > btns.Count Then 'default button not found, set tab indices in the order the buttons were defined
            For i = 1 To btns.Count
                formBtn = GetFormButton(btns.Item(i))
                formBtn.TabIndex = i + offset1
            Next
        Else
            ' Tab order starts at the default button and wraps around. Example: with 5 buttons and
            ' the default at 3, buttons 3, 4, 5, 1, 2 get TabIndex 1 to 5. The loop stops once row
            ' reaches 6.
            row = 1 + offset1
            Do
                formBtn = GetFormButton(btns.Item(i))
                formBtn.TabIndex = row
                i += 1
                If i > btns.Count Then i = 1
                row += 1
            Loop While row - offset1 <= btns.Count
        End If

        formBtn = GetFormButton(btns.GetDefaultButton)
        formBtn.Focus()
    End Sub

    ''' <summary>
    ''' Maps a settings button to the form's button of the same name. Nothing or an unknown name
    ''' returns Nothing.
    ''' </summary>
    Private Function GetFormButton(ByVal btn As ButtonList.Button) As Button
        If Not btn Is Nothing Then
            Select Case btn.Name
                Case "cmdNeverReply"
                    Return cmdNeverReply
                Case "cmdReplySelection"
                    Return cmdReplySelection
                Case "cmdSelect"
                    Return cmdSelect
                Case "cmdThatsMe"
                    Return cmdThatsMe
                Case "cmdCancel"
                    Return cmdCancel
            End Select
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Toggles the Send check box of one row. The header row, group header rows and multi-row
    ''' selections are ignored.
    ''' </summary>
    Private Sub CheckCell(ByVal r As Integer)
        If r = 0 Then Exit Sub
        If fg.IsSubtotal(r) Then Exit Sub
        If fg.SelectedRows <> 1 Then Exit Sub
        If fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send) = CellCheckedSettings.flexChecked Then
            fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send) = CellCheckedSettings.flexUnchecked
        Else
            fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send) = CellCheckedSettings.flexChecked
        End If
        ToggleCmdSelect()
    End Sub

    ''' <summary>
    ''' Sets _toggleShowAll to False as soon as one non-header row is unchecked, and to True
    ''' otherwise, including for an empty grid.
    ''' </summary>
    Private Sub ToggleCmdSelect()
        Dim row As Integer
        Dim unchecked_found As Boolean

        For row = fg.FixedRows To fg.Rows - 1
            If fg.IsSubtotal(row) Then
            ElseIf fg.Cell(CellPropertySettings.flexcpChecked, row, col_Send) = CellCheckedSettings.flexUnchecked Then
                unchecked_found = True
                Exit For
            End If
        Next

        If unchecked_found Then
            _toggleShowAll = False
        Else
            _toggleShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Appends the address of every selected recipient row to the blacklist or the BCC list, then
    ''' saves that list. Blacklisted rows are also unchecked. Group header rows have no RowData and
    ''' are skipped.
    ''' </summary>
    Private Sub AddSelectionToAddressList(ByVal AddToBlackList As Boolean)

        Dim rcpt As Recipient
        Dim i, r, count As Integer
        Dim adr As String
        Dim list As AddressList

        If AddToBlackList Then
            list = ThisApp.Settings.BlackList
        Else
            list = ThisApp.Settings.BccList
        End If

        For i = 0 To fg.SelectedRows - 1
            r = fg.SelectedRow(i)
            rcpt = fg.RowData(r)
            If Not rcpt Is Nothing Then
                adr = rcpt.DisplayAddress
                ' Length is used as a Boolean, so an empty address is neither appended nor
                ' counted. A blacklisted row is still unchecked.
                If adr.Length Then
                    list.Append(adr)
                    count = count + 1
                End If
                If AddToBlackList Then
                    fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send) = CellCheckedSettings.flexUnchecked
                End If
            End If
        Next

        If AddToBlackList Then
            ThisApp.Settings.SaveBlackList()
        Else
            ThisApp.Settings.SaveBccList()
        End If

        ToggleCmdSelect()

        ' The message uses format resource 2015, and is shown only when at least one address was
        ' added.
        If count > 0 Then
            Dim formatString As String

            formatString = GetResource(2015)
            Dim msg = String.Format(formatString, count)
            MsgBox(msg, MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Collects the recipient of each unchecked data row. Every non-header row is expected to carry
    ''' a Recipient in RowData.
    ''' </summary>
    Private Function GetRecipientsToBeRemoved() As Collection
        Dim list As New Collection
        Dim row As Integer
        Dim rcpt As Recipient

        For row = fg.FixedRows To fg.Rows - 1
            ' Collecting a row also sets RemoveThisAddress on its recipient. InitGrid shows such
            ' recipients unchecked the next time the grid is built. Group header rows hold no
            ' recipient.
            If Not fg.IsSubtotal(row) AndAlso fg.Cell(CellPropertySettings.flexcpChecked, row, col_Send) = CellCheckedSettings.flexUnchecked Then
                rcpt = fg.RowData(row)
                rcpt.RemoveThisAddress = True
                list.Add(rcpt)
            End If
        Next

        Return list
    End Function

    ''' <summary>
    ''' Fills the grid from the handler's recipients and groups them under internal and external
    ''' header rows when grouping is on. It then sizes the columns and selects the first row.
    ''' Drawing and _ignoreEvent are restored in Finally, even if filling fails.
    ''' </summary>
    Private Sub InitGrid()
        Dim DrawHelper As New GridDraw
        Dim groupNames(3) As String

        Try
            Dim icon_key As String
            Dim rowCount, iter, row, count_all, count_ext, count_int As Integer
            Dim rcpts As Recipients = Nothing
            Dim rcpt As Recipient

            icon_key = ""

            If Not _isTest Then
                rcpts = _ReplyHandler.Recipients
            End If

            _ignoreEvent = True

            DrawHelper.TurnOff(fg)

            ThisApp.Settings.GetGridDefaultValues(fg)
            fg.Ellipsis = EllipsisSettings.flexEllipsisEnd
            fg.ExtendLastCol = True
            fg.Editable = EditableSettings.flexEDNone
            fg.GridLines = GridStyleSettings.flexGridNone
            fg.ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.AlwaysVisible Or C1.Win.C1FlexGrid.ScrollFlags.ShowScrollTips
            fg.ColDataType(col_Send) = GetType(Boolean)
            fg.ColDataType(col_Name) = GetType(String)
            fg.ColDataType(col_Adr) = GetType(String)
            fg.ColDataType(col_Exchange) = GetType(String)

            fg.ColAlignment(col_Type) = AlignmentSettings.flexAlignCenterCenter
            fg.ColAlignment(col_Send) = AlignmentSettings.flexAlignCenterCenter
            fg.Cell(CellPropertySettings.flexcpAlignment, 0, col_Send) = AlignmentSettings.flexAlignCenterCenter

            CreateColImageMap(fg, col_Type, imlGrid, ImageAlignEnum.CenterCenter, False)

            If Not rcpts Is Nothing Then
                count_all = rcpts.Count
                count_ext = rcpts.CountExternalRecipients
                count_int = rcpts.CountInternalRecipients
                ' Rows are reserved for the external plus internal count. Each recipient not on
                ' the blacklist takes the next row after the header.
                rowCount = count_ext + count_int

                fg.Rows += rowCount
                row = fg.FixedRows - 1

                If count_all Then
                    groupNames(0) = GetResource(2020)
                    groupNames(1) = GetResource(2021)
                    groupNames(2) = GetResource(2022)
                    groupNames(3) = GetResource(2023)
                End If

                For iter = 1 To count_all
                    rcpt = rcpts.Item(iter)
                    If Not rcpt.IsOnBlackList Then
                        row += 1

                        fg.RowData(row) = rcpt

                        ' The icon key picks an image from imlGrid through the column image map:
                        ' "green" for the sender and reply address, "blue" for every other
                        ' recipient.
                        If rcpt.EmailAddressType = Recipient.raEmailAddressType.raFrom OrElse rcpt.EmailAddressType = Recipient.raEmailAddressType.raReplyAddress Then
                            icon_key = "green"
                        Else
                            icon_key = "blue"
                        End If
                        fg.TextMatrix(row, col_Type) = icon_key

                        ' Recipients already marked for removal by an earlier
                        ' GetRecipientsToBeRemoved come back unchecked.
                        If Not rcpt.RemoveThisAddress Then
                            fg.Cell(CellPropertySettings.flexcpChecked, row, col_Send) = CellCheckedSettings.flexChecked
                        Else
                            fg.Cell(CellPropertySettings.flexcpChecked, row, col_Send) = CellCheckedSettings.flexUnchecked
                        End If
                        fg.TextMatrix(row, col_Name) = rcpt.Name
                        fg.TextMatrix(row, col_Adr) = rcpt.DisplayAddress
                        ' This hidden key drives the grouping sort. A descending sort puts "smtp"
                        ' rows before "ex" rows, and an ascending sort does the reverse.
                        If Not rcpt.IsExchange Then
                            fg.TextMatrix(row, col_Exchange) = "smtp"
                        Else
                            fg.TextMatrix(row, col_Exchange) = "ex"
                        End If
                    End If
                Next
                ToggleCmdSelect()
            End If

            If ThisApp.Settings.GroupAddresses Then
                fg.OutlineCol = col_Outline
                fg.OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                fg.MergeCells = MergeSettings.flexMergeOutline
                fg.Col = col_Exchange

                ' The sort brings one kind of row to the top, and InitHeader then inserts a header
                ' above each block. Example with 3 external and 2 internal rows, external first:
                ' the external header goes in at row 1 and covers rows 2 to 4. The internal header
                ' goes in at 1 + 3 + 1 = 5, the +1 skipping the header already inserted.
                If ThisApp.Settings.DisplayExtRecipsFirst Then
                    fg.Sort = SortSettings.flexSortGenericDescending

                    If count_ext Then
                        row = fg.FixedRows
                        InitHeader(row, GetResource(2010), count_ext)
                    End If

                    If count_int Then
                        row = fg.FixedRows + count_ext
                        If count_ext Then row += 1
                        InitHeader(row, GetResource(2009), count_int)
                    End If
                Else
                    fg.Sort = SortSettings.flexSortGenericAscending

                    If count_int Then
                        row = fg.FixedRows
                        InitHeader(row, GetResource(2009), count_int)
                    End If

                    If count_ext Then
                        row = fg.FixedRows + count_int
                        If count_int Then row += 1
                        InitHeader(row, GetResource(2010), count_ext)
                    End If
                End If
            End If

            fg.ColHidden(col_Exchange) = True

            DrawHelper.TurnOn()
            fg.AutoSizeCol(col_Type)
            fg.AutoSizeCol(col_Send)
            ' The outline column is made as wide as the header row is tall. The name column gets
            ' half of the width left after the first three columns.
            fg.ColWidth(col_Outline) = fg.RowHeight(0)

            Dim x As Integer

            x = fg.ColWidth(col_Outline)
            x += fg.ColWidth(col_Type)
            x += fg.ColWidth(col_Send)
            fg.ColWidth(col_Name) = CInt((Me.fg.Width - x) / 2)

            DrawHelper.TurnOff(fg)

            ' Sorting the icon key in descending order puts "green" rows ahead of "blue" ones.
            If fg.Rows <> fg.FixedRows Then 'if there are data rows, sort by type and show the first row
                fg.Col = col_Type
                fg.Sort = SortSettings.flexSortGenericDescending
                If fg.Rows > fg.FixedRows Then
                    fg.Row = fg.FixedRows
                    fg.ShowCell(fg.FixedRows, col_Send)
                End If
            End If
        Finally
            DrawHelper.TurnOn()
            _ignoreEvent = False
        End Try
    End Sub

    ''' <summary>
    ''' Inserts an empty row at r, shifting later rows down. It puts "caption (count)" in the
    ''' outline column, marks the row as a subtotal so the rest of the code treats it as a group
    ''' header, and shades the whole row grey.
    ''' </summary>
    Private Sub InitHeader(ByVal r As Integer, ByVal msg As String, ByVal cnt As Integer)
        fg.AddItem("", r)
        msg = String.Format("{0} ({1})", msg, cnt)
        fg.TextMatrix(r, col_Outline) = msg
        fg.IsSubtotal(r) = True
        fg.Cell(CellPropertySettings.flexcpBackColor, r, col_Outline, r, fg.Cols - 1) = Color.LightGray
    End Sub

    ''' <summary>
    ''' True while the BCC panel is shown.
    ''' </summary>
    Private Function IsHiddenRecipient() As Boolean
        Return Not SplitContainer1.Panel1Collapsed
    End Function

    ''' <summary>
    ''' Check boxes can be changed unless the BCC panel is shown and the settings forbid sending to
    ''' BCC recipients.
    ''' </summary>
    Private Function EditAllowed() As Boolean
        If IsHiddenRecipient() AndAlso Not ThisApp.Settings.BCCSendAllowed Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Handles the reply-selection button. It marks the unchecked recipients for removal on the
    ''' handler, then closes with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplySelection.Click
        Try
            If Not _isTest Then _ReplyHandler.SetRecipientsToBeRemoved(GetRecipientsToBeRemoved)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdNeverReply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNeverReply.Click
        Try
            AddSelectionToAddressList(True)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(Err.Description, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one toggle to every data row. If _toggleShowAll is set, all rows except the sender
    ''' are unchecked; otherwise all rows are checked. The flag then flips.
    ''' </summary>
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        Dim i As Integer
        Dim v As CellCheckedSettings
        Dim rcpt As Recipient
        Try
            If _toggleShowAll Then
                v = CellCheckedSettings.flexUnchecked
            Else
                v = CellCheckedSettings.flexChecked
            End If

            For i = fg.FixedRows To fg.Rows - 1
                If Not fg.IsSubtotal(i) Then
                    If v = CellCheckedSettings.flexUnchecked Then
                        rcpt = fg.RowData(i)
                        If Not rcpt.EmailAddressType = Recipient.raEmailAddressType.raFrom Then
                            fg.Cell(CellPropertySettings.flexcpChecked, i, col_Send) = v
                        End If
                    Else
                        fg.Cell(CellPropertySettings.flexcpChecked, i, col_Send) = v
                    End If
                End If
            Next

            _toggleShowAll = Not _toggleShowAll
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' After the selection goes to the BCC list, the BCC panel is collapsed. EditAllowed then
    ''' returns True, and EnableControls re-enables cmdSelect.
    ''' </summary>
    Private Sub cmdThatsMe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdThatsMe.Click
        Try
            AddSelectionToAddressList(False)
            SplitContainer1.Panel1Collapsed = True
            EnableControls()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fg_BeforeSort(sender As Object, e As SortColEventArgs) Handles fg.BeforeSort
        Try
            ' Cancels sorts on the outline column, so the grouped layout stays intact.
            If e.Col = col_Outline Then e.Cancel = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fg_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.DoubleClick
        Try
            ' Double-clicks on the column header are ignored. On a group header, a double-click
            ' expands or collapses the group; on a recipient row, it toggles the check box when
            ' editing is allowed.
            If fg.MouseRow < fg.FixedRows Then
                Exit Sub
            End If
            Dim r, c As Integer
            r = fg.Row
            c = fg.Col
            If fg.SelectedRows <> 1 Then Exit Sub

            If fg.IsSubtotal(r) Then
                If fg.IsCollapsed(r) Then
                    fg.IsCollapsed(r) = False
                Else
                    fg.IsCollapsed(r) = True
                End If
            ElseIf EditAllowed() Then
                CheckCell(r)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fg.KeyDown
        Dim checked As Object
        Dim sameCheckState As Boolean
        Dim r As Integer
        Try
            r = fg.Row
            If r = -1 Then Exit Sub
            checked = Nothing

            ' And is applied after the comparison, so this means Shift together with the A key.
            ' Every row, group headers included, becomes selected.
            If e.Shift And e.KeyValue = Keys.A Then 'Shift+A: Select all
                For r = fg.FixedRows To fg.Rows - 1
                    fg.IsSelected(r) = True
                Next
                Exit Sub
            End If
            ' Space toggles the current group, while plus and minus expand or collapse every
            ' group. Keys on a group header then reach the second Select too, but that one skips
            ' header rows.
            If fg.SelectedRows = 1 AndAlso fg.IsSubtotal(r) Then
                Select Case e.KeyValue
                    Case Keys.Space 'Toggle group
                        If fg.IsCollapsed(r) Then
                            fg.IsCollapsed(r) = False
                        Else
                            fg.IsCollapsed(r) = True
                        End If
                    Case Keys.Add, Keys.Oemplus 'Toggle all
                        For r = fg.FixedRows To fg.Rows - 1
                            If fg.IsSubtotal(r) Then
                                fg.IsCollapsed(r) = False
                            End If
                        Next
                    Case Keys.Subtract, Keys.OemMinus 'Toggle all
                        For r = fg.FixedRows To fg.Rows - 1
                            If fg.IsSubtotal(r) Then
                                fg.IsCollapsed(r) = True
                            End If
                        Next
                End Select
            End If

            If fg.SelectedRows >= 1 Then
                Select Case e.KeyValue
                    Case Keys.Delete
                        If EditAllowed() Then
                            For iter As Integer = 0 To fg.SelectedRows - 1
                                r = fg.SelectedRow(iter)
                                If Not fg.IsSubtotal(r) Then
                                    fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send) = CellCheckedSettings.flexUnchecked
                                End If
                            Next
                            ToggleCmdSelect()
                        End If
                    ' The first selected data row's state is inverted, and that one value is
                    ' written to every selected data row. Example: with a checked row and an
                    ' unchecked row selected, both become unchecked.
                    Case Keys.Space
                        If EditAllowed() Then
                            sameCheckState = False
                            For iter As Integer = 0 To fg.SelectedRows - 1
                                r = fg.SelectedRow(iter)
                                If Not fg.IsSubtotal(r) Then
                                    If Not sameCheckState Then
                                        checked = fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send)
                                        If checked = CellCheckedSettings.flexChecked Then
                                            checked = CellCheckedSettings.flexUnchecked
                                        Else
                                            checked = CellCheckedSettings.flexChecked
                                        End If
                                        sameCheckState = True
                                    End If
                                    fg.Cell(CellPropertySettings.flexcpChecked, r, col_Send) = checked
                                End If
                            Next
                            ToggleCmdSelect()
                        End If
                End Select
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fg_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg.MouseDown
        Try
            ' A left click in the Send column toggles that row, provided editing is allowed.
            If e.Button = MouseButtons.Left AndAlso fg.MouseCol = col_Send AndAlso EditAllowed() Then
                CheckCell(fg.MouseRow)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fg_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles fg.SelChange
        If _ignoreEvent Then Exit Sub
        Try
            EnableControls()
        Catch ex As Exception
        End Try
    End Sub

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    ''' <summary>
    ''' cmdSelect follows EditAllowed. The two list buttons are enabled only when the selection
    ''' holds at least one recipient row.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Try
            cmdSelect.Enabled = EditAllowed()
            Dim hasRecipient As Boolean = False
            For i As Integer = 0 To fg.SelectedRows - 1
                Dim row = fg.SelectedRow(i)
                If Not fg.IsSubtotal(row) Then
                    hasRecipient = True
                    Exit For
                End If
            Next
            cmdThatsMe.Enabled = hasRecipient
            cmdNeverReply.Enabled = hasRecipient
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmReply_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The grid is built on the first activation after InitControls only.
        If _isActivated Then Exit Sub
        _isActivated = True
        Try
            Me.Cursor = Cursors.WaitCursor
            InitGrid()
            ' When check boxes are locked, cmdSelect's toggle is applied once. If every row is
            ' checked, this unchecks all rows except the sender; otherwise it checks them all.
            If Not EditAllowed() Then
                cmdSelect_Click(cmdSelect, New System.EventArgs)
            End If
            EnableControls()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Log.WriteMsg(ex)
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Adds Language.Offset to the tag and returns the matching caption: an offset of 0 reaches the
    ''' 2000 block and 10000 the 12000 block. A zero tag or an id without a case gives an empty
    ''' string.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim idTag As Integer = 0
        GetResource = ""

        If Tag <> 0 Then
            idTag = Tag + Language.Offset
            Select Case idTag
                Case 2002 : Return "Senden"
                Case 2003 : Return "Name"
                Case 2004 : Return "Adresse"

                Case 2006 : Return "An: "
                Case 2007 : Return "CC: "
                Case 2008 : Return "BCC: "
                Case 2009 : Return "Interne Empfänger"
                Case 2010 : Return "Externe Empfänger"

                Case 2015 : Return "{0} Adressen wurden hinzugefügt."
                Case 2020 : Return "von"
                Case 2021 : Return "an"
                Case 2022 : Return "cc"
                Case 2023 : Return "aw"
                Case 2024 : Return "Absender der Nachricht"
                Case 2025 : Return "Empfänger der Nachricht"
                Case 2026 : Return "Vom Absender festgelegte Antwortadresse"

                Case 12002 : Return "Send"
                Case 12003 : Return "Name"
                Case 12004 : Return "Address"

                Case 12006 : Return "To: "
                Case 12007 : Return "CC: "
                Case 12008 : Return "BCC: "
                Case 12009 : Return "Internal Recipients"
                Case 12010 : Return "External Recipients"

                Case 12015 : Return "Added {0} addresses"
                Case 12020 : Return "from"
                Case 12021 : Return "to"
                Case 12022 : Return "cc"
                Case 12023 : Return "re"
                Case 12024 : Return "Sender of the message"
                Case 12025 : Return "Recipient of the message"
                Case 12026 : Return "Reply address set by the sender"
            End Select
        End If
    End Function

End Class
