<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOptions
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
    'Vous pouvez la modifier à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btAnnuler = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.gbMemoireTampon = New Syvivex.Controles.GroupBox()
        Me.lblApresPassageUnite = New System.Windows.Forms.Label()
        Me.lblAvantPassage = New System.Windows.Forms.Label()
        Me.numApresPassage = New System.Windows.Forms.NumericUpDown()
        Me.numAvantPassage = New System.Windows.Forms.NumericUpDown()
        Me.lblApresPassage = New System.Windows.Forms.Label()
        Me.lblAvantPassageUnite = New System.Windows.Forms.Label()
        Me.gbCameraDecodeur = New Syvivex.Controles.GroupBox()
        Me.lblDifferenceUniteBXX = New System.Windows.Forms.Label()
        Me.lblDifferenceUniteBOX = New System.Windows.Forms.Label()
        Me.lblDifferenceUniteSTA = New System.Windows.Forms.Label()
        Me.numDifferenceBXX = New System.Windows.Forms.NumericUpDown()
        Me.numDifferenceBOX = New System.Windows.Forms.NumericUpDown()
        Me.numDifferenceSTA = New System.Windows.Forms.NumericUpDown()
        Me.lblDifferenceBXX = New System.Windows.Forms.Label()
        Me.lblDifferenceBOX = New System.Windows.Forms.Label()
        Me.lblDifferenceSTA = New System.Windows.Forms.Label()
        Me.chkEnregistrementSiTranspondeurManque = New System.Windows.Forms.CheckBox()
        Me.chkEnregistrementSiTranspondeur = New System.Windows.Forms.CheckBox()
        Me.chkEnregistrementSiPhotoCellule = New System.Windows.Forms.CheckBox()
        Me.tcOptions = New System.Windows.Forms.TabControl()
        Me.tpSystemeChronometrage = New System.Windows.Forms.TabPage()
        Me.gbMemoireTampon.SuspendLayout()
        CType(Me.numApresPassage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAvantPassage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCameraDecodeur.SuspendLayout()
        CType(Me.numDifferenceBXX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDifferenceBOX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDifferenceSTA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcOptions.SuspendLayout()
        Me.tpSystemeChronometrage.SuspendLayout()
        Me.SuspendLayout()
        '
        'btAnnuler
        '
        Me.btAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btAnnuler.Location = New System.Drawing.Point(347, 349)
        Me.btAnnuler.Name = "btAnnuler"
        Me.btAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.btAnnuler.TabIndex = 4
        Me.btAnnuler.Text = "btAnnuler"
        Me.btAnnuler.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.BackColor = System.Drawing.SystemColors.Control
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(266, 349)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 3
        Me.btOK.Text = "btOK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'gbMemoireTampon
        '
        Me.gbMemoireTampon.BackColor = System.Drawing.Color.Transparent
        Me.gbMemoireTampon.Controls.Add(Me.lblApresPassageUnite)
        Me.gbMemoireTampon.Controls.Add(Me.lblAvantPassage)
        Me.gbMemoireTampon.Controls.Add(Me.numApresPassage)
        Me.gbMemoireTampon.Controls.Add(Me.numAvantPassage)
        Me.gbMemoireTampon.Controls.Add(Me.lblApresPassage)
        Me.gbMemoireTampon.Controls.Add(Me.lblAvantPassageUnite)
        Me.gbMemoireTampon.DoubleBuffered = False
        Me.gbMemoireTampon.Image = My.Resources.Resources.Memoire24x24
        Me.gbMemoireTampon.Location = New System.Drawing.Point(6, 203)
        Me.gbMemoireTampon.Name = "gbMemoireTampon"
        Me.gbMemoireTampon.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbMemoireTampon.Size = New System.Drawing.Size(392, 88)
        Me.gbMemoireTampon.TabIndex = 1
        Me.gbMemoireTampon.Text = "gbMemoireTampon"
        Me.gbMemoireTampon.TextColor = System.Drawing.Color.Black
        Me.gbMemoireTampon.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbMemoireTampon.UtiliserGDI = True
        '
        'lblApresPassageUnite
        '
        Me.lblApresPassageUnite.AutoSize = True
        Me.lblApresPassageUnite.Location = New System.Drawing.Point(263, 56)
        Me.lblApresPassageUnite.Name = "lblApresPassageUnite"
        Me.lblApresPassageUnite.Size = New System.Drawing.Size(189, 13)
        Me.lblApresPassageUnite.TabIndex = 33
        Me.lblApresPassageUnite.Text = "lblMemoireTamponApresPassageUnite"
        '
        'lblAvantPassage
        '
        Me.lblAvantPassage.Location = New System.Drawing.Point(24, 24)
        Me.lblAvantPassage.Margin = New System.Windows.Forms.Padding(3)
        Me.lblAvantPassage.Name = "lblAvantPassage"
        Me.lblAvantPassage.Size = New System.Drawing.Size(150, 26)
        Me.lblAvantPassage.TabIndex = 23
        Me.lblAvantPassage.Text = "lblAvantPassage"
        '
        'numApresPassage
        '
        Me.numApresPassage.Increment = New Decimal(New Integer() {500, 0, 0, 0})
        Me.numApresPassage.Location = New System.Drawing.Point(180, 54)
        Me.numApresPassage.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numApresPassage.Name = "numApresPassage"
        Me.numApresPassage.Size = New System.Drawing.Size(77, 20)
        Me.numApresPassage.TabIndex = 1
        Me.numApresPassage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'numAvantPassage
        '
        Me.numAvantPassage.Increment = New Decimal(New Integer() {500, 0, 0, 0})
        Me.numAvantPassage.Location = New System.Drawing.Point(180, 22)
        Me.numAvantPassage.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numAvantPassage.Name = "numAvantPassage"
        Me.numAvantPassage.Size = New System.Drawing.Size(77, 20)
        Me.numAvantPassage.TabIndex = 0
        Me.numAvantPassage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblApresPassage
        '
        Me.lblApresPassage.Location = New System.Drawing.Point(24, 56)
        Me.lblApresPassage.Margin = New System.Windows.Forms.Padding(3)
        Me.lblApresPassage.Name = "lblApresPassage"
        Me.lblApresPassage.Size = New System.Drawing.Size(150, 26)
        Me.lblApresPassage.TabIndex = 31
        Me.lblApresPassage.Text = "lblApresPassage"
        '
        'lblAvantPassageUnite
        '
        Me.lblAvantPassageUnite.AutoSize = True
        Me.lblAvantPassageUnite.Location = New System.Drawing.Point(263, 24)
        Me.lblAvantPassageUnite.Name = "lblAvantPassageUnite"
        Me.lblAvantPassageUnite.Size = New System.Drawing.Size(190, 13)
        Me.lblAvantPassageUnite.TabIndex = 30
        Me.lblAvantPassageUnite.Text = "lblMemoireTamponAvantPassageUnite"
        '
        'gbCameraDecodeur
        '
        Me.gbCameraDecodeur.BackColor = System.Drawing.Color.Transparent
        Me.gbCameraDecodeur.Controls.Add(Me.lblDifferenceUniteBXX)
        Me.gbCameraDecodeur.Controls.Add(Me.lblDifferenceUniteBOX)
        Me.gbCameraDecodeur.Controls.Add(Me.lblDifferenceUniteSTA)
        Me.gbCameraDecodeur.Controls.Add(Me.numDifferenceBXX)
        Me.gbCameraDecodeur.Controls.Add(Me.numDifferenceBOX)
        Me.gbCameraDecodeur.Controls.Add(Me.numDifferenceSTA)
        Me.gbCameraDecodeur.Controls.Add(Me.lblDifferenceBXX)
        Me.gbCameraDecodeur.Controls.Add(Me.lblDifferenceBOX)
        Me.gbCameraDecodeur.Controls.Add(Me.lblDifferenceSTA)
        Me.gbCameraDecodeur.Controls.Add(Me.chkEnregistrementSiTranspondeurManque)
        Me.gbCameraDecodeur.Controls.Add(Me.chkEnregistrementSiTranspondeur)
        Me.gbCameraDecodeur.Controls.Add(Me.chkEnregistrementSiPhotoCellule)
        Me.gbCameraDecodeur.DoubleBuffered = False
        Me.gbCameraDecodeur.Image = My.Resources.Resources.CameraChronometre24x24
        Me.gbCameraDecodeur.Location = New System.Drawing.Point(6, 6)
        Me.gbCameraDecodeur.Name = "gbCameraDecodeur"
        Me.gbCameraDecodeur.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbCameraDecodeur.Size = New System.Drawing.Size(391, 191)
        Me.gbCameraDecodeur.TabIndex = 0
        Me.gbCameraDecodeur.Text = "gbCameraDecodeur"
        Me.gbCameraDecodeur.TextColor = System.Drawing.Color.Black
        Me.gbCameraDecodeur.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCameraDecodeur.UtiliserGDI = True
        '
        'lblDifferenceUniteBXX
        '
        Me.lblDifferenceUniteBXX.AutoSize = True
        Me.lblDifferenceUniteBXX.Location = New System.Drawing.Point(263, 160)
        Me.lblDifferenceUniteBXX.Name = "lblDifferenceUniteBXX"
        Me.lblDifferenceUniteBXX.Size = New System.Drawing.Size(20, 13)
        Me.lblDifferenceUniteBXX.TabIndex = 29
        Me.lblDifferenceUniteBXX.Text = "ms"
        '
        'lblDifferenceUniteBOX
        '
        Me.lblDifferenceUniteBOX.AutoSize = True
        Me.lblDifferenceUniteBOX.Location = New System.Drawing.Point(263, 128)
        Me.lblDifferenceUniteBOX.Name = "lblDifferenceUniteBOX"
        Me.lblDifferenceUniteBOX.Size = New System.Drawing.Size(20, 13)
        Me.lblDifferenceUniteBOX.TabIndex = 29
        Me.lblDifferenceUniteBOX.Text = "ms"
        '
        'lblDifferenceUniteSTA
        '
        Me.lblDifferenceUniteSTA.AutoSize = True
        Me.lblDifferenceUniteSTA.Location = New System.Drawing.Point(263, 96)
        Me.lblDifferenceUniteSTA.Name = "lblDifferenceUniteSTA"
        Me.lblDifferenceUniteSTA.Size = New System.Drawing.Size(20, 13)
        Me.lblDifferenceUniteSTA.TabIndex = 29
        Me.lblDifferenceUniteSTA.Text = "ms"
        '
        'numDifferenceBXX
        '
        Me.numDifferenceBXX.Enabled = False
        Me.numDifferenceBXX.Location = New System.Drawing.Point(180, 158)
        Me.numDifferenceBXX.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numDifferenceBXX.Name = "numDifferenceBXX"
        Me.numDifferenceBXX.Size = New System.Drawing.Size(77, 20)
        Me.numDifferenceBXX.TabIndex = 5
        '
        'numDifferenceBOX
        '
        Me.numDifferenceBOX.Enabled = False
        Me.numDifferenceBOX.Location = New System.Drawing.Point(180, 126)
        Me.numDifferenceBOX.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numDifferenceBOX.Name = "numDifferenceBOX"
        Me.numDifferenceBOX.Size = New System.Drawing.Size(77, 20)
        Me.numDifferenceBOX.TabIndex = 4
        '
        'numDifferenceSTA
        '
        Me.numDifferenceSTA.Enabled = False
        Me.numDifferenceSTA.Location = New System.Drawing.Point(180, 94)
        Me.numDifferenceSTA.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numDifferenceSTA.Name = "numDifferenceSTA"
        Me.numDifferenceSTA.Size = New System.Drawing.Size(77, 20)
        Me.numDifferenceSTA.TabIndex = 3
        '
        'lblDifferenceBXX
        '
        Me.lblDifferenceBXX.Location = New System.Drawing.Point(45, 160)
        Me.lblDifferenceBXX.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDifferenceBXX.Name = "lblDifferenceBXX"
        Me.lblDifferenceBXX.Size = New System.Drawing.Size(129, 26)
        Me.lblDifferenceBXX.TabIndex = 27
        Me.lblDifferenceBXX.Text = "lblDifferenceBXX"
        '
        'lblDifferenceBOX
        '
        Me.lblDifferenceBOX.Location = New System.Drawing.Point(45, 128)
        Me.lblDifferenceBOX.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDifferenceBOX.Name = "lblDifferenceBOX"
        Me.lblDifferenceBOX.Size = New System.Drawing.Size(129, 26)
        Me.lblDifferenceBOX.TabIndex = 27
        Me.lblDifferenceBOX.Text = "lblDifferenceBOX"
        '
        'lblDifferenceSTA
        '
        Me.lblDifferenceSTA.Location = New System.Drawing.Point(45, 96)
        Me.lblDifferenceSTA.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDifferenceSTA.Name = "lblDifferenceSTA"
        Me.lblDifferenceSTA.Size = New System.Drawing.Size(129, 26)
        Me.lblDifferenceSTA.TabIndex = 27
        Me.lblDifferenceSTA.Text = "lblDifferenceSTA"
        '
        'chkEnregistrementSiTranspondeurManque
        '
        Me.chkEnregistrementSiTranspondeurManque.AutoSize = True
        Me.chkEnregistrementSiTranspondeurManque.Checked = True
        Me.chkEnregistrementSiTranspondeurManque.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnregistrementSiTranspondeurManque.Location = New System.Drawing.Point(24, 69)
        Me.chkEnregistrementSiTranspondeurManque.Name = "chkEnregistrementSiTranspondeurManque"
        Me.chkEnregistrementSiTranspondeurManque.Size = New System.Drawing.Size(228, 17)
        Me.chkEnregistrementSiTranspondeurManque.TabIndex = 2
        Me.chkEnregistrementSiTranspondeurManque.Text = "chkEnregistrementSiTranspondeurManque"
        Me.chkEnregistrementSiTranspondeurManque.UseVisualStyleBackColor = True
        '
        'chkEnregistrementSiTranspondeur
        '
        Me.chkEnregistrementSiTranspondeur.AutoSize = True
        Me.chkEnregistrementSiTranspondeur.Checked = True
        Me.chkEnregistrementSiTranspondeur.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnregistrementSiTranspondeur.Location = New System.Drawing.Point(24, 46)
        Me.chkEnregistrementSiTranspondeur.Name = "chkEnregistrementSiTranspondeur"
        Me.chkEnregistrementSiTranspondeur.Size = New System.Drawing.Size(189, 17)
        Me.chkEnregistrementSiTranspondeur.TabIndex = 1
        Me.chkEnregistrementSiTranspondeur.Text = "chkEnregistrementSiTranspondeur"
        Me.chkEnregistrementSiTranspondeur.UseVisualStyleBackColor = True
        '
        'chkEnregistrementSiPhotoCellule
        '
        Me.chkEnregistrementSiPhotoCellule.AutoSize = True
        Me.chkEnregistrementSiPhotoCellule.Checked = True
        Me.chkEnregistrementSiPhotoCellule.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnregistrementSiPhotoCellule.Location = New System.Drawing.Point(24, 23)
        Me.chkEnregistrementSiPhotoCellule.Name = "chkEnregistrementSiPhotoCellule"
        Me.chkEnregistrementSiPhotoCellule.Size = New System.Drawing.Size(182, 17)
        Me.chkEnregistrementSiPhotoCellule.TabIndex = 0
        Me.chkEnregistrementSiPhotoCellule.Text = "chkEnregistrementSiPhotoCellule"
        Me.chkEnregistrementSiPhotoCellule.UseVisualStyleBackColor = True
        '
        'tcOptions
        '
        Me.tcOptions.Controls.Add(Me.tpSystemeChronometrage)
        Me.tcOptions.Location = New System.Drawing.Point(12, 12)
        Me.tcOptions.Name = "tcOptions"
        Me.tcOptions.SelectedIndex = 0
        Me.tcOptions.Size = New System.Drawing.Size(413, 325)
        Me.tcOptions.TabIndex = 5
        '
        'tpSystemeChronometrage
        '
        Me.tpSystemeChronometrage.Controls.Add(Me.gbCameraDecodeur)
        Me.tpSystemeChronometrage.Controls.Add(Me.gbMemoireTampon)
        Me.tpSystemeChronometrage.Location = New System.Drawing.Point(4, 22)
        Me.tpSystemeChronometrage.Name = "tpSystemeChronometrage"
        Me.tpSystemeChronometrage.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSystemeChronometrage.Size = New System.Drawing.Size(405, 299)
        Me.tpSystemeChronometrage.TabIndex = 0
        Me.tpSystemeChronometrage.Text = "tpSystemeChronometrage"
        Me.tpSystemeChronometrage.UseVisualStyleBackColor = True
        '
        'FormOptions
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.ClientSize = New System.Drawing.Size(434, 384)
        Me.Controls.Add(Me.tcOptions)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormOptions"
        Me.gbMemoireTampon.ResumeLayout(False)
        Me.gbMemoireTampon.PerformLayout()
        CType(Me.numApresPassage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAvantPassage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCameraDecodeur.ResumeLayout(False)
        Me.gbCameraDecodeur.PerformLayout()
        CType(Me.numDifferenceBXX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDifferenceBOX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDifferenceSTA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcOptions.ResumeLayout(False)
        Me.tpSystemeChronometrage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btAnnuler As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents gbMemoireTampon As Syvivex.Controles.GroupBox
    Friend WithEvents lblApresPassageUnite As System.Windows.Forms.Label
    Friend WithEvents lblAvantPassage As System.Windows.Forms.Label
    Friend WithEvents numApresPassage As System.Windows.Forms.NumericUpDown
    Friend WithEvents numAvantPassage As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblApresPassage As System.Windows.Forms.Label
    Friend WithEvents lblAvantPassageUnite As System.Windows.Forms.Label
    Friend WithEvents gbCameraDecodeur As Syvivex.Controles.GroupBox
    Friend WithEvents lblDifferenceUniteSTA As System.Windows.Forms.Label
    Friend WithEvents numDifferenceSTA As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDifferenceSTA As System.Windows.Forms.Label
    Friend WithEvents chkEnregistrementSiTranspondeurManque As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnregistrementSiTranspondeur As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnregistrementSiPhotoCellule As System.Windows.Forms.CheckBox
    Friend WithEvents lblDifferenceUniteBXX As System.Windows.Forms.Label
    Friend WithEvents lblDifferenceUniteBOX As System.Windows.Forms.Label
    Friend WithEvents numDifferenceBXX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numDifferenceBOX As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDifferenceBXX As System.Windows.Forms.Label
    Friend WithEvents lblDifferenceBOX As System.Windows.Forms.Label
    Friend WithEvents tcOptions As System.Windows.Forms.TabControl
    Friend WithEvents tpSystemeChronometrage As System.Windows.Forms.TabPage
End Class
