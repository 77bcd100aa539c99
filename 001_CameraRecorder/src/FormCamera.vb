''' <summary>
''' A dialog for editing the camera's address, credentials, frame rate, compression and resolution,
''' all held in FormMain.Parametres. The constructor fills the resolution list with only a default
''' entry and then loads the saved values. On load, the form clicks btResolution, which creates a
''' Camera and asks it for its resolutions. The reply arrives through DonneesRecues and is moved to
''' the UI thread. There it is parsed to rebuild the list, keeping the saved choice when it is
''' offered. OK copies the control values back into Parametres.
''' </summary>
Public Class FormCamera
    Public WithEvents Camera As Camera
    ''' <summary>
    ''' Set to False on load so a failed first resolution request stays silent. Any LireResolutions
    ''' reply sets it to True, so later manual clicks report errors.
    ''' </summary>
    Private _AfficherMessageErreur As Boolean

    Public Sub New()
        InitializeComponent()
        AppliquerModele(Me)
        AfficherTexteCulture()

        RemplirResolution()
        LireDonnees()
    End Sub

    Private Sub AfficherTexteCulture()
        Me.Text = My.Resources.lang.ConnexionCamera
        gbCamera.Text = My.Resources.lang.Camera
        lblAdresseIp.Text = My.Resources.lang.AdresseIp & " :"
        lblUtilisateur.Text = My.Resources.lang.Utilisateur & " :"
        lblMotPasse.Text = My.Resources.lang.MotPasse & " :"
        gbImage.Text = My.Resources.lang.Image
        lblImagesSeconde.Text = My.Resources.lang.Images & " / s :"
        lblCompression.Text = My.Resources.lang.Compression & " :"
        lblResolution.Text = My.Resources.lang.Resolution & " :"
        btOK.Text = My.Resources.lang.OK
        btAnnuler.Text = My.Resources.lang.Annuler
    End Sub

    Private Sub LireDonnees()
        With FormMain.Parametres
            ipAdresse.Value = Net.IPAddress.Parse(.AdresseIp)
            txtUtilisateur.Text = .Utilisateur
            txtMotPasse.Text = .MotPasse

            numImagesSeconde.Value = .ImagesSeconde
            numCompression.Value = .Compression

            If cbResolution.Items.Contains(.Resolution) Then
                cbResolution.SelectedItem = .Resolution
            Else
                cbResolution.SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub EcrireDonnees()
        With FormMain.Parametres
            .AdresseIp = ipAdresse.Value.ToString
            .Utilisateur = txtUtilisateur.Text
            .MotPasse = txtMotPasse.Text

            .ImagesSeconde = CInt(numImagesSeconde.Value)
            .Compression = CInt(numCompression.Value)
            ' Index 0 is the default placeholder and is stored as an empty string. An empty string
            ' is not in the list, so on reload RemplirResolution falls back to index 0.
            If cbResolution.SelectedIndex < 1 Then
                .Resolution = ""
            Else
                .Resolution = cbResolution.SelectedItem.ToString
            End If
        End With
    End Sub

    Private Sub RemplirResolution(Optional ByVal Resolutions() As String = Nothing)
        cbResolution.Items.Clear()
        cbResolution.Items.Add("[" & My.Resources.lang.ParDefaut & "]")
        If Resolutions IsNot Nothing Then
            ' Starts at 1 because element 0 is the property name. For example,
            ' "Properties.Image.Resolution=640x480,320x240" adds 640x480 and 320x240 after the
            ' default entry.
            For i As Integer = 1 To Resolutions.Length - 1
                cbResolution.Items.Add(Resolutions(i))
            Next
        End If
        If cbResolution.Items.Contains(FormMain.Parametres.Resolution) Then
            cbResolution.SelectedItem = FormMain.Parametres.Resolution
        Else
            cbResolution.SelectedIndex = 0
        End If
    End Sub

    Private Sub FormCamera_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _AfficherMessageErreur = False
        ' Runs the same request path as a manual click on the resolution button.
        btResolution.PerformClick()
    End Sub

    Private Sub btResolution_Click(sender As Object, e As EventArgs) Handles btResolution.Click
        RemplirResolution()
        Try
            ' Each click replaces the Camera, and WithEvents moves the handler to the new
            ' instance. Any exception is swallowed, leaving only the default entry in the list.
            Camera = New Camera(ipAdresse.Value.ToString, txtUtilisateur.Text, txtMotPasse.Text)
            Camera.LireResolutions()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Camera_DonneesRecues(ByVal Sender As Object, ByVal e As Camera.EventArgsDonneesRecues) Handles Camera.DonneesRecues
        If Me.InvokeRequired Then
            ' The same handler is reposted asynchronously on the UI thread, because the controls
            ' may only be changed there.
            Me.BeginInvoke(New DelegateCameraDonneesRecues(AddressOf Camera_DonneesRecues), New Object() {Sender, e})
            Exit Sub
        End If

        If e.Commande = Camera.EnumCommande.LireResolutions Then
            If e.CodeHttp = Net.HttpStatusCode.OK Then
                ' Decodes every byte except the last one, then splits on both '=' and ',' so the
                ' name and the values become one array.
                Dim Resolutions() As String = Camera.Encodage.GetString(e.Octets, 0, e.Octets.Length - 1).Split(New Char() {"="c, ","c})
                If String.CompareOrdinal(Resolutions(0), "Properties.Image.Resolution") = 0 Then
                    RemplirResolution(Resolutions)
                End If
            Else
                If _AfficherMessageErreur Then FormMain.AfficherMessageErreurCamera(e)
            End If
            _AfficherMessageErreur = True
        End If
    End Sub

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        EcrireDonnees()
    End Sub

    Public Delegate Sub DelegateCameraDonneesRecues(ByVal Sender As Object, ByVal e As Camera.EventArgsDonneesRecues)
End Class
