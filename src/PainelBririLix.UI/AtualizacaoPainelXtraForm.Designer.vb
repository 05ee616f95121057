Imports DevExpress.XtraEditors

Partial Class AtualizacaoPainelXtraForm
    Inherits XtraForm

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If _timerSlide IsNot Nothing Then
                _timerSlide.Stop()
                _timerSlide.Dispose()
                _timerSlide = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        SuspendLayout()
        ClientSize = New Size(FORM_W, FORM_H)
        Text = "Atualização Disponível"
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        ResumeLayout(False)
    End Sub

End Class
