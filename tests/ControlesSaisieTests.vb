Imports System.Net
Imports Syvivex.Controles

''' <summary>
''' Contrôles saisis champ par champ (date, durée, adresse IP, octets) : frappes de l'utilisateur
''' passées par OnKeyDown / OnKeyPress, boutons haut / bas, lecture seule.
''' </summary>
Public Class ControlesSaisieTests

    <Fact>
    Public Sub DateTimeControlSaisieParChamps()
        Dim d As New DateTimeControl With {.Width = 250, .Format = "dd/MM/yyyy HH:mm"}
        Dim Changements As Integer = 0
        AddHandler d.ValueChanged, Sub() Changements += 1
        Dim f = Afficher(d)
        Try
            d.Value = New Date(2024, 1, 31, 10, 20, 0)
            Assert.Equal("31/01/2024 10:20", d.Text)
            d.Focus()
            Appeler(d, "OnGotFocus", EventArgs.Empty)
            ' Jour 15, mois : flèche haut, heure 23 (champ suivant par Espace).
            Taper(d, "15")
            Touche(d, Keys.Right)
            d.UpButton()
            Touche(d, Keys.Space)
            Touche(d, Keys.Space)
            Taper(d, "23")
            Assert.Equal(New Date(2024, 2, 15, 23, 20, 0), d.Value)
            Assert.Equal("15/02/2024 23:20", d.Text)
            Assert.True(Changements >= 4)
            ' La minute passe de 59 à 0 par la flèche haut.
            Touche(d, Keys.Right)
            Taper(d, "59")
            Touche(d, Keys.Up)
            Assert.Equal(0, d.Value.Minute)

            d.ReadOnly = True
            Dim Avant = d.Value
            Taper(d, "1")
            d.DownButton()
            Assert.Equal(Avant, d.Value)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DateTimeControlMoisAvantJourEtMolette()
        Dim d As New DateTimeControl With {.Width = 250, .Format = "MM/dd/yyyy"}
        Dim f = Afficher(d)
        Try
            ' Mois avant jour : du 31 janvier, le mois suivant donne le dernier jour de février.
            d.Value = New Date(2024, 1, 31)
            Touche(d, Keys.Up)
            Assert.Equal(New Date(2024, 2, 29), d.Value)
            ' Un cran de molette avance le champ d'une unité, puis un clic après le texte choisit
            ' l'année.
            Appeler(d, "OnMouseWheel", Souris(MouseButtons.None, New Point(5, 5), 120))
            Assert.Equal(New Date(2024, 3, 29), d.Value)
            Appeler(d, "OnMouseDown", Souris(MouseButtons.Left, New Point(200, 5)))
            Touche(d, Keys.Up)
            Assert.Equal(New Date(2025, 3, 29), d.Value)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TimeSpanControlSaisieParChamps()
        Dim t As New TimeSpanControl With {.Width = 200}
        Dim Changements As Integer = 0
        AddHandler t.ValueChanged, Sub() Changements += 1
        Dim f = Afficher(t)
        Try
            Assert.Equal("00 : 00 : 00 . 000", t.Text)
            t.Focus()
            Appeler(t, "OnGotFocus", EventArgs.Empty)
            Taper(t, "12")
            Touche(t, Keys.Right)
            Taper(t, "34")
            Touche(t, Keys.Right)
            t.UpButton()
            Touche(t, Keys.Right)
            Taper(t, "250")
            Assert.Equal(New TimeSpan(0, 12, 34, 1, 250), t.Value)
            Assert.Equal("12 : 34 : 01 . 250", t.Text)
            Assert.True(Changements >= 4)

            ' Valeur négative refusée tant qu'elle n'est pas autorisée.
            t.Value = TimeSpan.FromMinutes(-5)
            Assert.Equal(TimeSpan.Zero, t.Value)
            t.AutoriserValeurNegatif = True
            t.Value = TimeSpan.FromMinutes(-5)
            Assert.Equal(TimeSpan.FromMinutes(-5), t.Value)

            t.ReadOnly = True
            t.UpButton()
            Assert.Equal(TimeSpan.FromMinutes(-5), t.Value)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TimeSpanControlTotauxSigneEtMolette()
        Dim t As New TimeSpanControl With {.Width = 200, .AutoriserValeurNegatif = True}
        Dim Changements As Integer = 0
        AddHandler t.ValueChanged, Sub() Changements += 1
        Dim f = Afficher(t)
        Try
            ' Le premier champ montre le total : 25 heures, 100 heures, 75 minutes.
            t.Value = New TimeSpan(1, 1, 2, 3)
            Assert.Equal(" 25 : 02 : 03 . 000", t.Text)
            t.Value = TimeSpan.FromHours(100)
            Assert.Equal(" 100 : 00 : 00 . 000", t.Text)
            ' Le signe (champ 0) change la valeur : ValueChanged est levé.
            Touche(t, Keys.OemMinus)
            Assert.Equal(TimeSpan.FromHours(-100), t.Value)
            Assert.Equal(1, Changements)
            ' Un cran de molette sur les heures les avance d'une seule unité.
            Touche(t, Keys.Right)
            Appeler(t, "OnMouseWheel", Souris(MouseButtons.None, New Point(5, 5), 120))
            Assert.Equal(TimeSpan.FromHours(-101), t.Value)
            t.Format = "mm : ss"
            t.Value = TimeSpan.FromMinutes(75)
            Assert.Equal(" 75 : 00", t.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub IpAddressControlSaisieParChamps()
        Dim ip As New IpAddressControl With {.Width = 200}
        Dim Changements As Integer = 0
        AddHandler ip.ValueChanged, Sub() Changements += 1
        Dim f = Afficher(ip)
        Try
            ip.Value = IPAddress.Parse("192.168.0.1")
            Assert.Equal("192 . 168 . 000 . 001", ip.Text)
            Assert.Equal(0, Changements)
            ip.Focus()
            Appeler(ip, "OnGotFocus", EventArgs.Empty)
            ' Trois chiffres saisis l'un après l'autre, puis champ suivant.
            Taper(ip, "127")
            Touche(ip, Keys.Right)
            Taper(ip, "25")
            Touche(ip, Keys.Space)
            Touche(ip, Keys.Space)
            ip.DownButton()
            Assert.Equal(IPAddress.Parse("127.25.0.0"), ip.Value)
            Assert.Equal(6, Changements)
            ' Plus de 255 : la saisie repart du dernier chiffre ; 0 - 1 passe à 255.
            Touche(ip, Keys.Left)
            Taper(ip, "999")
            Assert.Equal(IPAddress.Parse("127.25.9.0"), ip.Value)
            Touche(ip, Keys.Delete)
            Touche(ip, Keys.Down)
            Assert.Equal(IPAddress.Parse("127.25.255.0"), ip.Value)

            ip.ReadOnly = True
            Taper(ip, "1")
            ip.UpButton()
            Assert.Equal(IPAddress.Parse("127.25.255.0"), ip.Value)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ByteTextBoxSaisieHexa()
        Dim b As New ByteTextBox With {.OctetsParLigne = 4}
        b.TotalOctets = 6
        Dim f = Afficher(b)
        Try
            b.Multiline = True
            b.Size = New Size(200, 60)
            Assert.Equal("00 00 00 00" & vbCrLf & "00 00", b.Text)
            b.Focus()
            Appeler(b, "OnGotFocus", EventArgs.Empty)
            Taper(b, "a5")
            Touche(b, Keys.Right)
            Taper(b, "f")
            Touche(b, Keys.Down)
            Taper(b, "1")
            Assert.Equal(New Byte() {&HA5, &HF, 0, 0, 0, 1}, b.Value)
            Assert.Equal("A5 0F 00 00" & vbCrLf & "00 01", b.Text)

            b.Text = "01-02-FF"
            Assert.Equal(New Byte() {1, 2, 255}, b.Value)
            b.ReadOnly = True
            Taper(b, "7")
            Assert.Equal(New Byte() {1, 2, 255}, b.Value)
            ' Frappe réelle : le TextBox de base n'édite pas non plus le texte affiché.
            Dim Saisie = b.PointToScreen(New Point(5, 5))
            Xdotool($"mousemove {Saisie.X} {Saisie.Y} click 1 type --delay 50 zq")
            Xdotool("key Delete BackSpace mousemove 690 490")
            Assert.Equal("01 02 FF", b.Text)
            b.RemiseZero()
            Assert.Equal(New Byte() {0, 0, 0}, b.Value)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ByteTextBoxLignesEtCollage()
        Dim b As New ByteTextBox With {.OctetsParLigne = 2}
        Dim f = Afficher(b)
        Try
            b.Multiline = True
            ' 16 octets à 2 par ligne : 8 lignes ; le texte affiché, relu ou collé, redonne les octets.
            b.Text = "00 01 02 03 04 05 06 07 08 09 0A 0B 0C 0D 0E 0F"
            Assert.EndsWith("0A 0B" & vbCrLf & "0C 0D" & vbCrLf & "0E 0F", b.Text)
            Dim Affiche As String = b.Text
            b.Text = Affiche
            Assert.Equal(Affiche, b.Text)
            Touche(b, Keys.Control Or Keys.C)
            Assert.Equal(Affiche, Clipboard.GetText())
            b.RemiseZero()
            Touche(b, Keys.Control Or Keys.V)
            Assert.Equal(Affiche, b.Text)
            ' Sans octet, le collage est refusé.
            b.TotalOctets = 0
            Touche(b, Keys.Control Or Keys.V)
            Assert.Equal("", b.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

End Class
