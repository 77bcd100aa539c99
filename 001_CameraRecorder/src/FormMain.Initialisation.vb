' Code-behind part of the main window that sets up its state and layout, reports unexpected
' errors, handles language switching, routes keyboard shortcuts and builds the window title. The
' constructor runs Initialisation, which loads Parametres first because the language, the dialog
' folders and the title all read from it. The language menu is filled with the available
' languages, and Langue_Click writes the chosen one back into Parametres before applying and
' saving it. ProcessCmdKey turns shortcuts into clicks on existing buttons and menu items, so each
' shortcut runs the same code path as the mouse.
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.IO

Imports Syvivex
Imports Syvivex.Fonctions

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Twelve-hex-digit hardware address strings written without separators and kept as a fixed
    ''' list on the form.
    ''' </summary>
    Private _AddressesMAC() As String = New String() {"00408CF47680", "00408CF47681", "00408CF47682", "00408CF47683", "00408CF47684", "00408CF47685", _
                                                      "00408CF47686", "00408CF47687", "00408CF47688", "00408CF47689", "00408CF47690", "00408CF4767E", _
                                                      "00408CF4767F", "ACCC8E03378D", "ACCC8E040FD6", "ACCC8E040FE1", "ACCC8E040FD8", "ACCC8E040FD2", _
                                                      "ACCC8E040FD1", "ACCC8E040FDC", "ACCC8E040FD5", "ACCC8E040FE4", "ACCC8E040FE3", "ACCC8E040FD9", _
                                                      "ACCC8E040FDD", "ACCC8E040FDA", "ACCC8E040FE2", "ACCC8E040FDE", "ACCC8E040FD4", "ACCC8E4D9C64", _
                                                      "ACCC8E040FD7", "ACCC8E294952", "ACCC8E294ACD", "ACCC8E294A39", "ACCC8E2949A3", "ACCC8E9BFC95", _
                                                      "ACCC8E989655", "ACCC8E989DBC", "ACCC8E989AAE", "ACCC8E92E48D", "ACCC8E9C16F2", "ACCC8E9C175A", _
                                                      "ACCC8E9C171D", "ACCC8E9C1740", "ACCC8E9C1314", "ACCC8E9C192E", "ACCC8E29AD95", "ACCC8E29B22B", _
                                                      "ACCC8E29E89A", "00408CF2D1EA", "ACCC8E9CECF2", "ACCC8EA5FE70", "ACCC8EA5FE76", "ACCC8E9CF5D9", _
                                                      "ACCC8E9CF5E4", "ACCC8EA5FD61", "ACCC8E9CF5A6", "ACCC8EA5FE9B", "00408CF2D1EA", "ACCC8E29E89A", _
                                                      "ACCC8E040FE0", "ACCC8EBC1445", "ACCC8EBC6F75", "ACCC8EBD1DE3", "ACCC8EBD1CB2", "ACCC8EBC6FBB", _
                                                      "ACCC8EBC7031", "ACCC8EBD1DAC", "ACCC8EBD1E09", "ACCC8EC98B3F"}

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must run first, because Initialisation sets up the designer's
        ' controls (menus, dialogs, grid columns).
        Initialisation()

        ' The handlers are attached only after Initialisation, so an exception thrown during setup
        ' is not routed to them. The first one receives unhandled exceptions from any thread in
        ' the domain.
        AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf Application_UnhandledException
        ' Receives exceptions that escape Windows Forms event handlers on the UI thread.
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf Application_ThreadException
    End Sub

    Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        ' Both global handlers use the default of no message box, so these errors are only traced.
        EcrireException(DirectCast(e.ExceptionObject, Exception))
    End Sub

    Private Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        EcrireException(e.Exception)
    End Sub

    ''' <summary>
    ''' Always writes the exception to the trace. The dialog is optional and combines two localized
    ''' lines, the failing method's name and the message.
    ''' </summary>
    Public Sub EcrireException(ByVal ex As Exception, Optional ByVal AfficherMessageBox As Boolean = False)
        TraceApp.Ecrire(ex)
        If AfficherMessageBox = True Then
            MessageBox.Show(My.Resources.lang.MessageErreurSurvenue & vbNewLine & _
                            My.Resources.lang.MessageErreurSurvenueSyvivex & vbNewLine & vbNewLine & _
                            ex.TargetSite.Name & vbNewLine & ex.Message, _
                            My.Resources.lang.Erreur, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub AfficherLanguesDisponible()
        Dim bmp As Bitmap
        ' Langues holds culture codes and NomLangues holds display names. The loop pairs them by
        ' index, so both arrays must have the same length and order.
        Dim Langues As String() = Langue.ObtenirLangues()
        Dim NomLangues As String() = Langue.ObtenirNomLangues()

        tsmiLangue.DropDownItems.Clear()
        For i As Integer = 0 To NomLangues.Length - 1
            Try
                ' The resource name is built from the code. For example, the code "fr" gives
                ' "Langue_fr16x16". A missing or non-bitmap resource leaves the item with no icon.
                bmp = DirectCast(My.Resources.Resources.ResourceManager.GetObject("Langue_" & Langues(i) & "16x16"), Bitmap)
            Catch ex As Exception
                bmp = Nothing
            End Try

            Dim ts As ToolStripMenuItem = New ToolStripMenuItem(NomLangues(i), bmp, AddressOf Langue_Click)
            ' The Tag keeps the culture code, which Langue_Click reads back.
            ts.Tag = Langues(i)
            tsmiLangue.DropDownItems.Add(ts)
        Next
    End Sub

    ''' <summary>
    ''' Applique un changement de langue
    ''' </summary>
    Private Sub ChangerLangue()
        'Change la langue pour le futur
        My.Application.ChangeUICulture(Parametres.Langue)

        'Modifie le menu langue
        Dim bmp As Bitmap

        ' Uses the same resource naming as the menu items, so the menu header shows the flag of
        ' the current language.
        Try
            bmp = DirectCast(My.Resources.Resources.ResourceManager.GetObject("Langue_" & Parametres.Langue & "16x16"), Bitmap)
        Catch ex As Exception
            bmp = Nothing
        End Try
        tsmiLangue.Image = bmp

        'Applique les changements
        AfficherTexteCulture()
    End Sub

    Private Sub Langue_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ts As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        ' Order matters: the settings are updated, then the culture and texts are applied, and
        ' only then are the settings saved to storage.
        Parametres.Langue = ts.Tag.ToString
        ChangerLangue()
        CameraRecorder.Parametres.Ecrire(Parametres)
    End Sub

    Private Sub Initialisation()
        ' Turns off rounded toolstrip edges globally; the main menu then gets its own renderer
        ' with a custom colour table.
        DirectCast(ToolStripManager.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
        tsMenu.Renderer = New ToolStripProfessionalRenderer(New CouleurMenu)

        Me.Icon = My.Resources.Resources.TorneTia

        'Lit les parametres
        Parametres = CameraRecorder.Parametres.Lire()

        'Zooms
        tsmiZoom.DropDown = cmsZoom
        ' Both the menu entry and the toolbar dropdown share one zoom context menu, so they always
        ' show the same choices.
        tsddbZoom.DropDown = cmsZoom

        'Créer objet
        FichierCamera = New FichierCamera()

        'Image vide
        _Image = Nothing
        'Photocellule
        Dim bmp As Bitmap = New Bitmap(My.Resources.Resources.Photocellule16x16)
        If Not bmp Is Nothing Then
            ' Each icon is copied into a bitmap owned by the form, and the temporary bitmap is
            ' disposed right away.
            _ImagePhotocellule = New Bitmap(bmp)
            bmp.Dispose()
        Else
            _ImagePhotocellule = Nothing
        End If
        'Transpondeur
        bmp = New Bitmap(My.Resources.Resources.Transpondeur16x16)
        If Not bmp Is Nothing Then
            _ImageTranspondeur = New Bitmap(bmp)
            bmp.Dispose()
        Else
            _ImageTranspondeur = Nothing
        End If
        'Signet
        bmp = New Bitmap(My.Resources.Resources.Signet16x16)
        If Not bmp Is Nothing Then
            _ImageSignet = New Bitmap(bmp)
            bmp.Dispose()
        Else
            _ImageSignet = Nothing
        End If

        'Detection mouvements
        _DetectionsMouvements = New List(Of Camera.EventArgsDetectionMouvement)
        ' Seeds the detection list with one entry: a single rectangle at the origin, with width
        ' and height 0.5, stamped with the current time.
        _DetectionsMouvements.Add(New Camera.EventArgsDetectionMouvement(DateTime.Now, New RectangleF() {New RectangleF(0, 0, 0.5F, 0.5F)}))

        'Logo
        CreerLogo()

        'UnsafeHeaderParsing
        ToggleAllowUnsafeHeaderParsing(False)

        'Créer caméra
        Camera = New Camera()
        ' No frame has arrived yet. The camera object is created just above this line.
        _DerniereImageRecue = Nothing

        'Chronomètre
        Chronometre = New Syvivex.Chronometre.Systeme

        'Bouton poussoir
        BoutonPoussoir = New Syvivex.Controles.BoutonPoussoirRS232

        'Créer objet
        _EnregistrementsFiltresSelection = New HashSet(Of Integer)
        DemandeSynchronisation = False

        'Dossiers
        If File.Exists(Parametres.FichierCamera) = True Then
            ' Dialogs open in the folder of the last camera file if that file still exists.
            ' Otherwise they open in the user's Documents folder. The save dialog uses the same
            ' folder.
            OpenFileDialog.InitialDirectory = Path.GetDirectoryName(Parametres.FichierCamera)
        Else
            OpenFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End If
        SaveFileDialog.InitialDirectory = OpenFileDialog.InitialDirectory

        'Type colonnes
        colType.DefaultCellStyle.NullValue = Nothing
        ' Typed columns make the grid sort and format real values rather than text.
        ColNumero.ValueType = GetType(Integer)
        colDateHeure.ValueType = GetType(DateTime)
        colDateHeure.DefaultCellStyle.Format = "dd/MM/yyyy HH:mm:ss.fff"
        colTemps.ValueType = GetType(TimeSpan)
        ' Backslashes escape the separators in the TimeSpan format. For example, 1 h 2 min 3.045 s
        ' displays as "01:02:03.045".
        colTemps.DefaultCellStyle.Format = "hh\:mm\:ss\.fff"

        'Culture
        AfficherLanguesDisponible()
        ' The menu is built first, and then the current language is applied, which sets the menu
        ' icon and refreshes all texts.
        ChangerLangue()
        tslLicence.Text = ModuleCommun.LireNomDongle()

        ' Runs last, once the settings, the camera object and the file object all exist.
        ActiverMenuCamera()
    End Sub

    ''' <summary>
    ''' Uses reflection to reach the framework's internal network settings instance and write its
    ''' private header-parsing flag. It returns True only if the assembly, type, instance and field
    ''' are all found. Otherwise it returns False and changes nothing. Initialisation passes False
    ''' and ignores the result.
    ''' </summary>
    Private Shared Function ToggleAllowUnsafeHeaderParsing(ByVal enable As Boolean) As Boolean
        ' Get the assembly that contains the internal class
        Dim a As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(System.Net.Configuration.SettingsSection))

        If (a IsNot Nothing) Then
            ' Use the assembly in order to get the internal type for the internal class
            Dim t As System.Type = a.[GetType]("System.Net.Configuration.SettingsSectionInternal")

            If (t IsNot Nothing) Then
                ' Use the internal static property to get an instance of the internal settings class
                ' If the static instance isn't created already the property will create it for us
                Dim o As Object = t.InvokeMember("Section",
                System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.GetProperty, Nothing, Nothing, New Object(-1) {})

                If (o IsNot Nothing) Then
                    ' Locate the private bool field that tells the framework if unsafe header parsing is allowed
                    Dim fi As System.Reflection.FieldInfo = t.GetField("useUnsafeHeaderParsing", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)

                    If (fi IsNot Nothing) Then
                        fi.SetValue(o, enable)
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Each shortcut is compared with the full key combination, modifiers included, so Ctrl+S and
    ''' Ctrl+Shift+S never match each other. A matched key returns True so the key is not processed
    ''' further. Unmatched keys go to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = (Keys.Control Or Keys.L) Then
            tsbDirect.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.S) Then
            tsbEnregistrer.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Shift Or Keys.S) Then
            tsbEnregistrerSiPassage.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.B) Then
            tsbSignet.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Shift Or Keys.B) Then
            tsbSignetImage.PerformClick()
            Return True
        ElseIf keyData = Keys.Delete Then
            ' Delete is consumed only when the filtered-recordings grid has focus. Otherwise it
            ' falls through to the base handler, so Delete keeps working in other controls.
            If dgvEnregistrementsFiltres.Focused = True Then
                tsbSignetSupprimer.PerformClick()
                Return True
            End If
        ElseIf keyData = (Keys.Control Or Keys.Home) Then
            btDebut.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Shift Or Keys.Left) Then
            btReculerRapidement.PerformClick()
            Return True
        ElseIf keyData = (Keys.Shift Or Keys.Left) Then
            btReculer.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Left) Then
            tsmiReculerImage.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Right) Then
            tsmiAvancerImage.PerformClick()
            Return True
        ElseIf keyData = (Keys.Shift Or Keys.Right) Then
            btAvancer.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Shift Or Keys.Right) Then
            btAvancerRapidement.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.End) Then
            btFin.PerformClick()
            Return True
        ElseIf keyData = (Keys.Control Or Keys.Oemplus) _
                 OrElse keyData = (Keys.Add Or Keys.Control) Then
            tsbZoomAvant.PerformClick()
            Return True
        ElseIf keyData = (Keys.D6 Or Keys.Control) OrElse keyData = (Keys.Subtract Or Keys.Control) OrElse keyData = (Keys.OemMinus Or Keys.Control) Then
            tsbZoomArriere.PerformClick()
            Return True
        ElseIf keyData = (Keys.D0 Or Keys.Control) OrElse keyData = (Keys.NumPad0 Or Keys.Control) Then
            tsmiTailleReelle.PerformClick()
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Affiche le titre de la fenetre
    ''' </summary>
    Private Sub AfficherTitre()
        Dim AppTitre As String

        AppTitre = My.Application.Info.AssemblyName & " (" & My.Application.Info.Version.ToString(3) & ") - " & My.Application.Info.CompanyName

        ' When a camera file is open, its path from the settings is placed before the application
        ' title.
        If FichierCamera.EstOuvert = True Then
            Me.Text = Parametres.FichierCamera & " - " & AppTitre
        Else
            Me.Text = AppTitre
        End If
    End Sub

End Class
