Imports CameraRecorder
Imports Syvivex.Chronometre

''' <summary>
''' The BancFormMain base gives each test a new default main form on a temporary camera file, and
''' restores Settings.xml afterwards.
''' </summary>
Public Class OptionsTests
    Inherits BancFormMain

    ''' <summary>
    ''' Clicks Menu and, through Repondre, passes the first visible modal window it opens to
    ''' Reponse, cast to T. A dialog of another type makes DirectCast throw. The window is returned
    ''' after it closes, so its fields can still be read.
    ''' </summary>
    Private Function Dialogue(Of T As Form)(ByVal Menu As ToolStripMenuItem, ByVal Reponse As Action(Of T)) As T
        Dim Ouvert As T = Nothing
        Repondre(Menu, Sub(Fenetre)
                           Ouvert = DirectCast(Fenetre, T)
                           Reponse(Ouvert)
                       End Sub)
        Return Ouvert
    End Function

    ' --- Job 4 : synchronisation ---

    <Fact>
    Public Sub SynchroniserSurImageAffichee()
        ' Recording on, so every filmed image is written to the file.
        F.FichierCamera.Enregistrer = True
        ' Writes five images, at 0, 100, 200, 300 and 400 ms.
        Filmer(0, 400)
        F.btFin.PerformClick()                      ' image 5, T0 + 400 ms
        Dialogue(Of FormSynchronisation)(F.tsmiSynchronisation, Sub(Fenetre)
                                                                    Fenetre.btSynchronisationImageAffichee.PerformClick()
                                                                    Fenetre.btOK.PerformClick()
                                                                End Sub)
        ' The synchronisation time takes the displayed image's time, T0 + 400 ms.
        Assert.Equal(T0.AddMilliseconds(400), F.FichierCamera.DateHeureSynchronisation)
        ' Image 1 at T0 then shows 0 - 400 = -400 ms.
        Assert.Equal(TimeSpan.FromMilliseconds(-400), F.FichierCamera.RechercherImage(1).TempsEcoule)
    End Sub

    <Fact>
    Public Sub SynchronisationManuelleAnnuleeRestitue()
        F.FichierCamera.Enregistrer = True
        Filmer(0, 100)
        ' Preset to T0 so the check after Annuler shows that the original value is put back.
        F.FichierCamera.DateHeureSynchronisation = T0
        Dim PendantDialogue As DateTime
        Dim Affiche As String = ""
        Dialogue(Of FormSynchronisation)(F.tsmiSynchronisation, Sub(Fenetre)
                                                                    Fenetre.tsSynchronisationManuelle.Value = TimeSpan.FromSeconds(5)
                                                                    ' Per the check below, the manual sync places the
                                                                    ' synchronisation time 5 s before the current time.
                                                                    Fenetre.btSynchronisationManuelle.PerformClick()
                                                                    PendantDialogue = F.FichierCamera.DateHeureSynchronisation
                                                                    ' About 300 ms of message pumping, so the
                                                                    ' elapsed-time label refreshes before it is read.
                                                                    For i As Integer = 1 To 6
                                                                        Threading.Thread.Sleep(50)
                                                                        Application.DoEvents()
                                                                    Next
                                                                    Affiche = Fenetre.lblTempsEcouleValeur.Text
                                                                    Fenetre.btAnnuler.PerformClick()
                                                                End Sub)
        ' The 5 to 7 s range allows for the time between the click and this check.
        Assert.InRange(DateTime.Now.Subtract(PendantDialogue).TotalSeconds, 5, 7)
        Assert.Matches("^00:00:0[5-7]\.\d{3}$", Affiche)
        ' Annuler puts back the T0 set before the dialog, despite the live change shown during it.
        Assert.Equal(T0, F.FichierCamera.DateHeureSynchronisation)
    End Sub

    ''' <summary>
    ''' Après la demande, un passage transpondeur ne synchronise pas ; la photocellule suivante le
    ''' fait, sans image enregistrée.
    ''' </summary>
    <Fact>
    Public Sub SynchroniserSurPassagePhotocelluleSuivant()
        F.Parametres.EnregistrementSiTranspondeur = True
        F.FichierCamera.EnregistrerSiPassage = True
        Dialogue(Of FormSynchronisation)(F.tsmiSynchronisation, Sub(Fenetre)
                                                                    Fenetre.btSynchronisationPassageCellule.PerformClick()
                                                                    Fenetre.btOK.PerformClick()
                                                                End Sub)
        ' A transponder passage (number 8) at 200 ms leaves the request pending.
        Passage(200, 8)
        Assert.True(F.DemandeSynchronisation)
        ' The next photocell passage, at 300 ms, sets the synchronisation time and clears the
        ' request.
        Passage(300)
        Filmer(0, 2000)

        Assert.False(F.DemandeSynchronisation)
        Assert.Equal(T0.AddMilliseconds(300), F.FichierCamera.DateHeureSynchronisation)
        ' None of the 21 images filmed from 0 to 2000 ms is written, though recording on passage
        ' is on.
        Assert.Equal(0, F.FichierCamera.NombreImages)
    End Sub

    ' --- Job 5 : options ---

    <Fact>
    Public Sub OptionsOkAppliqueEtEnregistre()
        Dialogue(Of FormOptions)(F.tsmiOptions, Sub(Fenetre)
                                                    Fenetre.numAvantPassage.Value = 300
                                                    Fenetre.numApresPassage.Value = 400
                                                    Fenetre.chkEnregistrementSiPhotoCellule.Checked = False
                                                    Fenetre.chkEnregistrementSiTranspondeur.Checked = True
                                                    Fenetre.chkEnregistrementSiTranspondeurManque.Checked = True
                                                    Fenetre.numDifferenceSTA.Value = 10
                                                    Fenetre.numDifferenceBOX.Value = 20
                                                    Fenetre.numDifferenceBXX.Value = 30
                                                    Fenetre.btOK.PerformClick()
                                                End Sub)
        Assert.Equal(300, F.FichierCamera.MemoireTamponAvantPassage)
        Assert.Equal(400, F.FichierCamera.MemoireTamponApresPassage)
        ' Channels 0, 1 and 2 take the STA, BOX and BXX values. Channel 17 also gets the BXX
        ' value, 30.
        Assert.Equal({10, 20, 30, 30}, {0, 1, 2, 17}.Select(Function(Canal) F.Chronometre.TempsTranspondeursManques(Canal)))
        Assert.True(F.Chronometre.DetecterTranspondeursManques)

        ' Read back from the saved settings to prove OK wrote them, not just applied them to the
        ' form.
        Dim Lus As Parametres = Parametres.Lire()
        Assert.Equal({300, 400, 10, 20, 30}, {Lus.MemoireTamponAvantPassage, Lus.MemoireTamponApresPassage, Lus.DifferenceSTA, Lus.DifferenceBOX, Lus.DifferenceBXX})
        Assert.Equal({False, True, True}, {Lus.EnregistrementSiPhotoCellule, Lus.EnregistrementSiTranspondeur, Lus.EnregistrementSiTranspondeurManque})
        ' Turned off again, so the detection switched on by this test does not stay on afterwards.
        F.Chronometre.DetecterTranspondeursManques = False
    End Sub

    ''' <summary>
    ''' Annuler laisse tout en place ; les écarts suivent la case du transpondeur manqué.
    ''' </summary>
    <Fact>
    Public Sub OptionsAnnulerNeChangeRien()
        ' With this box off, the dialog opens with the three difference fields disabled, as Actifs
        ' shows.
        F.Parametres.EnregistrementSiTranspondeurManque = False
        ' Set to 1000 so the 300 typed before Annuler can be seen not to apply.
        F.Parametres.MemoireTamponAvantPassage = 1000
        Dim Actifs As Boolean
        Dialogue(Of FormOptions)(F.tsmiOptions, Sub(Fenetre)
                                                    Actifs = Fenetre.numDifferenceSTA.Enabled
                                                    Fenetre.numAvantPassage.Value = 300
                                                    Fenetre.btAnnuler.PerformClick()
                                                End Sub)
        Assert.False(Actifs)
        Assert.Equal(1000, F.Parametres.MemoireTamponAvantPassage)
    End Sub

End Class
