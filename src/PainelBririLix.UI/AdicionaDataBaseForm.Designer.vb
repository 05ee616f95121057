<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdicionaDataBaseForm
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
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

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdicionaDataBaseForm))
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.DescricaoTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.UsuarioTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.PortaTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.SenhaTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ServidorTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.BancoDadosComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PostgresPanelControl = New DevExpress.XtraEditors.PanelControl()
        Me.BuscarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.cancelarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.okSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ComboBoxEditTipoConexao = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControlTipoConexao = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DescricaoTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsuarioTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PortaTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SenhaTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServidorTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BancoDadosComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PostgresPanelControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PostgresPanelControl.SuspendLayout()
        CType(Me.ComboBoxEditTipoConexao.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(244, 7)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl1.TabIndex = 7
        Me.LabelControl1.Text = "Descrição"
        '
        'DescricaoTextEdit
        '
        Me.DescricaoTextEdit.Location = New System.Drawing.Point(244, 23)
        Me.DescricaoTextEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.DescricaoTextEdit.Name = "DescricaoTextEdit"
        Me.DescricaoTextEdit.Properties.MaxLength = 100
        Me.DescricaoTextEdit.Size = New System.Drawing.Size(162, 20)
        Me.DescricaoTextEdit.TabIndex = 0
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(215, 48)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl5.TabIndex = 11
        Me.LabelControl5.Text = "Senha"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(72, 48)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "Usuário"
        '
        'UsuarioTextEdit
        '
        Me.UsuarioTextEdit.Location = New System.Drawing.Point(72, 63)
        Me.UsuarioTextEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.UsuarioTextEdit.Name = "UsuarioTextEdit"
        Me.UsuarioTextEdit.Properties.MaxLength = 100
        Me.UsuarioTextEdit.Size = New System.Drawing.Size(139, 20)
        Me.UsuarioTextEdit.TabIndex = 3
        '
        'PortaTextEdit
        '
        Me.PortaTextEdit.EditValue = ""
        Me.PortaTextEdit.Location = New System.Drawing.Point(4, 63)
        Me.PortaTextEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.PortaTextEdit.Name = "PortaTextEdit"
        Me.PortaTextEdit.Properties.MaxLength = 10
        Me.PortaTextEdit.Size = New System.Drawing.Size(64, 20)
        Me.PortaTextEdit.TabIndex = 2
        '
        'SenhaTextEdit
        '
        Me.SenhaTextEdit.Location = New System.Drawing.Point(215, 63)
        Me.SenhaTextEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.SenhaTextEdit.Name = "SenhaTextEdit"
        Me.SenhaTextEdit.Properties.MaxLength = 200
        Me.SenhaTextEdit.Properties.UseSystemPasswordChar = True
        Me.SenhaTextEdit.Size = New System.Drawing.Size(168, 20)
        Me.SenhaTextEdit.TabIndex = 4
        '
        'ServidorTextEdit
        '
        Me.ServidorTextEdit.Location = New System.Drawing.Point(411, 23)
        Me.ServidorTextEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.ServidorTextEdit.Name = "ServidorTextEdit"
        Me.ServidorTextEdit.Properties.MaxLength = 100
        Me.ServidorTextEdit.Size = New System.Drawing.Size(175, 20)
        Me.ServidorTextEdit.TabIndex = 1
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(411, 8)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl2.TabIndex = 8
        Me.LabelControl2.Text = "Servidor"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(4, 48)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(26, 13)
        Me.LabelControl3.TabIndex = 9
        Me.LabelControl3.Text = "Porta"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(411, 48)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(29, 13)
        Me.LabelControl6.TabIndex = 12
        Me.LabelControl6.Text = "Banco"
        '
        'BancoDadosComboBoxEdit
        '
        Me.BancoDadosComboBoxEdit.Enabled = False
        Me.BancoDadosComboBoxEdit.Location = New System.Drawing.Point(411, 63)
        Me.BancoDadosComboBoxEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.BancoDadosComboBoxEdit.Name = "BancoDadosComboBoxEdit"
        Me.BancoDadosComboBoxEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BancoDadosComboBoxEdit.Size = New System.Drawing.Size(175, 20)
        Me.BancoDadosComboBoxEdit.TabIndex = 6
        '
        'PostgresPanelControl
        '
        Me.PostgresPanelControl.Controls.Add(Me.ComboBoxEditTipoConexao)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControlTipoConexao)
        Me.PostgresPanelControl.Controls.Add(Me.BuscarSimpleButton)
        Me.PostgresPanelControl.Controls.Add(Me.SenhaTextEdit)
        Me.PostgresPanelControl.Controls.Add(Me.BancoDadosComboBoxEdit)
        Me.PostgresPanelControl.Controls.Add(Me.DescricaoTextEdit)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl6)
        Me.PostgresPanelControl.Controls.Add(Me.PortaTextEdit)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl5)
        Me.PostgresPanelControl.Controls.Add(Me.ServidorTextEdit)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl4)
        Me.PostgresPanelControl.Controls.Add(Me.UsuarioTextEdit)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl3)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl1)
        Me.PostgresPanelControl.Controls.Add(Me.LabelControl2)
        Me.PostgresPanelControl.Location = New System.Drawing.Point(5, 5)
        Me.PostgresPanelControl.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PostgresPanelControl.Name = "PostgresPanelControl"
        Me.PostgresPanelControl.Size = New System.Drawing.Size(592, 89)
        Me.PostgresPanelControl.TabIndex = 15
        '
        'BuscarSimpleButton
        '
        Me.BuscarSimpleButton.ImageOptions.Image = CType(resources.GetObject("BuscarSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.BuscarSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BuscarSimpleButton.Location = New System.Drawing.Point(388, 63)
        Me.BuscarSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BuscarSimpleButton.Name = "BuscarSimpleButton"
        Me.BuscarSimpleButton.Size = New System.Drawing.Size(18, 20)
        Me.BuscarSimpleButton.TabIndex = 5
        '
        'cancelarSimpleButton
        '
        Me.cancelarSimpleButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelarSimpleButton.ImageOptions.Image = CType(resources.GetObject("cancelarSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.cancelarSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.cancelarSimpleButton.Location = New System.Drawing.Point(524, 100)
        Me.cancelarSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cancelarSimpleButton.Name = "cancelarSimpleButton"
        Me.cancelarSimpleButton.Size = New System.Drawing.Size(72, 55)
        Me.cancelarSimpleButton.TabIndex = 7
        Me.cancelarSimpleButton.Text = "Cancelar"
        '
        'okSimpleButton
        '
        Me.okSimpleButton.ImageOptions.Image = CType(resources.GetObject("okSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.okSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.okSimpleButton.Location = New System.Drawing.Point(445, 100)
        Me.okSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.okSimpleButton.Name = "okSimpleButton"
        Me.okSimpleButton.Size = New System.Drawing.Size(72, 55)
        Me.okSimpleButton.TabIndex = 6
        Me.okSimpleButton.Text = "OK"
        '
        'ComboBoxEditTipoConexao
        '
        Me.ComboBoxEditTipoConexao.Location = New System.Drawing.Point(4, 23)
        Me.ComboBoxEditTipoConexao.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxEditTipoConexao.Name = "ComboBoxEditTipoConexao"
        Me.ComboBoxEditTipoConexao.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditTipoConexao.Size = New System.Drawing.Size(235, 20)
        Me.ComboBoxEditTipoConexao.TabIndex = 15
        '
        'LabelControlTipoConexao
        '
        Me.LabelControlTipoConexao.Location = New System.Drawing.Point(4, 8)
        Me.LabelControlTipoConexao.Name = "LabelControlTipoConexao"
        Me.LabelControlTipoConexao.Size = New System.Drawing.Size(66, 13)
        Me.LabelControlTipoConexao.TabIndex = 14
        Me.LabelControlTipoConexao.Text = "Tipo Conexão"
        '
        'AdicionaDataBaseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(601, 159)
        Me.Controls.Add(Me.cancelarSimpleButton)
        Me.Controls.Add(Me.okSimpleButton)
        Me.Controls.Add(Me.PostgresPanelControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdicionaDataBaseForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Novo Banco de Dados"
        CType(Me.DescricaoTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsuarioTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PortaTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SenhaTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServidorTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BancoDadosComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PostgresPanelControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PostgresPanelControl.ResumeLayout(False)
        Me.PostgresPanelControl.PerformLayout()
        CType(Me.ComboBoxEditTipoConexao.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescricaoTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UsuarioTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PortaTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SenhaTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ServidorTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BancoDadosComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PostgresPanelControl As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BuscarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cancelarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents okSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ComboBoxEditTipoConexao As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControlTipoConexao As DevExpress.XtraEditors.LabelControl
End Class
