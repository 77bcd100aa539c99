' Stand-in for the IP camera of CameraRecorder (Camera.vb): the camera itself is not here.
' Written from what Camera.vb, FormCamera.vb, FormCameraControle.vb and FormMain.Evenements.vb send and
' parse, nothing else. Bound to 127.0.0.1 only.
'   HTTP  127.0.0.1:80  : param.cgi (MAC address, resolutions), mjpg/video.cgi (MJPEG stream of
'                         JPEG frames drawn here), com/ptz.cgi, opticssetup.cgi and
'                         POST /local/vmd/control.cgi. Every request needs the user and password
'                         given on the command line (Basic, after a 401 challenge).
'   RTSP  127.0.0.1:554 : OPTIONS, DESCRIBE, SETUP, PLAY, GET_PARAMETER, TEARDOWN; after PLAY, one
'                         motion metadata document a second (interleaved channel 0), giving the
'                         box that moves across the video frames.
' Usage : CameraStub.exe <utilisateur> <mot de passe>
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Answers HTTP and RTSP requests on the loopback address, each accepted connection on its own
''' background thread. HTTP requests must carry Basic credentials matching the command line and are
''' routed by path. Pan, tilt, zoom, focus, iris and brightness state, changed by ptz.cgi and
''' opticssetup.cgi under _Verrou, is drawn onto generated MJPEG frames. After an RTSP PLAY, a
''' thread sends one metadata document a second until TEARDOWN, a failed send or the session
''' timeout. The box in each document is the same moving rectangle that is drawn on the frames.
''' </summary>
Module Programme

    Private Const PREFIXE As String = "/axis-cgi"
    Private Const BOUNDARY As String = "myboundary"
    ' Adresse MAC propre au stand-in (adresse administrée localement).
    Private Const ADRESSE_MAC As String = "02:43:41:4D:00:01"
    Private ReadOnly RESOLUTIONS As String() = {"640x480", "320x240"}
    Private Const FLUX_RTSP As String = "/axis-media/media.amp"

    Private _Utilisateur As String
    Private _MotPasse As String

    ' Etat de l'optique, modifié par ptz.cgi / opticssetup.cgi et dessiné sur les images.
    Private ReadOnly _Verrou As New Object
    Private _Pan, _Tilt, _Luminosite As Integer
    Private _Zoom As Integer = 1
    Private _Focus, _Iris As Integer
    Private _AutoFocus As Boolean = True
    Private _AutoIris As Boolean = True
    Private _ZoomOptique As Double = 0
    Private _FocusOptique As Double = 0
    Private _ConfirmationVisuelle As Boolean

    Sub Main(ByVal Arguments As String())
        If Arguments.Length < 2 Then
            Console.Error.WriteLine("Usage : CameraStub.exe <utilisateur> <mot de passe>")
            Environment.Exit(2)
        End If
        _Utilisateur = Arguments(0)
        _MotPasse = Arguments(1)
        Dim Http As New TcpListener(IPAddress.Loopback, 80)
        Dim Rtsp As New TcpListener(IPAddress.Loopback, 554)
        Http.Start()
        Rtsp.Start()
        Console.WriteLine("CameraStub : HTTP 127.0.0.1:80, RTSP 127.0.0.1:554, MAC " & ADRESSE_MAC)
        Dim ThreadRtsp As New Thread(Sub() Accepter(Rtsp, AddressOf TraiterRtsp))
        ThreadRtsp.IsBackground = True
        ThreadRtsp.Start()
        Accepter(Http, AddressOf TraiterHttp)
    End Sub

    Private Sub Accepter(ByVal Serveur As TcpListener, ByVal Traitement As Action(Of TcpClient))
        Do
            Dim Client As TcpClient = Serveur.AcceptTcpClient()
            Client.NoDelay = True
            Dim T As New Thread(Sub()
                                    Try
                                        Traitement(Client)
                                    Catch ex As Exception
                                        ' Client parti : fin de la connexion.
                                    Finally
                                        Client.Close()
                                    End Try
                                End Sub)
            T.IsBackground = True
            T.Start()
        Loop
    End Sub

