' Turns a DomainUpDown into a segmented date and time editor. The format string is split into
' numeric fields, and each field holds a number and a range taken from the stored DateTime. Keys,
' the wheel and the spin buttons change the active field's number. CalculerValeur then wraps that
' number into range, rebuilds the date from all fields, redraws the text and reselects the field.
' Mouse clicks pick a field from per-character widths measured after each redraw. _Index names the
' active field, and ValueChanged fires only when an edit actually changes the date.
Imports Syvivex.Fonctions
Imports System.ComponentModel
Imports System.Drawing

Namespace Controles
    Public Class DateTimeControl
        Inherits DomainUpDown

        ''' <summary>
        ''' Raised by CalculerValeur only when an edit leaves a different date; assigning Value does
        ''' not raise it.
        ''' </summary>
        Public Event ValueChanged(sender As Object, e As EventArgs)

        ''' <summary>
        ''' One numeric run of the format: its letter, its start and length, and its current number
        ''' with the inclusive range that CalculerValeur wraps it into.
        ''' </summary>
        Private Class FormatChamps

#Region "Propriétés"

            Public Format As Char
            ''' <summary>
            ''' These are positions in the format string, yet SelectionnerChamps selects the same
            ''' span of the displayed text, so the two match only while each run prints as many
            ''' characters as it has letters, as dd, MM, yyyy, HH, mm, ss and fff do.
            ''' </summary>
            Public IndexDebut As Integer
            Public Taille As Integer

            ''' <summary>
            ''' Nombre may briefly lie outside NombreMin..NombreMax after a step or keystroke;
            ''' CalculerValeur wraps it back before using it.
            ''' </summary>
            Public Nombre As Integer
            Public NombreMin As Integer
            Public NombreMax As Integer

#End Region

#Region "Constructeur"

            Public Sub New(Format As Char, IndexDebut As Integer, Taille As Integer)
                Me.Format = Format
                Me.IndexDebut = IndexDebut
                Me.Taille = Taille
                Me.Nombre = 0
                Me.NombreMin = 0
                Me.NombreMax = 0
            End Sub

#End Region

        End Class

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
        ''' Writes are ignored, and the constructor fixes the base value to False, so Up and Down
        ''' always come to OnKeyDown as plain keys.
        ''' </summary>
        <Browsable(False)>
        Overloads Property InterceptArrowKeys As Boolean
            Get
                Return MyBase.InterceptArrowKeys
            End Get
            Set(value As Boolean)
                ' Ne rien faire
            End Set
        End Property

        ''' <summary>
        ''' The item list cannot be replaced; the shown text comes from AfficherTexte, not from
        ''' items.
        ''' </summary>
        <Browsable(False)>
        Overloads Property Items As DomainUpDown.DomainUpDownItemCollection
            Get
                Return MyBase.Items
            End Get
            Set(value As DomainUpDown.DomainUpDownItemCollection)
                ' Ne rien faire
            End Set
        End Property

        ''' <summary>
        ''' Writing Text changes only the shown string; _Valeur and the fields keep their values,
        ''' and the next redraw overwrites it.
        ''' </summary>
        <Browsable(False)>
        Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Private _Format As String
        Private _FormatChamps As Generic.List(Of FormatChamps) = New Generic.List(Of FormatChamps)
        ''' <summary>
        ''' Can leave the field range after arrow keys or Back; SelectionnerChamps wraps it around
        ''' before it is used to select.
        ''' </summary>
        Private _Index As Integer
        Private _Valeur As DateTime

        ''' <summary>
        ''' Entry i holds the width of the first i + 1 characters of the text, rebuilt on each
        ''' redraw for hit-testing clicks.
        ''' </summary>
        Private _LargeurCaracteres() As Single

        ''' <summary>
        ''' When set, the next typed digit replaces the field instead of being appended; set on
        ''' focus and on each move to another field.
        ''' </summary>
        Private _ResetNombreSaisie As Boolean
        Private _LectureSeule As Boolean
        ''' <summary>
        ''' Set by the spin buttons and cleared on mouse up; while set, a mouse down does not pick a
        ''' field from its X position.
        ''' </summary>
        Private _ClicBouton As Boolean

        Public Property Format As String
            Get
                Return _Format
            End Get
            Set(value As String)
                ' Order matters: fields are rebuilt from the new format before their numbers are
                ' filled, and the text is drawn before a span of it is selected.
                _Format = value
                InitialiserFormatChamps()
                CalculerFormatChamps()
                AfficherTexte()
                SelectionnerChamps()
            End Set
        End Property

        <Browsable(False)>
        Public Property Value As Date
            Get
                Return _Valeur
            End Get
            Set(value As Date)
                _Valeur = value
                CalculerFormatChamps()
                AfficherTexte()
                SelectionnerChamps()
            End Set
        End Property

        Public Shadows Property [ReadOnly] As Boolean
            Get
                Return _LectureSeule
            End Get
            Set(value As Boolean)
                ' Editing is blocked by the _LectureSeule checks in the handlers; the base
                ' property is always kept False.
                MyBase.ReadOnly = False
                _LectureSeule = value
            End Set
        End Property

