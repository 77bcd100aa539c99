' Defines three Windows Forms controls: a zoomable, scrollable image viewer, a tab control that
' paints its own tabs, and a text box with placeholder text. The viewer keeps a zoom factor
' between 0.05 and 10 and sets AutoScrollMinSize to the scaled image size so the base class
' provides the scroll bars. OnPaint then draws through a scale-and-translate matrix, centring the
' image on any axis where it is smaller than the client area. The tab control builds each tab's
' rounded outline in ObtenirFormeOnglet and uses it both to paint the tab and to refuse clicks
' that fall outside the rounded shape. The text box swaps its placeholder in and out of Text as
' focus changes, and silences TextChanged during each swap.
Imports Syvivex.Fonctions
Imports System.ComponentModel
Imports System.Drawing.Drawing2D


Namespace Controles
#Region "Controle PictureBox"
    ''' <summary>
    ''' Controle PictureBox permettant de zoomer sur l'image avec la molette et de la deplacer avec la souris.
    ''' Parametres initiaux : PictureBox.BorderStyle = FixedSingle
    ''' </summary>
    Public Class PictureBox
        Inherits ScrollableControl

#Region "Declarations - Evènements"
        '------------------------------------------------------------------------------------ Declarations
        Private _DpiX As Single
        ''' <summary>
        ''' Screen resolution read in the constructor. Every assigned image is stamped with it, so
        ''' DrawImageUnscaled draws one device pixel per image pixel before the zoom matrix is
        ''' applied.
        ''' </summary>
        Private _DpiY As Single
        Private _BorderStyle As BorderStyle
        Private _InterpolationMode As InterpolationMode
        ''' <summary>
        ''' Client point where the mouse button went down. Point.Empty means no drag is in progress,
        ''' so a press at exactly (0,0) does not start a drag.
        ''' </summary>
        Private _CoordonneesClic As Point
        ''' <summary>
        ''' Scroll position at the moment of the press. Drag offsets are measured from it rather
        ''' than from the current position, so moves do not add up.
        ''' </summary>
        Private _AutoScrollPositionClic As Point
        Private _Image As Bitmap
        ''' <summary>
        ''' Scale factor where 1 means 100 %. The public Zoom property reads and writes it as a
        ''' whole percentage.
        ''' </summary>
        Private _Zoom As Single

        ''' <summary>
        ''' When false, a press does not start a drag and Ctrl+wheel goes to the base control. A
        ''' button release still ends any drag.
        ''' </summary>
        Private _AutoriserActionsSouris As Boolean

        '------------------------------------------------------------------------------------ Evenements
        Public Event ZoomChange(ByVal sender As Object)
#End Region

#Region "Proprietes Image - Zoom - InterpolationMode - AutoriserActionsSouris"
        ''' <summary>
        ''' Repaints after the change because OnPaint clears the whole surface with this colour.
        ''' </summary>
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal value As Color)
                MyBase.BackColor = value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the property grid; nothing in the control draws Text.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

        ''' <summary>
        ''' The setter keeps the caller's Bitmap itself and changes its resolution in place. It then
        ''' resizes the scroll area and repaints. Nothing clears the scroll area except assigning
        ''' Nothing.
        ''' </summary>
        Public Property Image() As Bitmap
            Get
                Return _Image
            End Get
            Set(ByVal valeur As Bitmap)
                _Image = valeur
                If _Image IsNot Nothing Then _Image.SetResolution(_DpiX, _DpiY)
                CalculerTailleDefilement()
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Whole percentage, clamped to 5–1000. For example, setting 2000 stores the factor 10 and
        ''' reads back 1000, and setting 1 stores 0.05 and reads back 5. The getter converts the
        ''' Single product to Integer with rounding.
        ''' </summary>
        Public Property Zoom() As Integer
            Get
                Return _Zoom * 100
            End Get
            Set(ByVal valeur As Integer)
                Dim Ancien_Zoom As Single = _Zoom
                _Zoom = valeur / 100
                If _Zoom > 10 Then
                    _Zoom = 10
                ElseIf _Zoom < 0.05 Then
                    _Zoom = 0.05
                End If
                CalculerTailleDefilement()
                Me.Invalidate()
                ' The comparison runs after clamping, so a request that clamps back to the current
                ' value repaints but raises no event.
                If Not Ancien_Zoom = _Zoom Then RaiseEvent ZoomChange(Me)
            End Set
        End Property

        ''' <summary>
        ''' The handle is recreated so that CreateParams is read again and the window style matches
        ''' the new border.
        ''' </summary>
        Public Property BorderStyle() As BorderStyle
            Get
                Return _BorderStyle
            End Get
            Set(ByVal valeur As BorderStyle)
                _BorderStyle = valeur
                Me.RecreateHandle() ' Provoque l'affichage de la bordure.
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' FixedSingle adds one bit to the window style and Fixed3D adds one bit to the extended
        ''' style. None leaves both styles unchanged.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                Select Case _BorderStyle
                    Case BorderStyle.FixedSingle
                        cp.Style = cp.Style Or &H800000
                    Case BorderStyle.Fixed3D
                        cp.ExStyle = cp.ExStyle Or &H200
                End Select
                Return cp
            End Get
        End Property

        ''' <summary>
        ''' Used by OnPaint as the scaling filter whenever the zoom is not 1.
        ''' </summary>
        Public Property InterpolationMode() As InterpolationMode
            Get
                Return _InterpolationMode
            End Get
            Set(ByVal valeur As InterpolationMode)
                _InterpolationMode = valeur
                Me.Invalidate()
            End Set
        End Property

        Public Property AutoriserActionsSouris() As Boolean
            Get
                Return _AutoriserActionsSouris
            End Get
            Set(ByVal valeur As Boolean)
                _AutoriserActionsSouris = valeur
            End Set
        End Property
