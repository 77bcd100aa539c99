Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms.ControlStyles

Namespace Controles
''' <summary>
''' Draws the whole button itself in OnPaint: a gradient chosen by state, an outline whose corners
''' follow Arrondi, an optional image at the left and the text.
''' </summary>
Public Class Button
    Inherits System.Windows.Forms.Button

#Region " Déclaration des variables "

    ''' <summary>
    ''' Each colour pair is the start and end of one gradient, running in the direction set by
    ''' Degrade. There is one pair each for normal, selected and mouse-over.
    ''' </summary>
    Private _Couleur1 As Color
    Private _Couleur2 As Color
    Private _CouleurSelection1 As Color
    Private _CouleurSelection2 As Color
    Private _CouleurSouris1 As Color
    Private _CouleurSouris2 As Color

    Private _Degrade As LinearGradientMode
    Private _Selection As Boolean
    ''' <summary>
    ''' Only OnMouseEnter and OnMouseLeave set this, and it only changes the colours used at the
    ''' next paint.
    ''' </summary>
    Private _CaptureSouris As Boolean
    ''' <summary>
    ''' Used as the width and height of each corner arc, so the visible radius is half of it. Half
    ''' of it is also the left and right padding for the image and text. With 15, each arc fits a 15
    ''' by 15 box and the padding is 7 pixels.
    ''' </summary>
    Private _Rayon As Integer

    Private _Arrondi As EnumArrondi
    Private _UtiliserGdi As Boolean

    ''' <summary>
    ''' Top offset of a scaled image and gap between the image and the text.
    ''' </summary>
    Private Const MARGE_IMAGE As Integer = 4
    Private Const TAILLE_MAX_IMAGE As Integer = 32

#End Region

