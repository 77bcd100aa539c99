Imports System.IO.Ports
Imports System.Text

Namespace Connexion


''' <summary>
''' Classe ajoutant divers fonctionnalités à la Classe SerialPort
''' du Framework .Net. La classe est compatible avec Framework, Framework Compact, ...
''' </summary>
''' <remarks>Cette classe est partiellement Thread-safe</remarks>
Public Class SerialPort
    Inherits System.IO.Ports.SerialPort

#Region "Déclaration Variables"

    'Buffer d'échange
    Private _Buffer As List(Of Byte)
    Private _BufferLecture As Byte()
    Private _TailleBuffer As Integer
    Private _TailleBufferLecture As Integer

    'Objets de synchronisation
    Private _FermetureEnCours As Boolean
    Private _SyncObjet As New Object()
    Private _SignalReception As Threading.ManualResetEvent

    'Etat du port
    Private _Connecte As Boolean

    'Constantes privées
    Private Const TAILLE_BUFFER As Integer = 8192
    Private Const TAILLE_BUFFER_LECTURE As Integer = 1024

#End Region

#Region "Events"

    Public Event ConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Event DonneesRecues(ByVal Sender As Object, ByVal e As System.EventArgs)

#End Region

#Region "Propriétés"

    ''' <summary>
    ''' Taille du buffer interne d'échange (doit être supérieur ou égal à 8192 Octets)
    ''' </summary>
    Public Property TailleBuffer() As Integer
        Get
            Return _TailleBuffer
        End Get
        Set(value As Integer)
            ' Values below the minimum are raised to it. For example, setting 4000 stores 8192.
            If value >= TAILLE_BUFFER Then
                _TailleBuffer = value
            Else
                _TailleBuffer = TAILLE_BUFFER
            End If
        End Set
    End Property

    ''' <summary>
    ''' Taille du buffer interne de lecture (doit être supérieur ou égal à 1024 Octets)
    ''' </summary>
    Public Property TailleBufferLecture() As Integer
        Get
            Return _TailleBufferLecture
        End Get
        Set(value As Integer)
            ' Same rule with a minimum of 1024. The new size is applied at the next read.
            If value >= TAILLE_BUFFER_LECTURE Then
                _TailleBufferLecture = value
            Else
                _TailleBufferLecture = TAILLE_BUFFER_LECTURE
            End If
        End Set
    End Property

    ''' <summary>
    ''' Change l'état de la connexion et déclenche l'événement ConnexionChange
    ''' uniquement si un changement à lieu.
    ''' </summary>
    Private WriteOnly Property ChangementConnexion() As Boolean
        Set(value As Boolean)
            ' ConnexionChange is raised only on a real change. It can run on the thread of the
            ' read or write callback, so Windows Forms handlers must use Invoke to touch controls.
            If _Connecte <> value Then
                _Connecte = value
                RaiseEvent ConnexionChange(Me, New EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Etat de la connexion du port
    ''' </summary>
    Public ReadOnly Property Connecte() As Boolean
        Get
            ' This reads the base IsOpen. _Connecte only tracks the last state reported through
            ' ConnexionChange.
            Return MyBase.IsOpen
        End Get
    End Property

