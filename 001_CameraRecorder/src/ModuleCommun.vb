''' <summary>
''' Shared form helpers that set the common background image and pick the displayed NomDongle or a
''' demonstration label.
''' </summary>
Module ModuleCommun

    Friend Sub AppliquerModele(ByVal frm As System.Windows.Forms.Form)
        frm.BackgroundImage = My.Resources.TorneTiaFond
    End Sub


    Friend Function LireNomDongle() As String
        ' VB treats Nothing as equal to "" here, so an unset NomDongle also gets the demonstration
        ' label.
        If NomDongle <> "" Then
            Return NomDongle
        Else
            Return My.Resources.lang.VersionDemonstration
        End If
    End Function

End Module
