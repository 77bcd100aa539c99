' Handles the main window's events for viewing, navigating, recording and filtering camera images,
' and passes camera and timing-device notifications to the UI thread. Images come either from the
' live camera (Camera_ImagesRecues) or from the open camera file through AfficherImage.
' pbImage_Paint overlays the date and elapsed time of whichever source is current. Navigation
' buttons, the trackbar and the playback timer all end in AfficherImage. The filtered-records grid
' is virtual and pulls its cells from FichierCamera when needed, and its selection is kept across
' refreshes as a set of record hash codes. Events from Camera and Chronometre that arrive off the
' UI thread are re-posted with BeginInvoke before they touch any control.
Imports System.Net
Imports System.IO
Imports System.Drawing.Text
Imports System.Threading
Imports System.Text
Imports Syvivex.Fonctions
Imports Syvivex.Fonctions.Conversion

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Evènements Image "

    ''' <summary>
    ''' Picks the overlay text in a fixed order. A live image received from the camera comes first,
    ''' then the position last found in the file (Recherche). If neither exists, the overlay shows
    ''' DateTime.MinValue and a zero elapsed time, so the logo is still drawn. For a live image the
    ''' camera file computes the elapsed time from the timestamp, while a search result already
    ''' carries its own TempsEcoule.
    ''' </summary>
    Private Sub pbImage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbImage.Paint
        Dim DateHeure As String
        Dim TempsEcoule As String

        If _DerniereImageRecue IsNot Nothing Then
            DateHeure = _DerniereImageRecue.DateHeure.ToString("dd/MM/yyyy HH:mm:ss.fff")
            TempsEcoule = TimeSpanToString(Me.FichierCamera.ObtenirTempsEcoule(_DerniereImageRecue.DateHeure), "hh\:mm\:ss\.fff")
        ElseIf Me.Recherche IsNot Nothing Then
            DateHeure = Me.Recherche.DateHeure.ToString("dd/MM/yyyy HH:mm:ss.fff")
            TempsEcoule = TimeSpanToString(Me.Recherche.TempsEcoule, "hh\:mm\:ss\.fff")
        Else
            DateHeure = DateTime.MinValue.ToString("dd/MM/yyyy HH:mm:ss.fff")
            TempsEcoule = TimeSpanToString(TimeSpan.Zero, "hh\:mm\:ss\.fff")
        End If

        IncrusterLogo(e.Graphics, _Image, DateHeure, TempsEcoule)
    End Sub

    ''' <summary>
    ''' Shows the zoom as a percentage, e.g. 150 gives "150 %", and calls CreerLogo again after
    ''' every zoom change.
    ''' </summary>
    Private Sub pbImage_ZoomChange(ByVal sender As Object) Handles pbImage.ZoomChange
        tstZoom.Text = String.Format("{0} %", pbImage.Zoom)
        CreerLogo()
    End Sub

    ''' <summary>
    ''' Keeps the image menu centred each time the panel is laid out again, for example after a
    ''' resize.
    ''' </summary>
    Private Sub pImage_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles pImage.Layout
        CenterMenuImage()
    End Sub
#End Region

#Region " Evenement Controle "
    ''' <summary>
    ''' Shared by the date picker and the elapsed-time control. When the user clicks either one
    ''' while a file with images is open, live mode is switched off and the current search result is
    ''' dropped. The navigation handlers then look the position up again from tbIndexImage.
    ''' </summary>
    Private Sub dtDateHeureJour_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dtDateHeureJour.MouseDown, tsTempsEcoule.MouseDown
        If Me.FichierCamera.EstOuvert AndAlso Me.FichierCamera.NombreImages <> 0 Then
            tsbDirect.Checked = False
            Me.Recherche = Nothing
        End If
    End Sub

    Private Sub dtDateHeureJour_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dtDateHeureJour.KeyDown
        If Me.FichierCamera.EstOuvert AndAlso Me.FichierCamera.NombreImages <> 0 Then
            ' Only Enter jumps to the typed date and time; any other key just edits the picker
            ' without moving the image.
            If e.KeyCode = Keys.Enter Then
                AfficherImage(dtDateHeureJour.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the date picker: the elapsed-time value is sent to AfficherImage only when
    ''' Enter is pressed.
    ''' </summary>
    Private Sub tsTempsEcoule_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tsTempsEcoule.KeyDown
        If Me.FichierCamera.EstOuvert AndAlso Me.FichierCamera.NombreImages <> 0 Then
            If e.KeyCode = Keys.Enter Then
                AfficherImage(tsTempsEcoule.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves every navigation button and its menu twin, and the sender decides the
    ''' move. Nothing happens unless a file with at least one image is open. Time-based moves count
    ''' in seconds from the timestamp of the current image. Frame moves change the index by one,
    ''' Debut goes to index 1 and Fin goes to the trackbar maximum.
    ''' </summary>
    Private Sub btDebut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
     Handles btDebut.Click, btFin.Click, btAvancer.Click, btReculer.Click, btAvancerRapidement.Click, btReculerRapidement.Click, _
      tsmiDebut.Click, tsmiFin.Click, tsmiAvancer.Click, tsmiReculer.Click, tsmiAvancerImage.Click, tsmiReculerImage.Click, _
      tsmiAvancerRapidement.Click, tsmiReculerRapidement.Click
        Dim Index As Integer

        If Me.FichierCamera.EstOuvert AndAlso Me.FichierCamera.NombreImages <> 0 Then
            ' Playback is stopped first, so TimerLecture cannot advance the trackbar away from the
            ' position chosen here.
            ArreterTimerLecture()

            Index = tbIndexImage.Value

            ' The last search is reused only when it matches the trackbar index. Otherwise it is
            ' looked up again, so the time-based moves below start from the image actually at the
            ' thumb.
            If Me.Recherche Is Nothing OrElse Me.Recherche.Index <> Index Then
                Me.Recherche = Me.FichierCamera.RechercherImage(Index)
            End If

            If sender Is btDebut OrElse sender Is tsmiDebut Then
                AfficherImage(1)
            ElseIf sender Is btReculer OrElse sender Is tsmiReculer Then
                ' Steps back one second by time, not by frames. For example, an image stamped
                ' 12:00:10.000 asks for 12:00:09.000, and the fast-back button below asks for
                ' 12:00:05.000.
                AfficherImage(Me.Recherche.DateHeure.Subtract(TimeSpan.FromSeconds(1)))
            ElseIf sender Is btReculerRapidement OrElse sender Is tsmiReculerRapidement Then
                AfficherImage(Me.Recherche.DateHeure.Subtract(TimeSpan.FromSeconds(5)))
            ElseIf sender Is tsmiReculerImage Then
                ' Single-image steps go by index, so they move exactly one frame whatever the
                ' recording rate.
                AfficherImage(Index - 1)
            ElseIf sender Is tsmiAvancerImage Then
                AfficherImage(Index + 1)
            ElseIf sender Is btAvancer OrElse sender Is tsmiAvancer Then
                AfficherImage(Me.Recherche.DateHeure.Add(TimeSpan.FromSeconds(1)))
            ElseIf sender Is btAvancerRapidement OrElse sender Is tsmiAvancerRapidement Then
                AfficherImage(Me.Recherche.DateHeure.Add(TimeSpan.FromSeconds(5)))
            ElseIf sender Is btFin OrElse sender Is tsmiFin Then
                ' Goes to the last index the trackbar allows.
                AfficherImage(tbIndexImage.Maximum)
            End If
        End If
    End Sub
#End Region

#Region " Evènements lecture "
    ''' <summary>
    ''' Plays at the configured rate. The timer interval is 1000 ms divided by ImagesSeconde and
    ''' rounded by CInt: 25 images per second gives 40 ms and 30 gives 33 ms. Each tick moves the
    ''' trackbar on by one (see TimerLecture_Tick).
    ''' </summary>
    Private Sub tsmiLecture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiLecture.Click
        TimerLecture.Interval = CInt(1000 / Me.Parametres.ImagesSeconde)
        tsmiLecture.Checked = True
        TimerLecture.Start()
    End Sub

    Private Sub tsmiStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiStop.Click
        ArreterTimerLecture()
    End Sub

#End Region

#Region " Evènements ScrollBar "
    ''' <summary>
    ''' _ScrollEnCours stays True from mouse down to mouse up on the trackbar. Playback is stopped
    ''' so the timer does not move the thumb while the user drags it.
    ''' </summary>
    Private Sub tbIndexImage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbIndexImage.MouseDown
        _ScrollEnCours = True
        ArreterTimerLecture()
    End Sub

    Private Sub tbIndexImage_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbIndexImage.MouseUp
        _ScrollEnCours = False
    End Sub

    Private Sub tbIndexImage_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbIndexImage.MouseWheel
        ' WinForms passes a HandledMouseEventArgs for the wheel. Marking it handled stops the
        ' TrackBar's own wheel scrolling, so only DefilementSouris moves the position.
        ' Mono passes a plain MouseEventArgs.
        If TypeOf e Is HandledMouseEventArgs Then CType(e, HandledMouseEventArgs).Handled = True
        DefilementSouris(e.Delta)
    End Sub

    ''' <summary>
    ''' Every change of the trackbar value shows the image at that index, including the change made
    ''' on each tick by TimerLecture_Tick.
    ''' </summary>
    Private Sub tbIndexImage_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbIndexImage.ValueChanged
        AfficherImage(tbIndexImage.Value)
    End Sub
#End Region

#Region " Evènements Grid Enregistrements Filtres "

    ''' <summary>
    ''' CellValueNeeded drives a grid in virtual mode. Rows store no data, and each cell is read
    ''' from the camera file by row index when it is needed. A row index that yields no record gives
    ''' an empty cell.
    ''' </summary>
    Private Sub dgvEnregistrementsFiltres_CellValueNeeded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles dgvEnregistrementsFiltres.CellValueNeeded
        Dim Enregistrement As FichierCamera.Enregistrement

        Enregistrement = Me.FichierCamera(e.RowIndex)
        If Enregistrement IsNot Nothing Then
            Select Case e.ColumnIndex
                Case colType.Index
                    ' When several flags are set, the type icon follows a fixed priority:
                    ' photocell first, then transponder, then bookmark. For example, a record
                    ' flagged both Transpondeur and Signet shows the transponder icon, and a
                    ' record with none of these flags shows no icon.
                    If (Enregistrement.Flag And FichierCamera.Enregistrement.EnumFlag.Photocellule) <> 0 Then
                        e.Value = _ImagePhotocellule
                    ElseIf (Enregistrement.Flag And FichierCamera.Enregistrement.EnumFlag.Transpondeur) <> 0 Then
                        e.Value = _ImageTranspondeur
                    ElseIf (Enregistrement.Flag And FichierCamera.Enregistrement.EnumFlag.Signet) <> 0 Then
                        e.Value = _ImageSignet
                    Else
                        e.Value = Nothing
                    End If

                Case ColNumero.Index
                    e.Value = Enregistrement.Transpondeur

                Case colDateHeure.Index
                    e.Value = Enregistrement.DateHeure

                Case colTemps.Index
                    ' The time column is not stored in the record. It is computed by the camera
                    ' file from the record's timestamp each time the cell is requested.
                    e.Value = Me.FichierCamera.ObtenirTempsEcoule(Enregistrement.DateHeure)
            End Select
        Else
            e.Value = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clicking a column header that has no sort glyph first clears the glyph of every other
    ''' column, so only one column ever shows a direction. The clicked column's glyph then toggles,
    ''' and the direction becomes a sort expression such as "DateHeure DESC". That expression is
    ''' saved in the settings and handed to the camera file.
    ''' </summary>
    Private Sub dgvEnregistrementsFiltres_ColumnHeaderMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvEnregistrementsFiltres.ColumnHeaderMouseClick
        Dim i As Integer

        If dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.None Then
            For i = 0 To dgvEnregistrementsFiltres.ColumnCount - 1
                If dgvEnregistrementsFiltres.Columns(i).HeaderCell.SortGlyphDirection <> SortOrder.None Then
                    dgvEnregistrementsFiltres.Columns(i).HeaderCell.SortGlyphDirection = SortOrder.None
                End If
            Next
        End If

        ' A column that had no glyph becomes Ascending. So the first click on a column sorts
        ' ascending, and later clicks alternate between descending and ascending.
        If dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending Then
            dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
        Else
            dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
        End If

        Select Case e.ColumnIndex
            Case colType.Index
                If dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending Then
                    Me.Parametres.TrierEnregistrement = "Flag ASC"
                Else
                    Me.Parametres.TrierEnregistrement = "Flag DESC"
                End If

            ' The date and elapsed-time columns share one sort key because elapsed time is derived
            ' from DateHeure, so both orders are the same.
            Case colDateHeure.Index, colTemps.Index
                If dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending Then
                    Me.Parametres.TrierEnregistrement = "DateHeure ASC"
                Else
                    Me.Parametres.TrierEnregistrement = "DateHeure DESC"
                End If

            Case ColNumero.Index
                If dgvEnregistrementsFiltres.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending Then
                    Me.Parametres.TrierEnregistrement = "Transpondeur ASC"
                Else
                    Me.Parametres.TrierEnregistrement = "Transpondeur DESC"
                End If
        End Select

        ' Assigning Tri is what re-sorts the file's records. The copy kept in the settings is read
        ' again by AppliquerOptionsCamera, and by AfficherEnregistrementsFiltres to detect DESC.
        Me.FichierCamera.Tri = Me.Parametres.TrierEnregistrement
    End Sub

    ''' <summary>
    ''' Stores the selection as hash codes of the selected records rather than row numbers. This
    ''' lets AfficherEnregistrementsFiltres select the same records again after a filter or sort
    ''' change reorders the rows. Selecting exactly one row also shows the image at that record's
    ''' time. With several rows, or none, only the stored set and the bookmark-delete menu are
    ''' updated.
    ''' </summary>
    Private Sub dgvEnregistrementsFiltres_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvEnregistrementsFiltres.SelectionChanged
        Dim Index As Integer
        Dim SelectedIndex As Integer()

        ' The stored set is rebuilt from scratch each time, so an empty selection leaves it empty.
        _EnregistrementsFiltresSelection.Clear()

        SelectedIndex = dgvEnregistrementsFiltres.ObtenirIndexLignesSelectionnees()

        For Index = 0 To SelectedIndex.Length - 1
            _EnregistrementsFiltresSelection.Add(Me.FichierCamera(SelectedIndex(Index)).GetHashCode)
        Next

        If SelectedIndex.Length = 1 Then
            AfficherImage(Me.FichierCamera(SelectedIndex(0)).DateHeure)
        End If

        ActiverMenuSignetSupprimer()
    End Sub
#End Region

#Region " Evènements Fichier Camera "

    ''' <summary>
    ''' Any change in the set of filtered records rebuilds the grid and restores the remembered
    ''' selection.
    ''' </summary>
    Private Sub FichierCamera_EnregistrementsFiltresChange(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FichierCamera.EnregistrementsFiltresChange
        AfficherEnregistrementsFiltres()
    End Sub

    ''' <summary>
    ''' Shared by three checkboxes; with no Handles clause it runs only when attached through
    ''' AddHandler. Each box sets or clears its own bit in the camera file's Filtre mask. For
    ''' example, if Photocellule is already in the mask, checking Signet adds the Signet bit with Or
    ''' and keeps Photocellule, and unchecking it removes only that bit with And Not. Any sender
    ''' other than chkSignet or chkPhotocellule is treated as chkTranspondeur.
    ''' </summary>
    Private Sub chkSignet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sender Is chkSignet Then
            If chkSignet.Checked Then
                Me.FichierCamera.Filtre = Me.FichierCamera.Filtre Or FichierCamera.Enregistrement.EnumFlag.Signet
            Else
                Me.FichierCamera.Filtre = Me.FichierCamera.Filtre And Not FichierCamera.Enregistrement.EnumFlag.Signet
            End If
        ElseIf sender Is chkPhotocellule Then
            If chkPhotocellule.Checked Then
                Me.FichierCamera.Filtre = Me.FichierCamera.Filtre Or FichierCamera.Enregistrement.EnumFlag.Photocellule
            Else
                Me.FichierCamera.Filtre = Me.FichierCamera.Filtre And Not FichierCamera.Enregistrement.EnumFlag.Photocellule
            End If
        Else
            If chkTranspondeur.Checked Then
                Me.FichierCamera.Filtre = Me.FichierCamera.Filtre Or FichierCamera.Enregistrement.EnumFlag.Transpondeur
            Else
                Me.FichierCamera.Filtre = Me.FichierCamera.Filtre And Not FichierCamera.Enregistrement.EnumFlag.Transpondeur
            End If
        End If

        ' The mask is saved in the settings, so OuvrirFichierCamera applies it again to the next
        ' file it opens.
        Me.Parametres.FiltrerEnregistrement = Me.FichierCamera.Filtre
        SelectionnerEnregistrementFiltre()
    End Sub

#End Region

#Region " Evènements Timer "
    ''' <summary>
    ''' Runs once a second. While recording is on, either continuously or on passage, it refreshes
    ''' the image counts. If a camera object exists, it also shows frame rate, bandwidth and file
    ''' size. Bandwidth switches to Mo/s above 1,000,000 bytes per second but divides by 1024×1024:
    ''' 2,000,000 B/s shows 1.91 Mo/s, while 500,000 B/s shows 488.28 Ko/s.
    ''' </summary>
    Private Sub Timer1s_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1s.Tick
        If Me.FichierCamera.Enregistrer _
            OrElse Me.FichierCamera.EnregistrerSiPassage Then
            AfficherInfoImages()
        End If

        If Me.Camera IsNot Nothing Then
            Dim ImagesParSeconde As Integer
            Dim OctetsParSeconde As Integer
            Dim Bandepassante As Single
            Dim BandepassanteUnite As String

            ImagesParSeconde = Me.Camera.ImagesParSeconde
            OctetsParSeconde = Me.Camera.OctetsParSeconde

            tsslImagesParSecondeValeur.Text = ImagesParSeconde.ToString

            If OctetsParSeconde > 1000000 Then
                Bandepassante = OctetsParSeconde / (1024 * 1024)
                BandepassanteUnite = " Mo/s"
            Else
                Bandepassante = OctetsParSeconde / 1024
                BandepassanteUnite = " Ko/s"
            End If
            tsslBandePassanteValeur.Text = Bandepassante.ToString("0.00") & BandepassanteUnite

            ' File size follows the same scheme. Above 1,000,000,000 bytes it is divided by 1024³
            ' and shown in Go, so 1,500,000,000 bytes shows 1.40 Go. Otherwise it is shown in Mo.
            If Me.FichierCamera.TailleFichier > 1000000000 Then
                Bandepassante = Me.FichierCamera.TailleFichier / (1024 * 1024 * 1024)
                BandepassanteUnite = " Go"
            Else
                Bandepassante = Me.FichierCamera.TailleFichier / (1024 * 1024)
                BandepassanteUnite = " Mo"
            End If
            tsslTailleFichierValeur.Text = Bandepassante.ToString("0.00") & BandepassanteUnite
        End If
    End Sub

    ''' <summary>
    ''' Works as a one-shot timer: it stops itself before calling VerifierLicence, so each Start
    ''' leads to a single check.
    ''' </summary>
    Private Sub TimerInfo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerInfo.Tick
        TimerInfo.Stop()
        VerifierLicence()
    End Sub

    ''' <summary>
    ''' One playback step moves the trackbar on by one, and tbIndexImage_ValueChanged then shows the
    ''' next image. At the maximum, playback stops instead of wrapping to the start.
    ''' </summary>
    Private Sub TimerLecture_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerLecture.Tick
        If tbIndexImage.Value < tbIndexImage.Maximum Then
            tbIndexImage.Value += 1
        Else
            ArreterTimerLecture()
        End If
    End Sub
#End Region

#Region " Camera "

    ''' <summary>
    ''' Puts the status bar into a connecting state showing the configured address, compression and
    ''' resolution; an empty resolution shows the default label. It then pushes the file options,
    ''' connects and asks for the MAC address. The video stream is requested later, in
    ''' Camera_DonneesRecues, once the MAC reply is accepted. Exceptions are passed to
    ''' EcrireException with True and are not rethrown.
    ''' </summary>
    Private Sub OuvrirConnexionCamera()
        Try
            tsslCameraValeur.Text = Me.Parametres.AdresseIp & " (" & My.Resources.lang.ConnexionEnCours & ")"
            tsslCamera.Image = My.Resources.Invalide16x16
            tsslCompressionValeur.Text = Me.Parametres.Compression.ToString
            If Me.Parametres.Resolution = "" Then
                tsslResolutionValeur.Text = My.Resources.lang.ParDefaut
            Else
                tsslResolutionValeur.Text = Me.Parametres.Resolution
            End If
            tsslImagesParSecondeValeur.Text = ""
            tsslBandePassanteValeur.Text = ""
            tsslTailleFichierValeur.Text = ""
            tsslImagesValeur.Text = ""

            AppliquerOptionsCamera()

            Me.Camera.Connexion(Me.Parametres.AdresseIp, Me.Parametres.Utilisateur, Me.Parametres.MotPasse)
            Me.Camera.LireAdresseMac()
            ' One large trackbar step (page keys or a click on the track) covers one second of
            ' images at the configured rate.
            tbIndexImage.LargeChange = Me.Parametres.ImagesSeconde
        Catch ex As Exception
            EcrireException(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no camera object exists.
    ''' </summary>
    Private Sub FermerConnexionCamera()
        If Me.Camera IsNot Nothing Then
            Me.Camera.FermerConnexion()
        End If
    End Sub

#End Region

#Region " FichierCamera "

    ''' <summary>
    ''' Opens or creates the camera file in the given FileMode. If no file is configured, a name
    ''' built from the current date and minute, with the .cam extension, is placed in My Documents
    ''' and saved in the settings. The saved filter mask is applied before the file is opened. Then
    ''' the view is reset, the grid is refilled and the last image is shown. Any failure is logged
    ''' through EcrireException with False.
    ''' </summary>
    Private Sub OuvrirFichierCamera(ByVal Mode As System.IO.FileMode)
        Try
            If Me.Parametres.FichierCamera = "" Then
                Me.Parametres.FichierCamera = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Date.Now.ToString("yyyy-MM-dd HH_mm") & ".cam")
            End If

            Me.FichierCamera.Filtre = Me.Parametres.FiltrerEnregistrement
            Me.FichierCamera.Ouvrir(Me.Parametres.FichierCamera, Mode)
            ' The image found in the previous file is dropped with it.
            Me.Recherche = Nothing
            AppliquerOptionsCamera()
            AfficherInfoFichier()
            ActiverMenuSignetSupprimer()
            LibererImage()
            pbImage.Image = Nothing
            AfficherEnregistrementsFiltres()
            ' Going through btDebut_Click shows the last image, and does nothing when the new file
            ' has no images.
            btFin.PerformClick()
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the virtual grid for the current filtered set and selects again every record whose
    ''' hash code the SelectionChanged handler stored. That handler is detached for the whole
    ''' rebuild, so clearing and reselecting rows neither overwrites the stored set nor moves the
    ''' image.
    ''' </summary>
    Private Sub AfficherEnregistrementsFiltres()
        Dim IndexEnregistrement As Integer
        Dim IndexEnregistrementSelectionne As Integer = -1
        Dim EstTriDescendant As Boolean

        RemoveHandler dgvEnregistrementsFiltres.SelectionChanged, AddressOf dgvEnregistrementsFiltres_SelectionChanged

        ' Setting RowCount to 0 first drops every row, so all cells are requested again from
        ' CellValueNeeded even when the count stays the same.
        dgvEnregistrementsFiltres.RowCount = 0
        dgvEnregistrementsFiltres.RowCount = Me.FichierCamera.NombreEnregistrementsFiltres
        dgvEnregistrementsFiltres.ClearSelection()

        ' The row to scroll to is the first reselected row in ascending order but the last one in
        ' descending order. For example, with rows 2 and 7 reselected, the grid scrolls to 2 when
        ' sorted ascending and to 7 when sorted descending.
        If Me.Parametres.TrierEnregistrement.Contains("DESC") Then
            EstTriDescendant = True
        Else
            EstTriDescendant = False
        End If

        For IndexEnregistrement = 0 To Me.FichierCamera.NombreEnregistrementsFiltres - 1
            If _EnregistrementsFiltresSelection.Contains(Me.FichierCamera(IndexEnregistrement).GetHashCode) Then
                dgvEnregistrementsFiltres.Rows(IndexEnregistrement).Selected = True

                If EstTriDescendant OrElse IndexEnregistrementSelectionne = -1 Then
                    IndexEnregistrementSelectionne = IndexEnregistrement
                End If
            End If
        Next

        ' Scrolls only when tsbFigerDefilementGrille is checked and at least one row was
        ' reselected.
        If tsbFigerDefilementGrille.Checked AndAlso IndexEnregistrementSelectionne <> -1 Then
            dgvEnregistrementsFiltres.FirstDisplayedScrollingRowIndex = IndexEnregistrementSelectionne
        End If

        AddHandler dgvEnregistrementsFiltres.SelectionChanged, AddressOf dgvEnregistrementsFiltres_SelectionChanged
    End Sub

    ''' <summary>
    ''' Copies the buffer sizes before and after a passage, and the sort expression, into the camera
    ''' file. It is called from both OuvrirConnexionCamera and OuvrirFichierCamera.
    ''' </summary>
    Private Sub AppliquerOptionsCamera()
        Me.FichierCamera.MemoireTamponAvantPassage = Me.Parametres.MemoireTamponAvantPassage
        Me.FichierCamera.MemoireTamponApresPassage = Me.Parametres.MemoireTamponApresPassage
        Me.FichierCamera.Tri = Me.Parametres.TrierEnregistrement
    End Sub

#End Region

#Region " Gestion Evènement Camera "

    ''' <summary>
    ''' Updates the camera status icon and text, then the camera menus. On connection it also turns
    ''' live mode on by clicking tsbDirect if it is unchecked, which raises that button's Click
    ''' event instead of only setting Checked.
    ''' </summary>
    Private Sub AfficherConnexionCamera()
        If Me.Camera.Connecte Then
            tsslCamera.Image = My.Resources.Valide16x16
            tsslCameraValeur.Text = Me.Parametres.AdresseIp & " (" & My.Resources.lang.Connecte & ")"
            If Not tsbDirect.Checked Then
                tsbDirect.PerformClick()
            End If
        Else
            tsslCamera.Image = My.Resources.Invalide16x16
            tsslCameraValeur.Text = Me.Parametres.AdresseIp & " (" & My.Resources.lang.Deconnecte & ")"
        End If
        ActiverMenuCamera()
    End Sub

    ''' <summary>
    ''' Camera events can be raised off the UI thread. The handler posts itself back with
    ''' BeginInvoke and does the work only once it runs on the UI thread.
    ''' </summary>
    Private Sub Camera_ConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs) _
            Handles Camera.ConnexionChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateCameraConnexionChange(AddressOf Camera_ConnexionChange), {Sender, e})
            Else
                AfficherConnexionCamera()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, re-posting itself if needed. Received images are first saved to the
    ''' file when recording is on, either continuously or on passage. Then, in live mode, only the
    ''' last image of the batch is shown: a batch of 3 shows element 2, and an empty batch shows
    ''' nothing. The shown image is kept in _DerniereImageRecue so pbImage_Paint can overlay its
    ''' timestamp.
    ''' </summary>
    Private Sub Camera_ImagesRecues(ByVal Sender As Object, ByVal e As Camera.EventArgsCameraImage) _
            Handles Camera.ImagesRecues
        Dim IndexDerniereImage As Integer

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateCameraImagesRecues(AddressOf Camera_ImagesRecues), {Sender, e})
            Else
                If Me.FichierCamera.Enregistrer _
                        OrElse Me.FichierCamera.EnregistrerSiPassage Then
                    Me.FichierCamera.EnregistrerImagesRecues(e.ImagesRecues)
                End If

                If tsbDirect.Checked Then
                    IndexDerniereImage = e.ImagesRecues.Length - 1

                    If IndexDerniereImage >= 0 Then
                        _DerniereImageRecue = e.ImagesRecues(IndexDerniereImage)
                        AfficherImage(_DerniereImageRecue.Octets)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles camera command replies on the UI thread, by command. For most commands a status
    ''' other than 200 OK shows an error box. Pan, tilt, zoom, brightness, focus and optics commands
    ''' also accept 204 No Content, and they clear the control form's waiting flag.
    ''' </summary>
    Private Sub Camera_DonneesRecues(ByVal Sender As Object, ByVal e As Camera.EventArgsDonneesRecues) Handles Camera.DonneesRecues
        Dim Reponse As String()

        Reponse = Nothing

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateCameraDonneesRecues(AddressOf Camera_DonneesRecues), {Sender, e})
            Else
                Select Case e.Commande
                    Case Camera.EnumCommande.LireVideoMjpg
                        If e.CodeHttp <> Net.HttpStatusCode.OK Then
                            AfficherMessageErreurCamera(e)
                        End If

                    Case Camera.EnumCommande.LireAdresseMac
                        If e.CodeHttp = Net.HttpStatusCode.OK Then
                            ' The MAC reply is text of the form key=value and is split on '='. The
                            ' MJPEG stream is requested, at the configured rate, compression and
                            ' resolution, only if the key names the eth0 MAC address and the value
                            ' with its colons removed appears in _AddressesMAC.
                            Reponse = Me.Camera.Encodage.GetString(e.Octets, 0, e.Octets.Length - 1).Split("="c)

                            If Reponse(0).Contains("Network.eth0.MACAddress") AndAlso _
                                    Array.IndexOf(_AddressesMAC, Reponse(1).Replace(":", "")) <> -1 Then
                                Me.Camera.LireVideoMjpg(Me.Parametres.ImagesSeconde, Me.Parametres.Compression, Me.Parametres.Resolution)
                            Else
                                ' A camera whose address is not in the list gets no video: the
                                ' status is refreshed and an error box is shown.
                                AfficherConnexionCamera()
                                MessageBox.Show(My.Resources.lang.MessageCameraNonValide & vbCrLf & My.Resources.lang.MessageCameraNonValide2, My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        Else
                            AfficherConnexionCamera()
                            AfficherMessageErreurCamera(e)
                        End If
                    Case CameraRecorder.Camera.EnumCommande.Panoramique, Camera.EnumCommande.Inclinaison, Camera.EnumCommande.Zoom, Camera.EnumCommande.Luminosite, Camera.EnumCommande.MiseAuPoint, _
                            CameraRecorder.Camera.EnumCommande.Optique, Camera.EnumCommande.MiseAuPointAutomatique, Camera.EnumCommande.OptiqueAutomatique, Camera.EnumCommande.MiseAuPointAutomatiqueOpticsSetup, Camera.EnumCommande.MiseAuPointOpticsSetup, _
                            CameraRecorder.Camera.EnumCommande.ZoomOpticsSetup
                        ' The backing field m_FormCameraControle is tested because reading
                        ' My.Forms.FormCameraControle would create the form when none is open.
                        If Not My.Forms.m_FormCameraControle Is Nothing Then
                            My.Forms.FormCameraControle.AttenteReponseCamera = False
                        End If
                        If e.CodeHttp <> Net.HttpStatusCode.OK AndAlso e.CodeHttp <> Net.HttpStatusCode.NoContent Then
                            AfficherMessageErreurCamera(e)
                        End If
                    Case Else
                        If e.CodeHttp <> Net.HttpStatusCode.OK Then
                            AfficherMessageErreurCamera(e)
                        End If
                End Select
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each motion detection is appended to _DetectionsMouvements on the UI thread, in the order
    ''' the posted calls run.
    ''' </summary>
    Private Sub Camera_DetectionMouvement(ByVal Sender As Object, ByVal e As Camera.EventArgsDetectionMouvement) Handles Camera.DetectionMouvement
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateCameraDetectionMouvement(AddressOf Camera_DetectionMouvement), {Sender, e})
            Else
                _DetectionsMouvements.Add(e)
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

    Private Sub Camera_DetectionMouvementConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs) _
           Handles Camera.DetectionMouvementConnexionChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateCameraDetectionMouvementConnexionChange(AddressOf Camera_DetectionMouvementConnexionChange), {Sender, e})
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub
#End Region


