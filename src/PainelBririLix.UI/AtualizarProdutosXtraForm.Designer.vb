<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AtualizarProdutosXtraForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AtualizarProdutosXtraForm))
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.BackupCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.VacumCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.ImageCollection1 = New DevExpress.Utils.ImageCollection(Me.components)
        CType(Me.BackupCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VacumCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 57)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(499, 116)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'BackupCheckEdit
        '
        Me.BackupCheckEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackupCheckEdit.Location = New System.Drawing.Point(39, 175)
        Me.BackupCheckEdit.Name = "BackupCheckEdit"
        Me.BackupCheckEdit.Properties.Caption = "Não Backup"
        Me.BackupCheckEdit.Size = New System.Drawing.Size(93, 22)
        Me.BackupCheckEdit.TabIndex = 14
        '
        'VacumCheckEdit
        '
        Me.VacumCheckEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VacumCheckEdit.Location = New System.Drawing.Point(159, 175)
        Me.VacumCheckEdit.Name = "VacumCheckEdit"
        Me.VacumCheckEdit.Properties.Caption = "Não Vacuum"
        Me.VacumCheckEdit.Size = New System.Drawing.Size(109, 22)
        Me.VacumCheckEdit.TabIndex = 15
        '
        'ImageCollection1
        '
        Me.ImageCollection1.ImageStream = CType(resources.GetObject("ImageCollection1.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.ImageCollection1.Images.SetKeyName(0, "atualizar_16.png")
        '
        'AtualizarProdutosXtraForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(550, 206)
        Me.Controls.Add(Me.VacumCheckEdit)
        Me.Controls.Add(Me.BackupCheckEdit)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AtualizarProdutosXtraForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Atualizar Produtos"
        CType(Me.BackupCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VacumCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents ImageCollection1 As DevExpress.Utils.ImageCollection
    Friend WithEvents BackupCheckEdit As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VacumCheckEdit As DevExpress.XtraEditors.CheckEdit
End Class
