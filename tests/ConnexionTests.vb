Imports System.Net
Imports System.Text
Imports System.Threading
Imports Syvivex.Connexion

''' <summary>
''' Connexions de la bibliothèque sur 127.0.0.1 (ports 31000-31100) : client et serveur TCP, UDP,
''' port série sur une paire de pty faite par socat (/tmp/lib-pty-*).
''' </summary>
Public Class ConnexionTests

    ''' <summary>
    ''' Code page 1252 maps each character to one byte, so string lengths here equal the byte counts
    ''' given to Write, Send and Lire.
    ''' </summary>
    Private Shared ReadOnly Ascii As Encoding = Encoding.GetEncoding(1252)

    ''' <summary>
    ''' Attend qu'une condition devienne vraie (au plus Delai ms).
    ''' </summary>
    Friend Shared Function Attendre(Condition As Func(Of Boolean), Optional Delai As Integer = 5000) As Boolean
        ' Polls every 20 ms. The deadline is checked only after the condition fails, so a
        ' condition already true returns True at once, even with a zero delay. A condition that
        ' stays false returns False after Delai ms, and callers turn that into a failed assertion.
        Dim Fin = Date.Now.AddMilliseconds(Delai)
        Do Until Condition()
            If Date.Now > Fin Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Read may return fewer bytes than asked, so the loop adds them up until Taille bytes have
    ''' arrived or Read returns 0 at end of stream. An empty result therefore means the peer closed,
    ''' and a Taille of 0 returns "" without reading. The 3000 ms timeout makes a silent peer raise
    ''' an IOException instead of blocking the test.
    ''' </summary>
    Private Shared Function Lire(Flux As IO.Stream, Taille As Integer) As String
        Dim Octets(Taille - 1) As Byte, Lus As Integer = 0
        Flux.ReadTimeout = 3000
        Do While Lus < Taille
            Dim N = Flux.Read(Octets, Lus, Taille - Lus)
            If N = 0 Then Exit Do
            Lus += N
        Loop
        Return Ascii.GetString(Octets, 0, Lus)
    End Function

    Private Shared Function Point(Port As Integer) As IPEndPoint
        Return New IPEndPoint(IPAddress.Loopback, Port)
    End Function

#Region "TcpClient"

    ''' <summary>
    ''' Each ConnexionChange records Client.Connexion as read inside the handler, which gives the
    ''' states in event order. The list is locked while adding because the handler may run on a
    ''' thread other than the test's.
    ''' </summary>
    Private Shared Function SuivreEtats(Client As TcpClient) As List(Of TcpClient.EnumConnexion)
        Dim Etats As New List(Of TcpClient.EnumConnexion)
        AddHandler Client.ConnexionChange, Sub(s, e)
                                               SyncLock Etats
                                                   Etats.Add(Client.Connexion)
                                               End SyncLock
                                           End Sub
        Return Etats
    End Function

    <Fact>
    Public Sub TcpClientEchange()
        Dim Serveur As New Sockets.TcpListener(Point(31001))
        Dim Client As New TcpClient
        Dim Etats = SuivreEtats(Client)
        Dim Recu As New ManualResetEvent(False)
        AddHandler Client.DonneesRecues, Sub(s, e) Recu.Set()
        Serveur.Start()
        Try
            Client.OuvrirConnexion("127.0.0.1", 31001, 3)
            ' AcceptTcpClient returns once the connection reaches the listener, but the client's
            ' own state may change slightly later, hence the poll for Connecte.
            Using Distant = Serveur.AcceptTcpClient(), Flux = Distant.GetStream()
                Assert.True(Attendre(Function() Client.Connexion = TcpClient.EnumConnexion.Connecte))
                Flux.Write(Ascii.GetBytes("bonjour"), 0, 7)
                Assert.True(Recu.WaitOne(3000))
                Assert.Equal("bonjour", Ascii.GetString(Client.ObtenirBuffer()))
                ' Removing 3 bytes from "bonjour" leaves "jour", so SupprimerBuffer drops bytes
                ' from the front of the buffer.
                Client.SupprimerBuffer(3)
                Assert.Equal("jour", Ascii.GetString(Client.ObtenirBuffer()))

                Client.EnvoyerDonnees("salut")
                Assert.Equal("salut", Lire(Flux, 5))

                Client.FermerConnexion()
                ' A one-byte read giving "" means Read hit end of stream, so the client's close
                ' reached the server side.
                Assert.Equal("", Lire(Flux, 1))
            End Using
        Finally
            ' Closing a second time adds no state: the sequence checked after the Finally has
            ' exactly three entries.
            Client.FermerConnexion()
            Serveur.Stop()
        End Try
        Assert.Equal("ConnexionEnCours Connecte Deconnecte", String.Join(" ", Etats))
        ' The "jour" still held before the close is expected to be gone afterwards.
        Assert.Empty(Client.ObtenirBuffer())
    End Sub

    ''' <summary>
    ''' Le tampon garde les 8192 octets les plus récents ; la fermeture par le serveur déconnecte
    ''' le client.
    ''' </summary>
    <Fact>
    Public Sub TcpClientTamponPleinEtFermetureServeur()
        Dim Serveur As New Sockets.TcpListener(Point(31002))
        Dim Client As New TcpClient With {.TailleBuffer = 100}
        ' Values cycle from 0 to 250, so a buffer cut at the wrong offset would not match. Keeping
        ' the last 8192 of 10000 bytes starts at index 1808, whose value is 1808 Mod 251 = 51.
        Dim Donnees = Enumerable.Range(0, 10000).Select(Function(i) CByte(i Mod 251)).ToArray
        Serveur.Start()
        Try
            Client.OuvrirConnexion(Point(31002))
            Using Distant = Serveur.AcceptTcpClient()
                Assert.True(Attendre(Function() Client.Connexion = TcpClient.EnumConnexion.Connecte))
                Distant.GetStream().Write(Donnees, 0, Donnees.Length)
                ' The last byte sent is 9999 Mod 251 = 210, and the wait ends once the buffer ends
                ' with that value.
                Assert.True(Attendre(Function() Client.ObtenirBuffer().LastOrDefault = Donnees.Last))
                Assert.Equal(Donnees.Skip(10000 - 8192), Client.ObtenirBuffer())
            End Using
            ' Leaving the Using closes the server-side connection. The client must then reach
            ' Deconnecte by itself, with no call to FermerConnexion.
            Assert.True(Attendre(Function() Client.Connexion = TcpClient.EnumConnexion.Deconnecte))
        Finally
            Client.FermerConnexion()
            Serveur.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Sans serveur : nouvel essai toutes les 2 s jusqu'au serveur, ou abandon après
    ''' NombreEssaisMax essais.
    ''' </summary>
    <Fact>
    Public Sub TcpClientEssais()
        Dim Client As New TcpClient
        Dim Etats = SuivreEtats(Client)
        ' Nothing listens on 31003 yet. With the third argument set to 1, the client is expected
        ' to report ConnexionEnCours then Deconnecte and stop; the 8 s wait leaves room for
        ' attempts spaced 2 s apart.
        Client.OuvrirConnexion("127.0.0.1", 31003, 1)
        Assert.True(Attendre(Function() Etats.Count = 2, 8000))
        Assert.Equal("ConnexionEnCours Deconnecte", String.Join(" ", Etats))

        Dim Serveur As New Sockets.TcpListener(Point(31003))
        Try
            ' Called without the third argument. The listener starts only 500 ms later, so the
            ' first attempt fails and a later retry must connect within 8 s.
            Client.OuvrirConnexion("127.0.0.1", 31003)
            Thread.Sleep(500)
            Serveur.Start()
            Assert.True(Attendre(Function() Client.Connexion = TcpClient.EnumConnexion.Connecte, 8000))
        Finally
            Client.FermerConnexion()
            Serveur.Stop()
        End Try
    End Sub

