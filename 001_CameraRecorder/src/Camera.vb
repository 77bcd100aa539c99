Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Text
Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Drawing
Imports Syvivex

''' <summary>
''' Wraps one camera reached over HTTP and RTSP: HTTP requests carry commands and the MJPEG video,
''' while a separate RTSP session over TCP receives motion-detection metadata. Results come back on
''' thread-pool callbacks through the public events. Connexion only stores the address and
''' credentials, so a Lire... or control method must follow before any network traffic occurs.
''' </summary>
Public Class Camera
    ''' <summary>
    ''' Each BeginRead asks for up to this many bytes, and DemarrerLectureAsynchrone grows the
    ''' buffer whenever less than this much room is left past IndexBuffer.
    ''' </summary>
    Private Const TAILLE_BUFFER As Integer = 8192
    ''' <summary>
    ''' Created only once the video response is accepted. FermerConnexionHttp sets it when the video
    ''' connection ends, and FermerConnexion waits on it for up to 2000 ms before resetting state.
    ''' </summary>
    Private _SignalFermeture As AutoResetEvent
    Private _AdresseIp As String
    Private _Utilisateur As String
    Private _MotPasse As String
    Private _Timeout As Integer
    Private _ImagesSeconde As Integer
    Private _Compression As Integer
    Private _Resolution As String
    Private _Connecte As Boolean
    ''' <summary>
    ''' Set by FermerConnexion and checked before every read, so the read loop ends by closing
    ''' rather than issuing another BeginRead.
    ''' </summary>
    Private _Arreter As Boolean
    Private _Encodage As Encoding = Encoding.UTF8
    ''' <summary>
    ''' Offset in the video buffer of the first JPEG byte, which is 4 bytes past the blank line that
    ''' ends the current part header.
    ''' </summary>
    Private _IndexImage As Integer
    ''' <summary>
    ''' Length of the JPEG being assembled. Zero means the parser is still looking for the next part
    ''' header.
    ''' </summary>
    Private _TailleImage As Integer
    Private _Boundary As String
    ''' <summary>
    ''' Refreshed only about once per second from _NbImages and _NbOctets, so it reports the count
    ''' for the last full window rather than an instantaneous rate.
    ''' </summary>
    Private _ImagesParSeconde As Integer
    Private _OctetsParSeconde As Integer
    Private _StopWatch As New Stopwatch
    ''' <summary>
    ''' Wall-clock time when the video request started. Adding _StopWatch.Elapsed to it gives each
    ''' image's timestamp without calling Date.Now for every frame.
    ''' </summary>
    Private _DateHeureConnexion As Date
    Private _SauvTempsEcoule As TimeSpan
    Private _NbImages As Integer
    Private _NbOctets As Integer
    ''' <summary>
    ''' Images waiting to be raised together in one ImagesRecues event. It is emptied after each
    ''' raise.
    ''' </summary>
    Private _ImagesRecues As New List(Of ImageRecue)
    Private Const FLUX_RTSP As String = "/axis-media/media.amp?video=0&audio=0&event=on&eventtopic=axis:CameraApplicationPlatform/VMD/xinternal_data/."
    ''' <summary>
    ''' Marks the end of one metadata document inside _BufferRtp. The trailing line feed is part of
    ''' the match.
    ''' </summary>
    Private Const BALISE_FIN As String = "</tt:MetadataStream>" & vbLf
    ''' <summary>
    ''' Its ConnexionChange and DonneesRecues events are handled by _Rtsp_ConnexionChange and
    ''' _Rtsp_DonneesRecues below.
    ''' </summary>
    Private WithEvents _Rtsp As New Syvivex.Connexion.TcpClient
    Private _ConnexionRtsp As ConnexionRtsp
    ''' <summary>
    ''' True only after the server answers PLAY with 200. While true, the video read loop sends
    ''' periodic GET_PARAMETER keep-alives.
    ''' </summary>
    Private _RtspConnecte As Boolean = False
    ''' <summary>
    ''' Stopwatch time of the PLAY reply or the last keep-alive, used to decide when the next
    ''' GET_PARAMETER is due.
    ''' </summary>
    Private _RtspTempsEcouleTimeout As TimeSpan
    ''' <summary>
    ''' Text of metadata packets carried over between calls of _Rtsp_DonneesRecues until a complete
    ''' document with its end tag is present. It is trimmed past the last consumed end tag.
    ''' </summary>
    Private _BufferRtp As String = ""
    Private _Log As New Fonctions.Fichier
    Public Event ConnexionChange(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event DonneesRecues(ByVal Sender As Object, ByVal e As EventArgsDonneesRecues)
    Public Event ImagesRecues(ByVal Sender As Object, ByVal e As EventArgsCameraImage)
    Public Event DetectionMouvementConnexionChange(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event DetectionMouvement(ByVal Sender As Object, ByVal e As EventArgsDetectionMouvement)
    ''' <summary>
    ''' Selects the URL built in RequeteGet or RequetePost. It also tells the callbacks whether a
    ''' response is the continuous video stream, which is parsed into images, or a finite body,
    ''' which is returned whole through DonneesRecues.
    ''' </summary>
    Public Enum EnumCommande
        LireVideoMjpg
        LireResolutions
        LireAdresseMac
        LirePtzSupport
        LireOpticsSetup
        Panoramique
        Inclinaison
        Zoom
        Luminosite
        MiseAuPoint
        Optique
        MiseAuPointAutomatique
        OptiqueAutomatique
        MiseAuPointAutomatiqueOpticsSetup
        MiseAuPointOpticsSetup
        ZoomOpticsSetup
        DetectionMouvement
        DetectionMouvementConfirmationVisuelle
    End Enum

    Public ReadOnly Property ImagesParSeconde() As Integer
        Get
            Return _ImagesParSeconde
        End Get
    End Property

    Public ReadOnly Property OctetsParSeconde() As Integer
        Get
            Return _OctetsParSeconde
        End Get
    End Property

    Public ReadOnly Property Connecte() As Boolean
        Get
            Return _Connecte
        End Get
    End Property

    Public Property Encodage() As Encoding
        Get
            Return _Encodage
        End Get
        Set(ByVal Value As Encoding)
            _Encodage = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports the RTSP TCP client's own connection state, independent of whether the RTSP
    ''' handshake has reached PLAY.
    ''' </summary>
    Public ReadOnly Property DetectionMouvementConnecte() As Syvivex.Connexion.TcpClient.EnumConnexion
        Get
            If _Rtsp IsNot Nothing Then
                Return _Rtsp.Connexion
            Else
                Return Syvivex.Connexion.TcpClient.EnumConnexion.Deconnecte
            End If
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds allowed for each asynchronous HTTP phase (request stream or response headers)
    ''' before ReponseTimeout aborts the request.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return _Timeout
        End Get
        Set(ByVal Value As Integer)
            _Timeout = Value
        End Set
    End Property

    ''' <summary>
    ''' The default of 15000 ms applies until the Timeout property is changed.
    ''' </summary>
    Public Sub New()
        _Timeout = 15000
        Initialisation()
    End Sub

    ''' <summary>
    ''' Stores the credentials and opens the log file only. Nothing is sent until a request method
    ''' is called.
    ''' </summary>
    Public Sub New(ByVal AdresseIp As String, ByVal Utilisateur As String, ByVal MotPasse As String)
        Me.New()
        Connexion(AdresseIp, Utilisateur, MotPasse)
    End Sub

    ''' <summary>
    ''' Assigning Nothing to value-type fields resets them to their defaults (0, False, the minimum
    ''' Date), so this restores the state a fresh video stream expects. Called by the constructor
    ''' and after every FermerConnexion.
    ''' </summary>
    Private Sub Initialisation()
        _SignalFermeture = Nothing
        _StopWatch.Reset()
        _DateHeureConnexion = Nothing
        _SauvTempsEcoule = Nothing
        _NbImages = Nothing
        _NbOctets = Nothing
        _IndexImage = Nothing
        _TailleImage = Nothing
        _Boundary = ""
        _ImagesRecues.Clear()
        _Arreter = Nothing
        _Connecte = Nothing
    End Sub

    Public Sub FermerConnexion()
        ' Must be set before anything else so that a read callback already in flight closes the
        ' connection instead of starting another read.
        _Arreter = True
        Try
            _RtspConnecte = False
            _Rtsp.FermerConnexion()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
        ' Without a video connection the signal was never created, so there is nothing to wait
        ' for. If the stream does not close within 2000 ms, shutdown proceeds anyway.
        If _SignalFermeture IsNot Nothing Then
            _SignalFermeture.WaitOne(2000)
            _SignalFermeture.Close()
        End If
        ' Reset comes after the wait so the closing callback still sees the old fields, such as
        ' _Arreter, while it runs.
        Initialisation()
        FermerFichierLog()
    End Sub

    Public Sub Connexion(ByVal AdresseIp As String, ByVal Utilisateur As String, ByVal MotPasse As String)
        _AdresseIp = AdresseIp
        _Utilisateur = Utilisateur
        _MotPasse = MotPasse
        OuvrirFichierLog()
    End Sub

    ''' <summary>
    ''' Example: 10 images per second, compression 30 and "480x272" give
    ''' "fps=10&amp;compression=30&amp;resolution=480x272". _ImagesSeconde is kept because values
    ''' above 10 switch BeginReadCallBack to batching images.
    ''' </summary>
    Public Sub LireVideoMjpg(ByVal ImagesSeconde As Integer, ByVal Compression As Integer, Optional ByVal Resolution As String = "")
        _ImagesSeconde = ImagesSeconde
        _Compression = Compression
        _Resolution = Resolution
        Dim Arguments As String = "fps=" & ImagesSeconde & "&compression=" & Compression
        If Resolution <> "" Then
            Arguments &= "&resolution=" & Resolution
        End If
        RequeteGet(EnumCommande.LireVideoMjpg, Arguments)
    End Sub


    ''' <summary>
    ''' The parameter listing is returned as raw bytes in DonneesRecues once the response body has
    ''' been read to its end.
    ''' </summary>
    Public Sub LireResolutions()
        RequeteGet(EnumCommande.LireResolutions, "group=Properties.Image.Resolution")
    End Sub

    Public Sub LireAdresseMac()
        RequeteGet(EnumCommande.LireAdresseMac, "group=Network.eth0.MACAddress")
    End Sub

    Public Sub LirePtzSupport()
        RequeteGet(EnumCommande.LirePtzSupport, "group=root.PTZ.Support.S1")
    End Sub

    Public Sub LireOpticSetup()
        RequeteGet(EnumCommande.LireOpticsSetup, "group=root.Properties.ImageSource.OpticsSetup")
    End Sub

    Public Sub MiseAuPointAutomatique(ByVal Activer As Boolean)
        Dim Arguments As String
        If Activer Then
            Arguments = "autofocus=On"
        Else
            Arguments = "autofocus=Off"
        End If
        RequeteGet(EnumCommande.MiseAuPointAutomatique, Arguments)
    End Sub

    Public Sub OptiqueAutomatique(ByVal Activer As Boolean)
        Dim Arguments As String
        If Activer Then
            Arguments = "autoiris=On"
        Else
            Arguments = "autoiris=Off"
        End If
        RequeteGet(EnumCommande.OptiqueAutomatique, Arguments)
    End Sub

    ''' <summary>
    ''' Relative move: the value is sent unchanged and its sign gives the direction.
    ''' </summary>
    Public Sub Panoramique(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.Panoramique, "rpan=" & Valeur.ToString())
    End Sub

    Public Sub Inclinaison(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.Inclinaison, "rtilt=" & Valeur.ToString())
    End Sub

    Public Sub Zoom(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.Zoom, "rzoom=" & Valeur.ToString())
    End Sub

    Public Sub MiseAuPoint(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.MiseAuPoint, "rfocus=" & Valeur.ToString())
    End Sub

    Public Sub Optique(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.Optique, "riris=" & Valeur.ToString())
    End Sub

    Public Sub Luminosite(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.Luminosite, "rbrightness=" & Valeur.ToString())
    End Sub

    Public Sub MiseAuPointAutomatiqueOpticsSetup()
        RequeteGet(EnumCommande.MiseAuPointAutomatiqueOpticsSetup, "autofocus=perform")
    End Sub

    ''' <summary>
    ''' Integer / yields a Double, so 150 becomes "1.5" and 5 becomes "0.05". InvariantCulture keeps
    ''' a dot as the decimal separator whatever the machine's locale.
    ''' </summary>
    Public Sub ZoomOpticsSetup(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.ZoomOpticsSetup, "rzoom=" & (Valeur / 100).ToString(CultureInfo.InvariantCulture))
    End Sub

    Public Sub MiseAuPointOpticsSetup(ByVal Valeur As Integer)
        RequeteGet(EnumCommande.MiseAuPointOpticsSetup, "rfocus=" & (Valeur / 100).ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Sent as a JSON body by HTTP POST. It is called automatically with True once the RTSP session
    ''' reaches PLAY, so motion overlays are turned on as soon as metadata flows.
    ''' </summary>
    Public Sub DetectionMouvementConfirmationVisuelle(ByVal Activer As Boolean)
        Dim Arguments As String
        If Activer Then
            Arguments = "{""apiVersion"":""1.3"",""context"":"""",""method"":""startVisualConfirmation"",""params"":{""profile"":1,""transform"":[1,0,0,0,1,0,0,0,1]}}"
        Else
            Arguments = "{""apiVersion"":""1.3"",""context"":"""",""method"":""stopVisualConfirmation""}"
        End If
        ' The bytes come from _Encodage, which is UTF-8 unless the Encodage property was changed,
        ' while the content type always declares UTF-8.
        RequetePost(EnumCommande.DetectionMouvementConfirmationVisuelle, _Encodage.GetBytes(Arguments))
    End Sub

    ''' <summary>
    ''' Builds the URL for the command, then starts an asynchronous GET. The response, or its
    ''' failure, is always finished in BeginGetResponseCallBack, which reads the body and ends in
    ''' FermerConnexionHttp.
    ''' </summary>
    Private Sub RequeteGet(ByVal Commande As EnumCommande, Optional ByVal Arguments As String = "")
        Try
            Dim ConnexionHttp As New ConnexionHttp(Commande)
            Select Case Commande
                Case EnumCommande.LireVideoMjpg
                    'http://<adresse>/axis-cgi/mjpg/video.cgi?resolution=480x272&compression=30&fps=10
                    ConnexionHttp.RequeteHttp = System.Net.HttpWebRequest.Create("http://" & _AdresseIp & "/axis-cgi/mjpg/video.cgi?" & Arguments)
                    ' Video only: the stopwatch and counters restart here so image timestamps and
                    ' per-second rates count from this request.
                    _StopWatch.Start()
                    _DateHeureConnexion = Date.Now
                    _SauvTempsEcoule = _StopWatch.Elapsed
                    _NbImages = 0
                    _NbOctets = 0
                Case EnumCommande.LireResolutions, EnumCommande.LireAdresseMac, EnumCommande.LirePtzSupport, EnumCommande.LireOpticsSetup
                    'http://<adresse>/axis-cgi/param.cgi?action=list&usergroup=admin&group=Network.eth0.MACAddress
                    ConnexionHttp.RequeteHttp = System.Net.HttpWebRequest.Create("http://" & _AdresseIp & "/axis-cgi/param.cgi?action=list&usergroup=admin&" & Arguments)
                Case EnumCommande.Panoramique, EnumCommande.Inclinaison, EnumCommande.Zoom, EnumCommande.Luminosite, EnumCommande.MiseAuPoint, EnumCommande.Optique, EnumCommande.MiseAuPointAutomatique, EnumCommande.OptiqueAutomatique
                    'http://<adresse>/axis-cgi/com/ptz.cgi?rpan=10
                    ConnexionHttp.RequeteHttp = System.Net.HttpWebRequest.Create("http://" & _AdresseIp & "/axis-cgi/com/ptz.cgi?" & Arguments)
                Case EnumCommande.MiseAuPointAutomatiqueOpticsSetup, EnumCommande.MiseAuPointOpticsSetup, EnumCommande.ZoomOpticsSetup
                    'http://<adresse>/axis-cgi/opticssetup.cgi?autofocus=perform
                    ConnexionHttp.RequeteHttp = System.Net.HttpWebRequest.Create("http://" & _AdresseIp & "/axis-cgi/opticssetup.cgi?" & Arguments)
            End Select
            ConnexionHttp.RequeteHttp.PreAuthenticate = True
            ConnexionHttp.RequeteHttp.Credentials = New System.Net.NetworkCredential(_Utilisateur, _MotPasse)
            ' The registered wait watches the response handle once (executeOnlyOnce True). If
            ' _Timeout ms pass first, ReponseTimeout aborts the request and EndGetResponse then
            ' throws a WebException in the callback. The timeout covers only getting the response
            ' headers, not the later reading of the video stream.
            ThreadPool.RegisterWaitForSingleObject(ConnexionHttp.RequeteHttp.BeginGetResponse(AddressOf BeginGetResponseCallBack, ConnexionHttp).AsyncWaitHandle, AddressOf ReponseTimeout, ConnexionHttp, _Timeout, True)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' POST runs in two asynchronous phases: obtaining the request stream to write the body, then
    ''' the response. Each phase gets its own timeout registration.
    ''' </summary>
    Private Sub RequetePost(ByVal Commande As EnumCommande, ByVal Octets As Byte())
        Try
            Dim ConnexionHttp As New ConnexionHttp(Commande)
            If Commande = EnumCommande.DetectionMouvementConfirmationVisuelle Then
                ConnexionHttp.RequeteHttp = System.Net.HttpWebRequest.Create("http://" & _AdresseIp & "/local/vmd/control.cgi")
            End If
            ConnexionHttp.RequeteHttp.Method = "POST"
            ConnexionHttp.RequeteHttp.ContentType = "text/plain;charset=UTF-8"
            ConnexionHttp.RequeteHttp.ContentLength = Octets.Length
            ' The body is staged in the connection's 32768-byte buffer.
            ' BeginGetRequestStreamCallBack writes ContentLength bytes back out of it.
            Array.Copy(Octets, ConnexionHttp.Buffer, Octets.Length)
            ConnexionHttp.RequeteHttp.PreAuthenticate = True
            ConnexionHttp.RequeteHttp.Credentials = New System.Net.NetworkCredential(_Utilisateur, _MotPasse)
            ThreadPool.RegisterWaitForSingleObject(ConnexionHttp.RequeteHttp.BeginGetRequestStream(AddressOf BeginGetRequestStreamCallBack, ConnexionHttp).AsyncWaitHandle, AddressOf ReponseTimeout, ConnexionHttp, _Timeout, True)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Also runs when the handle is signalled in time (Timeout False), and then does nothing.
    ''' </summary>
    Private Sub ReponseTimeout(ByVal State As Object, ByVal Timeout As Boolean)
        If Timeout Then
            Dim ConnexionHttp As ConnexionHttp = DirectCast(State, ConnexionHttp)
            If ConnexionHttp.RequeteHttp IsNot Nothing Then
                ConnexionHttp.RequeteHttp.Abort()
            End If
        End If
    End Sub

    Private Sub BeginGetRequestStreamCallBack(ByVal ar As IAsyncResult)
        Dim ConnexionHttp As ConnexionHttp = DirectCast(ar.AsyncState, ConnexionHttp)
        Dim Fermer As Boolean = False
        Try
            ConnexionHttp.StreamEnvoi = ConnexionHttp.RequeteHttp.EndGetRequestStream(ar)
            ' Writes exactly ContentLength bytes from the staged buffer, so the body copied in
            ' RequetePost must still be at its start.
            ConnexionHttp.StreamEnvoi.Write(ConnexionHttp.Buffer, 0, CInt(ConnexionHttp.RequeteHttp.ContentLength))
            ConnexionHttp.StreamEnvoi.Close()
            ConnexionHttp.StreamEnvoi = Nothing
            ' Uses the Timeout property, the same value as _Timeout, for the response phase.
            ThreadPool.RegisterWaitForSingleObject(ConnexionHttp.RequeteHttp.BeginGetResponse(AddressOf BeginGetResponseCallBack, ConnexionHttp).AsyncWaitHandle, AddressOf ReponseTimeout, ConnexionHttp, Timeout, True)
        Catch ex As WebException
            ' A WebException can carry the server's response. Keeping it lets DonneesRecues report
            ' the real status code instead of RequestTimeout.
            ConnexionHttp.ReponseHttp = ex.Response
            Fermer = True
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Fermer = True
        Finally
            If Fermer Then
                FermerConnexionHttp(ConnexionHttp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Accepts the response and starts reading the body. For the video command it also marks the
    ''' camera connected and opens the RTSP metadata session.
    ''' </summary>
    Private Sub BeginGetResponseCallBack(ByVal ar As IAsyncResult)
        Dim ConnexionHttp As ConnexionHttp = DirectCast(ar.AsyncState, ConnexionHttp)
        Dim Fermer As Boolean = False
        Try
            ConnexionHttp.ReponseHttp = DirectCast(ConnexionHttp.RequeteHttp.EndGetResponse(ar), HttpWebResponse)
            If ConnexionHttp.ReponseHttp.StatusCode = Net.HttpStatusCode.OK Then
                If ConnexionHttp.Commande = EnumCommande.LireVideoMjpg Then
                    ' Example: a content type ending in "boundary=myboundary" gives
                    ' "--myboundary". The +9 skips the text "boundary=".
                    _Boundary = "--" & ConnexionHttp.ReponseHttp.ContentType.Substring(ConnexionHttp.ReponseHttp.ContentType.IndexOf("boundary=") + 9)
                End If
                ConnexionHttp.StreamReponse = ConnexionHttp.ReponseHttp.GetResponseStream()
                If ConnexionHttp.Commande = EnumCommande.LireVideoMjpg Then
                    _SignalFermeture = New AutoResetEvent(False)
                    _Connecte = True
                    Try
                        _RtspConnecte = False
                        ' RTSP connects on port 554. A failure is only logged so the video keeps
                        ' running without motion detection, and success continues in
                        ' _Rtsp_ConnexionChange.
                        _Rtsp.OuvrirConnexion(_AdresseIp, 554)
                    Catch ex As Exception
                        TraceApp.Ecrire(ex)
                    End Try
                    RaiseEvent ConnexionChange(Me, New EventArgs)
                End If
                ' Every accepted response is read, including finite bodies, which accumulate in
                ' the buffer until the stream ends.
                DemarrerLectureAsynchrone(ConnexionHttp)
            Else
                ' Reached only for success codes other than 200, since HttpWebRequest reports
                ' error statuses by throwing WebException.
                Fermer = True
            End If
        Catch ex As WebException
            ConnexionHttp.ReponseHttp = ex.Response
            Fermer = True
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Fermer = True
        Finally
            If Fermer Then
                FermerConnexionHttp(ConnexionHttp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Example: with the initial 32768-byte buffer and IndexBuffer at 24577, 24577+8192 reaches the
    ''' length, so the buffer is grown to upper bound 65536 (65537 bytes) with existing data kept.
    ''' </summary>
    Private Sub DemarrerLectureAsynchrone(ByVal ConnexionHttp As ConnexionHttp)
        If Not _Arreter Then
            If ConnexionHttp.IndexBuffer + TAILLE_BUFFER >= ConnexionHttp.Buffer.Length Then
                ReDim Preserve ConnexionHttp.Buffer(ConnexionHttp.Buffer.Length * 2)
            End If
            ConnexionHttp.StreamReponse.BeginRead(ConnexionHttp.Buffer, ConnexionHttp.IndexBuffer, TAILLE_BUFFER, AddressOf BeginReadCallBack, ConnexionHttp)
        Else
            FermerConnexionHttp(ConnexionHttp)
        End If
    End Sub

    ''' <summary>
    ''' Single exit point for every request. DonneesRecues is raised for every non-video request and
    ''' for video closes not requested by FermerConnexion. A video close also clears Connecte,
    ''' releases the shutdown wait and raises ConnexionChange.
    ''' </summary>
    Private Sub FermerConnexionHttp(ByVal ConnexionHttp As ConnexionHttp)
        If Not _Arreter OrElse ConnexionHttp.Commande <> EnumCommande.LireVideoMjpg Then
            RaiseEvent DonneesRecues(Me, New EventArgsDonneesRecues(ConnexionHttp))
        End If
        If ConnexionHttp.Commande = EnumCommande.LireVideoMjpg Then
            _Connecte = False
            If _SignalFermeture IsNot Nothing Then
                _SignalFermeture.Set()
            End If
            RaiseEvent ConnexionChange(Me, New EventArgs)
        End If
        ' Releases streams and the response and drops the buffer, so no callback may touch this
        ' ConnexionHttp afterwards.
        ConnexionHttp.Fermer()
    End Sub

    Private Sub BeginReadCallBack(ByVal ar As IAsyncResult)
        Dim ConnexionHttp As ConnexionHttp = DirectCast(ar.AsyncState, ConnexionHttp)
        Try
            ' Zero bytes means the server ended the stream, which closes the connection in the
            ' Else branch.
            Dim NbOctetsLus As Integer = ConnexionHttp.StreamReponse.EndRead(ar)
            If NbOctetsLus > 0 Then
                ' For finite bodies nothing else happens: bytes keep accumulating and are
                ' delivered whole on close.
                ConnexionHttp.IndexBuffer += NbOctetsLus
                If ConnexionHttp.Commande = EnumCommande.LireVideoMjpg Then
                    Dim IndexBuffer As Integer
                    ' Chaque en-tête et chaque image complets déjà dans le buffer sont traités
                    ' avant la lecture suivante.
                    Do
                    ' State machine: while _TailleImage is 0 it looks for a part header, otherwise
                    ' it waits until the whole image is buffered.
                    If _TailleImage = 0 Then
                        If ConnexionHttp.IndexBuffer = 0 Then Exit Do
                        ' Searches the valid bytes for the blank line ending a part header. The
                        ' image starts right after it, even if those bytes have not arrived yet.
                        IndexBuffer = RechercheIndexBuffer(ConnexionHttp.Buffer, New Byte() {13, 10, 13, 10}, 0, ConnexionHttp.IndexBuffer - 1)
                        If IndexBuffer <> -1 Then
                            _IndexImage = IndexBuffer + 4
                            ' Walks backwards from just before the blank line to the nearest byte
                            ' 32. The text between that byte and the blank line is taken as the
                            ' image length, so the length must be the last header value.
                            IndexBuffer = RechercheIndexBuffer(ConnexionHttp.Buffer, New Byte() {32}, IndexBuffer - 1, 0)
                            If IndexBuffer <> -1 Then
                                IndexBuffer += 1
                                ' Example: a header ending in "Content-Length: 12345" followed by
                                ' the blank line parses to 12345. If parsing fails the result is 0
                                ' and the loop waits for more data.
                                Integer.TryParse(_Encodage.GetString(ConnexionHttp.Buffer, IndexBuffer, _IndexImage - 4 - IndexBuffer), _TailleImage)
                            End If
                        End If
                        If _TailleImage = 0 Then Exit Do
                    Else
                        ' The image is complete once at least _TailleImage bytes lie after
                        ' _IndexImage. Any extra bytes belong to the next part.
                        If ConnexionHttp.IndexBuffer - _IndexImage >= _TailleImage Then
                            Dim ImageRecue As New ImageRecue(_TailleImage, _DateHeureConnexion.Add(_StopWatch.Elapsed))
                            Array.Copy(ConnexionHttp.Buffer, _IndexImage, ImageRecue.Octets, 0, _TailleImage)
                            _ImagesRecues.Add(ImageRecue)
                            IndexBuffer = _IndexImage + _TailleImage
                            ' Compaction: with 20000 valid bytes, image start 60 and length 15000,
                            ' 15060 bytes are consumed and the remaining 4940 are moved to offset
                            ' 0, so the next header search starts at 0.
                            ConnexionHttp.IndexBuffer -= IndexBuffer
                            If ConnexionHttp.IndexBuffer Then
                                Array.Copy(ConnexionHttp.Buffer, IndexBuffer, ConnexionHttp.Buffer, 0, ConnexionHttp.IndexBuffer)
                            End If
                            _NbImages += 1
                            _NbOctets += _TailleImage
                            Dim TempsEcoule As TimeSpan = _StopWatch.Elapsed
                            Dim TempsEcouleDepuisDernierCalcul As TimeSpan = TempsEcoule.Subtract(_SauvTempsEcoule)
                            ' A window closes after more than 999 ms. Example: 12 images within
                            ' 1003 ms set ImagesParSeconde to 12 and restart the counts.
                            If TempsEcouleDepuisDernierCalcul.TotalMilliseconds > 999 Then
                                _ImagesParSeconde = _NbImages
                                _OctetsParSeconde = _NbOctets
                                _SauvTempsEcoule = TempsEcoule
                                _NbImages = 0
                                _NbOctets = 0
                            End If
                            ' Back to header search for the next part.
                            _TailleImage = 0
                            ' Above 10 images per second, images are held until first and last in
                            ' the batch span more than 99 ms. At 40 ms spacing, images at 0, 40,
                            ' 80 and 120 ms are raised together as 4.
                            If _ImagesSeconde > 10 Then
                                TempsEcouleDepuisDernierCalcul = _ImagesRecues(_ImagesRecues.Count - 1).DateHeure.Subtract(_ImagesRecues(0).DateHeure)
                                If Not TempsEcouleDepuisDernierCalcul.TotalMilliseconds > 99 Then
                                    GoTo Suite
                                End If
                            End If
                            ' The array is a copy, so clearing the list afterwards does not affect
                            ' handlers.
                            RaiseEvent ImagesRecues(Me, New EventArgsCameraImage(_ImagesRecues.ToArray()))
                            _ImagesRecues.Clear()
Suite:
                            ' Keep-alives are driven by video frames, so none are sent while no
                            ' images arrive.
                            If _RtspConnecte Then
                                Dim TempsEcouleDepuisDernierGetParameter As TimeSpan = TempsEcoule.Subtract(_RtspTempsEcouleTimeout)
                                ' Compares the Seconds component (0 to 59) of the time since the
                                ' last keep-alive with the session's Timeout, 45 by default.
                                If TempsEcouleDepuisDernierGetParameter.Seconds > _ConnexionRtsp.Timeout Then
                                    _RtspTempsEcouleTimeout = TempsEcoule
                                    EnvoyerCommandeRtsp(ConnexionRtsp.EnumCommande.GetParameter)
                                End If
                            End If
                        Else
                            Exit Do
                        End If
                    End If
                    Loop
                End If
                DemarrerLectureAsynchrone(ConnexionHttp)
            Else
                FermerConnexionHttp(ConnexionHttp)
            End If
        Catch ex As Exception
            ' Any parse or stream error ends the connection through the common close path.
            TraceApp.Ecrire(ex)
            FermerConnexionHttp(ConnexionHttp)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the first matching byte, or -1. The search runs forward when start &lt;
    ''' end and backward otherwise. For a one-byte pattern, as used backwards here, that is the
    ''' matched position itself.
    ''' </summary>
    Private Function RechercheIndexBuffer(ByVal Buffer As Byte(), ByVal Recherche As Byte(), ByVal IndexDebutBuffer As Integer, ByVal IndexFinBuffer As Integer) As Integer
        Dim IndexRecherche As Integer = 0
        Dim IncremeIndexBuffer As Integer
        ' When start equals end the step is -1 and exactly one byte is examined.
        If IndexDebutBuffer < IndexFinBuffer Then
            IncremeIndexBuffer = 1
        Else
            IncremeIndexBuffer = -1
        End If
        Dim IndexBuffer As Integer
        For IndexBuffer = IndexDebutBuffer To IndexFinBuffer Step IncremeIndexBuffer
            If Buffer(IndexBuffer) = Recherche(IndexRecherche) Then
                IndexRecherche += 1
                If IndexRecherche = Recherche.Length Then
                    Return IndexBuffer - Recherche.Length + 1
                End If
            Else
                IndexRecherche = 0
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Opens a file named "Log.txt" in the current user's Desktop folder. Failures are only traced
    ''' so connecting never fails because of the log.
    ''' </summary>
    Private Sub OuvrirFichierLog()
        Try
            _Log.OuvrirFichierLog(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Log.txt"), False)
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    Private Sub FermerFichierLog()
        Try
            _Log.FermerFichierLog()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub


#Region "Détection de mouvement"

    ''' <summary>
    ''' Holds one RTSP session: the presentation URL, the stream URL taken from the SDP, the CSeq
    ''' counter, the session id, the keep-alive period in seconds, the last command sent (used to
    ''' interpret the next reply) and the count of authentication attempts.
    ''' </summary>
    Private Class ConnexionRtsp
        Public Enum EnumCommande
            Aucune
            Options
            Describe
            Setup
            Play
            Teardown
            GetParameter
            SetParameter
        End Enum
        Public Authentification As New Fonctions.Authentification
        Public Url As String = ""
        Public UrlStream As String = ""
        Public Sequence As Integer = 0
        Public Session As String = ""
        Public Timeout As Integer = 45
        Public Commande As EnumCommande = EnumCommande.Aucune
        ''' <summary>
        ''' Incremented after each 401 handled. Requests are retried only while it is below 2, so
        ''' one retry per session.
        ''' </summary>
        Public Essai As Integer = 1
        Public Sub New()

        End Sub
        Public Sub New(ByVal Utilisateur As String, ByVal MotPasse As String, ByVal Url As String)
            Me.New()
            Me.Url = Url
            Authentification.username = Utilisateur
            Authentification.password = MotPasse
            Dim Uri As New Uri(Url)
            Authentification.uri = Uri.Scheme & "://" & Uri.Host & Uri.AbsolutePath
        End Sub
        ''' <summary>
        ''' Records the command so the reply handler knows what the next answer responds to, then
        ''' builds the request text.
        ''' </summary>
        Public Function ObtenirCommandeRtsp(ByVal Commande As EnumCommande) As String
            Dim Champs As String = ""
            Me.Commande = Commande
            Select Case Me.Commande
                Case EnumCommande.Options
                    Authentification.method = "OPTIONS"
                Case EnumCommande.Describe
                    Authentification.method = "DESCRIBE"
                    Champs = "Accept: application/sdp" & vbCrLf
                Case EnumCommande.Setup
                    Authentification.method = "SETUP"
                    Champs = "Transport: RTP/AVP/TCP;unicast" & vbCrLf & "Blocksize: 64000" & vbCrLf
                Case EnumCommande.Play
                    Authentification.method = "PLAY"
                    Champs = "Session: " & Session & vbCrLf
                Case EnumCommande.Teardown
                    Authentification.method = "TEARDOWN"
                    Champs = "Session: " & Session & vbCrLf
                Case EnumCommande.GetParameter
                    Authentification.method = "GET_PARAMETER"
                    Champs = "Session: " & Session & vbCrLf
                Case EnumCommande.SetParameter
                    Authentification.method = "SET_PARAMETER"
                    Champs = "Session: " & Session & vbCrLf & "Content-Type: text/parameters" & vbCrLf & "Content-Length: 19" & vbCrLf & "Renew-Stream: yes" & vbCrLf
            End Select
            Dim Url As String
            ' Only SETUP targets the stream control URL learned from DESCRIBE. Every other method
            ' uses the presentation URL.
            If Me.Commande <> EnumCommande.Setup Then
                Url = Me.Url
            Else
                Url = Me.UrlStream
            End If
            Dim ComandeRtsp As String = Authentification.method & " " & Url & " RTSP/1.0" & vbCrLf & "CSeq: " & Sequence & vbCrLf
            ' The realm is filled only after a 401 reply, so the first attempt of a session goes
            ' out without credentials.
            If Authentification.realm <> "" Then
                Fonctions.Cryptographie.CalculerAuthentificationHttp(Authentification)
                ComandeRtsp &= Authentification.ToString() & vbCrLf
            End If
            ' The extra headers end with an empty line. Example for OPTIONS with sequence 0:
            ' "OPTIONS <url> RTSP/1.0", "CSeq: 0", then a blank line.
            ComandeRtsp &= Champs & vbCrLf
            Return ComandeRtsp
        End Function
    End Class

    ''' <summary>
    ''' The sequence number is incremented after sending, so the first request of a session carries
    ''' CSeq 0.
    ''' </summary>
    Private Sub EnvoyerCommandeRtsp(ByVal Commande As ConnexionRtsp.EnumCommande)
        _Rtsp.EnvoyerDonnees(_ConnexionRtsp.ObtenirCommandeRtsp(Commande))
        _ConnexionRtsp.Sequence += 1
    End Sub

    Private Sub _Rtsp_ConnexionChange(ByVal sender As Object, ByVal e As EventArgs) Handles _Rtsp.ConnexionChange
        If _Rtsp.Connexion = Syvivex.Connexion.TcpClient.EnumConnexion.Connecte Then
            ' A new session object on each connection resets the sequence, session id and
            ' authentication state, then OPTIONS starts the chain OPTIONS → DESCRIBE → SETUP →
            ' PLAY driven by replies in _Rtsp_DonneesRecues.
            _ConnexionRtsp = New ConnexionRtsp(_Utilisateur, _MotPasse, "rtsp://" & _AdresseIp & FLUX_RTSP)
            EnvoyerCommandeRtsp(ConnexionRtsp.EnumCommande.Options)
        End If
        RaiseEvent DetectionMouvementConnexionChange(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Scans the TCP client's buffer for two kinds of items: text replies beginning with a fixed
    ''' four-byte signature, and binary frames beginning with byte 36. Consumed bytes are removed at
    ''' the end, and at most one follow-up command is sent per call.
    ''' </summary>
    Private Sub _Rtsp_DonneesRecues(ByVal sender As Object, ByVal e As Syvivex.Connexion.IpEventArgs) Handles _Rtsp.DonneesRecues
        Try
            Dim IndexDebutTexte As Integer = -1
            Dim IndexDebutDonnees As Integer
            Dim IndexFinDonnees As Integer
            ' End offset in the raw buffer of the last item fully processed. The buffer is trimmed
            ' to it at the end.
            Dim IndexFinBaliseFin As Integer = 0
            ' Position in _BufferRtp just past the last end tag found. Text before it is dropped
            ' at the end.
            Dim IndexDebutBaliseFin As Integer = 0
            Dim TailleDonnees As Integer
            Dim ComandeRtsp As ConnexionRtsp.EnumCommande = ConnexionRtsp.EnumCommande.Aucune
            Dim Texte As String
            Dim TypeChaine() As String = Nothing
            Dim TempsSysteme As Boolean
            Dim Valeur As String
            Dim CoordoneesX As Single, CoordonneesY As Single, CoordoneeXPlusLargeur As Single, CoordoneeYPlusHauteur As Single
            Dim ValeurPolygone() As String
            Dim DateHeure As Date
            Dim Rectangles As List(Of RectangleF) = Nothing
            Dim HttpStatusCode As Net.HttpStatusCode
            Dim Buffer As Byte() = _Rtsp.ObtenirBuffer
            Dim IndexBuffer As Integer
            For IndexBuffer = 0 To Buffer.Length - 1
                If IndexBuffer + 3 < Buffer.Length Then
                    If IndexDebutTexte = -1 Then
                        If Buffer(IndexBuffer) = 82 AndAlso Buffer(IndexBuffer + 1) = 84 AndAlso Buffer(IndexBuffer + 2) = 83 AndAlso Buffer(IndexBuffer + 3) = 80 Then
                            IndexDebutTexte = IndexBuffer
                        ElseIf Buffer(IndexBuffer) = 36 Then
                            ' The byte after the marker is the channel and the next two form a
                            ' big-endian length. Example: 36, 0, 1, 44 gives 1*256+44 = 300, so
                            ' the frame ends 304 bytes after the marker.
                            IndexFinDonnees = IndexBuffer + 4 + Buffer(IndexBuffer + 2) * 256 + Buffer(IndexBuffer + 3)
                            If Buffer(IndexBuffer + 1) = 0 Then
                                TempsSysteme = True
                            Else
                                TempsSysteme = False
                            End If
                            ' An incomplete frame stops the scan (Else branch) and stays in the
                            ' client's buffer for the next call.
                            If IndexFinDonnees <= Buffer.Length Then
                                IndexFinBaliseFin = IndexFinDonnees
                                If TempsSysteme Then
                                    ' Skips the 4-byte frame header and the 12-byte fixed RTP
                                    ' header. Only channel 0 payloads are appended as text, and
                                    ' other channels are just skipped.
                                    IndexDebutTexte = IndexBuffer + 4 + 12
                                    _BufferRtp &= _Rtsp.Encodage.GetString(Buffer, IndexDebutTexte, IndexFinDonnees - IndexDebutTexte)
                                    IndexDebutTexte = _BufferRtp.IndexOf("xinternal_data", IndexDebutBaliseFin)
                                    IndexFinDonnees = _BufferRtp.IndexOf(BALISE_FIN, IndexDebutBaliseFin)
                                    If IndexFinDonnees <> -1 Then
                                        IndexDebutBaliseFin = IndexFinDonnees + BALISE_FIN.Length
                                    End If
                                    ' Processes each metadata document whose "xinternal_data"
                                    ' start lies before the next end tag. A partial document stays
                                    ' in _BufferRtp until its end tag arrives.
                                    While IndexDebutTexte <> -1 AndAlso IndexFinDonnees <> -1 AndAlso IndexDebutTexte < IndexFinDonnees
                                        ' Documents whose UtcTime attribute does not parse as a
                                        ' date are skipped without raising an event.
                                        If Date.TryParse(ObtenirValeurChamp(_BufferRtp, IndexDebutTexte, "UtcTime=", """", """"), DateHeure) Then
                                            If TypeChaine Is Nothing Then
                                                TypeChaine = New String() {" ", ","}
                                            End If
                                            If Rectangles Is Nothing Then
                                                Rectangles = New List(Of RectangleF)
                                            Else
                                                Rectangles.Clear()
                                            End If
                                            'Exemple recherche contenu FF0000 (rouge) <VMDelem occID="0" type="polygon" fill:#FF0000;&quot;points=" & Chr(13) & "12.45, 5.65, 12.8375, 8.375, 14.2833, 8.40833, 14.4625, 5.91667" & Chr(13) & Chr(34) & "/>" & Chr(13) & "
                                            IndexDebutTexte = _BufferRtp.IndexOf("polygon", IndexDebutTexte)
                                            While IndexDebutTexte <> -1 AndAlso IndexDebutTexte < IndexFinDonnees
                                                IndexDebutTexte = IndexDebutTexte + 7
                                                Valeur = ObtenirValeurChamp(_BufferRtp, IndexDebutTexte, "fill:", "#", ";")
                                                If Valeur = "FF0000" Then
                                                    Valeur = ObtenirValeurChamp(_BufferRtp, IndexDebutTexte, "points=", "&quot;", "&quot;")
                                                    If Valeur <> "" Then
                                                        ValeurPolygone = Valeur.Split(TypeChaine, StringSplitOptions.RemoveEmptyEntries)
                                                        ' Eight values are four corners. Values 0-1 (first
                                                        ' corner) and 4-5 (third corner) are used as
                                                        ' opposite corners, so "12.45, 5.65, 12.8375, 8.375,
                                                        ' 14.2833, 8.40833, 14.4625, 5.91667" gives left
                                                        ' 12.45, top 5.65, right 14.2833, bottom 8.40833.
                                                        If ValeurPolygone.Length = 8 Then
                                                            Single.TryParse(ValeurPolygone(0), NumberStyles.Float, CultureInfo.InvariantCulture, CoordoneesX)
                                                            Single.TryParse(ValeurPolygone(1), NumberStyles.Float, CultureInfo.InvariantCulture, CoordonneesY)
                                                            Single.TryParse(ValeurPolygone(4), NumberStyles.Float, CultureInfo.InvariantCulture, CoordoneeXPlusLargeur)
                                                            Single.TryParse(ValeurPolygone(5), NumberStyles.Float, CultureInfo.InvariantCulture, CoordoneeYPlusHauteur)
                                                            Rectangles.Add(RectangleF.FromLTRB(CoordoneesX, CoordonneesY, CoordoneeXPlusLargeur, CoordoneeYPlusHauteur))
                                                        End If
                                                    End If
                                                End If
                                                IndexDebutTexte = _BufferRtp.IndexOf("polygon", IndexDebutTexte)
                                            End While
                                            ' An event is raised only when at least one red
                                            ' polygon produced a rectangle.
                                            If Rectangles.Count Then
                                                RaiseEvent DetectionMouvement(Me, New EventArgsDetectionMouvement(DateHeure, Rectangles.ToArray))
                                            End If
                                        End If
                                        IndexDebutTexte = _BufferRtp.IndexOf("xinternal_data", IndexDebutBaliseFin)
                                        IndexFinDonnees = _BufferRtp.IndexOf(BALISE_FIN, IndexDebutBaliseFin)
                                        If IndexFinDonnees <> -1 Then
                                            IndexDebutBaliseFin = IndexFinDonnees + BALISE_FIN.Length
                                        End If
                                    End While
                                End If
                                ' Jumps past the frame. The loop's own increment lands on the
                                ' first byte after it.
                                IndexBuffer = IndexFinBaliseFin - 1
                                IndexDebutTexte = -1
                            Else
                                IndexBuffer = Buffer.Length - 1
                            End If
                        End If
                    Else
                        ' The blank line ends the reply headers. The status code is read from
                        ' characters 9 to 11, the "200" of "RTSP/1.0 200 OK".
                        If Buffer(IndexBuffer) = 13 AndAlso Buffer(IndexBuffer + 1) = 10 AndAlso Buffer(IndexBuffer + 2) = 13 AndAlso Buffer(IndexBuffer + 3) = 10 Then
                            IndexFinDonnees = IndexBuffer + 4
                            Texte = _Rtsp.Encodage.GetString(Buffer, IndexDebutTexte, IndexFinDonnees - IndexDebutTexte)
                            If Texte.Length > 14 Then
                                [Enum].TryParse(Texte.Substring(9, 3), HttpStatusCode)
                            Else
                                HttpStatusCode = Net.HttpStatusCode.Unused
                            End If
                            ' With Content-Length, the body must be fully buffered. Otherwise the
                            ' scan stops and the reply is reparsed on the next call.
                            If Integer.TryParse(ObtenirValeurChamp(Texte, 0, "Content-Length:", " ", vbCrLf), TailleDonnees) Then
                                If IndexFinDonnees + TailleDonnees <= Buffer.Length Then
                                    IndexFinDonnees += TailleDonnees
                                    Texte = _Rtsp.Encodage.GetString(Buffer, IndexDebutTexte, IndexFinDonnees - IndexDebutTexte)
                                Else
                                    IndexFinDonnees = -1
                                    IndexBuffer = Buffer.Length - 1
                                End If
                            End If
                            If IndexFinDonnees <> -1 Then
                                IndexFinBaliseFin = IndexFinDonnees
                                IndexBuffer = IndexFinBaliseFin - 1
                                If HttpStatusCode = Net.HttpStatusCode.OK Then
                                    ' The reply is matched to the last command sent, which
                                    ' advances the handshake one step. An OK to GET_PARAMETER
                                    ' matches no case and sends nothing.
                                    Select Case _ConnexionRtsp.Commande
                                        Case ConnexionRtsp.EnumCommande.Options
                                            ComandeRtsp = ConnexionRtsp.EnumCommande.Describe
                                        Case ConnexionRtsp.EnumCommande.Describe
                                            ComandeRtsp = ConnexionRtsp.EnumCommande.Setup
                                            ' The last a=control line of the SDP is taken as the
                                            ' stream URL for SETUP.
                                            IndexDebutTexte = Texte.LastIndexOf("a=control:")
                                            If IndexDebutTexte <> -1 Then
                                                IndexDebutTexte += 10
                                                IndexFinDonnees = Texte.IndexOf(vbCrLf, IndexDebutTexte)
                                                If IndexFinDonnees <> -1 Then
                                                    _ConnexionRtsp.UrlStream = Texte.Substring(IndexDebutTexte, IndexFinDonnees - IndexDebutTexte)
                                                End If
                                            End If
                                        Case ConnexionRtsp.EnumCommande.Setup
                                            ComandeRtsp = ConnexionRtsp.EnumCommande.Play
                                            IndexDebutTexte = Texte.IndexOf("Session: ")
                                            If IndexDebutTexte <> -1 Then
                                                IndexDebutTexte += 9
                                                ' The session id ends at the first semicolon, so
                                                ' "Session: 12345678;timeout=60" gives "12345678".
                                                IndexFinDonnees = Texte.IndexOf(";", IndexDebutTexte)
                                                If IndexFinDonnees <> -1 Then
                                                    _ConnexionRtsp.Session = Texte.Substring(IndexDebutTexte, IndexFinDonnees - IndexDebutTexte)
                                                End If
                                            End If
                                        Case ConnexionRtsp.EnumCommande.Play
                                            _RtspTempsEcouleTimeout = _StopWatch.Elapsed
                                            _RtspConnecte = True
                                            ' PLAY succeeded: keep-alive timing starts now and the
                                            ' camera is asked by HTTP to start visual
                                            ' confirmation.
                                            DetectionMouvementConfirmationVisuelle(True)
                                    End Select
                                ElseIf HttpStatusCode = Net.HttpStatusCode.Unauthorized Then
                                    If _ConnexionRtsp.Essai < 2 Then
                                        IndexDebutTexte = Texte.IndexOf("WWW-Authenticate: Digest")
                                        If IndexDebutTexte <> -1 Then
                                            _ConnexionRtsp.Authentification.ModeAuthentification = Fonctions.Authentification.EnumModeAuthentification.Digest
                                            ' "real" also matches "realm". Each value is read
                                            ' between the next pair of double quotes after the
                                            ' header start.
                                            _ConnexionRtsp.Authentification.realm = ObtenirValeurChamp(Texte, IndexDebutTexte, "real", """", """")
                                            _ConnexionRtsp.Authentification.nonce = ObtenirValeurChamp(Texte, IndexDebutTexte, "nonce", """", """")
                                            _ConnexionRtsp.Authentification.algorithm = ObtenirValeurChamp(Texte, IndexDebutTexte, "algorithm", """", """")
                                            _ConnexionRtsp.Authentification.qop = ObtenirValeurChamp(Texte, IndexDebutTexte, "qop", """", """")
                                        Else
                                            IndexDebutTexte = Texte.IndexOf("WWW-Authenticate: Basic")
                                            If IndexDebutTexte <> -1 Then
                                                _ConnexionRtsp.Authentification.ModeAuthentification = Fonctions.Authentification.EnumModeAuthentification.Basic
                                                _ConnexionRtsp.Authentification.realm = ObtenirValeurChamp(Texte, IndexDebutTexte, "real", """", """")
                                            End If
                                        End If
                                        _ConnexionRtsp.Essai += 1
                                        ' Resends the same command, which now carries the
                                        ' authentication header because the realm is set.
                                        ComandeRtsp = _ConnexionRtsp.Commande
                                    End If
                                End If
                            End If
                            IndexDebutTexte = -1
                        End If
                    End If
                End If
            Next
            ' Nonzero means at least one item was consumed, so those bytes are removed from the
            ' client's buffer.
            If IndexFinBaliseFin Then
                _Rtsp.SupprimerBuffer(IndexFinBaliseFin)
            End If
            If IndexDebutBaliseFin Then
                If IndexDebutBaliseFin < _BufferRtp.Length Then
                    _BufferRtp = _BufferRtp.Substring(IndexDebutBaliseFin)
                Else
                    _BufferRtp = ""
                End If
            End If
            ' Only the last command decided during this scan is sent, after the buffers are
            ' trimmed.
            If ComandeRtsp <> ConnexionRtsp.EnumCommande.Aucune Then
                EnvoyerCommandeRtsp(ComandeRtsp)
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds Champ at or after IndexDebut, then the next CaractereDebut after it, and returns the
    ''' text up to the next CaractereFin. Example: "fill:#FF0000;" with "fill:", "#" and ";" gives
    ''' "FF0000". Returns "" when any part is missing or IndexDebut is out of range.
    ''' </summary>
    Private Function ObtenirValeurChamp(ByVal Texte As String, ByVal IndexDebut As Integer, ByVal Champ As String, ByVal CaractereDebut As String, ByVal CaractereFin As String) As String
        ObtenirValeurChamp = ""
        Dim Index, IndexFin As Integer
        If IndexDebut >= 0 AndAlso IndexDebut <= Texte.Length - 1 Then
            Index = Texte.IndexOf(Champ, IndexDebut)
            If Index <> -1 Then
                Index += Champ.Length
                Index = Texte.IndexOf(CaractereDebut, Index)
                If Index <> -1 Then
                    Index += CaractereDebut.Length
                    IndexFin = Texte.IndexOf(CaractereFin, Index)
                    If IndexFin <> -1 Then
                        Return Texte.Substring(Index, IndexFin - Index)
                    End If
                End If
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' Per-request state shared by the asynchronous callbacks through AsyncState: request,
    ''' response, streams, and a growable buffer whose first IndexBuffer bytes are valid.
    ''' </summary>
    Public Class ConnexionHttp
        Public RequeteHttp As HttpWebRequest = Nothing
        Public ReponseHttp As HttpWebResponse = Nothing
        Public StreamEnvoi As Stream = Nothing
        Public StreamReponse As Stream = Nothing
        ''' <summary>
        ''' Initially 32768 bytes. It holds a POST body before sending and the response bytes
        ''' afterwards.
        ''' </summary>
        Public Buffer As Byte() = New Byte(32767) {}
        Public IndexBuffer As Integer = Nothing
        Public Commande As Camera.EnumCommande

        Public Sub New(ByVal Commande As Camera.EnumCommande)
            Me.Commande = Commande
        End Sub

        ''' <summary>
        ''' Safe to reach with any subset of streams open. Afterwards every reference, including the
        ''' buffer, is Nothing.
        ''' </summary>
        Public Sub Fermer()
            If StreamEnvoi IsNot Nothing Then
                StreamEnvoi.Close()
            End If
            If StreamReponse IsNot Nothing Then
                StreamReponse.Close()
            End If
            If ReponseHttp IsNot Nothing Then
                ReponseHttp.Close()
            End If
            RequeteHttp = Nothing
            ReponseHttp = Nothing
            StreamEnvoi = Nothing
            StreamReponse = Nothing
            Buffer = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Result of a finished request as delivered by DonneesRecues.
    ''' </summary>
    Public Class EventArgsDonneesRecues
        Inherits EventArgs

        Public Commande As Camera.EnumCommande
        Public CodeHttp As HttpStatusCode
        Public Octets As Byte()

        Public Sub New(ByVal ConnexionHttp As ConnexionHttp)
            Me.Commande = ConnexionHttp.Commande
            ' With no response object, as after an abort by ReponseTimeout or a failure without a
            ' reply, the code is reported as RequestTimeout and Octets stays Nothing.
            If ConnexionHttp.ReponseHttp IsNot Nothing Then
                Me.CodeHttp = ConnexionHttp.ReponseHttp.StatusCode
                ' Comparing to Nothing means nonzero: bytes are copied only when some were read.
                If ConnexionHttp.IndexBuffer <> Nothing Then
                    ReDim Octets(ConnexionHttp.IndexBuffer - 1)
                    Array.Copy(ConnexionHttp.Buffer, Octets, Octets.Length)
                End If
            Else
                Me.CodeHttp = HttpStatusCode.RequestTimeout
            End If
        End Sub

        ''' <summary>
        ''' Allocates Octets at the given size without filling it, and only when a response exists.
        ''' </summary>
        Public Sub New(ByVal ConnexionHttp As ConnexionHttp, ByVal TailleDonnees As Integer)
            Me.Commande = ConnexionHttp.Commande
            If ConnexionHttp.ReponseHttp IsNot Nothing Then
                Me.CodeHttp = ConnexionHttp.ReponseHttp.StatusCode
                ReDim Me.Octets(TailleDonnees - 1)
            End If
        End Sub
    End Class

    Public Class EventArgsCameraImage
        Inherits EventArgs
        Public ImagesRecues As ImageRecue()
        Public Sub New(ByVal ImagesRecues As ImageRecue())
            Me.ImagesRecues = ImagesRecues
        End Sub
    End Class

    ''' <summary>
    ''' One JPEG with its timestamp. Octets is sized here and filled by BeginReadCallBack.
    ''' </summary>
    Public Class ImageRecue
        Public DateHeure As Date
        Public Octets As Byte()
        Public Sub New(ByVal TailleDonnees As Integer, ByVal DateHeure As Date)
            Me.DateHeure = DateHeure
            ReDim Octets(TailleDonnees - 1)
        End Sub
    End Class

    ''' <summary>
    ''' Rectangles use the coordinate values exactly as found in the metadata points, with no
    ''' scaling.
    ''' </summary>
    Public Class EventArgsDetectionMouvement
        Inherits EventArgs
        Public DateHeure As Date
        Public Rectangles As RectangleF()
        Public Sub New(ByVal DateHeure As Date, ByVal Rectangles As RectangleF())
            Me.DateHeure = DateHeure
            Me.Rectangles = Rectangles
        End Sub
    End Class

End Class
