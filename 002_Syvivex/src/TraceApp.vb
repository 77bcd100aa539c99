Imports System.IO
Imports Syvivex.Fonctions

''' <summary>
''' Journal des traces de l'application : Trace.txt dans le répertoire des données, horodaté.
''' </summary>
Public Class TraceApp

    Private Shared _Fichier As Fichier = Nothing

    Public Shared Sub Ecrire(ByVal ex As Exception)
        Ecrire(TraceLevel.Error, ex)
    End Sub

    Public Shared Sub Ecrire(ByVal Niveau As TraceLevel, ByVal ex As Exception)
        Ecrire(Niveau, ex.ToString())
    End Sub

    Public Shared Sub Ecrire(ByVal Niveau As TraceLevel, ByVal Texte As String)
        SyncLock GetType(TraceApp)
            Try
                If _Fichier Is Nothing Then
                    _Fichier = New Fichier
                    _Fichier.OuvrirFichierLog(Path.Combine(Fichier.ObtenirRepertoireData(), "Trace.txt"), True)
                End If
                _Fichier.EcrireFichierLog(Niveau.ToString() & vbTab & Texte & vbCrLf)
            Catch
                ' Le journal ne doit jamais faire échouer l'appelant.
            End Try
        End SyncLock
    End Sub

End Class
