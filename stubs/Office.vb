' Stand-in for the mail client's shared Office interop assembly Microsoft.Office.Core: only the members ReplyAll calls.
' Plain .NET classes, no COM. Command bars live in memory; CommandBarControl.Execute() raises Click like a user click.

Namespace Microsoft.Office.Core

    ''' <summary>
    ''' Imitates Office command bars, ribbon interfaces, language settings and the add-in list as
    ''' in-memory .NET objects. Command bars own their controls, and bar changes raise OnUpdate on
    ''' the owning collection. Execute runs a control's DefaultAction, after a button's Click,
    ''' unless a handler cancels it.
    ''' </summary>
    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoControlType
        msoControlCustom = 0
        msoControlButton = 1
        msoControlEdit = 2
        msoControlDropdown = 3
        msoControlComboBox = 4
        msoControlPopup = 10
    End Enum

    Public Enum MsoBarPosition
        msoBarLeft = 0
        msoBarTop = 1
        msoBarRight = 2
        msoBarBottom = 3
        msoBarFloating = 4
    End Enum

    Public Enum MsoAppLanguageID
        msoLanguageIDInstall = 1
        msoLanguageIDUI = 2
        msoLanguageIDHelp = 3
    End Enum

    ''' <summary>The control passed to ribbon callbacks.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
        ReadOnly Property Context As Object
    End Interface

    ''' <summary>Implemented by an add-in that supplies ribbon XML.</summary>
    Public Interface IRibbonExtensibility
        Function GetCustomUI(ByVal RibbonID As String) As String
    End Interface

    ''' <summary>The command bars of one window. OnUpdate is raised when a bar changes.</summary>
    Public Class CommandBars
        Implements IEnumerable

        Private ReadOnly _bars As New List(Of CommandBar)

        Public Event OnUpdate()

        Public ReadOnly Property Count As Integer
            Get
                Return _bars.Count
            End Get
        End Property

        ''' <summary>1-based index or bar name (case-insensitive). Unknown names or indexes throw.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    For Each b In _bars
                        If String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return b
                    Next
                    Throw New ArgumentException("No command bar named '" & CStr(Index) & "'.")
                End If
                Return _bars(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' MenuBar is ignored here; in Office, passing True makes the new bar replace the active
        ''' menu bar.
        ''' </summary>
        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
            Dim sName As String = If(Name Is Nothing OrElse TypeOf Name Is System.Reflection.Missing, "Custom " & (_bars.Count + 1), CStr(Name))
            For Each b In _bars
                If String.Equals(b.Name, sName, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("A command bar named '" & sName & "' already exists.")
            Next
            Dim bar As New CommandBar(Me, sName)
            If Position IsNot Nothing AndAlso Not TypeOf Position Is System.Reflection.Missing Then bar.SetPositionSilently(CType(Position, MsoBarPosition))
            If Temporary IsNot Nothing AndAlso Not TypeOf Temporary Is System.Reflection.Missing Then bar.Temporary = CBool(Temporary)
            _bars.Add(bar)
            RaiseUpdate()
            Return bar
        End Function

        ''' <summary>First control on any bar matching all given criteria (Type, Id, Tag, Visible), or Nothing.</summary>
        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing) As CommandBarControl
            For Each b In _bars
                Dim c = b.FindControl(Type, Id, Tag, Visible)
                If c IsNot Nothing Then Return c
            Next
            Return Nothing
        End Function

        Friend Sub Remove(ByVal Bar As CommandBar)
            _bars.Remove(Bar)
            RaiseUpdate()
        End Sub

        ''' <summary>Raises OnUpdate (also done automatically when a bar is added, deleted, moved, shown or hidden).</summary>
        Public Sub RaiseUpdate()
            RaiseEvent OnUpdate()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _bars.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Private ReadOnly _parent As CommandBars
        Private _visible As Boolean
        Private _position As MsoBarPosition = MsoBarPosition.msoBarTop
        Private _left As Integer
        Private _rowIndex As Integer
        Private _deleted As Boolean

        Friend Sub New(ByVal Parent As CommandBars, ByVal Name As String)
            _parent = Parent
            Me.Name = Name
            Controls = New CommandBarControls(Me)
        End Sub

        Public Property Name As String
        Public Property Temporary As Boolean
        Public ReadOnly Property Controls As CommandBarControls
        Public ReadOnly Property Parent As CommandBars
            Get
                Return _parent
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If value <> _visible Then _visible = value : Changed()
            End Set
        End Property

        Public Property Position As MsoBarPosition
            Get
                Return _position
            End Get
            Set(ByVal value As MsoBarPosition)
                If value <> _position Then _position = value : Changed()
            End Set
        End Property

        Public Property Left As Integer
            Get
                Return _left
            End Get
            Set(ByVal value As Integer)
                If value <> _left Then _left = value : Changed()
            End Set
        End Property

        Public Property RowIndex As Integer
            Get
                Return _rowIndex
            End Get
            Set(ByVal value As Integer)
                If value <> _rowIndex Then _rowIndex = value : Changed()
            End Set
        End Property

        Friend Sub SetPositionSilently(ByVal value As MsoBarPosition)
            _position = value
        End Sub

        Private Sub Changed()
            If Not _deleted Then _parent.RaiseUpdate()
        End Sub

        ''' <summary>
        ''' Recursive is ignored and only this bar's top-level controls are searched; in Office,
        ''' True also searches the controls of pop-up submenus.
        ''' </summary>
        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing, Optional ByVal Recursive As Object = Nothing) As CommandBarControl
            For Each c As CommandBarControl In Controls
                If Given(Type) AndAlso c.Type <> CType(Type, MsoControlType) Then Continue For
                If Given(Id) AndAlso c.Id <> CInt(Id) Then Continue For
                If Given(Tag) AndAlso Not String.Equals(c.Tag, CStr(Tag)) Then Continue For
                If Given(Visible) AndAlso CBool(Visible) AndAlso Not c.Visible Then Continue For
                Return c
            Next
            Return Nothing
        End Function

        Private Shared Function Given(ByVal o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

        Public Sub Delete()
            If _deleted Then Return
            _deleted = True
            _parent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly _parent As CommandBar
        Private ReadOnly _list As New List(Of CommandBarControl)

        Friend Sub New(ByVal Parent As CommandBar)
            _parent = Parent
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>1-based index.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Adds a control; a button type gives a CommandBarButton. Before is a 1-based position.</summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim t As MsoControlType = MsoControlType.msoControlButton
            If Type IsNot Nothing AndAlso Not TypeOf Type Is System.Reflection.Missing Then t = CType(Type, MsoControlType)
            Dim c As CommandBarControl
            If t = MsoControlType.msoControlButton Then c = New CommandBarButton(_parent) Else c = New CommandBarControl(_parent, t)
            ' Given an Id, Office adds the built-in control with that Id, including its caption
            ' and action; this stub only stores the number, so Caption stays empty and
            ' DefaultAction stays unset.
            If Id IsNot Nothing AndAlso Not TypeOf Id Is System.Reflection.Missing Then c.Id = CInt(Id)
            If Parameter IsNot Nothing AndAlso Not TypeOf Parameter Is System.Reflection.Missing Then c.Parameter = CStr(Parameter)
            If Temporary IsNot Nothing AndAlso Not TypeOf Temporary Is System.Reflection.Missing Then c.Temporary = CBool(Temporary)
            If Before IsNot Nothing AndAlso Not TypeOf Before Is System.Reflection.Missing AndAlso CInt(Before) >= 1 AndAlso CInt(Before) <= _list.Count Then
                _list.Insert(CInt(Before) - 1, c)
            Else
                _list.Add(c)
            End If
            Return c
        End Function

        Friend Sub Remove(ByVal Control As CommandBarControl)
            _list.Remove(Control)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Private ReadOnly _parent As CommandBar

        Friend Sub New(ByVal Parent As CommandBar, ByVal Type As MsoControlType)
            _parent = Parent
            Me.Type = Type
        End Sub

        Public ReadOnly Property Parent As CommandBar
            Get
                Return _parent
            End Get
        End Property
        Public ReadOnly Property Type As MsoControlType
        Public Property Id As Integer = 1
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property TooltipText As String = ""
        Public Property Parameter As String = ""
        Public Property BeginGroup As Boolean
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Temporary As Boolean

        ''' <summary>The host's own action for this control, run by Execute unless a Click handler cancels it.</summary>
        Public Property DefaultAction As Action

        ''' <summary>
        ''' The Temporary argument is ignored here; in Office, True deletes the control only for the
        ''' current session.
        ''' </summary>
        Public Sub Delete(Optional ByVal Temporary As Object = Nothing)
            _parent.Controls.Remove(Me)
        End Sub

        ''' <summary>Acts like a user click: raises Click (buttons), then runs DefaultAction unless cancelled.</summary>
        Public Overridable Sub Execute()
            If Enabled AndAlso DefaultAction IsNot Nothing Then DefaultAction.Invoke()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal Parent As CommandBar)
            MyBase.New(Parent, MsoControlType.msoControlButton)
        End Sub

        Public Property Style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic

        Public Overrides Sub Execute()
            If Not Enabled Then Return
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
            If Not cancel AndAlso DefaultAction IsNot Nothing Then DefaultAction.Invoke()
        End Sub
    End Class

    ''' <summary>Language settings of the host; the default property gives the LCID for a language kind.</summary>
    Public Class LanguageSettings
        Default Public ReadOnly Property LanguageID(ByVal Id As MsoAppLanguageID) As Integer
            Get
                ' The LCIDs come from the .NET process cultures, not from Office's own language
                ' settings, and msoLanguageIDHelp gets the UI culture.
                If Id = MsoAppLanguageID.msoLanguageIDInstall Then Return System.Globalization.CultureInfo.InstalledUICulture.LCID
                Return System.Globalization.CultureInfo.CurrentUICulture.LCID
            End Get
        End Property
    End Class

    Public Class COMAddIn
        Public Property ProgId As String = ""
        Public Property Description As String = ""
        ''' <summary>
        ''' Setting Connect only stores the flag here; in Office it loads or unloads the add-in.
        ''' </summary>
        Public Property Connect As Boolean
        Public Property [Object] As Object
    End Class

    ''' <summary>The host's registered add-ins. Add is for the host to register one.</summary>
    Public Class COMAddIns
        Implements IEnumerable
        Private ReadOnly _list As New List(Of COMAddIn)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>1-based index or ProgId.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As COMAddIn
            Get
                If TypeOf Index Is String Then
                    Dim found = _list.Find(Function(a) String.Equals(a.ProgId, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New ArgumentException("No add-in '" & CStr(Index) & "'.")
                    Return found
                End If
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(ByVal ProgId As String, ByVal Description As String, Optional ByVal Connect As Boolean = True, Optional ByVal AddinObject As Object = Nothing) As COMAddIn
            Dim a As New COMAddIn With {.ProgId = ProgId, .Description = Description, .Connect = Connect, .[Object] = AddinObject}
            _list.Add(a)
            Return a
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToArray().GetEnumerator()
        End Function
    End Class

End Namespace
