Imports System.IO
Imports System.Threading
Imports Syvivex.Chronometre

''' <summary>
''' Chronomètre sur liaison série (protocoles SyvivexV1 et AmbTranx, qui n'ont qu'elle). Chaque test
''' fait sa paire de pty (socat) : le programme ouvre /tmp/serial-test-tty (ptymodem.so, mis en
''' LD_PRELOAD par run.sh, lui permet d'ouvrir un pty), le test joue l'appareil sur
''' /tmp/serial-test-dev.
''' </summary>
Public Class ChronometreSerieTests
    Implements IDisposable

    Private Const PORT As String = "/tmp/serial-test-tty"
    Private Const APPAREIL As String = "/tmp/serial-test-dev"

    Private ReadOnly _Socat As Process
    Private ReadOnly _Appareil As FileStream
    Private ReadOnly _Recus As New List(Of Byte)

    Public Sub New()
        ' Kill arrête socat sans qu'il ôte ses liens : ceux d'un test précédent sont ôtés ici.
        File.Delete(PORT)
        File.Delete(APPAREIL)
        _Socat = Process.Start("socat", "pty,raw,echo=0,link=" & PORT & " pty,raw,echo=0,link=" & APPAREIL)
        Attendre(Function() File.Exists(PORT) AndAlso File.Exists(APPAREIL), 3000)
        _Appareil = New FileStream(APPAREIL, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        ' Ce que le programme écrit sur la ligne (lecture bloquante, finie par l'arrêt de socat).
        Dim t As New Thread(Sub()
                                Try
                                    Dim Tampon(255) As Byte
                                    Dim n As Integer = _Appareil.Read(Tampon, 0, Tampon.Length)
                                    While n > 0
                                        SyncLock _Recus
                                            _Recus.AddRange(Tampon.Take(n))
                                        End SyncLock
                                        n = _Appareil.Read(Tampon, 0, Tampon.Length)
                                    End While
                                Catch ex As Exception
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Socat.Kill()
        _Socat.WaitForExit()
        _Appareil.Dispose()
    End Sub

    Private Sub Envoyer(ByVal Texte As String)
        Dim o As Byte() = Text.Encoding.GetEncoding(1252).GetBytes(Texte)
        _Appareil.Write(o, 0, o.Length)
        _Appareil.Flush()
    End Sub

    ''' <summary>
    ''' Trame V1 : canal "1" = BOX, transpondeur sur 2 chiffres, heure ; checksum = somme des octets
    ''' depuis l'index 2 moins 2017, sur 3 chiffres.
    ''' </summary>
    Private Shared Function TrameV1(ByVal Corps As String, ByVal Decalage As Integer) As String
        Dim Somme As Integer = Corps.Skip(2).Sum(Function(c) AscW(c))
        Return Corps & (Somme - 2017 + Decalage).ToString("000") & ">" & vbCrLf
    End Function

    ''' <summary>
    ''' Passage reçu sur la liaison série : V1 (BOX, transpondeur 5) et AmbTranx (transpondeur 0x7B,
    ''' 0x02381778 ms) ; V1 au checksum faux n'est pas levé et le programme redemande le passage
    ''' (1B 12) sur la ligne.
    ''' </summary>
    <Theory>
    <InlineData(0, "<105    10:20:30.456 000000000000000000000000000000", 0, 1, 5)>
    <InlineData(0, "<105    10:20:30.456 000000000000000000000000000000", 1, -1, 0)>
    <InlineData(4, "$010000007B023817784020" & vbCrLf, 0, 0, 123)>
    Public Sub PassageRecuSurPortSerie(ByVal Protocole As Integer, ByVal Trame As String, ByVal Decalage As Integer, ByVal Canal As Integer, ByVal Transpondeur As Integer)
        Dim Passage As EventArgsPassage = Nothing
        Dim Chrono As New Systeme
        AddHandler Chrono.PassageRecu, Sub(s, e) Passage = e
        Chrono.OuvrirConnexion(PORT, CType(Protocole, Systeme.EnumProtocole))
        Try
            Assert.Equal(Systeme.EnumConnexion.Connecte, Chrono.Connexion)
            Envoyer(If(Protocole = 0, TrameV1(Trame, Decalage), Trame))
            If Canal < 0 Then
                Assert.True(Attendre(Function() BitConverter.ToString(_Recus.ToArray) = "1B-12", 3000))
                Assert.Null(Passage)
            Else
                Assert.True(Attendre(Function() Passage IsNot Nothing, 3000))
                Assert.Equal(CByte(Canal), Passage.Canal)
                Assert.Equal(Transpondeur, Passage.Transpondeur)
                Assert.Equal(New TimeSpan(0, 10, 20, 30, 456), Passage.TempsTranspondeur)
            End If
        Finally
            Chrono.FermerConnexion()
        End Try
    End Sub

End Class
