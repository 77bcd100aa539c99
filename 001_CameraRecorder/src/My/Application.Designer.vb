Option Strict On
Option Explicit On

Namespace My

    'Démarrage : FormAPropos (instance par défaut) s'affiche en écran de démarrage puis ouvre
    'FormMain ; l'application se termine à la fermeture de toutes les fenêtres.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CameraRecorder.My.MyProject.Forms.FormAPropos
        End Sub

    End Class

End Namespace
