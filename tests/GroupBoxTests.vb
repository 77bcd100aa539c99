Imports CameraRecorder

Public Class GroupBoxTests

    ''' <summary>
    ''' Le GroupBox (fond Transparent) laisse voir le fond de la fenêtre Options : l'intérieur
    ''' n'est pas noir, le texte noir y reste lisible.
    ''' </summary>
    <Fact>
    Public Sub GroupBoxTransparentLaisseVoirLeFond()
        Dim f As New FormOptions With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        Try
            f.Show()
            Attendre()
            ' Coin droit du groupe, sans contrôle dessus.
            Assert.True(Ecran(f.gbMemoireTampon).GetPixel(f.gbMemoireTampon.Width - 10, f.gbMemoireTampon.Height - 10).GetBrightness() > 0.5)
        Finally
            f.Dispose()
        End Try
    End Sub

End Class
