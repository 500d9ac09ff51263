Imports C1.Win.C1FlexGrid.Classic

Partial Class PrideTor
    Partial Class ControlsTT
        ''' <summary>
        ''' Holds resource numbers for a control's caption and tooltip; a value of 0, the default
        ''' for both, means no number was given.
        ''' </summary>
        Class ControlDescription
            Friend Caption As Integer = 0
            ''' <summary>
            ''' Extra strings kept with the caption; only the third constructor sets them, so the
            ''' other two leave this Nothing.
            ''' </summary>
            Friend CaptionParams As String()
            Friend ToolTip As Integer = 0

            Friend Sub New(ByVal iCaption As Integer)
                MyBase.New()
                Caption = iCaption
            End Sub
            Friend Sub New(ByVal iCaption As Integer, ByVal iToolTip As Integer)
                MyBase.New()
                Caption = iCaption
                ToolTip = iToolTip
            End Sub
            ''' <summary>
            ''' Stores the ParamArray itself as CaptionParams, so a call with no trailing strings
            ''' yields an empty array, not Nothing.
            ''' </summary>
            Friend Sub New(ByVal iCaption As Integer, ByVal iToolTip As Integer, ByVal ParamArray ar() As String)
                MyBase.New()
                Caption = iCaption
                ToolTip = iToolTip
                CaptionParams = ar
            End Sub

        End Class
        ''' <summary>
        ''' Describes a list: one resource number per item in Caption and one for the tooltip;
        ''' LabelCheckedListBox reads it from a control's Tag.
        ''' </summary>
        Class GridColDescription
            Friend Caption() As Integer
            Friend ToolTip As Integer
            ''' <summary>
            ''' The tooltip number comes first because a ParamArray must be the last parameter; all
            ''' the trailing numbers become the captions, in order.
            ''' </summary>
            Friend Sub New(ByVal iToolTip As Integer, ByVal ParamArray iCaption() As Integer)
                MyBase.New()
                Caption = iCaption
                ToolTip = iToolTip
            End Sub

        End Class
        ''' <summary>
        ''' Fills a CheckedListBox from the GridColDescription in its Tag, resolving each number
        ''' through F.GetResource. Items are appended without clearing, so calling it twice lists
        ''' every caption twice. Any exception, such as a Tag of another type, is swallowed, and the
        ''' list keeps whatever items were already added.
        ''' </summary>
        Friend Shared Sub LabelCheckedListBox(ByVal F As IControlResource, ByVal c As CheckedListBox, ByVal tp As ToolTip)
            Try
                Dim gr As GridColDescription = c.Tag
                If gr IsNot Nothing Then
                    ' The Integer is used as a Boolean here, so a tooltip number of 0 skips
                    ' SetToolTip and any other number sets it.
                    If gr.ToolTip Then tp.SetToolTip(c, F.GetResource(gr.ToolTip))
                    For i As Integer = 0 To gr.Caption.Length - 1
                        ' A caption number of 0 still adds an empty item, so item positions stay
                        ' aligned with the Caption array; for example, Caption {12, 0, 15} gives
                        ' three items, the middle one blank.
                        If gr.Caption(i) = 0 Then
                            c.Items.Add("")
                        Else
                            c.Items.Add(F.GetResource(gr.Caption(i)))
                        End If
                    Next
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Builds a ToolTip from the given timings, which ToolTip reads as milliseconds; with the
        ''' defaults a tip appears after 500 ms and closes after 5 seconds.
        ''' </summary>
        Friend Shared Function CreateToolTip(Optional ByVal AutoPopDelay As Integer = 5000, Optional ByVal InitialDelay As Integer = 500, Optional ByVal ReshowDelay As Integer = 500, Optional ByVal ShowAlways As Boolean = False, Optional ByVal IsBallon As Boolean = False) As ToolTip
            CreateToolTip = New ToolTip
            CreateToolTip.AutoPopDelay = AutoPopDelay
            CreateToolTip.InitialDelay = InitialDelay
            CreateToolTip.ReshowDelay = ReshowDelay
            CreateToolTip.ShowAlways = ShowAlways
            CreateToolTip.IsBalloon = IsBallon
        End Function
    End Class
    Class FileDialog
        ''' <summary>
        ''' Shows the dialog and returns the chosen file as a File, or Nothing when the user does
        ''' not press OK.
        ''' </summary>
        Shared Function OpenFile(ByVal Fd As OpenFileDialog, Optional ByVal InitFullName As String = "", Optional ByVal ReturnUncPath As Boolean = True) As File
            OpenFile = Nothing
            Dim tmp As File
            Dim s As String = ""
            ' When a starting path is given, the dialog opens in its folder with its name already
            ' filled in.
            If InitFullName.Length > 0 Then
                tmp = New File(InitFullName)
                Fd.InitialDirectory = tmp.Directory.FullName
                Fd.FileName = tmp.Name
                tmp = Nothing
            End If
            If Fd.ShowDialog() = DialogResult.OK Then
                s = Fd.FileName
                ' The path is rebuilt from the converted directory plus the bare file name, so
                ' only the folder part goes through GetUncPath.
                If ReturnUncPath Then
                    tmp = New File(s)
                    s = UNCPath.GetUncPath(tmp.Directory.FullName)
                    s = IO.Path.Combine(s, tmp.Name)
                End If
                tmp = New File(s)
                OpenFile = tmp
            End If
        End Function
    End Class
    ''' <summary>
    ''' Keeps a form's window state, bounds and grid column widths in sync with saved settings. It
    ''' hooks the form's events: Load reads the settings, resize events track the current bounds,
    ''' and FormClosing writes them back.
    ''' </summary>
    Class FormSize
        Private WithEvents _Form As System.Windows.Forms.Form
        Private _Grids() As C1FlexGridClassic
        ''' <summary>
        ''' The last known bounds while the form was in the normal state, plus the window state, all
        ''' saved together by SaveFormular.
        ''' </summary>
        Private _LastLeft, _LastTop, _LastWidth, _LastHeight, _WinState As Integer
        ''' <summary>
        ''' Set while LoadFormular places the form, so the size events this raises do not overwrite
        ''' _WinState.
        ''' </summary>
        Private _IgnoreEvent As Boolean
        ''' <summary>
        ''' Set just before LoadFormular assigns WindowState, so ResizeEnd does not record the
        ''' restored state's bounds; SizeChanged clears it again.
        ''' </summary>
        Private _IgnoreState As Boolean

        Friend Sub New(ByVal Fm As System.Windows.Forms.Form)
            MyBase.New()
            _Form = Fm
        End Sub
        ''' <summary>
        ''' Writes one "state,left,top,width,height" string under the form's Name, for example
        ''' "0,100,50,800,600", then saves each tracked grid. Errors are logged, not thrown.
        ''' </summary>
        Friend Sub SaveFormular()
            Dim f As String = "{0},{1},{2},{3},{4}"
            Dim i As Integer
            Try
                f = String.Format(f, _WinState, _LastLeft, _LastTop, _LastWidth, _LastHeight)
                Registry.CurrentUser.AppSettings.SetValue(_Form.Name, f)
                If Not _Grids Is Nothing Then
                    For i = 0 To _Grids.Length - 1
                        SaveGrid(_Grids(i))
                    Next
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Restores the saved bounds and state, or, when nothing is saved, records the form's
        ''' current ones, then restores each grid's column widths. Both ignore flags are cleared in
        ''' Finally, even after an error.
        ''' </summary>
        Friend Sub LoadFormular()
            Dim sMaske As String
            Dim i, Left, Top, Width, Height As Integer
            Dim ar() As String
            Dim Screen As Screen
            Dim WorkArea As Rectangle
            Try
                _IgnoreEvent = True
                sMaske = Registry.CurrentUser.AppSettings.GetValueString(_Form.Name)
                ' The string length is used as a Boolean, so an empty value goes to the Else
                ' branch and captures the form's present bounds.
                If sMaske.Length Then
                    ar = sMaske.Split(",")
                    ' A value without exactly five fields is ignored, and the form keeps its
                    ' designer bounds.
                    If ar.Length = 5 Then
                        Screen = System.Windows.Forms.Screen.FromControl(_Form)
                        WorkArea = Screen.WorkingArea
                        Left = CInt(ar(1))
                        Top = CInt(ar(2))
                        Width = CInt(ar(3))
                        Height = CInt(ar(4))
                        ' Keeps the form inside the working area of the screen holding it. With a
                        ' working width of 1920, a saved Left of 1800 and a Width of 400, Left
                        ' becomes 1520. Top is handled the same way with Height.
                        If Left < WorkArea.Left Then Left = WorkArea.Left
                        If Left + Width > WorkArea.Right Then Left = WorkArea.Right - Width
                        If Top < WorkArea.Top Then Top = WorkArea.Top
                        If Top + Height > WorkArea.Bottom Then Top = WorkArea.Bottom - Height
                        _LastLeft = Left
                        _LastTop = Top
                        _LastWidth = Width
                        _LastHeight = Height
                        ' The first field holds the FormWindowState number: 0 is normal, 1 is
                        ' minimized and 2 is maximized.
                        _WinState = CInt(ar(0))
                        _Form.Width = _LastWidth
                        _Form.Height = _LastHeight
                        _Form.Left = _LastLeft
                        _Form.Top = _LastTop
                        _IgnoreState = True
                        _Form.WindowState = _WinState
                    End If
                Else
                    _WinState = _Form.WindowState
                    _LastWidth = _Form.Width
                    _LastHeight = _Form.Height
                    ' Position is only taken in the normal state, so the bounds of a maximized
                    ' window are not kept as the place to restore to.
                    If _WinState = FormWindowState.Normal Then
                        _LastLeft = _Form.Left
                        _LastTop = _Form.Top
                    End If
                End If
                If Not _Grids Is Nothing Then
                    For i = 0 To _Grids.Length - 1
                        LoadGrid(_Grids(i))
                    Next
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            Finally
                _IgnoreEvent = False
                _IgnoreState = False
            End Try
        End Sub
        ''' <summary>
        ''' Saves the widths of all columns, fixed ones included, as a comma list under
        ''' "FormName.GridName", for example "20,120,80".
        ''' </summary>
        Friend Sub SaveGrid(ByVal fg As C1FlexGridClassic)
            If fg Is Nothing Then Exit Sub
            Dim s As String = ""
            Dim ca(fg.Cols - 1) As String
            Dim i As Integer
            Try
                For i = 0 To fg.Cols - 1
                    ca(i) = CType(fg.ColWidth(i), String)
                Next
                s = String.Join(",", ca)
                Registry.CurrentUser.AppSettings.SetValue(_Form.Name & "." & fg.Name, s)
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Applies the saved widths only when their count equals the grid's current column count,
        ''' so a grid whose columns changed keeps its defaults. A non-numeric entry throws and is
        ''' logged, leaving the columns before it already resized.
        ''' </summary>
        Friend Sub LoadGrid(ByVal fg As C1FlexGridClassic)
            If fg Is Nothing Then Exit Sub
            Dim ca() As String
            Dim i As Integer
            Dim s As String
            Try
                s = Registry.CurrentUser.AppSettings.GetValueString(_Form.Name & "." & fg.Name)
                If s.Length Then
                    ca = s.Split(",")
                    If ca.Length = fg.Cols Then
                        For i = 0 To ca.Length - 1
                            fg.ColWidth(i) = CType(ca(i), Integer)
                        Next
                    End If
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Tracks maximize and minimize changes, which can happen without a ResizeEnd.
        ''' </summary>
        Private Sub ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Form.ClientSizeChanged
            If _IgnoreEvent Then Exit Sub
            _WinState = _Form.WindowState
        End Sub
        ''' <summary>
        ''' FormClosing runs before this, so the settings are saved before the references are
        ''' dropped.
        ''' </summary>
        Private Sub FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _Form.FormClosed
            _Form = Nothing
            _Grids = Nothing
        End Sub
        Private Sub FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _Form.FormClosing
            Try
                SaveFormular()
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' The form must implement IFormSize; if the cast fails, the exception is logged and
        ''' LoadFormular is never called. Grids are collected first so that LoadFormular can restore
        ''' their widths.
        ''' </summary>
        Private Sub Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Form.Load
            Dim c() As Control
            Dim i As Integer
            Try
                c = CType(_Form, IFormSize).FlexGrids
                If Not c Is Nothing Then
                    ' Sizes _Grids to match the controls returned; each one must be a
                    ' C1FlexGridClassic or the cast throws.
                    ReDim Preserve _Grids(c.Length - 1)
                    For i = 0 To c.Length - 1
                        _Grids(i) = CType(c(i), C1FlexGridClassic)
                    Next
                End If
                LoadFormular()
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Records the bounds when the user finishes a move or resize. It is skipped while
        ''' LoadFormular is placing the form and until SizeChanged clears _IgnoreState.
        ''' </summary>
        Private Sub ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Form.ResizeEnd
            If _IgnoreEvent Then Exit Sub
            If _IgnoreState Then Exit Sub
            Try
                _WinState = _Form.WindowState
                _LastWidth = _Form.Width
                _LastHeight = _Form.Height
                If _WinState = FormWindowState.Normal Then
                    _LastLeft = _Form.Left
                    _LastTop = _Form.Top
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' _IgnoreState is cleared before the _IgnoreEvent check, so the first size change after
        ''' the state assignment re-enables ResizeEnd.
        ''' </summary>
        Private Sub SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Form.SizeChanged
            _IgnoreState = False
            If _IgnoreEvent Then Exit Sub
            _WinState = _Form.WindowState
        End Sub
    End Class
    ''' <summary>
    ''' Shared access to the running Outlook application and its MAPI namespace, plus helpers for
    ''' the active selection, folders and version. Logon must succeed first, because most members
    ''' use MsOutlook or MsSession without checking them.
    ''' </summary>
    Class Outlook
        Friend Shared MsOutlook As Microsoft.Office.Interop.Outlook.Application
        Friend Shared MsSession As Microsoft.Office.Interop.Outlook.NameSpace
        ''' <summary>
        ''' Cached result of Version; 0 means not yet worked out.
        ''' </summary>
        Private Shared _Version As Integer
        ''' <summary>
        ''' Attaches to a running Outlook first and starts one only if LaunchOutlook is True. It
        ''' then shares the MAPI namespace with Dimdo and returns True. When no instance is found or
        ''' started, the result stays False.
        ''' </summary>
        Friend Shared Function Logon(Optional ByVal LaunchOutlook As Boolean = True) As Boolean
            Try
                If MsOutlook Is Nothing Then MsOutlook = CType(GetObject(, "outlook.application"), Microsoft.Office.Interop.Outlook.Application)
            Catch ex As Exception
            End Try
            If MsOutlook Is Nothing Then
                If LaunchOutlook Then
                    Try
                        MsOutlook = CType(CreateObject("outlook.application", ""), Microsoft.Office.Interop.Outlook.Application)
                    Catch ex As Exception
                    End Try
                End If
            End If
            If Not MsOutlook Is Nothing Then
                MsSession = MsOutlook.GetNamespace("mapi")
                Dimdo.MsSession = MsSession
                Logon = True
            End If
        End Function
        ''' <summary>
        ''' Items are equal when their EntryIDs match without regard to case; two Nothing values
        ''' count as equal. The properties are read late-bound, so objects without EntryId end up in
        ''' the Catch and return False.
        ''' </summary>
        Friend Shared Function CompareItems(ByVal item1 As Object, ByVal item2 As Object) As Boolean
            Try
                If item1 Is Nothing AndAlso item2 Is Nothing Then Return True
                If item1 Is Nothing OrElse item2 Is Nothing Then Return False
                Dim s1 As String = CType(item1.EntryId, String).ToLower
                Dim s2 As String = CType(item2.EntryId, String).ToLower
                Return s1 = s2
            Catch ex As Exception
                Log.WriteMsg(ex)
                Return False
            End Try
        End Function
        Friend Shared Function FolderIsOutbox(ByVal Folder As Microsoft.Office.Interop.Outlook.Folder) As Boolean
            Return FolderIsDefaultFolder(Folder, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderOutbox)
        End Function
        ''' <summary>
        ''' Compares EntryIDs without regard to case against the store's default folder of the given
        ''' type; Nothing or any error gives False.
        ''' </summary>
        Friend Shared Function FolderIsDefaultFolder(ByVal Folder As Microsoft.Office.Interop.Outlook.Folder, ByVal FolderType As Microsoft.Office.Interop.Outlook.OlDefaultFolders) As Boolean
            Try
                If Not Folder Is Nothing Then
                    Dim tmp As Microsoft.Office.Interop.Outlook.Folder
                    tmp = CType(MsSession.GetDefaultFolder(FolderType), Microsoft.Office.Interop.Outlook.Folder)
                    Return Folder.EntryID.ToLower = tmp.EntryID.ToLower
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Makes the list separator a semicolon with no following space. "A, B,C" becomes "A; B;C"
        ''' and then "A;B;C". Only one space after each separator is removed, and Nothing becomes an
        ''' empty string.
        ''' </summary>
        Friend Shared Function GetCleanCategories(ByVal Categories As String) As String
            If Not Categories Is Nothing Then
                Categories = Categories.Replace(",", ";")
                Categories = Categories.Replace("; ", ";")
            Else
                Categories = ""
            End If
            Return Categories
        End Function
        ''' <summary>
        ''' When the active window is an Explorer, returns the first selected item, since Selection
        ''' is 1-based; otherwise it returns the active Inspector's item. isInspector is left
        ''' untouched when there is no active window, and any failure returns Nothing.
        ''' </summary>
        Friend Shared Function GetCurrentItem(ByRef isInspector As Boolean) As Object
            Dim o, Item As Object
            Dim Sel As Microsoft.Office.Interop.Outlook.Selection = Nothing
            o = Nothing
            Item = Nothing
            Try
                If Not MsOutlook Is Nothing Then
                    o = MsOutlook.ActiveWindow
                    If Not o Is Nothing Then
                        If TypeOf (o) Is Microsoft.Office.Interop.Outlook.Explorer Then
                            isInspector = False
                            Sel = GetExplorerSelection(CType(o, Microsoft.Office.Interop.Outlook.Explorer))
                            If Not Sel Is Nothing Then
                                If Sel.Count Then Item = Sel(1)
                            End If
                        Else
                            isInspector = True
                            o = MsOutlook.ActiveInspector
                            If o IsNot Nothing Then
                                Item = o.CurrentItem
                            End If
                        End If
                    End If
                End If
            Catch
            End Try
            Return Item
        End Function
        Friend Shared Function GetCurrentItem() As Object
            Dim b As Boolean = False
            Return GetCurrentItem(b)
        End Function
        ''' <summary>
        ''' Works the same way as GetCurrentItem but gathers the whole selection. The Finally
        ''' assigns the collection even after an error, so the caller always gets a Collection,
        ''' possibly partly filled or empty.
        ''' </summary>
        Friend Shared Function GetCurrentItems(ByRef isInspector As Boolean) As Collection
            Dim c As New Collection
            Dim o As Object = Nothing
            Dim i As Integer
            Try
                If Not MsOutlook Is Nothing Then
                    o = MsOutlook.ActiveWindow
                    If Not o Is Nothing Then
                        If TypeOf (o) Is Microsoft.Office.Interop.Outlook.Explorer Then
                            isInspector = False
                            Dim Sel As Microsoft.Office.Interop.Outlook.Selection = GetExplorerSelection(CType(o, Microsoft.Office.Interop.Outlook.Explorer))
                            If Not Sel Is Nothing Then
                                For i = 1 To Sel.Count
                                    c.Add(Sel(i))
                                Next
                            End If
                        Else
                            isInspector = True
                            o = MsOutlook.ActiveInspector
                            If Not o Is Nothing Then
                                c.Add(o.CurrentItem)
                            End If
                        End If
                    End If
                End If
            Catch
            Finally
                GetCurrentItems = c
            End Try
        End Function
        Friend Shared Function GetCurrentItems() As Collection
            Dim b As Boolean = False
            Return GetCurrentItems(b)
        End Function
        Friend Shared Function GetCurrentFolder(ByVal Exp As Microsoft.Office.Interop.Outlook.Explorer) As Microsoft.Office.Interop.Outlook.Folder
            Try
                If Not Exp Is Nothing Then
                    Return CType(Exp.CurrentFolder, Microsoft.Office.Interop.Outlook.Folder)
                Else
                    Return Nothing
                End If
            Catch
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Count is read only so that a selection that cannot be used throws here and the function
        ''' returns Nothing.
        ''' </summary>
        Friend Shared Function GetExplorerSelection(ByVal Exp As Microsoft.Office.Interop.Outlook.Explorer) As Microsoft.Office.Interop.Outlook.Selection
            GetExplorerSelection = Nothing
            If Not Exp Is Nothing Then
                Try
                    GetExplorerSelection = Exp.Selection
                    If Not GetExplorerSelection Is Nothing Then
                        Dim i As Integer = GetExplorerSelection.Count
                    End If
                Catch ex As Exception
                    GetExplorerSelection = Nothing
                End Try
            End If
        End Function
        ''' <summary>
        ''' Returns 0 when Outlook is not connected or the call fails.
        ''' </summary>
        Friend Shared Function GetExplorersCount() As Integer
            Dim Exps As Microsoft.Office.Interop.Outlook.Explorers
            Try
                If Not MsOutlook Is Nothing Then
                    Exps = MsOutlook.Explorers
                    If Not Exps Is Nothing Then Return Exps.Count
                End If
            Catch
            End Try
            Return 0
        End Function
        ''' <summary>
        ''' Has no error handling; it needs MsOutlook and an active Explorer, or it throws to the
        ''' caller. It walks the navigation pane to the mail module and returns its Favorites group.
        ''' </summary>
        Friend Shared Function GetFavoritesGroup() As Microsoft.Office.Interop.Outlook.NavigationGroup
            Dim Exp As Microsoft.Office.Interop.Outlook.Explorer = MsOutlook.ActiveExplorer
            Dim Np As Microsoft.Office.Interop.Outlook.NavigationPane = Exp.NavigationPane
            Dim ModuleColl As Microsoft.Office.Interop.Outlook.NavigationModules = Np.Modules
            Dim ModMail As Microsoft.Office.Interop.Outlook.MailModule = CType(ModuleColl.GetNavigationModule(Microsoft.Office.Interop.Outlook.OlNavigationModuleType.olModuleMail), Microsoft.Office.Interop.Outlook.MailModule)
            Dim NavGrps As Microsoft.Office.Interop.Outlook.NavigationGroups = ModMail.NavigationGroups
            Return NavGrps.GetDefaultNavigationGroup(Microsoft.Office.Interop.Outlook.OlGroupType.olFavoriteFoldersGroup)
        End Function
        ''' <summary>
        ''' An empty or Nothing entry ID returns Nothing; the store ID is passed only when it is
        ''' non-empty. Errors from GetFolderFromID reach the caller.
        ''' </summary>
        Friend Shared Function GetFolderByID(ByVal eid As String, Optional ByVal sid As String = "") As Microsoft.Office.Interop.Outlook.Folder
            GetFolderByID = Nothing
            If eid Is Nothing Then eid = ""
            If sid Is Nothing Then sid = ""
            If eid.Length > 0 Then
                If sid.Length > 0 Then
                    GetFolderByID = CType(MsSession.GetFolderFromID(eid, sid), Microsoft.Office.Interop.Outlook.Folder)
                Else
                    GetFolderByID = CType(MsSession.GetFolderFromID(eid), Microsoft.Office.Interop.Outlook.Folder)
                End If
            End If
        End Function
        ''' <summary>
        ''' Resolves a path of the form "Store/Folder/Sub". Backslashes count as slashes, and
        ''' leading ones are stripped, so "\\Mailbox\Inbox\Sub" splits into {Mailbox, Inbox, Sub}.
        ''' The first part selects the store by name without regard to case, and each later part
        ''' selects a child folder.
        ''' </summary>
        Friend Shared Function GetFolderByPath(ByVal Path As String) As Microsoft.Office.Interop.Outlook.Folder
            Dim Stores As Microsoft.Office.Interop.Outlook.Stores = Nothing
            Dim Store As Microsoft.Office.Interop.Outlook.Store = Nothing
            Dim Folders As Microsoft.Office.Interop.Outlook.Folders = Nothing
            Dim Folder As Microsoft.Office.Interop.Outlook.Folder = Nothing
            Dim s As String
            Dim i As Integer
            Dim b As Boolean
            Dim Ar() As String
            s = ""
            Path = Path.Replace("\", "/")
            While Path.StartsWith("/")
                Path = Path.Substring(1)
            End While
            ' A path made only of slashes is empty by now and has no store to match.
            If Path.Length = 0 Then Return Nothing
            Ar = Path.Split("/")
            If Ar.Length = 0 Then Return Nothing
            Stores = MsSession.Stores
            For i = 1 To Stores.Count
                Store = Stores.Item(i)
                Try
                    s = Store.Name
                Catch ex As Exception
                    s = ""
                End Try
                If s.Length > 0 AndAlso s.ToLower = Ar(0).ToLower Then
                    b = True
                    Exit For
                End If
            Next
            ' Store keeps the last store checked, so this flag is what proves a name actually
            ' matched.
            If Not b Then
                Return Nothing
            End If
            Folders = CType(Store.Folders, Microsoft.Office.Interop.Outlook.Folders)
            For i = 1 To Ar.Length - 1
                ' An empty part, as with a trailing slash, ends the walk and returns the last
                ' folder found. A path naming only a store returns Nothing, because Folder is
                ' never set.
                If Ar(i).Length = 0 Then Exit For
                Try
                    Folder = Folders.Item(Ar(i))
                Catch ex As Exception
                    Folder = Nothing
                End Try
                ' A part with no matching child returns Nothing rather than the parent folder.
                If Folder Is Nothing Then Exit For
                Folders = Folder.Folders
            Next
            Return Folder
        End Function
        ''' <summary>
        ''' Checks whether any open Inspector shows an item with the same EntryID, compared without
        ''' regard to case. Any exception, including one from an Inspector's item that has no
        ''' EntryId, makes the result True.
        ''' </summary>
        Friend Shared Function ItemIsOpened(ByVal Item As Object) As Boolean
            Dim eid, eid2 As String
            Dim Ins As Microsoft.Office.Interop.Outlook.Inspector
            Dim Inspectors As Microsoft.Office.Interop.Outlook.Inspectors
            Dim it As Object
            Dim i As Integer
            Try
                eid = CType(Item.EntryId, String).ToLower
                eid2 = ""
                it = Nothing
                Inspectors = MsOutlook.Inspectors
                Ins = Nothing
                For i = 1 To Inspectors.Count
                    Ins = Inspectors.Item(i)
                    it = Ins.CurrentItem
                    eid2 = CType(it.EntryId, String).ToLower
                    If eid = eid2 Then Return True
                Next
                Return False
            Catch ex As Exception
                Log.WriteMsg(ex)
                Return True
            End Try
        End Function
        ''' <summary>
        ''' Reads the first two characters of Outlook's version string and caches the number.
        ''' "9.0.0.2711" gives "9." and so 9, and "16.0.0.1234" gives "16". A result of 0 is not
        ''' cached, so it is worked out again on the next read.
        ''' </summary>
        Friend Shared ReadOnly Property Version() As Integer
            Get
                Dim s As String
                ' The Integer is used as a Boolean: any non-zero cached value is returned at once.
                If _Version Then Return _Version
                If MsOutlook Is Nothing Then
                    _Version = 0
                Else
                    s = MsOutlook.Version.Substring(0, 2)
                    Select Case s
                        Case "8."
                            _Version = 8
                        Case "9."
                            _Version = 9
                        Case Else
                            If IsNumeric(s) Then
                                _Version = CInt(s)
                            Else
                                _Version = 0
                            End If
                    End Select
                End If
                Return _Version
            End Get
        End Property
    End Class
    Partial Class Dimdo
        Friend Const USERPROP_GUID As String = "{00020329-0000-0000-C000-000000000046}"
        Private Shared _LogoffSession As Boolean = False
        ''' <summary>
        ''' Calls Cleanup and drops the shared MAPIUtils, so the next user must create a new one;
        ''' errors are ignored.
        ''' </summary>
        Friend Shared Sub DisposeMapiUtils()
            Try
                If Not _Utils Is Nothing Then
                    _Utils.Cleanup()
                    _Utils = Nothing
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Calls Logon with the cached session and the shared namespace on every access before
        ''' returning _Session.
        ''' </summary>
        Friend Shared ReadOnly Property Session() As Redemption.RDOSession
            Get
                Logon(_Session, MsSession)
                Return _Session
            End Get
        End Property

    End Class
End Class
