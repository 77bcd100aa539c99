Imports Syvivex.Fonctions.API
Imports System.ComponentModel
Imports System.Drawing.Text
Imports System.Text
Imports System.Globalization

Namespace Controles
''' <summary>
''' Shows _Valeur as upper-case hex pairs separated by spaces, with a line break after every
''' OctetsParLigne bytes. One byte at a time is selected and edited by typing hex digits, and the
''' text itself is never edited directly.
''' </summary>
Public Class ByteTextBox
    Inherits TextBox

#Region " Déclaration des variables "

    Private _Valeur As Byte()
    ''' <summary>
    ''' _Index is the selected byte and _Nombre the value being typed into it. _ResetNombreSaisie
    ''' makes the next digit start a new value instead of shifting into the current one.
    ''' </summary>
    Private _Index As Integer
    Private _Nombre As Integer
    ''' <summary>
    ''' Width of "00 " in the current font. OnMouseDown divides the click X by it to find the
    ''' column.
    ''' </summary>
    Private _TailleOctet As SizeF
    Private _ResetNombreSaisie As Boolean
    Private _OctetsParLigne As Integer
    Private _TotalOctets As Integer
    Private _TaillePolice As Single
    Private _LectureSeule As Boolean

#End Region

#Region " Déclaration des propriétés "

    ''' <summary>
    ''' 0 means no line breaks. Changing it remeasures the minimum width.
    ''' </summary>
    Public Property OctetsParLigne() As Integer
        Get
            Return Me._OctetsParLigne
        End Get
        Set(ByVal value As Integer)
            Me._OctetsParLigne = value
            MesurerLargeurCaracteres()
            AfficherTexte()
        End Set
    End Property

    ''' <summary>
    ''' Existing bytes are kept: growing pads with zeros and shrinking drops the tail. 0 releases
    ''' the array.
    ''' </summary>
    Public Property TotalOctets() As Integer
        Get
            Return Me._TotalOctets
        End Get
        Set(ByVal value As Integer)
            Me._TotalOctets = value
            Me._Index = 0
            If Me._TotalOctets = 0 Then
                Me._Valeur = Nothing
            Else
                ReDim Preserve Me._Valeur(Me._TotalOctets - 1)
            End If
            MesurerLargeurCaracteres()
            AfficherTexte()
        End Set
    End Property

    ''' <summary>
    ''' The getter returns a copy, so changes to the returned array do not reach the control. The
    ''' setter keeps the given array itself, so later edits in the control write into the caller's
    ''' array.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property Value() As Byte()
        Get
            If Me._TotalOctets = 0 Then
                Return Nothing
            End If
            Dim result(Me._TotalOctets - 1) As Byte
            Array.Copy(Me._Valeur, result, result.Length)
            Return result
        End Get
        Set(ByVal value As Byte())
            Me._Valeur = value
            Me._Index = 0
            If Not Me._Valeur Is Nothing Then
                Me._TotalOctets = Me._Valeur.Length
            Else
                Me._TotalOctets = 0
            End If
            MesurerLargeurCaracteres()
            AfficherTexte()
        End Set
    End Property

    ''' <summary>
    ''' Accepts hex tokens separated by "-", " " or a CrLf line break, so "0A-ff 10" gives 0A FF 10 and
    ''' the shown text can be assigned back. A token that does not parse, including the empty one
    ''' between two separators, becomes 0 because TryParse sets val to 0 on failure. The byte count
    ''' always equals the token count.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            Me._Index = 0
            If value = "" Then
                Me._Valeur = Nothing
                Me._TotalOctets = 0
            Else
                Dim tabTexte() As String = value.Split(New String() {"-", " ", vbCrLf}, StringSplitOptions.None)
                If tabTexte.Length Then
                    Dim val As Byte
                    Me._Valeur = New Byte(tabTexte.Length - 1) {}
                    Me._TotalOctets = Me._Valeur.Length
                    For i As Integer = 0 To tabTexte.Length - 1
                        Byte.TryParse(tabTexte(i), NumberStyles.HexNumber, CultureInfo.InvariantCulture, val)
                        Me._Valeur(i) = val
                    Next
                Else
                    Me._Valeur = Nothing
                    Me._TotalOctets = 0
                End If
            End If
            AfficherTexte()
        End Set
    End Property


    ''' <summary>
    ''' The font is always the generic monospace family so every "00 " has the same width, which the
    ''' column calculation relies on.
    ''' </summary>
    Public Property TaillePolice() As Single
        Get
            Return Me._TaillePolice
        End Get
        Set(ByVal value As Single)
            Me._TaillePolice = value
            MyBase.Font = New Font(FontFamily.GenericMonospace, Me._TaillePolice, FontStyle.Regular)
            MesurerLargeurCaracteres()
            AfficherTexte()
        End Set
    End Property

    ''' <summary>
    ''' Assigning Font is ignored, and the font comes only from TaillePolice.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Rien de nécessaire ici
        End Set
    End Property

    ''' <summary>
    ''' The cursor is always the default arrow, and assignments are ignored.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property Cursor() As System.Windows.Forms.Cursor
        Get
            Return Cursors.Default
        End Get
        Set(ByVal value As System.Windows.Forms.Cursor)
            'Rien de nécessaire ici
        End Set
    End Property

    ''' <summary>
    ''' The base ReadOnly always stays False. Read-only mode is applied by the key and mouse
    ''' handlers through _LectureSeule, and Ctrl+C works in both modes.
    ''' </summary>
    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return Me._LectureSeule
        End Get
        Set(ByVal value As Boolean)
            MyBase.ReadOnly = False
            Me._LectureSeule = value
        End Set
    End Property

#End Region

#Region " Déclaration des constructeurs "

    Public Sub New()
        MyBase.Cursor = Cursors.Default
        Me._Valeur = Nothing
        Me._Index = 0
        Me._Nombre = 0
        Me._TotalOctets = 0
        Me._OctetsParLigne = 0
        Me._ResetNombreSaisie = False
        Me._LectureSeule = False
        ' Set through the property last, so the font is created and measured after the fields are
        ' initialised.
        TaillePolice = 10
    End Sub

#End Region

#Region " Déclaration des méthodes "

    ''' <summary>
    ''' Zeroes every byte but keeps the length.
    ''' </summary>
    Public Sub RemiseZero()
        If Me._TotalOctets Then
            For i As Integer = 0 To Me._Valeur.Length - 1
                Me._Valeur(i) = 0
            Next
        End If
        AfficherTexte()
    End Sub

