' Stand-in de l'utilitaire du dongle (DinkeyChange.exe), lancé par le bouton "Informations dongle"
' de la boîte A propos. Le dongle n'est pas ici : il dit seulement qu'aucun dongle n'est présent.
Imports System.Windows.Forms

Module Program

    Sub Main()
        MessageBox.Show("Aucun dongle n'est présent.", "DinkeyChange", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Module