#Region " Déclaration des propriétés "

    ''' <summary>
    ''' Every appearance property calls Invalidate, so a change, including one made in the designer,
    ''' is drawn at once.
    ''' </summary>
    Public Property Couleur1() As Color
        Get
            Return Me._Couleur1
        End Get
        Set(ByVal value As Color)
            Me._Couleur1 = value
            Invalidate()
        End Set
    End Property

    Public Property Couleur2() As Color
        Get
            Return Me._Couleur2
        End Get
        Set(ByVal value As Color)
            Me._Couleur2 = value
            Invalidate()
        End Set
    End Property

    Public Property CouleurSouris1() As Color
        Get
            Return Me._CouleurSouris1
        End Get
        Set(ByVal value As Color)
            Me._CouleurSouris1 = value
            Invalidate()
        End Set
    End Property

    Public Property CouleurSouris2() As Color
        Get
            Return Me._CouleurSouris2
        End Get
        Set(ByVal value As Color)
            Me._CouleurSouris2 = value
            Invalidate()
        End Set
    End Property

    Public Property CouleurSelection1() As Color
        Get
            Return Me._CouleurSelection1
        End Get
        Set(ByVal value As Color)
            Me._CouleurSelection1 = value
            Invalidate()
        End Set
    End Property

    Public Property CouleurSelection2() As Color
        Get
            Return Me._CouleurSelection2
        End Get
        Set(ByVal value As Color)
            Me._CouleurSelection2 = value
            Invalidate()
        End Set
    End Property

    Public Property Degrade() As LinearGradientMode
        Get
            Return Me._Degrade
        End Get
        Set(ByVal value As LinearGradientMode)
            Me._Degrade = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid. When True it wins over the mouse-over colours.
    ''' </summary>
    <Browsable(False)> _
    Public Property Selection() As Boolean
        Get
            Return Me._Selection
        End Get
        Set(ByVal value As Boolean)
            Me._Selection = value
            Invalidate()
        End Set
    End Property

    Public Property Rayon() As Integer
        Get
            Return Me._Rayon
        End Get
        Set(ByVal value As Integer)
            Me._Rayon = value
            Invalidate()
        End Set
    End Property

    Public Property Arrondi() As EnumArrondi
        Get
            Return Me._Arrondi
        End Get
        Set(ByVal value As EnumArrondi)
            Me._Arrondi = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Overridden only to repaint. OnPaint reads MyBase.TextAlign to place the text.
    ''' </summary>
    Public Overrides Property TextAlign() As System.Drawing.ContentAlignment
        Get
            Return MyBase.TextAlign
        End Get
        Set(ByVal value As System.Drawing.ContentAlignment)
            MyBase.TextAlign = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Control.DoubleBuffered is protected, and this makes it settable from outside. It does not
    ''' repaint, since it changes how drawing is buffered, not what is drawn.
    ''' </summary>
    Public Shadows Property DoubleBuffered() As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(ByVal value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    ''' <summary>
    ''' True draws the text with TextRenderer (GDI), False with Graphics.DrawString (GDI+).
    ''' </summary>
    Public Property UtiliserGDI() As Boolean
        Get
            Return Me._UtiliserGdi
        End Get
        Set(ByVal value As Boolean)
            Me._UtiliserGdi = value
            Invalidate()
        End Set
    End Property

#End Region

#Region " Déclaration des constructeurs "

    Public Sub New()
        MyBase.DoubleBuffered = False
        _Couleur1 = SystemColors.GradientInactiveCaption
        _Couleur2 = SystemColors.InactiveCaption
        _CouleurSelection1 = SystemColors.GradientActiveCaption
        _CouleurSelection2 = SystemColors.ActiveCaption
        _CouleurSouris1 = SystemColors.GradientActiveCaption
        _CouleurSouris2 = SystemColors.InactiveCaption
        _Degrade = LinearGradientMode.Vertical
        _Selection = False
        _CaptureSouris = False
        _Rayon = 15
        _Arrondi = EnumArrondi.Tous
        _UtiliserGdi = True
    End Sub

#End Region

#Region " Déclaration des méthodes de dessin "

    ''' <summary>
    ''' MyBase.OnPaint is not called, so none of the standard button drawing appears and everything
    ''' visible comes from here.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim BrosseDegrade As LinearGradientBrush = Nothing
        Dim BrosseTexte As Brush = Nothing
        Dim Contour As GraphicsPath = Nothing
        Dim RectangleImage As Rectangle
        Dim RectangleTexte As Rectangle
        Dim FormaterTexte As StringFormat = Nothing

        ' Any exception while drawing is caught and dropped, leaving whatever was already drawn.
        ' The Finally block still disposes the brushes, the outline and the format.
        Try
            'Effacer le fond
            e.Graphics.Clear(Color.Transparent)

            'Paramétrage de la qualité d’affichage GDI+
            e.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
            e.Graphics.SmoothingMode = SmoothingMode.HighQuality
            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.High

            ' LinearGradientBrush rejects a rectangle with zero width or height, so nothing is
            ' drawn until the client area is at least 2 by 2 pixels.
            If Me.ClientRectangle.Width > 1 AndAlso Me.ClientRectangle.Height > 1 Then
                'Dessiner le fond du bouton
                If _Selection Then

                    ' Selection takes priority over mouse-over, and mouse-over over the normal
                    ' colours.
                    BrosseDegrade = New LinearGradientBrush(Me.ClientRectangle, _CouleurSelection1, _CouleurSelection2, _Degrade)

                ElseIf _CaptureSouris = True Then

                    BrosseDegrade = New LinearGradientBrush(Me.ClientRectangle, _CouleurSouris1, _CouleurSouris2, _Degrade)

                Else

                    BrosseDegrade = New LinearGradientBrush(Me.ClientRectangle, _Couleur1, _Couleur2, _Degrade)

                End If

                ' Dessiner le fond
                Contour = ObtenirRectangleArrondi()
                e.Graphics.FillPath(BrosseDegrade, Contour)
                ' The outline is drawn after the fill so the gray line stays on top of the
                ' gradient edge.
                e.Graphics.DrawPath(Pens.Gray, Contour)

                'Dessiner l’image et le texte
                'D’abord récupérer les rectangles de l’image et du texte
                ObtenirRectangleImageTexte(RectangleImage, RectangleTexte)

                ' ObtenirRectangleImageTexte reports that there is no image by returning
                ' Rectangle.Empty.
                If RectangleImage <> Rectangle.Empty Then
                    'dessiner l’image
                    e.Graphics.DrawImage(Image, RectangleImage)
                End If

                'dessiner le texte
                If Me.Text <> "" Then

                    'Utiliser un composant TextRenderer pour dessiner le texte
                    If _UtiliserGdi Then

                        ' Alignement
                        Dim Format As TextFormatFlags = TextFormatFlags.EndEllipsis

                        ' TextFormatFlags.Top and Left are zero, so those cases only add the flag
                        ' for the other axis. EndEllipsis cuts text that does not fit and ends it
                        ' with an ellipsis.
                        Select Case MyBase.TextAlign

                            Case Drawing.ContentAlignment.TopLeft
                                Format = Format Or TextFormatFlags.Top Or TextFormatFlags.Left

                            Case Drawing.ContentAlignment.TopCenter
                                Format = Format Or TextFormatFlags.Top Or TextFormatFlags.HorizontalCenter

                            Case Drawing.ContentAlignment.TopRight
                                Format = Format Or TextFormatFlags.Top Or TextFormatFlags.Right

                            Case Drawing.ContentAlignment.MiddleLeft
                                Format = Format Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Left

                            Case Drawing.ContentAlignment.MiddleCenter
                                Format = Format Or TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter

                            Case Drawing.ContentAlignment.MiddleRight
                                Format = Format Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Right

                            Case Drawing.ContentAlignment.BottomLeft
                                Format = Format Or TextFormatFlags.Bottom Or TextFormatFlags.Left

                            Case Drawing.ContentAlignment.BottomCenter
                                Format = Format Or TextFormatFlags.Bottom Or TextFormatFlags.HorizontalCenter

                            Case Drawing.ContentAlignment.BottomRight
                                Format = Format Or TextFormatFlags.Bottom Or TextFormatFlags.Right

                        End Select

                        ' Dessiner maintenant
                        TextRenderer.DrawText(e.Graphics, Me.Text, Font, RectangleTexte, Me.ForeColor, Format)

                    Else

                        'Utiliser la méthode graphics.drawstring() pour dessiner le texte
                        FormaterTexte = New StringFormat
                        ' Text that does not fit is cut at the last whole character, with no
                        ' ellipsis, unlike the TextRenderer path.
                        FormaterTexte.Trimming = StringTrimming.Character

                        Select Case MyBase.TextAlign

                            Case Drawing.ContentAlignment.TopLeft
                                FormaterTexte.Alignment = StringAlignment.Near
                                FormaterTexte.LineAlignment = StringAlignment.Near

                            Case Drawing.ContentAlignment.TopCenter
                                FormaterTexte.Alignment = StringAlignment.Center
                                FormaterTexte.LineAlignment = StringAlignment.Near

                            Case Drawing.ContentAlignment.TopRight
                                FormaterTexte.Alignment = StringAlignment.Far
                                FormaterTexte.LineAlignment = StringAlignment.Near

                            Case Drawing.ContentAlignment.MiddleLeft
                                FormaterTexte.Alignment = StringAlignment.Near
                                FormaterTexte.LineAlignment = StringAlignment.Center

                            Case Drawing.ContentAlignment.MiddleCenter
                                FormaterTexte.Alignment = StringAlignment.Center
                                FormaterTexte.LineAlignment = StringAlignment.Center

                            Case Drawing.ContentAlignment.MiddleRight
                                FormaterTexte.Alignment = StringAlignment.Far
                                FormaterTexte.LineAlignment = StringAlignment.Center

                            Case Drawing.ContentAlignment.BottomLeft
                                FormaterTexte.Alignment = StringAlignment.Near
                                FormaterTexte.LineAlignment = StringAlignment.Far

                            Case Drawing.ContentAlignment.BottomCenter
                                FormaterTexte.Alignment = StringAlignment.Center
                                FormaterTexte.LineAlignment = StringAlignment.Far

                            Case Drawing.ContentAlignment.BottomRight
                                FormaterTexte.Alignment = StringAlignment.Far
                                FormaterTexte.LineAlignment = StringAlignment.Far

                        End Select

                        ' Dessiner maintenant
                        BrosseTexte = New SolidBrush(Me.ForeColor)
                        e.Graphics.DrawString(Me.Text, Font, BrosseTexte, RectangleTexte, FormaterTexte)

                    End If

                End If

            End If

        Catch ex As Exception


        Finally
            ' Each object is disposed only if it was created. The format and the text brush exist
            ' only on the DrawString path.
            If Not Contour Is Nothing Then Contour.Dispose()
            If Not FormaterTexte Is Nothing Then FormaterTexte.Dispose()
            If Not BrosseDegrade Is Nothing Then BrosseDegrade.Dispose()
            If Not BrosseTexte Is Nothing Then BrosseTexte.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Builds the outline clockwise from the top-left corner. Each corner is either a Rayon by
    ''' Rayon arc or a straight line. GraphicsPath joins each new segment to the end of the previous
    ''' one, so the straight sides are drawn without being added. For a 100 by 30 client area and
    ''' Rayon 15, the top-right arc box starts at X 84 and both bottom arc boxes at Y 14.
    ''' </summary>
    Private Function ObtenirRectangleArrondi() As GraphicsPath

        'Le contour n’est pas correct à droite et en bas lorsque l’on le dessine
        'La méthode de dessin DrawPath dessine une ligne de un pixel de plus par la droite et le bas.

        Dim Largeur = Me.ClientRectangle.X + Me.ClientRectangle.Width
        Dim Hauteur = Me.ClientRectangle.Y + Me.ClientRectangle.Height

        Dim Droite = Largeur - Me._Rayon
        Dim Bas = Hauteur - Me._Rayon
        Dim Gauche = Me.ClientRectangle.X + Me._Rayon
        Dim Haut = Me.ClientRectangle.Y + Me._Rayon

        Dim Diametre = Me._Rayon * 2
        Dim BordDroit = Largeur - Diametre
        Dim BordBas = Hauteur - Diametre

        Dim chemin As New GraphicsPath

        'Ajouter le rectangle arrondi au chemin
        If (EnumArrondi.HautGauche And Me._Arrondi) = EnumArrondi.HautGauche Then
            chemin.AddArc(Me.ClientRectangle.Left, Me.ClientRectangle.Top, Me._Rayon, Me._Rayon, 180, 90)
        Else
            ' Without a top-left arc, the top edge starts at the exact corner and runs to where
            ' the top-right arc would begin.
            chemin.AddLine(Me.ClientRectangle.Left, Me.ClientRectangle.Top, Me.ClientRectangle.Right - 1 - Me._Rayon, Me.ClientRectangle.Top)
        End If

        If (EnumArrondi.HautDroite And Me._Arrondi) = EnumArrondi.HautDroite Then
            chemin.AddArc(Me.ClientRectangle.Right - 1 - Me._Rayon, Me.ClientRectangle.Top, Me._Rayon, Me._Rayon, 270, 90)
        Else
            chemin.AddLine(Me.ClientRectangle.Right - 1, Me.ClientRectangle.Top, Me.ClientRectangle.Right - 1, Me.ClientRectangle.Bottom - 1 - Me._Rayon)
        End If

        If (EnumArrondi.BasDroite And Me._Arrondi) = EnumArrondi.BasDroite Then
            chemin.AddArc(Me.ClientRectangle.Right - 1 - Me._Rayon, Me.ClientRectangle.Bottom - 1 - Me._Rayon, Me._Rayon, Me._Rayon, 0, 90)
        Else
            chemin.AddLine(Me.ClientRectangle.Right - 1, Me.ClientRectangle.Bottom - 1, Me.ClientRectangle.Left + Me._Rayon, Me.ClientRectangle.Bottom - 1)
        End If

        If (EnumArrondi.BasGauche And Me._Arrondi) = EnumArrondi.BasGauche Then
            chemin.AddArc(Me.ClientRectangle.Left, Me.ClientRectangle.Bottom - 1 - Me._Rayon, Me._Rayon, Me._Rayon, 90, 90)
        Else
            chemin.AddLine(Me.ClientRectangle.Left, Me.ClientRectangle.Bottom - 1, Me.ClientRectangle.Left, Me.ClientRectangle.Top + Me._Rayon)
        End If

        'Fermer le chemin
        chemin.CloseFigure()

        Return chemin

    End Function

    ''' <summary>
    ''' Returns, through the ByRef arguments, where to draw the image and the text. When there is an
    ''' image, the text always starts to the right of it.
    ''' </summary>
    Private Sub ObtenirRectangleImageTexte(ByRef RectangleImage As Rectangle, ByRef RectangleTexte As Rectangle)

        If Not Me.Image Is Nothing Then

            'Si les dimensions de l’image sont plus petites que celle de la zone de rendu, ne pas mettre à l’échelle l’image.
            'Garder l’image au centre et utiliser la taille d’origine pour dessiner.

            Dim Largeur = Me.ClientRectangle.Width - Me._Rayon
            Dim Hauteur = Me.ClientRectangle.Height - 8

            'Si l’image ne peut tenir dans la surface du bouton, la redimensionner
            If Largeur > Me.Image.Width AndAlso Hauteur > Me.Image.Height Then

                ' Take a 100 by 30 client area, Rayon 15 and a 16 by 16 image. Largeur is 85 and
                ' Hauteur 22, so the image is drawn at its natural size at (7, 4). The Y offset
                ' depends only on the client height, not on the image height.
                RectangleImage = New Rectangle(
                Me.ClientRectangle.X + (Me._Rayon \ 2),
                (Me.ClientRectangle.Height - Hauteur) \ 2,
                Me.Image.Width,
                Me.Image.Height)

            ElseIf Largeur > Hauteur Then

                ' An image that does not fit in a button wider than tall is scaled into a Hauteur
                ' by Hauteur square. In the button above, a 48 by 48 image becomes 22 by 22.
                RectangleImage = New Rectangle(Me.ClientRectangle.X + (Me._Rayon \ 2), MARGE_IMAGE, Hauteur, Hauteur)

            Else

                ' In a button taller than wide, the square takes Largeur as its side and is
                ' centred vertically.
                RectangleImage = New Rectangle(
                                      Me.ClientRectangle.X + (Me._Rayon \ 2),
                                      (Me.ClientRectangle.Height - Largeur) \ 2,
                                      Largeur,
                                      Largeur)

            End If

            'Redimmensionner le rectangle du texte
            RectangleTexte = Rectangle.FromLTRB(
                            RectangleImage.Right + MARGE_IMAGE,
                                Me.ClientRectangle.Top,
                    Me.ClientRectangle.Right - (Me._Rayon \ 2),
                    Me.ClientRectangle.Height)

        Else

            ' With no image, the text uses the full width minus half of Rayon on each side.
            RectangleImage = Rectangle.Empty
            RectangleTexte = Rectangle.FromLTRB(
                             Me.ClientRectangle.X + (Me._Rayon \ 2),
                             Me.ClientRectangle.Top,
                             Me.ClientRectangle.Right - (Me._Rayon \ 2),
                             Me.ClientRectangle.Height)

        End If

        'Décaler le texte vers le bas de deux pixels
        RectangleTexte.Offset(0, 2)

    End Sub

#End Region

#Region " Déclaration des événements surchargés "

    ''' <summary>
    ''' The base handler runs first. The flag only takes effect at the next paint, as nothing here
    ''' calls Invalidate.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        _CaptureSouris = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        _CaptureSouris = False
    End Sub

#End Region

#Region " Déclaration des énumérateurs "

    ''' <summary>
    ''' Corners combine with Or, and Tous is all four bits (1 + 2 + 4 + 8).
    ''' </summary>
    <Flags()> _
    Public Enum EnumArrondi
        Aucun = 0
        HautGauche = 1
        HautDroite = 2
        BasGauche = 4
        BasDroite = 8
        Tous = 15
    End Enum

#End Region

End Class
End Namespace
