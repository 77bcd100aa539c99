Namespace Controles

''' <summary>
''' Bouton poussoir relié à un port série. L'état du bouton arrive en octets : "1" bouton
''' appuyé, "0" bouton relâché ; les autres octets sont ignorés.
''' </summary>
Public Class BoutonPoussoirRS232

    ''' <summary>
    ''' Latchet : appui et relâchement sont signalés. FacultatifTest : seul l'appui est signalé
    ''' (test de la connexion).
    ''' </summary>
    Public Enum EnumMode
        Latchet
        FacultatifTest
    End Enum

    ''' <summary>
    ''' WithEvents keeps the two Handles methods below attached to whichever port this field holds,
    ''' so setting it to Nothing also stops its events reaching this class.
    ''' </summary>
    Private WithEvents _SerialPort As Syvivex.Connexion.SerialPort
    Private _Mode As EnumMode

    Public Event ConnexionChange(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event BoutonAppuye(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event BoutonRelache(ByVal Sender As Object, ByVal e As EventArgs)

    Public Sub New()
        _SerialPort = Nothing
    End Sub

    Public ReadOnly Property EstConnecte As Boolean
        Get
            ' False before the first OuvrirConnexion and after FermerConnexion, because the field
            ' is then Nothing.
            Return _SerialPort IsNot Nothing AndAlso _SerialPort.Connecte
        End Get
    End Property

    Public Sub OuvrirConnexion(ByVal Port As String, ByVal Mode As EnumMode)
        ' The old port is closed and dropped first, so opening again never leaves two ports
        ' feeding events to this instance.
        FermerConnexion()
        ' The mode is stored before the port opens, so the first bytes received are filtered with
        ' the new mode.
        _Mode = Mode
        _SerialPort = New Syvivex.Connexion.SerialPort
        _SerialPort.OuvrirConnexion(Port)
    End Sub

    Public Sub FermerConnexion()
        If _SerialPort IsNot Nothing Then
            _SerialPort.FermerConnexion()
            _SerialPort = Nothing
        End If
    End Sub

    Private Sub SerialPort_ConnexionChange(ByVal Sender As Object, ByVal e As EventArgs) Handles _SerialPort.ConnexionChange
        RaiseEvent ConnexionChange(Me, e)
    End Sub

    Private Sub SerialPort_DonneesRecues(ByVal Sender As Object, ByVal e As EventArgs) Handles _SerialPort.DonneesRecues
        Dim Port As Syvivex.Connexion.SerialPort = DirectCast(Sender, Syvivex.Connexion.SerialPort)
        Dim Octets As Byte() = Port.ObtenirBuffer()

        ' Exactly the bytes read are removed from the port buffer, so each byte is handled once.
        Port.SupprimerBuffer(Octets.Length)
        For Each Octet As Byte In Octets
            ' Each byte gives its own event: "101" raises pressed, released, pressed in Latchet
            ' mode, but only pressed twice in FacultatifTest.
            If Octet = AscW("1"c) Then
                RaiseEvent BoutonAppuye(Me, New EventArgs)
            ElseIf Octet = AscW("0"c) AndAlso _Mode = EnumMode.Latchet Then
                RaiseEvent BoutonRelache(Me, New EventArgs)
            End If
        Next
    End Sub

End Class

End Namespace
