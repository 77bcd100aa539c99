Imports System.Drawing
Imports System.Threading
Imports Syvivex.Connexion.SerialPort

Imports Syvivex.Controles


Public Class FormBoutonPoussoir

    Private WithEvents _BoutonPoussoir As BoutonPoussoirRS232

    Private _DateHeureTest As Date
    Private _Test As Boolean


#Region "Constructeur"


    ''' <summary>
    ''' The ports must be listed before LireDonnees, which can only select the saved port if it is
    ''' already in the list.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Appliquer le modèle à la fenêtre
        AppliquerModele(Me)

        ' Initialisation
        Initialisation()

        ' Afficher le texte dans la langue sélectionnée
        AfficherTexteCulture()

        ' Afficher les ports séries disponibles
        AfficherPortSerie()

        ' Lire les réglages
        LireDonnees()

    End Sub

#End Region


#Region "Evènements"


    Private Sub FormBoutonPoussoir_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This runs on every close, whether by OK or Cancel, so a port left open by a test is
        ' released.
        _BoutonPoussoir.FermerConnexion()
    End Sub


#End Region


#Region "Initialisation"


    Private Sub Initialisation()

        ' Initialisation variables
        _BoutonPoussoir = New BoutonPoussoirRS232

    End Sub


    Private Sub AfficherTexteCulture()

        ' Titre de la fenêtre
        Me.Text = My.Resources.lang.ConnexionSystemeChronometrage


        ' Bouton poussoir
        gbBoutonPoussoir.Text = My.Resources.lang.BoutonPoussoir

        ' Case à cocher : Activer les enregistrements via le bouton poussoir
        chkActiver.Text = My.Resources.lang.ActiverEnregistrementViaBoutonPoussoir

        ' Label : port série
        lblPortSerie.Text = My.Resources.lang.PortSerie & " :"

        ' Bouton tester
        btTester.Text = My.Resources.lang.Tester


        ' Bouton OK
        btOK.Text = My.Resources.lang.OK

        ' Bouton annuler
        btAnnuler.Text = My.Resources.lang.Annuler

    End Sub


    Private Sub AfficherPortSerie()

        Dim PortSerieSelectionne As String

        ' Mémoriser le port sélectionné
        If cbPortSerie.SelectedItem IsNot Nothing Then
            PortSerieSelectionne = cbPortSerie.SelectedItem.ToString
        Else
            PortSerieSelectionne = Nothing
        End If

        ' Effacer
        cbPortSerie.Items.Clear()

        ' Rechercher les ports disponibles
        cbPortSerie.Items.AddRange(PortsDisponibles(False))

        ' Remettre le port sélectionné
        If (PortSerieSelectionne IsNot Nothing) AndAlso cbPortSerie.Items.Contains(PortSerieSelectionne) Then
            ' A refresh keeps the current port if it is still present; otherwise it falls back to
            ' the first one.
            cbPortSerie.SelectedItem = PortSerieSelectionne
        Else
            ' Sinon sélectionner le premier
            If cbPortSerie.Items.Count > 0 Then
                cbPortSerie.SelectedIndex = 0
            End If
        End If

    End Sub


    Private Sub LireDonnees()

        Dim Parametre As Parametres

        ' Lire le paramétrage
        Parametre = FormMain.Parametres


        chkActiver.Checked = Parametre.ActiverBoutonPoussoir

        ' Si le port est disponible alors le sélectionner
        ' Sinon sélectionner le premier
        If cbPortSerie.Items.Contains(Parametre.PortSerieBoutonPoussoir) Then
            cbPortSerie.SelectedItem = Parametre.PortSerieBoutonPoussoir
        Else
            If cbPortSerie.Items.Count > 0 Then cbPortSerie.SelectedIndex = 0
        End If

        ' Libèrer les ressources
        Parametre = Nothing

    End Sub


    Private Sub EcrireDonnees()

        Dim Parametre As Parametres


        ' Lire le paramétrage
        Parametre = FormMain.Parametres


        Parametre.ActiverBoutonPoussoir = chkActiver.Checked

        ' With no port listed, the previously saved port is kept, not cleared.
        If cbPortSerie.SelectedItem IsNot Nothing Then
            Parametre.PortSerieBoutonPoussoir = cbPortSerie.SelectedItem.ToString
        End If

        ' Libèrer les ressources
        Parametre = Nothing

    End Sub


#End Region


#Region "Méthodes"


    Private Sub ActiverTimer(ByVal Activer As Boolean)

        TimerTest.Enabled = Activer

        ' The whole form stays disabled while waiting, so the port cannot be changed and the
        ' dialog cannot be closed mid-test. The WinForms timer still ticks and re-enables it.
        Enabled = Not Activer

    End Sub


#End Region


#Region "Evènements"


    Private Sub chkActiver_CheckedChanged(sender As Object, e As EventArgs) Handles chkActiver.CheckedChanged
        pActiver.Enabled = chkActiver.Checked
    End Sub


    Private Sub btRafraichirPortSerie_Click(sender As Object, e As EventArgs) Handles btRafraichirPortSerie.Click
        AfficherPortSerie()
    End Sub


    Private Sub btTester_Click(sender As Object, e As EventArgs) Handles btTester.Click

        Try

            If cbPortSerie.SelectedItem IsNot Nothing Then

                ' Ouvir la connexion
                _BoutonPoussoir.OuvrirConnexion(cbPortSerie.SelectedItem.ToString, BoutonPoussoirRS232.EnumMode.FacultatifTest)

            End If

            ' The 3000 ms wait starts even when no port is selected, so with an empty list the
            ' test ends with the not-detected message.
            ActiverTimer(True)


        Catch ex As Exception
            FormMain.EcrireException(ex, True)
        End Try

    End Sub


    Private Sub BoutonPoussoir_BoutonAppuye(ByVal Sender As Object, ByVal e As EventArgs) Handles _BoutonPoussoir.BoutonAppuye

        If Me.InvokeRequired Then

            ' The press event can arrive off the UI thread, so it is re-posted to the UI thread
            ' without blocking the caller and then handled by this same method.
            Me.BeginInvoke(New DelegateBoutonPoussoirBoutonAppuye(AddressOf BoutonPoussoir_BoutonAppuye), New Object() {Sender, e})

        Else

            ' Désactiver le timer
            ActiverTimer(False)

            ' Fermer la connexion
            _BoutonPoussoir.FermerConnexion()

            MessageBox.Show(My.Resources.lang.MessageBoutonPoussoirDetecte, My.Resources.lang.Information, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub


    ''' <summary>
    ''' No press came within 3000 ms. Whichever of this tick or a press comes first stops the timer,
    ''' closes the connection and re-enables the form.
    ''' </summary>
    Private Sub TimerTest_Tick(sender As Object, e As EventArgs) Handles TimerTest.Tick

        ' Désactiver le timer
        ActiverTimer(False)

        ' Fermer la connexion
        _BoutonPoussoir.FermerConnexion()

        MessageBox.Show(My.Resources.lang.MessageBoutonPoussoirPasDetecte, My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub


    ''' <summary>
    ''' btOK has DialogResult OK, so the form closes after saving. Cancel writes nothing.
    ''' </summary>
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        EcrireDonnees()
    End Sub


#End Region


#Region "Delegues"


    ' Delegue : événement bouton poussoir appuyé
    Public Delegate Sub DelegateBoutonPoussoirBoutonAppuye(Sender As Object, e As EventArgs)


#End Region


End Class
