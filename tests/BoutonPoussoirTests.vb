Imports System.IO
Imports System.Threading
Imports CameraRecorder

''' <summary>
''' Bouton poussoir sur port série (issue 8). La paire de pty est faite par tests/run.sh (socat) :
''' le programme lit /dev/ttyUSB-bouton-test (un nom que Mono liste), le test écrit l'état du
''' bouton sur /tmp/bouton-test-dev ("1" appuyé, "0" relâché), comme le stand-in
''' stubs/BoutonPoussoirStub.
''' </summary>
Public Class BoutonPoussoirTests
    Implements IDisposable

    ''' <summary>
    ''' La fenêtre principale laissée est libérée : finalisée à la sortie de Mono, sa zone de zoom
    ''' (ToolStripTextBox) se mesurerait sans GDI+ et l'exception finirait le processus.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LibererPrincipale()
    End Sub

    Friend Const PORT As String = "/dev/ttyUSB-bouton-test"
    Private Const APPAREIL As String = "/tmp/bouton-test-dev"

    Friend Shared Sub Bouton(ByVal Etat As String)
        Using Fs As New FileStream(APPAREIL, FileMode.Open, FileAccess.Write)
            Fs.WriteByte(CByte(AscW(Etat)))
        End Using
    End Sub

    <Fact>
    Public Sub DialogueTestOkEtOuvertureParFormMain()
        Dim Main As FormMain = Principale()
        Main.Parametres.ActiverBoutonPoussoir = False
        Dim Etape As Integer = 0

        ' Menu Outils > Bouton poussoir : activer, choisir le pty, Tester (appui), OK.
        Using Boites As New Fenetres
            Boites.Action = Sub(F)
                                Dim D = TryCast(F, FormBoutonPoussoir)
                                If D Is Nothing OrElse Not D.Visible OrElse Not D.Enabled Then Return
                                If Etape = 0 Then
                                    Etape = 1
                                    D.chkActiver.Checked = True
                                    D.btRafraichirPortSerie.PerformClick()
                                    ' Le port du stand-in est choisi dans la liste, comme un utilisateur.
                                    D.cbPortSerie.SelectedItem = PORT
                                    D.btTester.PerformClick()
                                    Assert.False(D.Enabled)
                                    Bouton("1")
                                    Bouton("0")
                                ElseIf Etape = 1 AndAlso Boites.Titres.Count > 0 Then
                                    Etape = 2
                                    D.btOK.PerformClick()
                                End If
                            End Sub
            Main.tsmiConnexionBoutonPoussoir.PerformClick()
            Assert.Equal({CameraRecorder.My.Resources.lang.Information}, Boites.Titres.ToArray())
        End Using

        Try
            Assert.True(Main.Parametres.ActiverBoutonPoussoir)
            Assert.Equal(PORT, Main.Parametres.PortSerieBoutonPoussoir)
            Assert.True(Main.BoutonPoussoir.EstConnecte)
            Assert.True(Main.tsslBoutonPoussoirValeur.Visible)
            Assert.Equal(PORT & " (" & CameraRecorder.My.Resources.lang.Connecte & ")", Main.tsslBoutonPoussoirValeur.Text)
        Finally
            Main.BoutonPoussoir.FermerConnexion()
            Main.Parametres.ActiverBoutonPoussoir = False
            Parametres.Ecrire(Main.Parametres)
        End Try
    End Sub

    ''' <summary>
    ''' Quitter ferme le bouton poussoir, et sa lecture en attente finit avec le port : sinon la
    ''' fermeture l'attendrait 3 s et, sous Mono, le processus ne finirait pas.
    ''' </summary>
    <Fact>
    Public Sub QuitterFermeLePortSansLectureEnAttente()
        Dim Main As FormMain = Principale()
        Main.BoutonPoussoir.OuvrirConnexion(PORT, Syvivex.Controles.BoutonPoussoirRS232.EnumMode.Latchet)
        Assert.True(Main.BoutonPoussoir.EstConnecte)
        Dim Chrono As Stopwatch = Stopwatch.StartNew()
        Using New Fenetres With {.Reponse = DialogResult.Yes}
            Main.Close()
        End Using
        Assert.True(Main.IsDisposed)
        Assert.False(Main.BoutonPoussoir.EstConnecte)
        Assert.InRange(Chrono.ElapsedMilliseconds, 0, 2500)
    End Sub

    <Fact>
    Public Sub PortImpossibleAOuvrirMessageErreur()
        Dim Main As FormMain = Principale()
        Main.Parametres.ActiverBoutonPoussoir = True
        Main.Parametres.PortSerieBoutonPoussoir = "/tmp/bouton-absent"

        ' OK sans port listé garde le port enregistré ; FormMain l'ouvre et signale l'échec.
        Dim Boites As Fenetres = Repondre(Main.tsmiConnexionBoutonPoussoir, Sub(F)
                                                                            Dim D = DirectCast(F, FormBoutonPoussoir)
                                                                            D.cbPortSerie.Items.Clear()
                                                                            D.btOK.PerformClick()
                                                                        End Sub)
        Assert.True(Attendre(Function() Boites.Titres.Count > 0))
        Assert.Equal({CameraRecorder.My.Resources.lang.Erreur}, Boites.Titres.ToArray())
        Main.Parametres.ActiverBoutonPoussoir = False
        Parametres.Ecrire(Main.Parametres)
        Assert.False(Main.BoutonPoussoir.EstConnecte)
        Assert.Equal("/tmp/bouton-absent (" & CameraRecorder.My.Resources.lang.Deconnecte & ")", Main.tsslBoutonPoussoirValeur.Text)
    End Sub

    <Fact>
    Public Sub AppuiEnregistreEtSignetRelachementArrete()
        Dim Main As FormMain = Principale()
        Dim Fichier As String = Path.Combine(Path.GetTempPath(), "bouton-test.cam")
        Dim Jpeg As Byte()
        Using Bmp As New Bitmap(32, 24), Ms As New MemoryStream
            Bmp.Save(Ms, Imaging.ImageFormat.Jpeg)
            Jpeg = Ms.ToArray()
        End Using

        ' Derrière la licence : un fichier ouvert avec deux images enregistrées, enregistrement arrêté.
        Dim Cam As FichierCamera = Main.FichierCamera
        Cam.Fermer()
        For Each F As String In Directory.GetFiles(Path.GetTempPath(), "bouton-test.*")
            File.Delete(F)
        Next
        Cam.Ouvrir(Fichier, FileMode.OpenOrCreate)
        Cam.Enregistrer = True
        For i As Integer = 1 To 2
            Dim Img As New Camera.ImageRecue(Jpeg.Length, Date.Now.AddMilliseconds(i * 40))
            Jpeg.CopyTo(Img.Octets, 0)
            Cam.EnregistrerImagesRecues({Img})
        Next
        Cam.Enregistrer = False
        Cam.Filtre = FichierCamera.Enregistrement.EnumFlag.Tout
        Assert.Equal(0, Cam.NombreEnregistrementsFiltres)

        Main.BoutonPoussoir.OuvrirConnexion(PORT, Syvivex.Controles.BoutonPoussoirRS232.EnumMode.Latchet)
        Try
            Bouton("1")
            Assert.True(Attendre(Function() Cam.Enregistrer))
            Assert.True(Main.tsbEnregistrer.Checked)
            Assert.Equal(1, Cam.NombreEnregistrementsFiltres)
            Assert.Equal(CByte(FichierCamera.Enregistrement.EnumFlag.Signet), Cam(0).Flag And CByte(FichierCamera.Enregistrement.EnumFlag.Signet))
            Bouton("0")
            Assert.True(Attendre(Function() Not Cam.Enregistrer))
        Finally
            Main.BoutonPoussoir.FermerConnexion()
            Cam.Fermer()
        End Try
    End Sub

End Class
