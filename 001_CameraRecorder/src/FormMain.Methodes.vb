' Camera recording form logic: it takes timing passages and push-button events, checks the
' licence, enables menus, moves through recorded images and draws the caption band on frames. A
' passage from the timer does one of two things. Either it sets the camera file's synchronisation
' time, which happens only while DemandeSynchronisation is set, or it writes a buffered recording
' tagged as photocell or transponder. Each AfficherImage overload looks up FichierCamera, stores
' the hit in the shared Recherche field, shows its bytes, then refreshes the menus and
' AfficherInfoImages. Hardware event handlers re-post themselves to the UI thread before touching
' controls.
Imports Syvivex.Controles
Imports Syvivex.Fonctions
Imports Syvivex.Chronometre
Imports System.Drawing.Drawing2D
Imports Syvivex

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Declaration des membres"

    'Requise par le Concepteur Windows Form

#End Region

#Region "Chronométre"

    Private Sub Chronometre_PassageRecu(Sender As Object, e As EventArgsPassage) Handles Chronometre.PassageRecu
        Try
            ' BeginInvoke queues this same handler on the UI thread and returns at once, so
            ' everything below runs only on the UI thread.
            If InvokeRequired Then
                BeginInvoke(New DelegateChronometrePassageRecu(AddressOf Chronometre_PassageRecu), Sender, e)
            Else

                ' A channel outside CanauxActifs is dropped rather than raising an index error;
                ' for example, Canal 5 with a four-entry array is ignored.
                If e.Canal < Parametres.CanauxActifs.Length AndAlso Parametres.CanauxActifs(e.Canal) Then

                    ' AndAlso binds tighter than OrElse, so the test reads as: (photocell option
                    ' or missing-transponder option) and transponder 0, or transponder option and
                    ' a non-zero transponder. With only EnregistrementSiTranspondeur set, a
                    ' passage with transponder 0 is ignored.
                    If (Parametres.EnregistrementSiPhotoCellule OrElse Parametres.EnregistrementSiTranspondeurManque) AndAlso e.Transpondeur = 0 _
                        OrElse Parametres.EnregistrementSiTranspondeur AndAlso e.Transpondeur <> 0 Then

                        Dim DateHeurePassage As Date
                        Dim TempsPassage As TimeSpan
                        Dim Flag As FichierCamera.Enregistrement.EnumFlag

                        ' EstPhotocellule chooses which pair of time fields is used, and the flag
                        ' stores that origin with the recording.
                        If e.EstPhotocellule Then
                            Flag = FichierCamera.Enregistrement.EnumFlag.Photocellule
                            DateHeurePassage = e.DateHeurePhotocellule
                            TempsPassage = e.TempsPhotocellule
                        Else
                            Flag = FichierCamera.Enregistrement.EnumFlag.Transpondeur
                            DateHeurePassage = e.DateHeureTranspondeur
                            TempsPassage = e.TempsTranspondeur
                        End If

                        ' With no synchronisation pending, a passage is written only while the
                        ' camera is connected; the clock mode decides whether the day time or the
                        ' race time is stored.
                        If Not DemandeSynchronisation Then
                            If Camera.Connecte Then
                                If Parametres.ChronometreConnexion.TempsCourseHeureJour Then
                                    FichierCamera.EnregistrerMemoireTampon(DateHeurePassage, e.Transpondeur, Flag)
                                Else
                                    FichierCamera.EnregistrerMemoireTampon(TempsPassage, e.Transpondeur, Flag)
                                End If
                            End If
                        Else
                            ' Only a passage with transponder 0 completes a synchronisation;
                            ' transponder passages keep it pending. In race-time mode the day time
                            ' is rebuilt from now minus elapsed time, for example 14:30:00 minus
                            ' 00:10:00 gives 14:20:00. Clearing the flag lets the next passage
                            ' record normally.
                            If e.Transpondeur = 0 Then
                                If Not Parametres.ChronometreConnexion.TempsCourseHeureJour Then
                                    DateHeurePassage = Date.Now.Subtract(TempsPassage)
                                End If
                                FichierCamera.DateHeureSynchronisation = DateHeurePassage
                                DemandeSynchronisation = False
                                AfficherInfoImages()
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a bad passage does not stop later events.
            EcrireException(ex, False)
        End Try
    End Sub

