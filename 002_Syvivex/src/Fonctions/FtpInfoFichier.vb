Namespace Fonctions
''' <summary>
''' Classe qui représente des informations sur un fichier ftp.
''' </summary>
Public Class FtpInfoFichier

    ''' <summary>
    ''' Nom du fichier.
    ''' </summary>
    Public ReadOnly Property NomFichier() As String
        Get
            Return _NomFichier
        End Get
    End Property
    Private _NomFichier As String

    ''' <summary>
    ''' Emplacement du fichier sur le serveur. Termine toujours par un slash "/"
    ''' </summary>
    ''' <returns>retourne Repertoire</returns>
    Public ReadOnly Property Repertoire() As String
        Get
            Return _Repertoire
        End Get
    End Property
    Private _Repertoire As String

    ''' <summary>
    ''' Emplacement et nom du fichier sur le serveur
    ''' </summary>
    ''' <returns>retourne FichierComplet</returns>
    Public ReadOnly Property FichierComplet() As String
        Get
            Return _FichierComplet
        End Get
    End Property
    Private _FichierComplet As String

    ''' <summary>
    ''' Taille du fichier en octets
    ''' </summary>
    ''' <returns>retourne Taille</returns>
    Public ReadOnly Property Taille() As Long
        Get
            Return _Taille
        End Get
    End Property
    Private _Taille As Long

    ''' <summary>
    ''' Créer les informations d'un fichier présent sur un serveur ftp.
    ''' </summary>
    ''' <param name="RepertoireDistant">Emplacement du fichier distant</param>
    ''' <param name="ReponseServeur">Fichier et informations séparées par un espace</param>
    Public Sub New(ByVal RepertoireDistant As String, ByVal ReponseServeur As String)
        ' découpe chaques parties
        Dim Parties() As String = ReponseServeur.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        ' si détail nous renvoi plusieurs informations
        If (Parties.Length > 8) Then
            ' détermine la taille
            Long.TryParse(Parties(4), _Taille)

            ' détermine le nom du fichier : le reste de la ligne après le champ 7, espaces compris
            _NomFichier = ReponseServeur.Split(New String() {" ", vbTab}, 9, StringSplitOptions.RemoveEmptyEntries)(8)
        Else
            ' On a name-only listing line the whole line, spaces included, is the name and Taille
            ' stays 0. A line with more than 8 fields, as in a Unix "ls -l" listing, instead takes
            ' the size from field 4 and the name from field 8 to the end of the line. A size that
            ' cannot be parsed also leaves 0.
            _NomFichier = ReponseServeur.Trim()
        End If

        ' détermine le répertoire qui se termine toujours par un /
        If Not (RepertoireDistant.EndsWith("/")) Then
            ' The trailing slash makes FichierComplet a plain concatenation: "/data" and "a.txt"
            ' give "/data/a.txt".
            _Repertoire = RepertoireDistant & "/"
        Else
            _Repertoire = RepertoireDistant
        End If

        ' répertoire + nom
        _FichierComplet = _Repertoire & _NomFichier
    End Sub
End Class
End Namespace
