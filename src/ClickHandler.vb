' Intercepts Outlook's Reply All in two ways: through the ReplyAll event of the single selected
' item, and through the Reply All command bar button. The item events build a ReplyHandler,
' optionally show its dialog, and edit the reply unless the user cancelled. A button click runs
' CallbackReplyAll, which may prompt and then passes the handler to a timer. Timer_Elapsed then
' creates the reply itself and edits it. _RhForTimer, _calledByCmdBar and _IgnoreClick are shared
' by the click, the callback and the timer, and only Timer_Elapsed resets them.
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

Friend Class ClickHandler

	Private WithEvents _Timer As New PrideTorTask.Timer
	Private WithEvents _ReplyAll As Office.CommandBarButton = Nothing
	''' <summary>
	''' Set by ReplyAll_Click. It tells Timer_Elapsed to re-execute the button instead of building
	''' the reply from the current item.
	''' </summary>
	Private _calledByCmdBar As Boolean
	''' <summary>
	''' At most one of these five item fields is set at a time. Because they are WithEvents,
	''' assigning one attaches its ReplyAll handler, and clearing it detaches that handler.
	''' </summary>
	Private WithEvents _Mail As Outlook.MailItem = Nothing
	Private WithEvents _Meeting As Outlook.MeetingItem = Nothing
	Private WithEvents _Post As Outlook.PostItem = Nothing
	Private WithEvents _Sharing As Outlook.SharingItem = Nothing
	Private WithEvents _Task As Outlook.TaskItem = Nothing
	''' <summary>
	''' True while Timer_Elapsed runs. When the button is re-executed, the Click it raises then
	''' makes CallbackReplyAll return False at once, so Outlook's own Reply All runs.
	''' </summary>
	Private _IgnoreClick As Boolean
	''' <summary>
	''' Holds the handler between CallbackReplyAll and Timer_Elapsed, which owns and disposes it.
	''' </summary>
	Private _RhForTimer As ReplyHandler = Nothing

	''' <summary>
	''' Returns True only for the five item types that have ReplyAll handlers here. A missing
	''' current item returns False.
	''' </summary>
	Private Function IsSupportedItem() As Boolean
		Dim olItem = PrideTor.Outlook.GetCurrentItem
		If olItem Is Nothing Then Return False
		If TypeOf olItem Is Outlook.MailItem Then Return True
		If TypeOf olItem Is Outlook.MeetingItem Then Return True
		If TypeOf olItem Is Outlook.PostItem Then Return True
		If TypeOf olItem Is Outlook.SharingItem Then Return True
		If TypeOf olItem Is Outlook.TaskItem Then Return True
		Return False
	End Function

	''' <summary>
	''' Clears all five item fields first. It sets one only when the explorer has exactly one item
	''' selected, so passing Nothing just detaches every item event.
	''' </summary>
	Friend Sub SetFirstSelected(ByVal Exp As Outlook.Explorer)
		_Mail = Nothing
		_Meeting = Nothing
		_Post = Nothing
		_Sharing = Nothing
		_Task = Nothing
		If Exp IsNot Nothing Then
			Dim olSelection = PrideTor.Outlook.GetExplorerSelection(Exp)
			If olSelection IsNot Nothing AndAlso olSelection.Count = 1 Then
				Dim oItem = olSelection.Item(1)
				If TypeOf oItem Is Outlook.MailItem Then
					_Mail = DirectCast(oItem, Outlook.MailItem)
				ElseIf TypeOf oItem Is Outlook.MeetingItem Then
					_Meeting = DirectCast(oItem, Outlook.MeetingItem)
				ElseIf TypeOf oItem Is Outlook.PostItem Then
					_Post = DirectCast(oItem, Outlook.PostItem)
				ElseIf TypeOf oItem Is Outlook.SharingItem Then
					_Sharing = DirectCast(oItem, Outlook.SharingItem)
				ElseIf TypeOf oItem Is Outlook.TaskItem Then
					_Task = DirectCast(oItem, Outlook.TaskItem)
				End If
			End If
		End If
		GC.Collect()
	End Sub

	Friend Sub SetReplyButton(ByVal Bars As Object)
		Try
			If Bars Is Nothing Then Return
			' The lookup is late-bound on Bars. On any error it is only logged, and the previous
			' button stays attached.
			_ReplyAll = Bars.FindControl(, 355)
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		End Try
	End Sub

	''' <summary>
	''' Outlook raises this before it creates the reply, and Cancel is passed back by reference. A
	''' locked handler lets the default reply go ahead unprompted. Otherwise the dialog may set
	''' Cancel, and the reply message is only edited when it stays False.
	''' </summary>
	Private Sub Mail_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _Mail.ReplyAll
		Dim Dlg As ReplyHandler.ReplyDialog = Nothing
		Dim Handler As ReplyHandler = Nothing
		Try
			Handler = New ReplyHandler(_Mail, Response)
			If Handler.Locked Then
				Cancel = False
				Return
			End If
			If Handler.DoPrompt Then
				Dlg = Handler.GetReplyDialog
				Dlg.Display(Handler, Cancel)
			End If
			If Cancel = False Then
				Handler.EditReplyMessage()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			If Handler IsNot Nothing Then
				Handler.Dispose()
				Handler = Nothing
			End If
			Dlg = Nothing
			GC.Collect()
		End Try
	End Sub
	''' <summary>
	''' Same flow as Mail_ReplyAll, for meeting items.
	''' </summary>
	Private Sub Meeting_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _Meeting.ReplyAll
		Dim Dlg As ReplyHandler.ReplyDialog = Nothing
		Dim Handler As ReplyHandler = Nothing
		Try
			Handler = New ReplyHandler(_Meeting, Response)
			If Handler.Locked Then
				Cancel = False
				Return
			End If
			If Handler.DoPrompt Then
				Dlg = Handler.GetReplyDialog
				Dlg.Display(Handler, Cancel)
			End If
			If Cancel = False Then
				Handler.EditReplyMessage()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			If Handler IsNot Nothing Then
				Handler.Dispose()
				Handler = Nothing
			End If
			Dlg = Nothing
			GC.Collect()
		End Try
	End Sub
	''' <summary>
	''' Same flow as Mail_ReplyAll, for post items.
	''' </summary>
	Private Sub Post_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _Post.ReplyAll
		Dim Dlg As ReplyHandler.ReplyDialog = Nothing
		Dim Handler As ReplyHandler = Nothing
		Try
			Handler = New ReplyHandler(_Post, Response)
			If Handler.Locked Then
				Cancel = False
				Return
			End If
			If Handler.DoPrompt Then
				Dlg = Handler.GetReplyDialog
				Dlg.Display(Handler, Cancel)
			End If
			If Cancel = False Then
				Handler.EditReplyMessage()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			If Handler IsNot Nothing Then
				Handler.Dispose()
				Handler = Nothing
			End If
			Dlg = Nothing
			GC.Collect()
		End Try
	End Sub
	''' <summary>
	''' Same flow as Mail_ReplyAll, for sharing items.
	''' </summary>
	Private Sub Sharing_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _Sharing.ReplyAll
		Dim Dlg As ReplyHandler.ReplyDialog = Nothing
		Dim Handler As ReplyHandler = Nothing
		Try
			Handler = New ReplyHandler(_Sharing, Response)
			If Handler.Locked Then
				Cancel = False
				Return
			End If
			If Handler.DoPrompt Then
				Dlg = Handler.GetReplyDialog
				Dlg.Display(Handler, Cancel)
			End If
			If Cancel = False Then
				Handler.EditReplyMessage()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			If Handler IsNot Nothing Then
				Handler.Dispose()
				Handler = Nothing
			End If
			Dlg = Nothing
			GC.Collect()
		End Try
	End Sub
	''' <summary>
	''' Same flow as Mail_ReplyAll, for task items.
	''' </summary>
	Private Sub Task_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _Task.ReplyAll
		Dim Dlg As ReplyHandler.ReplyDialog = Nothing
		Dim Handler As ReplyHandler = Nothing
		Try
			Handler = New ReplyHandler(_Task, Response)
			If Handler.Locked Then
				Cancel = False
				Return
			End If
			If Handler.DoPrompt Then
				Dlg = Handler.GetReplyDialog
				Dlg.Display(Handler, Cancel)
			End If
			If Cancel = False Then
				Handler.EditReplyMessage()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			If Handler IsNot Nothing Then
				Handler.Dispose()
				Handler = Nothing
			End If
			Dlg = Nothing
			GC.Collect()
		End Try
	End Sub

	''' <summary>
	''' Setting CancelDefault to True stops Outlook's own action; the timer performs the reply later
	''' instead.
	''' </summary>
	Private Sub ReplyAll_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles _ReplyAll.Click
		Try
			_calledByCmdBar = True
			CancelDefault = CallbackReplyAll()
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			MsgBox(ex.Message, MsgBoxStyle.Information)
		Finally
			' A reply handed to the timer still needs the flag; Timer_Elapsed clears it then.
			If _RhForTimer Is Nothing Then _calledByCmdBar = False
		End Try
	End Sub

	''' <summary>
	''' A False result lets Outlook's default Reply All run, and True suppresses it. If the prompt
	''' is shown and the user picks reply, doReply is True, the handler goes to the timer and the
	''' result is True. If the user cancels, the result is also True, so no reply happens at all.
	''' With no prompt, doReply stays False and the default reply runs without editing.
	''' </summary>
	Friend Function CallbackReplyAll() As Boolean
		If _IgnoreClick Then Return False
		Dim Dlg As ReplyHandler.ReplyDialog = Nothing
		Dim Handler As ReplyHandler = Nothing
		Try
			If Not IsSupportedItem() Then
				'go to base class
				Return False
			End If
			If PrideTorLicense.License.IsDemoExpiredOrLocked(False, True) Then
				CallbackReplyAll = False
				Exit Function
			End If
			' Detaches item events so the reply that the timer issues later is not handled a
			' second time by the item handlers.
			SetFirstSelected(Nothing)
			Handler = New ReplyHandler
			Dim cancel As Boolean
			Dim doReply = False
			If Handler.DoPrompt Then
				'prompt user
				Dlg = Handler.GetReplyDialog
				Dlg.Display(Handler, doReply, cancel)
			End If
			If cancel Then CallbackReplyAll = True : Exit Function
			If Not doReply Then CallbackReplyAll = False : Exit Function
			CallbackReplyAll = True
			_RhForTimer = Handler
			' Deferring the reply lets this Click return and cancel the default action before the
			' reply is issued again.
			_Timer.Start(100, False, False)
		Catch
			' Clearing _RhForTimer lets the Finally below dispose the handler before the exception
			' is rethrown.
			_Timer.Stopp()
			_RhForTimer = Nothing
			Throw
		Finally
			' The handler handed to the timer is disposed by Timer_Elapsed.
			If Handler IsNot Nothing AndAlso Handler IsNot _RhForTimer Then
				Handler.Dispose()
				Handler = Nothing
			End If
			Dlg = Nothing
			GC.Collect()
		End Try
	End Function

	''' <summary>
	''' Runs once after the callback and issues the reply outside the original click.
	''' </summary>
	Private Sub Timer_Elapsed() Handles _Timer.Elapsed
		Dim silent = False
		Dim fromInspector = False
		Dim oItem = Nothing
		Dim oReply = Nothing
		Try
			_IgnoreClick = True
			SetFirstSelected(Nothing)
			' When not called from the command bar, the reply is built from the current item
			' here. While silent is True, errors are only logged and no message box is shown.
			If Not _calledByCmdBar Then
				silent = True
				' The original item is closed with save only when it came from an inspector and
				' the user's preference asks for it. Errors from that close are ignored.
				oItem = PrideTor.Outlook.GetCurrentItem(fromInspector)
				If oItem IsNot Nothing Then
					oReply = oItem.ReplyAll
					If oReply IsNot Nothing Then
						oReply.Display()
						If fromInspector AndAlso DoCloseOriginalMessage() Then
							Try
								oItem.Close(Outlook.OlInspectorClose.olSave)
							Catch ex As Exception
							End Try
						End If
					End If
				End If
				' Cleared before editing, so failures in EditReplyMessage are shown to the user.
				silent = False
				If oReply IsNot Nothing Then
					_RhForTimer.EditReplyMessage()
				End If
			Else
				' Re-executing the button raises Click again. _IgnoreClick makes that pass through
				' to Outlook's default reply, and the new reply is then edited.
				_ReplyAll.Execute()
				_RhForTimer.EditReplyMessage()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
			If Not silent Then
				MsgBox(ex.Message, MsgBoxStyle.Information)
			End If
		Finally
			' Always releases the handler and resets both flags, so the next click is processed
			' normally.
			If _RhForTimer IsNot Nothing Then
				_RhForTimer.Dispose()
				_RhForTimer = Nothing
			End If
			GC.Collect()
			_calledByCmdBar = False
			_IgnoreClick = False
		End Try
	End Sub

	''' <summary>
	''' Reads the CloseOrig value from the current user's Outlook Preferences key for the running
	''' version. For example, if Version gives 16, the key is
	''' Software\Microsoft\Office\16.0\Outlook\Preferences. A nonzero integer gives True. A missing
	''' value, a value that is not an integer, or an error falls through to the default False.
	''' </summary>
	Private Function DoCloseOriginalMessage() As Boolean
		Try
			Dim Ver = PrideTor.Outlook.Version
			Dim Key = String.Format("Software\Microsoft\Office\{0}.0\Outlook\Preferences", Ver)
			Dim ValueName = "CloseOrig"
			Dim Value = PrideTor.Registry.CurrentUser.GetValue(Key, ValueName)
			Dim Int As Integer
			If Value IsNot Nothing AndAlso Integer.TryParse(Value.ToString, Int) Then
				Return Int <> 0
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		End Try
	End Function

End Class
