Imports System.IO
Imports System.Drawing.Imaging
Imports System.Reflection
Imports CameraRecorder
Imports CameraRecorder.FichierCamera.Enregistrement
Imports Syvivex.Chronometre

''' <summary>
''' Banc commun : la fenêtre principale par défaut (celle que FormOptions et FormSynchronisation
''' lisent) sur un fichier caméra temporaire, derrière la vérification de licence. Settings.xml est
''' restitué à la fin, puisque OK l'écrit.
''' </summary>
Public MustInherit Class BancFormMain
    Implements IDisposable

    ''' <summary>
    ''' A unique folder per test instance. It holds the camera file and the exported JPEGs, and is
    ''' deleted in Dispose.
    ''' </summary>
    Protected ReadOnly Dossier As String = Path.Combine(Path.GetTempPath(), "signet-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Today at 10:00. Every image, passage and sync time in the tests is an offset in ms from it.
    ''' </summary>
    Protected ReadOnly T0 As DateTime = DateTime.Today.AddHours(10)
    Protected F As FormMain
    Private ReadOnly _Reglages As String = Path.Combine(Syvivex.Fonctions.Fichier.ObtenirRepertoireData(), "Settings.xml")
    ''' <summary>
    ''' Stays Nothing when Settings.xml did not exist. In that case Dispose restores nothing, and a
    ''' file written by OK remains.
    ''' </summary>
    Private ReadOnly _ReglagesSauves As Byte()

    Protected Sub New()
        Directory.CreateDirectory(Dossier)
        ' Saved before the form is built, so the bytes kept are the ones that were on disk before
        ' the test.
        If File.Exists(_Reglages) Then _ReglagesSauves = File.ReadAllBytes(_Reglages)
        ' Settings are set before Show. All record types are shown, and rows are sorted by time so
        ' row 0 is the earliest record. Channel 1, the one Passage uses by default, is active.
        F = Principale(Sub(p)
                           p.FichierCamera = Path.Combine(Dossier, "essai.cam")
                           p.FiltrerEnregistrement = EnumFlag.Tout
                           p.TrierEnregistrement = "DateHeure ASC"
                           p.ChronometreConnexion.TempsCourseHeureJour = True
                           p.EnregistrementSiPhotoCellule = True
                           p.CanauxActifs(1) = True
                       End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The grid selection is cleared first.
        F.dgvEnregistrementsFiltres.ClearSelection()
        ' Closes the camera file and drops the default form, so the folder can be deleted below.
        LibererPrincipale()
        CameraRecorder.My.MyProject.Forms.FormAPropos = Nothing
        ' Writes back the original settings, which OK in a dialog may have overwritten.
        If _ReglagesSauves IsNot Nothing Then File.WriteAllBytes(_Reglages, _ReglagesSauves)
        ' Deleted last, after the camera file has been closed.
        Directory.Delete(Dossier, True)
    End Sub

    ''' <summary>
    ''' Une image JPEG unie à l'heure donnée, comme la caméra la livre.
    ''' </summary>
    Protected Shared Function Image(ByVal DateHeure As DateTime, Optional ByVal Couleur As Color = Nothing) As Camera.ImageRecue
        Dim Recue As New Camera.ImageRecue(0, DateHeure)
        Using Bmp As New Bitmap(160, 120), g As Graphics = Graphics.FromImage(Bmp), Flux As New MemoryStream
            ' A Nothing Couleur is Color.Empty, so the default image is plain white.
            g.Clear(If(Couleur.IsEmpty, Color.White, Couleur))
            Bmp.Save(Flux, ImageFormat.Jpeg)
            Recue.Octets = Flux.ToArray
        End Using
        Return Recue
    End Function

    ''' <summary>
    ''' Images une par une toutes les 100 ms de T0 + De à T0 + A (ms), comme des lots successifs.
    ''' </summary>
    Protected Sub Filmer(ByVal De As Integer, ByVal A As Integer)
        ' Both ends are included: Filmer(0, 400) gives 5 images, and Filmer(0, 0) gives one. Each
        ' image goes in as its own batch.
        For Ms As Integer = De To A Step 100
            F.FichierCamera.EnregistrerImagesRecues({Image(T0.AddMilliseconds(Ms))})
        Next
        F.AfficherInfoImages()      ' comme Timer1s pendant l'enregistrement
        Application.DoEvents()
    End Sub

    Protected Function Appeler(ByVal Nom As String, ParamArray Arguments As Object()) As Object
        ' Invokes a private FormMain method by name. An exception it throws arrives wrapped in
        ' TargetInvocationException.
        Return GetType(FormMain).GetMethod(Nom, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, Arguments)
    End Function

    ''' <summary>
    ''' Passage tel que le système de chronométrage le remet au gestionnaire de FormMain, caméra
    ''' tenue pour connectée.
    ''' </summary>
    Protected Sub Passage(ByVal Ms As Integer, Optional ByVal Transpondeur As Integer = 0, Optional ByVal Canal As Byte = 1)
        ' Sets the private connected flag, so the handler treats the camera as connected.
        ' PassagesIgnores clears it to test the opposite case.
        GetType(Camera).GetField("_Connecte", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(F.Camera, True)
        Dim e As New EventArgsPassage With {.Canal = Canal, .Transpondeur = Transpondeur}
        ' Transpondeur 0 builds a photocell passage, with level 255 and the photocell time. Any
        ' other number sets only the transponder time.
        If Transpondeur = 0 Then
            e.Niveau = 255
            e.DateHeurePhotocellule = T0.AddMilliseconds(Ms)
        Else
            e.DateHeureTranspondeur = T0.AddMilliseconds(Ms)
        End If
        Appeler("Chronometre_PassageRecu", Nothing, e)
    End Sub

    ''' <summary>
    ''' Enregistrement sur passage, mémoire tampon de Tampon ms avant et après.
    ''' </summary>
    Protected Sub EnregistrerSurPassage(ByVal Tampon As Integer)
        F.FichierCamera.EnregistrerSiPassage = True
        F.FichierCamera.MemoireTamponAvantPassage = Tampon
        F.FichierCamera.MemoireTamponApresPassage = Tampon
    End Sub

    Protected Sub Selectionner(ParamArray Lignes As Integer())
        ' Clears the selection first, so only the listed rows end up selected. DoEvents then lets
        ' the grid's selection events run.
        F.dgvEnregistrementsFiltres.ClearSelection()
        For Each Ligne As Integer In Lignes
            F.dgvEnregistrementsFiltres.Rows(Ligne).Selected = True
        Next
        Application.DoEvents()
    End Sub

    Protected Function Cellule(ByVal Ligne As Integer, ByVal Colonne As DataGridViewColumn) As Object
        Return F.dgvEnregistrementsFiltres.Rows(Ligne).Cells(Colonne.Index).Value
    End Function

End Class

Public Class SignetTests
    Inherits BancFormMain

    ' --- Job 1 : signets, suppression, export ---

    <Fact>
    Public Sub SignetsExporterPuisSupprimerDepuisLaFin()
        ' Filmer(0, 300) below writes images 1 to 4, at 0 to 300 ms.
        F.FichierCamera.Enregistrer = True
        Filmer(0, 300)
        F.FichierCamera.AjouterSignet()             ' Signet : dernière image enregistrée (4)
        F.btDebut.PerformClick()
        F.tsbSignetImage.PerformClick()             ' Signet sur l'image affichée (1)
        F.tsmiAvancerImage.PerformClick()
        F.tsbSignetImage.PerformClick()             ' puis sur l'image 2
        ' Three rows, ordered by time: images 1, 2 and 4.
        Assert.Equal(3, F.dgvEnregistrementsFiltres.RowCount)

        Selectionner(0, 1, 2)
        F.FolderBrowserDialog.SelectedPath = Dossier
        ' The first modal form the menu opens is closed with OK. The output folder was preset just
        ' above.
        Repondre(F.tsmiSignetExporter, Sub(Dialogue) Dialogue.DialogResult = DialogResult.OK)
        ' Name of the export for image 1, at T0 with zero elapsed time. The last token is the
        ' image number.
        Dim Nom As String = Path.Combine(Dossier, T0.ToString("yyyy_MM_dd HH_mm_ss_fff") & " - 00_00_00_000 - 1.jpg")
        Assert.Equal(3, Directory.GetFiles(Dossier, "*.jpg").Length)
        Using Exportee As New Bitmap(Nom)
            ' The bottom-left pixel is darker than the plain white image, from the banner added at
            ' the bottom. The top-left pixel is still the white image.
            Assert.True(Exportee.GetPixel(2, Exportee.Height - 2).R < 200)   ' bandeau
            Assert.True(Exportee.GetPixel(2, 2).R > 240)                      ' image
        End Using

        Selectionner(0, 2)
        ' Answers Yes to the confirmation box raised by the delete.
        Using New Fenetres With {.Reponse = DialogResult.Yes}
            F.tsbSignetSupprimer.PerformClick()
        End Using
        Assert.Equal(1, F.dgvEnregistrementsFiltres.RowCount)
        ' Rows 0 and 2 were images 1 and 4, so only image 2 remains.
        Assert.Equal(2, F.FichierCamera(0).Index)
    End Sub

    <Fact>
    Public Sub ExportSauteImageIllisible()
        F.FichierCamera.Enregistrer = True
        Filmer(0, 0)
        ' Image 2 at T0 + 100 ms is built without setting its bytes, so it cannot be read as an
        ' image.
        F.FichierCamera.EnregistrerImagesRecues({New Camera.ImageRecue(3, T0.AddMilliseconds(100))})
        F.FichierCamera.ModifierSignet(1, EnumFlag.Signet)
        F.FichierCamera.ModifierSignet(2, EnumFlag.Signet)
        Selectionner(0, 1)
        F.FolderBrowserDialog.SelectedPath = Dossier
        Repondre(F.tsmiSignetExporter, Sub(Dialogue) Dialogue.DialogResult = DialogResult.OK)
        ' Both rows are selected, but only image 1 is exported. The unreadable image 2 is skipped
        ' without stopping the export.
        Assert.Equal({"1"}, Directory.GetFiles(Dossier, "*.jpg").Select(Function(Nom) Path.GetFileNameWithoutExtension(Nom).Split(" "c).Last))
    End Sub

    ' --- Job 2 : grille des enregistrements ---

    <Fact>
    Public Sub GrilleColonnesFiltreTriSelection()
        ' With no buffer, each marked time keeps only its own image among those filmed every 100
        ' ms.
        EnregistrerSurPassage(0)
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(200), 0, EnumFlag.Photocellule)
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(500), 42, EnumFlag.Transpondeur)
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(800), 0, EnumFlag.Signet)
        Filmer(0, 900)

        ' Icons read from private fields. Assert.Same then requires each cell to hold that exact
        ' object.
        Dim Icones = {"_ImagePhotocellule", "_ImageTranspondeur", "_ImageSignet"}.Select(Function(Nom) GetType(FormMain).GetField(Nom, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)).ToArray
        Assert.Equal(3, F.dgvEnregistrementsFiltres.RowCount)
        For Ligne As Integer = 0 To 2
            Assert.Same(Icones(Ligne), Cellule(Ligne, F.colType))
        Next
        Assert.Equal(42, Cellule(1, F.ColNumero))
        Assert.Equal(T0.AddMilliseconds(800), Cellule(2, F.colDateHeure))
        ' 800 - 200 = 600 ms, counted from the photocell passage at 200 ms.
        Assert.Equal(TimeSpan.FromMilliseconds(600), Cellule(2, F.colTemps))   ' depuis le 1er passage

        F.chkPhotocellule.Checked = False
        Assert.Equal(2, F.dgvEnregistrementsFiltres.RowCount)
        ' Unchecking Photocellule removes that row and drops its flag from the saved filter.
        Assert.Equal(CByte(EnumFlag.Signet Or EnumFlag.Transpondeur), F.Parametres.FiltrerEnregistrement)

        ' Row index -1 is the column header. A left click on ColNumero sorts by transponder
        ' number.
        Dim Clic As New DataGridViewCellMouseEventArgs(F.ColNumero.Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Appeler("dgvEnregistrementsFiltres_ColumnHeaderMouseClick", F.dgvEnregistrementsFiltres, Clic)
        Assert.Equal("Transpondeur ASC", F.Parametres.TrierEnregistrement)
        ' A second click on the same header switches the sort to DESC. Only that column shows a
        ' glyph.
        Appeler("dgvEnregistrementsFiltres_ColumnHeaderMouseClick", F.dgvEnregistrementsFiltres, Clic)
        Assert.Equal("Transpondeur DESC", F.Parametres.TrierEnregistrement)
        Assert.Equal(SortOrder.Descending, F.ColNumero.HeaderCell.SortGlyphDirection)
        Assert.Equal(SortOrder.None, F.colDateHeure.HeaderCell.SortGlyphDirection)
        ' In DESC order, the only non-zero number, 42, comes first.
        Assert.Equal(42, Cellule(0, F.ColNumero))

        Selectionner(0)
        ' Selecting a row moves the search to that record's time, 500 ms.
        Assert.Equal(T0.AddMilliseconds(500), F.Recherche.DateHeure)

        Selectionner(0, 1)
        ' The records stay selected across the refilter: the transponder at 500 ms and the
        ' bookmark at 800 ms, whatever rows they now occupy.
        F.chkPhotocellule.Checked = True
        Assert.Equal(3, F.dgvEnregistrementsFiltres.RowCount)
        Dim Choisis = F.dgvEnregistrementsFiltres.ObtenirIndexLignesSelectionnees().Select(Function(Ligne) F.FichierCamera(Ligne).DateHeure)
        Assert.Equal({T0.AddMilliseconds(500), T0.AddMilliseconds(800)}, Choisis.OrderBy(Function(d) d))
    End Sub

    ' --- Job 3 : enregistrement sur passage ---

    <Fact>
    Public Sub PassagesDuChronometreDeviennentEnregistrements()
        ' Without this option, the transponder passage at 600 ms would be ignored.
        F.Parametres.EnregistrementSiTranspondeur = True
        EnregistrerSurPassage(100)
        Passage(300)
        Passage(600, 77)
        Filmer(0, 1000)

        ' With a 100 ms buffer, 300 gives 200 to 400 and 600 gives 500 to 700: 3 + 3 = 6 images.
        Assert.Equal(6, F.FichierCamera.NombreImages)   ' 200-400 et 500-700
        Assert.Equal(2, F.dgvEnregistrementsFiltres.RowCount)
        Assert.Equal(T0.AddMilliseconds(300), Cellule(0, F.colDateHeure))
        Assert.Equal(77, Cellule(1, F.ColNumero))
        Assert.Equal(CByte(EnumFlag.Transpondeur), F.FichierCamera(1).Flag)
    End Sub

    ''' <summary>
    ''' Deux fenêtres qui se chevauchent : le second passage tombe sur une image déjà écrite, qui
    ''' reçoit ses drapeaux au lieu d'une seconde copie.
    ''' </summary>
    <Fact>
    Public Sub PassageDansUneFenetreDejaEcriteMarqueLImageExistante()
        ' A 200 ms buffer gives the passage at 500 the window 300 to 700, and the one at 600 the
        ' window 400 to 800.
        EnregistrerSurPassage(200)
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(500), 0, EnumFlag.Photocellule)
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(600), 9, EnumFlag.Transpondeur)
        Filmer(0, 1200)

        ' The union, 300 to 800, is 6 images. The shared images are not written twice.
        Assert.Equal(6, F.FichierCamera.NombreImages)   ' 300-800
        Assert.Equal(2, F.FichierCamera.NombreEnregistrementsFiltres)
        Assert.Equal(9, F.FichierCamera(1).Transpondeur)
    End Sub

    ''' <summary>
    ''' Une photocellule sur l'image déjà écrite d'un transpondeur garde son numéro.
    ''' </summary>
    <Fact>
    Public Sub PhotocelluleSurImageDUnTranspondeurGardeSonNumero()
        EnregistrerSurPassage(200)
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(500), 9, EnumFlag.Transpondeur)
        ' Same time as the transponder, so the photocell lands on that image rather than starting
        ' a new record.
        F.FichierCamera.EnregistrerMemoireTampon(T0.AddMilliseconds(500), 0, EnumFlag.Photocellule)
        Filmer(0, 1000)

        Assert.Equal(5, F.FichierCamera.NombreImages)   ' 300-700
        Assert.Equal(CByte(EnumFlag.Transpondeur Or EnumFlag.Photocellule), F.FichierCamera(0).Flag)
        Assert.Equal(9, F.FichierCamera(0).Transpondeur)
    End Sub

    <Fact>
    Public Sub SignetEnAttentePassageGardeSaFenetre()
        EnregistrerSurPassage(200)
        Filmer(0, 500)
        ' The bookmark takes the last image filmed, at 500 ms. Its window still needs the images
        ' at 600 and 700 filmed below.
        F.FichierCamera.AjouterSignet()
        Filmer(600, 1000)

        ' The full window, 300 to 700 ms, is 5 images, so the bookmark waited for the later
        ' images.
        Assert.Equal(5, F.FichierCamera.NombreImages)   ' 300-700
        Assert.Equal(T0.AddMilliseconds(500), F.FichierCamera(0).DateHeure)
    End Sub

    ''' <summary>
    ''' Canal inactif, transpondeur sans l'option, caméra déconnectée : aucun enregistrement.
    ''' </summary>
    <Fact>
    Public Sub PassagesIgnores()
        ' Channel 2 is inactive, so the photocell passage at 100 ms on channel 2 is ignored.
        F.Parametres.CanauxActifs(2) = False
        F.Parametres.EnregistrementSiTranspondeur = False
        EnregistrerSurPassage(0)
        Passage(100, 0, 2)
        Passage(200, 5)
        GetType(Camera).GetField("_Connecte", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(F.Camera, False)
        ' Invoked directly, because Passage would set the connected flag back to True.
        Appeler("Chronometre_PassageRecu", Nothing, New EventArgsPassage With {.Canal = 1, .Niveau = 255, .DateHeurePhotocellule = T0.AddMilliseconds(300)})
        ' The control passage, at 400 ms, is recorded now that the camera counts as connected
        ' again.
        Passage(400)    ' témoin
        Filmer(0, 500)

        ' With no buffer, only the image of the control passage at 400 ms is written.
        Assert.Equal(1, F.FichierCamera.NombreImages)
        Assert.Equal(T0.AddMilliseconds(400), F.FichierCamera.DateHeureDebut)
    End Sub

End Class
