' Holds the application's settings as public fields, gives them defaults in the constructor, and
' reads or writes them as one XML file in the data directory through SerialiserXml. Lire builds an
' instance from that file and falls back to a default-filled instance when the read yields
' Nothing. Ecrire saves a given instance to the same path, so what Ecrire stores is what the next
' Lire call reads.
Imports Syvivex.Fonctions
Imports Syvivex.Chronometre
Imports System.IO
Imports System.Reflection

<Serializable> _
<Obfuscation(Exclude:=True)> _
Public Class Parametres

	''' <summary>
	''' Lire and Ecrire both combine this name with Fichier.ObtenirRepertoireData(), so both work on
	''' the same file.
	''' </summary>
	Private Const NOM_FICHIER As String = "Settings.xml"

	Public Langue As String
	Public FichierCamera As String
	Public AdresseIp As String
	Public Utilisateur As String
	Public MotPasse As String

	Public ImagesSeconde As Integer
	Public Compression As Integer
	Public Resolution As String
	Public Zoom As Integer

	Public PourcentageLargeurSeparateur As Integer
	Public AfficherTempsEcouleNavigation As Boolean
	Public AfficherTempsEcouleSurImage As Boolean
	Public AfficherDateHeureSurImage As Boolean

	Public ChronometreConnexion As Connexion
	''' <summary>
	''' The bound 9 gives ten elements, indices 0 to 9. The constructor sets only 0 and 1 to True,
	''' so the other eight stay False.
	''' </summary>
	Public CanauxActifs(9) As Boolean

	Public ActiverBoutonPoussoir As Boolean
	Public PortSerieBoutonPoussoir As String

	Public EnregistrementSiPhotoCellule As Boolean
	Public EnregistrementSiTranspondeur As Boolean
	Public EnregistrementSiTranspondeurManque As Boolean

	Public DifferenceSTA As Integer
	Public DifferenceBOX As Integer
	Public DifferenceBXX As Integer

	Public MemoireTamponAvantPassage As Integer
	Public MemoireTamponApresPassage As Integer

	Public FiltrerEnregistrement As Byte
	Public TrierEnregistrement As String

	Public CoordonneesFormCameraControle As Point


	''' <summary>
	''' Constructeur par défaut.
	''' </summary>
	Public Sub New()

		' This list of available languages is used only to check the system UI language below.
		Dim Langues() As String = Syvivex.Fonctions.Langue.ObtenirLangues()

		' Langue par défaut.
		Me.Langue = Globalization.CultureInfo.InstalledUICulture.TwoLetterISOLanguageName()
		' An installed UI culture whose two-letter code is not in the list falls back to "en". For
		' example, a code found in Langues is kept, and one missing from it becomes "en".
		If Array.IndexOf(Langues, Me.Langue) = -1 Then
			Me.Langue = "en" ' Langue d'origine.
		End If

		' Valeurs par défaut.
		Me.FichierCamera = ""
		Me.AdresseIp = "192.168.0.90"
		Me.Utilisateur = "root"
		Me.MotPasse = "PASSWORD_PLACEHOLDER"

		Me.ImagesSeconde = 5
		Me.Compression = 30
		Me.Resolution = ""
		Me.Zoom = 100

		Me.PourcentageLargeurSeparateur = 90
		Me.AfficherTempsEcouleNavigation = False
		Me.AfficherTempsEcouleSurImage = True
		Me.AfficherDateHeureSurImage = True

		Me.ChronometreConnexion = New Connexion()
		Me.CanauxActifs(0) = True
		Me.CanauxActifs(1) = True

		Me.ActiverBoutonPoussoir = False
		Me.PortSerieBoutonPoussoir = "COM1"

		Me.EnregistrementSiPhotoCellule = True
		Me.EnregistrementSiTranspondeur = False
		Me.EnregistrementSiTranspondeurManque = False
		Me.DifferenceSTA = 0
		Me.DifferenceBOX = 0
		Me.DifferenceBXX = 0
		Me.MemoireTamponAvantPassage = 1000
		Me.MemoireTamponApresPassage = 1000

		Me.FiltrerEnregistrement = 0
		Me.TrierEnregistrement = ""

		Me.CoordonneesFormCameraControle = Point.Empty

	End Sub


	''' <summary>
	''' Lit les paramètres du fichier XML.
	''' </summary>
	Public Shared Function Lire() As Parametres

		Dim Parametres As Parametres

		Parametres = CType(SerialiserXml.Lire(Path.Combine(Fichier.ObtenirRepertoireData(), NOM_FICHIER), GetType(Parametres)), Parametres)
		' When the read yields Nothing, a new instance with the constructor defaults is used, so
		' callers never receive Nothing.
		If Parametres Is Nothing Then
			Parametres = New Parametres()
		End If

		Return Parametres

	End Function

	''' <summary>
	''' Enregistre les paramètres dans le fichier XML.
	''' </summary>
	''' <param name="Parametres">Paramètres.</param>
	Public Shared Sub Ecrire(ByVal Parametres As Parametres)

		SerialiserXml.Ecrire(Path.Combine(Fichier.ObtenirRepertoireData(), NOM_FICHIER), Parametres)

	End Sub

End Class
