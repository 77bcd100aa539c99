' Shows a colour as a six-digit RRGGBB hex text box next to a painted swatch, all inside one
' bordered panel. Typing, pasting or setting Color changes the text; txtCouleur_TextChanged parses
' the text, right-padded with zeros, into _Couleur, repaints the swatch and raises ColorChanged.
' OnLayout places the swatch area and the hosted text box, OnPaint draws the swatch, and the key
' handlers limit typing to hex digits while keeping the usual Ctrl shortcuts.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Controles
Public Class ColorTextBox
    Inherits Panel

    Private WithEvents _txtCouleur As TextBox
    Private _RectCouleur As Rectangle
    Private _Couleur As Color
    Private _BorderStyle As BorderStyle
    Private Const LARGEUR_COULEUR As Int32 = 28
    Private Const MARGES As Int32 = 4

    Public Event ColorChanged(sender As Object, e As EventArgs)

    Public Property BorderStyle As BorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            _BorderStyle = value

            ' The border is a window style read in CreateParams, so the handle must be recreated
            ' for a change to show.
            RecreateHandle()
            Invalidate()
        End Set
    End Property

    Public Property Color As Color
        Get
            Return _Couleur
        End Get
        Set(ByVal value As Color)
            ' Color 255, 128, 0 is written as FF8000. Writing Text also runs
            ' txtCouleur_TextChanged, which parses the text back and raises ColorChanged, so it is
            ' raised here only when the text stays the same.
            If _Couleur <> value Then
                _Couleur = value
                Dim Texte As String = _txtCouleur.Text
                _txtCouleur.Text = _Couleur.R.ToString("X2") & _Couleur.G.ToString("X2") & _Couleur.B.ToString("X2")
                Invalidate()
                If _txtCouleur.Text = Texte Then RaiseEvent ColorChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return _txtCouleur.Text
        End Get
        Set(ByVal value As String)
            ' The value is discarded; the shown text only changes through Color or the hosted text
            ' box.
            MyBase.Text = ""
        End Set
    End Property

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

    Public Sub New()
        ' Setting ClientSize here already runs OnLayout before _txtCouleur exists, hence the null
        ' check there.
        ClientSize = New Size(100, 21)
        _BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

        _txtCouleur = New TextBox()
        _txtCouleur.BorderStyle = System.Windows.Forms.BorderStyle.None
        _txtCouleur.MaxLength = 6
        Controls.Add(_txtCouleur)

        _Couleur = Color.Black
        ' The empty text becomes 000000, which goes through txtCouleur_TextChanged and leaves
        ' _Couleur black.
        _txtCouleur.Text = _txtCouleur.Text.PadRight(6, "0"c)
    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        ' With the default 100 x 21 client area the swatch is (4, 4, 28, 13) and the text box
        ' starts at x = 36 with width 64, centred vertically.
        _RectCouleur = New Rectangle(MARGES, MARGES, LARGEUR_COULEUR, ClientSize.Height - (2 * MARGES))

        If _txtCouleur IsNot Nothing Then
            _txtCouleur.Size = New Size(ClientSize.Width - (_RectCouleur.Right + MARGES), ClientSize.Height)
            _txtCouleur.Location = New Point(_RectCouleur.Right + MARGES, (ClientSize.Height - _txtCouleur.Height) \ 2)
        End If

        MyBase.OnLayout(levent)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Clearing with the text box's back colour makes the panel look like one field.
        e.Graphics.Clear(_txtCouleur.BackColor)

        Dim sb As New SolidBrush(_Couleur)
        e.Graphics.FillRectangle(sb, _RectCouleur)
        e.Graphics.DrawRectangle(Pens.Black, _RectCouleur)
        sb.Dispose()

        MyBase.OnPaint(e)
    End Sub

    Private Sub _txtCouleur_KeyDown(sender As Object, e As KeyEventArgs) Handles _txtCouleur.KeyDown
        If e.Control Then
            If e.KeyCode = Keys.A Then
                _txtCouleur.SelectionStart = 0
                ' Text is overridden to return the hosted box's text, so this selects all of it.
                _txtCouleur.SelectionLength = Text.Length
            ElseIf e.KeyCode = Keys.C Then
                _txtCouleur.Copy()
            ElseIf e.KeyCode = Keys.X Then
                _txtCouleur.Cut()
            ElseIf e.KeyCode = Keys.V Then
                _txtCouleur.Paste()
            ElseIf e.KeyCode = Keys.Z Then
                _txtCouleur.Undo()
            End If
        End If
    End Sub

    Private Sub txtCouleur_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _txtCouleur.KeyPress
        e.KeyChar = Char.ToUpperInvariant(e.KeyChar)

        ' Ctrl shortcuts reach this handler as control characters below 0, so they are suppressed
        ' too; _txtCouleur_KeyDown carries them out.
        If (e.KeyChar < "0"c OrElse e.KeyChar > "9"c) AndAlso (e.KeyChar < "A"c OrElse e.KeyChar > "F"c) AndAlso e.KeyChar <> vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtCouleur_TextChanged(sender As Object, e As EventArgs) Handles _txtCouleur.TextChanged
        Dim intCouleur As Int32
        Dim intRed, intGreen, intBlue As Int32

        ' A short entry is read as if padded on the right: FF8 parses as FF8000, giving R 255, G
        ' 128, B 0, and an empty box gives black.
        If Int32.TryParse(_txtCouleur.Text.PadRight(6, "0"c), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, intCouleur) Then
            intRed = (intCouleur >> 16) And 255
            intGreen = (intCouleur >> 8) And 255
            intBlue = intCouleur And 255
            _Couleur = Color.FromArgb(intRed, intGreen, intBlue)
        End If

        Invalidate()
        ' Raised on every text change; if the text does not parse, as after pasting non-hex text,
        ' _Couleur keeps its previous value.
        RaiseEvent ColorChanged(Me, New EventArgs)
    End Sub

    Private Sub _txtCouleur_Validating(sender As Object, e As CancelEventArgs) Handles _txtCouleur.Validating
        ' Leaving the box writes the padding into the text, so FF8 is shown as FF8000, matching
        ' the colour already parsed.
        _txtCouleur.Text = _txtCouleur.Text.PadRight(6, "0"c)
    End Sub
End Class
End Namespace
