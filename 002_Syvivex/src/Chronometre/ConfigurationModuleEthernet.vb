Namespace Chronometre

''' <summary>
''' Configuration du module Ethernet du chronomètre, lue et écrite par son menu TCP (port 9999).
''' Une adresse vide ou un port à 0 n'est pas modifié par l'écriture.
''' </summary>
Public Class ConfigurationModuleEthernet

    Public IpLocal As String = ""
    Public IpMasque As String = ""
    Public IpPasserelle As String = ""
    Public IpDistante As String = ""
    Public Vitesse As Integer = 0
    Public PortLocal As Integer = 0
    Public PortDistant As Integer = 0

    Public Sub New()
    End Sub

    Public Sub New(ByVal Vitesse As Integer)
        Me.Vitesse = Vitesse
    End Sub

    Public Sub New(ByVal PortLocal As Integer, ByVal PortDistant As Integer)
        Me.PortLocal = PortLocal
        Me.PortDistant = PortDistant
    End Sub

    Public Sub New(ByVal IpLocal As String, ByVal IpMasque As String, ByVal IpPasserelle As String, ByVal IpDistante As String, ByVal PortLocal As Integer, ByVal PortDistant As Integer)
        Me.New(PortLocal, PortDistant)
        Me.IpLocal = IpLocal
        Me.IpMasque = IpMasque
        Me.IpPasserelle = IpPasserelle
        Me.IpDistante = IpDistante
    End Sub

    Public Sub New(ByVal Vitesse As Integer, ByVal IpLocal As String, ByVal IpMasque As String, ByVal IpPasserelle As String, ByVal IpDistante As String, ByVal PortLocal As Integer, ByVal PortDistant As Integer)
        Me.New(IpLocal, IpMasque, IpPasserelle, IpDistante, PortLocal, PortDistant)
        Me.Vitesse = Vitesse
    End Sub

End Class

End Namespace
