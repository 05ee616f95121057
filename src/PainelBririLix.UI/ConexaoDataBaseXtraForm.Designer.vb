<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConexaoDataBaseXtraForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConexaoDataBaseXtraForm))
        Me.ConexaoGridControl = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.AdicionarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RemoverSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButtonAdicionaPortalRH = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.ConexaoGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConexaoGridControl
        '
        Me.ConexaoGridControl.Location = New System.Drawing.Point(4, 5)
        Me.ConexaoGridControl.MainView = Me.GridView1
        Me.ConexaoGridControl.Name = "ConexaoGridControl"
        Me.ConexaoGridControl.Size = New System.Drawing.Size(850, 214)
        Me.ConexaoGridControl.TabIndex = 0
        Me.ConexaoGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.ConexaoGridControl
        Me.GridView1.Name = "GridView1"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.ConexaoGridControl)
        Me.PanelControl1.Location = New System.Drawing.Point(2, 2)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(859, 224)
        Me.PanelControl1.TabIndex = 1
        '
        'AdicionarSimpleButton
        '
        Me.AdicionarSimpleButton.ImageOptions.Image = CType(resources.GetObject("AdicionarSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.AdicionarSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.AdicionarSimpleButton.Location = New System.Drawing.Point(789, 228)
        Me.AdicionarSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AdicionarSimpleButton.Name = "AdicionarSimpleButton"
        Me.AdicionarSimpleButton.Size = New System.Drawing.Size(72, 55)
        Me.AdicionarSimpleButton.TabIndex = 17
        Me.AdicionarSimpleButton.Text = "&Adicionar"
        '
        'RemoverSimpleButton
        '
        Me.RemoverSimpleButton.ImageOptions.Image = CType(resources.GetObject("RemoverSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.RemoverSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.RemoverSimpleButton.Location = New System.Drawing.Point(711, 228)
        Me.RemoverSimpleButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RemoverSimpleButton.Name = "RemoverSimpleButton"
        Me.RemoverSimpleButton.Size = New System.Drawing.Size(72, 55)
        Me.RemoverSimpleButton.TabIndex = 18
        Me.RemoverSimpleButton.Text = "&Remover"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.ImageOptions.Image = CType(resources.GetObject("SimpleButton1.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.SimpleButton1.Location = New System.Drawing.Point(633, 228)
        Me.SimpleButton1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(72, 55)
        Me.SimpleButton1.TabIndex = 19
        Me.SimpleButton1.Text = "Atualizar"
        '
        'SimpleButtonAdicionaPortalRH
        '
        Me.SimpleButtonAdicionaPortalRH.ImageOptions.Image = CType(resources.GetObject("SimpleButtonAdicionaPortalRH.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButtonAdicionaPortalRH.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.SimpleButtonAdicionaPortalRH.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
        Me.SimpleButtonAdicionaPortalRH.Location = New System.Drawing.Point(555, 228)
        Me.SimpleButtonAdicionaPortalRH.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SimpleButtonAdicionaPortalRH.Name = "SimpleButtonAdicionaPortalRH"
        Me.SimpleButtonAdicionaPortalRH.Size = New System.Drawing.Size(72, 55)
        Me.SimpleButtonAdicionaPortalRH.TabIndex = 20
        Me.SimpleButtonAdicionaPortalRH.Text = "&Portal RH"
        '
        'ConexaoDataBaseXtraForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(864, 285)
        Me.Controls.Add(Me.SimpleButtonAdicionaPortalRH)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.RemoverSimpleButton)
        Me.Controls.Add(Me.AdicionarSimpleButton)
        Me.Controls.Add(Me.PanelControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConexaoDataBaseXtraForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Conexões Para Atualização"
        CType(Me.ConexaoGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ConexaoGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents AdicionarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RemoverSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButtonAdicionaPortalRH As DevExpress.XtraEditors.SimpleButton
End Class