#End Region


    Public Sub New()
        ' With code page 1252, EnvoyerDonnees(String) sends one byte per character.
        MyBase.Encoding = Encoding.GetEncoding(1252)

        _Buffer = New List(Of Byte)(TAILLE_BUFFER)
        _TailleBuffer = TAILLE_BUFFER

        ' The upper bound is N - 1, so the array holds N bytes.
        _BufferLecture = New Byte(TAILLE_BUFFER_LECTURE - 1) {}
        _TailleBufferLecture = TAILLE_BUFFER_LECTURE

        _FermetureEnCours = False
        ' The signal starts set, so closing before any open never waits. OuvrirConnexion resets it
        ' just before the first read is started.
        _SignalReception = New Threading.ManualResetEvent(True)
        _Connecte = False
        ' Mono n'interrompt pas une lecture en attente quand le port se ferme : elle finit au plus
        ' tard au bout de ReadTimeout (relancée tant que le port est ouvert).
        If Type.GetType("Mono.Runtime") IsNot Nothing Then MyBase.ReadTimeout = 500
    End Sub

    ''' <summary>
    ''' Enregistre un événement à l'aide des classes <see cref="TraceApp" />
    ''' </summary>
    ''' <param name="TypeMessage">Type de message à enregistrer</param>
    ''' <param name="Texte">Texte du message</param>
    Private Sub LogInfo(TypeMessage As Diagnostics.TraceLevel, Texte As String)
        TraceApp.Ecrire(TypeMessage, "Port Série (" + MyBase.PortName + ") : " + Texte)
    End Sub

#Region "Ouvrir - Fermer Connexion"

    ''' <summary>
    ''' Ouvre la connexion
    ''' </summary>
    ''' <param name="PortSerie">Obligatoire : Nom du port série ("COM1", "COM2", "COM3",...)</param>
    Public Overloads Sub OuvrirConnexion(PortSerie As String)
        MyBase.PortName = PortSerie
        OuvrirConnexion()
    End Sub


    ''' <summary>
    ''' Ouvre la connexion
    ''' </summary>
    ''' <param name="PortSerie">Obligatoire : Nom du port série ("COM1", "COM2", "COM3",...)</param>
    ''' <param name="VitesseTransmission">Optionnel : Vitesse de transmission en bit/s</param>
    Public Overloads Sub OuvrirConnexion(PortSerie As String, VitesseTransmission As Integer)
        MyBase.PortName = PortSerie
        MyBase.BaudRate = VitesseTransmission

        OuvrirConnexion()
    End Sub


    ''' <summary>
    ''' Ouvre la connexion
    ''' </summary>
    ''' <param name="PortSerie">Obligatoire : Nom du port série ("COM1", "COM2", "COM3",...)</param>
    ''' <param name="VitesseTransmission">Optionnel : Vitesse de transmission en bit/s</param>
    ''' <param name="Parite">Optionnel : Type de parité</param>
    Public Overloads Sub OuvrirConnexion(PortSerie As String, VitesseTransmission As Integer, Parite As Parity)
        MyBase.PortName = PortSerie
        MyBase.BaudRate = VitesseTransmission
        MyBase.Parity = Parite

        OuvrirConnexion()
    End Sub


    ''' <summary>
    ''' Ouvre la connexion
    ''' </summary>
    ''' <param name="PortSerie">Obligatoire : Nom du port série ("COM1", "COM2", "COM3",...)</param>
    ''' <param name="VitesseTransmission">Optionnel : Vitesse de transmission en bit/s</param>
    ''' <param name="Parite">Optionnel : Type de parité</param>
    ''' <param name="BitDonnees">Optionnel : Nombre de bits de données par octet</param>
    Public Overloads Sub OuvrirConnexion(PortSerie As String,
                                 VitesseTransmission As Integer,
                                 Parite As Parity,
                                 BitDonnees As Integer)
        MyBase.PortName = PortSerie
        MyBase.BaudRate = VitesseTransmission
        MyBase.Parity = Parite
        MyBase.DataBits = BitDonnees

        OuvrirConnexion()
    End Sub

    ''' <summary>
    ''' Ouvre la connexion
    ''' </summary>
    ''' <param name="PortSerie">Obligatoire : Nom du port série ("COM1", "COM2", "COM3",...)</param>
    ''' <param name="VitesseTransmission">Optionnel : Vitesse de transmission en bit/s</param>
    ''' <param name="Parite">Optionnel : Type de parité</param>
    ''' <param name="BitDonnees">Optionnel : Nombre de bits de données par octet</param>
    ''' <param name="BitStop">Optionnel : Nombre de bits d'arrêt par octet</param>
    Public Overloads Sub OuvrirConnexion(PortSerie As String,
                                 VitesseTransmission As Integer,
                                 Parite As Parity,
                                 BitDonnees As Integer,
                                 BitStop As StopBits)

        MyBase.PortName = PortSerie
        MyBase.BaudRate = VitesseTransmission
        MyBase.Parity = Parite
        MyBase.DataBits = BitDonnees
        MyBase.StopBits = BitStop

        OuvrirConnexion()
    End Sub


    ''' <summary>
    ''' Ouvre la connexion
    ''' </summary>
    Public Overloads Sub OuvrirConnexion()
        Try
            MyBase.Open()
            ' Bytes left in the driver buffers from before this open are dropped, so the first
            ' DonneesRecues only covers new data.
            MyBase.DiscardInBuffer()
            MyBase.DiscardOutBuffer()

            LogInfo(Diagnostics.TraceLevel.Info, "Démarré")

            ' The event is raised after Open succeeded and before reading starts. If Open throws,
            ' the state is left unchanged.
            ChangementConnexion = True

            'Modification état du signal de réception
            _SignalReception.Reset()

            'Demarre Lecture des données
            DemarrerLectureAsynchrone()

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            ' The exception is logged and then rethrown, so the caller still sees why the open
            ' failed.
            Throw
        End Try

    End Sub

#End Region


