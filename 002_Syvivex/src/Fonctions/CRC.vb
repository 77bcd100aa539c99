Namespace Fonctions

    Public Class CRC

#Region "Calculer le CRC"

        ''' <summary>
        ''' Calcules un CRC sur une suite d'octets
        ''' </summary>
        ''' <param name="Chaine">Chaine de caractères à vérifiée</param>
        ''' <param name="Polynome">Valeur du polynôme pour calculer le CRC</param>
        ''' <param name="Initialisation">Valeur d'initialisation pour calculer le CRC</param>
        ''' <param name="IndexDebut">Index du premier octet à calculer</param>
        ''' <param name="IndexFin">Index du dernier octet à calculer</param>
        Public Shared Function CalculerCrc(ByVal Chaine As String, ByVal Polynome As UInt32, ByVal Initialisation As UInt32, Optional ByVal IndexDebut As Integer = -1, Optional ByVal IndexFin As Integer = -1) As UInt32
            ' Code page 1252 maps each character to exactly one byte, so IndexDebut and IndexFin
            ' count characters.
            Return CalculerCrc(System.Text.Encoding.GetEncoding(1252).GetBytes(Chaine), Polynome, Initialisation, IndexDebut, IndexFin)
        End Function

        ''' <summary>
        ''' Calcules un CRC sur une suite d'octets
        ''' </summary>
        ''' <param name="Octets">Tableau d'octets à vérifiées</param>
        ''' <param name="Polynome">Valeur du polynôme pour calculer le CRC</param>
        ''' <param name="Initialisation">Valeur d'initialisation pour calculer le CRC</param>
        ''' <param name="IndexDebut">Index du premier octet à calculer</param>
        ''' <param name="IndexFin">Index du dernier octet à calculer</param>
        Public Shared Function CalculerCrc(ByVal Octets() As Byte, ByVal Polynome As UInt32, ByVal Initialisation As UInt32, Optional ByVal IndexDebut As Integer = -1, Optional ByVal IndexFin As Integer = -1) As UInt32
            Dim Index As Integer
            Dim IndexOctet As Integer

            ' -1 selects the whole array, and IndexFin is inclusive. An empty array with default
            ' bounds runs no loop and returns the masked Initialisation.
            If IndexDebut = -1 Then
                IndexDebut = 0
            End If

            If IndexFin = -1 Then
                IndexFin = Octets.Length - 1
            End If

            Dim Octet As UInt32
            Dim Decalage As Integer
            Dim Crc, DerniereValeur, MasqueOctet As UInt32

            ' The CRC width is inferred from the polynomial's value, given without its top bit:
            ' 0x07 gives 8 bits, 0x1021 gives 16, and anything above 0xFFFFFF gives 32. A
            ' polynomial whose value fits a smaller width is processed at that smaller width.
            If Polynome <= &HFF Then
                DerniereValeur = &H80
                MasqueOctet = &HFF
                Decalage = 0
            ElseIf Polynome <= &HFFFF Then
                DerniereValeur = &H8000
                MasqueOctet = &HFFFF
                Decalage = 8
            ElseIf Polynome <= &HFFFFFF Then
                DerniereValeur = &H800000
                MasqueOctet = &HFFFFFF
                Decalage = 16
            Else
                DerniereValeur = &H80000000UI
                MasqueOctet = &HFFFFFFFFUI
                Decalage = 24
            End If

            ' Initialisation is cut to the inferred width, so 0xFFFFFFFF acts as all ones for any
            ' width.
            Crc = Initialisation And MasqueOctet

            For IndexOctet = IndexDebut To IndexFin
                Octet = Octets(IndexOctet)
                ' Decalage places each byte in the top 8 bits of the register so that the
                ' MSB-first loop shifts it out first. For 16 bits the byte is shifted left by 8.
                Crc = Crc Xor (Octet << Decalage)
                For Index = 0 To 7
                    If (Crc And DerniereValeur) = 0 Then
                        Crc <<= 1
                    Else
                        Crc = (Crc << 1) Xor Polynome
                    End If
                    ' The mask drops the bit pushed past the width, since the register is held in
                    ' 32 bits.
                    Crc = Crc And MasqueOctet
                Next
            Next

            ' No final XOR is applied here. The caller applies any output inversion.
            Return Crc And MasqueOctet
        End Function

