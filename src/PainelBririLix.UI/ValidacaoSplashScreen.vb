Imports DevExpress.XtraSplashScreen

''' <summary>
''' Aviso mostrado pelo LoginXtraForm enquanto a API valida o acesso.
''' </summary>
Public Class ValidacaoSplashScreen
    Inherits SplashScreen

    Public Sub New()
        BackColor = Color.FromArgb(30, 42, 58)
        ClientSize = New Size(320, 64)

        Controls.Add(New Label() With {
            .Text = "Validando acesso, aguarde...",
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 11.0F, FontStyle.Regular),
            .AutoSize = True,
            .Location = New Point(24, 20)
        })
    End Sub

End Class
