Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Syvivex.Chronometre

Public Class SystemeTests

    ''' <summary>
    ''' Trame Syvivex (9600/19200) : "&lt;" canal transpondeur heure, checksum décimal sur 4
    ''' chiffres (somme des octets depuis l'index 1), puis "&gt;" CR LF.
    ''' </summary>
    Friend Shared Function TrameSyvivex(ByVal Corps As String, Optional ByVal Decalage As Integer = 0) As Byte()
        Dim Somme As Integer = 0
        For Each c As Char In Corps.Substring(1)
            Somme += AscW(c)
        Next
        Return Encoding.GetEncoding(1252).GetBytes(Corps & (Somme + Decalage).ToString("0000") & ">" & vbCr & vbLf)
    End Function

    Private Shared Function RecevoirPassage(ByVal Trame As Byte()) As EventArgsPassage
        Dim Recu As EventArgsPassage = Nothing
        Dim Signal As New ManualResetEvent(False)
        Dim Chronometre As New Systeme
        Dim Appareil As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim PortLocal As Integer = 20000 + (Environment.TickCount And &HFFF)

        AddHandler Chronometre.PassageRecu, Sub(s, e)
                                                Recu = e
                                                Signal.Set()
                                            End Sub
        Try
            Chronometre.OuvrirConnexion("127.0.0.1", DirectCast(Appareil.Client.LocalEndPoint, IPEndPoint).Port, Systeme.EnumProtocole.Syvivex19200, "", PortLocal)
            Appareil.Send(Trame, Trame.Length, New IPEndPoint(IPAddress.Loopback, PortLocal))
            Signal.WaitOne(3000)
        Finally
            Chronometre.FermerConnexion()
            Appareil.Close()
        End Try
        Return Recu
    End Function

    <Fact>
    Public Sub PassageUdpSyvivex19200()
        Dim Passage = RecevoirPassage(TrameSyvivex("<B03 000123 10:20:30.456 "))

        Assert.NotNull(Passage)
        Assert.Equal(CByte(Systeme.EnumCanalSyvivex.B03), Passage.Canal)
        Assert.Equal(123, Passage.Transpondeur)
        Assert.Equal(New TimeSpan(0, 10, 20, 30, 456), Passage.TempsTranspondeur)
    End Sub

    <Fact>
    Public Sub PassageUdpChecksumFauxRefuse()
        Assert.Null(RecevoirPassage(TrameSyvivex("<STA 000123 10:20:30.456 ", 1)))
    End Sub

End Class
