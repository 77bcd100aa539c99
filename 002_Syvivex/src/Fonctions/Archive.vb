Imports System.IO
Imports System.IO.Compression

Namespace Fonctions
''' <summary>
''' Shared gzip helpers. The file versions return False on failure and the byte versions return
''' Nothing, with the exception written to TraceApp. The output is a single gzip stream, not a ZIP
''' archive.
''' </summary>
Public Class Archive

    ''' <summary>
    ''' Compresse un fichier via ZIP
    ''' </summary>
    ''' <param name="FichierSource">Le chemin du fichier à compresser</param>
    ''' <param name="FichierDestination">Le chemin du fichier à générer</param>
    ''' <param name="TailleBuffer">La taille du buffer</param>
    ''' <returns>True si cela s'est bien passé, sinon False</returns>
    Public Shared Function Compresser(ByVal FichierSource As String, ByVal FichierDestination As String, Optional ByVal TailleBuffer As Integer = 4096) As Boolean

        Dim FluxSource As FileStream = Nothing
        Dim FluxCible As FileStream = Nothing
        Dim FluxZip As GZipStream = Nothing
        ' TailleBuffer - 1 is the upper bound. The default 4096 gives indices 0 to 4095.
        Dim Buffer(TailleBuffer - 1) As Byte
        Dim Lecture As Integer

        Try
            FluxSource = New FileStream(FichierSource, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' The source is opened first, so a missing source leaves an existing destination
            ' untouched. FileMode.Create overwrites it otherwise.
            FluxCible = New FileStream(FichierDestination, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            FluxZip = New GZipStream(FluxCible, CompressionMode.Compress)

            Do
                Lecture = FluxSource.Read(Buffer, 0, Buffer.Length)
                ' The Integer converts to True when nonzero. Read returns 0 only at end of stream,
                ' which ends the loop.
                If Lecture Then
                    FluxZip.Write(Buffer, 0, Lecture)
                End If
            Loop While Lecture

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Return False
        Finally
            ' Closing the GZipStream first flushes the remaining compressed data and footer into
            ' FluxCible. Closing the file first would cut the archive short.
            If Not (FluxZip Is Nothing) Then FluxZip.Close()
            If Not (FluxSource Is Nothing) Then FluxSource.Close()
            If Not (FluxCible Is Nothing) Then FluxCible.Close()

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Compresse un tableau d'octets via ZIP
    ''' </summary>
    ''' <param name="Octets">Les octets à compresser</param>
    ''' <returns>Les octets compressés</returns>
    Public Shared Function Compresser(ByVal Octets As Byte()) As Byte()

        Dim FluxSource As MemoryStream = Nothing
        Dim FluxZip As GZipStream = Nothing

        Try
            FluxSource = New MemoryStream
            FluxZip = New GZipStream(FluxSource, CompressionMode.Compress)
            ' A Nothing array throws here and is caught, so the method returns Nothing.
            FluxZip.Write(Octets, 0, Octets.Length)

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Return Nothing
        Finally
            If Not (FluxZip Is Nothing) Then FluxZip.Close()
            If Not (FluxSource Is Nothing) Then FluxSource.Close()
        End Try

        ' MemoryStream.ToArray still works after Close. The GZipStream must be closed first so the
        ' last compressed block and the gzip footer are in the buffer.
        Return FluxSource.ToArray()

    End Function


    ''' <summary>
    ''' Décompresse un fichier via ZIP
    ''' </summary>
    ''' <param name="FichierSource">Le chemin du fichier à décompresser</param>
    ''' <param name="FichierDestination">Le chemin du fichier à générer</param>
    ''' <param name="TailleBuffer">La taille du buffer</param>
    ''' <returns>True si cela s'est bien passé, sinon False</returns>
    Public Shared Function Decompresser(ByVal FichierSource As String, ByVal FichierDestination As String, Optional ByVal TailleBuffer As Integer = 4096) As Boolean

        Dim FluxSource As FileStream = Nothing
        Dim FluxZip As GZipStream = Nothing
        Dim FluxCible As FileStream = Nothing
        Dim Buffer(TailleBuffer - 1) As Byte
        Dim Lecture As Integer

        Try
            FluxSource = New FileStream(FichierSource, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            FluxZip = New GZipStream(FluxSource, CompressionMode.Decompress)
            ' GZipStream reads no data when it is built. Corrupt input fails only at the first
            ' Read, after the destination has been truncated, so a partial file can remain.
            FluxCible = New FileStream(FichierDestination, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)

            Do
                Lecture = FluxZip.Read(Buffer, 0, Buffer.Length)
                If Lecture Then
                    FluxCible.Write(Buffer, 0, Lecture)
                End If
            Loop While Lecture

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Return False
        Finally
            If Not (FluxZip Is Nothing) Then FluxZip.Close()
            If Not (FluxSource Is Nothing) Then FluxSource.Close()
            If Not (FluxCible Is Nothing) Then FluxCible.Close()
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Décompresse un tableau d'octets
    ''' </summary>
    ''' <param name="OctetsGzip">Les Octets Gzip à décompresser</param>
    ''' <returns>Les octets décompressés</returns>
    Public Shared Function Decompresser(ByVal OctetsGzip As Byte()) As Byte()
        Dim FluxSource As MemoryStream = Nothing
        Dim FluxZip As GZipStream = Nothing
        Dim FluxSortie As MemoryStream = Nothing
        Dim OctetsSortie As Byte() = Nothing
        Dim Buffer(4095) As Byte

        Try
            ' Crée un stream de niveau mémoire alimenté par le tableau de données d'entrée
            FluxSource = New MemoryStream(OctetsGzip)

            ' Crée un stream de niveau compression permettant de décompresser
            FluxZip = New GZipStream(FluxSource, CompressionMode.Decompress)

            ' Décompresse
            FluxSortie = New MemoryStream
            Dim Lecture As Integer
            Do
                Lecture = FluxZip.Read(Buffer, 0, Buffer.Length)
                If Lecture > 0 Then
                    FluxSortie.Write(Buffer, 0, Lecture)
                End If
            Loop While Lecture > 0
            OctetsSortie = FluxSortie.ToArray()

        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Return Nothing
        Finally
            If Not (FluxZip Is Nothing) Then FluxZip.Close()
            If Not (FluxSource Is Nothing) Then FluxSource.Close()
            If Not (FluxSortie Is Nothing) Then FluxSortie.Close()
        End Try

        Return OctetsSortie
    End Function
End Class
End Namespace
