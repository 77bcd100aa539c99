Imports System.Net
Imports System.IO
Imports System.Text

Namespace Fonctions
''' <summary>
''' Classe permettant d'utiliser le protocole FTP pour l'envoi, la réception de fichiers ou le test de la connexion
''' </summary>
Public Class FTP

#Region "Attributs"

    ''' <summary>
    ''' Thread pour le transfert de fichiers
    ''' </summary>
    Private _MonThreadFtp As Threading.Thread

    ''' <summary>
    ''' IP du serveur ftp
    ''' </summary>
    Private _Hote As String

    ''' <summary>
    ''' Numéro de port (par default 21)
    ''' </summary>
    Private _Port As Integer

    ''' <summary>
    ''' Nom d'utilisateur de connexion
    ''' </summary>
    Private _Utilisateur As String

    ''' <summary>
    ''' Mot de passe de connexion
    ''' </summary>
    Private _MotPasse As String

    ''' <summary>
    ''' Temps d'attente maximum (en secondes)
    ''' </summary>
    Private _TempsAttente As Integer

    ''' <summary>
    ''' Active ou Désactive le mode passif (True par default)
    ''' </summary>
    Private _ModePassif As Boolean

    ''' <summary>
    ''' Fichier à transférer
    ''' </summary>
    Private _FichierSource() As String

    ''' <summary>
    ''' Fichier de destination
    ''' </summary>
    Private _FichierDestination() As String

    ''' <summary>
    ''' Dossier distant pour le test de la connexion
    ''' </summary>
    Private _RepertoireDistant As String

    ''' <summary>
    ''' Indique si l'on doit afficher le pourcentage de progression
    ''' </summary>
    Private _AfficherProgression As Boolean

    ''' <summary>
    ''' Indique si la commande en cours doit être annulée
    ''' </summary>
    Private _AnnulerTransfert As Boolean

    ''' <summary>
    ''' Indique si la connexion est en cours
    ''' </summary>
    Private _ConnexionEnCours As Boolean

#End Region

