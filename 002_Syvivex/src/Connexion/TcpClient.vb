' Keeps a socket connection to one remote endpoint, with retried connection attempts on a
' thread-pool worker and then a chain of asynchronous reads that fills a bounded byte buffer which
' callers read and trim. OuvrirConnexion queues ThreadConnexion; once connected, ThreadConnexion
' starts DemarrerLectureAsynchrone, whose callback BeginReadCallBack appends bytes, raises
' DonneesRecues and starts the next read until the stream ends or fails. Socket, stream and buffer
' access is serialized on _SyncObjet. FermerConnexion uses _FermetureEnCours and two manual-reset
' events to stop a pending attempt loop and wait for the reader before reporting Deconnecte.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Connexion

Public Class TcpClient

#Region " Constantes "

    ''' <summary>Taille minimale buffer (8 Ko)</summary>
    Private Const TAILLE_BUFFER As Integer = 8192

    ''' <summary>Taille minimale buffer de lecture (1 Ko)</summary>
    Private Const TAILLE_BUFFER_LECTURE As Integer = 1024

#End Region 'Constantes

#Region " Attributs "

    ''' <summary>
    ''' Both are replaced on each connection attempt and set to Nothing by FermerConnexionEnCours;
    ''' the callbacks treat a Nothing _Stream as a closed connection.
    ''' </summary>
    Private _TcpClient As System.Net.Sockets.TcpClient
    Private _Stream As NetworkStream

    ''' <summary>
    ''' A maximum of zero or less means unlimited attempts; the counter restarts at zero on each
    ''' OuvrirConnexion.
    ''' </summary>
    Private _NombreEssaisMax As Integer
    Private _NombreEssais As Integer

    Private _IpDistanteEndPoint As IPEndPoint
    Private _Connexion As EnumConnexion
    ''' <summary>
    ''' Set only for the duration of FermerConnexion and read outside the lock, so the attempt loop
    ''' stops retrying and the callbacks do not start a second close.
    ''' </summary>
    Private _FermetureEnCours As Boolean
    Private _SansDelai As Boolean
    ''' <summary>
    ''' Received bytes pile up here across reads until a caller removes them; the oldest bytes are
    ''' dropped once the count exceeds _TailleBuffer.
    ''' </summary>
    Private _Buffer As List(Of Byte)
    Private _BufferLecture() As Byte
    Private _TailleBuffer As Integer
    Private _TailleBufferLecture As Integer
    Private _Encodage As Encoding
    Private _SyncObjet As Object
    ''' <summary>
    ''' Both start signaled. _SignalConnexion is reset while the attempt loop runs, _SignalReception
    ''' while the read chain is active, and FermerConnexion waits on each.
    ''' </summary>
    Private _SignalConnexion As ManualResetEvent
    Private _SignalReception As ManualResetEvent

#End Region 'Attributs

