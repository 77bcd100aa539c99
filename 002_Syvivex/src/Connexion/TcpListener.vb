' Runs an asynchronous TCP server that accepts clients up to a configurable limit, keeps a buffer
' of received bytes for each client keyed by its remote endpoint, and sends bytes or encoded text
' to a chosen client. Demarrer creates the listener, and AccepterNouvelleConnexion starts it and
' keeps at most one accept pending while the limit is not reached. Each accepted client gets a
' chained read loop through DemarrerLectureAsynchrone and BeginReadCallBack, whose bytes are
' appended to its buffer and announced by DonneesRecues. The consumer copies bytes with
' ObtenirBufferClient and removes what it used with SupprimerBufferClient. A zero-byte read or a
' read or write failure goes through FermerClient, which frees a slot and may restart listening.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Connexion

    Public Class TcpListener

        ''' <summary>
        ''' Floors for the two buffer size properties; smaller values given to their setters are
        ''' raised to these.
        ''' </summary>
        Private Const TAILLE_BUFFER As Integer = 8192
        Private Const TAILLE_BUFFER_LECTURE As Integer = 1024
        ''' <summary>
        ''' Single lock for the client table, the listener and its flags, since the accept, read and
        ''' write callbacks run on thread-pool threads. Monitor locks are re-entrant, which lets
        ''' locked code such as Demarrer or FermerClient call Arreter or AccepterNouvelleConnexion
        ''' while already holding it.
        ''' </summary>
        Private mSyncObjet As New Object
        Private mTcpListener As System.Net.Sockets.TcpListener = Nothing
        ''' <summary>
        ''' Keyed by remote endpoint, so address and port together identify a client: two
        ''' connections from one host on different ports are separate entries.
        ''' </summary>
        Private mClients As New Dictionary(Of IPEndPoint, Client)
        Private mEncodage As Encoding = Encoding.UTF8
        Private mNombreClientsMaximum As Integer = 50
        Private mTailleBuffer As Integer = TAILLE_BUFFER
        Private mTailleBufferLecture As Integer = TAILLE_BUFFER_LECTURE

#Region " Evenements "

        ''' <summary>
        ''' All three events are raised after the lock is released, so handlers may call back into
        ''' EnvoyerDonnees, ObtenirBufferClient or FermerClient without blocking the callbacks.
        ''' </summary>
        Public Event ClientConnecte(ByVal sender As Object, ByVal e As IpEventArgs)
        Public Event ClientDeconnecte(ByVal sender As Object, ByVal e As IpEventArgs)
        Public Event DonneesRecues(ByVal sender As Object, ByVal e As IpEventArgs)

#End Region

