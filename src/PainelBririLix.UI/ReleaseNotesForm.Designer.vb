Imports DevExpress.XtraEditors

Partial Class ReleaseNotesForm
    Inherits XtraForm

    Private Sub InitializeComponent()
        SuspendLayout()
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(FORM_W, CONTENT_H)
        BackColor = CorFundo
        KeyPreview = True
        ResumeLayout(False)
    End Sub

End Class
