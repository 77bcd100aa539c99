Imports System.IO
Imports System.Xml.Serialization

Namespace Fonctions
''' <summary>
''' Lecture et écriture d'un objet dans un fichier XML.
''' </summary>
Public Class SerialiserXml

    ''' <summary>
    ''' Lit l'objet du fichier, Nothing si le fichier n'existe pas.
    ''' </summary>
    Public Shared Function Lire(ByVal Fichier As String, ByVal T As Type) As Object
        If Not File.Exists(Fichier) Then Return Nothing
        Using fs As New FileStream(Fichier, FileMode.Open, FileAccess.Read, FileShare.Read)
            Return New XmlSerializer(T).Deserialize(fs)
        End Using
    End Function

    Public Shared Sub Ecrire(ByVal Fichier As String, ByVal Objet As Object)
        Using fs As New FileStream(Fichier, FileMode.Create, FileAccess.Write)
            Dim Serialiseur As New XmlSerializer(Objet.GetType())
            Serialiseur.Serialize(fs, Objet)
        End Using
    End Sub

End Class
End Namespace
