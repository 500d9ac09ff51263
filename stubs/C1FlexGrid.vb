' Stand-in for the commercial grid control C1.Win.C1FlexGrid / C1.Win.C1FlexGrid.Classic (not served).
' Only the members src/ calls: a plain WinForms control that keeps rows and columns of cells
' (text, check state, back colour, row data), subtotal rows that collapse the rows below them,
' list-box selection, sorting by the current column and simple drawing of its visible rows.

Namespace C1.Win.C1FlexGrid

    Public Enum AllowResizingEnum
        None
        Both
    End Enum

    Public Enum AllowSortingEnum
        None
        SingleColumn
    End Enum

    Public Enum FocusRectEnum
        None
        Light
    End Enum

    Public Enum HighLightEnum
        Never
        Always
    End Enum

    <Flags()> Public Enum ScrollFlags
        None = 0
        DelayedScroll = 1
        AlwaysVisible = 2
        ShowScrollTips = 4
    End Enum

    Public Enum CheckEnum
        None
        Checked
        Unchecked
    End Enum

    Public Enum ImageAlignEnum
        LeftCenter
        CenterCenter
        RightCenter
    End Enum

    Public Class Row
        Public ReadOnly Property Index As Integer
        Public Sub New(index As Integer)
            Me.Index = index
        End Sub
    End Class

    Public Class Column
        Public Property ImageMap As Hashtable
        Public Property ImageAndText As Boolean
        Public Property ImageAlign As ImageAlignEnum
        Friend Width As Integer = -1
        Friend Hidden As Boolean
        Friend DataType As Type
        Friend Alignment As Classic.AlignmentSettings
        Friend ComboList As String = ""
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Col As Integer
        Public Property Cancel As Boolean
        Public Sub New(col As Integer)
            Me.Col = col
        End Sub
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Classic

    Public Enum RedrawSettings
        flexRDNone = 0
        flexRDDirect = 1
    End Enum

    Public Enum SortSettings
        flexSortNone = 0
        flexSortGenericAscending = 1
        flexSortGenericDescending = 2
    End Enum

    Public Enum ExplorerBarSettings
        flexExNone = 0
        flexExSortShow = 1
        SortShow = 1
    End Enum

    Public Enum SelModeSettings
        flexSelectionFree = 0
        flexSelectionListBox = 1
        ListBox = 1
    End Enum

    Public Enum TabBehaviorSettings
        flexTabControls = 0
        Controls = 0
        flexTabCells = 1
    End Enum

    Public Enum CellPropertySettings
        flexcpText
        flexcpChecked
        flexcpAlignment
        flexcpBackColor
    End Enum

    Public Enum CellCheckedSettings
        flexNoCheckbox = 0
        flexChecked = 1
        flexUnchecked = 2
    End Enum

    Public Enum EllipsisSettings
        flexNoEllipsis
        flexEllipsisEnd
        flexEllipsisPath
    End Enum

    Public Enum EditableSettings
        flexEDNone
        flexEDKbdMouse
    End Enum

    Public Enum GridStyleSettings
        flexGridNone
        flexGridFlat
    End Enum

    Public Enum AlignmentSettings
        flexAlignGeneral
        flexAlignCenterCenter
    End Enum

    Public Enum OutlineBarSettings
        flexOutlineBarNone
        flexOutlineBarSimple
    End Enum

    Public Enum MergeSettings
        flexMergeNever
        flexMergeOutline
    End Enum

    Public Class C1FlexGridClassic
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private Class GridRow
            Public Text() As String
            Public Checked() As CellCheckedSettings
            Public Back() As Color
            Public Data As Object
            Public IsSubtotal As Boolean
            Public IsCollapsed As Boolean
            Public Hidden As Boolean
            Public IsSelected As Boolean
            Public Sub New(cols As Integer)
                ReDim Text(cols - 1) : ReDim Checked(cols - 1) : ReDim Back(cols - 1)
            End Sub
        End Class

        Private ReadOnly _rows As New List(Of GridRow)
        Private ReadOnly _cols As New List(Of Column)
        Private _fixedRows As Integer = 1
        Private _row As Integer = -1
        Private _col As Integer
        Private _top As Integer
        Private _redraw As RedrawSettings = RedrawSettings.flexRDDirect

        Public Event BeforeSort(sender As Object, e As SortColEventArgs)
        Public Event RowColChange(sender As Object, e As EventArgs)
        Public Event SelChange(sender As Object, e As EventArgs)

        Public Sub New()
            SetStyle(ControlStyles.Selectable Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Cols = 10
            Rows = 1
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ' Look and behaviour settings the callers set; the drawing uses the colours.
        Public Property AllowBigSelection As Boolean
        ''' <summary>
        ''' Neither setting is read here, so columns cannot be resized with the mouse. In C1,
        ''' AllowResizing lets the user drag column borders.
        ''' </summary>
        Public Property AllowResizing As AllowResizingEnum
        Public Property AllowSelection As Boolean = True
        Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.SingleColumn
        Public Property BackColorAlternate As Color = SystemColors.Window
        Public Property BackColorBkg As Color = SystemColors.Window
        Public Property BackColorFixed As Color = SystemColors.Control
        Public Property BackColorSel As Color = SystemColors.Highlight
        Public Property ForeColorFixed As Color = SystemColors.ControlText
        Public Property ForeColorSel As Color = SystemColors.HighlightText
        Public Property GridColor As Color = SystemColors.ControlDark
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property TreeColor As Color = Color.DarkGray
        Public Property ExplorerBar As ExplorerBarSettings
        Public Property FocusRect As FocusRectEnum
        Public Property HighLight As HighLightEnum
        Public Property ScrollOptions As ScrollFlags
        ''' <summary>
        ''' SelectionMode is ignored in this stub, which always selects whole rows the way a list
        ''' box does. C1's flexSelectionFree instead selects free ranges of cells.
        ''' </summary>
        Public Property SelectionMode As SelModeSettings
        Public Property TabBehavior As TabBehaviorSettings
        ''' <summary>
        ''' WordWrap is not read here, so each cell is drawn on one line and cut with an ellipsis.
        ''' C1 wraps the text when this is True.
        ''' </summary>
        Public Property WordWrap As Boolean
        Public Property Ellipsis As EllipsisSettings
        Public Property ExtendLastCol As Boolean
        ''' <summary>
        ''' Editable and ColComboList are stored but never used, so no cell can be edited in this
        ''' stub. C1 allows editing by keyboard and mouse with flexEDKbdMouse.
        ''' </summary>
        Public Property Editable As EditableSettings
        ''' <summary>
        ''' GridLines and MergeCells are ignored in this stub. Only a line under each fixed row is
        ''' drawn, where C1 draws lines between cells and merges cells in outline mode.
        ''' </summary>
        Public Property GridLines As GridStyleSettings
        Public Property OutlineCol As Integer = -1
        ''' <summary>
        ''' OutlineBar, NodeOpenPicture, NodeClosedPicture and TreeColor are never drawn, and
        ''' clicking a subtotal row does not collapse it. Only setting IsCollapsed collapses rows,
        ''' whereas C1's outline bar toggles them on click.
        ''' </summary>
        Public Property OutlineBar As OutlineBarSettings
        Public Property MergeCells As MergeSettings
        ''' <summary>
        ''' ColumnInfo and StyleInfo only keep the string in this stub. C1 applies such a string to
        ''' the column and style settings.
        ''' </summary>
        Public Property ColumnInfo As String
        Public Property StyleInfo As String
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        ''' <summary>
        ''' FixedCols is stored but not used, so leading columns are drawn like any other. In C1
        ''' they use the fixed colours and stay in place while the grid scrolls.
        ''' </summary>
        Public Property FixedCols As Integer
        ''' <summary>
        ''' In this stub, MouseRow and MouseCol change only when a mouse button goes down, and are
        ''' -1 when nothing is hit. In C1 they report the cell under the pointer as it moves.
        ''' </summary>
        Public ReadOnly Property MouseRow As Integer = -1
        Public ReadOnly Property MouseCol As Integer = -1

        Public Property Redraw As RedrawSettings
            Get
                Return _redraw
            End Get
            Set(value As RedrawSettings)
                _redraw = value
                Refresh2()
            End Set
        End Property

        Public Property Rows As Integer
            Get
                Return _rows.Count
            End Get
            Set(value As Integer)
                While _rows.Count > value
                    _rows.RemoveAt(_rows.Count - 1)
                End While
                While _rows.Count < value
                    _rows.Add(New GridRow(_cols.Count))
                End While
                If _row >= value Then _row = value - 1
                Refresh2()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return _cols.Count
            End Get
            Set(value As Integer)
                While _cols.Count > value
                    _cols.RemoveAt(_cols.Count - 1)
                End While
                While _cols.Count < value
                    _cols.Add(New Column())
                End While
                For Each r In _rows
                    ReDim Preserve r.Text(value - 1)
                    ReDim Preserve r.Checked(value - 1)
                    ReDim Preserve r.Back(value - 1)
                Next
                Refresh2()
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return _fixedRows
            End Get
            Set(value As Integer)
                _fixedRows = value
                Refresh2()
            End Set
        End Property

        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(value As Integer)
                [Select](value, _col)
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(value As Integer)
                _col = value
                RaiseEvent RowColChange(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property TextMatrix(r As Integer, c As Integer) As String
            Get
                Return If(_rows(r).Text(c), "")
            End Get
            Set(value As String)
                _rows(r).Text(c) = value
                Refresh2()
            End Set
        End Property

        Public Property RowData(r As Integer) As Object
            Get
                Return _rows(r).Data
            End Get
            Set(value As Object)
                _rows(r).Data = value
            End Set
        End Property

        Public Property Cell(setting As CellPropertySettings, r As Integer, c As Integer) As Object
            Get
                Select Case setting
                    Case CellPropertySettings.flexcpChecked
                        ' A cell of a Boolean column below the fixed rows reads as unchecked until it is set.
                        If _rows(r).Checked(c) = CellCheckedSettings.flexNoCheckbox AndAlso r >= FixedRows AndAlso _cols(c).DataType Is GetType(Boolean) Then Return CellCheckedSettings.flexUnchecked
                        Return _rows(r).Checked(c)
                    Case CellPropertySettings.flexcpBackColor : Return _rows(r).Back(c)
                    Case CellPropertySettings.flexcpAlignment : Return _cols(c).Alignment
                    Case Else : Return TextMatrix(r, c)
                End Select
            End Get
            Set(value As Object)
                Cell(setting, r, c, r, c) = value
            End Set
        End Property

        Public WriteOnly Property Cell(setting As CellPropertySettings, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As Object
            Set(value As Object)
                For r = r1 To r2
                    For c = c1 To c2
                        Select Case setting
                            Case CellPropertySettings.flexcpChecked : _rows(r).Checked(c) = CType(CInt(value), CellCheckedSettings)
                            Case CellPropertySettings.flexcpBackColor : _rows(r).Back(c) = CType(value, Color)
                            ' Alignment written through Cell is dropped in this stub, and reading
                            ' it returns the column's alignment. In C1 it sets the alignment of
                            ' the given cells.
                            Case CellPropertySettings.flexcpAlignment
                            Case Else : _rows(r).Text(c) = CStr(value)
                        End Select
                    Next
                Next
                Refresh2()
            End Set
        End Property

        Public Sub SetCellCheck(r As Integer, c As Integer, state As CheckEnum)
            Dim v() As CellCheckedSettings = {CellCheckedSettings.flexNoCheckbox, CellCheckedSettings.flexChecked, CellCheckedSettings.flexUnchecked}
            Cell(CellPropertySettings.flexcpChecked, r, c) = v(state)
        End Sub

        Public Property IsSubtotal(r As Integer) As Boolean
            Get
                Return _rows(r).IsSubtotal
            End Get
            Set(value As Boolean)
                _rows(r).IsSubtotal = value
            End Set
        End Property

        ''' <summary>A collapsed subtotal row hides the rows up to the next subtotal row.</summary>
        Public Property IsCollapsed(r As Integer) As Boolean
            Get
                Return _rows(r).IsCollapsed
            End Get
            Set(value As Boolean)
                _rows(r).IsCollapsed = value
                Dim i = r + 1
                While i < _rows.Count AndAlso Not _rows(i).IsSubtotal
                    _rows(i).Hidden = value
                    If value Then _rows(i).IsSelected = False
                    i += 1
                End While
                Refresh2()
            End Set
        End Property

        Public Property IsSelected(r As Integer) As Boolean
            Get
                Return _rows(r).IsSelected
            End Get
            Set(value As Boolean)
                _rows(r).IsSelected = value
                Refresh2()
                RaiseEvent SelChange(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property SelectedRows As Integer
            Get
                Return _rows.FindAll(Function(x) x.IsSelected).Count
            End Get
        End Property

        Public ReadOnly Property SelectedRow(i As Integer) As Integer
            Get
                Return _rows.IndexOf(_rows.FindAll(Function(x) x.IsSelected)(i))
            End Get
        End Property

        Public ReadOnly Property ColumnCollection(c As Integer) As Column
            Get
                Return _cols(c)
            End Get
        End Property

        Public Property ColWidth(c As Integer) As Integer
            Get
                Return If(_cols(c).Width < 0, 100, _cols(c).Width)
            End Get
            Set(value As Integer)
                _cols(c).Width = value
                Refresh2()
            End Set
        End Property

        Public Property ColHidden(c As Integer) As Boolean
            Get
                Return _cols(c).Hidden
            End Get
            Set(value As Boolean)
                _cols(c).Hidden = value
                Refresh2()
            End Set
        End Property

        Public Property ColDataType(c As Integer) As Type
            Get
                Return _cols(c).DataType
            End Get
            Set(value As Type)
                _cols(c).DataType = value
            End Set
        End Property

        Public Property ColAlignment(c As Integer) As AlignmentSettings
            Get
                Return _cols(c).Alignment
            End Get
            Set(value As AlignmentSettings)
                _cols(c).Alignment = value
            End Set
        End Property

        Public Property ColComboList(c As Integer) As String
            Get
                Return _cols(c).ComboList
            End Get
            Set(value As String)
                _cols(c).ComboList = value
            End Set
        End Property

        ''' <summary>
        ''' RowHeight here is read-only and the same for every row, Font.Height plus 4. C1 lets the
        ''' height of each row be set.
        ''' </summary>
        Public ReadOnly Property RowHeight(r As Integer) As Integer
            Get
                Return Font.Height + 4
            End Get
        End Property

        Public Sub AutoSizeCol(c As Integer)
            Dim w = RowHeight(0)
            For Each r In _rows
                w = Math.Max(w, TextRenderer.MeasureText(If(r.Text(c), ""), Font).Width + 8)
            Next
            ColWidth(c) = w
        End Sub

        ''' <summary>Adds a row with tab-separated cell texts, at the end or at the given index.</summary>
        Public Function AddItem(item As String, Optional index As Integer = -1) As Row
            If index < 0 Then index = _rows.Count
            Dim r As New GridRow(_cols.Count)
            Dim parts = item.Split(ControlChars.Tab)
            For c = 0 To Math.Min(parts.Length, _cols.Count) - 1
                r.Text(c) = parts(c)
            Next
            _rows.Insert(index, r)
            Refresh2()
            Return New Row(index)
        End Function

        Public Sub RemoveItem(index As Integer)
            _rows.RemoveAt(index)
            If _row >= _rows.Count Then _row = _rows.Count - 1
            Refresh2()
            RaiseEvent SelChange(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The first row from rowStart whose text in col equals strFind, or -1.</summary>
        Public Function FindRow(strFind As String, rowStart As Integer, col As Integer, caseSensitive As Boolean) As Integer
            Dim cmp = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            For r = Math.Max(rowStart, 0) To _rows.Count - 1
                If String.Equals(If(_rows(r).Text(col), ""), strFind, cmp) Then Return r
            Next
            Return -1
        End Function

        ''' <summary>Makes the cell current and its row the only selected one.</summary>
        Public Sub [Select](r As Integer, c As Integer, Optional show As Boolean = False)
            For Each x In _rows
                x.IsSelected = False
            Next
            _row = r
            _col = c
            If r >= 0 AndAlso r < _rows.Count Then _rows(r).IsSelected = True
            If show Then ShowCell(r, c)
            Refresh2()
            RaiseEvent RowColChange(Me, EventArgs.Empty)
            RaiseEvent SelChange(Me, EventArgs.Empty)
        End Sub

        Public Sub ShowCell(r As Integer, c As Integer)
            Dim visible = VisibleRows()
            Dim pos = visible.IndexOf(r)
            If pos < 0 Then Exit Sub
            Dim fit = Math.Max(1, ClientSize.Height \ RowHeight(0) - _fixedRows)
            If pos - _fixedRows < _top Then _top = Math.Max(0, pos - _fixedRows)
            If pos - _fixedRows >= _top + fit Then _top = pos - _fixedRows - fit + 1
            Refresh2()
        End Sub

        ''' <summary>
        ''' Sorts the scrollable rows by the current column. Subtotal rows stay where they are and
        ''' the rows between two of them are sorted among themselves.
        ''' </summary>
        Public WriteOnly Property Sort As SortSettings
            Set(value As SortSettings)
                If value = SortSettings.flexSortNone Then Exit Property
                Dim c = _col
                Dim sign = If(value = SortSettings.flexSortGenericDescending, -1, 1)
                Dim start = _fixedRows
                For i = _fixedRows To _rows.Count
                    If i = _rows.Count OrElse _rows(i).IsSubtotal Then
                        Dim part = _rows.GetRange(start, i - start)
                        Dim sorted = part.OrderBy(Function(x) x.Text(c), Comparer(Of String).Create(Function(a, b) sign * CompareText(a, b))).ToList()
                        For k = 0 To sorted.Count - 1
                            _rows(start + k) = sorted(k)
                        Next
                        start = i + 1
                    End If
                Next
                Refresh2()
            End Set
        End Property

        Private Shared Function CompareText(a As String, b As String) As Integer
            Dim x, y As Double
            If Double.TryParse(a, x) AndAlso Double.TryParse(b, y) Then Return x.CompareTo(y)
            Return String.Compare(If(a, ""), If(b, ""), StringComparison.CurrentCultureIgnoreCase)
        End Function

        Private Function VisibleRows() As List(Of Integer)
            Dim l As New List(Of Integer)
            For r = 0 To _rows.Count - 1
                If Not _rows(r).Hidden Then l.Add(r)
            Next
            Return l
        End Function

        Private Sub Refresh2()
            If _redraw <> RedrawSettings.flexRDNone Then Invalidate()
        End Sub

        Private Function HitTest(p As Point, ByRef r As Integer, ByRef c As Integer) As Boolean
            Dim visible = VisibleRows()
            Dim line = p.Y \ RowHeight(0)
            If line >= _fixedRows Then line += _top
            r = If(line < visible.Count, visible(line), -1)
            c = -1
            Dim x = 0
            For i = 0 To _cols.Count - 1
                If _cols(i).Hidden Then Continue For
                If p.X >= x AndAlso p.X < x + ColWidth(i) Then c = i
                x += ColWidth(i)
            Next
            Return r >= 0
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            Dim r, c As Integer
            HitTest(e.Location, r, c)
            _MouseRow = r
            _MouseCol = c
            If r >= _fixedRows AndAlso e.Button = MouseButtons.Left Then
                If (ModifierKeys And Keys.Control) = Keys.Control Then
                    _row = r
                    IsSelected(r) = Not _rows(r).IsSelected
                ElseIf (ModifierKeys And Keys.Shift) = Keys.Shift AndAlso _row >= _fixedRows Then
                    For i = Math.Min(r, _row) To Math.Max(r, _row)
                        _rows(i).IsSelected = Not _rows(i).Hidden
                    Next
                    _row = r
                    RaiseEvent SelChange(Me, EventArgs.Empty)
                Else
                    [Select](r, Math.Max(c, 0))
                End If
            ElseIf r >= 0 AndAlso c >= 0 AndAlso AllowSorting <> AllowSortingEnum.None Then
                Dim args As New SortColEventArgs(c)
                RaiseEvent BeforeSort(Me, args)
                If Not args.Cancel Then
                    _col = c
                    ' A header click always sorts ascending in this stub. C1 reverses the order
                    ' when the same column header is clicked again.
                    Sort = SortSettings.flexSortGenericAscending
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            _top = Math.Max(0, Math.Min(_top - Math.Sign(e.Delta), VisibleRows().Count - _fixedRows - 1))
            Refresh2()
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return keyData = Keys.Up OrElse keyData = Keys.Down OrElse MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Exit Sub
            Dim visible = VisibleRows()
            Dim pos = visible.IndexOf(_row)
            If e.KeyCode = Keys.Down AndAlso pos + 1 < visible.Count Then
                [Select](visible(pos + 1), _col, True)
            ElseIf e.KeyCode = Keys.Up AndAlso pos - 1 >= _fixedRows Then
                [Select](visible(pos - 1), _col, True)
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            g.Clear(BackColorBkg)
            Dim h = RowHeight(0)
            Dim visible = VisibleRows()
            Dim y = 0
            For line = 0 To visible.Count - 1
                If line >= _fixedRows AndAlso line < _fixedRows + _top Then Continue For
                Dim r = visible(line)
                Dim gr = _rows(r)
                Dim fixedRow = line < _fixedRows
                Dim x = 0
                For c = 0 To _cols.Count - 1
                    If _cols(c).Hidden Then Continue For
                    Dim w = ColWidth(c)
                    If ExtendLastCol AndAlso c = _cols.Count - 1 Then w = Math.Max(w, ClientSize.Width - x)
                    Dim rect As New Rectangle(x, y, w, h)
                    Dim back = If(fixedRow, BackColorFixed, If(gr.IsSelected, BackColorSel, If(gr.Back(c).IsEmpty, BackColor, gr.Back(c))))
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, rect)
                    End Using
                    Dim text = If(gr.Text(c), "")
                    Dim img As Image = Nothing
                    If Not fixedRow AndAlso _cols(c).ImageMap IsNot Nothing AndAlso _cols(c).ImageMap.ContainsKey(text) Then
                        img = CType(_cols(c).ImageMap(text), Image)
                        g.DrawImage(img, rect.X + (w - img.Width) \ 2, rect.Y + (h - img.Height) \ 2, img.Width, img.Height)
                    End If
                    If gr.Checked(c) <> CellCheckedSettings.flexNoCheckbox Then
                        ControlPaint.DrawCheckBox(g, New Rectangle(rect.X + (w - 13) \ 2, rect.Y + (h - 13) \ 2, 13, 13),
                                                  If(gr.Checked(c) = CellCheckedSettings.flexChecked, ButtonState.Checked, ButtonState.Normal))
                    ElseIf img Is Nothing OrElse _cols(c).ImageAndText Then
                        Dim flags = TextFormatFlags.VerticalCenter Or If(Ellipsis = EllipsisSettings.flexEllipsisPath, TextFormatFlags.PathEllipsis, TextFormatFlags.EndEllipsis)
                        Dim wide = If(gr.IsSubtotal AndAlso c = OutlineCol, New Rectangle(x, y, ClientSize.Width - x, h), rect)
                        TextRenderer.DrawText(g, text, Font, wide, If(fixedRow, ForeColorFixed, If(gr.IsSelected, ForeColorSel, ForeColor)), flags)
                        If gr.IsSubtotal AndAlso c = OutlineCol Then Exit For
                    End If
                    x += w
                Next
                If fixedRow Then
                    Using p As New Pen(GridColorFixed)
                        g.DrawLine(p, 0, y + h - 1, ClientSize.Width, y + h - 1)
                    End Using
                End If
                y += h
                If y > ClientSize.Height Then Exit For
            Next
            ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub

    End Class

End Namespace
