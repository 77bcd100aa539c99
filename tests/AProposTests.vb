Imports System.IO
Imports CameraRecorder

''' <summary>
''' Cadre du programme (issue 9) : boîte A propos (démarrage et menu Aide), utilitaire du dongle,
''' vérification de licence, menu des langues, journal des exceptions.
''' </summary>
Public Class AProposTests
    Implements IDisposable

    ''' <summary>
    ''' La fenêtre principale laissée est libérée : finalisée à la sortie de Mono, sa zone de zoom
    ''' (ToolStripTextBox) se mesurerait sans GDI+ et l'exception finirait le processus.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LibererPrincipale()
    End Sub

    <Fact>
    Public Sub LicenceChangeeMessageReessayerPuisAnnuler()
        Dim Main As FormMain = Principale()
        ' Comme si le dongle avait été là : la vérification suivante (changement de périphérique)
        ' le trouve absent et demande Réessayer/Annuler.
        ModuleDris.Dris.ret_code = 0
        Using Boites As New Fenetres With {.Reponse = DialogResult.Retry}
            Using Bascule As New Timer With {.Interval = 50}
                AddHandler Bascule.Tick, Sub()
                                             If Boites.Titres.Count > 0 Then Boites.Reponse = DialogResult.Cancel
                                         End Sub
                Bascule.Start()
                GetType(FormMain).GetMethod("VerifierLicence", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, Nothing)
            End Using
            ' Réessayer vérifie à nouveau : un second message, puis Annuler.
            Assert.True(Boites.Titres.Count >= 2)
            Assert.Contains(CameraRecorder.My.Resources.lang.MessageAucunDongle & " (" & ModuleDris.Dris.ret_code & ")", Boites.Textes(1))
        End Using
        Assert.NotEqual(0, ModuleDris.Dris.ret_code)
        Assert.Equal(CameraRecorder.My.Resources.lang.VersionDemonstration, Main.tslLicence.Text)
        Assert.False(Main.tsmiEnregistrer.Enabled)
    End Sub

    <Fact>
    Public Sub MenuAideAProposEtDongleUneSeuleCopie()
        Dim Main As FormMain = Principale()
        Dim Titre As String = Nothing
        ' xunit copie les assemblages ailleurs : l'utilitaire construit à côté du programme y est copié.
        Dim Tests As String = Path.GetDirectoryName(New Uri(GetType(AProposTests).Assembly.CodeBase).LocalPath)
        Dim Utilitaire As String = Path.Combine(CameraRecorder.My.MyProject.Application.Info.DirectoryPath, "DinkeyChange.exe")
        If Not File.Exists(Utilitaire) Then File.Copy(Path.Combine(Tests, "../../../../001_CameraRecorder/src/bin/Debug/net48/DinkeyChange.exe"), Utilitaire)
        Dim Copies As Integer = -1

        Repondre(Main.tsmiAPropos, Sub(F)
                                       Dim A = DirectCast(F, FormAPropos)
                                       Titre = A.lblTitreLogiciel.Text
                                       Assert.True(A.btOK.Visible)
                                       Assert.Equal(CameraRecorder.My.Resources.lang.VersionDemonstration, A.lblLicence.Text)
                                       A.btInformationDongle.PerformClick()
                                       A.btInformationDongle.PerformClick()
                                       Attendre(Function() Dinkey().Length > 0)
                                       Threading.Thread.Sleep(500)
                                       Copies = Dinkey().Length
                                       A.btOK.PerformClick()
                                   End Sub)
        For Each Id As Integer In Dinkey()
            Process.GetProcessById(Id).Kill()
        Next

        Assert.Equal(1, Copies)
        Assert.Contains("(v" & CameraRecorder.My.MyProject.Application.Info.Version.ToString(3) & ")", Titre)
        Assert.Contains("Copyright", Titre)
    End Sub

    ''' <summary>Processus dont la ligne de commande nomme DinkeyChange.exe.</summary>
    Private Shared Function Dinkey() As Integer()
        Dim Ids As New List(Of Integer)
        For Each Dossier As String In Directory.GetDirectories("/proc")
            Dim Id As Integer
            If Integer.TryParse(Path.GetFileName(Dossier), Id) Then
                Try
                    If File.ReadAllText(Path.Combine(Dossier, "cmdline")).Contains("DinkeyChange.exe") Then Ids.Add(Id)
                Catch
                End Try
            End If
        Next
        Return Ids.ToArray()
    End Function

    ''' <summary>
    ''' La vérification chronométrée d'un enregistrement (FichierCamera), sans la bibliothèque du
    ''' dongle, finit le processus (Tests.exe, voir Enfant) avant sa ligne suivante.
    ''' </summary>
    <Fact>
    Public Sub VerificationChronometreeSansDongleFinitLeProcessus()
        Dim Programme As String = New Uri(GetType(AProposTests).Assembly.CodeBase).LocalPath
        Using P As Process = Process.Start(New ProcessStartInfo("mono", """" & Programme & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim Erreurs = P.StandardError.ReadToEndAsync()
            Assert.Equal("", P.StandardOutput.ReadToEnd())
            Assert.True(P.WaitForExit(30000))
            Assert.Equal("", Erreurs.Result)
            Assert.Equal(0, P.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub LangueChoisieAppliqueeEtEnregistree()
        Dim Main As FormMain = Principale()
        Dim Items = Main.tsmiLangue.DropDownItems.Cast(Of ToolStripItem)()

        ' Aucun satellite livré : seul l'anglais, sous son nom natif.
        Assert.Equal({"en"}, Items.Select(Function(i) CStr(i.Tag)).ToArray())
        Assert.Equal("English", Items(0).Text)

        Main.Parametres.Langue = "fr"
        Main.tsmiLangue.Text = ""
        Items(0).PerformClick()

        Assert.Equal(CameraRecorder.My.Resources.lang.Langue, Main.tsmiLangue.Text)
        Assert.Equal("en", Parametres.Lire().Langue)
    End Sub

    <Fact>
    Public Sub ExceptionEcriteDansTraceEtBoiteErreur()
        Dim Main As FormMain = Principale()
        Dim Marque As String = "bouton-trace-" & Guid.NewGuid().ToString("N")

        Using Boites As New Fenetres
            Try
                Throw New InvalidOperationException(Marque)
            Catch ex As Exception
                Main.EcrireException(ex, False)
                Assert.Empty(Boites.Titres)
                Main.EcrireException(ex, True)
            End Try
            Assert.Contains(CameraRecorder.My.Resources.lang.Erreur, Boites.Titres)
        End Using

        Dim Trace As String = Path.Combine(Syvivex.Fonctions.Fichier.ObtenirRepertoireData(), "Trace.txt")
        Using Lecteur As New StreamReader(New FileStream(Trace, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Assert.Contains(Marque, Lecteur.ReadToEnd())
        End Using
    End Sub

End Class

''' <summary>
''' Point d'entrée de Tests.exe lancé seul (processus enfant) : la vérification chronométrée de la
''' licence d'un FichierCamera, puis une ligne qu'un refus ne laisse pas écrire.
''' </summary>
Friend Module Enfant
    Sub Main()
        GetType(FichierCamera).GetMethod("VerifierMemoireTampon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New FichierCamera(), New Object() {False})
        Console.WriteLine("Enregistrement poursuivi")
    End Sub
End Module
