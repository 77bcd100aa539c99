Imports Syvivex.Connexion
Imports Syvivex.Fonctions
Imports System.Text
Imports System.Globalization
Imports System.Collections.Generic
Imports System.Timers
Imports System.Threading
Imports System.IO
Imports System.IO.Ports

Namespace Chronometre

''' <summary>
''' Classe gérant les protocoles de communication du chronomètre.
''' </summary>
Public Class Systeme

#Region "Types"

    ''' <summary>
    ''' Enumération des canaux du chronomètre.
    ''' </summary>
    Public Enum EnumCanalSyvivex As Byte
        ''' <summary>
        ''' Values 0 to 17 double as indexes into the per-channel arrays; the parsers put STA at 0,
        ''' BOX at 1 and each numbered loop at its number plus one.
        ''' </summary>
        STA
        BOX
        B01
        B02
        B03
        B04
        B05
        B06
        B07
        B08
        B09
        B10
        B11
        B12
        B13
        B14
        B15
        B16
    End Enum

    ''' <summary>
    ''' Enumération des commandes envoyées au chronomètre.
    ''' </summary>
    Public Enum EnumCommande
        ''' <summary>
        ''' ObtenirCodage turns each command into bytes only for the protocols listed in its case;
        ''' for any other protocol it returns Nothing and EnvoyerCommande sends nothing. Side
        ''' effects such as Arreter releasing held passages still run in that case.
        ''' </summary>
        Demarrer

        ''' <summary>
        ''' When this command is sent, EnvoyerCommande also releases every passage still held for
        ''' missing-transponder pairing, whether or not any bytes went out.
        ''' </summary>
        Arreter

        ''' <summary>
        ''' Demande l'état du chronomètre (receuillit état).
        ''' </summary>
        Etat

        ''' <summary>
        ''' Accuse réception du passage.
        ''' </summary>
        Acquitter

        ''' <summary>
        ''' Demande le dernier passage en mémoire.
        ''' </summary>
        DernierPassage

        ''' <summary>
        ''' Needs a TimeSpan argument; ObtenirCodage sends its hours, minutes and seconds as raw
        ''' byte values.
        ''' </summary>
        HeureJour
        ''' <summary>
        ''' Needs a Date argument; the day, month and two-digit year are sent followed by a CRC.
        ''' </summary>
        DateJour

        ''' <summary>
        ''' DemarrerCH and ArreterCH use the same bytes that Demarrer and Arreter use for the RFID
        ''' protocol, but are encoded only for the wired Syvivex protocols. Unlike Demarrer,
        ''' DemarrerCH does not reset the runtime state, and ArreterCH does not release held
        ''' passages.
        ''' </summary>
        DemarrerCH
        ArreterCH

        ''' <summary>
        ''' Régler le niveau du mode STA.
        ''' </summary>
        NiveauSTA
        ''' <summary>
        ''' Takes an Integer level. It is sent as two ASCII digits, exactly like NiveauSTA, so only
        ''' 0 to 99 fit.
        ''' </summary>
        NiveauBOX

        ''' <summary>
        ''' Permet d'activer ou désactiver la boucle distante.
        ''' </summary>
        BoucleDistant
        ''' <summary>
        ''' Sent as fixed bytes; any Argument is ignored.
        ''' </summary>
        NiveauBoucleDistant

        ''' <summary>
        ''' Also encoded for AmbTranx, unlike most of the wired Syvivex commands.
        ''' </summary>
        LireConfiguration
        ''' <summary>
        ''' The bytes come from Configuration.ObtenirCodage, with a CRC written at offsets 30 and
        ''' 31, so that encoding must be at least 32 bytes long.
        ''' </summary>
        EcrireConfiguration
        ''' <summary>
        ''' The bytes come from Configuration.ConfigurationIp.ObtenirCodage, with a CRC written at
        ''' offsets 19 and 20.
        ''' </summary>
        EcrireConfigurationIp

        ''' <summary>
        ''' Sent as fixed bytes; Argument is unused.
        ''' </summary>
        GpsBoucleDistant
        NiveauBoucleDistant1
        NiveauBoucleDistant2

        ''' <summary>
        ''' This command and the RFID settings that follow are encoded only for the two
        ''' SyvivexDistantRFID protocols.
        ''' </summary>
        ProtocoleDistantSyvivex
        ProtocoleDistantWP26
        ProtocoleDistantWP27
        ''' <summary>
        ''' Takes an Integer channel from 1 to 8; any other value is sent as 1.
        ''' </summary>
        NumeroCanalWP26WP27

        ''' <summary>
        ''' The three antenna-mode commands carry fixed byte frames for the RFID protocols only.
        ''' </summary>
        Mode1Antenne
        Mode2Antennes
        Mode4Antennes

        ''' <summary>
        ''' Active ou désactive le relais 1.
        ''' </summary>
        [Relais1]

        ''' <summary>
        ''' Active ou désactive le relais 2.
        ''' </summary>
        [Relais2]
    End Enum

    ''' <summary>
    ''' Enumération de l'état de la connexion.
    ''' </summary>
    Public Enum EnumConnexion
        ''' <summary>
        ''' Systeme_ConnexionChange converts the TCP client's own connection state to this type by
        ''' numeric value, so the members must stay in the same order as that enumeration.
        ''' </summary>
        Deconnecte
        ConnexionEnCours
        Connecte
    End Enum

    ''' <summary>
    ''' Enumération des étapes du téléchargement du firmware.
    ''' </summary>
    Public Enum EnumEtapeFirmware
        ''' <summary>
        ''' MiseAJourFirmware sets the stage under _SyncObjet before each send, and
        ''' DonneesRecuesMiseAJourFirmware reads it to know which reply should release
        ''' _SignalFirmware. In the Initialisation stage the receive side discards everything.
        ''' </summary>
        Initialisation
        ''' <summary>
        ''' Expects a single ACK byte after each data packet.
        ''' </summary>
        AttenteACK
        ''' <summary>
        ''' Expects ACK immediately followed by CODE_ASCII_C, both after the header packet and after
        ''' the end-of-transfer byte.
        ''' </summary>
        AttenteACK_C
        ''' <summary>
        ''' Expects an ACK in a buffer that also contains the completion text.
        ''' </summary>
        AttenteACK_Resultat
    End Enum

    ''' <summary>
    ''' Enumération des étapes pour la lecture de la configuration Ethernet.
    ''' </summary>
    Public Enum EnumEtapeModuleEthernet

        'Etapes de lecture
        LantronixConnexion = -2
        ''' <summary>
        ''' The negative stages are internal waiting states. The non-negative values are the menu
        ''' numbers themselves, because the session sends CInt of the current stage followed by CR
        ''' LF as the menu choice.
        ''' </summary>
        LantronixAttenteMenu = -1

        'Choix dans le menu 
        LantronixChoix0 = 0
        ''' <summary>
        ''' A write session steps through AttenteMenu, Choix0, Choix1 and Choix9 in that order, one
        ''' step per menu prompt; a read session goes straight to Choix8 after parsing.
        ''' </summary>
        LantronixChoix1 = 1

        'Menu Channel 1
        LantronixChoix8 = 8

        'Sauvegarder réglages
        LantronixChoix9 = 9
    End Enum

    ''' <summary>
    ''' Enumération de l'état des canaux.
    ''' </summary>
    Public Enum EnumEtatCanal
        ''' <summary>
        ''' Chronomètre arrêté.
        ''' </summary>
        Arrete

        ''' <summary>
        ''' Chronomètre démarré.
        ''' </summary>
        Demarre

        ''' <summary>
        ''' Etat inconnu.
        ''' </summary>
        Inconnu
    End Enum

    ''' <summary>
    ''' Enumération des protocoles de communication.
    ''' </summary>
    Public Enum EnumProtocole
        ''' <summary>
        ''' ToString indexes ListeProtocole by this enumeration's value, so the display strings must
        ''' stay in the same order as these members.
        ''' </summary>
        SyvivexV1
        Syvivex9600
        Syvivex19200
        SyvivexFFM
        AmbTranx
        TagHeuerCP520
        TagHeuerCP540

        ''' <summary>
        ''' OuvrirConnexion opens these at 19200 and 9600 baud respectively. Only
        ''' SyvivexDistantRFID19200 has a receive branch in TraiterBuffer and is polled by the
        ''' timer.
        ''' </summary>
        SyvivexDistantRFID19200
        SyvivexDistantRFID9600
    End Enum

#End Region

#Region "Champs"

    ''' <summary>
    ''' Guards _PassageEnAttente, which the receive handlers and the timer thread share, and
    ''' _EtapeFirmware, which the update worker and the receive side share.
    ''' </summary>
    Private _SyncObjet As New Object

    '   ___
    ' /     \     
    '|Port   |
    'Série   |
    'ou|  (  |   
    'Réseau  |   -
    ' \ ___ /
    '
    'Ressource interfacée avec l'extérieur
    Private WithEvents _SerialPort As Syvivex.Connexion.SerialPort
    ''' <summary>
    ''' At most one of _SerialPort, _UdpClient and _TcpClient is set at a time, because every
    ''' OuvrirConnexion calls FermerConnexion first. AppliquerEncodage, EnvoyerDonnees and ToString
    ''' test them in the order serial, UDP, TCP.
    ''' </summary>
    Private WithEvents _UdpClient As UdpClient
    Private WithEvents _TcpClient As TcpClient

    ''' <summary>
    ''' Permet de faire périodiquement des tâches (demande d'état automatique, chronomètres distants en RFID).
    ''' </summary>
    Private WithEvents _Timer As System.Timers.Timer
    ''' <summary>
    ''' Recomputed on every tick. It stays True only while some feature still needs ticking;
    ''' otherwise the one-shot timer is left stopped.
    ''' </summary>
    Private _TimerActif As Boolean

#Region "Configuration"

    ''' <summary>
    ''' Selects the line settings in OuvrirConnexion, the parser in TraiterBuffer, the field layout
    ''' in ObtenirPassage and the bytes in ObtenirCodage.
    ''' </summary>
    Private _Protocole As EnumProtocole
    ''' <summary>
    ''' Applied to the open transport and used to turn frames into text. It is also used for
    ''' text-based status requests and by the passage log writer, which takes the encoding current
    ''' when the log is opened.
    ''' </summary>
    Private _Encodage As Encoding
    Private _Connexion As EnumConnexion
    ''' <summary>
    ''' When True, ObtenirPassage also stamps each passage with today's date plus the decoded time.
    ''' </summary>
    Private _TempsCourseHeureJour As Boolean
    Private _AutoriserEnvoi As Boolean
    ''' <summary>
    ''' _AutoriserEnvoi gates every command send. _AutoriserReception gates passage handling in the
    ''' parsers; status frames are processed either way.
    ''' </summary>
    Private _AutoriserReception As Boolean
    ''' <summary>
    ''' Together with _DetecterTranspondeursManques, this makes ObtenirPassage clear the passage's
    ''' EnvoyerAcquittement flag, which in turn makes NouveauPassageRecu send Acquitter.
    ''' </summary>
    Private _AcquittementAutomatique As Boolean
    Private _EtatAutomatique As Boolean
    ''' <summary>
    ''' Time of the last automatic state request. Initialisation resets it to MinValue, so the first
    ''' tick afterwards sends a request at once.
    ''' </summary>
    Private _DateHeureEtatAutomatique As DateTime

    ''' <summary>
    ''' Tableau contenant le temps d'attente maximum s'il manque un transpondeur ou une photo-cellule.
    ''' </summary>
    Private _TempsTranspondeursManques As Integer()
    ''' <summary>
    ''' Enables holding passages so that a transponder read and a photocell hit on the same channel
    ''' can be merged by ObtenirPassageEnAttente.
    ''' </summary>
    Private _DetecterTranspondeursManques As Boolean

#End Region

#Region "Etat"

    ''' <summary>
    ''' Decoder clock from the last status frame; ObtenirEtatSyvivex treats zero as stopped.
    ''' </summary>
    Private _Temps As TimeSpan
    ''' <summary>
    ''' Every per-channel array holds 18 entries, indexed by EnumCanalSyvivex.
    ''' </summary>
    Private _BruitCanal As Byte()
    ''' <summary>
    ''' Sensitivity per channel; ObtenirEtatSyvivex fills it for STA and BOX only.
    ''' </summary>
    Private _NiveauCanal As Byte()
    ''' <summary>
    ''' Not reset by Initialisation, so channel states survive a reconnection until the next status
    ''' frame arrives.
    ''' </summary>
    Private _EtatCanal As EnumEtatCanal()
    Private _DernierPassage As String()
    Private _EstChronometreDistant As Boolean
    ''' <summary>
    ''' Keeps RFID polling to one request at a time. The timer sends DernierPassage only while this
    ''' is True and clears it. It is set again by an RFID Acquitter, by a receive buffer with no
    ''' accepted passage, and by any connection change.
    ''' </summary>
    Private _InterrogerChronometreRFID As Boolean

#End Region

#Region "Observateur"

    ''' <summary>
    ''' Passage log: each accepted frame is appended as text through _swPassageRecu, which writes
    ''' over _fsPassageRecu.
    ''' </summary>
    Private _FichierPassageRecu As String
    Private _AutoFlushPassageRecu As Boolean
    Private _fsPassageRecu As FileStream
    Private _swPassageRecu As StreamWriter
    ''' <summary>
    ''' Raw log: each newly reported block of received bytes is appended directly to
    ''' _fsDonneesRecues.
    ''' </summary>
    Private _FichierDonneesRecues As String
    Private _AutoFlushDonneesRecues As Boolean
    Private _fsDonneesRecues As FileStream

#End Region

    ''' <summary>
    ''' Compteur d'erreurs de checksum.
    ''' </summary>
    Private _CompteurNoAck As Integer

    ''' <summary>
    ''' Tableau des passages reçus mais pas encore envoyés suite à la détection des transpondeurs manquants.
    ''' </summary>
    Private _PassageEnAttente As List(Of EventArgsPassage)

#Region "Champs Firmware"

    ''' <summary>
    ''' Path read by the update worker; it is set before the worker is queued.
    ''' </summary>
    Private _FichierFirmware As String
    ''' <summary>
    ''' While True, TraiterBuffer sends every received buffer to DonneesRecuesMiseAJourFirmware
    ''' instead of the passage parsers.
    ''' </summary>
    Private _MiseAJourEnCours As Boolean
    ''' <summary>
    ''' Set in the worker's Finally block. It tells the Ethernet module session that closes
    ''' afterwards that the transfer phase is over and the completion event is due.
    ''' </summary>
    Private _MiseAJourFirmware As Boolean
    ''' <summary>
    ''' Success of the transfer, taken from the final wait for the completion text.
    ''' </summary>
    Private _MiseAJourTermineeAvecSucces As Boolean
    ''' <summary>
    ''' Polled by the worker before each data packet.
    ''' </summary>
    Private _AnnulerMiseAJourFirmware As Boolean
    ''' <summary>
    ''' The receive side sets it when the awaited reply arrives; the worker waits on it for at most
    ''' 5 seconds per step.
    ''' </summary>
    Private _SignalFirmware As AutoResetEvent
    Private _EtapeFirmware As EnumEtapeFirmware
    ''' <summary>
    ''' Serial port name saved so that the same port can be reopened at the update speed.
    ''' </summary>
    Private _PortSerieSauv As String

#End Region


    ''' <summary>
    ''' Filled by DonneesRecuesSyvivex from a 57-byte block that starts with three bytes of 43, and
    ''' encoded back into a frame by the EcrireConfiguration command.
    ''' </summary>
    Private _Configuration As Configuration

#Region "Champs Lantronix"

    ''' <summary>
    ''' Separate text session to the Ethernet module's setup menu. It is opened on port 9999 of the
    ''' UDP peer's address and driven by _TcpClientModuleEthernet_DonneesRecues.
    ''' </summary>
    Private WithEvents _TcpClientModuleEthernet As TcpClient
    ''' <summary>
    ''' Current step of the menu dialogue.
    ''' </summary>
    Private _EtapeModuleEthernet As EnumEtapeModuleEthernet
    ''' <summary>
    ''' True for a read session, which parses the displayed settings; False for a write session,
    ''' which answers prompts.
    ''' </summary>
    Private _LireModuleEthernet As Boolean
    ''' <summary>
    ''' Set when the module reports its parameters stored or reports exiting without save; read when
    ''' the session closes.
    ''' </summary>
    Private _ModuleEthernetConfigurationTermineeAvecSucces As Boolean
    ''' <summary>
    ''' Values to write, or values read back. In a write session, any field found at zero or empty
    ''' is answered with a bare CR LF, which keeps the module's current value.
    ''' </summary>
    Private _ConfigurationModuleEthernet As ConfigurationModuleEthernet

#End Region

#End Region

