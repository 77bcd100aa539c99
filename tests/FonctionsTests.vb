Imports System.IO
Imports System.Text
Imports Syvivex
Imports Syvivex.Fonctions
Imports LatLon = Syvivex.Fonctions.GPS.CoordonneeLatLon

''' <summary>
''' Fonctions de la bibliothèque Syvivex appelées comme un appelant le fait : GPS, CRC, Archive,
''' Conversion, Cryptographie (les deux), Authentification, Image, Fichier, Langue et Ecran.
''' </summary>
Public Class FonctionsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary folder, named with a GUID in "N" format (32 hex
    ''' digits, no dashes), so tests that write files never share paths or see each other's
    ''' leftovers.
    ''' </summary>
    Private ReadOnly _Dossier As String = Path.Combine(Path.GetTempPath(), "lib-fonctions-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' xUnit builds a fresh instance for every test, so each test starts with an empty folder
    ''' created here and removed by Dispose.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_Dossier)
    End Sub

    ''' <summary>
    ''' The recursive delete is wrapped in an empty Catch, so a file that is still locked or already
    ''' removed never turns a passing test into a failure during cleanup.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(_Dossier, True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every file a test writes goes through this helper, which keeps it under the per-test folder
    ''' that Dispose deletes.
    ''' </summary>
    Private Function Chemin(Nom As String) As String
        Return Path.Combine(_Dossier, Nom)
    End Function

#Region "GPS"

    ''' <summary>
    ''' Degrés décimaux, degrés minutes secondes, degrés minutes, DDMM.mmm compact, signe et
    ''' hémisphère, virgule décimale.
    ''' </summary>
    <Theory>
    <InlineData("45°30'36""N", 45.51)>
    <InlineData("45°30'36""S", -45.51)>
    <InlineData("45 30.6 W", -45.51)>
    <InlineData("4530.6", 45.51)>
    <InlineData("-45.51", -45.51)>
    <InlineData("+04530.6", 45.51)>
    <InlineData("45,51", 45.51)>
    <InlineData("-45 30.6", -45.51)>
    <InlineData("-45°30'36""", -45.51)>
    <InlineData("-4530.6", -45.51)>
    <InlineData("", 0.0)>
    Public Sub GpsLireCoordonnee(Texte As String, Attendu As Double)
        ' The same text is given as both latitude and longitude, so one input checks both parsers.
        ' Worked values: 45°30'36" is 45 + 30/60 + 36/3600 = 45.51, and compact "4530.6" is 45 +
        ' 30.6/60 = 45.51. S, W or a leading minus makes it negative, and the empty string must
        ' give 0.
        Dim Coordonnee As New LatLon(Texte, Texte)
        Assert.Equal(Attendu, Coordonnee.Latitude, 9)
        Assert.Equal(Attendu, Coordonnee.Longitude, 9)
    End Sub

    <Fact>
    Public Sub GpsChaineAllerRetour()
        ' The one-string constructor splits "lat,lon" at the comma. ToString() must give back the
        ' same text, while ToString("0.00") formats each part, so 48.8566 becomes "48.86". A
        ' string without a comma is expected to leave latitude at 0.
        Dim Coordonnee As New LatLon("48.8566,-2.25")
        Assert.Equal(48.8566, Coordonnee.Latitude, 9)
        Assert.Equal(-2.25, Coordonnee.Longitude, 9)
        Assert.Equal("48.8566,-2.25", Coordonnee.ToString())
        Assert.Equal("48.86,-2.25", Coordonnee.ToString("0.00"))
        Assert.Equal(0.0, New LatLon("48.8566").Latitude)
    End Sub

    ''' <summary>
    ''' Un degré le long d'un méridien vaut R·π/180 pour chaque formule ; Paris-Londres sur la
    ''' sphère de 6378137 m.
    ''' </summary>
    <Fact>
    Public Sub GpsDistances()
        ' One degree of latitude on the 6378137 m sphere is 6378137·π/180 ≈ 111319.49 m, and all
        ' four formulas must agree to one decimal.
        Dim A As New LatLon(0, 0), B As New LatLon(1, 0)
        For Each Distance In {GPS.DistanceHaversine(A, B), GPS.DistanceLoiCosinus(A, B), GPS.DistancePythagore(A, B), GPS.DistanceLoxodromique(A, B)}
            Assert.Equal(111319.49, Distance, 1)
        Next

        ' The rhumb line between two points is never shorter than the great circle, so the
        ' loxodromic distance may exceed the haversine value only by 0 to 300 m on this route.
        Dim Paris As New LatLon(48.8566, 2.3522), Londres As New LatLon(51.5074, -0.1278)
        Assert.Equal(343940.9, GPS.DistanceHaversine(Paris, Londres), 0)
        Assert.InRange(GPS.DistanceLoxodromique(Paris, Londres) - 343940.9, 0.0, 300.0)
        ' Le long de l'équateur, la route loxodromique prend cos(lat1) (pas de 0/0).
        Assert.Equal(111319.49, GPS.DistanceLoxodromique(New LatLon(0, 0), New LatLon(0, 1)), 1)
        ' L'antiméridien est franchi par le plus court chemin : 179° à -179° font 2°.
        Assert.Equal(2 * 111319.49, GPS.DistanceLoxodromique(New LatLon(0, 179), New LatLon(0, -179)), 0)
        ' Deux points confondus : sin² + cos² vaut ici 1 + 2e-16 avant Acos.
        Assert.Equal(0.0, GPS.DistanceLoiCosinus(New LatLon(0.08, 0), New LatLon(0.08, 0)))
    End Sub

    <Fact>
    Public Sub GpsPointsEtAngles()
        ' A and B lie on the equator, 90° of longitude apart, which keeps the expected midpoints
        ' and fractions easy to check by hand.
        Dim A As New LatLon(0, 0), B As New LatLon(0, 90)

        Dim Milieu = GPS.PointMilieu(A, B)
        Assert.Equal(0.0, Milieu.Latitude, 6)
        Assert.Equal(45.0, Milieu.Longitude, 6)
        ' A fraction of 0.25 of the way along a 90° equatorial arc lands at 22.5° of longitude.
        Assert.Equal(22.5, GPS.PointIntermediaire(A, B, 0.25).Longitude, 6)
        ' From 170 to -150 the short way crosses the antimeridian (40° wide), so the midpoint is
        ' 170 + 20 = 190, normalised to -170.
        Assert.Equal(-170.0, GPS.PointMilieu(New LatLon(0, 170), New LatLon(0, -150)).Longitude, 6)

        ' On a rhumb line the midpoint's latitude is the plain mean (5), but the Mercator stretch
        ' pulls its longitude slightly below 5, to about 4.980876.
        Dim MilieuLoxo = GPS.PointMilieuLoxodromique(A, New LatLon(10, 10))
        Assert.Equal(5.0, MilieuLoxo.Latitude, 6)
        Assert.Equal(4.980876, MilieuLoxo.Longitude, 5)
        ' From 170 to -170 the rhumb path runs across the antimeridian, so the midpoint is near
        ' 180 rather than near 0.
        Assert.Equal(179.882851, GPS.PointMilieuLoxodromique(New LatLon(10, 170), New LatLon(20, -170)).Longitude, 5)

        ' Travelling 111319.49 m, exactly one degree, on bearing 90 from the origin must end one
        ' degree east. The two loxodromic calls check north and east the same way.
        Dim Est = GPS.PointDestination(A, 111319.49, 90)
        Assert.Equal(0.0, Est.Latitude, 6)
        Assert.Equal(1.0, Est.Longitude, 6)
        Dim Nord = GPS.PointDestinationLoxodromique(A, 111319.49, 0)
        Assert.Equal(1.0, Nord.Latitude, 6)
        Assert.Equal(0.0, Nord.Longitude, 6)
        Assert.Equal(1.0, GPS.PointDestinationLoxodromique(A, 111319.49, 90).Longitude, 6)

        ' Bearings are degrees clockwise from north in the range 0 to 360, so due west is 270, not
        ' -90.
        Assert.Equal(90.0, GPS.Angle(A, New LatLon(0, 1)), 6)
        Assert.Equal(270.0, GPS.Angle(A, New LatLon(0, -1)), 6)
        Assert.Equal(180.0, GPS.AngleLoxodromique(A, New LatLon(-1, 0)), 6)
        ' The rhumb bearing from 179 to -179 takes the 2° route eastward across the antimeridian,
        ' hence 90 rather than 270.
        Assert.Equal(90.0, GPS.AngleLoxodromique(New LatLon(0, 179), New LatLon(0, -179)), 6)
    End Sub

    ''' <summary>
    ''' Mercator sphérique et ellipsoïdal, aller et retour.
    ''' </summary>
    <Fact>
    Public Sub GpsMercator()
        ' Longitude 180 gives the largest Mercator X, and 45° gives a Y that is easy to check.
        Dim Point As New LatLon(45, 180)

        ' Spherical Mercator: X = R·λ = 6378137·π ≈ 20037508.34, and Y = R·ln(tan(45° + φ/2)) =
        ' 6378137·ln(tan 67.5°) ≈ 5621521.49.
        Dim XY = GPS.CoordonneesSphereMercator(Point)
        Assert.Equal(20037508.34, XY.X, 1)
        Assert.Equal(5621521.49, XY.Y, 1)
        ' The overload that takes the XY pair inverts the projection, and it must return the
        ' starting point to nine decimals.
        Dim Retour = GPS.CoordonneesSphereMercator(XY)
        Assert.Equal(45.0, Retour.Latitude, 9)
        Assert.Equal(180.0, Retour.Longitude, 9)

        ' The ellipsoidal projection gives a smaller Y at the same latitude (5591295.92 against
        ' 5621521.49), which shows the ellipsoid is actually used.
        XY = GPS.CoordonneesEllipseMercator(Point)
        Assert.Equal(5591295.92, XY.Y, 1)
        Retour = GPS.CoordonneesEllipseMercator(XY)
        ' The ellipsoidal inverse is checked to eight decimals of latitude, one fewer than the
        ' spherical inverse.
        Assert.Equal(45.0, Retour.Latitude, 8)
        Assert.Equal(180.0, Retour.Longitude, 9)
        ' Bornée à ±89.5° : le pôle reste fini.
        Assert.Equal(GPS.CoordonneesEllipseMercator(New LatLon(89.5, 0)).Y, GPS.CoordonneesEllipseMercator(New LatLon(90, 0)).Y)
    End Sub

