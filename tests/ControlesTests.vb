Imports System.IO
Imports System.Reflection
Imports Syvivex.Controles

''' <summary>
''' Outils communs : fenêtre hôte, actions de l'utilisateur passées par les méthodes On* protégées
''' des contrôles, et lecture de ce que l'écran (Xvfb) affiche.
''' </summary>
Friend Module Fenetre

    ''' <summary>
    ''' Controls are stacked at x = 5 with 5 px gaps; for example, heights 20 and 30 put them at y =
    ''' 5 and y = 30. The 700 x 500 form sits at the screen origin, so client points map to known
    ''' screen positions, and the point 690,490 where tests park the pointer lies inside the form's
    ''' far corner.
    ''' </summary>
    Friend Function Afficher(ByVal ParamArray Controles() As Control) As Form
        Dim f As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0), .Size = New Size(700, 500)}
        Dim y As Integer = 5
        For Each c As Control In Controles
            c.Location = New Point(5, y)
            y += c.Height + 5
            f.Controls.Add(c)
        Next
        f.Show()
        ' Activating the form gives it focus, which the hint and focus checks rely on.
        f.Activate()
        Attendre()
        Return f
    End Function

    ''' <summary>Appelle la méthode protégée On* du contrôle (la redéfinition est appelée).</summary>
    Friend Sub Appeler(ByVal c As Control, ByVal Methode As String, ByVal e As EventArgs)
        ' The On* handlers are declared on Control, and invoking the virtual MethodInfo runs the
        ' control's override. Methods that Control lacks, such as OnNodeMouseClick, are then
        ' looked up on the control's own type, matched by the runtime type of the argument.
        Dim m As MethodInfo = GetType(Control).GetMethod(Methode, BindingFlags.Instance Or BindingFlags.NonPublic)
        If m Is Nothing Then m = c.GetType().GetMethod(Methode, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing)
        m.Invoke(c, {e})
    End Sub

    Friend Sub Touche(ByVal c As Control, ByVal k As Keys)
        ' Only KeyDown is sent, which suits navigation keys and shortcuts that produce no
        ' character.
        Appeler(c, "OnKeyDown", New KeyEventArgs(k))
    End Sub

    ''' <summary>Frappe au clavier : KeyDown puis KeyPress s'il n'a pas été supprimé.</summary>
    Friend Sub Taper(ByVal c As Control, ByVal Texte As String)
        For Each Car As Char In Texte
            ' The key code is the code of the uppercase character: 'a' gives 65, Keys.A, and '7'
            ' gives 55, Keys.D7. KeyPress still carries the original character, and it is skipped
            ' when KeyDown set SuppressKeyPress, as WinForms does.
            Dim Code As Keys = CType(AscW(Char.ToUpperInvariant(Car)), Keys)
            Dim Bas As New KeyEventArgs(Code)
            Appeler(c, "OnKeyDown", Bas)
            If Not Bas.SuppressKeyPress Then Appeler(c, "OnKeyPress", New KeyPressEventArgs(Car))
        Next
    End Sub

    Friend Function Souris(ByVal Bouton As MouseButtons, ByVal p As Point, Optional ByVal Delta As Integer = 0) As MouseEventArgs
        Return New MouseEventArgs(Bouton, 1, p.X, p.Y, Delta)
    End Function

    ''' <summary>Ce que l'écran montre du contrôle.</summary>
    Friend Function Ecran(ByVal c As Control) As Bitmap
        ' Refresh repaints synchronously, and the copy is taken from the screen, so it shows what
        ' is really displayed, overlapping windows included.
        c.Refresh()
        Attendre(200)
        Dim b As New Bitmap(c.Width, c.Height)
        Using g As Graphics = Graphics.FromImage(b)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size)
        End Using
        Return b
    End Function

    Friend Function Proche(ByVal a As Color, ByVal b As Color, Optional ByVal Ecart As Integer = 24) As Boolean
        ' Each of R, G and B must lie within Ecart, and alpha is ignored. With the default of 24,
        ' (240, 10, 5) matches red but (200, 0, 0) does not.
        Return Math.Abs(CInt(a.R) - b.R) <= Ecart AndAlso Math.Abs(CInt(a.G) - b.G) <= Ecart AndAlso Math.Abs(CInt(a.B) - b.B) <= Ecart
    End Function

    Friend Function Contient(ByVal b As Bitmap, ByVal Couleur As Color) As Boolean
        ' Stops at the first pixel within 8 of the colour; a bitmap with no pixels returns False.
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                If Proche(b.GetPixel(x, y), Couleur, 8) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>Action réelle au clavier / à la souris sur l'écran (xdotool).</summary>
    Friend Sub Xdotool(ByVal Arguments As String)
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False})
            ' Waiting for xdotool to exit means all its input events have been sent before the
            ' assertions run.
            p.WaitForExit()
        End Using
        Attendre()
    End Sub

End Module

Public Class ControlesTests

    Private Shared Function ImageTest(ByVal Largeur As Integer, ByVal Hauteur As Integer) As Bitmap
        Dim b As New Bitmap(Largeur, Hauteur)
        Using g As Graphics = Graphics.FromImage(b)
            ' The image is solid red, so any red pixel on screen comes from it.
            g.Clear(Color.Red)
        End Using
        Return b
    End Function

    <Fact>
    Public Sub PictureBoxZoomMoletteDeplacementEtCentrage()
        Dim pb As New PictureBox With {.Size = New Size(400, 250), .BackColor = Color.White}
        Dim Changements As Integer = 0
        AddHandler pb.ZoomChange, Sub(s) Changements += 1
        pb.Image = ImageTest(300, 200)
        Dim f = Afficher(pb)
        Try
            ' Zoom 50 % : l'image (150 x 100) est centrée dans la zone.
            pb.Zoom = 50
            ' At 50 % the 150 x 100 image spans x 125 to 275 and y 75 to 175 in the 400 x 250 box.
            ' So (200, 125) falls inside it, (100, 125) to its left and (200, 60) above it.
            Dim Vue = Ecran(pb)
            Assert.True(Proche(Vue.GetPixel(200, 125), Color.Red))
            Assert.True(Proche(Vue.GetPixel(100, 125), Color.White))
            Assert.True(Proche(Vue.GetPixel(200, 60), Color.White))

            ' Ctrl + molette vers l'avant, souris sur l'image : un pas de 25.
            Dim Centre = pb.PointToScreen(New Point(200, 125))
            pb.Focus()
            Xdotool($"mousemove {Centre.X} {Centre.Y} keydown ctrl")
            ' Button 4 is the X11 wheel-up click. Ctrl stays held across the separate xdotool
            ' calls until the keyup.
            Xdotool("click 4")
            Xdotool("keyup ctrl")
            Assert.Equal(75, pb.Zoom)
            ' Sans Ctrl, la molette ne zoome pas.
            Appeler(pb, "OnMouseWheel", Souris(MouseButtons.None, New Point(200, 125), 120))
            Assert.Equal(75, pb.Zoom)

            ' Bornes 5 - 1000 %, ZoomChange seulement quand la valeur change.
            Changements = 0
            ' 5000 is clamped to 1000 (first event) and setting 1000 again raises none. 1 is
            ' clamped to 5 (second event), and zooming out at 5 stays at 5 with no event, hence 2.
            pb.Zoom = 5000
            Assert.Equal(1000, pb.Zoom)
            pb.Zoom = 1000
            pb.Zoom = 1
            Assert.Equal(5, pb.Zoom)
            pb.ZoomArriere()
            Assert.Equal(5, pb.Zoom)
            Assert.Equal(2, Changements)

            ' Glisser la souris déplace l'image avec le pointeur.
            pb.Zoom = 200
            ' AutoScrollPosition is set with positive offsets and read back negated. Dragging from
            ' (200, 100) to (170, 60) moves the pointer by -30, -40, and the offsets grow from
            ' 100, 100 to 130, 140, read back as (-130, -140).
            pb.AutoScrollPosition = New Point(100, 100)
            Appeler(pb, "OnMouseDown", Souris(MouseButtons.Left, New Point(200, 100)))
            Appeler(pb, "OnMouseMove", Souris(MouseButtons.Left, New Point(170, 60)))
            Appeler(pb, "OnMouseUp", Souris(MouseButtons.Left, New Point(170, 60)))
            Assert.Equal(New Point(-130, -140), pb.AutoScrollPosition)
        Finally
            f.Dispose()
        End Try
    End Sub

    Private Shared Function Grille() As DataGridView
        ' Five rows r0 to r4 have a Tag equal to their index, so later checks show that moves and
        ' pastes carry each row's Tag with it.
        Dim g As New DataGridView With {.Size = New Size(400, 220), .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        g.AjouterColonnes({New DataGridView.Colonne("nom", "Nom"), New DataGridView.Colonne("valeur", "Valeur", 60, DataGridViewContentAlignment.MiddleRight)})
        For i As Integer = 0 To 4
            Dim n As Integer = g.Rows.Add("r" & i, i)
            g.Rows(n).Tag = i
        Next
        Return g
    End Function

    Private Shared Function Noms(ByVal g As DataGridView) As String
        Dim l As New List(Of String)
        For Each r As DataGridViewRow In g.Rows
            ' The row kept for user input is skipped, and each other row reads as name/Tag, for
            ' example "r2/2".
            If Not r.IsNewRow Then l.Add(r.Cells(0).Value & "/" & r.Tag)
        Next
        Return String.Join(" ", l)
    End Function

    <Fact>
    Public Sub DataGridViewSelectionClicDroitEtLignes()
        Dim g = Grille()
        Dim f = Afficher(g)
        Try
            ' Clic droit sur une ligne : elle seule est sélectionnée.
            Dim Cellule = g.GetCellDisplayRectangle(0, 3, False)
            ' The click lands 5 px inside the cell of column 0, row 3.
            Appeler(g, "OnMouseDown", Souris(MouseButtons.Right, New Point(Cellule.X + 5, Cellule.Y + 5)))
            Assert.Equal({3}, g.ObtenirIndexLignesSelectionnees())

            ' Sélection 1 et 3 (plus la nouvelle ligne, jamais rendue).
            g.ClearSelection()
            g.Rows(3).Selected = True
            g.Rows(1).Selected = True
            g.Rows(g.RowCount - 1).Selected = True
            Assert.Equal({1, 3}, g.ObtenirIndexLignesSelectionnees())

            ' Each selected row swaps with the one above: r1 goes over r0 and r3 over r2, and the
            ' selection follows to rows 0 and 2. DescendreLignes then reverses both moves.
            g.MonterLignes()
            Assert.Equal("r1/1 r0/0 r3/3 r2/2 r4/4", Noms(g))
            Assert.Equal({0, 2}, g.ObtenirIndexLignesSelectionnees())
            g.DescendreLignes()
            Assert.Equal("r0/0 r1/1 r2/2 r3/3 r4/4", Noms(g))

            g.CopierLignes()
            g.SupprimerLignes()
            Assert.Equal("r0/0 r2/2 r4/4", Noms(g))
            ' Rows 1 and 3 were copied and deleted. The paste without an index appends them after
            ' r4, and the paste at 0 inserts them at the top, giving r1 r3 r0 r2 r4 r1 r3.
            g.CollerLignes()
            g.CollerLignes(0)
            Assert.Equal("r1/1 r3/3 r0/0 r2/2 r4/4 r1/1 r3/3", Noms(g))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DataGridViewColonnesXml()
        Dim g = Grille()
        Dim Fichier As String = Path.GetTempFileName()
        Dim f = Afficher(g)
        Try
            g.ColonneLargeur(0, 77)
            g.EcrireColonnes(Fichier)

            Dim Lues = g.LireColonnes(Fichier)
            Assert.Equal({"nom", "valeur"}, Lues.Select(Function(c) c.Nom).ToArray())
            Assert.Equal(77, Lues(0).Largeur)
            ' The alignment given as the fourth Colonne argument survives the write and the read.
            Assert.Equal(DataGridViewContentAlignment.MiddleRight, Lues(1).Alignement)

            ' Une nouvelle grille se bâtit avec la disposition lue.
            Dim Autre As New DataGridView
            Autre.AjouterColonnes(Lues)
            Assert.Equal({"nom", "valeur"}, Autre.ObtenirNomsColonnes())
            Assert.Equal(77, Autre.Columns(0).Width)
            Autre.Dispose()
            ' A missing file returns Nothing rather than throwing.
            Assert.Null(g.LireColonnes(Fichier & ".absent"))
        Finally
            f.Dispose()
            File.Delete(Fichier)
        End Try
    End Sub

    <Fact>
    Public Sub ComboBoxTexteInformationImagesEtChargerItems()
        ' One combo shows a hint text; the other draws its items with images from an ImageList.
        Dim Indice As New Syvivex.Controles.ComboBox With {.Width = 200, .TexteInformation = "Choisir...", .ActiverTexteInformation = True}
        Dim Images As New Syvivex.Controles.ComboBox With {.Width = 200, .DrawMode = DrawMode.OwnerDrawFixed, .DropDownStyle = ComboBoxStyle.DropDownList, .BackColor = Color.White}
        Dim Liste As New ImageList
        Liste.Images.Add(ImageTest(16, 16))
        Images.ImageList = Liste
        ' Image index 0 refers to the red image added just above.
        Images.Items.Add(New ImageItem("Rouge", 0, 4))
        Images.SelectedIndex = 0
        Dim Autre As New System.Windows.Forms.TextBox
        Dim f = Afficher(Indice, Images, Autre)
        Try
            Dim Changements As Integer = 0
            ' The handler is attached before focus moves, so the zero count shows that neither
            ' showing nor clearing the hint raises TextChanged.
            AddHandler Indice.TextChanged, Sub() Changements += 1
            Autre.Focus()
            Attendre()
            Assert.Equal("Choisir...", Indice.Text)
            Indice.Focus()
            Attendre()
            Assert.Equal("", Indice.Text)
            Assert.Equal(0, Changements)

            ' L'élément choisi est dessiné avec son image.
            Assert.True(Contient(Ecran(Images), Color.Red))

            ' ChargerItems picks the named item. When that item is absent, the current item stays
            ' selected if the new list holds it ("deux"); otherwise index 0 is taken.
            Indice.ChargerItems({"un", "deux", "trois"}, "deux")
            Assert.Equal("deux", Indice.SelectedItem)
            Indice.ChargerItems({"a", "deux"}, "absent")
            Assert.Equal("deux", Indice.SelectedItem)
            Indice.ChargerItems({"b", "c"}, "absent")
            Assert.Equal(0, Indice.SelectedIndex)

            ' Chargé hors focus pendant que l'indice est affiché : l'élément choisi remplace l'indice.
            Indice.Text = ""
            Autre.Focus()
            Attendre()
            Assert.True(Indice.TexteInformationAffiche)
            Indice.ChargerItems({"un", "deux"}, "deux")
            Assert.Equal("deux", Indice.Text)
            Assert.False(Indice.TexteInformationAffiche)
            ' The text colour returns from the hint colour to CouleurTexte.
            Assert.Equal(Indice.CouleurTexte, Indice.ForeColor)
        Finally
            f.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Les designers règlent ItemHeight = 13 : en DrawMode.Normal, la liste ouverte montre quand
    ''' même le texte de ses éléments (Mono n'en écrit aucun dans une ligne plus basse que la police).
    ''' </summary>
    <Fact>
    Public Sub ComboBoxListeOuverteLisible()
        Dim Liste As New Syvivex.Controles.ComboBox With {.Width = 200, .ItemHeight = 13, .DropDownStyle = ComboBoxStyle.DropDownList, .ForeColor = Color.Red}
        Liste.Items.AddRange({"640x480", "320x240"})
        Dim f = Afficher(Liste)
        Try
            Liste.DroppedDown = True
            Attendre()
            ' This is a 40 px strip just under the combo, where the open list appears; red pixels
            ' there are item text, since ForeColor is red.
            Dim b As New Bitmap(Liste.Width, 40)
            Using g As Graphics = Graphics.FromImage(b)
                g.CopyFromScreen(Liste.PointToScreen(New Point(0, Liste.Height)), Point.Empty, b.Size)
            End Using
            Assert.True(Contient(b, Color.Red))
        Finally
            Liste.DroppedDown = False
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub FontComboBoxEtColorComboBox()
        Dim Polices As New FontComboBox With {.Width = 250, .ForeColor = Color.Blue}
        Dim Couleurs As New ColorComboBox With {.Width = 200}
        Dim f = Afficher(Polices, Couleurs)
        Try
            ' Les polices du système, la première choisie et écrite dans la zone.
            Assert.True(Polices.Items.Count > 0)
            Assert.Equal(0, Polices.SelectedIndex)
            ' Blue pixels in the box show that the selected font's name is drawn in ForeColor.
            Assert.True(Contient(Ecran(Polices), Color.Blue))

            Couleurs.Couleur = Color.Lime
            Assert.Equal(Color.Lime.ToArgb(), Couleurs.Couleur.ToArgb())
            Assert.Equal("Lime", Couleurs.Text)
            Assert.True(Contient(Ecran(Couleurs), Color.Lime))
            Couleurs.CouleursAfficher = ColorComboBox.EnumCouleursCharger.Couleurs16
            Assert.Equal(16, Couleurs.Items.Count)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ColorTextBoxSaisieHexa()
        Dim c As New ColorTextBox With {.Width = 120}
        Dim Changements As Integer = 0
        AddHandler c.ColorChanged, Sub() Changements += 1
        Dim f = Afficher(c)
        Try
            ' Frappe réelle : minuscules passées en majuscules, caractère non hexadécimal refusé.
            Dim Saisie = c.Controls(0).PointToScreen(New Point(5, 5))
            Xdotool($"mousemove {Saisie.X} {Saisie.Y} click 1 key ctrl+a BackSpace type --delay 50 1fz0")
            Assert.Equal("1F0", c.Text)
            Assert.Equal(Color.FromArgb(&H1F, 0, 0).ToArgb(), c.Color.ToArgb())
            ' At least one change is counted per accepted character, so at least 3 for "1F0".
            Assert.True(Changements >= 3)
            Assert.True(Contient(Ecran(c), Color.FromArgb(&H1F, 0, 0)))

            c.Color = Color.FromArgb(255, 128, 0)
            ' The colour (255, 128, 0) is shown as RRGGBB in upper-case hex.
            Assert.Equal("FF8000", c.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BoutonEtiquettePanneauxDessines()
        ' Both gradient colours are equal, so the fill is uniform and a single pixel decides. The
        ' mouse colours are blue, so OnMouseEnter must repaint the button in blue. The label,
        ' panel and flow panel use the same equal-colour setup.
        Dim b As New Syvivex.Controles.Button With {.Text = "OK", .Size = New Size(100, 40), .Couleur1 = Color.Red, .Couleur2 = Color.Red, .CouleurSouris1 = Color.Blue, .CouleurSouris2 = Color.Blue}
        Dim l As New Syvivex.Controles.Label With {.Text = "", .AutoSize = False, .Size = New Size(100, 30), .AppliquerDegrade = True, .Couleur1 = Color.Orange, .Couleur2 = Color.Orange}
        Dim p As New Syvivex.Controles.Panel With {.Size = New Size(100, 40), .UtiliserDegrade = True, .Couleur1 = Color.Blue, .Couleur2 = Color.Blue}
        Dim fl As New Syvivex.Controles.FlowLayoutPanel With {.Size = New Size(100, 40), .UtiliserDegrade = True, .Couleur1 = Color.Lime, .Couleur2 = Color.Lime}
        Dim gb As New Syvivex.Controles.GroupBox With {.Text = "Groupe", .Size = New Size(150, 60)}
        Dim Clics As Integer = 0
        AddHandler b.Click, Sub() Clics += 1
        Dim f = Afficher(b, l, p, fl, gb)
        Try
            Assert.True(Proche(Ecran(b).GetPixel(15, 20), Color.Red))
            Appeler(b, "OnMouseEnter", EventArgs.Empty)
            Assert.True(Proche(Ecran(b).GetPixel(15, 20), Color.Blue))
            Appeler(b, "OnClick", EventArgs.Empty)
            Assert.Equal(1, Clics)
            Assert.True(Proche(Ecran(l).GetPixel(50, 15), Color.Orange))
            Assert.True(Proche(Ecran(p).GetPixel(50, 20), Color.Blue))
            Assert.True(Proche(Ecran(fl).GetPixel(50, 20), Color.Lime))
            ' Le titre du groupe est écrit (pixels sombres en haut à gauche).
            Dim Vue = Ecran(gb)
            Dim Sombre As Boolean = False
            For x As Integer = 0 To 60
                For y As Integer = 0 To 15
                    ' Any pixel with brightness under 0.3 in the top-left 61 x 16 area counts as
                    ' title text.
                    If Vue.GetPixel(x, y).GetBrightness() < 0.3 Then Sombre = True
                Next
            Next
            Assert.True(Sombre)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub EtiquetteRepeinteParBande()
        ' Une bande repeinte seule (découverte par une autre fenêtre) reçoit les mêmes pixels que
        ' le dessin complet : dégradé, puis image et texte centrés.
        Dim Degrade As New Syvivex.Controles.Label With {.Size = New Size(100, 30), .AppliquerDegrade = True, .Couleur1 = Color.Red, .Couleur2 = Color.Blue}
        Dim Centre As New Syvivex.Controles.Label With {.Size = New Size(100, 30), .Text = "abc", .Image = ImageTest(16, 16), .TextAlign = ContentAlignment.MiddleCenter}
        ' Paints into a white bitmap clipped to Bande and passes Bande as the clip rectangle, as a
        ' partial repaint would. The top 10 rows of this painting must then match the full
        ' painting within the default tolerance.
        Dim Peindre = Function(l As Control, Bande As Rectangle) As Bitmap
                          Dim b As New Bitmap(l.Width, l.Height)
                          Using g As Graphics = Graphics.FromImage(b)
                              g.Clear(Color.White)
                              g.SetClip(Bande)
                              Appeler(l, "OnPaint", New PaintEventArgs(g, Bande))
                          End Using
                          Return b
                      End Function
        For Each l As Control In {Degrade, Centre}
            Dim Complet = Peindre(l, l.ClientRectangle)
            Dim Bande = Peindre(l, New Rectangle(0, 0, 100, 10))
            For x As Integer = 0 To 99
                For y As Integer = 0 To 9
                    ' The message names the label text and the pixel, so a failure points at the
                    ' spot that differs.
                    Assert.True(Proche(Complet.GetPixel(x, y), Bande.GetPixel(x, y)), l.Text & " " & x & "," & y)
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub Listes()
        Dim lb As New Syvivex.Controles.ListBox With {.Size = New Size(150, 60), .DrawMode = DrawMode.OwnerDrawFixed}
        Dim Liste As New ImageList
        Liste.Images.Add(ImageTest(16, 16))
        lb.ImageList = Liste
        lb.Items.Add(New ImageItem("avec image", 0))
        ' Index -1 gives an item with no image.
        lb.Items.Add(New ImageItem("sans", -1, 10))
        Dim lv As New Syvivex.Controles.ListView With {.Size = New Size(150, 60), .View = View.List, .CheckBoxes = True}
        lv.Items.Add("lv 1")
        Dim f = Afficher(lb, lv)
        Try
            Assert.True(Contient(Ecran(lb), Color.Red))
            ' Un clic sur le texte d'un élément coche sa case.
            Dim Texte As Rectangle = lv.Items(0).GetBounds(ItemBoundsPortion.Label)
            ' The click lands 2 px inside the label part of the first item's bounds.
            Appeler(lv, "OnMouseDown", Souris(MouseButtons.Left, New Point(Texte.X + 2, Texte.Y + 2)))
            Assert.True(lv.Items(0).Checked)
            ' Un second clic rapide arrive en double-clic (WM_LBUTTONDBLCLK) : il décoche la case.
            Dim Args As Object() = {Message.Create(lv.Handle, &H203, New IntPtr(1), New IntPtr(((Texte.Y + 2) << 16) Or (Texte.X + 2)))}
            lv.GetType().GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lv, Args)
            Assert.False(lv.Items(0).Checked)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TreeViewDevelopperEtSelection()
        Dim tv As New Syvivex.Controles.TreeView With {.Size = New Size(200, 150), .DevelopperNoeudReduireAutresNoeuds = True}
        Dim a = tv.Nodes.Add("A")
        a.Nodes.Add("A1").Nodes.Add("A11")
        Dim b = tv.Nodes.Add("B")
        b.Nodes.Add("B1")
        Dim f = Afficher(tv)
        Try
            tv.SelectedNode = a
            ' With DevelopperNoeudReduireAutresNoeuds set, selecting a node expands it, and
            ' selecting another node collapses the first.
            Assert.True(a.IsExpanded)
            tv.SelectedNode = b
            Assert.True(b.IsExpanded)
            Assert.False(a.IsExpanded)

            ' Un parent choisi passe la sélection à son premier enfant sans enfants.
            tv.EmpecherSelectionNoeudParent = True
            tv.SelectedNode = a
            ' A's first child A1 has a child of its own, so the selection goes down once more to
            ' the leaf A11.
            Assert.Equal("A11", tv.SelectedNode.Text)

            ' Le clic droit choisit le noeud.
            tv.EmpecherSelectionNoeudParent = False
            ' Right button, one click, at 0,0: only the node carried by the event args matters.
            Appeler(tv, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(b.Nodes(0), MouseButtons.Right, 1, 0, 0))
            Assert.Same(b.Nodes(0), tv.SelectedNode)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TabControlOngletDesactive()
        Dim tc As New Syvivex.Controles.TabControl With {.Size = New Size(300, 150)}
        tc.TabPages.Add("Un")
        tc.TabPages.Add("Deux")
        tc.TabPages.Add("Trois")
        Dim f = Afficher(tc)
        Try
            ' The pointer is parked in the form's far corner, away from the tabs, so hovering does
            ' not affect them.
            Cursor.Position = New Point(690, 490)
            tc.TabPages(1).Enabled = False
            tc.SelectedIndex = 1
            ' Selecting the disabled tab is refused and the index stays at 0.
            Assert.Equal(0, tc.SelectedIndex)
            tc.SelectedIndex = 2
            Assert.Equal(2, tc.SelectedIndex)
            ' La police change les en-têtes, pas le contenu des pages.
            tc.Font = New Font(tc.Font.FontFamily, 14)
            Assert.Equal(Control.DefaultFont.Size, tc.TabPages(0).Font.Size)
            ' Les onglets sont dessinés par le contrôle : l'onglet choisi (le 3e) dans sa couleur.
            tc.CouleursOngletsSelection.AddRange({Color.Gray, Color.Gray, Color.Magenta})
            Assert.True(Contient(Ecran(tc), Color.Magenta))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TextBoxIndiceChiffresEtLectureSeule()
        Dim tb As New Syvivex.Controles.TextBox With {.Width = 150, .TexteInformation = "Nom...", .ActiverTexteInformation = True}
        Dim Autre As New System.Windows.Forms.TextBox
        Dim f = Afficher(tb, Autre)
        Try
            Autre.Focus()
            Attendre()
            Assert.True(tb.TexteInformationAffiche)
            Assert.Equal("Nom...", tb.Text)
            Assert.Equal(Color.Gray.ToArgb(), tb.ForeColor.ToArgb())
            tb.Focus()
            Attendre()
            Assert.Equal("", tb.Text)

            tb.ActiverSaisieNumerique = True
            Dim Lettre As New KeyPressEventArgs("a"c), Chiffre As New KeyPressEventArgs("7"c)
            ' With numeric input on, Handled = True rejects the letter and the digit passes
            ' through.
            Appeler(tb, "OnKeyPress", Lettre)
            Appeler(tb, "OnKeyPress", Chiffre)
            Assert.True(Lettre.Handled)
            Assert.False(Chiffre.Handled)

            tb.ReadOnly = True
            Dim Frappe As New KeyEventArgs(Keys.B)
            Appeler(tb, "OnKeyDown", Frappe)
            ' In read-only mode the key is stopped at KeyDown, so no KeyPress follows.
            Assert.True(Frappe.SuppressKeyPress)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TextBoxCollerEtAnnulerUneSeuleFois()
        Dim tb As New Syvivex.Controles.TextBox With {.Width = 150}
        Dim f = Afficher(tb)
        Try
            ' Frappe réelle : Ctrl+V colle le texte une fois, Ctrl+Z annule ce collage.
            Clipboard.SetText("ab")
            Dim Saisie = tb.PointToScreen(New Point(5, 5))
            Xdotool($"mousemove {Saisie.X} {Saisie.Y} click 1 type --delay 50 x")
            ' Pasting "ab" after the typed "x" must insert it once, giving "xab"; Ctrl+Z then
            ' undoes only the paste.
            Xdotool("key ctrl+v")
            Assert.Equal("xab", tb.Text)
            ' The pointer is moved off the box after the keystroke.
            Xdotool("key ctrl+z mousemove 690 490")
            Assert.Equal("x", tb.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TextBoxAppendTextGardeLaPositionDuLecteur()
        Dim tb As New Syvivex.Controles.TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Size = New Size(300, 120)}
        Dim Autre As New System.Windows.Forms.TextBox
        Dim f = Afficher(tb, Autre)
        Try
            ' Forty lines overflow the 120 px box, so the view can scroll.
            For i As Integer = 1 To 40
                tb.AppendText("ligne " & i & vbCrLf)
            Next
            ' Le lecteur remonte au début du texte, la zone ayant le focus.
            tb.Focus()
            tb.Select(0, 0)
            tb.ScrollToCaret()
            Attendre()
            ' The screen Y of character 0 shows where the view is scrolled, and it must stay
            ' unchanged after an append while the box has focus.
            Dim Vue As Integer = tb.GetPositionFromCharIndex(0).Y
            tb.AppendText("ligne 41" & vbCrLf)
            Attendre()
            Assert.Equal(Vue, tb.GetPositionFromCharIndex(0).Y)
            Assert.EndsWith("ligne 41" & vbCrLf, tb.Text)

            ' Sans le focus, la zone suit la fin du texte.
            Autre.Focus()
            Attendre()
            tb.AppendText("ligne 42" & vbCrLf)
            Attendre()
            ' Without focus the append scrolls to the end, which moves character 0.
            Assert.NotEqual(Vue, tb.GetPositionFromCharIndex(0).Y)
        Finally
            f.Dispose()
        End Try
    End Sub

End Class