#Region "Evènements"

    ''' <summary>
    ''' Lors de la réception d'un passage.
    ''' </summary>
    Public Event PassageRecu(ByVal Sender As Object, ByVal e As EventArgsPassage)

    ''' <summary>
    ''' Lors de l'obtention de l'état du chronomètre.
    ''' </summary>
    Public Event EtatRecu(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Lors de la réception de données.
    ''' </summary>
    ''' <param name="Sender">Objet à l'origien de l'événement.</param>
    Public Event DonneesRecues(ByVal Sender As Object, ByVal e As EventArgsDonneesRecues)

    ''' <summary>
    ''' Lors du changement de l'état de la connexion.
    ''' </summary>
    Public Event ConnexionChange(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Lors de la réception de la configuration.
    ''' </summary>
    Public Event ConfigurationRecue(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Lors de la mise à jour du firmware.
    ''' </summary>
    Public Event MiseAJourProgression(ByVal Sender As Object, ByVal e As EventArgsMiseAJourProgression)

    ''' <summary>
    ''' Lors de la fin de la mise à jour du firmware.
    ''' </summary>
    Public Event MiseAJourTerminee(ByVal Sender As Object, ByVal e As EventArgsMiseAJourTerminee)

    ''' <summary>
    ''' Lors de la fin de la lecture de la configuration Ethernet.
    ''' </summary>
    Public Event LireConfigurationModuleEthernetTerminee(ByVal Sender As Object, ByVal e As EventArgsConfigurationModuleEthernet)

    ''' <summary>
    ''' Lors de la fin de l'écriture de la configuration Ethernet.
    ''' </summary>
    Public Event EcrireConfigurationModuleEthernetTerminee(ByVal Sender As Object, ByVal e As EventArgsConfigurationModuleEthernet)

#End Region

#Region "Constantes Syvivex V1"

    ''' <summary>
    ''' Nombre de canaux sur le chronomètre.
    ''' </summary>
    Private Const NB_CANAUX As Integer = 18

    ''' <summary>
    ''' Markers used by the firmware transfer: SOH starts the 128-byte header packets, STX the
    ''' 1024-byte data packets, EOT ends the file, and CAN aborts. ACK, or ACK followed by C, is the
    ''' awaited reply.
    ''' </summary>
    Private Const CODE_ASCII_SOH As Byte = 1

    Private Const CODE_ASCII_STX As Byte = 2

    Private Const CODE_ASCII_EOT As Byte = 4

    Private Const CODE_ASCII_ACK As Byte = 6

    Private Const CODE_ASCII_CAN As Byte = 24

    ''' <summary>
    ''' Also part of the end-of-message marker that DonneesRecuesSyvivexRFID looks for.
    ''' </summary>
    Private Const CODE_ASCII_C As Byte = 67

    ''' <summary>
    ''' Sent alone to start a firmware transfer, and also used inside several RFID command frames.
    ''' </summary>
    Private Const CODE_ASCII_1 As Byte = 49

    ''' <summary>
    ''' Only one protocol also ends a frame on CR; every other parser ends a frame on LF.
    ''' </summary>
    Private Const CODE_ASCII_CR As Byte = 13

    Private Const CODE_ASCII_LF As Byte = 10

#End Region

#Region "Accesseurs - Mutateurs"

    ''' <summary>
    ''' Obtient la liste des protocoles.
    ''' </summary>
    Public Shared ReadOnly Property ListeProtocole As String()
        Get
            ' ToString indexes this array by EnumProtocole value, so entry n must name the
            ' protocol whose value is n; for example, SyvivexFFM (3) is shown with the fourth
            ' string.
            Return New String() { _
                "Syvivex", _
                "Syvivex (9600)", _
                "Syvivex (19200)", _
                "Syvivex FFM (19200)", _
                "AMB Tranx", _
                "TAG Heuer CP 520", _
                "TAG Heuer CP 540", _
                "Syvivex Distant RFID (19200)", _
                "Syvivex Distant RFID (9600)"}
        End Get
    End Property

    ''' <summary>
    ''' Obtient l'état de la connexion avec le chronomètre.
    ''' </summary>
    Public ReadOnly Property Connexion As EnumConnexion
        Get
            Return _Connexion
        End Get
    End Property

    Public ReadOnly Property EstConnexionEthernet As Boolean
        Get
            ' True for both transports opened by the network overload of OuvrirConnexion, whatever
            ' the protocol.
            If (_UdpClient IsNot Nothing OrElse _TcpClient IsNot Nothing) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Raises ConnexionChange only when the value actually changes, so repeated Deconnecte settings
    ''' from FermerConnexion notify subscribers once.
    ''' </summary>
    Private WriteOnly Property ChangementConnexion As EnumConnexion
        Set(ByVal Value As EnumConnexion)
            If (_Connexion <> Value) Then
                _Connexion = Value
                RaiseEvent ConnexionChange(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Obtient la valeur déterminant si le chronomètre en mode microphone est un modèle distant.
    ''' Dans ce cas, un passage (transpondeur + photocellule) peut arriver en retard.
    ''' </summary>
    Public ReadOnly Property EstChronometreDistant As Boolean
        Get
            Return _EstChronometreDistant
        End Get
    End Property

    ''' <summary>
    ''' Obtient ou modifie l'encodage des données.
    ''' </summary>
    Public Property Encodage As System.Text.Encoding
        Get
            Return _Encodage
        End Get
        Set(ByVal Value As System.Text.Encoding)
            _Encodage = Value
            ' Pushes the new encoding to whichever transport is open; the next OuvrirConnexion
            ' applies it again to the new transport.
            AppliquerEncodage()
        End Set
    End Property

    ''' <summary>
    ''' Obtient le protocole de communication.
    ''' </summary>
    Public ReadOnly Property Protocole As EnumProtocole
        Get
            Return _Protocole
        End Get
    End Property

    ''' <summary>
    ''' Obtient les informations concernant le chronomètre.
    ''' </summary>
    Public ReadOnly Property Configuration As Configuration
        Get
            Return _Configuration
        End Get
    End Property

    Public ReadOnly Property ConfigurationModuleEthernet As ConfigurationModuleEthernet
        Get
            Return _ConfigurationModuleEthernet
        End Get
    End Property

    ''' <summary>
    ''' Obtient ou définit le mode temps de course.
    ''' </summary>
    Public Property TempsCourseHeureJour As Boolean
        Get
            Return _TempsCourseHeureJour
        End Get
        Set(ByVal Value As Boolean)
            _TempsCourseHeureJour = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtient ou définit la valeur déterminant si l'envoi de commande au décodeur est autorisé.
    ''' </summary>
    Public Property AutoriserEnvoi As Boolean
        Get
            Return _AutoriserEnvoi
        End Get
        Set(ByVal Value As Boolean)
            _AutoriserEnvoi = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtient ou définit la valeur déterminant si la réception de données venant du décodeur est autorisée.
    ''' </summary>
    Public Property AutoriserReception As Boolean
        Get
            Return _AutoriserReception
        End Get
        Set(ByVal Value As Boolean)
            _AutoriserReception = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtient le fichier contenant la liste des passages.
    ''' </summary>
    Public ReadOnly Property FichierPassageRecu As String
        Get
            Return _FichierPassageRecu
        End Get
    End Property

    ''' <summary>
    ''' Obtient le fichier contenant la liste des données brutes.
    ''' </summary>
    Public ReadOnly Property FichierDonneesRecues As String
        Get
            Return _FichierDonneesRecues
        End Get
    End Property

#Region "Etat"

    ''' <summary>
    ''' Obtient le temps sur l'horloge intégrée du décodeur.
    ''' </summary>
    Public ReadOnly Property Temps As TimeSpan
        Get
            Return _Temps
        End Get
    End Property

    ''' <summary>
    ''' Obtient ou définit la valeur déterminant si l'acquittement automatique est activé.
    ''' </summary>
    Public Property AcquittementAutomatique As Boolean
        Get
            Return _AcquittementAutomatique
        End Get
        Set(ByVal Value As Boolean)
            _AcquittementAutomatique = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtient ou définit la valeur déterminant si l'obtention automatique de l'état du chronomètre est activée.
    ''' </summary>
    Public Property EtatAutomatique As Boolean
        Get
            Return _EtatAutomatique
        End Get
        Set(ByVal Value As Boolean)
            _EtatAutomatique = Value
            If _EtatAutomatique Then
                ' Only starts the timer. After the flag is turned off, the next tick leaves
                ' _TimerActif False for this feature, so the timer stops unless something else
                ' keeps it running.
                _Timer.Start()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Obtient le niveau de bruit d'un canal.
    ''' </summary>
    Default Public ReadOnly Property BruitCanal(ByVal IndexCanal As Integer) As Byte
        Get
            ' IndexCanal follows EnumCanalSyvivex (0 to 17); any other value throws
            ' IndexOutOfRangeException.
            Return _BruitCanal(IndexCanal)
        End Get
    End Property

    ''' <summary>
    ''' Obtient la sensibilité du capteur du canal.
    ''' </summary>
    Public ReadOnly Property NiveauCanal(ByVal IndexCanal As Integer) As Byte
        Get
            Return _NiveauCanal(IndexCanal)
        End Get
    End Property

    ''' <summary>
    ''' Obtient l'état du canal.
    ''' </summary>
    Public ReadOnly Property EtatCanal(ByVal IndexCanal As Integer) As EnumEtatCanal
        Get
            Return _EtatCanal(IndexCanal)
        End Get
    End Property

    ''' <summary>
    ''' Obtient ou définit la valeur determinant si les transpondeurs manquants sont détectés.
    ''' </summary>
    Public Property DetecterTranspondeursManques As Boolean
        Get
            Return _DetecterTranspondeursManques
        End Get
        Set(value As Boolean)
            _DetecterTranspondeursManques = value
            If _DetecterTranspondeursManques Then
                ' Turning this off does not drop held passages: the next tick calls
                ' ObtenirPassageEnAttente with Forcer True and raises them all.
                _Timer.Start()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Obtient ou définit le délai avant de considérer qu'un transpondeur est manquant.
    ''' </summary>
    Public Property TempsTranspondeursManques(ByVal IndexCanal As Integer) As Integer
        Get
            ' Delay in milliseconds for each channel. A value of 0 disables holding for that
            ' channel, so its passages are raised at once.
            Return _TempsTranspondeursManques(IndexCanal)
        End Get
        Set(ByVal value As Integer)
            _TempsTranspondeursManques(IndexCanal) = value
        End Set
    End Property

#End Region

#End Region

#Region "Routines"

    ''' <summary>
    ''' Creates the per-channel arrays before Initialisation clears them, and sets the defaults:
    ''' Syvivex19200, Windows-1252 text, sending and receiving allowed, all automatic features off.
    ''' </summary>
    Public Sub New()
        ' NB_CANAUX matches the number of EnumCanalSyvivex values.
        _BruitCanal = New Byte(NB_CANAUX - 1) {}
        _NiveauCanal = New Byte(NB_CANAUX - 1) {}
        _EtatCanal = New EnumEtatCanal(NB_CANAUX - 1) {}
        _DernierPassage = New String(NB_CANAUX - 1) {}
        _TempsTranspondeursManques = New Integer(NB_CANAUX - 1) {}
        _Configuration = New Configuration
        _SerialPort = Nothing
        _UdpClient = Nothing
        _TcpClient = Nothing
        _PassageEnAttente = New List(Of EventArgsPassage)

#Region "Configuration"

        _Connexion = EnumConnexion.Deconnecte
        _Protocole = EnumProtocole.Syvivex19200
        ' Code page 1252 is used for every frame decoded with _Encodage until the Encodage
        ' property is set.
        _Encodage = System.Text.Encoding.GetEncoding(1252)
        _TempsCourseHeureJour = False
        _AutoriserEnvoi = True
        _AutoriserReception = True
        _AcquittementAutomatique = False
        _EtatAutomatique = False
        _DetecterTranspondeursManques = False
        Array.Clear(_TempsTranspondeursManques, 0, NB_CANAUX)

#End Region

        _FichierPassageRecu = ""
        _AutoFlushPassageRecu = False
        _fsPassageRecu = Nothing
        _swPassageRecu = Nothing
        _FichierDonneesRecues = ""
        _AutoFlushDonneesRecues = False
        _fsDonneesRecues = Nothing
        _TailleDonneesRecues = 0
        ' One-shot 100 ms timer; _Timer_Elapsed restarts it only when _TimerActif shows that
        ' something still needs ticking.
        _Timer = New Timers.Timer(100)
        _Timer.AutoReset = False
        _TimerActif = False

#Region "Firmware"

        _FichierFirmware = ""
        _MiseAJourEnCours = False
        _MiseAJourFirmware = False
        _MiseAJourTermineeAvecSucces = False
        _AnnulerMiseAJourFirmware = False
        ' Starts unsignalled; each Set by the receive side releases exactly one WaitOne in the
        ' worker.
        _SignalFirmware = New AutoResetEvent(False)
        _EtapeFirmware = EnumEtapeFirmware.Initialisation
        _PortSerieSauv = ""

#End Region


        ' Initialisation is shared with FermerConnexion and the Demarrer command, so runtime state
        ' is reset the same way on every path.
        Initialisation()
    End Sub

    ''' <summary>
    ''' Resets runtime state only: not the settings, not _EtatCanal, and not the per-channel delays.
    ''' A caller that needs the held passages must take them out before this clears
    ''' _PassageEnAttente, as FermerConnexion does.
    ''' </summary>
    Private Sub Initialisation()
        _PassageEnAttente.Clear()

        _DateHeureEtatAutomatique = DateTime.MinValue
        _CompteurNoAck = 0
        _Temps = TimeSpan.Zero
        _EstChronometreDistant = False
        ' Set to True so the timer polls an RFID unit immediately after a reset.
        _InterrogerChronometreRFID = True

        Array.Clear(_BruitCanal, 0, NB_CANAUX)
        Array.Clear(_NiveauCanal, 0, NB_CANAUX)
        Array.Clear(_DernierPassage, 0, NB_CANAUX)
    End Sub

    ''' <summary>
    ''' Met à jour l'encodage pour la connection en cours.
    ''' </summary>
    Private Sub AppliquerEncodage()
        ' Tests the transports in the same order as EnvoyerDonnees; only the open one receives the
        ' encoding.
        If _SerialPort IsNot Nothing Then
            _SerialPort.Encoding = _Encodage
        ElseIf _UdpClient IsNot Nothing Then
            _UdpClient.Encodage = _Encodage
        ElseIf _TcpClient IsNot Nothing Then
            _TcpClient.Encodage = _Encodage
        End If
    End Sub

#Region "Connexion"

    ''' <summary>
    ''' Closes any existing link first, logging but otherwise ignoring a failure there, so switching
    ''' port or protocol never leaves two transports open. The connection state is not set here; it
    ''' follows from the port's ConnexionChange event, which Systeme_ConnexionChange handles.
    ''' </summary>
    Public Sub OuvrirConnexion(ByVal PortSerie As String, ByVal Protocole As EnumProtocole)
        Try
            Me.FermerConnexion()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Try
            ' _Protocole is set before the port opens, so data that arrives at once is parsed with
            ' the new protocol.
            _Protocole = Protocole

            _SerialPort = New Syvivex.Connexion.SerialPort
            AppliquerEncodage()

            'Ouvre la connexion
            Select Case _Protocole
                Case EnumProtocole.SyvivexV1, EnumProtocole.AmbTranx
                    ' SyvivexV1 and AmbTranx open at 9600 baud, 8 data bits, no parity and two
                    ' stop bits; no other protocol uses two stop bits.
                    Me._SerialPort.OuvrirConnexion(PortSerie, 9600, Parity.None, 8, StopBits.Two)

                Case EnumProtocole.Syvivex9600, EnumProtocole.TagHeuerCP520, EnumProtocole.TagHeuerCP540, EnumProtocole.SyvivexDistantRFID9600
                    Me._SerialPort.OuvrirConnexion(PortSerie, 9600, Parity.None, 8, StopBits.One)

                Case EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM, EnumProtocole.SyvivexDistantRFID19200
                    Me._SerialPort.OuvrirConnexion(PortSerie, 19200, Parity.None, 8, StopBits.One)
            End Select
        Catch ex As Exception
            ' A failure to open propagates to the caller without being logged, unlike in the
            ' network overload.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The local _Connexion shadows the field, so the new state reaches the field only through
    ''' ChangementConnexion, which also raises the event.
    ''' </summary>
    Public Sub OuvrirConnexion(ByVal AdresseDistante As String, ByVal PortDistant As Integer, ByVal Protocole As EnumProtocole, Optional ByVal AdresseLocale As String = "", Optional ByVal PortLocal As Integer = 0)
        Dim _Connexion As EnumConnexion

        Try
            Me.FermerConnexion()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Try
            _Protocole = Protocole

            Select Case _Protocole
                ' Syvivex variants go over UDP. AmbTranx and SyvivexV1 have no branch here, so
                ' no transport is opened for them.
                Case EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM, EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                    ' A local port of 0 means none was chosen, and the code falls back to 2008.
                    If PortLocal = 0 Then
                        PortLocal = 2008
                    End If
                    _UdpClient = New UdpClient
                    AppliquerEncodage()
                    _UdpClient.OuvrirConnexion(PortLocal, AdresseLocale, AdresseDistante, PortDistant)

                    ' The UDP connected state is read right after opening and published here,
                    ' rather than awaited from an event.
                    If _UdpClient.Connecte Then
                        _Connexion = EnumConnexion.Connecte
                    Else
                        _Connexion = EnumConnexion.Deconnecte
                    End If

                    _InterrogerChronometreRFID = True

                    If _Connexion = EnumConnexion.Connecte Then
                        ' Starts the timer so automatic state requests and RFID polling resume on
                        ' the new link.
                        _Timer.Start()
                    End If
                    Me.ChangementConnexion = _Connexion

                Case EnumProtocole.TagHeuerCP520, EnumProtocole.TagHeuerCP540
                    _TcpClient = New TcpClient
                    AppliquerEncodage()
                    ' The TCP connection state arrives later through ConnexionChange, so it is not
                    ' set here.
                    _TcpClient.OuvrirConnexion(AdresseDistante, PortDistant, 3)
            End Select
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Tears down whichever transport is open, releases every held passage and resets runtime
    ''' state. The held passages are taken out before Initialisation empties the list and raised
    ''' after it, so the reset loses none. Both OuvrirConnexion overloads call this, as does
    ''' Systeme_ConnexionChange when a transport reports a disconnection.
    ''' </summary>
    Public Sub FermerConnexion()
        Dim PassageAEnvoyer As EventArgsPassage() = Nothing

        Try
            If _SerialPort IsNot Nothing Then
                _SerialPort.FermerConnexion()
            End If
            _SerialPort = Nothing

            If _UdpClient IsNot Nothing Then
                _UdpClient.FermerConnexion()
            End If
            _UdpClient = Nothing

            If _TcpClient IsNot Nothing Then
                _TcpClient.FermerConnexion()
            End If
            _TcpClient = Nothing

            PassageAEnvoyer = ObtenirPassageEnAttente(True)

            ' Forgets the count of bytes already reported by TraiterBuffer, since the next
            ' transport starts with an empty buffer.
            _TailleDonneesRecues = 0
            Initialisation()

            EnvoyerPassagesEnAttente(PassageAEnvoyer)

            Me.ChangementConnexion = EnumConnexion.Deconnecte
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Throw
        End Try
    End Sub

#End Region

#Region "Gestion Evènements"

    ''' <summary>
    ''' Shared handler for all three transports; the sender's exact type decides which one is read.
    ''' A Deconnecte result goes through FermerConnexion, which clears the transport and publishes
    ''' the state; any other state is published through ChangementConnexion, and Connecte also
    ''' restarts the timer.
    ''' </summary>
    Private Sub Systeme_ConnexionChange(ByVal Sender As Object, ByVal e As EventArgs) Handles _SerialPort.ConnexionChange, _UdpClient.ConnexionChange, _TcpClient.ConnexionChange
        Dim _Connexion As EnumConnexion

        If Sender.GetType Is GetType(Syvivex.Connexion.SerialPort) Then
            If _SerialPort IsNot Nothing AndAlso _SerialPort.Connecte Then
                _Connexion = EnumConnexion.Connecte
            Else
                _Connexion = EnumConnexion.Deconnecte
            End If

        ElseIf Sender.GetType Is GetType(UdpClient) Then
            If _UdpClient IsNot Nothing AndAlso _UdpClient.Connecte Then
                _Connexion = EnumConnexion.Connecte
            Else
                _Connexion = EnumConnexion.Deconnecte
            End If

        Else
            If _TcpClient IsNot Nothing Then
                ' Converted by numeric value, so the TCP client's connection enumeration must list
                ' its states in the same order as EnumConnexion.
                _Connexion = CType(_TcpClient.Connexion, EnumConnexion)
            Else
                _Connexion = EnumConnexion.Deconnecte
            End If
        End If
        ' Any connection change re-arms RFID polling, so the next tick asks again instead of
        ' waiting for a reply that went with the old link.
        _InterrogerChronometreRFID = True

        If _Connexion = EnumConnexion.Deconnecte Then
            Me.FermerConnexion()
        Else
            If _Connexion = EnumConnexion.Connecte Then
                _Timer.Start()
            End If
            Me.ChangementConnexion = _Connexion
        End If
    End Sub

    ''' <summary>
    ''' All three DonneesRecues handlers follow one pattern: read the transport's whole pending
    ''' buffer, let TraiterBuffer consume the complete frames, and remove only that many bytes,
    ''' which leaves a partial frame for the next event. Exceptions are logged so they do not
    ''' propagate to the transport.
    ''' </summary>
    Private Sub _SerialPort_DonneesRecues(ByVal sender As Object, ByVal e As System.EventArgs) Handles _SerialPort.DonneesRecues
        Dim TailleTraitee As Integer
        Dim Octets As Byte() = Nothing

        Try
            If _SerialPort IsNot Nothing Then
                Octets = _SerialPort.ObtenirBuffer()
            End If

            If Octets IsNot Nothing AndAlso Octets.Length > 0 Then
                TailleTraitee = Me.TraiterBuffer(Octets)
                If TailleTraitee <> 0 Then
                    _SerialPort.SupprimerBuffer(TailleTraitee)
                End If
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    Private Sub _UdpClient_DonneesRecues(ByVal sender As Object, ByVal e As IpEventArgs) Handles _UdpClient.DonneesRecues
        Dim TailleTraitee As Integer
        Dim Octets As Byte() = Nothing

        Try
            If _UdpClient IsNot Nothing Then
                ' UDP buffers are kept per remote endpoint, so the endpoint carried by the event
                ' selects the buffer to read and to trim.
                Octets = _UdpClient.ObtenirBufferClient(e.IpDistanteEndPoint)
            End If

            If Octets IsNot Nothing AndAlso Octets.Length > 0 Then
                TailleTraitee = Me.TraiterBuffer(Octets)
                If TailleTraitee <> 0 Then
                    _UdpClient.SupprimerBufferClient(e.IpDistanteEndPoint, TailleTraitee)
                End If
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    Private Sub _TcpClient_DonneesRecues(ByVal sender As Object, ByVal e As IpEventArgs) Handles _TcpClient.DonneesRecues
        Dim TailleTraitee As Integer
        Dim Octets As Byte() = Nothing

        Try
            If _TcpClient IsNot Nothing Then
                Octets = _TcpClient.ObtenirBuffer()
            End If

            If Octets IsNot Nothing AndAlso Octets.Length > 0 Then
                TailleTraitee = Me.TraiterBuffer(Octets)
                If TailleTraitee <> 0 Then
                    _TcpClient.SupprimerBuffer(TailleTraitee)
                End If
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

#End Region

#Region "Réception Données"

    ''' <summary>
    ''' Number of bytes at the front of the transport buffer that were already reported through
    ''' DonneesRecues and the raw log on an earlier call but not yet consumed. FermerConnexion
    ''' resets it to 0.
    ''' </summary>
    Private _TailleDonneesRecues As Integer

    ''' <summary>
    ''' Returns how many bytes from the start of Octets the chosen parser consumed; the caller
    ''' removes exactly that many from the transport. Protocols without a parser branch consume 0.
    ''' The raw-data notification covers only the bytes not reported before, which
    ''' _TailleDonneesRecues tracks.
    ''' </summary>
    Private Function TraiterBuffer(ByVal Octets() As Byte) As Integer
        Dim TailleTraitee As Integer
        Dim args As EventArgsDonneesRecues

        ' During a firmware update, every buffer goes to the update-reply parser, whatever the
        ' protocol.
        If _MiseAJourEnCours = False Then
            Select Case _Protocole
                Case EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM, EnumProtocole.SyvivexV1
                    TailleTraitee = DonneesRecuesSyvivex(Octets)
                Case EnumProtocole.AmbTranx
                    TailleTraitee = DonneesRecuesAmb(Octets)
                Case EnumProtocole.TagHeuerCP520, EnumProtocole.TagHeuerCP540
                    TailleTraitee = DonneesRecuesTagHeuer(Octets)
                Case EnumProtocole.SyvivexDistantRFID19200
                    TailleTraitee = DonneesRecuesSyvivexRFID(Octets)
            End Select
        Else
            TailleTraitee = DonneesRecuesMiseAJourFirmware(Octets)
        End If

        'Notifie l'abonné des octets brut reçues
        args = New EventArgsDonneesRecues(Octets.Length - _TailleDonneesRecues)
        ' Example: a first buffer of 30 bytes with 20 consumed reports all 30 bytes and leaves
        ' _TailleDonneesRecues at 10. If the next buffer holds those 10 plus 15 new bytes, only
        ' the 15 bytes from offset 10 are reported, and the count becomes 25 minus what was
        ' consumed.
        Array.Copy(Octets, _TailleDonneesRecues, args.Octets, 0, args.Octets.Length)
        _TailleDonneesRecues = Octets.Length - TailleTraitee
        ' The raw log is written before subscribers see the event.
        EcrireFichierDonneesRecues(args.Octets)
        RaiseEvent DonneesRecues(Me, args)

        Return TailleTraitee
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread, because no SynchronizingObject is set, so PassageRecu raised
    ''' from here may reach subscribers on a different thread than when it is raised by the receive
    ''' handlers. Each feature that needs further ticks sets _TimerActif; if none does, the timer is
    ''' not restarted.
    ''' </summary>
    Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        Dim Passages As EventArgsPassage() = Nothing

        _TimerActif = False

        'Demander l'état à t secondes d'intervalle
        If _EtatAutomatique Then
            _TimerActif = True
            ' Sends at most one Etat request every 5 seconds, even though the timer ticks every
            ' 100 ms.
            If Now.Subtract(_DateHeureEtatAutomatique).TotalSeconds >= 5 Then
                EnvoyerCommande(EnumCommande.Etat)
                _DateHeureEtatAutomatique = Now
            End If
        End If

        'Interroger les chronomètres distants avec protocole RFID
        If _Protocole = EnumProtocole.SyvivexDistantRFID19200 Then
            _TimerActif = True
            ' Keeps only one DernierPassage request outstanding: the flag is cleared here and set
            ' again when the reply is handled or the link changes.
            If _InterrogerChronometreRFID Then
                _InterrogerChronometreRFID = False
                EnvoyerCommande(EnumCommande.DernierPassage)
            End If
        End If

        'Détection des transpondeurs manquants
        If _DetecterTranspondeursManques Then
            _TimerActif = True
        End If
        ' When detection is off, Forcer is True and every held passage is released at once; when
        ' detection is on, only paired or timed-out passages are released.
        Passages = ObtenirPassageEnAttente(Not _DetecterTranspondeursManques)
        EnvoyerPassagesEnAttente(Passages)

        'Redémare le Timer
        If _TimerActif Then
            _Timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Single entry point for every parsed passage. A passage is held for pairing only when
    ''' detection is on, its channel has a non-zero delay and it is not manual; otherwise
    ''' PassageRecu is raised at once. The list is locked because the timer thread reads and trims
    ''' it.
    ''' </summary>
    Private Sub NouveauPassageRecu(ByVal Passage As EventArgsPassage)
        If _DetecterTranspondeursManques AndAlso _TempsTranspondeursManques(Passage.Canal) <> 0 AndAlso Not Passage.EstManuel Then
            SyncLock _SyncObjet
                _PassageEnAttente.Add(Passage)
            End SyncLock
        Else
            RaiseEvent PassageRecu(Me, Passage)
        End If

        ' ObtenirPassage clears EnvoyerAcquittement when automatic acknowledgement or detection is
        ' on, so in those modes each passage is acknowledged here, whether it is held or raised.
        If Not Passage.EnvoyerAcquittement Then
            EnvoyerCommande(EnumCommande.Acquitter)
        End If
    End Sub

    ''' <summary>
    ''' Obtient les passages étant ou ayant un transpondeur ou une photocellule manquante.
    ''' </summary>
    ''' <param name="Forcer">Valeur déterminant si tous les passages en attente sont retournés.</param>
    ''' <returns>Tableau contenant les passages sans transpondeurs ou photocellule manquante.</returns>
    Private Function ObtenirPassageEnAttente(ByVal Forcer As Boolean) As EventArgsPassage()
        ' Takes the held passages in arrival order. For each one it looks ahead for the first
        ' later passage on the same channel of the opposite kind (transponder read versus
        ' photocell hit). If their times differ by at most the channel's delay, the other
        ' passage's data is copied into the earlier one, which is released, and both entries are
        ' removed. Otherwise the earlier passage is released once it has waited long enough since
        ' reception.
        Dim p As List(Of EventArgsPassage)
        Dim i, j As Integer
        Dim Effacer As Boolean
        Dim Temps As Integer
        Dim Transpondeur As EventArgsPassage
        Dim EstTranspondeur As Boolean

        p = New List(Of EventArgsPassage)

        SyncLock _SyncObjet
            'Parcours tous les passages en attente
            If Not Forcer Then
                ' i advances only when the entry at i is kept, because each removal shifts the
                ' next entry into position i.
                i = 0
                While i < _PassageEnAttente.Count
                    Effacer = False
                    Transpondeur = _PassageEnAttente.Item(i)

                    'Si passage avec transpondeur, alors on cherche la photocellule
                    If Transpondeur.Transpondeur <> 0 Then
                        EstTranspondeur = True
                    Else
                        EstTranspondeur = False
                    End If
                    ' Channel delay in milliseconds, used both as the pairing window and as the
                    ' waiting time.
                    Temps = _TempsTranspondeursManques(Transpondeur.Canal)

                    For j = i + 1 To _PassageEnAttente.Count - 1
                        'Si même numéro de canal, alors vérifie si transpondeur manquant ou non
                        If Transpondeur.Canal = _PassageEnAttente.Item(j).Canal Then
                            If EstTranspondeur AndAlso _PassageEnAttente.Item(j).Transpondeur = 0 Then 'Recherche transpondeur manquant
                                ' Example: with a 500 ms delay, a transponder at 00:01:00.200 and
                                ' a photocell at 00:01:00.600 differ by 400 ms and are merged. A
                                ' photocell at 00:01:00.800 is not merged, but the search still
                                ' stops there. A photocell earlier than the transponder gives a
                                ' negative difference and is also accepted.
                                If _PassageEnAttente.Item(j).TempsPhotocellule.Subtract(Transpondeur.TempsTranspondeur).TotalMilliseconds <= Temps Then
                                    Transpondeur.TempsPhotocellule = _PassageEnAttente.Item(j).TempsPhotocellule
                                    Transpondeur.DateHeurePhotocellule = _PassageEnAttente.Item(j).DateHeurePhotocellule
                                    Effacer = True
                                End If

                                ' The search stops at the first same-channel entry of the opposite
                                ' kind, matched or not, so no later candidate is ever considered
                                ' for this passage.
                                Exit For

                            ElseIf Not EstTranspondeur AndAlso _PassageEnAttente.Item(j).Transpondeur <> 0 Then 'Recherche photocellule manquante

                                ' Mirror case: a held photocell takes the time, level, reception
                                ' and battery of the first later transponder read.
                                If _PassageEnAttente.Item(j).TempsTranspondeur.Subtract(Transpondeur.TempsPhotocellule).TotalMilliseconds <= Temps Then
                                    Transpondeur.TempsTranspondeur = _PassageEnAttente.Item(j).TempsTranspondeur
                                    Transpondeur.DateHeureTranspondeur = _PassageEnAttente.Item(j).DateHeureTranspondeur
                                    Transpondeur.Niveau = _PassageEnAttente.Item(j).Niveau
                                    Transpondeur.Reception = _PassageEnAttente.Item(j).Reception
                                    Transpondeur.Batterie = _PassageEnAttente.Item(j).Batterie
                                    Effacer = True
                                End If

                                Exit For
                            End If
                        End If
                    Next

                    If Effacer Then
                        p.Add(Transpondeur)
                        ' j is removed before i because j is greater than i; removing i first
                        ' would shift the paired entry down to j - 1.
                        _PassageEnAttente.RemoveAt(j)
                        _PassageEnAttente.RemoveAt(i)
                    Else
                        If Transpondeur.Canal <> 0 AndAlso Transpondeur.Canal <> 1 Then
                            ' Example: a passage on B03 with a 500 ms delay is released unpaired
                            ' only 1500 ms after reception, while STA and BOX passages wait just
                            ' the delay.
                            Temps = Temps + 1000 'Si passage autre que STA ou BOX, alors ajoute +1 secondes avant traitement
                        End If

                        ' Waiting time is measured from DateHeureReception, the local reception
                        ' time, not from the decoder time used for pairing.
                        If Now.Subtract(Transpondeur.DateHeureReception).TotalMilliseconds >= Temps Then
                            p.Add(Transpondeur)
                            _PassageEnAttente.RemoveAt(i)
                        Else
                            i = i + 1
                        End If
                    End If
                End While

            Else
                'Force l'envoi de tous les passages en attente
                If _PassageEnAttente.Count <> 0 Then
                    ' A forced release keeps arrival order and does no pairing.
                    p.AddRange(_PassageEnAttente.ToArray)
                    _PassageEnAttente.Clear()
                End If
            End If
        End SyncLock

        ' The passages are returned rather than raised, so callers fire PassageRecu outside the
        ' lock.
        Return p.ToArray
    End Function

    ''' <summary>
    ''' Raises PassageRecu for each passage in array order; Nothing is accepted so callers can pass
    ''' an unset result.
    ''' </summary>
    Private Sub EnvoyerPassagesEnAttente(ByVal Passages As EventArgsPassage())
        Dim i As Integer

        If Passages IsNot Nothing Then
            For i = 0 To Passages.Length - 1
                RaiseEvent PassageRecu(Me, Passages(i))
            Next
        End If
    End Sub

#End Region

#Region "Envoi Commande"

    ''' <summary>
    ''' Envoie une commande au chronomètre.
    ''' </summary>
    ''' <param name="Commande">Commande à envoyer.</param>
    ''' <param name="Argument">Argument de la commande (ie NiveauSTA, BoucleDistant).</param>
    Public Sub EnvoyerCommande(ByVal Commande As EnumCommande, Optional ByVal Argument As Object = Nothing)
        ' Encodes the command and sends it when sending is allowed and an encoding exists. Two
        ' side effects run even when nothing is sent: Acquitter on the RFID protocol re-arms
        ' polling, and Arreter releases all held passages. Errors are logged, never thrown.
        Dim Octets As Byte()
        Dim PassageAEnvoyer As EventArgsPassage() = Nothing

        Try
            Octets = Me.ObtenirCodage(Commande, Argument)

            If _AutoriserEnvoi AndAlso Octets IsNot Nothing Then
                Me.EnvoyerDonnees(Octets)
            End If

            ' Once the RFID unit's passage has been acknowledged, the timer may ask for the next
            ' one.
            If _Protocole = EnumProtocole.SyvivexDistantRFID19200 AndAlso Commande = EnumCommande.Acquitter Then
                _InterrogerChronometreRFID = True
            End If

            If Commande = EnumCommande.Arreter Then
                PassageAEnvoyer = ObtenirPassageEnAttente(True)
            End If

            EnvoyerPassagesEnAttente(PassageAEnvoyer)
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Envoie les données de façon synchrone.
    ''' </summary>
    ''' <param name="Octets">Données à envoyer.</param>
    Private Sub EnvoyerDonnees(ByVal Octets() As Byte)
        If _SerialPort IsNot Nothing Then
            _SerialPort.EnvoyerDonnees(Octets)
        ElseIf _UdpClient IsNot Nothing Then
            _UdpClient.EnvoyerDonnees(Octets)
        ElseIf _TcpClient IsNot Nothing Then
            _TcpClient.EnvoyerDonnees(Octets)
        End If
    End Sub

    ''' <summary>
    ''' Envoie les données de façon synchrone.
    ''' </summary>
    ''' <param name="Octets">Données à envoyer.</param>
    Private Sub EnvoyerDonnees(ByVal Octets() As Byte, ByVal Index As Integer, ByVal Taille As Integer)
        ' The UDP client only takes a buffer plus a length from its start, so a slice that does
        ' not start at 0 is copied into a new array first.
        If _SerialPort IsNot Nothing Then
            _SerialPort.EnvoyerDonnees(Octets, Index, Taille)
        ElseIf _UdpClient IsNot Nothing Then
            If Index <> 0 Then
                Dim Octets2(Taille - 1) As Byte
                Array.Copy(Octets, Index, Octets2, 0, Taille)
                _UdpClient.EnvoyerDonnees(Octets2, Taille)
            Else
                _UdpClient.EnvoyerDonnees(Octets, Taille)
            End If
        ElseIf _TcpClient IsNot Nothing Then
            _TcpClient.EnvoyerDonnees(Octets, Index, Taille)
        End If
    End Sub

    ''' <summary>
    ''' Empties the open transport's whole receive buffer; for UDP this covers the buffers of every
    ''' endpoint.
    ''' </summary>
    Private Sub SupprimerBuffer()
        If _SerialPort IsNot Nothing Then
            _SerialPort.SupprimerBuffer()
        ElseIf _UdpClient IsNot Nothing Then
            _UdpClient.SupprimerBufferClients()
        ElseIf _TcpClient IsNot Nothing Then
            _TcpClient.SupprimerBuffer()
        End If
    End Sub

#End Region

#Region "Conversion Passage"

    ''' <summary>
    ''' Convertit les données au format passage.
    ''' </summary>
    ''' <param name="Trame">Succession de caractères à convertir.</param>
    ''' <returns>Données au format Passage.</returns>
    Public Function ObtenirPassage(ByVal Trame As String, Optional ByVal LectureFichierPassage As Boolean = False) As EventArgsPassage
        ' Parses one complete frame into a passage according to _Protocole, using fixed character
        ' offsets. The frame is text, except for RFID, where it is the dash-separated hex built by
        ' DonneesRecuesSyvivexRFID. In most branches a photocell hit ends with Transpondeur 0 and
        ' Niveau 255 and its time in TempsPhotocellule, while a transponder read fills
        ' TempsTranspondeur. TryParse results are ignored, so a field that fails to parse is left
        ' at 0.
        Dim _Passage As New EventArgsPassage
        Dim Canal As String
        Dim TexteHexa As String
        Dim HeurePassage As TimeSpan
        Dim Heure As Integer
        Dim Minute As Integer
        Dim Seconde As Integer
        Dim Centieme As Integer
        Dim Millieme As Integer

        'Ajoute envoi acquittement si les flags le stipule
        If _AcquittementAutomatique OrElse _DetecterTranspondeursManques Then
            _Passage.EnvoyerAcquittement = False
        End If

        Select Case _Protocole
            Case EnumProtocole.SyvivexV1
                'Temps écoule (hhmmssxx)
                If Trame(1) = "1"c Then
                    _Passage.Canal = 1 'BOX
                Else
                    _Passage.Canal = 0 'STA
                End If
                ' V1 layout: channel flag at 1, two-digit transponder at 2, then hours at 8,
                ' minutes at 11, seconds at 14 and milliseconds at 17 to 19.
                Integer.TryParse(Trame.Substring(2, 2), _Passage.Transpondeur)
                Integer.TryParse(Trame.Substring(8, 2), Heure)
                Integer.TryParse(Trame.Substring(11, 2), Minute)
                Integer.TryParse(Trame.Substring(14, 2), Seconde)
                Integer.TryParse(Trame.Substring(17, 3), Millieme)

                HeurePassage = New TimeSpan(0, Heure, Minute, Seconde, Millieme)
                ' Transponder number 255 marks a photocell hit. Both 0 and 255 are then moved into
                ' Niveau and the transponder is cleared, so a photocell ends as Transpondeur 0 and
                ' Niveau 255.
                If _Passage.Transpondeur <> 255 Then
                    _Passage.TempsTranspondeur = HeurePassage
                Else
                    _Passage.TempsPhotocellule = HeurePassage
                End If

                If _Passage.Transpondeur = 255 OrElse _Passage.Transpondeur = 0 Then
                    _Passage.Niveau = _Passage.Transpondeur
                    _Passage.Transpondeur = 0
                End If

            Case EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200 'Protocole FFM
                ' Example: "B05" parses as 5, plus 1 gives 6, which is EnumCanalSyvivex.B05.
                ' "MAN" counts as STA, and unknown channel text falls back to STA.
                Canal = Trame.Substring(1, 3)
                If String.CompareOrdinal(Canal, "STA") = 0 OrElse String.CompareOrdinal(Canal, "MAN") = 0 Then
                    _Passage.Canal = EnumCanalSyvivex.STA
                ElseIf String.CompareOrdinal(Canal, "BOX") = 0 Then
                    _Passage.Canal = EnumCanalSyvivex.BOX
                ElseIf Canal.StartsWith("B", StringComparison.Ordinal) Then
                    ' If the digits fail to parse, Canal is left at 0 and the increment then gives
                    ' BOX.
                    Byte.TryParse(Canal.Substring(1), _Passage.Canal)
                    _Passage.Canal += 1
                ElseIf String.CompareOrdinal(Canal, "E0 ") = 0 Then 'Entrée physique
                    _Passage.Canal = 0
                ElseIf String.CompareOrdinal(Canal, "S0 ") = 0 Then 'Sortie physique
                    _Passage.Canal = 1
                Else
                    _Passage.Canal = 0
                End If

                ' A space at position 4 means a decimal transponder number; otherwise the six
                ' characters are read as hexadecimal. For example, 00012A read as hexadecimal
                ' gives 298.
                If String.CompareOrdinal(Trame.Chars(4), " "c) = 0 Then
                    Integer.TryParse(Trame.Substring(5, 6), _Passage.Transpondeur)
                Else
                    Integer.TryParse(Trame.Substring(5, 6), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Transpondeur)
                End If

                ' The time starts at 12: hours, minutes and seconds, then three-digit milliseconds
                ' at 21.
                Integer.TryParse(Trame.Substring(12, 2), Heure)
                Integer.TryParse(Trame.Substring(15, 2), Minute)
                Integer.TryParse(Trame.Substring(18, 2), Seconde)
                Integer.TryParse(Trame.Substring(21, 3), Millieme)

                HeurePassage = New TimeSpan(0, Heure, Minute, Seconde, Millieme)
                If _Passage.Transpondeur <> 255 Then
                    _Passage.TempsTranspondeur = HeurePassage
                Else
                    _Passage.TempsPhotocellule = HeurePassage
                End If

                ' Only 38-character frames carry level, reception and battery; battery codes 0, 1,
                ' 2 and anything else map to 100, 75, 50 and 25.
                If Trame.Length = 38 Then
                    Byte.TryParse(Trame.Substring(25, 2), _Passage.Niveau)
                    Byte.TryParse(Trame.Substring(28, 2), _Passage.Reception)
                    Byte.TryParse(Trame.Substring(31, 1), _Passage.Batterie)

                    Select Case _Passage.Batterie
                        Case 0
                            _Passage.Batterie = 100
                        Case 1
                            _Passage.Batterie = 75
                        Case 2
                            _Passage.Batterie = 50
                        Case Else
                            _Passage.Batterie = 25
                    End Select
                End If

                If _Passage.Transpondeur = 255 OrElse _Passage.Transpondeur = 0 Then
                    _Passage.Niveau = _Passage.Transpondeur
                    _Passage.Transpondeur = 0
                End If

            Case EnumProtocole.SyvivexFFM
                'Trame cryptée
                Trame = DecrypterTrameFFM(Trame)

                ' From here on, every offset refers to the reordered text returned by
                ' DecrypterTrameFFM, not to the received frame.
                Canal = Trame.Substring(1, 3)

                Dim EstCrypte As Boolean
                ' MAN is treated as STA, and the flag set here forces the transponder to 0 further
                ' down.
                If String.CompareOrdinal(Canal, "MAN") = 0 Then
                    Canal = "STA"
                    EstCrypte = True
                Else
                    EstCrypte = False
                End If

                If String.CompareOrdinal(Canal, "STA") = 0 Then
                    _Passage.Canal = EnumCanalSyvivex.STA
                ElseIf String.CompareOrdinal(Canal, "BOX") = 0 Then
                    _Passage.Canal = EnumCanalSyvivex.BOX
                Else
                    Byte.TryParse(Canal.Substring(1), _Passage.Canal)
                    _Passage.Canal += 1
                End If
                ' Battery, level and reception are read first because the time fields below are
                ' stored offset by them.
                Byte.TryParse(Trame.Substring(21, 1), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Batterie)
                If _Passage.Batterie > 3 Then
                    _Passage.Batterie = 3
                End If
                Byte.TryParse(Trame.Substring(19, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Niveau)
                Byte.TryParse(Trame.Substring(22, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Reception)

                Integer.TryParse(Trame.Substring(14, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Seconde)
                ' Each time field is read as hexadecimal, the offset is subtracted, and the hex
                ' digits of the result are then read as decimal. Example: seconds 3A is 58; with
                ' Reception 5 this gives 53, whose hex text 35 is read as 35 seconds.
                Seconde = Seconde - _Passage.Reception
                TexteHexa = Convert.ToString(Seconde, 16)
                Integer.TryParse(TexteHexa, Seconde)

                Integer.TryParse(Trame.Substring(16, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Centieme)
                Centieme = Centieme - _Passage.Reception
                TexteHexa = Convert.ToString(Centieme, 16)
                Integer.TryParse(TexteHexa, Centieme)

                Integer.TryParse(Trame.Substring(10, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Heure)
                ' Hours are offset by reception, level and battery together; minutes by level
                ' alone; hundredths by reception.
                Heure = Heure - _Passage.Reception - _Passage.Niveau - _Passage.Batterie
                TexteHexa = Convert.ToString(Heure, 16)
                Integer.TryParse(TexteHexa, Heure)

                ' A single hex digit of thousandths is added to the hundredths: milliseconds =
                ' hundredths × 10 + this digit, so 45 and 7 give 457.
                Integer.TryParse(Trame.Substring(18, 1), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Millieme)

                Integer.TryParse(Trame.Substring(12, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Minute)
                Minute = Minute - _Passage.Niveau
                TexteHexa = Convert.ToString(Minute, 16)
                Integer.TryParse(TexteHexa, Minute)

                If Not EstCrypte Then
                    Integer.TryParse(Trame.Substring(4, 6), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Transpondeur)
                Else
                    _Passage.Transpondeur = 0
                End If

                ' The level goes through the same hex-text-to-decimal step, so 0x25 becomes 25.
                TexteHexa = Convert.ToString(_Passage.Niveau, 16)
                Byte.TryParse(TexteHexa, _Passage.Niveau)
                HeurePassage = New TimeSpan(0, Heure, Minute, Seconde, Centieme * 10 + Millieme)
                If _Passage.Transpondeur <> 255 Then
                    _Passage.TempsTranspondeur = HeurePassage
                Else
                    _Passage.TempsPhotocellule = HeurePassage
                End If

                ' For passages without a transponder the radio fields are cleared too, so a
                ' photocell carries only Niveau 255.
                If _Passage.Transpondeur = 255 OrElse _Passage.Transpondeur = 0 Then
                    _Passage.Niveau = _Passage.Transpondeur
                    _Passage.Reception = 0
                    _Passage.Batterie = 0
                    _Passage.Transpondeur = 0
                End If

            Case EnumProtocole.AmbTranx
                Dim Flag As Byte
                ' Bit 128 of the flag byte at offset 3 selects a low battery (25) or a full one
                ' (100).
                Byte.TryParse(Trame.Substring(3, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Flag)

                _Passage.Canal = 0
                _Passage.Batterie = Flag And 128
                If _Passage.Batterie = 128 Then
                    _Passage.Batterie = 25
                Else
                    _Passage.Batterie = 100
                End If

                Integer.TryParse(Trame.Substring(5, 6), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Transpondeur)
                ' Eight hex digits of milliseconds become the passage time directly; for example,
                ' 0000EA60 gives one minute.
                Integer.TryParse(Trame.Substring(11, 8), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Millieme)

                HeurePassage = TimeSpan.FromMilliseconds(Millieme)

                'Si transpndeur 9992, passage de la photocellule
                If _Passage.Transpondeur <> 9992 Then
                    _Passage.TempsTranspondeur = HeurePassage
                Else
                    _Passage.TempsPhotocellule = HeurePassage
                End If

                Byte.TryParse(Trame.Substring(19, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Niveau)
                Byte.TryParse(Trame.Substring(21, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _Passage.Reception)

                ' Transponders 9991 and 9992 are special: 9992 becomes a photocell with Niveau
                ' 255, and 9991 becomes a cleared entry with Niveau 0. DonneesRecuesAmb separately
                ' treats 9993 as a clock report.
                If _Passage.Transpondeur = 9991 OrElse _Passage.Transpondeur = 9992 Then
                    If _Passage.Transpondeur = 9992 Then
                        _Passage.Niveau = 255
                    Else
                        _Passage.Niveau = 0
                    End If
                    _Passage.Reception = 0
                    _Passage.Batterie = 0
                    _Passage.Transpondeur = 0
                End If

            Case EnumProtocole.TagHeuerCP520
                ' The channel digit at 13 is shifted down by one, so 1 becomes STA (0) and 2
                ' becomes BOX (1); 0 stays 0.
                Byte.TryParse(Trame.Substring(13, 1), _Passage.Canal)

                If _Passage.Canal > 0 Then
                    _Passage.Canal -= 1
                End If

                Integer.TryParse(Trame.Substring(7, 4), _Passage.Transpondeur)
                Integer.TryParse(Trame.Substring(15, 2), Heure)
                Integer.TryParse(Trame.Substring(18, 2), Minute)
                Integer.TryParse(Trame.Substring(21, 2), Seconde)
                Integer.TryParse(Trame.Substring(24, 3), Millieme)

                HeurePassage = New TimeSpan(0, Heure, Minute, Seconde, Millieme)
                ' Transponder 0 marks a photocell; its Niveau is set to 255 for the date stamping
                ' below.
                If _Passage.Transpondeur <> 0 Then
                    _Passage.TempsTranspondeur = HeurePassage
                Else
                    _Passage.TempsPhotocellule = HeurePassage
                    _Passage.Niveau = 255
                End If

            Case EnumProtocole.TagHeuerCP540
                ' An M at 13 means a one-digit channel at 14; otherwise the channel is the two
                ' digits at 13 and 14.
                If String.CompareOrdinal(Trame.Substring(13, 1), "M") = 0 Then
                    Byte.TryParse(Trame.Substring(14, 1), _Passage.Canal)
                Else
                    Byte.TryParse(Trame.Substring(13, 2), _Passage.Canal)
                End If

                If _Passage.Canal > 0 Then
                    _Passage.Canal -= 1
                End If

                Integer.TryParse(Trame.Substring(3, 4), _Passage.Transpondeur)
                Integer.TryParse(Trame.Substring(16, 2), Heure)
                Integer.TryParse(Trame.Substring(19, 2), Minute)
                Integer.TryParse(Trame.Substring(22, 2), Seconde)
                Integer.TryParse(Trame.Substring(25, 3), Millieme)

                HeurePassage = New TimeSpan(0, Heure, Minute, Seconde, Millieme)
                If _Passage.Transpondeur <> 0 Then
                    _Passage.TempsTranspondeur = HeurePassage
                Else
                    _Passage.TempsPhotocellule = HeurePassage
                    _Passage.Niveau = 255
                End If

            Case EnumProtocole.SyvivexDistantRFID19200
                ' Bytes are rebuilt from the hex text: bytes 2 and 3 give the transponder, high
                ' byte first, bytes 4 to 8 the time, and bytes 9 and 10 the level and reception.
                Dim Trame2 As Byte() = DecrypterTrameRFID(Trame)

                _Passage.Canal = 0
                ' Example: bytes 1 and 44 give transponder 300.
                _Passage.Transpondeur = Trame2(2) * 256 + Trame2(3)
                ' Converting a byte to hex text and parsing it back as hex returns the byte's own
                ' value, so each time field is the raw byte.
                Integer.TryParse(Convert.ToString(Trame2(4), 16), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Heure)
                Integer.TryParse(Convert.ToString(Trame2(5), 16), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Minute)
                Integer.TryParse(Convert.ToString(Trame2(6), 16), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Seconde)
                Integer.TryParse(Convert.ToString(Trame2(7), 16), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Centieme)
                Integer.TryParse(Convert.ToString(Trame2(8), 16), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Millieme)

                ' The time always goes to TempsTranspondeur here, even for transponder 0.
                _Passage.TempsTranspondeur = New TimeSpan(0, Heure, Minute, Seconde, Centieme * 10 + Millieme)
                If _Passage.Transpondeur <> 0 Then
                    _Passage.Niveau = Trame2(9)
                    _Passage.Reception = Trame2(10)
                Else
                    _Passage.Niveau = 0
                    _Passage.Reception = 0
                End If

        End Select

        ' Canal must lie between 0 and 17 here, the range of the per-channel arrays.
        _Passage.Bruit = _BruitCanal(_Passage.Canal)


        ' The date is stamped only when the parser set none. Niveau 255, set by the branches
        ' above, picks the photocell date instead of the transponder date.
        If _TempsCourseHeureJour Then
            If _Passage.DateHeureTranspondeur = DateTime.MinValue AndAlso _
                _Passage.DateHeurePhotocellule = DateTime.MinValue Then

                If _Passage.Niveau <> 255 Then
                    _Passage.DateHeureTranspondeur = Today.Add(_Passage.TempsTranspondeur)
                Else
                    _Passage.DateHeurePhotocellule = Today.Add(_Passage.TempsPhotocellule)
                End If
            End If
        End If

        Return _Passage
    End Function

#End Region

#Region "Conversion Commande"

    ''' <summary>
    ''' Obtient les données à interpréter par le décodeur, qui correspond à un type de commande.
    ''' </summary>
    ''' <param name="Commande">Commande à traduire.</param>
    ''' <param name="Argument">Argument de la commande, valeur spécifique à la commande (ex: niveau du canal)</param>
    ''' <returns>Tableau contenant les octets à envoyer, Nothing si il n'y  a pas de donnée à envoyer.</returns>
    Private Function ObtenirCodage(ByVal Commande As EnumCommande, ByVal Argument As Object) As Byte()
        ' Builds the bytes for one command under the current protocol; Nothing means this protocol
        ' has no encoding for it. Commands with an argument check its exact type. A missing
        ' Argument throws inside the Try, is logged, and leaves the result as Nothing.
        Dim Octets As Byte() = Nothing
        Dim Niveau, Canal As Integer
        Dim ValeurCrc As UInt32
        Dim HeureJour As TimeSpan
        Dim DateJour As Date

        Try
            Select Case Commande
                ' Demarrer also resets the runtime state through Initialisation for every
                ' protocol, even those with nothing to send.
                Case EnumCommande.Demarrer
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 7}

                        Case EnumProtocole.TagHeuerCP520, EnumProtocole.TagHeuerCP540
                            'Pas de commande pour démarrer

                        Case EnumProtocole.AmbTranx
                            Octets = New Byte() {83}

                        Case EnumProtocole.SyvivexDistantRFID19200
                            Octets = New Byte() {27, 7, 245, 62}
                    End Select

                    'Reinitialisation
                    Initialisation()


                Case EnumCommande.Arreter
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 19, 92}

                        Case EnumProtocole.SyvivexDistantRFID19200
                            Octets = New Byte() {27, 19, 92, 178, 16}
                    End Select

                Case EnumCommande.Etat
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 5}

                        Case EnumProtocole.TagHeuerCP520, EnumProtocole.TagHeuerCP540
                            ' This status request is text, encoded with the current _Encodage and
                            ' ending in CR LF.
                            Octets = _Encodage.GetBytes("#ID" & vbTab & "008D" & vbCrLf)

                        Case EnumProtocole.AmbTranx
                            Octets = New Byte() {84}

                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 5, 214, 44}
                    End Select

                Case EnumCommande.Acquitter
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 17}

                        Case EnumProtocole.SyvivexDistantRFID19200
                            Octets = New Byte() {27, 17, CODE_ASCII_1, 57, 67}
                    End Select

                Case EnumCommande.DernierPassage
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 18}

                        Case EnumProtocole.SyvivexDistantRFID19200
                            Octets = New Byte() {27, 18, CODE_ASCII_1, 19, 43}
                    End Select

                Case EnumCommande.HeureJour
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            If Argument.GetType Is GetType(TimeSpan) Then
                                HeureJour = CType(Argument, TimeSpan)
                                ' Hours, minutes and seconds are sent as raw byte values; 14:05:30
                                ' gives 14, 5 and 30.
                                Octets = New Byte() {27, 72, CType(HeureJour.Hours, Byte), CType(HeureJour.Minutes, Byte), CType(HeureJour.Seconds, Byte), 116}
                            End If
                    End Select

                Case EnumCommande.DateJour
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            If Argument.GetType Is GetType(Date) Then
                                DateJour = CDate(Argument)
                                ' Day, month and two-digit year sit at offsets 3 to 5. Offsets 6
                                ' and 7 start at 0 and are overwritten with the CRC from
                                ' CRC.CalculerCrcInverser, high byte first; a CRC of 4660 gives 18
                                ' then 52.
                                Octets = New Byte() {27, CODE_ASCII_LF, CODE_ASCII_LF, CType(DateJour.Day, Byte), CType(DateJour.Month, Byte), CType(DateJour.Year Mod 100, Byte), 0, 0, 62}


                                'Création du checksum
                                ValeurCrc = CRC.CalculerCrcInverser(Octets, 33800UI, 65535UI, 1, 5)


                                'Set the checksum at its place
                                Octets(6) = CType(ValeurCrc \ 256, Byte)
                                Octets(7) = CType(ValeurCrc Mod 256, Byte)
                            End If
                    End Select

                Case EnumCommande.NiveauSTA
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            If Argument.GetType Is GetType(Integer) Then
                                Niveau = CInt(Argument)
                                ' Example: level 37 is sent as bytes 51 and 55, the ASCII digits 3
                                ' and 7.
                                Octets = New Byte() {27, 30, CType((Niveau \ 10) + 48, Byte), CType((Niveau Mod 10) + 48, Byte)}
                            End If
                    End Select

                Case EnumCommande.NiveauBOX
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            If Argument.GetType Is GetType(Integer) Then
                                Niveau = CInt(Argument)
                                Octets = New Byte() {27, 31, CType((Niveau \ 10) + 48, Byte), CType((Niveau Mod 10) + 48, Byte)}
                            End If
                    End Select

                Case EnumCommande.DemarrerCH
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 7, 245, 62}

                    End Select

                Case EnumCommande.ArreterCH
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 19, 92, 178, 16}

                    End Select


                Case EnumCommande.BoucleDistant
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            If Argument.GetType Is GetType(Integer) Then
                                Canal = CInt(Argument)
                                ' Remote loop channels outside 1 to 16 are sent as 1; channel 12
                                ' goes out as byte 60.
                                If Canal < 1 OrElse Canal > 16 Then
                                    Canal = 1
                                End If
                                Octets = New Byte() {27, 73, CType(Canal + 48, Byte)}

                            End If
                    End Select

                Case EnumCommande.NiveauBoucleDistant
                    'Niveau commun à toutes les boucles distantes
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 78, 43}

                    End Select

                Case EnumCommande.NiveauBoucleDistant1
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 83, 43}

                    End Select

                Case EnumCommande.NiveauBoucleDistant2
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 66, 43}

                    End Select

                Case EnumCommande.GpsBoucleDistant
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = New Byte() {27, 71, 80}

                    End Select

                Case EnumCommande.LireConfiguration
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM, EnumProtocole.AmbTranx
                            Octets = New Byte() {27, 16}
                    End Select

                Case EnumCommande.EcrireConfiguration
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM, EnumProtocole.AmbTranx
                            ' The configuration object supplies the whole frame; offsets 30 and 31
                            ' are overwritten with the CRC, high byte first.
                            Octets = _Configuration.ObtenirCodage()

                            If Octets IsNot Nothing Then
                                'Création du checksum
                                ValeurCrc = CRC.CalculerCrcInverser(Octets, 33800UI, 65535UI, 1, 29)


                                'Set the checksum at its place
                                Octets(30) = CType(ValeurCrc \ 256, Byte)
                                Octets(31) = CType(ValeurCrc Mod 256, Byte)
                            End If
                    End Select

                Case EnumCommande.EcrireConfigurationIp
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            Octets = _Configuration.ConfigurationIp.ObtenirCodage()

                            If Octets IsNot Nothing Then
                                'Création du checksum
                                ValeurCrc = CRC.CalculerCrcInverser(Octets, 33800UI, 65535UI, 1, 18)


                                'Set the checksum at its place
                                Octets(19) = CType(ValeurCrc \ 256, Byte)
                                Octets(20) = CType(ValeurCrc Mod 256, Byte)
                            End If
                    End Select

                    '************************
                    ' RFID - Syvivex Distant
                    '************************
                Case EnumCommande.ProtocoleDistantSyvivex
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 16, 48, 49, 18}

                    End Select

                Case EnumCommande.ProtocoleDistantWP26
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 16, CODE_ASCII_1, 32, 155}

                    End Select

                Case EnumCommande.ProtocoleDistantWP27
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 16, 50, 18, 0}

                    End Select

                Case EnumCommande.NumeroCanalWP26WP27
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            If Argument.GetType Is GetType(Integer) Then
                                Canal = CInt(Argument)
                                If Canal < 1 OrElse Canal > 8 Then
                                    Canal = 1
                                End If
                                ' The CRC for this frame is computed with 0 rather than 1 as the
                                ' first range argument and stored at offsets 3 and 4, high byte
                                ' first.
                                Octets = New Byte() {27, 3, CType(Canal + 48, Byte), 0, 0}


                                'Création du checksum
                                ValeurCrc = CRC.CalculerCrcInverser(Octets, 33800UI, 65535UI, 0, 2)


                                'Set the checksum at its place
                                Octets(3) = CType(ValeurCrc \ 256, Byte)
                                Octets(4) = CType(ValeurCrc Mod 256, Byte)

                            End If
                    End Select

                Case EnumCommande.Mode1Antenne
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 1, CODE_ASCII_1, 172, 210}

                    End Select

                Case EnumCommande.Mode2Antennes
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 1, 50, 158, 73}

                    End Select

                Case EnumCommande.Mode4Antennes
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexDistantRFID19200, EnumProtocole.SyvivexDistantRFID9600
                            Octets = New Byte() {27, 1, 51, 143, 192}

                    End Select

                Case EnumCommande.Relais1
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            ' Accepts Boolean or Integer. CInt(True) is -1, so any true or
                            ' non-zero value selects 21, and 0 or False selects 24.
                            If Argument.GetType Is GetType(Boolean) OrElse Argument.GetType Is GetType(Integer) Then
                                Niveau = CInt(Argument)
                                If Niveau = 0 Then
                                    Niveau = 24
                                Else
                                    Niveau = 21
                                End If
                                Octets = New Byte() {27, CType(Niveau, Byte)}

                            End If

                    End Select

                Case EnumCommande.Relais2
                    Select Case _Protocole
                        Case EnumProtocole.SyvivexV1, EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200, EnumProtocole.SyvivexFFM
                            ' Same rule as Relais1, with 25 for on and 26 for off.
                            If Argument.GetType Is GetType(Boolean) OrElse Argument.GetType Is GetType(Integer) Then
                                Niveau = CInt(Argument)
                                If Niveau = 0 Then
                                    Niveau = 26
                                Else
                                    Niveau = 25
                                End If
                                Octets = New Byte() {27, CType(Niveau, Byte)}


                            End If
                    End Select
            End Select

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return Octets
    End Function

