' Stand-in du bouton poussoir sur port série (le bouton n'est pas ici). Il écrit sur l'autre bout
' d'une paire de pty faite par socat (le programme lit le premier bout, PortSerieBoutonPoussoir) :
' "1" quand le bouton est appuyé, "0" quand il est relâché.
' Commandes sur l'entrée standard, une par ligne :
'   p          appuyer
'   r          relâcher
'   t [ms]     appuyer, attendre ms (500 par défaut), relâcher
'   q          quitter
' Usage : BoutonPoussoirStub.exe <bout du pty, ex. /tmp/bouton-dev>
Imports System.IO
Imports System.Threading

Module Program

    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 1 Then
            Console.Error.WriteLine("Usage : BoutonPoussoirStub.exe <bout du pty>")
            Return 1
        End If

        Using Port As New FileStream(Args(0), FileMode.Open, FileAccess.Write)
            Console.WriteLine("Bouton poussoir sur " & Args(0) & " : p appuyer, r relâcher, t [ms] appui temporisé, q quitter")
            Dim Ligne As String = Console.ReadLine()
            While Ligne IsNot Nothing
                Dim Mots As String() = Ligne.Trim().Split(" "c)
                Select Case Mots(0)
                    Case "p"
                        Envoyer(Port, "1")
                    Case "r"
                        Envoyer(Port, "0")
                    Case "t"
                        Dim Duree As Integer = 500
                        If Mots.Length > 1 Then Integer.TryParse(Mots(1), Duree)
                        Envoyer(Port, "1")
                        Thread.Sleep(Duree)
                        Envoyer(Port, "0")
                    Case "q"
                        Exit While
                End Select
                Ligne = Console.ReadLine()
            End While
        End Using
        Return 0
    End Function

    Private Sub Envoyer(ByVal Port As FileStream, ByVal Etat As String)
        Port.WriteByte(CByte(AscW(Etat)))
        Port.Flush()
        Console.WriteLine(If(Etat = "1", "appuyé", "relâché"))
    End Sub

End Module
