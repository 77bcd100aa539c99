Namespace Controles
    Public Class MonthCalendar
        Inherits System.Windows.Forms.MonthCalendar

        ' ****************************************************************************
        ' Propriétés publiques
        ' ****************************************************************************

        Public Shadows Property DoubleBuffered() As Boolean
            Get
                ' Control.DoubleBuffered is protected, so this Shadows property makes it public;
                ' Get and Set only forward to the base value and keep no state of their own.
                Return MyBase.DoubleBuffered
            End Get
            Set(ByVal value As Boolean)
                ' Any Boolean is accepted and passed straight to the base, which owns the stored
                ' value.
                MyBase.DoubleBuffered = value
            End Set
        End Property

        ' ****************************************************************************
        ' Constructeur
        ' ****************************************************************************

        Public Sub New()
            ' Each instance starts with double buffering off, and callers can switch it on through
            ' the public property.
            MyBase.DoubleBuffered = False
        End Sub

        ' ****************************************************************************
        ' Méthodes protégées
        ' ****************************************************************************

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Dropping the message before the native calendar sees it keeps the wheel from
            ' changing the displayed month.
            If m.Msg = &H20A Then   ' WM_MOUSEWHEEL
                ' Leaving before the base call means neither the native calendar nor the base
                ' class handlers receive the wheel message.
                Exit Sub
            End If

            ' Every other message goes on to the normal calendar processing unchanged.
            MyBase.WndProc(m)
        End Sub

    End Class
End Namespace
