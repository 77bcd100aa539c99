Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Fonctions

    Public Class Cryptographie

        ''' <summary>
        ''' Crypter des octets avec l'algorithme Rijndael (ou Aes)
        ''' </summary>
        ''' <param name="Octets">Octets à crypter</param>
        ''' <param name="Cle">Clé de cryptage</param>
        ''' <param name="IV">Initialisation</param>
        ''' <returns>Tableau d'octets cryptés</returns>
        ''' <remarks>http://msdn.microsoft.com/fr-fr/library/system.security.cryptography.rijndaelmanaged.aspx</remarks>
        Public Shared Function CryptageRijndael(ByVal Octets As Byte(), ByVal Cle As Byte(), ByVal IV As Byte()) As Byte()
            Dim MemoryStream As MemoryStream = Nothing
            Dim CryptoStream As CryptoStream = Nothing
            Dim Rijndael As RijndaelManaged = Nothing

            Try
                ' Créer le RijndaelManaged object
                ' contenant le Key and IV from the
                ' à partir de la clé publique et IV du
                Rijndael = New RijndaelManaged()
                ' RijndaelManaged defaults to a 128-bit block, CBC mode and PKCS7 padding. Cle
                ' must be 16, 24 or 32 bytes and IV 16 bytes, otherwise these setters throw a
                ' CryptographicException.
                Rijndael.Key = Cle
                Rijndael.IV = IV

                ' Créer un MemoryStream pour stoker les données cryptées
                MemoryStream = New MemoryStream()
                CryptoStream = New CryptoStream(MemoryStream, Rijndael.CreateEncryptor(), CryptoStreamMode.Write)

                'Envoyer les données cryptes
                CryptoStream.Write(Octets, 0, Octets.Length)
                ' FlushFinalBlock writes the padded last block, and without it the output would
                ' lack that block. Output length rounds up to the next multiple of 16: 20 bytes
                ' give 32, and 16 bytes also give 32.
                CryptoStream.FlushFinalBlock()

                ' Renvoyer les octets cryptés
                Return MemoryStream.ToArray
            Finally
                ' Toujours fermer les pointeurs
                If Not CryptoStream Is Nothing Then
                    CryptoStream.Close()
                End If
                If Not MemoryStream Is Nothing Then
                    MemoryStream.Close()
                End If
                If Not Rijndael Is Nothing Then
                    ' Clear releases the key material held by the algorithm object.
                    Rijndael.Clear()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Décrypter des octets avec l'algorithme Rijndael (ou Aes)
        ''' </summary>
        ''' <param name="OctetsCrypt">Octets à décrypter</param>
        ''' <param name="Cle">Clé de cryptage</param>
        ''' <param name="IV">Initialisation</param>
        ''' <returns>Tableau d'octets décryptés</returns>
        ''' <remarks>http://msdn.microsoft.com/fr-fr/library/system.security.cryptography.rijndaelmanaged.aspx</remarks>
        Public Shared Function DecryptageRijndael(ByVal OctetsCrypt As Byte(), ByVal Cle As Byte(), ByVal IV As Byte()) As Byte()
            Dim MemoryStream As MemoryStream = Nothing
            Dim CryptoStream As CryptoStream = Nothing
            Dim Rijndael As RijndaelManaged = Nothing
            Dim Octets As Byte()
            Dim Count As Integer

            Try
                ' Créer le RijndaelManaged object
                ' contenant le Key and IV from the
                ' à partir de la clé publique et IV du
                Rijndael = New RijndaelManaged()
                Rijndael.Key = Cle
                Rijndael.IV = IV

                ' Créer un buffer avec un MemoryStream
                ' contenant les données cryptées

                MemoryStream = New MemoryStream(OctetsCrypt)
                ' Decryption needs the same Cle and IV as encryption. A wrong key or damaged data
                ' normally surfaces as a CryptographicException on the padding.
                CryptoStream = New CryptoStream(MemoryStream, Rijndael.CreateDecryptor(), CryptoStreamMode.Read)

                ' Retrouver la requête
                ' à décryter.
                ReDim Octets(OctetsCrypt.Length - 1)
                ' Plaintext is never longer than its ciphertext, so the ciphertext length bounds
                ' the buffer. The buffer is then cut to the bytes actually read.
                Count = CryptoStream.Read(Octets, 0, Octets.Length)

                If Count <> Octets.Length Then
                    ' When Count is 0 this yields an empty array.
                    ReDim Preserve Octets(Count - 1)
                End If

                ' Envoyer les résultats décryptés
                Return Octets
            Finally
                ' Toujours fermer les pointeurs
                If Not CryptoStream Is Nothing Then
                    CryptoStream.Close()
                End If
                If Not MemoryStream Is Nothing Then
                    MemoryStream.Close()
                End If
                If Not Rijndael Is Nothing Then
                    Rijndael.Clear()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Returns the hash of the UTF-8 bytes as 64 uppercase hex characters with no separators.
        ''' Texte must not be Nothing.
        ''' </summary>
        Public Shared Function CalculerHachageSHA256(ByVal Texte As String) As String
            Dim Provider As SHA256Managed
            Dim Result As Byte()

            Provider = New SHA256Managed()
            Result = Provider.ComputeHash(Encoding.UTF8.GetBytes(Texte))
            Provider.Clear()

            Return BitConverter.ToString(Result).Replace("-", "")
        End Function

        ''' <summary>
        ''' Same output format as the SHA-256 helper, but 32 uppercase hex characters.
        ''' </summary>
        Public Shared Function CalculerHachageMD5(ByVal Texte As String) As String
            Dim Provider As MD5
            Dim Result As Byte()

            Provider = MD5.Create()
            Result = Provider.ComputeHash(Encoding.UTF8.GetBytes(Texte))
            Provider.Clear()

            Return BitConverter.ToString(Result).Replace("-", "")
        End Function

        ''' <summary>
        ''' Every hash is lower-cased because digest hex values are lowercase, while
        ''' CalculerHachageMD5 returns uppercase. All fields must be filled before the call. The
        ''' result is only stored in Authentification.response.
        ''' </summary>
        Public Shared Sub CalculerAuthentificationHttp(ByVal Authentification As Authentification)
            Dim HA1 As String
            Dim HA1Session As String
            Dim HA2 As String
            Dim Response As String

            HA1 = CalculerHachageMD5(Authentification.username & ":" & Authentification.realm & ":" & Authentification.password).ToLowerInvariant
            ' With "MD5-sess" the key also binds the server nonce and this instance's cnonce.
            If Authentification.algorithm = "MD5-sess" Then
                HA1Session = CalculerHachageMD5(HA1 & ":" & Authentification.nonce & ":" & Authentification.cnonce).ToLowerInvariant
            Else
                HA1Session = HA1
            End If

            If Authentification.qop = "auth-int" Then
                ' RFC 2617: HA2 = MD5(method:uri:MD5(entity-body)); the requests sent here carry
                ' no body, so the body hash is that of the empty text.
                HA2 = Authentification.method & ":" & Authentification.uri & ":" & CalculerHachageMD5("").ToLowerInvariant
            Else
                HA2 = Authentification.method & ":" & Authentification.uri
            End If
            HA2 = CalculerHachageMD5(HA2).ToLowerInvariant

            ' With qop "auth" or "auth-int", the nonce count, cnonce and qop enter the hash, and
            ' they must match what ToString sends.
            If Authentification.qop = "auth" OrElse Authentification.qop = "auth-int" Then
                Response = HA1Session & ":" & Authentification.nonce & ":" & Authentification.nonceCount & ":" & Authentification.cnonce & ":" & Authentification.qop & ":" & HA2
            Else
                Response = HA1Session & ":" & Authentification.nonce & ":" & HA2
            End If
            Authentification.response = CalculerHachageMD5(Response).ToLowerInvariant
        End Sub

    End Class

End Namespace
