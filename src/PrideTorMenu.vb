''' <summary>
''' Builds and removes an Office CommandBar for an Outlook explorer or inspector window and fills it
''' with buttons. Commandbar reuses a bar whose name starts with the menu's bar name. Otherwise it
''' adds a temporary bar at the top, restores its saved position from the current user's settings,
''' and then calls Create on each control that ThisApp.Menu.GetControls returns. Button finds or
''' adds its CommandBarButton by a tag built from the bar and button names. It forwards clicks to
''' ThisApp.Menu.ButtonClick as a RibbonControl, an IRibbonControl made from the window and the
''' button name. Disposing the bar deletes its Office controls and the bar itself.
''' </summary>
Friend Class PrideTorMenu
	
	''' <summary>
	''' A fixed IRibbonControl whose Id and Tag are empty strings rather than Nothing when the
	''' source value is null or empty.
	''' </summary>
	Friend Class RibbonControl
		Implements Microsoft.Office.Core.IRibbonControl
		
		Private _Context As Object
		Private _Id As String = ""
		Private _Tag As String = ""
		
		Friend Sub New(ByVal Control As Microsoft.Office.Core.IRibbonControl)
			Try
				' If Control is Nothing this access throws and is logged, leaving Context as
				' Nothing and Id and Tag empty.
				_Context = Control.Context
				If Not String.IsNullOrEmpty(Control.Id) Then
					_Id = Control.Id
				End If
				If Not String.IsNullOrEmpty(Control.Tag) Then
					_Tag = Control.Tag
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		Friend Sub New(ByVal Context As Object, ByVal Id As String, ByVal Tag As String)
			Try
				_Context = Context
				If Not String.IsNullOrEmpty(Id) Then
					_Id = Id
				End If
				If Not String.IsNullOrEmpty(Tag) Then
					_Tag = Tag
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		Public ReadOnly Property Context() As Object Implements Microsoft.Office.Core.IRibbonControl.Context
			Get
				Return _Context
			End Get
		End Property
		
		Public ReadOnly Property Id() As String Implements Microsoft.Office.Core.IRibbonControl.Id
			Get
				Return _Id
			End Get
		End Property
		
		Public ReadOnly Property Tag() As String Implements Microsoft.Office.Core.IRibbonControl.Tag
			Get
				Return _Tag
			End Get
		End Property
		
	End Class
	
	
	''' <summary>
	''' Each bar item implements this: Create adds the item to the given bar or binds to one already
	''' there, and Visible reads or sets the Office control.
	''' </summary>
	Friend Interface IControl
		Property Visible() As Boolean
		Sub Create(ByVal Bar As Microsoft.Office.Core.CommandBar)
	End Interface
	
	Friend Class Commandbar
		Implements IDisposable
		
		Private _ParentPtr As PrideTor.IOutlookWindow
		Private _MsBar As Microsoft.Office.Core.CommandBar
		Private Const SECTION_KEY As String = "Commandbar"
		Private _BarName As String = ""
		Private _IsActive As Boolean
		''' <summary>
		''' A 1-based VB Collection that can be read by index or key; RemoveBar disposes each entry
		''' as IDisposable and then replaces it with an empty Collection.
		''' </summary>
		Private _Controls As Collection
		
		
		Friend Sub New(ByVal lParentPtr As PrideTor.IOutlookWindow)
			Try
				_ParentPtr = lParentPtr
				_Controls = New Collection
				' Starts True, so Dispose removes the bar unless IsActive was set False; setting
				' it False also stops Button clicks from being forwarded.
				_IsActive = True
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		Protected disposed As Boolean = False
		
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposed Then
				If disposing Then
					Try
						' release unmanaged ressources
						If _IsActive = True Then
							RemoveBar()
						End If
						' Release other managed objects 
						_MsBar = Nothing
						If Not _Controls Is Nothing Then
							_Controls = Nothing
						End If
						If Not _ParentPtr Is Nothing Then
							_ParentPtr = Nothing
						End If
					Catch ex As Exception
						PrideTor.Log.WriteMsg(ex)
					End Try
				End If
			End If
			' Set even on the disposing False path, so any later Dispose call does nothing.
			Me.disposed = True
		End Sub
		
		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
		
		Friend ReadOnly Property IsInspector() As Boolean
			Get
				' The null-conditional access makes a missing parent give False instead of
				' throwing, unlike CreateBar and GetRegistryKey, which read the parent's own
				' IsInspector.
				Return (TypeOf _ParentPtr?.MsWindow Is Microsoft.Office.Interop.Outlook.Inspector)
			End Get
		End Property
		
		Friend Function CreateBar() As Microsoft.Office.Core.CommandBar
			Dim exists As Boolean
			Dim Bars As Microsoft.Office.Core.CommandBars = Nothing
			Dim Bar As Microsoft.Office.Core.CommandBar = Nothing
			Try
				If _ParentPtr.IsInspector Then
					Bars = CType(_ParentPtr.MsWindow, Microsoft.Office.Interop.Outlook.Inspector).CommandBars
				Else
					Bars = CType(_ParentPtr.MsWindow, Microsoft.Office.Interop.Outlook.Explorer).CommandBars
				End If
				For Each Bar In Bars
					' The first bar whose name starts with CommandbarName, ignoring case, is
					' reused as it is, and its saved position is not applied again.
					If Bar.Name.StartsWith(ThisApp.Menu.CommandbarName, StringComparison.OrdinalIgnoreCase) Then
						exists = True
						_BarName = Bar.Name
						_IsActive = True
						Exit For
					End If
				Next
				
				If exists = False Then
					_BarName = ThisApp.DisplayName & PrideTorOutlook.GetNextKey()
					' The fourth argument makes the bar temporary; _BarName keeps this generated
					' name so RemoveBar can later find the bar through a CommandBars collection.
					Bar = Bars.Add(_BarName, Microsoft.Office.Core.MsoBarPosition.msoBarTop, , True)
					LoadPosition(Bar)
				End If
				_MsBar = Bar
				Bar.Visible = True
				' Controls are also created on a reused bar; Button.Create first looks for a
				' control with its tag and only adds one if none is found.
				For Each Ctrl As PrideTorMenu.IControl In ThisApp.Menu.GetControls(Me)
					Ctrl.Create(Bar)
				Next
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
			' After a logged exception, whatever Bar holds at that point is returned, which may be
			' Nothing, and _MsBar may not have been set.
			Return Bar
		End Function
		
		Friend ReadOnly Property MsBar() As Microsoft.Office.Core.CommandBar
			Get
				Return _MsBar
			End Get
		End Property
		
		Friend Property IsActive() As Boolean
			Get
				Return _IsActive
			End Get
			Set(ByVal Value As Boolean)
				_IsActive = Value
			End Set
		End Property
		
		Default Friend ReadOnly Property Control(ByVal Index As Integer) As PrideTorMenu.IControl
			Get
				' The Collection is 1-based; an Index above Count returns Nothing, but zero or a
				' negative Index still reaches the Collection and throws.
				If _Controls.Count >= Index Then
					Return CType(_Controls(Index), PrideTorMenu.IControl)
				Else
					Return Nothing
				End If
			End Get
		End Property
		
		Default Friend ReadOnly Property Control(ByVal Key As String) As PrideTorMenu.IControl
			Get
				If _Controls.Contains(Key) Then
					Return CType(_Controls(Key), PrideTorMenu.IControl)
				Else
					Return Nothing
				End If
			End Get
		End Property
		
		Friend ReadOnly Property Parent() As PrideTor.IOutlookWindow
			Get
				Return _ParentPtr
			End Get
		End Property
		
		Friend Function GetRegistryKey() As String
			If Parent.IsInspector = False Then
				' Explorer and inspector windows keep separate saved bar positions under the "e_"
				' and "i_" keys.
				Return "e_" & SECTION_KEY
			Else
				Return "i_" & SECTION_KEY
			End If
		End Function
		
		Private Sub LoadPosition(ByVal Bar As Microsoft.Office.Core.CommandBar)
			Try
				Dim Content() As String
				' The stored bytes decode to a string holding position, left and row index
				' separated by null characters.
				Dim Buf() As Byte = CType(PrideTor.Registry.CurrentUser.AppSettings.GetValue(Me.GetRegistryKey), Byte())
				If Not Buf Is Nothing Then
					Dim data As String = PrideTor.Convert.ByteToString(Buf)
					If data.Length <> 0 Then
						Content = Split(data, vbNullChar)
						' Three fields split into an array with UBound 2; any other count leaves
						' the bar where Office placed it.
						If UBound(Content) <> 2 Then Exit Sub
						Bar.Position = CType(Content(0), Microsoft.Office.Core.MsoBarPosition)
						Bar.Left = CInt(Content(1))
						Bar.RowIndex = CInt(Content(2))
					End If
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		''' <summary>
		''' Without Bars the cached _MsBar is removed; with Bars the bar is looked up by _BarName
		''' instead. Errors are swallowed without logging, and the Finally block clears the control
		''' list and _MsBar either way.
		''' </summary>
		Friend Sub RemoveBar(Optional ByVal Bars As Microsoft.Office.Core.CommandBars = Nothing)
			Dim Bar As Microsoft.Office.Core.CommandBar
			Try
				If Bars Is Nothing Then
					Bar = _MsBar
				Else
					Bar = Bars.Item(_BarName)
				End If
				RemoveAllControlsAndDeleteBar(Bar)
				Dim DisposableObject As IDisposable
				If _Controls Is Nothing = False AndAlso _Controls.Count > 0 Then
					For Each DisposableObject In _Controls
						DisposableObject.Dispose()
					Next
				End If
			Catch
			Finally
				_Controls = New Collection()
				_MsBar = Nothing
			End Try
		End Sub
		
		Private Sub RemoveAllControlsAndDeleteBar(ByRef Bar As Microsoft.Office.Core.CommandBar)
			Try
				If Bar Is Nothing = False Then
					Dim Ctrls As Microsoft.Office.Core.CommandBarControls = Bar.Controls
					Dim I As Integer
					If Ctrls Is Nothing = False Then
						' Deleting from Count down to 1 keeps the indexes that are still to be
						' visited valid while items are removed; Delete(False) removes each
						' control for good.
						For I = Ctrls.Count To 1 Step -1
							Ctrls(I).Delete(False)
						Next
					End If
					Bar.Delete()
					' Bar is passed ByRef, so this also clears the caller's variable.
					Bar = Nothing
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
	End Class
	
	''' <summary>
	''' A CommandBarButton whose caption and tooltip come from resource ids, where an id of 0 leaves
	''' the text unset.
	''' </summary>
	Friend Class Button
		Implements IDisposable
		Implements PrideTorMenu.IControl
		
		Private _ParentPtr As PrideTorMenu.Commandbar
		Private _MyControl As PrideTorMenu.RibbonControl
		Private WithEvents _MsoControl As Microsoft.Office.Core.CommandBarButton
		Private Const _Type As Microsoft.Office.Core.MsoControlType = Microsoft.Office.Core.MsoControlType.msoControlButton
		
		Private _Name As String = ""
		Private _BeginGroup As Boolean
		Private _Style As Microsoft.Office.Core.MsoButtonStyle
		Private _TagCaption As Integer
		Private _TagTooltip As Integer
		
		Friend Sub New(ByVal lParentPtr As PrideTorMenu.Commandbar, ByVal Name As String, ByVal BeginGroup As Boolean, ByVal TagCaption As Integer, ByVal TagTooltip As Integer, Optional ByVal Style As Microsoft.Office.Core.MsoButtonStyle = Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption)
			Try
				_ParentPtr = lParentPtr
				_Name = Name
				_BeginGroup = BeginGroup
				_Style = Style
				_TagCaption = TagCaption
				_TagTooltip = TagTooltip
				' Built once per button: Context is the parent window, Id is the button name and
				' Tag is empty, and this object is what the click handler receives.
				_MyControl = New RibbonControl(_ParentPtr.Parent.MsWindow, _Name, "")
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		Protected disposed As Boolean = False
		
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposed Then
				If disposing Then
					Try
						' Release other managed objects 
						_ParentPtr = Nothing
						_MsoControl = Nothing
					Catch ex As Exception
						PrideTor.Log.WriteMsg(ex)
					End Try
				End If
			End If
			Me.disposed = True
		End Sub
		
		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
		
		''' <summary>
		''' Clicks are forwarded only while the parent bar is active; errors are logged and shown in
		''' a message box, and a full garbage collection runs after every click.
		''' </summary>
		Private Sub ButtonClick(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _MsoControl.Click
			Try
				With _ParentPtr
					If .IsActive = True Then
						Dim oWin As Object = .Parent.MsWindow
						ThisApp.Menu.ButtonClick(_MyControl, CancelDefault)
					End If
				End With
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
				MsgBox(ex.Message, MsgBoxStyle.Information)
			Finally
				GC.Collect()
			End Try
		End Sub
		
		Friend Sub Create(ByVal Bar As Microsoft.Office.Core.CommandBar) Implements PrideTorMenu.IControl.Create
			' For example, bar "Bar1" and button "Save" give the tag "Bar1_Save"; a control found
			' by this tag is kept as it is, and a failed lookup is ignored.
			Dim CeName As String = Bar.Name & "_" & _Name
			Try
				_MsoControl = CType(Bar.FindControl(Tag:=CeName), Microsoft.Office.Core.CommandBarButton)
			Catch
			End Try
			Try
				If _MsoControl Is Nothing Then
					_MsoControl = CType(Bar.Controls.Add(Type:=_Type, Parameter:=CeName, Temporary:=True), Microsoft.Office.Core.CommandBarButton)
					' An Integer used as a condition is True when nonzero, so a resource id of 0
					' skips the caption; the tooltip below follows the same rule.
					If _TagCaption Then
						_MsoControl.Caption = ThisApp.Menu.GetResource(_TagCaption)
					End If
					If _TagTooltip Then
						_MsoControl.TooltipText = ThisApp.Menu.GetResource(_TagTooltip)
					End If
					_MsoControl.Tag = CeName
					_MsoControl.BeginGroup = _BeginGroup
					_MsoControl.Style = _Style
					_MsoControl.Visible = True
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		Friend ReadOnly Property Name() As String
			Get
				Return _Name
			End Get
		End Property
		
		Friend Property Enabled() As Boolean
			Get
				' Until Create has bound an Office control, Enabled and Visible read False and
				' ignore writes.
				If Not _MsoControl Is Nothing Then
					Return _MsoControl.Enabled
				Else
					Return False
				End If
			End Get
			Set(ByVal Value As Boolean)
				If Not _MsoControl Is Nothing Then
					_MsoControl.Enabled = Value
				End If
			End Set
		End Property
		
		Property Visible() As Boolean Implements PrideTorMenu.IControl.Visible
			Get
				If Not _MsoControl Is Nothing Then
					Return _MsoControl.Visible
				Else
					Return False
				End If
			End Get
			Set(ByVal Value As Boolean)
				If Not _MsoControl Is Nothing Then
					_MsoControl.Visible = Value
				End If
			End Set
		End Property
	End Class
End Class
