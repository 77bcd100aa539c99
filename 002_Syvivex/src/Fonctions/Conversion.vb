' Static helpers that convert between representations. They map WinForms ContentAlignment to and
' from the horizontal and vertical StringAlignment pair used when drawing text, and format a
' TimeSpan from a fixed set of pattern strings. They also read the first integer found in text,
' truncate a Double to a number of decimals, and convert a byte to and from packed BCD. The
' methods share no state and can be called in any order.
Namespace Fonctions

    Public Class Conversion

        ''' <summary>
        ''' Its member names spell the layouts that TimeSpanToString accepts, with underscores for
        ''' separators. TimeSpanToString itself takes the pattern text, not this enum.
        ''' </summary>
        Public Enum EnumTimeSpanFormat
            d_hh_mm_ss_fff
            d_hh_mm_ss
            d_hh_mm
            d_hh
            hh_mm_ss_fff
            hh_mm_ss
            hh_mm
            hh
            mm_ss_fff
            mm_ss
            mm
            ss_fff
            ss
        End Enum

#Region "Enum"

        ''' <summary>
        ''' Convertir l'alignement de texte ContentAlignment en StringAlignment
        ''' </summary>
        ''' <param name="Alignement">Alignement de texte ContentAlignment</param>
        ''' <param name="AlignementHorizontal">Récupère l'alignement horizontale</param>
        ''' <param name="AlignementVertical">Récupère l'alignement vertical</param>
        Public Shared Sub ContentAlignmentToStringAlignment(ByVal Alignement As ContentAlignment, ByRef AlignementHorizontal As StringAlignment, ByRef AlignementVertical As StringAlignment)
            ' There is no Case Else, so a value outside the nine named members leaves both ByRef
            ' outputs untouched and the caller's previous values are kept.
            Select Case Alignement
                Case ContentAlignment.TopLeft
                    AlignementHorizontal = StringAlignment.Near
                    AlignementVertical = StringAlignment.Near
                Case ContentAlignment.TopCenter
                    AlignementHorizontal = StringAlignment.Center
                    AlignementVertical = StringAlignment.Near
                Case ContentAlignment.TopRight
                    AlignementHorizontal = StringAlignment.Far
                    AlignementVertical = StringAlignment.Near
                Case ContentAlignment.MiddleLeft
                    AlignementHorizontal = StringAlignment.Near
                    AlignementVertical = StringAlignment.Center
                Case ContentAlignment.MiddleCenter
                    AlignementHorizontal = StringAlignment.Center
                    AlignementVertical = StringAlignment.Center
                Case ContentAlignment.MiddleRight
                    AlignementHorizontal = StringAlignment.Far
                    AlignementVertical = StringAlignment.Center
                Case ContentAlignment.BottomLeft
                    AlignementHorizontal = StringAlignment.Near
                    AlignementVertical = StringAlignment.Far
                Case ContentAlignment.BottomCenter
                    AlignementHorizontal = StringAlignment.Center
                    AlignementVertical = StringAlignment.Far
                Case ContentAlignment.BottomRight
                    AlignementHorizontal = StringAlignment.Far
                    AlignementVertical = StringAlignment.Far
            End Select
        End Sub

        ''' <summary>
        ''' Convertir l'alignement de texte StringAlignment en ContentAlignment
        ''' </summary>
        ''' <param name="AlignementHorizontal">Alignement horizontal de texte StringAlignment</param>
        ''' <param name="AlignementVertical">Alignement vertical de texte StringAlignment</param>
        ''' <returns>Alignement de texte de type ContentAlignment</returns>
        Public Shared Function StringAlignmentToContentAlignment(ByVal AlignementHorizontal As StringAlignment, ByVal AlignementVertical As StringAlignment) As ContentAlignment
            ' Vertical picks the row and horizontal picks the column. Anything other than Near or
            ' Center falls to the last branch, so Far and any out-of-range value both map to
            ' Bottom or Right; for example, Center horizontal with Far vertical gives
            ' BottomCenter.
            If AlignementVertical = StringAlignment.Near Then
                If AlignementHorizontal = StringAlignment.Near Then
                    Return ContentAlignment.TopLeft
                ElseIf AlignementHorizontal = StringAlignment.Center Then
                    Return ContentAlignment.TopCenter
                Else
                    Return ContentAlignment.TopRight
                End If
            ElseIf AlignementVertical = StringAlignment.Center Then
                If AlignementHorizontal = StringAlignment.Near Then
                    Return ContentAlignment.MiddleLeft
                ElseIf AlignementHorizontal = StringAlignment.Center Then
                    Return ContentAlignment.MiddleCenter
                Else
                    Return ContentAlignment.MiddleRight
                End If
            Else
                If AlignementHorizontal = StringAlignment.Near Then
                    Return ContentAlignment.BottomLeft
                ElseIf AlignementHorizontal = StringAlignment.Center Then
                    Return ContentAlignment.BottomCenter
                Else
                    Return ContentAlignment.BottomRight
                End If
            End If
        End Function

        ''' <summary>
        ''' Convertir un TimeSpan en String
        ''' </summary>
        ''' <param name="Temps">TimeSpan à convertir</param>
        ''' <param name="Format">Format de la chaine de caractère</param>
        Public Shared Function TimeSpanToString(ByVal Temps As TimeSpan, Optional ByVal Format As String = "hh:mm:ss.fff") As String
            ' Format is matched as whole text. Plain patterns always print every field padded to
            ' two digits. The bracketed forms drop the day when it is zero, or drop the leading
            ' zero of the first field. Any other text falls to TimeSpan's default format.
            Select Case Format
                Case "d.hh:mm:ss.fff", "[d].hh:mm:ss.fff"
                    ' Example: 3 h 4 min 5.006 s gives 03:04:05.006 with [d].hh:mm:ss.fff, but
                    ' 0.03:04:05.006 with d.hh:mm:ss.fff.
                    If Temps.Days <> 0 OrElse Format = "d.hh:mm:ss.fff" Then
                        Return Temps.ToString("d\.hh\:mm\:ss\.fff")
                    Else
                        Return Temps.ToString("hh\:mm\:ss\.fff")
                    End If
                Case "d.hh:mm:ss", "[d].hh:mm:ss"
                    If Temps.Days <> 0 OrElse Format = "d.hh:mm:ss" Then
                        Return Temps.ToString("d\.hh\:mm\:ss")
                    Else
                        Return Temps.ToString("hh\:mm\:ss")
                    End If
                Case "d.hh:mm", "[d].hh:mm"
                    If Temps.Days <> 0 OrElse Format = "d.hh:mm" Then
                        Return Temps.ToString("d\.hh\:mm")
                    Else
                        Return Temps.ToString("hh\:mm")
                    End If
                Case "d.hh", "[d].hh"
                    If Temps.Days <> 0 OrElse Format = "d.hh" Then
                        Return Temps.ToString("d\.hh")
                    Else
                        Return Temps.ToString("hh")
                    End If
                Case "hh:mm:ss.fff", "[h]h:mm:ss.fff", "hh\:mm\:ss\.fff"
                    If Temps.Days = 0 Then
                        ' The test uses <> so that both the plain and the pre-escaped spelling
                        ' keep two-digit hours. Only [h]h:mm:ss.fff drops the zero; for example, 7
                        ' h 5 min gives 7:05:00.000.
                        If Temps.Hours > 9 OrElse Format <> "[h]h:mm:ss.fff" Then
                            Return Temps.ToString("hh\:mm\:ss\.fff")
                        Else
                            Return Temps.ToString("h\:mm\:ss\.fff")
                        End If
                    Else
                        ' From one day up, the hours field would wrap at 24, so whole hours come
                        ' from TotalHours instead. For 1 day 2 h 3 min 4.5 s, TotalHours is
                        ' 26.05…, floored to 26, and the output is 26:03:04.500.
                        Return Math.Floor(Temps.TotalHours).ToString("0") & Temps.ToString("\:mm\:ss\.fff")
                    End If
                Case "hh:mm:ss", "[h]h:mm:ss"
                    If Temps.Days = 0 Then
                        If Temps.Hours > 9 OrElse Format = "hh:mm:ss" Then
                            Return Temps.ToString("hh\:mm\:ss")
                        Else
                            Return Temps.ToString("h\:mm\:ss")
                        End If
                    Else
                        Return Math.Floor(Temps.TotalHours).ToString("0") & Temps.ToString("\:mm\:ss")
                    End If
                Case "hh:mm", "[h]h:mm"
                    If Temps.Days = 0 Then
                        If Temps.Hours > 9 OrElse Format = "hh:mm" Then
                            Return Temps.ToString("hh\:mm")
                        Else
                            Return Temps.ToString("h\:mm")
                        End If
                    Else
                        Return Math.Floor(Temps.TotalHours).ToString("0") & Temps.ToString("\:mm")
                    End If
                Case "hh", "[h]h"
                    If Temps.Days = 0 Then
                        If Temps.Hours > 9 OrElse Format = "hh" Then
                            Return Temps.ToString("hh")
                        Else
                            ' The % prefix makes a lone h read as a custom specifier. A
                            ' one-character format string is otherwise taken as a standard format,
                            ' and h is not one, so ToString would throw FormatException.
                            Return Temps.ToString("%h")
                        End If
                    Else
                        Return Math.Floor(Temps.TotalHours).ToString("0")
                    End If
                ' Minute and second patterns widen instead of dropping larger units. With nonzero
                ' hours the output becomes hh:mm:ss.fff, and with nonzero days d.hh:mm:ss.fff; for
                ' example, 1 h 2 min 3.004 s gives 01:02:03.004.
                Case "mm:ss.fff", "[m]m:ss.fff"
                    If Temps.Days = 0 Then
                        If Temps.Hours = 0 Then
                            ' Only the [m] form drops the zero, and only below ten minutes: 5 min
                            ' 7.2 s gives 5:07.200 with [m]m:ss.fff and 05:07.200 with mm:ss.fff.
                            If Temps.Minutes > 9 OrElse Format = "mm:ss.fff" Then
                                Return Temps.ToString("mm\:ss\.fff")
                            Else
                                Return Temps.ToString("m\:ss\.fff")
                            End If
                        Else
                            Return Temps.ToString("hh\:mm\:ss\.fff")
                        End If
                    Else
                        Return Temps.ToString("d\.hh\:mm\:ss\.fff")
                    End If
                Case "mm:ss", "[m]m:ss"
                    If Temps.Days = 0 Then
                        If Temps.Hours = 0 Then
                            If Temps.Minutes > 9 OrElse Format = "mm:ss" Then
                                Return Temps.ToString("mm\:ss")
                            Else
                                Return Temps.ToString("m\:ss")
                            End If
                        Else
                            Return Temps.ToString("hh\:mm\:ss")
                        End If
                    Else
                        Return Temps.ToString("d\.hh\:mm\:ss")
                    End If
                Case "mm", "[m]m"
                    If Temps.Days = 0 Then
                        If Temps.Hours = 0 Then
                            If Temps.Minutes > 9 OrElse Format = "mm" Then
                                Return Temps.ToString("mm")
                            Else
                                ' This needs the same % prefix as the hours case, because the
                                ' custom pattern is a single letter.
                                Return Temps.ToString("%m")
                            End If
                        Else
                            Return Temps.ToString("hh\:mm")
                        End If
                    Else
                        Return Temps.ToString("d\.hh\:mm")
                    End If
                ' Seconds patterns widen in three steps: with minutes the output is mm:ss.fff,
                ' with hours hh:mm:ss.fff, and with days d.hh:mm:ss.fff. For example, 2 min 3.5 s
                ' with ss.fff gives 02:03.500.
                Case "ss.fff", "[s]s.fff"
                    If Temps.Days = 0 Then
                        If Temps.Hours = 0 Then
                            If Temps.Minutes = 0 Then
                                If Temps.Seconds > 9 OrElse Format = "ss.fff" Then
                                    Return Temps.ToString("ss\.fff")
                                Else
                                    Return Temps.ToString("s\.fff")
                                End If
                            Else
                                Return Temps.ToString("mm\:ss\.fff")
                            End If
                        Else
                            Return Temps.ToString("hh\:mm\:ss\.fff")
                        End If
                    Else
                        Return Temps.ToString("d\.hh\:mm\:ss\.fff")
                    End If
                Case "ss", "[s]s"
                    If Temps.Days = 0 Then
                        If Temps.Hours = 0 Then
                            If Temps.Minutes = 0 Then
                                If Temps.Seconds > 9 OrElse Format = "ss" Then
                                    Return Temps.ToString("ss")
                                Else
                                    Return Temps.ToString("%s")
                                End If
                            Else
                                Return Temps.ToString("mm\:ss")
                            End If
                        Else
                            Return Temps.ToString("hh\:mm\:ss")
                        End If
                    Else
                        Return Temps.ToString("d\.hh\:mm\:ss")
                    End If
                ' Any unlisted text, such as hh\:mm\:ss without the milliseconds, uses the
                ' constant format; for example, 1 day 2 h 3 min 4.5 s gives 1.02:03:04.5000000.
                Case Else
                    Return Temps.ToString
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Convertir un String en Integer
        ''' </summary>
        ''' <param name="Texte">Texte à convertir</param>
        ''' <remarks>Le script extrait de la chaine la première valeur numérique trouvée et la convertie en entier</remarks>
        Public Shared Function StringToInteger(Texte As String) As Integer
            Dim Curseur As Integer
            Dim CurseurDebut As Integer
            Dim CurseurFin As Integer
            Dim Valeur As Integer

            ' Whole-string parsing is tried first, so a sign and surrounding spaces are honoured
            ' there. Otherwise only the first run of ASCII digits is read, which drops any sign:
            ' Port 8080 / 2 gives 8080, and ab-12 gives 12.
            If Not Integer.TryParse(Texte, Valeur) Then
                CurseurDebut = -1
                ' A Nothing Texte fails the TryParse above and then raises NullReferenceException
                ' on Texte.Length.
                For Curseur = 0 To Texte.Length - 1
                    If Texte.Chars(Curseur) >= "0"c AndAlso Texte.Chars(Curseur) <= "9"c Then
                        If CurseurDebut = -1 Then
                            CurseurDebut = Curseur
                        End If
                        CurseurFin = Curseur
                    Else
                        If CurseurDebut <> -1 Then
                            ' The scan stops at the first non-digit after the run has begun, so
                            ' v1.25 gives 1, not 125.
                            Exit For
                        End If
                    End If
                Next

                If CurseurDebut <> -1 Then
                    ' Valeur is already 0 from the failed parse. A run too long for Integer, such
                    ' as 9999999999, fails again, and TryParse sets Valeur to 0.
                    Integer.TryParse(Texte.Substring(CurseurDebut, CurseurFin - CurseurDebut + 1), Valeur)
                End If
            End If

            ' The same 0 is returned for the text 0, for text with no digit, and for digits that
            ' overflow Integer.
            Return Valeur
        End Function

        ''' <summary>
        ''' Tronque une valeur décimale
        ''' </summary>
        ''' <param name="Valeur">Valeur décimale à tronquer</param>
        ''' <param name="Decimale">Nombres de décimales après troncature</param>
        ''' <returns>Valeur tronquée</returns>
        Public Shared Function Tronquer(ByVal Valeur As Double, ByVal Decimale As Integer) As Double
            Dim Facteur As Double
            ' Example: 3.14159 with Decimale 2 gives 314.159, truncated to 314, then 3.14.
            ' Truncation goes toward zero, so -2.567 with 1 gives -2.5. The product is taken in
            ' Decimal: in Double, 0.29 * 100 gives 28.999999999999996 and would truncate to 0.28.
            Facteur = Math.Pow(10, Decimale)
            ' A negative Decimale truncates to tens or beyond: -1 gives Facteur 0.1, so 1234.5
            ' becomes 123.45, then 123, then 1230. A Valeur or product outside the Decimal range
            ' raises OverflowException. The Decimal quotient is widened back to Double on return.
            Return Math.Truncate(CDec(Valeur) * CDec(Facteur)) / CDec(Facteur)
        End Function

        ''' <summary>
        ''' Convertir un entier codé en BCD en entier décimal. Par exemple 0x12 sera transformé en 12 décimal
        ''' </summary>
        ''' <remarks>Attention pas de contrôle que l'octet est réellement codé en BCD.</remarks>
        Public Shared Function BCDVersEntier(ByVal Octet As Byte) As Byte
            ' The high nibble gives the tens and the low nibble the units: 0x12 gives 1 × 10 + 2 =
            ' 12. A byte that is not BCD still converts, with 0xFF giving 165. That is the largest
            ' possible result, so the Byte conversion cannot overflow.
            Return CType(((Octet And &HF0) >> 4) * 10 + (Octet And &HF), Byte)
        End Function

        ''' <summary>
        ''' Convertir un entier décimal en BCD. Par exemple 24 sera transformé en 0x24
        ''' </summary>
        Public Shared Function EntierVersBCD(ByVal Octet As Byte) As Byte
            ' Integer division and Mod bind tighter than << and Or, so this reads ((Octet \ 10) <<
            ' 4) Or (Octet Mod 10): 24 gives 2 << 4 = 0x20, then Or 4 = 0x24. From 160 up the
            ' result exceeds 255 (160 gives 256), and the Byte conversion raises OverflowException
            ' when overflow checks are on. Inputs 100 to 159 give bytes whose high nibble is above
            ' 9.
            Return CType(Octet \ 10 << 4 Or Octet Mod 10, Byte)
        End Function

    End Class

End Namespace
