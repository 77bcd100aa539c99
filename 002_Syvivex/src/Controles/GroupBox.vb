' Draws a group header on a Panel instead of a framed box: an optional icon at the top left, the
' title to its right, and a grey rule from the title's end to the right edge at half the header
' height. When the control is disabled, it draws a grey copy of the icon made once in the Image
' setter. Changes to the image, text or font set _CalculerPadding. The next paint then derives
' Padding from the header, so child controls sit below and beside it.
Imports System.ComponentModel
Imports Syvivex.Fonctions.Image
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Forms

Namespace Controles
    Public Class GroupBox
        Inherits Panel

#Region "Propriétés"

        Overloads Property DoubleBuffered As Boolean
            Get
                Return MyBase.DoubleBuffered
            End Get
            Set(value As Boolean)
                MyBase.DoubleBuffered = value
            End Set
        End Property

        ''' <summary>
        ''' MARGES is taken off the title's left edge for the left padding, and ESPACEMENT_TITRE
        ''' scales the text height into the top padding.
        ''' </summary>
        Private Const MARGES As Integer = 3
        Private Const ESPACEMENT_TITRE As Single = 1.5F

        Private _Image As Image = Nothing
        Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value

                ' The grey copy is made once here rather than on each paint; OnPaint shows it
                ' whenever Enabled is False.
                If _Image IsNot Nothing Then
                    _ImageGris = ConvertirNiveauGris(_Image)
                Else
                    _ImageGris = Nothing
                End If

                _CalculerPadding = True
                Me.Invalidate()
            End Set
        End Property

        Private _ImageGris As Image = Nothing

        Private _Text As String = "GroupBox"
        <Browsable(True)>
        Overrides Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
                _CalculerPadding = True
                Me.Invalidate()
            End Set
        End Property

        Private _TextColor As Color = Color.Black
        Property TextColor As Color
            Get
                Return _TextColor
            End Get
            Set(value As Color)
                _TextColor = value
            End Set
        End Property

        ''' <summary>
        ''' Captures the control font at construction; later changes to Font do not reach it.
        ''' </summary>
        Private _TextFont As Font = Me.Font
        Property TextFont As Font
            Get
                Return _TextFont
            End Get
            Set(value As Font)
                _TextFont = value
                _CalculerPadding = True
                Me.Invalidate()
            End Set
        End Property

        Private _UtiliserGdi As Boolean = True
        Property UtiliserGDI As Boolean
            Get
                Return _UtiliserGdi
            End Get
            Set(value As Boolean)
                _UtiliserGdi = value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Set by every change that alters the header's size and cleared by the paint that applies
        ''' the new Padding.
        ''' </summary>
        Private _CalculerPadding As Boolean = True

#End Region

#Region "Constructeur"

        Public Sub New()
            MyBase.DoubleBuffered = False
        End Sub

#End Region

#Region "Redefinitions"

        ''' <summary>
        ''' Each layout pass also repaints, so the header and its rule follow size changes.
        ''' </summary>
        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)

            Me.Invalidate() ' Repositionnement du texte de la contrainte Top
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim RectangleBordureTexte As Rectangle
            Dim TailleTexte As SizeF

            Dim FormatTexte As StringFormat = Nothing
            Dim FlagsTexte As TextFormatFlags
            Dim BrosseTexte As SolidBrush = Nothing

            Try
                ' Nothing is painted when the control is one pixel wide or high, or smaller.
                If Me.Width > 1 AndAlso Me.Height > 1 Then
                    e.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

                    If _UtiliserGdi Then
                        TailleTexte = TextRenderer.MeasureText(_Text, _TextFont)
                    Else
                        TailleTexte = e.Graphics.MeasureString(_Text, _TextFont)
                    End If

                    Dim ImageLargeur As Integer = 0
                    Dim ImageHauteur As Integer

                    Dim ImageAffichee As Image
                    If Me.Enabled Then
                        ImageAffichee = Me._Image
                    Else
                        ImageAffichee = _ImageGris
                    End If

                    If ImageAffichee IsNot Nothing Then
                        ' Icons up to 32 by 32 are drawn at their own size. Larger ones are scaled
                        ' so their longer side is 32, keeping the ratio: 64 by 48 becomes 32 by
                        ' 24, and 48 by 64 becomes 24 by 32.
                        If ImageAffichee.Width <= 32 AndAlso ImageAffichee.Height <= 32 Then
                            ' Affichage image 1:1
                            e.Graphics.DrawImage(ImageAffichee, 0, 0, ImageAffichee.Width, ImageAffichee.Height)
                            ImageLargeur = ImageAffichee.Width
                            ImageHauteur = ImageAffichee.Height

                        Else
                            If ImageAffichee.Width > ImageAffichee.Height Then
                                ImageLargeur = 32
                                ImageHauteur = CInt(ImageAffichee.Height / ImageAffichee.Width * 32)
                            Else
                                ImageHauteur = 32
                                ImageLargeur = CInt(ImageAffichee.Width / ImageAffichee.Height * 32)
                            End If

                            e.Graphics.DrawImage(ImageAffichee, 0, 0, ImageLargeur, ImageHauteur)
                        End If
                    End If

                    ' The header height comes from the text alone, capped at 32, and replaces the
                    ' icon height found above; the title box starts right after the icon.
                    If TailleTexte.Height <= 32 Then
                        ImageHauteur = CInt(TailleTexte.Height)
                    Else
                        ImageHauteur = 32
                    End If

                    RectangleBordureTexte = New Rectangle(ImageLargeur, 0, CInt(Math.Ceiling(TailleTexte.Width)), ImageHauteur)

                    If _CalculerPadding Then
                        ' The flag is cleared before Padding is assigned, because the layout a new
                        ' Padding triggers invalidates again through OnLayout. Left padding is the
                        ' title start minus MARGES but at least 13, and top padding is 1.5 times
                        ' the text height. With no icon and text 15 high this gives 13 and
                        ' CInt(22.5), which rounds to even as 22; a 24-wide icon gives a left of
                        ' 21.
                        _CalculerPadding = False
                        ' Padding = Marge texte + Padding image
                        Me.Padding = New Padding(Math.Max(RectangleBordureTexte.Left - MARGES, 13), CInt(TailleTexte.Height * ESPACEMENT_TITRE), 13, 0)
                    End If

                    If _UtiliserGdi Then
                        FlagsTexte = TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine
                        TextRenderer.DrawText(e.Graphics, _Text, _TextFont, RectangleBordureTexte, _TextColor, FlagsTexte)
                    Else
                        FormatTexte = New StringFormat()
                        FormatTexte.Alignment = StringAlignment.Near
                        FormatTexte.LineAlignment = StringAlignment.Near
                        FormatTexte.Trimming = StringTrimming.EllipsisCharacter
                        FormatTexte.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit

                        BrosseTexte = New SolidBrush(_TextColor)

                        e.Graphics.DrawString(_Text, _TextFont, BrosseTexte, RectangleBordureTexte, FormatTexte)
                    End If

                    ' The rule ends at the right of the clip rectangle, so a partial repaint draws
                    ' only the part inside it.
                    e.Graphics.DrawLine(Pens.DarkGray, RectangleBordureTexte.Right, ImageHauteur \ 2, e.ClipRectangle.Right, ImageHauteur \ 2)
                End If

            Catch
            Finally
                ' Errors while painting are swallowed; these releases and the base OnPaint still
                ' run.
                If FormatTexte IsNot Nothing Then
                    FormatTexte.Dispose()
                End If

                If BrosseTexte IsNot Nothing Then
                    BrosseTexte.Dispose()
                End If
            End Try

            MyBase.OnPaint(e)
        End Sub

#End Region

    End Class
End Namespace
