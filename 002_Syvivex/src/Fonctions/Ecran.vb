Namespace Fonctions

    Public Class Ecran

        ''' <summary>
        ''' Calcule automatiquement la position en fonction de la taille de l'écran pour que le Form soit toujours visible.
        ''' </summary>
        ''' <param name="Ecran">Echran sur lequel sera afficher le Form</param>
        ''' <param name="Centrer">Indique si le Form doit-être centrer</param>
        ''' <param name="frm">Form à afficher.</param>
        Public Shared Sub FormVisible(ByVal Ecran As Screen, ByVal frm As Form, Optional ByVal Centrer As Boolean = False)
            Dim Bounds As Rectangle = frm.Bounds

            ' Left and top edges are moved into the working area. Overflowing right and bottom
            ' edges are then cut by shrinking the size, not by moving the form.
            If Bounds.X < Ecran.WorkingArea.X Then
                Bounds.X = Ecran.WorkingArea.X
            End If
            If Bounds.Y < Ecran.WorkingArea.Y Then
                Bounds.Y = Ecran.WorkingArea.Y
            End If
            If Bounds.Right > Ecran.WorkingArea.Right Then
                Bounds.Width = Ecran.WorkingArea.Right - Bounds.X
            End If
            If Bounds.Bottom > Ecran.WorkingArea.Bottom Then
                Bounds.Height = Ecran.WorkingArea.Bottom - Bounds.Y
            End If

            ' Centering uses the size left after clamping.
            If Centrer = True Then
                Bounds.X = Ecran.WorkingArea.X + (Ecran.WorkingArea.Width - Bounds.Width) \ 2
                Bounds.Y = Ecran.WorkingArea.Y + (Ecran.WorkingArea.Height - Bounds.Height) \ 2
            End If

            frm.Bounds = Bounds
        End Sub

        ''' <summary>
        ''' Calcule automatiquement la position en fonction de la taille de l'écran pour que le Form s'affiche toujours dans is intégralité.
        ''' </summary>
        ''' <param name="Ecran">Echran sur lequel sera afficher le Form</param>
        ''' <param name="frm">Form à afficher.</param>
        Public Shared Sub FormInterieurEcran(ByVal Ecran As Screen, ByVal frm As Form)
            Dim Bounds As Rectangle = frm.Bounds
            Dim Change As Boolean = False

            ' Unlike FormVisible, this moves the form and keeps its size. A form larger than the
            ' working area ends with its right or bottom edge aligned and its left or top edge
            ' outside, because those checks run last.
            If Bounds.X < Ecran.WorkingArea.X Then
                Bounds.X = Ecran.WorkingArea.X
                Change = True
            End If
            If Bounds.Y < Ecran.WorkingArea.Y Then
                Bounds.Y = Ecran.WorkingArea.Y
                Change = True
            End If
            If Bounds.Right > Ecran.WorkingArea.Right Then
                Bounds.X = Bounds.X - (Bounds.Right - Ecran.WorkingArea.Right)
                Change = True
            End If
            If Bounds.Bottom > Ecran.WorkingArea.Bottom Then
                Bounds.Y = Bounds.Y - (Bounds.Bottom - Ecran.WorkingArea.Bottom)
                Change = True
            End If

            ' Bounds is assigned only when something changed, so a fully visible form is left
            ' untouched.
            If Change Then
                frm.Bounds = Bounds
            End If
        End Sub

        ''' <summary>
        ''' Obtenir la taille maximale possible pour ne pas être recouvert par la barre des tâches
        ''' </summary>
        ''' <param name="Ecrans">Liste des écrans</param>
        Public Shared Function ObtenirTailleMaximaleForm(ByVal Ecrans() As Integer) As Rectangle
            Dim Indice As Integer
            Dim Rectangle As Rectangle = Rectangle.Empty
            Dim Taille As Size

            ' Ecrans holds indexes into Screen.AllScreens, and indexes at or above the screen
            ' count are skipped. With no valid index the result is Rectangle.Empty.
            For Indice = 0 To Ecrans.Length - 1
                If Ecrans(Indice) < Screen.AllScreens.Length Then
                    If Rectangle = Rectangle.Empty Then
                        Rectangle = Screen.AllScreens(Ecrans(Indice)).WorkingArea
                    Else
                        Rectangle = Rectangle.Union(Rectangle, Screen.AllScreens(Ecrans(Indice)).WorkingArea)
                    End If
                End If
            Next

            If Rectangle <> Rectangle.Empty Then
                ' Half the extra size of a maximized window over the working area is added on each
                ' side and at the bottom. Example: 1936x1056 against 1920x1040 gives 16x16, so the
                ' rectangle widens by 8 on both sides and grows 8 downward. Both sizes come from
                ' the primary monitor and are applied to the whole union.
                Taille = Size.Subtract(SystemInformation.PrimaryMonitorMaximizedWindowSize, SystemInformation.WorkingArea.Size)

                Rectangle.Inflate(Taille.Width \ 2, 0)
                Rectangle.Height += Taille.Height \ 2
            End If

            Return Rectangle
        End Function

    End Class

End Namespace