#End Region

#Region "TcpListener"

    <Fact>
    Public Sub TcpListenerPlusieursClients()
        Dim Serveur As New TcpListener
        ' Concurrent queues are used because the events arrive from the server's threads while the
        ' test reads the counts; the order in the queues is compared at the end.
        Dim Connectes As New Concurrent.ConcurrentQueue(Of IPEndPoint), Deconnectes As New Concurrent.ConcurrentQueue(Of IPEndPoint)
        AddHandler Serveur.ClientConnecte, Sub(s, e) Connectes.Enqueue(e.IpDistanteEndPoint)
        AddHandler Serveur.ClientDeconnecte, Sub(s, e) Deconnectes.Enqueue(e.IpDistanteEndPoint)
        Serveur.Demarrer(31010, "127.0.0.1")
        Try
            Assert.Equal(31010, Serveur.PortLocal)
            Using A As New Sockets.TcpClient("127.0.0.1", 31010), B As New Sockets.TcpClient("127.0.0.1", 31010)
                ' A client's local endpoint is what the server sees as its remote endpoint. It is
                ' the key for the per-client buffers, sends and closes below.
                Dim PointA = DirectCast(A.Client.LocalEndPoint, IPEndPoint), PointB = DirectCast(B.Client.LocalEndPoint, IPEndPoint)
                Assert.True(Attendre(Function() Connectes.Count = 2))
                Assert.Equal(2, Serveur.ObtenirClientsConnectes().Length)

                A.GetStream().Write(Ascii.GetBytes("AAA"), 0, 3)
                B.GetStream().Write(Ascii.GetBytes("BB"), 0, 2)
                Assert.True(Attendre(Function() Serveur.ObtenirBufferClient(PointA).Length = 3 AndAlso Serveur.ObtenirBufferClient(PointB).Length = 2))
                Assert.Equal("AAA", Ascii.GetString(Serveur.ObtenirBufferClient(PointA)))
                Serveur.SupprimerBufferClient(PointA, 1)
                Assert.Equal("AA", Ascii.GetString(Serveur.ObtenirBufferClient(PointA)))
                ' An endpoint that never connected yields Nothing rather than an empty array.
                Assert.Null(Serveur.ObtenirBufferClient(Point(1)))

                Serveur.EnvoyerDonnees("pour B", PointB)
                Assert.Equal("pour B", Lire(B.GetStream(), 6))
                ' A has nothing pending, so data addressed to B went only to B.
                Assert.Equal(0, A.Available)

                Serveur.FermerClient(PointA)
                Assert.Equal("", Lire(A.GetStream(), 1))
                B.Close()
                Assert.True(Attendre(Function() Deconnectes.Count = 2))
                ' ConcurrentQueue enumerates in enqueue order, so this checks that A, closed by
                ' the server, was reported before B, closed by its own side.
                Assert.Equal({PointA, PointB}, Deconnectes)
                Assert.Empty(Serveur.ObtenirClientsConnectes())
            End Using
        Finally
            Serveur.Arreter()
        End Try
        Assert.False(Serveur.Demarre)
    End Sub

    ''' <summary>
    ''' Au maximum de clients le serveur n'écoute plus ; un client qui part libère une place.
    ''' </summary>
    <Fact>
    Public Sub TcpListenerNombreClientsMaximum()
        Dim Serveur As New TcpListener With {.NombreClientsMaximum = 1}
        Dim Connectes As Integer
        AddHandler Serveur.ClientConnecte, Sub(s, e) Interlocked.Increment(Connectes)
        Serveur.Demarrer(Point(31011))
        Try
            Using A As New Sockets.TcpClient("127.0.0.1", 31011)
                Assert.True(Attendre(Function() Connectes = 1))
                ' ClientConnecte part avant l'arrêt de l'écoute qui le suit.
                Thread.Sleep(300)
                ' The connection is refused, which shows the listening socket itself is closed at
                ' the maximum, rather than accepts merely being delayed.
                Assert.Throws(Of Sockets.SocketException)(Function() New Sockets.TcpClient("127.0.0.1", 31011))
            End Using
            ' The server must notice that A was disposed and drop its count to 0. C then
            ' connecting and raising a second ClientConnecte shows that listening resumed.
            Assert.True(Attendre(Function() Serveur.ObtenirClientsConnectes().Length = 0))
            Using C As New Sockets.TcpClient("127.0.0.1", 31011)
                Assert.True(Attendre(Function() Connectes = 2))
            End Using
        Finally
            Serveur.Arreter()
        End Try
    End Sub

    ''' <summary>
    ''' Un gestionnaire de DonneesRecues qui ferme son client, ou arrête le serveur, ne fait pas
    ''' tomber le processus (la lecture n'est pas relancée sur le flux fermé) ; le serveur sert encore.
    ''' </summary>
    <Fact>
    Public Sub TcpListenerFermetureDansGestionnaire()
        Dim Serveur As New TcpListener
        Dim Arret As Boolean, Deconnectes As Integer
        ' Arret is also the loop variable of the For Each below. The handler therefore reads each
        ' pass's value to decide between closing the client and stopping the whole server.
        AddHandler Serveur.DonneesRecues, Sub(s, e)
                                              If Arret Then Serveur.Arreter() Else Serveur.FermerClient(e.IpDistanteEndPoint)
                                          End Sub
        AddHandler Serveur.ClientDeconnecte, Sub(s, e) Interlocked.Increment(Deconnectes)
        Try
            ' The first two passes check that the server still serves after a handler closed a
            ' client. The third pass stops the server, and the fourth restarts it through the
            ' Demarrer call at the top of the loop.
            For Each Arret In {False, False, True, True}
                If Not Serveur.Demarre Then Serveur.Demarrer(Point(31012))
                Using A As New Sockets.TcpClient("127.0.0.1", 31012)
                    A.GetStream().Write({1}, 0, 1)
                    ' In both modes the client sees end of stream, so the close made inside the
                    ' handler took effect.
                    Assert.Equal("", Lire(A.GetStream(), 1))
                End Using
                ' Arreter finit après la fermeture du client.
                Assert.True(Attendre(Function() Serveur.Demarre <> Arret))
            Next
            Thread.Sleep(500)
            ' Only the two FermerClient passes are expected to raise ClientDeconnecte; stopping
            ' the server from the handler raises none.
            Assert.Equal(2, Deconnectes)
        Finally
            Serveur.Arreter()
        End Try
    End Sub

#End Region

#Region "UdpClient"

    <Fact>
    Public Sub UdpClientToutEmetteur()
        Dim Udp As New UdpClient
        Dim Changements As Integer, Deconnecte As IPEndPoint = Nothing
        AddHandler Udp.ConnexionChange, Sub(s, e) Changements += 1
        AddHandler Udp.ClientDeconnecte, Sub(s, e) Deconnecte = e.IpDistanteEndPoint
        ' No fixed peer is given, so datagrams from any sender are accepted, and each sender
        ' becomes a client keyed by its source endpoint.
        Udp.OuvrirConnexion(31020, "127.0.0.1")
        Using A As New Sockets.UdpClient(Point(31021)), B As New Sockets.UdpClient(Point(31022))
            Try
                Assert.True(Udp.Connecte)
                A.Send(Ascii.GetBytes("un"), 2, Point(31020))
                B.Send(Ascii.GetBytes("deux"), 4, Point(31020))
                A.Send(Ascii.GetBytes("+"), 1, Point(31020))
                ' A's two datagrams, "un" and "+", are appended to one buffer, giving "un+" of
                ' length 3.
                Assert.True(Attendre(Function() Udp.ObtenirClientsConnectes().Length = 2 AndAlso Udp.ObtenirBufferClient(Point(31021)).Length = 3))
                Assert.Equal("un+", Ascii.GetString(Udp.ObtenirBufferClient(Point(31021))))
                Assert.Equal("deux", Ascii.GetString(Udp.ObtenirBufferClient(Point(31022))))

                A.Client.ReceiveTimeout = 3000
                Udp.EnvoyerDonnees("retour", "127.0.0.1", 31021)
                Assert.Equal("retour", Ascii.GetString(A.Receive(Nothing)))

                Udp.FermerClient(Point(31022))
                ' This is checked without waiting, so FermerClient raises ClientDeconnecte before
                ' it returns, and it also drops that sender's buffer.
                Assert.Equal(Point(31022), Deconnecte)
                Assert.Null(Udp.ObtenirBufferClient(Point(31022)))
            Finally
                Udp.FermerConnexion()
            End Try
        End Using
        Assert.False(Udp.Connecte)
        Assert.Equal(2, Changements)
    End Sub

    ''' <summary>
    ''' Avec un correspondant fixe, les autres émetteurs sont ignorés et l'envoi sans adresse va
    ''' au correspondant.
    ''' </summary>
    <Fact>
    Public Sub UdpClientCorrespondantFixe()
        Dim Udp As New UdpClient
        Udp.OuvrirConnexion(31023, "127.0.0.1", "127.0.0.1", 31024)
        Using A As New Sockets.UdpClient(Point(31024)), B As New Sockets.UdpClient(Point(31025))
            Try
                B.Send(Ascii.GetBytes("autre"), 5, Point(31023))
                A.Send(Ascii.GetBytes("fixe"), 4, Point(31023))
                Assert.True(Attendre(Function() Udp.ObtenirBufferClient(Point(31024)) IsNot Nothing))
                ' Only A is listed: B's datagram, sent first, left no client behind.
                Assert.Equal({Point(31024)}, Udp.ObtenirClientsConnectes())

                A.Client.ReceiveTimeout = 3000
                Udp.EnvoyerDonnees("vers A")
                Assert.Equal("vers A", Ascii.GetString(A.Receive(Nothing)))
            Finally
                Udp.FermerConnexion()
            End Try
        End Using
    End Sub

#End Region

#Region "SerialPort"

    ''' <summary>
    ''' Une paire de pty (socat) tient lieu de câble : le port de la bibliothèque sur un bout, un
    ''' port série ordinaire sur l'autre.
    ''' </summary>
    <Fact>
    Public Sub SerialPortEchange()
        ' Des liens restés d'un socat arrêté brutalement pointeraient vers des pty disparus.
        IO.File.Delete("/tmp/lib-pty-a")
        IO.File.Delete("/tmp/lib-pty-b")
        ' socat links two raw ptys without echo at fixed paths, and each end passes bytes to the
        ' other.
        Dim Socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=/tmp/lib-pty-a pty,raw,echo=0,link=/tmp/lib-pty-b") With {.UseShellExecute = False})
        Dim Port As New SerialPort
        Dim Changements As Integer
        AddHandler Port.ConnexionChange, Sub(s, e) Changements += 1
        Try
            ' The links exist only once socat has created them, so the test waits for them before
            ' opening.
            Assert.True(Attendre(Function() IO.File.Exists("/tmp/lib-pty-a") AndAlso IO.File.Exists("/tmp/lib-pty-b")))
            Using Autre As New IO.Ports.SerialPort("/tmp/lib-pty-b", 19200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One) With {.ReadTimeout = 3000, .Encoding = Ascii}
                Autre.Open()
                Port.OuvrirConnexion("/tmp/lib-pty-a", 19200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
                Assert.True(Port.Connecte)
                ' There is one change right after opening, with no wait, so OuvrirConnexion raises
                ' ConnexionChange before it returns.
                Assert.Equal(1, Changements)

                Autre.Write("ABC")
                Assert.True(Attendre(Function() Port.ObtenirBuffer().Length = 3))
                Assert.Equal("ABC", Ascii.GetString(Port.ObtenirBuffer()))
                Port.SupprimerBuffer(1)
                Assert.Equal("BC", Ascii.GetString(Port.ObtenirBuffer()))

                Port.EnvoyerDonnees("été")
                Dim Recu(2) As Byte
                Assert.True(Attendre(Function() Autre.BytesToRead = 3))
                Autre.Read(Recu, 0, 3)
                ' "été" must arrive as three bytes, E9 74 E9, one per character as in code page
                ' 1252; UTF-8 would send five.
                Assert.Equal(New Byte() {&HE9, &H74, &HE9}, Recu)

                Port.FermerConnexion()
                Assert.False(Port.Connecte)
                Assert.Equal(2, Changements)
                Assert.Empty(Port.ObtenirBuffer())
            End Using
        Finally
            ' Le pty fermé d'abord termine la lecture en attente du port.
            Socat.Kill()
            ' The test waits for socat to exit. Port.FermerConnexion runs here only when the port
            ' is still open, which happens when the Try body did not reach its own close.
            Socat.WaitForExit()
            If Port.IsOpen Then Port.FermerConnexion()
        End Try
    End Sub

#End Region

End Class
