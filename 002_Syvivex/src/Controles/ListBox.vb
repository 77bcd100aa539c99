Imports System.Drawing

Namespace Controles
    ''' <summary>
    ''' List box whose items are ImageItem objects, each drawn with an optional ImageList image
    ''' after an indent. OnDrawItem runs only when DrawMode is an owner-draw mode, which the
    ''' constructor does not set.
    ''' </summary>
    Public Class ListBox
        Inherits System.Windows.Forms.ListBox

        Private _ImageList As ImageList
        Private _UtiliserGdi As Boolean

        ' ****************************************************************************
        ' Propriétés publiques
        ' ****************************************************************************

        Public Property ImageList() As ImageList
            Get
                Return _ImageList
            End Get
            Set(ByVal value As ImageList)
                _ImageList = value
            End Set
        End Property

        Public Shadows Property DoubleBuffered() As Boolean
            Get
                Return MyBase.DoubleBuffered
            End Get
            Set(ByVal value As Boolean)
                MyBase.DoubleBuffered = value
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
            ' With 16-pixel images, the vertical offset in OnDrawItem is 0.
            ItemHeight = 16
            _ImageList = Nothing
            _UtiliserGdi = True
        End Sub

        ' ****************************************************************************
        ' Méthodes protégées
        ' ****************************************************************************

        Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
            Dim Rectangle As Rectangle
            Dim ImageItem As ImageItem
            Dim CouleurText As SolidBrush = Nothing
            Dim LargeurImage As Integer
            Dim StringFormatText As StringFormat = Nothing

            Try
                e.DrawBackground()
                ' Background and focus rectangle are drawn first, so the image and text land on
                ' top.
                e.DrawFocusRectangle()

                Try
                    If e.Index <> -1 Then
                        ' An item that is not an ImageItem throws here, and the inner Catch leaves
                        ' that row with only its background and focus rectangle.
                        ImageItem = DirectCast(Items.Item(e.Index), ImageItem)
                        ' IndexImage -1, or no ImageList, draws no image, and the text starts
                        ' right at the indent.
                        If _ImageList IsNot Nothing AndAlso ImageItem.IndexImage <> -1 Then
                            _ImageList.Draw(e.Graphics, e.Bounds.Left + ImageItem.Retrait, CInt(e.Bounds.Top + (e.Bounds.Height - _ImageList.ImageSize.Height) / 2), ImageItem.IndexImage)
                            LargeurImage = _ImageList.ImageSize.Width
                        Else
                            LargeurImage = 0
                        End If
                        ' The text begins after the indent and the image; e.g. an indent of 10 and
                        ' a 16-pixel image start it 26 pixels from the left.
                        Rectangle = New Rectangle(e.Bounds.Left + LargeurImage + ImageItem.Retrait, e.Bounds.Top, e.Bounds.Width - LargeurImage - ImageItem.Retrait, e.Bounds.Height)

                        Dim Formats As TextFormatFlags
                        If _UtiliserGdi Then
                            ' Utiliser EndEllipsis dans les trois styles. Malheureusement, les spécifications par
                            ' défaut (en-têtes de colonnes) ne correspondent pas à Windows ME et 95, où EndEllipsis
                            ' semble ne pas fonctionner avec les en-têtes de colonnes, alors qu'avec les 2000 et XP, il
                            ' fonctionne mais avec l'apparence récente (centré et donc sans ligne).
                            Formats = TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter
                            TextRenderer.DrawText(e.Graphics, ImageItem.Valeur, e.Font, Rectangle, e.ForeColor, Formats)
                        Else
                            StringFormatText = New StringFormat
                            StringFormatText.Alignment = StringAlignment.Near
                            ' Centrer verticalement, le standard pour ListBox, ListView, etc. Ceci pallie aux
                            ' problèmes de Windows ME et 95, où l'alignement horizontals ne pouvait se faire que vers
                            ' le haut. Malheureusement, les anciennes spécifications des en-têtes de colonnes
                            ' risque de changer pour une vision centrée (au lieu de basé sur la ligne de 2000 et xp).
                            StringFormatText.LineAlignment = StringAlignment.Center
                            StringFormatText.Trimming = StringTrimming.EllipsisCharacter
                            StringFormatText.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit
                            CouleurText = New SolidBrush(e.ForeColor)
                            e.Graphics.DrawString(ImageItem.Valeur, e.Font, CouleurText, Rectangle, StringFormatText)
                        End If
                    End If
                Catch

                End Try
            Catch ex As Exception

            Finally
                If CouleurText IsNot Nothing Then
                    CouleurText.Dispose()
                End If
                If StringFormatText IsNot Nothing Then
                    StringFormatText.Dispose()
                End If
            End Try

            ' The base call raises DrawItem after this drawing, so a handler paints over it.
            MyBase.OnDrawItem(e)
        End Sub

    End Class
End Namespace