#End Region

#Region "SubNew - Evenements - SubZoom"
        '------------------------------------------------------------------------------------ SubNew
        Public Sub New()
            ' Double Buffer
            Me.DoubleBuffered = True

            ' Initialisation des proprietes.
            Me.AutoScroll = True
            Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            _CoordonneesClic = Point.Empty
            _Image = Nothing

            ' Recuperation de la resolution actuelle de l'ecran, par defaut = 96
            Dim TmpG As Graphics = Me.CreateGraphics()
            ' These values are read here, before Zoom or Image is set, because the Image setter
            ' stamps them on every bitmap.
            _DpiX = TmpG.DpiX
            _DpiY = TmpG.DpiY
            TmpG.Dispose()

            ' Parametres par defaut.
            Me.InterpolationMode = Drawing2D.InterpolationMode.High
            ' _Zoom starts at 0, so this assignment always differs from the old value and raises
            ' ZoomChange once, before any handler can be attached.
            Me.Zoom = 100
            _AutoriserActionsSouris = True
        End Sub
        '------------------------------------------------------------------------------------ Evenements
        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            ' Layout can change the client size, and the centring offsets in OnPaint depend on it,
            ' so the control repaints.
            CalculerTailleDefilement()
            Me.Invalidate()
            MyBase.OnLayout(levent)
        End Sub

        ''' <summary>
        ''' Focus is taken so that later wheel messages reach this control.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If _AutoriserActionsSouris Then
                Me.Focus()
                _AutoScrollPositionClic = Me.AutoScrollPosition
                _CoordonneesClic = e.Location
                Me.Cursor = Cursors.SizeAll
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            ' Ends any drag even when mouse actions are disabled, so a drag started before the
            ' flag changed cannot get stuck.
            _CoordonneesClic = Point.Empty
            Me.Cursor = Cursors.Default
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If _CoordonneesClic <> Point.Empty Then
                Dim Dsp As Point = e.Location
                ' AutoScrollPosition reads back negative but is set with positive values, hence
                ' the negation. Example: scrolled to 100 (read as -100), pressed at x 50 and moved
                ' to x 30 gives 100 - (30 - 50) = 120. Dragging left therefore scrolls right and
                ' the image follows the pointer.
                Dsp.X = -_AutoScrollPositionClic.X - (Dsp.X - _CoordonneesClic.X)
                Dsp.Y = -_AutoScrollPositionClic.Y - (Dsp.Y - _CoordonneesClic.Y)
                Me.AutoScrollPosition = Dsp
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            ' Requires Ctrl alone; Ctrl+Shift or no modifier scrolls normally through the base
            ' class.
            If Control.ModifierKeys = Keys.Control AndAlso _AutoriserActionsSouris Then
                Dim Dsp As Point = e.Location
                ' Converts the pointer to unzoomed image coordinates before the zoom changes.
                ' Example: scrolled 300, pointer at x 100, zoom 2 gives (300 + 100) / 2 = 200.
                Dsp.X = (-Me.AutoScrollPosition.X + Dsp.X) / _Zoom
                Dsp.Y = (-Me.AutoScrollPosition.Y + Dsp.Y) / _Zoom
                If e.Delta > 0 Then : ZoomAvant() : Else : ZoomArriere() : End If
                ' The image point that was under the pointer is brought to the centre of the
                ' client area, not kept under the pointer. Continuing the example: after zooming
                ' in to 2.25, 200 × 2.25 - 400 / 2 = 250 for a 400-pixel-wide client.
                Dsp.X = Dsp.X * _Zoom - Me.ClientSize.Width / 2
                Dsp.Y = Dsp.Y * _Zoom - Me.ClientSize.Height / 2
                Me.AutoScrollPosition = Dsp
            Else
                MyBase.OnMouseWheel(e)
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim TxtBrush As TextureBrush = Nothing
            Try
                ' Background colour, then a tiled BackgroundImage limited to the clip rectangle,
                ' then the image on top.
                e.Graphics.Clear(Me.BackColor)
                e.Graphics.InterpolationMode = _InterpolationMode
                If Me.BackgroundImage IsNot Nothing Then
                    TxtBrush = New TextureBrush(Me.BackgroundImage, WrapMode.Tile)
                    e.Graphics.FillRectangle(TxtBrush, e.ClipRectangle)
                End If

                Dim Mtx As New Drawing2D.Matrix
                Mtx.Scale(_Zoom, _Zoom)

                ' When the scaled image is narrower than the client area it is centred. Otherwise
                ' it follows the scroll position, which is zero or negative.
                Dim OffsetX As Single
                If _Image IsNot Nothing AndAlso Me.AutoScrollMinSize.Width < Me.ClientSize.Width Then
                    OffsetX = (Me.ClientSize.Width - _Image.Width * _Zoom) / 2
                Else
                    OffsetX = Me.AutoScrollPosition.X
                End If

                Dim OffsetY As Single
                If _Image IsNot Nothing AndAlso Me.AutoScrollMinSize.Height < Me.ClientSize.Height Then
                    OffsetY = (Me.ClientSize.Height - _Image.Height * _Zoom) / 2
                Else
                    OffsetY = Me.AutoScrollPosition.Y
                End If

                ' Translate prepends to the scale, so the offset is applied in image units and
                ' must be divided by the zoom. Example: client 400, image 100 wide, zoom 2 gives
                ' offset (400 - 200) / 2 = 100, a translation of 50 image units, which is 100
                ' pixels after scaling.
                Mtx.Translate(CInt(OffsetX / _Zoom), CInt(OffsetY / _Zoom))

                e.Graphics.Transform = Mtx
                ' Drawn at the origin; the matrix alone does both the placement and the zoom.
                If _Image IsNot Nothing Then e.Graphics.DrawImageUnscaled(_Image, 0, 0)

                Mtx.Dispose()
            Catch ex As Exception
            Finally
                If TxtBrush IsNot Nothing Then
                    TxtBrush.Dispose()
                    TxtBrush = Nothing
                End If
            End Try

            ' Paint handlers receive this Graphics with the zoom matrix still in place, so after a
            ' normal paint they draw in image coordinates.
            MyBase.OnPaint(e)
        End Sub
        '------------------------------------------------------------------------------------ SubZoom
        Private Sub CalculerTailleDefilement()
            ' Without an image the minimum size is empty, which removes the scroll bars.
            Dim TailleDefilement As Size = Size.Empty

            If _Image IsNot Nothing Then
                ' The scaled size is converted to Integer with rounding. For example, 641 × 1.5 =
                ' 961.5 becomes 962.
                TailleDefilement.Width = _Image.Width * _Zoom
                TailleDefilement.Height = _Image.Height * _Zoom
            End If

            Me.AutoScrollMinSize = TailleDefilement
        End Sub

        ''' <summary>
        ''' Steps by 5 below 25 % and by 25 from 25 % upward, e.g. 15 → 20 → 25 → 50 → 75. The Zoom
        ''' setter caps the result at 1000.
        ''' </summary>
        Public Sub ZoomAvant()
            If Me.Zoom < 25 Then
                Me.Zoom = Me.Zoom + 5
            Else
                Me.Zoom = Me.Zoom + 25
            End If
        End Sub

        ''' <summary>
        ''' The boundary differs from ZoomAvant: 25 steps down by 5 to 20, while ZoomAvant steps 25
        ''' up to 50. Below 10 the result is clamped to 5 by the setter.
        ''' </summary>
        Public Sub ZoomArriere()
            If Me.Zoom <= 25 Then
                Me.Zoom = Me.Zoom - 5
            Else
                Me.Zoom = Me.Zoom - 25
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Maps a client point back to image coordinates by inverting the same scale-then-translate
        ''' matrix as OnPaint. The result is point / Zoom - offset, rounded; for example, point 300,
        ''' zoom 2 and offset 50 give 100.
        ''' </summary>
        Private Function ObtenirCoordonnees(ByVal Coordonnee As Point, ByVal Zoom As Single, ByVal OffsetX As Single, ByVal OffsetY As Single) As Point
            Dim Pts() As PointF = {Coordonnee}
            Dim Mtx As New Matrix

            Mtx.Scale(Zoom, Zoom)
            Mtx.Translate(OffsetX, OffsetY)

            Mtx.Invert()
            Mtx.TransformPoints(Pts)

            Return Point.Round(Pts(0))
        End Function
    End Class

#End Region

#Region "Controle TabControl"
    ''' <summary>
    ''' Controle TabControl permettant d'afficher un objet Icon et de le styliser.
    ''' </summary>
    Public Class TabControl
        Inherits System.Windows.Forms.TabControl

        '------------------------------------------------------------------------------------ Proprietes
        Private _ArrondiOnglet As Integer
        ''' <summary>
        ''' Horizontal inset removed from each side of every tab rectangle before drawing.
        ''' </summary>
        Private _EspacementOnglet As Integer
        Private _CouleurTexte As Color
        ''' <summary>
        ''' Both lists are indexed by tab position. Tabs past the end of a list use a system colour
        ''' instead.
        ''' </summary>
        Private _CouleursOnglets As List(Of Color)
        Private _CouleursOngletsSelection As List(Of Color)
        Private _MasquerOnglet As Boolean
        ''' <summary>
        ''' True draws tab text with TextRenderer, false with Graphics.DrawString.
        ''' </summary>
        Private _UtiliserGdi As Boolean

        ''' <summary>
        ''' Gap between a tab's image and its text, and the top offset of a shrunk image.
        ''' </summary>
        Private Const MARGE_IMAGE As Integer = 4

#Region "Proprietes"
        '------------------------------------------------------------------------------------ Proprietes
        Public Shadows Property DoubleBuffered() As Boolean
            Get
                Return MyBase.DoubleBuffered
            End Get
            Set(ByVal valeur As Boolean)
                MyBase.DoubleBuffered = valeur
            End Set
        End Property

        ''' <summary>
        ''' Diameter of the two top-corner arcs. Half of it is also kept as left and right padding
        ''' for the image and text.
        ''' </summary>
        Public Property ArrondiOnglet() As Integer
            Get
                Return _ArrondiOnglet
            End Get

            Set(ByVal valeur As Integer)
                _ArrondiOnglet = valeur
                Me.Invalidate()
            End Set

        End Property

        Public Property EspacementOnglet() As Integer
            Get
                Return _EspacementOnglet
            End Get
            Set(ByVal valeur As Integer)
                _EspacementOnglet = valeur
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' No repaint is requested here; the new colour appears at the next paint.
        ''' </summary>
        Public Property CouleurTexte() As Color
            Get
                Return _CouleurTexte
            End Get
            Set(ByVal valeur As Color)
                _CouleurTexte = valeur
            End Set
        End Property

        ''' <summary>
        ''' Serialized as content so the designer writes the list items. The list object itself is
        ''' created once in the constructor and cannot be replaced.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property CouleursOnglets() As List(Of Color)
            Get
                Return _CouleursOnglets
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property CouleursOngletsSelection() As List(Of Color)
            Get
                Return _CouleursOngletsSelection
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Zone d'affichage des onglets.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayRectangle() As Rectangle
            Get
                ' With tabs shown, the page area is the base area shrunk by one pixel on every
                ' side. With tabs hidden at run time, pages cover the whole control, tab strip
                ' included; in the designer the base area is kept.
                Dim DisplayRectangleBase As Rectangle = MyBase.DisplayRectangle

                If Not _MasquerOnglet Then
                    DisplayRectangleBase.Inflate(-1, -1)
                ElseIf Not Me.DesignMode Then
                    DisplayRectangleBase = New Rectangle(0, 0, Me.Width, Me.Height)
                End If

                Return DisplayRectangleBase
            End Get
        End Property

        Public Property MasquerOnglet() As Boolean
            Get
                Return _MasquerOnglet
            End Get
            Set(ByVal valeur As Boolean)
                _MasquerOnglet = valeur
                ' The handle is recreated rather than only repainted, so the pages are laid out
                ' again against DisplayRectangle.
                Me.RecreateHandle()
            End Set
        End Property

        Public Property UtiliserGDI() As Boolean
            Get
                Return _UtiliserGdi
            End Get

            Set(ByVal valeur As Boolean)
                _UtiliserGdi = valeur
                Me.Invalidate()
            End Set

        End Property

#Region "SubNew - Evenements - SubSelection"
        '------------------------------------------------------------------------------------ SubNew
        Public Sub New()
            MyBase.DoubleBuffered = False
            ' Without UserPaint the base control draws the tabs itself and OnPaint never runs.
            Me.SetStyle(ControlStyles.UserPaint, True)

            _ArrondiOnglet = 20
            _EspacementOnglet = 10
            _CouleurTexte = Color.Black
            _CouleursOnglets = New List(Of Color)
            _CouleursOngletsSelection = New List(Of Color)
            _MasquerOnglet = False
            _UtiliserGdi = True
        End Sub

        '------------------------------------------------------------------------------------ SubFunction
        Private Function ObtenirRectangleOnglet(ByVal Index As Integer) As Rectangle
            ' The selected tab keeps its full height while the others lose 2 pixels at the top and
            ' bottom. Example: a 100×20 tab rectangle with spacing 10 becomes 80×20 when selected
            ' and 80×16 otherwise.
            Dim RectangleOnglet As Rectangle = GetTabRect(Index)

            ' Si l'onglet est selectionne, l'agrandir verticalement.
            If Me.SelectedIndex = Index Then
                RectangleOnglet.Inflate(-_EspacementOnglet, 0)
            Else
                RectangleOnglet.Inflate(-_EspacementOnglet, -2)
            End If

            Return RectangleOnglet
        End Function

        Private Function ObtenirRectangleImageTexte(ByVal Index As Integer, ByRef RectangleImage As Rectangle, ByRef RectangleTexte As Rectangle) As Drawing.Image
            Dim RectangleOnglet As Rectangle = ObtenirRectangleOnglet(Index)
            Dim ImageOnglet As Drawing.Image = Nothing
            Dim Largeur, Hauteur As Integer

            If ImageList IsNot Nothing Then
                ' ImageIndex wins when it is set and in range; ImageKey is used only otherwise.
                If TabPages(Index).ImageIndex <> -1 AndAlso ImageList.Images.Count > TabPages(Index).ImageIndex Then
                    ImageOnglet = ImageList.Images(TabPages(Index).ImageIndex)
                ElseIf TabPages(Index).ImageKey <> "" AndAlso ImageList.Images.ContainsKey(TabPages(Index).ImageKey) Then
                    ImageOnglet = ImageList.Images(TabPages(Index).ImageKey)
                End If
            End If

            If ImageOnglet IsNot Nothing Then
                ' Space left for the image after the corner padding and 8 pixels of height. An
                ' image that fits is drawn at its own size. Otherwise it is drawn as a square
                ' sized to the smaller side. Example: an 80×16 tab with arc 20 leaves 60×8, so a
                ' 16×16 image becomes an 8×8 square at y 4.
                Largeur = RectangleOnglet.Width - _ArrondiOnglet
                Hauteur = RectangleOnglet.Height - 8
                If Largeur > ImageOnglet.Width AndAlso Hauteur > ImageOnglet.Height Then
                    RectangleImage = New Rectangle(RectangleOnglet.X + (_ArrondiOnglet \ 2), (RectangleOnglet.Height - Hauteur) \ 2, ImageOnglet.Width, ImageOnglet.Height)
                ElseIf Largeur > Hauteur Then
                    RectangleImage = New Rectangle(RectangleOnglet.X + (_ArrondiOnglet \ 2), MARGE_IMAGE, Hauteur, Hauteur)
                Else
                    RectangleImage = New Rectangle(RectangleOnglet.X + (_ArrondiOnglet \ 2), (RectangleOnglet.Height - Largeur) \ 2, Largeur, Largeur)
                End If
                ' Text starts just after the image and stops half an arc before the tab's right
                ' edge.
                RectangleTexte = Rectangle.FromLTRB(RectangleImage.Right + MARGE_IMAGE, RectangleOnglet.Top, RectangleOnglet.Right - (_ArrondiOnglet \ 2), RectangleOnglet.Height)
            Else
                RectangleImage = Rectangle.Empty
                RectangleTexte = Rectangle.FromLTRB(RectangleOnglet.X + (_ArrondiOnglet \ 2), RectangleOnglet.Top, RectangleOnglet.Right - (_ArrondiOnglet \ 2), RectangleOnglet.Height)
            End If

            ' Text is moved 2 pixels down from the tab's top.
            RectangleTexte.Offset(0, 2)

            Return ImageOnglet
        End Function

        ''' <summary>
        ''' Builds the tab outline from two top arcs. For the selected tab, unless EnteteOnglet is
        ''' True, the path continues along the tab-strip baseline to the right edge, down and across
        ''' the bottom of the control, and back to the tab's left side. The selected tab and the
        ''' page area therefore form one shape. The caller owns the returned path and disposes it.
        ''' </summary>
        Private Function ObtenirFormeOnglet(ByVal Index As Integer, Optional ByVal EnteteOnglet As Boolean = False) As GraphicsPath
            Dim GraphicsPath As New GraphicsPath, RectangleOnglet As Rectangle

            RectangleOnglet = ObtenirRectangleOnglet(Index)
            GraphicsPath.AddArc(RectangleOnglet.Left, RectangleOnglet.Top, _ArrondiOnglet, _ArrondiOnglet, 180, 90)
            GraphicsPath.AddArc(RectangleOnglet.Right - _ArrondiOnglet, RectangleOnglet.Top, _ArrondiOnglet, _ArrondiOnglet, 270, 90)

            ' Si l'onglet est selectionne et que ce n'est pas un onglet a dessiner pour la frontiere
            If Me.SelectedIndex = Index AndAlso EnteteOnglet = False Then
                GraphicsPath.AddLine(RectangleOnglet.Right, Me.ClientRectangle.Top + Me.ItemSize.Height, Me.ClientRectangle.Right, Me.ClientRectangle.Top + Me.ItemSize.Height)
                GraphicsPath.AddLine(Me.ClientRectangle.Right, Me.ClientRectangle.Bottom, Me.ClientRectangle.Left, Me.ClientRectangle.Bottom)
                GraphicsPath.AddLine(Me.ClientRectangle.Left - 1, Me.ClientRectangle.Top + Me.ItemSize.Height, RectangleOnglet.Left, Me.ClientRectangle.Top + Me.ItemSize.Height)
            Else
                GraphicsPath.AddLine(RectangleOnglet.Right, RectangleOnglet.Bottom, RectangleOnglet.Left, RectangleOnglet.Bottom)
            End If

            GraphicsPath.CloseFigure()
            Return GraphicsPath
        End Function

        '------------------------------------------------------------------------------------ Evenements
        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            Me.Invalidate()
            MyBase.OnLayout(levent)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim i As Integer
            Dim RectangleImage As Rectangle
            Dim RectangleTexte As Rectangle
            Dim CouleurTexteOnglet As Color
            Dim SolidBrush As SolidBrush = Nothing
            Dim FormeOnglet As GraphicsPath = Nothing
            Dim FormeBordureOnglet As GraphicsPath = Nothing
            Dim ImageOnglet As Drawing.Image
            Dim BrosseDegrade As LinearGradientBrush = Nothing
            Dim StringFormat As StringFormat = Nothing

            Try
                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.High

                ' Each paint starts by clearing to SystemColors.Control.
                e.Graphics.Clear(SystemColors.Control)

                ' Exit Sub inside Try still runs the Finally block; with no tabs only the
                ' background is painted.
                If Me.TabCount = 0 Then Exit Sub

                For i = 0 To Me.TabCount - 1
                    FormeOnglet = ObtenirFormeOnglet(i)

                    If Me.SelectedIndex <> i Then
                        FormeBordureOnglet = FormeOnglet
                    Else
                        ' The selected tab uses a second path covering just its head, so the
                        ' gradient below stays on the tab and the page area keeps its solid fill.
                        FormeBordureOnglet = ObtenirFormeOnglet(i, True)
                    End If

                    ImageOnglet = ObtenirRectangleImageTexte(i, RectangleImage, RectangleTexte)

                    ' Disabled tabs are ControlDark. The selected tab uses its selection colour,
                    ' else ActiveCaption. Other tabs use their list colour, else ControlLight.
                    If Me.TabPages(i).Enabled Then
                        If i <> Me.SelectedIndex Then
                            If i < _CouleursOnglets.Count Then
                                SolidBrush = New SolidBrush(_CouleursOnglets(i))
                            Else
                                SolidBrush = New SolidBrush(SystemColors.ControlLight)
                            End If
                        Else
                            If i < _CouleursOngletsSelection.Count Then
                                SolidBrush = New SolidBrush(_CouleursOngletsSelection(i))
                            Else
                                SolidBrush = New SolidBrush(SystemColors.ActiveCaption)
                            End If
                        End If
                    Else
                        SolidBrush = New SolidBrush(SystemColors.ControlDark)
                    End If

                    e.Graphics.FillPath(SolidBrush, FormeOnglet)

                    ' Proprietes de la bordure.
                    Dim RectangleFormeBordureOnglet As Rectangle = Rectangle.Round(FormeBordureOnglet.GetBounds())
                    RectangleFormeBordureOnglet.Height += 1
                    ' The gradient runs from white at the top to the tab's fill colour. It is
                    ' built before the brush can be replaced for the text colour.
                    BrosseDegrade = New LinearGradientBrush(RectangleFormeBordureOnglet, Color.White, SolidBrush.Color, LinearGradientMode.Vertical)
                    e.Graphics.FillPath(BrosseDegrade, FormeBordureOnglet)
                    e.Graphics.DrawPath(Pens.Gray, FormeOnglet)

                    ' RectangleImage is Empty exactly when ObtenirRectangleImageTexte found no
                    ' image.
                    If RectangleImage <> Rectangle.Empty Then e.Graphics.DrawImage(ImageOnglet, RectangleImage)

                    If Me.TabPages(i).Text <> "" Then

                        If Me.TabPages(i).Enabled Then
                            ' The TextRenderer path needs only a colour. The DrawString path needs
                            ' a brush, so the fill brush is swapped for a text-colour brush.
                            If _UtiliserGdi Then
                                CouleurTexteOnglet = _CouleurTexte
                            Else
                                SolidBrush.Dispose()
                                SolidBrush = New SolidBrush(_CouleurTexte)
                            End If
                        Else
                            If _UtiliserGdi Then
                                CouleurTexteOnglet = SystemColors.GrayText
                            Else
                                SolidBrush.Dispose()
                                SolidBrush = New SolidBrush(SystemColors.GrayText)
                            End If
                        End If

                        If _UtiliserGdi Then
                            ' One line, centred vertically, cut with an ellipsis when it is wider
                            ' than RectangleTexte.
                            Const FLAGS As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine
                            TextRenderer.DrawText(e.Graphics, Me.TabPages(i).Text, Me.Font, RectangleTexte, CouleurTexteOnglet, FLAGS)
                        Else
                            StringFormat = New StringFormat
                            StringFormat.Alignment = StringAlignment.Near
                            StringFormat.LineAlignment = StringAlignment.Center
                            StringFormat.Trimming = StringTrimming.EllipsisCharacter
                            StringFormat.FormatFlags = StringFormatFlags.LineLimit
                            e.Graphics.DrawString(Me.TabPages(i).Text, Me.Font, SolidBrush, RectangleTexte, StringFormat)
                        End If
                    End If

                    ' Each tab's objects are disposed before the next tab replaces them; disposing
                    ' them again in Finally does nothing.
                    SolidBrush.Dispose()
                    FormeOnglet.Dispose()
                    FormeBordureOnglet.Dispose()
                    BrosseDegrade.Dispose()
                    If StringFormat IsNot Nothing Then StringFormat.Dispose()
                    ' The image taken from the ImageList for this tab is disposed once it has been
                    ' drawn.
                    If ImageOnglet IsNot Nothing Then ImageOnglet.Dispose()
                Next i

            Catch ex As Exception
            Finally
                If SolidBrush IsNot Nothing Then SolidBrush.Dispose()
                If FormeOnglet IsNot Nothing Then FormeOnglet.Dispose()
                If FormeBordureOnglet IsNot Nothing Then FormeBordureOnglet.Dispose()
                If BrosseDegrade IsNot Nothing Then BrosseDegrade.Dispose()
                If StringFormat IsNot Nothing Then StringFormat.Dispose()
            End Try
        End Sub

        Protected Overrides Sub OnSelecting(ByVal e As TabControlCancelEventArgs)
            ' Disabled pages can never be selected.
            If Not e.TabPage.Enabled Then
                e.Cancel = True
            Else
                Dim i As Integer
                Dim CursorLocation As Point, TabRectangle As Rectangle, FormeOnglet As GraphicsPath
                ' The test uses the pointer position at the time of the event, so keyboard
                ' selection is also cancelled when the pointer happens to rest on a tab corner.
                CursorLocation = Me.PointToClient(Cursor.Position)
                For i = 0 To Me.TabCount - 1
                    TabRectangle = GetTabRect(i)
                    If TabRectangle.Contains(CursorLocation) Then
                        FormeOnglet = ObtenirFormeOnglet(i)
                        Using FormeOnglet
                            ' A click inside the tab rectangle but outside the rounded shape, such
                            ' as a corner or the inset margin, does not select.
                            If Not FormeOnglet.IsVisible(CursorLocation) Then
                                e.Cancel = True
                                Exit For
                            End If
                        End Using
                    End If
                Next i
            End If

            MyBase.OnSelecting(e)
            ' Repaints only when the selection goes ahead, since the selected tab changes shape.
            If Not e.Cancel Then Me.Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            Dim i As Integer
            For i = 0 To Me.TabCount - 1
                ' Each page is given DefaultFont, so a new control font changes only the tab text
                ' and not the page contents.
                Me.TabPages(i).Font = DefaultFont
            Next i
            MyBase.OnFontChanged(e)
        End Sub
#End Region
    End Class
#End Region

#Region "Controle TextBox"
    ''' <summary>
    ''' Controle TextBox permettant d'ajouter directement un texte d'information.
    ''' </summary>
    Public Class TextBox
        Inherits System.Windows.Forms.TextBox

        '------------------------------------------------------------------------------------ Proprietes
        Private _ActiverSaisieNumerique As Boolean
        Private _ActiverTexteInformation As Boolean
        ''' <summary>
        ''' True while Text holds the placeholder rather than user text.
        ''' </summary>
        Private _TexteInformationAffiche As Boolean
        Private _TexteInformation As String
        Private _CouleurTexteInformation As Color
        ''' <summary>
        ''' Restored as ForeColor when the placeholder is removed. Changing it while user text is
        ''' shown does not recolour that text.
        ''' </summary>
        Private _CouleurTexte As Color
        ''' <summary>
        ''' False while the control itself rewrites Text, so TextChanged handlers never see a
        ''' placeholder swap.
        ''' </summary>
        Private _AutoriserOnTextChanged As Boolean
        ''' <summary>
        ''' The control's own read-only flag. The base ReadOnly stays false and OnKeyDown does the
        ''' blocking.
        ''' </summary>
        Private _LectureSeule As Boolean

#Region "Proprietes"
        '------------------------------------------------------------------------------------ Proprietes
        Public Property ActiverTexteInformation() As Boolean
            Get
                Return _ActiverTexteInformation
            End Get
            Set(ByVal valeur As Boolean)
                _ActiverTexteInformation = valeur
                AfficherTexteInformation()
            End Set
        End Property

        ''' <summary>
        ''' Text returns the placeholder while it is shown, so callers use this flag to tell it
        ''' apart from real input.
        ''' </summary>
        Public ReadOnly Property TexteInformationAffiche() As Boolean
            Get
                Return _TexteInformationAffiche
            End Get
        End Property

        Public Property TexteInformation() As String
            Get
                Return _TexteInformation
            End Get
            Set(ByVal valeur As String)
                _TexteInformation = valeur
                AfficherTexteInformation()
            End Set
        End Property

        Public Property CouleurTexteInformation() As Color
            Get
                Return _CouleurTexteInformation
            End Get
            Set(ByVal valeur As Color)
                _CouleurTexteInformation = valeur
                AfficherTexteInformation()
            End Set
        End Property

        Public Property CouleurTexte() As Color
            Get
                Return _CouleurTexte
            End Get
            Set(ByVal valeur As Color)
                _CouleurTexte = valeur
                AfficherTexteInformation()
            End Set
        End Property

        ''' <summary>
        ''' Only typed characters are filtered; pasted or assigned text is not.
        ''' </summary>
        Public Property ActiverSaisieNumerique() As Boolean
            Get
                Return _ActiverSaisieNumerique
            End Get
            Set(ByVal valeur As Boolean)
                _ActiverSaisieNumerique = valeur
            End Set
        End Property

        Public Shadows Property [ReadOnly]() As Boolean
            Get
                Return _LectureSeule
            End Get
            ' Ne pas utiliser le mode ReadOnly d'origine.
            Set(ByVal valeur As Boolean)
                ' Because the base control is never read-only, the caret and selection keep
                ' working and only key input is refused.
                MyBase.ReadOnly = False
                _LectureSeule = valeur
            End Set
        End Property
