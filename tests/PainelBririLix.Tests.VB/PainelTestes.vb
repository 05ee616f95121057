Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo
Imports PainelBririLix.UI
Imports Xunit

''' <summary>
''' O painel WinForms como o programa o junta: a decisão do início, o login, o painel
''' principal e a abertura dos produtos, contra o stand-in da API e o do executável do produto.
''' </summary>
<Collection("Painel")>
Public Class PainelTestes
    Implements IDisposable

    ''' <summary>
    ''' Credentials accepted by the API; the login-refusal test reuses Email with a wrong password
    ''' so that only the password differs.
    ''' </summary>
    Private Const Email As String = "contato@escritorioexemplo.com.br", Senha As String = "exemplo123"
    ''' <summary>
    ''' Hardware identifiers passed to both the form constructors and workstation registration, so
    ''' the workstation the panel resolves is the one registered in the tests.
    ''' </summary>
    Private Const IdProcessador As String = "178BFBFF00A00F11", IdPlacaMae As String = "PLACA-01"
    Private ReadOnly _contexto As GDContext = GDContext.Instancia
    ''' <summary>
    ''' Folder where the constructor copies the product executable; the launch tests look for
    ''' execucoes.txt here, and Dispose deletes the folder recursively.
    ''' </summary>
    Private ReadOnly _pastaEscrita As String = Path.Combine(GDContext.Instancia.DiretorioBuddyWin, "EscritaFiscal")

    ''' <summary>
    ''' Each test starts with an empty database at the panel's path and a copied executable, so the
    ''' initial-form decision always begins with no local client.
    ''' </summary>
    Public Sub New(ambiente As Ambiente)
        ' O coff.dat que o instalador põe ao lado do programa.
        Ambiente.NovoBanco(Path.Combine(_contexto.DiretorioPainel, "coff.dat"))
        FormulariosTests.CopiarExecutavel(Path.Combine(_pastaEscrita, "EscritaFiscal.exe"))
    End Sub

    ''' <summary>
    ''' Disposes every open form first, then removes the executable folder and the database, so the
    ''' next test again finds neither a client nor a leftover log.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' OpenForms is copied to a list because disposing a form removes it from that collection
        ' during the loop.
        For Each formulario In Application.OpenForms.Cast(Of Form)().ToList()
            formulario.Dispose()
        Next
        Directory.Delete(_pastaEscrita, True)
        File.Delete(Path.Combine(_contexto.DiretorioPainel, "coff.dat"))
    End Sub

    <Fact>
    Public Sub InicioPedeLoginSemClienteLocalEAbreOPainelDepoisDoAcessoDeHoje()
        ' An empty local database means there is no client, so the initial form must be the login
        ' form.
        Using inicial = Programa.CriarFormularioInicial(IdProcessador, IdPlacaMae)
            Assert.IsType(Of LoginXtraForm)(inicial)
        End Using

        ' Logging in through Validacao writes the client to the local database with today's access
        ' date; registering the workstation with 0 makes it a non-server station.
        Dim validacao As New Validacao()
        Assert.True(validacao.ValidaUsuarioAPI(Email, Senha).Sucesso)
        validacao.RegistrarWorkstation(IdProcessador, IdPlacaMae, "estacao", 0)
        ' Só os produtos marcados para o painel ganham cartão.
        Ambiente.Consulta(Of Integer)("UPDATE produto_contratado SET mostrar_painel = 0 WHERE codigo = 'GD-PORTALRH'")
        ' With today's access and a registered workstation, the same call now returns the panel,
        ' which shows only the product still marked mostrar_painel.
        Using inicial = Programa.CriarFormularioInicial(IdProcessador, IdPlacaMae)
            Dim painel = Assert.IsType(Of PainelBririLixModernXtraForm)(inicial)
            ' Each card's Tag carries its Produto, so the names are read from the model and not
            ' from the card text.
            Assert.Equal({"Escrita Fiscal"}, painel.CarrosselPanel.Controls.Cast(Of Control)().Select(Function(c) CType(c.Tag, Produto).Nome))
        End Using
        ' Building the panel also sets the context's WorkstationId to the id registered for this
        ' hardware pair, which must be nonzero.
        Assert.Equal(validacao.ObterIdWorkstation(IdProcessador, IdPlacaMae), _contexto.WorkstationId)
        Assert.NotEqual(0, _contexto.WorkstationId)
    End Sub

    <Fact>
    Public Sub LoginRecusadoMostraOErroEAceitoAbreOPainelComOsProdutos()
        ' Panel count before the login, so the refused attempt can be shown to open no new panel.
        Dim paineis = Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().Count()
        Dim login As New LoginXtraForm(IdProcessador, IdPlacaMae)
        login.Show()
        ' A fresh form has empty fields and a disabled send button.
        Assert.Equal({"", ""}, {login.EmailTextEdit.Text, login.SenhaTextEdit.Text})
        Assert.False(login.EnviarSimpleButton.Enabled)
        ' Outra fonte (tema, escala) só redesenha o formulário.
        login.Font = New Drawing.Font(login.Font.FontFamily, login.Font.Size + 2)
        Assert.True(login.Visible)
        login.EmailTextEdit.Text = Email
        login.SenhaTextEdit.Text = "errada"
        login.EnviarSimpleButton.PerformClick()

        ' A refused password keeps the login open and shows the API's message in the failure
        ' label.
        Assert.True(login.FalhaDeAcessoLabelControl.Visible)
        Assert.Equal("Usuário ou senha inválidos.", login.FalhaDeAcessoLabelControl.Text)
        Assert.Equal(paineis, Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().Count())

        ' Card text is the product name, a line break and "Situação: " with the status; both
        ' products appear because none is hidden in this test.
        Dim painel = Entrar(login)
        Assert.Equal({"Escrita Fiscal" & Environment.NewLine & "Situação: ATIVO", "Portal RH" & Environment.NewLine & "Situação: ATIVO"},
                     painel.CarrosselPanel.Controls.Cast(Of Control)().Select(Function(c) c.Text))
    End Sub

    <Fact>
    Public Sub CliqueNoProdutoIniciaOExecutavelMapeadoOuAvisaQueEleNaoExiste()
        Dim painel = Entrar(New LoginXtraForm(IdProcessador, IdPlacaMae))
        ' This precondition confirms that the executable copied by the constructor is detected as
        ' installed.
        Assert.True(New ValidacoesMaquinaLocal().VerificaProdutoInstaladoNoDiretorio("EscritaFiscal"))

        ' The launch is asynchronous: the test waits, with the limit of 30 passed to Esperar,
        ' until the log file names the executable that was started.
        Cartao(painel, "Escrita Fiscal").PerformClick()
        Dim registro = Path.Combine(_pastaEscrita, "execucoes.txt")
        FormulariosTests.Esperar(Function() File.Exists(registro) AndAlso File.ReadAllText(registro).Contains("executavel=EscritaFiscal.exe"), 30)

        ' Modais answers each message box with OK and collects its text; Portal RH has no
        ' executable, so the single message must contain its expected path.
        Using caixas As New FormulariosTests.Modais("OK")
            Cartao(painel, "Portal RH").PerformClick()
            Assert.Contains(Path.Combine(_contexto.DiretorioBuddyWin, "PortalRH", "PortalRH.exe"), caixas.Mensagens.Single())
        End Using
    End Sub

    <Fact>
    Public Sub WorkstationSemSerialDoProdutoERecusadaPelaLicencaENaoIniciaOProduto()
        Dim painel = Entrar(New LoginXtraForm(IdProcessador, IdPlacaMae))
        ' Turning every workstation into a non-server station makes the click ask for a serial
        ' instead of launching the product.
        Ambiente.Consulta(Of Integer)("UPDATE workstation SET servidor = 0")

        Cartao(painel, "Escrita Fiscal").PerformClick()
        Assert.True(painel.SerialPanelControl.Visible)
        painel.SerialTextEdit.Text = "SERIAL-DA-ESTACAO"
        Using caixas As New FormulariosTests.Modais("OK")
            painel.ValidarSerialSimpleButton.PerformClick()
            Assert.Contains("Licença não autorizada", caixas.Mensagens.Single())
        End Using
        ' A refused serial stores no workstation_produto row and launches nothing, so no log file
        ' appears.
        Assert.Equal(0, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM workstation_produto"))
        Assert.False(File.Exists(Path.Combine(_pastaEscrita, "execucoes.txt")))
    End Sub

    ''' <summary>
    ''' Entra com a conta do stand-in pelo formulário de login e devolve o painel que ele abre.
    ''' </summary>
    Private Shared Function Entrar(login As LoginXtraForm) As PainelBririLixModernXtraForm
        ' Panels already open are recorded so that Except isolates the one this login opens;
        ' Single fails if the login opened none or more than one.
        Dim abertos = Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().ToList()
        login.Show()
        login.EmailTextEdit.Text = Email
        login.SenhaTextEdit.Text = Senha
        login.EnviarSimpleButton.PerformClick()
        Return Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().Except(abertos).Single()
    End Function

    Private Shared Function Cartao(painel As PainelBririLixModernXtraForm, nome As String) As SimpleButton
        ' Matched by prefix because the card text continues with the status line; Single requires
        ' exactly one card with that name.
        Return painel.CarrosselPanel.Controls.OfType(Of SimpleButton)().Single(Function(c) c.Text.StartsWith(nome))
    End Function

End Class
