<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCamera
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
        Me.btAnnuler = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.gbImage = New Syvivex.Controles.GroupBox()
        Me.btResolution = New System.Windows.Forms.Button()
        Me.cbResolution = New Syvivex.Controles.ComboBox()
        Me.lblResolution = New System.Windows.Forms.Label()
        Me.numCompression = New System.Windows.Forms.NumericUpDown()
        Me.numImagesSeconde = New System.Windows.Forms.NumericUpDown()
        Me.lblImagesSeconde = New System.Windows.Forms.Label()
        Me.lblCompression = New System.Windows.Forms.Label()
        Me.gbCamera = New Syvivex.Controles.GroupBox()
        Me.txtMotPasse = New System.Windows.Forms.TextBox()
        Me.txtUtilisateur = New System.Windows.Forms.TextBox()
        Me.ipAdresse = New Syvivex.Controles.IpAddressControl()
        Me.lblAdresseIp = New System.Windows.Forms.Label()
        Me.lblMotPasse = New System.Windows.Forms.Label()
        Me.lblUtilisateur = New System.Windows.Forms.Label()
        Me.gbImage.SuspendLayout()
        CType(Me.numCompression, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numImagesSeconde, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCamera.SuspendLayout()
        Me.SuspendLayout()
        '
        'btAnnuler
        '
        Me.btAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btAnnuler.Location = New System.Drawing.Point(327, 284)
        Me.btAnnuler.Name = "btAnnuler"
        Me.btAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.btAnnuler.TabIndex = 3
        Me.btAnnuler.Text = "btAnnuler"
        Me.btAnnuler.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(246, 284)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "btOK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'gbImage
        '
        Me.gbImage.BackColor = System.Drawing.Color.Transparent
        Me.gbImage.Controls.Add(Me.btResolution)
        Me.gbImage.Controls.Add(Me.cbResolution)
        Me.gbImage.Controls.Add(Me.lblResolution)
        Me.gbImage.Controls.Add(Me.numCompression)
        Me.gbImage.Controls.Add(Me.numImagesSeconde)
        Me.gbImage.Controls.Add(Me.lblImagesSeconde)
        Me.gbImage.Controls.Add(Me.lblCompression)
        Me.gbImage.DoubleBuffered = False
        Me.gbImage.Image = My.Resources.Resources.Image24x24
        Me.gbImage.Location = New System.Drawing.Point(9, 145)
        Me.gbImage.Name = "gbImage"
        Me.gbImage.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbImage.Size = New System.Drawing.Size(391, 121)
        Me.gbImage.TabIndex = 1
        Me.gbImage.Text = "gbImage"
        Me.gbImage.TextColor = System.Drawing.Color.Black
        Me.gbImage.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbImage.UtiliserGDI = True
        '
        'btResolution
        '
        Me.btResolution.Image = My.Resources.Resources.Rafraichir16x16
        Me.btResolution.Location = New System.Drawing.Point(314, 83)
        Me.btResolution.Name = "btResolution"
        Me.btResolution.Size = New System.Drawing.Size(32, 24)
        Me.btResolution.TabIndex = 3
        Me.btResolution.UseVisualStyleBackColor = True
        '
        'cbResolution
        '
        Me.cbResolution.ActiverTexteInformation = False
        Me.cbResolution.CouleurTexte = System.Drawing.SystemColors.WindowText
        Me.cbResolution.CouleurTexteInformation = System.Drawing.Color.Gray
        Me.cbResolution.DoubleBuffered = False
        Me.cbResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbResolution.FormattingEnabled = True
        Me.cbResolution.ImageList = Nothing
        Me.cbResolution.ItemHeight = 13
        Me.cbResolution.Location = New System.Drawing.Point(180, 85)
        Me.cbResolution.Name = "cbResolution"
        Me.cbResolution.Size = New System.Drawing.Size(128, 21)
        Me.cbResolution.TabIndex = 2
        Me.cbResolution.UtiliserGDI = True
        '
        'lblResolution
        '
        Me.lblResolution.Location = New System.Drawing.Point(24, 88)
        Me.lblResolution.Margin = New System.Windows.Forms.Padding(3)
        Me.lblResolution.Name = "lblResolution"
        Me.lblResolution.Size = New System.Drawing.Size(150, 26)
        Me.lblResolution.TabIndex = 20
        Me.lblResolution.Text = "lblResolution"
        '
        'numCompression
        '
        Me.numCompression.Location = New System.Drawing.Point(180, 54)
        Me.numCompression.Name = "numCompression"
        Me.numCompression.Size = New System.Drawing.Size(74, 20)
        Me.numCompression.TabIndex = 1
        Me.numCompression.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'numImagesSeconde
        '
        Me.numImagesSeconde.Location = New System.Drawing.Point(180, 22)
        Me.numImagesSeconde.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.numImagesSeconde.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numImagesSeconde.Name = "numImagesSeconde"
        Me.numImagesSeconde.Size = New System.Drawing.Size(74, 20)
        Me.numImagesSeconde.TabIndex = 0
        Me.numImagesSeconde.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblImagesSeconde
        '
        Me.lblImagesSeconde.Location = New System.Drawing.Point(24, 24)
        Me.lblImagesSeconde.Margin = New System.Windows.Forms.Padding(3)
        Me.lblImagesSeconde.Name = "lblImagesSeconde"
        Me.lblImagesSeconde.Size = New System.Drawing.Size(150, 26)
        Me.lblImagesSeconde.TabIndex = 18
        Me.lblImagesSeconde.Text = "lblImagesSeconde"
        '
        'lblCompression
        '
        Me.lblCompression.Location = New System.Drawing.Point(24, 56)
        Me.lblCompression.Margin = New System.Windows.Forms.Padding(3)
        Me.lblCompression.Name = "lblCompression"
        Me.lblCompression.Size = New System.Drawing.Size(150, 26)
        Me.lblCompression.TabIndex = 18
        Me.lblCompression.Text = "lblCompression"
        '
        'gbCamera
        '
        Me.gbCamera.BackColor = System.Drawing.Color.Transparent
        Me.gbCamera.Controls.Add(Me.txtMotPasse)
        Me.gbCamera.Controls.Add(Me.txtUtilisateur)
        Me.gbCamera.Controls.Add(Me.ipAdresse)
        Me.gbCamera.Controls.Add(Me.lblAdresseIp)
        Me.gbCamera.Controls.Add(Me.lblMotPasse)
        Me.gbCamera.Controls.Add(Me.lblUtilisateur)
        Me.gbCamera.DoubleBuffered = False
        Me.gbCamera.Image = My.Resources.Resources.Camera24x24
        Me.gbCamera.Location = New System.Drawing.Point(9, 12)
        Me.gbCamera.Name = "gbCamera"
        Me.gbCamera.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbCamera.Size = New System.Drawing.Size(391, 127)
        Me.gbCamera.TabIndex = 0
        Me.gbCamera.Text = "gbCamera"
        Me.gbCamera.TextColor = System.Drawing.Color.Black
        Me.gbCamera.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCamera.UtiliserGDI = True
        '
        'txtMotPasse
        '
        Me.txtMotPasse.Location = New System.Drawing.Point(180, 85)
        Me.txtMotPasse.Name = "txtMotPasse"
        Me.txtMotPasse.Size = New System.Drawing.Size(128, 20)
        Me.txtMotPasse.TabIndex = 2
        Me.txtMotPasse.UseSystemPasswordChar = True
        '
        'txtUtilisateur
        '
        Me.txtUtilisateur.Location = New System.Drawing.Point(180, 53)
        Me.txtUtilisateur.Name = "txtUtilisateur"
        Me.txtUtilisateur.Size = New System.Drawing.Size(128, 20)
        Me.txtUtilisateur.TabIndex = 1
        '
        'ipAdresse
        '
        Me.ipAdresse.DoubleBuffered = False
        Me.ipAdresse.InterceptArrowKeys = False
        Me.ipAdresse.Location = New System.Drawing.Point(180, 22)
        Me.ipAdresse.Name = "ipAdresse"
        Me.ipAdresse.Size = New System.Drawing.Size(128, 20)
        Me.ipAdresse.TabIndex = 0
        Me.ipAdresse.Text = "000 . 000 . 000 . 000"
        '
        'lblAdresseIp
        '
        Me.lblAdresseIp.Location = New System.Drawing.Point(24, 24)
        Me.lblAdresseIp.Margin = New System.Windows.Forms.Padding(3)
        Me.lblAdresseIp.Name = "lblAdresseIp"
        Me.lblAdresseIp.Size = New System.Drawing.Size(150, 26)
        Me.lblAdresseIp.TabIndex = 18
        Me.lblAdresseIp.Text = "lblAdresseIp"
        '
        'lblMotPasse
        '
        Me.lblMotPasse.Location = New System.Drawing.Point(24, 88)
        Me.lblMotPasse.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMotPasse.Name = "lblMotPasse"
        Me.lblMotPasse.Size = New System.Drawing.Size(150, 26)
        Me.lblMotPasse.TabIndex = 18
        Me.lblMotPasse.Text = "lblMotPasse"
        '
        'lblUtilisateur
        '
        Me.lblUtilisateur.Location = New System.Drawing.Point(24, 56)
        Me.lblUtilisateur.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUtilisateur.Name = "lblUtilisateur"
        Me.lblUtilisateur.Size = New System.Drawing.Size(150, 26)
        Me.lblUtilisateur.TabIndex = 18
        Me.lblUtilisateur.Text = "lblUtilisateur"
        '
        'FormCamera
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.ClientSize = New System.Drawing.Size(414, 319)
        Me.Controls.Add(Me.gbImage)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.gbCamera)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCamera"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormCamera"
        Me.gbImage.ResumeLayout(False)
        CType(Me.numCompression, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numImagesSeconde, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCamera.ResumeLayout(False)
        Me.gbCamera.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAdresseIp As System.Windows.Forms.Label
    Friend WithEvents lblMotPasse As System.Windows.Forms.Label
    Friend WithEvents lblUtilisateur As System.Windows.Forms.Label
    Friend WithEvents ipAdresse As Syvivex.Controles.IpAddressControl
    Friend WithEvents txtUtilisateur As System.Windows.Forms.TextBox
    Friend WithEvents gbCamera As Syvivex.Controles.GroupBox
    Friend WithEvents txtMotPasse As System.Windows.Forms.TextBox
    Friend WithEvents btAnnuler As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents gbImage As Syvivex.Controles.GroupBox
    Friend WithEvents numCompression As System.Windows.Forms.NumericUpDown
    Friend WithEvents numImagesSeconde As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblImagesSeconde As System.Windows.Forms.Label
    Friend WithEvents lblCompression As System.Windows.Forms.Label
    Friend WithEvents cbResolution As Syvivex.Controles.ComboBox
    Friend WithEvents lblResolution As System.Windows.Forms.Label
    Friend WithEvents btResolution As System.Windows.Forms.Button
End Class
