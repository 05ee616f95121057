<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LoginXtraForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginXtraForm))
        Me.EmailTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.SenhaTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.EnviarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LogoPictureEdit = New DevExpress.XtraEditors.PictureEdit()
        Me.EmailLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.SenhaLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.EsqueciMinhaSenhaHyperlinkLabelControl = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.FalhaDeAcessoLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        CType(Me.EmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SenhaTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EmailTextEdit
        '
        Me.EmailTextEdit.Location = New System.Drawing.Point(52, 217)
        Me.EmailTextEdit.Name = "EmailTextEdit"
        Me.EmailTextEdit.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.EmailTextEdit.Properties.MaxLength = 200
        Me.EmailTextEdit.Size = New System.Drawing.Size(267, 28)
        Me.EmailTextEdit.TabIndex = 0
        '
        'SenhaTextEdit
        '
        Me.SenhaTextEdit.Location = New System.Drawing.Point(52, 262)
        Me.SenhaTextEdit.Name = "SenhaTextEdit"
        Me.SenhaTextEdit.Properties.MaxLength = 200
        Me.SenhaTextEdit.Properties.UseSystemPasswordChar = True
        Me.SenhaTextEdit.Size = New System.Drawing.Size(267, 28)
        Me.SenhaTextEdit.TabIndex = 1
        '
        'EnviarSimpleButton
        '
        Me.EnviarSimpleButton.Enabled = False
        Me.EnviarSimpleButton.Location = New System.Drawing.Point(52, 319)
        Me.EnviarSimpleButton.Name = "EnviarSimpleButton"
        Me.EnviarSimpleButton.Size = New System.Drawing.Size(267, 23)
        Me.EnviarSimpleButton.TabIndex = 2
        Me.EnviarSimpleButton.Text = "Enviar"
        '
        'LogoPictureEdit
        '
        Me.LogoPictureEdit.EditValue = resources.GetObject("LogoPictureEdit.EditValue")
        Me.LogoPictureEdit.Location = New System.Drawing.Point(38, 25)
        Me.LogoPictureEdit.Name = "LogoPictureEdit"
        Me.LogoPictureEdit.Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.[False]
        Me.LogoPictureEdit.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.[True]
        Me.LogoPictureEdit.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LogoPictureEdit.Properties.Appearance.BorderColor = System.Drawing.Color.Transparent
        Me.LogoPictureEdit.Properties.Appearance.Options.UseBackColor = True
        Me.LogoPictureEdit.Properties.Appearance.Options.UseBorderColor = True
        Me.LogoPictureEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.LogoPictureEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LogoPictureEdit.Properties.AppearanceDisabled.BorderColor = System.Drawing.Color.Transparent
        Me.LogoPictureEdit.Properties.AppearanceDisabled.Options.UseBorderColor = True
        Me.LogoPictureEdit.Properties.AppearanceFocused.BorderColor = System.Drawing.Color.Transparent
        Me.LogoPictureEdit.Properties.AppearanceFocused.Options.UseBorderColor = True
        Me.LogoPictureEdit.Properties.AppearanceReadOnly.BorderColor = System.Drawing.Color.Transparent
        Me.LogoPictureEdit.Properties.AppearanceReadOnly.Options.UseBorderColor = True
        Me.LogoPictureEdit.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.LogoPictureEdit.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.LogoPictureEdit.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch
        Me.LogoPictureEdit.Size = New System.Drawing.Size(294, 142)
        Me.LogoPictureEdit.TabIndex = 7
        '
        'EmailLabelControl
        '
        Me.EmailLabelControl.Location = New System.Drawing.Point(55, 201)
        Me.EmailLabelControl.Name = "EmailLabelControl"
        Me.EmailLabelControl.Size = New System.Drawing.Size(28, 13)
        Me.EmailLabelControl.TabIndex = 8
        Me.EmailLabelControl.Text = "E-mail"
        '
        'SenhaLabelControl
        '
        Me.SenhaLabelControl.Location = New System.Drawing.Point(55, 246)
        Me.SenhaLabelControl.Name = "SenhaLabelControl"
        Me.SenhaLabelControl.Size = New System.Drawing.Size(30, 13)
        Me.SenhaLabelControl.TabIndex = 9
        Me.SenhaLabelControl.Text = "Senha"
        '
        'EsqueciMinhaSenhaHyperlinkLabelControl
        '
        Me.EsqueciMinhaSenhaHyperlinkLabelControl.Location = New System.Drawing.Point(220, 293)
        Me.EsqueciMinhaSenhaHyperlinkLabelControl.Name = "EsqueciMinhaSenhaHyperlinkLabelControl"
        Me.EsqueciMinhaSenhaHyperlinkLabelControl.Size = New System.Drawing.Size(99, 13)
        Me.EsqueciMinhaSenhaHyperlinkLabelControl.TabIndex = 10
        Me.EsqueciMinhaSenhaHyperlinkLabelControl.Text = "Esqueci minha senha"
        '
        'FalhaDeAcessoLabelControl
        '
        Me.FalhaDeAcessoLabelControl.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.FalhaDeAcessoLabelControl.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FalhaDeAcessoLabelControl.Appearance.Options.UseBackColor = True
        Me.FalhaDeAcessoLabelControl.Appearance.Options.UseForeColor = True
        Me.FalhaDeAcessoLabelControl.Appearance.Options.UseTextOptions = True
        Me.FalhaDeAcessoLabelControl.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FalhaDeAcessoLabelControl.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FalhaDeAcessoLabelControl.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        Me.FalhaDeAcessoLabelControl.Location = New System.Drawing.Point(78, 165)
        Me.FalhaDeAcessoLabelControl.Name = "FalhaDeAcessoLabelControl"
        Me.FalhaDeAcessoLabelControl.Size = New System.Drawing.Size(214, 26)
        Me.FalhaDeAcessoLabelControl.TabIndex = 11
        Me.FalhaDeAcessoLabelControl.Text = "Falha na autenticacao!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "por favor, entrar em contato com o suporte."
        Me.FalhaDeAcessoLabelControl.Visible = False
        '
        'LoginXtraForm
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(370, 361)
        Me.Controls.Add(Me.FalhaDeAcessoLabelControl)
        Me.Controls.Add(Me.EsqueciMinhaSenhaHyperlinkLabelControl)
        Me.Controls.Add(Me.SenhaLabelControl)
        Me.Controls.Add(Me.EmailLabelControl)
        Me.Controls.Add(Me.LogoPictureEdit)
        Me.Controls.Add(Me.EnviarSimpleButton)
        Me.Controls.Add(Me.SenhaTextEdit)
        Me.Controls.Add(Me.EmailTextEdit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.IconOptions.Icon = CType(resources.GetObject("LoginXtraForm.IconOptions.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginXtraForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login"
        CType(Me.EmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SenhaTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents EmailTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SenhaTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EnviarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LogoPictureEdit As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents EmailLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SenhaLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsqueciMinhaSenhaHyperlinkLabelControl As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents FalhaDeAcessoLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
End Class
