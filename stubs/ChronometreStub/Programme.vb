' Stand-in for the timing device (chronomètre) read by Syvivex.Chronometre.Systeme, which is not
' here. Written from what Systeme.vb sends and parses, bound to 127.0.0.1 only:
'  - UDP (protocols 0-3, 7, 8): the device's port (-u, 2009), passages go to the program's port (-a,
'    2008); replies go back to whoever asked;
'  - TCP server (-t, 2010) for the two line protocols (ordinals 5 and 6);
'  - serial: -s PATH opens one end of a socat pty pair (the program opens the other end);
'  - the network module's setup menu on TCP -m (9999).
' It emits passages (transponder and photocell) on a timer (-i seconds) or on stdin commands, in
' race time (since the last start) or time of day (-j), answers the state request, takes
' acknowledgements, resends the last passage on request, answers configuration read/write and the
' firmware upload steps. Protocol: -p ordinal (Systeme.EnumProtocole), 2 by default.
'
' Stdin: "t [canal] [transpondeur]" transponder passage, "c [canal]" photocell, "m [canal]" manual,
' "x" next passage with a wrong checksum, "e" state frame, "q" quit. Canal: STA, BOX, B01-B16 or 1-8.
Module Programme

    Private Const ESC As Byte = 27

    Private Protocole As Integer = 2
    Private HeureJour As Boolean = False
    Private Enc As Encoding = Encoding.GetEncoding(1252)
    Private Verrou As New Object

    'Liaisons
    Private Udp As UdpClient
    Private AppUdp As IPEndPoint
    Private ClientsTcp As New List(Of NetworkStream)
    Private SerieLecture As FileStream
    Private SerieEcriture As FileStream

    'Etat du chronomètre
    Private Debut As DateTime = DateTime.Now
    Private Demarre As Boolean = True
    Private DecalageHeure As TimeSpan = TimeSpan.Zero
    Private Niveaux As Integer() = {20, 20}
    Private EtatCanaux As Char() = New String("1"c, 16).ToCharArray
    Private Configuration As Byte() = New Byte(53) {}
    Private DernierPassage As Byte()
    Private PassagesRFID As New List(Of Byte())
    Private ChecksumFaux As Boolean
    Private NumeroPassage As Integer

    'Firmware
    Private Firmware As Boolean
    Private TamponFirmware As New List(Of Byte)
    Private FirmwareNom As String = ""
    Private FirmwareTaille As Integer
    Private FirmwareRecu As New List(Of Byte)

    'Module réseau (réglages affichés par son menu)
    Private ModIp As String = "127.0.0.1"
    Private ModMasque As String = "255.255.255.0"
    Private ModPasserelle As String = "0.0.0.0"
    Private ModIpDistante As String = "127.0.0.1"
    Private ModVitesse As Integer = 19200
    Private ModPortLocal As Integer = 2009
    Private ModPortDistant As Integer = 2008

    Sub Main(ByVal Args As String())
        Dim PortUdp As Integer = 2009, PortApp As Integer = 2008, PortTcp As Integer = 2010, PortModule As Integer = 9999
        Dim CheminSerie As String = "", Intervalle As Double = 0

        For i As Integer = 0 To Args.Length - 1
            Select Case Args(i)
                Case "-p" : i += 1 : Protocole = CInt(Args(i))
                Case "-u" : i += 1 : PortUdp = CInt(Args(i))
                Case "-a" : i += 1 : PortApp = CInt(Args(i))
                Case "-t" : i += 1 : PortTcp = CInt(Args(i))
                Case "-m" : i += 1 : PortModule = CInt(Args(i))
                Case "-s" : i += 1 : CheminSerie = Args(i)
                Case "-i" : i += 1 : Intervalle = Double.Parse(Args(i), Globalization.CultureInfo.InvariantCulture)
                Case "-j" : HeureJour = True
            End Select
        Next
        For i As Integer = 0 To Configuration.Length - 1
            Configuration(i) = CByte(i)
        Next
        ModPortLocal = PortUdp
        ModPortDistant = PortApp

        Udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, PortUdp))
        AppUdp = New IPEndPoint(IPAddress.Loopback, PortApp)
        Demarrer(AddressOf LireUdp)
        Demarrer(Sub() Ecouter(PortTcp, AddressOf ServirTcp))
        Demarrer(Sub() Ecouter(PortModule, AddressOf ServirModule))
        If CheminSerie <> "" Then
            SerieLecture = New FileStream(CheminSerie, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
            SerieEcriture = New FileStream(CheminSerie, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Demarrer(AddressOf LireSerie)
        End If
        Console.WriteLine("Chronomètre (protocole " & Protocole & ") : UDP 127.0.0.1:" & PortUdp & " -> " & PortApp & ", TCP " & PortTcp & ", module " & PortModule & If(CheminSerie <> "", ", série " & CheminSerie, ""))

        If Intervalle > 0 Then
            Demarrer(Sub()
                         Dim n As Integer = 0
                         Do
                             Thread.Sleep(CInt(Intervalle * 1000))
                             n += 1
                             Passage(n Mod 2, n, False)
                             Thread.Sleep(100)
                             Passage(n Mod 2, 0, True)
                         Loop
                     End Sub)
        End If

        Dim Ligne As String = Console.ReadLine()
        While Ligne IsNot Nothing AndAlso Ligne.Trim <> "q"
            Commande(Ligne.Trim.Split(" "c))
            Ligne = Console.ReadLine()
        End While
        If Ligne Is Nothing Then Thread.Sleep(Timeout.Infinite)
    End Sub

    Private Sub Demarrer(ByVal Tache As ThreadStart)
        Dim t As New Thread(Tache)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Commande(ByVal Mots As String())
        Dim Canal As Integer = If(Mots.Length > 1, LireCanal(Mots(1)), 0)
        Select Case Mots(0)
            Case "t" : Passage(Canal, If(Mots.Length > 2, CInt(Mots(2)), 1), False)
            Case "c" : Passage(Canal, 0, True)
            Case "m" : Passage(Canal, 0, False)
            Case "x" : ChecksumFaux = True
            Case "e" : Emettre(TrameEtat())
        End Select
    End Sub

    Private Function LireCanal(ByVal Texte As String) As Integer
        Texte = Texte.ToUpperInvariant
        If Texte = "STA" Then Return 0
        If Texte = "BOX" Then Return 1
        If Texte.StartsWith("B") Then Return CInt(Texte.Substring(1)) + 1
        Return CInt(Texte) - 1
    End Function

#Region "Liaisons"

    Private Sub LireUdp()
        Do
            Dim De As New IPEndPoint(IPAddress.Any, 0)
            Dim Octets As Byte()
            Try
                Octets = Udp.Receive(De)
            Catch ex As SocketException
                Continue Do
            End Try
            Dim Source As IPEndPoint = De
            Traiter(Octets, Sub(r) Udp.Send(r, r.Length, Source))
        Loop
    End Sub

    Private Sub Ecouter(ByVal Port As Integer, ByVal Servir As Action(Of TcpClient))
        Dim Ecoute As New TcpListener(IPAddress.Loopback, Port)
        Ecoute.Start()
        Do
            Dim Client As TcpClient = Ecoute.AcceptTcpClient()
            Demarrer(Sub() Servir(Client))
        Loop
    End Sub

    Private Sub ServirTcp(ByVal Client As TcpClient)
        Dim Flux As NetworkStream = Client.GetStream
        Dim Tampon(4095) As Byte
        Dim n As Integer
        Console.WriteLine("TCP : programme connecté")
        SyncLock Verrou
            ClientsTcp.Add(Flux)
        End SyncLock
        Try
            n = Flux.Read(Tampon, 0, Tampon.Length)
            While n > 0
                Dim Octets(n - 1) As Byte
                Array.Copy(Tampon, Octets, n)
                Traiter(Octets, Sub(r) Flux.Write(r, 0, r.Length))
                n = Flux.Read(Tampon, 0, Tampon.Length)
            End While
        Catch ex As IOException
        End Try
        SyncLock Verrou
            ClientsTcp.Remove(Flux)
        End SyncLock
        Client.Close()
        Console.WriteLine("TCP : programme déconnecté")
    End Sub

    Private Sub LireSerie()
        Dim Tampon(4095) As Byte
        Do
            Dim n As Integer = SerieLecture.Read(Tampon, 0, Tampon.Length)
            If n <= 0 Then
                Thread.Sleep(100)
                Continue Do
            End If
            Dim Octets(n - 1) As Byte
            Array.Copy(Tampon, Octets, n)
            Traiter(Octets, AddressOf EcrireSerie)
        Loop
    End Sub

    Private Sub EcrireSerie(ByVal Octets As Byte())
        SerieEcriture.Write(Octets, 0, Octets.Length)
        SerieEcriture.Flush()
    End Sub

    ''' <summary>
    ''' Envoie des données non sollicitées (passages) : aux clients TCP pour les protocoles 5 et 6,
    ''' sinon au port UDP du programme et sur la liaison série.
    ''' </summary>
    Private Sub Emettre(ByVal Octets As Byte())
        If Octets Is Nothing Then Return
        SyncLock Verrou
            If Protocole = 5 OrElse Protocole = 6 Then
                For Each Flux As NetworkStream In ClientsTcp
                    Flux.Write(Octets, 0, Octets.Length)
                Next
            Else
                Udp.Send(Octets, Octets.Length, AppUdp)
                If SerieEcriture IsNot Nothing Then EcrireSerie(Octets)
            End If
        End SyncLock
    End Sub

#End Region

#Region "Commandes reçues"

    ''' <summary>
    ''' Traite un bloc reçu (un datagramme ou une lecture) et répond par Repondre.
    ''' </summary>
    Private Sub Traiter(ByVal Octets As Byte(), ByVal Repondre As Action(Of Byte()))
        SyncLock Verrou
            If Firmware OrElse (Octets.Length = 1 AndAlso Octets(0) = 49 AndAlso (Protocole = 1 OrElse Protocole = 2)) Then
                RecevoirFirmware(Octets, Repondre)
                Return
            End If

            Select Case Protocole
                Case 5, 6
                    Dim Texte As String = Enc.GetString(Octets)
                    If Texte.StartsWith("#ID") Then
                        Console.WriteLine("Demande d'état")
                        Repondre(Enc.GetBytes("ID" & vbTab & "0001" & vbCrLf))
                    End If
                Case 4
                    If Octets(0) = 83 Then
                        Debut = DateTime.Now : Demarre = True
                        Console.WriteLine("Départ")
                    ElseIf Octets(0) = 84 Then
                        Console.WriteLine("Demande d'état")
                        Repondre(TramePassage(0, 9993, False, TempsCourant()))
                    End If
                Case 7, 8
                    TraiterRFID(Octets, Repondre)
                Case Else
                    TraiterSyvivex(Octets, Repondre)
            End Select
        End SyncLock
    End Sub

    Private Sub TraiterSyvivex(ByVal o As Byte(), ByVal Repondre As Action(Of Byte()))
        Dim Crc As Integer

        If o(0) <> ESC OrElse o.Length < 2 Then Return

        If o.Length = 32 Then
            Crc = CrcInverse(o, 1, 29)
            If Crc = o(30) * 256 + o(31) Then
                Array.Copy(o, 1, Configuration, 0, 29)
                Console.WriteLine("Configuration écrite")
            Else
                Console.WriteLine("Configuration refusée (checksum)")
            End If
            Return
        ElseIf o.Length = 21 Then
            Crc = CrcInverse(o, 1, 18)
            If Crc = o(19) * 256 + o(20) Then
                Array.Copy(o, 1, Configuration, 29, 18)
                Console.WriteLine("Configuration IP écrite")
            Else
                Console.WriteLine("Configuration IP refusée (checksum)")
            End If
            Return
        End If

        Select Case o(1)
            Case 5
                Console.WriteLine("Demande d'état")
                Repondre(TrameEtat())
            Case 7
                If o.Length = 2 Then
                    Debut = DateTime.Now : Demarre = True
                    Console.WriteLine("Départ")
                Else
                    EtatCanaux = New String("1"c, 16).ToCharArray
                    Console.WriteLine("Canaux démarrés")
                End If
            Case 19
                If o.Length = 3 Then
                    Demarre = False
                    Console.WriteLine("Arrêt")
                Else
                    EtatCanaux = New String("0"c, 16).ToCharArray
                    Console.WriteLine("Canaux arrêtés")
                End If
            Case 17
                Console.WriteLine("Acquittement")
                DernierPassage = Nothing
            Case 18
                Console.WriteLine("Demande du dernier passage")
                If DernierPassage IsNot Nothing Then Repondre(DernierPassage)
            Case 72
                If o.Length >= 6 Then
                    DecalageHeure = New TimeSpan(o(2), o(3), o(4)) - DateTime.Now.TimeOfDay
                    Console.WriteLine("Heure réglée : " & New TimeSpan(o(2), o(3), o(4)).ToString)
                End If
            Case 10
                If o.Length >= 9 AndAlso CrcInverse(o, 1, 5) = o(6) * 256 + o(7) Then
                    Console.WriteLine("Date réglée : " & o(3) & "/" & o(4) & "/" & o(5))
                Else
                    Console.WriteLine("Date refusée (checksum)")
                End If
            Case 30, 31
                If o.Length >= 4 Then
                    Niveaux(o(1) - 30) = (o(2) - 48) * 10 + (o(3) - 48)
                    Console.WriteLine("Niveau " & If(o(1) = 30, "STA", "BOX") & " : " & Niveaux(o(1) - 30))
                End If
            Case 16
                Console.WriteLine("Lecture configuration")
                Dim Bloc(56) As Byte
                Bloc(0) = 43 : Bloc(1) = 43 : Bloc(2) = 43
                Array.Copy(Configuration, 0, Bloc, 3, 54)
                Repondre(Bloc)
            Case 21, 24
                Console.WriteLine("Relais 1 : " & If(o(1) = 21, "actif", "inactif"))
            Case 25, 26
                Console.WriteLine("Relais 2 : " & If(o(1) = 25, "actif", "inactif"))
            Case 73
                Console.WriteLine("Boucle distante : " & (o(2) - 48))
            Case 78, 83, 66
                Console.WriteLine("Niveau boucle distante (" & o(1) & ")")
            Case 71
                Console.WriteLine("GPS boucle distante")
        End Select
    End Sub

    Private Sub TraiterRFID(ByVal o As Byte(), ByVal Repondre As Action(Of Byte()))
        If o(0) <> ESC OrElse o.Length < 2 Then Return
        Select Case o(1)
            Case 18
                If PassagesRFID.Count > 0 Then
                    Repondre(PassagesRFID(0))
                Else
                    Repondre(New Byte() {174, 67, 243, 255})
                End If
            Case 17
                Console.WriteLine("Acquittement")
                If PassagesRFID.Count > 0 Then PassagesRFID.RemoveAt(0)
            Case 5 : Console.WriteLine("Demande d'état")
            Case 7 : Debut = DateTime.Now : Demarre = True : Console.WriteLine("Départ")
            Case 19 : Demarre = False : Console.WriteLine("Arrêt")
            Case 16 : Console.WriteLine("Protocole distant : " & Chr(o(2)))
            Case 3 : Console.WriteLine("Canal WP : " & Chr(o(2)))
            Case 1 : Console.WriteLine("Antennes : " & Chr(o(2)))
        End Select
    End Sub

#End Region

#Region "Trames"

    Private Function TempsCourant() As TimeSpan
        If HeureJour Then Return DateTime.Now.TimeOfDay + DecalageHeure
        If Demarre Then Return DateTime.Now - Debut
        Return TimeSpan.Zero
    End Function

    Private Function Heure(ByVal t As TimeSpan) As String
        Return t.Hours.ToString("00") & ":" & t.Minutes.ToString("00") & ":" & t.Seconds.ToString("00") & "." & t.Milliseconds.ToString("000")
    End Function

    Private Function Somme(ByVal Texte As String, ByVal IndexDebut As Integer) As Integer
        Dim s As Integer = 0
        For i As Integer = IndexDebut To Texte.Length - 1
            s += AscW(Texte(i))
        Next
        Return s
    End Function

    Private Function NomCanal(ByVal Canal As Integer) As String
        If Canal = 0 Then Return "STA"
        If Canal = 1 Then Return "BOX"
        Return "B" & (Canal - 1).ToString("00")
    End Function

    Private Function Bcd(ByVal Valeur As Integer) As Integer
        Return Convert.ToInt32(Valeur.ToString("00"), 16)
    End Function

    ''' <summary>
    ''' Passage émis : photocellule (transpondeur 255, 9992 ou 0 selon le protocole), transpondeur,
    ''' ou passage manuel (transpondeur 0).
    ''' </summary>
    Private Sub Passage(ByVal Canal As Integer, ByVal Transpondeur As Integer, ByVal Photocellule As Boolean)
        Dim Trame As Byte()
        SyncLock Verrou
            NumeroPassage += 1
            Trame = TramePassage(Canal, Transpondeur, Photocellule, TempsCourant())
            Console.WriteLine("Passage " & NomCanal(Canal) & " " & If(Photocellule, "photocellule", Transpondeur.ToString) & If(ChecksumFaux, " (checksum faux)", ""))
            If Protocole = 7 OrElse Protocole = 8 Then
                PassagesRFID.Add(Trame)
                If ChecksumFaux Then
                    Dim Faux As Byte() = CType(Trame.Clone, Byte())
                    Faux(13) = CByte(Faux(13) Xor 1)
                    PassagesRFID.Insert(PassagesRFID.Count - 1, Faux)
                End If
                ChecksumFaux = False
                Return
            End If
            DernierPassage = Trame
            If ChecksumFaux AndAlso Protocole <= 3 Then
                ' Un chiffre du checksum est changé ; le programme redemande le passage.
                Trame = CType(Trame.Clone, Byte())
                Trame(Trame.Length - 4) = CByte(If(Trame(Trame.Length - 4) = 48, 49, 48))
            End If
            ChecksumFaux = False
        End SyncLock
        Emettre(Trame)
    End Sub

    Private Function TramePassage(ByVal Canal As Integer, ByVal Transpondeur As Integer, ByVal Photocellule As Boolean, ByVal t As TimeSpan) As Byte()
        Dim Texte As String

        Select Case Protocole
            Case 0
                ' Canal "1" = BOX ; transpondeur sur 2 chiffres ; checksum = somme - 2017 sur 3 chiffres.
                Texte = "<" & If(Canal = 1, "1", "0") & (Transpondeur Mod 100).ToString("00") & "    " & Heure(t) & " " & New String("0"c, 30)
                Return Enc.GetBytes(Texte & (Somme(Texte, 2) - 2017).ToString("000") & ">" & vbCrLf)

            Case 1, 2
                Texte = "<" & NomCanal(Canal) & " " & If(Photocellule, 255, Transpondeur).ToString("000000") & " " & Heure(t) & " "
                Return Enc.GetBytes(Texte & Somme(Texte, 1).ToString("0000") & ">" & vbCrLf)

            Case 3
                ' Trame en clair, puis mélangée (positions 4 à 28) ; niveau 45 (BCD), réception 18, batterie 1.
                Dim Niveau As Integer = &H45, Reception As Integer = 18, Batterie As Integer = 1
                Dim Clair As String = "<" & If(Transpondeur = 0 AndAlso Not Photocellule, "MAN", NomCanal(Canal)) &
                    If(Photocellule, 255, Transpondeur).ToString("X6") &
                    (Bcd(t.Hours) + Reception + Niveau + Batterie).ToString("X2") &
                    (Bcd(t.Minutes) + Niveau).ToString("X2") &
                    (Bcd(t.Seconds) + Reception).ToString("X2") &
                    (Bcd(t.Milliseconds \ 10) + Reception).ToString("X2") &
                    (t.Milliseconds Mod 10).ToString("X1") &
                    Niveau.ToString("X2") & Batterie.ToString("X1") & Reception.ToString("X2") & "00000"
                Dim Position As Integer() = {5, 18, 10, 20, 16, 27, 4, 11, 21, 6, 24, 12, 17, 13, 23, 7, 26, 14, 9, 25, 22, 8, 15, 19, 28}
                Dim Melange As Char() = Clair.ToCharArray
                For k As Integer = 4 To 28
                    Melange(Position(k - 4)) = Clair(k)
                Next
                Texte = New String(Melange)
                Return Enc.GetBytes(Texte & Somme(Texte, 1).ToString("X4") & ">" & vbCrLf)

            Case 4
                ' "$", type, drapeau, transpondeur (9992 = photocellule), millisecondes, niveau, réception, en hexadécimal.
                Return Enc.GetBytes("$01" & "00" & If(Photocellule, 9992, Transpondeur).ToString("X6") & CInt(t.TotalMilliseconds).ToString("X8") & "40" & "20" & vbCrLf)

            Case 5
                ' Transpondeur 7-10, canal (1-8) en 13, heure 15-26 ; transpondeur 0 = photocellule.
                Return Enc.GetBytes("TN " & (NumeroPassage Mod 10000).ToString("0000") & Transpondeur.ToString("0000") & "  " & (Canal + 1).ToString & " " & Heure(t) & vbCrLf)

            Case 6
                ' Transpondeur 3-6, canal 13-14, heure 16-27 ; l'octet avant LF est ignoré.
                Return Enc.GetBytes("TN " & Transpondeur.ToString("0000") & " " & (NumeroPassage Mod 100000).ToString("00000") & (Canal + 1).ToString("00") & " " & Heure(t) & vbCrLf)

            Case Else
                ' Trame binaire de 15 octets ; octets 12-13 = contrôle (copie du transpondeur).
                Return New Byte() {60, 1, CByte(Transpondeur \ 256), CByte(Transpondeur Mod 256), CByte(t.Hours), CByte(t.Minutes), CByte(t.Seconds),
                    CByte(t.Milliseconds \ 10), CByte(t.Milliseconds Mod 10), 40, 20, 0, CByte(Transpondeur \ 256), CByte(Transpondeur Mod 256), 62}
        End Select
    End Function

    ''' <summary>
    ''' Trame d'état : heure (00:00:00 si arrêté), bruits et niveaux STA/BOX, états des canaux B01-B16.
    ''' </summary>
    Private Function TrameEtat() As Byte()
        Dim t As TimeSpan = TempsCourant()
        Return Enc.GetBytes("[" & t.Hours.ToString("00") & ":" & t.Minutes.ToString("00") & ":" & t.Seconds.ToString("00") & "  05 06 " &
                            Niveaux(0).ToString("00") & " " & Niveaux(1).ToString("00") & " " & New String(EtatCanaux) & "]" & vbCrLf)
    End Function

    Private Function CrcInverse(ByVal o As Byte(), ByVal IndexDebut As Integer, ByVal IndexFin As Integer) As Integer
        Dim Crc As Integer = &HFFFF
        For i As Integer = IndexDebut To IndexFin
            Crc = Crc Xor o(i)
            For b As Integer = 0 To 7
                Crc = If((Crc And 1) = 0, Crc >> 1, (Crc >> 1) Xor &H8408)
            Next
        Next
        Return Crc
    End Function

    Private Function Crc16(ByVal o As IList(Of Byte), ByVal IndexDebut As Integer, ByVal IndexFin As Integer) As Integer
        Dim Crc As Integer = 0
        For i As Integer = IndexDebut To IndexFin
            Crc = Crc Xor (CInt(o(i)) << 8)
            For b As Integer = 0 To 7
                Crc = If((Crc And &H8000) = 0, Crc << 1, (Crc << 1) Xor &H1021) And &HFFFF
            Next
        Next
        Return Crc
    End Function

#End Region

#Region "Firmware"

    ''' <summary>
    ''' Réception du firmware : "1", paquet d'en-tête SOH (nom, taille), paquets STX de 1024 octets
    ''' avec CRC-16, EOT, paquet SOH vide ; CAN annule.
    ''' </summary>
    Private Sub RecevoirFirmware(ByVal Octets As Byte(), ByVal Repondre As Action(Of Byte()))
        If Not Firmware Then
            Firmware = True
            TamponFirmware.Clear()
            FirmwareRecu.Clear()
            Console.WriteLine("Firmware : attente")
            Return
        End If
        TamponFirmware.AddRange(Octets)

        Do While TamponFirmware.Count > 0
            Dim t As List(Of Byte) = TamponFirmware
            Select Case t(0)
                ' Every SOH packet is taken as the file header, or as the closing empty header
                ' when byte 3 is 0. The packet number and its complement in bytes 1 and 2 are not
                ' checked. A 128-byte data packet, which YMODEM allows, would be read here as a
                ' new header.
                Case 1
                    If t.Count < 133 Then Exit Do
                    If Crc16(t, 3, 130) <> t(131) * 256 + t(132) Then
                        Repondre(New Byte() {21})
                    ElseIf t(3) = 0 Then
                        Firmware = False
                        Console.WriteLine("Firmware : " & FirmwareNom & " reçu (" & FirmwareRecu.Count & "/" & FirmwareTaille & " octets)")
                        Repondre(Enc.GetBytes(ChrW(6) & "Programming Completed Successfully!" & vbCrLf))
                    Else
                        Dim Champs As String() = Enc.GetString(t.GetRange(3, 128).ToArray).Split(ChrW(0))
                        FirmwareNom = Champs(0)
                        FirmwareTaille = CInt(Champs(1))
                        Console.WriteLine("Firmware : " & FirmwareNom & ", " & FirmwareTaille & " octets")
                        Repondre(New Byte() {6, 67})
                    End If
                    t.RemoveRange(0, 133)
                Case 2
                    If t.Count < 1029 Then Exit Do
                    ' Bytes 1 and 2 are only checked as a number and its complement, never against
                    ' the expected packet number. A repeated packet is therefore appended a second
                    ' time, whereas a YMODEM receiver discards a duplicate of the previous block.
                    If Crc16(t, 3, 1026) = t(1027) * 256 + t(1028) AndAlso t(1) + t(2) = 255 Then
                        FirmwareRecu.AddRange(t.GetRange(3, Math.Min(1024, FirmwareTaille - FirmwareRecu.Count)))
                        Repondre(New Byte() {6})
                    Else
                        Repondre(New Byte() {21})
                    End If
                    t.RemoveRange(0, 1029)
                ' A single EOT is answered at once with ACK and C, whereas a standard YMODEM
                ' receiver answers the first EOT with NAK and acknowledges only the second.
                Case 4
                    t.RemoveAt(0)
                    Repondre(New Byte() {6, 67})
                Case 24
                    Firmware = False
                    t.Clear()
                    Console.WriteLine("Firmware : annulé (" & FirmwareRecu.Count & " octets reçus)")
                Case Else
                    t.RemoveAt(0)
            End Select
        Loop
    End Sub

#End Region

#Region "Module réseau"

    ''' <summary>
    ''' Menu de configuration du module réseau (TCP) : "Press Enter for Setup Mode", réglages, menu
    ''' (0 serveur, 1 canal 1, 8 quitter sans enregistrer, 9 enregistrer et quitter).
    ''' </summary>
    Private Sub ServirModule(ByVal Client As TcpClient)
        Dim Flux As NetworkStream = Client.GetStream
        Dim Ip As String = ModIp, Masque As String = ModMasque, Passerelle As String = ModPasserelle, IpDistante As String = ModIpDistante
        Dim Vitesse As Integer = ModVitesse, PortLocal As Integer = ModPortLocal, PortDistant As Integer = ModPortDistant
        Dim Ecrire As Action(Of String) = Sub(s)
                                              Dim b As Byte() = Encoding.ASCII.GetBytes(s)
                                              Flux.Write(b, 0, b.Length)
                                          End Sub
        Dim Menu As String = vbCrLf & "Change Setup:" & vbCrLf & "  0 Server" & vbCrLf & "  1 Channel 1" & vbCrLf &
                             "  8 Exit without save" & vbCrLf & "  9 Save and exit" & vbCrLf & "Your choice ? "
        Try
            Console.WriteLine("Module : connexion")
            Ecrire("*** Network module" & vbCrLf & "Press Enter for Setup Mode ")
            LireLigne(Flux)
            Ecrire("*** basic parameters" & vbCrLf & "IP addr " & Ip & ", " &
                   If(Passerelle = "0.0.0.0", "no gateway set", "gateway " & Passerelle) & ",netmask " & Masque & vbCrLf &
                   "*** Channel 1" & vbCrLf & "Baudrate " & Vitesse & ", I/F Mode 4C, Flow 00" & vbCrLf &
                   "Port " & PortLocal.ToString("00000") & vbCrLf & "Remote IP Adr: " & IpDistante & ", Port " & PortDistant.ToString("00000") & vbCrLf & Menu)
            Do
                Select Case LireLigne(Flux)
                    Case "0"
                        Ip = LireIp(Flux, "IP Address : ", Ip)
                        Dim AvecPasserelle As Boolean = LireOuiNon(Flux, "Set Gateway IP Address", Passerelle <> "0.0.0.0")
                        Passerelle = If(AvecPasserelle, LireIp(Flux, "Gateway IP addr ", Passerelle), "0.0.0.0")
                        Ecrire("Netmask: Number of Bits for Host Part (0=default) (" & BitsHote(Masque) & ") ")
                        Dim Bits As String = LireLigne(Flux)
                        If Bits <> "" Then Masque = MasqueDepuisBits(CInt(Bits), Ip)
                        LireOuiNon(Flux, "Change telnet config password", False)
                        Ecrire(Menu)
                    Case "1"
                        Vitesse = LireNombre(Flux, "Baudrate", Vitesse)
                        LireNombre(Flux, "I/F Mode", 0)
                        LireNombre(Flux, "Flow", 0)
                        PortLocal = LireNombre(Flux, "Port No", PortLocal)
                        LireNombre(Flux, "ConnectMode", 0)
                        LireNombre(Flux, "Datagram Type", 1)
                        LireOuiNon(Flux, "Send as Broadcast", False)
                        IpDistante = LireIp(Flux, "Remote IP Address : ", IpDistante)
                        PortDistant = LireNombre(Flux, "Remote Port", PortDistant)
                        LireNombre(Flux, "Pack Cntrl", 0)
                        LireNombre(Flux, "SendChar 1", 0)
                        LireNombre(Flux, "SendChar 2", 0)
                        Ecrire(Menu)
                    Case "8"
                        Ecrire("exiting without save !" & vbCrLf)
                        Console.WriteLine("Module : quitté sans enregistrer")
                        Exit Do
                    Case "9"
                        ModIp = Ip : ModMasque = Masque : ModPasserelle = Passerelle : ModIpDistante = IpDistante
                        ModVitesse = Vitesse : ModPortLocal = PortLocal : ModPortDistant = PortDistant
                        Ecrire("Parameters stored ..." & vbCrLf)
                        Console.WriteLine("Module : enregistré (IP " & Ip & ", masque " & Masque & ", passerelle " & Passerelle & ", " & Vitesse & " bauds, port " & PortLocal & ", distant " & IpDistante & ":" & PortDistant & ")")
                        Exit Do
                    Case Else
                        Ecrire(Menu)
                End Select
            Loop
        Catch ex As IOException
        End Try
        Client.Close()
    End Sub

    ''' <summary>
    ''' Lit une ligne (jusqu'à LF, CR retiré).
    ''' </summary>
    Private Function LireLigne(ByVal Flux As NetworkStream) As String
        Dim Texte As New StringBuilder
        Dim b As Integer = Flux.ReadByte()
        While b <> 10
            If b = -1 Then Throw New IOException("fermé")
            If b <> 13 Then Texte.Append(ChrW(b))
            b = Flux.ReadByte()
        End While
        Return Texte.ToString
    End Function

    ''' <summary>
    ''' Question oui/non : un seul caractère (Y ou N), Entrée garde la valeur proposée.
    ''' </summary>
    Private Function LireOuiNon(ByVal Flux As NetworkStream, ByVal Question As String, ByVal Valeur As Boolean) As Boolean
        Dim b As Byte() = Encoding.ASCII.GetBytes(Question & " (" & If(Valeur, "Y", "N") & ") ? ")
        Flux.Write(b, 0, b.Length)
        Dim c As Integer = Flux.ReadByte()
        If c = 13 Then c = Flux.ReadByte()
        If c = -1 Then Throw New IOException("fermé")
        If c = AscW("Y"c) OrElse c = AscW("y"c) Then Return True
        If c = AscW("N"c) OrElse c = AscW("n"c) Then Return False
        Return Valeur
    End Function

    Private Function LireNombre(ByVal Flux As NetworkStream, ByVal Question As String, ByVal Valeur As Integer) As Integer
        Dim b As Byte() = Encoding.ASCII.GetBytes(Question & " (" & Valeur.ToString("00") & ") ? ")
        Flux.Write(b, 0, b.Length)
        Dim Texte As String = LireLigne(Flux)
        If Texte = "" Then Return Valeur
        Return CInt(Texte)
    End Function

    ''' <summary>
    ''' Adresse saisie octet par octet : "(192) ", puis ".(168) " ... ; Entrée garde l'octet.
    ''' </summary>
    Private Function LireIp(ByVal Flux As NetworkStream, ByVal Question As String, ByVal Valeur As String) As String
        Dim Octets As String() = Valeur.Split("."c)
        For i As Integer = 0 To 3
            Dim b As Byte() = Encoding.ASCII.GetBytes(If(i = 0, Question, ".") & "(" & CInt(Octets(i)).ToString("000") & ") ")
            Flux.Write(b, 0, b.Length)
            Dim Texte As String = LireLigne(Flux)
            If Texte <> "" Then Octets(i) = CInt(Texte).ToString
        Next
        Return String.Join(".", Octets)
    End Function

    Private Function BitsHote(ByVal Masque As String) As Integer
        Dim Valeur As UInteger = 0
        For Each Partie As String In Masque.Split("."c)
            Valeur = (Valeur << 8) Or CUInt(Partie)
        Next
        Dim Bits As Integer = 0
        While Bits < 32 AndAlso (Valeur And (1UI << Bits)) = 0
            Bits += 1
        End While
        Return Bits
    End Function

    ''' <summary>
    ''' Masque depuis le nombre de bits de la partie hôte ; 0 = masque par défaut de la classe de l'adresse.
    ''' </summary>
    Private Function MasqueDepuisBits(ByVal Bits As Integer, ByVal Ip As String) As String
        If Bits = 0 Then
            Dim Premier As Integer = CInt(Ip.Split("."c)(0))
            Bits = If(Premier < 128, 24, If(Premier < 192, 16, 8))
        End If
        Dim Valeur As UInteger = If(Bits >= 32, 0UI, UInteger.MaxValue << Bits)
        Return ((Valeur >> 24) And 255UI) & "." & ((Valeur >> 16) And 255UI) & "." & ((Valeur >> 8) And 255UI) & "." & (Valeur And 255UI)
    End Function

#End Region

End Module
