Imports System.IO
Imports System.Threading
Imports Syvivex.Fonctions

''' <summary>
''' FTP contre un vrai serveur vsftpd que tests/run.sh démarre : 127.0.0.1:2121, compte ftptest,
''' racine /tmp/lib-ftp.
''' </summary>
Public Class FtpTests
    Implements IDisposable

    ''' <summary>
    ''' Local path of the server root: the tests put files there and read them back directly to
    ''' check what the FTP calls did on the server, so server path "/envoi.bin" is the file RACINE
    ''' &amp; "/envoi.bin".
    ''' </summary>
    Private Const RACINE As String = "/tmp/lib-ftp"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty local folder. The
    ''' constructor creates it and Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly _Local As String = Path.Combine(Path.GetTempPath(), "lib-ftp-local-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_Local)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Local, True)
    End Sub

    ''' <summary>
    ''' The optional password lets FtpTesterConnexion build a client that the server refuses
    ''' ("mauvais"), with every other setting the same.
    ''' </summary>
    Private Shared Function Connexion(Optional MotPasse As String = "ftptest") As FTP
        Return New FTP("127.0.0.1", 2121, "ftptest", MotPasse, 10, True)
    End Function

    ''' <summary>
    ''' Lance une commande et attend ResultatCommande : (code, réponse du serveur).
    ''' </summary>
    Private Shared Function Executer(Ftp As FTP, Commande As Action) As Tuple(Of Integer, String)
        ' The handler writes Resultat on the thread that raises the event. It is read only after
        ' WaitOne returns.
        Dim Resultat As Tuple(Of Integer, String) = Nothing
        Dim Signal As New ManualResetEvent(False)
        Dim Gestionnaire As FTP.ResultatCommandeEventHandler = Sub(Code, Reponse)
                                                                   Resultat = Tuple.Create(Code, Reponse)
                                                                   Signal.Set()
                                                               End Sub
        ' The handler is attached before the command runs, so a result raised at once is not lost.
        AddHandler Ftp.ResultatCommande, Gestionnaire
        Commande()
        Assert.True(Signal.WaitOne(20000), "pas de ResultatCommande")
        ' Detached so a later Executer on the same client does not also set this call's Signal and
        ' Resultat.
        RemoveHandler Ftp.ResultatCommande, Gestionnaire
        ' Once the result has come, the client must no longer report a connection in progress.
        Assert.False(Ftp.ConnexionEnCours)
        Return Resultat
    End Function

    ''' <summary>
    ''' À la première progression, FermerConnexion est lancé à part ; la fonction rendue donne
    ''' sa tâche (Nothing avant).
    ''' </summary>
    Private Shared Function FermerALaPremiereProgression(Ftp As FTP) As Func(Of Task)
        ' Stays Nothing until the first progression. The returned function reads it at call time,
        ' so a caller can poll it until it is set.
        Dim Annulation As Task = Nothing
        AddHandler Ftp.Progression, Sub(p)
                                        If Annulation Is Nothing Then
                                            ' Only the first progression starts FermerConnexion,
                                            ' on a pool thread. Later progressions find Annulation
                                            ' already set and do nothing.
                                            Annulation = Task.Run(Sub() Ftp.FermerConnexion())
                                            ' Blocks the thread that raised the progression for
                                            ' 300 ms, so the close takes place while the transfer
                                            ' is still under way.
                                            Thread.Sleep(300)
                                        End If
                                    End Sub
        Ftp.AfficherProgression = True
        Return Function() Annulation
    End Function

    ''' <summary>
    ''' With Taille 0 it only returns the path. That path is used both as a download target and to
    ''' re-read a file written earlier, as Local("a.bin") does after the upload.
    ''' </summary>
    Private Function Local(Nom As String, Optional Taille As Integer = 0, Optional Graine As Integer = 1) As String
        Dim Fichier = Path.Combine(_Local, Nom)
        If Taille > 0 Then
            ' The VB bound Taille - 1 gives exactly Taille bytes.
            Dim Octets(Taille - 1) As Byte
            ' A seeded Random makes the content repeatable. Seed 2 gives b.bin bytes unlike a.bin,
            ' so replacing the target can be detected.
            Call New Random(Graine).NextBytes(Octets)
            File.WriteAllBytes(Fichier, Octets)
        End If
        Return Fichier
    End Function

    ''' <summary>
    ''' Envoi par un .tmp renommé ensuite, remplacement d'un fichier présent (et d'un .tmp
    ''' oublié), puis téléchargement.
    ''' </summary>
    <Fact>
    Public Sub FtpEnvoyerEtTelecharger()
        Dim Ftp = Connexion()
        ' Removes a target left by an earlier run, so the comparison below cannot pass on stale
        ' data.
        File.Delete(RACINE & "/envoi.bin")

        Dim R = Executer(Ftp, Sub() Ftp.EnvoyerFichiers(Local("a.bin", 5000), "/envoi.bin"))
        ' Item1 > 0 means success. Item2, the server log, is shown if the check fails.
        Assert.True(R.Item1 > 0, R.Item2)
        Assert.Contains("UploadFile > /envoi.bin.tmp", R.Item2)
        Assert.Equal(File.ReadAllBytes(Local("a.bin")), File.ReadAllBytes(RACINE & "/envoi.bin"))
        Assert.False(File.Exists(RACINE & "/envoi.bin.tmp"))

        File.WriteAllText(RACINE & "/envoi.bin.tmp", "reste d'un essai")
        R = Executer(Ftp, Sub() Ftp.EnvoyerFichiers({Local("b.bin", 3000, 2)}, {"/envoi.bin"}))
        Assert.True(R.Item1 > 0, R.Item2)
        Assert.Contains("DeleteFile > /envoi.bin.tmp", R.Item2)
        ' The trailing NewLine separates the deletion of the target itself from the
        ' "/envoi.bin.tmp" line, which also starts with "/envoi.bin".
        Assert.Contains("DeleteFile > /envoi.bin" & Environment.NewLine, R.Item2)
        Assert.Equal(File.ReadAllBytes(Local("b.bin")), File.ReadAllBytes(RACINE & "/envoi.bin"))

        R = Executer(Ftp, Sub() Ftp.TelechargerFichiers("/envoi.bin", Local("retour.bin")))
        ' 226 is the FTP reply that closes a completed transfer.
        Assert.Equal(226, R.Item1)
        Assert.Equal(File.ReadAllBytes(Local("b.bin")), File.ReadAllBytes(Local("retour.bin")))

        R = Executer(Ftp, Sub() Ftp.TelechargerFichiers("/absent.bin", Local("absent.bin")))
        Assert.Equal(-1, R.Item1)
        Assert.NotEmpty(R.Item2)
    End Sub

    ''' <summary>
    ''' La progression couvre le total des fichiers, en pourcentages croissants jusqu'à 100 au
    ''' plus ; au téléchargement la taille vient de la liste détaillée du serveur.
    ''' </summary>
    <Fact>
    Public Sub FtpProgression()
        Dim Ftp = Connexion()
        Dim Pourcentages As New List(Of Integer)
        AddHandler Ftp.Progression, Sub(p) Pourcentages.Add(p)
        Ftp.AfficherProgression = True

        Dim R = Executer(Ftp, Sub() Ftp.EnvoyerFichiers({Local("p1.bin", 400000), Local("p2.bin", 400000, 2)}, {"/p1.bin", "/p2.bin"}))
        Assert.True(R.Item1 > 0, R.Item2)
        Assert.NotEmpty(Pourcentages)
        ' Compares the list with its sorted copy, so the percentages must never go down. Equal
        ' values are allowed.
        Assert.Equal(Pourcentages.OrderBy(Function(p) p), Pourcentages)
        Assert.InRange(Pourcentages.Last, 1, 100)

        Pourcentages.Clear()
        R = Executer(Ftp, Sub() Ftp.TelechargerFichiers({"/p1.bin", "/p2.bin"}, {Local("r1.bin"), Local("r2.bin")}))
        Assert.Equal(226, R.Item1)
        Assert.NotEmpty(Pourcentages)
        Assert.InRange(Pourcentages.Last, 1, 100)
        Assert.Equal(File.ReadAllBytes(Local("p2.bin")), File.ReadAllBytes(Local("r2.bin")))
    End Sub

    <Fact>
    Public Sub FtpTesterConnexion()
        Dim Ftp = Connexion()
        ' Gives "/sous/fichier.txt" an existing folder to be reduced to.
        Directory.CreateDirectory(RACINE & "/sous")

        Dim R = Executer(Ftp, Sub() Ftp.TesterConnexion("/"))
        Assert.True(R.Item1 > 0)
        Assert.Equal("", R.Item2)
        ' Un chemin de fichier est ramené à son dossier.
        Assert.True(Executer(Ftp, Sub() Ftp.TesterConnexion("/sous/fichier.txt")).Item1 > 0)

        Dim Refuse = Connexion("mauvais")
        R = Executer(Refuse, Sub() Refuse.TesterConnexion("/"))
        Assert.Equal(-1, R.Item1)
        Assert.NotEmpty(R.Item2)
    End Sub

    ''' <summary>
    ''' FermerConnexion pendant un envoi : pas de ResultatCommande, le .tmp reste, la cible n'est
    ''' pas créée.
    ''' </summary>
    <Fact>
    Public Sub FtpAnnulerEnvoi()
        Dim Ftp = Connexion()
        Dim Resultats As Integer, Annulation = FermerALaPremiereProgression(Ftp)
        File.Delete(RACINE & "/annule.bin")
        AddHandler Ftp.ResultatCommande, Sub(c, r) Resultats += 1

        ' Called directly rather than through Executer, because no ResultatCommande is expected
        ' here.
        Ftp.EnvoyerFichiers(Local("gros.bin", 10000000), "/annule.bin")
        Assert.True(Attendre(Function() Annulation() IsNot Nothing))
        Assert.True(Annulation().Wait(5000))
        ' Leaves 300 ms for a late ResultatCommande to be counted before checking that none came.
        Thread.Sleep(300)
        Assert.Equal(0, Resultats)
        Assert.False(Ftp.ConnexionEnCours)
        Assert.False(File.Exists(RACINE & "/annule.bin"))
        ' Between 1 and 9,999,999 bytes: some data reached the .tmp, but not the whole
        ' 10,000,000-byte file.
        Assert.InRange(New FileInfo(RACINE & "/annule.bin.tmp").Length, 1L, 9999999L)
    End Sub

    ''' <summary>
    ''' FermerConnexion pendant le premier de deux téléchargements : le fichier local suivant
    ''' n'est ni tronqué ni réécrit.
    ''' </summary>
    <Fact>
    Public Sub FtpAnnulerTelechargement()
        Dim Ftp = Connexion()
        Dim Annulation = FermerALaPremiereProgression(Ftp)
        File.Copy(Local("gros.bin", 10000000), RACINE & "/gros.bin", True)
        File.WriteAllText(RACINE & "/petit.txt", "nouveau")
        ' The local file already exists with "ancien". After the close it must still hold that
        ' text, not the server's "nouveau" and not an emptied file.
        File.WriteAllText(Local("petit.txt"), "ancien")

        Ftp.TelechargerFichiers({"/gros.bin", "/petit.txt"}, {Local("gros-retour.bin"), Local("petit.txt")})
        Assert.True(Attendre(Function() Annulation() IsNot Nothing))
        Assert.True(Annulation().Wait(5000))
        Assert.Equal("ancien", File.ReadAllText(Local("petit.txt")))
    End Sub

    ''' <summary>
    ''' All waits in this class use the same 10,000 ms limit.
    ''' </summary>
    Private Shared Function Attendre(Condition As Func(Of Boolean)) As Boolean
        Return ConnexionTests.Attendre(Condition, 10000)
    End Function

    ''' <summary>
    ''' Ligne de liste détaillée (taille champ 4, nom champ 8) ou liste de noms seule.
    ''' </summary>
    <Theory>
    <InlineData("/data", "-rw-r--r--    1 1001     1001         5000 Dec 15 19:25 a.txt", "a.txt", 5000L, "/data/a.txt")>
    <InlineData("/data/", "a.txt", "a.txt", 0L, "/data/a.txt")>
    <InlineData("/", "-rw-r--r-- 1 u g taille Dec 15 19:25 b.txt", "b.txt", 0L, "/b.txt")>
    <InlineData("/data", "-rw-r--r--    1 1001     1001         5000 Dec 15 19:25 mon  fichier.txt", "mon  fichier.txt", 5000L, "/data/mon  fichier.txt")>
    <InlineData("/data", "mon fichier.txt", "mon fichier.txt", 0L, "/data/mon fichier.txt")>
    Public Sub FtpInfoFichierLigne(Repertoire As String, Ligne As String, Nom As String, Taille As Long, Complet As String)
        ' Per the cases: a detailed line gives the size and the name from the ninth field on,
        ' keeping double spaces. A non-numeric size or a bare name gives size 0. "/data/" and
        ' "/data" both join to "/data/a.txt".
        Dim Info As New FtpInfoFichier(Repertoire, Ligne)
        Assert.Equal(Nom, Info.NomFichier)
        Assert.Equal(Taille, Info.Taille)
        Assert.Equal(Complet, Info.FichierComplet)
    End Sub

End Class
