' Parses geographic coordinates written as decimal degrees, degrees and minutes, or degrees,
' minutes and seconds into signed decimal degrees. It then computes great-circle and rhumb-line
' distances, bearings, midpoints and destinations from them, and converts to and from spherical
' and ellipsoidal Mercator projections. Every formula takes degrees, converts them to radians
' through ConvertirEnRadian, and converts resulting angles back with ConvertirEnDegres. The
' spherical formulas use RAYON_SEMI_MAJOR as the sphere radius, so distances come out in its unit
' and distances passed in must use it too. The constants derived from the two radii feed only the
' ellipsoidal Mercator pair.
Option Strict On
Option Explicit On

Namespace Fonctions
Public Class GPS
#Region "Attributs"

    ''' <summary>
    ''' Rayon terrestre équatorial
    ''' </summary>
    Public Shared ReadOnly RAYON_SEMI_MAJOR As Double = 6378137.0

    ''' <summary>
    ''' Rayon terrestre polaire
    ''' </summary>
    Private Shared ReadOnly RAYON_SEMI_MINOR As Double = 6356752.314245

    ''' <summary>
    ''' RATIO is b/a and ECCENT is the first eccentricity √(1 − (b/a)²), about 0.0818 for these
    ''' radii. COM is half of it and serves as the exponent in the ellipsoidal Mercator terms.
    ''' Shared initializers run in declaration order, so these lines must stay below the two radii
    ''' they read, or they would see zero.
    ''' </summary>
    Private Shared ReadOnly RATIO As Double = RAYON_SEMI_MINOR / RAYON_SEMI_MAJOR
    Private Shared ReadOnly ECCENT As Double = Math.Sqrt(1.0 - RATIO * RATIO)
    Private Shared ReadOnly COM As Double = 0.5 * ECCENT
    Private Shared ReadOnly PI_2 As Double = Math.PI / 2.0
#End Region