#End Region

#Region "Calculer le CRC inversé"

        ''' <summary>
        ''' Calcules un CRC inverser sur une suite d'octets
        ''' </summary>
        ''' <param name="Chaine">Chaine de caractères à vérifiées</param>
        ''' <param name="Polynome">Valeur du polynôme pour calculer le CRC</param>
        ''' <param name="Initialisation">Valeur d'initialisation pour calculer le CRC</param>
        ''' <param name="IndexDebut">Index du premier octet à calculer</param>
        ''' <param name="IndexFin">Index du dernier octet à calculer</param>
        ''' <remarks>Il n'y a pas de calcul permettant d'obtenir le polynôme à partir de son inversion</remarks>
        Public Shared Function CalculerCrcInverser(ByVal Chaine As String, ByVal Polynome As UInt32, ByVal Initialisation As UInt32, Optional ByVal IndexDebut As Integer = -1, Optional ByVal IndexFin As Integer = -1) As UInt32
            Return CalculerCrcInverser(System.Text.Encoding.GetEncoding(1252).GetBytes(Chaine), Polynome, Initialisation, IndexDebut, IndexFin)
        End Function

        ''' <summary>
        ''' Calcules un CRC inverser sur une suite d'octets
        ''' </summary>
        ''' <param name="Octets">Tableau d'octets à vérifiées</param>
        ''' <param name="Polynome">Valeur du polynôme pour calculer le CRC</param>
        ''' <param name="Initialisation">Valeur d'initialisation pour calculer le CRC</param>
        ''' <param name="IndexDebut">Index du premier octet à calculer</param>
        ''' <param name="IndexFin">Index du dernier octet à calculer</param>
        ''' <remarks>Il n'y a pas de calcul permettant d'obtenir le polynôme à partir de son inversion</remarks>
        Public Shared Function CalculerCrcInverser(ByVal Octets() As Byte, ByVal Polynome As UInt32, ByVal Initialisation As UInt32, Optional ByVal IndexDebut As Integer = -1, Optional ByVal IndexFin As Integer = -1) As UInt32
            Dim Index As Integer
            Dim IndexOctet As Integer

            If IndexDebut = -1 Then
                IndexDebut = 0
            End If

            If IndexFin = -1 Then
                IndexFin = Octets.Length - 1
            End If

            Dim Crc, DerniereValeur, MasqueOctet As UInt32

            If Polynome <= &HFF Then
                DerniereValeur = &H80
                MasqueOctet = &HFF
            ElseIf Polynome <= &HFFFF Then
                DerniereValeur = &H8000
                MasqueOctet = &HFFFF
            ElseIf Polynome <= &HFFFFFF Then
                DerniereValeur = &H800000
                MasqueOctet = &HFFFFFF
            Else
                DerniereValeur = &H80000000UI
                MasqueOctet = &HFFFFFFFFUI
            End If

            Crc = Initialisation And MasqueOctet

            For IndexOctet = IndexDebut To IndexFin
                ' In the reflected form each byte enters at the low end and bits leave LSB first,
                ' so Polynome must already be bit-reversed, for example 0xEDB88320 for the 32-bit
                ' polynomial 0x04C11DB7.
                Crc = Crc Xor Octets(IndexOctet)

                For Index = 0 To 7
                    If (Crc And 1) = 0 Then
                        Crc >>= 1
                    Else
                        ' Right shifts never grow the register, so no mask is needed per bit. The
                        ' result is masked once at the end.
                        Crc = (Crc >> 1) Xor Polynome
                    End If
                Next
            Next

            Return Crc And MasqueOctet
        End Function

#End Region

    End Class

End Namespace
