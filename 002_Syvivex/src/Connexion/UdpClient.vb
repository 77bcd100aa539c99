Imports Syvivex.Connexion

Namespace Connexion
''' <summary>
''' Wraps a System.Net.Sockets.UdpClient and keeps one record per remote endpoint. OuvrirConnexion
''' binds the socket and starts a receive loop. Each datagram is appended to its sender's buffer.
''' Callers then read that buffer with ObtenirBufferClient and consume it with
''' SupprimerBufferClient. _SyncObjet guards the socket, the dictionary and all buffers, and events
''' are raised after the lock is released.
''' </summary>
Public Class UdpClient

    ''' <summary>
    ''' Per-endpoint state. Buffer concatenates received datagrams in arrival order, so datagram
    ''' boundaries are not kept.
    ''' </summary>
    Private Class Client
        Public IpDistanteEndPoint As System.Net.IPEndPoint
        Public Buffer As List(Of Byte)
        Public DateHeureConnexion As DateTime
        Public DateHeureEnvoi As DateTime
        Public DateHeureReception As DateTime

        Public Sub New(ByVal IpEndPoint As System.Net.IPEndPoint, ByVal TailleBufferTampon As Integer)
            Me.IpDistanteEndPoint = IpEndPoint
            ' Only the initial capacity; the list can grow past it until BeginReceiveCallBack
            ' trims it.
            Me.Buffer = New List(Of Byte)(TailleBufferTampon)
            Me.DateHeureConnexion = Date.Now
            ' MinValue means nothing has been sent or received yet for this endpoint.
            Me.DateHeureEnvoi = Date.MinValue
            Me.DateHeureReception = Date.MinValue
        End Sub
    End Class


    Private _UdpClient As System.Net.Sockets.UdpClient
    ''' <summary>
    ''' IPEndPoint equality compares both address and port, so one host sending from two ports gets
    ''' two entries.
    ''' </summary>
    Private _Clients As Dictionary(Of Net.IPEndPoint, Client)
    ''' <summary>
    ''' When set, only datagrams from this exact endpoint are kept, and the overloads without a
    ''' target send here. When Nothing, every sender is accepted and those overloads do nothing.
    ''' </summary>
    Private _IpDistanteEndPoint As System.Net.IPEndPoint
    Private _IpLocaleEndPoint As System.Net.IPEndPoint
    Private _Connecte As Boolean
    Private _TailleBuffer As Integer
    Private _Encodage As System.Text.Encoding
    Private _SyncObjet As New Object()

    ''' <summary>
    ''' Both the default and the minimum per-client buffer limit.
    ''' </summary>
    Private Const TAILLE_BUFFER As Integer = 8192

    Public Event ConnexionChange(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ClientConnecte(ByVal sender As Object, ByVal e As IpEventArgs)
    Public Event ClientDeconnecte(ByVal sender As Object, ByVal e As IpEventArgs)
    Public Event DonneesRecues(ByVal sender As Object, ByVal e As IpEventArgs)


    ''' <summary>
    ''' Raises ConnexionChange only on a real transition, so setting the current value again is
    ''' silent.
    ''' </summary>
    Private WriteOnly Property ChangementConnexion As Boolean
        Set(ByVal value As Boolean)
            If value <> _Connecte Then
                _Connecte = value
                RaiseEvent ConnexionChange(Me, New EventArgs())
            End If
        End Set
    End Property


    Public ReadOnly Property Connecte() As Boolean
        Get
            Return _Connecte
        End Get
    End Property

    Public ReadOnly Property IpLocaleEndPoint() As System.Net.IPEndPoint
        Get
            Return _IpLocaleEndPoint
        End Get
    End Property

    Public ReadOnly Property IpLocale() As String
        Get
            If _IpLocaleEndPoint IsNot Nothing Then
                Return _IpLocaleEndPoint.Address.ToString()
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property PortLocal() As Integer
        Get
            If _IpLocaleEndPoint IsNot Nothing Then
                Return _IpLocaleEndPoint.Port
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IpDistanteEndPoint() As System.Net.IPEndPoint
        Get
            Return _IpDistanteEndPoint
        End Get
    End Property

    Public ReadOnly Property IpDistante() As String
        Get
            If _IpDistanteEndPoint IsNot Nothing Then
                Return _IpDistanteEndPoint.Address.ToString()
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property PortDistant() As Integer
        Get
            If _IpDistanteEndPoint IsNot Nothing Then
                Return _IpDistanteEndPoint.Port
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property Encodage() As System.Text.Encoding
        Get
            Return _Encodage
        End Get
        Set(ByVal value As System.Text.Encoding)
            _Encodage = value
        End Set
    End Property

    ''' <summary>
    ''' Values below the minimum are raised to it: 4096 becomes 8192, while 16384 is kept. The trim
    ''' check reads the current value for every client, including existing ones.
    ''' </summary>
    Public Property TailleBuffer() As Integer
        Get
            Return _TailleBuffer
        End Get
        Set(ByVal value As Integer)
            If value >= TAILLE_BUFFER Then
                _TailleBuffer = value
            Else
                _TailleBuffer = TAILLE_BUFFER
            End If
        End Set
    End Property

    Public Sub New()
        _Clients = New Dictionary(Of Net.IPEndPoint, Client)()

        _Encodage = System.Text.Encoding.UTF8
        _TailleBuffer = TAILLE_BUFFER
        _Connecte = False

        _IpDistanteEndPoint = Nothing
        _IpLocaleEndPoint = Nothing
    End Sub

    ''' <summary>
    ''' Prefixes each trace with the local endpoint, or "?" before a connection is opened.
    ''' </summary>
    Private Sub LogInfo(ByVal TypeMessage As Diagnostics.TraceLevel, ByVal Texte As String)
        If IpLocaleEndPoint IsNot Nothing Then
            TraceApp.Ecrire(TypeMessage, "Client UDP (" & IpLocaleEndPoint.ToString() & ") : " & Texte)
        Else
            TraceApp.Ecrire(TypeMessage, "Client UDP (?) : " & Texte)
        End If
    End Sub

    Public Sub OuvrirConnexion(ByVal PortLocal As Integer, Optional ByVal AdresseLocale As String = "", Optional ByVal AdresseDistante As String = "", Optional ByVal PortDistant As Integer = 0)
        Dim _IpLocale As Net.IPEndPoint
        Dim _IpDistante As Net.IPEndPoint

        If AdresseLocale = "" Then
            _IpLocale = New Net.IPEndPoint(Net.IPAddress.Any, PortLocal)
        Else
            _IpLocale = New Net.IPEndPoint(Net.IPAddress.Parse(AdresseLocale), PortLocal)
        End If

        If AdresseDistante = "" OrElse PortDistant = 0 Then
            _IpDistante = Nothing
        Else
            _IpDistante = New Net.IPEndPoint(Net.IPAddress.Parse(AdresseDistante), PortDistant)
        End If

        OuvrirConnexion(_IpLocale, _IpDistante)
    End Sub

    ''' <summary>
    ''' The endpoints are stored before the socket is created, so they are already set if the
    ''' constructor throws. Failures such as a port already in use are traced and rethrown to the
    ''' caller.
    ''' </summary>
    Public Sub OuvrirConnexion(ByVal IpLocaleEndPoint As System.Net.IPEndPoint, Optional ByVal IpDistanteEndPoint As System.Net.IPEndPoint = Nothing)
        _IpLocaleEndPoint = IpLocaleEndPoint
        _IpDistanteEndPoint = IpDistanteEndPoint

        Try
            SyncLock _SyncObjet
                _UdpClient = New System.Net.Sockets.UdpClient(_IpLocaleEndPoint)
                LogInfo(TraceLevel.Info, "Démarré")
            End SyncLock

            ' ConnexionChange fires before the first receive is armed, so its handlers run before
            ' any DonneesRecues.
            ChangementConnexion = True

            DemarrerLectureAsynchrone()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Re-arms one pending receive. The Nothing check is what ends the loop once FermerConnexion
    ''' has released the socket.
    ''' </summary>
    Private Sub DemarrerLectureAsynchrone()
        SyncLock _SyncObjet
            If _UdpClient IsNot Nothing Then _
                _UdpClient.BeginReceive(New AsyncCallback(AddressOf BeginReceiveCallBack), Nothing)
        End SyncLock
    End Sub

    ''' <summary>
    ''' EndReceive fills the sender endpoint. Under the lock the datagram is filtered, the sender is
    ''' registered if new, and its buffer is appended and trimmed. The events are raised after the
    ''' lock is released, so handlers never run while holding _SyncObjet.
    ''' </summary>
    Private Sub BeginReceiveCallBack(ByVal ar As IAsyncResult)
        Dim Donnees As Byte() = Nothing
        ' Placeholder that EndReceive replaces with the actual sender's endpoint.
        Dim IpClientEndPoint As New Net.IPEndPoint(System.Net.IPAddress.Any, 0)
        Dim IpClient As Client
        Dim EstNouveauClient As Boolean = False
        Dim EstPrisEnCompte As Boolean = False

        Try

            Dim NombreClients As Integer
            Dim TailleBuffer As Integer

            SyncLock _SyncObjet
                If _UdpClient IsNot Nothing Then
                    Donnees = _UdpClient.EndReceive(ar, IpClientEndPoint)

                    ' Datagrams from any other endpoint are consumed but dropped, and raise no
                    ' event.
                    If _IpDistanteEndPoint Is Nothing OrElse
                       _IpDistanteEndPoint.Equals(IpClientEndPoint) Then

                        IpClient = RechercherClient(IpClientEndPoint)

                        If IpClient Is Nothing Then
                            IpClient = New Client(IpClientEndPoint, _TailleBuffer)
                            _Clients.Add(IpClientEndPoint, IpClient)

                            NombreClients = _Clients.Count
                            EstNouveauClient = True

                            LogInfo(Diagnostics.TraceLevel.Info, "Nouveau client : " & IpClientEndPoint.ToString() & " (" & CStr(NombreClients) & " clients)")
                        End If


                        LogInfo(Diagnostics.TraceLevel.Verbose, "Reception client : " & IpClientEndPoint.ToString() & " (" & CStr(Donnees.Length) & " Octets)")

                        IpClient.Buffer.AddRange(Donnees)
                        IpClient.DateHeureReception = DateTime.Now


                        TailleBuffer = IpClient.Buffer.Count

                        ' Overflow is removed from the front, keeping the newest bytes. With a
                        ' limit of 8192, a buffer of 8000 receiving 500 reaches 8500, and the 308
                        ' oldest bytes are discarded.
                        If TailleBuffer > _TailleBuffer Then

                            LogInfo(Diagnostics.TraceLevel.Warning, "Capacité maximale buffer client : " & IpClientEndPoint.ToString() & " (" & CStr(TailleBuffer) & " Octets)")
                            SupprimerBufferClient(IpClient, TailleBuffer - _TailleBuffer)

                        End If

                        EstPrisEnCompte = True
                    End If
                End If
            End SyncLock

            Dim IpClientEvtArgs As New IpEventArgs(IpClientEndPoint)

            ' For a first datagram, ClientConnecte is raised before DonneesRecues.
            If EstNouveauClient Then
                RaiseEvent ClientConnecte(Me, IpClientEvtArgs)
            End If

            If EstPrisEnCompte Then
                RaiseEvent DonneesRecues(Me, IpClientEvtArgs)
            End If

        Catch ex As Exception
            ' Errors from EndReceive or from event handlers are logged and swallowed here.
            TraceApp.Ecrire(ex)
        Finally
            ' Re-arming in Finally keeps the loop alive after a failed datagram or a throwing
            ' handler.
            DemarrerLectureAsynchrone()
        End Try
    End Sub

    ''' <summary>
    ''' Text is encoded with the current Encodage, UTF8 by default. With no remote endpoint set, the
    ''' call silently does nothing.
    ''' </summary>
    Public Sub EnvoyerDonnees(ByVal Texte As String)
        If _IpDistanteEndPoint IsNot Nothing Then
            EnvoyerDonnees(_Encodage.GetBytes(Texte))
        End If
    End Sub

    Public Sub EnvoyerDonnees(ByVal Texte As String, ByVal Adresse As String, ByVal Port As Integer)
        EnvoyerDonnees(_Encodage.GetBytes(Texte), New System.Net.IPEndPoint(System.Net.IPAddress.Parse(Adresse), Port))
    End Sub

    Public Sub EnvoyerDonnees(ByVal Texte As String, ByVal IpClientEndPoint As Net.IPEndPoint)
        EnvoyerDonnees(_Encodage.GetBytes(Texte), IpClientEndPoint)
    End Sub

    ''' <summary>
    ''' Same as the text overload: nothing is sent when no remote endpoint is configured.
    ''' </summary>
    Public Sub EnvoyerDonnees(ByVal Donnees As Byte())
        If _IpDistanteEndPoint IsNot Nothing Then
            EnvoyerDonnees(Donnees, Donnees.Length, _IpDistanteEndPoint)
        End If
    End Sub

    Public Sub EnvoyerDonnees(ByVal Donnees As Byte(), ByVal Taille As Integer)
        If _IpDistanteEndPoint IsNot Nothing Then
            EnvoyerDonnees(Donnees, Taille, _IpDistanteEndPoint)
        End If
    End Sub

    Public Sub EnvoyerDonnees(ByVal Donnees As Byte(), ByVal IpClientEndPoint As Net.IPEndPoint)
        EnvoyerDonnees(Donnees, Donnees.Length, IpClientEndPoint)
    End Sub

    Public Sub EnvoyerDonnees(ByVal Donnees As Byte(), ByVal Adresse As String, ByVal Port As Integer)
        EnvoyerDonnees(Donnees, Donnees.Length, New System.Net.IPEndPoint(System.Net.IPAddress.Parse(Adresse), Port))
    End Sub

    ''' <summary>
    ''' Sends the first Taille bytes of Donnees, and only while connected. An unknown destination is
    ''' registered as a client, so it appears in ObtenirClientsConnectes and raises ClientConnecte.
    ''' Errors are logged and not rethrown, unlike in OuvrirConnexion.
    ''' </summary>
    Public Sub EnvoyerDonnees(ByVal Donnees As Byte(), ByVal Taille As Integer, ByVal IpClientEndPoint As Net.IPEndPoint)

        Dim IpClient As Client = Nothing
        Dim EstNouveauClient As Boolean = False


        Try
            SyncLock _SyncObjet
                If _Connecte Then
                    IpClient = RechercherClient(IpClientEndPoint)

                    If IpClient Is Nothing Then
                        IpClient = New Client(IpClientEndPoint, _TailleBuffer)
                        _Clients.Add(IpClientEndPoint, IpClient)

                        EstNouveauClient = True
                    End If

                    LogInfo(Diagnostics.TraceLevel.Verbose, "Envoi client : " & IpClientEndPoint.ToString() & " (" & CStr(Taille) & " Octets)")

                    ' Asynchronous; completion and its errors are handled in BeginSendCallBack.
                    _UdpClient.BeginSend(Donnees, Taille, IpClientEndPoint, New AsyncCallback(AddressOf BeginSendCallBack), Nothing)

                    ' Records when the send was queued, not when it completed.
                    IpClient.DateHeureEnvoi = Date.Now
                End If
            End SyncLock

            If EstNouveauClient Then
                RaiseEvent ClientConnecte(Me, New IpEventArgs(IpClient.IpDistanteEndPoint))
            End If

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completes the pending send. The byte count is not used and failures are only logged.
    ''' </summary>
    Private Sub BeginSendCallBack(ByVal ar As IAsyncResult)
        Try
            Dim Taille As Integer

            SyncLock _SyncObjet
                If _Connecte Then _
                Taille = _UdpClient.EndSend(ar)
            End SyncLock
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Callers must already hold _SyncObjet, since the dictionary is read without locking. Returns
    ''' Nothing for an unknown endpoint.
    ''' </summary>
    Private Function RechercherClient(ByVal IpClientEndPoint As Net.IPEndPoint) As Client
        If _Clients.ContainsKey(IpClientEndPoint) Then
            Return _Clients(IpClientEndPoint)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a copy of the keys, so callers can enumerate it without the lock.
    ''' </summary>
    Public Function ObtenirClientsConnectes() As Net.IPEndPoint()
        Dim Clients As Net.IPEndPoint()

        SyncLock _SyncObjet
            Clients = _Clients.Keys.ToArray()
        End SyncLock

        Return Clients
    End Function

    ''' <summary>
    ''' Returns a copy, so reading does not consume anything: bytes stay until SupprimerBufferClient
    ''' removes them. The result is Nothing for an unknown endpoint and an empty array for a known
    ''' client with no data.
    ''' </summary>
    Public Function ObtenirBufferClient(ByVal IpClientEndPoint As Net.IPEndPoint) As Byte()
        Dim IpClient As Client
        Dim Buffer As Byte() = Nothing

        SyncLock _SyncObjet
            IpClient = RechercherClient(IpClientEndPoint)

            If IpClient IsNot Nothing Then
                Buffer = IpClient.Buffer.ToArray()
            End If
        End SyncLock
        Return Buffer
    End Function

    ''' <summary>
    ''' Empties every buffer but keeps all client entries.
    ''' </summary>
    Public Sub SupprimerBufferClients()


        SyncLock _SyncObjet
            For Each ClientPair As KeyValuePair(Of System.Net.IPEndPoint, Client) In _Clients
                SupprimerBufferClient(ClientPair.Value)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Consumes Taille bytes from the front, so callers drop what they have already processed. For
    ''' a 100-byte buffer, 30 leaves the last 70 bytes, and 150 clears it. An unknown endpoint is
    ''' ignored.
    ''' </summary>
    Public Sub SupprimerBufferClient(ByVal IpClientEndPoint As Net.IPEndPoint, ByVal Taille As Integer)
        Dim IpClient As Client

        SyncLock _SyncObjet
            IpClient = RechercherClient(IpClientEndPoint)

            If IpClient IsNot Nothing Then _
                    SupprimerBufferClient(IpClient, Taille)
        End SyncLock
    End Sub

    Public Sub SupprimerBufferClient(ByVal IpClientEndPoint As Net.IPEndPoint)
        Dim IpClient As Client

        SyncLock _SyncObjet
            IpClient = RechercherClient(IpClientEndPoint)

            If IpClient IsNot Nothing Then _
                    SupprimerBufferClient(IpClient)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A count larger than the buffer falls back to clearing it, so RemoveRange never receives an
    ''' out-of-range count.
    ''' </summary>
    Private Sub SupprimerBufferClient(ByVal Client As Client, ByVal Taille As Integer)
        If Taille <= Client.Buffer.Count Then
            Client.Buffer.RemoveRange(0, Taille)
        Else
            SupprimerBufferClient(Client)
        End If
    End Sub

    Private Sub SupprimerBufferClient(ByVal Client As Client)
        Client.Buffer.Clear()
    End Sub

    ''' <summary>
    ''' Forgets the endpoint only, since the socket is shared. A later datagram from the same
    ''' endpoint creates a new entry and raises ClientConnecte again.
    ''' </summary>
    Public Sub FermerClient(ByVal IpClientEndPoint As System.Net.IPEndPoint)
        Dim IpClient As Client
        Dim EstAFermer As Boolean

        SyncLock _SyncObjet
            IpClient = RechercherClient(IpClientEndPoint)

            If IpClient IsNot Nothing Then

                SupprimerBufferClient(IpClient)
                _Clients.Remove(IpClientEndPoint)

                EstAFermer = True

                LogInfo(TraceLevel.Info, "Déconnexion client : " & IpClientEndPoint.ToString())
            End If
        End SyncLock

        ' Raised outside the lock, and only if the endpoint was actually registered.
        If EstAFermer Then
            RaiseEvent ClientDeconnecte(Me, New IpEventArgs(IpClientEndPoint))
        End If

    End Sub

    ''' <summary>
    ''' Closes the socket and sets it to Nothing, which stops the receive loop and makes sends
    ''' no-ops. All clients are then dropped without a ClientDeconnecte for each, and
    ''' ConnexionChange fires last.
    ''' </summary>
    Public Sub FermerConnexion()

        Try
            SyncLock _SyncObjet
                LogInfo(TraceLevel.Info, "Arrêté")

                If _UdpClient IsNot Nothing Then
                    _UdpClient.Close()
                    _UdpClient = Nothing
                End If

                SupprimerBufferClients()
                _Clients.Clear()

            End SyncLock

            ChangementConnexion = False

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Throw
        End Try
    End Sub
End Class
End Namespace
