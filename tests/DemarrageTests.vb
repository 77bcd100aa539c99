Imports System.IO
Imports System.Reflection
Imports Syvivex.Fonctions

Public Class DemarrageTests

    <Fact>
    Public Sub DemarrageParLEcranAProposPuisFenetrePrincipale()
        Dim Donnees As String = Fichier.ObtenirRepertoireData()
        Dim FichierParametres As String = Path.Combine(Donnees, "Settings.xml")
        Dim FichierCam As String = Path.Combine(Path.GetTempPath(), "demarrage-" & Guid.NewGuid().ToString("N") & ".cam")
        File.WriteAllText(FichierParametres, "<?xml version=""1.0""?><Parametres><FichierCamera>" & FichierCam & "</FichierCamera><AdresseIp>127.0.0.1</AdresseIp><ImagesSeconde>7</ImagesSeconde></Parametres>")

        ' Démarrage comme le programme : pas encore de fenêtre principale.
        LibererPrincipale()
        CameraRecorder.My.MyProject.Forms.FormAPropos = Nothing
        Dim Splash As CameraRecorder.FormAPropos = CameraRecorder.My.MyProject.Forms.FormAPropos
        Dim Boites As New Fenetres
        Splash.Show()
        Try
            ' Ecran de démarrage : fondu d'ouverture, sans bouton OK.
            Assert.True(Splash.Opacity < 1.0)
            Assert.False(Splash.btOK.Visible)
            ' 3 s d'affichage, puis la fenêtre principale et le fondu de fermeture.
            Assert.True(Attendre(Function() Splash.IsDisposed OrElse Not Splash.Visible, 15000))
            Dim Principale As CameraRecorder.FormMain = CameraRecorder.My.MyProject.Forms.m_FormMain
            Assert.NotNull(Principale)
            Assert.True(Principale.Visible)
            Assert.Equal(7, Principale.Parametres.ImagesSeconde)
            Assert.True(Principale.FichierCamera.EstOuvert)
            Assert.True(File.Exists(FichierCam))
            ' Pas de dongle : version de démonstration, enregistrement impossible.
            Assert.NotEqual(0, CameraRecorder.ModuleDris.Dris.ret_code)
            Assert.Equal(CameraRecorder.My.Resources.lang.VersionDemonstration, Principale.tslLicence.Text)
            Assert.False(Principale.tsmiEnregistrer.Enabled)
            ' La caméra (le stand-in, adresse MAC non listée) est refusée : le message est attendu
            ' ici, non dans un test suivant.
            Assert.True(Attendre(Function() Boites.Textes.Any(Function(t) t.Contains(CameraRecorder.My.Resources.lang.MessageCameraNonValide))))

            ' Quitter écrit les paramètres.
            File.Delete(FichierParametres)
            GetType(CameraRecorder.FormMain).GetMethod("FormMain_FormClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Principale, New Object() {Principale, New FormClosingEventArgs(CloseReason.ApplicationExitCall, False)})
            Assert.Contains("<ImagesSeconde>7</ImagesSeconde>", File.ReadAllText(FichierParametres))
        Finally
            Boites.Dispose()
            CameraRecorder.My.MyProject.Forms.m_FormMain?.Camera.FermerConnexion()
            LibererPrincipale()
            If Not Splash.IsDisposed Then Splash.Dispose()
            For Each f In New String() {FichierCam, Path.ChangeExtension(FichierCam, ".dat")}
                If File.Exists(f) Then File.Delete(f)
            Next
        End Try
    End Sub

End Class
