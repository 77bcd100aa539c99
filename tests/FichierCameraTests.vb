Imports System.IO
Imports System.Reflection
Imports CameraRecorder

''' <summary>
''' Fichier caméra (index de 25 octets par enregistrement + fichier .dat) à travers FormMain :
''' menu Fichier, enregistrement, navigation, lecture, zoom et affichage. La vérification de
''' licence reste en place : les tests passent derrière en mettant FichierCamera.Enregistrer à True.
''' </summary>
Public Class FichierCameraTests : Implements IDisposable

    Private Const PAS_MS As Integer = 200

    Private ReadOnly _Dossier As String = Path.Combine(Path.GetTempPath(), "FichierCameraTests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _Debut As New Date(2024, 5, 6, 10, 0, 0, DateTimeKind.Local)

    Public Sub New()
        Directory.CreateDirectory(_Dossier)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dossier, True)
    End Sub

#Region "Outils"

    Friend Shared Function Jpeg(ByVal Numero As Integer, ByVal Largeur As Integer, ByVal Hauteur As Integer) As Byte()
        Using Bmp As New Bitmap(Largeur, Hauteur), g As Graphics = Graphics.FromImage(Bmp), Flux As New MemoryStream
            g.Clear(Color.FromArgb((Numero * 37) Mod 256, (Numero * 91) Mod 256, 120))
            g.DrawString("Image " & Numero, SystemFonts.DefaultFont, Brushes.White, 10, 10)
            Bmp.Save(Flux, Imaging.ImageFormat.Jpeg)
            Return Flux.ToArray
        End Using
    End Function

    ''' <summary>Images de tailles différentes, une toutes les 200 ms à partir de Debut.</summary>
    Private Function Images(ByVal Premier As Integer, ByVal Nombre As Integer) As Camera.ImageRecue()
        Dim Liste As New List(Of Camera.ImageRecue)
        For i As Integer = Premier To Premier + Nombre - 1
            Dim ImageRecue As New Camera.ImageRecue(0, _Debut.AddMilliseconds((i - 1) * PAS_MS))
            ImageRecue.Octets = Jpeg(i, 160 + 16 * (i Mod 3), 120)
            Liste.Add(ImageRecue)
        Next
        Return Liste.ToArray
    End Function

    ''' <summary>Fichier de N images écrit par FichierCamera comme pendant un enregistrement.</summary>
    Private Function CreerFichier(ByVal Nom As String, ByVal Nombre As Integer) As String
        Dim Fichier As String = Path.Combine(_Dossier, Nom)
        Dim FichierCamera As New FichierCamera
        FichierCamera.Ouvrir(Fichier, FileMode.CreateNew)
        FichierCamera.Enregistrer = True
        FichierCamera.EnregistrerImagesRecues(Images(1, Nombre))
        FichierCamera.Fermer()
        Return Fichier
    End Function

    Private Shared Function Appeler(ByVal Objet As Object, ByVal Nom As String, ByVal ParamArray Arguments() As Object) As Object
        ' Surcharge choisie par les types des arguments (ByRef compris, pour ProcessCmdKey).
        For Each Methode As MethodInfo In Objet.GetType.GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            Dim Parametres As ParameterInfo() = Methode.GetParameters
            If Methode.Name = Nom AndAlso Parametres.Length = Arguments.Length AndAlso Enumerable.Range(0, Arguments.Length).All(
                Function(i) If(Parametres(i).ParameterType.IsByRef, Parametres(i).ParameterType.GetElementType, Parametres(i).ParameterType).IsInstanceOfType(Arguments(i))) Then
                Return Methode.Invoke(Objet, Arguments)
            End If
        Next
        Throw New MissingMethodException(Nom)
    End Function

    ''' <summary>
    ''' FormMain comme au démarrage, le fichier caméra donné ouvert par son Load. Le minuteur du
    ''' splash (FormAPropos) est arrêté : il montrerait un second FormMain.
    ''' </summary>
    Private Shared Function CreerFormMain(ByVal Fichier As String) As FormMain
        Dim f As New FormMain
        f.Parametres.FichierCamera = Fichier
        f.Parametres.ImagesSeconde = 5
        f.Parametres.Zoom = 100
        f.Parametres.FiltrerEnregistrement = 0
        f.Parametres.AfficherTempsEcouleNavigation = False
        f.Show()
        Application.DoEvents()
        If CameraRecorder.My.MyProject.Forms.m_FormAPropos IsNot Nothing Then CameraRecorder.My.MyProject.Forms.m_FormAPropos.Timer.Stop()
        Return f
    End Function

    Private Shared Sub FermerFormMain(ByVal f As FormMain)
        f.FichierCamera.Fermer()
        f.Dispose()
    End Sub

#End Region

#Region "Tâches"

    ''' <summary>
    ''' Nouveau, Ouvrir, Renommer, Supprimer : ce que les gestionnaires du menu font après le
    ''' dialogue. Le titre et la barre d'état suivent ; Supprimer crée le fichier par défaut.
    ''' </summary>
    <Fact>
    Public Sub MenuFichier()
        Dim Existant As String = CreerFichier("existant.cam", 7)
        Dim Nouveau As String = Path.Combine(_Dossier, "nouveau.cam")
        Dim f As FormMain = CreerFormMain(Existant)
        Dim FichierDefaut As String = ""
        Try
            Assert.StartsWith(Existant & " - ", f.Text)
            Assert.Equal("7/7", f.tsslImagesValeur.Text)

            ' Nouveau (tsmiNouveau_Click après le SaveFileDialog).
            f.FichierCamera.Fermer()
            f.Parametres.FichierCamera = Nouveau
            Appeler(f, "OuvrirFichierCamera", FileMode.CreateNew)
            Assert.True(File.Exists(Nouveau) AndAlso File.Exists(Path.ChangeExtension(Nouveau, ".dat")))
            Assert.StartsWith(Nouveau & " - ", f.Text)
            Assert.Equal("0", f.tsslImagesValeur.Text)

            ' Ouvrir (tsmiOuvrir_Click après l'OpenFileDialog).
            f.FichierCamera.Fermer()
            f.Parametres.FichierCamera = Existant
            Appeler(f, "OuvrirFichierCamera", FileMode.OpenOrCreate)
            Assert.Equal(7, f.FichierCamera.NombreImages)
            Assert.Equal(Jpeg(7, 176, 120), f.Recherche.Octets)

            ' Renommer (tsmiRenomer_Click après le SaveFileDialog).
            Dim Renomme As String = Path.Combine(_Dossier, "renomme.cam")
            f.Parametres.FichierCamera = Renomme
            f.FichierCamera.Renomer(Renomme)
            Appeler(f, "AfficherInfoFichier")
            Assert.False(File.Exists(Existant))
            Assert.True(File.Exists(Path.ChangeExtension(Renomme, ".dat")))
            Assert.StartsWith(Renomme & " - ", f.Text)
            Assert.Equal(7, f.FichierCamera.NombreImages)

            ' Supprimer : Non garde le fichier, Oui le supprime et ouvre le fichier par défaut.
            Using Boites As New Fenetres With {.Reponse = DialogResult.No}
                f.tsmiSupprimer.PerformClick()
                Assert.True(File.Exists(Renomme))
                Boites.Reponse = DialogResult.Yes
                f.tsmiSupprimer.PerformClick()
            End Using
            ' Seul un fichier par défaut ouvert par ce test est effacé à la fin.
            If f.FichierCamera.EstOuvert Then FichierDefaut = f.Parametres.FichierCamera
            Assert.False(File.Exists(Renomme) OrElse File.Exists(Path.ChangeExtension(Renomme, ".dat")))
            Assert.True(File.Exists(FichierDefaut))
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Path.GetDirectoryName(FichierDefaut))
            Assert.StartsWith(FichierDefaut & " - ", f.Text)
        Finally
            FermerFormMain(f)
            If FichierDefaut <> "" Then
                File.Delete(FichierDefaut)
                File.Delete(Path.ChangeExtension(FichierDefaut, ".dat"))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Images reçues de la caméra pendant l'enregistrement : relues à l'identique (octets, heures,
    ''' tailles). L'arrêt demande confirmation seulement quand on le demande.
    ''' </summary>
    <Fact>
    Public Sub EnregistrementToutesImages()
        Dim Fichier As String = Path.Combine(_Dossier, "enregistrement.cam")
        Dim Recues As Camera.ImageRecue() = Images(1, 12)
        Dim f As FormMain = CreerFormMain(Fichier)
        Try
            f.FichierCamera.Enregistrer = True
            f.tsbDirect.Checked = True
            For i As Integer = 0 To 11 Step 4
                Appeler(f, "Camera_ImagesRecues", f, New Camera.EventArgsCameraImage(Recues.Skip(i).Take(4).ToArray))
            Next
            ' Direct : la dernière image reçue est affichée.
            Assert.Equal(160, f.pbImage.Image.Width)

            Using New Fenetres With {.Reponse = DialogResult.No}
                Appeler(f, "Enregistrer", True)
            End Using
            Assert.True(f.FichierCamera.Enregistrer)
            Appeler(f, "Enregistrer", False)
            Assert.False(f.FichierCamera.Enregistrer)
        Finally
            FermerFormMain(f)
        End Try

        Dim Relu As New FichierCamera
        Relu.Ouvrir(Fichier, FileMode.Open)
        Try
            Assert.Equal(12, Relu.NombreImages)
            For i As Integer = 1 To 12
                Dim Recherche As FichierCamera.Recherche = Relu.RechercherImage(i)
                Assert.Equal(Recues(i - 1).DateHeure, Recherche.DateHeure)
                Assert.Equal(Recues(i - 1).Octets, Recherche.Octets)
            Next
        Finally
            Relu.Fermer()
        End Try
    End Sub

    ''' <summary>
    ''' Curseur, Début/Fin, ±1 s, ±5 s, ±1 image (raccourcis de ProcessCmdKey), date-heure et temps
    ''' écoulé tapés + Entrée, molette, Lecture/Arrêt : image, cases et curseur restent ensemble.
    ''' </summary>
    <Fact>
    Public Sub NavigationLecture()
        Dim f As FormMain = CreerFormMain(CreerFichier("navigation.cam", 40))
        Dim Touche = Sub(Touches As Keys)
                         Dim Message As New Message
                         Appeler(f, "ProcessCmdKey", Message, Touches)
                     End Sub
        Dim Verifier = Sub(Index As Integer)
                           Assert.Equal(Index, f.Recherche.Index)
                           Assert.Equal(Index, f.tbIndexImage.Value)
                           Assert.Equal(_Debut.AddMilliseconds((Index - 1) * PAS_MS), f.dtDateHeureJour.Value)
                           Assert.Equal(TimeSpan.FromMilliseconds((Index - 1) * PAS_MS), f.tsTempsEcoule.Value)
                           Assert.Equal(Index & "/40", f.tsslImagesValeur.Text)
                           Assert.Equal(Jpeg(Index, 160 + 16 * (Index Mod 3), 120).Length, f.Recherche.Octets.Length)
                       End Sub
        Try
            ' À l'ouverture : la dernière image.
            Verifier(40)
            Touche(Keys.Control Or Keys.Home) : Verifier(1)
            Touche(Keys.Shift Or Keys.Right) : Verifier(6)
            Touche(Keys.Control Or Keys.Shift Or Keys.Right) : Verifier(31)
            Touche(Keys.Control Or Keys.Right) : Verifier(32)
            Touche(Keys.Control Or Keys.Left) : Verifier(31)
            Touche(Keys.Shift Or Keys.Left) : Verifier(26)
            Touche(Keys.Control Or Keys.Shift Or Keys.Left) : Verifier(1)
            Touche(Keys.Control Or Keys.End) : Verifier(40)
            f.btDebut.PerformClick() : Verifier(1)

            f.tbIndexImage.Value = 20 : Verifier(20)

            f.dtDateHeureJour.Value = _Debut.AddSeconds(3)
            Appeler(f, "dtDateHeureJour_KeyDown", f.dtDateHeureJour, New KeyEventArgs(Keys.Enter)) : Verifier(16)
            f.tsTempsEcoule.Value = TimeSpan.FromSeconds(5)
            Appeler(f, "tsTempsEcoule_KeyDown", f.tsTempsEcoule, New KeyEventArgs(Keys.Enter)) : Verifier(26)

            Appeler(f, "tbIndexImage_MouseWheel", f.tbIndexImage, New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120)) : Verifier(27)
            Appeler(f, "tbIndexImage_MouseWheel", f.tbIndexImage, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120)) : Verifier(26)

            ' Lecture à 5 images/s jusqu'à la fin, puis arrêt.
            f.tsmiLecture.PerformClick()
            Assert.Equal(200, f.TimerLecture.Interval)
            Attendre(700)
            Assert.InRange(f.tbIndexImage.Value, 27, 30)
            f.tsmiStop.PerformClick()
            Dim Arret As Integer = f.tbIndexImage.Value
            Attendre(400)
            Verifier(Arret)
            Assert.False(f.tsmiLecture.Checked)
        Finally
            FermerFormMain(f)
        End Try
    End Sub

    ''' <summary>
    ''' Zoom (avant/arrière, taille réelle, image entière, pleine largeur/hauteur, tapé avec "%"),
    ''' temps écoulé dans la navigation, bandeau date/temps sur l'image, figer le défilement.
    ''' </summary>
    <Fact>
    Public Sub ZoomAffichage()
        Dim f As FormMain = CreerFormMain(CreerFichier("zoom.cam", 3))
        Try
            Dim Image As Bitmap = f.pbImage.Image
            f.tsmiPleineLargeur.PerformClick()
            Assert.Equal(f.pbImage.Width * 100 \ Image.Width, f.pbImage.Zoom)
            f.tsmiPleineHauteur.PerformClick()
            Assert.Equal(f.pbImage.Height * 100 \ Image.Height, f.pbImage.Zoom)
            f.tsmiImageEntiere.PerformClick()
            Assert.Equal(Math.Min(f.pbImage.Width * 100 \ Image.Width, f.pbImage.Height * 100 \ Image.Height), f.pbImage.Zoom)
            f.tsmiTailleReelle.PerformClick()
            Assert.Equal(100, f.pbImage.Zoom)
            f.tsbZoomAvant.PerformClick()
            Assert.Equal("125 %", f.tstZoom.Text)
            f.tsbZoomArriere.PerformClick()
            f.tsbZoomArriere.PerformClick()
            Assert.Equal(75, f.pbImage.Zoom)
            f.tstZoom.Text = "150 %"
            Appeler(f, "tstZoom_KeyPress", f.tstZoom, New KeyPressEventArgs(ChrW(13)))
            Assert.Equal(150, f.pbImage.Zoom)

            f.tsmiAfficherTempsEcouleNavigation.PerformClick()
            Assert.Equal("00:00:00.400", f.lblImageFin.Text)
            f.tsmiAfficherTempsEcouleNavigation.PerformClick()
            Assert.Equal(_Debut.AddMilliseconds(400).ToString("dd/MM/yyyy HH:mm:ss.fff"), f.lblImageFin.Text)

            ' Bandeau : bas de l'image assombri, texte blanc seulement si demandé.
            f.tsmiTailleReelle.PerformClick()
            Dim Blancs = Function() As Integer
                             Using Copie As New Bitmap(Image), g As Graphics = Graphics.FromImage(Copie)
                                 Appeler(f, "IncrusterLogo", g, Copie, "06/05/2024 10:00:00.400", "00:00:00.400")
                                 Dim n As Integer = 0
                                 For x As Integer = 0 To Copie.Width - 1
                                     For y As Integer = Copie.Height - 40 To Copie.Height - 1
                                         If Copie.GetPixel(x, y).R > 240 AndAlso Copie.GetPixel(x, y).B > 240 Then n += 1
                                     Next
                                 Next
                                 Return n
                             End Using
                         End Function
            Assert.True(Blancs() > 50)
            f.tsmiAfficherDateHeureSurImage.PerformClick()
            f.tsmiAfficherTempsEcouleSurImage.PerformClick()
            Assert.Equal(0, Blancs())
            f.tsmiAfficherDateHeureSurImage.PerformClick()
            f.tsmiAfficherTempsEcouleSurImage.PerformClick()

            f.tsmiFigerDefilementGrille.PerformClick()
            Assert.True(f.tsbFigerDefilementGrille.Checked AndAlso f.tsmiFigerDefilementGrille.Checked)
        Finally
            FermerFormMain(f)
        End Try
    End Sub

#End Region

#Region "Règles et erreurs"

    ''' <summary>
    ''' Index : enregistrement 0 de synchronisation, puis 25 octets par image (ticks, taille,
    ''' position dans le .dat, transpondeur, flag), positions contiguës dans le .dat.
    ''' </summary>
    <Fact>
    Public Sub FormatIndexEtDat()
        Dim Fichier As String = CreerFichier("format.cam", 5)
        Dim Index As Byte() = File.ReadAllBytes(Fichier)
        Dim Dat As Byte() = File.ReadAllBytes(Path.ChangeExtension(Fichier, ".dat"))
        Dim Recues As Camera.ImageRecue() = Images(1, 5)

        Assert.Equal(6 * 25, Index.Length)
        Assert.Equal(0L, BitConverter.ToInt64(Index, 0))
        Dim Position As Long = 0
        For i As Integer = 1 To 5
            Dim o As Integer = i * 25
            Assert.Equal(Recues(i - 1).DateHeure.Ticks, BitConverter.ToInt64(Index, o))
            Assert.Equal(Recues(i - 1).Octets.Length, BitConverter.ToInt32(Index, o + 8))
            Assert.Equal(Position, BitConverter.ToInt64(Index, o + 12))
            Assert.Equal(0, BitConverter.ToInt32(Index, o + 20))
            Assert.Equal(0, Index(o + 24))
            Assert.Equal(Recues(i - 1).Octets, Dat.Skip(CInt(Position)).Take(Recues(i - 1).Octets.Length).ToArray)
            Position += Recues(i - 1).Octets.Length
        Next
        Assert.Equal(Position, Dat.LongLength)
    End Sub

    ''' <summary>
    ''' Un index dont la longueur n'est pas un multiple de 25 est refusé : FormMain n'ouvre rien et
    ''' le titre ne montre pas de fichier. Un fichier vide ouvert : rien ne bouge.
    ''' </summary>
    <Fact>
    Public Sub IndexInvalideEtFichierVide()
        Dim Fichier As String = CreerFichier("tronque.cam", 2)
        Using Flux As New FileStream(Fichier, FileMode.Append)
            Flux.WriteByte(0)
        End Using
        Dim f As FormMain = CreerFormMain(Fichier)
        Try
            Assert.False(f.FichierCamera.EstOuvert)
            Assert.DoesNotContain(Fichier, f.Text)

            f.Parametres.FichierCamera = Path.Combine(_Dossier, "vide.cam")
            Appeler(f, "OuvrirFichierCamera", FileMode.CreateNew)
            Assert.True(f.FichierCamera.EstOuvert)
            For Each Touches As Keys In {Keys.Control Or Keys.Home, Keys.Shift Or Keys.Right, Keys.Control Or Keys.Right, Keys.Control Or Keys.End}
                Appeler(f, "ProcessCmdKey", New Message, Touches)
            Next
            f.tsTempsEcoule.Value = TimeSpan.FromSeconds(5)
            Appeler(f, "tsTempsEcoule_KeyDown", f.tsTempsEcoule, New KeyEventArgs(Keys.Enter))
            Appeler(f, "tbIndexImage_MouseWheel", f.tbIndexImage, New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120))
            f.tsmiLecture.PerformClick()
            Attendre(500)
            Assert.Null(f.Recherche)
            Assert.Null(f.pbImage.Image)
            Assert.Equal(0, f.tbIndexImage.Maximum)
            Assert.Equal(0, f.tbIndexImage.Value)
            Assert.False(f.TimerLecture.Enabled)
        Finally
            FermerFormMain(f)
        End Try
    End Sub

    ''' <summary>
    ''' Temps écoulé : mesuré depuis la synchronisation quand elle existe, sinon depuis la première
    ''' image ; la recherche par temps utilise la même référence.
    ''' </summary>
    <Fact>
    Public Sub TempsEcouleReference()
        Dim FichierCamera As New FichierCamera
        FichierCamera.Ouvrir(CreerFichier("temps.cam", 20), FileMode.Open)
        Try
            Assert.Equal(TimeSpan.FromSeconds(2), FichierCamera.ObtenirTempsEcoule(_Debut.AddSeconds(2)))
            Assert.Equal(11, FichierCamera.RechercherImage(TimeSpan.FromSeconds(2)).Index)

            FichierCamera.DateHeureSynchronisation = _Debut.AddSeconds(1)
            Assert.Equal(TimeSpan.FromSeconds(1), FichierCamera.ObtenirTempsEcoule(_Debut.AddSeconds(2)))
            Dim Recherche As FichierCamera.Recherche = FichierCamera.RechercherImage(TimeSpan.FromSeconds(2))
            Assert.Equal(16, Recherche.Index)
            Assert.Equal(TimeSpan.FromSeconds(2), Recherche.TempsEcoule)
        Finally
            FichierCamera.Fermer()
        End Try
    End Sub

    ''' <summary>
    ''' Renommer vers un nom existant remplace ce fichier et garde l'enregistrement en cours ;
    ''' Supprimer retire l'index et le .dat.
    ''' </summary>
    <Fact>
    Public Sub RenommerEtSupprimer()
        Dim Cible As String = CreerFichier("cible.cam", 1)
        Dim FichierCamera As New FichierCamera
        FichierCamera.Ouvrir(CreerFichier("source.cam", 3), FileMode.Open)
        FichierCamera.Enregistrer = True
        FichierCamera.Renomer(Cible)
        Assert.True(FichierCamera.Enregistrer)
        FichierCamera.EnregistrerImagesRecues(Images(4, 1))
        Assert.Equal(4, FichierCamera.NombreImages)
        Assert.False(File.Exists(Path.Combine(_Dossier, "source.cam")))

        FichierCamera.Supprimer()
        Assert.False(FichierCamera.EstOuvert)
        Assert.False(File.Exists(Cible) OrElse File.Exists(Path.ChangeExtension(Cible, ".dat")))
    End Sub

#End Region

End Class
