Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Controles
    ''' <summary>
    ''' FlowLayoutPanel with an optional gradient background and a border drawn through window
    ''' styles.
    ''' </summary>
    Public Class FlowLayoutPanel
        Inherits Windows.Forms.FlowLayoutPanel

#Region "Propriétés"

        ''' <summary>
        ''' Overloads hides the base DoubleBuffered but passes reads and writes straight to it. The
        ''' constructor sets it to False, so painting goes directly to the screen unless a caller
        ''' turns it on.
        ''' </summary>
        Overloads Property DoubleBuffered As Boolean
            Get
                Return MyBase.DoubleBuffered
            End Get
            Set(value As Boolean)
                MyBase.DoubleBuffered = value
            End Set
        End Property

        ''' <summary>
        ''' Start colour of the gradient, used only while UtiliserDegrade is True. Each colour or
        ''' gradient setter calls Invalidate so the next paint uses the new value.
        ''' </summary>
        Private _Couleur1 As Color = Color.Gainsboro
        Property Couleur1 As Color
            Get
                Return _Couleur1
            End Get
            Set(value As Color)
                _Couleur1 = value
                Invalidate()
            End Set
        End Property

        Private _Couleur2 As Color = Color.Silver
        Property Couleur2 As Color
            Get
                Return _Couleur2
            End Get
            Set(value As Color)
                _Couleur2 = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' When False, OnPaintBackground only clears to BackColor, and Couleur1, Couleur2 and
        ''' Degrade are ignored.
        ''' </summary>
        Private _UtiliserDegrade As Boolean = False
        Property UtiliserDegrade As Boolean
            Get
                Return _UtiliserDegrade
            End Get
            Set(value As Boolean)
                _UtiliserDegrade = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Direction handed to the brush. With Vertical, Couleur1 is at the top edge and Couleur2
        ''' at the bottom.
        ''' </summary>
        Private _Degrade As LinearGradientMode = LinearGradientMode.Vertical
        Property Degrade As LinearGradientMode
            Get
                Return _Degrade
            End Get
            Set(value As LinearGradientMode)
                _Degrade = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Starts as None, the enum's default value, so CreateParams adds no border bits until the
        ''' property is set.
        ''' </summary>
        Private _BorderStyle As BorderStyle
        Property BorderStyle As BorderStyle
            Get
                Return _BorderStyle
            End Get
            Set(value As BorderStyle)
                _BorderStyle = value
                ' The border is a window style read from CreateParams only when the handle is
                ' created, so the handle must be rebuilt.
                RecreateHandle()
                Me.Invalidate()
            End Set
        End Property

        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                ' Starts from the base parameters, so the border bit is added on top of the styles
                ' the base class already sets.
                Dim cp As CreateParams = MyBase.CreateParams

                ' FixedSingle adds a style bit and Fixed3D adds an extended-style bit. None adds
                ' nothing.
                Select Case _BorderStyle
                    Case BorderStyle.FixedSingle
                        cp.Style = (cp.Style Or &H800000)

                    Case BorderStyle.Fixed3D
                        cp.ExStyle = (cp.ExStyle Or &H200)

                End Select

                Return cp
            End Get
        End Property

#End Region

#Region "Constructeur"

        Public Sub New()
            MyBase.DoubleBuffered = False
        End Sub

#End Region

#Region "Redefinitions"

        ''' <summary>
        ''' The base OnPaintBackground is never called, so this method alone decides how the
        ''' background is painted.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
            ' The gradient brush needs a non-empty rectangle. Collapsed panels, or panels without
            ' a gradient, are cleared to BackColor.
            If _UtiliserDegrade AndAlso Me.Width > 1 AndAlso Me.Height > 1 Then

                ' Built from the control's full size rather than the paint's clip rectangle. A
                ' 200x100 panel always gets a 200x100 gradient, so partial repaints match the rest
                ' of the surface.
                Dim Rectangle As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
                Dim Brosse As LinearGradientBrush = New Drawing2D.LinearGradientBrush(Rectangle, _Couleur1, _Couleur2, _Degrade)

                pevent.Graphics.FillRectangle(Brosse, Rectangle)

                ' A new brush is made on each paint and released here, so brushes don't pile up
                ' across repaints.
                Brosse.Dispose()

            Else
                pevent.Graphics.Clear(Me.BackColor)
            End If
        End Sub

#End Region

    End Class
End Namespace
