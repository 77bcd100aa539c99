Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports CameraRecorder
Imports CameraRecorder.My.Resources

''' <summary>
''' Caméra IP : le stand-in stubs/CameraStub (démarré par tests/run.sh sur 127.0.0.1:80 et 554,
''' utilisateur root et mot de passe des paramètres par défaut). Son adresse MAC n'est pas dans la
''' liste de FormMain : la vidéo est demandée par les tests eux-mêmes (Camera.LireVideoMjpg).
''' </summary>
Public Class CameraTests

    ''' <summary>
    ''' Password the local camera accepts; every test uses it except the one that passes "mauvais"
    ''' on purpose to get an HTTP refusal.
    ''' </summary>
    Private Const MOT_PASSE As String = "PASSWORD_PLACEHOLDER"

    ''' <summary>
    ''' La fenêtre principale (instance par défaut, celle que les dialogues utilisent), ses
    ''' paramètres pointés sur le stand-in et un fichier caméra temporaire.
    ''' </summary>
    Private Shared Function OuvrirFormMain() As FormMain
        Return Principale(Sub(p)
                              p.AdresseIp = "127.0.0.1"
                              p.Utilisateur = "root"
                              p.MotPasse = MOT_PASSE
                              p.Resolution = ""
                              ' A GUID in the name gives each test its own camera file in the temp
                              ' folder, so runs never share one; FermerFormMain deletes it.
                              p.FichierCamera = Path.Combine(Path.GetTempPath(), "CameraTests-" & Guid.NewGuid().ToString("N") & ".cam")
                          End Sub)
    End Function

    Private Shared Sub FermerFormMain(ByVal Main As FormMain)
        ' The camera connection is closed first so it stops before the window it reports to is
        ' released.
        Main.Camera.FermerConnexion()
        ' Dispose sans Close : pas de question "quitter ?".
        LibererPrincipale()
        ' Parametres is still read after the release to find the temporary camera file;
        ' File.Delete does nothing if the file was never created.
        File.Delete(Main.Parametres.FichierCamera)
    End Sub

    <Fact>
    Public Sub ConnexionCameraResolutionsPuisCameraNonValide()
        ' Validating the dialog saves the parameters into Settings.xml in the data folder, so its
        ' bytes are kept here and written back in Finally; it is only restored if it existed
        ' beforehand.
        Dim FichierParametres As String = Path.Combine(Syvivex.Fonctions.Fichier.ObtenirRepertoireData(), "Settings.xml")
        Dim Sauvegarde As Byte() = If(File.Exists(FichierParametres), File.ReadAllBytes(FichierParametres), Nothing)
        Dim Main As FormMain = OuvrirFormMain()
        Dim Etats As New List(Of String)
        Try
            Using Boites As New Fenetres
                ' Every change of the camera status label is recorded, so the first and last
                ' states can be checked after the modal dialog has returned.
                AddHandler Main.tsslCameraValeur.TextChanged, Sub() Etats.Add(Main.tsslCameraValeur.Text)
                ' Le dialogue est modal : dès que le bouton Résolution a rempli la liste depuis la
                ' caméra, on choisit 320x240 et on valide.
                Boites.Action = Sub(F)
                                    ' The action can be called for other windows, or before the
                                    ' list is filled; TryCast and the count of 3 entries keep it
                                    ' to the point where the camera has supplied its resolutions.
                                    Dim Dialogue As FormCamera = TryCast(F, FormCamera)
                                    If Dialogue IsNot Nothing AndAlso Dialogue.cbResolution.Items.Count = 3 Then
                                        Dialogue.cbResolution.SelectedItem = "320x240"
                                        Dialogue.btOK.PerformClick()
                                    End If
                                End Sub
                ' The click returns only once the modal dialog has closed, so the resolution
                ' assertion below sees what OK saved.
                Main.tsmiConnexionCamera.PerformClick()

                Assert.Equal("320x240", Main.Parametres.Resolution)
                ' The invalid-camera message comes after the connection, hence the wait; the
                ' status must go from connecting to disconnected, and the camera must end up not
                ' connected.
                Assert.True(Attendre(Function() Boites.Textes.Count > 0))
                Assert.Contains(lang.MessageCameraNonValide, Boites.Textes(0))
                Assert.Equal("127.0.0.1 (" & lang.ConnexionEnCours & ")", Etats.First())
                Assert.Equal("127.0.0.1 (" & lang.Deconnecte & ")", Etats.Last())
                Assert.False(Main.Camera.Connecte)
            End Using
        Finally
            FermerFormMain(Main)
            If Sauvegarde IsNot Nothing Then File.WriteAllBytes(FichierParametres, Sauvegarde)
        End Try
    End Sub

    <Fact>
    Public Sub VideoDirecteImagesEtBandePassante()
        Dim Main As FormMain = OuvrirFormMain()
        Try
            ' Connects directly and asks for video without going through FormMain; Timer1s is
            ' started because the images-per-second and bandwidth labels are read below.
            Main.Camera.Connexion("127.0.0.1", "root", MOT_PASSE)
            Main.Camera.LireVideoMjpg(10, 30, "320x240")
            Main.Timer1s.Start()

            Assert.True(Attendre(Function() Main.pbImage.Image IsNot Nothing AndAlso Val(Main.tsslImagesParSecondeValeur.Text) > 0))
            Assert.True(Main.tsbDirect.Checked)
            Assert.Equal("127.0.0.1 (" & lang.Connecte & ")", Main.tsslCameraValeur.Text)
            Assert.Equal(New Size(320, 240), Main.pbImage.Image.Size)
            ' Either decimal separator is accepted, so the check holds whatever the culture; a
            ' bandwidth of exactly 0.00 is rejected.
            Assert.Matches("^[0-9.,]+ Ko/s$", Main.tsslBandePassanteValeur.Text)
            Assert.NotEqual("0.00 Ko/s", Main.tsslBandePassanteValeur.Text)
            ' L'image affichée suit les images reçues.
            Dim Image As Image = Main.pbImage.Image
            ' Compares references: a new Image object must replace the one just read.
            Assert.True(Attendre(Function() Main.pbImage.Image IsNot Image))
            ' Au rythme demandé : une image par lecture d'en-tête et une par lecture d'image en
            ' donneraient la moitié.
            Dim Nombre As Integer = 0
            ' Images are counted by the length of each event's array because one event can carry
            ' several; Interlocked is used because the handler may run outside the test thread.
            AddHandler Main.Camera.ImagesRecues, Sub(s, e) Threading.Interlocked.Add(Nombre, e.ImagesRecues.Length)
            Attendre(3000)
            ' At the 10 per second asked for above, 3 s gives about 30 images; the range allows
            ' some slack at each end but rejects about 15, the halved rate.
            Assert.InRange(Nombre, 24, 31)
        Finally
            FermerFormMain(Main)
        End Try
    End Sub

    <Fact>
    Public Sub VideoMauvaisMotPasseMessageCodeHttp()
        Dim Main As FormMain = OuvrirFormMain()
        Try
            Using Boites As New Fenetres
                Main.Camera.Connexion("127.0.0.1", "root", "mauvais")
                ' With the wrong password the request is refused; the message must show the 401
                ' code and its reason, and the connection must be dropped.
                Main.Camera.LireVideoMjpg(5, 30)

                Assert.True(Attendre(Function() Boites.Textes.Count > 0))
                Assert.Contains(lang.MessageErreurReponseCamera, Boites.Textes(0))
                Assert.Contains("401 ""Unauthorized""", Boites.Textes(0))
                Assert.False(Main.Camera.Connecte)
            End Using
        Finally
            FermerFormMain(Main)
        End Try
    End Sub

    <Fact>
    Public Sub ControleCameraChaqueCommandeAttendLaReponse()
        Dim Main As FormMain = OuvrirFormMain()
        Try
            Using Boites As New Fenetres
                Main.Camera.Connexion("127.0.0.1", "root", MOT_PASSE)
                Main.tsmiControleCamera.PerformClick()
                ' The control window opened by the menu is the default instance, reached through
                ' the My.MyProject.Forms field.
                Dim Controle As FormCameraControle = CameraRecorder.My.MyProject.Forms.m_FormCameraControle
                ' Each click must set AttenteReponseCamera at once and clear it later, so a
                ' command is only sent once the previous response has come back.
                Dim Cliquer = Sub(Bouton As Button)
                                  Bouton.PerformClick()
                                  Assert.True(Controle.AttenteReponseCamera)
                                  Assert.True(Attendre(Function() Not Controle.AttenteReponseCamera))
                              End Sub

                For Each Bouton As Button In {Controle.btHaut, Controle.btBas, Controle.btGauche, Controle.btDroite}
                    Cliquer(Bouton)
                Next
                ' Every entry of cbCommande is tried with plus and minus; the automatic button is
                ' only clicked for entries where it is shown.
                For Index As Integer = 0 To Controle.cbCommande.Items.Count - 1
                    Controle.cbCommande.SelectedIndex = Index
                    Cliquer(Controle.btPlus)
                    Cliquer(Controle.btMoins)
                    If Controle.btAutomatique.Visible Then Cliquer(Controle.btAutomatique)
                Next
                ' Pending messages are processed so that any error box raised by a late response
                ' is counted before the check.
                Application.DoEvents()
                ' Une requête que la caméra refuse donnerait un message d'erreur.
                Assert.Empty(Boites.Textes)
                Controle.Close()
                ' Closing the control window must uncheck its menu item.
                Assert.False(Main.tsmiControleCamera.Checked)
            End Using
        Finally
            FermerFormMain(Main)
        End Try
    End Sub

    <Fact>
    Public Sub DetectionMouvementRectanglesEtHeure()
        Dim Main As FormMain = OuvrirFormMain()
        Dim Detections As New List(Of Camera.EventArgsDetectionMouvement)
        Try
            ' Detections are added under a lock because the event may be raised outside the test
            ' thread while the test reads the list.
            AddHandler Main.Camera.DetectionMouvement, Sub(s, e)
                                                           SyncLock Detections
                                                               Detections.Add(e)
                                                           End SyncLock
                                                       End Sub
            Main.Camera.Connexion("127.0.0.1", "root", MOT_PASSE)
            Main.Camera.LireVideoMjpg(5, 30)

            ' Waits up to 15 s for two detections; the second one is examined below, not the
            ' first.
            Assert.True(Attendre(Function() Detections.Count >= 2, 15000))
            Assert.Equal(Syvivex.Connexion.TcpClient.EnumConnexion.Connecte, Main.Camera.DetectionMouvementConnecte)
            Dim Detection As Camera.EventArgsDetectionMouvement = Detections(1)
            ' Exactly one rectangle is expected; its size is a fraction of the image, 0.2 by 0.25,
            ' compared to three decimals, with its left edge anywhere from 0.05 to 0.75.
            Dim Rectangle As RectangleF = Assert.Single(Detection.Rectangles)
            Assert.Equal(0.2F, Rectangle.Width, 3)
            Assert.Equal(0.25F, Rectangle.Height, 3)
            Assert.InRange(Rectangle.Left, 0.05F, 0.75F)
            ' The detection time must fall within the last 20 s, with 1 s of slack after now.
            Assert.InRange(Detection.DateHeure, Date.Now.AddSeconds(-20), Date.Now.AddSeconds(1))
        Finally
            FermerFormMain(Main)
        End Try
    End Sub

End Class