#End Region

#Region "CRC"

    ''' <summary>
    ''' Valeurs de contrôle de "123456789" : largeur déduite du polynôme, sans inversion finale.
    ''' </summary>
    <Theory>
    <InlineData(&H7UI, &H0UI, &HF4UI)>
    <InlineData(&H1021UI, &HFFFFUI, &H29B1UI)>
    <InlineData(&H864CFBUI, &HB704CEUI, &H21CF02UI)>
    <InlineData(&H4C11DB7UI, &HFFFFFFFFUI, &H376E6E7UI)>
    Public Sub CrcNormal(Polynome As UInteger, Initialisation As UInteger, Attendu As UInteger)
        ' Width comes from the polynomial's highest bit rounded up to whole bytes: 0x07 gives 8
        ' bits, 0x1021 gives 16, 0x864CFB gives 24 and 0x4C11DB7 gives 32. In the byte overload,
        ' the bounds 2 and 10 must cover exactly the nine digits of "ab123456789cd", because
        ' including 'c' would change the value. The last argument therefore works as an inclusive
        ' end index, not as a count.
        Assert.Equal(Attendu, CRC.CalculerCrc("123456789", Polynome, Initialisation))
        Assert.Equal(Attendu, CRC.CalculerCrc(Encoding.ASCII.GetBytes("ab123456789cd"), Polynome, Initialisation, 2, 10))
    End Sub

    <Theory>
    <InlineData(&H8CUI, &H0UI, &HA1UI)>
    <InlineData(&HA001UI, &HFFFFUI, &H4B37UI)>
    <InlineData(&HEDB88320UI, &HFFFFFFFFUI, &H340BC6D9UI)>
    Public Sub CrcInverse(Polynome As UInteger, Initialisation As UInteger, Attendu As UInteger)
        Assert.Equal(Attendu, CRC.CalculerCrcInverser("123456789", Polynome, Initialisation))
        Assert.Equal(Attendu, CRC.CalculerCrcInverser(Encoding.ASCII.GetBytes("ab123456789cd"), Polynome, Initialisation, 2, 10))
    End Sub

    <Fact>
    Public Sub CrcVideRendInitialisationMasquee()
        ' With no data the result is just the initial value cut to the width. 0xFFFFFFFF becomes
        ' 0xFFFF for the 16-bit polynomial and 0xFF for the 8-bit one.
        Assert.Equal(&HFFFFUI, CRC.CalculerCrc(New Byte() {}, &H1021UI, &HFFFFFFFFUI))
        Assert.Equal(&HFFUI, CRC.CalculerCrcInverser(New Byte() {}, &H8CUI, &HFFFFFFFFUI))
    End Sub

#End Region

#Region "Archive"

    <Fact>
    Public Sub ArchiveFichierAllerRetour()
        ' 3000 short, repetitive lines give input that gzip must shrink, so the size check below
        ' is meaningful.
        Dim Donnees = Encoding.UTF8.GetBytes(String.Join(vbLf, Enumerable.Range(0, 3000).Select(Function(i) "ligne " & i)))
        File.WriteAllBytes(Chemin("source.txt"), Donnees)

        Assert.True(Archive.Compresser(Chemin("source.txt"), Chemin("source.gz"), 100))
        Dim Gzip = File.ReadAllBytes(Chemin("source.gz"))
        ' A gzip stream always begins with the magic bytes 1F 8B, which shows the output is real
        ' gzip and not raw deflate.
        Assert.Equal({CByte(&H1F), CByte(&H8B)}, Gzip.Take(2))
        Assert.True(Gzip.Length < Donnees.Length)

        Assert.True(Archive.Decompresser(Chemin("source.gz"), Chemin("retour.txt")))
        Assert.Equal(Donnees, File.ReadAllBytes(Chemin("retour.txt")))
    End Sub

    <Fact>
    Public Sub ArchiveOctetsAllerRetour()
        ' 10000 'é' characters are 20000 UTF-8 bytes of one repeated pair, so the compressed form
        ' must fall under 200 bytes.
        Dim Donnees = Encoding.UTF8.GetBytes(New String("é"c, 10000))
        Dim Gzip = Archive.Compresser(Donnees)
        Assert.True(Gzip.Length < 200)
        Assert.Equal(Donnees, Archive.Decompresser(Gzip))
        ' An empty array must round-trip to an empty array, not to Nothing, unlike the error cases
        ' below.
        Assert.Empty(Archive.Decompresser(Archive.Compresser(New Byte() {})))
    End Sub

    ''' <summary>
    ''' Les erreurs ne sortent pas : False ou Nothing, et une source absente laisse la
    ''' destination intacte.
    ''' </summary>
    <Fact>
    Public Sub ArchiveErreurs()
        ' The destination is filled beforehand so the test can prove that a missing source does
        ' not truncate or overwrite it.
        File.WriteAllText(Chemin("dest.gz"), "garde")
        Assert.False(Archive.Compresser(Chemin("absent.txt"), Chemin("dest.gz")))
        Assert.Equal("garde", File.ReadAllText(Chemin("dest.gz")))
        ' dest.gz still holds plain text, so decompressing it must report False instead of
        ' throwing.
        Assert.False(Archive.Decompresser(Chemin("dest.gz"), Chemin("dest.txt")))
        Assert.Null(Archive.Compresser(CType(Nothing, Byte())))
        Assert.Null(Archive.Decompresser(Encoding.ASCII.GetBytes("pas du gzip")))
    End Sub

#End Region

#Region "Conversion"

    <Theory>
    <InlineData("hh\:mm\:ss\.fff", 0, 2, 3, 4, 500, "02:03:04.500")>
    <InlineData("[h]h:mm:ss.fff", 0, 2, 3, 4, 500, "2:03:04.500")>
    <InlineData("hh:mm:ss.fff", 1, 2, 3, 4, 500, "26:03:04.500")>
    <InlineData("[d].hh:mm:ss.fff", 0, 2, 3, 4, 500, "02:03:04.500")>
    <InlineData("d.hh:mm:ss.fff", 0, 2, 3, 4, 500, "0.02:03:04.500")>
    <InlineData("d.hh:mm", 1, 2, 3, 4, 0, "1.02:03")>
    <InlineData("[h]h:mm:ss", 0, 12, 3, 4, 0, "12:03:04")>
    <InlineData("[h]h", 0, 5, 0, 0, 0, "5")>
    <InlineData("mm:ss.fff", 0, 1, 5, 3, 200, "01:05:03.200")>
    <InlineData("[m]m:ss", 0, 0, 5, 3, 0, "5:03")>
    <InlineData("[m]m", 0, 0, 5, 0, 0, "5")>
    <InlineData("ss.fff", 0, 0, 0, 7, 80, "07.080")>
    <InlineData("[s]s", 0, 0, 0, 7, 0, "7")>
    <InlineData("ss", 0, 0, 1, 7, 0, "01:07")>
    <InlineData("inconnu", 1, 2, 3, 4, 500, "1.02:03:04.5000000")>
    Public Sub ConversionTimeSpanToString(Format As String, J As Integer, H As Integer, M As Integer, S As Integer, Ms As Integer, Attendu As String)
        ' Brackets mark a leading unit printed without zero padding. A format without a day field
        ' folds days into hours (1 day 2 h gives 26). A nonzero higher unit is prefixed even when
        ' the format omits it ("ss" with 1 min 7 s gives "01:07"). An unrecognised format falls
        ' back to TimeSpan's constant form "1.02:03:04.5000000".
        Assert.Equal(Attendu, Conversion.TimeSpanToString(New TimeSpan(J, H, M, S, Ms), Format))
    End Sub

    <Theory>
    <InlineData("-42", -42)>
    <InlineData("ab-42cd7", 42)>
    <InlineData("Camera 12", 12)>
    <InlineData("sans chiffre", 0)>
    <InlineData("x99999999999", 0)>
    Public Sub ConversionPremierEntier(Texte As String, Attendu As Integer)
        ' The first run of digits is taken. Only a string that starts with "-42" keeps its sign,
        ' since "ab-42cd7" gives 42. A value too large for Integer yields 0 rather than an
        ' exception.
        Assert.Equal(Attendu, Conversion.StringToInteger(Texte))
    End Sub

    <Fact>
    Public Sub ConversionBcdEtTroncature()
        ' In BCD the high nibble holds the tens and the low nibble the units, so 0x12 is 12. The
        ' loop checks that every two-digit value 0 to 99 round-trips.
        Assert.Equal(CByte(12), Conversion.BCDVersEntier(&H12))
        Assert.Equal(CByte(&H24), Conversion.EntierVersBCD(24))
        For Valeur As Byte = 0 To 99
            Assert.Equal(Valeur, Conversion.BCDVersEntier(Conversion.EntierVersBCD(Valeur)))
        Next
        Assert.Equal(3.14, Conversion.Tronquer(3.14159, 2))
        ' Truncation goes toward zero, so -2.567 becomes -2.5, not -2.6.
        Assert.Equal(-2.5, Conversion.Tronquer(-2.567, 1))
        ' In Double, 0.29·100 is 28.999999999999996 and 4.35·100 is 434.99999999999994, so these
        ' values guard against truncation dropping a digit from numbers that already have two
        ' decimals.
        Assert.Equal({0.29, 4.35}, {Conversion.Tronquer(0.29, 2), Conversion.Tronquer(4.35, 2)})
    End Sub

    ''' <summary>
    ''' Les neuf alignements font l'aller-retour ContentAlignment / StringAlignment.
    ''' </summary>
    <Fact>
    Public Sub ConversionAlignements()
        ' Every ContentAlignment value, nine in all, is split into horizontal and vertical
        ' StringAlignment and rebuilt. The two conversions must invert each other.
        For Each Alignement As ContentAlignment In [Enum].GetValues(GetType(ContentAlignment))
            Dim H As StringAlignment, V As StringAlignment
            Conversion.ContentAlignmentToStringAlignment(Alignement, H, V)
            Assert.Equal(Alignement, Conversion.StringAlignmentToContentAlignment(H, V))
        Next
        Dim Horizontal As StringAlignment, Vertical As StringAlignment
        ' For the vertical axis Far means bottom, so BottomCenter maps to Center horizontally and
        ' Far vertically.
        Conversion.ContentAlignmentToStringAlignment(ContentAlignment.BottomCenter, Horizontal, Vertical)
        Assert.Equal({StringAlignment.Center, StringAlignment.Far}, {Horizontal, Vertical})
    End Sub

