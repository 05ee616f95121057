Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo
Imports PainelBririLix.UI
Imports Xunit

''' <summary>
''' O painel WinForms (010) como o programa o junta: a decisão do início, o login, o painel
''' principal e a abertura dos produtos, contra o stand-in da API e o do executável do produto.
''' </summary>
<Collection("Painel")>
Public Class PainelTestes
    Implements IDisposable

    Private Const Email As String = "contato@escritorioexemplo.com.br", Senha As String = "exemplo123"
    Private Const IdProcessador As String = "178BFBFF00A00F11", IdPlacaMae As String = "PLACA-01"
    Private ReadOnly _contexto As GDContext = GDContext.Instancia
    Private ReadOnly _pastaEscrita As String = Path.Combine(GDContext.Instancia.DiretorioBuddyWin, "EscritaFiscal")

    Public Sub New(ambiente As Ambiente)
        ' O coff.dat que o instalador põe ao lado do programa.
        Ambiente.NovoBanco(Path.Combine(_contexto.DiretorioPainel, "coff.dat"))
        Dim configuracao = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name
        Directory.CreateDirectory(_pastaEscrita)
        File.Copy(Path.Combine(Ambiente.Raiz, "stubs", "ExecutavelProduto", "bin", configuracao, "net48", "ExecutavelProduto.exe"),
                  Path.Combine(_pastaEscrita, "EscritaFiscal.exe"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each formulario In Application.OpenForms.Cast(Of Form)().ToList()
            formulario.Dispose()
        Next
        Directory.Delete(_pastaEscrita, True)
        File.Delete(Path.Combine(_contexto.DiretorioPainel, "coff.dat"))
    End Sub

    <Fact>
    Public Sub InicioPedeLoginSemClienteLocalEAbreOPainelDepoisDoAcessoDeHoje()
        Using inicial = Programa.CriarFormularioInicial(IdProcessador, IdPlacaMae)
            Assert.IsType(Of LoginXtraForm)(inicial)
        End Using

        Dim validacao As New Validacao()
        Assert.True(validacao.ValidaUsuarioAPI(Email, Senha).Sucesso)
        validacao.RegistrarWorkstation(IdProcessador, IdPlacaMae, "estacao", 0)
        Using inicial = Programa.CriarFormularioInicial(IdProcessador, IdPlacaMae)
            Assert.IsType(Of PainelBririLixModernXtraForm)(inicial)
        End Using
        Assert.Equal(validacao.ObterIdWorkstation(IdProcessador, IdPlacaMae), _contexto.WorkstationId)
        Assert.NotEqual(0, _contexto.WorkstationId)
    End Sub

    <Fact>
    Public Sub LoginRecusadoMostraOErroEAceitoAbreOPainelComOsProdutos()
        Dim paineis = Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().Count()
        Dim login As New LoginXtraForm(IdProcessador, IdPlacaMae)
        login.Show()
        login.EmailTextEdit.Text = Email
        login.SenhaTextEdit.Text = "errada"
        login.EnviarSimpleButton.PerformClick()

        Assert.True(login.FalhaDeAcessoLabelControl.Visible)
        Assert.Equal("Usuário ou senha inválidos.", login.FalhaDeAcessoLabelControl.Text)
        Assert.Equal(paineis, Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().Count())

        Dim painel = Entrar(login)
        Assert.Equal({"Escrita Fiscal" & Environment.NewLine & "Situação: ATIVO", "Portal RH" & Environment.NewLine & "Situação: ATIVO"},
                     painel.CarrosselPanel.Controls.Cast(Of Control)().Select(Function(c) c.Text))
    End Sub

    <Fact>
    Public Sub CliqueNoProdutoIniciaOExecutavelMapeadoOuAvisaQueEleNaoExiste()
        Dim painel = Entrar(New LoginXtraForm(IdProcessador, IdPlacaMae))

        Cartao(painel, "Escrita Fiscal").PerformClick()
        Dim registro = Path.Combine(_pastaEscrita, "execucoes.txt")
        Dim espera = Stopwatch.StartNew()
        While Not File.Exists(registro) AndAlso espera.Elapsed.TotalSeconds < 30
            Threading.Thread.Sleep(200)
        End While
        Assert.Contains("executavel=EscritaFiscal.exe", File.ReadAllText(registro))

        Dim mensagem = MensagemMostrada(Sub() Cartao(painel, "Portal RH").PerformClick())
        Assert.Contains(Path.Combine(_contexto.DiretorioBuddyWin, "PortalRH", "PortalRH.exe"), mensagem)
    End Sub

    <Fact>
    Public Sub WorkstationSemSerialDoProdutoERecusadaPelaLicencaENaoIniciaOProduto()
        Dim painel = Entrar(New LoginXtraForm(IdProcessador, IdPlacaMae))
        Ambiente.Consulta(Of Integer)("UPDATE workstation SET servidor = 0")

        Cartao(painel, "Escrita Fiscal").PerformClick()
        Assert.True(painel.SerialPanelControl.Visible)
        painel.SerialTextEdit.Text = "SERIAL-DA-ESTACAO"
        Dim mensagem = MensagemMostrada(Sub() painel.ValidarSerialSimpleButton.PerformClick())

        Assert.Contains("Licença não autorizada", mensagem)
        Assert.Equal(0, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM workstation_produto"))
        Assert.False(File.Exists(Path.Combine(_pastaEscrita, "execucoes.txt")))
    End Sub

    ''' <summary>
    ''' Entra com a conta do stand-in pelo formulário de login e devolve o painel que ele abre.
    ''' </summary>
    Private Shared Function Entrar(login As LoginXtraForm) As PainelBririLixModernXtraForm
        Dim abertos = Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().ToList()
        login.Show()
        login.EmailTextEdit.Text = Email
        login.SenhaTextEdit.Text = Senha
        login.EnviarSimpleButton.PerformClick()
        Return Application.OpenForms.OfType(Of PainelBririLixModernXtraForm)().Except(abertos).Single()
    End Function

    Private Shared Function Cartao(painel As PainelBririLixModernXtraForm, nome As String) As SimpleButton
        Return painel.CarrosselPanel.Controls.OfType(Of SimpleButton)().Single(Function(c) c.Text.StartsWith(nome))
    End Function

    ''' <summary>
    ''' Roda a ação, fecha a GDMessageBox que ela abre e devolve os textos que a caixa mostrou.
    ''' </summary>
    Private Shared Function MensagemMostrada(acao As Action) As String
        Dim textos As New List(Of String)
        Using relogio As New Timer() With {.Interval = 100}
            AddHandler relogio.Tick,
                Sub()
                    Dim caixa = Application.OpenForms.OfType(Of GDMessageBox)().FirstOrDefault()
                    If caixa Is Nothing Then Return
                    relogio.Stop()
                    Dim pendentes As New Stack(Of Control)(caixa.Controls.Cast(Of Control)())
                    While pendentes.Count > 0
                        Dim controle = pendentes.Pop()
                        textos.Add(controle.Text)
                        For Each filho As Control In controle.Controls
                            pendentes.Push(filho)
                        Next
                    End While
                    caixa.Close()
                End Sub
            relogio.Start()
            acao()
        End Using
        Return String.Join(" | ", textos)
    End Function

End Class
