Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Images et icône de l'application.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CameraRecorder.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Camera16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Camera16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Camera24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Camera24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraChronometre24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraChronometre24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraEnregistrer16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraEnregistrer16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraEnregistrer24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraEnregistrer24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraEnregistrerChronometre16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraEnregistrerChronometre16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraEnregistrerChronometre24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraEnregistrerChronometre24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraFenetre16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraFenetre16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraLire16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraLire16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CameraLire24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CameraLire24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Document16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Document16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocumentModifier16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocumentModifier16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocumentOuvrir16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocumentOuvrir16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocumentSupprimer16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocumentSupprimer16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FigerDefilement16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FigerDefilement16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FigerDefilement24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FigerDefilement24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Horloge16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Horloge16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Horloge24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Horloge24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Image24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Image24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Invalide16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Invalide16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Joystick16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Joystick16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Joystick24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Joystick24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Langue_en16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Langue_en16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaArrierePas16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaArrierePas16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaArrierePas24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaArrierePas24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaArriereRapide16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaArriereRapide16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaArriereRapide24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaArriereRapide24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaAvantPas16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaAvantPas16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaAvantPas24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaAvantPas24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaAvantRapide16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaAvantRapide16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaAvantRapide24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaAvantRapide24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaDebut16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaDebut16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaDebut24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaDebut24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaFin16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaFin16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaFin24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaFin24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaLecture16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaLecture16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediaStop16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediaStop16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Memoire24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Memoire24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationAutomatique24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationAutomatique24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationBas24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationBas24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationDroite24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationDroite24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationGauche24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationGauche24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationHaut24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationHaut24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationMoins24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationMoins24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NavigationPlus24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavigationPlus24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Options16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Options16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Options24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Options24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Photocellule16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Photocellule16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Quitter16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Quitter16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Rafraichir16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Rafraichir16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Signet16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Signet16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Signet24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Signet24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SignetAjouter16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SignetAjouter16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SignetAjouter24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SignetAjouter24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SignetEnregistrer16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SignetEnregistrer16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SignetSupprimer16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SignetSupprimer16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SignetSupprimer24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SignetSupprimer24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SystemeChronometrage16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SystemeChronometrage16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SystemeChronometrage24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SystemeChronometrage24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Syvivex() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Syvivex"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TorneTiaAPropos() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TorneTiaAPropos"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TorneTiaFond() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TorneTiaFond"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TorneTiaLogo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TorneTiaLogo"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Transpondeur16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Transpondeur16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Valide16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Valide16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zoom16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Zoom16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zoom24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Zoom24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomArriere16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomArriere16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomArriere24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomArriere24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomAvant16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomAvant16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomAvant24x24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomAvant24x24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomPleineHauteur16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomPleineHauteur16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomPleineLargeur16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomPleineLargeur16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZoomTailleReelle16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZoomTailleReelle16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TorneTia() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("TorneTia"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module
End Namespace
