Imports System.Text
Imports Syvivex.Fonctions

''' <summary>
''' Exemple d'appel de la bibliothèque Syvivex : CRC d'une trame, distance et cap GPS, archive
''' gzip aller-retour, conversions de temps et BCD.
''' Lancer : dotnet build examples/SyvivexExemple &amp;&amp; mono examples/SyvivexExemple/bin/Debug/net48/SyvivexExemple.exe
''' </summary>
Module Program

    Sub Main()
        ' CRC-16 (polynôme 0x1021, initialisation 0xFFFF) et CRC-32 inversé d'un texte
        Dim Trame As String = "123456789"
        Console.WriteLine("CRC-16 de ""{0}"" : {1:X4}", Trame, CRC.CalculerCrc(Trame, &H1021UI, &HFFFFUI))
        Console.WriteLine("CRC-32 de ""{0}"" : {1:X8}", Trame, CRC.CalculerCrcInverser(Trame, &HEDB88320UI, &HFFFFFFFFUI) Xor &HFFFFFFFFUI)

        ' Distance, cap et point milieu entre deux positions (texte degrés minutes secondes)
        Dim Paris As New GPS.CoordonneeLatLon("48°51'24""N", "2°21'08""E")
        Dim Londres As New GPS.CoordonneeLatLon("51°30'26""N", "0°07'39""W")
        Console.WriteLine("Paris {0} - Londres {1}", Paris.ToString("0.0000"), Londres.ToString("0.0000"))
        Console.WriteLine("  distance : {0:0.0} km, cap : {1:0.0}°, milieu : {2}", GPS.DistanceHaversine(Paris, Londres) / 1000, GPS.Angle(Paris, Londres), GPS.PointMilieu(Paris, Londres).ToString("0.0000"))

        ' Archive gzip d'octets, aller et retour
        Dim Texte As Byte() = Encoding.UTF8.GetBytes(String.Concat(Enumerable.Repeat("Passage B01 transpondeur 123 ", 100)))
        Dim Gzip As Byte() = Archive.Compresser(Texte)
        Dim Retour As Byte() = Archive.Decompresser(Gzip)
        Console.WriteLine("Archive : {0} octets -> {1} octets gzip -> {2} octets, identiques : {3}", Texte.Length, Gzip.Length, Retour.Length, Texte.SequenceEqual(Retour))

        ' Conversions : temps de course, premier entier d'un texte, BCD
        Dim Temps As New TimeSpan(0, 1, 2, 3, 450)
        Console.WriteLine("Temps : {0} / {1}", Conversion.TimeSpanToString(Temps, "hh:mm:ss.fff"), Conversion.TimeSpanToString(Temps, "[h]h:mm:ss"))
        Console.WriteLine("Premier entier de ""Camera 12 (salle 3)"" : {0}", Conversion.StringToInteger("Camera 12 (salle 3)"))
        Console.WriteLine("BCD 0x59 -> {0}, 42 -> 0x{1:X2}", Conversion.BCDVersEntier(&H59), Conversion.EntierVersBCD(42))
    End Sub

End Module
