<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormChronometre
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
        Me.btAnnuler = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.TimerTest = New System.Windows.Forms.Timer(Me.components)
        Me.gbSystemeChronometrage = New Syvivex.Controles.GroupBox()
        Me.chkActiver = New System.Windows.Forms.CheckBox()
        Me.pActiver = New System.Windows.Forms.Panel()
        Me.chkTempsCourseHeureJour = New System.Windows.Forms.CheckBox()
        Me.lblProtocole = New System.Windows.Forms.Label()
        Me.btTester = New System.Windows.Forms.Button()
        Me.btRafraichirPortSerie = New System.Windows.Forms.Button()
        Me.numPortDistant = New System.Windows.Forms.NumericUpDown()
        Me.cbPortSerie = New Syvivex.Controles.ComboBox()
        Me.ipAdresseDistante = New Syvivex.Controles.IpAddressControl()
        Me.cbProtocole = New Syvivex.Controles.ComboBox()
        Me.numPortLocal = New System.Windows.Forms.NumericUpDown()
        Me.rbAdresseIp = New System.Windows.Forms.RadioButton()
        Me.lblPortDistant = New System.Windows.Forms.Label()
        Me.lblPortLocal = New System.Windows.Forms.Label()
        Me.rbPortSerie = New System.Windows.Forms.RadioButton()
        Me.gbCanauxActifs = New Syvivex.Controles.GroupBox()
        Me.lblCanauxActifs = New System.Windows.Forms.Label()
        Me.lbCanauxActifs = New System.Windows.Forms.CheckedListBox()
        Me.gbSystemeChronometrage.SuspendLayout()
        Me.pActiver.SuspendLayout()
        CType(Me.numPortDistant, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPortLocal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCanauxActifs.SuspendLayout()
        Me.SuspendLayout()
        '
        'btAnnuler
        '
        Me.btAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btAnnuler.Location = New System.Drawing.Point(329, 414)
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
        Me.btOK.Location = New System.Drawing.Point(248, 414)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 1
        Me.btOK.Text = "btOK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'TimerTest
        '
        Me.TimerTest.Interval = 500
        '
        'gbSystemeChronometrage
        '
        Me.gbSystemeChronometrage.BackColor = System.Drawing.Color.Transparent
        Me.gbSystemeChronometrage.Controls.Add(Me.chkActiver)
        Me.gbSystemeChronometrage.Controls.Add(Me.pActiver)
        Me.gbSystemeChronometrage.DoubleBuffered = False
        Me.gbSystemeChronometrage.Image = My.Resources.Resources.SystemeChronometrage24x24
        Me.gbSystemeChronometrage.Location = New System.Drawing.Point(12, 12)
        Me.gbSystemeChronometrage.Name = "gbSystemeChronometrage"
        Me.gbSystemeChronometrage.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbSystemeChronometrage.Size = New System.Drawing.Size(391, 237)
        Me.gbSystemeChronometrage.TabIndex = 0
        Me.gbSystemeChronometrage.Text = "gbSystemeChronometrage"
        Me.gbSystemeChronometrage.TextColor = System.Drawing.Color.Black
        Me.gbSystemeChronometrage.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSystemeChronometrage.UtiliserGDI = True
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
        Me.pActiver.Controls.Add(Me.chkTempsCourseHeureJour)
        Me.pActiver.Controls.Add(Me.lblProtocole)
        Me.pActiver.Controls.Add(Me.btTester)
        Me.pActiver.Controls.Add(Me.btRafraichirPortSerie)
        Me.pActiver.Controls.Add(Me.numPortDistant)
        Me.pActiver.Controls.Add(Me.cbPortSerie)
        Me.pActiver.Controls.Add(Me.ipAdresseDistante)
        Me.pActiver.Controls.Add(Me.cbProtocole)
        Me.pActiver.Controls.Add(Me.numPortLocal)
        Me.pActiver.Controls.Add(Me.rbAdresseIp)
        Me.pActiver.Controls.Add(Me.lblPortDistant)
        Me.pActiver.Controls.Add(Me.lblPortLocal)
        Me.pActiver.Controls.Add(Me.rbPortSerie)
        Me.pActiver.Location = New System.Drawing.Point(24, 47)
        Me.pActiver.Name = "pActiver"
        Me.pActiver.Size = New System.Drawing.Size(352, 184)
        Me.pActiver.TabIndex = 1
        '
        'chkTempsCourseHeureJour
        '
        Me.chkTempsCourseHeureJour.AutoSize = True
        Me.chkTempsCourseHeureJour.Location = New System.Drawing.Point(3, 162)
        Me.chkTempsCourseHeureJour.Name = "chkTempsCourseHeureJour"
        Me.chkTempsCourseHeureJour.Size = New System.Drawing.Size(158, 17)
        Me.chkTempsCourseHeureJour.TabIndex = 172
        Me.chkTempsCourseHeureJour.Text = "chkTempsCourseHeureJour"
        Me.chkTempsCourseHeureJour.UseVisualStyleBackColor = True
        '
        'lblProtocole
        '
        Me.lblProtocole.Location = New System.Drawing.Point(0, 3)
        Me.lblProtocole.Margin = New System.Windows.Forms.Padding(3)
        Me.lblProtocole.Name = "lblProtocole"
        Me.lblProtocole.Size = New System.Drawing.Size(150, 26)
        Me.lblProtocole.TabIndex = 17
        Me.lblProtocole.Text = "lblProtocole"
        '
        'btTester
        '
        Me.btTester.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btTester.AutoSize = True
        Me.btTester.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btTester.Location = New System.Drawing.Point(277, 158)
        Me.btTester.MinimumSize = New System.Drawing.Size(75, 23)
        Me.btTester.Name = "btTester"
        Me.btTester.Size = New System.Drawing.Size(75, 23)
        Me.btTester.TabIndex = 8
        Me.btTester.Text = "btTester"
        Me.btTester.UseVisualStyleBackColor = True
        '
        'btRafraichirPortSerie
        '
        Me.btRafraichirPortSerie.Image = My.Resources.Resources.Rafraichir16x16
        Me.btRafraichirPortSerie.Location = New System.Drawing.Point(253, 33)
        Me.btRafraichirPortSerie.Name = "btRafraichirPortSerie"
        Me.btRafraichirPortSerie.Size = New System.Drawing.Size(32, 24)
        Me.btRafraichirPortSerie.TabIndex = 3
        Me.btRafraichirPortSerie.UseVisualStyleBackColor = True
        '
        'numPortDistant
        '
        Me.numPortDistant.Enabled = False
        Me.numPortDistant.Location = New System.Drawing.Point(156, 97)
        Me.numPortDistant.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numPortDistant.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPortDistant.Name = "numPortDistant"
        Me.numPortDistant.Size = New System.Drawing.Size(77, 20)
        Me.numPortDistant.TabIndex = 6
        Me.numPortDistant.Value = New Decimal(New Integer() {1, 0, 0, 0})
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
        Me.cbPortSerie.Location = New System.Drawing.Point(156, 34)
        Me.cbPortSerie.Name = "cbPortSerie"
        Me.cbPortSerie.Size = New System.Drawing.Size(77, 21)
        Me.cbPortSerie.TabIndex = 2
        Me.cbPortSerie.UtiliserGDI = True
        '
        'ipAdresseDistante
        '
        Me.ipAdresseDistante.DoubleBuffered = False
        Me.ipAdresseDistante.InterceptArrowKeys = False
        Me.ipAdresseDistante.Location = New System.Drawing.Point(156, 67)
        Me.ipAdresseDistante.Name = "ipAdresseDistante"
        Me.ipAdresseDistante.Size = New System.Drawing.Size(129, 20)
        Me.ipAdresseDistante.TabIndex = 5
        Me.ipAdresseDistante.Text = "000 . 000 . 000 . 000"
        '
        'cbProtocole
        '
        Me.cbProtocole.ActiverTexteInformation = False
        Me.cbProtocole.CouleurTexte = System.Drawing.SystemColors.WindowText
        Me.cbProtocole.CouleurTexteInformation = System.Drawing.Color.Gray
        Me.cbProtocole.DoubleBuffered = False
        Me.cbProtocole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProtocole.FormattingEnabled = True
        Me.cbProtocole.ImageList = Nothing
        Me.cbProtocole.ItemHeight = 13
        Me.cbProtocole.Location = New System.Drawing.Point(156, 0)
        Me.cbProtocole.Name = "cbProtocole"
        Me.cbProtocole.Size = New System.Drawing.Size(195, 21)
        Me.cbProtocole.TabIndex = 0
        Me.cbProtocole.UtiliserGDI = True
        '
        'numPortLocal
        '
        Me.numPortLocal.Enabled = False
        Me.numPortLocal.Location = New System.Drawing.Point(156, 129)
        Me.numPortLocal.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numPortLocal.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPortLocal.Name = "numPortLocal"
        Me.numPortLocal.Size = New System.Drawing.Size(77, 20)
        Me.numPortLocal.TabIndex = 7
        Me.numPortLocal.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'rbAdresseIp
        '
        Me.rbAdresseIp.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbAdresseIp.Location = New System.Drawing.Point(3, 67)
        Me.rbAdresseIp.Name = "rbAdresseIp"
        Me.rbAdresseIp.Size = New System.Drawing.Size(147, 26)
        Me.rbAdresseIp.TabIndex = 4
        Me.rbAdresseIp.Text = "rbAdresseIp"
        Me.rbAdresseIp.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbAdresseIp.UseVisualStyleBackColor = True
        '
        'lblPortDistant
        '
        Me.lblPortDistant.Location = New System.Drawing.Point(21, 99)
        Me.lblPortDistant.Margin = New System.Windows.Forms.Padding(3)
        Me.lblPortDistant.Name = "lblPortDistant"
        Me.lblPortDistant.Size = New System.Drawing.Size(129, 26)
        Me.lblPortDistant.TabIndex = 171
        Me.lblPortDistant.Text = "lblPortDistant"
        '
        'lblPortLocal
        '
        Me.lblPortLocal.Location = New System.Drawing.Point(21, 131)
        Me.lblPortLocal.Margin = New System.Windows.Forms.Padding(3)
        Me.lblPortLocal.Name = "lblPortLocal"
        Me.lblPortLocal.Size = New System.Drawing.Size(129, 26)
        Me.lblPortLocal.TabIndex = 169
        Me.lblPortLocal.Text = "lblPortLocal"
        '
        'rbPortSerie
        '
        Me.rbPortSerie.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbPortSerie.Checked = True
        Me.rbPortSerie.Location = New System.Drawing.Point(3, 35)
        Me.rbPortSerie.Name = "rbPortSerie"
        Me.rbPortSerie.Size = New System.Drawing.Size(147, 26)
        Me.rbPortSerie.TabIndex = 1
        Me.rbPortSerie.TabStop = True
        Me.rbPortSerie.Text = "rbPortSerie"
        Me.rbPortSerie.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbPortSerie.UseVisualStyleBackColor = True
        '
        'gbCanauxActifs
        '
        Me.gbCanauxActifs.BackColor = System.Drawing.Color.Transparent
        Me.gbCanauxActifs.Controls.Add(Me.lblCanauxActifs)
        Me.gbCanauxActifs.Controls.Add(Me.lbCanauxActifs)
        Me.gbCanauxActifs.DoubleBuffered = False
        Me.gbCanauxActifs.Image = My.Resources.Resources.Options24x24
        Me.gbCanauxActifs.Location = New System.Drawing.Point(12, 255)
        Me.gbCanauxActifs.Name = "gbCanauxActifs"
        Me.gbCanauxActifs.Padding = New System.Windows.Forms.Padding(21, 20, 13, 0)
        Me.gbCanauxActifs.Size = New System.Drawing.Size(391, 142)
        Me.gbCanauxActifs.TabIndex = 3
        Me.gbCanauxActifs.Text = "gbCanauxActifs"
        Me.gbCanauxActifs.TextColor = System.Drawing.Color.Black
        Me.gbCanauxActifs.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCanauxActifs.UtiliserGDI = True
        '
        'lblCanauxActifs
        '
        Me.lblCanauxActifs.Location = New System.Drawing.Point(24, 23)
        Me.lblCanauxActifs.Margin = New System.Windows.Forms.Padding(3)
        Me.lblCanauxActifs.Name = "lblCanauxActifs"
        Me.lblCanauxActifs.Size = New System.Drawing.Size(150, 26)
        Me.lblCanauxActifs.TabIndex = 172
        Me.lblCanauxActifs.Text = "lblCanauxActifs"
        '
        'lbCanauxActifs
        '
        Me.lbCanauxActifs.CheckOnClick = True
        Me.lbCanauxActifs.FormattingEnabled = True
        Me.lbCanauxActifs.Location = New System.Drawing.Point(180, 23)
        Me.lbCanauxActifs.Name = "lbCanauxActifs"
        Me.lbCanauxActifs.Size = New System.Drawing.Size(196, 109)
        Me.lbCanauxActifs.TabIndex = 0
        '
        'FormChronometre
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.ClientSize = New System.Drawing.Size(416, 449)
        Me.Controls.Add(Me.gbCanauxActifs)
        Me.Controls.Add(Me.gbSystemeChronometrage)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormChronometre"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormChronometres"
        Me.gbSystemeChronometrage.ResumeLayout(False)
        Me.gbSystemeChronometrage.PerformLayout()
        Me.pActiver.ResumeLayout(False)
        Me.pActiver.PerformLayout()
        CType(Me.numPortDistant, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPortLocal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCanauxActifs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btAnnuler As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents cbProtocole As Syvivex.Controles.ComboBox
    Friend WithEvents lblProtocole As System.Windows.Forms.Label
    Friend WithEvents numPortDistant As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPortDistant As System.Windows.Forms.Label
    Friend WithEvents numPortLocal As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPortLocal As System.Windows.Forms.Label
    Friend WithEvents rbAdresseIp As System.Windows.Forms.RadioButton
    Friend WithEvents rbPortSerie As System.Windows.Forms.RadioButton
    Friend WithEvents cbPortSerie As Syvivex.Controles.ComboBox
    Friend WithEvents ipAdresseDistante As Syvivex.Controles.IpAddressControl
    Friend WithEvents btTester As System.Windows.Forms.Button
    Friend WithEvents btRafraichirPortSerie As System.Windows.Forms.Button
    Friend WithEvents TimerTest As System.Windows.Forms.Timer
    Friend WithEvents gbSystemeChronometrage As Syvivex.Controles.GroupBox
    Friend WithEvents pActiver As System.Windows.Forms.Panel
    Friend WithEvents chkActiver As System.Windows.Forms.CheckBox
    Friend WithEvents chkTempsCourseHeureJour As System.Windows.Forms.CheckBox
    Friend WithEvents gbCanauxActifs As Syvivex.Controles.GroupBox
    Friend WithEvents lbCanauxActifs As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblCanauxActifs As System.Windows.Forms.Label

End Class