#Region " Chronometre "

    ''' <summary>
    ''' The message shows the HTTP code both as a number and as its enum name. String concatenation
    ''' turns the enum into its numeric value, and ToString gives the name, e.g. Erreur 404
    ''' "NotFound".
    ''' </summary>
    Public Sub AfficherMessageErreurCamera(ByVal e As Camera.EventArgsDonneesRecues)
        MessageBox.Show(My.Resources.lang.MessageErreurReponseCamera & vbCrLf & My.Resources.lang.Erreur & " " & e.CodeHttp & " """ & e.CodeHttp.ToString & """", My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Opens the timing device only when its connection is enabled, using a serial port or IP
    ''' depending on the settings. The received-data log file is opened in every case, one file per
    ''' day named yyyy-MM-dd.txt under Log in the data directory. On failure the status shows
    ''' disconnected, an error box appears and the exception is logged.
    ''' </summary>
    Private Sub OuvrirConnexionChronometre()
        Dim FichierDonneesRecues As String
        Dim Connexion As Syvivex.Chronometre.Connexion

        Try
            Connexion = Me.Parametres.ChronometreConnexion

            If Connexion.Activer Then
                If Connexion.UtiliserPortSerie Then
                    Chronometre.OuvrirConnexion(Connexion.PortSerie, Connexion.Protocole)
                Else
                    Chronometre.OuvrirConnexion(Connexion.AdresseIP, Connexion.PortDistant, Connexion.Protocole, "", Connexion.PortLocal)
                End If
            End If

            FichierDonneesRecues = Path.Combine(Fichier.ObtenirRepertoireData, "Log\" & DateTime.Now.ToString("yyyy-MM-dd") & ".txt")
            Chronometre.OuvrirFichierDonneesRecues(FichierDonneesRecues, False)

            tsslChronometre.Visible = Connexion.Activer
            tsslChronometreValeur.Visible = Connexion.Activer

            AppliquerOptionsChronometre()
        Catch ex As Exception
            tsslChronometreValeur.Text = Me.Parametres.ChronometreConnexion.ToString(False) & " (" & My.Resources.lang.Deconnecte & ")"
            MessageBox.Show(My.Resources.lang.MessageErreurChronometre & vbCrLf & ex.Message, My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Closes both the connection and the data log that OuvrirConnexionChronometre opened.
    ''' </summary>
    Private Sub FermerConnexionChronometre()
        Chronometre.FermerConnexion()
        Chronometre.FermerFichierDonneesRecues()
    End Sub

    ''' <summary>
    ''' Sets the missed-transponder time for each channel. STA and BOX get their own values, and
    ''' every channel from the one after BOX up to B16 shares DifferenceBXX. The loop relies on
    ''' those channels being consecutive enum values.
    ''' </summary>
    Private Sub AppliquerOptionsChronometre()
        Chronometre.TempsTranspondeursManques(Syvivex.Chronometre.Systeme.EnumCanalSyvivex.STA) = Me.Parametres.DifferenceSTA
        Chronometre.TempsTranspondeursManques(Syvivex.Chronometre.Systeme.EnumCanalSyvivex.BOX) = Me.Parametres.DifferenceBOX
        For IndexType As Integer = Syvivex.Chronometre.Systeme.EnumCanalSyvivex.BOX + 1 To Syvivex.Chronometre.Systeme.EnumCanalSyvivex.B16
            Chronometre.TempsTranspondeursManques(IndexType) = Me.Parametres.DifferenceBXX
        Next
        Chronometre.DetecterTranspondeursManques = Me.Parametres.EnregistrementSiTranspondeurManque
        Chronometre.TempsCourseHeureJour = Me.Parametres.ChronometreConnexion.TempsCourseHeureJour
    End Sub

    ''' <summary>
    ''' Any state other than connected or disconnected is shown as connecting.
    ''' </summary>
    Private Sub AfficherConnexionChronometre()
        If Chronometre.Connexion = Syvivex.Chronometre.Systeme.EnumConnexion.Connecte Then
            tsslChronometre.Image = My.Resources.Valide16x16
            tsslChronometreValeur.Text = Me.Parametres.ChronometreConnexion.ToString(False) & " (" & My.Resources.lang.Connecte & ")"
        Else
            tsslChronometre.Image = My.Resources.Invalide16x16

            If Chronometre.Connexion = Syvivex.Chronometre.Systeme.EnumConnexion.Deconnecte Then
                tsslChronometreValeur.Text = Me.Parametres.ChronometreConnexion.ToString(False) & " (" & My.Resources.lang.Deconnecte & ")"
            Else
                tsslChronometreValeur.Text = Me.Parametres.ChronometreConnexion.ToString(False) & " (" & My.Resources.lang.ConnexionEnCours & ")"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posts itself to the UI thread with BeginInvoke when raised elsewhere, then updates the
    ''' timing-device status.
    ''' </summary>
    Private Sub Chronometre_ConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs) _
            Handles Chronometre.ConnexionChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateChronometreConnexionChange(AddressOf Chronometre_ConnexionChange), {Sender, e})
            Else
                AfficherConnexionChronometre()
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Raw received bytes are written to the console, decoded with the timing device's own
    ''' encoding. The handler touches no control and is not posted to the UI thread.
    ''' </summary>
    Private Sub Chronometre_DonneeRecue(ByVal Sender As Object, ByVal e As Syvivex.Chronometre.EventArgsDonneesRecues) _
            Handles Chronometre.DonneesRecues
        Console.Write(Chronometre.Encodage.GetString(e.Octets))
    End Sub

    Private Sub Chronometre_EtatRecu(ByVal Sender As Object, ByVal e As System.EventArgs) _
            Handles Chronometre.EtatRecu
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateChronometreEtatRecu(AddressOf Chronometre_EtatRecu), {Sender, e})
            End If
        Catch ex As Exception
            EcrireException(ex, False)
        End Try
    End Sub

#End Region

End Class
