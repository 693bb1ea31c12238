' Implements a small owner-drawn tree control: nodes live in nested NodeCollections, and each
' paint flattens the expanded ones into rows, measures and lays them out, then draws them shifted
' by the scroll offsets. The layout pass stores each node's Bounds and PlusBounds, and mouse hit
' tests and keyboard navigation read those stored rectangles. So input handling depends on a paint
' having run first with the current scroll position. Selection changes go through the Selected
' property, which raises SelectedNodeChanged and repaints.
Namespace Forms
	Public Class SimpleTreeView
		Private _selected As SimpleTreeNode
		''' <summary>
		''' Scroll offsets captured by the last paint; PointToLocal adds them to client coordinates
		''' so clicks can be compared with the stored Bounds.
		''' </summary>
		Private _vscroll As Int32 = 0
		Private _hscroll As Int32 = 0
		''' <summary>
		''' Cached size of "Ag" in the control font. Empty means not yet measured; OnFontChanged
		''' clears it.
		''' </summary>
		Private _textSize As SizeF = SizeF.Empty
		Private _nodes As NodeCollection

		Public Sub New()
			InitializeComponent()

			' Lets the control take focus, so ProcessCmdKey receives the arrow keys.
			SetStyle(ControlStyles.Selectable, True)

			Nodes = New NodeCollection()
			MyBase.DoubleBuffered = True
			AutoScroll = True
		End Sub

		''' <summary>
		''' One visible row: the node and its depth, in on-screen order.
		''' </summary>
		Private Class PaintNode
			Public level As Int32
			Public node As SimpleTreeNode
			Public Sub New(ByVal n As SimpleTreeNode, ByVal lvl As Int32)
				level = lvl
				node = n
			End Sub

			Public Sub Paint(ByVal size As Size, ByVal g As Graphics, ByVal f As Font, ByVal isSelected As Boolean)
				If Not String.IsNullOrEmpty(node.Text) Then
					If isSelected Then
						' The highlight spans the full control width, not just the text bounds.
						Using b As New SolidBrush(SystemColors.HotTrack)
							g.FillRectangle(b, 0, node.Bounds.Y, size.Width, node.Bounds.Height)
						End Using
					End If
					Using b As New SolidBrush(If(isSelected, Color.White, node.ForeColor))
						Using sf As New StringFormat
							sf.LineAlignment = StringAlignment.Center
							g.DrawString(node.Text, If(node.Font, f), b, node.Bounds, sf)
						End Using
					End Using
				End If
				If Not node.PlusBounds.IsEmpty Then
					Dim padding As Single = 3
					Using p As New Pen(Color.Black, 1)
						Dim plusRect As Rectangle = node.PlusBounds
						' Insets the glyph so it is a centred square of side min(width, height)
						' minus twice the padding. For a 13x16 box the side is 7, so w = 3 and h =
						' 4.5.
						Dim w As Single = (plusRect.Width - (Math.Min(plusRect.Width, plusRect.Height) - padding * 2)) / 2
						Dim h As Single = (plusRect.Height - (Math.Min(plusRect.Width, plusRect.Height) - padding * 2)) / 2

						Dim ycenter As Single = plusRect.Top + plusRect.Height / 2
						Dim xcenter As Single = plusRect.X + plusRect.Width / 2

						Dim lineOffset As Single = Math.Sqrt(1.0 / 2.0)

						Dim shift As Single = 2
						' The minus stroke is always drawn. A collapsed node also gets the
						' vertical stroke, which makes it a plus. Both strokes are raised by shift
						' pixels.
						g.DrawLine(p, plusRect.Left + w, ycenter + lineOffset - shift, plusRect.Right - w - lineOffset, ycenter + lineOffset - shift)
						If Not node.IsExpanded Then
							g.DrawLine(p, xcenter, plusRect.Top + h + lineOffset - shift, xcenter, plusRect.Bottom - h - shift)
						End If
					End Using
				End If
			End Sub
		End Class

		Public Property Nodes() As NodeCollection
			Get
				Return _nodes
			End Get
			Private Set(ByVal value As NodeCollection)
				_nodes = value
			End Set
		End Property

		''' <summary>
		''' Does not call the base handler, so the mouse wheel does not scroll the control.
		''' </summary>
		Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
		End Sub

		Protected Overrides Sub OnScroll(ByVal se As System.Windows.Forms.ScrollEventArgs)
			MyBase.OnScroll(se)

			Invalidate()
			' Repaints at once so the new scroll position is read into the offsets before the next
			' hit test.
			Update()
		End Sub


		Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
			MyBase.OnPaint(e)

			Dim paintNodeList = SelectNodesForPainting(Nodes, 0).ToList
			' Layout runs on every paint, so Bounds always match the rows just drawn, and
			' AutoScrollMinSize tracks the expanded content.
			AutoScrollMinSize = MeasureNodes(e.Graphics, paintNodeList)
			' The offsets are read from the scroll position: Mono raises every scroll as horizontal
			' and before the bar moves.
			_hscroll = -AutoScrollPosition.X
			_vscroll = -AutoScrollPosition.Y
			' When the content fits in that dimension, no offset applies.
			If Me.Size.Width >= AutoScrollMinSize.Width Then
				_hscroll = 0
			End If

			If Me.Size.Height >= AutoScrollMinSize.Height Then
				_vscroll = 0
			End If

			e.Graphics.TranslateTransform(0 - _hscroll, 0 - _vscroll)

			For Each paintNode In paintNodeList
				paintNode.Paint(Me.Size, e.Graphics, Me.Font, paintNode.node Is Selected)
			Next
		End Sub

		Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
			MyBase.OnMouseDown(e)

			' Forces a synchronous paint first, so Bounds and scroll offsets are current before
			' the hit test.
			Invalidate()
			Update()

			Focus()
			SelectTreeItem(PointToLocal(e.Location))
		End Sub

		Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
			MyBase.OnMouseDoubleClick(e)
			Invalidate()
			Update()

			Focus()
			Dim pos = PointToLocal(e.Location)

			' The click also selects the row. Expansion is then toggled for any node that has
			' children.
			Dim clickedNode = SelectTreeItem(pos)
			If clickedNode IsNot Nothing AndAlso clickedNode.HasChildren Then
				clickedNode.IsExpanded = Not clickedNode.IsExpanded
				Invalidate()
			End If
		End Sub

		Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
			If Selected IsNot Nothing Then
				' The key code is compared without its modifiers. Arrow keys are consumed only while
				' a node is selected; otherwise they go to the base handler.
				If (keyData And Keys.KeyCode) = Keys.Right Then
					OnRight()
					Return True
				ElseIf (keyData And Keys.KeyCode) = Keys.Left Then
					OnLeft()
					Return True
				ElseIf (keyData And Keys.KeyCode) = Keys.Up Then
					OnUp()
					Return True
				ElseIf (keyData And Keys.KeyCode) = Keys.Down Then
					OnDown()
					Return True
				End If
			End If

			Return MyBase.ProcessCmdKey(msg, keyData)
		End Function

		''' <summary>
		''' Reassigning Selected raises no event when the node is already selected; it only makes
		''' the collapsed node the selection.
		''' </summary>
		Private Sub CollapseNode(ByVal selectedNode As SimpleTreeNode)
			selectedNode.IsExpanded = False
			Selected = selectedNode
			Invalidate()
		End Sub

		''' <summary>
		''' Toggles rather than only expanding; the plus box click uses it both ways.
		''' </summary>
		Private Sub ExpandNode(ByVal node As SimpleTreeNode)
			If node.HasChildren Then
				node.IsExpanded = Not node.IsExpanded
				Invalidate()
			End If
		End Sub

		Private Function SelectTreeItem(ByVal location As Point) As SimpleTreeNode
			' Top-level nodes are tried in order, and the first hit wins.
			For Each n In Nodes
				Dim found = OnMouseDown(n, location)
				If found IsNot Nothing Then
					Return found
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Checks the plus box before the row, so a box click toggles without changing the
		''' selection. Row hits compare only Y, so any X within the row's band selects it. Children
		''' are searched only when the node is expanded, because collapsed nodes keep stale Bounds
		''' from earlier layouts.
		''' </summary>
		Private Overloads Function OnMouseDown(ByVal node As SimpleTreeNode, ByVal location As Point) As SimpleTreeNode
			If HitTestExpand(node, location) Then
				ExpandNode(node)
				Return node
			End If

			Dim rect = node.Bounds
			If Not rect.IsEmpty AndAlso rect.Y <= location.Y AndAlso location.Y <= rect.Bottom Then
				Selected = node
				Return node
			End If

			If node.IsExpanded Then
				For Each n In node.Nodes
					Dim found = OnMouseDown(n, location)
					If found IsNot Nothing Then
						Return found
					End If
				Next
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Left collapses an expanded node. On a collapsed one it moves to the parent, and at the
		''' top level it does nothing.
		''' </summary>
		Private Sub OnLeft()
			If Selected IsNot Nothing Then
				If Selected.IsExpanded Then
					CollapseNode(Selected)
				Else
					If Selected.Parent IsNot Nothing Then
						Selected = Selected.Parent
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Right expands a collapsed node that has children. If the node is already expanded, Right
		''' moves to its first child. A leaf is left unchanged.
		''' </summary>
		Private Sub OnRight()
			If Selected IsNot Nothing Then
				If Not Selected.IsExpanded AndAlso Selected.HasChildren Then
					Selected.IsExpanded = True
					Invalidate()
				ElseIf Selected.IsExpanded AndAlso Selected.HasChildren Then
					Selected = Selected.Nodes.First()
				End If
			End If
		End Sub

		Private Sub OnUp()
			If Selected IsNot Nothing Then
				' Siblings are the parent's children, or the root collection for top-level nodes,
				' whose Parent is Nothing.
				Selected = GetPrevious(Selected, If(Selected.Parent IsNot Nothing, Selected.Parent.Nodes, Nodes))
			End If
		End Sub

		Private Sub OnDown()
			If Selected IsNot Nothing Then
				Selected = GetNext(Selected, If(Selected.Parent IsNot Nothing, Selected.Parent.Nodes, Nodes), moveInTargetChildren:=True)
			End If
		End Sub

		''' <summary>
		''' Moves to the previous sibling itself, not into that sibling's children. On the first
		''' sibling it moves to the parent, and a first top-level node stays put.
		''' </summary>
		Private Function GetPrevious(ByVal target As SimpleTreeNode, ByVal siblings As NodeCollection) As SimpleTreeNode
			Dim previousIndex = siblings.IndexOf(target)
			If previousIndex = -1 Then
				Return target
			End If

			If previousIndex <> 0 Then
				Return siblings(previousIndex - 1)
			End If

			Dim parent As SimpleTreeNode
			parent = target.Parent
			Return If(parent IsNot Nothing, parent, target)
		End Function

		''' <summary>
		''' Descends into an expanded node first. After the last sibling it climbs and takes the
		''' parent's next sibling. The recursion passes False so it does not step back into the
		''' parent's children. When no higher next sibling exists, the top-level ancestor reached is
		''' returned.
		''' </summary>
		Private Function GetNext(ByVal target As SimpleTreeNode, ByVal siblings As NodeCollection, ByVal moveInTargetChildren As Boolean) As SimpleTreeNode
			If moveInTargetChildren AndAlso target.IsExpanded AndAlso target.HasChildren Then
				Return target.Nodes.First()
			End If

			Dim targetIndex = siblings.IndexOf(target)
			If targetIndex = -1 Then
				Return Nothing
			End If

			If (targetIndex + 1) < siblings.Count Then
				Return siblings(targetIndex + 1)
			End If

			Dim parent = target.Parent
			If parent Is Nothing Then
				Return target
			End If

			Return GetNext(parent, If(parent.Parent IsNot Nothing, parent.Parent.Nodes, Nodes), False)
		End Function

		''' <summary>
		''' Depth-first pre-order flattening: each node is followed by its expanded descendants.
		''' That yields top-to-bottom row order, with level as the indent depth.
		''' </summary>
		Private Function SelectNodesForPainting(ByVal nodeList As NodeCollection, ByVal level As Int32) As IEnumerable(Of PaintNode)
			Dim results = New List(Of PaintNode)

			Dim node As SimpleTreeNode
			For Each node In nodeList
				results.Add(New PaintNode(node, level))
				If node.IsExpanded AndAlso node.HasChildren Then
					Dim childNode As PaintNode
					For Each childNode In SelectNodesForPainting(node.Nodes, level + 1)
						results.Add(childNode)
					Next
				End If
			Next
			Return results
		End Function

		''' <summary>
		''' Stacks rows vertically in list order and returns the extent of the whole layout. The
		''' control uses that extent as its scroll size.
		''' </summary>
		Private Function MeasureNodes(ByVal g As Graphics, ByVal paintNodes As IEnumerable(Of PaintNode)) As Size
			Dim textHeight As Int32 = 12
			Dim minimumSize As Size = New Size(0, 0)

			If _textSize.IsEmpty AndAlso g IsNot Nothing Then
				_textSize = g.MeasureString("Ag", Font)
			End If
			' Fix truncates, so a 15.6 height gives 15. That value is both the plus box width and
			' part of the indent.
			textHeight = CType(Fix(_textSize.Height), Integer)

			Dim nodeWidth As Int32
			Dim nodeHeight As Int32
			Dim paddingLeft As Int32
			Dim paddingTop As Int32
			Dim node As SimpleTreeNode
			Dim level As Int32
			Dim nodeMeasurement As SizeF

			For Each item In paintNodes
				node = item.node
				level = item.level
				nodeMeasurement = _textSize

				' An empty measurement means not yet measured, and the Text and Font setters and
				' OnFontChanged clear it. Nodes without text keep the "Ag" size so they still take a
				' row.
				If node.textMeasurement.IsEmpty Then
					If Not String.IsNullOrEmpty(node.Text) Then
						nodeMeasurement = If(g Is Nothing, node.textMeasurement, g.MeasureString(node.Text, If(node.Font, Font)))
					End If
					node.textMeasurement = nodeMeasurement
				Else
					nodeMeasurement = node.textMeasurement
				End If

				' Each level indents 5 pixels. With textHeight 15 and level 2, paddingLeft = 15 +
				' 6 + 10 = 31, which leaves room for the plus box to its left.
				paddingLeft = textHeight + 6 + (level * 5)
				' Each row starts 3 pixels below the previous row's bottom, because
				' minimumSize.Height holds that bottom.
				paddingTop = 3 + minimumSize.Height
				nodeWidth = CInt(Math.Ceiling(nodeMeasurement.Width + 3))
				nodeHeight = CInt(Math.Ceiling(nodeMeasurement.Height + 3))

				node.Bounds = New Rectangle(paddingLeft, paddingTop, nodeWidth, nodeHeight)
				If node.HasChildren Then
					node.PlusBounds = New Rectangle(paddingLeft - textHeight, paddingTop, textHeight, nodeHeight)
				Else
					node.PlusBounds = Rectangle.Empty
				End If
				' Width is the widest row's right edge, and height is the last row's bottom.
				minimumSize = New Size(Math.Max(minimumSize.Width, paddingLeft + nodeWidth), (paddingTop + nodeHeight))
			Next

			Return minimumSize
		End Function

		Private Function PointToLocal(ByVal p As Point) As Point
			' Converts a client point into layout coordinates, undoing the translation used in
			' OnPaint.
			Return New Point(p.X + _hscroll, p.Y + _vscroll)
		End Function

		Private Function HitTest(ByVal rect As Rectangle, ByVal position As Point) As Boolean
			If Not rect.IsEmpty Then
				' Edges are inclusive on all four sides, and an empty rectangle never hits.
				If position.X < rect.Left OrElse position.X > rect.Right OrElse position.Y < rect.Top OrElse position.Y > rect.Bottom Then
					Return False
				Else
					Return True
				End If
			End If

			Return False
		End Function

		Public Function HitTestExpand(ByVal node As SimpleTreeNode, ByVal position As Point) As Boolean
			Return HitTest(node.PlusBounds, position)
		End Function

		Public Function HitTest(ByVal node As SimpleTreeNode, ByVal position As Point) As Boolean
			Return HitTest(node.Bounds, position)
		End Function

		''' <summary>
		''' Clears the cached layout recursively, including collapsed subtrees, so every node is
		''' measured again with the new font.
		''' </summary>
		Private Sub ResetNodeBounds(ByVal node As SimpleTreeNode)
			node.Bounds = Rectangle.Empty
			node.textMeasurement = SizeF.Empty
			Dim n As SimpleTreeNode
			For Each n In node.Nodes
				ResetNodeBounds(n)
			Next
		End Sub

		Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
			_textSize = SizeF.Empty

			For Each n In Nodes
				ResetNodeBounds(n)
			Next

			MyBase.OnFontChanged(e)
			Invalidate()
		End Sub

		' Property: Selected
		' Purpose:  Provides access to currently selected node in tree.
		Public Property Selected() As SimpleTreeNode
			Get
				Return _selected
			End Get
			Set(ByVal value As SimpleTreeNode)
				' The event fires and the control repaints only on a real change. Nothing is
				' accepted and clears the selection.
				If value IsNot _selected Then
					_selected = value
					RaiseEvent SelectedNodeChanged(Me, EventArgs.Empty)
					Invalidate()
				End If
			End Set
		End Property

		Public Event SelectedNodeChanged As EventHandler
	End Class

	Public Class SimpleTreeNode
		Private _text As String
		Private _font As Font
		''' <summary>
		''' Cached text size, filled by MeasureNodes; empty means it must be measured again.
		''' </summary>
		Friend textMeasurement As SizeF

		Public Sub New()
			Me.New(Nothing, Nothing)
		End Sub

		Public Sub New(ByVal text As String)
			Me.New(text, Nothing)
		End Sub

		Public Sub New(ByVal txt As String, ByVal children As SimpleTreeNode())
			' The collection is owned by this node, so children added to it get this node as
			' Parent.
			Nodes = New NodeCollection(Me)
			ForeColor = Color.Black

			Text = txt

			If children IsNot Nothing Then
				Dim node As SimpleTreeNode
				For Each node In children
					Nodes.Add(node)
				Next
			End If
		End Sub

		Public Property Text() As String
			Get
				Return _text
			End Get
			Set(ByVal value As String)
				' VB's string comparison treats Nothing and an empty string as equal, so switching
				' between them leaves the cache alone.
				If _text <> value Then
					_text = value
					Bounds = Rectangle.Empty
					textMeasurement = Size.Empty
				End If
			End Set
		End Property

		Public Property ForeColor As Color
		Public Property Font As Font
			Get
				Return _font
			End Get
			Set(value As Font)
				' Reference comparison: assigning a different Font object clears the cached layout
				' even if it is equal in value.
				If _font IsNot value Then
					_font = value
					Bounds = Rectangle.Empty
					textMeasurement = Size.Empty
				End If
			End Set
		End Property

		Public Property Tag As Object

		Public Property Nodes As NodeCollection

		Public ReadOnly Property HasChildren() As Boolean
			Get
				Return Nodes.Count > 0
			End Get
		End Property

		Public Property Parent As SimpleTreeNode

		Public Property Bounds As Rectangle

		Public Property PlusBounds As Rectangle

		Public Property IsExpanded As Boolean

		Public Property Name As String
	End Class

	Public Class NodeCollection
		Implements ICollection(Of SimpleTreeNode)
		''' <summary>
		''' The owner is Nothing for the control's root collection. Top-level nodes therefore get
		''' Parent Nothing, which navigation uses to detect the root.
		''' </summary>
		Private _items As List(Of SimpleTreeNode)
		Private _owner As SimpleTreeNode

		Public Sub New()
			Me.New(Nothing)
		End Sub

		Public Sub New(ByVal owner As SimpleTreeNode)
			_owner = owner
			_items = New List(Of SimpleTreeNode)
		End Sub

		Public Function IndexOf(ByVal node As SimpleTreeNode) As Int32
			Return _items.IndexOf(node)
		End Function

		Public Sub Insert(ByVal index As Int32, ByVal node As SimpleTreeNode)
			_items.Insert(index, node)
			' Parent is overwritten without removing the node from any other collection.
			node.Parent = _owner
		End Sub

		Default Public ReadOnly Property Item(ByVal index As Int32) As SimpleTreeNode
			Get
				Return _items(index)
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal name As String) As SimpleTreeNode
			Get
				' The first node with a matching Name wins; Nothing is returned when none matches.
				Return _items.FirstOrDefault(Function(x) x.Name = name)
			End Get
		End Property

		Public Sub RemoveAll(ByVal values As IEnumerable(Of SimpleTreeNode))
			Dim r As SimpleTreeNode
			For Each r In values
				Remove(r)
			Next
		End Sub

		Public Sub Add(ByVal item As SimpleTreeNode) Implements ICollection(Of SimpleTreeNode).Add
			_items.Add(item)
			item.Parent = _owner
		End Sub

		Public Sub Clear() Implements ICollection(Of SimpleTreeNode).Clear
			' Detaches every child before emptying the list, so no node keeps pointing at this
			' owner.
			For Each node In _items
				node.Parent = Nothing
			Next
			_items.Clear()
		End Sub

		Public Function Contains(ByVal item As SimpleTreeNode) As Boolean Implements ICollection(Of SimpleTreeNode).Contains
			Return _items.Contains(item)
		End Function

		Public Sub CopyTo(ByVal array() As SimpleTreeNode, ByVal arrayIndex As Integer) Implements ICollection(Of SimpleTreeNode).CopyTo
			_items.CopyTo(array, arrayIndex)
		End Sub

		Public ReadOnly Property Count As Integer Implements ICollection(Of SimpleTreeNode).Count
			Get
				Return _items.Count
			End Get
		End Property

		Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of SimpleTreeNode).IsReadOnly
			Get
				Return False
			End Get
		End Property

		Public Function Remove(ByVal item As SimpleTreeNode) As Boolean Implements ICollection(Of SimpleTreeNode).Remove
			Dim ret = _items.Remove(item)
			' Parent is cleared only when the node was actually in this collection.
			If ret Then
				item.Parent = Nothing
			End If

			Return ret
		End Function

		Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SimpleTreeNode) Implements System.Collections.Generic.IEnumerable(Of SimpleTreeNode).GetEnumerator
			Return _items.GetEnumerator
		End Function

		Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return _items.GetEnumerator
		End Function
	End Class
End Namespace