#Region " Proprietes "

        Private mDemarre As Boolean
        Public ReadOnly Property Demarre() As Boolean
            Get
                Return mDemarre
            End Get
        End Property

        ''' <summary>
        ''' Nothing before Demarrer and after Arreter, in which case IpLocale returns an empty
        ''' string and PortLocal returns 0.
        ''' </summary>
        Public ReadOnly Property IpLocaleEndPoint() As IPEndPoint
            Get
                If mTcpListener IsNot Nothing Then
                    Return mTcpListener.LocalEndpoint
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IpLocale() As String
            Get
                If IpLocaleEndPoint IsNot Nothing Then
                    Return IpLocaleEndPoint.Address.ToString
                End If
                Return ""
            End Get
        End Property

        Public ReadOnly Property PortLocal() As Integer
            Get
                If IpLocaleEndPoint IsNot Nothing Then
                    Return IpLocaleEndPoint.Port
                End If
                Return 0
            End Get
        End Property

        Public Property Encodage() As Encoding
            Get
                Return mEncodage
            End Get
            Set(ByVal value As Encoding)
                mEncodage = value
            End Set
        End Property

        Public Property TailleBuffer() As Integer
            Get
                Return mTailleBuffer
            End Get
            Set(ByVal value As Integer)
                ' For example, setting 4096 stores 8192. The new size bounds the client buffers
                ' from the next received data on.
                If value >= TAILLE_BUFFER Then
                    mTailleBuffer = value
                Else
                    mTailleBuffer = TAILLE_BUFFER
                End If
            End Set
        End Property

        Public Property TailleBufferLecture() As Integer
            Get
                Return mTailleBufferLecture
            End Get
            Set(ByVal value As Integer)
                ' For example, setting 512 stores 1024. Existing read buffers are resized at their
                ' next read in DemarrerLectureAsynchrone.
                If value >= TAILLE_BUFFER_LECTURE Then
                    mTailleBufferLecture = value
                Else
                    mTailleBufferLecture = TAILLE_BUFFER_LECTURE
                End If
            End Set
        End Property

        Public Property NombreClientsMaximum() As Integer
            Get
                Return mNombreClientsMaximum
            End Get
            Set(ByVal value As Integer)
                ' AccepterNouvelleConnexion is called so the new limit takes effect at once: with
                ' 2 clients and a limit of 2 the listener is stopped, and raising the limit to 3
                ' starts it again and re-arms an accept.
                If value >= 1 Then
                    mNombreClientsMaximum = value
                    AccepterNouvelleConnexion()
                Else
                    mNombreClientsMaximum = 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' Acts on the listening socket only while a listener exists; a value set before Demarrer
        ''' or after Arreter is ignored, and reads then return False.
        ''' </summary>
        Public Property NoDelay() As Boolean
            Get
                If mTcpListener IsNot Nothing Then
                    Return mTcpListener.Server.NoDelay
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
                If mTcpListener IsNot Nothing Then
                    mTcpListener.Server.NoDelay = value
                End If
            End Set
        End Property

#End Region

#Region " Demarrage / Arret "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Prefixes every trace line with the local endpoint, or "?" when no listener exists.
        ''' </summary>
        Private Sub LogInfo(ByVal TypeMessage As TraceLevel, ByVal Texte As String)
            If IpLocaleEndPoint IsNot Nothing Then
                TraceApp.Ecrire(TypeMessage, "Serveur TCP (" & IpLocaleEndPoint.ToString & ") : " & Texte)
            Else
                TraceApp.Ecrire(TypeMessage, "Serveur TCP (?) : " & Texte)
            End If
        End Sub

        Public Sub Demarrer(ByVal PortLocal As Integer, Optional ByVal AdresseLocale As String = "")
            Dim EndPoint As IPEndPoint
            ' An empty address binds to IPAddress.Any, that is, all local interfaces. A malformed
            ' address makes IPAddress.Parse throw before any server state changes.
            If AdresseLocale = "" Then
                EndPoint = New IPEndPoint(IPAddress.Any, PortLocal)
            Else
                EndPoint = New IPEndPoint(IPAddress.Parse(AdresseLocale), PortLocal)
            End If
            Demarrer(EndPoint)
        End Sub

        ''' <summary>
        ''' The listener is not started here; AccepterNouvelleConnexion starts it. On any failure
        ''' the state is reset by Arreter and the exception is rethrown. A server already started is
        ''' stopped first (Arreter), so its listener is released.
        ''' </summary>
        Public Sub Demarrer(ByVal IpLocaleEndPoint As IPEndPoint)
            Try
                SyncLock mSyncObjet
                    If mDemarre Then Arreter()
                    mTcpListener = New System.Net.Sockets.TcpListener(IpLocaleEndPoint)
                    mDemarre = True
                    LogInfo(TraceLevel.Info, "Démarré")
                    AccepterNouvelleConnexion()
                End SyncLock
            Catch ex As Exception
                TraceApp.Ecrire(ex)
                Arreter()
                Throw
            End Try
        End Sub

#End Region

