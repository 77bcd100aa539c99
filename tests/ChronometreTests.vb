Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Syvivex.Chronometre

''' <summary>
''' Chronomètre : dialogue de connexion, passages de chaque protocole, trames d'état, commandes,
''' journaux, firmware et module réseau. Les tests jouent l'appareil sur 127.0.0.1 (UDP 2012, TCP
''' 2014) ou parlent au stand-in lancé par run.sh (-p 2 : UDP 2021 -> 2022, module 9999 ; -p 5 : TCP
''' 2026).
''' </summary>
Public Class ChronometreTests
    Implements IDisposable

    ''' <summary>
    ''' La fenêtre principale laissée est libérée : finalisée à la sortie de Mono, sa zone de zoom
    ''' (ToolStripTextBox) se mesurerait sans GDI+ et l'exception finirait le processus.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LibererPrincipale()
    End Sub

    ''' <summary>
    ''' Banc binds the device to PORT_APPAREIL and opens Systeme on PORT_LOCAL; the TCP protocols 5
    ''' and 6 use PORT_TCP, where the test listens and the program connects.
    ''' </summary>
    Private Const PORT_APPAREIL As Integer = 2012
    Private Const PORT_LOCAL As Integer = 2013
    Private Const PORT_TCP As Integer = 2014
    ''' <summary>
    ''' Code page 1252 maps each character to a single byte, so the checksums below, summed on
    ''' characters or bytes, agree with what is sent.
    ''' </summary>
    Private Shared ReadOnly Enc As Encoding = Encoding.GetEncoding(1252)

#Region "Outils"

    ''' <summary>
    ''' Appareil UDP : Systeme ouvert sur PORT_LOCAL, l'appareil sur PORT_APPAREIL ; Recus garde ce
    ''' que le programme envoie, Passages ce qu'il lève.
    ''' </summary>
    Private Class Banc
        Implements IDisposable
        Public Chrono As New Systeme
        Public Appareil As New UdpClient(New IPEndPoint(IPAddress.Loopback, PORT_APPAREIL))
        Public Passages As New List(Of EventArgsPassage)
        Public Recus As New List(Of Byte())
        ''' <summary>
        ''' By default the device answers nothing; a test sets Reponse when the program's polls must
        ''' be answered.
        ''' </summary>
        Public Reponse As Func(Of Byte(), Byte()) = Function(o) Nothing

        Public Sub New(ByVal Protocole As Systeme.EnumProtocole, Optional ByVal Configurer As Action(Of Systeme) = Nothing)
            ' The handler is attached, Configurer applied and the reading thread started before
            ' the connection is opened, so settings are already in force and nothing the program
            ' sends or raises at the start is missed.
            AddHandler Chrono.PassageRecu, Sub(s, e)
                                               SyncLock Passages
                                                   Passages.Add(e)
                                               End SyncLock
                                           End Sub
            If Configurer IsNot Nothing Then Configurer(Chrono)
            Dim t As New Thread(AddressOf Lire)
            t.IsBackground = True
            t.Start()
            Chrono.OuvrirConnexion("127.0.0.1", PORT_APPAREIL, Protocole, "", PORT_LOCAL)
        End Sub

        ''' <summary>
        ''' Runs until Appareil is closed in Dispose; the exception that close raises in Receive
        ''' ends the loop and is swallowed.
        ''' </summary>
        Private Sub Lire()
            Try
                Do
                    Dim De As New IPEndPoint(IPAddress.Any, 0)
                    ' De receives the sender's endpoint, so any reply goes back to the program's
                    ' own local port.
                    Dim o As Byte() = Appareil.Receive(De)
                    SyncLock Recus
                        Recus.Add(o)
                    End SyncLock
                    ' Each datagram is recorded before Reponse is asked for an answer, so tests
                    ' can check both the polls and the replies.
                    Dim r As Byte() = Reponse(o)
                    If r IsNot Nothing Then Appareil.Send(r, r.Length, De)
                Loop
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Envoyer(ByVal o As Byte())
            ' Frames from the device go to PORT_LOCAL, where the program listens.
            Appareil.Send(o, o.Length, New IPEndPoint(IPAddress.Loopback, PORT_LOCAL))
        End Sub

        ''' <summary>
        ''' Hex is in BitConverter format, such as "1B-12", and must match a whole datagram; a
        ''' command received with other bytes in the same datagram does not count.
        ''' </summary>
        Public Function Recu(ByVal Hex As String) As Boolean
            SyncLock Recus
                Return Recus.Exists(Function(o) BitConverter.ToString(o) = Hex)
            End SyncLock
        End Function

        ''' <summary>
        ''' Read under the lock because passages are added from the thread that raises PassageRecu.
        ''' </summary>
        Public Function NombrePassages() As Integer
            SyncLock Passages
                Return Passages.Count
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Chrono.FermerConnexion()
            Appareil.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Reverse of BitConverter.ToString: "3C-01" gives the bytes &amp;H3C and &amp;H01.
    ''' </summary>
    Private Shared Function Octets(ByVal Hex As String) As Byte()
        Return Array.ConvertAll(Hex.Split("-"c), Function(h) Convert.ToByte(h, 16))
    End Function

    ''' <summary>
    ''' Trame Syvivex (9600/19200) : "&lt;" canal transpondeur heure, checksum décimal sur 4
    ''' chiffres (somme des octets depuis l'index 1), puis "&gt;" CR LF.
    ''' </summary>
    Private Shared Function TrameSyvivex(ByVal Corps As String, Optional ByVal Decalage As Integer = 0) As Byte()
        ' The leading "<" is skipped. For a body "<AB", 65 + 66 = 131 gives "0131"; Decalage
        ' shifts the sum to build a frame whose checksum is wrong.
        Dim Somme As Integer = 0
        For Each c As Char In Corps.Substring(1)
            Somme += AscW(c)
        Next
        Return Enc.GetBytes(Corps & (Somme + Decalage).ToString("0000") & ">" & vbCr & vbLf)
    End Function

#End Region

#Region "Dialogue de connexion"

    ''' <summary>
    ''' Tester : stand-in Syvivex en UDP, stand-in ligne (protocole 5) en TCP, appareil muet.
    ''' </summary>
    <Theory>
    <InlineData(2, 2021, 2022, True)>
    <InlineData(5, 2026, 0, True)>
    <InlineData(2, 2029, 2013, False)>
    Public Sub DialogueTesterDetecteOuNon(ByVal Protocole As Integer, ByVal PortDistant As Integer, ByVal PortLocal As Integer, ByVal Detecte As Boolean)
        Using Form As New CameraRecorder.FormChronometre
            Form.Show()
            Form.chkActiver.Checked = True
            Form.cbProtocole.SelectedValue = Protocole
            Form.rbAdresseIp.Checked = True
            Form.ipAdresseDistante.Value = IPAddress.Loopback
            Form.numPortDistant.Value = PortDistant
            If PortLocal <> 0 Then Form.numPortLocal.Value = PortLocal
            ' The active channels are cloned before channel 0 is toggled in the dialog, so the
            ' final comparison is against the values from before and not against an array the
            ' dialog may have changed.
            Dim Canaux As Boolean() = DirectCast(CameraRecorder.My.MyProject.Forms.FormMain.Parametres.CanauxActifs.Clone(), Boolean())
            Form.lbCanauxActifs.SetItemChecked(0, Not Canaux(0))
            Dim Debut As DateTime = DateTime.Now
            Dim Titre As String
            Using Boites As New Fenetres
                ' Waits up to 6 s for a box; its title is Information when the device answered and
                ' Erreur when it did not.
                Form.btTester.PerformClick()
                Attendre(Function() Boites.Titres.Count > 0, 6000)
                Titre = Boites.Titres.FirstOrDefault()
            End Using
            Dim Duree As Double = DateTime.Now.Subtract(Debut).TotalSeconds

            Assert.Equal(If(Detecte, CameraRecorder.My.Resources.lang.Information, CameraRecorder.My.Resources.lang.Erreur), Titre)
            ' A device that answers must be found in under 3 s; the silent port must take at least
            ' 3 s before the error, which shows the test waited for a reply.
            Assert.True(If(Detecte, Duree < 3, Duree >= 3))
            Form.Close()
            ' Fermé sans OK : les canaux actifs sont ceux d'avant.
            Assert.Equal(Canaux, CameraRecorder.My.MyProject.Forms.FormMain.Parametres.CanauxActifs)
        End Using
    End Sub

    <Fact>
    Public Sub MenuConnexionEnregistreEtReconnecte()
        Dim Main As CameraRecorder.FormMain = Principale()
        Dim Fichier As String = Path.Combine(Syvivex.Fonctions.Fichier.ObtenirRepertoireData, "Settings.xml")
        ' Validating the dialog rewrites Settings.xml, so its text is kept and restored in
        ' Finally.
        Dim Sauvegarde As String = If(File.Exists(Fichier), File.ReadAllText(Fichier), Nothing)
        Try
            ' A fresh Connexion keeps settings left by other tests from affecting what the dialog
            ' shows and saves.
            Main.Parametres.ChronometreConnexion = New Connexion
            ' The callback gets the dialog opened by the menu item and fills it as a user would
            ' before clicking OK.
            Repondre(Main.tsmiConnexionSystemeChronometrage, Sub(f)
                                                                 Dim d As CameraRecorder.FormChronometre = DirectCast(f, CameraRecorder.FormChronometre)
                                                                 d.chkActiver.Checked = True
                                                                 d.cbProtocole.SelectedValue = 2
                                                                 d.rbAdresseIp.Checked = True
                                                                 d.numPortDistant.Value = 2027
                                                                 d.numPortLocal.Value = 2015
                                                                 d.btOK.PerformClick()
                                                             End Sub)
            Attendre(Function() Main.Chronometre.Connexion = Systeme.EnumConnexion.Connecte)

            Assert.Equal(2015, Main.Parametres.ChronometreConnexion.PortLocal)
            ' Checks both the setting in memory and the file on disk, since OK must save as well
            ' as reconnect.
            Assert.Contains("<PortDistant>2027</PortDistant>", File.ReadAllText(Fichier))
            Assert.Equal(Systeme.EnumConnexion.Connecte, Main.Chronometre.Connexion)
            Assert.Equal("127.0.0.1:2027 (" & CameraRecorder.My.Resources.lang.Connecte & ")", Main.tsslChronometreValeur.Text)
            ' Annuler : la connexion fermée à l'ouverture du dialogue est rouverte.
            Repondre(Main.tsmiConnexionSystemeChronometrage, Sub(f) DirectCast(f, CameraRecorder.FormChronometre).btAnnuler.PerformClick())
            Assert.True(Attendre(Function() Main.Chronometre.Connexion = Systeme.EnumConnexion.Connecte))
        Finally
            ' Closes the connection and the received-data file that the main form opened, so later
            ' tests can reuse the ports and read the log.
            Main.Chronometre.FermerConnexion()
            Main.Chronometre.FermerFichierDonneesRecues()
            If Sauvegarde IsNot Nothing Then File.WriteAllText(Fichier, Sauvegarde)
        End Try
    End Sub

#End Region

#Region "Passages"

    ''' <summary>
    ''' Un passage par analyseur réseau (ordinaux 2, 3 et 5 à 7 ; 1 a celui de 2) : canal B03 ou
    ''' 3e canal, transpondeur 123, 10:20:30.456. Les protocoles 0 et 4 (série) :
    ''' ChronometreSerieTests.
    ''' </summary>
    <Theory>
    <InlineData(2, "<B03 000123 10:20:30.456 ", 4, 123)>
    <InlineData(3, "<B0360540108271075000606425B0", 4, 123)>
    <InlineData(5, "TN 00010123  3 10:20:30.456", 2, 123)>
    <InlineData(6, "TN 0123 0000103 10:20:30.456", 2, 123)>
    <InlineData(7, "3C-01-00-7B-0A-14-1E-2D-06-28-14-00-00-7B-3E", 0, 123)>
    Public Sub PassageParProtocole(ByVal Protocole As Integer, ByVal Trame As String, ByVal Canal As Integer, ByVal Transpondeur As Integer)
        Dim Passage As EventArgsPassage = Nothing
        Dim p As Systeme.EnumProtocole = CType(Protocole, Systeme.EnumProtocole)

        Select Case Protocole
            Case 5, 6
                ' The listener is started before OuvrirConnexion because in protocols 5 and 6 the
                ' program connects to the device as a client; AcceptTcpClient blocks until it
                ' does.
                Dim Ecoute As New TcpListener(IPAddress.Loopback, PORT_TCP)
                Ecoute.Start()
                Dim Chrono As New Systeme
                AddHandler Chrono.PassageRecu, Sub(s, e) Passage = e
                Chrono.OuvrirConnexion("127.0.0.1", PORT_TCP, p)
                Using Client As TcpClient = Ecoute.AcceptTcpClient()
                    Attendre(Function() Chrono.Connexion = Systeme.EnumConnexion.Connecte)
                    ' These line-based protocols get the frame followed by CR LF, with no checksum
                    ' added.
                    Dim o As Byte() = Enc.GetBytes(Trame & vbCrLf)
                    Client.GetStream.Write(o, 0, o.Length)
                    Attendre(Function() Passage IsNot Nothing)
                    Chrono.FermerConnexion()
                End Using
                Ecoute.Stop()
            Case Else
                ' The remaining protocols go through UDP with automatic acknowledgement turned on.
                Using b As New Banc(p, Sub(c) c.AcquittementAutomatique = True)
                    If Protocole = 7 Then
                        ' Le programme interroge (1B 12 31 13 2B) ; l'appareil répond par le passage.
                        b.Reponse = Function(o) If(BitConverter.ToString(o) = "1B-12-31-13-2B", Octets(Trame), Nothing)
                    ElseIf Protocole = 3 Then
                        ' Protocol 3 uses a hexadecimal checksum on 4 digits over every byte after
                        ' the first, for example a sum of 1000 gives "03E8", then ">" CR LF.
                        b.Envoyer(Enc.GetBytes(Trame & (Enc.GetBytes(Trame).Skip(1).Sum(Function(x) CInt(x))).ToString("X4") & ">" & vbCrLf))
                    Else
                        b.Envoyer(TrameSyvivex(Trame))
                    End If
                    ' The wait's result is not checked here; Assert.NotNull below reports the
                    ' failure, and the guard avoids an index error on an empty list.
                    Attendre(Function() b.NombrePassages > 0)
                    If b.NombrePassages > 0 Then Passage = b.Passages(0)
                End Using
        End Select

        Assert.NotNull(Passage)
        Assert.Equal(CByte(Canal), Passage.Canal)
        Assert.Equal(Transpondeur, Passage.Transpondeur)
        Assert.Equal(New TimeSpan(0, 10, 20, 30, 456), Passage.TempsTranspondeur)
    End Sub

    ''' <summary>
    ''' Photocellule (transpondeur 255) en heure du jour : date du jour, niveau 255.
    ''' </summary>
    <Fact>
    Public Sub PhotocelluleHeureDuJour()
        ' With TempsCourseHeureJour set, the photocell time is added to today's date.
        Using b As New Banc(Systeme.EnumProtocole.Syvivex19200, Sub(c) c.TempsCourseHeureJour = True)
            b.Envoyer(TrameSyvivex("<STA 000255 10:20:30.456 "))
            Assert.True(Attendre(Function() b.NombrePassages > 0))
            Assert.True(b.Passages(0).EstPhotocellule)
            Assert.Equal(Today.Add(New TimeSpan(0, 10, 20, 30, 456)), b.Passages(0).DateHeurePhotocellule)
        End Using
    End Sub

    ''' <summary>
    ''' Checksum faux : le programme redemande le passage (1B 12) trois fois, puis l'acquitte (1B 11)
    ''' et l'abandonne ; la trame renvoyée juste est reçue.
    ''' </summary>
    <Fact>
    Public Sub ChecksumFauxRedemandeEtAbandon()
        Using b As New Banc(Systeme.EnumProtocole.Syvivex19200)
            Dim Bonne As Byte() = TrameSyvivex("<BOX 000042 00:01:02.003 ")
            ' Decalage 1 makes the checksum one too high, so only this frame is rejected.
            Dim Mauvaise As Byte() = TrameSyvivex("<BOX 000042 00:01:02.003 ", 1)
            b.Envoyer(Mauvaise)
            ' The first bad frame must bring a 1B 12 request and no passage.
            Assert.True(Attendre(Function() b.Recu("1B-12")))
            Assert.Equal(0, b.NombrePassages)
            b.Envoyer(Bonne)
            Assert.True(Attendre(Function() b.NombrePassages = 1))

            ' Four bad frames 100 ms apart: after three requests the program acknowledges with 1B
            ' 11 and gives up, so the count of passages stays at 1.
            For i As Integer = 1 To 4
                b.Envoyer(Mauvaise)
                Thread.Sleep(100)
            Next
            Assert.True(Attendre(Function() b.Recu("1B-11")))
            Assert.Equal(1, b.NombrePassages)
        End Using
    End Sub

    ''' <summary>
    ''' Passage précédé d'une autre trame dans le même buffer (le même passage en 19200 et FFM, la
    ''' réponse sans passage en RFID) : son checksum part de son propre début.
    ''' </summary>
    <Theory>
    <InlineData(2, "<B03 000123 10:20:30.456 ")>
    <InlineData(3, "<B0360540108271075000606425B0")>
    <InlineData(7, "3C-01-00-7B-0A-14-1E-2D-06-28-14-00-00-7B-3E")>
    Public Sub PassageApresAutreTrame(ByVal Protocole As Integer, ByVal Trame As String)
        Using b As New Banc(CType(Protocole, Systeme.EnumProtocole), Sub(c) c.AcquittementAutomatique = True)
            If Protocole = 7 Then
                ' The RFID device answers the poll with the no-passage reply AE 43 F3 FF followed
                ' by the passage in the same datagram; one passage is enough.
                b.Reponse = Function(o) If(BitConverter.ToString(o) = "1B-12-31-13-2B", Octets("AE-43-F3-FF-" & Trame), Nothing)
            Else
                Dim o As Byte() = If(Protocole = 3, Enc.GetBytes(Trame & Enc.GetBytes(Trame).Skip(1).Sum(Function(x) CInt(x)).ToString("X4") & ">" & vbCrLf), TrameSyvivex(Trame))
                ' For protocols 2 and 3 the same frame is sent twice in one datagram and both
                ' copies must be read, the second with its checksum counted from its own "<".
                b.Envoyer(o.Concat(o).ToArray)
            End If
            Assert.True(Attendre(Function() b.NombrePassages >= If(Protocole = 7, 1, 2)))
            Assert.Equal(123, b.Passages(b.NombrePassages - 1).Transpondeur)
        End Using
    End Sub

    ''' <summary>
    ''' RFID : un checksum faux n'est pas levé ; l'appareil sans passage répond AE 43 F3 FF et le
    ''' programme interroge encore.
    ''' </summary>
    <Fact>
    Public Sub RfidChecksumFauxEtSansPassage()
        Dim Interrogations As Integer = 0
        Using b As New Banc(Systeme.EnumProtocole.SyvivexDistantRFID19200)
            ' Counts the polls; the first answer differs from the valid passage used above only in
            ' its next-to-last byte, and later answers are the no-passage reply.
            b.Reponse = Function(o)
                            If BitConverter.ToString(o) <> "1B-12-31-13-2B" Then Return Nothing
                            Interrogations += 1
                            If Interrogations = 1 Then Return Octets("3C-01-00-7B-0A-14-1E-2D-06-28-14-00-00-7C-3E")
                            Return Octets("AE-43-F3-FF")
                        End Function
            ' Three polls show the program keeps polling after both a bad checksum and a reply
            ' without a passage, while nothing is raised.
            Assert.True(Attendre(Function() Interrogations >= 3))
            Assert.Equal(0, b.NombrePassages)
        End Using
    End Sub

    ''' <summary>
    ''' Trame d'état : heure, bruits, niveaux, états des canaux ; heure 00:00:00 = arrêté.
    ''' </summary>
    <Theory>
    <InlineData("[01:02:03  05 06 20 21 1010000000000000]", Systeme.EnumEtatCanal.Demarre)>
    <InlineData("[00:00:00  05 06 20 21 0000000000000000]", Systeme.EnumEtatCanal.Arrete)>
    Public Sub TrameEtat(ByVal Trame As String, ByVal EtatSTA As Systeme.EnumEtatCanal)
        Dim Etats As Integer = 0
        Using b As New Banc(Systeme.EnumProtocole.Syvivex19200)
            ' Exactly one EtatRecu event is expected for one status frame.
            AddHandler b.Chrono.EtatRecu, Sub(s, e) Etats += 1
            b.Envoyer(Enc.GetBytes(Trame & vbCrLf))
            Assert.True(Attendre(Function() Etats = 1))
            ' Channels 0 and 2 follow the expected state while channel 3 stays stopped; with the
            ' time 00:00:00 every channel is stopped. Noise and level are checked on channel 1.
            Assert.Equal(EtatSTA, b.Chrono.EtatCanal(0))
            Assert.Equal(CByte(6), b.Chrono.BruitCanal(1))
            Assert.Equal(CByte(21), b.Chrono.NiveauCanal(1))
            Assert.Equal(EtatSTA, b.Chrono.EtatCanal(2))
            Assert.Equal(Systeme.EnumEtatCanal.Arrete, b.Chrono.EtatCanal(3))
        End Using
    End Sub

    ''' <summary>
    ''' Transpondeurs manquants : transpondeur et photocellule à 250 ms sur STA (attente 300 ms)
    ''' sont réunis et acquittés ; un transpondeur seul sur B01 sort après attente + 1 s.
    ''' </summary>
    <Fact>
    Public Sub TranspondeursManquantsAppariement()
        Using b As New Banc(Systeme.EnumProtocole.Syvivex19200, Sub(c)
                                                                     ' Missed-transponder waits of 300 ms are set on
                                                                     ' channels 0 and 2 before the connection is opened.
                                                                     c.TempsTranspondeursManques(0) = 300
                                                                     c.TempsTranspondeursManques(2) = 300
                                                                     c.DetecterTranspondeursManques = True
                                                                 End Sub)
            ' The transponder at .100 and the photocell at .350 are 250 ms apart, under the 300 ms
            ' wait, so they make one passage for transponder 7 carrying the photocell time, and it
            ' is acknowledged.
            b.Envoyer(TrameSyvivex("<STA 000007 10:00:00.100 "))
            b.Envoyer(TrameSyvivex("<STA 000255 10:00:00.350 "))
            Assert.True(Attendre(Function() b.NombrePassages = 1))
            Assert.Equal(7, b.Passages(0).Transpondeur)
            Assert.Equal(New TimeSpan(0, 10, 0, 0, 350), b.Passages(0).TempsPhotocellule)
            Assert.True(b.Recu("1B-11"))

            Dim Debut As DateTime = DateTime.Now
            b.Envoyer(TrameSyvivex("<B01 000008 10:00:01.000 "))
            Assert.True(Attendre(Function() b.NombrePassages = 2))
            ' A transponder alone waits 300 ms plus 1 s, so it comes out after about 1300 ms; the
            ' range from 1200 to 2500 ms allows for timing.
            Assert.InRange(DateTime.Now.Subtract(Debut).TotalMilliseconds, 1200, 2500)
        End Using
    End Sub

#End Region

#Region "Commandes"

    <Theory>
    <InlineData(2, Systeme.EnumCommande.Etat, Nothing, "1B-05")>
    <InlineData(2, Systeme.EnumCommande.Demarrer, Nothing, "1B-07")>
    <InlineData(2, Systeme.EnumCommande.Arreter, Nothing, "1B-13-5C")>
    <InlineData(2, Systeme.EnumCommande.DernierPassage, Nothing, "1B-12")>
    <InlineData(2, Systeme.EnumCommande.NiveauSTA, 37, "1B-1E-33-37")>
    <InlineData(2, Systeme.EnumCommande.Relais1, True, "1B-15")>
    <InlineData(2, Systeme.EnumCommande.Relais2, 0, "1B-1A")>
    <InlineData(7, Systeme.EnumCommande.Mode2Antennes, Nothing, "1B-01-32-9E-49")>
    <InlineData(7, Systeme.EnumCommande.Acquitter, Nothing, "1B-11-31-39-43")>
    Public Sub CommandeEnvoyee(ByVal Protocole As Integer, ByVal Commande As Systeme.EnumCommande, ByVal Argument As Object, ByVal Attendu As String)
        Using b As New Banc(CType(Protocole, Systeme.EnumProtocole))
            ' Argument is passed as Object, so a number, a boolean or nothing can be given; the
            ' exact bytes must arrive within 1 s.
            b.Chrono.EnvoyerCommande(Commande, Argument)
            Assert.True(Attendre(Function() b.Recu(Attendu), 1000))
        End Using
    End Sub

    ''' <summary>
    ''' Heure et date : l'heure en binaire, la date avec son CRC (vérifié par l'appareil) ; sans
    ''' argument rien n'est envoyé.
    ''' </summary>
    <Fact>
    Public Sub CommandesHeureEtDate()
        Using b As New Banc(Systeme.EnumProtocole.Syvivex19200)
            b.Chrono.EnvoyerCommande(Systeme.EnumCommande.HeureJour, New TimeSpan(13, 14, 15))
            b.Chrono.EnvoyerCommande(Systeme.EnumCommande.DateJour, New Date(2024, 5, 6))
            ' HeureJour without an argument must send nothing.
            b.Chrono.EnvoyerCommande(Systeme.EnumCommande.HeureJour)
            Assert.True(Attendre(Function() b.Recus.Count >= 2, 1000))
            ' The pause leaves time for any third datagram to arrive, so the count of exactly 2 is
            ' meaningful.
            Thread.Sleep(200)
            Assert.Equal(2, b.Recus.Count)
            Assert.True(b.Recu("1B-48-0D-0E-0F-74"))
            ' The date is the second datagram; only its start is checked, since its CRC is not
            ' computed here.
            Assert.StartsWith("1B-0A-0A-06-05-18-", BitConverter.ToString(b.Recus(1)))
        End Using
    End Sub

    ''' <summary>
    ''' Configuration : écriture (bloc et partie IP, checksums vérifiés par le stand-in) puis
    ''' lecture ; ConfigurationRecue rend ce qui a été écrit.
    ''' </summary>
    <Fact>
    Public Sub ConfigurationEcritureLecture()
        Dim Chrono As New Systeme
        Dim Recue As Boolean = False
        AddHandler Chrono.ConfigurationRecue, Sub(s, e) Recue = True
        Chrono.OuvrirConnexion("127.0.0.1", 2021, Systeme.EnumProtocole.Syvivex19200, "", 2022)
        Try
            Dim Ecrits As Byte() = New Byte(53) {}
            For i As Integer = 0 To 53
                ' The bytes depend on the current second, so a value left from an earlier run
                ' cannot pass; at second 10, byte 3 is 3 * 7 + 10 = 31. Mod 256 keeps each value a
                ' byte.
                Ecrits(i) = CByte((i * 7 + DateTime.Now.Second) Mod 256)
                Chrono.Configuration.Octets(i) = Ecrits(i)
            Next
            Chrono.EnvoyerCommande(Systeme.EnumCommande.EcrireConfiguration)
            Chrono.EnvoyerCommande(Systeme.EnumCommande.EcrireConfigurationIp)
            ' The pause lets both writes leave before the buffer is cleared.
            Thread.Sleep(200)
            ' Clearing the buffer ensures that the bytes compared below come from the read.
            Array.Clear(Chrono.Configuration.Octets, 0, 54)
            Chrono.EnvoyerCommande(Systeme.EnumCommande.LireConfiguration)
            Assert.True(Attendre(Function() Recue))
            ' Only the first 47 bytes are compared.
            Assert.Equal(Ecrits.Take(47).ToArray, Chrono.Configuration.Octets.Take(47).ToArray)
        Finally
            Chrono.FermerConnexion()
        End Try
    End Sub

#End Region

#Region "Journaux"

    ''' <summary>
    ''' La fenêtre principale ouvre le journal brut Log\yyyy-MM-dd.txt du dossier de données.
    ''' </summary>
    <Fact>
    Public Sub JournalDonneesBrutes()
        Dim Main As CameraRecorder.FormMain = Principale()
        ' Ticks Mod 10000 gives a transponder number that differs between runs, such as "<STA
        ' 004321 01:02:03.004 ", so the log check finds this run's frame.
        Dim Marque As String = "<STA 00" & (DateTime.Now.Ticks Mod 10000).ToString("0000") & " 01:02:03.004 "
        Main.Parametres.ChronometreConnexion = New Connexion With {.Activer = True, .PortDistant = PORT_APPAREIL, .PortLocal = PORT_LOCAL}
        Using Appareil As New UdpClient(New IPEndPoint(IPAddress.Loopback, PORT_APPAREIL))
            ' OuvrirConnexionChronometre is private, so it is called by reflection; it opens the
            ' connection from ChronometreConnexion set just above.
            GetType(CameraRecorder.FormMain).GetMethod("OuvrirConnexionChronometre", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, Nothing)
            Dim o As Byte() = TrameSyvivex(Marque)
            Appareil.Send(o, o.Length, New IPEndPoint(IPAddress.Loopback, PORT_LOCAL))
            ' The pause lets the frame be received and written before the file is closed.
            Thread.Sleep(300)
            Main.Chronometre.FermerConnexion()
            Main.Chronometre.FermerFichierDonneesRecues()
        End Using
        ' The log is found by today's date in the Log folder of the data directory, and read with
        ' the same code page as the frame.
        Dim Fichier As String = Path.Combine(Syvivex.Fonctions.Fichier.ObtenirRepertoireData, "Log", DateTime.Now.ToString("yyyy-MM-dd") & ".txt")
        Assert.Contains(Marque, File.ReadAllText(Fichier, Enc))
    End Sub

    <Fact>
    Public Sub JournalPassages()
        Dim Fichier As String = Path.Combine(Path.GetTempPath, "chrono-passages-" & Guid.NewGuid.ToString("N") & ".txt")
        Using b As New Banc(Systeme.EnumProtocole.Syvivex19200)
            ' The file is opened before the frame is sent, so the passage is written as it is
            ' received.
            b.Chrono.OuvrirFichierPassageRecu(Fichier, True)
            b.Envoyer(TrameSyvivex("<BOX 000321 01:02:03.004 "))
            Attendre(Function() b.NombrePassages = 1)
            b.Chrono.FermerFichierPassageRecu()
        End Using
        ' The passage file must start with the frame's body as received.
        Assert.StartsWith("<BOX 000321 01:02:03.004 ", File.ReadAllText(Fichier, Enc))
        File.Delete(Fichier)
    End Sub

#End Region

#Region "Firmware et module réseau"

    ''' <summary>
    ''' Mise à jour par le réseau avec le stand-in : module à 115200, paquets de 1 Ko (progression),
    ''' module à 19200, fin avec succès ; annulée à la première progression, fin en échec ; au-delà
    ''' de 255 paquets, leur numéro repart de 0.
    ''' </summary>
    <Theory>
    <InlineData(False, 2500)>
    <InlineData(True, 2500)>
    <InlineData(False, 300 * 1024)>
    Public Sub MiseAJourFirmware(ByVal Annuler As Boolean, ByVal Taille As Integer)
        Dim Fichier As String = Path.Combine(Path.GetTempPath, "chrono-fw-" & Guid.NewGuid.ToString("N") & ".bin")
        ' The firmware is filled with values 0 to 250 repeating, so the contents do not line up
        ' with the 1 KB packets.
        File.WriteAllBytes(Fichier, Enumerable.Range(0, Taille).Select(Function(i) CByte(i Mod 251)).ToArray)
        Dim Progressions As New List(Of Integer)
        Dim Fin As EventArgsMiseAJourTerminee = Nothing
        Dim Chrono As New Systeme
        ' With Annuler set, the update is cancelled from inside the first progress event.
        AddHandler Chrono.MiseAJourProgression, Sub(s, e)
                                                    Progressions.Add(e.Progression)
                                                    If Annuler Then Chrono.AnnulerMiseAJourFirmware()
                                                End Sub
        AddHandler Chrono.MiseAJourTerminee, Sub(s, e) Fin = e
        Chrono.OuvrirConnexion("127.0.0.1", 2021, Systeme.EnumProtocole.Syvivex19200, "", 2022)
        Try
            Chrono.MiseAJourFirmware(Fichier)
            Assert.True(Attendre(Function() Fin IsNot Nothing, 40000))
            Assert.Equal(Not Annuler, Fin.Succes)
            ' 2500 bytes make three packets: 1024/2500 rounds to 41 %, 2048/2500 to 82 %, then 100
            ' %. A cancelled run stops at 41. 300 KB gives 300 progress events, beyond the 255
            ' packets where numbering wraps.
            If Taille = 2500 Then Assert.Equal(If(Annuler, {41}, {41, 82, 100}), Progressions.ToArray) Else Assert.Equal(300, Progressions.Count)
        Finally
            Chrono.FermerConnexion()
            File.Delete(Fichier)
        End Try
    End Sub

    ''' <summary>
    ''' Module réseau : écriture (adresses, masque, ports) puis lecture des mêmes réglages.
    ''' </summary>
    <Fact>
    Public Sub ModuleReseauEcritureLecture()
        Dim Ecrit As EventArgsConfigurationModuleEthernet = Nothing, Lu As EventArgsConfigurationModuleEthernet = Nothing
        Dim Chrono As New Systeme
        AddHandler Chrono.EcrireConfigurationModuleEthernetTerminee, Sub(s, e) Ecrit = e
        AddHandler Chrono.LireConfigurationModuleEthernetTerminee, Sub(s, e) Lu = e
        Chrono.OuvrirConnexion("127.0.0.1", 2021, Systeme.EnumProtocole.Syvivex19200, "", 2022)
        ' The current settings are read first so they can be written back afterwards, and Lu is
        ' cleared so the second read can be told apart.
        Chrono.LireConfigurationModuleEthernet()
        Assert.True(Attendre(Function() Lu IsNot Nothing, 5000))
        Dim Avant As ConfigurationModuleEthernet = Lu.Configuration
        Lu = Nothing
        Try
            ' Writing can take up to 20 s; it must succeed before the same settings are read back
            ' and compared field by field.
            Chrono.EcrireConfigurationModuleEthernet(19200, "127.0.0.1", "255.255.0.0", "127.0.0.254", "127.0.0.1", 2021, 2022)
            Assert.True(Attendre(Function() Ecrit IsNot Nothing, 20000))
            Assert.True(Ecrit.Succes)
            Chrono.LireConfigurationModuleEthernet()
            Assert.True(Attendre(Function() Lu IsNot Nothing, 5000))
            Assert.True(Lu.Succes)
            With Lu.Configuration
                Assert.Equal({"127.0.0.1", "255.255.0.0", "127.0.0.254", "127.0.0.1"}, { .IpLocal, .IpMasque, .IpPasserelle, .IpDistante})
                Assert.Equal({19200, 2021, 2022}, { .Vitesse, .PortLocal, .PortDistant})
            End With
        Finally
            ' Le stand-in, partagé, reprend ses réglages.
            Ecrit = Nothing
            ' Writes back the settings read at the start; the result is awaited but not checked,
            ' before the connection is closed.
            With Avant
                Chrono.EcrireConfigurationModuleEthernet(.Vitesse, .IpLocal, .IpMasque, .IpPasserelle, .IpDistante, .PortLocal, .PortDistant)
            End With
            Attendre(Function() Ecrit IsNot Nothing, 20000)
            Chrono.FermerConnexion()
        End Try
    End Sub

#End Region

End Class
