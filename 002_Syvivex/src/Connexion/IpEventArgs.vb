Namespace Connexion

''' <summary>
''' Event data that carries the remote endpoint concerned by a client, data or disconnection
''' notification.
''' </summary>
Public Class IpEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Public writable field, set only by the constructor here.
    ''' </summary>
    Public IpDistanteEndPoint As System.Net.IPEndPoint

    Public Sub New(ByVal IpDistanteEndPoint As System.Net.IPEndPoint)
        Me.IpDistanteEndPoint = IpDistanteEndPoint
    End Sub
End Class

End Namespace
