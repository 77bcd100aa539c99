<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAPropos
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
        Me.btOK = New System.Windows.Forms.Button()
        Me.lblLicenceAccordee = New System.Windows.Forms.Label()
        Me.lnkEmail = New System.Windows.Forms.LinkLabel()
        Me.lnkSiteWeb = New System.Windows.Forms.LinkLabel()
        Me.lblAdresse = New System.Windows.Forms.Label()
        Me.lblTitreLogiciel = New System.Windows.Forms.Label()
        Me.lblLicence = New System.Windows.Forms.Label()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.btInformationDongle = New System.Windows.Forms.Button()
        Me.lblTel = New System.Windows.Forms.Label()
        Me.pInfo = New System.Windows.Forms.Panel()
        Me.lnkSiteWebSyvivex = New System.Windows.Forms.LinkLabel()
        Me.pbSyvivex = New System.Windows.Forms.PictureBox()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pInfo.SuspendLayout()
        CType(Me.pbSyvivex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(495, 323)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(93, 23)
        Me.btOK.TabIndex = 1
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        Me.btOK.Visible = False
        '
        'lblLicenceAccordee
        '
        Me.lblLicenceAccordee.AutoSize = True
        Me.lblLicenceAccordee.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenceAccordee.Location = New System.Drawing.Point(15, 85)
        Me.lblLicenceAccordee.Margin = New System.Windows.Forms.Padding(3)
        Me.lblLicenceAccordee.Name = "lblLicenceAccordee"
        Me.lblLicenceAccordee.Size = New System.Drawing.Size(101, 13)
        Me.lblLicenceAccordee.TabIndex = 43
        Me.lblLicenceAccordee.Text = "lblLicenceAccordee"
        '
        'lnkEmail
        '
        Me.lnkEmail.AutoSize = True
        Me.lnkEmail.BackColor = System.Drawing.Color.Transparent
        Me.lnkEmail.Location = New System.Drawing.Point(318, 104)
        Me.lnkEmail.Margin = New System.Windows.Forms.Padding(3)
        Me.lnkEmail.Name = "lnkEmail"
        Me.lnkEmail.Size = New System.Drawing.Size(105, 13)
        Me.lnkEmail.TabIndex = 42
        Me.lnkEmail.TabStop = True
        Me.lnkEmail.Text = "info@maker.example"
        '
        'lnkSiteWeb
        '
        Me.lnkSiteWeb.AutoSize = True
        Me.lnkSiteWeb.BackColor = System.Drawing.Color.Transparent
        Me.lnkSiteWeb.Location = New System.Drawing.Point(319, 85)
        Me.lnkSiteWeb.Margin = New System.Windows.Forms.Padding(3)
        Me.lnkSiteWeb.Name = "lnkSiteWeb"
        Me.lnkSiteWeb.Size = New System.Drawing.Size(104, 13)
        Me.lnkSiteWeb.TabIndex = 41
        Me.lnkSiteWeb.TabStop = True
        Me.lnkSiteWeb.Text = "www.maker.example"
        '
        'lblAdresse
        '
        Me.lblAdresse.BackColor = System.Drawing.Color.Transparent
        Me.lblAdresse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdresse.Location = New System.Drawing.Point(319, 3)
        Me.lblAdresse.Margin = New System.Windows.Forms.Padding(3)
        Me.lblAdresse.Name = "lblAdresse"
        Me.lblAdresse.Size = New System.Drawing.Size(260, 53)
        Me.lblAdresse.TabIndex = 40
        Me.lblAdresse.Text = "MAKER TIMING" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1 RUE EXEMPLE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "00000 VILLE EXEMPLE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FRANCE"
        '
        'lblTitreLogiciel
        '
        Me.lblTitreLogiciel.AutoSize = True
        Me.lblTitreLogiciel.BackColor = System.Drawing.Color.Transparent
        Me.lblTitreLogiciel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreLogiciel.Location = New System.Drawing.Point(12, 3)
        Me.lblTitreLogiciel.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTitreLogiciel.Name = "lblTitreLogiciel"
        Me.lblTitreLogiciel.Size = New System.Drawing.Size(90, 13)
        Me.lblTitreLogiciel.TabIndex = 39
        Me.lblTitreLogiciel.Text = "lblTitreLogiciel"
        '
        'lblLicence
        '
        Me.lblLicence.AutoSize = True
        Me.lblLicence.BackColor = System.Drawing.Color.Transparent
        Me.lblLicence.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicence.Location = New System.Drawing.Point(15, 104)
        Me.lblLicence.Margin = New System.Windows.Forms.Padding(3)
        Me.lblLicence.Name = "lblLicence"
        Me.lblLicence.Size = New System.Drawing.Size(65, 13)
        Me.lblLicence.TabIndex = 46
        Me.lblLicence.Text = "lblLicence"
        '
        'pbLogo
        '
        Me.pbLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbLogo.Image = My.Resources.Syvivex
        Me.pbLogo.Location = New System.Drawing.Point(0, 0)
        Me.pbLogo.Margin = New System.Windows.Forms.Padding(0)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(600, 180)
        Me.pbLogo.TabIndex = 38
        Me.pbLogo.TabStop = False
        '
        'btInformationDongle
        '
        Me.btInformationDongle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btInformationDongle.Location = New System.Drawing.Point(396, 323)
        Me.btInformationDongle.Name = "btInformationDongle"
        Me.btInformationDongle.Size = New System.Drawing.Size(93, 23)
        Me.btInformationDongle.TabIndex = 0
        Me.btInformationDongle.Text = "btInformationDongle"
        Me.btInformationDongle.UseVisualStyleBackColor = True
        Me.btInformationDongle.Visible = False
        '
        'lblTel
        '
        Me.lblTel.AutoSize = True
        Me.lblTel.BackColor = System.Drawing.Color.Transparent
        Me.lblTel.Location = New System.Drawing.Point(319, 69)
        Me.lblTel.Name = "lblTel"
        Me.lblTel.Size = New System.Drawing.Size(32, 13)
        Me.lblTel.TabIndex = 48
        Me.lblTel.Text = "lblTel"
        '
        'pInfo
        '
        Me.pInfo.BackColor = System.Drawing.Color.Transparent
        Me.pInfo.Controls.Add(Me.lnkSiteWebSyvivex)
        Me.pInfo.Controls.Add(Me.lblTitreLogiciel)
        Me.pInfo.Controls.Add(Me.lblTel)
        Me.pInfo.Controls.Add(Me.lblAdresse)
        Me.pInfo.Controls.Add(Me.lnkSiteWeb)
        Me.pInfo.Controls.Add(Me.lblLicence)
        Me.pInfo.Controls.Add(Me.lnkEmail)
        Me.pInfo.Controls.Add(Me.lblLicenceAccordee)
        Me.pInfo.Controls.Add(Me.pbSyvivex)
        Me.pInfo.Location = New System.Drawing.Point(0, 185)
        Me.pInfo.Name = "pInfo"
        Me.pInfo.Size = New System.Drawing.Size(600, 126)
        Me.pInfo.TabIndex = 49
        '
        'lnkSiteWebSyvivex
        '
        Me.lnkSiteWebSyvivex.AutoSize = True
        Me.lnkSiteWebSyvivex.BackColor = System.Drawing.Color.Transparent
        Me.lnkSiteWebSyvivex.Location = New System.Drawing.Point(12, 48)
        Me.lnkSiteWebSyvivex.Margin = New System.Windows.Forms.Padding(3)
        Me.lnkSiteWebSyvivex.Name = "lnkSiteWebSyvivex"
        Me.lnkSiteWebSyvivex.Size = New System.Drawing.Size(104, 13)
        Me.lnkSiteWebSyvivex.TabIndex = 51
        Me.lnkSiteWebSyvivex.TabStop = True
        Me.lnkSiteWebSyvivex.Text = "www.maker.example"
        '
        'pbSyvivex
        '
        Me.pbSyvivex.BackColor = System.Drawing.Color.Transparent
        Me.pbSyvivex.Location = New System.Drawing.Point(12, 22)
        Me.pbSyvivex.Margin = New System.Windows.Forms.Padding(0)
        Me.pbSyvivex.Name = "pbSyvivex"
        Me.pbSyvivex.Size = New System.Drawing.Size(219, 23)
        Me.pbSyvivex.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbSyvivex.TabIndex = 50
        Me.pbSyvivex.TabStop = False
        '
        'Timer
        '
        Me.Timer.Interval = 50
        '
        'FormAPropos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(600, 358)
        Me.Controls.Add(Me.pInfo)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.pbLogo)
        Me.Controls.Add(Me.btInformationDongle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAPropos"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormAPropos"
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pInfo.ResumeLayout(False)
        Me.pInfo.PerformLayout()
        CType(Me.pbSyvivex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents lblLicenceAccordee As System.Windows.Forms.Label
    Friend WithEvents lnkEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSiteWeb As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAdresse As System.Windows.Forms.Label
    Friend WithEvents lblTitreLogiciel As System.Windows.Forms.Label
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblLicence As System.Windows.Forms.Label
    Friend WithEvents btInformationDongle As System.Windows.Forms.Button
    Friend WithEvents lblTel As System.Windows.Forms.Label
    Friend WithEvents pInfo As System.Windows.Forms.Panel
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents pbSyvivex As System.Windows.Forms.PictureBox
    Friend WithEvents lnkSiteWebSyvivex As System.Windows.Forms.LinkLabel
End Class