#Region "Evènements"

    ''' <summary>
    ''' Evènement renvoyant le pourcentage de progression du transfert en cours
    ''' </summary>
    ''' <param name="Pourcentage">Pourcentage de progression</param>
    Public Event Progression(ByVal Pourcentage As Integer)

    ''' <summary>
    ''' Evènement après la connection, le transfert d'un fichier ou d'un répertoire
    ''' </summary>
    ''' <param name="CodeRetour">Code de retour de l'opération : plus grand que 0 est une réussite (0 = Annulation, -1 = Echec, positif = Réussite)</param>
    ''' <param name="ReponseServeur">Message de réponse du serveur</param>
    Public Event ResultatCommande(ByVal CodeRetour As Integer, ByVal ReponseServeur As String)

#End Region

#Region "Propriétés"

    ''' <summary>
    ''' Size of each chunk read and written. Cancellation and progress are checked once per chunk.
    ''' </summary>
    Private Const TAILLE_BUFFER As Integer = 2048

    ''' <summary>
    ''' Built once in the constructor. Host, port and credentials cannot change for the life of the
    ''' instance.
    ''' </summary>
    Private _MonNetworkCredential As NetworkCredential

    ''' <summary>
    ''' IP du serveur ftp
    ''' </summary>
    ''' <returns>retourne Hote</returns>
    Public ReadOnly Property Hote() As String
        Get
            Return _Hote
        End Get
    End Property

    ''' <summary>
    ''' Numéro du port par default 21
    ''' </summary>
    ''' <returns>retourne Port</returns>
    Public ReadOnly Property Port() As Integer
        Get
            Return _Port
        End Get
    End Property

    ''' <summary>
    ''' Utilisateur de connexion
    ''' </summary>
    ''' <returns>retourne Utilisateur</returns>
    Public ReadOnly Property Utilisateur() As String
        Get
            Return _Utilisateur
        End Get
    End Property

    ''' <summary>
    ''' Mot de passe de connexion
    ''' </summary>
    ''' <returns>retourne MotPasse</returns>
    Public ReadOnly Property MotPasse() As String
        Get
            Return _MotPasse
        End Get
    End Property

    ''' <summary>
    ''' Temps maximum d'attente de la tentative de connexion
    ''' </summary>
    Public ReadOnly Property TempsAttente() As Integer
        Get
            Return _TempsAttente
        End Get
    End Property

    ''' <summary>
    ''' Active ou Désactive le mode passif (True par default)
    ''' </summary>
    ''' <returns>retourne ModePassif</returns>
    Public ReadOnly Property ModePassif() As Boolean
        Get
            Return _ModePassif
        End Get
    End Property

    ''' <summary>
    ''' Indique si une connexion est en cours
    ''' </summary>
    Public ReadOnly Property ConnexionEnCours() As Boolean
        Get
            Return _ConnexionEnCours
        End Get
    End Property

    ''' <summary>
    ''' Active et désactive la progression
    ''' </summary>
    Public Property AfficherProgression() As Boolean
        Get
            Return _AfficherProgression
        End Get
        Set(ByVal value As Boolean)
            _AfficherProgression = value
        End Set
    End Property

#End Region

#Region "Méthodes"

    ''' <summary>
    ''' Créer la connexion ftp
    ''' </summary>
    ''' <param name="Hote">IP du serveur ftp</param>
    ''' <param name="Port">Numéro du port par default 21</param>
    ''' <param name="Utilisateur">Utilisateur de connexion</param>
    ''' <param name="MotPasse">Mot de passe de connexion</param>
    ''' <param name="TempsAttente">Temps maximum d'attente de la tentative de connexion</param>
    ''' <param name="ModePassif">Active ou Désactive le mode passif (True par default)</param>
    Public Sub New(ByVal Hote As String, ByVal Port As Integer, ByVal Utilisateur As String, ByVal MotPasse As String, ByVal TempsAttente As Integer, ByVal ModePassif As Boolean)
        ' On sauvegarde les valeurs
        _Hote = Hote
        _Port = Port
        _Utilisateur = Utilisateur
        _MotPasse = MotPasse
        _TempsAttente = TempsAttente
        _ModePassif = ModePassif

        ' The cancel flag and the progress switch start cleared, so a new instance does nothing
        ' until an operation is started.
        _MonNetworkCredential = New NetworkCredential(Utilisateur, MotPasse)
        _AnnulerTransfert = False
        _AfficherProgression = False
        _ConnexionEnCours = False
    End Sub

    ''' <summary>
    ''' Envoyer un ou plusieurs fichiers sur un serveur ftp via un Thread
    ''' </summary>
    ''' <param name="FichierSource">Fichier(s) local(aux) à envoyer (permet de concaténer)</param>
    ''' <param name="FichierDestination">Emplacement(s) distant(s) du fichier sur le serveur à envoyer</param>
    Public Sub EnvoyerFichiers(ByVal FichierSource() As String, ByVal FichierDestination() As String)
        ' The file lists and the cancel flag are instance fields read by the worker thread, so
        ' start an operation only while ConnexionEnCours is False. Both arrays must have the same
        ' length, with matching indices.
        _FichierSource = FichierSource
        _FichierDestination = FichierDestination
        _AnnulerTransfert = False
        ' ConnexionEnCours is set before the thread starts, so a caller checking right after this
        ' call already sees True.
        _ConnexionEnCours = True
        _MonThreadFtp = New Threading.Thread(AddressOf ThreadEnvoyerFichiers)
        _MonThreadFtp.Start()
    End Sub

    ''' <summary>
    ''' Envoyer un fichier sur un serveur ftp via un Thread
    ''' </summary>
    ''' <param name="FichierSource">Fichier local à envoyer</param>
    ''' <param name="FichierDestination">Emplacement distant du fichier sur le serveur à envoyer</param>
    Public Sub EnvoyerFichiers(ByVal FichierSource As String, ByVal FichierDestination As String)
        EnvoyerFichiers(New String() {FichierSource}, New String() {FichierDestination})
    End Sub

    ''' <summary>
    ''' Télécharger un ou plusieurs fichiers depuis un serveur ftp via un Thread
    ''' </summary>
    ''' <param name="FichierSource">Emplacement(s) distant(s) du fichier à télécharger sur le serveur</param>
    ''' <param name="FichierDestination">Emplacement(s) local(aux) du fichier (permet de concaténer)</param>
    Public Sub TelechargerFichiers(ByVal FichierSource() As String, ByVal FichierDestination() As String)
        _FichierSource = FichierSource
        _FichierDestination = FichierDestination
        _AnnulerTransfert = False
        _ConnexionEnCours = True
        _MonThreadFtp = New Threading.Thread(AddressOf ThreadTelechargerFichiers)
        _MonThreadFtp.Start()
    End Sub

    ''' <summary>
    ''' Télécharger un fichier depuis un serveur ftp via un Thread
    ''' </summary>
    ''' <param name="FichierSource">Emplacement distant du fichier à télécharger sur le serveur</param>
    ''' <param name="FichierDestination">Emplacement local du fichier</param>
    Public Sub TelechargerFichiers(ByVal FichierSource As String, ByVal FichierDestination As String)
        TelechargerFichiers(New String() {FichierSource}, New String() {FichierDestination})
    End Sub

    ''' <summary>
    ''' Tester la connexion avec le serveur
    ''' </summary>
    ''' <param name="RepertoireDistant">Emplacement du fichier à télécharger sur le serveur</param>
    Public Sub TesterConnexion(ByVal RepertoireDistant As String)
        ' Si l'utilisateur a mis un fichier à la place d'un répertoire dans le chemin
        Dim indexPoint As Integer = RepertoireDistant.LastIndexOf("."c)

        ' A path without a dot is taken as a directory. Otherwise everything after the last "/" is
        ' dropped: "/data/log.txt" becomes "/data/" and "/data" stays as is.
        If indexPoint = -1 Then
            _RepertoireDistant = RepertoireDistant
        Else
            ' On s'assure que l'on ait seulement le répertoire
            _RepertoireDistant = RepertoireDistant.Substring(0, RepertoireDistant.LastIndexOf("/"c) + 1)
        End If

        _AnnulerTransfert = False
        _ConnexionEnCours = True
        _MonThreadFtp = New Threading.Thread(AddressOf ThreadTesterConnexion)
        _MonThreadFtp.Start()
    End Sub

    ''' <summary>
    ''' Créer une connexion ftp
    ''' </summary>
    ''' <param name="RepertoireFichier">Emplacement du fichier sur le serveur à créer (non nécessaire pour lister un répertoire)</param>
    ''' <returns>Retourne une connexion ftp</returns>
    Private Function CreerConnexion(ByVal RepertoireFichier As String) As FtpWebRequest
        Dim ftpRequest As FtpWebRequest = Nothing
        ftpRequest = DirectCast(FtpWebRequest.Create("ftp://" & _Hote & ":" & _Port.ToString() & RepertoireFichier), FtpWebRequest)
        ftpRequest.Credentials = _MonNetworkCredential
        ' TempsAttente is in seconds and Timeout is in milliseconds: 30 becomes 30000.
        ftpRequest.Timeout = _TempsAttente * 1000
        ftpRequest.UsePassive = _ModePassif

        Return ftpRequest
    End Function

    ''' <summary>
    ''' Exécuter la requête ftp
    ''' </summary>
    ''' <returns>Retourne un code de retour</returns>
    Private Function ExecuterCommande(ByVal ftpRequest As FtpWebRequest, Optional ByRef OctetsTotal As Long = 0) As Integer
        ' Returns the server status code on success, or -1 after any exception, which is traced.
        ' OctetsTotal receives the response ContentLength.
        Dim statusCode As Integer
        Try
            ' Lance la requête
            Dim monFtpResponse As FtpWebResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
            statusCode = CInt(monFtpResponse.StatusCode)

            ' Récupère le nombre d'octets totaux s'il existe 
            OctetsTotal = monFtpResponse.ContentLength

            ' On ferme la connexion
            monFtpResponse.Close()

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            statusCode = -1
        End Try

        Return statusCode
    End Function

    ''' <summary>
    ''' Thread qui envoie un ou plusieurs fichiers
    ''' </summary>
    Private Sub ThreadEnvoyerFichiers()
        ' Each file is uploaded as its name plus ".tmp". Only after the upload ends without
        ' cancellation is the old target deleted and the ".tmp" renamed, so the final name appears
        ' only once the data is complete. A cancelled upload skips that step and leaves the ".tmp"
        ' file.
        Dim ftpRequest As FtpWebRequest = Nothing
        Dim ftpResponse As FtpWebResponse
        Dim StreamSource As Stream
        Dim FileStream As FileStream = Nothing
        Dim Buffer As Byte() = New Byte(TAILLE_BUFFER - 1) {}
        Dim LectureOctetsSource As Integer
        Dim IndexFichier As Integer
        Dim IndexTrouve As Integer
        Dim CurrentStatus As Integer
        Dim LectureTotalOctetsSource As Long
        Dim TailleTotalFichier As Long
        Dim NomFichier As String
        Dim ReponseServeur As New StringBuilder()

        ' Répertoires de chaque fichiers (pour l'affichage de la progression)
        Dim Repertoires As New HashSet(Of String)()

        ' Informations sur les fichiers (nom, taille, ...)
        Dim InfoFichiers As New List(Of FtpInfoFichier)()

        Try
            TailleTotalFichier = 0
            LectureTotalOctetsSource = 0

            ' Variables pour la progression
            Dim dt As Date = Date.MinValue
            Dim Pourcentage As Integer = 0
            Dim LastPourcentage As Integer = 0

            ' Ajoute les répertoires distants de chaque fichiers à la HashSet
            For IndexFichier = 0 To _FichierSource.Length - 1
                ' This keeps the directory part of each destination with its trailing slash, so
                ' "/data/a.txt" gives "/data/". The set lists a folder shared by several files
                ' only once.
                Repertoires.Add(_FichierDestination(IndexFichier).Substring(0, _FichierDestination(IndexFichier).LastIndexOf("/"c) + 1))
            Next

            ' Récupère les infos des fichiers de chaque répertoires
            For IndexFichier = 0 To Repertoires.Count - 1
                ' A name-only listing is enough here; it tells whether the ".tmp" and the target
                ' already exist. A failed listing returns an empty array, so every file is then
                ' treated as absent and nothing is deleted.
                InfoFichiers.AddRange(ListerFichiers(Repertoires(IndexFichier), False))
            Next

            ' Récupère la taille du fichier pour la progression
            If _AfficherProgression Then
                For IndexFichier = 0 To _FichierSource.Length - 1
                    ' The upload total is the sum of the local file sizes, read only when progress
                    ' is shown.
                    FileStream = New FileStream(_FichierSource(IndexFichier), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    TailleTotalFichier += FileStream.Length
                    FileStream.Close()
                Next
            End If


            For IndexFichier = 0 To _FichierSource.Length - 1
                ' Créer le fichier temporaire sur le serveur
                NomFichier = _FichierDestination(IndexFichier) & ".tmp"

                ' Récupère l'index du fichier à supprimer
                IndexTrouve = RechercheIndexFtpInfoFichier(InfoFichiers, NomFichier)

                ' Si le fichier existe
                If IndexTrouve <> -1 Then
                    ' Supprime le fichier
                    ftpRequest = CreerConnexion(NomFichier)
                    ' A ".tmp" left by an earlier attempt is removed first. The delete result is
                    ' only logged, and the upload continues either way.
                    ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile

                    CurrentStatus = ExecuterCommande(ftpRequest)
                    ReponseServeur.AppendLine("[" & CurrentStatus & "] DeleteFile > " & NomFichier)
                End If

                ' Créer la connexion
                ftpRequest = CreerConnexion(NomFichier)

                ' Paramètre la commande d'écriture
                ftpRequest.Method = WebRequestMethods.Ftp.UploadFile

                ' Paramètre le Stream source
                StreamSource = ftpRequest.GetRequestStream()

                ' Ouvre un fichier local
                FileStream = New FileStream(_FichierSource(IndexFichier), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

                ' Envoi le premier paquet
                LectureOctetsSource = FileStream.Read(Buffer, 0, Buffer.Length)

                ' Tant qu'il y'a des données
                While LectureOctetsSource <> 0
                    ' Ecris dans le fichier
                    StreamSource.Write(Buffer, 0, LectureOctetsSource)

                    ' On augmente de compteur de progression
                    LectureTotalOctetsSource += LectureOctetsSource

                    ' Annule la tache si nécessaire
                    If _AnnulerTransfert Then
                        ' Checked after each chunk has been sent. Leaving here still closes the
                        ' streams and reads the response, so the partial ".tmp" is completed on
                        ' the server.
                        Exit While
                    End If

                    ' Si l'utilisateur veut afficher la progression du téléchargement
                    If _AfficherProgression AndAlso TailleTotalFichier <> 0 Then
                        ' The percentage covers all files together, not the current one: 3 MB sent
                        ' out of 12 MB gives 25. CInt rounds to the nearest integer.
                        Pourcentage = CInt(LectureTotalOctetsSource / TailleTotalFichier * 100)

                        ' S'il y'a un changement de pourcentage et si au moins 500 millisecondes sont passés (pour éviter les progressions trop rapides)
                        If Pourcentage <> LastPourcentage AndAlso Date.Now.Subtract(dt).TotalMilliseconds >= 500 Then
                            ' The event is raised only when the value changes and at most once
                            ' every 500 ms. dt starts at MinValue, so the first change is reported
                            ' at once. It runs on the worker thread, so Windows Forms handlers
                            ' must marshal to the UI thread.
                            dt = Date.Now
                            LastPourcentage = Pourcentage

                            ' Envoi au Listener un nouveau pourcentage
                            RaiseEvent Progression(Pourcentage)
                        End If
                    End If

                    ' Charge un autre paquet
                    LectureOctetsSource = FileStream.Read(Buffer, 0, Buffer.Length)
                End While

                ' On ferme les deux Streams
                StreamSource.Close()
                ' The request stream must be closed before GetResponse. That closing ends the
                ' upload, and GetResponse then returns its final status.
                FileStream.Close()

                ' Affiche les informations de connexion
                ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
                CurrentStatus = CInt(ftpResponse.StatusCode)
                ReponseServeur.AppendLine("[" & CurrentStatus & "] UploadFile > " & NomFichier)
                ftpResponse.Close()

                ' Si le transfert n'est pas annulé, on remplace le fichier principal
                If Not _AnnulerTransfert Then
                    ' On supprime le fichier principal sur le serveur
                    IndexTrouve = RechercheIndexFtpInfoFichier(InfoFichiers, _FichierDestination(IndexFichier))

                    ' Si le fichier existe
                    If IndexTrouve <> -1 Then
                        ' Supprime le fichier
                        ftpRequest = CreerConnexion(_FichierDestination(IndexFichier))
                        ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile

                        ' The target is deleted only if it appeared in the listing taken before
                        ' the loop.
                        CurrentStatus = ExecuterCommande(ftpRequest)
                        ReponseServeur.AppendLine("[" & CurrentStatus & "] DeleteFile > " & _FichierDestination(IndexFichier))
                    End If

                    ' Renome le fichier temporaire avec le nom voulu
                    ftpRequest = CreerConnexion(NomFichier)
                    ftpRequest.Method = WebRequestMethods.Ftp.Rename
                    ' RenameTo holds only the file name, so the ".tmp" is renamed within its own
                    ' folder.
                    ftpRequest.RenameTo = IO.Path.GetFileName(_FichierDestination(IndexFichier))

                    CurrentStatus = ExecuterCommande(ftpRequest)
                    ReponseServeur.AppendLine("[" & CurrentStatus & "] Rename > " & NomFichier)
                Else
                    ' Annulé : les fichiers suivants ne sont pas envoyés
                    Exit For
                End If
            Next

        Catch ex As Threading.ThreadAbortException
            ' Thread arrété via fermerConnexion, on laisse faire ; l'abort est relancé après ce
            ' Catch, donc ConnexionEnCours est remis à False ici
            _AnnulerTransfert = True
            _ConnexionEnCours = False
        Catch ex As Exception
            ' Erreur
            TraceApp.Ecrire(ex)
            CurrentStatus = -1
            ReponseServeur.AppendLine(ex.Message)
        Finally
            ' This runs on every exit, including an abort from FermerConnexion. The runtime raises
            ' the abort again after its Catch, so the lines after this block do not run in that
            ' case.
            If Not (FileStream Is Nothing) Then FileStream.Close()
        End Try

        _ConnexionEnCours = False

        ' Envoi le résultat au listener
        If Not _AnnulerTransfert Then
            ' A cancelled run raises no ResultatCommande. CodeRetour is the last command's status,
            ' or -1 after an error; the statuses of earlier steps appear only in the text.
            RaiseEvent ResultatCommande(CurrentStatus, ReponseServeur.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Thread qui télécharge un ou plusieurs fichiers
    ''' </summary>
    Private Sub ThreadTelechargerFichiers()
        Dim ftpRequest As FtpWebRequest
        Dim ftpResponse As FtpWebResponse
        Dim StreamSource As Stream
        Dim FileStream As FileStream = Nothing
        Dim Buffer As Byte() = New Byte(TAILLE_BUFFER - 1) {}
        Dim LectureOctetsSource As Integer
        Dim IndexFichier As Integer
        Dim IndexTrouve As Integer
        Dim CurrentStatus As Integer
        Dim LectureTotalOctetsSource As Long
        Dim TailleTotalFichier As Long
        Dim ReponseServeur As New StringBuilder()

        ' Répertoires de chaque fichiers (pour l'affichage de la progression)
        Dim Repertoires As New HashSet(Of String)()

        ' Informations sur les fichiers (nom, taille, ...)
        Dim InfoFichiers As New List(Of FtpInfoFichier)()

        Try
            TailleTotalFichier = 0
            LectureTotalOctetsSource = 0

            ' Variables pour la progression
            Dim dt As Date = Date.MinValue
            Dim Pourcentage As Integer = 0
            Dim LastPourcentage As Integer = 0

            ' Si l'utilisateur veut afficher la progression du téléchargement
            If _AfficherProgression Then
                ' Ajoute les répertoires distants de chaque fichiers à la HashSet
                For IndexFichier = 0 To _FichierSource.Length - 1
                    ' Directory part of each remote source with its trailing slash, listed once
                    ' per folder.
                    Repertoires.Add(_FichierSource(IndexFichier).Substring(0, _FichierSource(IndexFichier).LastIndexOf("/"c) + 1))
                Next

                ' Récupère les infos des fichiers de chaque répertoires
                For IndexFichier = 0 To Repertoires.Count - 1
                    ' A detailed listing is needed here because only that format carries the
                    ' sizes.
                    InfoFichiers.AddRange(ListerFichiers(Repertoires(IndexFichier), True))
                Next

                ' Récupère la taille du fichier distant
                For IndexFichier = 0 To _FichierSource.Length - 1
                    IndexTrouve = RechercheIndexFtpInfoFichier(InfoFichiers, _FichierSource(IndexFichier))

                    ' Si le fichier est présent
                    If IndexTrouve <> -1 Then
                        ' A file not found in the listing adds 0. If none is found, the total
                        ' stays 0 and no progress is raised.
                        TailleTotalFichier += InfoFichiers(IndexTrouve).Taille
                    End If
                Next
            End If

            ' Each local destination is created or truncated with FileMode.Create, so a cancelled
            ' or failed download leaves a partial local file.
            For IndexFichier = 0 To _FichierSource.Length - 1

                ' Créer la connexion
                ftpRequest = CreerConnexion(_FichierSource(IndexFichier))

                ' Paramètre la commande de lecture
                ftpRequest.Method = WebRequestMethods.Ftp.DownloadFile

                ' Envoi la requete et récupère la réponse du serveur
                ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)

                ' Paramètre le Stream source
                StreamSource = ftpResponse.GetResponseStream()

                ' Créer un fichier local
                FileStream = New FileStream(_FichierDestination(IndexFichier), FileMode.Create)

                ' Lit le premier paquet
                LectureOctetsSource = StreamSource.Read(Buffer, 0, Buffer.Length)

                ' Tant qu'il y'a des données
                While LectureOctetsSource <> 0
                    ' Ecris dans le fichier
                    FileStream.Write(Buffer, 0, LectureOctetsSource)

                    ' On augmente de compteur de progression
                    LectureTotalOctetsSource += LectureOctetsSource

                    ' Annule la tache si nécessaire
                    If _AnnulerTransfert Then
                        ' Checked after each chunk has been written locally.
                        Exit While
                    End If

                    ' Si l'utilisateur veut afficher la progression du téléchargement
                    If _AfficherProgression AndAlso TailleTotalFichier <> 0 Then
                        ' Same combined percentage as for uploads, based on the remote sizes taken
                        ' from the listing.
                        Pourcentage = CInt(LectureTotalOctetsSource / TailleTotalFichier * 100)

                        ' S'il y'a un changement de pourcentage et si au moins 500 millisecondes sont passés (pour éviter les progressions trop rapides)
                        If Pourcentage <> LastPourcentage AndAlso Date.Now.Subtract(dt).TotalMilliseconds >= 500 Then
                            dt = Date.Now
                            LastPourcentage = Pourcentage

                            ' Envoi au Listener un nouveau pourcentage
                            RaiseEvent Progression(Pourcentage)
                        End If
                    End If

                    ' Lit un autre paquet
                    LectureOctetsSource = StreamSource.Read(Buffer, 0, Buffer.Length)
                End While

                ' Récupère le status
                CurrentStatus = CInt(ftpResponse.StatusCode)
                ReponseServeur.AppendLine("[" & CurrentStatus & "] DownloadFile > " & _FichierSource(IndexFichier))

                ' On ferme les deux Streams
                FileStream.Close()
                StreamSource.Close()
                ftpResponse.Close()

                ' Annulé : les fichiers suivants ne sont pas téléchargés, leur destination locale
                ' reste intacte
                If _AnnulerTransfert Then Exit For
            Next
        Catch ex As Threading.ThreadAbortException
            ' Thread arrété via fermerConnexion, on laisse faire ; l'abort est relancé après ce
            ' Catch, donc ConnexionEnCours est remis à False ici
            _AnnulerTransfert = True
            _ConnexionEnCours = False
        Catch ex As Exception
            ' Erreur
            TraceApp.Ecrire(ex)
            CurrentStatus = -1
            ReponseServeur.AppendLine(ex.Message)
        Finally
            If Not (FileStream Is Nothing) Then FileStream.Close()
        End Try

        _ConnexionEnCours = False

        ' Envoi le résultat au listener
        If Not _AnnulerTransfert Then
            RaiseEvent ResultatCommande(CurrentStatus, ReponseServeur.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Thread qui test la connexion ftp
    ''' </summary>
    Private Sub ThreadTesterConnexion()
        Dim ftpRequest As FtpWebRequest
        Dim ftpResponse As FtpWebResponse
        Dim CurrentStatus As Integer
        Dim ReponseServeur As String

        ' A directory listing of _RepertoireDistant. Success reports the server status and an
        ' empty message; any failure reports -1 with the exception text. The result is always
        ' raised, whatever the cancel flag, unless FermerConnexion aborts the thread.
        Try
            ' Créer la connexion
            ftpRequest = CreerConnexion(_RepertoireDistant)

            ' Paramètre la commande
            ftpRequest.Method = WebRequestMethods.Ftp.ListDirectory

            ' Envoi la requete et récupère la réponse du serveur
            ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)

            ' Récupère le status
            CurrentStatus = CInt(ftpResponse.StatusCode)
            ReponseServeur = ""

            ' On ferme la connexion
            ftpResponse.Close()
        Catch ex As Threading.ThreadAbortException
            ' Thread arrêté via FermerConnexion : l'abort est relancé après ce Catch
            _ConnexionEnCours = False
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            CurrentStatus = -1
            ReponseServeur = ex.Message
        End Try

        _ConnexionEnCours = False

        ' On envoi le code de retour
        RaiseEvent ResultatCommande(CurrentStatus, ReponseServeur)
    End Sub

    ''' <summary>
    ''' Ferme la connexion ftp
    ''' </summary>
    Public Sub FermerConnexion()
        ' The cancel flag is set first so the copy loops can stop on their own within 2 seconds.
        ' After that the thread is aborted and waited for with no time limit, so a caller on the
        ' UI thread can block that long.
        If Not (_MonThreadFtp Is Nothing) AndAlso _MonThreadFtp.IsAlive Then
            _AnnulerTransfert = True

            If Not _MonThreadFtp.Join(2000) Then
                _MonThreadFtp.Abort()
                _MonThreadFtp.Join()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Obtient la liste des fichiers de sur un serveur ftp
    ''' </summary>
    ''' <param name="RepertoireDistant">Répertoire des fichiers</param>
    Private Function ListerFichiers(ByVal RepertoireDistant As String, ByVal ModeDetail As Boolean) As FtpInfoFichier()
        Dim ftpRequest As FtpWebRequest
        Dim ftpResponse As FtpWebResponse
        Dim StreamReponse As Stream
        Dim Buffer As Byte() = New Byte(TAILLE_BUFFER - 1) {}
        Dim LectureOctets As Integer
        Dim i As Integer
        Dim CurrentStatus As Integer

        Dim ReponseServeur As New StringBuilder()
        Dim InfoFichiers As New List(Of FtpInfoFichier)()
        Dim ListeFichiers() As String

        Try
            ' Créer la connexion
            ftpRequest = CreerConnexion(RepertoireDistant)

            ' Paramètre la commande
            If Not ModeDetail Then
                ftpRequest.Method = WebRequestMethods.Ftp.ListDirectory
            Else
                ' Only the detailed format carries the size that FtpInfoFichier reads from field
                ' 4.
                ftpRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            End If

            ' Envoi la requete et récupère la réponse du serveur
            ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)

            ' Paramètre le Stream de réponse du serveur
            StreamReponse = ftpResponse.GetResponseStream()

            ' Lit le premier paquet
            LectureOctets = StreamReponse.Read(Buffer, 0, Buffer.Length)

            ' Tant qu'il y'a des données
            While LectureOctets <> 0
                ' Ajoute à la réponse sous la forme d'un string (ANSI)
                ReponseServeur = ReponseServeur.Append(Encoding.Default.GetString(Buffer, 0, LectureOctets))

                ' Annule la tache si nécessaire
                If _AnnulerTransfert Then
                    ' A cancelled listing gets no parsing below and returns an empty array.
                    Exit While
                End If

                ' Lit un autre paquet
                LectureOctets = StreamReponse.Read(Buffer, 0, Buffer.Length)
            End While

            ' Récupère le status de la connexion
            CurrentStatus = CInt(ftpResponse.StatusCode)

            ' On ferme les deux connexions
            StreamReponse.Close()
            ftpResponse.Close()

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            ' Failure is traced and returns an empty array, never an exception.
            Return InfoFichiers.ToArray()
        End Try

        If Not _AnnulerTransfert Then
            ' Récupère la liste des fichiers
            ListeFichiers = ReponseServeur.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

            ' Ajoute les informations dans la liste de FtpInfoFichier
            For i = 0 To ListeFichiers.Length - 1
                ' Entries ending with "." are skipped, which drops the "." and ".." entries.
                If Not ListeFichiers(i).EndsWith(".") Then
                    InfoFichiers.Add(New FtpInfoFichier(RepertoireDistant, ListeFichiers(i)))
                End If
            Next
        End If

        Return InfoFichiers.ToArray()
    End Function

    ''' <summary>
    ''' Cherche un index d'un fichier dans la liste
    ''' </summary>
    Private Function RechercheIndexFtpInfoFichier(ByVal InfoFichiers As List(Of FtpInfoFichier), ByVal FichierComplet As String) As Integer
        For Index As Integer = 0 To InfoFichiers.Count - 1
            ' This is an ordinal, case-sensitive match on the directory plus name, so a path must
            ' be spelled exactly like Repertoire & NomFichier: "/data/" and "a.txt" match only
            ' "/data/a.txt".
            If String.CompareOrdinal(FichierComplet, InfoFichiers(Index).FichierComplet) = 0 Then
                Return Index
            End If
        Next
        Return -1
    End Function

#End Region

End Class
End Namespace
