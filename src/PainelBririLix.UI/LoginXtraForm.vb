' Drives the login window, which can also switch into a password-recovery mode. The submit button
' either checks credentials or asks for a password reset, depending on the resetSenha flag. On a
' successful login the workstation is registered with its processor and motherboard ids, those ids
' are stored in the shared GDContext, and the main panel opens while this form stays hidden.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo

Public Class LoginXtraForm

    Private ReadOnly _appContext As GDContext = GDContext.Instancia
    Private ReadOnly Validacoes As New Validacao(_appContext)
    ''' <summary>
    ''' Chooses what the submit button does: False checks the login, True requests a password reset.
    ''' </summary>
    Private resetSenha As Boolean = False

    Private ReadOnly _idProcessador As String
    Private ReadOnly _idPlacaMae As String

    Public Sub New(idProcessador As String, idPlacaMae As String)
        _idProcessador = idProcessador
        _idPlacaMae = idPlacaMae

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
    End Sub


    Private Sub LoginXtraForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Pressing Enter submits the form, but only while the button is enabled.
        Me.AcceptButton = EnviarSimpleButton
    End Sub

    Private Sub EmailTextEdit_TextChanged(sender As Object, e As EventArgs) Handles EmailTextEdit.TextChanged
        VerificarCamposPreenchidos()
    End Sub

    Private Sub SenhaTextEdit_TextChanged(sender As Object, e As EventArgs) Handles SenhaTextEdit.TextChanged
        VerificarCamposPreenchidos()
    End Sub

    ''' <summary>
    ''' Both fields must hold non-whitespace text to enable submit, in either mode.
    ''' </summary>
    Private Sub VerificarCamposPreenchidos()
        If Not String.IsNullOrWhiteSpace(EmailTextEdit.Text) AndAlso Not String.IsNullOrWhiteSpace(SenhaTextEdit.Text) Then
            EnviarSimpleButton.Enabled = True
        Else
            EnviarSimpleButton.Enabled = False
        End If
    End Sub

    Private Sub EnviarSimpleButton_Click(sender As Object, e As EventArgs) Handles EnviarSimpleButton.Click


        If resetSenha Then
            ' In recovery mode the first field holds a CNPJ or CPF, so punctuation is stripped,
            ' e.g. "123.456.789-00" becomes "12345678900".
            Dim resultadoReset = Validacoes.ResetarSenha(
                EmailTextEdit.Text.Replace(".", "").Replace("-", "").Replace("/", ""),
                SenhaTextEdit.Text)

            If resultadoReset.Sucesso Then
                ReorganizaLayoutLogin()
            End If

            GDMessageBox.Show(resultadoReset.Mensagem, "Painel BririLix",
                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub
        End If

        PreparaTelaParaValidacao()
        Dim validacao As ResultadoValidacao = Validacoes.ValidaUsuarioAPI(EmailTextEdit.Text, SenhaTextEdit.Text)

        ' The splash is closed before branching, so both the success and failure paths leave it
        ' closed.
        SplashScreenManager.CloseForm()

        If validacao.Sucesso Then
            ' Registers this machine first, then reads back the workstation id for the same
            ' processor and motherboard pair.
            Validacoes.RegistrarWorkstation(_idProcessador, _idPlacaMae, Environment.MachineName, 1)
            _appContext.WorkstationId = Validacoes.ObterIdWorkstation(_idProcessador, _idPlacaMae)
            _appContext.ProcessadorId = _idProcessador
            _appContext.PlacaMaeId = _idPlacaMae
            PainelBririLixModernXtraForm.CriarComCarrossel().Show()

            ' The login form is only hidden, not closed, because closing it would end the
            ' application.
            Exit Sub
        End If

        ' The form was hidden in PreparaTelaParaValidacao, so it has to be shown again on failure.
        Me.Show()
        FalhaDeAcessoLabelControl.Text = If(String.IsNullOrEmpty(validacao.Mensagem), "Credenciais inválidas.", validacao.Mensagem)
        ' Centers the error label horizontally, e.g. form width 400 and label width 180 give Left
        ' = 110.
        FalhaDeAcessoLabelControl.Left = CInt((Me.Width - FalhaDeAcessoLabelControl.Width) / 2)
        FalhaDeAcessoLabelControl.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FalhaDeAcessoLabelControl.Visible = True

    End Sub

    Private Sub PreparaTelaParaValidacao()
        Me.Hide()
        SplashScreenManager.ShowForm(Me, GetType(ValidacaoSplashScreen))
    End Sub

    ''' <summary>
    ''' Closing this form shuts down the whole application.
    ''' </summary>
    Private Sub LoginXtraForm_FormClosed(sender As Object, e As EventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub

    Private Sub EsqueciMinhaSenhaHyperlinkLabelControl_Click(sender As Object, e As EventArgs) Handles EsqueciMinhaSenhaHyperlinkLabelControl.Click
        ' Relabels the fields: the first now asks for CNPJ/CPF and the second for an e-mail, shown
        ' as plain text.
        EmailTextEdit.Text = String.Empty
        SenhaTextEdit.Text = String.Empty
        EmailLabelControl.Text = "CNPJ\CPF"
        SenhaLabelControl.Text = "E-mail"
        SenhaTextEdit.Properties.UseSystemPasswordChar = False
        Me.Text = "Recuperação de senha"
        resetSenha = True
        EsqueciMinhaSenhaHyperlinkLabelControl.Visible = False
    End Sub

    Private Sub ReorganizaLayoutLogin()
        ' Puts back the login labels, the password masking and the link after a successful reset.
        EmailLabelControl.Text = "E-mail"
        SenhaLabelControl.Text = "Senha"
        SenhaTextEdit.Properties.UseSystemPasswordChar = True
        EmailTextEdit.Text = String.Empty
        SenhaTextEdit.Text = String.Empty
        Me.Text = "Login"
        EsqueciMinhaSenhaHyperlinkLabelControl.Visible = True
        Reset()
        resetSenha = False
    End Sub

    Private Sub FalhaDeAcessoLabelControl_Click(sender As Object, e As EventArgs) Handles FalhaDeAcessoLabelControl.Click

    End Sub
End Class
