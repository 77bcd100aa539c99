Imports Syvivex.Controles

Partial Class FormMain
  Inherits System.Windows.Forms.Form


  Friend WithEvents tsslImages As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslImagesValeur As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsmiAffichage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiZoom As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiZoomAvant As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiZoomArriere As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiCamera As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiDirect As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiEnregistrer As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tssCameraSeparateur1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tssSeparateur2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tssCameraSeparateur2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents lblImageFin As System.Windows.Forms.Label
  Friend WithEvents lblImageDebut As System.Windows.Forms.Label
  Friend WithEvents flpMenuImage As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents scImage As System.Windows.Forms.SplitContainer
  Friend WithEvents dtDateHeureJour As DateTimeControl
  Friend WithEvents tsslCompression As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslCompressionValeur As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslResolution As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslResolutionValeur As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsmiConnexionSystemeChronometrage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsslChronometre As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslChronometreValeur As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsbEnregistrerSiPassage As System.Windows.Forms.ToolStripButton
  Friend WithEvents tsmiEnregistrerSiPassage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tssSeparateur3 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tsmiRenomer As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiFichierSeparateur2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tsmiOptions As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiOutilsSeparateur2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents flpFiltrerEnregistrement As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents chkSignet As System.Windows.Forms.CheckBox
  Friend WithEvents chkPhotocellule As System.Windows.Forms.CheckBox
  Friend WithEvents chkTranspondeur As System.Windows.Forms.CheckBox
  Friend WithEvents tsbSignetImage As System.Windows.Forms.ToolStripButton
  Friend WithEvents tsbSignetSupprimer As System.Windows.Forms.ToolStripButton
  Friend WithEvents tsmiNavigation As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiDebut As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiReculerRapidement As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiReculer As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiReculerImage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiAvancerImage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiAvancer As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiAvancerRapidement As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiFin As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tssAffichageSeparateur1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents tsmiAfficherTempsEcouleNavigation As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiSupprimer As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiInterrogation As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiAPropos As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents TimerInfo As System.Windows.Forms.Timer
End Class
