' Helpers for C1FlexGridClassic grids: a shared default look and selection setup, image maps built
' from an ImageList for one or several columns, sorting by a column, and setting the check state
' of a whole column. GridDraw switches a grid's redraw off and later back on, so a bulk update
' such as SetCheckedState repaints once at the end. TurnOff must run before TurnOn, and TurnOn
' only acts on a grid that this same GridDraw switched off. SortData holds a column and an order
' so a sort can be kept and replayed later through SortGrid.
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid

Friend Class PrideTorFlexGrid
	
	Friend Class GridDraw
		private _fg as C1FlexGridClassic
		''' <summary>
		''' Set only when this instance switched redraw off itself; a grid already at flexRDNone
		''' leaves it False, so TurnOn does not end a suspension that something else started.
		''' </summary>
		Private _TurnedOff As Boolean
		
		Friend ReadOnly Property TurnedOff() As Boolean
			Get
				Return _TurnedOff
			End Get
		End Property
		
		Friend Sub TurnOff(ByVal fg As C1FlexGridClassic)
			Try
				If Not fg Is Nothing Then
					If fg.Redraw <> RedrawSettings.flexRDNone Then
						fg.Redraw = RedrawSettings.flexRDNone
						_fg = fg
						_TurnedOff = True
					End If
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
		
		Friend Sub TurnOn()
			Try
				If _TurnedOff = True AndAlso Not _fg Is Nothing Then
					' Redraw is restored to flexRDDirect whatever mode the grid had before
					' TurnOff, since the earlier setting is not saved.
					_fg.Redraw = RedrawSettings.flexRDDirect
					_TurnedOff = False
				End If
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
			End Try
		End Sub
	End Class
	
	
	Friend Class SortData
		Friend ReadOnly Col As Integer
		Friend ReadOnly Order As SortSettings
		Friend Sub New(ByVal Column As Integer, ByVal SortOrder As SortSettings)
			Col = Column
			Order = SortOrder
		End Sub
	End Class
	
	Friend Shared Sub SetDefaultValues(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
		With fg
			.AllowBigSelection = False
			.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
			.AllowSelection = True
			.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn
			.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
			.BackColorAlternate = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
			.BackColorBkg = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
			.BackColorFixed = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaption)
			.BackColorSel = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.GradientActiveCaption)
			.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExSortShow
			.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
			.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
			.ForeColorFixed = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaptionText)
			.ForeColorSel = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
			.GridColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Transparent)
			.GridColorFixed = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.SteelBlue)
			.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
			.ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.AlwaysVisible
			.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionListBox
			.TabBehavior = C1.Win.C1FlexGrid.Classic.TabBehaviorSettings.flexTabControls
		End With
	End Sub
	
	''' <summary>
	''' Maps each ImageList key to its image, so a cell whose value equals a key shows that
	''' image. Images without a key are left out.
	''' </summary>
	Friend Shared Function CreateColImageMap(ByVal fg As C1FlexGridClassic, ByVal col As Integer, ByVal iml As System.Windows.Forms.ImageList, Optional ByVal align As ImageAlignEnum = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter, Optional ByVal showText As Boolean = False) As C1.Win.C1FlexGrid.Column
		' Hashtable.Add throws on a repeated key, so two images sharing one key make this method
		' throw, as nothing here catches it.
		With iml.Images
			Dim oHashTable As New System.Collections.Hashtable(.Count)
			Dim i As Integer
			For i = 0 To .Count - 1
				If .Keys(i).Length > 0 Then oHashTable.Add(.Keys(i), .Item(i))
			Next
			
			' Replaces any image map the column already had and returns the column so the caller
			' can adjust it further.
			Dim c As C1.Win.C1FlexGrid.Column = fg.ColumnCollection(col)
			c.ImageMap = oHashTable
			c.ImageAndText = showText
			c.ImageAlign = align
			Return c
		End With
	End Function
	
	Friend Shared Sub CreateColImageMap(ByVal fg As C1FlexGridClassic, ByVal cols() As Integer, ByVal iml As System.Windows.Forms.ImageList, Optional ByVal align As ImageAlignEnum = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter, Optional ByVal showText As Boolean = False)
		With iml.Images
			Dim oHashTable As New System.Collections.Hashtable(.Count)
			Dim i As Integer
			For i = 0 To .Count - 1
				If .Keys(i).Length > 0 Then oHashTable.Add(.Keys(i), .Item(i))
			Next
			
			' The map is built once and then assigned to every listed column with the same
			' alignment and text setting.
			For i = 0 To cols.Length - 1
				Dim c As C1.Win.C1FlexGrid.Column = fg.ColumnCollection(cols(i))
				c.ImageMap = oHashTable
				c.ImageAndText = showText
				c.ImageAlign = align
			Next
		End With
	End Sub
	
	Friend Shared Sub SortGrid(ByVal fg As C1FlexGridClassic, ByVal Data As SortData)
		' A Nothing SortData is ignored, so a missing saved sort leaves the row order unchanged.
		If Data Is Nothing = False Then
			SortGrid(fg, Data.Col, Data.Order)
		End If
	End Sub
	
	Friend Shared Sub SortGrid(ByVal fg As C1FlexGridClassic, ByVal Col As Integer, ByVal Order As SortSettings)
		Try
			If fg.Rows > 0 Then
				' Selecting the first data row in Col makes that column the selection that the
				' Sort setting then orders the rows by.
				fg.Select(fg.FixedRows, Col)
				fg.Sort = Order
			End If
		Catch ex As Exception
		End Try
	End Sub
	
	Friend Shared Sub SetCheckedState(ByVal fg As C1FlexGridClassic, ByVal column As Integer, ByVal state As C1.Win.C1FlexGrid.CheckEnum)
		Dim oDraw As New GridDraw()
		Try
			' Only the rows below the fixed rows are changed; a grid with nothing but header rows
			' is left alone.
			If fg.Rows > fg.FixedRows Then
				oDraw.TurnOff(fg)
				For i As Integer = fg.FixedRows To fg.Rows - 1
					fg.SetCellCheck(i, column, state)
				Next
				oDraw.TurnOn()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		Finally
			If Not oDraw Is Nothing Then
				' Runs even when SetCellCheck throws, so redraw comes back on; after a normal run
				' the earlier TurnOn already cleared _TurnedOff, so this call does nothing.
				oDraw.TurnOn()
			End If
		End Try
	End Sub
	
End Class
