' Declares, in one part of the partial FormMain form class, ten public delegate types, each taking
' a sender Object and an event-argument object in the standard .NET event-handler shape.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Delegates with plain System.EventArgs carry no data beyond the sender.
    ''' </summary>
    Public Delegate Sub DelegateBoutonPoussoirConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DelegateBoutonPoussoirEtatBouton(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DelegateCameraConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' From here, some delegates take Camera-specific argument types instead of plain
    ''' System.EventArgs.
    ''' </summary>
    Public Delegate Sub DelegateCameraDetectionMouvement(ByVal Sender As Object, ByVal e As Camera.EventArgsDetectionMouvement)
    Public Delegate Sub DelegateCameraDetectionMouvementConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DelegateCameraDonneesRecues(ByVal Sender As Object, ByVal e As Camera.EventArgsDonneesRecues)
    Public Delegate Sub DelegateCameraImagesRecues(ByVal Sender As Object, ByVal e As Camera.EventArgsCameraImage)
    Public Delegate Sub DelegateChronometreConnexionChange(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DelegateChronometreEtatRecu(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Only this delegate uses a Syvivex.Chronometre argument type.
    ''' </summary>
    Public Delegate Sub DelegateChronometrePassageRecu(ByVal Sender As Object, ByVal e As Syvivex.Chronometre.EventArgsPassage)

End Class
