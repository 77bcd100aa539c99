' Wires the main window's lifecycle and its menus and toolbars to the camera file, the device
' connections and the saved settings. At load, LireParametres copies Parametres into the controls,
' and EcrireParametres copies the splitter and zoom back and persists them whenever a settings
' dialog is accepted or the form closes. The device connections and Timer1s start only after the
' default About form closes. File menu actions stop playback and close the current camera file
' before opening another one. Each toolbar button shares a Click handler with its menu item, and a
' CheckedChanged handler copies the button's check state to the menu item.
Imports Syvivex.Fonctions
Imports Syvivex.Fonctions.Conversion
Imports CameraRecorder.FichierCamera.Enregistrement

Partial Public Class FormMain
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Fills every visible label from My.Resources.lang, so it can run again after the language
  ''' changes and relabel the window in place. ShortcutKeyDisplayString only sets the text shown
  ''' beside a menu item, and toolbar buttons put the same shortcut in parentheses in their text.
  ''' </summary>
  Private Sub AfficherTexteCulture()

    Dim Layouts As New List(Of Syvivex.Controles.IntItem)

    AfficherTitre()

    'Menu Fichier
    tsmiFichier.Text = My.Resources.lang.Fichier
    tsmiNouveau.Text = My.Resources.lang.Nouveau
    tsmiOuvrir.Text = My.Resources.lang.Ouvrir
    tsmiRenomer.Text = My.Resources.lang.Renomer
    tsmiSupprimer.Text = My.Resources.lang.Supprimer
    tsmiQuitter.Text = My.Resources.lang.Quitter
    'Menu Camera
    tsmiCamera.Text = My.Resources.lang.Camera
    tsmiDirect.Text = My.Resources.lang.Direct
    tsmiDirect.ShortcutKeyDisplayString = "Ctrl + L"
    tsmiEnregistrer.Text = My.Resources.lang.Enregistrer
    tsmiEnregistrer.ShortcutKeyDisplayString = "Ctrl + S"
    tsmiEnregistrerSiPassage.Text = My.Resources.lang.EnregistrerSiPassage
    tsmiEnregistrerSiPassage.ShortcutKeyDisplayString = "Ctrl + Shift + S"
    tsmiSynchronisation.Text = My.Resources.lang.Synchronisation
    tsmiControleCamera.Text = My.Resources.lang.ControleCamera

    'Menu Signet
    tsmiSignet.Text = My.Resources.lang.Signet
    tsmiSignet.ShortcutKeyDisplayString = "Ctrl + B"
    tsmiSignetImage.Text = My.Resources.lang.SignetImage
    tsmiSignetImage.ShortcutKeyDisplayString = "Ctrl + Shift + B"
    tsmiSignetSupprimer.Text = My.Resources.lang.SignetSupprimer
    tsmiSignetSupprimer.ShortcutKeyDisplayString = "Del"
    tsmiSignetExporter.Text = My.Resources.lang.SignetExporter

    'Menu Navigation
    tsmiNavigation.Text = My.Resources.lang.Navigation
    tsmiDebut.Text = My.Resources.lang.Debut
    tsmiDebut.ShortcutKeyDisplayString = "Ctrl + ⭶"
    tsmiReculerRapidement.Text = My.Resources.lang.Reculer + " 5s"
    tsmiReculerRapidement.ShortcutKeyDisplayString = "Ctrl + Shift + ⯇"
    tsmiReculer.Text = My.Resources.lang.Reculer + " 1s"
    tsmiReculer.ShortcutKeyDisplayString = "Shift + ⯇"
    tsmiReculerImage.Text = My.Resources.lang.Reculer + " 1 " + My.Resources.lang.Image
    tsmiReculerImage.ShortcutKeyDisplayString = "Ctrl + ⯇"
    tsmiAvancerImage.Text = My.Resources.lang.Avancer + " 1 " + My.Resources.lang.Image
    tsmiAvancerImage.ShortcutKeyDisplayString = "Ctrl + ⯈"
    tsmiAvancer.Text = My.Resources.lang.Avancer + " 1s"
    tsmiAvancer.ShortcutKeyDisplayString = "Shift + ⯈"
    tsmiAvancerRapidement.Text = My.Resources.lang.Avancer + " 5s"
    tsmiAvancerRapidement.ShortcutKeyDisplayString = "Ctrl + Shift + ⯈"
    tsmiFin.Text = My.Resources.lang.Fin
    tsmiFin.ShortcutKeyDisplayString = "Ctrl + ⭸"
    tsmiLecture.Text = My.Resources.lang.Lecture
    tsmiStop.Text = My.Resources.lang.Arreter

    'Menu Affichage
    tsmiAffichage.Text = My.Resources.lang.Affichage
    tsmiZoom.Text = My.Resources.lang.Zoom
    tsmiZoomAvant.Text = My.Resources.lang.ZoomAvant
    tsmiZoomAvant.ShortcutKeyDisplayString = "Ctrl +"
    tsmiZoomArriere.Text = My.Resources.lang.ZoomArriere
    tsmiZoomArriere.ShortcutKeyDisplayString = "Ctrl -"
    tsmiAfficherTempsEcouleNavigation.Text = My.Resources.lang.AfficherTempsEcouleNavigation
    tsmiAfficherTempsEcouleSurImage.Text = My.Resources.lang.AfficherTempsEcouleSurImage
    tsmiAfficherDateHeureSurImage.Text = My.Resources.lang.AfficherDateHeureSurImage
    tsmiFigerDefilementGrille.Text = My.Resources.lang.FigerDefilementGrille

    'Menu Outils
    tsmiOutils.Text = My.Resources.lang.Outils
    tsmiConnexionCamera.Text = My.Resources.lang.ConnexionCamera
    tsmiConnexionBoutonPoussoir.Text = My.Resources.lang.ConnexionBoutonPoussoir
    tsmiConnexionSystemeChronometrage.Text = My.Resources.lang.ConnexionSystemeChronometrage
    tsmiLangue.Text = My.Resources.lang.Langue
    tsmiOptions.Text = My.Resources.lang.Options

    'Barre Camera
    tsbDirect.Text = My.Resources.lang.Direct + " (Ctrl + L)"
    tsbEnregistrer.Text = My.Resources.lang.Enregistrer + " (Ctrl + S)"
    tsbEnregistrerSiPassage.Text = My.Resources.lang.EnregistrerSiPassage + " (Ctrl + Shift + S)"

    'Barre Signets
    tsbSignet.Text = My.Resources.lang.Signet + " (Ctrl + B)"
    tsbSignetImage.Text = My.Resources.lang.SignetImage + " (Ctrl + Shift + B)"
    tsbSignetSupprimer.Text = My.Resources.lang.SignetSupprimer + " (Del)"

    'Barre Zoom
    tsddbZoom.Text = My.Resources.lang.Zoom
    tsmiTailleReelle.Text = My.Resources.lang.TailleReelle
    tsmiTailleReelle.ShortcutKeyDisplayString = "Ctrl + 0"
    tsmiImageEntiere.Text = My.Resources.lang.ImageEntiere
    tsmiPleineLargeur.Text = My.Resources.lang.PleineLargeur
    tsmiPleineHauteur.Text = My.Resources.lang.PleineHauteur
    tsbZoomAvant.Text = My.Resources.lang.ZoomAvant + " (Ctrl +)"
    tsbZoomArriere.Text = My.Resources.lang.ZoomArriere + " (Ctrl -)"
    tsbFigerDefilementGrille.Text = My.Resources.lang.FigerDefilementGrille

    'Barre Licence
    tslLicenceAccordee.Text = My.Resources.lang.LicenceAccordee + " :"

    'Menu A propos
    tsmiAPropos.Text = My.Resources.lang.APropos

    'ContextMenuStrip Signet
    tsmiSignetSupprimer2.Text = My.Resources.lang.SignetSupprimer
    tsmiSignetSupprimer2.ShortcutKeyDisplayString = "Del"
    tsmiSignetExporter2.Text = My.Resources.lang.SignetExporter

    'Boutons de navigation
    ToolTip.SetToolTip(btDebut, My.Resources.lang.Debut + " (Ctrl + ⭶)")
    ToolTip.SetToolTip(btReculerRapidement, My.Resources.lang.Reculer + " 5s (Ctrl + Shift + ⯇)")
    ToolTip.SetToolTip(btReculer, My.Resources.lang.Reculer + " 1s (Shift + ⯇)")
    ToolTip.SetToolTip(btAvancer, My.Resources.lang.Avancer + " 1s (Shift + ⯈)")
    ToolTip.SetToolTip(btAvancerRapidement, My.Resources.lang.Avancer + " 5s (Ctrl + Shift + ⯈)")
    ToolTip.SetToolTip(btFin, My.Resources.lang.Fin + " (Ctrl + ⭸)")

    colType.HeaderText = My.Resources.lang.Type
    ColNumero.HeaderText = My.Resources.lang.Numero
    colDateHeure.HeaderText = My.Resources.lang.DateHeure
    colTemps.HeaderText = My.Resources.lang.Temps

    chkSignet.Text = My.Resources.lang.Signet
    chkPhotocellule.Text = My.Resources.lang.Photocellule
    chkTranspondeur.Text = My.Resources.lang.Transpondeur

    tsslCamera.Text = My.Resources.lang.Camera + " :"
    tsslBoutonPoussoir.Text = My.Resources.lang.BoutonPoussoir + " :"
    tsslChronometre.Text = My.Resources.lang.SystemeChronometrage + " :"
    tsslImagesParSeconde.Text = My.Resources.lang.Images + " / s :"
    tsslCompression.Text = My.Resources.lang.Compression + " :"
    tsslResolution.Text = My.Resources.lang.Resolution + " :"
    tsslBandePassante.Text = My.Resources.lang.BandePassante + " :"
    tsslTailleFichier.Text = My.Resources.lang.TailleFichier + " :"
    tsslImages.Text = My.Resources.lang.Images + " :"

    SaveFileDialog.Filter = My.Resources.lang.FichierCamera + " (*.cam)|*.cam"
    OpenFileDialog.Filter = My.Resources.lang.FichierCamera + " (*.cam)|*.cam"

    'Fenêtres Secondaires
    If My.Forms.m_FormCameraControle IsNot Nothing Then My.Forms.FormCameraControle.AfficherTexteCulture()

  End Sub

  ''' <summary>
  ''' Copies the stored settings into the controls. FormMain_Load calls it before the filter check
  ''' boxes are hooked up, so setting their Checked state here does not start a refilter.
  ''' </summary>
  Private Sub LireParametres()

    ' The splitter position is stored as a percentage of the form width, so it scales with the
    ' window. For example, 30 on a 1000-pixel-wide form gives a distance of 300.
    scImage.SplitterDistance = (Parametres.PourcentageLargeurSeparateur / 100) * Width

    pbImage.Zoom = Parametres.Zoom

    tsmiAfficherTempsEcouleNavigation.Checked = Parametres.AfficherTempsEcouleNavigation
    tsmiAfficherTempsEcouleSurImage.Checked = Parametres.AfficherTempsEcouleSurImage
    tsmiAfficherDateHeureSurImage.Checked = Parametres.AfficherDateHeureSurImage

    tsslBoutonPoussoir.Visible = Parametres.ActiverBoutonPoussoir
    tsslBoutonPoussoirValeur.Visible = Parametres.ActiverBoutonPoussoir
    tsslChronometre.Visible = Parametres.ChronometreConnexion.Activer
    tsslChronometreValeur.Visible = Parametres.ChronometreConnexion.Activer

    ' FiltrerEnregistrement is a bit set, and each box is checked when its EnumFlag bit is
    ' non-zero after the And.
    If (Parametres.FiltrerEnregistrement And EnumFlag.Signet) <> 0 Then
      chkSignet.Checked = True
    Else
      chkSignet.Checked = False
    End If
    If (Parametres.FiltrerEnregistrement And EnumFlag.Photocellule) <> 0 Then
      chkPhotocellule.Checked = True
    Else
      chkPhotocellule.Checked = False
    End If
    If (Parametres.FiltrerEnregistrement And EnumFlag.Transpondeur) <> 0 Then
      chkTranspondeur.Checked = True
    Else
      chkTranspondeur.Checked = False
    End If

    Dim ColIndex As Integer
    Dim SortOrder As System.Windows.Forms.SortOrder

    ' TrierEnregistrement is a sort expression read by substring. Any "DESC" in it gives a
    ' descending glyph. The first column name found, in the order Flag, DateHeure, Temps,
    ' Transpondeur, picks the column. For example, "Temps DESC" gives colTemps with a descending
    ' glyph.
    If Parametres.TrierEnregistrement.Contains("DESC") Then
      SortOrder = Windows.Forms.SortOrder.Descending
    Else
      SortOrder = Windows.Forms.SortOrder.Ascending
    End If

    If Parametres.TrierEnregistrement.Contains("Flag") Then
      ColIndex = colType.Index
    ElseIf Parametres.TrierEnregistrement.Contains("DateHeure") Then
      ColIndex = colDateHeure.Index
    ElseIf Parametres.TrierEnregistrement.Contains("Temps") Then
      ColIndex = colTemps.Index
    ElseIf Parametres.TrierEnregistrement.Contains("Transpondeur") Then
      ColIndex = ColNumero.Index
    End If

    ' Only the glyph is set here, and no sort is run. When no name matches, ColIndex keeps its
    ' default of 0, so the glyph goes on the first column.
    dgvEnregistrementsFiltres.Columns(ColIndex).HeaderCell.SortGlyphDirection = SortOrder

  End Sub

  ''' <summary>
  ''' This is the reverse of LireParametres for the splitter. For example, a distance of 300 on a
  ''' 1000-pixel-wide form stores 30. Parametres.Ecrire then persists every setting, including those
  ''' changed by dialogs.
  ''' </summary>
  Private Sub EcrireParametres()

    Parametres.PourcentageLargeurSeparateur = (scImage.SplitterDistance / Width) * 100

    Parametres.Zoom = pbImage.Zoom

    Parametres.Ecrire(Parametres)

  End Sub

  ''' <summary>
  ''' If any startup step throws, the exception is logged and the rest of the startup steps are
  ''' skipped, but the Finally block still attaches the handlers.
  ''' </summary>
  Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Try

      LireParametres()
      AfficherConnexionCamera()
      AfficherConnexionBoutonPoussoir()
      AfficherConnexionChronometre()

      OuvrirFichierCamera(IO.FileMode.OpenOrCreate)

    Catch ex As Exception
      EcrireException(ex, False)
    Finally
      ' The three boxes share one handler and are hooked only here, after LireParametres has set
      ' their initial state.
      AddHandler chkSignet.CheckedChanged, AddressOf chkSignet_CheckedChanged
      AddHandler chkPhotocellule.CheckedChanged, AddressOf chkSignet_CheckedChanged
      AddHandler chkTranspondeur.CheckedChanged, AddressOf chkSignet_CheckedChanged
      ' Reading My.Forms.FormAPropos creates the default About instance if needed. The About
      ' dialog opened from the menu is a separate New instance, so closing it does not raise this
      ' event.
      AddHandler My.Forms.FormAPropos.FormClosed, AddressOf FormApropos_FormClosed
    End Try

  End Sub

  ''' <summary>
  ''' Runs once, when the default About form closes. It checks the licence, opens the camera,
  ''' push-button and timing-system connections, and starts the one-second timer.
  ''' </summary>
  Private Sub FormApropos_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

    ' The handler removes itself, so the connections are opened only the first time.
    RemoveHandler My.Forms.FormAPropos.FormClosed, AddressOf FormApropos_FormClosed

    VerifierLicence()

    OuvrirConnexionCamera()
    OuvrirConnexionBoutonPoussoir()
    OuvrirConnexionChronometre()

    Timer1s.Start()

  End Sub

  Private Sub FormMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    ' The confirmation is asked only when the user closes the window. Other close reasons, such as
    ' a system shutdown, skip it.
    If e.CloseReason = CloseReason.UserClosing Then
      If MessageBox.Show(My.Resources.lang.MessageQuitterLogiciel, My.Resources.lang.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
        e.Cancel = True
      End If
    End If

    If e.Cancel = False Then

      Try

        ' Closing the control window raises FormCameraControle_FormClosed, which stores its
        ' position in Parametres. It runs before EcrireParametres so that position is saved too.
        If My.Forms.m_FormCameraControle IsNot Nothing Then
          My.Forms.FormCameraControle.Close()
        End If

        ' Settings are written before the connections and the file are closed. If a close call
        ' throws, the exception is logged and the steps after it in the Try are skipped.
        EcrireParametres()

        FermerConnexionCamera()
        FermerConnexionChronometre()
        BoutonPoussoir.FermerConnexion()
        FichierCamera.Fermer()

      Catch ex As Exception
        EcrireException(ex, False)
      End Try

    End If

  End Sub

  ''' <summary>
  ''' Runs when the floating camera-control window closes, whether from the menu or from its own
  ''' close box. It unchecks the menu item and keeps the window's location for the next opening.
  ''' </summary>
  Private Sub FormCameraControle_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    RemoveHandler My.Forms.FormCameraControle.FormClosed, AddressOf FormCameraControle_FormClosed
    tsmiControleCamera.Checked = False
    ' The location is read before the default instance is set to Nothing. After that,
    ' m_FormCameraControle is Nothing, which the other checks in this file rely on.
    Parametres.CoordonneesFormCameraControle = My.Forms.FormCameraControle.Location
    My.Forms.FormCameraControle = Nothing
  End Sub

  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

    ' Nothing is handled here. The 5000 ms TimerInfo is started so the device change is dealt with
    ' in its Tick, and the message still reaches MyBase.WndProc.
    If m.Msg = 537 Then ' WM_DEVICECHANGE
      TimerInfo.Interval = 5000
      TimerInfo.Start()
    End If

    MyBase.WndProc(m)

  End Sub

#Region "Menu"

  Private Sub tsmiNouveau_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiNouveau.Click

    SaveFileDialog.Title = My.Resources.lang.Nouveau
    ' The default name is built from the current time to the minute. Underscores separate hours
    ' and minutes because colons cannot appear in Windows file names.
    SaveFileDialog.FileName = Date.Now.ToString("yyyy-MM-dd HH_mm")

    If SaveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

      Try

        ' Playback stops and the open file closes before the path changes. The new path goes into
        ' Parametres.FichierCamera first, because OuvrirFichierCamera receives only the file mode.
        ArreterTimerLecture()

        FichierCamera.Fermer()
        Parametres.FichierCamera = SaveFileDialog.FileName
        ' CreateNew makes the open fail if the chosen file already exists, and the exception is
        ' then shown through EcrireException.
        OuvrirFichierCamera(IO.FileMode.CreateNew)

      Catch ex As Exception
        EcrireException(ex, True)
      End Try

    End If

  End Sub

  Private Sub tsmiOuvrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOuvrir.Click

    OpenFileDialog.Title = My.Resources.lang.Ouvrir
    OpenFileDialog.FileName = ""

    If OpenFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

      Try

        ArreterTimerLecture()

        FichierCamera.Fermer()
        Parametres.FichierCamera = OpenFileDialog.FileName
        ' OpenOrCreate opens the chosen file, or creates it if it has been removed since the
        ' dialog closed.
        OuvrirFichierCamera(IO.FileMode.OpenOrCreate)

      Catch ex As Exception
        EcrireException(ex, True)
      End Try

    End If

  End Sub

  Private Sub tsmiRenomer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiRenomer.Click

    SaveFileDialog.Title = My.Resources.lang.Renomer
    SaveFileDialog.FileName = Parametres.FichierCamera

    If SaveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      ' The stored path is updated before the rename, and the file information is redrawn
      ' afterwards to show the new name.
      Parametres.FichierCamera = SaveFileDialog.FileName
      FichierCamera.Renomer(SaveFileDialog.FileName)
      AfficherInfoFichier()
    End If

  End Sub

  Private Sub tsmiSupprimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSupprimer.Click

    If MessageBox.Show(My.Resources.lang.MessageSupprimerFichierCamera, My.Resources.lang.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
      ' After the file is deleted and the stored path is cleared, a new camera file is opened with
      ' CreateNew.
      FichierCamera.Supprimer()
      Parametres.FichierCamera = ""
      OuvrirFichierCamera(IO.FileMode.CreateNew)
    End If

  End Sub

  Private Sub tsmiQuitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiQuitter.Click
    Me.Close()
  End Sub

  Private Sub tsmiConnexionCamera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiConnexionCamera.Click

    Dim Form As New FormCamera

    ' The settings are saved and the camera connection is closed and reopened only on OK, so the
    ' new settings take effect. On Cancel the running connection is left as it was.
    If Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      EcrireParametres()
      FermerConnexionCamera()
      OuvrirConnexionCamera()
    End If

    Form.Close()
    Form.Dispose()

  End Sub

  Private Sub tsmiConnexionBoutonPoussoir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiConnexionBoutonPoussoir.Click

    ' The push-button connection is closed before its settings dialog is shown, and it is reopened
    ' here only when the dialog returns OK.
    BoutonPoussoir.FermerConnexion()

    Dim Form As New FormBoutonPoussoir
    If Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      EcrireParametres()
      OuvrirConnexionBoutonPoussoir()
    End If

    Form.Close()
    Form.Dispose()

  End Sub

  Private Sub tsmiConnexionSystemeChronometrage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiConnexionSystemeChronometrage.Click

    FermerConnexionChronometre()

    Dim Form As New FormChronometre
    If Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      EcrireParametres()
    End If
    ' Cancel reopens the connection closed above, with the settings unchanged.
    OuvrirConnexionChronometre()

    Form.Close()
    Form.Dispose()

  End Sub

  Private Sub tsmiOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOptions.Click

    Dim Form As New FormOptions

    If Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      ' Accepted options are applied to the open camera and timing connections first, then
      ' persisted.
      AppliquerOptionsCamera()
      AppliquerOptionsChronometre()
      EcrireParametres()
    End If

    Form.Close()
    Form.Dispose()

  End Sub

  Private Sub tsmiAPropos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAPropos.Click

    Dim Form As New FormAPropos

    Form.ShowDialog(Me)

    Form.Close()
    Form.Dispose()

  End Sub

  ''' <summary>
  ''' Shared by the toolbar button and the menu item. It flips the button's check state and clears
  ''' the current search result and the last image received. Leaving live mode jumps to the end of
  ''' the recording through btFin. Entering live mode refreshes the image information.
  ''' </summary>
  Private Sub tsbDirect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDirect.Click, tsmiDirect.Click

    tsbDirect.Checked = Not tsbDirect.Checked
    Recherche = Nothing
    _DerniereImageRecue = Nothing

    If tsbDirect.Checked = False Then
      btFin.PerformClick()
    Else

      AfficherInfoImages()

    End If

  End Sub

  ''' <summary>
  ''' The toolbar button owns the check state, and this handler copies it to the menu item. The
  ''' recording toggles below follow the same pattern.
  ''' </summary>
  Private Sub tsbDirect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDirect.CheckedChanged
    tsmiDirect.Checked = tsbDirect.Checked
  End Sub

  Private Sub tsbEnregistrer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbEnregistrer.Click, tsmiEnregistrer.Click
    Enregistrer(True)
  End Sub

  Private Sub tsbEnregistrer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbEnregistrer.CheckedChanged
    tsmiEnregistrer.Checked = tsbEnregistrer.Checked
  End Sub

  Private Sub tsbEnregistrerSiPassage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbEnregistrerSiPassage.Click, tsmiEnregistrerSiPassage.Click
    EnregistrerSiPassage(True)
  End Sub

  Private Sub tsbEnregistrerSiPassage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbEnregistrerSiPassage.CheckedChanged
    tsmiEnregistrerSiPassage.Checked = tsbEnregistrerSiPassage.Checked
  End Sub

  Private Sub tsbSignet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSignet.Click, tsmiSignet.Click
    FichierCamera.AjouterSignet()
  End Sub

  Private Sub tsbSignetImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSignetImage.Click, tsmiSignetImage.Click
    ' Flags the frame currently displayed, held in Recherche, as a bookmark. It does nothing when
    ' no frame is selected.
    If Recherche IsNot Nothing Then FichierCamera.ModifierSignet(Recherche.Index, EnumFlag.Signet)
  End Sub

  Private Sub tsbSignetSupprimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSignetSupprimer.Click, tsmiSignetSupprimer.Click, tsmiSignetSupprimer2.Click

    ' The selected grid rows are mapped to their recordings through the FichierCamera indexer, and
    ' each frame's flag is reset to EnumFlag.Aucun.
    If MessageBox.Show(My.Resources.lang.MessageSupprimerSignets, My.Resources.lang.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then

      'Rechercher les index des lignes sélectionnées
      Dim LigneIndexes() As Integer = dgvEnregistrementsFiltres.ObtenirIndexLignesSelectionnees()

      'Supprimer tous les signets associés
      For i As Integer = LigneIndexes.Length - 1 To 0 Step -1
        Dim Ligne As FichierCamera.Enregistrement = FichierCamera(LigneIndexes(i))
        FichierCamera.ModifierSignet(Ligne.Index, EnumFlag.Aucun)
      Next

    End If

  End Sub

  ''' <summary>
  ''' Saves each selected bookmark's frame as a JPEG file in the chosen folder, with the date and
  ''' elapsed time drawn onto the picture.
  ''' </summary>
  Private Sub tsmiSignetExporter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSignetExporter.Click, tsmiSignetExporter2.Click

    If FolderBrowserDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

      'Rechercher les index des lignes sélectionnées
      Dim LigneIndexes() As Integer = dgvEnregistrementsFiltres.ObtenirIndexLignesSelectionnees()

      For i As Integer = 0 To LigneIndexes.Length - 1

        ' Each frame has its own Try, so a frame that cannot be read or written is traced and
        ' skipped, and the rest of the selection still exports.
        Try

          Dim EnregistrementDepart As FichierCamera.Enregistrement = FichierCamera(LigneIndexes(i))
          Dim Recherche As FichierCamera.Recherche = FichierCamera.RechercherImage(EnregistrementDepart.Index)

          If Recherche IsNot Nothing AndAlso Recherche.Octets IsNot Nothing Then

            ' The file name joins the frame's date, its elapsed time and its index. The
            ' backslashes escape the underscores in the TimeSpan format. For example, an elapsed
            ' time of 1 h 2 min 3.045 s becomes "01_02_03_045".
            Dim FileName As String = IO.Path.Combine(FolderBrowserDialog.SelectedPath, Recherche.DateHeure.ToString("yyyy_MM_dd HH_mm_ss_fff") & " - " & Recherche.TempsEcoule.ToString("hh\_mm\_ss\_fff") & " - " & Recherche.Index & ".jpg")
            Dim Image As System.Drawing.Bitmap = Syvivex.Fonctions.Image.ConvertirBitmap(Recherche.Octets)
            Dim Graphics As System.Drawing.Graphics = Drawing.Graphics.FromImage(Image)
            Try
              Dim TexteDate As String = Recherche.DateHeure.ToString("dd/MM/yyyy HH:mm:ss.fff")
              Dim TexteTemps As String = TimeSpanToString(Recherche.TempsEcoule, "hh\:mm\:ss\.fff")

              ' The overlay is drawn onto the decoded bitmap before saving, so the exported file
              ' carries the same date and time text as the on-screen view.
              IncrusterLogo(Graphics, Image, TexteDate, TexteTemps)
              Image.Save(FileName)

            Finally
              If Graphics IsNot Nothing Then
                Graphics.Dispose()
                Graphics = Nothing
              End If

              If Image IsNot Nothing Then
                Image.Dispose()
                Image = Nothing
              End If
            End Try

          End If

        Catch ex As Exception
          EcrireException(ex, False)
        End Try

      Next

    End If

  End Sub

  Private Sub tsmiSynchronisation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSynchronisation.Click

    ' FormSynchronisation can change FichierCamera.DateHeureSynchronisation while it is open, so
    ' the value is saved here before the dialog is shown. On OK the settings are persisted.
    Dim Sauvegarde As DateTime = FichierCamera.DateHeureSynchronisation
    Dim Form As New FormSynchronisation
    If Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      EcrireParametres()
    Else
      'La synchronisation a été annulée, restituez la dernière date heure de synchronisation
      FichierCamera.DateHeureSynchronisation = Sauvegarde
      AfficherInfoImages()
    End If
    Form.Close()
    Form.Dispose()

  End Sub

  Private Sub tsmiControleCamera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiControleCamera.Click

    ' When the item is unchecked, the window is created only if no instance exists. Its close
    ' handler is attached before it is shown, and it is placed at the saved coordinates and owned
    ' by this form. When the item is checked, closing the window lets its FormClosed handler
    ' uncheck the item.
    If tsmiControleCamera.Checked = False Then
      If My.Forms.m_FormCameraControle Is Nothing Then
        AddHandler My.Forms.FormCameraControle.FormClosed, AddressOf FormCameraControle_FormClosed
        My.Forms.FormCameraControle.Location = Parametres.CoordonneesFormCameraControle
        My.Forms.FormCameraControle.Show(Me)
      End If
      tsmiControleCamera.Checked = True
    Else
      My.Forms.FormCameraControle.Close()
    End If

  End Sub

#End Region

#Region "Affichage"

#Region "Zoom"

  ''' <summary>
  ''' Real size, and any option chosen while no image is loaded, resets the zoom to 100. The other
  ''' options compute a percentage with integer division. For example, an 800x600 box showing a
  ''' 1600x900 image gives a width ratio of 50 and a height ratio of 66, so the whole-image option
  ''' picks 50.
  ''' </summary>
  Private Sub tsmiTailleReelle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiTailleReelle.Click, tsmiImageEntiere.Click, tsmiPleineLargeur.Click, tsmiPleineHauteur.Click
    If sender Is tsmiTailleReelle OrElse pbImage.Image Is Nothing Then
      pbImage.Zoom = 100
    ElseIf sender Is tsmiImageEntiere Then
      pbImage.Zoom = Math.Min(pbImage.Width * 100 \ pbImage.Image.Width, pbImage.Height * 100 \ pbImage.Image.Height)
    ElseIf sender Is tsmiPleineLargeur Then
      pbImage.Zoom = pbImage.Width * 100 \ pbImage.Image.Width
    ElseIf sender Is tsmiPleineHauteur Then
      pbImage.Zoom = pbImage.Height * 100 \ pbImage.Image.Height
    End If
  End Sub

  Private Sub tsbZoomAvant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbZoomAvant.Click, tsmiZoomAvant.Click, tsbZoomArriere.Click, tsmiZoomArriere.Click
    ' Zoom in and zoom out from both the toolbar and the menu share this handler, and the sender
    ' chooses the direction.
    If sender Is tsbZoomAvant OrElse sender Is tsmiZoomAvant Then
      pbImage.ZoomAvant()
    Else
      pbImage.ZoomArriere()
    End If
  End Sub

  Private Sub tstZoom_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tstZoom.KeyPress

    ' Enter applies the typed percentage after trimming "%" and spaces. When the text does not
    ' parse, TryParse leaves Zoom at 0 and that value is assigned. Backspace is allowed, and any
    ' other key that is not a digit is discarded by setting Handled.
    If e.KeyChar = vbCr Then
      Dim Zoom As Integer
      Integer.TryParse(tstZoom.Text.Trim("%"c, " "c), Zoom)
      pbImage.Zoom = Zoom
      e.Handled = False
    ElseIf e.KeyChar = vbBack Then
      'Suppression autorisée
    ElseIf e.KeyChar < "0"c OrElse e.KeyChar > "9"c Then
      e.Handled = True
    End If

  End Sub

#End Region

  Private Sub tsmiAfficherTempsEcouleNavigation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAfficherTempsEcouleNavigation.Click
    Parametres.AfficherTempsEcouleNavigation = Not Parametres.AfficherTempsEcouleNavigation
    tsmiAfficherTempsEcouleNavigation.Checked = Parametres.AfficherTempsEcouleNavigation
    ' The elapsed-time navigation setting changes the image information text, so that text is
    ' rebuilt. The two overlay options below only need pbImage to repaint.
    AfficherInfoImages()
  End Sub

  Private Sub tsmiAfficherTempsEcouleSurImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAfficherTempsEcouleSurImage.Click
    Parametres.AfficherTempsEcouleSurImage = Not Parametres.AfficherTempsEcouleSurImage
    tsmiAfficherTempsEcouleSurImage.Checked = Parametres.AfficherTempsEcouleSurImage
    pbImage.Invalidate()
  End Sub

  Private Sub tsmiAfficherDateHeureSurImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAfficherDateHeureSurImage.Click
    Parametres.AfficherDateHeureSurImage = Not Parametres.AfficherDateHeureSurImage
    tsmiAfficherDateHeureSurImage.Checked = Parametres.AfficherDateHeureSurImage
    pbImage.Invalidate()
  End Sub

  Private Sub tsbFigerDefilementGrille_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFigerDefilementGrille.Click, tsmiFigerDefilementGrille.Click
    ' Toggling the toolbar button is enough, because its CheckedChanged handler copies the state
    ' to the menu item.
    tsbFigerDefilementGrille.Checked = Not tsbFigerDefilementGrille.Checked
  End Sub

  Private Sub tsbFigerDefilementGrille_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFigerDefilementGrille.CheckedChanged
    tsmiFigerDefilementGrille.Checked = tsbFigerDefilementGrille.Checked
  End Sub

#End Region

End Class
