Imports System.Drawing
Imports System.ComponentModel
Imports System.Net
Imports Syvivex.Fonctions

Namespace Controles
    ' Classe pour manipuler les adresse IP sous la forme de quatre blocs juxtaposés de trois chiffres
    ' Les séparateurs ont toujours un espace de part et d'autre du point
    ' IpAddressControl hérite du contrôle DomainUpDown, mais les propriétés que le concepteur ne doit pas voir sont cachées
    Public Class IpAddressControl
        Inherits DomainUpDown

        ' C'est uniquement dans la procédure CalculerValeur que ce doit ob modifier la valeur
        ' Modifier directement le tableau, pas la propriété
        ' Manipuler uniquement la propriétés Value
        Private _Valeur() As Byte = New Byte(3) {}
        ' Si l'utilisateur tape un chiffre tout en étant positionné sur le champ opposé à celui où le focus a été reçu,
        ' commencer à saisir la nouvelle valeur comme s'il s'agissait de ce second champ
        Private _Index As Integer
        ' Doit comporter un chiffre de 0 à 9
        Private _Nombre As Integer
        ' Contient la position des caractères vu que la *no space policy* interdit à MeasureString de donner des
        ' positions cohérentes.
        Private _LargeurCaracteres() As Single
        ''' <summary>
        ''' When True, the next digit typed replaces the field value instead of extending it. It is
        ''' set on focus and whenever the selected field changes.
        ''' </summary>
        Private _ResetNombreSaisie As Boolean
        ''' <summary>
        ''' The read-only state is kept here. The inherited ReadOnly is always held at False, and
        ''' every input handler tests this flag instead.
        ''' </summary>
        Private _LectureSeule As Boolean
        ''' <summary>
        ''' Set by UpButton and DownButton and cleared in OnMouseUp. While it is set, OnMouseDown
        ''' leaves the selected field where it is.
        ''' </summary>
        Private _ClicBouton As Boolean

        ''' <summary>
        ''' Raised only from CalculerValeur, after the text and selection are updated. Setting Value
        ''' raises nothing.
        ''' </summary>
        Public Shadows Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' ****************************************************************************
        ' Propriétés publiques
        ' ****************************************************************************

        Public Shadows Property DoubleBuffered() As Boolean
            Get
                ' Re-exposes the protected inherited setting as public. The constructor starts it
                ' at False.
                Return MyBase.DoubleBuffered
            End Get
            Set(ByVal value As Boolean)
                MyBase.DoubleBuffered = value
            End Set
        End Property

        ' Cette propriété est inutile
        <Browsable(False)> _
        Public Shadows Property InterceptArrowKeys() As Boolean
            Get
                ' The setter ignores its value. The constructor sets the inherited flag to False
                ' so that arrow keys reach OnKeyDown.
                Return MyBase.InterceptArrowKeys
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ' Cette propriété est inutile
        <Browsable(False)> _
        Public Shadows Property Items() As DomainUpDown.DomainUpDownItemCollection
            Get
                ' The setter ignores its value, and the control never adds items. The text comes
                ' only from _Valeur.
                Return MyBase.Items
            End Get
            Set(ByVal value As DomainUpDown.DomainUpDownItemCollection)
            End Set
        End Property

        ' Cette propriété est inutile
        <Browsable(False)> _
        Public Overrides Property Text() As String
            Get
                ' The setter ignores its value. Only AfficherTexte writes MyBase.Text, so the
                ' shown text always follows _Valeur.
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>
        ''' When True, SelectionnerChamps clears the selection, and the key, wheel and button
        ''' handlers change nothing.
        ''' </summary>
        Public Shadows Property [ReadOnly]() As Boolean
            Get
                Return _LectureSeule
            End Get
            Set(ByVal value As Boolean)
                MyBase.ReadOnly = False ' Ne conserver que le comportement de la propriété héritée
                _LectureSeule = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the designer and not serialized, so an address must be set in code.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Value() As IPAddress
            Get
                ' Built from the four bytes, e.g. {192, 168, 0, 1} gives 192.168.0.1.
                Return New IPAddress(_Valeur)
            End Get
            Set(ByVal value As IPAddress)
                ' value must not be Nothing. Only bytes 0 to 3 are shown and edited, so an IPv4
                ' address is expected.
                _Valeur = value.GetAddressBytes()
                AfficherTexte()
                SelectionnerChamps()
            End Set
        End Property

        ' ****************************************************************************
        ' Constructeur
        ' ****************************************************************************

        Public Sub New()
            MyBase.DoubleBuffered = False
            MyBase.InterceptArrowKeys = False
            ' Controls(1) is the inner edit box. Its caret is hidden in every handler, and no text
            ' is typed into it directly.
            Controls(1).Cursor = Cursors.Default

            _Index = 0
            _Nombre = 0
            _ResetNombreSaisie = False

            AfficherTexte()
            _LectureSeule = False
            _ClicBouton = False
            ' capter les mouvements de la souris sur le contrôle interne
            AddHandler Controls(1).MouseMove, AddressOf MouseMoveControl2
        End Sub

        ' ****************************************************************************
        ' Méthodes privées
        ' ****************************************************************************

        Private Sub CalculerValeur()
            Dim Ancienne() As Byte = CType(_Valeur.Clone(), Byte())

            ' Wrap around like the field selection: -1 becomes 255 and 256 becomes 0.
            If _Nombre < 0 Then
                _Nombre = 255
            ElseIf _Nombre > 255 Then
                _Nombre = 0
            End If
            ' _Index must already be in 0 to 3. Every change of _Index is followed by
            ' SelectionnerChamps, which wraps it.
            _Valeur(_Index) = CByte(_Nombre)

            ' Text first, then selection, because SelectionnerChamps reloads _Nombre from _Valeur
            ' and selects inside the new text.
            AfficherTexte()
            SelectionnerChamps()

            ' Informer de la modification de l'adresse IP uniquement si un champ a effectivement été modifié
            If Not _Valeur.SequenceEqual(Ancienne) Then
                RaiseEvent ValueChanged(Me, New EventArgs)
            End If
        End Sub

        Private Sub AfficherTexte()
            MyBase.Text = String.Format("{0:D3} . {1:D3} . {2:D3} . {3:D3}", _Valeur(0), _Valeur(1), _Valeur(2), _Valeur(3))
            ' Must follow each text change, since OnMouseDown maps clicks through these widths.
            MesurerLargeurCaracteres()
        End Sub

        Private Sub MesurerLargeurCaracteres()
            ' Mesurer la position des caractères
            ReDim _LargeurCaracteres(0 To MyBase.Text.Length - 1)
            Dim Graphique As Graphics = CreateGraphics()
            ' Faire une mesure anticrénelée
            Graphique.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            ' Les quatre blocs sont centrés seuls dans les sections
            Dim Format As New StringFormat(StringFormat.GenericTypographic)
            ' Sans cet indicateur, le format typographique ne mesure pas toutes les espaces lorsqu'elles sont dans
            ' une chaîne. Dès lors qu'une espace est dans la fin de la chaîne, les espaces mesurent une largeur nulle.
            ' Avec le drapeau, on peut mesurer la fin de la chaîne.
            Format.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

            For i As Integer = 0 To _LargeurCaracteres.Length - 1
                ' Entry i is the width of the first i+1 characters, i.e. the right edge of
                ' character i.
                _LargeurCaracteres(i) = Graphique.MeasureString(MyBase.Text.Substring(0, i + 1), Font, Width, Format).Width
            Next
            Graphique.Dispose()
            Format.Dispose()
        End Sub

        Private Sub SelectionnerChamps()
            If Not _LectureSeule Then
                ' Si _Index atteint une limite, faire un retour, comme dans une table *circulaire*
                If _Index < 0 Then
                    _Index = 3
                ElseIf _Index > 3 Then
                    _Index = 0
                End If
                ' Préparer la saisie d'un nombre
                _Nombre = _Valeur(_Index)

                ' Selects the three digits of the field, e.g. field 2 gives Select(12, 3).
                Me.Select(_Index * 6, 3)
            Else
                ' An empty selection at the start, so no field looks editable.
                Me.Select(0, 0)
            End If
        End Sub

        ' ****************************************************************************
        ' Méthodes protégées
        ' ****************************************************************************

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' The first digit typed after gaining focus starts a new value in the field.
            _ResetNombreSaisie = True
            ' cacher le caret
            API.HideCaret(Controls(1).Handle)
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            If Not _LectureSeule Then
                ' Changer le nombre
                If e.Delta > 0 Then
                    ' One step per wheel event, whatever the size of Delta. A Delta of 0 counts as
                    ' downward.
                    _Nombre += 1
                Else
                    _Nombre -= 1
                End If

                CalculerValeur()
            End If

            ' cacher le caret
            API.HideCaret(Controls(1).Handle)
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            ' cacher le caret
            If Windows.Forms.Control.MouseButtons <> MouseButtons.None Then
                ' Dragging with a button held would stretch the selection. Reselecting keeps it on
                ' the three digits of the current field.
                SelectionnerChamps()
                API.HideCaret(Controls(1).Handle)
            End If
            MyBase.OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' Same as OnMouseMove, but for the inner edit box, whose mouse moves arrive through the
        ''' handler added in the constructor.
        ''' </summary>
        Private Sub MouseMoveControl2(ByVal sender As Object, ByVal e As MouseEventArgs)
            If Windows.Forms.Control.MouseButtons <> MouseButtons.None Then
                SelectionnerChamps()
                API.HideCaret(Controls(1).Handle)
            End If
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' Si le contrôle a été désactivé en cours d'utilisation, ne pas changer le nombre à saisir
            If Not _LectureSeule AndAlso Not _ClicBouton Then
                Dim i As Integer = 0
                Dim indexTemp As Integer = _Index
                ' Où le curseur de la souris veut aller
                ' Chercher le caractère suivant la position du clic
                Do While i < _LargeurCaracteres.Length AndAlso e.X > _LargeurCaracteres(i)
                    ' i ends on the first character whose right edge is at or past the click, or
                    ' on the text length if the click is beyond the text.
                    i += 1
                Loop

                Dim Champs As Integer = 0
                ' Field k covers characters up to k*6+3, so a click on a separator selects the
                ' field to its right; e.g. i = 4, the first dot, gives field 1. Since i never
                ' exceeds 21, Champs stays at 3 at most.
                Do While Champs < 4 AndAlso i > Champs * 6 + 3
                    Champs += 1
                Loop
                _Index = Champs
                ' nouvelles modifications prendraient effet à partir de 0
                If indexTemp <> _Index Then
                    _ResetNombreSaisie = True
                End If
                SelectionnerChamps()
            End If

            ' cacher le caret
            API.HideCaret(Controls(1).Handle)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
            ' Cleared before reselecting, so the next press inside the text moves the field again.
            _ClicBouton = False
            ' Réactiver les champs s'ils ont été désactivés
            SelectionnerChamps()
            ' cacher le caret
            API.HideCaret(Controls(1).Handle)
            MyBase.OnMouseUp(mevent)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If Not _LectureSeule Then
                ' Digit keys, main row or keypad, are left to OnKeyPress, which builds the number.
                If Not (e.KeyCode < Keys.D0 OrElse e.KeyCode > Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso Not e.KeyCode > Keys.NumPad9) Then
                    e.Handled = False
                Else
                    If e.KeyCode = Keys.Up Then
                        _Nombre += 1
                        CalculerValeur()
                    ElseIf e.KeyCode = Keys.Down Then
                        _Nombre -= 1
                        CalculerValeur()
                    ElseIf e.KeyCode = Keys.Delete Then
                        _Nombre = 0
                        CalculerValeur()
                    ElseIf e.KeyCode = Keys.Back Then
                        _Nombre = 0
                        CalculerValeur()
                        ' The current field is zeroed first, then the field to its left is
                        ' selected.
                        _Index -= 1
                        SelectionnerChamps()
                        ' Set after SelectionnerChamps, which has just loaded _Nombre with the new
                        ' field's value.
                        _ResetNombreSaisie = True
                    ElseIf e.KeyCode = Keys.Left Then
                        _Index -= 1
                        SelectionnerChamps()
                        _ResetNombreSaisie = True
                    ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Space Then
                        _Index += 1
                        SelectionnerChamps()
                        _ResetNombreSaisie = True
                    End If
                    ' Every other key, listed or not, is swallowed, so the inner edit box never
                    ' changes the text on its own.
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
            End If

            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If Not _LectureSeule Then
                Dim Chiffre As Integer
                ' Only the characters 0 to 9 parse. Any other character is still swallowed below.
                If Integer.TryParse(e.KeyChar, Chiffre) Then
                    ' Pour saisir la valeur entière, déplacer les chiffres vers la gauche dans la valeur saisie
                    ' Les deux premiers ne sont perdus dans le nirvana, mais comme on n'en a besoin après, ce
                    ' n'est pas un problème
                    _Nombre = (_Nombre Mod 100) * 10 + Chiffre
                    ' Starting over from the typed digit keeps the field within 0 to 255 and lets
                    ' a newly entered field be retyped from its first digit.
                    If _ResetNombreSaisie OrElse _Nombre > 255 Then
                        _Nombre = Chiffre
                    End If
                    _ResetNombreSaisie = False
                    CalculerValeur()
                End If
                ' While the control is editable, no character reaches the inner edit box.
                e.Handled = True
            End If

            MyBase.OnKeyPress(e)
        End Sub

        Public Overrides Sub UpButton()
            If Not _LectureSeule Then
                ' Keeps OnMouseDown from moving to another field until the mouse button is
                ' released.
                _ClicBouton = True

                _Nombre += 1
                CalculerValeur()
            End If

            ' cacher le caret
            API.HideCaret(Controls(1).Handle)
        End Sub

        Public Overrides Sub DownButton()
            If Not _LectureSeule Then
                _ClicBouton = True

                _Nombre -= 1
                CalculerValeur()
            End If

            ' cacher le caret
            API.HideCaret(Controls(1).Handle)
        End Sub

    End Class

End Namespace
