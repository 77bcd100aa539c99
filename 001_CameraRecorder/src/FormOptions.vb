''' <summary>
''' Options dialog that edits recording settings held in the shared FormMain.Parametres object. The
''' constructor builds the designer controls, applies the common template, fills in culture-specific
''' captions, then copies the current settings into the controls. Only the OK click handler writes
''' control values back to that same object. The missed-transponder checkbox enables or disables the
''' three time-difference inputs together with their labels.
''' </summary>
Public Class FormOptions

#Region "Constructeur et déstructeur"
    Public Sub New()
        '-------------------------------------------------------------------------------
        ' Appelé lors de la création de l'instance
        '-------------------------------------------------------------------------------
        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        ' Runs after InitializeComponent so the template finds every designer control already
        ' created, and before the captions and values are set.
        ModuleCommun.AppliquerModele(Me)

        AfficherTexteCulture()
        ' Loading data last means setting the missed-transponder checkbox can raise CheckedChanged
        ' and sync the difference controls. The event fires only when the value changes, so if the
        ' loaded value matches the designer state, those controls keep their designer Enabled
        ' setting.
        LireDonnees()
    End Sub

#End Region

#Region "Méthodes privées"

    Private Sub AfficherTexteCulture()
        '-------------------------------------------------------------------------------
        ' Affiche le texte correspondant à la culture active
        '-------------------------------------------------------------------------------
        Me.Text = My.Resources.lang.Options

        tpSystemeChronometrage.Text = My.Resources.lang.SystemeChronometrage

        ' The group caption joins two resource strings, so it follows the active culture on both
        ' sides of the slash.
        gbCameraDecodeur.Text = My.Resources.lang.Camera & " / " & My.Resources.lang.SystemeChronometrage
        chkEnregistrementSiPhotoCellule.Text = My.Resources.lang.EnregistrementSiPhotocellule
        chkEnregistrementSiTranspondeur.Text = My.Resources.lang.EnregistrementSiPassageIdentifie
        chkEnregistrementSiTranspondeurManque.Text = My.Resources.lang.EnregistrementSiPassageIdentifieManque
        ' Only the word before the parenthesised code is localized; the code itself is the same in
        ' every culture.
        lblDifferenceSTA.Text = My.Resources.lang.Difference & " (STA) :"
        lblDifferenceBOX.Text = My.Resources.lang.Difference & " (BOX) :"
        lblDifferenceBXX.Text = My.Resources.lang.Difference & " (BXX) :"

        gbMemoireTampon.Text = My.Resources.lang.MemoireTampon
        lblAvantPassage.Text = My.Resources.lang.AvantPassage & " :"
        ' The millisecond unit is a literal, not a resource, so it is identical in every culture.
        lblAvantPassageUnite.Text = "ms"
        lblApresPassage.Text = My.Resources.lang.ApresPassage & " :"
        lblApresPassageUnite.Text = "ms"

        btOK.Text = My.Resources.lang.OK
        btAnnuler.Text = My.Resources.lang.Annuler
    End Sub

    Private Sub LireDonnees()
        '-------------------------------------------------------------------------------
        ' Affiche les données dans les contrôles d'affichage
        '-------------------------------------------------------------------------------
        With FormMain.Parametres
            chkEnregistrementSiPhotoCellule.Checked = .EnregistrementSiPhotoCellule
            chkEnregistrementSiTranspondeur.Checked = .EnregistrementSiTranspondeur
            chkEnregistrementSiTranspondeurManque.Checked = .EnregistrementSiTranspondeurManque

            ' NumericUpDown.Value is Decimal, hence the conversion; a stored value outside the
            ' control's Minimum..Maximum range throws ArgumentOutOfRangeException here, during
            ' construction.
            numDifferenceSTA.Value = CType(.DifferenceSTA, Decimal)
            numDifferenceBOX.Value = CType(.DifferenceBOX, Decimal)
            numDifferenceBXX.Value = CType(.DifferenceBXX, Decimal)

            numAvantPassage.Value = CType(.MemoireTamponAvantPassage, Decimal)
            numApresPassage.Value = CType(.MemoireTamponApresPassage, Decimal)
        End With
    End Sub

    Private Sub EcrireDonnees()
        '-------------------------------------------------------------------------------
        ' Mémorise les données
        '-------------------------------------------------------------------------------
        With FormMain.Parametres
            ' Writes straight into the object FormMain holds, so changes are visible to the rest
            ' of the program as soon as this returns.
            .EnregistrementSiPhotoCellule = chkEnregistrementSiPhotoCellule.Checked
            .EnregistrementSiTranspondeur = chkEnregistrementSiTranspondeur.Checked
            .EnregistrementSiTranspondeurManque = chkEnregistrementSiTranspondeurManque.Checked

            ' Convert.ToInt32 rounds a Decimal to the nearest integer, with midpoints going to the
            ' even neighbour (2.5 gives 2, 3.5 gives 4). This matters only if the control allows
            ' decimal places.
            .DifferenceSTA = Convert.ToInt32(numDifferenceSTA.Value)
            .DifferenceBOX = Convert.ToInt32(numDifferenceBOX.Value)
            .DifferenceBXX = Convert.ToInt32(numDifferenceBXX.Value)

            .MemoireTamponAvantPassage = Convert.ToInt32(numAvantPassage.Value)
            .MemoireTamponApresPassage = Convert.ToInt32(numApresPassage.Value)
        End With
    End Sub

#End Region

#Region "Evènement GUI"

    ''' <summary>
    ''' The handler name differs from the checkbox name; the Handles clause is what binds it.
    ''' </summary>
    Private Sub chkEnregistrementSiPassageTranspondeurManque_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnregistrementSiTranspondeurManque.CheckedChanged
        '-------------------------------------------------------------------------------
        ' Active / désactive les contrôles liés au transpondeur manqué
        '-------------------------------------------------------------------------------
        lblDifferenceSTA.Enabled = chkEnregistrementSiTranspondeurManque.Checked
        ' Each of the three differences has a label, an input and a unit label, and all nine
        ' follow the checkbox's state.
        numDifferenceSTA.Enabled = chkEnregistrementSiTranspondeurManque.Checked
        lblDifferenceUniteSTA.Enabled = chkEnregistrementSiTranspondeurManque.Checked

        lblDifferenceBOX.Enabled = chkEnregistrementSiTranspondeurManque.Checked
        numDifferenceBOX.Enabled = chkEnregistrementSiTranspondeurManque.Checked
        lblDifferenceUniteBOX.Enabled = chkEnregistrementSiTranspondeurManque.Checked

        lblDifferenceBXX.Enabled = chkEnregistrementSiTranspondeurManque.Checked
        numDifferenceBXX.Enabled = chkEnregistrementSiTranspondeurManque.Checked
        lblDifferenceUniteBXX.Enabled = chkEnregistrementSiTranspondeurManque.Checked
    End Sub

    ''' <summary>
    ''' This is the only caller of EcrireDonnees, so closing the form any other way leaves the
    ''' settings unchanged.
    ''' </summary>
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        '-------------------------------------------------------------------------------
        ' Enregistre les données
        '-------------------------------------------------------------------------------
        EcrireDonnees()
    End Sub
#End Region

End Class