#Region "Coordonnees lat lon"

    ''' <summary>
    ''' Holds a position in signed decimal degrees; the string parser makes south and west negative,
    ''' so latitude is positive north and longitude positive east.
    ''' </summary>
    Public Structure CoordonneeLatLon
        Public Latitude As Double
        Public Longitude As Double

        Public Sub New(Latitude As Double, Longitude As Double)
            Me.Latitude = Latitude
            Me.Longitude = Longitude
        End Sub

        ''' <summary>
        ''' Each string goes through ConvertirEnDegresDecimal on its own, so the two values may use
        ''' different notations; the Catch only rethrows, so a parsing exception, such as for a null
        ''' string, reaches the caller unchanged.
        ''' </summary>
        Public Sub New(Latitude As String, Longitude As String)
            Try
                Me.Latitude = ConvertirEnDegresDecimal(Latitude)
                Me.Longitude = ConvertirEnDegresDecimal(Longitude)
            Catch ex As Exception
                Throw
            End Try
        End Sub


        ''' <summary>
        ''' Splits at the first comma, as ToString writes it: "45.51,-73.56" gives 45.51 and -73.56.
        ''' The parts must therefore use a dot as decimal separator, and a string with no comma
        ''' leaves both fields at 0.
        ''' </summary>
        Public Sub New(Chaine As String)
            Try
                Dim PositionVirgule As Integer
                PositionVirgule = Chaine.IndexOf(","c)

                If PositionVirgule <> -1 Then
                    Latitude = ConvertirEnDegresDecimal(Chaine.Substring(0, PositionVirgule))
                    Longitude = ConvertirEnDegresDecimal(Chaine.Substring(PositionVirgule + 1))
                End If

            Catch ex As Exception
                Throw
            End Try
        End Sub


        ''' <summary>
        ''' Chooses the notation from the number of fields left after splitting on degree, minute
        ''' and second marks, spaces and hemisphere letters. One field is decimal degrees or packed
        ''' degrees-minutes, two are degrees and minutes, three add seconds. An empty string gives 0
        ''' and a null one throws. More than three fields leave every part at 0, and a field
        ''' TryParse rejects counts as 0.
        ''' </summary>
        Private Function ConvertirEnDegresDecimal(Coordonnees As String) As Double
            Dim Valeur As Double = 0
            Dim Degre As Double = 0
            Dim Minute As Double = 0
            Dim Seconde As Double = 0
            Dim IsNegatif As Boolean = False

            If Coordonnees.Length = 0 Then Return Valeur

            Dim SeparationChaine As String() = Coordonnees.Replace(","c, "."c).Split({"°"c, "'"c, """"c, " "c, "N"c, "S"c, "E"c, "W"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim PositionDebut As Integer

            ' A leading sign stays in the first field and is parsed with it, so the S/W test is
            ' skipped; a "-" makes the whole value negative, degrees taken without their sign
            ' below. PositionDebut shifts the decimal-point threshold by one character for that
            ' sign.
            If Coordonnees(0) = "+"c OrElse Coordonnees(0) = "-"c Then
                PositionDebut = 1
                IsNegatif = (Coordonnees(0) = "-"c)
            Else
                PositionDebut = 0

                If Coordonnees.IndexOfAny({"S"c, "W"c}) <> -1 Then
                    IsNegatif = True
                Else
                    IsNegatif = False
                End If
            End If


            Select Case SeparationChaine.Length
                Case 1 ' Degre decimal
                    Dim Position As Integer = SeparationChaine(0).IndexOf("."c)

                    ' A dot after the fourth character (the fifth with a sign) marks the packed
                    ' DDDMM.mmm form: "4530.60" has its dot at index 4, so "45" becomes degrees
                    ' and "30.60" minutes, giving 45.51. "45.51" has its dot at 2, and a string
                    ' with no dot gives -1; both are parsed whole as degrees.
                    If Position <= 3 + PositionDebut Then
                        Double.TryParse(SeparationChaine(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Degre)
                    Else
                        ' Position - 2 keeps the two digits before the dot with the minutes; the
                        ' Integer style still accepts a leading sign, which Math.Abs drops and
                        ' IsNegatif restores.
                        Double.TryParse(SeparationChaine(0).Substring(0, Position - 2), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Degre)
                        Double.TryParse(SeparationChaine(0).Substring(Position - 2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Minute)
                    End If
                Case 2 '  Degre et minute
                    Double.TryParse(SeparationChaine(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Degre)
                    Double.TryParse(SeparationChaine(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Minute)
                Case 3 '  Degre, minute et seconde
                    Double.TryParse(SeparationChaine(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Degre)
                    Double.TryParse(SeparationChaine(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Minute)
                    Double.TryParse(SeparationChaine(2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Seconde)
            End Select

            ' Example: "45°30'36\"N" gives 45 + 30/60 + 36/3600 = 45.51, and "-45 30.6" gives
            ' -45.51.
            Valeur = Math.Abs(Degre) + (Minute / 60) + (Seconde / 3600)

            If IsNegatif Then
                Valeur = -Valeur
            End If

            Return Valeur
        End Function


        ''' <summary>
        ''' Invariant culture always writes a dot as decimal separator, so the comma stays
        ''' unambiguous and the one-string constructor can read the result back.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Latitude.ToString(Globalization.CultureInfo.InvariantCulture) & "," & Longitude.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function


        Public Overloads Function ToString(Format As String) As String
            Return Latitude.ToString(Format, Globalization.CultureInfo.InvariantCulture) & "," & Longitude.ToString(Format, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Structure

#End Region


#Region "Coordonnées des coordonnees XY"

    Public Structure CoordonneeXY
        Public X As Double
        Public Y As Double

        Public Sub New(X As Double, Y As Double)
            Me.X = X
            Me.Y = Y
        End Sub

        Public Overrides Function ToString() As String
            Return X.ToString(Globalization.CultureInfo.InvariantCulture) & "," & Y.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function
    End Structure

#End Region


#Region "Formules"

    ''' <summary>
    ''' Great-circle distance by the haversine formula: a = sin²(Δφ/2) + cos φ1 cos φ2 sin²(Δλ/2),
    ''' central angle 2·atan2(√a, √(1−a)), times the radius; the halves are taken when the deltas
    ''' are computed. Example: (0, 0) to (0, 1) gives a ≈ 7.615e-5 and an angle ≈ 0.017453 rad,
    ''' about 111319.5 for this radius.
    ''' </summary>
    Public Shared Function DistanceHaversine(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As Double
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim DeltaLat As Double = ConvertirEnRadian(Coordonnee2.Latitude - Coordonnee1.Latitude) / 2
        Dim DeltaLon As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude) / 2
        Dim Haversine As Double = Math.Sin(DeltaLat) * Math.Sin(DeltaLat) + Math.Cos(Lat1rad) * Math.Cos(Lat2rad) * Math.Sin(DeltaLon) * Math.Sin(DeltaLon)

        Return RAYON_SEMI_MAJOR * 2 * Math.Atan2(Math.Sqrt(Haversine), Math.Sqrt(1 - Haversine))
    End Function


    ''' <summary>
    ''' Central angle from the spherical law of cosines; near-identical points put the cosine close
    ''' to 1, where Acos loses precision that the haversine form keeps.
    ''' </summary>
    Public Shared Function DistanceLoiCosinus(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As Double
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim Lon1Lon2rad As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude)

        ' Rounding can push the cosine just above 1 for identical points, so it is capped at 1.
        Return RAYON_SEMI_MAJOR * Math.Acos(Math.Min(1.0, Math.Sin(Lat1rad) * Math.Sin(Lat2rad) + Math.Cos(Lat1rad) * Math.Cos(Lat2rad) * Math.Cos(Lon1Lon2rad)))
    End Function


    ''' <summary>
    ''' Equirectangular approximation: the longitude difference is scaled by the cosine of the mean
    ''' latitude and treated as one side of a flat right triangle, so accuracy falls as the points
    ''' move apart.
    ''' </summary>
    Public Shared Function DistancePythagore(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As Double
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lon1rad As Double = ConvertirEnRadian(Coordonnee1.Longitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim Lon2rad As Double = ConvertirEnRadian(Coordonnee2.Longitude)
        Dim DifX As Double = (Lon2rad - Lon1rad) * Math.Cos((Lat1rad + Lat2rad) / 2)
        Dim DifY As Double = Lat2rad - Lat1rad

        Return Math.Sqrt(Math.Pow(DifX, 2) + Math.Pow(DifY, 2)) * RAYON_SEMI_MAJOR
    End Function


    ''' <summary>
    ''' Rhumb-line (constant bearing) distance. The longitude difference is first brought into [−π,
    ''' π] so the route goes the shorter way round: 170° to −170° gives −340°, turned into 20°.
    ''' DeltaPhi is the difference of the Mercator-stretched latitudes ln tan(π/4 + φ/2).
    ''' </summary>
    Public Shared Function DistanceLoxodromique(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As Double
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim DeltaLat As Double = ConvertirEnRadian(Coordonnee2.Latitude - Coordonnee1.Latitude)
        Dim DeltaLon As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude)
        Dim DeltaPhi As Double

        If Math.Abs(DeltaLon) > Math.PI Then
            If DeltaLon > 0.0 Then
                DeltaLon = -(2.0 * Math.PI - DeltaLon)
            Else
                DeltaLon = 2.0 * Math.PI + DeltaLon
            End If
        End If

        DeltaPhi = Math.Log(Math.Tan(Lat2rad / 2 + Math.PI / 4) / Math.Tan(Lat1rad / 2 + Math.PI / 4))

        Dim Q As Double

        ' Q is Δφ/Δψ. The threshold 10·e^-12 is about 6.1e-5; below it, near east-west courses
        ' make the ratio unstable, so cos φ1 is used instead, its limit when the latitude does not
        ' change.
        If Math.Abs(DeltaPhi) > 10 * Math.Exp(-12) Then
            Q = DeltaLat / DeltaPhi
        Else
            Q = Math.Cos(Lat1rad)
        End If

        Return RAYON_SEMI_MAJOR * Math.Sqrt(DeltaLat * DeltaLat + Q * Q * DeltaLon * DeltaLon)
    End Function


    ''' <summary>
    ''' Bx and By are the second point's unit-vector components in a frame turned so the first
    ''' point's meridian sits at zero longitude; adding the first point's vector gives the midpoint
    ''' direction. Example: (0, 0) and (0, 90) give Bx = 0 and By = 1, so latitude atan2(0, √2) = 0
    ''' and longitude atan2(1, 1) = 45°.
    ''' </summary>
    Public Shared Function PointMilieu(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As CoordonneeLatLon
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lon1rad As Double = ConvertirEnRadian(Coordonnee1.Longitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim Lon2rad As Double = ConvertirEnRadian(Coordonnee2.Longitude)
        Dim Lat3rad As Double
        Dim Lon3rad As Double

        Dim DeltaLonrad As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude)
        Dim Bx As Double = Math.Cos(Lat2rad) * Math.Cos(DeltaLonrad)
        Dim By As Double = Math.Cos(Lat2rad) * Math.Sin(DeltaLonrad)
        Lat3rad = Math.Atan2(Math.Sin(Lat1rad) + Math.Sin(Lat2rad), Math.Sqrt((Math.Cos(Lat1rad) + Bx) * (Math.Cos(Lat1rad) + Bx) + By * By))
        Lon3rad = Lon1rad + Math.Atan2(By, Math.Cos(Lat1rad) + Bx)

        ' (λ + 540) Mod 360 − 180 brings the longitude into [−180, 180): 190 becomes 730 Mod 360 −
        ' 180 = −170.
        Return New CoordonneeLatLon(ConvertirEnDegres(Lat3rad), (ConvertirEnDegres(Lon3rad) + 540) Mod 360 - 180)
    End Function


    ''' <summary>
    ''' Spherical linear interpolation: both points become unit vectors weighted by sin((1−f)δ)/sin
    ''' δ and sin(fδ)/sin δ, and the sum is converted back. Fraction 0 gives the first point, 1 the
    ''' second and 0.5 the midpoint. The angular distance δ is DistanceHaversine divided by the
    ''' radius; identical points make sin δ zero and the factors NaN.
    ''' </summary>
    Public Shared Function PointIntermediaire(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon, Fraction As Double) As CoordonneeLatLon
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lon1rad As Double = ConvertirEnRadian(Coordonnee1.Longitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim Lon2rad As Double = ConvertirEnRadian(Coordonnee2.Longitude)
        Dim Lat3rad As Double
        Dim Lon3rad As Double
        Dim DeltaRad As Double

        Dim SinLat1rad As Double = Math.Sin(Lat1rad)
        Dim CosLat1rad As Double = Math.Cos(Lat1rad)
        Dim SinLon1rad As Double = Math.Sin(Lon1rad)
        Dim CosLon1rad As Double = Math.Cos(Lon1rad)
        Dim SinLat2rad As Double = Math.Sin(Lat2rad)
        Dim CosLat2rad As Double = Math.Cos(Lat2rad)
        Dim SinLon2rad As Double = Math.Sin(Lon2rad)
        Dim CosLon2rad As Double = Math.Cos(Lon2rad)
        Dim Facteur1 As Double
        Dim Facteur2 As Double
        Dim I As Double
        Dim J As Double
        Dim K As Double

        DeltaRad = DistanceHaversine(Coordonnee1, Coordonnee2) / RAYON_SEMI_MAJOR
        Facteur1 = Math.Sin((1 - Fraction) * DeltaRad) / Math.Sin(DeltaRad)
        Facteur2 = Math.Sin(Fraction * DeltaRad) / Math.Sin(DeltaRad)
        I = (Facteur1 * CosLat1rad * CosLon1rad) + (Facteur2 * CosLat2rad * CosLon2rad)
        J = (Facteur1 * CosLat1rad * SinLon1rad) + (Facteur2 * CosLat2rad * SinLon2rad)
        K = (Facteur1 * SinLat1rad) + (Facteur2 * SinLat2rad)
        Lat3rad = Math.Atan2(K, Math.Sqrt(I * I + J * J))
        Lon3rad = Math.Atan2(J, I)

        Return New CoordonneeLatLon(ConvertirEnDegres(Lat3rad), (ConvertirEnDegres(Lon3rad) + 540) Mod 360 - 180)
    End Function


    ''' <summary>
    ''' Midpoint on a rhumb line: the latitude is the plain mean, and the longitude is interpolated
    ''' linearly against the Mercator-stretched latitude ψ.
    ''' </summary>
    Public Shared Function PointMilieuLoxodromique(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As CoordonneeLatLon
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lon1rad As Double = ConvertirEnRadian(Coordonnee1.Longitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim Lon2rad As Double = ConvertirEnRadian(Coordonnee2.Longitude)

        Dim DeltaLonrad As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude)

        ' A route across the anti-meridian moves the first longitude by a whole turn toward the
        ' second, and the difference is taken again.
        If DeltaLonrad > Math.PI Then
            Lon1rad += 2 * Math.PI
        ElseIf DeltaLonrad < -Math.PI Then
            Lon1rad -= 2 * Math.PI
        End If
        DeltaLonrad = Lon2rad - Lon1rad

        Dim Lat3rad As Double = (Lat1rad + Lat2rad) / 2
        Dim Lon3rad As Double
        Dim Trig1 As Double = Math.Tan(Math.PI / 4 + (Lat1rad / 2))
        Dim Trig2 As Double = Math.Tan(Math.PI / 4 + (Lat2rad / 2))
        Dim Trig3 As Double = Math.Tan(Math.PI / 4 + (Lat3rad / 2))
        ' λ3 = (Δλ·ψ3 + λ1·ψ2 − λ2·ψ1) / (ψ2 − ψ1), which equals λ1 + (ψ3 − ψ1)/(ψ2 − ψ1)·Δλ, with
        ' Log(Trig2 / Trig1) standing for ψ2 − ψ1; equal latitudes make that denominator 0.
        Lon3rad = (DeltaLonrad * Math.Log(Trig3) + Lon1rad * Math.Log(Trig2) - Lon2rad * Math.Log(Trig1)) / Math.Log(Trig2 / Trig1)

        Return New CoordonneeLatLon(ConvertirEnDegres(Lat3rad), (ConvertirEnDegres(Lon3rad) + 540) Mod 360 - 180)
    End Function


    ''' <summary>
    ''' Great-circle destination from a start point, a distance in the radius unit and an initial
    ''' bearing in degrees clockwise from north. Example: from (0, 0), 111319.5 at 90° gives SinLat2
    ''' = 0 and longitude atan2(sin δ, cos δ) = 1°. Unlike the midpoint functions, the longitude is
    ''' not wrapped into [−180, 180).
    ''' </summary>
    Public Shared Function PointDestination(Coordonnee1 As CoordonneeLatLon, Distance As Double, Angle As Double) As CoordonneeLatLon
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lon1rad As Double = ConvertirEnRadian(Coordonnee1.Longitude)
        Dim Lat2rad, Lon2rad As Double

        Dim DeltaRad As Double = Distance / RAYON_SEMI_MAJOR
        Dim AngleRad As Double = ConvertirEnRadian(Angle)
        Dim SinLat2 As Double = Math.Sin(Lat1rad) * Math.Cos(DeltaRad) + Math.Cos(Lat1rad) * Math.Sin(DeltaRad) * Math.Cos(AngleRad)

        Lat2rad = Math.Asin(SinLat2)
        Dim X As Double = Math.Sin(AngleRad) * Math.Sin(DeltaRad) * Math.Cos(Lat1rad)
        Dim Y As Double = Math.Cos(DeltaRad) - Math.Sin(Lat1rad) * SinLat2
        Lon2rad = Lon1rad + Math.Atan2(X, Y)

        Return New CoordonneeLatLon(ConvertirEnDegres(Lat2rad), ConvertirEnDegres(Lon2rad))
    End Function


    ''' <summary>
    ''' Rhumb-line destination: the latitude moves by δ·cos θ and the longitude by δ·sin θ / Q, with
    ''' Q chosen as in DistanceLoxodromique; the longitude is not wrapped.
    ''' </summary>
    Public Shared Function PointDestinationLoxodromique(Coordonnee1 As CoordonneeLatLon, Distance As Double, Angle As Double) As CoordonneeLatLon
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lon1rad As Double = ConvertirEnRadian(Coordonnee1.Longitude)
        Dim Lat2rad, Lon2rad As Double

        Dim DeltaRad As Double = Distance / RAYON_SEMI_MAJOR
        Dim AngleRad As Double = ConvertirEnRadian(Angle)
        Dim DeltaLatrad As Double = DeltaRad * Math.Cos(AngleRad)

        Lat2rad = Lat1rad + DeltaLatrad
        ' A latitude past a pole is reflected back: 95° becomes 85° and −95° becomes −85°.
        If Math.Abs(Lat2rad) > Math.PI / 2 Then
            If Lat2rad > 0.0 Then
                Lat2rad = Math.PI - Lat2rad
            Else
                Lat2rad = -Math.PI - Lat2rad
            End If
        End If

        Dim DeltaPhi As Double = Math.Log(Math.Tan(Lat2rad / 2.0 + (Math.PI / 4.0)) / Math.Tan(Lat1rad / 2.0 + (Math.PI / 4.0)))
        Dim Q As Double
        If Math.Abs(DeltaPhi) > 0.00000000001 Then
            Q = DeltaLatrad / DeltaPhi
        Else
            Q = Math.Cos(Lat1rad)
        End If
        Dim DeltaLonrad As Double = DeltaRad * Math.Sin(AngleRad) / Q
        Lon2rad = Lon1rad + DeltaLonrad

        Return New CoordonneeLatLon(ConvertirEnDegres(Lat2rad), ConvertirEnDegres(Lon2rad))
    End Function


    ''' <summary>
    ''' Initial great-circle bearing. Atan2 yields (−180, 180], and adding 360 before Mod 360 maps
    ''' it to [0, 360). Example: (0, 0) to (0, 1) gives X = sin 1° and Y = 0, so 90°.
    ''' </summary>
    Public Shared Function Angle(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As Double
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim DeltaLonrad As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude)
        Dim X As Double = Math.Sin(DeltaLonrad) * Math.Cos(Lat2rad)
        Dim Y As Double = Math.Cos(Lat1rad) * Math.Sin(Lat2rad) - Math.Sin(Lat1rad) * Math.Cos(Lat2rad) * Math.Cos(DeltaLonrad)

        Return (ConvertirEnDegres(Math.Atan2(X, Y)) + 360) Mod 360
    End Function


    ''' <summary>
    ''' Constant rhumb-line bearing as atan2(Δλ, Δψ), with Δλ wrapped the shorter way as in
    ''' DistanceLoxodromique and the same [0, 360) mapping as Angle.
    ''' </summary>
    Public Shared Function AngleLoxodromique(Coordonnee1 As CoordonneeLatLon, Coordonnee2 As CoordonneeLatLon) As Double
        Dim Lat1rad As Double = ConvertirEnRadian(Coordonnee1.Latitude)
        Dim Lat2rad As Double = ConvertirEnRadian(Coordonnee2.Latitude)
        Dim DeltaLat As Double = ConvertirEnRadian(Coordonnee2.Latitude - Coordonnee1.Latitude)
        Dim DeltaLonrad As Double = ConvertirEnRadian(Coordonnee2.Longitude - Coordonnee1.Longitude)
        Dim DeltaPhi As Double

        If Math.Abs(DeltaLonrad) > Math.PI Then
            If DeltaLonrad > 0.0 Then
                DeltaLonrad = -(2.0 * Math.PI - DeltaLonrad)
            Else
                DeltaLonrad = (2.0 * Math.PI + DeltaLonrad)
            End If
        End If

        DeltaPhi = Math.Log(Math.Tan(Lat2rad / 2 + Math.PI / 4) / Math.Tan(Lat1rad / 2 + Math.PI / 4))
        Return (ConvertirEnDegres(Math.Atan2(DeltaLonrad, DeltaPhi)) + 360) Mod 360
    End Function


    ''' <summary>
    ''' Inverse spherical Mercator: latitude 2·atan(e^(y/R)) − π/2, longitude x/R.
    ''' </summary>
    Public Shared Function CoordonneesSphereMercator(Coordonnee As CoordonneeXY) As CoordonneeLatLon
        Return New CoordonneeLatLon(ConvertirEnDegres(Math.Atan(Math.Exp(Coordonnee.Y / RAYON_SEMI_MAJOR)) * 2 - Math.PI / 2), ConvertirEnDegres(Coordonnee.X / RAYON_SEMI_MAJOR))
    End Function


    ''' <summary>
    ''' Forward spherical Mercator: x = Rλ and y = R·ln tan(π/4 + φ/2); longitude 180 gives x ≈
    ''' 20037508.34, and y grows without bound toward the poles.
    ''' </summary>
    Public Shared Function CoordonneesSphereMercator(Coordonnee As CoordonneeLatLon) As CoordonneeXY
        Return New CoordonneeXY(ConvertirEnRadian(Coordonnee.Longitude) * RAYON_SEMI_MAJOR, Math.Log(Math.Tan(Math.PI / 4 + ConvertirEnRadian(Coordonnee.Latitude) / 2)) * RAYON_SEMI_MAJOR)
    End Function


    ''' <summary>
    ''' Inverse ellipsoidal Mercator: starts from the spherical latitude and iterates φ = π/2 −
    ''' 2·atan(t·((1 − e sin φ)/(1 + e sin φ))^(e/2)) until the change drops below 1e-9 rad or 15
    ''' passes are done.
    ''' </summary>
    Public Shared Function CoordonneesEllipseMercator(Coordonnee As CoordonneeXY) As CoordonneeLatLon
        Dim NbIter As Integer = 0
        Dim Ts As Double = Math.Exp(-Coordonnee.Y / RAYON_SEMI_MAJOR)
        Dim Phi As Double = PI_2 - 2.0 * Math.Atan(Ts)

        Dim Delta As Double = 1.0

        Do While Math.Abs(Delta) > 0.000000001 AndAlso NbIter < 15
            Dim SinPhi As Double = ECCENT * Math.Sin(Phi)
            Delta = (PI_2 - 2.0 * Math.Atan(Ts * Math.Pow((1.0 - SinPhi) / (1.0 + SinPhi), COM))) - Phi
            Phi += Delta
            NbIter += 1
        Loop

        Return New CoordonneeLatLon(ConvertirEnDegres(Phi), ConvertirEnDegres(Coordonnee.X) / RAYON_SEMI_MAJOR)
    End Function


    ''' <summary>
    ''' Forward ellipsoidal Mercator. The latitude is clamped to ±89.5° so Tan and Log stay finite,
    ''' and the equator gives Ts = 1 and y = 0.
    ''' </summary>
    Public Shared Function CoordonneesEllipseMercator(Coordonnee As CoordonneeLatLon) As CoordonneeXY
        Dim X As Double = RAYON_SEMI_MAJOR * ConvertirEnRadian(Coordonnee.Longitude)
        Dim Y As Double

        Dim Lat As Double = ConvertirEnRadian(Math.Min(89.5, Math.Max(Coordonnee.Latitude, -89.5)))
        Dim SinLat As Double = ECCENT * Math.Sin(Lat)
        Dim Ts As Double = Math.Tan(0.5 * (PI_2 - Lat)) / Math.Pow((1.0 - SinLat) / (1.0 + SinLat), COM)

        Y = -RAYON_SEMI_MAJOR * Math.Log(Ts)

        Return New CoordonneeXY(X, Y)
    End Function


    Private Shared Function ConvertirEnRadian(Valeur As Double) As Double
        Return Valeur * Math.PI / 180
    End Function


    Private Shared Function ConvertirEnDegres(Valeur As Double) As Double
        Return Valeur * 180 / Math.PI
    End Function

#End Region
End Class
End Namespace