#Region "Déclenchement lecture asynchrone"

    ''' <summary>
    ''' Démarre la lecture asynchrone des données
    ''' </summary>
    Private Sub DemarrerLectureAsynchrone()
        Try
            SyncLock _SyncObjet
                'Redefini buffer si necessaire
                If _BufferLecture.Length <> _TailleBufferLecture Then _BufferLecture = New Byte(_TailleBufferLecture - 1) {}

                If MyBase.BaseStream IsNot Nothing Then
                    'On lance la lecture
                    MyBase.BaseStream.BeginRead(_BufferLecture, 0, _BufferLecture.Length, AddressOf BeginReadCallBack, Nothing)
                End If
            End SyncLock

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            ' La lecture ne peut être relancée : la connexion est fermée, comme après une erreur de
            ' lecture (signal de fin de réception donné d'abord).
            _SignalReception.Set()
            If Not _FermetureEnCours Then FermerConnexion()
        End Try
    End Sub

    ''' <summary>
    ''' Callback de la lecture asynchrone
    ''' </summary>
    Private Sub BeginReadCallBack(ar As IAsyncResult)
        Dim i As Integer
        Dim octets As Integer
        Dim tailleBufferPort As Integer

        Dim erreur As Boolean = False
        Try

            If MyBase.IsOpen Then

                octets = MyBase.BaseStream.EndRead(ar)

                ' Zero bytes is handled like an error: the Finally block closes the port instead
                ' of starting another read.
                If octets > 0 Then
                    'Ajouté les données au buffer
                    SyncLock _SyncObjet
                        'copie données du buffer de lecture dans le buffer général
                        For i = 0 To octets - 1
                            _Buffer.Add(_BufferLecture(i))
                        Next
                        'Log informations
                        LogInfo(Diagnostics.TraceLevel.Verbose, "Réception données (" & octets & " Octets)")
                        'Verifie si le buffer general n'est pas plein
                        tailleBufferPort = _Buffer.Count
                        ' Keep only the newest _TailleBuffer bytes. With a limit of 8192 and 9000
                        ' bytes held, the 808 oldest bytes are dropped.
                        If tailleBufferPort > _TailleBuffer Then
                            LogInfo(Diagnostics.TraceLevel.Warning, "Capacité maximale buffer (" & tailleBufferPort & " Octets)")
                            'supprime les données les plus anciennes
                            SupprimerBuffer(tailleBufferPort - _TailleBuffer)
                        End If
                    End SyncLock
                    'les données sont disponibles
                    RaiseEvent DonneesRecues(Me, New EventArgs())


                Else
                    erreur = True
                End If

            Else
                erreur = True
            End If
        Catch ex As TimeoutException When MyBase.IsOpen
            ' Rien reçu pendant ReadTimeout : la lecture est relancée.
        Catch ex As Exception
            TraceApp.Ecrire(Diagnostics.TraceLevel.Info, ex)
            erreur = True
        Finally
            ' A new read is started only after the previous one has completed, so at most one read
            ' is pending and _BufferLecture is never filled by two reads at once.
            If Not erreur Then
                'On redemarre la lecture
                Me.DemarrerLectureAsynchrone()

            Else
                'Envoi signal fermeture connexion
                _SignalReception.Set()

                ' An error or an empty read ends the read loop. The connection is closed from here
                ' unless a close is already running, in which case that close is waiting on the
                ' signal just set.
                If Not _FermetureEnCours Then FermerConnexion()
            End If
        End Try

    End Sub
#End Region

#Region "Envoyer Données"


    ''' <summary>
    ''' Envoie des données : elles sont écrites sur le port avant le retour.
    ''' </summary>
    ''' <param name="Texte">Données sous forme de Texte à émmetre</param>
    Public Sub EnvoyerDonnees(Texte As String)
        EnvoyerDonnees(MyBase.Encoding.GetBytes(Texte))
    End Sub


    ''' <summary>
    ''' Envoie des données : elles sont écrites sur le port avant le retour.
    ''' </summary>
    ''' <param name="Octets">Données sous forme d'un tableau d'octet à émettre</param>
    Public Sub EnvoyerDonnees(Octets As Byte())
        EnvoyerDonnees(Octets, 0, Octets.Length)
    End Sub


    ''' <summary>
    ''' Envoie des données : elles sont écrites sur le port avant le retour.
    ''' </summary>
    ''' <param name="Octets"> Données sous forme d'un tableau d'octet à émettre</param>
    '''   <param name="Index"> Index sur le tableau à partir du quelle commence les données à émettre</param>
    '''   <param name="Taille"> Nombre d'octets à émettre</param>
    Public Sub EnvoyerDonnees(Octets As Byte(), Index As Integer, Taille As Integer)
        Try
            SyncLock _SyncObjet

                If MyBase.BaseStream IsNot Nothing Then
                    'Log informations
                    LogInfo(Diagnostics.TraceLevel.Verbose, "Envoi données (" & Taille & " Octets)")

                    ' Written at once: under Mono the stream's BeginWrite waits for the pending
                    ' BeginRead to end, that is for the next byte received.
                    MyBase.BaseStream.Write(Octets, Index, Taille)

                End If

            End SyncLock
        Catch ex As Exception
            TraceApp.Ecrire(Diagnostics.TraceLevel.Info, ex)
            ' A failed write closes the connection, as a failed read does.
            If Not _FermetureEnCours Then FermerConnexion()
        End Try
    End Sub

