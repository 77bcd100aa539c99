' Collects the parameters of an HTTP Digest exchange and renders them as an Authorization header
' line. Callers fill the credentials and the server's challenge values, then
' Cryptographie.CalculerAuthentificationHttp hashes them into response. ToString must come after
' that call, otherwise response is still empty. In Basic mode ToString returns an empty string.
Namespace Fonctions

    Public Class Authentification

        Public Enum EnumModeAuthentification
            Basic
            Digest
        End Enum

        Public username As String = ""
        Public password As String = ""
        Public method As String = ""
        Public uri As String = ""
        Public realm As String = ""
        Public nonce As String = ""
        Public algorithm As String = ""
        Public qop As String = ""
        Public response As String = ""
        Public cnonce As String = Guid.NewGuid.ToString.Replace("-", "")
        Public nonceCount As String = "00000001"
        Public ModeAuthentification As EnumModeAuthentification = EnumModeAuthentification.Digest

        Public Overrides Function ToString() As String
            If ModeAuthentification = EnumModeAuthentification.Digest Then
                ToString = "Authorization: Digest username=""" & username & """,realm=""" & realm & """,nonce=""" & nonce & """,uri=""" & uri & """"
                If algorithm <> "" Then
                    ToString &= ",algorithm=""" & algorithm & """"
                End If
                ' cnonce and nc appear only when a qop is set, which is the same case in which
                ' CalculerAuthentificationHttp mixes them into response.
                If qop <> "" Then
                    ToString &= ",cnonce=""" & cnonce & """,nc=" & nonceCount
                    ToString &= ",qop=""" & qop & """"
                End If
                ToString &= ",response=""" & response & """"
            Else
                ToString = ""
            End If
        End Function

    End Class

End Namespace
