''' <summary>
''' A dialog for the timing system's connection settings and active channels. The constructor clones
''' the shared connection settings from FormMain.Parametres, fills the protocol and serial-port
''' lists, then loads the saved values into the controls. The order matters because LireDonnees
''' needs the clone and both lists in place. Tester writes the controls into the clone and opens a
''' connection. ConnexionChange then asks for the system's state, EtatRecu sets _Test, and
''' TimerTest_Tick polls _Test until a reply or timeout. Only OK puts the clone and the checked
''' channels back into the shared settings.
''' </summary>
Public Class FormChronometre

    Private WithEvents _Chronometre As Syvivex.Chronometre.Systeme

    Private _ChronometreConnexion As Syvivex.Chronometre.Connexion
    Private _DateHeureTest As Date
    Private _Test As Boolean

    Public Delegate Sub DelegateChronometreEtatRecu(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DelegateChronometreConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        Me.InitializeComponent()
        ModuleCommun.AppliquerModele(Me)
        Call Initialisation()
        Call AfficherTexteCulture()
        Call AfficherPortSerie()
        Call LireDonnees()
    End Sub

    ''' <summary>
    ''' Closes any connection a test left open when the dialog goes away, including one still
    ''' waiting on TimerTest.
    ''' </summary>
    Private Sub FormChronometre_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        _Chronometre.FermerConnexion()
    End Sub

    Private Sub Initialisation()
        _Chronometre = New Syvivex.Chronometre.Systeme
        ' The clone lets the dialog edit and test freely; the shared settings see these edits only
        ' when btOK_Click assigns the clone back.
        _ChronometreConnexion = FormMain.Parametres.ChronometreConnexion.Clone
    End Sub

    Private Sub AfficherTexteCulture()
        Dim l_Liste As New List(Of Syvivex.Controles.IntItem)
        Me.Text = My.Resources.lang.ConnexionSystemeChronometrage
        gbSystemeChronometrage.Text = My.Resources.lang.SystemeChronometrage
        chkActiver.Text = My.Resources.lang.Activer

        lblProtocole.Text = My.Resources.lang.Protocole & " :"
        l_Liste.Clear()
        ' Only protocols 1, 2, 5 and 6 are offered. Each item's Id is what
        ' cbProtocole.SelectedValue returns and what later gets cast to EnumProtocole.
        l_Liste.Add(New Syvivex.Controles.IntItem(1, Syvivex.Chronometre.Systeme.ListeProtocole(1)))
        l_Liste.Add(New Syvivex.Controles.IntItem(2, Syvivex.Chronometre.Systeme.ListeProtocole(2)))
        l_Liste.Add(New Syvivex.Controles.IntItem(5, Syvivex.Chronometre.Systeme.ListeProtocole(5)))
        l_Liste.Add(New Syvivex.Controles.IntItem(6, Syvivex.Chronometre.Systeme.ListeProtocole(6)))

        cbProtocole.ValueMember = "Id"
        cbProtocole.DisplayMember = "Valeur"
        cbProtocole.DataSource = l_Liste.ToArray

        rbPortSerie.Text = My.Resources.lang.PortSerie & " :"
        rbAdresseIp.Text = My.Resources.lang.AdresseIp & " :"
        lblPortDistant.Text = My.Resources.lang.PortDistant & " :"
        lblPortLocal.Text = My.Resources.lang.PortLocal & " :"
        chkTempsCourseHeureJour.Text = My.Resources.lang.TempsCourseHeureJour

        btTester.Text = My.Resources.lang.Tester

        gbCanauxActifs.Text = My.Resources.lang.CanauxActifs
        lblCanauxActifs.Text = My.Resources.lang.CanauxActifs & " :"

        btOK.Text = My.Resources.lang.OK
        btAnnuler.Text = My.Resources.lang.Annuler
    End Sub

    ''' <summary>
    ''' Rebuilds the port list from the ports now available and keeps the earlier choice if it is
    ''' still there. For example, with COM3 selected and the new list COM1, COM4, the selection
    ''' falls back to COM1. With an empty list nothing is selected.
    ''' </summary>
    Private Sub AfficherPortSerie()
        Dim l_ActuellementSelectionne As String

        If cbPortSerie.SelectedItem IsNot Nothing Then
            l_ActuellementSelectionne = cbPortSerie.SelectedItem.ToString
        Else
            l_ActuellementSelectionne = Nothing
        End If

        cbPortSerie.Items.Clear()
        cbPortSerie.Items.AddRange(Syvivex.Connexion.SerialPort.PortsDisponibles(False))

        If l_ActuellementSelectionne IsNot Nothing AndAlso cbPortSerie.Items.Contains(l_ActuellementSelectionne) = True Then
            cbPortSerie.SelectedItem = l_ActuellementSelectionne
        ElseIf cbPortSerie.Items.Count > 0 Then
            cbPortSerie.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the channel list for the chosen protocol. Protocols 1 and 2 give ten channels: STA,
    ''' BOX, then B01 to B08. Protocols 5 and 6 give "1" to "8". Any other value gives an empty
    ''' list. A channel's position in the list is its index in FormMain.Parametres.CanauxActifs.
    ''' </summary>
    Private Sub AfficherCanaux()
        Dim l_Canaux As New List(Of String)

        Select Case CInt(cbProtocole.SelectedValue)
            Case 1, 2

                l_Canaux.Add("STA")
                l_Canaux.Add("BOX")
                For i As Integer = 1 To 8
                    l_Canaux.Add("B" & i.ToString("D2"))
                Next


            Case 5, 6

                For i As Integer = 1 To 8
                    l_Canaux.Add(i.ToString)
                Next

        End Select

        lbCanauxActifs.ValueMember = "Id"
        lbCanauxActifs.DisplayMember = "Valeur"
        lbCanauxActifs.DataSource = l_Canaux.ToArray
    End Sub

    Private Sub LireDonnees()
        Dim i As Integer

        chkActiver.Checked = _ChronometreConnexion.Activer
        ' Selecting the protocol raises cbProtocole_SelectedValueChanged, which resets both port
        ' boxes to protocol defaults. The saved ports are therefore set only after this line.
        cbProtocole.SelectedValue = CInt(_ChronometreConnexion.Protocole)

        If _ChronometreConnexion.UtiliserPortSerie = True Then
            rbPortSerie.Checked = True
        Else
            rbAdresseIp.Checked = True
        End If

        If cbPortSerie.Items.Contains(_ChronometreConnexion.PortSerie) = True Then
            cbPortSerie.SelectedItem = _ChronometreConnexion.PortSerie
        ElseIf cbPortSerie.Items.Count > 0 Then
            cbPortSerie.SelectedIndex = 0
        End If

        ' IPAddress.Parse throws if the stored address is not a valid IP string.
        ipAdresseDistante.Value = Net.IPAddress.Parse(_ChronometreConnexion.AdresseIP)
        numPortDistant.Value = _ChronometreConnexion.PortDistant
        numPortLocal.Value = _ChronometreConnexion.PortLocal
        chkTempsCourseHeureJour.Checked = _ChronometreConnexion.TempsCourseHeureJour

        ' The channel list is rebuilt for the loaded protocol before the checks are applied, so
        ' each saved flag lands on the channel at the same index.
        AfficherCanaux()
        With FormMain.Parametres
            For i = 0 To lbCanauxActifs.Items.Count - 1
                lbCanauxActifs.SetItemChecked(i, .CanauxActifs(i))
            Next
        End With

    End Sub

    ''' <summary>
    ''' Copies the controls into the cloned connection settings. When EcrireCanauxActifs is True, it
    ''' also writes the channel checks straight into the shared FormMain.Parametres.CanauxActifs.
    ''' </summary>
    Private Sub EcrireDonnees(Optional ByVal EcrireCanauxActifs As Boolean = True)
        Dim i As Integer

        With _ChronometreConnexion
            .Activer = chkActiver.Checked
            .Protocole = CType(cbProtocole.SelectedValue, Syvivex.Chronometre.Systeme.EnumProtocole)
            .UtiliserPortSerie = rbPortSerie.Checked

            ' With no port selected, the previously stored PortSerie is kept rather than cleared.
            If cbPortSerie.SelectedItem IsNot Nothing Then .PortSerie = cbPortSerie.SelectedItem.ToString
            .AdresseIP = ipAdresseDistante.Value.ToString
            .PortDistant = CInt(numPortDistant.Value)
            .PortLocal = CInt(numPortLocal.Value)
            .TempsCourseHeureJour = chkTempsCourseHeureJour.Checked
        End With

        If Not EcrireCanauxActifs Then Exit Sub
        With FormMain.Parametres
            ' Array slots past the end of the list are cleared. For example, if the array holds 10
            ' entries and protocol 5 shows 8 channels, indices 8 and 9 become False.
            For i = 0 To .CanauxActifs.Length - 1
                If i < lbCanauxActifs.Items.Count Then
                    .CanauxActifs(i) = lbCanauxActifs.GetItemChecked(i)
                Else
                    .CanauxActifs(i) = False
                End If
            Next
        End With

    End Sub

    Private Sub chkActiver_CheckedChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles chkActiver.CheckedChanged
        ' Turning the system off greys out the connection controls and the channel choices, but
        ' their values are still saved on OK.
        pActiver.Enabled = chkActiver.Checked
        gbCanauxActifs.Enabled = chkActiver.Checked
    End Sub

    Private Sub btRafraichirPortSerie_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btRafraichirPortSerie.Click
        Call AfficherPortSerie()
    End Sub

    ''' <summary>
    ''' Only this radio button is handled. Checking rbAdresseIp unchecks rbPortSerie, which raises
    ''' this event and takes the Else branch.
    ''' </summary>
    Private Sub rbPortSerie_CheckedChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles rbPortSerie.CheckedChanged
        If rbPortSerie.Checked = True Then
            cbPortSerie.Enabled = True
            ipAdresseDistante.Enabled = False
            numPortDistant.Enabled = False
            numPortLocal.Enabled = False
        Else
            cbPortSerie.Enabled = False
            ipAdresseDistante.Enabled = True
            numPortDistant.Enabled = True
            numPortLocal.Enabled = True
        End If
    End Sub

    Private Sub cbPortSerie_SelectedIndexChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cbPortSerie.SelectedIndexChanged
        ' The test button depends only on a serial port being selected, whichever connection mode
        ' is chosen.
        If cbPortSerie.SelectedIndex <> -1 Then
            btTester.Enabled = True
        Else
            btTester.Enabled = False
        End If
    End Sub

    Private Sub cbProtocole_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbProtocole.SelectedValueChanged
        Dim l_Protocole As Syvivex.Chronometre.Systeme.EnumProtocole = CType(cbProtocole.SelectedValue, Syvivex.Chronometre.Systeme.EnumProtocole)

        ' Protocols 0 to 3 use both a remote and a local port, each defaulting to 2008. Protocols
        ' 5 and 6 use only the remote port, defaulting to 7000, and hide the local port. Any
        ' change of protocol overwrites ports the user typed.
        Select Case CInt(l_Protocole)
            Case 0 To 3

                rbAdresseIp.Visible = True
                ipAdresseDistante.Visible = True
                lblPortDistant.Visible = True
                numPortDistant.Visible = True
                lblPortLocal.Visible = True
                numPortLocal.Visible = True

                numPortDistant.Value = 2008
                numPortLocal.Value = 2008

            Case 5, 6

                rbAdresseIp.Visible = True
                ipAdresseDistante.Visible = True
                lblPortDistant.Visible = True
                numPortDistant.Visible = True
                lblPortLocal.Visible = False
                numPortLocal.Visible = False

                numPortDistant.Value = 7000

        End Select

        AfficherCanaux()
    End Sub

    Private Sub btTester_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btTester.Click
        Try
            _Test = False
            _DateHeureTest = Date.Now
            ' The test writes only the connection copy; the shared active channels change only on OK.
            Call EcrireDonnees(False)

            If _ChronometreConnexion.UtiliserPortSerie = True Then
                ' A serial test passes only the port name and protocol. The network test below
                ' passes address, remote port, protocol, an empty string and the local port.
                _Chronometre.OuvrirConnexion(_ChronometreConnexion.PortSerie, _ChronometreConnexion.Protocole)
            Else
                _Chronometre.OuvrirConnexion(_ChronometreConnexion.AdresseIP, _ChronometreConnexion.PortDistant, _ChronometreConnexion.Protocole, "", _ChronometreConnexion.PortLocal)
            End If
            TimerTest.Enabled = True
            ' The whole form stays disabled until TimerTest_Tick ends the test, which blocks a second
            ' test from starting while one is pending.
            Me.Enabled = False
        Catch ex As Exception
            FormMain.EcrireException(ex, True)
        End Try
    End Sub

    Private Sub Chronometre_EtatRecu(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _Chronometre.EtatRecu
        Try
            ' The Systeme events can be raised off the UI thread; BeginInvoke queues the handler
            ' so _Test is only written on the UI thread that TimerTest_Tick reads it from.
            If Me.InvokeRequired = True Then
                ' The handler re-enters itself on the UI thread with the same arguments, where
                ' InvokeRequired is False.
                Me.BeginInvoke(New DelegateChronometreEtatRecu(AddressOf Chronometre_EtatRecu), New Object() {Sender, e})
            Else
                _Test = True
            End If
        Catch ex As Exception
            Syvivex.TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marshalled to the UI thread the same way as Chronometre_EtatRecu. Once the link reports
    ''' Connecte, a state request is sent; the EtatRecu event is what marks the test successful.
    ''' </summary>
    Private Sub Chronometre_ConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _Chronometre.ConnexionChange
        Try
            If Me.InvokeRequired = True Then
                Me.BeginInvoke(New DelegateChronometreConnexionChange(AddressOf Chronometre_ConnexionChange), New Object() {Sender, e})
            Else
                If _Chronometre.Connexion = Syvivex.Chronometre.Systeme.EnumConnexion.Connecte Then
                    _Chronometre.EnvoyerCommande(Syvivex.Chronometre.Systeme.EnumCommande.Etat, Nothing)
                End If
            End If
        Catch ex As Exception
            Syvivex.TraceApp.Ecrire(ex)
        End Try
    End Sub

    Private Sub TimerTest_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerTest.Tick
        ' TimerTest ticks every 500 ms, so with no reply the test ends on the first tick past 3 s,
        ' about 3.5 s after the click.
        If _Test = True OrElse Date.Now.Subtract(_DateHeureTest).TotalSeconds > 3 Then
            ' The timer is stopped before the message box opens. Otherwise ticks handled while the
            ' modal box runs would show a second message.
            TimerTest.Enabled = False
            Me.Enabled = True
            _Chronometre.FermerConnexion()

            If _Test = True Then
                System.Windows.Forms.MessageBox.Show(My.Resources.lang.MessageChronometreDetecte, My.Resources.lang.Information, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                System.Windows.Forms.MessageBox.Show(My.Resources.lang.MessageChronometrePasDetecte, My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If
    End Sub

    Private Sub btOK_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' The clone's reference becomes the shared setting. EcrireDonnees then writes the current
        ' controls into that same object and updates the active channels.
        FormMain.Parametres.ChronometreConnexion = _ChronometreConnexion
        Call EcrireDonnees()
    End Sub

End Class