#Region " Serveur "

        ''' <summary>
        ''' Keeps the listener in step with the client count. Below the limit, it starts listening
        ''' if needed and issues an accept unless one is already pending. At the limit, it stops
        ''' listening so no new connections are taken until a client leaves. It is called after each
        ''' accept, each close and each change of the limit.
        ''' </summary>
        Private Sub AccepterNouvelleConnexion()
            SyncLock mSyncObjet
                If mTcpListener IsNot Nothing Then
                    If mClients.Count < mNombreClientsMaximum Then
                        If mEnEcoute = False Then
                            mTcpListener.Start()
                            mEnEcoute = True
                        End If
                        If mAccepterConnexionEnCours = False Then
                            mAccepterConnexionEnCours = True
                            ' mAccepterConnexionEnCours guarantees a single outstanding accept;
                            ' the callback clears it before calling back here.
                            mTcpListener.BeginAcceptTcpClient(AddressOf BeginAcceptTcpClientCallBack, Nothing)
                        End If
                    Else
                        If mEnEcoute = True Then
                            mTcpListener.Stop()
                            mEnEcoute = False
                        End If
                    End If
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Whether the listener is currently started.
        ''' </summary>
        Private mEnEcoute As Boolean
        ''' <summary>
        ''' True while an accept issued by AccepterNouvelleConnexion has not yet reached its
        ''' callback.
        ''' </summary>
        Private mAccepterConnexionEnCours As Boolean

        ''' <summary>
        ''' Completes an accept, wraps the socket in a Client with the current buffer sizes, and
        ''' registers it under its remote endpoint. A failure is only logged.
        ''' </summary>
        Private Sub BeginAcceptTcpClientCallBack(ByVal ar As System.IAsyncResult)
            Dim TcpClient As System.Net.Sockets.TcpClient
            Dim Client As Client = Nothing
            Dim NewClient As Boolean = False
            Try
                SyncLock mSyncObjet
                    mAccepterConnexionEnCours = False
                    If mTcpListener IsNot Nothing Then
                        TcpClient = mTcpListener.EndAcceptTcpClient(ar)
                        Client = New Client(TcpClient, mTailleBuffer, mTailleBufferLecture)
                        If mClients.ContainsKey(Client.InfoClient.IpDistanteEndPoint) = False Then
                            mClients.Add(Client.InfoClient.IpDistanteEndPoint, Client)
                            NewClient = True
                            LogInfo(TraceLevel.Info, "Connexion client : " & Client.InfoClient.IpDistanteEndPoint.ToString & " (" & mClients.Count & " clients)")
                        End If
                    End If
                End SyncLock
                ' Raised outside the lock, and only for a client that was added to the table.
                If NewClient = True Then
                    RaiseEvent ClientConnecte(Me, New IpEventArgs(Client.InfoClient.IpDistanteEndPoint))
                End If
            Catch ex As Exception
                TraceApp.Ecrire(TraceLevel.Info, ex)
            Finally
                ' Starts the client's read loop, which does nothing when Client is still Nothing
                ' after a failed accept, then re-arms the next accept or stops listening if the
                ' limit is now reached.
                DemarrerLectureAsynchrone(Client)
                AccepterNouvelleConnexion()
            End Try
        End Sub

        ''' <summary>
        ''' Issues one asynchronous read into the client's read buffer; BeginReadCallBack calls this
        ''' again after each successful read, forming the loop.
        ''' </summary>
        Private Sub DemarrerLectureAsynchrone(ByVal Client As Client)
            SyncLock mSyncObjet
                ' A client closed (FermerClient, Arreter) since its last read is no longer connected.
                If Client IsNot Nothing AndAlso Client.TcpClient.Connected Then
                    ' Picks up a TailleBufferLecture change made since the previous read, e.g.
                    ' 1024 to 2048 reallocates before this read.
                    If Client.BufferLecture.Length <> mTailleBufferLecture Then
                        ReDim Client.BufferLecture(mTailleBufferLecture - 1)
                    End If
                    Client.Stream.BeginRead(Client.BufferLecture, 0, Client.BufferLecture.Length, AddressOf BeginReadCallBack, Client)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Completes one read, appends the bytes to the client's buffer, and decides whether to
        ''' continue reading or close the client.
        ''' </summary>
        Private Sub BeginReadCallBack(ByVal ar As System.IAsyncResult)
            Dim Client As Client = DirectCast(ar.AsyncState, Client)
            Dim NombreOctetsRecus As Integer
            Dim NombreOctetsTotal As Integer
            Dim Erreur As Boolean = False
            Dim NouvelleDonnees As Boolean = False
            Try
                SyncLock mSyncObjet
                    NombreOctetsRecus = Client.Stream.EndRead(ar)
                    ' EndRead returns 0 when the remote side has closed the connection, which is
                    ' handled like an error.
                    If NombreOctetsRecus > 0 Then
                        If mClients.ContainsKey(Client.InfoClient.IpDistanteEndPoint) Then
                            NouvelleDonnees = True
                            LogInfo(TraceLevel.Verbose, "Réception client : " & Client.InfoClient.IpDistanteEndPoint.ToString & " (" & NombreOctetsRecus & " Octets)")
                            ' Ajouter les octects dans le buffer du client : 
                            For I As Integer = 0 To NombreOctetsRecus - 1
                                Client.Buffer.Add(Client.BufferLecture(I))
                            Next
                            Client.InfoClient.DateHeureReception = DateTime.Now
                            ' Verifier que le buffer client ne dépasse pas la capacité maximale :
                            NombreOctetsTotal = Client.Buffer.Count
                            ' Oldest bytes are dropped so the newest mTailleBuffer bytes remain:
                            ' with 8192 as limit, 8000 buffered plus 1024 received gives 9024, so
                            ' the first 832 bytes are removed.
                            If NombreOctetsTotal > mTailleBuffer Then
                                LogInfo(TraceLevel.Warning, "Capacité maximale buffer client : " & Client.InfoClient.IpDistanteEndPoint.ToString & " (" & NombreOctetsTotal & " Octets)")
                                SupprimerBufferClient(Client, (NombreOctetsTotal - mTailleBuffer))
                            End If
                        Else
                            ' Le client a peut-être été supprimé entre le début et la fin de la réception :
                            Client = Nothing
                        End If
                    Else
                        ' Aucun octest reçu => Connexion fermée par le client :
                        Erreur = True
                    End If
                End SyncLock
                ' Raised outside the lock; the handler is expected to fetch the data with
                ' ObtenirBufferClient.
                If NouvelleDonnees Then
                    RaiseEvent DonneesRecues(Me, New IpEventArgs(Client.InfoClient.IpDistanteEndPoint))
                End If
            Catch ex As Exception
                Erreur = True
                TraceApp.Ecrire(TraceLevel.Info, ex)
            Finally
                ' When Client was set to Nothing, DemarrerLectureAsynchrone ignores it, so the
                ' read loop of a client no longer in the table ends here.
                If Erreur = False Then
                    ' On recommence une lecture asynchrone
                    DemarrerLectureAsynchrone(Client)
                Else
                    ' Suite à une erreur de lecture, c'est que la connexion n'est plus active : on ferme le client.
                    FermerClient(Client.InfoClient.IpDistanteEndPoint)
                End If
            End Try
        End Sub

#End Region

#Region " Transmission / Reception "

        ''' <summary>
        ''' Text is turned into bytes with Encodage, UTF-8 unless changed.
        ''' </summary>
        Public Sub EnvoyerDonnees(ByVal Texte As String, ByVal IpClientEndPoint As IPEndPoint)
            EnvoyerDonnees(mEncodage.GetBytes(Texte), IpClientEndPoint)
        End Sub

        ''' <summary>
        ''' Does nothing when the server is stopped or the endpoint is unknown, and exceptions are
        ''' only logged, so the caller gets no sign that nothing was sent. Completion is handled in
        ''' BeginWriteCallBack.
        ''' </summary>
        Public Sub EnvoyerDonnees(ByVal Octets As Byte(), ByVal IpClientEndPoint As IPEndPoint)
            Try
                Dim Client As Client
                SyncLock mSyncObjet
                    If mDemarre = True Then
                        Client = RechercherClient(IpClientEndPoint)
                        If Client IsNot Nothing Then
                            LogInfo(TraceLevel.Verbose, "Envoi client : " & IpClientEndPoint.ToString & " (" & Octets.Length & " Octets)")
                            ' Renseigner la date/heure de l'envoi :
                            Client.InfoClient.DateHeureEnvoi = DateTime.Now
                            ' Envoi asynchrone :
                            Client.Stream.BeginWrite(Octets, 0, Octets.Length, AddressOf BeginWriteCallBack, Client)
                        End If
                    End If
                End SyncLock
            Catch ex As Exception
                TraceApp.Ecrire(TraceLevel.Info, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only completes the write; a failure is treated as a lost connection and the client is
        ''' closed.
        ''' </summary>
        Private Sub BeginWriteCallBack(ByVal ar As IAsyncResult)
            Dim Client As Client = DirectCast(ar.AsyncState, Client)
            Dim Erreur As Boolean = False
            Try
                SyncLock mSyncObjet
                    Client.Stream.EndWrite(ar)
                End SyncLock
            Catch ex As Exception
                Erreur = True
                TraceApp.Ecrire(TraceLevel.Info, ex)
            Finally
                If Erreur = True Then
                    ' Suite à une erreur d'écriture, c'est que la connexion n'est plus active : on ferme le client.
                    FermerClient(Client.InfoClient.IpDistanteEndPoint)
                End If
            End Try
        End Sub

#Region " Buffers "

        ''' <summary>
        ''' Takes no lock itself; every caller calls it while holding mSyncObjet.
        ''' </summary>
        Private Function RechercherClient(ByVal IpClientEndPoint As IPEndPoint) As Client
            If mClients.ContainsKey(IpClientEndPoint) Then
                Return mClients.Item(IpClientEndPoint)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The array is a snapshot of the table, but its items are the clients' own InfoClient
        ''' objects, so their dates keep changing as traffic goes on.
        ''' </summary>
        Public Function ObtenirClientsConnectes() As InfoClient()
            Dim Client As Client
            Dim Liste As New List(Of InfoClient)
            SyncLock mSyncObjet
                For Each Client In mClients.Values
                    Liste.Add(Client.InfoClient)
                Next
            End SyncLock
            Return Liste.ToArray
        End Function

        ''' <summary>
        ''' Returns a copy of the buffered bytes, or Nothing for an unknown endpoint. Reading does
        ''' not consume; the bytes stay until SupprimerBufferClient removes them.
        ''' </summary>
        Public Function ObtenirBufferClient(ByVal IpClientEndPoint As IPEndPoint) As Byte()
            Dim Client As Client
            Dim Buffer() As Byte = Nothing
            SyncLock mSyncObjet
                Client = RechercherClient(IpClientEndPoint)
                If Client IsNot Nothing Then
                    Buffer = Client.Buffer.ToArray
                End If
            End SyncLock
            Return Buffer
        End Function

        ''' <summary>
        ''' Removes the first Taille bytes, typically the ones a DonneesRecues handler has just
        ''' processed, leaving any partial message for the next event.
        ''' </summary>
        Public Sub SupprimerBufferClient(ByVal IpClientEndPoint As IPEndPoint, ByVal Taille As Integer)
            Dim Client As Client
            SyncLock mSyncObjet
                Client = RechercherClient(IpClientEndPoint)
                If Client IsNot Nothing Then
                    SupprimerBufferClient(Client, Taille)
                End If
            End SyncLock
        End Sub

        Public Sub SupprimerBufferClient(ByVal IpClientEndPoint As IPEndPoint)
            Dim Client As Client
            SyncLock mSyncObjet
                Client = RechercherClient(IpClientEndPoint)
                If Client IsNot Nothing Then
                    SupprimerBufferClient(Client)
                End If
            End SyncLock
        End Sub

        Private Sub SupprimerBufferClient(ByVal Client As Client, ByVal Taille As Integer)
            ' A count larger than the buffer clears it: with 10 bytes buffered, Taille 15 empties
            ' it. A negative count makes RemoveRange throw.
            If Taille <= Client.Buffer.Count Then
                ' Une partie du buffer :
                Client.Buffer.RemoveRange(0, Taille)
            Else
                ' Tout le buffer :
                SupprimerBufferClient(Client)
            End If
        End Sub

        Private Sub SupprimerBufferClient(ByVal Client As Client)
            ' Tout le buffer :
            Client.Buffer.Clear()
        End Sub

