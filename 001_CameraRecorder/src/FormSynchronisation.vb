Imports Syvivex.Fonctions

''' <summary>
''' Dialog that sets FormMain.FichierCamera.DateHeureSynchronisation in one of three ways, and shows
''' the current time and elapsed time on each TimerAffichage tick.
''' </summary>
Public Class FormSynchronisation

#Region " Constructeur "

    ''' <summary>
    ''' Constructeur par défaut.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Applique le modèle visuel sur le formulaire (doit être appelé avant d'initialiser le contenu des contrôles).
        Call AppliquerModele(Me)

        ' Affiche les phrases traduites dans la langue courante de l'ordinateur.
        Call AfficherTexteCulture()

    End Sub

    ''' <summary>
    ''' Affiche les phrases traduites dans la langue courante de l'ordinateur.
    ''' </summary>
    Private Sub AfficherTexteCulture()

        Me.Text = My.Resources.lang.Synchronisation
        gbSynchronisation.Text = My.Resources.lang.Synchronisation
        lblDateHeure.Text = My.Resources.lang.DateHeure & " :"
        lblTempsEcoule.Text = My.Resources.lang.TempsEcoule & " :"
        lblSynchronisationManuelle.Text = My.Resources.lang.SynchronisationManuelle & " :"
        btSynchronisationManuelle.Text = My.Resources.lang.Synchroniser
        lblSynchronisationPassageCellule.Text = My.Resources.lang.SynchronisationPassagePhotocellule & " :"
        btSynchronisationPassageCellule.Text = My.Resources.lang.Synchroniser
        lblSynchronisationImageAffichee.Text = My.Resources.lang.SynchronisationImageAffichee & " :"
        btSynchronisationImageAffichee.Text = My.Resources.lang.Synchroniser
        btOK.Text = My.Resources.lang.OK
        btAnnuler.Text = My.Resources.lang.Annuler

    End Sub

#End Region

    Private Sub FormSynchronisation_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout

        ' The group box grows and shrinks with its content, so the form width follows its right
        ' edge plus a 20-pixel margin.
        Me.Width = gbSynchronisation.Right + 20

    End Sub

    Private Sub btSynchronisationManuelle_Click(sender As Object, e As EventArgs) Handles btSynchronisationManuelle.Click

        ' The sync moment is set to the entered duration before now. Example: at 10:00:05.000 with
        ' 00:00:05.000 entered, it becomes 10:00:00.000.
        FormMain.FichierCamera.DateHeureSynchronisation = Date.Now.Subtract(tsSynchronisationManuelle.Value)

        Call FormMain.AfficherInfoImages()

    End Sub

    Private Sub btSynchronisationPassageCellule_Click(sender As Object, e As EventArgs) Handles btSynchronisationPassageCellule.Click

        ' Only raises a request flag. The sync itself happens elsewhere on the next passage, and
        ' this dialog does not wait for it.
        FormMain.DemandeSynchronisation = True

    End Sub

    Private Sub btSynchronisationImageAffichee_Click(sender As Object, e As EventArgs) Handles btSynchronisationImageAffichee.Click

        ' With no image shown, Recherche is Nothing and the click does nothing.
        If FormMain.Recherche IsNot Nothing Then

            FormMain.FichierCamera.DateHeureSynchronisation = FormMain.Recherche.DateHeure

            Call FormMain.AfficherInfoImages()

        End If

    End Sub

    Private Sub TimerAffichage_Tick(sender As Object, e As EventArgs) Handles TimerAffichage.Tick

        Dim DateHeure As Date
        Dim TempsEcoule As TimeSpan

        ' Affiche la date / heure et le temps écoulé.
        DateHeure = Date.Now
        ' A single Date.Now reading feeds both labels, so the date and the elapsed time shown
        ' always match.
        TempsEcoule = FormMain.FichierCamera.ObtenirTempsEcoule(DateHeure)
        lblDateHeureValeur.Text = DateHeure.ToString("dd/MM/yyyy HH:mm:ss.fff")
        lblTempsEcouleValeur.Text = Syvivex.Fonctions.Conversion.TimeSpanToString(TempsEcoule, "hh\:mm\:ss\.fff")

    End Sub

End Class
