Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Friend Partial Class PrideTor

#Region " Class Window "
    Friend Partial Class Window

#Region " Window Image Functions and API Declarations "

#Region " Window Methods "

        Friend Structure POINTAPI
            Dim x As Integer
            Dim y As Integer
        End Structure
        Friend Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        ''' <summary>
        ''' Scans only the direct children of lHwnd, walking the sibling chain from the first child,
        ''' and compares class names case-insensitively by lowering both sides. For example, "edit"
        ''' matches a child whose class is "Edit". If no child matches, or lHwnd has no children,
        ''' nothing is returned explicitly, so the function yields the Integer default 0.
        ''' Grandchildren are never searched.
        ''' </summary>
        Friend Shared Function FindChildClassName(ByVal lHwnd As Integer, ByVal sFind As String) As Integer

            Dim strClassName As String
            Dim lFoundHwnd As Integer
            Dim sFindLike As String

            lFoundHwnd = GetWindow(lHwnd, GW_CHILD)
            If lFoundHwnd Then
                sFindLike = sFind.ToLower()
                Do
                    strClassName = GetClassName(lFoundHwnd)
                    If strClassName.ToLower() = sFindLike Then
                        Return lFoundHwnd
                    End If
                    lFoundHwnd = GetWindow(lFoundHwnd, GW_HWNDNEXT)
                Loop While lFoundHwnd
            End If
        End Function

        ''' <summary>
        ''' Finds a direct child of lHwnd by its window text, lowering both sides so the match
        ''' ignores case. When sFind contains "*", the whole pattern goes to the VB Like operator,
        ''' so "inbox*" matches "Inbox - Mail". In that mode the other Like wildcards in the pattern
        ''' also take effect. Without "*", the match is on exact text. Like FindChildClassName, it
        ''' returns 0 when nothing matches.
        ''' </summary>
        Friend Shared Function FindChildWindowText(ByVal lHwnd As Integer, ByVal sFind As String) As Integer

            Dim strTitle As String
            Dim lFoundHwnd As Integer
            Dim sFindLike As String
            Dim s As Integer

            lFoundHwnd = GetWindow(lHwnd, GW_CHILD)

            If lFoundHwnd Then
                sFindLike = sFind.ToLower()
                ' Whether a "*" is present picks the loop. The Like path is taken only when a "*"
                ' exists, so a pattern with just "?" or "#" is still compared as literal text.
                s = sFindLike.IndexOf("*")
                If s > -1 Then
                    Do
                        strTitle = GetWindowText(lFoundHwnd)
                        If strTitle.ToLower() Like sFindLike Then
                            Return lFoundHwnd
                        End If
                        lFoundHwnd = GetWindow(lFoundHwnd, GW_HWNDNEXT)
                    Loop While lFoundHwnd
                Else
                    Do
                        strTitle = GetWindowText(lFoundHwnd)
                        If strTitle.ToLower() = sFindLike Then
                            Return lFoundHwnd
                        End If
                        lFoundHwnd = GetWindow(lFoundHwnd, GW_HWNDNEXT)
                    Loop While lFoundHwnd
                End If
            End If
        End Function
        Friend Shared Function FindWindow(ByVal sClassName As String, ByVal sCaption As String) As Integer

            Return _FindWindow(sClassName, sCaption)
        End Function

        ''' <summary>
        ''' Does nothing when hWnd is not a live window, so a handle that has gone stale is ignored
        ''' instead of being passed to the flash call.
        ''' </summary>
        Friend Shared Sub FlashWindow(ByVal hWnd As Integer, ByVal Invert As Boolean)

            If IsWindow(hWnd) = 0 Then
                Return
            End If
            FlashWindowA(hWnd, Invert)
        End Sub
        Friend Shared Function GetChildWindow(ByVal lHwnd As Integer) As Integer

            Return GetWindow(lHwnd, GW_CHILD)

        End Function
        ''' <summary>
        ''' Fills a buffer of 256 null characters and lets GetClassNameA write into it. It
        ''' keeps only the first lRst characters, the count the call reports, so the trailing nulls
        ''' are dropped. A zero count, including on failure, gives "".
        ''' </summary>
        Friend Shared Function GetClassName(ByVal lHwnd As Integer) As String

            Dim lRst As Integer
            Dim sClassName As String

            sClassName = New String(Chr(0), 256)
            lRst = GetClassNameA(lHwnd, sClassName, 256)
            If lRst > 0 Then
                Return sClassName.Substring(0, lRst)
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Copies the cursor position into x and y and returns True. If GetCursorPosA reports
        ''' failure, both outputs are set to -1 and False is returned, so callers can test either
        ''' the result or the coordinates.
        ''' </summary>
        Friend Shared Function GetCursorPos(ByRef x As Integer, ByRef y As Integer) As Boolean

            Dim pos As POINTAPI
            Dim rst As Integer

            rst = GetCursorPosA(pos)
            If rst Then
                x = pos.x
                y = pos.y
                Return True
            Else
                x = -1 : y = -1
                Return False
            End If
        End Function
        Friend Shared Function GetDesktopWindow() As Integer

            Return GetDesktopWindowA()

        End Function
        Friend Shared Function GetFirstSibling(ByVal lHwnd As Integer) As Integer

            Return GetWindow(lHwnd, GW_HWNDFIRST)

        End Function
        Friend Shared Function GetFocus() As Integer

            Return GetFocusA()

        End Function
        Friend Shared Function GetForegroundWindow() As Integer

            Return GetForegroundWindowA()

        End Function
        Friend Shared Function GetLastSibling(ByVal lHwnd As Integer) As Integer

            Return GetWindow(lHwnd, GW_HWNDLAST)

        End Function
        Friend Shared Function GetNextSibling(ByVal lHwnd As Integer) As Integer

            Return GetWindow(lHwnd, GW_HWNDNEXT)

        End Function
        Friend Shared Function GetOwnerWindow(ByVal lHwnd As Integer) As Integer

            Return GetWindow(lHwnd, GW_OWNER)

        End Function
        Friend Shared Function GetParent(ByVal lHwnd As Integer) As Integer

            Return GetParentA(lHwnd)

        End Function
        Friend Shared Function GetPreviousSibling(ByVal lHwnd As Integer) As Integer

            Return GetWindow(lHwnd, GW_HWNDPREV)

        End Function
        ''' <summary>
        ''' Returns early for a dead handle. Otherwise it sends EM_GETSEL with both parameters 0; the
        ''' start is the low word of the result and the end its high word.
        ''' </summary>
        Friend Shared Sub GetSelectedPosition(ByVal lHwnd As Integer, ByRef lStartPos As Integer, ByRef lEndPos As Integer)

            Dim iRst As Integer

            If IsWindow(lHwnd) = 0 Then
                Return
            End If

            iRst = SendMessageByLongA(lHwnd, EM_GETSEL, 0, 0)
            lStartPos = iRst And &HFFFF
            lEndPos = (iRst >> 16) And &HFFFF

        End Sub
        ''' <summary>
        ''' Reads the full text of a window of any length, unlike GetWindowText, which uses a fixed
        ''' buffer. GetTextLength sizes the buffer, and one is added for the terminating null that
        ''' WM_GETTEXT writes. For a five-character caption the buffer is 6, the reply is 5, and
        ''' Substring(0, 5) returns the text. It returns "" for a dead handle, an empty text or a
        ''' zero reply.
        ''' </summary>
        Friend Shared Function GetText(ByVal hWnd As Integer) As String

            Dim iRst As Integer
            Dim iLen As Integer
            Dim sText As String

            If IsWindow(hWnd) = 0 Then
                Return ""
            End If

            iLen = GetTextLength(hWnd)
            If iLen > 0 Then
                iLen += 1
                sText = New String(Chr(0), iLen)
                iRst = SendMessageByStringA(hWnd, WM_GETTEXT, iLen, sText)
                If iRst > 0 Then
                    sText = sText.Substring(0, iRst)
                    Return sText
                End If
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Sends WM_GETTEXTLENGTH without the IsWindow check the other wrappers make. Callers such
        ''' as GetText do that check first.
        ''' </summary>
        Friend Shared Function GetTextLength(ByVal hWnd As Integer) As Integer

            Dim sEv As Integer
            sEv = SendMessageByLongA(hWnd, WM_GETTEXTLENGTH, 0, 0)
            Return sEv
        End Function
        ''' <summary>
        ''' Returns the id of the thread that created hWnd and writes the owning process id into
        ''' ProcId. The two ids are often needed together to tell whether a window belongs to this
        ''' process.
        ''' </summary>
        Friend Shared Function GetThreadProcessId(ByVal hWnd As Integer, ByRef ProcId As Integer) As Integer
            Return GetWindowThreadProcessId(hWnd, ProcId)
        End Function
        ''' <summary>
        ''' Declared without Shared, unlike every other member here, so it can only be called
        ''' through an instance of Window. lpRect is filled in place with screen coordinates, and
        ''' the result is the call's success value.
        ''' </summary>
        Friend Function GetWindowRect(ByVal lHwnd As Integer, ByRef lpRect As RECT) As Integer

            Return GetWindowRectA(lHwnd, lpRect)

        End Function
        ''' <summary>
        ''' Works like GetClassName, with the same 256-character buffer, so text longer than that
        ''' buffer comes back cut short. Use GetText when the full text of a control is needed.
        ''' </summary>
        Friend Shared Function GetWindowText(ByVal lHwnd As Integer) As String

            Dim lRst As Integer
            Dim sWinText As String

            sWinText = New String(Chr(0), 256)
            lRst = GetWindowTextA(lHwnd, sWinText, 256)
            If lRst > 0 Then
                Return sWinText.Substring(0, lRst)
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Returns the raw nonzero/zero result instead of a Boolean. Callers test it either with "=
        ''' 0" or directly in an If, where any nonzero value counts as True.
        ''' </summary>
        Friend Shared Function IsWindow(ByVal lHwnd As Integer) As Integer

            Return IsWindowA(lHwnd)
        End Function
        Friend Shared Function IsWindowVisible(ByVal lHwnd As Integer) As Integer

            Return IsWindowVisibleA(lHwnd)
        End Function
        ''' <summary>
        ''' Like the other guarded wrappers below, it returns 0 when the handle is not a window.
        ''' Here 0 is also a valid caret index, so a caller cannot tell a dead handle from the first
        ''' item.
        ''' </summary>
        Friend Shared Function ListBoxGetCaretIndex(ByVal lHwnd As Integer) As Integer

            Dim lRst As Integer

            If IsWindow(lHwnd) Then
                lRst = SendMessageByLongA(lHwnd, LB_GETCARETINDEX, 0, 0)
            Else
                Return 0
            End If
            Return lRst
        End Function
        ''' <summary>
        ''' Passes the handle through only when it is a live window. The result is the API's success
        ''' value, or 0 when the handle is invalid.
        ''' </summary>
        Friend Shared Function LockWindowUpdate(ByVal lHwnd As Integer) As Integer

            Dim lRst As Integer

            If IsWindow(lHwnd) Then
                lRst = LockWindowUpdateA(lHwnd)
            Else
                Return 0
            End If
            Return lRst
        End Function
        ''' <summary>
        ''' Posts the message without waiting for the target to handle it, unlike SendMessageLong.
        ''' It checks IsWindowA directly, which does the same as the IsWindow wrapper.
        ''' </summary>
        Friend Shared Function PostMessage(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

            Dim iRet As Integer
            If IsWindowA(hWnd) Then
                iRet = PostMessageByLong(hWnd, wMsg, wParam, lParam)
            Else
                Return 0
            End If
            Return iRet

        End Function
        ''' <summary>
        ''' Sends EM_REPLACESEL with wParam 0 and the new text. The text replaces whatever is
        ''' currently selected in the edit control, or is inserted at the caret when nothing is
        ''' selected.
        ''' </summary>
        Friend Shared Function ReplaceSelection(ByVal hWnd As Integer, ByVal sText As String) As Integer

            Dim iRet As Integer
            If IsWindowA(hWnd) Then
                iRet = SendMessageByStringA(hWnd, EM_REPLACESEL, 0, sText)
            Else
                Return 0
            End If
            Return iRet
        End Function
        ''' <summary>
        ''' A general send wrapper that waits for the target window's reply. It returns 0 when the
        ''' handle is invalid, which callers cannot tell apart from a reply of 0.
        ''' </summary>
        Friend Shared Function SendMessageLong(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
            Dim iRet As Integer
            If IsWindow(hWnd) Then
                iRet = SendMessageByLongA(hWnd, wMsg, wParam, lParam)
            Else
                Return 0
            End If
            Return iRet
        End Function

        ''' <summary>
        ''' SetFocus and SetForegroundWindow both return 0 for an invalid handle. Otherwise they
        ''' return the API result unchanged.
        ''' </summary>
        Friend Shared Function SetFocus(ByVal lHwnd As Integer) As Integer

            Dim lRst As Integer

            If IsWindowA(lHwnd) Then
                lRst = SetFocusA(lHwnd)
            Else
                Return 0
            End If
            Return lRst
        End Function
        Friend Shared Function SetForegroundWindow(ByVal lHwnd As Integer) As Integer

            Dim lRst As Integer

            If IsWindowA(lHwnd) Then
                lRst = SetForegroundWindowA(lHwnd)
            Else
                Return 0
            End If

            Return lRst
        End Function
        ''' <summary>
        ''' SendKeyDown and SendKeyUp send the key message straight to the window with lParam 0. The
        ''' key does not go through the system input queue, so the global keyboard state is not
        ''' changed. Pair the two calls so the target sees a complete press.
        ''' </summary>
        Friend Shared Sub SendKeyDown(ByVal hWnd As Integer, ByVal VirtualKey As Integer)

            If IsWindow(hWnd) = 0 Then Return
            SendMessageByLongA(hWnd, WM_KEYDOWN, VirtualKey, 0)

        End Sub
        Friend Shared Sub SendKeyUp(ByVal hWnd As Integer, ByVal VirtualKey As Integer)

            If IsWindow(hWnd) = 0 Then Return
            SendMessageByLongA(hWnd, WM_KEYUP, VirtualKey, 0)

        End Sub
        Friend Shared Sub SendMouseClick(ByVal hWnd As Integer, ByRef eButton As Integer)

        End Sub
        Friend Shared Sub SendMouseClickToCoordinate(ByVal x As Single, ByVal y As Single, ByRef eButton As Integer)

        End Sub
        ''' <summary>
        ''' Sends EM_SETSEL with start 0 and end -1. The range runs from the first character to the
        ''' end of the text.
        ''' </summary>
        Friend Shared Function SetSelection(ByVal hWnd As Integer) As Integer
            Dim iRst As Integer

            If IsWindow(hWnd) Then
                iRst = SendMessageByLongA(hWnd, EM_SETSEL, 0, -1)
            Else
                Return 0
            End If
            Return iRst

        End Function
        ''' <summary>
        ''' Unlike most wrappers here, it passes the handles through without an IsWindow check. The
        ''' result is whatever SetParentA returns.
        ''' </summary>
        Friend Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

            Return SetParentA(hWndChild, hWndNewParent)
        End Function
        ''' <summary>
        ''' bUnlock False sends WM_SETREDRAW with wParam 0, so the window stops repainting. True
        ''' sends 1, which turns repainting back on. Calls should come in pairs around a batch of
        ''' changes, because a window left with 0 does not repaint.
        ''' </summary>
        Friend Shared Function SetRedraw(ByVal lHwnd As Integer, ByVal bUnlock As Boolean) As Integer

            Dim iRet As Integer
            If IsWindow(lHwnd) Then
                If bUnlock = False Then
                    iRet = SendMessageByLongA(lHwnd, WM_SETREDRAW, 0, 0)
                Else
                    iRet = SendMessageByLongA(lHwnd, WM_SETREDRAW, 1, 0)
                End If
            Else
                Return 0
            End If
            Return iRet

        End Function
        Friend Shared Function SetText(ByVal hWnd As Integer, ByVal sText As String) As Integer

            Dim iRet As Integer
            If IsWindowA(hWnd) Then
                iRet = SendMessageByStringA(hWnd, WM_SETTEXT, 0, sText)
            Else
                Return 0
            End If
            Return iRet
        End Function
        ''' <summary>
        ''' Every SetWindowPosA call in this group passes zero coordinates and sizes together with
        ''' SWP_NOMOVE and SWP_NOSIZE. That way only the z-order and visibility change. This one
        ''' drops the window out of the topmost band without activating it.
        ''' </summary>
        Friend Shared Function SetWindowNoTopMost(ByVal hWnd As Integer) As Integer
            Return SetWindowPosA(hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWPFlag.SWP_NOACTIVATE Or SWPFlag.SWP_NOMOVE Or SWPFlag.SWP_NOSIZE)
        End Function
        ''' <summary>
        ''' Takes the window out of the topmost band and hides it in the same call. Position and
        ''' size are kept for when it is shown again.
        ''' </summary>
        Friend Shared Function SetWindowHide(ByVal hWnd As Integer) As Integer
            Return SetWindowPosA(hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWPFlag.SWP_NOACTIVATE Or SWPFlag.SWP_NOMOVE Or SWPFlag.SWP_HIDEWINDOW Or SWPFlag.SWP_NOSIZE)
        End Function
        ''' <summary>
        ''' Changes the owner through the GWL_HWNDPARENT window long rather than through SetParent.
        ''' The window stays top-level but now belongs to hwndOwner.
        ''' </summary>
        Friend Shared Function SetWindowOwner(ByVal hWnd As Integer, ByVal hwndOwner As Integer) As Integer
            Return SetWindowLongEx(hWnd, GWL_HWNDPARENT, hwndOwner)
        End Function

        Friend Shared Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

            Return SetWindowPosA(hWnd, hWndInsertAfter, x, y, cx, cy, wFlags)

        End Function

        ''' <summary>
        ''' Raises the window to the top of the z-order and shows it, without activating it. The
        ''' SetWindowPosA result is discarded.
        ''' </summary>
        Friend Shared Sub SetWindowTop(ByVal hWnd As Integer)
            SetWindowPosA(hWnd, HWND_TOP, 0, 0, 0, 0, SWPFlag.SWP_NOACTIVATE Or SWPFlag.SWP_NOMOVE Or SWPFlag.SWP_NOSIZE Or SWPFlag.SWP_SHOWWINDOW)
        End Sub
        ''' <summary>
        ''' The two topmost variants differ only in SWP_NOACTIVATE. The Activate form also gives the
        ''' window activation, while the NoActivate form leaves focus where it was.
        ''' </summary>
        Friend Shared Function SetWindowTopMostActivate(ByVal hWnd As Integer) As Integer
            Return SetWindowPosA(hWnd, HWND_TOPMOST, 0, 0, 0, 0, SWPFlag.SWP_NOMOVE Or SWPFlag.SWP_NOSIZE Or SWPFlag.SWP_SHOWWINDOW)
        End Function
        Friend Shared Function SetWindowTopMostNoActivate(ByVal hWnd As Integer) As Integer
            Return SetWindowPosA(hWnd, HWND_TOPMOST, 0, 0, 0, 0, SWPFlag.SWP_NOACTIVATE Or SWPFlag.SWP_NOMOVE Or SWPFlag.SWP_NOSIZE Or SWPFlag.SWP_SHOWWINDOW)
        End Function
        ''' <summary>
        ''' Blocks the calling thread for the given number of milliseconds. On the UI thread, the
        ''' forms stop responding for that time.
        ''' </summary>
        Friend Shared Sub Sleep(ByVal dwMilliseconds As Integer)
            SleepA(dwMilliseconds)
        End Sub

        ''' <summary>
        ''' Sends WM_WININICHANGE with "AddSigToReplyNote" as the string parameter, followed by an
        ''' explicit null terminator. A hWnd of 0 is replaced with HWND_BROADCAST, so every
        ''' top-level window receives the notice instead of just one.
        ''' </summary>
        Friend Shared Function WinIniChange(ByVal hWnd As Integer) As Integer
            Dim s As String = "AddSigToReplyNote" & vbNullChar
            If hWnd = 0 Then hWnd = HWND_BROADCAST
            Return SendMessageByRefStringA(hWnd, WM_WININICHANGE, 0, s)
        End Function

#End Region

#End Region

    End Class
#End Region

    Friend Class Controls

#Region " Label Controls, Menues and Toolbars with resources "

        ''' <summary>
        ''' Labels a form and its controls from numeric Tag values. Each Tag is read as a resource
        ''' id, and a Tag that is not numeric becomes 0 through GetTagValue. A text is assigned only
        ''' when the resource string is non-empty, so untagged controls keep their designer text.
        ''' Grids are recognised by their type name and get column headers instead of a caption. Any
        ''' exception ends the whole pass silently, leaving the remaining controls unlabelled.
        ''' </summary>
        Friend Shared Sub LabelControls(ByVal F As IControlResource)

            Dim c As Control
            Dim s As String
            Dim frm As Form

            frm = F.Formular

            Try
                s = F.GetResource(GetTagValue(frm.Tag))
                If s.Length Then
                    frm.Text = s
                End If

                For Each c In frm.Controls
                    If TypeName(c) <> "C1FlexGridClassic" Then
                        s = F.GetResource(GetTagValue(c.Tag))
                        If s.Length Then
                            c.Text = s
                        End If

                        If c.Controls.Count <> 0 Then
                            LabelControl(F, c.Controls)
                        End If
                    Else
                        LabelGridColumns(F, c)
                    End If
                Next
            Catch
            End Try

        End Sub
        ''' <summary>
        ''' Applies the same rules as LabelControls, recursing into each container's child
        ''' collection so nested controls at any depth are labelled. An exception stops only the
        ''' collection being processed when it is raised, but it also returns to the caller's loop.
        ''' </summary>
        Private Shared Sub LabelControl(ByVal F As IControlResource, ByVal Controls As System.Windows.Forms.Control.ControlCollection)
            Dim c As System.Windows.Forms.Control
            Dim s As String

            Try
                For Each c In Controls
                    If TypeName(c) <> "C1FlexGridClassic" Then
                        s = F.GetResource(GetTagValue(c.Tag))
                        If s.Length Then c.Text = s

                        If c.Controls.Count <> 0 Then
                            LabelControl(F, c.Controls)
                        End If
                    Else
                        LabelGridColumns(F, c)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The grid's Tag is a comma-separated list of resource ids, one per column, which fill
        ''' header row 0. A non-numeric or empty entry leaves that column unchanged but still uses
        ''' up its position. For example, "12,,15" sets column 0 from resource 12, skips column 1
        ''' and sets column 2 from resource 15. fg is typed Object, so TextMatrix is bound late.
        ''' </summary>
        Friend Shared Sub LabelGridColumns(ByVal F As IControlResource, ByVal fg As Object)
            Dim i As Integer
            Dim a() As String

            Try
                Dim s As String = fg.Tag
                If (Not s Is Nothing) Then
                    a = s.Split(","c)
                    For i = 0 To a.Length - 1
                        If IsNumeric(a(i)) Then
                            fg.TextMatrix(0, i) = F.GetResource(CInt(a(i)))
                        End If
                    Next
                End If
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Appends one item per Tag entry. "0" adds an empty item, and numeric ids add their
        ''' resource strings. Non-numeric entries add nothing, which shifts the indexes of the items
        ''' after them. Existing items are not cleared, so a second call adds the list again.
        ''' </summary>
        Friend Shared Sub LabelCombobox(ByVal F As IControlResource, ByVal c As ComboBox)
            Dim i As Integer
            Dim a() As String, s As String

            Try
                s = c.Tag

                If (Not s Is Nothing) Then
                    a = s.Split(","c)
                    For i = 0 To a.Length - 1
                        If a(i) = "0" Then
                            c.Items.Add("")
                        Else
                            If IsNumeric(a(i)) Then
                                c.Items.Add(F.GetResource(CInt(a(i))))
                            End If
                        End If
                    Next
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Builds the grid column's drop-down list from a comma-separated Tag and joins the entries
        ''' with "|" for ColComboList. "0" becomes a single space, numeric ids become resource
        ''' strings, and other entries are kept as literal text. For example, "3,0,Other" gives
        ''' "&lt;resource 3&gt;| |Other". A Nothing Tag returns before anything changes.
        ''' </summary>
        Friend Shared Sub LabelGridCombo(ByVal F As IControlResource, ByVal fg As Object, ByVal Col As Integer, ByVal Tag As String)
            Dim i As Integer
            Dim s() As String
            Dim sTxt As String

            If Tag Is Nothing Then
                Return
            End If
            Try
                s = Tag.Split(","c)
                For i = 0 To s.Length - 1
                    If s(i) = "0" Then
                        s(i) = " "
                    Else
                        If IsNumeric(s(i)) Then
                            s(i) = F.GetResource(CInt(s(i)))
                        End If
                    End If
                Next
                sTxt = String.Join("|", s)
                fg.ColComboList(Col) = sTxt
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Any value that IsNumeric rejects, such as an empty or Nothing Tag, maps to 0. The
        ''' resource lookup for a caption then uses id 0.
        ''' </summary>
        Private Shared Function GetTagValue(ByVal Value As String) As Integer

            If IsNumeric(Value) Then Return CInt(Value)
            Return 0

        End Function

#End Region

    End Class

    Friend Partial Class ControlsTT
#Region " Label Controls, Menues and Toolbars with resources and Tooltips for Controls "

        ''' <summary>
        ''' Works like Controls.LabelControls, but each Tag holds a ControlDescription instead of a
        ''' number. A nonzero Caption id sets the form text, formatted with CaptionParams when those
        ''' are present. A zero Caption clears the text. The form's Tag cast and the child pass
        ''' share one Try, so if the form Tag is not a ControlDescription, none of the child
        ''' controls are labelled.
        ''' </summary>
        Friend Shared Sub LabelControls(ByVal F As IControlResource, ByVal tp As ToolTip)
            Dim d As ControlDescription
            Dim s As String
            Dim frm As Form

            Try
                frm = F.Formular
                d = frm.Tag

                If Not d Is Nothing Then
                    If d.Caption Then
                        s = F.GetResource(d.Caption)
                        If d.CaptionParams Is Nothing Then
                            frm.Text = s
                        Else
                            frm.Text = String.Format(s, d.CaptionParams)
                        End If
                    Else
                        frm.Text = ""
                    End If
                End If
                LabelControl(F, frm.Controls, tp)
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Entry point for a user control, which has no Form or Tag of its own to caption. It
        ''' labels the given collection directly.
        ''' </summary>
        Friend Shared Sub LabelUserControl(ByVal F As IControlResource, ByVal Controls As System.Windows.Forms.Control.ControlCollection, ByVal tp As ToolTip)
            Try
                LabelControl(F, Controls, tp)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Sets the strip's own text from its descriptor and switches on ShowItemToolTips when a
        ''' ToolTip id is present. The strip's own tooltip text is not set here. The items get their
        ''' captions and tooltip texts through LabelMenuStrip.
        ''' </summary>
        Friend Shared Sub LabelContextMenu(ByVal F As IControlResource, ByVal ms As ContextMenuStrip)
            Dim d As ControlDescription = Nothing
            Dim s As String = ""

            Try
                d = ms.Tag
                If Not d Is Nothing Then
                    If d.Caption Then
                        s = F.GetResource(d.Caption)
                        If d.CaptionParams Is Nothing Then
                            ms.Text = s
                        Else
                            ms.Text = String.Format(s, d.CaptionParams)
                        End If
                    Else
                        ms.Text = ""
                    End If
                    If d.ToolTip Then
                        ms.ShowItemToolTips = True
                    End If
                End If
                If ms.Items.Count > 0 Then
                    LabelMenuStrip(F, ms.Items)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Dispatches on the exact type name. A class derived from ComboBox therefore falls into
        ''' the general branch and keeps its Tag as a ControlDescription. Menu and tool strips are
        ''' recursed through their Items, because their entries are not child controls. All other
        ''' controls recurse through Controls. A zero ToolTip id leaves any tooltip already set on
        ''' the control unchanged. The first exception is logged and ends the loop for the rest of
        ''' that collection.
        ''' </summary>
        Private Shared Sub LabelControl(ByVal F As IControlResource, ByVal Controls As System.Windows.Forms.Control.ControlCollection, ByVal tp As ToolTip)
            Dim c As System.Windows.Forms.Control = Nothing
            Dim d As ControlDescription
            Dim IsMenu As Boolean
            Dim IsToolB As Boolean
            Dim MS As MenuStrip = Nothing
            Dim TS As ToolStrip = Nothing
            Dim Txt As String = ""
            Dim [ctype] As String = ""

            Try
                d = Nothing
                For Each c In Controls
                    [ctype] = TypeName(c)
                    IsMenu = ([ctype] = "MenuStrip")
                    IsToolB = ([ctype] = "ToolStrip")

                    Select Case [ctype]
                        Case "ComboBox" : LabelComboBox(F, c, tp)
                        Case "C1FlexGridClassic" : LabelGridColumns(F, c, tp)
                        Case Else
                            ' Tag is converted to ControlDescription here. A tag of any other
                            ' non-Nothing type throws, and that exception ends this collection's
                            ' loop in the Catch below.
                            d = c.Tag
                            ' MS and TS are only assigned on this path. The same IsMenu or IsToolB
                            ' flag later decides which of them is read, so the one used always
                            ' matches the current control.
                            If IsMenu Then
                                MS = c
                            ElseIf IsToolB Then
                                TS = c
                            End If
                            If Not d Is Nothing Then
                                If d.Caption Then
                                    Txt = F.GetResource(d.Caption)
                                    If d.CaptionParams Is Nothing Then
                                        c.Text = Txt
                                    Else
                                        c.Text = String.Format(Txt, d.CaptionParams)
                                    End If
                                Else
                                    c.Text = ""
                                End If
                                If d.ToolTip Then
                                    tp.SetToolTip(c, F.GetResource(d.ToolTip))
                                End If
                            End If
                            If IsMenu Then
                                If MS.Items.Count > 0 Then
                                    LabelMenuStrip(F, MS.Items)
                                End If
                            ElseIf IsToolB Then
                                If TS.Items.Count > 0 Then
                                    LabelToolStrip(F, TS.Items)
                                End If
                            Else
                                If c.Controls.Count <> 0 Then
                                    LabelControl(F, c.Controls, tp)
                                End If
                            End If
                    End Select
                Next
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Labels tool strip items recursively. Unlike the control path, a zero ToolTip id clears
        ''' ToolTipText, so every tagged item ends up with either a resource tooltip or none. Items
        ''' without a descriptor are still searched for drop-down children and combo boxes.
        ''' </summary>
        Private Shared Sub LabelToolStrip(ByVal F As IControlResource, ByVal Controls As ToolStripItemCollection)
            Dim t As ToolStripItem
            Dim tb As ToolStripDropDownButton = Nothing
            Dim ti As ToolStripDropDownItem = Nothing
            Dim tc As ToolStripComboBox = Nothing
            Dim d As ControlDescription
            Dim s As String = ""

            Try
                For Each t In Controls
                    d = t.Tag
                    If Not d Is Nothing Then
                        If d.Caption Then
                            s = F.GetResource(d.Caption)
                            If d.CaptionParams Is Nothing Then
                                t.Text = s
                            Else
                                t.Text = String.Format(s, d.CaptionParams)
                            End If
                        Else
                            t.Text = ""
                        End If
                        If d.ToolTip Then
                            t.ToolTipText = F.GetResource(d.ToolTip)
                        Else
                            t.ToolTipText = ""
                        End If

                    End If
                    ' ToolStripDropDownButton derives from ToolStripDropDownItem, so it is tested
                    ' first. Both branches recurse in the same way.
                    If TypeOf t Is ToolStripDropDownButton Then
                        tb = t
                        If tb.HasDropDownItems Then
                            LabelToolStrip(F, tb.DropDownItems)
                        End If
                    ElseIf TypeOf t Is ToolStripDropDownItem Then
                        ti = t
                        If ti.HasDropDownItems Then
                            LabelToolStrip(F, ti.DropDownItems)
                        End If
                    ElseIf TypeOf t Is ToolStripComboBox Then
                        tc = t
                        ' The embedded ComboBox is labelled with a Nothing ToolTip, so
                        ' LabelComboBox only fills the items and skips the tooltip step.
                        LabelComboBox(F, tc.ComboBox, Nothing)
                    End If
                Next
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Walks the items by index and handles only ToolStripMenuItem entries. Separators and
        ''' other item types are skipped along with any children they have. Captions and tooltips
        ''' follow the same rules as LabelToolStrip, and sub-menus are handled recursively.
        ''' </summary>
        Private Shared Sub LabelMenuStrip(ByVal F As IControlResource, ByVal Controls As ToolStripItemCollection)
            Dim t As ToolStripMenuItem
            Dim d As ControlDescription
            Dim s As String = ""
            Dim i As Integer

            Try
                For i = 0 To Controls.Count - 1
                    If TypeOf Controls(i) Is ToolStripMenuItem Then
                        t = Controls(i)
                        d = t.Tag
                        If Not d Is Nothing Then
                            If d.Caption Then
                                s = F.GetResource(d.Caption)
                                If d.CaptionParams Is Nothing Then
                                    t.Text = s
                                Else
                                    t.Text = String.Format(s, d.CaptionParams)
                                End If
                            Else
                                t.Text = ""
                            End If
                            If d.ToolTip Then
                                t.ToolTipText = F.GetResource(d.ToolTip)
                            Else
                                t.ToolTipText = ""
                            End If
                        End If

                        If t.HasDropDownItems Then
                            LabelMenuStrip(F, t.DropDownItems)
                        End If
                    End If
                Next
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try

        End Sub

        ''' <summary>
        ''' The grid's Tag is a GridColDescription. Its ToolTip id covers the whole grid, and its
        ''' Caption array holds one resource id per column for header row 0. A zero id leaves that
        ''' column's header unchanged.
        ''' </summary>
        Friend Shared Sub LabelGridColumns(ByVal F As IControlResource, ByVal fg As Object, ByVal tp As ToolTip)
            Dim d As GridColDescription
            Dim i As Integer

            Try
                d = fg.Tag
                If Not d Is Nothing Then
                    If d.ToolTip Then
                        tp.SetToolTip(fg, F.GetResource(d.ToolTip))
                    End If
                    For i = 0 To d.Caption.Length - 1
                        If d.Caption(i) Then
                            fg.TextMatrix(0, i) = F.GetResource(d.Caption(i))
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Reads the Caption array of a GridColDescription in Tag and adds one item per entry. An
        ''' id of 0 adds an empty item, so item indexes always match array positions. The tooltip is
        ''' set only when both an id and a ToolTip object are given. Items are appended, not
        ''' replaced, and any error is discarded.
        ''' </summary>
        Friend Shared Sub LabelComboBox(ByVal F As IControlResource, ByVal c As ComboBox, ByVal tp As ToolTip)
            Dim i As Integer
            Dim d As GridColDescription

            Try
                d = c.Tag
                If (Not d Is Nothing) Then
                    If d.ToolTip AndAlso Not tp Is Nothing Then
                        tp.SetToolTip(c, F.GetResource(d.ToolTip))
                    End If
                    For i = 0 To d.Caption.Length - 1
                        If d.Caption(i) = 0 Then
                            c.Items.Add("")
                        Else
                            c.Items.Add(F.GetResource(d.Caption(i)))
                        End If
                    Next
                End If
            Catch
            End Try
        End Sub

#End Region

    End Class

End Class
