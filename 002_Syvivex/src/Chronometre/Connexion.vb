Namespace Chronometre

''' <summary>
''' Paramètres de connexion au chronomètre, enregistrés dans les paramètres de l'application.
''' </summary>
<Serializable> _
Public Class Connexion

    Public Activer As Boolean = False
    Public UtiliserPortSerie As Boolean = False
    Public PortSerie As String = "COM1"
    Public Protocole As Systeme.EnumProtocole = Systeme.EnumProtocole.Syvivex19200
    Public AdresseIP As String = "127.0.0.1"
    Public PortDistant As Integer = 2008
    Public PortLocal As Integer = 2008
    Public TempsCourseHeureJour As Boolean = False

    Public Function Clone() As Connexion
        Return DirectCast(Me.MemberwiseClone(), Connexion)
    End Function

    ''' <summary>
    ''' "port" ou "ip:port", suivi du protocole si demandé (comme Systeme.ToString).
    ''' </summary>
    Public Overloads Function ToString(ByVal AfficherProtocole As Boolean) As String
        Dim Texte As String

        If UtiliserPortSerie Then
            Texte = PortSerie
        Else
            Texte = AdresseIP & ":" & PortDistant
        End If
        If AfficherProtocole Then Texte = Texte & " - " & Systeme.ListeProtocole(Protocole)
        Return Texte
    End Function

End Class

End Namespace