#End Region

#Region "Sub New - Evenements - SubFonctions"
        '------------------------------------------------------------------------------------ SubNew
        Public Sub New()
            ' Initialisation des proprietes.
            _ActiverTexteInformation = False
            _TexteInformationAffiche = False
            _TexteInformation = ""
            _CouleurTexteInformation = Color.Gray
            _CouleurTexte = SystemColors.WindowText
            _AutoriserOnTextChanged = True
            _ActiverSaisieNumerique = False
            _LectureSeule = False
        End Sub

        '------------------------------------------------------------------------------------ Evenements
        Private Sub AfficherTexteInformation()
            ' Unfocused: shows the placeholder when Text is empty and a placeholder exists.
            ' Focused: removes the placeholder and selects all the text. Disabled: removes a
            ' placeholder that is showing. Every property setter and every focus change runs this
            ' method.
            _AutoriserOnTextChanged = False

            If _ActiverTexteInformation Then
                If Not Me.Focused Then
                    If Not _TexteInformationAffiche AndAlso Me.Text = "" AndAlso _TexteInformation <> "" Then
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
                    ' Runs on every call while focused, so user text is selected on focus and on
                    ' any property change made while focused.
                    Me.SelectAll()
                End If
            ElseIf _TexteInformationAffiche Then
                ' Disabling the placeholder while it shows removes it.
                _TexteInformationAffiche = False
                Me.Text = ""
                Me.ForeColor = _CouleurTexte
            End If

            _AutoriserOnTextChanged = True
        End Sub

        '------------------------------------------------------------------------------------ MyBase
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If _AutoriserOnTextChanged Then MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            AfficherTexteInformation()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            AfficherTexteInformation()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
            ' When placeholders are on, a click inside the focused box selects all its text.
            If _ActiverTexteInformation Then If Me.Focused Then Me.SelectAll()
            MyBase.OnMouseUp(mevent)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' A shortcut already handled by a derived control, such as ByteTextBox, is not run again.
            If e.Control AndAlso Not e.Handled Then
                If e.KeyCode = Keys.A Then
                    Me.SelectionStart = 0
                    ' Ctrl+A and Ctrl+C are not marked handled, so the base control also receives
                    ' them unless read-only blocks them below.
                    Me.SelectionLength = Me.Text.Length()
                ElseIf e.KeyCode = Keys.C Then
                    Me.Copy()
                ElseIf e.KeyCode = Keys.X Then
                    ' In read-only mode Ctrl+X copies instead of cutting.
                    If _LectureSeule Then
                        Me.Copy()
                    Else
                        Me.Cut()
                    End If
                ElseIf e.KeyCode = Keys.V Then
                    If Not _LectureSeule Then
                        MyBase.Paste()
                        ' Pasted text beyond MaxLength is cut off from the end of the whole text.
                        If Me.Text.Length > Me.MaxLength Then
                            Me.Text = Me.Text.Substring(0, Me.MaxLength)
                        End If
                    End If
                    ' Pasted above, so the base control must not paste again.
                    e.SuppressKeyPress = True
                    e.Handled = True
                ElseIf e.KeyCode = Keys.Z Then
                    If Not _LectureSeule Then Me.Undo()
                    ' Undone above, so the base control must not undo again.
                    e.SuppressKeyPress = True
                    e.Handled = True
                End If
            End If

            ' Read-only refuses every key, Delete included. Shortcuts already carried out above,
            ' such as copy, still take effect.
            If _LectureSeule Then
                e.SuppressKeyPress = True
                e.Handled = True
            End If

            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If _ActiverSaisieNumerique Then
                ' With numeric entry on, only the characters '0' to '9' reach the base control.
                If Not (e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c) Then
                    e.Handled = True
                End If
            End If

            MyBase.OnKeyPress(e)
        End Sub

        '------------------------------------------------------------------------------------ SubFonctions
        Public Overloads Sub AppendText(ByVal Text As String)
            Dim DebutLigne, ScrollVerticalPosition, SelectionStart, SelectionLength As Integer
            ' The scroll value from API.GetScrollPos is saved before the text changes, so it can
            ' be written back afterwards.
            ScrollVerticalPosition = API.GetScrollPos(Me.Handle, 1)
            ' The Integer length is tested as a Boolean. Only a non-empty selection is saved and
            ' restored; a bare caret position is not.
            If Me.SelectionLength Then
                SelectionStart = Me.SelectionStart
                SelectionLength = Me.SelectionLength
            Else
                SelectionStart = 0
                SelectionLength = 0
            End If
            ' A placeholder on show is removed first, so the text is not appended after it.
            If _TexteInformationAffiche Then
                _AutoriserOnTextChanged = False
                _TexteInformationAffiche = False
                Me.Text = ""
                Me.ForeColor = _CouleurTexte
                _AutoriserOnTextChanged = True
            End If
            If Me.Text.Length + Text.Length > Me.MaxLength Then
                ' When the new total would exceed MaxLength, the old text is cut just after the
                ' first line break found at or after MaxLength \ 10. This drops about a tenth of
                ' the text while keeping whole lines. For example, with MaxLength 32767 the search
                ' starts at 3276, and a break at 3300 keeps the text from 3302. With no break, the
                ' cut falls at exactly 3276. A text shorter than that is dropped whole.
                DebutLigne = Math.Min(Me.MaxLength \ 10, Me.Text.Length)
                DebutLigne = Me.Text.IndexOf(vbCrLf, DebutLigne)
                If DebutLigne <> -1 Then
                    DebutLigne += 2
                Else
                    DebutLigne = Math.Min(Me.MaxLength \ 10, Me.Text.Length)
                End If
                ' Assigning Text here happens with TextChanged allowed, so handlers see this trim
                ' as well as the append.
                Me.Text = Me.Text.Substring(DebutLigne)
            End If
            MyBase.AppendText(Text)
            ' The saved start and length are reapplied to the trimmed text, so after a trim they
            ' may cover different characters.
            If SelectionLength <> 0 Then
                Me.SelectionStart = SelectionStart
                Me.SelectionLength = SelectionLength
            End If
            If Not Me.Focused Then
                ' When unfocused, only the message with argument 7 is posted and the saved scroll
                ' value is not used.
                API.PostMessageA(Me.Handle, 277, 7, 0)
            Else
                API.SetScrollPos(Me.Handle, 1, ScrollVerticalPosition, True)
                ' 4 + 65536 × position places the saved position in the upper 16 bits of the
                ' argument, above the value 4.
                API.PostMessageA(Me.Handle, 277, 4 + (65536 * ScrollVerticalPosition), 0)
            End If
        End Sub
#End Region
    End Class
#End Region
End Namespace