#End Region

#End Region

#Region " Déconnexion client "

        ''' <summary>
        ''' Closes the connection, removes the entry and raises ClientDeconnecte outside the lock.
        ''' An unknown endpoint raises no event, but AccepterNouvelleConnexion still runs so a freed
        ''' slot can restart listening.
        ''' </summary>
        Public Sub FermerClient(ByVal IpClientEndPoint As IPEndPoint)
            Dim Client As Client
            Dim Fermer As Boolean = False
            SyncLock mSyncObjet
                Client = RechercherClient(IpClientEndPoint)
                If Client IsNot Nothing Then
                    Client.FermerConnexion()
                    mClients.Remove(IpClientEndPoint)
                    Fermer = True
                    LogInfo(TraceLevel.Info, "Déconnexion client : " & IpClientEndPoint.ToString)
                End If
                AccepterNouvelleConnexion()
            End SyncLock
            If Fermer Then
                RaiseEvent ClientDeconnecte(Me, New IpEventArgs(IpClientEndPoint))
            End If
        End Sub

#End Region

#Region " Liberation des ressources "

        ''' <summary>
        ''' Closes every client and the listener and resets all flags, without raising
        ''' ClientDeconnecte for the clients. Their pending reads then end in BeginReadCallBack,
        ''' where FermerClient finds no entry. Errors are logged and rethrown.
        ''' </summary>
        Public Sub Arreter()
            Try
                Dim Client As Client
                SyncLock mSyncObjet
                    LogInfo(TraceLevel.Info, "Arrêté")
                    For Each Client In mClients.Values
                        Client.FermerConnexion()
                    Next
                    mClients.Clear()
                    If mTcpListener IsNot Nothing Then
                        mTcpListener.Stop()
                        mTcpListener = Nothing
                    End If
                    mDemarre = False
                    mEnEcoute = False
                    mAccepterConnexionEnCours = False
                End SyncLock
            Catch ex As Exception
                TraceApp.Ecrire(ex)
                Throw
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Connection state of one client: its socket and stream, the accumulated received bytes,
        ''' the scratch array for each asynchronous read, and the public information exposed through
        ''' InfoClient.
        ''' </summary>
        Private Class Client
            Public TcpClient As System.Net.Sockets.TcpClient
            Public Stream As NetworkStream
            Public Buffer As List(Of Byte)
            Public BufferLecture() As Byte      ' Buffer temporaire de lecture asynchrone.
            Public InfoClient As InfoClient     ' Infos du clients.
            Public Sub New(ByVal ClientTcp As System.Net.Sockets.TcpClient, ByVal TailleBuffer As Integer, ByVal TailleBufferLecture As Integer)
                MyBase.New()
                TcpClient = ClientTcp
                Stream = TcpClient.GetStream
                ' TailleBuffer is only the initial capacity; the limit on the buffer is enforced
                ' by BeginReadCallBack.
                Buffer = New List(Of Byte)(TailleBuffer)
                ReDim BufferLecture(TailleBufferLecture - 1)
                InfoClient = New InfoClient(DirectCast(ClientTcp.Client.RemoteEndPoint, IPEndPoint))
            End Sub
            ''' <summary>
            ''' Empties the buffer, then closes the stream before the socket; a pending read on this
            ''' client then completes in BeginReadCallBack.
            ''' </summary>
            Public Sub FermerConnexion()
                Buffer.Clear()
                If Stream IsNot Nothing Then
                    Stream.Close()
                End If
                If TcpClient IsNot Nothing Then
                    TcpClient.Close()
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Public details of a connection. A date still equal to DateTime.MinValue means that event
        ''' has not happened yet, for example no data sent to the client.
        ''' </summary>
        Public Class InfoClient
            Public IpDistanteEndPoint As IPEndPoint = Nothing
            Public DateHeureConnexion As DateTime = DateTime.MinValue
            Public DateHeureEnvoi As DateTime = DateTime.MinValue
            Public DateHeureReception As DateTime = DateTime.MinValue
            Public Sub New()
                MyBase.New()
            End Sub
            Public Sub New(ByVal IpDistanteEndPoint As IPEndPoint)
                MyBase.New()
                Me.IpDistanteEndPoint = IpDistanteEndPoint
                Me.DateHeureConnexion = DateTime.Now
            End Sub
        End Class

    End Class

End Namespace
