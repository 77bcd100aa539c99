Imports System.Reflection
Imports System.Threading

''' <summary>
''' Outils communs des tests de fenêtres : attendre en laissant tourner la boucle des messages,
''' fermer les boîtes de message (aucun test n'attend sur une fenêtre modale).
''' </summary>
Friend Module Outils

    ''' <summary>Fait tourner la boucle de messages jusqu'à la condition ou au délai.</summary>
    Friend Function Attendre(ByVal Condition As Func(Of Boolean), Optional ByVal DelaiMs As Integer = 10000) As Boolean
        Dim Chrono As Stopwatch = Stopwatch.StartNew()
        While Not Condition() AndAlso Chrono.ElapsedMilliseconds < DelaiMs
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return Condition()
    End Function

    ''' <summary>Fait tourner la boucle de messages pendant Ms millisecondes.</summary>
    Friend Sub Attendre(Optional ByVal Ms As Integer = 300)
        Attendre(Function() False, Ms)
    End Sub

    ''' <summary>
    ''' FormMain par défaut (celle que lisent les dialogues), neuve (celle qu'un test précédent a
    ''' laissée est libérée : son Load ne reviendrait pas), ses paramètres réglés, affichée.
    ''' </summary>
    Friend Function Principale(Optional ByVal Reglages As Action(Of CameraRecorder.Parametres) = Nothing) As CameraRecorder.FormMain
        LibererPrincipale()
        Dim F As CameraRecorder.FormMain = CameraRecorder.My.MyProject.Forms.FormMain
        If Reglages IsNot Nothing Then Reglages(F.Parametres)
        F.Show()
        Application.DoEvents()
        Return F
    End Function

    ''' <summary>
    ''' Libère la FormMain par défaut, son fichier caméra fermé d'abord : Dispose ne le ferme pas, et
    ''' une autre fenêtre ne pourrait pas ouvrir le même fichier (celui par défaut est par minute).
    ''' </summary>
    Friend Sub LibererPrincipale()
        CameraRecorder.My.MyProject.Forms.m_FormMain?.FichierCamera.Fermer()
        CameraRecorder.My.MyProject.Forms.FormMain = Nothing
    End Sub

    ''' <summary>
    ''' Clique Menu et passe une fois à Reponse la première fenêtre modale qu'il ouvre (dialogue) ;
    ''' les boîtes de message sont fermées et gardées dans les Fenetres rendues.
    ''' </summary>
    Friend Function Repondre(ByVal Menu As ToolStripItem, ByVal Reponse As Action(Of Form)) As Fenetres
        Dim Repondu As Boolean = False
        Using Boites As New Fenetres
            Boites.Action = Sub(Fenetre)
                                If Repondu OrElse Not Fenetre.Modal OrElse Not Fenetre.Visible Then Return
                                Repondu = True
                                Reponse(Fenetre)
                            End Sub
            Menu.PerformClick()
            Return Boites
        End Using
    End Function

    ''' <summary>
    ''' Ferme chaque boîte de message dès qu'elle paraît (ou lui répond Reponse, si donnée) et garde
    ''' son titre (Titres) et son titre suivi de son texte (Textes) ; Action, si donnée, agit sur
    ''' les autres fenêtres ouvertes.
    ''' </summary>
    Friend Class Fenetres
        Implements IDisposable
        Public ReadOnly Titres As New List(Of String)
        Public ReadOnly Textes As New List(Of String)
        Public Action As Action(Of Form)
        Public Reponse As DialogResult = DialogResult.None
        Private WithEvents _Timer As New System.Windows.Forms.Timer With {.Interval = 100}

        Public Sub New()
            _Timer.Start()
        End Sub

        Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
            For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If F.GetType().Name.Contains("MessageBox") Then
                    Titres.Add(F.Text)
                    Textes.Add(F.Text & " : " & String.Join(" ", F.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(c) c.FieldType Is GetType(String)).Select(Function(c) CStr(c.GetValue(F)))))
                    If Reponse = DialogResult.None Then F.Close() Else F.DialogResult = Reponse
                ElseIf Action IsNot Nothing Then
                    Action(F)
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Stop()
            _Timer.Dispose()
        End Sub
    End Class

End Module
