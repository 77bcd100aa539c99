' Paints a panel background either as a two-colour linear gradient or as a single colour. A
' transparent colour is handed to the base method instead, so the parent shows through. The border
' is drawn by the window itself from style bits added in CreateParams, which is why changing
' BorderStyle rebuilds the window handle.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace Controles
    Public Class Panel
        Inherits System.Windows.Forms.Panel

        Private _Couleur1 As Color
        Private _Couleur2 As Color
        Private _UtiliserDegrade As Boolean
        Private _Degrade As LinearGradientMode
        ''' <summary>
        ''' Kept apart from the base BorderStyle, which is shadowed, so the border comes only from
        ''' CreateParams; it starts at None (enum zero), which adds no bits.
        ''' </summary>
        Private _BorderStyle As BorderStyle

        ' ****************************************************************************
        ' Propriétés publiques
        ' ****************************************************************************

        Public Shadows Property DoubleBuffered() As Boolean
            Get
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

        Public Property UtiliserDegrade() As Boolean
            Get
                Return _UtiliserDegrade
            End Get
            Set(ByVal value As Boolean)
                _UtiliserDegrade = value
                Invalidate()
            End Set
        End Property

        Public Property Degrade() As LinearGradientMode
            Get
                Return _Degrade
            End Get
            Set(ByVal value As LinearGradientMode)
                _Degrade = value
                Invalidate()
            End Set
        End Property

        Public Shadows Property BorderStyle() As BorderStyle
            Get
                Return _BorderStyle
            End Get
            Set(ByVal value As BorderStyle)
                _BorderStyle = value
                ' CreateParams is read only when the window handle is created, so the handle is
                ' rebuilt for a new border to appear.
                RecreateHandle()
                Invalidate()
            End Set
        End Property

        Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams

                ' FixedSingle adds a bit to Style and Fixed3D adds one to ExStyle; None leaves the
                ' base parameters unchanged.
                Select Case _BorderStyle
                    Case Windows.Forms.BorderStyle.FixedSingle
                        cp.Style = cp.Style Or &H800000
                    Case Windows.Forms.BorderStyle.Fixed3D
                        cp.ExStyle = cp.ExStyle Or &H200
                End Select

                Return cp
            End Get
        End Property

        ' ****************************************************************************
        ' Constructeur
        ' ****************************************************************************

        Public Sub New()
            ' By default no gradient is shown; the gradient colours and direction are preset for
            ' when UtiliserDegrade is turned on.
            MyBase.DoubleBuffered = False
            _Couleur1 = Color.Gainsboro
            _Couleur2 = Color.Silver
            _UtiliserDegrade = False
            _Degrade = LinearGradientMode.Vertical
        End Sub

        ' ****************************************************************************
        ' Méthodes protégées
        ' ****************************************************************************

        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            ' A size above 1 in both directions keeps the gradient brush away from an empty
            ' rectangle; smaller panels fall through to the branches below.
            If _UtiliserDegrade AndAlso Width > 1 AndAlso Height > 1 Then
                Dim RectanglePanel As Rectangle
                Dim BroseDégradé As LinearGradientBrush

                ' The gradient spans the full control size rather than the clip rectangle, so
                ' partial repaints draw their strip of the same gradient.
                RectanglePanel = New Rectangle(0, 0, Width, Height)
                BroseDégradé = New LinearGradientBrush(RectanglePanel, _Couleur1, _Couleur2, _Degrade)
                pevent.Graphics.FillRectangle(BroseDégradé, RectanglePanel)
                ' The brush is built on every paint and disposed right after filling.
                BroseDégradé.Dispose()
            ElseIf BackColor.A < 255 Then
                ' A see-through colour (Transparent) cannot be cleared to: the base method paints
                ' the parent's background behind the panel.
                MyBase.OnPaintBackground(pevent)
            Else
                ' The base method is not called here, so BackgroundImage is not drawn.
                pevent.Graphics.Clear(BackColor)
            End If
        End Sub

    End Class
End Namespace