#Region "HTTP"

    Private Class RequeteHttp
        Public Methode As String
        Public Chemin As String
        Public Parametres As New List(Of KeyValuePair(Of String, String))
        Public Entetes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Corps As Byte() = New Byte() {}
    End Class

    Private Function LireEntetes(ByVal Flux As Stream, ByVal Separateur As String) As String
        Dim Texte As New StringBuilder
        Do
            Dim Octet As Integer = Flux.ReadByte()
            If Octet = -1 Then Return Nothing
            Texte.Append(ChrW(Octet))
        Loop Until Texte.Length >= Separateur.Length AndAlso Texte.ToString(Texte.Length - Separateur.Length, Separateur.Length) = Separateur
        Return Texte.ToString()
    End Function

    Private Function LireRequeteHttp(ByVal Flux As Stream) As RequeteHttp
        Dim Texte As String = LireEntetes(Flux, vbCrLf & vbCrLf)
        If Texte Is Nothing Then Return Nothing
        Dim Lignes As String() = Texte.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim Premiere As String() = Lignes(0).Split(" "c)
        Dim Requete As New RequeteHttp With {.Methode = Premiere(0)}
        Dim Cible As String = Premiere(1)
        Dim IndexQuestion As Integer = Cible.IndexOf("?"c)
        If IndexQuestion = -1 Then
            Requete.Chemin = Cible
        Else
            Requete.Chemin = Cible.Substring(0, IndexQuestion)
            For Each Paire As String In Cible.Substring(IndexQuestion + 1).Split("&"c)
                If Paire = "" Then Continue For
                Dim IndexEgal As Integer = Paire.IndexOf("="c)
                If IndexEgal = -1 Then
                    Requete.Parametres.Add(New KeyValuePair(Of String, String)(Uri.UnescapeDataString(Paire), ""))
                Else
                    Requete.Parametres.Add(New KeyValuePair(Of String, String)(Uri.UnescapeDataString(Paire.Substring(0, IndexEgal)), Uri.UnescapeDataString(Paire.Substring(IndexEgal + 1))))
                End If
            Next
        End If
        For i As Integer = 1 To Lignes.Length - 1
            Dim IndexDeuxPoints As Integer = Lignes(i).IndexOf(":"c)
            If IndexDeuxPoints > 0 Then
                Requete.Entetes(Lignes(i).Substring(0, IndexDeuxPoints).Trim()) = Lignes(i).Substring(IndexDeuxPoints + 1).Trim()
            End If
        Next
        Return Requete
    End Function

    Private Sub LireCorps(ByVal Flux As Stream, ByVal Requete As RequeteHttp)
        Dim Taille As Integer
        ' Only a Content-Length body is read here. A request body sent with Transfer-Encoding:
        ' chunked is left unread in this stub, whereas every HTTP/1.1 server must be able to
        ' decode chunked bodies.
        If Requete.Entetes.ContainsKey("Content-Length") AndAlso Integer.TryParse(Requete.Entetes("Content-Length"), Taille) Then
            ReDim Requete.Corps(Taille - 1)
            Dim Lus As Integer = 0
            While Lus < Taille
                Dim n As Integer = Flux.Read(Requete.Corps, Lus, Taille - Lus)
                If n <= 0 Then Exit While
                Lus += n
            End While
        End If
    End Sub

    Private Function Autorise(ByVal Requete As RequeteHttp) As Boolean
        Dim Valeur As String = Nothing
        If Not Requete.Entetes.TryGetValue("Authorization", Valeur) OrElse Not Valeur.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(Valeur.Substring(6).Trim())) = _Utilisateur & ":" & _MotPasse
        Catch ex As FormatException
            Return False
        End Try
    End Function

    Private Sub Ecrire(ByVal Flux As Stream, ByVal Texte As String)
        Dim Octets As Byte() = Encoding.ASCII.GetBytes(Texte)
        Flux.Write(Octets, 0, Octets.Length)
        Flux.Flush()
    End Sub

    Private Sub Repondre(ByVal Flux As Stream, ByVal Code As Integer, ByVal Raison As String, Optional ByVal Corps As String = Nothing, Optional ByVal Entetes As String = "", Optional ByVal TypeContenu As String = "text/plain")
        Dim Texte As String = "HTTP/1.1 " & Code & " " & Raison & vbCrLf & Entetes & "Connection: close" & vbCrLf
        If Corps IsNot Nothing Then
            Texte &= "Content-Type: " & TypeContenu & vbCrLf & "Content-Length: " & Encoding.ASCII.GetByteCount(Corps) & vbCrLf & vbCrLf & Corps
        Else
            Texte &= "Content-Length: 0" & vbCrLf & vbCrLf
        End If
        Ecrire(Flux, Texte)
    End Sub

    Private Sub TraiterHttp(ByVal Client As TcpClient)
        Dim Flux As NetworkStream = Client.GetStream()
        Dim Requete As RequeteHttp = LireRequeteHttp(Flux)
        If Requete Is Nothing Then Exit Sub
        Dim Continuer As Boolean = Requete.Entetes.ContainsKey("Expect") AndAlso Requete.Entetes("Expect").ToLowerInvariant().Contains("100-continue")
        If Not Autorise(Requete) Then
            Console.WriteLine("HTTP 401 " & Requete.Methode & " " & Requete.Chemin)
            If Not Continuer Then LireCorps(Flux, Requete)
            Repondre(Flux, 401, "Unauthorized", "Unauthorized" & vbCrLf, "WWW-Authenticate: Basic realm=""CameraStub""" & vbCrLf)
            Exit Sub
        End If
        If Continuer Then Ecrire(Flux, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
        LireCorps(Flux, Requete)
        Console.WriteLine("HTTP " & Requete.Methode & " " & Requete.Chemin & " " & String.Join("&", Requete.Parametres.Select(Function(p) p.Key & "=" & p.Value)))

        Select Case Requete.Chemin
            Case PREFIXE & "/param.cgi"
                Parametre(Flux, Requete)
            Case PREFIXE & "/mjpg/video.cgi"
                Video(Flux, Requete)
            Case PREFIXE & "/com/ptz.cgi"
                Ptz(Flux, Requete)
            Case PREFIXE & "/opticssetup.cgi"
                OpticsSetup(Flux, Requete)
            Case "/local/vmd/control.cgi"
                ControleVmd(Flux, Requete)
            Case Else
                Repondre(Flux, 404, "Not Found", "Not Found" & vbCrLf)
        End Select
    End Sub

    Private Function Valeur(ByVal Requete As RequeteHttp, ByVal Nom As String) As String
        For Each Paire In Requete.Parametres
            If Paire.Key = Nom Then Return Paire.Value
        Next
        Return Nothing
    End Function

    Private Sub Parametre(ByVal Flux As Stream, ByVal Requete As RequeteHttp)
        If Valeur(Requete, "action") <> "list" Then
            Repondre(Flux, 400, "Bad Request", "# Error: action" & vbLf)
            Exit Sub
        End If
        Select Case Valeur(Requete, "group")
            Case "Network.eth0.MACAddress"
                Repondre(Flux, 200, "OK", "root.Network.eth0.MACAddress=" & ADRESSE_MAC & vbLf)
            Case "Properties.Image.Resolution"
                Repondre(Flux, 200, "OK", "Properties.Image.Resolution=" & String.Join(",", RESOLUTIONS) & vbLf)
            Case Else
                Repondre(Flux, 200, "OK", "# Error: Error -1 getting param in group '" & Valeur(Requete, "group") & "'" & vbLf)
        End Select
    End Sub

    Private Function LireEntier(ByVal Texte As String, ByRef Resultat As Integer) As Boolean
        Return Texte IsNot Nothing AndAlso Integer.TryParse(Texte, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, Resultat)
    End Function

    Private Function LireMarcheArret(ByVal Texte As String, ByRef Resultat As Boolean) As Boolean
        Select Case If(Texte, "").ToLowerInvariant()
            Case "on"
                Resultat = True
            Case "off"
                Resultat = False
            Case Else
                Return False
        End Select
        Return True
    End Function

    Private Sub Ptz(ByVal Flux As Stream, ByVal Requete As RequeteHttp)
        Dim Correct As Boolean = Requete.Parametres.Count > 0
        SyncLock _Verrou
            For Each Paire In Requete.Parametres
                Dim n As Integer
                Select Case Paire.Key
                    Case "rpan"
                        Correct = Correct AndAlso LireEntier(Paire.Value, n)
                        If Correct Then _Pan = Math.Max(-180, Math.Min(180, _Pan + n))
                    Case "rtilt"
                        Correct = Correct AndAlso LireEntier(Paire.Value, n)
                        If Correct Then _Tilt = Math.Max(-90, Math.Min(90, _Tilt + n))
                    Case "rzoom"
                        Correct = Correct AndAlso LireEntier(Paire.Value, n)
                        If Correct Then _Zoom = Math.Max(1, Math.Min(9999, _Zoom + n))
                    Case "rfocus"
                        Correct = Correct AndAlso LireEntier(Paire.Value, n)
                        If Correct Then _Focus = Math.Max(0, Math.Min(9999, _Focus + n)) : _AutoFocus = False
                    Case "riris"
                        Correct = Correct AndAlso LireEntier(Paire.Value, n)
                        If Correct Then _Iris = Math.Max(0, Math.Min(9999, _Iris + n)) : _AutoIris = False
                    Case "rbrightness"
                        Correct = Correct AndAlso LireEntier(Paire.Value, n)
                        If Correct Then _Luminosite = Math.Max(-9999, Math.Min(9999, _Luminosite + n))
                    Case "autofocus"
                        Correct = Correct AndAlso LireMarcheArret(Paire.Value, _AutoFocus)
                    Case "autoiris"
                        Correct = Correct AndAlso LireMarcheArret(Paire.Value, _AutoIris)
                    Case Else
                        Correct = False
                End Select
            Next
        End SyncLock
        If Correct Then
            Repondre(Flux, 204, "No Content")
        Else
            Repondre(Flux, 400, "Bad Request", "Error: ptz" & vbCrLf)
        End If
    End Sub

    Private Sub OpticsSetup(ByVal Flux As Stream, ByVal Requete As RequeteHttp)
        Dim Correct As Boolean = Requete.Parametres.Count > 0
        SyncLock _Verrou
            For Each Paire In Requete.Parametres
                Dim d As Double
                Select Case Paire.Key
                    Case "autofocus"
                        Correct = Correct AndAlso Paire.Value = "perform"
                        If Correct Then _FocusOptique = 0 : _AutoFocus = True
                    Case "rzoom", "rfocus"
                        Correct = Correct AndAlso Double.TryParse(Paire.Value, NumberStyles.Float, CultureInfo.InvariantCulture, d)
                        If Correct AndAlso Paire.Key = "rzoom" Then _ZoomOptique = Math.Max(0, Math.Min(1, _ZoomOptique + d))
                        If Correct AndAlso Paire.Key = "rfocus" Then _FocusOptique = Math.Max(0, Math.Min(1, _FocusOptique + d)) : _AutoFocus = False
                    Case Else
                        Correct = False
                End Select
            Next
        End SyncLock
        If Correct Then
            Repondre(Flux, 204, "No Content")
        Else
            Repondre(Flux, 400, "Bad Request", "Error: opticssetup" & vbCrLf)
        End If
    End Sub

    Private Sub ControleVmd(ByVal Flux As Stream, ByVal Requete As RequeteHttp)
        Dim Texte As String = Encoding.UTF8.GetString(Requete.Corps)
        Dim Methode As String = Nothing
        If Requete.Methode <> "POST" Then
            Repondre(Flux, 405, "Method Not Allowed")
            Exit Sub
        End If
        If Texte.Contains("""method"":""startVisualConfirmation""") Then
            Methode = "startVisualConfirmation"
            _ConfirmationVisuelle = True
        ElseIf Texte.Contains("""method"":""stopVisualConfirmation""") Then
            Methode = "stopVisualConfirmation"
            _ConfirmationVisuelle = False
        End If
        If Methode Is Nothing Then
            Repondre(Flux, 200, "OK", "{""apiVersion"":""1.3"",""error"":{""code"":2002,""message"":""Unsupported method""}}", , "application/json")
        Else
            Repondre(Flux, 200, "OK", "{""apiVersion"":""1.3"",""context"":"""",""method"":""" & Methode & """,""data"":{}}", , "application/json")
        End If
    End Sub

#End Region

#Region "Vidéo MJPEG"

    ''' <summary>
    ''' Rectangle en mouvement (fractions de l'image : gauche, haut, droite, bas) : il traverse
    ''' l'image en 10 s. Dessiné sur les images et donné par les métadonnées RTSP.
    ''' </summary>
    Private Function RectangleMouvement(ByVal DateHeure As Date) As RectangleF
        Dim Phase As Double = (DateHeure.Ticks Mod (10 * TimeSpan.TicksPerSecond)) / (10.0 * TimeSpan.TicksPerSecond)
        Return New RectangleF(CSng(0.05 + Phase * 0.7), 0.55F, 0.2F, 0.25F)
    End Function

    Private Sub Video(ByVal Flux As Stream, ByVal Requete As RequeteHttp)
        Dim ImagesSeconde, Compression As Integer
        Dim Resolution As String = If(Valeur(Requete, "resolution"), RESOLUTIONS(0))
        If Not LireEntier(Valeur(Requete, "fps"), ImagesSeconde) OrElse ImagesSeconde < 1 _
                OrElse Not LireEntier(If(Valeur(Requete, "compression"), "30"), Compression) OrElse Compression < 0 OrElse Compression > 100 _
                OrElse Array.IndexOf(RESOLUTIONS, Resolution) = -1 Then
            Repondre(Flux, 400, "Bad Request", "Error: video" & vbCrLf)
            Exit Sub
        End If
        ' Le capteur ne donne pas plus de 30 images par seconde.
        ImagesSeconde = Math.Min(ImagesSeconde, 30)
        Dim Largeur As Integer = Integer.Parse(Resolution.Split("x"c)(0))
        Dim Hauteur As Integer = Integer.Parse(Resolution.Split("x"c)(1))

        Ecrire(Flux, "HTTP/1.0 200 OK" & vbCrLf & "Cache-Control: no-cache" & vbCrLf & "Pragma: no-cache" & vbCrLf &
               "Content-Type: multipart/x-mixed-replace; boundary=" & BOUNDARY & vbCrLf & vbCrLf)

        Dim Codec As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(c) c.MimeType = "image/jpeg")
        Dim ParametresCodec As New EncoderParameters(1)
        ParametresCodec.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, CLng(100 - Compression))
        Dim Chrono As Stopwatch = Stopwatch.StartNew()
        Dim NumeroImage As Long = 0
        Using Police As New Font(FontFamily.GenericMonospace, Math.Max(8, Hauteur \ 24), FontStyle.Bold)
            Do
                Dim Octets As Byte() = DessinerImage(Largeur, Hauteur, NumeroImage, Police, Codec, ParametresCodec)
                ' En-têtes de la partie puis image : deux écritures, Content-Length en dernier.
                Ecrire(Flux, If(NumeroImage = 0, "", vbCrLf) & "--" & BOUNDARY & vbCrLf & "Content-Type: image/jpeg" & vbCrLf & "Content-Length: " & Octets.Length & vbCrLf & vbCrLf)
                Flux.Write(Octets, 0, Octets.Length)
                Flux.Flush()
                NumeroImage += 1
                Dim Attente As Long = NumeroImage * 1000 \ ImagesSeconde - Chrono.ElapsedMilliseconds
                If Attente > 0 Then Thread.Sleep(CInt(Attente))
            Loop
        End Using
    End Sub

    Private Function DessinerImage(ByVal Largeur As Integer, ByVal Hauteur As Integer, ByVal NumeroImage As Long, ByVal Police As Font, ByVal Codec As ImageCodecInfo, ByVal ParametresCodec As EncoderParameters) As Byte()
        Dim Maintenant As Date = Date.Now
        Using Bmp As New Bitmap(Largeur, Hauteur, PixelFormat.Format24bppRgb), G As Graphics = Graphics.FromImage(Bmp)
            SyncLock _Verrou
                ' Fond : dégradé décalé par le pan / tilt, éclairci par la luminosité.
                Dim Clair As Integer = Math.Max(0, Math.Min(200, 60 + _Luminosite))
                Using Fond As New LinearGradientBrush(New Rectangle(0, 0, Largeur, Hauteur), Color.FromArgb(Clair \ 2, Clair \ 2, Clair), Color.FromArgb(Clair \ 3, Clair, Clair \ 3), CSng(45 + _Pan))
                    G.FillRectangle(Fond, 0, 0, Largeur, Hauteur)
                End Using
                Dim Mouvement As RectangleF = RectangleMouvement(Maintenant.ToUniversalTime())
                G.FillRectangle(Brushes.Red, Mouvement.X * Largeur, Mouvement.Y * Hauteur, Mouvement.Width * Largeur, Mouvement.Height * Hauteur)
                Dim Y As Single = 4
                For Each Ligne As String In New String() {
                        "CameraStub  " & Largeur & "x" & Hauteur,
                        "Image " & NumeroImage,
                        Maintenant.ToString("HH:mm:ss.fff"),
                        "Pan " & _Pan & "  Tilt " & _Tilt & "  Zoom " & _Zoom,
                        "Focus " & If(_AutoFocus, "auto", _Focus.ToString()) & "  Iris " & If(_AutoIris, "auto", _Iris.ToString()),
                        "Optics zoom " & _ZoomOptique.ToString("0.00", CultureInfo.InvariantCulture) & "  focus " & _FocusOptique.ToString("0.00", CultureInfo.InvariantCulture)}
                    G.DrawString(Ligne, Police, Brushes.White, 6, Y)
                    Y += Police.GetHeight(G) + 2
                Next
            End SyncLock
            Using Memoire As New MemoryStream
                Bmp.Save(Memoire, Codec, ParametresCodec)
                Return Memoire.ToArray()
            End Using
        End Using
    End Function

#End Region

#Region "RTSP (métadonnées de détection de mouvement)"

    Private Class SessionRtsp
        Public Flux As NetworkStream
        Public Id As String
        Public Lecture As Boolean
        Public Fermee As Boolean
        Public ReadOnly Verrou As New Object
        Public Sub Envoyer(ByVal Octets As Byte())
            SyncLock Verrou
                Flux.Write(Octets, 0, Octets.Length)
            End SyncLock
        End Sub
    End Class

    Private Sub TraiterRtsp(ByVal Client As TcpClient)
        Dim Session As New SessionRtsp With {.Flux = Client.GetStream(), .Id = (New Random()).Next(10000000, 99999999).ToString()}
        Dim Socket As Socket = Client.Client
        Dim Recu As New StringBuilder
        Dim Tampon(4095) As Byte
        Try
            Do
                ' Fin de requête : ligne vide, comme un vrai serveur RTSP (une requête sans ligne vide
                ' reste en attente). Sans données pendant 60 s (timeout de la session), la session
                ' est fermée.
                If Socket.Poll(60000000, SelectMode.SelectRead) Then
                    Dim n As Integer = Socket.Receive(Tampon)
                    If n <= 0 Then Exit Do
                    Recu.Append(Encoding.UTF8.GetString(Tampon, 0, n))
                    Dim Texte As String = Recu.ToString()
                    ' A request ends at the first blank line, and any body it announces with
                    ' Content-Length is not read. Those body bytes are then parsed as the start of
                    ' the next request in this stub, whereas RTSP allows requests such as
                    ' GET_PARAMETER to carry a body.
                    Dim Index As Integer = Texte.IndexOf(vbCrLf & vbCrLf)
                    While Index <> -1
                        Recu.Remove(0, Index + 4)
                        RequeteRtsp(Session, Texte.Substring(0, Index + 2))
                        Texte = Recu.ToString()
                        Index = Texte.IndexOf(vbCrLf & vbCrLf)
                    End While
                Else
                    Exit Do
                End If
            Loop Until Session.Fermee
        Finally
            Session.Fermee = True
        End Try
    End Sub

    Private Sub RequeteRtsp(ByVal Session As SessionRtsp, ByVal Texte As String)
        Dim Lignes As String() = Texte.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim Premiere As String() = Lignes(0).Split(" "c)
        Dim Entetes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 1 To Lignes.Length - 1
            Dim IndexDeuxPoints As Integer = Lignes(i).IndexOf(":"c)
            If IndexDeuxPoints > 0 Then Entetes(Lignes(i).Substring(0, IndexDeuxPoints).Trim()) = Lignes(i).Substring(IndexDeuxPoints + 1).Trim()
        Next
        Dim Methode As String = Premiere(0)
        Dim Url As String = If(Premiere.Length > 1, Premiere(1), "")
        Dim CSeq As String = If(Entetes.ContainsKey("CSeq"), Entetes("CSeq"), "0")
        Console.WriteLine("RTSP " & Methode & " " & Url & " CSeq " & CSeq)
        Dim UrlFlux As Uri = Nothing
        Uri.TryCreate(Url, UriKind.Absolute, UrlFlux)
        Dim ControleFlux As String = "rtsp://127.0.0.1" & FLUX_RTSP & "/stream=0"
        Dim SessionCorrecte As Boolean = Entetes.ContainsKey("Session") AndAlso Entetes("Session").Split(";"c)(0) = Session.Id

        Dim Code As String = "200 OK"
        Dim Champs As String = ""
        Dim Corps As String = ""
        Select Case Methode
            Case "OPTIONS"
                Champs = "Public: OPTIONS, DESCRIBE, SETUP, PLAY, GET_PARAMETER, TEARDOWN" & vbCrLf
            Case "DESCRIBE"
                If UrlFlux Is Nothing OrElse UrlFlux.AbsolutePath <> FLUX_RTSP OrElse Not UrlFlux.Query.Contains("event=on") Then
                    Code = "404 Not Found"
                Else
                    Corps = "v=0" & vbCrLf & "o=- " & Session.Id & " 1 IN IP4 127.0.0.1" & vbCrLf & "s=CameraStub metadata" & vbCrLf &
                            "c=IN IP4 0.0.0.0" & vbCrLf & "t=0 0" & vbCrLf & "a=control:*" & vbCrLf &
                            "m=application 0 RTP/AVP 98" & vbCrLf & "a=rtpmap:98 vnd.onvif.metadata/90000" & vbCrLf &
                            "a=control:" & ControleFlux & vbCrLf
                    Champs = "Content-Type: application/sdp" & vbCrLf & "Content-Base: " & Url & vbCrLf
                End If
            Case "SETUP"
                If Url <> ControleFlux OrElse Not Entetes.ContainsKey("Transport") OrElse Not Entetes("Transport").Contains("TCP") Then
                    Code = "461 Unsupported Transport"
                Else
                    Champs = "Transport: RTP/AVP/TCP;unicast;interleaved=0-1" & vbCrLf & "Session: " & Session.Id & ";timeout=60" & vbCrLf
                End If
            Case "PLAY", "GET_PARAMETER", "TEARDOWN"
                If Not SessionCorrecte Then
                    Code = "454 Session Not Found"
                Else
                    Champs = "Session: " & Session.Id & vbCrLf
                End If
            Case Else
                Code = "405 Method Not Allowed"
        End Select
        Dim Reponse As String = "RTSP/1.0 " & Code & vbCrLf & "CSeq: " & CSeq & vbCrLf & Champs
        If Corps <> "" Then Reponse &= "Content-Length: " & Encoding.UTF8.GetByteCount(Corps) & vbCrLf
        Session.Envoyer(Encoding.UTF8.GetBytes(Reponse & vbCrLf & Corps))

        If Code = "200 OK" AndAlso Methode = "PLAY" AndAlso Not Session.Lecture Then
            Session.Lecture = True
            Dim T As New Thread(Sub() EnvoyerMetadonnees(Session))
            T.IsBackground = True
            T.Start()
        ElseIf Code = "200 OK" AndAlso Methode = "TEARDOWN" Then
            Session.Fermee = True
        End If
    End Sub

    ''' <summary>
    ''' Un document de métadonnées par seconde : RTP (12 octets) dans une trame entrelacée "$",
    ''' canal 0, taille sur 2 octets.
    ''' </summary>
    Private Sub EnvoyerMetadonnees(ByVal Session As SessionRtsp)
        Dim Sequence As Integer = 0
        Dim Ssrc As Integer = Session.Id.GetHashCode()
        Try
            While Not Session.Fermee
                Dim Maintenant As Date = Date.UtcNow
                Dim R As RectangleF = RectangleMouvement(Maintenant)
                Dim Points As String = String.Format(CultureInfo.InvariantCulture, "{0:0.####},{1:0.####} {2:0.####},{1:0.####} {2:0.####},{3:0.####} {0:0.####},{3:0.####}", R.Left, R.Top, R.Right, R.Bottom)
                Dim Document As String =
                    "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf &
                    "<tt:MetadataStream xmlns:tt=""http://www.onvif.org/ver10/schema"">" & vbLf &
                    "<tt:Event><wsnt:NotificationMessage xmlns:wsnt=""http://docs.oasis-open.org/wsn/b-2"">" &
                    "<wsnt:Topic>tnsaxis:CameraApplicationPlatform/VMD/xinternal_data</wsnt:Topic>" &
                    "<wsnt:Message><tt:Message UtcTime=""" & Maintenant.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", CultureInfo.InvariantCulture) & """ PropertyOperation=""Changed"">" &
                    "<tt:Data><tt:SimpleItem Name=""svgframe"" Value=""&lt;svg&gt;&lt;polygon style=&quot;fill:#FF0000;&quot; points=&quot;" & Points & "&quot;/&gt;&lt;/svg&gt;""/></tt:Data>" &
                    "</tt:Message></wsnt:Message></wsnt:NotificationMessage></tt:Event>" & vbLf &
                    "</tt:MetadataStream>" & vbLf
                Dim Charge As Byte() = Encoding.UTF8.GetBytes(Document)
                Dim Taille As Integer = 12 + Charge.Length
                Dim Horodatage As UInteger = CUInt((Maintenant.Ticks \ 10000 * 90) And &HFFFFFFFFL)
                Dim Trame(4 + Taille - 1) As Byte
                Trame(0) = 36 : Trame(1) = 0 : Trame(2) = CByte(Taille >> 8) : Trame(3) = CByte(Taille And 255)
                Trame(4) = &H80 : Trame(5) = &H80 Or 98
                Trame(6) = CByte((Sequence >> 8) And 255) : Trame(7) = CByte(Sequence And 255)
                For i As Integer = 0 To 3
                    Trame(8 + i) = CByte((Horodatage >> (24 - 8 * i)) And 255UI)
                    Trame(12 + i) = CByte((Ssrc >> (24 - 8 * i)) And 255)
                Next
                Array.Copy(Charge, 0, Trame, 16, Charge.Length)
                Session.Envoyer(Trame)
                Sequence = (Sequence + 1) And &HFFFF
                Thread.Sleep(1000)
            End While
        Catch ex As Exception
            Session.Fermee = True
        End Try
    End Sub

#End Region

End Module