#End Region

#Region "Observateur"

    ''' <summary>
    ''' Ouvre le fichier pour enregistrer les passages.
    ''' </summary>
    ''' <param name="Fichier">Nom du fichier.</param>
    Public Sub OuvrirFichierPassageRecu(ByVal Fichier As String, Optional ByVal AutoFlush As Boolean = False)
        ' Closes any previous log first; an empty name leaves logging off. The file is opened
        ' without truncation and each write seeks to its end, so new entries are appended to an
        ' existing file, and FileShare.Read lets other programs read it meanwhile.
        Me.FermerFichierPassageRecu()

        Try
            If Fichier <> "" Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Fichier))
                _fsPassageRecu = New FileStream(Fichier, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
                ' Text is written with the encoding current at opening time; changing Encodage
                ' later does not affect this writer.
                _swPassageRecu = New StreamWriter(_fsPassageRecu, _Encodage)
                _AutoFlushPassageRecu = AutoFlush
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ferme le fichier d'enregistrement des passages.
    ''' </summary>
    Public Sub FermerFichierPassageRecu()
        Try
            If _swPassageRecu IsNot Nothing Then
                ' The writer is closed before the stream so that its buffered text is flushed into
                ' the stream first.
                _swPassageRecu.Close()
                _swPassageRecu = Nothing
            End If

            If _fsPassageRecu IsNot Nothing Then
                _fsPassageRecu.Close()
                _fsPassageRecu = Nothing
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enregistre les données reçues dans le fichier.
    ''' </summary>
    ''' <param name="Texte">Texte à écrire.</param>
    Private Sub EcrireFichierPassageRecu(ByVal Texte As String)
        Try
            If _fsPassageRecu IsNot Nothing AndAlso _swPassageRecu IsNot Nothing Then
                _fsPassageRecu.Seek(0, SeekOrigin.End)
                _swPassageRecu.Write(Texte)

                ' Without AutoFlush, text may stay in the writer's buffer until the file is
                ' closed.
                If _AutoFlushPassageRecu Then
                    _swPassageRecu.Flush()
                End If
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ouvre le fichier pour enregistrer les données brutes reçues.
    ''' </summary>
    ''' <param name="Fichier">Nom du fichier.</param>
    Public Sub OuvrirFichierDonneesRecues(ByVal Fichier As String, Optional ByVal AutoFlush As Boolean = False)
        Me.FermerFichierDonneesRecues()
        Try
            If Fichier <> "" Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Fichier))
                ' Raw bytes go straight to the FileStream, with no writer and no encoding.
                _fsDonneesRecues = New FileStream(Fichier, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
                _AutoFlushDonneesRecues = AutoFlush
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ferme le fichier d'enregistrement des données brutes reçues.
    ''' </summary>
    Public Sub FermerFichierDonneesRecues()
        Try
            If _fsDonneesRecues IsNot Nothing Then
                _fsDonneesRecues.Close()
                _fsDonneesRecues = Nothing
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enregistre les données brutes reçues dans le fichier.
    ''' </summary>
    ''' <param name="Octets">Texte à écrire.</param>
    Private Sub EcrireFichierDonneesRecues(ByVal Octets As Byte())
        Try
            If _fsDonneesRecues IsNot Nothing Then
                _fsDonneesRecues.Seek(0, SeekOrigin.End)
                _fsDonneesRecues.Write(Octets, 0, Octets.Length)

                If _AutoFlushDonneesRecues Then
                    _fsDonneesRecues.Flush()
                End If
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Retourne une chaine représentant l'objet actuel.
    ''' </summary>
    ''' <param name="AfficherProtocole">Valeur déterminant si le protocole est affiché ou non.</param>
    ''' <returns>Chaine représentant cet objet.</returns>
    Public Overloads Function ToString(ByVal AfficherProtocole As Boolean) As String
        ' Shows the serial port name or the remote endpoint of the open transport, optionally
        ' followed by the protocol's display name; returns an empty string when nothing is open.
        If _SerialPort IsNot Nothing Then
            If AfficherProtocole Then
                Return _SerialPort.PortName & " - " & ListeProtocole(_Protocole)
            Else
                Return _SerialPort.PortName
            End If

        ElseIf _UdpClient IsNot Nothing Then
            If AfficherProtocole Then
                Return _UdpClient.IpDistanteEndPoint.ToString & " - " & ListeProtocole(_Protocole)
            Else
                Return _UdpClient.IpDistanteEndPoint.ToString
            End If

        ElseIf _TcpClient IsNot Nothing Then
            If AfficherProtocole Then
                Return _TcpClient.IpDistanteEndPoint.ToString & " - " & ListeProtocole(_Protocole)
            Else
                Return _TcpClient.IpDistanteEndPoint.ToString
            End If
        End If
        Return ""
    End Function

#Region "Firmware"

    ''' <summary>
    ''' Met à jour le firmware du chronomètre
    ''' </summary>
    Public Sub MiseAJourFirmware(ByVal Fichier As String)
        ' Only Syvivex 9600 and 19200 can be updated; for other protocols this does nothing.
        If _Protocole = EnumProtocole.Syvivex19200 OrElse _
            _Protocole = EnumProtocole.Syvivex9600 Then

            ' Every update flag and the signal are reset, so an earlier failed or cancelled update
            ' leaves no state behind.
            _FichierFirmware = Fichier
            _MiseAJourEnCours = True
            _MiseAJourFirmware = False
            _MiseAJourTermineeAvecSucces = False
            _AnnulerMiseAJourFirmware = False
            _SignalFirmware.Reset()
            _EtapeFirmware = EnumEtapeFirmware.Initialisation

            If _SerialPort IsNot Nothing Then
                _PortSerieSauv = _SerialPort.PortName
                ' Reopens the same port at 115200 baud after a one-second pause. The transfer then
                ' runs on the thread pool, so this call returns at once.
                _SerialPort.FermerConnexion()

                Thread.Sleep(1000)

                _SerialPort = New Syvivex.Connexion.SerialPort
                _SerialPort.OuvrirConnexion(_PortSerieSauv, 115200, Parity.None, 8, StopBits.One)
                ThreadPool.QueueUserWorkItem(AddressOf MiseAJourFirmware)
            Else
                ' Over the network, the Ethernet module is first switched to 115200 baud. The
                ' transfer worker is queued from _TcpClientModuleEthernet_ConnexionChange, and
                ' only once that session has closed successfully.
                EcrireConfigurationModuleEthernet(115200)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a read session: a fresh configuration object receives whatever the module's menu
    ''' displays, and LireConfigurationModuleEthernetTerminee reports it once the module closes the
    ''' session.
    ''' </summary>
    Public Sub LireConfigurationModuleEthernet()
        _LireModuleEthernet = True
        _ConfigurationModuleEthernet = New ConfigurationModuleEthernet
        OuvrirConnexionModuleEthernet()
    End Sub

    Private Sub EcrireConfigurationModuleEthernet()
        _LireModuleEthernet = False
        OuvrirConnexionModuleEthernet()
    End Sub

    ''' <summary>
    ''' Each public write overload only stores the wanted values and starts a write session. The
    ''' session answers any prompt whose value it finds at zero or empty with a bare CR LF, which
    ''' keeps the module's value.
    ''' </summary>
    Public Sub EcrireConfigurationModuleEthernet(ByVal Vitesse As Integer)
        _ConfigurationModuleEthernet = New ConfigurationModuleEthernet(Vitesse)
        EcrireConfigurationModuleEthernet()
    End Sub

    Public Sub EcrireConfigurationModuleEthernet(ByVal PortLocal As Integer, ByVal PortDistant As Integer)
        _ConfigurationModuleEthernet = New ConfigurationModuleEthernet(PortLocal, PortDistant)
        EcrireConfigurationModuleEthernet()
    End Sub

    Public Sub EcrireConfigurationModuleEthernet(ByVal IpLocal As String, ByVal IpMasque As String, ByVal IpPasserelle As String, ByVal IpDistante As String, ByVal PortLocal As Integer, ByVal PortDistant As Integer)
        _ConfigurationModuleEthernet = New ConfigurationModuleEthernet(IpLocal, IpMasque, IpPasserelle, IpDistante, PortLocal, PortDistant)
        EcrireConfigurationModuleEthernet()
    End Sub

    Public Sub EcrireConfigurationModuleEthernet(ByVal Vitesse As Integer, ByVal IpLocal As String, ByVal IpMasque As String, ByVal IpPasserelle As String, ByVal IpDistante As String, ByVal PortLocal As Integer, ByVal PortDistant As Integer)
        _ConfigurationModuleEthernet = New ConfigurationModuleEthernet(Vitesse, IpLocal, IpMasque, IpPasserelle, IpDistante, PortLocal, PortDistant)
        EcrireConfigurationModuleEthernet()
    End Sub

    Private Sub OuvrirConnexionModuleEthernet()
        ' A new client replaces any previous one; assigning a WithEvents field moves the Handles
        ' subscriptions to the new instance.
        _TcpClientModuleEthernet = New TcpClient
        _TcpClientModuleEthernet.Encodage = Encoding.ASCII
        _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixConnexion
        _ModuleEthernetConfigurationTermineeAvecSucces = False

        ' Reuses the remote address of the UDP link, so a UDP connection must be open; the session
        ' connects to port 9999 of that address.
        _TcpClientModuleEthernet.OuvrirConnexion(_UdpClient.IpDistante, 9999, 3)
    End Sub

    ''' <summary>
    ''' Every completion is detected when the module drops the session. During an update, the first
    ''' drop after a successful 115200 session queues the transfer. The drop that follows the
    ''' worker's 19200 session, or any failed session, ends the update with MiseAJourTerminee, which
    ''' succeeds only if both the transfer and the module session succeeded. Outside an update, the
    ''' read or write result is reported.
    ''' </summary>
    Private Sub _TcpClientModuleEthernet_ConnexionChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles _TcpClientModuleEthernet.ConnexionChange
        Dim args As EventArgsConfigurationModuleEthernet

        If _TcpClientModuleEthernet IsNot Nothing Then
            If _TcpClientModuleEthernet.Connexion = TcpClient.EnumConnexion.Deconnecte Then
                _TcpClientModuleEthernet.FermerConnexion()

                If _MiseAJourEnCours Then
                    Thread.Sleep(10000)
                    If Not _MiseAJourFirmware AndAlso _ModuleEthernetConfigurationTermineeAvecSucces Then
                        ' The worker's Finally block sets _MiseAJourFirmware, so this branch can
                        ' run only before the transfer; the next drop falls through to the Else
                        ' branch.
                        ThreadPool.QueueUserWorkItem(AddressOf MiseAJourFirmware)
                    Else
                        _MiseAJourEnCours = False
                        RaiseEvent MiseAJourTerminee(Me, New EventArgsMiseAJourTerminee(_MiseAJourTermineeAvecSucces And _ModuleEthernetConfigurationTermineeAvecSucces))
                    End If
                Else
                    args = New EventArgsConfigurationModuleEthernet(_ConfigurationModuleEthernet, _ModuleEthernetConfigurationTermineeAvecSucces)
                    If _LireModuleEthernet Then
                        RaiseEvent LireConfigurationModuleEthernetTerminee(Me, args)
                    Else
                        Thread.Sleep(10000)
                        RaiseEvent EcrireConfigurationModuleEthernetTerminee(Me, args)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drives the module's text menu as a state machine keyed on _EtapeModuleEthernet and on prompt
    ''' text found in the accumulated buffer. The buffer is cleared only after a prompt has been
    ''' answered, so a partial prompt keeps accumulating until the expected text appears.
    ''' </summary>
    Private Sub _TcpClientModuleEthernet_DonneesRecues(ByVal sender As Object, ByVal e As IpEventArgs) Handles _TcpClientModuleEthernet.DonneesRecues
        Dim Octets As Byte() = Nothing
        Dim Texte As String
        Dim Valeurs As String()
        Dim Index, IndexFin As Integer

        Try
            If _TcpClientModuleEthernet IsNot Nothing Then
                Octets = _TcpClientModuleEthernet.ObtenirBuffer()
            End If

            If Octets IsNot Nothing AndAlso Octets.Length > 0 Then
                Texte = _TcpClientModuleEthernet.Encodage.GetString(Octets)
                ' Echoes the module's output to the console, with NUL characters removed.
                Console.Write(Texte.Replace(vbNullChar, ""))

                If _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixConnexion Then
                    ' Before the menu, a password prompt is answered with the module password, and
                    ' the setup-mode prompt with CR LF, which moves the session to waiting for the
                    ' menu.
                    If Texte.IndexOf("Password", StringComparison.OrdinalIgnoreCase) <> -1 Then
                        _TcpClientModuleEthernet.SupprimerBuffer()
                        _TcpClientModuleEthernet.EnvoyerDonnees("MOT_DE_PASSE_MODULE")
                    ElseIf Texte.IndexOf("Press Enter for Setup Mode", StringComparison.OrdinalIgnoreCase) <> -1 Then
                        _TcpClientModuleEthernet.SupprimerBuffer()
                        _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                        _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixAttenteMenu
                    End If
                Else
                    ' Each menu prompt advances the stage, and the stage's numeric value is sent
                    ' as the choice. A write session sends 0, then 1, then 9 for each later
                    ' prompt; a read session sends 8 after parsing.
                    If Texte.IndexOf("Your choice ?", StringComparison.OrdinalIgnoreCase) <> -1 Then
                        _TcpClientModuleEthernet.SupprimerBuffer()

                        If Not _LireModuleEthernet Then
                            If _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixAttenteMenu Then
                                _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixChoix0
                            ElseIf _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixChoix0 Then
                                _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixChoix1
                            ElseIf _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixChoix1 Then
                                _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixChoix9
                            End If
                        Else
                            'Lecture de la configuration affichée
                            Index = Texte.IndexOf("IP addr ", StringComparison.OrdinalIgnoreCase)
                            ' In a read session, the settings summary shown with the menu is
                            ' parsed by searching for fixed labels and taking the text up to the
                            ' next comma or CR.
                            If Index <> -1 Then
                                Index = Index + 8
                                IndexFin = Texte.IndexOf(","c, Index)
                                If IndexFin <> -1 Then
                                    _ConfigurationModuleEthernet.IpLocal = Texte.Substring(Index, IndexFin - Index)
                                End If
                            End If

                            Index = Texte.IndexOf("no gateway set", StringComparison.OrdinalIgnoreCase)
                            If Index <> -1 Then
                                _ConfigurationModuleEthernet.IpPasserelle = "0.0.0.0"
                            Else
                                Index = Texte.IndexOf("gateway ", StringComparison.OrdinalIgnoreCase)
                                Index = Index + 8
                                IndexFin = Texte.IndexOf(","c, Index)
                                If IndexFin <> -1 Then
                                    _ConfigurationModuleEthernet.IpPasserelle = Texte.Substring(Index, IndexFin - Index)
                                End If
                            End If

                            Index = Texte.IndexOf("netmask ", StringComparison.OrdinalIgnoreCase)
                            If Index <> -1 Then
                                Index = Index + 8
                                IndexFin = Texte.IndexOf(ControlChars.Cr, Index)
                                If IndexFin <> -1 Then
                                    _ConfigurationModuleEthernet.IpMasque = Texte.Substring(Index, IndexFin - Index)
                                End If
                            End If

                            ' Speed and ports are taken only from the Channel 1 block. Each search
                            ' starts where the previous one ended, so the two Port labels give the
                            ' local port and then the remote port.
                            Index = Texte.IndexOf("*** Channel 1")
                            If Index <> -1 Then
                                Index = Texte.IndexOf("Baudrate ", Index, StringComparison.OrdinalIgnoreCase)
                                Index = Index + 9
                                IndexFin = Texte.IndexOf(","c, Index)
                                If IndexFin <> -1 Then
                                    Integer.TryParse(Texte.Substring(Index, IndexFin - Index), _ConfigurationModuleEthernet.Vitesse)
                                End If

                                Index = Texte.IndexOf("Port ", Index, StringComparison.OrdinalIgnoreCase)
                                If Index <> -1 Then
                                    Index = Index + 5
                                    ' Ports are read as exactly five characters, so a shorter
                                    ' number followed by other text fails to parse and leaves 0.
                                    Integer.TryParse(Texte.Substring(Index, 5), _ConfigurationModuleEthernet.PortLocal)
                                End If

                                Index = Texte.IndexOf("Remote IP Adr: ", Index, StringComparison.OrdinalIgnoreCase)
                                If Index <> -1 Then
                                    Index = Index + 15
                                    IndexFin = Texte.IndexOf(","c, Index)
                                    If IndexFin <> -1 Then
                                        _ConfigurationModuleEthernet.IpDistante = Texte.Substring(Index, IndexFin - Index)
                                    End If
                                End If

                                Index = Texte.IndexOf("Port ", Index, StringComparison.OrdinalIgnoreCase)
                                If Index <> -1 Then
                                    Index = Index + 5
                                    Integer.TryParse(Texte.Substring(Index, 5), _ConfigurationModuleEthernet.PortDistant)
                                End If
                            End If

                            ' The read session then asks for menu choice 8.
                            _EtapeModuleEthernet = EnumEtapeModuleEthernet.LantronixChoix8
                        End If

                        Console.WriteLine("Choix=" & CInt(_EtapeModuleEthernet))
                        _TcpClientModuleEthernet.EnvoyerDonnees(CInt(_EtapeModuleEthernet) & vbCrLf)

                    ElseIf _EtapeModuleEthernet <> EnumEtapeModuleEthernet.LantronixAttenteMenu Then
                        ' After a menu choice, each parameter prompt is answered from
                        ' _ConfigurationModuleEthernet. Remote IP Address is tested before IP
                        ' Address, and Set Gateway IP Address before Gateway IP addr, because each
                        ' later label is contained in the earlier one.
                        If Texte.IndexOf("Remote IP Address :", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            SaisirAdresseIp(Texte, _ConfigurationModuleEthernet.IpDistante)

                        ElseIf Texte.IndexOf("IP Address :", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            SaisirAdresseIp(Texte, _ConfigurationModuleEthernet.IpLocal)

                        ElseIf Texte.IndexOf("Set Gateway IP Address", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            ' For the yes/no gateway question, an empty gateway gets CR LF and a
                            ' configured gateway gets Y.
                            If Texte.IndexOf("(N)", StringComparison.OrdinalIgnoreCase) <> -1 Then
                                _TcpClientModuleEthernet.SupprimerBuffer()
                                If _ConfigurationModuleEthernet.IpPasserelle = "" Then
                                    _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                                Else
                                    _TcpClientModuleEthernet.EnvoyerDonnees("Y")
                                End If
                            Else
                                _TcpClientModuleEthernet.SupprimerBuffer()
                                _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                            End If

                        ElseIf Texte.IndexOf("Gateway IP addr", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            SaisirAdresseIp(Texte, _ConfigurationModuleEthernet.IpPasserelle)

                        ElseIf Texte.IndexOf("Netmask: Number of Bits for Host Part", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            _TcpClientModuleEthernet.SupprimerBuffer()
                            If _ConfigurationModuleEthernet.IpMasque <> "" Then
                                Valeurs = _ConfigurationModuleEthernet.IpMasque.Split("."c)
                                If Valeurs.Length = 4 Then
                                    ' Host bits are counted from the trailing 0 parts of the mask,
                                    ' 8 per part: a mask whose last two parts are 0 gives 16, and
                                    ' the first non-zero part from the end stops the count.
                                    Dim NombreBits As Integer = 0
                                    For Index = Valeurs.Length - 1 To 0 Step -1
                                        If Valeurs(Index) = "0" Then
                                            NombreBits = NombreBits + 8
                                        Else
                                            Exit For
                                        End If
                                    Next
                                    _TcpClientModuleEthernet.EnvoyerDonnees(NombreBits & vbCrLf)
                                Else
                                    _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                                End If
                            Else
                                _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                            End If

                        ElseIf Texte.IndexOf("Baudrate", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            _TcpClientModuleEthernet.SupprimerBuffer()
                            ' A speed or port of zero keeps the module's current value by
                            ' answering with CR LF.
                            If _ConfigurationModuleEthernet.Vitesse <> 0 Then
                                _TcpClientModuleEthernet.EnvoyerDonnees(_ConfigurationModuleEthernet.Vitesse & vbCrLf)
                            Else
                                _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                            End If

                        ElseIf Texte.IndexOf("Port No", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            _TcpClientModuleEthernet.SupprimerBuffer()
                            If _ConfigurationModuleEthernet.PortLocal <> 0 Then
                                _TcpClientModuleEthernet.EnvoyerDonnees(_ConfigurationModuleEthernet.PortLocal & vbCrLf)
                            Else
                                _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                            End If

                        ElseIf Texte.IndexOf("Remote Port", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            _TcpClientModuleEthernet.SupprimerBuffer()
                            If _ConfigurationModuleEthernet.PortDistant <> 0 Then
                                _TcpClientModuleEthernet.EnvoyerDonnees(_ConfigurationModuleEthernet.PortDistant & vbCrLf)
                            Else
                                _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
                            End If

                        ElseIf Texte.IndexOf("Set DNS Server IP addr", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("Change telnet config password", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("Change Telnet/Web Manager password", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("I/F Mode", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("Flow", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("ConnectMode", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("Datagram Type", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("Send as Broadcast", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("Pack Cntrl", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("SendChar 1", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("SendChar 2", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            'Valeurs par défaut
                            _TcpClientModuleEthernet.SupprimerBuffer()
                            _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)

                        ElseIf Texte.IndexOf("Parameters stored", StringComparison.OrdinalIgnoreCase) <> -1 OrElse _
                            Texte.IndexOf("exiting without save", StringComparison.OrdinalIgnoreCase) <> -1 Then
                            _TcpClientModuleEthernet.SupprimerBuffer()
                            ' Only this line sets success; the flag is read when the module then
                            ' closes the connection.
                            _ModuleEthernetConfigurationTermineeAvecSucces = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Envoie la partie de l'adresse IP demandée par le module Ethernet.
    ''' </summary>
    Private Sub SaisirAdresseIp(ByVal Buffer As String, ByVal AdresseIp As String)
        ' The module asks for an address one part at a time, and the number of dot-separated
        ' pieces in the accumulated prompt text selects which part to send. Example: when that
        ' text contains two dots, Nombre is 3 and the third part of AdresseIp is sent. An empty
        ' address is answered with CR LF. The buffer is cleared only after the fourth part, so the
        ' count keeps growing until then.
        Dim Valeurs As String() = Buffer.Split("."c)
        Dim Nombre As Integer = Valeurs.Length

        If AdresseIp <> "" Then
            Valeurs = AdresseIp.Split("."c)
            _TcpClientModuleEthernet.EnvoyerDonnees(Valeurs(Nombre - 1) & vbCrLf)
        Else
            _TcpClientModuleEthernet.EnvoyerDonnees(vbCrLf)
        End If

        If Nombre = 4 Then
            _TcpClientModuleEthernet.SupprimerBuffer()
        End If
    End Sub

    ''' <summary>
    ''' Annule la mise à jour du firmware.
    ''' </summary>
    Public Sub AnnulerMiseAJourFirmware()
        ' Only sets a flag. The worker checks it before each data packet and then sends the abort
        ' bytes; a wait already in progress still runs to its 5-second limit.
        _AnnulerMiseAJourFirmware = True
    End Sub

    Private Sub TerminerMiseAJourFirmware()
        ' Sends five CAN bytes; called on cancellation and on every timeout.
        EnvoyerDonnees(New Byte() {CODE_ASCII_CAN, CODE_ASCII_CAN, CODE_ASCII_CAN, CODE_ASCII_CAN, CODE_ASCII_CAN}, 0, 5)
    End Sub

    Private Sub MiseAJourFirmware(ByVal state As Object)
        ' Runs on a thread-pool thread. It sends the start character, then a header packet with
        ' the file name and size, the file in 1024-byte packets, an EOT and a final empty header,
        ' waiting up to 5 seconds for the expected reply after each step. A timeout sends the
        ' abort bytes and returns, and the Finally block always closes the file. The buffer holds
        ' 1029 bytes: a 3-byte packet head, 1024 data bytes and 2 CRC bytes.
        Dim Buffer(1029 - 1) As Byte
        Dim Octets As Byte()
        Dim i, j, k As Integer
        Dim NumeroPaquet, NumeroPaquetInverse As Integer
        Dim ValeurCrc As UInt32
        Dim Fichier As FileStream = Nothing

        Try
            TraceApp.Ecrire(TraceLevel.Info, "***** Début mise à jour décodeur *****")
            ' If the file cannot be opened, the exception is logged here and the Finally block
            ' still ends the update as failed.
            Fichier = New FileStream(_FichierFirmware, FileMode.Open)

            'Le décodeur est en mode inititialisation
            'Envoi "1" pour débuter


            Buffer(0) = CODE_ASCII_1
            TraceApp.Ecrire(TraceLevel.Info, "Envoi caractère 1")
            EnvoyerDonnees(Buffer, 0, 1)
            ' A 100 ms pause follows the start character; no reply is awaited for it.
            Thread.Sleep(100)

            NumeroPaquet = 0
            NumeroPaquetInverse = 255

            'Envoi premier paquet avec le nom et la taille du fichier
            TraceApp.Ecrire(TraceLevel.Info, "Envoi paquet N°" & NumeroPaquet)
            Array.Clear(Buffer, 0, Buffer.Length)
            ' Header packet: offsets 0 to 2 hold SOH, packet number 0 and its complement 255. From
            ' offset 3 come the file name, one zero byte, then the file size in ASCII decimal, all
            ' within the 128-byte data area; the CRC goes to offsets 131 and 132.
            Buffer(0) = CODE_ASCII_SOH
            Buffer(1) = CType(NumeroPaquet, Byte)
            Buffer(2) = CType(NumeroPaquetInverse, Byte)
            j = 3
            Octets = Encoding.ASCII.GetBytes(IO.Path.GetFileName(_FichierFirmware))
            Array.Copy(Octets, 0, Buffer, j, Octets.Length)
            j = j + Octets.Length + 1
            Octets = Encoding.ASCII.GetBytes(Fichier.Length.ToString)
            Array.Copy(Octets, 0, Buffer, j, Octets.Length)

            'Crée le checksum
            ValeurCrc = Fonctions.CRC.CalculerCrc(Buffer, 4129UI, 0UI, 3, 3 + 127)

            'Set the checksum at its place
            Buffer(131) = CType(ValeurCrc \ 256, Byte)
            Buffer(132) = CType(ValeurCrc Mod 256, Byte)
            ' The stage is set before sending so that an immediate reply is matched against the
            ' right pattern.
            SyncLock _SyncObjet
                _EtapeFirmware = EnumEtapeFirmware.AttenteACK_C
            End SyncLock

            EnvoyerDonnees(Buffer, 0, 132 + 1)
            TraceApp.Ecrire(TraceLevel.Info, "Attente ACK + C")
            ' WaitOne returns False on timeout; the abort bytes are then sent, and the Finally
            ' block still runs after the Return.
            If Not _SignalFirmware.WaitOne(5000) Then
                TerminerMiseAJourFirmware()
                Return
            End If

            'Envoi des paquets
            SyncLock _SyncObjet
                _EtapeFirmware = EnumEtapeFirmware.AttenteACK
            End SyncLock
            ' Do … Loop While tests after the body, so even an empty file sends one packet made
            ' entirely of padding.
            Do
                Array.Clear(Buffer, 0, Buffer.Length)

                NumeroPaquet = NumeroPaquet + 1
                ' The packet number and its complement move together and wrap after 255, so they
                ' always add up to 255.
                NumeroPaquetInverse = NumeroPaquetInverse - 1
                Buffer(0) = CODE_ASCII_STX
                Buffer(1) = CType(NumeroPaquet And 255, Byte)
                Buffer(2) = CType(NumeroPaquetInverse And 255, Byte)

                'Lire le fichier
                k = Fichier.Read(Buffer, 3, Buffer.Length - 3 - 2)
                ' Up to 1024 bytes are read into offsets 3 to 1026. Example: a final read of 100
                ' bytes fills offsets 3 to 102, and offsets 103 to 1026 are padded with byte 26,
                ' so every data packet is 1029 bytes long.
                If k <> 1024 Then
                    For i = 3 + k To Buffer.Length - 3
                        Buffer(i) = 26
                    Next
                End If
                ' The CRC covers the 1024 data bytes and is stored at 1027 and 1028, high byte
                ' first.
                ValeurCrc = Fonctions.CRC.CalculerCrc(Buffer, 4129UI, 0UI, 3, 3 + 1023)

                'Set the checksum at its place
                Buffer(1027) = CType(ValeurCrc \ 256, Byte)
                Buffer(1028) = CType(ValeurCrc Mod 256, Byte)


                ' Cancellation is checked only here, between packets.
                If _AnnulerMiseAJourFirmware Then
                    TerminerMiseAJourFirmware()
                    Return
                End If
                TraceApp.Ecrire(TraceLevel.Info, "Envoi paquet N°" & NumeroPaquet)
                EnvoyerDonnees(Buffer, 0, Buffer.Length)
                TraceApp.Ecrire(TraceLevel.Info, "Attente ACK")
                If Not _SignalFirmware.WaitOne(5000) Then
                    TerminerMiseAJourFirmware()
                    Return
                End If

                ' Example: after 2048 of 10240 bytes, progress is 20 percent.
                RaiseEvent MiseAJourProgression(Me, New EventArgsMiseAJourProgression(CInt(Fichier.Position / Fichier.Length * 100)))

            Loop While Fichier.Position < Fichier.Length


            'Envoi fin de transfert
            SyncLock _SyncObjet
                ' After the EOT, the decoder must again answer with ACK followed by C.
                _EtapeFirmware = EnumEtapeFirmware.AttenteACK_C
            End SyncLock
            TraceApp.Ecrire(TraceLevel.Info, "Envoi fin de transfert")
            Buffer(0) = CODE_ASCII_EOT
            EnvoyerDonnees(Buffer, 0, 1)
            TraceApp.Ecrire(TraceLevel.Info, "Attente ACK + C")
            If Not _SignalFirmware.WaitOne(5000) Then
                TerminerMiseAJourFirmware()
                Return
            End If
            SyncLock _SyncObjet
                _EtapeFirmware = EnumEtapeFirmware.AttenteACK_Resultat
            End SyncLock


            'Envoi du dernier paquet vide
            TraceApp.Ecrire(TraceLevel.Info, "Envoi paquet vide")
            ' Final empty header: SOH, 0, 255 and a zeroed data area with its CRC. Success then
            ' depends on the completion text arriving within 5 seconds.
            Array.Clear(Buffer, 0, Buffer.Length)
            Buffer(0) = CODE_ASCII_SOH
            Buffer(1) = 0
            Buffer(2) = 255

            'Crée le checksum
            ValeurCrc = Fonctions.CRC.CalculerCrc(Buffer, 4129UI, 0UI, 3, 3 + 127)

            'Set the checksum at its place
            Buffer(131) = CType(ValeurCrc \ 256, Byte)
            Buffer(132) = CType(ValeurCrc Mod 256, Byte)
            EnvoyerDonnees(Buffer, 0, 132 + 1)
            TraceApp.Ecrire(TraceLevel.Info, "Attente ACK + Resultat")
            _MiseAJourTermineeAvecSucces = _SignalFirmware.WaitOne(5000)

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        Finally
            If Fichier IsNot Nothing Then
                Fichier.Close()
            End If

            TraceApp.Ecrire(TraceLevel.Info, "***** Fin mise à jour décodeur *****")
            TraceApp.Ecrire(TraceLevel.Info, "MiseAJourTermineeAvecSucces=" & _MiseAJourTermineeAvecSucces)

            ' Marks the transfer phase as done for the Ethernet session handler, even after a
            ' failure or a cancellation.
            _MiseAJourFirmware = True
            If _SerialPort IsNot Nothing Then
                _MiseAJourEnCours = False
                RaiseEvent MiseAJourTerminee(Me, New EventArgsMiseAJourTerminee(_MiseAJourTermineeAvecSucces))
            Else
                ' Over the network, the module is switched back to 19200 baud, and
                ' MiseAJourTerminee is raised when that session closes.
                EcrireConfigurationModuleEthernet(19200)
            End If

        End Try
    End Sub

#End Region

#Region "Traitement Données Reçues"

    ''' <summary>
    ''' Consumes bytes according to the stage the worker is waiting in, and signals the worker when
    ''' the awaited reply is found. Returns the count of bytes up to and including the match, or 0
    ''' when there is none, so the bytes wait for more data. In the Initialisation stage the whole
    ''' buffer is discarded.
    ''' </summary>
    Private Function DonneesRecuesMiseAJourFirmware(ByVal Octets As Byte()) As Integer
        Dim i, Index As Integer
        Dim Chaine As String

        Index = -1
        i = 0

        Try
            SyncLock _SyncObjet
                Select Case _EtapeFirmware
                    Case EnumEtapeFirmware.Initialisation
                        Index = Octets.Length - 1
                    Case EnumEtapeFirmware.AttenteACK
                        While i < Octets.Length AndAlso Index = -1
                            If Octets(i) = CODE_ASCII_ACK Then
                                Index = i
                                '*** End.Level=AttenteACK
                                _SignalFirmware.Set()
                            End If
                            i = i + 1
                        End While
                    Case EnumEtapeFirmware.AttenteACK_C
                        ' The ACK and the C must lie in the same buffer, and the loop stops one
                        ' byte early so i + 1 stays in range. The returned count ends after the
                        ' ACK, which leaves the C in the transport buffer.
                        While i + 1 < Octets.Length AndAlso Index = -1
                            If Octets(i) = CODE_ASCII_ACK AndAlso Octets(i + 1) = CODE_ASCII_C Then
                                Index = i
                                '*** End.Level=AttenteACK+"C"
                                _SignalFirmware.Set()
                            End If
                            i = i + 1
                        End While
                    Case EnumEtapeFirmware.AttenteACK_Resultat
                        While i < Octets.Length AndAlso Index = -1
                            If Octets(i) = CODE_ASCII_ACK Then
                                ' The completion text may appear anywhere in the buffer, before or
                                ' after the ACK. Until it arrives nothing is consumed, and the
                                ' check repeats on the grown buffer.
                                Chaine = Encoding.ASCII.GetString(Octets)
                                If Chaine.IndexOf("Programming Completed Successfully!") <> -1 Then
                                    Index = Octets.Length - 1
                                    '*** End.Level=AttenteACK+Résultat
                                    _SignalFirmware.Set()
                                End If
                            End If
                            i = i + 1
                        End While
                End Select
            End SyncLock
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return Index + 1
    End Function

    Private Function DonneesRecuesSyvivex(ByVal Octets As Byte()) As Integer
        ' Scans the buffer once, remembering the latest start of each message type: byte 60 for a
        ' passage, 91 for a status, 7 for an IP configuration marker, and three bytes of 43 for a
        ' 57-byte configuration block. An LF closes whichever passage or status started before it.
        ' The return value is one past the last LF, block end or marker seen, so an incomplete
        ' trailing message stays in the transport buffer.
        Dim Index As Integer
        Dim IndexDebutPassage As Integer = -1
        Dim IndexDebutEtat As Integer = -1
        Dim IndexFinMessage As Integer = -1
        Dim IndexConfigIp As Integer = -1
        Dim IndexDebutPing As Integer
        Dim _Passage As EventArgsPassage
        Dim Trame As String

        IndexDebutPing = -1

        Try
            For Index = 0 To Octets.Length - 1
                ' While inside a configuration block, bytes are not tested as markers, since the
                ' block may contain any value.
                If IndexDebutPing = -1 Then
                    If Octets(Index) = 60 Then
                        IndexDebutPassage = Index
                    ElseIf Octets(Index) = 91 Then
                        IndexDebutEtat = Index
                    ElseIf Octets(Index) = 7 Then
                        IndexConfigIp = Index
                    ElseIf Octets(Index) = 43 Then
                        'Si les trois premiers octets sont des "+" alors c'est un PING
                        If Index >= 2 AndAlso Octets(Index - 2) = 43 AndAlso Octets(Index - 1) = 43 Then
                            ' Only the third consecutive 43 starts a block, positioned at the
                            ' first of the three; an isolated 43 is ordinary data.
                            IndexDebutPing = Index - 2
                        Else
                            IndexDebutPing = -1
                        End If

                    ElseIf Octets(Index) = CODE_ASCII_LF Then
                        IndexFinMessage = Index

                        ' When both a passage start and a status start precede the LF, the passage
                        ' wins.
                        If IndexDebutPassage <> -1 AndAlso IndexFinMessage > IndexDebutPassage Then
                            If Me._AutoriserReception Then

                                'Vérifie la checksum
                                If VerifierChecksumSyvivex(Octets, IndexDebutPassage, IndexFinMessage) Then
                                    'message correct
                                    Me._CompteurNoAck = 0

                                    ' The frame text runs from the start marker through the LF
                                    ' inclusive.
                                    Trame = _Encodage.GetString(Octets, IndexDebutPassage, IndexFinMessage - IndexDebutPassage + 1)
                                    EcrireFichierPassageRecu(Trame)

                                    _Passage = Me.ObtenirPassage(Trame)
                                    Me.NouveauPassageRecu(_Passage)
                                Else
                                    'Message erroné
                                    Me._CompteurNoAck = Me._CompteurNoAck + 1

                                    ' After a checksum error, the last passage is requested again,
                                    ' up to three times in a row. The fourth consecutive error
                                    ' acknowledges the passage instead, logs the frame and resets
                                    ' the counter; that passage is never raised.
                                    If Me._CompteurNoAck <= 3 Then
                                        Me.EnvoyerCommande(EnumCommande.DernierPassage)
                                    Else
                                        Me.EnvoyerCommande(EnumCommande.Acquitter)

                                        Trame = _Encodage.GetString(Octets, IndexDebutPassage, IndexFinMessage - IndexDebutPassage + 1)

                                        TraceApp.Ecrire(TraceLevel.Warning, "Erreur Checksum : " & Trame)

                                        Me._CompteurNoAck = 0
                                    End If
                                End If
                            End If

                        ElseIf IndexDebutEtat <> -1 AndAlso IndexFinMessage > IndexDebutEtat Then
                            Trame = _Encodage.GetString(Octets, IndexDebutEtat, IndexFinMessage - IndexDebutEtat + 1)
                            Me.ObtenirEtatSyvivex(Trame)
                            RaiseEvent EtatRecu(Me, New EventArgs)
                        End If
                        ' Both starts are cleared at each LF, so the next message needs its own
                        ' marker.
                        IndexDebutPassage = -1
                        IndexDebutEtat = -1
                    End If
                Else 'Ping
                    ' Example: a block starting at offset 10 ends at offset 66, 57 bytes in all,
                    ' and is decoded in place from its start.
                    If Index - IndexDebutPing = 56 Then
                        IndexFinMessage = Index
                        _Configuration.Decoder(Octets, IndexDebutPing)
                        RaiseEvent ConfigurationRecue(Me, New EventArgs)
                        IndexDebutPing = -1
                    End If
                End If
            Next

            ' If an IP configuration marker lies after the last complete message, consumption
            ' extends through the marker.
            If IndexFinMessage <> -1 OrElse IndexConfigIp <> -1 Then
                If IndexFinMessage < IndexConfigIp Then
                    IndexFinMessage = IndexConfigIp
                End If
            End If


            ' Receiving an IP configuration marker triggers a request for the last passage.
            If Me._AutoriserReception AndAlso IndexConfigIp <> -1 Then
                Me.EnvoyerCommande(EnumCommande.DernierPassage)
            End If

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        ' When no LF, block end or marker was found, this returns 0 and everything is kept for the
        ' next read.
        Return IndexFinMessage + 1
    End Function

    Private Function VerifierChecksumSyvivex(ByVal Octets As Byte(), ByVal IndexDebut As Integer, ByVal IndexFin As Integer) As Boolean
        ' Compares a sum computed over the frame with the check value written near its end; the
        ' position and the number base of that value depend on the protocol. Offsets are relative
        ' to the frame's start marker and its LF. Any exception counts as a mismatch.
        Dim i As Integer
        Dim Checksum As Integer = 0
        Dim Checksum2 As Integer

        Try
            Select Case _Protocole
                Case EnumProtocole.SyvivexV1
                    ' V1: the bytes from start + 2 to end - 6 are summed and 2017 is subtracted;
                    ' the result is compared with the three decimal digits at end - 5.
                    For i = IndexDebut + 2 To IndexFin - 6
                        Checksum = Checksum + Octets(i)
                    Next
                    Checksum = Checksum - 2017

                    Integer.TryParse(_Encodage.GetString(Octets, IndexFin - 5, 3), Checksum2)

                Case EnumProtocole.Syvivex9600, EnumProtocole.Syvivex19200
                    ' Example: for a frame with its start at 0 and its LF at 37, bytes 1 to 30 are
                    ' summed and compared with the four decimal digits at 31 to 34.
                    For i = IndexDebut + 1 To IndexFin - 7
                        Checksum = Checksum + Octets(i)
                    Next

                    Integer.TryParse(_Encodage.GetString(Octets, IndexFin - 6, 4), Checksum2)
                Case EnumProtocole.SyvivexFFM
                    For i = IndexDebut + 1 To IndexFin - 7
                        Checksum = Checksum + Octets(i)
                    Next

                    ' FFM uses the same range but reads the check digits as hexadecimal.
                    Integer.TryParse(_Encodage.GetString(Octets, IndexFin - 6, 4), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, Checksum2)

                Case EnumProtocole.SyvivexDistantRFID19200
                    ' RFID frames repeat the transponder bytes 2 and 3 at offsets 12 and 13; the
                    ' frame passes when both 16-bit values match.
                    Checksum = Octets(IndexDebut + 2) * 256 + Octets(IndexDebut + 3)
                    Checksum2 = Octets(IndexDebut + 12) * 256 + Octets(IndexDebut + 13)
            End Select


            If Checksum = Checksum2 Then
                Return True
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
        Return False
    End Function

    Private Function DecrypterTrameFFM(ByVal Trame As String) As String
        ' Reorders characters 4 to 28 of the received frame into the order ObtenirPassage reads,
        ' keeping the start marker and the channel (characters 0 to 3) in place. The result is 29
        ' characters long, and a shorter frame throws.
        Dim TrameClair As New Text.StringBuilder

        TrameClair = TrameClair.Append(Trame.Substring(0, 4))
        TrameClair = TrameClair.Append(Trame.Chars(5) & Trame.Chars(18) & Trame.Chars(10) & Trame.Chars(20) & Trame.Chars(16) & Trame.Chars(27))
        TrameClair = TrameClair.Append(Trame.Chars(4) & Trame.Chars(11) & Trame.Chars(21) & Trame.Chars(6) & Trame.Chars(24) & Trame.Chars(12) & Trame.Chars(17) & Trame.Chars(13) & Trame.Chars(23))
        TrameClair = TrameClair.Append(Trame.Chars(7) & Trame.Chars(26) & Trame.Chars(14) & Trame.Chars(9) & Trame.Chars(25))
        TrameClair = TrameClair.Append(Trame.Chars(22) & Trame.Chars(8) & Trame.Chars(15) & Trame.Chars(19) & Trame.Chars(28))

        Return TrameClair.ToString
    End Function

    Private Sub ObtenirEtatSyvivex(ByVal Trame As String)
        ' Reads the status text at fixed offsets: the clock as hh:mm:ss at 1, 4 and 7; STA and BOX
        ' noise at 11 and 14; STA level at 17; BOX level at 20 when the text has at least 23
        ' characters; and an i at 23 marks a remote unit. STA and BOX count as running when the
        ' clock is not zero.
        Dim i As Integer
        Dim EstPasEtatStop As Boolean

        Try
            TimeSpan.TryParse(Trame.Substring(1, 2) & ":" & Trame.Substring(4, 2) & ":" & Trame.Substring(7, 2) & ".000", _Temps)
            Byte.TryParse(Trame.Substring(11, 2), _BruitCanal(0))
            Byte.TryParse(Trame.Substring(14, 2), _BruitCanal(1))
            Byte.TryParse(Trame.Substring(17, 2), _NiveauCanal(0))
            If Trame.Length >= 23 Then
                Byte.TryParse(Trame.Substring(20, 2), _NiveauCanal(1))
            Else
                _NiveauCanal(1) = 0
                _EstChronometreDistant = False
            End If

            If Trame.Length >= 24 AndAlso Trame.Substring(23, 1) = "i" Then
                _EstChronometreDistant = True
            Else
                _EstChronometreDistant = False
            End If
            If Temps = System.TimeSpan.Zero Then
                _EtatCanal(0) = EnumEtatCanal.Arrete
                _EtatCanal(1) = EnumEtatCanal.Arrete
            Else
                _EtatCanal(0) = EnumEtatCanal.Demarre
                _EtatCanal(1) = EnumEtatCanal.Demarre
            End If

            ' Frames of 39 characters or more carry one state character per loop channel: channel
            ' i is read at position 21 + i, so B01 (i = 2) is at 23 and B16 (i = 17) at 38.
            ' Shorter frames mark those channels as unknown.
            If Trame.Length >= 39 Then
                EstPasEtatStop = True
            Else
                EstPasEtatStop = False
            End If

            For i = 2 To NB_CANAUX - 1
                If EstPasEtatStop Then
                    If Trame.Chars(21 + i) = "0"c Then
                        _EtatCanal(i) = EnumEtatCanal.Arrete
                    Else
                        _EtatCanal(i) = EnumEtatCanal.Demarre
                    End If
                Else
                    _EtatCanal(i) = EnumEtatCanal.Inconnu
                End If
            Next

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try
    End Sub

    Private Function DonneesRecuesSyvivexRFID(ByVal Octets As Byte()) As Integer
        ' Scans for 15-byte binary passage frames, recognised by a byte 62 with a byte 60 fourteen
        ' positions earlier, and for an end marker made of the bytes 174, 67, 243 and 255. Each
        ' valid passage is turned into dash-separated hex text for the log and for ObtenirPassage.
        ' If no passage was accepted in this buffer, polling is re-armed so the timer asks again.
        Dim i As Integer
        Dim IndexDebutPassage As Integer = -1
        Dim IndexFinMessage As Integer = -1
        Dim _Passage As EventArgsPassage
        Dim Trame As String
        Dim Acquite As Boolean

        Acquite = False

        Try
            For i = 0 To Octets.Length - 1
                If Octets(i) = 255 Then
                    If i - 3 >= 0 AndAlso Octets(i - 1) = 243 AndAlso Octets(i - 2) = CODE_ASCII_C Then
                        If Octets(i - 3) = 174 Then
                            IndexFinMessage = i
                        End If
                    End If

                ElseIf Octets(i) = 62 Then
                    ' Example: a 62 at offset 20 looks for a 60 at offset 6, which gives a frame
                    ' from 6 to 20.
                    IndexDebutPassage = i - 14

                    If IndexDebutPassage >= 0 Then
                        If Octets(IndexDebutPassage) = 60 Then
                            IndexFinMessage = i

                            If Me._AutoriserReception Then
                                If VerifierChecksumSyvivex(Octets, IndexDebutPassage, IndexFinMessage) Then
                                    Trame = BitConverter.ToString(Octets, IndexDebutPassage, 15)

                                    EcrireFichierPassageRecu(Trame & vbCrLf)

                                    'message correct
                                    Me._CompteurNoAck = 0
                                    _Passage = Me.ObtenirPassage(Trame)
                                    Acquite = True
                                    Me.NouveauPassageRecu(_Passage)
                                Else
                                    Me._CompteurNoAck = Me._CompteurNoAck + 1

                                    ' No immediate re-request is sent here; a failed frame leaves
                                    ' Acquite False, so the flag set below makes the timer ask
                                    ' again, and more than three errors in a row lead to an
                                    ' acknowledgement instead.
                                    If Me._CompteurNoAck > 3 Then
                                        'Message erroné
                                        Me.EnvoyerCommande(EnumCommande.Acquitter)

                                        Trame = BitConverter.ToString(Octets, IndexDebutPassage, 15)
                                        TraceApp.Ecrire(TraceLevel.Warning, "Erreur Checksum : " & Trame)
                                        Me._CompteurNoAck = 0
                                    End If
                                End If
                            End If

                            IndexDebutPassage = -1
                        End If
                    End If
                End If
            Next

            If Not Acquite Then
                _InterrogerChronometreRFID = True
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        ' Consumption ends after the last accepted frame or end marker; a 62 that does not
        ' complete a frame does not advance it.
        Return IndexFinMessage + 1
    End Function

    Private Function DecrypterTrameRFID(ByVal Trame As String) As Byte()
        ' Turns hex text such as 3C-01-… back into a 15-byte array; a piece that fails to parse
        ' becomes 0, and more than 15 pieces throw.
        Dim i As Integer
        Dim Octets(15 - 1) As Byte
        Dim Valeurs As String()
        Dim Valeur As Byte

        'Découpe la trame aux tirets
        Valeurs = Trame.Split("-"c)

        For i = 0 To Valeurs.Length - 1
            Byte.TryParse(Valeurs(i), System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture, Valeur)
            Octets(i) = Valeur
        Next

        Return Octets
    End Function

    Private Function DonneesRecuesAmb(ByVal Octets As Byte()) As Integer
        ' Uses the same scanning scheme as the wired protocol: byte 36 starts a passage, 35 starts
        ' a status, and LF ends a message. Transponder 9993 is a clock report that updates Temps
        ' and raises EtatRecu instead of producing a passage. No checksum is checked.
        Dim Index As Integer
        Dim IndexDebutPassage As Integer = -1
        Dim IndexDebutEtat As Integer = -1
        Dim IndexFinMessage As Integer = -1
        Dim _Passage As EventArgsPassage
        Dim Trame As String

        Try
            For Index = 0 To Octets.Length - 1
                If Octets(Index) = 36 Then
                    IndexDebutPassage = Index
                ElseIf Octets(Index) = 35 Then
                    IndexDebutEtat = Index
                ElseIf Octets(Index) = CODE_ASCII_LF Then
                    IndexFinMessage = Index

                    If IndexDebutPassage <> -1 AndAlso IndexFinMessage > IndexDebutPassage Then
                        Trame = _Encodage.GetString(Octets, IndexDebutPassage, IndexFinMessage - IndexDebutPassage + 1)
                        _Passage = Me.ObtenirPassage(Trame)

                        ' ObtenirPassage runs before the reception check, so a clock report is
                        ' handled even when reception is off.
                        If _Passage.Transpondeur <> 9993 Then
                            If Me._AutoriserReception Then
                                Me.NouveauPassageRecu(_Passage)
                                EcrireFichierPassageRecu(Trame)
                            End If
                        Else
                            _Temps = _Passage.TempsTranspondeur
                            RaiseEvent EtatRecu(Me, New EventArgs)
                        End If
                    ElseIf IndexDebutEtat <> -1 AndAlso IndexFinMessage > IndexDebutEtat Then
                        Trame = _Encodage.GetString(Octets, IndexDebutEtat, IndexFinMessage - IndexDebutEtat + 1)
                        Me.ObtenirEtatAmb(Trame)
                        RaiseEvent EtatRecu(Me, New EventArgs)
                    End If
                    IndexDebutPassage = -1
                    IndexDebutEtat = -1
                End If
            Next
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return IndexFinMessage + 1
    End Function

    Private Sub ObtenirEtatAmb(ByVal Trame As String)
        ' Only the noise value is kept, read from two hex digits at offset 3 and stored as STA's
        ' noise.
        Byte.TryParse(Trame.Substring(3, 2), Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, _BruitCanal(0))
    End Sub

    Private Function DonneesRecuesTagHeuer(ByVal Octets As Byte()) As Integer
        ' Finds messages by two-byte start markers and an LF end; one protocol also ends on CR. A
        ' start is taken only while none is pending, and the status pair 73, 68 can never start a
        ' passage. A status message only raises EtatRecu, without parsing. Returns one past the
        ' last terminator seen.
        Dim i, IndexDebut, IndexFin As Integer
        Dim IndexDebutEtat As Integer = -1
        Dim _Passage As EventArgsPassage
        Dim Trame As String

        IndexDebut = -1
        IndexFin = -1

        Try
            For i = 0 To Octets.Length - 1

                'FIN MESSAGE : CR LF
                If Octets(i) = CODE_ASCII_LF OrElse (Octets(i) = CODE_ASCII_CR AndAlso _Protocole = EnumProtocole.TagHeuerCP520) Then
                    ' When CR also ends a message, the LF that follows the CR is a terminator with
                    ' no pending start, so it only advances the consumed count.
                    IndexFin = i

                    'PASSAGE
                    If IndexDebut <> -1 AndAlso IndexFin > IndexDebut Then
                        If Me._AutoriserReception Then
                            'Enlève le CR + LF
                            'Enlève aussi le signe egal (= 61) trouvée dans le protocole TagHeuer CP540
                            If _Protocole = EnumProtocole.TagHeuerCP520 Then
                                Trame = _Encodage.GetString(Octets, IndexDebut, IndexFin - IndexDebut)
                            Else
                                Trame = _Encodage.GetString(Octets, IndexDebut, IndexFin - IndexDebut - 1)
                            End If
                            EcrireFichierPassageRecu(Trame & vbCrLf)

                            _Passage = Me.ObtenirPassage(Trame)
                            Me.NouveauPassageRecu(_Passage)
                        End If

                    ElseIf IndexDebutEtat <> -1 AndAlso IndexFin > IndexDebutEtat Then
                        RaiseEvent EtatRecu(Me, New EventArgs)
                    End If

                    IndexDebut = -1
                    IndexDebutEtat = -1

                    'DEBUT MESSAGE : TN, AN, "T " (CP520) ou ID
                ElseIf IndexDebut = -1 AndAlso i >= 1 AndAlso Not (Octets(i - 1) = 73 AndAlso Octets(i) = 68) Then
                    If (Octets(i - 1) = 84 AndAlso _
                        Octets(i) = 78) OrElse _
                       (_Protocole = EnumProtocole.TagHeuerCP520 AndAlso Octets(i - 1) = 84 AndAlso Octets(i) = 32) OrElse _
                       (Octets(i - 1) = 65 AndAlso Octets(i) = 78) Then
                        ' The start is the first byte of the pair; a pair at offsets 4 and 5
                        ' starts the message at 4.
                        IndexDebut = i - 1
                    End If
                ElseIf i >= 1 AndAlso Octets(i - 1) = 73 AndAlso Octets(i) = 68 Then
                    IndexDebutEtat = i - 1
                End If
            Next
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return IndexFin + 1
    End Function

#End Region

#End Region

End Class

End Namespace