#End Region

#Region "Récupération Buffer"

    ''' <summary>
    ''' Récupère les données contenues dans le buffer interne sous forme d'un tableau d'octet
    ''' </summary>
    Public Function ObtenirBuffer() As Byte()
        Dim tab As Byte()
        SyncLock _SyncObjet
            ' ToArray returns a copy, and reading does not consume anything. The caller removes
            ' the bytes it has processed with SupprimerBuffer(count).
            tab = _Buffer.ToArray()
        End SyncLock
        Return tab
    End Function

#End Region


#Region "Supprimer Buffer"

    ''' <summary>
    ''' Supprime les Données en début du buffer interne des données
    ''' </summary>
    ''' <param name="Taille">Nombre de données à supprimer</param>
    Public Sub SupprimerBuffer(Taille As Integer)
        SyncLock _SyncObjet
            ' A count larger than the content clears everything. A negative count makes
            ' RemoveRange throw.
            If Taille <= _Buffer.Count Then
                _Buffer.RemoveRange(0, Taille)
            Else
                _Buffer.Clear()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Supprime toutes les données du buffer
    ''' </summary>
    Public Sub SupprimerBuffer()
        SyncLock _SyncObjet
            _Buffer.Clear()
        End SyncLock
    End Sub

#End Region


#Region "Fermeture Port"


    ''' <summary>
    ''' Ferme la connexion
    ''' </summary>
    Public Sub FermerConnexion()
        ' Set before taking the lock, so a read or write callback that fails during this close
        ' does not call FermerConnexion a second time.
        _FermetureEnCours = True
        Try
            SyncLock _SyncObjet
                If MyBase.IsOpen Then
                    LogInfo(Diagnostics.TraceLevel.Info, "Arrêté")
                    MyBase.Close()
                    ' The pause happens while the lock is held, so no send or new read can start
                    ' on the closing port in the meantime.
                    Threading.Thread.Sleep(250)
                End If
                'Supprime Buffer
                SupprimerBuffer()
            End SyncLock

            ' Wait up to 3 seconds for the read callback to set the signal once the pending read
            ' ends on the closed port, so the closing thread does not hang if no callback comes.
            _SignalReception.WaitOne(3000)      'Attend que tout soit terminé. Timeout 3 sec
            ' Leave the signal set so a later close without a new open returns at once instead of
            ' waiting 3 seconds.
            _SignalReception.Set()              'Réinitialise signal

            ChangementConnexion = False
            _FermetureEnCours = False

        Catch ex As Exception
            TraceApp.Ecrire(Diagnostics.TraceLevel.Error, ex)
            Throw
        End Try
    End Sub

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Libère les Ressources
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks>SerialPort fait une référence graphique, ce qui pose problème lors de la libération
    ''' des ressources lorsque certaines versions de Framework (Framework Compact 2 SP1, 3.5 SP1 ...) sont ciblées.</remarks>
    Protected Overrides Sub Dispose(disposing As Boolean)

        ' The private stream of the base SerialPort is read by reflection and disposed before the
        ' base Dispose. Any error from that Dispose is ignored. Mono has no such field: nothing to do.
        Dim stream = GetType(IO.Ports.SerialPort).GetField("internalSerialStream", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(Me)
        If stream IsNot Nothing Then
            Try
                DirectCast(stream, IO.Stream).Dispose()
            Catch
            End Try
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Fonctions Statiques"

    ''' <summary>
    ''' Recherche les ports disponibles sur le système
    ''' </summary>
    ''' <param name="TesterOuverture">Si vrai, test l'ouverture des ports avant de retourner les noms des ports</param>
    ''' <returns>Tableau de chaine de caractères contenant les ports disponibles</returns>
    ''' <remarks>Fonction statique thread-safe</remarks>
    Public Shared Function PortsDisponibles(TesterOuverture As Boolean) As String()
        Dim i As Integer
        Dim Port As SerialPort
        Dim Liste As New List(Of String)
        Liste.AddRange(IO.Ports.SerialPort.GetPortNames)

        If TesterOuverture Then
            Port = New SerialPort
            ' The loop runs backwards so RemoveAt does not shift the entries that have not been
            ' visited yet.
            For i = Liste.Count - 1 To 0 Step -1
                'Vérification état ouverture port
                If Port.IsOpen Then Port.Close()
                Port.PortName = Liste(i)
                Try
                    Port.Open()
                Catch
                    Liste.RemoveAt(i)
                End Try
            Next
            If Port.IsOpen Then Port.Close()
        End If

        ' This is a string sort, so "COM10" comes before "COM2".
        Liste.Sort()

        Return Liste.ToArray
    End Function

#End Region

End Class


End Namespace
