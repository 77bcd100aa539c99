Namespace Controles
''' <summary>
''' Tree with options to collapse other roots, redirect selection from parents to a child, block
''' expand and collapse on double click, and keep the selection highlighted after leaving.
''' </summary>
Public Class TreeView : Inherits Windows.Forms.TreeView
#Region "Attributs"
	Private _DevelopperNoeudReduireAutresNoeuds As Boolean
	Private _EmpecherSelectionNoeudParent As Boolean
	Private _EmpecherDevelopperReduireDoubleClic As Boolean
	Private _DoubleClic As Boolean
	Private _NoeudPrecedentSelectionne As TreeNode
#End Region

	Public Shadows Property DoubleBuffered As Boolean
		Get
			Return MyBase.DoubleBuffered
		End Get
		Set(ByVal value As Boolean)
			MyBase.DoubleBuffered = value
		End Set
	End Property

	''' <summary>
	''' obtient ou définit la valeur indiquant si l'on réduit les autres noeuds lors du
	''' développement d'un noeud parent
	''' </summary>
	Public Property DevelopperNoeudReduireAutresNoeuds As Boolean
		Get
			Return _DevelopperNoeudReduireAutresNoeuds
		End Get
		Set(ByVal value As Boolean)
			' Changing the option collapses everything and clears the selection.
			_DevelopperNoeudReduireAutresNoeuds = value
			'deselection tout par default
			CollapseAll()
			SelectedNode = Nothing
		End Set
	End Property

	''' <summary>
	''' obtient ou définit la valeur indiquant si lors d'un double clic, on peut développer réduire les noeuds.
	''' </summary>
	Public Property EmpecherDevelopperReduireDoubleClic As Boolean
		Get
			Return _EmpecherDevelopperReduireDoubleClic
		End Get
		Set(ByVal value As Boolean)
			_EmpecherDevelopperReduireDoubleClic = value
		End Set
	End Property

	''' <summary>
	''' obtient ou définit la valeur indiquant si priorité est donnée aux noeuds enfant.
	''' </summary>
	''' <remarks>
	''' S'il y a des noeuds enfants, n'autorise pas la sélection du noeud père, a la place, redirige vers le premier noeud enfant.
	''' </remarks>
	Public Property EmpecherSelectionNoeudParent As Boolean
		Get
			Return _EmpecherSelectionNoeudParent
		End Get
		Set(ByVal value As Boolean)
			_EmpecherSelectionNoeudParent = value
		End Set
	End Property

	Public Sub New()
		MyBase.DoubleBuffered = False
		_DevelopperNoeudReduireAutresNoeuds = False
		_EmpecherDevelopperReduireDoubleClic = False
		_EmpecherSelectionNoeudParent = False
	End Sub

	Protected Overrides Sub OnBeforeSelect(ByVal e As TreeViewCancelEventArgs)
		MyBase.OnBeforeSelect(e)

		If _DevelopperNoeudReduireAutresNoeuds = True Then
			' Selecting a root collapses the previously selected root, or the selected node's
			' parent, unless it is the same node, then expands the new root.
			If e.Node.Parent Is Nothing Then
				If Me.SelectedNode IsNot Nothing Then
					If Me.SelectedNode.Parent Is Nothing Then
						If Me.SelectedNode.GetHashCode <> e.Node.GetHashCode Then Me.SelectedNode.Collapse()
					Else
						If Me.SelectedNode.Parent.GetHashCode <> e.Node.GetHashCode Then Me.SelectedNode.Parent.Collapse()
					End If
				End If

				If e.Node.IsExpanded = False Then e.Node.Expand()
			End If
		End If

		If Me._EmpecherSelectionNoeudParent = True Then
			If e.Node.Nodes.Count > 0 Then
				' Selecting the first child raises this event again for it, so a child with its
				' own children redirects further, ending on a node without children.
				e.Cancel = True
				Me.SelectedNode = e.Node.Nodes.Item(0)
			End If
		End If
	End Sub

	Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
		If _NoeudPrecedentSelectionne IsNot Nothing Then
			' Undoes the highlight painted in OnValidating on the previous node.
			_NoeudPrecedentSelectionne.BackColor = Me.BackColor
			_NoeudPrecedentSelectionne.ForeColor = Me.ForeColor
		End If

		MyBase.OnAfterSelect(e)
	End Sub

	Protected Overrides Sub OnBeforeCollapse(ByVal e As TreeViewCancelEventArgs)
		' The flag comes from OnMouseDown, where two or more clicks count as a double click, and
		' OnMouseUp clears it.
		If _DoubleClic = True AndAlso _EmpecherDevelopperReduireDoubleClic = True Then
			e.Cancel = True
		End If
		MyBase.OnBeforeCollapse(e)
	End Sub

	Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
		If _DoubleClic = True AndAlso _EmpecherDevelopperReduireDoubleClic = True Then
			e.Cancel = True
		End If

		If _DevelopperNoeudReduireAutresNoeuds = True Then
			If e.Node.Parent Is Nothing Then
				For i = 0 To Me.Nodes.Count - 1
					If Me.Nodes.Item(i).GetHashCode <> e.Node.GetHashCode Then
						If Me.Nodes.Item(i).IsExpanded = True Then
							Me.Nodes.Item(i).Collapse()
						End If
					End If
				Next
			End If
		End If

		MyBase.OnBeforeExpand(e)
	End Sub

	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		If e.Clicks >= 2 Then
			_DoubleClic = True
		Else
			_DoubleClic = False
		End If

		MyBase.OnMouseDown(e)
	End Sub

	Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
		' The double click has expanded or collapsed by now; the keyboard and the code may again.
		_DoubleClic = False
		MyBase.OnMouseUp(e)
	End Sub

	Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
		If e.Button = Windows.Forms.MouseButtons.Right Then
			' Right click selects the node, so later handlers see it as SelectedNode.
			Me.SelectedNode = e.Node
		End If

		MyBase.OnNodeMouseClick(e)
	End Sub


	Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
		If Me.SelectedNode IsNot Nothing Then
			' Paints the selection with highlight colors so it stays visible after focus leaves;
			' the next selection restores the tree colors.
			Me.SelectedNode.BackColor = Drawing.Color.FromKnownColor(KnownColor.Highlight)
			Me.SelectedNode.ForeColor = Drawing.Color.FromKnownColor(KnownColor.HighlightText)
			_NoeudPrecedentSelectionne = Me.SelectedNode
		End If

		MyBase.OnValidating(e)
	End Sub

End Class
End Namespace