#End Region

#Region " Déclaration des méthodes privées "

    Private Sub CalculerValeur()
        If Me._TotalOctets = 0 Then
            Return
        End If
        ' _Nombre stays within 0 to 255 because OnKeyPress keeps only its low four bits before
        ' adding a digit.
        Me._Valeur(Me._Index) = Me._Nombre
        AfficherTexte()
    End Sub

    ''' <summary>
    ''' Rebuilds the text from _Valeur, then reselects the current byte because replacing the text
    ''' loses the selection.
    ''' </summary>
    Private Sub AfficherTexte()

        Dim MyString As StringBuilder

        If Me._TotalOctets = 0 Then
            MyBase.Text = ""
        Else
            MyString = New StringBuilder(BitConverter.ToString(Me._Valeur))
            MyString.Replace("-"c, " "c)

            If Me._OctetsParLigne <> 0 Then

                ' Each byte takes 3 characters, so the space that ends a line is at 3n - 1. It
                ' becomes a two-character CrLf, which shifts the rest by one, hence the extra i +=
                ' 1. With 2 bytes per line, "01 02 03 04" becomes "01 02", a line break, then "03
                ' 04".
                ' The loop bound is fixed at the start, so it counts the characters the line breaks
                ' will add, one per full line before the last.
                Dim longueurParLigne As Integer = Me._OctetsParLigne * 3
                For i As Integer = longueurParLigne - 1 To MyString.Length - 1 + (Me._TotalOctets - 1) \ Me._OctetsParLigne Step longueurParLigne
                    MyString.Replace(" ", vbCrLf, i, 1)
                    i += 1
                Next

            End If

            MyBase.Text = MyString.ToString
        End If

        SelectionnerChamps()

    End Sub

    Private Sub MesurerLargeurCaracteres()

        Dim Paragraphe As Graphics = Me.CreateGraphics
        Dim Typographe As StringFormat
        Dim LargeurBarreDefilement As Integer
        Dim LargeurFenetre As Integer

        Paragraphe.TextRenderingHint = TextRenderingHint.AntiAlias
        Typographe = New StringFormat(StringFormat.GenericTypographic)
        ' Without MeasureTrailingSpaces, the trailing space of "00 " would not be counted.
        Typographe.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

        _TailleOctet = Paragraphe.MeasureString("00 ", Me.Font, Me.Width, Typographe)

        If Not MyBase.Multiline Then
            LargeurBarreDefilement = 0
        Else
            LargeurBarreDefilement = SystemInformation.VerticalScrollBarWidth + 3
        End If

        ' The minimum width holds one line of bytes, or all bytes when OctetsParLigne is 0, plus
        ' room for a scroll bar in multiline mode. For example, 8 bytes of 24.3 pixels on one line
        ' give 195.
        If Me._OctetsParLigne = 0 Then
            LargeurFenetre = CInt(Math.Ceiling(_TailleOctet.Width * _TotalOctets + LargeurBarreDefilement))
        Else
            LargeurFenetre = CInt(Math.Ceiling(_TailleOctet.Width * _OctetsParLigne + LargeurBarreDefilement))
        End If

        MyBase.MinimumSize = New Size(LargeurFenetre, 0)

        Paragraphe.Dispose()
        Typographe.Dispose()

    End Sub

    ''' <summary>
    ''' An index below 0 wraps to the last byte and one past the end wraps to the first, so every
    ''' movement can go round. _Nombre is reloaded from the selected byte.
    ''' </summary>
    Private Sub SelectionnerChamps()
        If Me._TotalOctets = 0 Then
            MyBase.Select(0, 0)
            Return
        End If
        If Me._Index < 0 Then
            Me._Index = Me._Valeur.Length - 1
        ElseIf Me._Index > (Me._Valeur.Length - 1) Then
            Me._Index = 0
        End If

        Me._Nombre = Me._Valeur(Me._Index)

        If Me._OctetsParLigne Then
            ' Each earlier line break adds one character. With 4 bytes per line, byte 5 starts at
            ' 5 * 3 + 1 = 16.
            MyBase.Select(Me._Index * 3 + Me._Index \ Me._OctetsParLigne, 2)
        Else
            MyBase.Select(Me._Index * 3, 2)
        End If
    End Sub

