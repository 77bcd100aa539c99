Imports System.Drawing
Imports Syvivex.Fonctions
Namespace Controles
Public Class DataGridView
    Inherits Windows.Forms.DataGridView

    ''' <summary>
    ''' Rows copied by the public CopierLignes. They are kept until the next copy of a non-empty
    ''' selection.
    ''' </summary>
    Private _LignesCopies As New List(Of LigneCopie)
    Public Class LigneCopie
        Public Tag As Object
        Public Cellules() As CelluleCopie

        Public Sub New(ByVal Tag As Object, ByVal Cellules() As CelluleCopie)
            Me.Tag = Tag
            Me.Cellules = Cellules
        End Sub
    End Class
    Public Class CelluleCopie
        Public Valeur As Object
        Public Tag As Object

        Public Sub New(ByVal Valeur As Object, ByVal Tag As Object)
            Me.Valeur = Valeur
            Me.Tag = Tag
        End Sub
    End Class
    Private _ForcerRafraichissement As Boolean = False
    ''' <summary>
    ''' Set while rows are copied, pasted, deleted or moved. CellValueChanged and RowValidating are
    ''' then not raised for the intermediate states.
    ''' </summary>
    Private _OperationEnCours As Boolean = False

    ''' <summary>
    ''' Forcer le rafraichissement des cellules de type Combobox dès la 
    ''' modification du contenu (sans attendre la perte du focus de la cellule).
    ''' </summary>
    Public Property ForcerRafraichissement() As Boolean
        Get
            Return _ForcerRafraichissement
        End Get
        Set(ByVal value As Boolean)
            _ForcerRafraichissement = value
        End Set
    End Property

    ''' <summary>
    ''' Double buffer.
    ''' </summary>
    Public Overloads Property DoubleBuffered() As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(ByVal value As Boolean)
            MyBase.DoubleBuffered() = value
        End Set
    End Property

    Private _EmpecherSelectionLignesSansTag As Boolean = False

    ''' <summary>
    ''' Empecher la selection des lignes sans Tag.
    ''' </summary>
    Public Property EmpecherSelectionLignesSansTag() As Boolean
        Get
            Return _EmpecherSelectionLignesSansTag
        End Get
        Set(ByVal value As Boolean)
            _EmpecherSelectionLignesSansTag = value
        End Set
    End Property

    Private _EmpecherSelectionCellule As Boolean = False

    ''' <summary>
    ''' Empecher la selection des cellules et uniquement des entêtes et des lignes entieres.
    ''' A utiliser avec SelectionMode==FullRowSelect,ColumnHeaderSelect et FullColumnSelect par exemple.
    ''' </summary>
    Public Property EmpecherSelectionCellule() As Boolean
        Get
            Return _EmpecherSelectionCellule
        End Get
        Set(ByVal value As Boolean)
            _EmpecherSelectionCellule = value
        End Set
    End Property

    ''' <summary>
    ''' Every column method branches on this flag. It should be set before columns are added,
    ''' because existing columns are not converted.
    ''' </summary>
    Private _ColonnesVerticales As Boolean = True

    ''' <summary>
    ''' Grille avec les colonnes verticales.
    ''' </summary>
    Public Property ColonnesVerticales() As Boolean
        Get
            Return _ColonnesVerticales
        End Get
        Set(ByVal value As Boolean)
            _ColonnesVerticales = value
        End Set
    End Property

    Private _CouleurLignesPaires As Color = Color.White

    ''' <summary>
    ''' Couleur de fond des lignes paires dans la grille (appelée par le code de la grille).
    ''' </summary>
    Public Property CouleurLignesPaires() As Color
        Get
            Return _CouleurLignesPaires
        End Get
        Set(ByVal value As Color)
            _CouleurLignesPaires = value
            ' Changing either colour repaints existing rows at once. Rows added later are coloured
            ' by OnRowsAdded.
            ColorierLignesGrille()
        End Set
    End Property

    Private _CouleurLignesImpaires As Color = Color.White

    ''' <summary>
    ''' Couleur de fond des lignes impaires dans la grille (appelée par le code de la grille).
    ''' </summary>
    Public Property CouleurLignesImpaires() As Color
        Get
            Return _CouleurLignesImpaires
        End Get
        Set(ByVal value As Color)
            _CouleurLignesImpaires = value
            ColorierLignesGrille()
        End Set
    End Property


    ''' <summary>
    ''' Créer un nouvel objet grille.
    ''' </summary>
    Public Sub New()
        ' Double buffering starts off. It can be enabled through the public DoubleBuffered
        ' property.
        MyBase.DoubleBuffered = False
    End Sub

    ''' <summary>
    ''' Selectionner la cellule sous le clique a la souris.
    ''' </summary>
    ''' <param name="e">Clique de la souris.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim ht As Windows.Forms.DataGridView.HitTestInfo = HitTest(e.X, e.Y)
            Select Case SelectionMode
                Case Windows.Forms.DataGridViewSelectionMode.CellSelect
                    ' A HitTest index of -1 means a header or the area outside the cells in that
                    ' direction.
                    If ht.RowIndex <> -1 AndAlso ht.ColumnIndex <> -1 Then
                        ' A right click on something already selected keeps the current
                        ' multi-selection, so a context menu acts on all of it. Otherwise the
                        ' selection becomes only the clicked item.
                        If Not Rows(ht.RowIndex).Cells(ht.ColumnIndex).Selected Then
                            ClearSelection()
                        End If
                        Rows(ht.RowIndex).Cells(ht.ColumnIndex).Selected = True
                    End If
                Case Windows.Forms.DataGridViewSelectionMode.ColumnHeaderSelect
                    If ht.ColumnIndex <> -1 Then
                        If ht.RowIndex <> -1 Then
                            If Not Rows(ht.RowIndex).Cells(ht.ColumnIndex).Selected Then
                                ClearSelection()
                            End If
                            Rows(ht.RowIndex).Cells(ht.ColumnIndex).Selected = True
                        Else
                            If Not Columns(ht.ColumnIndex).Selected Then
                                ClearSelection()
                            End If
                            Columns(ht.ColumnIndex).Selected = True
                        End If
                    End If
                Case Windows.Forms.DataGridViewSelectionMode.FullColumnSelect
                    If ht.ColumnIndex <> -1 Then
                        If Not Columns(ht.ColumnIndex).Selected Then
                            ClearSelection()
                        End If
                        Columns(ht.ColumnIndex).Selected = True
                    End If
                Case Windows.Forms.DataGridViewSelectionMode.RowHeaderSelect
                    If ht.RowIndex <> -1 Then
                        If ht.ColumnIndex <> -1 Then
                            If Not Rows(ht.RowIndex).Cells(ht.ColumnIndex).Selected Then
                                ClearSelection()
                            End If
                            Rows(ht.RowIndex).Cells(ht.ColumnIndex).Selected = True
                        Else
                            If Not Rows(ht.RowIndex).Selected Then
                                ClearSelection()
                            End If
                            Rows(ht.RowIndex).Selected = True
                        End If
                    End If
                Case Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                    If ht.RowIndex <> -1 Then
                        If Not Rows(ht.RowIndex).Selected Then
                            ClearSelection()
                        End If
                        Rows(ht.RowIndex).Selected = True
                    End If
            End Select
        End If
        ' The base is called after selecting, so handlers of MouseDown see the updated selection.
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Editer avec une simple selection de cellule si ce n'est pas un entête.
    ''' </summary>
    ''' <param name="e">Evènement.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCellMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        ' Column index -1 is the row header. Editing is ended there so that clicking a row header
        ' commits the current edit instead of opening one.
        If e.ColumnIndex = -1 Then
            EditMode = Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
            EndEdit()
        Else
            EditMode = Windows.Forms.DataGridViewEditMode.EditOnEnter
        End If
        MyBase.OnCellMouseDown(e)
    End Sub

    ''' <summary>
    ''' Ne pas afficher le message d'erreur de type de valeur
    ''' dans une cellule si valeur incorrecte.
    ''' </summary>
    ''' <param name="displayErrorDialogIfNoHandler"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnDataError(ByVal displayErrorDialogIfNoHandler As Boolean, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
        ' The exact type is compared, so subclasses of text columns do not match. For every other
        ' column type, the base is skipped. As a result, neither the default dialog nor the
        ' DataError event appears.
        If Columns(e.ColumnIndex).GetType Is GetType(Windows.Forms.DataGridViewTextBoxColumn) Then
            MyBase.OnDataError(displayErrorDialogIfNoHandler, e)
        End If

    End Sub

    ''' <summary>
    ''' Rafraichir si la cellule a changée (cache toutes celles avant de changer d'index de cellule).
    ''' Par exemple, pour récupérer la valeur d'une combobox et recherche en temps réel, sinon la valeur récupérée est
    ''' la valeur antérieur et non pas la dernière valeur saisie/selectionnée.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCurrentCellDirtyStateChanged(ByVal e As System.EventArgs)
        If _ForcerRafraichissement Then
            If CurrentCell IsNot Nothing AndAlso IsCurrentCellDirty AndAlso CurrentCell.GetType Is GetType(Windows.Forms.DataGridViewComboBoxCell) Then
                ' Committing on every change makes a ComboBox's new value readable at once,
                ' instead of only after focus leaves the cell.
                CommitEdit(Windows.Forms.DataGridViewDataErrorContexts.Commit)
            End If
        End If
        MyBase.OnCurrentCellDirtyStateChanged(e)
    End Sub

    ''' <summary>
    ''' Afficher directement la liste déroulante d'une combobox si elle est 
    ''' de type liste déroulante.
    ''' </summary>
    ''' <param name="e">Evènement.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnEditingControlShowing(ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs)
        ' The base runs first so that EditingControlShowing handlers can change the control before
        ' the list is opened.
        MyBase.OnEditingControlShowing(e)
        If e.Control.GetType Is GetType(Windows.Forms.DataGridViewComboBoxEditingControl) Then
            If CType(e.Control, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList Then
                ' F4 opens the dropdown, so a DropDownList cell opens its list with a single
                ' click.
                Windows.Forms.SendKeys.Send("{F4}")
            End If
        End If
    End Sub

    Protected Overrides Sub OnRowsAdded(ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs)
        ' Adding or removing a row shifts the parity of every row below it, so the whole grid is
        ' recoloured. The cost grows with the row count on each call.
        ColorierLignesGrille()
        MyBase.OnRowsAdded(e)
    End Sub

    Protected Overrides Sub OnRowsRemoved(ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs)
        ColorierLignesGrille()
        MyBase.OnRowsRemoved(e)
    End Sub


    Protected Overrides Sub OnCellValueChanged(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Skipping the base call also skips the CellValueChanged event for subscribers.
        If _OperationEnCours = False Then
            MyBase.OnCellValueChanged(e)
        End If
    End Sub

    Protected Overrides Sub OnRowValidating(e As DataGridViewCellCancelEventArgs)
        If _OperationEnCours = False Then
            MyBase.OnRowValidating(e)
        End If
    End Sub


    Protected Overrides Sub SetSelectedCellCore(columnIndex As Integer, rowIndex As Integer, selected As Boolean)
        If _EmpecherSelectionCellule = False Then
            MyBase.SetSelectedCellCore(columnIndex, rowIndex, selected)
        Else
            ' When EmpecherSelectionCellule is set, selection is always forced off at the cell
            ' level. Rows and columns are still selected through their own core methods.
            MyBase.SetSelectedCellCore(columnIndex, rowIndex, False)
        End If
    End Sub


    ''' <summary>
    ''' Empecher la selection d'une ligne sans Tag.
    ''' </summary>
    ''' <param name="rowIndex">Index de ligne.</param>
    ''' <param name="selected">Selection.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub SetSelectedRowCore(ByVal rowIndex As Integer, ByVal selected As Boolean)
        ' Deselection always passes. A request to select a row without a Tag is turned into a
        ' deselection.
        If _EmpecherSelectionLignesSansTag = False OrElse Rows(rowIndex).Tag IsNot Nothing Then
            MyBase.SetSelectedRowCore(rowIndex, selected)
        Else
            MyBase.SetSelectedRowCore(rowIndex, False)
        End If
    End Sub

    ''' <summary>
    ''' Ajouter les colonnes.
    ''' </summary>
    ''' <param name="Colonnes">Colonnes à ajouter</param>
    ''' <remarks></remarks>
    Public Sub AjouterColonnes(ByVal Colonnes() As DataGridView.Colonne)
        Dim i As Integer

        For i = 0 To Colonnes.Length - 1
            AjouterColonne(Colonnes(i))
        Next

    End Sub

    ''' <summary>
    ''' Ajouter une nouvelle colonne à la grille.
    ''' </summary>
    ''' <param name="Colonne">Colonne à ajouter.</param>
    ''' <remarks></remarks>
    Public Sub AjouterColonne(ByVal Colonne As DataGridView.Colonne)
        Dim ti As DataGridViewColumn

        If _ColonnesVerticales Then

            'Index avec les tag et non pas les index (pour les images par exemples).
            Select Case Colonne.TypeColonne
                Case Colonne.EnumTypeColonne.Image
                    ti = New DataGridViewImageColumn()
                    ' Empty image cells draw nothing instead of the default image shown for null.
                    ti.DefaultCellStyle.NullValue = Nothing
                    ti.SortMode = DataGridViewColumnSortMode.NotSortable
                    CType(ti, DataGridViewImageColumn).ImageLayout = DataGridViewImageCellLayout.Normal
                Case Else
                    ti = New DataGridViewTextBoxColumn()
                    ' Clicking the header raises the sort events, but the rows must be sorted by
                    ' code.
                    ti.SortMode = DataGridViewColumnSortMode.Programmatic
            End Select
            ti.Name = Colonne.Nom
            ti.HeaderCell.Style.Alignment = Colonne.Alignement
            ti.DefaultCellStyle.Alignment = Colonne.Alignement
            ti.Width = Colonne.Largeur
            ti.Resizable = DataGridViewTriState.True

            ti.HeaderText = Colonne.Texte
            ti.ToolTipText = Colonne.Texte
            ti.HeaderCell.Style.WrapMode = DataGridViewTriState.False

            Columns.Add(ti)
        Else
            ' In horizontal mode, each column becomes a row whose first cell shows the text and
            ' whose Tag holds the name. At least one grid column must already exist to receive the
            ' text.
            Dim index As Integer = Rows.Add(Colonne.Texte)
            Rows(index).Tag = Colonne.Nom
        End If
    End Sub

    ''' <summary>
    ''' Changer le texte d'une colonne.
    ''' </summary>
    ''' <param name="Index">Index de la colonne.</param>
    ''' <param name="Texte">Texte de la colonne.</param>
    ''' <remarks></remarks>
    Public Sub ColonneTexte(ByVal Index As Integer, ByVal Texte As String)
        If _ColonnesVerticales Then
            If Index < ColumnCount Then
                Columns(Index).HeaderText = Texte
                Columns(Index).ToolTipText = Texte
            End If
        Else
            If Index < RowCount Then
                Rows(Index).Cells(0).Value = Texte
            End If

        End If
    End Sub

    ''' <summary>
    ''' Changer la largeur de la colonne donnée.
    ''' </summary>
    ''' <param name="Index">Index de la colonne.</param>
    ''' <param name="Largeur">Largeur de la colonne.</param>
    ''' <remarks></remarks>
    Public Sub ColonneLargeur(ByVal Index As Integer, ByVal Largeur As Integer)
        Dim col As Colonne

        col = ObtenirColonne(Index)
        col.Largeur = Largeur
        ' Only vertical columns have a visible width, so horizontal mode changes nothing on
        ' screen.
        If _ColonnesVerticales Then
            Columns(Index).Width = Largeur
        End If

    End Sub

    ''' <summary>
    ''' Changer l'allignement de la colonne donnée.
    ''' </summary>
    ''' <param name="Index">Index de la colonne.</param>
    ''' <param name="Alignement">Allignement de la colonne.</param>
    ''' <remarks></remarks>
    Public Sub ColonneAlignement(ByVal Index As Integer, ByVal Alignement As Windows.Forms.DataGridViewContentAlignment)
        Dim col As Colonne

        col = ObtenirColonne(Index)
        col.Alignement = Alignement
        If _ColonnesVerticales Then
            Columns(Index).HeaderCell.Style.Alignment = Alignement
            Columns(Index).DefaultCellStyle.Alignment = Alignement
        End If

    End Sub

    ''' <summary>
    ''' Supprimer toutes les colonnes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SupprimerColonnes()
        If _ColonnesVerticales Then
            Columns.Clear()
        Else
            Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Supprimer une colonne.
    ''' </summary>
    ''' <param name="Index">Index de la colonne à supprimer.</param>
    ''' <remarks></remarks>
    Public Overloads Sub SupprimerColonne(ByVal Index As Integer)
        If _ColonnesVerticales Then
            If Index < ColumnCount Then
                Columns.RemoveAt(Index)
            End If
        Else
            If Index < RowCount Then
                Rows.RemoveAt(Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Supprimer une colonne.
    ''' </summary>
    ''' <param name="Nom">Nom de la colonne à supprimer.</param>
    ''' <remarks></remarks>
    Public Overloads Sub SupprimerColonne(ByVal Nom As String)
        Dim nl As Integer

        If _ColonnesVerticales Then
            If Columns.Contains(Nom) Then
                Columns.Remove(Nom)
            End If
        Else
            ' Only the first row whose Tag matches by ordinal comparison is removed. The loop must
            ' exit after removal because the indices below it have shifted.
            For nl = 0 To Rows.Count - 1
                If Rows(nl).Tag IsNot Nothing Then
                    If String.CompareOrdinal(Rows(nl).Tag.ToString, Nom) = 0 Then
                        Rows.RemoveAt(nl)
                        Exit For
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Obtenir les colonnes.
    ''' </summary>
    ''' <returns>Tableau des colonnes de la grille.</returns>
    ''' <remarks></remarks>
    Public Function ObtenirColonnes() As DataGridView.Colonne()
        Dim i As Integer
        Dim val() As DataGridView.Colonne

        If _ColonnesVerticales Then
            ReDim val(ColumnCount - 1)
            For i = 0 To ColumnCount - 1
                ' The array is indexed by DisplayIndex, so saved layouts follow the on-screen
                ' order after the user reorders columns.
                val(Columns(i).DisplayIndex) = ObtenirColonne(i)
            Next
        Else
            ' In horizontal mode, entries for rows without a Tag are Nothing. An empty grid gives
            ' an empty array.
            ReDim val(RowCount - 1)
            For i = 0 To RowCount - 1
                val(i) = ObtenirColonne(i)
            Next
        End If

        Return val.ToArray
    End Function

    ''' <summary>
    ''' Obtenir les infos d'une colonne.
    ''' </summary>
    ''' <param name="Index">Index de la colonne.</param>
    ''' <returns>Colonne obtenue.</returns>
    ''' <remarks>Retourne Rien si l'index de la colonne est plus grand que le nombre de colonnes.</remarks>
    Public Function ObtenirColonne(ByVal Index As Integer) As DataGridView.Colonne
        Dim val As Colonne = Nothing
        If _ColonnesVerticales Then
            If Index < ColumnCount Then
                val = New DataGridView.Colonne()
                val.Nom = Columns(Index).Name
                val.Largeur = Columns(Index).Width
                val.Alignement = Columns(Index).DefaultCellStyle.Alignment
                val.Texte = Columns(Index).HeaderText

                ' Types are compared exactly. Any other column type, including subclasses, keeps
                ' the default Texte.
                If Columns(Index).GetType Is GetType(Windows.Forms.DataGridViewTextBoxColumn) Then
                    val.TypeColonne = Colonne.EnumTypeColonne.Texte
                ElseIf Columns(Index).GetType Is GetType(Windows.Forms.DataGridViewImageColumn) Then
                    val.TypeColonne = Colonne.EnumTypeColonne.Image
                ElseIf Columns(Index).GetType Is GetType(Windows.Forms.DataGridViewCheckBoxColumn) Then
                    val.TypeColonne = Colonne.EnumTypeColonne.CaseCocher
                ElseIf Columns(Index).GetType Is GetType(Windows.Forms.DataGridViewButtonColumn) Then
                    val.TypeColonne = Colonne.EnumTypeColonne.Bouton
                ElseIf Columns(Index).GetType Is GetType(Windows.Forms.DataGridViewComboBoxColumn) Then
                    val.TypeColonne = Colonne.EnumTypeColonne.ListeDeroulante
                ElseIf Columns(Index).GetType Is GetType(Windows.Forms.DataGridViewLinkColumn) Then
                    val.TypeColonne = Colonne.EnumTypeColonne.Lien
                End If

            End If
        Else
            ' In horizontal mode, only the name is known. Width, alignment and type are returned
            ' at their defaults.
            If Index < RowCount Then
                If Rows(Index).Tag IsNot Nothing Then
                    val = New DataGridView.Colonne(Rows(Index).Tag.ToString)
                End If
            End If
        End If

        Return val

    End Function

    ''' <summary>
    ''' Obtenir les noms des colonnes.
    ''' </summary>
    ''' <returns>Tableau des noms des colonnes de la grille.</returns>
    ''' <remarks></remarks>
    Public Function ObtenirNomsColonnes() As String()
        Dim i As Integer
        Dim val() As String = Nothing
        Dim col() As DataGridView.Colonne

        col = ObtenirColonnes()
        If col IsNot Nothing Then
            ReDim val(col.Length - 1)
            For i = 0 To col.Length - 1
                ' Entries for rows without a Tag stay Nothing in the result.
                If col(i) IsNot Nothing Then
                    val(i) = col(i).Nom
                End If
            Next
        End If

        Return val
    End Function

    ''' <summary>
    ''' Obtenir les index des lignes selectionnées triés dans l'ordre ascendant
    ''' avec correction d'un bug de la nouvelle ligne avec autoriser ajout de ligne.
    ''' </summary>
    ''' <returns>Tableau des index des lignes selectionnées.</returns>
    ''' <remarks></remarks>
    Public Function ObtenirIndexLignesSelectionnees() As Integer()
        Dim i As Integer
        Dim val As New List(Of Integer)

        For i = 0 To Me.SelectedRows.Count - 1
            'bug de la nouvelle ligne sélectionnée si ajout de lignes autorisées
            If Me.SelectedRows(i).Index <> Me.RowCount - 1 OrElse AllowUserToAddRows = False Then
                val.Add(Me.SelectedRows(i).Index)
            End If
        Next
        ' SelectedRows follows the order of selection rather than row order. Copy, paste, delete
        ' and move all rely on ascending indices.
        val.Sort()
        Return val.ToArray
    End Function

    ''' <summary>
    ''' Copier les lignes avec le tag, les cellules et leurs valeurs.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CopierLignes()
        CopierLignes(_LignesCopies)
    End Sub

    ''' <summary>
    ''' Copier les lignes avec le tag, les cellules et leurs valeurs.
    ''' </summary>
    ''' <param name="LignesCopie">Lignes copiés.</param>
    ''' <remarks></remarks>
    Private Sub CopierLignes(ByVal LignesCopie As List(Of LigneCopie))
        Dim il, ic As Integer
        Dim index() As Integer
        Dim cellules As New List(Of CelluleCopie)
        _OperationEnCours = True
        index = ObtenirIndexLignesSelectionnees()
        If index.Length <> 0 Then

            ' The previous copy is replaced only when something is selected. An empty selection
            ' leaves the earlier copy available for pasting.
            LignesCopie.Clear()
            For il = 0 To index.Length - 1
                Dim lg As DataGridViewRow = Rows(index(il))
                cellules.Clear()
                For ic = 0 To ColumnCount - 1
                    cellules.Add(New CelluleCopie(lg.Cells(ic).Value, lg.Cells(ic).Tag))
                Next
                LignesCopie.Add(New LigneCopie(lg.Tag, cellules.ToArray))
                lg = Nothing
            Next
        End If
        _OperationEnCours = False
    End Sub

    ''' <summary>
    ''' Coller les lignes avec le tag, les cellules et leurs valeurs.
    ''' </summary>
    ''' <param name="InsertionIndexLigne">Index où insérer la nouvelle ligne.</param>
    ''' <remarks></remarks>
    Public Sub CollerLignes(Optional ByVal InsertionIndexLigne As Integer = -1)
        If InsertionIndexLigne = -1 Then
            CollerLignes(_LignesCopies, Nothing)
        Else
            ' The copied rows are given consecutive indices starting at InsertionIndexLigne. For
            ' example, 3 copied rows inserted at 5 go to 5, 6 and 7. With nothing copied, the
            ' array is empty and nothing is pasted.
            Dim index(_LignesCopies.Count - 1) As Integer
            Dim i As Integer
            For i = 0 To _LignesCopies.Count - 1
                index(i) = InsertionIndexLigne
                InsertionIndexLigne += 1
            Next
            CollerLignes(_LignesCopies, index)
        End If
    End Sub

    ''' <summary>
    ''' Coller les lignes avec le tag, les cellules et leurs valeurs.
    ''' </summary>
    ''' <param name="LignesCopie">Lignes copiés.</param>
    ''' <param name="IndexLignes">Index où insérer les nouvelles lignes.</param>
    ''' <remarks></remarks>
    Private Sub CollerLignes(ByVal LignesCopie As List(Of LigneCopie), ByVal IndexLignes() As Integer)
        Dim il, ic, index As Integer
        _OperationEnCours = True
        For il = 0 To LignesCopie.Count - 1

            If IndexLignes Is Nothing Then
                index = Rows.Add()
            Else
                ' Indices must be ascending. Each insertion shifts only the rows at or below it,
                ' so earlier insertions never move a later target.
                Rows.Insert(IndexLignes(il), 1)
                index = IndexLignes(il)
            End If
            Rows(index).Tag = LignesCopie(il).Tag
            For ic = 0 To ColumnCount - 1
                Dim cl As DataGridViewCell = Rows(index).Cells(ic)
                ' If the grid gained columns since the copy, the extra cells are cleared. If it
                ' lost columns, the surplus copied cells are ignored.
                If ic <= LignesCopie(il).Cellules.Length - 1 Then
                    cl.Value = LignesCopie(il).Cellules(ic).Valeur
                    cl.Tag = LignesCopie(il).Cellules(ic).Tag
                Else
                    cl.Value = Nothing
                    cl.Tag = Nothing
                End If
                cl = Nothing
            Next

        Next
        _OperationEnCours = False
    End Sub

    ''' <summary>
    ''' Supprimer toutes les lignes avec le tag, les cellules et leurs valeurs
    ''' selectionnées par l'utilisateur (dans l'ordre décroissant des index).
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SupprimerLignes()
        Dim il As Integer
        Dim index() As Integer
        _OperationEnCours = True
        index = ObtenirIndexLignesSelectionnees()
        If index.Length <> 0 Then
            ' Rows are removed from the highest index down so that the remaining indices still
            ' point at the right rows. Removing 2 before 5 would make 5 point at the former row 6.
            For il = index.Length - 1 To 0 Step -1
                Rows.RemoveAt(index(il))
            Next
        End If
        _OperationEnCours = False
    End Sub

    ''' <summary>
    ''' Monter toutes les lignes et avec le tag, les cellules et leurs valeurs
    ''' selectionnées par l'utilisateur.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MonterLignes()
        Dim il, index As Integer
        Dim index_lignes() As Integer
        index_lignes = ObtenirIndexLignesSelectionnees()
        _OperationEnCours = True
        If index_lignes.Length <> 0 Then
            Dim lcopie As New List(Of LigneCopie)
            CopierLignes(lcopie)
            For il = 0 To index_lignes.Length - 1
                index = index_lignes(il)
                index -= 1
                If index < 0 Then index = 0
                ' The move is cancelled when the target row has no Tag, so selected rows never
                ' pass untagged rows.
                If _EmpecherSelectionLignesSansTag AndAlso Rows(index).Tag Is Nothing Then
                    index += 1
                End If
                ' A row keeps its index when its target is already claimed by one of the rows
                ' handled so far (entries 0 to il, including its own old index). This keeps a
                ' block pressed against the top in order. For example, selected rows 0 and 1 stay
                ' at 0 and 1, while selected rows 3 and 4 become 2 and 3.
                If Array.IndexOf(index_lignes, index, 0, il + 1) = -1 Then
                    index_lignes(il) = index
                End If
            Next
            ' The rows are deleted and then reinserted at the computed indices. Since the targets
            ' are ascending, each insertion lands at its final position.
            SupprimerLignes()
            CollerLignes(lcopie, index_lignes)
            ClearSelection()
            For il = 0 To index_lignes.Length - 1
                Rows(index_lignes(il)).Selected = True
            Next
        End If
        _OperationEnCours = False
    End Sub

    ''' <summary>
    ''' Descendre toutes les lignes et avec le tag, les cellules et leurs valeurs
    ''' selectionnées par l'utilisateur.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DescendreLignes()
        Dim il, index As Integer
        Dim index_lignes() As Integer
        index_lignes = ObtenirIndexLignesSelectionnees()
        _OperationEnCours = True
        If index_lignes.Length <> 0 Then
            Dim lcopie As New List(Of LigneCopie)
            CopierLignes(lcopie)
            ' Rows are handled from the bottom up so that the lowest selected row claims its
            ' target first. This lets a block pressed against the bottom stay in order.
            For il = index_lignes.Length - 1 To 0 Step -1
                index = index_lignes(il)
                index += 1
                ' The new-row placeholder must stay last, so a row can go no lower than the row
                ' just above it.
                If Rows(RowCount - 1).IsNewRow Then
                    If index > RowCount - 2 Then index = RowCount - 2 ' Empecher de descendre la nouvelle ligne et / descendre l'avant derniere ligne (si il y en a une nouvelle)
                Else
                    If index > RowCount - 1 Then index = RowCount - 1 ' Empecher de descendre plus bas que la derniere ligne
                End If
                If _EmpecherSelectionLignesSansTag AndAlso Rows(index).Tag Is Nothing Then
                    index -= 1
                End If


                ' Only entries il to the end are searched: the rows already moved plus this row's
                ' own old index. For example, in an 8-row grid with no new row, selected rows 5
                ' and 6 become 6 and 7, and selected rows 6 and 7 stay put.
                If Array.IndexOf(index_lignes, index, il, index_lignes.Length - il) = -1 Then
                    index_lignes(il) = index
                End If

            Next
            SupprimerLignes()
            CollerLignes(lcopie, index_lignes)
            ClearSelection()
            For il = 0 To index_lignes.Length - 1
                Rows(index_lignes(il)).Selected = True
            Next
        End If
        _OperationEnCours = False
    End Sub

    ''' <summary>
    ''' Colorier toutes les lignes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ColorierLignesGrille()
        Dim index As Integer

        For index = 0 To RowCount - 1
            If Rows(index).IsNewRow = False Then
                ' Index 0, the first row, counts as odd and takes CouleurLignesImpaires. Index 1,
                ' the second row, takes CouleurLignesPaires. The new-row placeholder keeps its
                ' default style.
                If index Mod 2 <> 0 Then
                    Rows(index).DefaultCellStyle.BackColor = Me._CouleurLignesPaires
                Else
                    Rows(index).DefaultCellStyle.BackColor = Me._CouleurLignesImpaires
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Obtenir les colonnes d'un fichier XML.
    ''' </summary>
    ''' <param name="Fichier">Nom complet du fichier à lire.</param>
    ''' <returns>Colonnes lues.</returns>
    ''' <remarks>Retourne Rien si le fichier n'existe pas.</remarks>
    Public Function LireColonnes(ByVal Fichier As String) As DataGridView.Colonne()
        ' Texte is excluded from XML, so loaded columns have an empty Texte. Their headers must be
        ' set again after loading.
        Return CType(SerialiserXml.Lire(Fichier, GetType(Colonne())), Colonne())
    End Function

    ''' <summary>
    ''' Sauvegarder les colonnes dans un fichier XML.
    ''' </summary>
    ''' <param name="Fichier">Nom complet du fichier.</param>
    ''' <remarks></remarks>
    Public Sub EcrireColonnes(ByVal Fichier As String)
        Dim config() As DataGridView.Colonne = ObtenirColonnes()

        ' The file follows the display order. In horizontal mode, it can contain Nothing entries
        ' for rows without a Tag.
        SerialiserXml.Ecrire(Fichier, config)
    End Sub


    <Serializable> _
    Public Class Colonne
        Public Enum EnumTypeColonne
            Bouton
            CaseCocher
            ListeDeroulante
            Image
            Lien
            Texte
        End Enum
        Public Nom As String = ""
        Public Largeur As Integer = 100
        Public Alignement As Windows.Forms.DataGridViewContentAlignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        ''' <summary>
        ''' The header text is not saved, so saved layouts carry names, widths, alignments and types
        ''' only.
        ''' </summary>
        <Xml.Serialization.XmlIgnore> _
        Public Texte As String = ""
        ''' <summary>
        ''' Stored as an integer holding an EnumTypeColonne value. Reordering the enum would change
        ''' the meaning of files already saved.
        ''' </summary>
        Public TypeColonne As Integer = EnumTypeColonne.Texte
        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to read this class back.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal Nom As String)
            Me.New()
            Me.Nom = Nom
        End Sub


        Public Sub New(ByVal Nom As String, ByVal Texte As String)
            Me.New()
            Me.Nom = Nom
            Me.Texte = Texte
        End Sub

        Public Sub New(ByVal Nom As String, ByVal Alignement As Windows.Forms.DataGridViewContentAlignment)
            Me.New()
            Me.Nom = Nom
            Me.Alignement = Alignement
        End Sub

        Public Sub New(ByVal Nom As String, ByVal Texte As String, ByVal Alignement As Windows.Forms.DataGridViewContentAlignment)
            Me.New()
            Me.Nom = Nom
            Me.Texte = Texte
            Me.Alignement = Alignement
        End Sub

        Public Sub New(ByVal Nom As String, ByVal Largeur As Integer, ByVal Alignement As Windows.Forms.DataGridViewContentAlignment)
            Me.New()
            Me.Nom = Nom
            Me.Largeur = Largeur
            Me.Alignement = Alignement
        End Sub

        Public Sub New(ByVal Nom As String, ByVal Texte As String, ByVal Largeur As Integer, ByVal Alignement As Windows.Forms.DataGridViewContentAlignment)
            Me.New()
            Me.Nom = Nom
            Me.Texte = Texte
            Me.Largeur = Largeur
            Me.Alignement = Alignement
        End Sub

    End Class

End Class
End Namespace
