Namespace Chronometre

''' <summary>
''' Octets reçus du chronomètre, copiés par Systeme avant l'événement DonneesRecues.
''' </summary>
Public Class EventArgsDonneesRecues
    Inherits EventArgs

    Public Octets As Byte()

    Public Sub New(ByVal Taille As Integer)
        Octets = New Byte(Taille - 1) {}
    End Sub

End Class

''' <summary>
''' Progression de la mise à jour du firmware, en pourcentage.
''' </summary>
Public Class EventArgsMiseAJourProgression
    Inherits EventArgs

    Public Progression As Integer

    Public Sub New(ByVal Progression As Integer)
        Me.Progression = Progression
    End Sub

End Class

''' <summary>
''' Fin de la mise à jour du firmware.
''' </summary>
Public Class EventArgsMiseAJourTerminee
    Inherits EventArgs

    Public Succes As Boolean

    Public Sub New(ByVal Succes As Boolean)
        Me.Succes = Succes
    End Sub

End Class

''' <summary>
''' Fin de la lecture ou de l'écriture de la configuration du module Ethernet.
''' </summary>
Public Class EventArgsConfigurationModuleEthernet
    Inherits EventArgs

    Public Configuration As ConfigurationModuleEthernet
    Public Succes As Boolean

    Public Sub New(ByVal Configuration As ConfigurationModuleEthernet, ByVal Succes As Boolean)
        Me.Configuration = Configuration
        Me.Succes = Succes
    End Sub

End Class

End Namespace
