<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCameraControle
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
        Me.btHaut = New System.Windows.Forms.Button
        Me.btBas = New System.Windows.Forms.Button
        Me.btGauche = New System.Windows.Forms.Button
        Me.btDroite = New System.Windows.Forms.Button
        Me.btPlus = New System.Windows.Forms.Button
        Me.btMoins = New System.Windows.Forms.Button
        Me.cbCommande = New Syvivex.Controles.ComboBox
        Me.btAutomatique = New System.Windows.Forms.Button
        Me.tbIncrementation = New System.Windows.Forms.TrackBar
        Me.lblIncrementation = New System.Windows.Forms.Label
        Me.lblMinimum = New System.Windows.Forms.Label
        Me.lblMaximum = New System.Windows.Forms.Label
        CType(Me.tbIncrementation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btHaut
        '
        Me.btHaut.Image = My.Resources.Resources.NavigationHaut24x24
        Me.btHaut.Location = New System.Drawing.Point(62, 12)
        Me.btHaut.Name = "btHaut"
        Me.btHaut.Size = New System.Drawing.Size(44, 34)
        Me.btHaut.TabIndex = 14
        Me.btHaut.UseVisualStyleBackColor = True
        '
        'btBas
        '
        Me.btBas.Image = My.Resources.Resources.NavigationBas24x24
        Me.btBas.Location = New System.Drawing.Point(62, 83)
        Me.btBas.Name = "btBas"
        Me.btBas.Size = New System.Drawing.Size(44, 34)
        Me.btBas.TabIndex = 15
        Me.btBas.UseVisualStyleBackColor = True
        '
        'btGauche
        '
        Me.btGauche.Image = My.Resources.Resources.NavigationGauche24x24
        Me.btGauche.Location = New System.Drawing.Point(12, 46)
        Me.btGauche.Name = "btGauche"
        Me.btGauche.Size = New System.Drawing.Size(44, 34)
        Me.btGauche.TabIndex = 16
        Me.btGauche.UseVisualStyleBackColor = True
        '
        'btDroite
        '
        Me.btDroite.Image = My.Resources.Resources.NavigationDroite24x24
        Me.btDroite.Location = New System.Drawing.Point(112, 46)
        Me.btDroite.Name = "btDroite"
        Me.btDroite.Size = New System.Drawing.Size(44, 34)
        Me.btDroite.TabIndex = 16
        Me.btDroite.UseVisualStyleBackColor = True
        '
        'btPlus
        '
        Me.btPlus.Image = My.Resources.Resources.NavigationPlus24x24
        Me.btPlus.Location = New System.Drawing.Point(112, 170)
        Me.btPlus.Name = "btPlus"
        Me.btPlus.Size = New System.Drawing.Size(44, 34)
        Me.btPlus.TabIndex = 18
        Me.btPlus.UseVisualStyleBackColor = True
        '
        'btMoins
        '
        Me.btMoins.Image = My.Resources.Resources.NavigationMoins24x24
        Me.btMoins.Location = New System.Drawing.Point(12, 170)
        Me.btMoins.Name = "btMoins"
        Me.btMoins.Size = New System.Drawing.Size(44, 34)
        Me.btMoins.TabIndex = 17
        Me.btMoins.UseVisualStyleBackColor = True
        '
        'cbCommande
        '
        Me.cbCommande.ActiverTexteInformation = False
        Me.cbCommande.CouleurTexte = System.Drawing.SystemColors.WindowText
        Me.cbCommande.CouleurTexteInformation = System.Drawing.Color.Gray
        Me.cbCommande.DoubleBuffered = False
        Me.cbCommande.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCommande.FormattingEnabled = True
        Me.cbCommande.ImageList = Nothing
        Me.cbCommande.ItemHeight = 13
        Me.cbCommande.Location = New System.Drawing.Point(12, 143)
        Me.cbCommande.Name = "cbCommande"
        Me.cbCommande.Size = New System.Drawing.Size(144, 21)
        Me.cbCommande.TabIndex = 19
        Me.cbCommande.UtiliserGDI = True
        '
        'btAutomatique
        '
        Me.btAutomatique.Image = My.Resources.Resources.NavigationAutomatique24x24
        Me.btAutomatique.Location = New System.Drawing.Point(62, 170)
        Me.btAutomatique.Name = "btAutomatique"
        Me.btAutomatique.Size = New System.Drawing.Size(44, 34)
        Me.btAutomatique.TabIndex = 20
        Me.btAutomatique.UseVisualStyleBackColor = True
        '
        'tbIncrementation
        '
        Me.tbIncrementation.Location = New System.Drawing.Point(12, 234)
        Me.tbIncrementation.Maximum = 20
        Me.tbIncrementation.Minimum = 1
        Me.tbIncrementation.Name = "tbIncrementation"
        Me.tbIncrementation.Size = New System.Drawing.Size(144, 45)
        Me.tbIncrementation.TabIndex = 21
        Me.tbIncrementation.Value = 10
        '
        'lblIncrementation
        '
        Me.lblIncrementation.BackColor = System.Drawing.Color.Transparent
        Me.lblIncrementation.Location = New System.Drawing.Point(35, 221)
        Me.lblIncrementation.Margin = New System.Windows.Forms.Padding(0)
        Me.lblIncrementation.Name = "lblIncrementation"
        Me.lblIncrementation.Size = New System.Drawing.Size(100, 12)
        Me.lblIncrementation.TabIndex = 22
        Me.lblIncrementation.Text = "lblIncrementation"
        Me.lblIncrementation.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblMinimum
        '
        Me.lblMinimum.BackColor = System.Drawing.Color.Transparent
        Me.lblMinimum.Location = New System.Drawing.Point(0, 221)
        Me.lblMinimum.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMinimum.Name = "lblMinimum"
        Me.lblMinimum.Size = New System.Drawing.Size(35, 12)
        Me.lblMinimum.TabIndex = 23
        Me.lblMinimum.Text = "lblMinimum"
        '
        'lblMaximum
        '
        Me.lblMaximum.BackColor = System.Drawing.Color.Transparent
        Me.lblMaximum.Location = New System.Drawing.Point(135, 221)
        Me.lblMaximum.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMaximum.Name = "lblMaximum"
        Me.lblMaximum.Size = New System.Drawing.Size(37, 12)
        Me.lblMaximum.TabIndex = 24
        Me.lblMaximum.Text = "lblMaximum"
        Me.lblMaximum.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'FormCameraControle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(169, 267)
        Me.Controls.Add(Me.lblMaximum)
        Me.Controls.Add(Me.lblMinimum)
        Me.Controls.Add(Me.lblIncrementation)
        Me.Controls.Add(Me.tbIncrementation)
        Me.Controls.Add(Me.btAutomatique)
        Me.Controls.Add(Me.cbCommande)
        Me.Controls.Add(Me.btPlus)
        Me.Controls.Add(Me.btMoins)
        Me.Controls.Add(Me.btDroite)
        Me.Controls.Add(Me.btGauche)
        Me.Controls.Add(Me.btBas)
        Me.Controls.Add(Me.btHaut)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCameraControle"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "FormPTZ"
        CType(Me.tbIncrementation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btHaut As System.Windows.Forms.Button
    Friend WithEvents btBas As System.Windows.Forms.Button
    Friend WithEvents btGauche As System.Windows.Forms.Button
    Friend WithEvents btDroite As System.Windows.Forms.Button
    Friend WithEvents btPlus As System.Windows.Forms.Button
    Friend WithEvents btMoins As System.Windows.Forms.Button
    Friend WithEvents cbCommande As Syvivex.Controles.ComboBox
    Friend WithEvents btAutomatique As System.Windows.Forms.Button
    Friend WithEvents tbIncrementation As System.Windows.Forms.TrackBar
    Friend WithEvents lblIncrementation As System.Windows.Forms.Label
    Friend WithEvents lblMinimum As System.Windows.Forms.Label
    Friend WithEvents lblMaximum As System.Windows.Forms.Label
End Class