#End Region

#Region "Bouton poussoir"

    ''' <summary>
    ''' The serial link opens in Latchet mode only when the push button is enabled, and the status
    ''' labels are shown or hidden to match that setting. On failure the status shows the link
    ''' state, a message is shown and the error is logged.
    ''' </summary>
    Private Sub OuvrirConnexionBoutonPoussoir()
        Try
            If Parametres.ActiverBoutonPoussoir Then
                BoutonPoussoir.OuvrirConnexion(Parametres.PortSerieBoutonPoussoir, Controles.BoutonPoussoirRS232.EnumMode.Latchet)
            End If
            tsslBoutonPoussoir.Visible = Parametres.ActiverBoutonPoussoir
            tsslBoutonPoussoirValeur.Visible = Parametres.ActiverBoutonPoussoir
        Catch ex As Exception
            AfficherConnexionBoutonPoussoir()
            MessageBox.Show(My.Resources.lang.MessageErreurBoutonPoussoir & vbCrLf & ex.Message, My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the configured port with a connected or disconnected text and icon, according to the
    ''' live connection state.
    ''' </summary>
    Private Sub AfficherConnexionBoutonPoussoir()
        If BoutonPoussoir.EstConnecte Then
            tsslBoutonPoussoir.Image = My.Resources.Valide16x16
            tsslBoutonPoussoirValeur.Text = Parametres.PortSerieBoutonPoussoir & " (" & My.Resources.lang.Connecte & ")"
        Else
            tsslBoutonPoussoir.Image = My.Resources.Invalide16x16
            tsslBoutonPoussoirValeur.Text = Parametres.PortSerieBoutonPoussoir & " (" & My.Resources.lang.Deconnecte & ")"
        End If
    End Sub

    ''' <summary>
    ''' Connection changes can arrive off the UI thread, so the status refresh is marshalled first.
    ''' </summary>
    Private Sub BoutonPoussoir_ConnexionChange(Sender As Object, e As EventArgs) Handles BoutonPoussoir.ConnexionChange
        Try
            If InvokeRequired Then
                BeginInvoke(New DelegateBoutonPoussoirConnexionChange(AddressOf BoutonPoussoir_ConnexionChange), Sender, e)
            Else
                AfficherConnexionBoutonPoussoir()
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Continuous recording is toggled without the confirmation dialog before the bookmark click.
    ''' Doing it in this order means ActiverMenuSignet has already updated tsbSignet's enabled state
    ''' when the click fires.
    ''' </summary>
    Private Sub BoutonPoussoir_BoutonAppuye(Sender As Object, e As EventArgs) Handles BoutonPoussoir.BoutonAppuye
        Try
            If InvokeRequired Then
                BeginInvoke(New DelegateBoutonPoussoirEtatBouton(AddressOf BoutonPoussoir_BoutonAppuye), Sender, e)
            Else
                Enregistrer(False)
                tsbSignet.PerformClick()
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Release toggles recording again, so a press followed by a release flips the recording state
    ''' twice.
    ''' </summary>
    Private Sub BoutonPoussoir_BoutonRelache(Sender As Object, e As EventArgs) Handles BoutonPoussoir.BoutonRelache
        Try
            If InvokeRequired Then
                BeginInvoke(New DelegateBoutonPoussoirEtatBouton(AddressOf BoutonPoussoir_BoutonRelache), Sender, e)
            Else
                Enregistrer(False)
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

#End Region

#Region "Méthodes"

    ''' <summary>
    ''' The loop repeats only while the licence code is non-zero and the user picks Retry. The
    ''' dialog appears only when Verifier returns something other than the code read before the
    ''' first pass; otherwise Result is forced to Cancel and the loop ends. When the code is 0 the
    ''' loop exits after one pass.
    ''' </summary>
    Private Sub VerifierLicence()
        Dim ErrCodeInit As Integer = Dris.ret_code

        Dim EtatDifferent As Integer
        Dim Result As DialogResult
        Dim S As String

        Do

            ' Each pass refreshes the dongle name and the camera menus, so a licence lost or
            ' regained shows up in the UI at once.
            EtatDifferent = Verifier(True)
            tslLicence.Text = LireNomDongle()
            ActiverMenuCamera()

            If Dris.ret_code <> 0 Then

                ' Codes 420, 422 and 922 select the expired-licence text, and any other non-zero
                ' code selects the no-dongle text; the numeric code is appended in parentheses.
                Select Case Dris.ret_code
                    Case 420, 422, 922
                        S = My.Resources.lang.MessageLicenceExpiree
                    Case Else
                        S = My.Resources.lang.MessageAucunDongle
                End Select

                If EtatDifferent <> ErrCodeInit Then
                    Result = MessageBox.Show(S & " (" & Dris.ret_code.ToString & ")", My.Resources.lang.Information, MessageBoxButtons.RetryCancel, MessageBoxIcon.Information)
                Else
                    Result = System.Windows.Forms.DialogResult.Cancel
                End If

            End If
        Loop While Dris.ret_code <> 0 AndAlso Result = Windows.Forms.DialogResult.Retry
    End Sub

    ''' <summary>
    ''' Recording items need licence code 0, an open file and a connected camera. Without a valid
    ''' licence, both recording modes are switched off and their buttons unchecked. Navigation items
    ''' depend only on an open file.
    ''' </summary>
    Private Sub ActiverMenuCamera()
        Dim FichierOuvert As Boolean = FichierCamera.EstOuvert
        Dim CameraConnecte As Boolean = Camera.Connecte

        If Dris.ret_code = 0 Then
            tsmiEnregistrer.Enabled = (FichierOuvert AndAlso CameraConnecte)
            tsmiEnregistrerSiPassage.Enabled = (FichierOuvert AndAlso CameraConnecte)
        Else
            tsmiEnregistrer.Enabled = False
            tsmiEnregistrerSiPassage.Enabled = False
            FichierCamera.Enregistrer = False
            tsbEnregistrer.Checked = False
            FichierCamera.EnregistrerSiPassage = False
            tsbEnregistrerSiPassage.Checked = False
        End If

        tsmiDebut.Enabled = FichierOuvert
        tsmiReculerRapidement.Enabled = FichierOuvert
        tsmiReculer.Enabled = FichierOuvert
        tsmiReculerImage.Enabled = FichierOuvert
        tsmiAvancerImage.Enabled = FichierOuvert
        tsmiAvancer.Enabled = FichierOuvert
        tsmiAvancerRapidement.Enabled = FichierOuvert
        tsmiFin.Enabled = FichierOuvert

        ' Toolbar buttons copy the menu state just computed, so the two stay in step.
        tsbEnregistrer.Enabled = tsmiEnregistrer.Enabled
        tsbEnregistrerSiPassage.Enabled = tsmiEnregistrerSiPassage.Enabled

        'Controles de lecture
        flpMenuImage.Enabled = FichierOuvert
        tbIndexImage.Enabled = FichierOuvert

        ' The bookmark menus are recomputed last because the block above may have just switched
        ' the recording modes off.
        ActiverMenuSignet()
        ActiverMenuSignetImage()
    End Sub

    ''' <summary>
    ''' Bookmarks are allowed while either recording mode is on.
    ''' </summary>
    Private Sub ActiverMenuSignet()
        If Not FichierCamera.Enregistrer AndAlso Not FichierCamera.EnregistrerSiPassage Then
            tsbSignet.Enabled = False
            tsmiSignet.Enabled = False
        Else
            tsbSignet.Enabled = True
            tsmiSignet.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' An image bookmark needs a current search result in Recherche.
    ''' </summary>
    Private Sub ActiverMenuSignetImage()
        If Recherche Is Nothing Then
            tsbSignetImage.Enabled = False
            tsmiSignetImage.Enabled = False
        Else
            tsbSignetImage.Enabled = True
            tsmiSignetImage.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Delete and export need at least one selected filtered row; the second copies of these items
    ''' mirror tsmiSignetSupprimer.
    ''' </summary>
    Private Sub ActiverMenuSignetSupprimer()
        If dgvEnregistrementsFiltres.SelectedRows.Count = 0 Then
            tsbSignetSupprimer.Enabled = False
            tsmiSignetSupprimer.Enabled = False
        Else
            tsbSignetSupprimer.Enabled = True
            tsmiSignetSupprimer.Enabled = True
        End If

        tsmiSignetSupprimer2.Enabled = tsmiSignetSupprimer.Enabled
        tsmiSignetExporter.Enabled = tsmiSignetSupprimer.Enabled
        tsmiSignetExporter2.Enabled = tsmiSignetSupprimer.Enabled
    End Sub

    ''' <summary>
    ''' Confirmation is asked only when stopping and AfficherMessage is True; answering No leaves
    ''' the state as it was. Starting never asks.
    ''' </summary>
    Private Sub Enregistrer(Optional ByVal AfficherMessage As Boolean = True)
        If FichierCamera.Enregistrer AndAlso AfficherMessage Then
            If MessageBox.Show(My.Resources.lang.MessageArreterEnregistrement, My.Resources.lang.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        FichierCamera.Enregistrer = Not FichierCamera.Enregistrer
        tsbEnregistrer.Checked = FichierCamera.Enregistrer

        AfficherInfoImages()
        ActiverMenuSignet()
    End Sub

    ''' <summary>
    ''' Same toggle and confirmation rule as Enregistrer, applied to passage-triggered recording.
    ''' </summary>
    Private Sub EnregistrerSiPassage(Optional ByVal AfficherMessage As Boolean = True)
        If FichierCamera.EnregistrerSiPassage AndAlso AfficherMessage Then
            If MessageBox.Show(My.Resources.lang.MessageArreterEnregistrementSiPassage, My.Resources.lang.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        FichierCamera.EnregistrerSiPassage = Not FichierCamera.EnregistrerSiPassage
        tsbEnregistrerSiPassage.Checked = FichierCamera.EnregistrerSiPassage

        AfficherInfoImages()
        ActiverMenuSignet()
    End Sub

    Private Sub CenterMenuImage()
        ' Integer division centres the menu; a 800-pixel panel and a 300-pixel menu give Left 250.
        flpMenuImage.Left = (pImage.Width - flpMenuImage.Width) \ 2
    End Sub

    Private Sub AfficherInfoFichier()
        AfficherTitre()
        ActiverMenuCamera()

        ' Elapsed time is reset before AfficherInfoImages, which may overwrite it from Recherche.
        tsTempsEcoule.Value = TimeSpan.Zero
        AfficherInfoImages()

        tsbEnregistrer.Checked = FichierCamera.Enregistrer
        tsbEnregistrerSiPassage.Checked = FichierCamera.EnregistrerSiPassage
    End Sub

    ''' <summary>
    ''' The labels show either elapsed time since the first image or absolute dates, depending on a
    ''' setting. The slider range is 1 to NombreImages, or 0 to 0 when no file is open or it is
    ''' empty.
    ''' </summary>
    Public Sub AfficherInfoImages()
        If FichierCamera.EstOuvert AndAlso FichierCamera.NombreImages <> 0 Then
            If Parametres.AfficherTempsEcouleNavigation Then
                lblImageDebut.Text = Conversion.TimeSpanToString(FichierCamera.ObtenirTempsEcoule(FichierCamera.DateHeureDebut), "hh\:mm\:ss\.fff")
                lblImageFin.Text = Conversion.TimeSpanToString(FichierCamera.ObtenirTempsEcoule(FichierCamera.DateHeureFin), "hh\:mm\:ss\.fff")
            Else
                lblImageDebut.Text = FichierCamera.DateHeureDebut.ToString("dd/MM/yyyy HH:mm:ss.fff")
                lblImageFin.Text = FichierCamera.DateHeureFin.ToString("dd/MM/yyyy HH:mm:ss.fff")
            End If
            tbIndexImage.Minimum = 1
            tbIndexImage.Maximum = FichierCamera.NombreImages
        Else
            lblImageDebut.Text = ""
            lblImageFin.Text = ""

            dtDateHeureJour.Value = Date.MinValue
            tsTempsEcoule.Value = TimeSpan.Zero
            tbIndexImage.Minimum = 0
            tbIndexImage.Maximum = 0
        End If

        ' The handler is detached so that setting Value here does not raise
        ' tbIndexImage_ValueChanged; it is attached again at the end.
        RemoveHandler tbIndexImage.ValueChanged, AddressOf tbIndexImage_ValueChanged
        If Recherche IsNot Nothing Then

            dtDateHeureJour.Value = Recherche.DateHeure
            tsTempsEcoule.Value = Recherche.TempsEcoule
            tsslImagesValeur.Text = Recherche.Index.ToString & "/" & FichierCamera.NombreImages.ToString

            ' The index is clamped to the slider range; Recherche.Index 120 with 100 images puts
            ' the slider at 100.
            If Recherche.Index <= tbIndexImage.Maximum Then
                tbIndexImage.Value = Recherche.Index
            Else
                tbIndexImage.Value = tbIndexImage.Maximum
            End If

            SelectionnerEnregistrementFiltre()

        Else
            ' With no current image, the status shows only the count and the slider sits on the
            ' last image.
            tsslImagesValeur.Text = FichierCamera.NombreImages.ToString
            tbIndexImage.Value = tbIndexImage.Maximum
        End If
        AddHandler tbIndexImage.ValueChanged, AddressOf tbIndexImage_ValueChanged
    End Sub

    ''' <summary>
    ''' The previous bitmap is disposed first, so null bytes leave the picture box empty rather than
    ''' showing a stale frame.
    ''' </summary>
    Private Sub AfficherImage(ByVal Octets As Byte())
        LibererImage()
        If Octets IsNot Nothing Then
            _Image = Image.ConvertirBitmap(Octets)
        End If
        pbImage.Image = _Image
    End Sub

    Private Sub AfficherImage(ByVal DateHeure As Date)
        ' The received live frame is cleared before searching; on a hit, Direct is unchecked and
        ' the found frame is shown. On a miss, Recherche becomes Nothing and the current picture
        ' stays on screen.
        _DerniereImageRecue = Nothing

        Recherche = FichierCamera.RechercherImage(DateHeure)
        If Recherche IsNot Nothing Then
            tsbDirect.Checked = False
            AfficherImage(Recherche.Octets)
        End If

        ActiverMenuSignetImage()

        AfficherInfoImages()
    End Sub

    ''' <summary>
    ''' Same flow as the date overload, keyed by elapsed time.
    ''' </summary>
    Private Sub AfficherImage(ByVal Temps As TimeSpan)
        _DerniereImageRecue = Nothing
        Recherche = FichierCamera.RechercherImage(Temps)
        If Recherche IsNot Nothing Then
            tsbDirect.Checked = False
            AfficherImage(Recherche.Octets)
        End If

        ActiverMenuSignetImage()

        AfficherInfoImages()
    End Sub

    ''' <summary>
    ''' Same flow keyed by image index, used by the wheel handler with computed indexes.
    ''' </summary>
    Private Sub AfficherImage(ByVal Index As Integer)
        _DerniereImageRecue = Nothing
        Recherche = FichierCamera.RechercherImage(Index)
        If Recherche IsNot Nothing Then
            tsbDirect.Checked = False
            AfficherImage(Recherche.Octets)
        End If

        ActiverMenuSignetImage()

        AfficherInfoImages()
    End Sub

    ''' <summary>
    ''' Disposing before dropping the reference releases the bitmap's resources at once.
    ''' </summary>
    Private Sub LibererImage()
        If _Image IsNot Nothing Then
            _Image.Dispose()
            _Image = Nothing
        End If
    End Sub

    Private Sub AfficherDetectionMouvement(ByVal e As Camera.EventArgsDetectionMouvement)
    End Sub

    Private Sub SelectionnerEnregistrementFiltre()
        ' The grid selection follows the current image only when at most one row is selected, so a
        ' multi-row user selection is kept. Its handler is detached during the change, and an
        ' index of -1 means no matching row.
        If _EnregistrementsFiltresSelection.Count <= 1 Then
            RemoveHandler dgvEnregistrementsFiltres.SelectionChanged, AddressOf dgvEnregistrementsFiltres_SelectionChanged

            dgvEnregistrementsFiltres.ClearSelection()
            If Recherche IsNot Nothing Then
                Dim Index As Integer = FichierCamera.RechercherIndexEnregistrementFiltres(Recherche.DateHeure)
                If Index <> -1 Then
                    dgvEnregistrementsFiltres.Rows(Index).Selected = True
                End If
            End If

            AddHandler dgvEnregistrementsFiltres.SelectionChanged, AddressOf dgvEnregistrementsFiltres_SelectionChanged
        End If

    End Sub

    ''' <summary>
    ''' Any previous logo is disposed first. The resource copy is disposed after resizing, and the
    ''' picture box is invalidated so it repaints with the new size; at Zoom 200 the width is
    ''' 200*100/200 = 100.
    ''' </summary>
    Private Sub CreerLogo()
        If _Logo IsNot Nothing Then
            _Logo.Dispose()
            _Logo = Nothing
        End If

        Dim Logo As Bitmap = New Bitmap(My.Resources.TorneTiaLogo)
        If Logo IsNot Nothing Then
            ' The target logo width shrinks as zoom grows: at Zoom 100 it is LARGEUR_LOGO, 200
            ' pixels.
            Dim TailleLogo As New Size(CInt(LARGEUR_LOGO * 100 / pbImage.Zoom), 9999)
            _Logo = Image.Redimensionner(Logo, TailleLogo, True, InterpolationMode.Default)
            Logo.Dispose()
            pbImage.Invalidate()
        Else
            _Logo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Draws a translucent black band (alpha 100) across the bottom of the frame. The logo is
    ''' right-aligned and centred vertically in the band. The date goes on the bottom text line and
    ''' the elapsed time on the line above; both slots keep their places even when a line is hidden.
    ''' </summary>
    Private Sub IncrusterLogo(ByVal g As Graphics, ByVal Image As Bitmap, ByVal DateHeure As String, ByVal TempsEcoule As String)
        Dim FontDate As Font = Nothing

        Dim XImage As Integer
        Dim YImage As Integer
        Dim YPile As Integer
        Dim LargeurLogo As Integer
        Dim HauteurLogo As Integer

        Dim HauteurBandeau As Integer
        Dim SizeF As SizeF
        Dim BrushOmbre As SolidBrush = Nothing
        Dim BrushTexte As SolidBrush = Nothing
        Dim RectangleBandeau As Rectangle

        If Image IsNot Nothing Then
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit

            BrushOmbre = New SolidBrush(Color.FromArgb(100, Color.Black))
            BrushTexte = New SolidBrush(Color.White)

            ' At Zoom 100 the font is TAILLE_TEXTE, 16 pixels.
            FontDate = New Font(FontFamily.GenericMonospace, CSng(TAILLE_TEXTE * 100 / pbImage.Zoom), FontStyle.Bold, GraphicsUnit.Pixel)
            SizeF = g.MeasureString(DateHeure, FontDate)

            If _Logo IsNot Nothing Then
                ' The band fits two text lines or the logo, whichever is taller, plus OFFSET_X;
                ' text height 20 and logo 30 give max(40, 30) + OFFSET_X.
                HauteurBandeau = Math.Max(CInt(SizeF.Height * 2), _Logo.Height) + OFFSET_X
            Else
                HauteurBandeau = CInt(SizeF.Height * 2) + OFFSET_X
            End If

            RectangleBandeau = New Rectangle(0, Image.Height - HauteurBandeau, Image.Width, HauteurBandeau)
            g.FillRectangle(BrushOmbre, RectangleBandeau)

            If _Logo IsNot Nothing Then
                LargeurLogo = _Logo.Width
                HauteurLogo = _Logo.Height

                XImage = Image.Width - LargeurLogo - OFFSET_X
                ' This centres the logo inside the band: with image height 480, band 50 and logo
                ' 30, Y is 480 - 30 - 10 = 440.
                YImage = Image.Height - HauteurLogo - (HauteurBandeau - HauteurLogo) \ 2

                g.DrawImageUnscaled(_Logo, XImage, YImage)
            End If

            YPile = CInt(Image.Height - SizeF.Height)
            If Parametres.AfficherDateHeureSurImage Then
                g.DrawString(DateHeure, FontDate, BrushTexte, OFFSET_X, YPile)
            End If

            YPile = CInt(YPile - SizeF.Height)
            If Parametres.AfficherTempsEcouleSurImage Then
                g.DrawString(TempsEcoule, FontDate, BrushTexte, OFFSET_X, YPile)
            End If

            ' The font and brushes are created on each call and disposed here once drawing ends.
            If FontDate IsNot Nothing Then
                FontDate.Dispose()
                FontDate = Nothing
            End If

            If BrushOmbre IsNot Nothing Then
                BrushOmbre.Dispose()
                BrushOmbre = Nothing
            End If

            If BrushTexte IsNot Nothing Then
                BrushTexte.Dispose()
                BrushTexte = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' A negative wheel delta moves forward and a positive one moves back. Only Ctrl alone uses
    ''' LargeChange; Ctrl with Shift uses SmallChange. Value 50 with SmallChange 1 scrolling down
    ''' shows image 51.
    ''' </summary>
    Private Sub DefilementSouris(ByVal Defilement As Integer)
        If Defilement < 0 Then
            If Control.ModifierKeys = Keys.Control Then
                AfficherImage(tbIndexImage.Value + tbIndexImage.LargeChange)
            Else
                AfficherImage(tbIndexImage.Value + tbIndexImage.SmallChange)
            End If
        Else
            If Control.ModifierKeys = Keys.Control Then
                AfficherImage(tbIndexImage.Value - tbIndexImage.LargeChange)
            Else
                AfficherImage(tbIndexImage.Value - tbIndexImage.SmallChange)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Playback is stopped and its menu unchecked only while the timer runs.
    ''' </summary>
    Private Sub ArreterTimerLecture()
        If TimerLecture.Enabled Then
            tsmiLecture.Checked = False
            TimerLecture.Stop()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds a passage on channel 1 stamped now and sends it through the normal handler on the UI
    ''' thread, so the same channel and setting filters apply.
    ''' </summary>
    Private Sub tsbSimulerPhotocellule_Click(sender As Object, e As EventArgs) Handles tsbSimulerPhotocellule.Click
        Dim f As New EventArgsPassage
        f.Canal = 1
        f.DateHeurePhotocellule = Date.Now
        Chronometre_PassageRecu(Nothing, f)
    End Sub

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are disposed only on explicit disposal, and Finally makes sure the base class
        ' disposes even if that step throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
