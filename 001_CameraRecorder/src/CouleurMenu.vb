''' <summary>
''' Couleurs des menus de la fenêtre principale (couleurs professionnelles par défaut).
''' </summary>
Public Class CouleurMenu
    Inherits ProfessionalColorTable

End Class
