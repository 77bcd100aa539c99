''' <summary>
''' Encrypts and decrypts byte arrays with Rijndael using a key and IV supplied by the caller, and
''' turns text into a SHA-256 digest written as dashed hexadecimal. The two cipher methods reverse
''' each other when given the same key and IV. Each call builds its own RijndaelManaged object and
''' releases it and its streams in a Finally block, so no state is shared between calls.
''' </summary>
Public Class Cryptographie

  Public Function CryptageRijndael(ByVal Octets() As Byte, ByVal Cle() As Byte, ByVal IV() As Byte) As Byte()

    Dim OctetsCrypt As Byte()
    Dim CS As Security.Cryptography.CryptoStream = Nothing
    Dim MS As IO.MemoryStream = Nothing
    Dim Rijndael As Security.Cryptography.RijndaelManaged = Nothing

    Try

      'Initialisation
      Rijndael = New Security.Cryptography.RijndaelManaged()

      'Paramétrage
      Rijndael.Key = Cle
      ' The Key and IV setters throw a CryptographicException if a length is invalid; the default
      ' 128-bit block needs a 16-byte IV.
      Rijndael.IV = IV

      'Buffer de sortie en mémoire
      MS = New IO.MemoryStream()

      'Chiffrement
      CS = New Security.Cryptography.CryptoStream(MS, Rijndael.CreateEncryptor(), Security.Cryptography.CryptoStreamMode.Write)
      CS.Write(Octets, 0, Octets.Length)
      ' Writes the padded final block, without which ToArray would miss the last bytes; with the
      ' default PKCS7 padding, 20 bytes of input become 32 and 16 become 32.
      CS.FlushFinalBlock()

      'Récupération du texte chiffré
      OctetsCrypt = MS.ToArray()

    Finally

      If CS IsNot Nothing Then CS.Close()
      If MS IsNot Nothing Then MS.Close()
      If Rijndael IsNot Nothing Then Rijndael.Clear()

    End Try

    'Sortie
    Return OctetsCrypt

  End Function

  Public Function DecryptageRijndael(ByVal OctetsCrypt() As Byte, ByVal Cle() As Byte, ByVal IV() As Byte) As Byte()

    Dim Octets() As Byte
    Dim CS As Security.Cryptography.CryptoStream = Nothing
    Dim MS As IO.MemoryStream = Nothing
    Dim Rijndael As Security.Cryptography.RijndaelManaged = Nothing
    Dim Longueur As Integer

    Try

      'Initialisation
      Rijndael = New Security.Cryptography.RijndaelManaged()

      'Paramétrage
      Rijndael.Key = Cle
      Rijndael.IV = IV

      'Ouverture
      MS = New IO.MemoryStream(OctetsCrypt)

      'Déchiffrement
      CS = New Security.Cryptography.CryptoStream(MS, Rijndael.CreateDecryptor(), Security.Cryptography.CryptoStreamMode.Read)

      'Récupération du texte déchiffré
      ReDim Octets(0 To OctetsCrypt.Length - 1)
      ' Ciphertext is never shorter than its plaintext, so a buffer the size of the ciphertext can
      ' hold the result.
      Longueur = CS.Read(Octets, 0, Octets.Length)

      If Longueur <> Octets.Length Then
        ' Shrinks the buffer to the byte count that Read returned.
        ReDim Preserve Octets(0 To Longueur - 1)
      End If

    Finally

      If CS IsNot Nothing Then CS.Close()
      If MS IsNot Nothing Then MS.Close()
      If Rijndael IsNot Nothing Then Rijndael.Clear()

    End Try

    'Sortie
    Return Octets

  End Function

  Public Function CalculerHachage(ByVal Texte As String) As String

    Dim SB As Text.StringBuilder
    Dim SHA256 As Security.Cryptography.SHA256Managed
    Dim Cpt As Integer
    Dim Octets As Byte()

    'Initialisation
    SB = New Text.StringBuilder(128)
    SHA256 = New Security.Cryptography.SHA256Managed()

    'Calcul du haché
    Octets = SHA256.ComputeHash(Text.Encoding.UTF8.GetBytes(Texte))

    'Conversion en chaine (format hexadécimal avec un tiret tous les 2 octets)
    'Pour chaque octet
    For Cpt = 0 To Octets.Length - 1

      'Convertir en hexa
      SB.Append(Octets(Cpt).ToString("X2"))

      'Insérer un tiret tous les 2 octets
      If ((Cpt + 1) Mod 2 = 0) AndAlso Cpt <> Octets.Length - 1 Then
        ' The 32 SHA-256 bytes give 16 groups of four hex digits joined by 15 dashes, 79
        ' characters in all, because no dash follows the last byte.
        SB.Append("-")
      End If

    Next Cpt

    'Sortie
    Return SB.ToString()

  End Function

End Class
