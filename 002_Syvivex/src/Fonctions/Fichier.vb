Imports System.IO
Imports System.Text

Namespace Fonctions
''' <summary>
''' Classe pour créer un fichier Log
''' </summary>
Public Class Fichier

#Region "Attributs"

    ''' <summary>
    ''' The stream and writer stay open between writes. Both are Nothing whenever no log is open.
    ''' </summary>
    Private _fsFichierLog As FileStream = Nothing 'Fichier de trace
    Private _swFichierLog As StreamWriter = Nothing
    Private _Horodatage As Boolean = False ' indique si on sauvegarde l'horodatage

#End Region

#Region "Méthodes"

    ''' <summary>
    ''' Ouvrir un fichier Log
    ''' </summary>
    ''' <param name="Fichier">Fichier de trace à ouvrir</param>
    Public Sub OuvrirFichierLog(ByVal Fichier As String, ByVal Horodatage As Boolean)
        ' On le ferme d'abord si besoin
        Try
            ' Closing first lets one instance be reopened on another file without keeping the old
            ' handles. Any error from that close is ignored so the new open still goes ahead.
            Call FermerFichierLog()
        Catch
        End Try

        Try
            ' On sauvegarde le paramètre horodatage
            _Horodatage = Horodatage

            ' Création du répertoire s'il n'existe pas
            Dim RepertoirePath As String = System.IO.Path.GetDirectoryName(Fichier)
            ' A log path in a folder that does not exist yet gets its folder created before the
            ' file is opened.
            ' A bare file name has an empty folder part: the current folder, nothing to create.
            If RepertoirePath <> "" AndAlso Not (System.IO.Directory.Exists(RepertoirePath)) Then System.IO.Directory.CreateDirectory(RepertoirePath)

            ' On ouvre le fichier en écriture
            _fsFichierLog = New FileStream(Fichier, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            ' OpenOrCreate keeps the existing content. FileShare.ReadWrite lets other processes
            ' open the same file for reading or writing while this log is open. The writer is
            ' built at the end of the file, so it writes its preamble (BOM) only into a new file
            ' and not over the first bytes of an existing one.
            _fsFichierLog.Seek(0, SeekOrigin.End)
            _swFichierLog = New StreamWriter(_fsFichierLog, System.Text.Encoding.UTF8)
            ' Each Write is flushed at once, so the stream holds everything written so far when
            ' EcrireFichierLog moves to its end.
            _swFichierLog.AutoFlush = True
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Fermer le fichier Log
    ''' </summary>
    Public Sub FermerFichierLog()
        ' The writer is closed before the stream so its buffered text reaches a still-open stream.
        ' Resetting both fields to Nothing makes a second call do nothing.
        Try
            If Not (_swFichierLog Is Nothing) Then
                _swFichierLog.Close()
                _swFichierLog = Nothing
            End If

            If Not (_fsFichierLog Is Nothing) Then
                _fsFichierLog.Close()
                _fsFichierLog = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Ecrire dans le fichier
    ''' </summary>
    ''' <param name="Texte">Message</param>
    Public Sub EcrireFichierLog(ByVal Texte As String)
        ' Writing while no log is open is silently ignored.
        If Not (_swFichierLog Is Nothing) Then
            ' Moving to the end before every write appends even if another process has extended
            ' the shared file since the last write.
            _fsFichierLog.Position = _fsFichierLog.Length
            If _Horodatage Then
                ' No line break is added, so Texte must carry its own. With the timestamp on, a
                ' line starts like "14:05:09.123" followed by a tab.
                _swFichierLog.Write(DateTime.Now.ToString("HH:mm:ss.fff") & vbTab)
            End If
            _swFichierLog.Write(Texte)
        End If
    End Sub

    ''' <summary>
    ''' Obtient le répertoire des données (par default C:\ProgramData\Syvivex\Syvivex Drone)
    ''' </summary>
    Public Shared Function ObtenirRepertoireData() As String
        ' The path is CommonApplicationData, then the company name, then the assembly name, joined
        ' with "\".
        Dim CheminRepertoire = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & My.Application.Info.CompanyName & "\" & My.Application.Info.AssemblyName

        ' Create the directory if not exists
        Try
            ' A failure to create the folder is only traced. The path is still returned and may
            ' not exist.
            If Not Directory.Exists(CheminRepertoire) Then Directory.CreateDirectory(CheminRepertoire)
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return CheminRepertoire
    End Function

    ''' <summary>
    ''' Retourne un nom de fichier valide
    ''' </summary>
    Public Shared Function ObtenirNomFichierValide(ByVal NomFichier As String) As String
        Dim CaractereFichier() As Char
        Dim NouveauNomFichier As StringBuilder
        Dim i As Integer

        CaractereFichier = Path.GetInvalidFileNameChars()
        NouveauNomFichier = New StringBuilder(NomFichier)

        ' The loop runs from the end so that removing a character never shifts the positions still
        ' to be checked. For example "a:b?.txt" becomes "ab.txt", and an empty name stays empty.
        For i = NouveauNomFichier.Length - 1 To 0 Step -1
            If CaractereFichier.Contains(NouveauNomFichier.Chars(i)) Then
                NouveauNomFichier.Remove(i, 1)
            End If
        Next

        Return NouveauNomFichier.ToString()
    End Function

    ''' <summary>
    ''' Ecrire un texte dans un fichier texte
    ''' </summary>
    ''' <param name="Fichier">Emplacement du fichier</param>
    ''' <param name="Texte">Message</param>
    Public Shared Sub EcrireTexte(ByVal Fichier As String, ByVal Texte As String, ByVal Encodage As System.Text.Encoding)
        Dim FileStream As FileStream = Nothing
        Dim StreamWriter As StreamWriter = Nothing

        Try
            ' OpenOrCreate followed by a seek to the end appends, creating the file if needed. Any
            ' exception is traced, not thrown, so the caller is not told whether the text was
            ' written.
            FileStream = New FileStream(Fichier, FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read)

            ' On se place à la fin du fichier, avant de créer le writer : il n'écrit le préambule
            ' (BOM) de l'encodage qu'au début du fichier
            FileStream.Seek(0, SeekOrigin.End)
            StreamWriter = New StreamWriter(FileStream, Encodage)

            ' On ecrit le texte
            StreamWriter.Write(Texte)
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        Finally
            ' The writer is closed before the stream so its buffered text is written out first.
            If Not (StreamWriter Is Nothing) Then StreamWriter.Close()
            If Not (FileStream Is Nothing) Then FileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Lire texte d'un fichier texte
    ''' </summary>
    ''' <param name="Fichier">Emplacement du fichier</param>
    ''' <returns>Retourne un texte</returns>
    Public Shared Function LireTexte(ByVal Fichier As String, ByVal Encodage As System.Text.Encoding) As String
        Dim FileStream As FileStream = Nothing
        Dim StreamReader As StreamReader = Nothing
        Dim Texte As String = ""

        Try
            ' A missing file or any read error returns the empty string. FileShare.ReadWrite
            ' allows reading a file that another process, such as an open log, is still writing.
            If File.Exists(Fichier) Then
                FileStream = New FileStream(Fichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                StreamReader = New StreamReader(FileStream, Encodage)

                Texte = StreamReader.ReadToEnd()
            End If
        Catch ex As Exception
        Finally
            If Not (StreamReader Is Nothing) Then StreamReader.Close()
            If Not (FileStream Is Nothing) Then FileStream.Close()
        End Try

        Return Texte
    End Function

    ''' <summary>
    ''' Obtient la version d'un fichier, la version peut être incomplète selon la valeur du paramètre NombreNumero.
    ''' </summary>
    ''' <param name="NombreNumero">Nombre de numéro voulu (1, 2, 3 ou 4)</param>
    Public Shared Function ObtenirVersionFichier(ByVal Fichier As String, ByVal NombreNumero As Integer) As String
        Try
            Dim fichierVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Fichier)

            Select Case NombreNumero
                Case 1
                    Return fichierVersionInfo.FileMajorPart.ToString()
                Case 2
                    Return fichierVersionInfo.FileMajorPart.ToString() & "." & fichierVersionInfo.FileMinorPart.ToString()
                Case 3
                    Return fichierVersionInfo.FileMajorPart.ToString() & "." & fichierVersionInfo.FileMinorPart.ToString() & "." & fichierVersionInfo.FileBuildPart.ToString()
                Case Else
                    Return fichierVersionInfo.FileVersion
            End Select

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Trier un tableau fournit par GetFiles par leur nom
    ''' </summary>
    Public Shared Function TrierFichiersParNom(ByVal Fichiers As String(), ByVal TriAscendant As Boolean) As String()
        ' The array is sorted in place and the same instance is returned; Nothing is returned as
        ' Nothing. Names are compared without regard to case. A descending order is the ascending
        ' result reversed.
        If Not (Fichiers Is Nothing) Then
            For i As Integer = 0 To Fichiers.Length - 2
                For j As Integer = i + 1 To Fichiers.Length - 1
                    If String.Compare(Fichiers(i), Fichiers(j), True) > 0 Then
                        ' On les intervertit
                        Dim str As String = Fichiers(i)
                        Fichiers(i) = Fichiers(j)
                        Fichiers(j) = str
                    End If
                Next
            Next

            If Not TriAscendant Then
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Trier un tableau fournit par GetFiles par leur date de création
    ''' </summary>
    Public Shared Function TrierFichiersParDateCreation(ByVal Fichiers As String(), ByVal TriAscendant As Boolean) As String()
        If Not (Fichiers Is Nothing) Then
            ' Récupère les dates des fichiers
            Dim DatesFichiers(Fichiers.Length - 1) As Date

            ' Récupère les dates de création des fichiers
            For i As Integer = 0 To Fichiers.Length - 1
                ' Each date is read once, in local time, before sorting, so the sort does not
                ' touch the disk again.
                DatesFichiers(i) = File.GetCreationTime(Fichiers(i))
            Next

            ' Tri les dates et fichiers
            Call TrierDateFichier(Fichiers, DatesFichiers)

            ' Inverse l'ordre du tableau si nécessaire
            If Not TriAscendant Then
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Trier un tableau fournit par GetFiles par leur date de modification
    ''' </summary>
    Public Shared Function TrierFichiersParDateModification(ByVal Fichiers As String(), ByVal TriAscendant As Boolean) As String()
        If Not (Fichiers Is Nothing) Then
            ' Récupère les dates des fichiers
            Dim DatesFichiers(Fichiers.Length - 1) As Date

            ' Récupère les dates de modification des fichiers
            For i As Integer = 0 To Fichiers.Length - 1
                DatesFichiers(i) = File.GetLastWriteTime(Fichiers(i))
            Next

            ' Tri les dates et fichiers
            Call TrierDateFichier(Fichiers, DatesFichiers)

            ' Inverse l'ordre du tableau si nécessaire
            If Not TriAscendant Then
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Trier un tableau fournit par GetFiles par leur date d'accès
    ''' </summary>
    Public Shared Function TrierFichiersParDateAcces(ByVal Fichiers As String(), ByVal TriAscendant As Boolean) As String()
        If Not (Fichiers Is Nothing) Then
            ' Récupère les dates des fichiers
            Dim DatesFichiers(Fichiers.Length - 1) As Date

            ' Récupère les dates d'accès des fichiers
            For i As Integer = 0 To Fichiers.Length - 1
                DatesFichiers(i) = File.GetLastAccessTime(Fichiers(i))
            Next

            ' Tri les dates et fichiers
            Call TrierDateFichier(Fichiers, DatesFichiers)

            ' Inverse l'ordre du tableau si nécessaire
            If Not TriAscendant Then
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Tri un tableau de Date (bubble sort)
    ''' </summary>
    ''' <param name="Fichiers">Fichiers</param>
    ''' <param name="DatesFichiers">Dates du tableau à trier</param>
    Private Shared Sub TrierDateFichier(ByRef Fichiers As String(), ByRef DatesFichiers As Date())
        ' Each position is compared with every later one. Both arrays are swapped together so
        ' Fichiers(i) always stays paired with DatesFichiers(i). Equal dates are never swapped.
        For i As Integer = 0 To DatesFichiers.Length - 2
            For j As Integer = i + 1 To DatesFichiers.Length - 1
                If DateTime.Compare(DatesFichiers(i), DatesFichiers(j)) > 0 Then
                    ' On les intervertit
                    Dim str As String = Fichiers(i)
                    Dim d As Date = DatesFichiers(i)
                    DatesFichiers(i) = DatesFichiers(j)
                    Fichiers(i) = Fichiers(j)
                    DatesFichiers(j) = d
                    Fichiers(j) = str
                End If
            Next
        Next
    End Sub

#End Region


End Class
End Namespace
