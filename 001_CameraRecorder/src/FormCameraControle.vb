' Provides a window for driving the main form's camera by hand. The constructor fills a combo box
' with the adjustable settings. Changing the selection stores the chosen setting in _Commande. One
' shared click handler turns the pressed button and the tbIncrementation value into a signed step
' and sends it to My.Forms.FormMain.Camera. AttenteReponseCamera blocks a new command while it is
' True.
Imports CameraRecorder.Camera

Public Class FormCameraControle

    Private _Commande As Camera.EnumCommande
    ''' <summary>
    ''' While True, every button click is ignored; each accepted click sets it.
    ''' </summary>
    Friend AttenteReponseCamera As Boolean

    Public Sub New()
        InitializeComponent()
        ModuleCommun.AppliquerModele(Me)
        AttenteReponseCamera = False
        AfficherTexteCulture()
    End Sub

    Public Sub AfficherTexteCulture()
        ' Each item pairs an EnumCommande value (Id) with its localized label (Valeur).
        Dim lstCommandes As New List(Of Syvivex.Controles.IntItem)
        Me.Text = My.Resources.lang.ControleCamera
        lstCommandes.Clear()
        lstCommandes.Add(New Syvivex.Controles.IntItem(EnumCommande.Zoom, My.Resources.lang.Zoom & " (" & My.Resources.lang.PTZ & ")"))
        lstCommandes.Add(New Syvivex.Controles.IntItem(EnumCommande.MiseAuPoint, My.Resources.lang.MiseAuPoint & " (" & My.Resources.lang.PTZ & ")"))
        lstCommandes.Add(New Syvivex.Controles.IntItem(EnumCommande.Optique, My.Resources.lang.Optique & " (" & My.Resources.lang.PTZ & ")"))
        lstCommandes.Add(New Syvivex.Controles.IntItem(EnumCommande.ZoomOpticsSetup, My.Resources.lang.Zoom & " (" & My.Resources.lang.Digital & ")"))
        lstCommandes.Add(New Syvivex.Controles.IntItem(EnumCommande.MiseAuPointOpticsSetup, My.Resources.lang.MiseAuPoint & " (" & My.Resources.lang.Digital & ")"))
        ' The members are set before DataSource, so binding uses Id as the selected value and
        ' Valeur as the shown text.
        cbCommande.ValueMember = "Id"
        cbCommande.DisplayMember = "Valeur"
        cbCommande.DataSource = lstCommandes.ToArray

        lblIncrementation.Text = My.Resources.lang.Incrementation
        lblMinimum.Text = My.Resources.lang.Min
        lblMaximum.Text = My.Resources.lang.Max
    End Sub

    Private Sub cbCommande_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCommande.SelectedValueChanged
        If cbCommande IsNot Nothing Then
            ' Setting DataSource may raise this event, so _Commande can take the first item, Zoom,
            ' before the user picks anything.
            _Commande = CInt(cbCommande.SelectedValue)
            ' Only focus and optics settings have an automatic mode, so only they show
            ' btAutomatique.
            If _Commande = EnumCommande.MiseAuPoint OrElse _Commande = EnumCommande.Optique OrElse _Commande = EnumCommande.MiseAuPointOpticsSetup Then
                btAutomatique.Visible = True
            Else
                btAutomatique.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Up and down drive tilt, and left and right drive pan, whatever _Commande holds. The other
    ''' buttons act on the selected setting.
    ''' </summary>
    Private Sub btHaut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btMoins.Click, btGauche.Click, btDroite.Click, btBas.Click, btHaut.Click, btPlus.Click, btAutomatique.Click
        If AttenteReponseCamera = False Then
            AttenteReponseCamera = True
            Dim val As Integer = tbIncrementation.Value
            If sender Is btHaut Then
                My.Forms.FormMain.Camera.Inclinaison(val)
            ElseIf sender Is btBas Then
                My.Forms.FormMain.Camera.Inclinaison(-val)
            ElseIf sender Is btGauche Then
                My.Forms.FormMain.Camera.Panoramique(-val)
            ElseIf sender Is btDroite Then
                My.Forms.FormMain.Camera.Panoramique(val)
            Else
                If sender Is btMoins Then
                    ' With an increment of 5 and Zoom selected, btMoins sends Zoom(-5) and btPlus
                    ' sends Zoom(5).
                    val = -val
                ElseIf sender Is btAutomatique Then
                    ' A value of 0 means automatic mode below. For a focus or optics setting,
                    ' btPlus with an increment of 0 also triggers automatic mode.
                    val = 0
                End If

                Select Case _Commande
                    Case EnumCommande.Zoom
                        My.Forms.FormMain.Camera.Zoom(val)
                    Case EnumCommande.MiseAuPoint
                        If val = 0 Then
                            My.Forms.FormMain.Camera.MiseAuPointAutomatique(True)
                        Else
                            My.Forms.FormMain.Camera.MiseAuPoint(val)
                        End If
                    Case EnumCommande.Optique
                        If val = 0 Then
                            My.Forms.FormMain.Camera.OptiqueAutomatique(True)
                        Else
                            My.Forms.FormMain.Camera.Optique(val)
                        End If
                    Case EnumCommande.Luminosite
                        My.Forms.FormMain.Camera.Luminosite(val)
                    Case EnumCommande.ZoomOpticsSetup
                        My.Forms.FormMain.Camera.ZoomOpticsSetup(val)
                    Case EnumCommande.MiseAuPointOpticsSetup
                        If val = 0 Then
                            My.Forms.FormMain.Camera.MiseAuPointAutomatiqueOpticsSetup()
                        Else
                            My.Forms.FormMain.Camera.MiseAuPointOpticsSetup(val)
                        End If
                End Select
            End If
        End If
    End Sub

End Class
