' Keeps a GDI+ bitmap together with its pixel size, resolution, file path, position and a mode
' number. Shared helpers load, save, encode, resize and recolour bitmaps and convert between pixel
' size, print size and resolution. Assigning Bitmap always runs MemoriserInfoBitmap, so Taille and
' Resolution follow the current bitmap, and assigning Nothing also clears Chemin. For XML
' serialization the bitmap itself is skipped and travels as Base64 PNG text through BitmapBase64,
' whose setter rebuilds it with ConvertirBitmap. LibererRessource disposes the held bitmap.
Option Strict On
Option Explicit On
Imports System.Xml.Serialization
Imports System.IO


Namespace Fonctions
<Serializable()>
Public Class Image
    Private _Bitmap As Drawing.Bitmap

    ''' <summary>
    ''' XmlIgnore keeps XmlSerializer off the Bitmap; BitmapBase64 carries the pixels instead.
    ''' </summary>
    <XmlIgnore()>
    Public Property Bitmap As Drawing.Bitmap
        Get
            Return _Bitmap
        End Get
        Set(value As Drawing.Bitmap)
            _Bitmap = value
            MemoriserInfoBitmap()
        End Set
    End Property


    ''' <summary>
    ''' Bitmap sous forme de chaîne de caractères base64.
    ''' Utilise pour la serialization
    ''' </summary>
    Public Property BitmapBase64 As String
        Get
            ' Encodes as PNG whatever the source format. With no bitmap, ConvertirByte returns
            ' Nothing, Convert.ToBase64String throws on it, and the Catch returns Nothing.
            Try
                Return Convert.ToBase64String(Image.ConvertirByte(Bitmap, Drawing.Imaging.ImageFormat.Png))
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(value As String)
            Dim ImageTemp As Drawing.Bitmap = Nothing

            ' The decoded bitmap is copied before the temporary one is disposed, so the held
            ' bitmap does not depend on the decoded one's MemoryStream. Invalid Base64, unreadable
            ' image data, a null string and an empty one all end with Bitmap set to Nothing.
            Try
                ImageTemp = Image.ConvertirBitmap(Convert.FromBase64String(value))

                If ImageTemp IsNot Nothing Then
                    Bitmap = New Drawing.Bitmap(ImageTemp)
                Else
                    Bitmap = Nothing
                End If
            Catch ex As Exception
                Bitmap = Nothing
            Finally
                If ImageTemp IsNot Nothing Then
                    ImageTemp.Dispose()
                End If
            End Try
        End Set
    End Property

    Public Coordonnees As Drawing.PointF
    Public Taille As Drawing.Size
    Public Resolution As Integer
    Public ModeImage As Integer
    Public Chemin As String

    Public Sub New()
        ' Assigning Nothing runs MemoriserInfoBitmap, which sets Taille to empty and Resolution to
        ' 96 before the other defaults.
        Bitmap = Nothing
        Chemin = ""
        ModeImage = 4
        Coordonnees = Drawing.PointF.Empty
    End Sub

    Public Sub New(Fichier As String)
        Me.New()
        ' Lire returns Nothing for a missing or unreadable file, in which case Chemin stays empty.
        Bitmap = Lire(Fichier)

        If Bitmap IsNot Nothing Then
            Chemin = Fichier
        End If
    End Sub


    Public Sub LibererRessource()
        ' Setting Bitmap to Nothing after disposing also resets Taille, Resolution and Chemin
        ' through the property setter.
        If Bitmap IsNot Nothing Then
            Bitmap.Dispose()
            Bitmap = Nothing
        End If
    End Sub


    Private Sub MemoriserInfoBitmap()
        If Bitmap IsNot Nothing Then
            Taille = Bitmap.Size
            Resolution = CInt(Bitmap.HorizontalResolution)
        Else
            Taille = Drawing.Size.Empty
            Resolution = 96
            Chemin = ""
        End If
    End Sub


    Public Overloads Function Clone() As Image
        ' MemberwiseClone shares the same Bitmap object, so the copy gets its own Bitmap.Clone and
        ' disposing either image leaves the other intact; a null Bitmap throws here.
        Dim ImageTemp As Image = DirectCast(MemberwiseClone(), Image)

        ImageTemp.Bitmap = DirectCast(Bitmap.Clone(), Drawing.Bitmap)

        Return ImageTemp
    End Function


    Private Function ObtenirFormatImage(Fichier As String) As Drawing.Imaging.ImageFormat
        ' Only the lower-cased extension decides; any extension other than jpg, jpeg, bmp or gif,
        ' or none at all, gives PNG.
        Dim Extension As String = Path.GetExtension(Fichier).ToLowerInvariant

        Select Case Extension
            Case ".jpg", ".jpeg"
                Return Drawing.Imaging.ImageFormat.Jpeg
            Case ".bmp"
                Return Drawing.Imaging.ImageFormat.Bmp
            Case ".gif"
                Return Drawing.Imaging.ImageFormat.Gif
            Case Else
                Return Drawing.Imaging.ImageFormat.Png
        End Select
    End Function


    Public Shared Function ConvertirByte(Image As Drawing.Bitmap, FormatImage As Drawing.Imaging.ImageFormat) As Byte()
        If Image IsNot Nothing Then
            Using Stream As New MemoryStream()
                Image.Save(Stream, FormatImage)

                Return Stream.ToArray
            End Using
        End If

        Return Nothing
    End Function


    Public Shared Function ConvertirBitmap(Octets() As Byte) As Drawing.Bitmap
        If Octets.Length <> 0 Then
            ' GDI+ reads the stream for the whole life of the Bitmap, so it is not disposed here;
            ' a MemoryStream holds no unmanaged resource.
            Return New Drawing.Bitmap(New MemoryStream(Octets))
        End If

        Return Nothing
    End Function


    Public Shared Sub Ecrire(Fichier As String, Image As Drawing.Bitmap, FormatImage As Drawing.Imaging.ImageFormat)
        If Image IsNot Nothing Then
            Image.Save(Fichier, FormatImage)
        End If
    End Sub


    Public Shared Function Lire(Fichier As String) As Drawing.Bitmap
        Dim ImageFichier As Drawing.Bitmap = Nothing
        Dim Image As Drawing.Bitmap = Nothing

        Try
            ' A bitmap built from a file keeps that file locked while it lives, so a copy is made
            ' and the original is disposed in Finally, which frees the file. A missing file
            ' returns Nothing, and any error is passed to TraceApp.Ecrire and also returns
            ' Nothing.
            If System.IO.File.Exists(Fichier) Then
                ImageFichier = New Drawing.Bitmap(Fichier)
                Image = New Drawing.Bitmap(ImageFichier)
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        Finally
            If ImageFichier IsNot Nothing Then
                ImageFichier.Dispose()
                ImageFichier = Nothing
            End If
        End Try

        Return Image
    End Function


    Public Shared Function ObtenirTaillePixel(Resolution As Integer, TailleImpression As Drawing.SizeF, UniteCm As Boolean) As Drawing.Size
        Dim Conversion As Single

        ' Pixels are the resolution times the size in inches, with centimetres divided by 2.54
        ' first: 300 dpi and 10 cm give 300 × 3.937 ≈ 1181.
        If UniteCm Then
            Conversion = 2.54F
        Else
            Conversion = 1
        End If

        Return New Drawing.Size(CInt(Resolution * (TailleImpression.Width / Conversion)), CInt(Resolution * (TailleImpression.Height / Conversion)))
    End Function


    Public Shared Function ObtenirTailleImpression(Resolution As Integer, TaillePixel As Drawing.Size, UniteCm As Boolean) As Drawing.SizeF
        Dim Conversion As Single

        ' Inverse of ObtenirTaillePixel: 1181 pixels at 300 dpi give 3.937 in, about 10.0 cm.
        If UniteCm Then
            Conversion = 2.54F
        Else
            Conversion = 1
        End If

        Return New Drawing.SizeF(CSng(TaillePixel.Width / Resolution * Conversion), CSng(TaillePixel.Height / Resolution * Conversion))
    End Function


    Public Shared Function ObtenirResolution(TaillePixel As Drawing.Size, TailleImpression As Drawing.SizeF, UniteCm As Boolean) As Integer
        Dim TaillePouce As Single

        If UniteCm Then
            TaillePouce = 2.54F
        Else
            TaillePouce = 1
        End If

        ' Only the width is used: its pixel count divided by its length in inches.
        Return CInt(TaillePixel.Width / (TailleImpression.Width / TaillePouce))
    End Function


    Public Shared Function Redimensionner(Bitmap As Drawing.Bitmap, Dimension As Drawing.Size, Optional ConserverProportions As Boolean = True, Optional Interpolation As Drawing.Drawing2D.InterpolationMode = Drawing.Drawing2D.InterpolationMode.Default) As Drawing.Bitmap
        Dim RatioX As Single
        Dim RatioY As Single

        ' With proportions kept, both sides are divided by the larger shrink ratio so the result
        ' fits inside Dimension; an image that already fits keeps its size and is never enlarged.
        ' Example: 800×600 into 400×400 gives ratios 2 and 1.5, so 400×300.
        If ConserverProportions Then
            RatioX = CSng(Bitmap.Width / Dimension.Width)
            RatioY = CSng(Bitmap.Height / Dimension.Height)

            If RatioX > 1 OrElse RatioY > 1 Then
                If RatioX >= RatioY Then
                    Dimension.Width = CInt(Bitmap.Width / RatioX)
                    Dimension.Height = CInt(Bitmap.Height / RatioX)
                Else
                    Dimension.Width = CInt(Bitmap.Width / RatioY)
                    Dimension.Height = CInt(Bitmap.Height / RatioY)
                End If
            Else
                Dimension = Bitmap.Size
            End If
        End If

        Dim BitmapRedimensionner As New Drawing.Bitmap(Dimension.Width, Dimension.Height, Bitmap.PixelFormat)

        If Drawing.Image.GetPixelFormatSize(Bitmap.PixelFormat) = 32 Then
            BitmapRedimensionner.MakeTransparent()
        End If

        Dim Graphics As Drawing.Graphics = Drawing.Graphics.FromImage(BitmapRedimensionner)

        Graphics.InterpolationMode = Interpolation

        Graphics.DrawImage(Bitmap, 0, 0, BitmapRedimensionner.Width, BitmapRedimensionner.Height)
        Graphics.Dispose()

        Return BitmapRedimensionner
    End Function


    Public Shared Function CouleurContrasteEstBlanche(Couleur As Drawing.Color) As Boolean
        ' Weighted luminance 0.3R + 0.59G + 0.11B; a value of 128 or less counts as dark, so white
        ' is the contrasting colour. Pure red gives 76.5 (True) and yellow 226.95 (False).
        Dim Valeur As Double = Couleur.R * 0.3 + Couleur.G * 0.59 + Couleur.B * 0.11

        If Valeur <= 128 Then
            Return True
        Else
            Return False
        End If
    End Function


    ' Methode 3:  Weighted Grayscale Filter
    ' Here is an example of a grayscale filter that attempts to compensate for the human eyes ability to perceive some colors more vibrantly than others. In order to compensate, the colors need to be weighted differently when creating the grayscale value
    Public Shared Function ConvertirNiveauGris(Image As Drawing.Image) As Drawing.Bitmap
        ' Each colour-matrix row is an input channel (R, G, B, A, offset). The first three rows
        ' give the R, G and B outputs the same weights 0.3, 0.59 and 0.11, so all three channels
        ' take the luminance used by CouleurContrasteEstBlanche, while alpha passes through. The
        ' source is left unchanged and a new bitmap is returned.
        Dim BitmapGray As New Drawing.Bitmap(Image.Width, Image.Height)
        Dim Graphics As Drawing.Graphics = Drawing.Graphics.FromImage(BitmapGray)

        Dim ColorMatrix As New Drawing.Imaging.ColorMatrix(New Single()() _
                 {New Single() {0.3F, 0.3F, 0.3F, 0, 0}, New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
                 New Single() {0.11F, 0.11F, 0.11F, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {0, 0, 0, 0, 1}})

        Dim ImageAttributes As New Drawing.Imaging.ImageAttributes()
        ImageAttributes.SetColorMatrix(ColorMatrix)

        Graphics.DrawImage(Image, New Drawing.Rectangle(0, 0, Image.Width, Image.Height), 0, 0, Image.Width,
                           Image.Height, Drawing.GraphicsUnit.Pixel, ImageAttributes)

        ImageAttributes.Dispose()
        Graphics.Dispose()

        Return BitmapGray
    End Function
End Class
End Namespace