#End Region

#Region "Constructeur"

        Public Sub New()
            MyBase.DoubleBuffered = False
            MyBase.InterceptArrowKeys = False

            ' The inner control at index 1 is the one whose caret the handlers keep hiding.
            With Me.Controls(1)
                .Cursor = Cursors.Default
            End With

            _Valeur = Date.MinValue
            _Index = 0
            _ResetNombreSaisie = False
            _ClicBouton = False

            ' Runs the whole setup chain through the Format setter; this default yields seven
            ' fields: dd at 0, MM at 5, yyyy at 10, HH at 18, mm at 23, ss at 28 and fff at 33.
            Format = "dd / MM / yyyy    HH : mm : ss . fff"
        End Sub

#End Region

#Region "Fonctions"

        ''' <summary>
        ''' Scans the format once and collects each run of d, M, y, H, m, s or f as a field named
        ''' after the run's first letter. A run ends at the first other character or at the end of
        ''' the string. For "dd / MM" this gives d at 0 with size 2 and M at 5 with size 2.
        ''' </summary>
        Private Sub InitialiserFormatChamps()
            Dim i As Integer
            Dim Index As Integer = -1
            Dim Taille As Integer = 0
            Dim FinChamps As Boolean

            Dim FormatChamps As Char

            _FormatChamps.Clear()

            For i = 0 To _Format.Length - 1
                FinChamps = False

                ' A character right after a backslash is literal: it neither starts, extends nor
                ' ends a run.
                If i = 0 OrElse _Format.Chars(i - 1) <> "\"c Then

                    If _Format.Chars(i) = "d"c OrElse _Format.Chars(i) = "M"c OrElse _Format.Chars(i) = "y"c OrElse _Format.Chars(i) = "H"c OrElse _Format.Chars(i) = "m"c OrElse _Format.Chars(i) = "s"c OrElse _Format.Chars(i) = "f"c Then
                        Taille += 1

                        If Index = -1 Then
                            FormatChamps = _Format.Chars(i)
                            Index = i
                        End If

                    Else
                        FinChamps = True

                    End If

                End If

                ' The last character closes any open run, so a format ending in letters, like the
                ' default ending in fff, still gets its final field.
                If FinChamps OrElse i = _Format.Length - 1 Then

                    If Index <> -1 Then
                        _FormatChamps.Add(New FormatChamps(FormatChamps, Index, Taille))
                    End If

                    Index = -1
                    Taille = 0
                End If

            Next
        End Sub

        ''' <summary>
        ''' Fills each field's number and range from _Valeur. The day maximum follows the current
        ''' month and year, so CalculerValeur calls this again after either of them changes.
        ''' </summary>
        Private Sub CalculerFormatChamps()
            Dim i As Integer

            For i = 0 To _FormatChamps.Count - 1

                If _FormatChamps(i).Format = "d"c Then
                    _FormatChamps(i).Nombre = _Valeur.Day
                    _FormatChamps(i).NombreMin = 1
                    _FormatChamps(i).NombreMax = DateTime.DaysInMonth(_Valeur.Year, _Valeur.Month)

                ElseIf _FormatChamps(i).Format = "M"c Then
                    _FormatChamps(i).Nombre = _Valeur.Month
                    _FormatChamps(i).NombreMin = 1
                    _FormatChamps(i).NombreMax = 12

                ElseIf _FormatChamps(i).Format = "y"c Then
                    _FormatChamps(i).Nombre = _Valeur.Year
                    _FormatChamps(i).NombreMin = 1
                    _FormatChamps(i).NombreMax = 9999

                ElseIf _FormatChamps(i).Format = "H"c Then
                    _FormatChamps(i).Nombre = _Valeur.Hour
                    _FormatChamps(i).NombreMin = 0
                    _FormatChamps(i).NombreMax = 23

                ElseIf _FormatChamps(i).Format = "m"c Then
                    _FormatChamps(i).Nombre = _Valeur.Minute
                    _FormatChamps(i).NombreMin = 0
                    _FormatChamps(i).NombreMax = 59

                ElseIf _FormatChamps(i).Format = "s"c Then
                    _FormatChamps(i).Nombre = _Valeur.Second
                    _FormatChamps(i).NombreMin = 0
                    _FormatChamps(i).NombreMax = 59

                ElseIf _FormatChamps(i).Format = "f"c Then
                    ' Fraction of the second truncated to Taille digits. With fff, 10,000,000 \
                    ' 1000 = 10,000 ticks per unit, so 0.1234567 s (1,234,567 ticks) gives 123.
                    _FormatChamps(i).Nombre = (_Valeur.TimeOfDay.Ticks Mod TimeSpan.TicksPerSecond) \ (TimeSpan.TicksPerSecond \ CInt(10 ^ _FormatChamps(i).Taille))
                    _FormatChamps(i).NombreMin = 0
                    ' Because ^ binds before -, this is 10 ^ Taille minus 1, so 999 for fff.
                    _FormatChamps(i).NombreMax = CInt(10 ^ _FormatChamps(i).Taille - 1)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Wraps each field into its range, then applies the fields in order. Each field adds the
        ''' difference between its number and the matching part of _Valeur, so every other part is
        ''' kept. Afterwards the text and selection are redrawn, and ValueChanged fires if the date
        ''' differs from the saved copy.
        ''' </summary>
        Private Sub CalculerValeur()
            Dim i As Integer
            Dim Ticks As Integer
            Dim ValeurSave As Date

            ValeurSave = _Valeur

            For i = 0 To _FormatChamps.Count - 1

                ' Wrapping is cyclic: a month stepped from 12 to 13 becomes 1, and a day stepped
                ' below 1 becomes the month's last day.
                If _FormatChamps(i).Nombre < _FormatChamps(i).NombreMin Then
                    _FormatChamps(i).Nombre = _FormatChamps(i).NombreMax

                ElseIf _FormatChamps(i).Nombre > _FormatChamps(i).NombreMax Then
                    _FormatChamps(i).Nombre = _FormatChamps(i).NombreMin
                End If

                If _FormatChamps(i).Format = "d"c Then
                    ' A month field placed before the day may already have shortened the month, so
                    ' the day is clamped to it: 31 then becomes 29 in February 2024.
                    _Valeur = _Valeur.AddDays(Math.Min(_FormatChamps(i).Nombre, DateTime.DaysInMonth(_Valeur.Year, _Valeur.Month)) - _Valeur.Day)

                ElseIf _FormatChamps(i).Format = "M"c Then
                    ' AddMonths keeps the day when it exists in the new month and otherwise lands
                    ' on the month's last day, so 31 March minus one month gives 29 February 2024.
                    _Valeur = _Valeur.AddMonths(_FormatChamps(i).Nombre - _Valeur.Month)

                ElseIf _FormatChamps(i).Format = "y"c Then
                    _Valeur = _Valeur.AddYears(_FormatChamps(i).Nombre - _Valeur.Year)

                ElseIf _FormatChamps(i).Format = "H"c Then
                    _Valeur = _Valeur.AddHours(_FormatChamps(i).Nombre - _Valeur.Hour)

                ElseIf _FormatChamps(i).Format = "m"c Then
                    _Valeur = _Valeur.AddMinutes(_FormatChamps(i).Nombre - _Valeur.Minute)

                ElseIf _FormatChamps(i).Format = "s"c Then
                    _Valeur = _Valeur.AddSeconds(_FormatChamps(i).Nombre - _Valeur.Second)

                ElseIf _FormatChamps(i).Format = "f"c Then
                    ' Converts whole units back to ticks (123 with fff gives 1,230,000), and the
                    ' Add replaces only the sub-second ticks; the product stays below 10,000,000
                    ' and fits an Integer.
                    Ticks = _FormatChamps(i).Nombre * (TimeSpan.TicksPerSecond \ CInt(10 ^ _FormatChamps(i).Taille))
                    _Valeur = _Valeur.AddTicks(Ticks - (_Valeur.Ticks Mod TimeSpan.TicksPerSecond))
                End If
            Next

            ' The day range depends on month and year, so it is refreshed only when one of them
            ' moved.
            If _Valeur.Month <> ValeurSave.Month OrElse _Valeur.Year <> ValeurSave.Year Then
                CalculerFormatChamps()
            End If

            AfficherTexte()
            SelectionnerChamps()

            If Date.Compare(_Valeur, ValeurSave) <> 0 Then
                RaiseEvent ValueChanged(Me, New EventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Every text change must be remeasured, since click hit-testing reads _LargeurCaracteres.
        ''' </summary>
        Private Sub AfficherTexte()
            MyBase.Text = _Valeur.ToString(_Format)
            MesurerLargeurCaracteres()
        End Sub

        ''' <summary>
        ''' Measures each growing prefix rather than each character, so every entry is directly that
        ''' character's right edge. Trailing spaces are counted so the gaps in the format take room.
        ''' </summary>
        Private Sub MesurerLargeurCaracteres()
            ReDim _LargeurCaracteres(MyBase.Text.Length - 1)

            Dim i As Integer
            Dim g As Graphics

            Dim sf As StringFormat
            g = CreateGraphics()
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

            sf = New StringFormat(StringFormat.GenericTypographic)
            sf.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
            For i = 0 To _LargeurCaracteres.Length - 1
                _LargeurCaracteres(i) = g.MeasureString(MyBase.Text.Substring(0, i + 1), Me.Font, Me.Width, sf).Width
            Next

            g.Dispose()
            sf.Dispose()
        End Sub

        ''' <summary>
        ''' Wraps _Index around: past the last field it goes to the first, and before the first to
        ''' the last. It then selects that field's span; in read-only mode the selection is
        ''' collapsed to the start.
        ''' </summary>
        Private Sub SelectionnerChamps()
            If Not _LectureSeule Then

                If _Index < 0 Then
                    _Index = _FormatChamps.Count - 1
                ElseIf _Index > _FormatChamps.Count - 1 Then
                    _Index = 0
                End If

                If _FormatChamps.Count <> 0 Then
                    Me.Select(_FormatChamps(_Index).IndexDebut, _FormatChamps(_Index).Taille)
                End If

            Else
                Me.Select(0, 0)
            End If
        End Sub

#End Region

#Region "Accès impossibles"

        ''' <summary>
        ''' After gaining focus, the first typed digit replaces the active field rather than
        ''' extending it.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            _ResetNombreSaisie = True

            ' The caret is hidden again after each focus, mouse or button action, so only the
            ' field selection shows.
            API.HideCaret(Me.Controls(1).Handle)

            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>
        ''' Each wheel event steps the active field by exactly one, up for a positive delta and down
        ''' otherwise, whatever the delta's size.
        ''' </summary>
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If Not _LectureSeule Then
                If e.Delta > 0 Then
                    _FormatChamps(_Index).Nombre += 1
                Else
                    _FormatChamps(_Index).Nombre -= 1
                End If

                CalculerValeur()
            End If

            API.HideCaret(Me.Controls(1).Handle)

            ' The base gets a zero delta: otherwise it calls UpButton or DownButton again, which
            ' steps the field once more and leaves _ClicBouton set.
            MyBase.OnMouseWheel(New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, 0))
        End Sub

        Private Sub MouseMoveControl2(sender As Object, e As MouseEventArgs)
            If Control.MouseButtons <> MouseButtons.None Then ' Empécher l'action du bouton "Aucun"
                SelectionnerChamps()
                API.HideCaret(Me.Controls(1).Handle)
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            ' While a mouse button is held, the field span is reselected, replacing any selection
            ' the drag made.
            If Control.MouseButtons <> MouseButtons.None Then ' Empécher l'action du bouton "Aucun"
                SelectionnerChamps()
                API.HideCaret(Me.Controls(1).Handle)
            End If

            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            ' Finds the first character whose right edge is at or past X, then the first field
            ' whose end is at or past that index. With the default format, a click on the second M
            ' gives index 6; dd ends at 2 and MM at 7, so MM is chosen. A click past the last
            ' field leaves i at the field count, which SelectionnerChamps wraps to the first
            ' field.
            If Not _LectureSeule AndAlso Not _ClicBouton Then
                Dim i As Integer
                Dim ii As Integer
                Dim j As Integer

                j = _Index

                ii = 0
                While ii < _LargeurCaracteres.Length AndAlso e.X > _LargeurCaracteres(ii)
                    ii += 1
                End While

                i = 0
                While i < _FormatChamps.Count AndAlso ii > _FormatChamps(i).IndexDebut + _FormatChamps(i).Taille
                    i += 1
                End While

                _Index = i

                ' Only a move to another field restarts digit entry; clicking the same field keeps
                ' appending.
                If j <> _Index Then
                    _ResetNombreSaisie = True
                End If

                SelectionnerChamps()
            End If

            API.HideCaret(Me.Controls(1).Handle)

            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(mevent As MouseEventArgs)
            _ClicBouton = False
            SelectionnerChamps()

            API.HideCaret(Me.Controls(1).Handle)

            MyBase.OnMouseUp(mevent)
        End Sub

#End Region

#Region "Accès clavier"

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If Not _LectureSeule Then
                ' Digits pass through so OnKeyPress receives them; every other key is consumed
                ' below with SuppressKeyPress, so no character reaches the text.
                If (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                    e.Handled = False

                Else
                    If e.KeyCode = Keys.Up Then
                        _FormatChamps(_Index).Nombre += 1
                        CalculerValeur()

                    ElseIf e.KeyCode = Keys.Down Then
                        _FormatChamps(_Index).Nombre -= 1
                        CalculerValeur()

                    ElseIf e.KeyCode = Keys.Delete Then
                        _FormatChamps(_Index).Nombre = _FormatChamps(_Index).NombreMin
                        CalculerValeur()

                    ElseIf e.KeyCode = Keys.Back Then
                        _FormatChamps(_Index).Nombre = _FormatChamps(_Index).NombreMin
                        CalculerValeur()

                        _Index -= 1
                        SelectionnerChamps()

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

                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
            End If

            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>
        ''' Typed digits shift into the field, keeping its last Taille - 1 digits: a month at 1
        ''' followed by 2 gives (1 Mod 10) * 10 + 2 = 12. When the result passes the maximum, or
        ''' entry was reset, the digit alone is kept, so 3 after 12 gives 3.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If Not _LectureSeule Then
                Dim i As Integer
                With _FormatChamps(_Index)
                    If Integer.TryParse(e.KeyChar, i) Then
                        .Nombre = ((.Nombre Mod CInt(10 ^ (.Taille - 1))) * 10) + i
                        If _ResetNombreSaisie OrElse (.Nombre > .NombreMax) Then
                            .Nombre = i
                        End If
                        _ResetNombreSaisie = False

                        CalculerValeur()
                    End If
                End With
                ' Handled is set for every character, digit or not, so the base never inserts
                ' text.
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

        ''' <summary>
        ''' _ClicBouton stays set until OnMouseUp, keeping OnMouseDown from picking a field in the
        ''' meantime.
        ''' </summary>
        Public Overrides Sub UpButton()
            If Not _LectureSeule Then
                _ClicBouton = True
                _FormatChamps(_Index).Nombre += 1
                CalculerValeur()
            End If

            API.HideCaret(Me.Controls(1).Handle)
        End Sub

        Public Overrides Sub DownButton()
            If Not _LectureSeule Then
                _ClicBouton = True
                _FormatChamps(_Index).Nombre -= 1
                CalculerValeur()
            End If

            API.HideCaret(Me.Controls(1).Handle)
        End Sub

#End Region

    End Class
End Namespace
