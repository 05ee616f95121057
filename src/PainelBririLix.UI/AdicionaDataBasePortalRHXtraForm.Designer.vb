<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdicionaDataBasePortalRHXtraForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdicionaDataBasePortalRHXtraForm))
        Me.PostgresPanelControl = New DevExpress.XtraEditors.PanelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.cancelarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.okSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.TextEditSenhaDestino = New DevExpress.XtraEditors.TextEdit()
        Me.ComboBoxEditBancoDestino = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEditPortaDestino = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEditServidorDestino = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEditUsuarioDestino = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.TextEditSenhaOrigem = New DevExpress.XtraEditors.TextEdit()
        Me.ComboBoxEditBancoOrigem = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEditPortaOrigem = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEditServidorOrigem = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEditusuarioOrigem = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl()
        Me.ComboBoxEditTipoConexao = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.PostgresPanelControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PostgresPanelControl.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.TextEditSenhaDestino.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditBancoDestino.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditPortaDestino.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditServidorDestino.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditUsuarioDestino.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.TextEditSenhaOrigem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditBancoOrigem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditPortaOrigem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditServidorOrigem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditusuarioOrigem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl3.SuspendLayout()
        CType(Me.ComboBoxEditTipoConexao.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PostgresPanelControl
        '
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl14)
        Me.PostgresPanelControl.Controls.Add(Me.cancelarSimpleButton)
        Me.PostgresPanelControl.Controls.Add(Me.okSimpleButton)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl11)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl12)
        Me.PostgresPanelControl.Controls.Add(Me.PanelControl2)
        Me.PostgresPanelControl.Controls.Add(Me.PanelControl1)
        Me.PostgresPanelControl.Controls.Add(Me.PanelControl3)
        Me.PostgresPanelControl.Location = New System.Drawing.Point(5, 4)
        Me.PostgresPanelControl.Name = "PostgresPanelControl"
        Me.PostgresPanelControl.Size = New System.Drawing.Size(716, 229)
        Me.PostgresPanelControl.TabIndex = 16
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(31, 153)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(110, 13)
        Me.LabelControl14.TabIndex = 23
        Me.LabelControl14.Text = "Configuração Conexão"
        '
        'cancelarSimpleButton
        '
        Me.cancelarSimpleButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelarSimpleButton.ImageOptions.Image = CType(resources.GetObject("cancelarSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.cancelarSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.cancelarSimpleButton.Location = New System.Drawing.Point(640, 158)
        Me.cancelarSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cancelarSimpleButton.Name = "cancelarSimpleButton"
        Me.cancelarSimpleButton.Size = New System.Drawing.Size(72, 55)
        Me.cancelarSimpleButton.TabIndex = 21
        Me.cancelarSimpleButton.Text = "Cancelar"
        '
        'okSimpleButton
        '
        Me.okSimpleButton.ImageOptions.Image = CType(resources.GetObject("okSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.okSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.okSimpleButton.Location = New System.Drawing.Point(561, 158)
        Me.okSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.okSimpleButton.Name = "okSimpleButton"
        Me.okSimpleButton.Size = New System.Drawing.Size(72, 55)
        Me.okSimpleButton.TabIndex = 20
        Me.okSimpleButton.Text = "OK"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(31, 4)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(101, 13)
        Me.LabelControl11.TabIndex = 19
        Me.LabelControl11.Text = "Configuração Origem"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(31, 82)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(103, 13)
        Me.LabelControl12.TabIndex = 17
        Me.LabelControl12.Text = "Configuração Destino"
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.SimpleButton2)
        Me.PanelControl2.Controls.Add(Me.TextEditSenhaDestino)
        Me.PanelControl2.Controls.Add(Me.ComboBoxEditBancoDestino)
        Me.PanelControl2.Controls.Add(Me.LabelControl2)
        Me.PanelControl2.Controls.Add(Me.TextEditPortaDestino)
        Me.PanelControl2.Controls.Add(Me.LabelControl3)
        Me.PanelControl2.Controls.Add(Me.TextEditServidorDestino)
        Me.PanelControl2.Controls.Add(Me.LabelControl4)
        Me.PanelControl2.Controls.Add(Me.TextEditUsuarioDestino)
        Me.PanelControl2.Controls.Add(Me.LabelControl5)
        Me.PanelControl2.Controls.Add(Me.LabelControl6)
        Me.PanelControl2.Location = New System.Drawing.Point(7, 88)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(705, 52)
        Me.PanelControl2.TabIndex = 18
        '
        'SimpleButton2
        '
        Me.SimpleButton2.ImageOptions.Image = CType(resources.GetObject("SimpleButton2.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.SimpleButton2.Location = New System.Drawing.Point(526, 20)
        Me.SimpleButton2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(18, 18)
        Me.SimpleButton2.TabIndex = 5
        '
        'TextEditSenhaDestino
        '
        Me.TextEditSenhaDestino.Location = New System.Drawing.Point(377, 20)
        Me.TextEditSenhaDestino.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditSenhaDestino.Name = "TextEditSenhaDestino"
        Me.TextEditSenhaDestino.Properties.MaxLength = 200
        Me.TextEditSenhaDestino.Properties.UseSystemPasswordChar = True
        Me.TextEditSenhaDestino.Size = New System.Drawing.Size(144, 20)
        Me.TextEditSenhaDestino.TabIndex = 4
        '
        'ComboBoxEditBancoDestino
        '
        Me.ComboBoxEditBancoDestino.Enabled = False
        Me.ComboBoxEditBancoDestino.Location = New System.Drawing.Point(549, 20)
        Me.ComboBoxEditBancoDestino.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxEditBancoDestino.Name = "ComboBoxEditBancoDestino"
        Me.ComboBoxEditBancoDestino.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditBancoDestino.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxEditBancoDestino.TabIndex = 6
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(549, 5)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(29, 13)
        Me.LabelControl2.TabIndex = 12
        Me.LabelControl2.Text = "Banco"
        '
        'TextEditPortaDestino
        '
        Me.TextEditPortaDestino.EditValue = ""
        Me.TextEditPortaDestino.Location = New System.Drawing.Point(166, 20)
        Me.TextEditPortaDestino.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditPortaDestino.Name = "TextEditPortaDestino"
        Me.TextEditPortaDestino.Properties.MaxLength = 10
        Me.TextEditPortaDestino.Size = New System.Drawing.Size(64, 20)
        Me.TextEditPortaDestino.TabIndex = 2
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(377, 5)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl3.TabIndex = 11
        Me.LabelControl3.Text = "Senha"
        '
        'TextEditServidorDestino
        '
        Me.TextEditServidorDestino.Location = New System.Drawing.Point(4, 20)
        Me.TextEditServidorDestino.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditServidorDestino.Name = "TextEditServidorDestino"
        Me.TextEditServidorDestino.Properties.MaxLength = 100
        Me.TextEditServidorDestino.Size = New System.Drawing.Size(158, 20)
        Me.TextEditServidorDestino.TabIndex = 1
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(234, 5)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "Usuário"
        '
        'TextEditUsuarioDestino
        '
        Me.TextEditUsuarioDestino.Location = New System.Drawing.Point(234, 20)
        Me.TextEditUsuarioDestino.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditUsuarioDestino.Name = "TextEditUsuarioDestino"
        Me.TextEditUsuarioDestino.Properties.MaxLength = 100
        Me.TextEditUsuarioDestino.Size = New System.Drawing.Size(139, 20)
        Me.TextEditUsuarioDestino.TabIndex = 3
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(166, 5)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl5.TabIndex = 9
        Me.LabelControl5.Text = "Porta"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(6, 5)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl6.TabIndex = 8
        Me.LabelControl6.Text = "Servidor"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.SimpleButton1)
        Me.PanelControl1.Controls.Add(Me.TextEditSenhaOrigem)
        Me.PanelControl1.Controls.Add(Me.ComboBoxEditBancoOrigem)
        Me.PanelControl1.Controls.Add(Me.LabelControl1)
        Me.PanelControl1.Controls.Add(Me.TextEditPortaOrigem)
        Me.PanelControl1.Controls.Add(Me.LabelControl7)
        Me.PanelControl1.Controls.Add(Me.TextEditServidorOrigem)
        Me.PanelControl1.Controls.Add(Me.LabelControl8)
        Me.PanelControl1.Controls.Add(Me.TextEditusuarioOrigem)
        Me.PanelControl1.Controls.Add(Me.LabelControl9)
        Me.PanelControl1.Controls.Add(Me.LabelControl10)
        Me.PanelControl1.Location = New System.Drawing.Point(6, 15)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(705, 52)
        Me.PanelControl1.TabIndex = 17
        '
        'SimpleButton1
        '
        Me.SimpleButton1.ImageOptions.Image = CType(resources.GetObject("SimpleButton1.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.SimpleButton1.Location = New System.Drawing.Point(526, 23)
        Me.SimpleButton1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(18, 20)
        Me.SimpleButton1.TabIndex = 5
        '
        'TextEditSenhaOrigem
        '
        Me.TextEditSenhaOrigem.Location = New System.Drawing.Point(377, 23)
        Me.TextEditSenhaOrigem.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditSenhaOrigem.Name = "TextEditSenhaOrigem"
        Me.TextEditSenhaOrigem.Properties.MaxLength = 200
        Me.TextEditSenhaOrigem.Properties.UseSystemPasswordChar = True
        Me.TextEditSenhaOrigem.Size = New System.Drawing.Size(144, 20)
        Me.TextEditSenhaOrigem.TabIndex = 4
        '
        'ComboBoxEditBancoOrigem
        '
        Me.ComboBoxEditBancoOrigem.Enabled = False
        Me.ComboBoxEditBancoOrigem.Location = New System.Drawing.Point(549, 23)
        Me.ComboBoxEditBancoOrigem.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxEditBancoOrigem.Name = "ComboBoxEditBancoOrigem"
        Me.ComboBoxEditBancoOrigem.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditBancoOrigem.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxEditBancoOrigem.TabIndex = 6
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(549, 8)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(29, 13)
        Me.LabelControl1.TabIndex = 12
        Me.LabelControl1.Text = "Banco"
        '
        'TextEditPortaOrigem
        '
        Me.TextEditPortaOrigem.EditValue = ""
        Me.TextEditPortaOrigem.Location = New System.Drawing.Point(166, 23)
        Me.TextEditPortaOrigem.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditPortaOrigem.Name = "TextEditPortaOrigem"
        Me.TextEditPortaOrigem.Properties.MaxLength = 10
        Me.TextEditPortaOrigem.Size = New System.Drawing.Size(64, 20)
        Me.TextEditPortaOrigem.TabIndex = 2
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(377, 8)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl7.TabIndex = 11
        Me.LabelControl7.Text = "Senha"
        '
        'TextEditServidorOrigem
        '
        Me.TextEditServidorOrigem.Location = New System.Drawing.Point(4, 23)
        Me.TextEditServidorOrigem.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditServidorOrigem.Name = "TextEditServidorOrigem"
        Me.TextEditServidorOrigem.Properties.MaxLength = 100
        Me.TextEditServidorOrigem.Size = New System.Drawing.Size(158, 20)
        Me.TextEditServidorOrigem.TabIndex = 1
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(234, 8)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl8.TabIndex = 10
        Me.LabelControl8.Text = "Usuário"
        '
        'TextEditusuarioOrigem
        '
        Me.TextEditusuarioOrigem.Location = New System.Drawing.Point(234, 23)
        Me.TextEditusuarioOrigem.Margin = New System.Windows.Forms.Padding(2)
        Me.TextEditusuarioOrigem.Name = "TextEditusuarioOrigem"
        Me.TextEditusuarioOrigem.Properties.MaxLength = 100
        Me.TextEditusuarioOrigem.Size = New System.Drawing.Size(139, 20)
        Me.TextEditusuarioOrigem.TabIndex = 3
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(166, 8)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl9.TabIndex = 9
        Me.LabelControl9.Text = "Porta"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(6, 8)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl10.TabIndex = 8
        Me.LabelControl10.Text = "Servidor"
        '
        'PanelControl3
        '
        Me.PanelControl3.Controls.Add(Me.ComboBoxEditTipoConexao)
        Me.PanelControl3.Controls.Add(Me.LabelControl13)
        Me.PanelControl3.Location = New System.Drawing.Point(7, 161)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(200, 52)
        Me.PanelControl3.TabIndex = 22
        '
        'ComboBoxEditTipoConexao
        '
        Me.ComboBoxEditTipoConexao.Location = New System.Drawing.Point(9, 19)
        Me.ComboBoxEditTipoConexao.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxEditTipoConexao.Name = "ComboBoxEditTipoConexao"
        Me.ComboBoxEditTipoConexao.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditTipoConexao.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxEditTipoConexao.TabIndex = 23
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(10, 3)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl13.TabIndex = 24
        Me.LabelControl13.Text = "Tipo Conexão"
        '
        'AdicionaDataBasePortalRHXtraForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(726, 238)
        Me.Controls.Add(Me.PostgresPanelControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdicionaDataBasePortalRHXtraForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Adiciona Conexões Portal-RH"
        CType(Me.PostgresPanelControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PostgresPanelControl.ResumeLayout(False)
        Me.PostgresPanelControl.PerformLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.PanelControl2.PerformLayout()
        CType(Me.TextEditSenhaDestino.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditBancoDestino.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditPortaDestino.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditServidorDestino.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditUsuarioDestino.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.TextEditSenhaOrigem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditBancoOrigem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditPortaOrigem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditServidorOrigem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditusuarioOrigem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl3.ResumeLayout(False)
        Me.PanelControl3.PerformLayout()
        CType(Me.ComboBoxEditTipoConexao.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PostgresPanelControl As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TextEditSenhaDestino As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComboBoxEditBancoDestino As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEditPortaDestino As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEditServidorDestino As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEditUsuarioDestino As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TextEditSenhaOrigem As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComboBoxEditBancoOrigem As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEditPortaOrigem As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEditServidorOrigem As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextEditusuarioOrigem As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents okSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cancelarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PanelControl3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ComboBoxEditTipoConexao As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
End Class