#Region " Evènements "

    Public Event ConnexionChange(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DonneesRecues(ByVal sender As Object, ByVal e As IpEventArgs)

#End Region 'Evènements

#Region " Propriétés "

    Public ReadOnly Property Connexion() As EnumConnexion
        Get
            Return _Connexion
        End Get
    End Property

    ''' <summary>
    ''' Raises ConnexionChange only for a real change, so setting Deconnecte twice notifies once.
    ''' </summary>
    Private WriteOnly Property ChangementConnexion() As EnumConnexion
        Set(ByVal Value As EnumConnexion)
            If (Value <> _Connexion) Then
                _Connexion = Value
                RaiseEvent ConnexionChange(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing before the first attempt and after a close, because _TcpClient is then Nothing.
    ''' </summary>
    Public ReadOnly Property IpLocaleEndPoint() As IPEndPoint
        Get
            If _TcpClient IsNot Nothing AndAlso _TcpClient.Client IsNot Nothing Then
                Return DirectCast(_TcpClient.Client.LocalEndPoint, IPEndPoint)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property IpDistanteEndPoint() As IPEndPoint
        Get
            Return _IpDistanteEndPoint
        End Get
    End Property

    ''' <summary>
    ''' Empty string and port 0 stand for "no endpoint yet".
    ''' </summary>
    Public ReadOnly Property IpDistante() As String
        Get
            If _IpDistanteEndPoint IsNot Nothing Then Return _IpDistanteEndPoint.Address.ToString
            Return ""
        End Get
    End Property

    Public ReadOnly Property PortDistant() As Integer
        Get
            If _IpDistanteEndPoint IsNot Nothing Then Return _IpDistanteEndPoint.Port
            Return 0
        End Get
    End Property

    Public Property Encodage() As Encoding
        Set(ByVal value As Encoding)
            _Encodage = value
        End Set
        Get
            Return _Encodage
        End Get
    End Property

    ''' <summary>
    ''' Values below 8192 are raised to it: 4000 becomes 8192, 20000 is kept. The limit is applied
    ''' at the next received block.
    ''' </summary>
    Public Property TailleBuffer() As Integer
        Get
            Return _TailleBuffer
        End Get
        Set(ByVal Value As Integer)
            If (Value >= TAILLE_BUFFER) Then
                _TailleBuffer = Value
            Else
                _TailleBuffer = TAILLE_BUFFER
            End If
        End Set
    End Property

    ''' <summary>
    ''' Values below 1024 are raised to 1024; a new size takes effect when DemarrerLectureAsynchrone
    ''' next reallocates the read array.
    ''' </summary>
    Public Property TailleBufferLecture() As Integer
        Get
            Return _TailleBufferLecture
        End Get
        Set(ByVal Value As Integer)
            If (Value >= TAILLE_BUFFER_LECTURE) Then
                _TailleBufferLecture = Value
            Else
                _TailleBufferLecture = TAILLE_BUFFER_LECTURE
            End If
        End Set
    End Property

    ''' <summary>
    ''' The stored value is also applied by ThreadConnexion to each new client after it connects, so
    ''' setting it before connecting is enough.
    ''' </summary>
    Public Property SansDelai() As Boolean
        Get
            Return _SansDelai
        End Get
        Set(ByVal Value As Boolean)
            _SansDelai = Value
            If (_TcpClient IsNot Nothing) Then
                _TcpClient.Client.NoDelay = Value
            End If
        End Set
    End Property

#End Region 'Propriétés

#Region " Constructeurs "

    Public Sub New()
        _SyncObjet = New Object
        _Buffer = New List(Of Byte)(TAILLE_BUFFER)
        _TailleBuffer = TAILLE_BUFFER
        ReDim _BufferLecture(TAILLE_BUFFER_LECTURE - 1)
        _TailleBufferLecture = TAILLE_BUFFER_LECTURE
        _Encodage = Encoding.UTF8
        _Connexion = TcpClient.EnumConnexion.Deconnecte
        _FermetureEnCours = False
        _IpDistanteEndPoint = Nothing
        _SansDelai = False
        _SignalConnexion = New ManualResetEvent(True)
        _SignalReception = New ManualResetEvent(True)
    End Sub

#End Region 'Constructeurs

#Region " Méthodes "

    Private Sub LogInfo(ByVal TypeMessage As TraceLevel, ByVal Texte As String)
        If IpLocaleEndPoint IsNot Nothing Then
            TraceApp.Ecrire(TypeMessage, "Client TCP (" & IpLocaleEndPoint.ToString & ") : " & Texte)
        Else
            TraceApp.Ecrire(TypeMessage, "Client TCP (?) : " & Texte)
        End If
    End Sub

    ''' <summary>
    ''' IPAddress.Parse accepts only a literal address and throws on a host name; no DNS lookup is
    ''' done.
    ''' </summary>
    Public Sub OuvrirConnexion(ByVal AdresseDistante As String, ByVal PortDistant As Integer, Optional ByVal NombreEssaisMax As Integer = 0)
        Dim IpDistanteEndPoint As New IPEndPoint(IPAddress.Parse(AdresseDistante), PortDistant)
        OuvrirConnexion(IpDistanteEndPoint, NombreEssaisMax)
    End Sub

    ''' <summary>
    ''' Returns as soon as the work item is queued; the outcome shows up only through Connexion and
    ''' ConnexionChange.
    ''' </summary>
    Public Sub OuvrirConnexion(ByVal IpDistanteEndPoint As IPEndPoint, Optional ByVal NombreEssaisMax As Integer = 0)
        Try
            ' A connection established or in progress is closed first, so its client and its read
            ' are not left behind the new one.
            If _Connexion <> TcpClient.EnumConnexion.Deconnecte Then FermerConnexion()
            _IpDistanteEndPoint = IpDistanteEndPoint
            _NombreEssaisMax = NombreEssaisMax
            _NombreEssais = 0
            ThreadPool.QueueUserWorkItem(AddressOf ThreadConnexion)
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Throw
        End Try
    End Sub

    Private Sub ThreadConnexion(ByVal state As Object)
        Dim AsyncResult As IAsyncResult
        Dim Connecte As Boolean
        Dim ConnexionResult As Boolean

        ChangementConnexion = TcpClient.EnumConnexion.ConnexionEnCours
        Connecte = False
        ' Reset here so that a FermerConnexion called during the attempts waits until the loop has
        ' exited.
        _SignalConnexion.Reset()

        Do
            Try
                _NombreEssais += 1

                AsyncResult = Nothing
                ConnexionResult = False

                SyncLock _SyncObjet
                    If Not _FermetureEnCours Then
                        ' A new client is built for each attempt because a failed one is closed in
                        ' the Finally below.
                        _TcpClient = New System.Net.Sockets.TcpClient
                        LogInfo(TraceLevel.Info, "Connexion serveur : " & _IpDistanteEndPoint.ToString & "... (" & _NombreEssais & ")")
                        AsyncResult = _TcpClient.BeginConnect(_IpDistanteEndPoint.Address, _IpDistanteEndPoint.Port, Nothing, Nothing)
                    End If
                End SyncLock

                If AsyncResult IsNot Nothing Then
                    ' Waits at most 2 s; a timeout leaves ConnexionResult False, so the attempt
                    ' counts as failed and its client is closed.
                    ConnexionResult = AsyncResult.AsyncWaitHandle.WaitOne(2000)
                End If

                SyncLock _SyncObjet
                    ' Rechecked under the lock because FermerConnexion may have closed and cleared
                    ' the client during the wait.
                    If ConnexionResult AndAlso Not _FermetureEnCours AndAlso _TcpClient IsNot Nothing Then
                        ' EndConnect throws when the connect completed with an error; the Catch
                        ' logs it and the Finally frees the client.
                        _TcpClient.EndConnect(AsyncResult)
                        Connecte = True
                        LogInfo(TraceLevel.Info, "Connecté serveur : " & _IpDistanteEndPoint.ToString)
                        _Stream = _TcpClient.GetStream
                        _TcpClient.Client.NoDelay = _SansDelai
                    End If
                End SyncLock
            Catch ex As Exception
                TraceApp.Ecrire(TraceLevel.Info, ex)
            Finally
                ' After a failed attempt that was not caused by a close, the half-open client is
                ' released before the next try.
                If Not Connecte AndAlso Not _FermetureEnCours Then
                    FermerConnexionEnCours()

                    'Anti faux positif connexion localhost
                    If IPAddress.IsLoopback(_IpDistanteEndPoint.Address) Then
                        Thread.Sleep(2000)
                    End If
                End If
            End Try
        Loop Until Connecte OrElse _FermetureEnCours OrElse (_NombreEssaisMax > 0 AndAlso _NombreEssais >= _NombreEssaisMax)

        ' Signaled before the state changes, so a waiting FermerConnexion is released whatever the
        ' outcome.
        _SignalConnexion.Set()

        If Connecte Then
            ChangementConnexion = TcpClient.EnumConnexion.Connecte
            ' Reset before the first read so FermerConnexion waits until the read chain has ended
            ' and BeginReadCallBack signals it.
            _SignalReception.Reset()
            DemarrerLectureAsynchrone()
        Else
            ChangementConnexion = TcpClient.EnumConnexion.Deconnecte
        End If
    End Sub

    ''' <summary>
    ''' Reallocation only changes the array used by the next read; bytes from earlier reads were
    ''' already copied into _Buffer.
    ''' </summary>
    Private Sub DemarrerLectureAsynchrone()
        SyncLock _SyncObjet
            If _BufferLecture.Length <> _TailleBufferLecture Then
                ReDim _BufferLecture(_TailleBufferLecture - 1)
            End If

            If _Stream IsNot Nothing Then
                _Stream.BeginRead(_BufferLecture, 0, _BufferLecture.Length, AddressOf BeginReadCallBack, Nothing)
            End If
        End SyncLock
    End Sub

    Private Sub BeginReadCallBack(ByVal ar As IAsyncResult)
        Dim Compteur As Integer
        Dim ReadSize As Integer
        Dim BufferSize As Integer
        Dim ConnexionFermee As Boolean
        Dim DonneesRecuesNotification As Boolean

        ConnexionFermee = False
        DonneesRecuesNotification = False

        Try
            SyncLock _SyncObjet
                If _Stream IsNot Nothing Then
                    ' EndRead returns 0 when the remote side closes the connection cleanly, which
                    ' is treated as closed.
                    ReadSize = _Stream.EndRead(ar)
                    If ReadSize > 0 Then
                        LogInfo(TraceLevel.Verbose, "Réception serveur : " & _IpDistanteEndPoint.ToString & " (" & ReadSize & " Octets)")
                        'Ajouter les octets lus dans le buffer
                        For Compteur = 0 To ReadSize - 1
                            _Buffer.Add(_BufferLecture(Compteur))
                        Next Compteur
                        'Si le buffer est trop gros, supprimer les octets les plus vieux
                        BufferSize = _Buffer.Count
                        ' Example: 8000 bytes held, 1024 read, giving 9024 > 8192, so the 832
                        ' oldest bytes are removed.
                        If (BufferSize > _TailleBuffer) Then
                            LogInfo(TraceLevel.Warning, "Capacité maximale buffer (" & BufferSize & " Octets)")
                            SupprimerBuffer(BufferSize - _TailleBuffer)
                        End If
                        DonneesRecuesNotification = True
                    Else
                        ConnexionFermee = True
                    End If
                Else
                    ConnexionFermee = True
                End If
            End SyncLock

            ' Raised after the lock is released, so long-running handlers do not block sends or
            ' buffer access from other threads.
            If DonneesRecuesNotification Then
                RaiseEvent DonneesRecues(Me, New IpEventArgs(_IpDistanteEndPoint))
            End If
        Catch ex As Exception
            ConnexionFermee = True
            TraceApp.Ecrire(TraceLevel.Info, ex)
        Finally
            ' The next read starts only after a successful block. On end or error, the reception
            ' signal is set, and the connection is closed unless a close is already running, since
            ' closing the stream is what ends a pending read.
            If Not ConnexionFermee Then
                DemarrerLectureAsynchrone()
            Else
                _SignalReception.Set()
                If Not _FermetureEnCours Then
                    FermerConnexion()
                End If
            End If
        End Try
    End Sub

    Public Sub EnvoyerDonnees(ByVal Texte As String)
        ' Encodes the text with Encodage, which is UTF-8 unless changed.
        EnvoyerDonnees(_Encodage.GetBytes(Texte))
    End Sub

    Public Sub EnvoyerDonnees(ByVal Octets() As Byte)
        EnvoyerDonnees(Octets, 0, Octets.Length)
    End Sub

    ''' <summary>
    ''' When there is no stream, nothing is sent and no error is reported; exceptions from
    ''' BeginWrite are logged and not rethrown.
    ''' </summary>
    Public Sub EnvoyerDonnees(ByVal Octets() As Byte, ByVal Index As Integer, ByVal Taille As Integer)
        Try
            SyncLock _SyncObjet
                If _Stream IsNot Nothing Then
                    LogInfo(TraceLevel.Verbose, "Envoi serveur : " & _IpDistanteEndPoint.ToString & " (" & Taille & " Octets)")
                    _Stream.BeginWrite(Octets, Index, Taille, AddressOf BeginWriteCallBack, Nothing)
                End If
            End SyncLock
        Catch ex As Exception
            TraceApp.Ecrire(TraceLevel.Info, ex)
        End Try
    End Sub

    ''' <summary>
    ''' A failed write, or a stream already gone, closes the connection unless a close is already
    ''' running.
    ''' </summary>
    Private Sub BeginWriteCallBack(ByVal ar As IAsyncResult)
        Dim ConnexionFermee As Boolean

        ConnexionFermee = False

        Try
            SyncLock _SyncObjet
                If _Stream IsNot Nothing Then
                    _Stream.EndWrite(ar)
                Else
                    ConnexionFermee = True
                End If
            End SyncLock
        Catch ex As Exception
            TraceApp.Ecrire(TraceLevel.Info, ex)
            ConnexionFermee = True
        Finally
            If ConnexionFermee Then
                If Not _FermetureEnCours Then
                    FermerConnexion()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a snapshot and leaves the buffer untouched; call SupprimerBuffer with the number of
    ''' bytes consumed to remove them.
    ''' </summary>
    Public Function ObtenirBuffer() As Byte()
        Dim Retour() As Byte

        SyncLock _SyncObjet
            Retour = _Buffer.ToArray
        End SyncLock

        Return Retour
    End Function

    ''' <summary>
    ''' Removes from the front. A size above the count clears everything: count 10 and Taille 15
    ''' leave 0.
    ''' </summary>
    Public Sub SupprimerBuffer(ByVal Taille As Integer)
        SyncLock _SyncObjet
            If Taille <= _Buffer.Count Then
                _Buffer.RemoveRange(0, Taille)
            Else
                _Buffer.Clear()
            End If
        End SyncLock
    End Sub

    Public Sub SupprimerBuffer()
        SyncLock _SyncObjet
            _Buffer.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Order matters. The flag comes first so the loop and callbacks stop. Closing the resources
    ''' completes any pending connect or read. Each wait is capped at 3 s, then both events are set
    ''' so later calls never block. Finally Deconnecte is reported.
    ''' </summary>
    Public Sub FermerConnexion()
        _FermetureEnCours = True
        FermerConnexionEnCours()
        _SignalConnexion.WaitOne(3000)
        _SignalReception.WaitOne(3000)
        _SignalConnexion.Set()
        _SignalReception.Set()
        ChangementConnexion = TcpClient.EnumConnexion.Deconnecte
        _FermetureEnCours = False
    End Sub

    ''' <summary>
    ''' Used both for each failed attempt and for a full close: it clears received data and closes
    ''' the stream before its client. A disconnect is logged only when the state was Connecte.
    ''' </summary>
    Private Sub FermerConnexionEnCours()
        Try
            SyncLock _SyncObjet
                If _Connexion = TcpClient.EnumConnexion.Connecte Then
                    LogInfo(TraceLevel.Info, "Déconnexion serveur : " & _IpDistanteEndPoint.ToString)
                End If

                SupprimerBuffer()

                If _Stream IsNot Nothing Then
                    _Stream.Close()
                    _Stream = Nothing
                End If

                If _TcpClient IsNot Nothing Then
                    _TcpClient.Close()
                    _TcpClient = Nothing
                End If
            End SyncLock
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Throw
        End Try
    End Sub

#End Region 'Méthodes

#Region " Enumérations "

    ''' <summary>
    ''' The numeric values follow the order of the lifecycle: Deconnecte, ConnexionEnCours, then
    ''' Connecte.
    ''' </summary>
    Public Enum EnumConnexion
        Deconnecte = 0
        ConnexionEnCours = 1
        Connecte = 2
    End Enum

#End Region 'Enumérations

End Class

End Namespace
