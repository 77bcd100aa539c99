' Extends the standard combo box with owner-drawn rows that can show an ImageList image after an
' indent, a hint text shown in the empty editable box while it lacks focus, a block on mouse-wheel
' changes while the list is closed, and ChargerItems to reload string items while keeping a
' selection. The hint is driven by AfficherTexteInformation, called from each hint property setter
' and from the focus overrides; it sets _AutoriserOnTextChanged to False while it swaps Text, so
' OnTextChanged neither clears the hint flag nor raises TextChanged. _MenuDeroule is set by the
' drop-down overrides and read by WndProc.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Controles
Public Class ComboBox
    Inherits System.Windows.Forms.ComboBox

    Private _ImageList As ImageList
    ''' <summary>
    ''' True only between OnDropDown and OnDropDownClosed, letting wheel messages through while the
    ''' list is open.
    ''' </summary>
    Private _MenuDeroule As Boolean
    Private _ActiverTexteInformation As Boolean
    ''' <summary>
    ''' True while Text holds the hint rather than user text; ForeColor is then
    ''' _CouleurTexteInformation.
    ''' </summary>
    Private _TexteInformationAffiche As Boolean
    Private _TexteInformation As String
    Private _CouleurTexteInformation As Color
    Private _CouleurTexte As Color
    ''' <summary>
    ''' False only while AfficherTexteInformation changes Text, so that change is not treated as
    ''' user input.
    ''' </summary>
    Private _AutoriserOnTextChanged As Boolean
    Private _UtiliserGdi As Boolean

    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal Value As ImageList)
            ' OnDrawItem reads it at each draw, so no repaint is triggered here.
            _ImageList = Value
        End Set
    End Property

    Public Overloads Property DoubleBuffered() As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Property ActiverTexteInformation() As Boolean
        Get
            Return _ActiverTexteInformation
        End Get
        Set(ByVal value As Boolean)
            _ActiverTexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property

    Public ReadOnly Property TexteInformationAffiche() As Boolean
        Get
            Return _TexteInformationAffiche
        End Get
    End Property

    <DefaultValue("")>
    Public Property TexteInformation() As String
        Get
            Return _TexteInformation
        End Get
        Set(ByVal value As String)
            _TexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property

    Public Property CouleurTexteInformation() As Color
        Get
            Return _CouleurTexteInformation
        End Get
        Set(ByVal value As Color)
            _CouleurTexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property

    Public Property CouleurTexte() As Color
        Get
            Return _CouleurTexte
        End Get
        Set(ByVal value As Color)
            _CouleurTexte = value
            AfficherTexteInformation()
        End Set
    End Property

    ''' <summary>
    ''' Windows ignores ItemHeight in DrawMode.Normal; so does this control, since Mono applies it to
    ''' the open list's rows and writes no text in a row lower than the font.
    ''' </summary>
    Public Shadows Property ItemHeight() As Integer
        Get
            Return MyBase.ItemHeight
        End Get
        Set(ByVal value As Integer)
            If Me.DrawMode <> DrawMode.Normal Then MyBase.ItemHeight = value
        End Set
    End Property

    Public Property UtiliserGDI() As Boolean
        Get
            Return _UtiliserGdi
        End Get
        Set(ByVal value As Boolean)
            _UtiliserGdi = value
            Invalidate()
        End Set
    End Property


    Public Sub New()
        MyBase.DoubleBuffered = False
        ' 16 pixels is set on the base directly, since the shadowing ItemHeight setter ignores
        ' values in Normal mode.
        MyBase.ItemHeight = 16
        _ImageList = Nothing
        _MenuDeroule = False
        _ActiverTexteInformation = False
        _TexteInformationAffiche = False
        _TexteInformation = ""
        _CouleurTexteInformation = Color.Gray
        _CouleurTexte = SystemColors.WindowText
        _AutoriserOnTextChanged = True
        _UtiliserGdi = True
    End Sub


    Private Sub AfficherTexteInformation()
        _AutoriserOnTextChanged = False

        ' The hint is only used in the editable DropDown style; in any other style, or with the
        ' feature off, a shown hint is removed below.
        If _ActiverTexteInformation AndAlso Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown Then
            If Not Focused Then
                ' The hint is shown only when there is no text and a non-empty hint exists; a hint
                ' already shown is applied again so a new hint text or colour shows.
                If (_TexteInformationAffiche OrElse Me.Text = "") AndAlso Me.TexteInformation <> "" Then
                    _TexteInformationAffiche = True
                    Me.Text = _TexteInformation
                    Me.ForeColor = _CouleurTexteInformation
                End If
            Else
                If _TexteInformationAffiche Then
                    _TexteInformationAffiche = False
                    Me.Text = ""
                    Me.ForeColor = _CouleurTexte
                End If
                ' On focus the whole text is selected, so typing replaces it.
                MyBase.SelectAll()
            End If
        ElseIf _TexteInformationAffiche Then
            ' A hint turned off is removed.
            _TexteInformationAffiche = False
            Me.Text = ""
            Me.ForeColor = _CouleurTexte
        End If

        _AutoriserOnTextChanged = True
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' Focus changes switch between hint and user text; Focused already reflects the new state
        ' when these overrides run.
        AfficherTexteInformation()
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        AfficherTexteInformation()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Text set from code, a selection for example, replaces a shown hint.
        If _AutoriserOnTextChanged AndAlso _TexteInformationAffiche Then
            _TexteInformationAffiche = False
            Me.ForeColor = _CouleurTexte
        End If
        ' While the hint is being swapped the base is skipped, so TextChanged subscribers never
        ' see hint text appear or vanish.
        If _AutoriserOnTextChanged Then MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim RectTexte As Rectangle
        Dim ItemImage As ImageItem
        Dim sb As SolidBrush = Nothing
        Dim LargeurImage As Integer
        Dim sf As StringFormat = Nothing

        e.DrawBackground()
        e.DrawFocusRectangle()

        Try
            If e.Index <> -1 Then
                ItemImage = CType(Me.Items(e.Index), ImageItem)

                ' IndexImage of -1 means no image; the text then starts after Retrait alone.
                If Me.ImageList IsNot Nothing AndAlso ItemImage.IndexImage <> -1 Then
                    ' The image is centred vertically: a 20-pixel row and a 15-pixel image give
                    ' (20 - 15) / 2 = 2.5, which CInt rounds to 2.
                    Me.ImageList.Draw(e.Graphics, e.Bounds.Left + ItemImage.Retrait, e.Bounds.Top + CInt((e.Bounds.Height - Me.ImageList.ImageSize.Height) / 2.0), ItemImage.IndexImage)
                    LargeurImage = Me.ImageList.ImageSize.Width
                Else
                    LargeurImage = 0
                End If

                ' Text fills what remains to the right: with Bounds (0, 0, 200, 16), a 16-pixel
                ' image and Retrait 4, it is (20, 0, 180, 16).
                RectTexte = New Rectangle(e.Bounds.Left + LargeurImage + ItemImage.Retrait, e.Bounds.Top, e.Bounds.Width - LargeurImage - ItemImage.Retrait, e.Bounds.Height)

                If _UtiliserGdi Then
                    Dim Alignment As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter
                    TextRenderer.DrawText(e.Graphics, ItemImage.Valeur, e.Font, RectTexte, e.ForeColor, Alignment)
                Else
                    sf = New StringFormat()
                    sf.Alignment = StringAlignment.Near
                    sf.LineAlignment = StringAlignment.Center
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    sf.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit
                    sb = New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(ItemImage.Valeur, e.Font, sb, RectTexte, sf)
                End If
            End If
        Catch ex As Exception
        Finally
            ' An exception while drawing a row is swallowed by the Catch above; these disposals
            ' still run.
            If sb IsNot Nothing Then sb.Dispose()
            If sf IsNot Nothing Then sf.Dispose()
        End Try

        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
        _MenuDeroule = True
        MyBase.OnDropDown(e)
    End Sub

    Protected Overrides Sub OnDropDownClosed(ByVal e As EventArgs)
        _MenuDeroule = False
        MyBase.OnDropDownClosed(e)
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(ByVal e As PreviewKeyDownEventArgs)
        ' With the list open, focus is moved to the control itself before the key is processed.
        If Me.DroppedDown Then Me.Focus()

        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Stoper le traitement du message: l'utilisateur ne doit pas être en mesure de modifier la sélection.
        If (m.Msg = &H20A) AndAlso Not _MenuDeroule Then ' WM_MOUSEWHEEL
            ' Dropped before base processing, so scrolling cannot change the closed control's
            ' selection; the open list still scrolls.
            Return
        End If

        ' Traitement normal de la fenêtre
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Replaces all items with Items and picks the selection: ItemSelection if listed, else the
    ''' item selected before the call, else the first item.
    ''' </summary>
    Public Sub ChargerItems(Items As String(), ItemSelection As String)
        Dim NomItemSelection As String
        If SelectedItem IsNot Nothing Then
            ' Read before Items.Clear, which drops the selection.
            NomItemSelection = SelectedItem.ToString()
        Else
            NomItemSelection = ""
        End If

        MyBase.Items.Clear()
        If Items.Length <> 0 Then
            MyBase.Items.AddRange(Items)

            ' Contains compares by value: with old selection B, new items A and B and
            ' ItemSelection Z, B is selected again; an empty Items leaves the list empty and
            ' unselected.
            If MyBase.Items.Contains(ItemSelection) Then
                SelectedItem = ItemSelection
            ElseIf MyBase.Items.Contains(NomItemSelection) Then
                SelectedItem = NomItemSelection
            ElseIf MyBase.Items.Count <> 0 Then
                SelectedIndex = 0
            End If
        End If
    End Sub

End Class
End Namespace