#End Region

#Region " Déclaration des méthodes de surcharge "

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' The first digit typed after focus replaces the byte.
        Me._ResetNombreSaisie = True
        SelectionnerChamps()
        HideCaret(MyBase.Handle)
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Dragging with a button held would extend the text selection, so it is set back to the
        ' current byte.
        If Not (Control.MouseButtons = MouseButtons.None) Then
            SelectionnerChamps()
            HideCaret(MyBase.Handle)
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Me._LectureSeule AndAlso Not Me._TotalOctets = 0 Then
            Dim oldValue As Integer = Me._Index
            ' With "00 " 24 pixels wide and 4 bytes per line, a click at X 60 on the second line
            ' selects byte 2 + 1 * 4 = 6. A click past the last byte wraps to byte 0.
            Dim eCol As Integer = Math.Floor(e.X / _TailleOctet.Width)
            Dim eRow As Integer = GetLineFromCharIndex(GetCharIndexFromPosition(e.Location))
            Me._Index = eCol + (eRow * Me._OctetsParLigne)
            SelectionnerChamps()
            ' Clicking the byte already selected lets a half-typed value continue.
            If Not (oldValue = Me._Index) Then
                Me._ResetNombreSaisie = True
            End If
        End If
        HideCaret(MyBase.Handle)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        SelectionnerChamps()
        HideCaret(MyBase.Handle)
        MyBase.OnMouseUp(mevent)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Ctrl+C copies the shown text, spaces and line breaks included. Ctrl+V is taken only when
        ' the clipboard holds as many tokens as there are bytes, so pasting never changes the
        ' length.
        If e.Control Then
            If e.KeyCode = Keys.C Then
                Clipboard.SetText(Me.Text, TextDataFormat.Text)
            ElseIf e.KeyCode = Keys.V Then
                If Not Me._LectureSeule Then
                    Dim TexteClipboard As String
                    If Clipboard.ContainsText(TextDataFormat.Text) Then
                        TexteClipboard = Clipboard.GetText(TextDataFormat.Text)
                        If TexteClipboard.Split(New String() {"-", " ", vbCrLf}, StringSplitOptions.None).Length = Me._TotalOctets Then
                            Me.Text = TexteClipboard
                        End If
                    End If
                End If
            End If
        End If
        If Not Me._LectureSeule Then
            If Me._TotalOctets = 0 Then
                e.Handled = True
                e.SuppressKeyPress = True
            Else
                ' Hex digit keys go on to OnKeyPress. Every other key, Ctrl+C among them, is
                ' suppressed so the base TextBox never changes the text or the copy above.
                If Not e.Control AndAlso ((e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) _
                OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) _
                OrElse (e.KeyCode >= Keys.A AndAlso e.KeyCode <= Keys.F)) Then
                    e.Handled = False
                Else
                    If e.KeyCode = Keys.Up Then
                        ' Up and Down move by OctetsParLigne only when TotalOctets is larger than
                        ' it. Past either end the index wraps through SelectionnerChamps.
                        If Me._TotalOctets > Me._OctetsParLigne Then
                            Me._Index -= Me._OctetsParLigne
                            SelectionnerChamps()
                            Me._ResetNombreSaisie = True
                        End If
                    ElseIf e.KeyCode = Keys.Down Then
                        If Me._TotalOctets > Me._OctetsParLigne Then
                            Me._Index += Me._OctetsParLigne
                            SelectionnerChamps()
                            Me._ResetNombreSaisie = True
                        End If
                    ElseIf e.KeyCode = Keys.Delete Then
                        ' Delete clears the byte and stays on it, while Backspace clears it and
                        ' moves left.
                        Me._Nombre = 0
                        CalculerValeur()
                    ElseIf e.KeyCode = Keys.Back Then
                        Me._Nombre = 0
                        CalculerValeur()
                        Me._Index -= 1
                        SelectionnerChamps()
                        Me._ResetNombreSaisie = True
                    ElseIf e.KeyCode = Keys.Left Then
                        Me._Index -= 1
                        SelectionnerChamps()
                        Me._ResetNombreSaisie = True
                    ElseIf e.KeyCode = Keys.Right _
                    OrElse e.KeyCode = Keys.Space Then
                        Me._Index += 1
                        SelectionnerChamps()
                        Me._ResetNombreSaisie = True
                    End If
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
            End If
        Else
            ' In read-only mode every key is suppressed, after Ctrl+C above has run, so the base
            ' TextBox never edits the text.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Me._LectureSeule Then
            e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
            Dim nbr As Integer
            If Integer.TryParse(CStr(e.KeyChar), NumberStyles.HexNumber, CultureInfo.InvariantCulture, nbr) Then
                If Me._ResetNombreSaisie Then
                    Me._Nombre = nbr
                Else
                    ' Keeps the low digit and shifts it up, so 3A followed by 7 gives A7. The
                    ' index does not advance, so further digits keep shifting through the same
                    ' byte.
                    Me._Nombre = ((Me._Nombre And (15)) << 4) Or nbr
                End If
                Me._ResetNombreSaisie = False
                CalculerValeur()
            End If
            ' Every character is marked handled so the base TextBox never inserts it.
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

#End Region

End Class
End Namespace
