' Lists the available interface languages: each satellite "*.resources.dll" found under the
' application folder contributes its folder name as a culture code. English is added first, and
' the codes are deduplicated and sorted. ObtenirNomLangues returns native names in that same
' order, so both arrays share indexes.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Resources
Imports System.Globalization

Namespace Fonctions
Public Class Langue
    Public Shared Function ObtenirLangues() As String()
        Dim Langues As New List(Of String)
        Dim Fichiers() As String

        ' Ajoute l'anglais qui n'a pas de sattelite
        Langues.Add("en")

        Fichiers = System.IO.Directory.GetFiles(My.Application.Info.DirectoryPath, "*.resources.dll", SearchOption.AllDirectories)

        For Index As Integer = 0 To Fichiers.Length - 1
            Dim Langue As String = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(Fichiers(Index)))

            If Not Langues.Contains(Langue) Then
                Langues.Add(Langue)
            End If
        Next

        Langues.Sort()

        Return Langues.ToArray
    End Function


    Public Shared Function ObtenirNomLangues() As String()
        Dim Langues As New List(Of String)
        Dim NomLangue As String() = Langue.ObtenirLangues()

        For Index As Integer = 0 To NomLangue.Length - 1
            Langues.Add((CultureInfo.InvariantCulture.TextInfo.ToTitleCase(CultureInfo.GetCultureInfo(NomLangue(Index)).NativeName)))
        Next

        Return Langues.ToArray
    End Function


    Public Shared Function ObtenirNomFichierDrapeau(Langue As String) As String
        ' Example: "fr-CA" gives "Langue_fr_CA16x16".
        Return "Langue_" & Langue.Replace("-", "_") & "16x16"
    End Function

End Class
End Namespace
