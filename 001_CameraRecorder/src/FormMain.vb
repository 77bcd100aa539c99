' Holds the state of the main window's partial class: a camera file, event-raising objects for a
' camera, a chronometer system and an RS-232 push button, bitmaps, motion-detection records,
' search and synchronisation flags, and the toolbar, menu, timer and grid-column controls. No
' field has an initializer, so each starts as Nothing or False until other code in the class
' assigns it.
#Region "Imports"

Imports System.Threading
Imports CameraRecorder.Camera

Imports Syvivex

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Instances"

    ''' <summary>
    ''' WithEvents lets methods declared with Handles FichierCamera.SomeEvent bind to this field,
    ''' and assigning a new object moves those handlers from the old instance to the new one.
    ''' </summary>
    Friend WithEvents FichierCamera As FichierCamera

    ''' <summary>
    ''' These bitmaps hold Nothing until assigned, so any drawing code has to assign them before
    ''' using them.
    ''' </summary>
    Dim _Image As Bitmap
    Dim _ImagePhotocellule As Bitmap
    Dim _ImageTranspondeur As Bitmap
    Dim _ImageSignet As Bitmap
    Dim _Logo As Bitmap

    ''' <summary>
    ''' Declared without New, so the list is Nothing until it is created elsewhere in the class.
    ''' </summary>
    Dim _DetectionsMouvements As List(Of EventArgsDetectionMouvement)

    Dim _DerniereImageRecue As ImageRecue

    Friend Recherche As FichierCamera.Recherche

    ''' <summary>
    ''' DemandeSynchronisation is Friend, so any code in the assembly can set it, unlike the private
    ''' scroll flag above it.
    ''' </summary>
    Dim _ScrollEnCours As Boolean
    Friend DemandeSynchronisation As Boolean

    ''' <summary>
    ''' Adding an integer that is already in the HashSet leaves it unchanged, so each value appears
    ''' at most once.
    ''' </summary>
    Dim _EnregistrementsFiltresSelection As HashSet(Of Integer)

    ''' <summary>
    ''' The same WithEvents rule applies to these three devices, and setting one to Nothing unhooks
    ''' its handlers.
    ''' </summary>
    Friend WithEvents Camera As Camera
    Friend WithEvents Chronometre As Syvivex.Chronometre.Systeme
    Friend WithEvents BoutonPoussoir As Syvivex.Controles.BoutonPoussoirRS232

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Const fields with no modifier are private to the class, and their values are fixed at
    ''' compile time.
    ''' </summary>
    Const LARGEUR_LOGO As Integer = 200
    Const TAILLE_TEXTE As Integer = 16
    Const OFFSET_X As Integer = 10

#End Region

#Region "Variables"

    Friend Parametres As Parametres

#End Region

#Region "Contrôles"

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tslLicence As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tslLicenceAccordee As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsmiSynchronisation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSignet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSignetImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSignetSupprimer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssNavigationSeparateur1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tssNavigationSeparateur2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiLecture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiStop As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can update controls
    ''' directly.
    ''' </summary>
    Friend WithEvents TimerLecture As System.Windows.Forms.Timer
    Friend WithEvents tsslBoutonPoussoir As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslBoutonPoussoirValeur As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsmiConnexionBoutonPoussoir As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiControleCamera As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssCameraSeparateur3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiAfficherTempsEcouleSurImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAfficherDateHeureSurImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSignetExporter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsSignets As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiSignetSupprimer2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSignetExporter2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents colType As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colDateHeure As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTemps As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNumero As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tsbFigerDefilementGrille As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssAffichageSeparateur2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiFigerDefilementGrille As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssSeparateur4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSimulerPhotocellule As System.Windows.Forms.ToolStripButton

#End Region

End Class
