Namespace Chronometre

''' <summary>
''' Configuration du chronomètre. Le bloc reçu (57 octets commençant par "+++") est gardé tel
''' quel : ses 29 premiers octets après "+++" forment la configuration, les 18 suivants la
''' configuration IP. Systeme écrit le checksum des blocs envoyés.
''' </summary>
Public Class Configuration

    Public Octets As Byte() = New Byte(53) {}
    Public ConfigurationIp As ConfigurationIp

    Public Sub New()
        ConfigurationIp = New ConfigurationIp(Me)
    End Sub

    ''' <summary>
    ''' Lit le bloc de 57 octets qui commence à Index.
    ''' </summary>
    Public Sub Decoder(ByVal Octets As Byte(), ByVal Index As Integer)
        Array.Copy(Octets, Index + 3, Me.Octets, 0, Me.Octets.Length)
    End Sub

    ''' <summary>
    ''' Bloc d'écriture : ESC, 29 octets de configuration, 2 octets de checksum.
    ''' </summary>
    Public Function ObtenirCodage() As Byte()
        Dim Codage As Byte() = New Byte(31) {}
        Codage(0) = 27
        Array.Copy(Octets, 0, Codage, 1, 29)
        Return Codage
    End Function

End Class

''' <summary>
''' Partie IP de la configuration du chronomètre.
''' </summary>
Public Class ConfigurationIp

    Private _Configuration As Configuration

    Public Sub New(ByVal Configuration As Configuration)
        _Configuration = Configuration
    End Sub

    ''' <summary>
    ''' Bloc d'écriture : ESC, 18 octets de configuration IP, 2 octets de checksum.
    ''' </summary>
    Public Function ObtenirCodage() As Byte()
        Dim Codage As Byte() = New Byte(20) {}
        Codage(0) = 27
        Array.Copy(_Configuration.Octets, 29, Codage, 1, 18)
        Return Codage
    End Function

End Class

End Namespace
