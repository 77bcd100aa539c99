' Changes two mouse behaviours of the list view. When check boxes are shown, a press on an item's
' label toggles its check mark, and a double click is passed to the native control as a plain
' left-button press. This way two quick presses on a label toggle the item twice, once per press,
' with no separate double-click action.
Imports System.Windows.Forms

Namespace Controles
    Public Class ListView
        Inherits System.Windows.Forms.ListView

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

        ' ****************************************************************************
        ' Constructeur
        ' ****************************************************************************

        Public Sub New()
            ' Double buffering starts off; the shadowed property lets callers turn it on.
            MyBase.DoubleBuffered = False
        End Sub

        ' ****************************************************************************
        ' Méthodes protégées
        ' ****************************************************************************

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' The double click reaches the native list view and OnMouseDown as a second single
            ' click, so only the two single clicks act on the item.
            If m.Msg = &H203 Then   ' WM_LBUTTONDBLCLK
                m.Msg = &H201       ' WM_LBUTTONDOWN
            End If

            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' Acts before the base handler, so any MouseDown subscriber already sees the new Checked
        ''' state.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            If CheckBoxes Then
                Dim Élément As ListViewItem = GetItemAt(e.X, e.Y)
                ' Only the label portion counts, so a press on the check box itself is left to the
                ' native control and toggled once; GetItemAt returns Nothing over empty space.
                If Élément IsNot Nothing AndAlso Élément.GetBounds(ItemBoundsPortion.Label).Contains(e.Location) Then
                    Élément.Checked = Not Élément.Checked
                End If
            End If

            MyBase.OnMouseDown(e)
        End Sub

    End Class
End Namespace
