' Draws the whole label in OnPaint. An optional two-colour gradient fills the background, the
' image is anchored at the left with the text just after it, and the two are then shifted together
' according to TextAlign. Text is measured and drawn either with TextRenderer or with
' Graphics.MeasureString/DrawString, as UtiliserGDI selects, and the measured size shrinks the
' text rectangle before any alignment offset is applied. Each appearance setter invalidates the
' control so the next paint reads the new value, and AutoSize and ImageAlign are pinned or hidden
' because the paint code does its own layout.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Controles

    ''' <summary>
    ''' Inside the Controles namespace, an unqualified Label resolves to this class rather than to
    ''' the Windows Forms Label it inherits from.
    ''' </summary>
    Public Class Label
        Inherits System.Windows.Forms.Label

        ''' <summary>
        ''' Start colour of the background gradient; read only when _AppliquerDegrade is True.
        ''' </summary>
        Private _Couleur1 As Color
        ''' <summary>
        ''' End colour of the gradient, reached at the far side given by _Degrade.
        ''' </summary>
        Private _Couleur2 As Color
        ''' <summary>
        ''' When False no background is painted by OnPaint at all, so the base background shows
        ''' through.
        ''' </summary>
        Private _AppliquerDegrade As Boolean
        ''' <summary>
        ''' Direction handed to LinearGradientBrush, applied across the whole client rectangle.
        ''' </summary>
        Private _Degrade As LinearGradientMode
        ''' <summary>
        ''' True selects TextRenderer (GDI) for both measuring and drawing, False selects Graphics
        ''' (GDI+); measuring and drawing always use the same engine, because the measured size
        ''' drives the layout.
        ''' </summary>
        Private _UtiliserGdi As Boolean

        ''' <summary>
        ''' Pixel gap used by ObtenirRectangleImageTexte above the image and between the image and
        ''' the text.
        ''' </summary>
        Private Const MARGE_IMAGE As Integer = 3

        ' ****************************************************************************
        ' Propriétés publiques
        ' ****************************************************************************

        Public Shadows Property DoubleBuffered() As Boolean
            Get
                ' Makes the protected base flag public; the constructor starts it at False.
                Return MyBase.DoubleBuffered
            End Get
            Set(ByVal value As Boolean)
                MyBase.DoubleBuffered = value
            End Set
        End Property

        Public Property Couleur1() As Color
            Get
                Return _Couleur1
            End Get
            Set(ByVal value As Color)
                _Couleur1 = value
                ' Invalidate queues a repaint so the gradient is redrawn with the new colour; the
                ' other appearance setters follow the same pattern.
                Invalidate()
            End Set
        End Property

        Public Property Couleur2() As Color
            Get
                Return _Couleur2
            End Get
            Set(ByVal value As Color)
                _Couleur2 = value
                Invalidate()
            End Set
        End Property

        Public Property AppliquerDegrade() As Boolean
            Get
                Return _AppliquerDegrade
            End Get
            Set(ByVal value As Boolean)
                _AppliquerDegrade = value
                Invalidate()
            End Set
        End Property

        Public Property Degrade() As Drawing2D.LinearGradientMode
            Get
                Return _Degrade
            End Get
            Set(ByVal value As LinearGradientMode)
                _Degrade = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' OnPaint places the image from TextAlign and never reads ImageAlign, so the property is
        ''' hidden from the designer and from the code editor.
        ''' </summary>
        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shadows Property ImageAlign() As ContentAlignment
            Get
                Return MyBase.ImageAlign
            End Get
            Set(ByVal value As ContentAlignment)
                MyBase.ImageAlign = value
            End Set
        End Property

        Public Overrides Property TextAlign() As ContentAlignment
            Get
                Return MyBase.TextAlign
            End Get
            Set(ByVal value As ContentAlignment)
                MyBase.TextAlign = value
                ' The repaint is required because OnPaint recomputes the image and text positions
                ' from this value on every paint.
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Hidden because OnPaint lays out the text inside the fixed client area and never resizes
        ''' the control.
        ''' </summary>
        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property AutoSize() As Boolean
            Get
                Return MyBase.AutoSize
            End Get
            Set(ByVal value As Boolean)
                ' The assigned value is discarded: the base property always receives False.
                MyBase.AutoSize = False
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

        ' ****************************************************************************
        ' Constructeur
        ' ****************************************************************************

        Public Sub New()
            MyBase.DoubleBuffered = False
            ' Allows BackColor to be given a transparent colour; without this style, assigning one
            ' raises an error.
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            ' Goes through the overriding setter above, which forces False whatever is assigned.
            AutoSize = False
            _Couleur1 = Color.Gainsboro
            _Couleur2 = Color.Silver
            _AppliquerDegrade = False
            _Degrade = LinearGradientMode.Vertical
            ' GDI text rendering is the default.
            _UtiliserGdi = True
            ' Set last, through the overriding property, which also invalidates.
            TextAlign = ContentAlignment.TopLeft
        End Sub

        ' ****************************************************************************
        ' Méthodes protégées
        ' ****************************************************************************

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' These three objects are created only on the branches that need them and stay Nothing
            ' otherwise, so the Finally block disposes just what was built, even when an exception
            ' stops painting midway.
            Dim FondDegrade As LinearGradientBrush = Nothing
            Dim CouleurText As SolidBrush = Nothing
            Dim StringFormatText As StringFormat = Nothing

            ' MyBase.OnPaint is never called, so the base label does not draw its own text over
            ' this one; every pixel of content comes from this method.
            Try
                ' Peindre le fond
                If ClientRectangle.Width > 1 AndAlso ClientRectangle.Height > 1 Then
                    ' Nothing is drawn at all unless the client area is at least 2 by 2 pixels.
                    If _AppliquerDegrade Then
                        ' The gradient and the layout below span the client area, so a partial
                        ' repaint draws its strip as a full repaint would.
                        FondDegrade = New LinearGradientBrush(ClientRectangle, _Couleur1, _Couleur2, _Degrade)
                        e.Graphics.FillRectangle(FondDegrade, e.ClipRectangle)
                    End If

                    ' Déterminer les rectangles de l'image et du texte
                    Dim RectangleImage As Rectangle
                    Dim RectangleTexte As Rectangle
                    ' The image is anchored at the origin at its natural size and the text takes
                    ' the remaining width. Example: a 200-pixel-wide label with a 16 x 16 image
                    ' gives an image rectangle (0, 0, 16, 16) and a text rectangle starting at X
                    ' 16 and 184 pixels wide.
                    If Image IsNot Nothing Then
                        RectangleImage = New Rectangle(0, 0, Image.Width, Image.Height)
                        RectangleTexte = New Rectangle(Image.Width, 0, ClientRectangle.Width - Image.Width, ClientRectangle.Height)
                    Else
                        ' Without an image the image rectangle has zero size. It therefore adds
                        ' nothing to the horizontal offsets, and its zero height makes the
                        ' image-based vertical offsets negative, so they are skipped.
                        RectangleImage = Rectangle.Empty
                        RectangleTexte = ClientRectangle
                    End If

                    ' Déterminer quelle méthode va être utilisée pour l'affichage du texte
                    Dim Formats As TextFormatFlags
                    Dim Taille As SizeF
                    ' EndEllipsis is passed both here and later to DrawText, so the measured width
                    ' matches what is actually drawn.
                    If _UtiliserGdi Then
                        Formats = TextFormatFlags.EndEllipsis
                        Taille = TextRenderer.MeasureText(MyBase.Text, Font, RectangleTexte.Size, Formats)
                    Else
                        ' The StringFormat exists only on this path; the alignment branches below
                        ' touch it only when _UtiliserGdi is False, so it is never used while
                        ' Nothing.
                        StringFormatText = New StringFormat
                        StringFormatText.Trimming = StringTrimming.Character
                        Taille = e.Graphics.MeasureString(MyBase.Text, Font, RectangleTexte.Size, StringFormatText)
                    End If

                    ' The text rectangle is shrunk to the measured size plus one pixel, never
                    ' enlarged, so the offsets below move a tight block. Example: a measure of
                    ' 80.4 x 15.2 inside 184 x 30 gives CInt(81.4) = 81 wide and CInt(16.2) = 16
                    ' high.
                    If RectangleTexte.Width > Taille.Width Then
                        RectangleTexte.Width = CInt(Taille.Width + 1)
                    End If

                    If RectangleTexte.Height > Taille.Height Then
                        RectangleTexte.Height = CInt(Taille.Height + 1)
                    End If

                    ' Every offset is applied only when it is positive, so content larger than the
                    ' client area stays at the left or top edge instead of being pushed out of
                    ' view.
                    Dim Décalage As Integer

                    ' Déterminer l'alignement du texte
                    Select Case TextAlign
                        ' Horizontal alignment shifts the image and the text together by the free
                        ' width, which is halved for centring. Example: with a client width of
                        ' 200, an image of 16 and text of 81, centring gives (200 - 16 - 81) \ 2 =
                        ' 51, which puts the image at X 51 and the text at X 67; right alignment
                        ' shifts by 103.
                        Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                            ' Déterminer l'alignement horizontal
                            If TextAlign = ContentAlignment.TopCenter Then
                                Décalage = (ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width) \ 2
                                If Décalage > 0 Then
                                    RectangleImage.X += Décalage
                                    RectangleTexte.X += Décalage
                                End If
                                If _UtiliserGdi Then
                                    ' TextFormatFlags.Default is zero, so the extra Or Default
                                    ' changes nothing; only HorizontalCenter acts, and only within
                                    ' the tight rectangle.
                                    Formats = Formats Or TextFormatFlags.Default Or TextFormatFlags.HorizontalCenter
                                Else
                                    StringFormatText.Alignment = StringAlignment.Center
                                    StringFormatText.LineAlignment = StringAlignment.Near
                                End If
                            ElseIf TextAlign = ContentAlignment.TopRight Then
                                Décalage = ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width
                                If Décalage > 0 Then
                                    RectangleImage.X += Décalage
                                    RectangleTexte.X += Décalage
                                End If
                                If _UtiliserGdi Then
                                    Formats = Formats Or TextFormatFlags.Default Or TextFormatFlags.Right
                                Else
                                    StringFormatText.Alignment = StringAlignment.Far
                                    StringFormatText.LineAlignment = StringAlignment.Near
                                End If
                            Else
                                If _UtiliserGdi Then
                                    ' Both operands are Default (zero), so top-left adds no flag
                                    ' beyond EndEllipsis.
                                    Formats = Formats Or TextFormatFlags.Default Or TextFormatFlags.Default
                                Else
                                    StringFormatText.Alignment = StringAlignment.Near
                                    StringFormatText.LineAlignment = StringAlignment.Near
                                End If
                            End If
                            ' Déterminer l'alignement vertical
                            Décalage = (RectangleImage.Height - RectangleTexte.Height) \ 2
                            ' In the top row the text is centred vertically on the image. Example:
                            ' a 32-pixel image and 16-pixel text give (32 - 16) \ 2 = 8, so the
                            ' text starts at Y 8; without an image the offset is negative and the
                            ' text stays at Y 0.
                            If Décalage > 0 Then
                                RectangleTexte.Y += Décalage
                            End If
                        ' In the middle row the image and the text are each centred on the full
                        ' client height, not on each other.
                        Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                            ' Déterminer l'alignement horizontal
                            If TextAlign = ContentAlignment.MiddleCenter Then
                                Décalage = (ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width) \ 2
                                If Décalage > 0 Then
                                    RectangleImage.X += Décalage
                                    RectangleTexte.X += Décalage
                                End If
                                If _UtiliserGdi Then
                                    ' Because the text rectangle usually already has the measured
                                    ' height, VerticalCenter moves the text little; the rectangle
                                    ' offsets below do most of the centring.
                                    Formats = Formats Or TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter
                                Else
                                    StringFormatText.Alignment = StringAlignment.Center
                                    StringFormatText.LineAlignment = StringAlignment.Center
                                End If
                            ElseIf TextAlign = ContentAlignment.MiddleRight Then
                                Décalage = ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width
                                If Décalage > 0 Then
                                    RectangleImage.X += Décalage
                                    RectangleTexte.X += Décalage
                                End If
                                If _UtiliserGdi Then
                                    Formats = Formats Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Right
                                Else
                                    StringFormatText.Alignment = StringAlignment.Far
                                    StringFormatText.LineAlignment = StringAlignment.Center
                                End If
                            Else
                                If _UtiliserGdi Then
                                    Formats = Formats Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Default
                                Else
                                    StringFormatText.Alignment = StringAlignment.Near
                                    StringFormatText.LineAlignment = StringAlignment.Center
                                End If
                            End If
                            ' Déterminer l'alignement vertical
                            Décalage = (ClientRectangle.Height - RectangleImage.Height) \ 2
                            ' Example: a client height of 40, an image of 32 and text of 16 give
                            ' an image Y of (40 - 32) \ 2 = 4 and a text Y of (40 - 16) \ 2 = 12.
                            If Décalage > 0 Then
                                RectangleImage.Y += Décalage
                            End If
                            Décalage = (ClientRectangle.Height - RectangleTexte.Height) \ 2
                            If Décalage > 0 Then
                                RectangleTexte.Y += Décalage
                            End If
                        ' In the bottom row both are first pushed to the bottom edge, and then the
                        ' text is raised so that it sits centred on the image.
                        Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                            ' Déterminer l'alignement horizontal
                            If TextAlign = ContentAlignment.BottomCenter Then
                                Décalage = (ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width) \ 2
                                If Décalage > 0 Then
                                    RectangleImage.X += Décalage
                                    RectangleTexte.X += Décalage
                                End If
                                If _UtiliserGdi Then
                                    Formats = Formats Or TextFormatFlags.Bottom Or TextFormatFlags.HorizontalCenter
                                Else
                                    StringFormatText.Alignment = StringAlignment.Center
                                    StringFormatText.LineAlignment = StringAlignment.Far
                                End If
                            ElseIf TextAlign = ContentAlignment.BottomRight Then
                                Décalage = ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width
                                If Décalage > 0 Then
                                    RectangleImage.X += Décalage
                                    RectangleTexte.X += Décalage
                                End If
                                If _UtiliserGdi Then
                                    Formats = Formats Or TextFormatFlags.Bottom Or TextFormatFlags.Right
                                Else
                                    StringFormatText.Alignment = StringAlignment.Far
                                    StringFormatText.LineAlignment = StringAlignment.Far
                                End If
                            Else
                                If _UtiliserGdi Then
                                    Formats = Formats Or TextFormatFlags.Bottom Or TextFormatFlags.Default
                                Else
                                    StringFormatText.Alignment = StringAlignment.Near
                                    StringFormatText.LineAlignment = StringAlignment.Far
                                End If
                            End If
                            ' Déterminer l'alignement vertical
                            Décalage = ClientRectangle.Height - RectangleImage.Height
                            If Décalage > 0 Then
                                RectangleImage.Y += Décalage
                            End If
                            Décalage = ClientRectangle.Height - RectangleTexte.Height
                            If Décalage > 0 Then
                                RectangleTexte.Y += Décalage
                            End If
                            Décalage = (RectangleImage.Height - RectangleTexte.Height) \ 2
                            If Décalage > 0 Then
                                ' Example: a client height of 40, an image of 32 and text of 16
                                ' give an image Y of 8 and a text Y of 24; raising the text by (32
                                ' - 16) \ 2 = 8 puts it at Y 16, and its centre (24) then matches
                                ' the image centre.
                                RectangleTexte.Y -= Décalage
                            End If
                    End Select

                    ' Peindre l'image
                    If Image IsNot Nothing AndAlso RectangleImage <> Rectangle.Empty Then
                        ' The target rectangle always has the image's own pixel size, so the image
                        ' is only moved, not scaled.
                        e.Graphics.DrawImage(Image, RectangleImage)
                    End If

                    ' Peindre le texte
                    If MyBase.Text <> "" Then
                        If _UtiliserGdi Then
                            ' Formats holds EndEllipsis plus the alignment flags chosen above, so
                            ' text wider than its rectangle ends with an ellipsis.
                            TextRenderer.DrawText(e.Graphics, MyBase.Text, Font, RectangleTexte, ForeColor, Formats)
                        Else
                            CouleurText = New SolidBrush(ForeColor)
                            ' The rectangle already carries the computed position, and
                            ' StringFormatText adds character trimming and the alignment chosen
                            ' for the current TextAlign.
                            e.Graphics.DrawString(MyBase.Text, Font, CouleurText, RectangleTexte, StringFormatText)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An error raised while painting goes to TraceApp.Ecrire and is not rethrown, so
                ' the control may stay partly drawn instead of the exception leaving OnPaint.
                TraceApp.Ecrire(ex)
            Finally
                If FondDegrade IsNot Nothing Then
                    FondDegrade.Dispose()
                End If
                If CouleurText IsNot Nothing Then
                    CouleurText.Dispose()
                End If
                If StringFormatText IsNot Nothing Then
                    StringFormatText.Dispose()
                End If
            End Try
        End Sub

        ' ****************************************************************************
        ' Méthodes privées
        ' ****************************************************************************

        Private Sub ObtenirRectangleImageTexte(ByRef RectangleImage As Rectangle, ByRef RectangleTexte As Rectangle)
            ' Builds a layout in which the image is fitted into the client height minus a
            ' MARGE_IMAGE margin above and below, returned through the two ByRef rectangles. If
            ' the image fits, it keeps its size; otherwise it becomes a square, with side Mesure
            ' when the control is wider than Mesure and side Largeur otherwise.
            If Image IsNot Nothing Then
                Dim Largeur As Integer = ClientRectangle.Width
                ' This is the height left for the image; for example, a 20-pixel-high control
                ' leaves 14.
                Dim Mesure As Integer = ClientRectangle.Height - MARGE_IMAGE * 2

                If Largeur > Image.Width AndAlso Mesure > Image.Height Then
                    ' (ClientRectangle.Height - Mesure) \ 2 always reduces to 6 \ 2 = MARGE_IMAGE,
                    ' so the image sits 3 pixels from the top.
                    RectangleImage = New Rectangle(ClientRectangle.X, (ClientRectangle.Height - Mesure) \ 2, Image.Width, Image.Height)
                ElseIf Largeur > Mesure Then
                    ' Example: a 100 x 20 control with a 32 x 32 image gives Mesure 14; the image
                    ' does not fit and 100 > 14, so it becomes a 14 x 14 square at (0, 3).
                    RectangleImage = New Rectangle(ClientRectangle.X, MARGE_IMAGE, Mesure, Mesure)
                Else
                    RectangleImage = New Rectangle(ClientRectangle.X, (ClientRectangle.Height - Largeur) \ 2, Largeur, Largeur)
                End If
                ' The text starts MARGE_IMAGE pixels right of the image and runs to the right
                ' edge; with the square above it spans X 17 to 100.
                RectangleTexte = Rectangle.FromLTRB(RectangleImage.Right + MARGE_IMAGE, ClientRectangle.Top, ClientRectangle.Right, ClientRectangle.Height)
            Else
                RectangleImage = Rectangle.Empty
                RectangleTexte = Rectangle.FromLTRB(ClientRectangle.X, ClientRectangle.Top, ClientRectangle.Right, ClientRectangle.Height)
            End If

            ' Both branches move the text rectangle 2 pixels down while keeping its height.
            RectangleTexte.Offset(0, 2)
        End Sub

    End Class

End Namespace