#End Region

#Region "Cryptographie et authentification"

    ''' <summary>
    ''' A 32-byte key (bytes 1 to 32) and a 16-byte IV (bytes 100 to 115) are fixed so that
    ''' ciphertexts are reproducible and comparable between both cryptography classes.
    ''' </summary>
    Private Shared ReadOnly Cle As Byte() = Enumerable.Range(1, 32).Select(Function(i) CByte(i)).ToArray
    Private Shared ReadOnly IV As Byte() = Enumerable.Range(100, 16).Select(Function(i) CByte(i)).ToArray

    <Fact>
    Public Sub CryptographieRijndaelAllerRetour()
        Dim Texte = Encoding.UTF8.GetBytes("Texte de vingt octet")

        Dim Crypte = Fonctions.Cryptographie.CryptageRijndael(Texte, Cle, IV)
        ' The 20-byte text is padded up to the next multiple of the 16-byte block, giving 32
        ' bytes.
        Assert.Equal(32, Crypte.Length)
        Assert.Equal(Texte, Fonctions.Cryptographie.DecryptageRijndael(Crypte, Cle, IV))

        ' La classe de la racine chiffre de la même façon.
        Dim Racine As New Syvivex.Cryptographie
        ' With the same key and IV, the root class must produce byte-for-byte the same ciphertext,
        ' so data encrypted by one class can be decrypted by the other.
        Assert.Equal(Crypte, Racine.CryptageRijndael(Texte, Cle, IV))
        Assert.Equal(Texte, Racine.DecryptageRijndael(Crypte, Cle, IV))
        Assert.Empty(Racine.DecryptageRijndael(Racine.CryptageRijndael(New Byte() {}, Cle, IV), Cle, IV))
    End Sub

    <Fact>
    Public Sub CryptographieErreurs()
        Dim Crypte = Fonctions.Cryptographie.CryptageRijndael(Encoding.UTF8.GetBytes("secret"), Cle, IV)
        ' Reversing the key gives a different key of the same valid length. Decryption then fails
        ' when the padding is checked, and ThrowsAny accepts any exception derived from
        ' CryptographicException.
        Dim AutreCle = Cle.Reverse.ToArray
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() Fonctions.Cryptographie.DecryptageRijndael(Crypte, AutreCle, IV))
        ' A 10-byte key is not a valid length for this cipher, so encryption must throw rather
        ' than return data.
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() New Syvivex.Cryptographie().CryptageRijndael(Crypte, New Byte(9) {}, IV))
    End Sub

    <Fact>
    Public Sub CryptographieHachages()
        ' The hash functions return digests of "abc" as uppercase hex without separators.
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", Fonctions.Cryptographie.CalculerHachageSHA256("abc"))
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", Fonctions.Cryptographie.CalculerHachageMD5("abc"))
        ' The root class returns the same SHA-256 digest, but cut into four-character groups
        ' joined by dashes.
        Assert.Equal("BA78-16BF-8F01-CFEA-4141-40DE-5DAE-2223-B003-61A3-9617-7A9C-B410-FF61-F200-15AD", New Syvivex.Cryptographie().CalculerHachage("abc"))
    End Sub

    ''' <summary>
    ''' The computation fills the object's response field in place, so the helper returns the same
    ''' instance after the call.
    ''' </summary>
    Private Shared Function AuthentificationRfc(Qop As String, Algorithme As String) As Authentification
        Dim Authentification As New Authentification With {
            .username = "Mufasa", .realm = "testrealm@host.com", .password = "Circle Of Life",
            .method = "GET", .uri = "/dir/index.html", .nonce = "dcd98b7102dd2f0e8b11d0f600bfb0c093",
            .cnonce = "0a4f113b", .qop = Qop, .algorithm = Algorithme}
        Fonctions.Cryptographie.CalculerAuthentificationHttp(Authentification)
        Return Authentification
    End Function

    ''' <summary>
    ''' Réponse Digest (exemple de la RFC 2617 avec qop=auth, sans qop, MD5-sess, auth-int à corps
    ''' vide) et texte de l'en-tête envoyé.
    ''' </summary>
    <Theory>
    <InlineData("auth", "", "6629fae49393a05397450978507c4ef1")>
    <InlineData("", "", "670fd8c2df070c60b045671b8b24ff02")>
    <InlineData("auth", "MD5-sess", "8e3825c57e897f5a0dec6c2d4e5059d0")>
    <InlineData("auth-int", "", "5e6610ecf9ba3017a4870ad48e3ad30b")>
    Public Sub AuthentificationDigest(Qop As String, Algorithme As String, Attendu As String)
        ' The four cases cover qop auth, no qop, MD5-sess and auth-int with an empty body, each
        ' with its expected 32-digit lowercase hex response.
        Assert.Equal(Attendu, AuthentificationRfc(Qop, Algorithme).response)
    End Sub

    <Fact>
    Public Sub AuthentificationEnTete()
        ' The header lists its fields in a fixed order. nc is written unquoted as 00000001, and
        ' algorithm is left out when it is empty.
        Assert.Equal("Authorization: Digest username=""Mufasa"",realm=""testrealm@host.com"",nonce=""dcd98b7102dd2f0e8b11d0f600bfb0c093"",uri=""/dir/index.html"",cnonce=""0a4f113b"",nc=00000001,qop=""auth"",response=""6629fae49393a05397450978507c4ef1""",
                     AuthentificationRfc("auth", "").ToString())
        ' Without qop the header carries no cnonce, and a non-empty algorithm appears just before
        ' response.
        Dim SansQop = AuthentificationRfc("", "MD5").ToString()
        Assert.Contains(",algorithm=""MD5"",response=", SansQop)
        Assert.DoesNotContain("cnonce", SansQop)
        ' Basic mode is expected to produce an empty string from ToString.
        Assert.Equal("", New Authentification With {.ModeAuthentification = Authentification.EnumModeAuthentification.Basic}.ToString())
        ' A new instance already holds a random cnonce of 32 lowercase hex digits.
        Assert.Matches("^[0-9a-f]{32}$", New Authentification().cnonce)
    End Sub

#End Region

#Region "Image"

    ''' <summary>
    ''' Red sits where X + Y is even and white elsewhere, so any swap of axes or colours shows up in
    ''' the pixel checks.
    ''' </summary>
    Private Shared Function BitmapDamier(Largeur As Integer, Hauteur As Integer) As Bitmap
        Dim Bitmap As New Bitmap(Largeur, Hauteur)
        For X = 0 To Largeur - 1
            For Y = 0 To Hauteur - 1
                Bitmap.SetPixel(X, Y, If((X + Y) Mod 2 = 0, Color.Red, Color.White))
            Next
        Next
        Return Bitmap
    End Function

    <Fact>
    Public Sub ImageOctetsAllerRetour()
        Using Source = BitmapDamier(8, 6)
            ' PNG is lossless, so the exact red and white ARGB values must survive the round trip
            ' through bytes.
            Dim Png = Fonctions.Image.ConvertirByte(Source, Imaging.ImageFormat.Png)
            Using Retour = Fonctions.Image.ConvertirBitmap(Png)
                Assert.Equal(New Size(8, 6), Retour.Size)
                Assert.Equal(Color.Red.ToArgb, Retour.GetPixel(0, 0).ToArgb)
                Assert.Equal(Color.White.ToArgb, Retour.GetPixel(1, 0).ToArgb)
            End Using

            Fonctions.Image.Ecrire(Chemin("damier.bmp"), Source, Imaging.ImageFormat.Bmp)
            Using Lue = Fonctions.Image.Lire(Chemin("damier.bmp"))
                Assert.Equal(Color.Red.ToArgb, Lue.GetPixel(2, 2).ToArgb)
                ' La copie en mémoire ne garde pas le fichier ouvert.
                File.Delete(Chemin("damier.bmp"))
            End Using
        End Using
        ' Invalid input returns Nothing instead of throwing: a missing bitmap, empty bytes, a
        ' missing file, or a file that is not an image.
        Assert.Null(Fonctions.Image.ConvertirByte(Nothing, Imaging.ImageFormat.Png))
        Assert.Null(Fonctions.Image.ConvertirBitmap(New Byte() {}))
        Assert.Null(Fonctions.Image.Lire(Chemin("absent.png")))
        File.WriteAllText(Chemin("faux.png"), "pas une image")
        Assert.Null(Fonctions.Image.Lire(Chemin("faux.png")))
    End Sub

    ''' <summary>
    ''' Avec proportions : réduite pour tenir, jamais agrandie ; sans : étirée.
    ''' </summary>
    <Theory>
    <InlineData(800, 600, 400, 400, True, 400, 300)>
    <InlineData(600, 800, 400, 400, True, 300, 400)>
    <InlineData(100, 50, 400, 400, True, 100, 50)>
    <InlineData(100, 50, 40, 70, False, 40, 70)>
    Public Sub ImageRedimensionner(L As Integer, H As Integer, LMax As Integer, HMax As Integer, Proportions As Boolean, LAttendue As Integer, HAttendue As Integer)
        ' With proportions kept, the scale is min(400/800, 400/600) = 0.5, so 800×600 becomes
        ' 400×300. 100×50 already fits and stays unchanged. Without proportions the image is
        ' stretched to exactly 40×70.
        Using Source As New Bitmap(L, H), Resultat = Fonctions.Image.Redimensionner(Source, New Size(LMax, HMax), Proportions)
            Assert.Equal(New Size(LAttendue, HAttendue), Resultat.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ImageNiveauGrisEtContraste()
        ' Pure red becomes a grey near 76, and the range 75 to 77 allows for rounding. R, G and B
        ' must be equal, and white must stay white.
        Using Source = BitmapDamier(2, 1), Gris = Fonctions.Image.ConvertirNiveauGris(Source)
            Dim Pixel = Gris.GetPixel(0, 0)
            Assert.InRange(CInt(Pixel.R), 75, 77)
            Assert.Equal({Pixel.R, Pixel.R}, {Pixel.G, Pixel.B})
            Assert.Equal(Color.White.ToArgb, Gris.GetPixel(1, 0).ToArgb)
        End Using
        ' Blue is dark enough to need white text, while yellow is not.
        Assert.True(Fonctions.Image.CouleurContrasteEstBlanche(Color.Blue))
        Assert.False(Fonctions.Image.CouleurContrasteEstBlanche(Color.Yellow))
        ' With True the size is in centimetres: 10 cm is 3.937 in, and at 300 dpi that is 1181
        ' pixels. The resolution call inverts this back to 300. With False the unit is inches, so
        ' 3000 px at 300 dpi prints 10 wide.
        Assert.Equal(New Size(1181, 1181), Fonctions.Image.ObtenirTaillePixel(300, New SizeF(10, 10), True))
        Assert.Equal(300, Fonctions.Image.ObtenirResolution(New Size(1181, 1181), New SizeF(10, 10), True))
        Assert.Equal(10.0F, Fonctions.Image.ObtenirTailleImpression(300, New Size(3000, 300), False).Width)
    End Sub

    ''' <summary>
    ''' Le porteur d'image passe par XML en PNG base64 (SerialiserXml), Bitmap ignoré.
    ''' </summary>
    <Fact>
    Public Sub ImageSerialiseeEnXml()
        ' The carrier's Bitmap is not written to XML itself; it travels as base64 PNG. Reading it
        ' back must restore the size, the pixels and the coordinates.
        Dim Porteur As New Fonctions.Image With {.Coordonnees = New PointF(1.5F, 2.5F)}
        Porteur.Bitmap = BitmapDamier(5, 4)
        SerialiserXml.Ecrire(Chemin("image.xml"), Porteur)

        Dim Relue = DirectCast(SerialiserXml.Lire(Chemin("image.xml"), GetType(Fonctions.Image)), Fonctions.Image)
        Assert.Equal(New Size(5, 4), Relue.Taille)
        Assert.Equal(Color.Red.ToArgb, Relue.Bitmap.GetPixel(0, 0).ToArgb)
        Assert.Equal(New PointF(1.5F, 2.5F), Relue.Coordonnees)

        ' Clone must copy the image, because the copy's pixels stay readable after
        ' LibererRessource clears the original's Bitmap.
        Dim Copie = Relue.Clone()
        Relue.LibererRessource()
        Assert.Null(Relue.Bitmap)
        Assert.Equal(Color.White.ToArgb, Copie.Bitmap.GetPixel(1, 0).ToArgb)

        ' Invalid base64 leaves the carrier with no bitmap and an empty size, and no exception is
        ' thrown.
        Porteur.BitmapBase64 = "%%% pas du base64"
        Assert.Null(Porteur.Bitmap)
        Assert.Equal(Size.Empty, Porteur.Taille)
    End Sub

#End Region

#Region "Fichier"

    ''' <summary>
    ''' Journal : dossier créé, horodatage en tête de ligne, réouverture en ajout.
    ''' </summary>
    <Fact>
    Public Sub FichierJournal()
        ' The Log subfolder does not exist yet, so opening the journal must create it.
        Dim Journal = Path.Combine(_Dossier, "Log", "journal.txt")
        Dim Log As New Fichier
        ' Writing before any open is expected to be dropped, since "ignoré" never appears in the
        ' file.
        Log.EcrireFichierLog("ignoré" & vbCrLf)
        Log.OuvrirFichierLog(Journal, True)
        Log.EcrireFichierLog("premier" & vbCrLf)
        Log.OuvrirFichierLog(Journal, False)
        Log.EcrireFichierLog("second" & vbCrLf)
        ' The expected text shows that the line written after opening with True starts with an
        ' hh:mm:ss.fff stamp and a tab. The line written after reopening with False has no stamp,
        ' and the reopen kept the first line. A leading BOM is optional.
        Assert.Matches("^\uFEFF?\d\d:\d\d:\d\d\.\d{3}\tpremier\r\nsecond\r\n$", Fichier.LireTexte(Journal, Encoding.UTF8))
        Log.FermerFichierLog()
        ' Closing twice must not throw.
        Log.FermerFichierLog()

        ' Un nom de fichier seul, sans dossier, s'ouvre dans le dossier courant.
        Dim Courant = Environment.CurrentDirectory
        ' The current directory belongs to the whole process, so it is restored in Finally even if
        ' the log calls fail.
        Environment.CurrentDirectory = _Dossier
        Try
            Log.OuvrirFichierLog("nu.txt", False)
            Log.EcrireFichierLog("nu")
            Log.FermerFichierLog()
        Finally
            Environment.CurrentDirectory = Courant
        End Try
        Assert.Equal("nu", Fichier.LireTexte(Chemin("nu.txt"), Encoding.UTF8))

        ' Rouvert sur un fichier existant sans BOM : le début du fichier reste intact.
        File.WriteAllText(Chemin("sans-bom.txt"), "xyz")
        ' Appending to a file that has no BOM must not insert a preamble, so "xyz" stays untouched
        ' at the start.
        Log.OuvrirFichierLog(Chemin("sans-bom.txt"), False)
        Log.EcrireFichierLog("!")
        Log.FermerFichierLog()
        Assert.Equal("xyz!", File.ReadAllText(Chemin("sans-bom.txt")))
    End Sub

    <Fact>
    Public Sub FichierTexteEtNoms()
        Fichier.EcrireTexte(Chemin("texte.txt"), "un ", Encoding.GetEncoding(1252))
        Fichier.EcrireTexte(Chemin("texte.txt"), "été", Encoding.GetEncoding(1252))
        ' Code page 1252 stores each of "un " and "été" in one byte per character, so two appends
        ' give 6 bytes. This proves the second write appended rather than replaced.
        Assert.Equal(6, New FileInfo(Chemin("texte.txt")).Length)
        Assert.Equal("un été", Fichier.LireTexte(Chemin("texte.txt"), Encoding.GetEncoding(1252)))
        ' Un ajout en UTF-8 (avec BOM) n'écrit pas de second BOM au milieu du fichier.
        Fichier.EcrireTexte(Chemin("utf8.txt"), "un ", Encoding.UTF8)
        Fichier.EcrireTexte(Chemin("utf8.txt"), "été", Encoding.UTF8)
        ' The UTF-8 preamble appears only once, at the very start, followed by the bytes of "un
        ' été".
        Assert.Equal(Encoding.UTF8.GetPreamble.Concat(Encoding.UTF8.GetBytes("un été")), File.ReadAllBytes(Chemin("utf8.txt")))
        Assert.Equal("", Fichier.LireTexte(Chemin("absent.txt"), Encoding.UTF8))
        ' Les caractères interdits du système sont retirés.
        Assert.Equal("dossiernom.txt", Fichier.ObtenirNomFichierValide("dossier/nom" & ChrW(0) & ".txt"))

        ' The data folder must already exist on return and sit under CommonApplicationData.
        Dim Data = Fichier.ObtenirRepertoireData()
        Assert.True(Directory.Exists(Data))
        Assert.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\", Data)

        Dim Dll = GetType(Fichier).Assembly.Location
        ' The second argument sets how many version components are kept: 3 gives "1.0.0" and 1
        ' gives "1".
        Assert.Equal("1.0.0", Fichier.ObtenirVersionFichier(Dll, 3))
        Assert.Equal("1", Fichier.ObtenirVersionFichier(Dll, 1))
    End Sub

    <Fact>
    Public Sub FichierTris()
        ' Name sorting ignores case, which places "B.txt" between "a.txt" and "c.txt" in both
        ' directions.
        Assert.Equal({"a.txt", "B.txt", "c.txt"}, Fichier.TrierFichiersParNom({"c.txt", "a.txt", "B.txt"}, True))
        Assert.Equal({"c.txt", "B.txt", "a.txt"}, Fichier.TrierFichiersParNom({"a.txt", "c.txt", "B.txt"}, False))
        Assert.Null(Fichier.TrierFichiersParNom(Nothing, True))

        Dim Fichiers = {Chemin("1.txt"), Chemin("2.txt"), Chemin("3.txt")}
        ' Modification dates are 2020, 2019 and 2021. Access dates are the same years in reverse
        ' order (2021, 2019, 2020), so each sort key produces a different order.
        Dim Dates = {New Date(2020, 5, 1), New Date(2019, 1, 1), New Date(2021, 1, 1)}
        For i = 0 To 2
            File.WriteAllText(Fichiers(i), "")
            File.SetLastWriteTime(Fichiers(i), Dates(i))
            File.SetLastAccessTime(Fichiers(i), Dates(2 - i))
        Next
        ' ToArray hands each sort its own copy, so Fichiers keeps its original order for building
        ' the expected results. Ascending modification date gives 2019, 2020, 2021, which is files
        ' 1, 0, 2.
        Assert.Equal({Fichiers(1), Fichiers(0), Fichiers(2)}, Fichier.TrierFichiersParDateModification(Fichiers.ToArray, True))
        Assert.Equal({Fichiers(2), Fichiers(0), Fichiers(1)}, Fichier.TrierFichiersParDateModification(Fichiers.ToArray, False))
        ' Descending access date gives 2021, 2020, 2019, which is files 0, 2, 1.
        Assert.Equal({Fichiers(0), Fichiers(2), Fichiers(1)}, Fichier.TrierFichiersParDateAcces(Fichiers.ToArray, False))
        ' Creation times are never set and all fall within the same moment, so only the count is
        ' checked.
        Assert.Equal(3, Fichier.TrierFichiersParDateCreation(Fichiers.ToArray, True).Length)
    End Sub

#End Region

#Region "Langue, Ecran"

    <Fact>
    Public Sub LangueListes()
        Dim Langues = Langue.ObtenirLangues()
        Assert.Contains("en", Langues)
        ' Language codes must be in ordinal order with no duplicates.
        Assert.Equal(Langues.OrderBy(Function(l) l, StringComparer.Ordinal).Distinct, Langues)
        Dim Noms = Langue.ObtenirNomLangues()
        ' The display names form an array parallel to the codes, so the same index gives a code
        ' and its name.
        Assert.Equal(Langues.Length, Noms.Length)
        Assert.Equal("English", Noms(Array.IndexOf(Langues, "en")))
        ' The flag name swaps the hyphen for an underscore and adds the 16x16 suffix.
        Assert.Equal("Langue_fr_CA16x16", Langue.ObtenirNomFichierDrapeau("fr-CA"))
    End Sub

    ''' <summary>
    ''' FormVisible rogne la taille, FormInterieurEcran déplace sans changer la taille.
    ''' </summary>
    <Fact>
    Public Sub EcranGarderFormVisible()
        Dim Ecran = Screen.PrimaryScreen
        Dim Zone = Ecran.WorkingArea
        Using Form As New Form With {.StartPosition = FormStartPosition.Manual}
            ' A form sticking out 50 px to the left and 40 px above is moved to the corner of the
            ' working area, and its 300×200 size is kept.
            Form.Bounds = New Rectangle(Zone.X - 50, Zone.Y - 40, 300, 200)
            Fonctions.Ecran.FormVisible(Ecran, Form)
            Assert.Equal(New Rectangle(Zone.X, Zone.Y, 300, 200), Form.Bounds)

            ' A form overhanging the right and bottom edges keeps its position and is shrunk to
            ' the 200×150 that still fits.
            Form.Bounds = New Rectangle(Zone.Right - 200, Zone.Bottom - 150, 300, 200)
            Fonctions.Ecran.FormVisible(Ecran, Form)
            Assert.Equal(New Rectangle(Zone.Right - 200, Zone.Bottom - 150, 200, 150), Form.Bounds)

            Form.Bounds = New Rectangle(Zone.X + 10, Zone.Y + 10, 300, 200)
            ' With the third argument True the form is centred, at offsets of (width − 300) \ 2
            ' and (height − 200) \ 2.
            Fonctions.Ecran.FormVisible(Ecran, Form, True)
            Assert.Equal(New Rectangle(Zone.X + (Zone.Width - 300) \ 2, Zone.Y + (Zone.Height - 200) \ 2, 300, 200), Form.Bounds)

            Form.Bounds = New Rectangle(Zone.Right - 100, Zone.Bottom - 50, 300, 200)
            ' FormInterieurEcran pushes the form back inside the area, to Right − 300 and Bottom −
            ' 200, without changing its size.
            Fonctions.Ecran.FormInterieurEcran(Ecran, Form)
            Assert.Equal(New Rectangle(Zone.Right - 300, Zone.Bottom - 200, 300, 200), Form.Bounds)
        End Using

        ' Screen index 0 must give a rectangle that contains the working area, while an index with
        ' no screen, such as 99, gives Rectangle.Empty.
        Assert.True(Fonctions.Ecran.ObtenirTailleMaximaleForm({0}).Contains(Zone))
        Assert.Equal(Rectangle.Empty, Fonctions.Ecran.ObtenirTailleMaximaleForm({99}))
    End Sub

#End Region

End Class
