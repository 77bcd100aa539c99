<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBoutonPoussoir
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gbBoutonPoussoir = New Syvivex.Controles.GroupBox()
        Me.chkActiver = New System.Windows.Forms.CheckBox()
        Me.pActiver = New System.Windows.Forms.Panel()
        Me.lblPortSerie = New System.Windows.Forms.Label()
        Me.cbPortSerie = New Syvivex.Controles.ComboBox()
        Me.btTester = New System.Windows.Forms.Button()
        Me.btRafraichirPortSerie = New System.Windows.Forms.Button()
        Me.btAnnuler = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.TimerTest = New System.Windows.Forms.Timer(Me.components)
        Me.gbBoutonPoussoir.SuspendLayout()
        Me.pActiver.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbBoutonPoussoir
        '
        Me.gbBoutonPoussoir.BackColor = System.Drawing.Color.Transparent
        Me.gbBoutonPoussoir.Controls.Add(Me.chkActiver)
        Me.gbBoutonPoussoir.Controls.Add(Me.pActiver)
        Me.gbBoutonPoussoir.DoubleBuffered = False
        Me.gbBoutonPoussoir.Image = My.Resources.Resources.Joystick24x24
        Me.gbBoutonPoussoir.Location = New System.Drawing.Point(12, 12)
        Me.gbBoutonPoussoir.Name = "gbBoutonPoussoir"
        Me.gbBoutonPoussoir.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbBoutonPoussoir.Size = New System.Drawing.Size(325, 124)
        Me.gbBoutonPoussoir.TabIndex = 0
        Me.gbBoutonPoussoir.Text = "gbBoutonPoussoir"
        Me.gbBoutonPoussoir.TextColor = System.Drawing.Color.Black
        Me.gbBoutonPoussoir.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbBoutonPoussoir.UtiliserGDI = True
        '
        'chkActiver
        '
        Me.chkActiver.AutoSize = True
        Me.chkActiver.Checked = True
        Me.chkActiver.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkActiver.Location = New System.Drawing.Point(24, 23)
        Me.chkActiver.Name = "chkActiver"
        Me.chkActiver.Size = New System.Drawing.Size(77, 17)
        Me.chkActiver.TabIndex = 0
        Me.chkActiver.Text = "chkActiver"
        Me.chkActiver.UseVisualStyleBackColor = True
        '
        'pActiver
        '
        Me.pActiver.Controls.Add(Me.lblPortSerie)
        Me.pActiver.Controls.Add(Me.cbPortSerie)
        Me.pActiver.Controls.Add(Me.btTester)
        Me.pActiver.Controls.Add(Me.btRafraichirPortSerie)
        Me.pActiver.Location = New System.Drawing.Point(24, 49)
        Me.pActiver.Name = "pActiver"
        Me.pActiver.Size = New System.Drawing.Size(297, 71)
        Me.pActiver.TabIndex = 1
        '
        'lblPortSerie
        '
        Me.lblPortSerie.Location = New System.Drawing.Point(0, 6)
        Me.lblPortSerie.Name = "lblPortSerie"
        Me.lblPortSerie.Size = New System.Drawing.Size(153, 26)
        Me.lblPortSerie.TabIndex = 2
        Me.lblPortSerie.Text = "lblPortSerie"
        '
        'cbPortSerie
        '
        Me.cbPortSerie.ActiverTexteInformation = False
        Me.cbPortSerie.CouleurTexte = System.Drawing.SystemColors.WindowText
        Me.cbPortSerie.CouleurTexteInformation = System.Drawing.Color.Gray
        Me.cbPortSerie.DoubleBuffered = False
        Me.cbPortSerie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPortSerie.FormattingEnabled = True
        Me.cbPortSerie.ImageList = Nothing
        Me.cbPortSerie.ItemHeight = 13
        Me.cbPortSerie.Location = New System.Drawing.Point(159, 2)
        Me.cbPortSerie.Name = "cbPortSerie"
        Me.cbPortSerie.Size = New System.Drawing.Size(77, 21)
        Me.cbPortSerie.TabIndex = 0
        Me.cbPortSerie.UtiliserGDI = True
        '
        'btTester
        '
        Me.btTester.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btTester.AutoSize = True
        Me.btTester.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btTester.Location = New System.Drawing.Point(213, 38)
        Me.btTester.MinimumSize = New System.Drawing.Size(75, 23)
        Me.btTester.Name = "btTester"
        Me.btTester.Size = New System.Drawing.Size(75, 23)
        Me.btTester.TabIndex = 2
        Me.btTester.Text = "btTester"
        Me.btTester.UseVisualStyleBackColor = True
        '
        'btRafraichirPortSerie
        '
        Me.btRafraichirPortSerie.Image = My.Resources.Resources.Rafraichir16x16
        Me.btRafraichirPortSerie.Location = New System.Drawing.Point(256, 0)
        Me.btRafraichirPortSerie.Name = "btRafraichirPortSerie"
        Me.btRafraichirPortSerie.Size = New System.Drawing.Size(32, 24)
        Me.btRafraichirPortSerie.TabIndex = 1
        Me.btRafraichirPortSerie.UseVisualStyleBackColor = True
        '
        'btAnnuler
        '
        Me.btAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btAnnuler.Location = New System.Drawing.Point(263, 151)
        Me.btAnnuler.Name = "btAnnuler"
        Me.btAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.btAnnuler.TabIndex = 2
        Me.btAnnuler.Text = "btAnnuler"
        Me.btAnnuler.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(182, 151)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 1
        Me.btOK.Text = "btOK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'TimerTest
        '
        Me.TimerTest.Interval = 3000
        '
        'FormBoutonPoussoir
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.ClientSize = New System.Drawing.Size(350, 186)
        Me.Controls.Add(Me.gbBoutonPoussoir)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBoutonPoussoir"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormBoutonPoussoir"
        Me.gbBoutonPoussoir.ResumeLayout(False)
        Me.gbBoutonPoussoir.PerformLayout()
        Me.pActiver.ResumeLayout(False)
        Me.pActiver.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbBoutonPoussoir As Syvivex.Controles.GroupBox
    Friend WithEvents chkActiver As System.Windows.Forms.CheckBox
    Friend WithEvents btTester As System.Windows.Forms.Button
    Friend WithEvents btRafraichirPortSerie As System.Windows.Forms.Button
    Friend WithEvents cbPortSerie As Syvivex.Controles.ComboBox
    Friend WithEvents btAnnuler As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents lblPortSerie As System.Windows.Forms.Label
    Friend WithEvents pActiver As System.Windows.Forms.Panel
    Friend WithEvents TimerTest As System.Windows.Forms.Timer
End Class
