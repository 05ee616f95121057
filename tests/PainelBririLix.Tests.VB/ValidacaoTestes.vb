Imports System.IO
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo
Imports Xunit

<Collection("Painel")>
Public Class ValidacaoTestes
    ''' <summary>
    ''' Cnpj is the client the accepted account maps to; the login and reset tests compare against
    ''' it.
    ''' </summary>
    Private Const Email As String = "contato@escritorioexemplo.com.br", Senha As String = "exemplo123", Cnpj As String = "11222333000181"

    ''' <summary>
    ''' Every test starts from a new local database, so the row counts below only count what that
    ''' test wrote.
    ''' </summary>
    Public Sub New(ambiente As Ambiente)
        Ambiente.NovoBanco()
    End Sub

    <Fact>
    Public Sub LoginAceitoPreencheContextoEBancoLocal()
        Dim resultado = New Validacao().ValidaUsuarioAPI(Email, Senha)

        ' The API message is passed as the failure text, so a refused login reports its reason.
        Assert.True(resultado.Sucesso, resultado.Mensagem)
        Assert.Equal(Cnpj, GDContext.Instancia.Cliente.CnpjCliente)
        ' The login writes the client row with status ATIVO, plus two contracted products, one
        ' product that is not contracted, one add-on and one version row.
        Assert.Equal(Cnpj, Ambiente.Consulta(Of String)("SELECT cnpj_cliente FROM cliente"))
        Assert.Equal("ATIVO", Ambiente.Consulta(Of String)("SELECT cliente_valido FROM cliente"))
        Assert.Equal(2, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM produto_contratado"))
        Assert.Equal(1, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM produto_nao_contratado"))
        Assert.Equal(1, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM aditivo_contratado"))
        Assert.Equal(1, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM versao"))

        ' O que foi gravado volta pelo carregamento do banco local, com o acesso de hoje.
        GDContext.Instancia.Cliente = Nothing
        ' Cliente was cleared just before, so every value checked next must come back from SQLite
        ' rather than from memory.
        Dim atualiza As New AtualizaDadosSQLite(GDContext.Instancia)
        atualiza.CarregaDados()
        Dim cliente = GDContext.Instancia.Cliente
        Assert.Equal("Escrita Fiscal", cliente.ProdutosContratados(0).Nome)
        Assert.Equal(25, cliente.ProdutosContratados(0).QuantidadeEmpresas)
        Assert.Equal("BL-0101", cliente.numeroSerie)
        ' Only the date part is compared, because the login stores a full timestamp for today's
        ' access.
        Assert.Equal(Date.Today, cliente.Configuracao(0).DataUltimoAcesso.Date)
    End Sub

    ''' <summary>
    ''' Each row is one kind of refusal: a wrong password, a blocked client and a blocked contract,
    ''' each with its exact message.
    ''' </summary>
    <Theory>
    <InlineData(Email, "errada", "Usuário ou senha inválidos.")>
    <InlineData("financeiro@contabilbloqueada.com.br", "bloqueado123", "Cliente bloqueado. Entre em contato com o suporte BririLix.")>
    <InlineData("contrato@bloqueado.com.br", Senha, "Contrato bloqueado. Entre em contato com o suporte BririLix.")>
    Public Sub LoginRecusado(login As String, senhaInformada As String, mensagem As String)
        Dim resultado = New Validacao().ValidaUsuarioAPI(login, senhaInformada)

        Assert.False(resultado.Sucesso)
        Assert.Equal(mensagem, resultado.Mensagem)
    End Sub

    <Fact>
    Public Sub AditivoRepetidoNasDuasTabelasFicaUmaVez()
        Assert.True(New Validacao().ValidaUsuarioAPI(Email, Senha).Sucesso)
        ' Copies every contracted add-on into aditivo_nao_contratado, so the same add-on is now
        ' listed in both tables.
        Ambiente.Consulta(Of Integer)("INSERT INTO aditivo_nao_contratado (nome_aditivo, produto, menu_key, situacao, codigo_produto) SELECT nome_aditivo, produto, menu_key, situacao, codigo_produto FROM aditivo_contratado")

        Call New PainelBririLix.DAL.PainelDAL().RemoveAditivosDuplicados()

        ' After RemoveAditivosDuplicados, each of the two tables holds exactly one row.
        Assert.Equal(1, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM aditivo_contratado"))
        Assert.Equal(1, Ambiente.Consulta(Of Integer)("SELECT COUNT(*) FROM aditivo_nao_contratado"))
    End Sub

    <Fact>
    Public Sub APIConectorPostaOsDadosNoEnderecoDado()
        Dim resposta As (String, String)
        ' Any form that opens during the post is closed at once, so the test cannot block on a
        ' dialog.
        Using New FormulariosTests.Modais(Sub(caixa) caixa.Close(), GetType(Windows.Forms.Form))
            ' Doubled braces in the interpolated string produce literal JSON braces; the body goes
            ' to the configured base URL with "/auth" appended.
            resposta = New APIConector().PostAPI($"{{""login"":""{Email}"",""senha"":""{Senha}""}}", Configuration.ConfigurationManager.AppSettings("UrlApiBririLix") & "/auth")
        End Using

        ' Item1 holds the success flag as text, and Item2 holds the response body, which carries
        ' the client's CNPJ.
        Assert.Equal("True", resposta.Item1)
        Assert.Contains(Cnpj, resposta.Item2)
    End Sub

    <Fact>
    Public Sub ConfiguracaoNoDataTableGuardaOTipoDeInstalacao()
        Dim gerenciador As New GerenciadorSQLite()
        Dim tabela = gerenciador.CriarConfiguracaoDataTable()
        gerenciador.AdicionarConfiguracaoAoDataTable(New Configuracao With {.CnpjCliente = Cnpj, .TipoInstalacao = "SERVIDOR"}, tabela)

        ' The DataTable uses the database's snake_case column names, and the installation type is
        ' kept alongside the CNPJ.
        Assert.Equal({Cnpj, "SERVIDOR"}, {tabela.Rows(0)("cnpj_cliente"), tabela.Rows(0)("tipo_instalacao")})
    End Sub

    <Fact>
    Public Sub ResetDeSenha()
        Dim validacao As New Validacao()
        ' A reset succeeds only when the CNPJ matches the account; a different CNPJ for the same
        ' email fails.
        Assert.True(validacao.ResetarSenha("11222333000181", Email).Sucesso)
        Assert.False(validacao.ResetarSenha("99888777000166", Email).Sucesso)
    End Sub

    <Fact>
    Public Sub ReautenticacaoDiariaMarcaSerialRecusadoComoInacessivel()
        Dim validacao As New Validacao()
        Assert.True(validacao.ValidaUsuarioAPI(Email, Senha).Sucesso)
        ' Gives only Escrita Fiscal a serial, so the two products can take different paths in the
        ' daily check.
        Ambiente.Consulta(Of Integer)("UPDATE produto_contratado SET serial_key = 'SERIAL-1' WHERE nome = 'Escrita Fiscal'")

        Dim resultado = validacao.ValidaUsuarioAPIDia(Cnpj, False)

        Assert.True(resultado.Sucesso, resultado.Mensagem)
        ' The product whose serial the API refuses becomes INACESSIVEL, while the product without
        ' a serial keeps ATIVO.
        Assert.Equal("INACESSIVEL", Ambiente.Consulta(Of String)("SELECT status FROM produto_contratado WHERE nome = 'Escrita Fiscal'"))
        Assert.Equal("ATIVO", Ambiente.Consulta(Of String)("SELECT status FROM produto_contratado WHERE nome = 'Portal RH'"))
    End Sub

    <Fact>
    Public Sub PrimeiroAcessoDecideEntreLoginEPainel()
        ' The database is created at coff.dat in the panel directory, where the first-access check
        ' reads it.
        Dim banco = Path.Combine(GDContext.Instancia.DiretorioPainel, "coff.dat")
        Try
            ' Sem cliente no banco local: login.
            Ambiente.NovoBanco(banco)
            ' True means the login is required.
            Assert.True(New Validacao().ValidaPrimeiroAcesso())

            ' Acesso de hoje: painel, sem consultar a API.
            Assert.True(New Validacao().ValidaUsuarioAPI(Email, Senha).Sucesso)
            Assert.False(New Validacao().ValidaPrimeiroAcesso())

            ' Acesso antigo: a reautenticação diária renova o acesso.
            Ambiente.Consulta(Of Integer)("UPDATE configuracao_painel SET data_ultimo_acesso = '2020-01-01 08:00:00'")
            Assert.False(New Validacao().ValidaPrimeiroAcesso())
            Assert.StartsWith(Date.Today.ToString("yyyy-MM-dd"), Ambiente.Consulta(Of String)("SELECT data_ultimo_acesso FROM configuracao_painel"))

            ' Acesso antigo de um cliente que a API não reconhece: login.
            Ambiente.Consulta(Of Integer)("UPDATE configuracao_painel SET data_ultimo_acesso = '2020-01-01 08:00:00'")
            ' With a CNPJ the API rejects, the daily reauthentication fails, so the check falls
            ' back to the login.
            Ambiente.Consulta(Of Integer)("UPDATE cliente SET cnpj_cliente = '99888777000166'")
            Assert.True(New Validacao().ValidaPrimeiroAcesso())
        Finally
            ' Recreated in Finally so that the edited client and dates never reach later tests.
            Ambiente.NovoBanco(banco)
        End Try
    End Sub

    <Fact>
    Public Sub SeriaisSaoRecusados()
        Dim validacao As New Validacao()
        Assert.True(validacao.ValidaUsuarioAPI(Email, Senha).Sucesso)

        ' A lowercase product name is still found and then refused by the license; an unknown name
        ' gets "Produto não encontrado." instead.
        Dim abertura = validacao.ValidarSerialParaAbertura("SERIAL-1", "escrita fiscal")
        Assert.False(abertura.Sucesso)
        Assert.Contains("Licença não autorizada", abertura.Mensagem)
        Assert.False(validacao.ValidaSerialInstalacao("SERIAL-1", "Escrita Fiscal").Sucesso)
        Assert.Equal("Produto não encontrado.", validacao.ValidarSerialParaAbertura("SERIAL-1", "Inexistente").Mensagem)
    End Sub

    <Fact>
    Public Sub WorkstationEFavoritos()
        Dim validacao As New Validacao()
        Assert.True(validacao.ValidaUsuarioAPI(Email, Senha).Sucesso)
        ' Right after the login no workstation is admin, so the settings menu stays hidden.
        Assert.False(validacao.DeveExibirMenuConfiguracoes())

        validacao.RegistrarWorkstation("CPU-1", "PLACA-1", "Estacao", 0)
        ' RegistrarWorkstation returns no id, so the id is looked up by the hardware pair and
        ' stored in the context that the later checks read.
        GDContext.Instancia.WorkstationId = validacao.ObterIdWorkstation("CPU-1", "PLACA-1")
        Assert.NotEqual(0, GDContext.Instancia.WorkstationId)
        Assert.False(validacao.EhWorkstationServidor())
        Assert.False(validacao.DeveExibirMenuConfiguracoes())
        ' Setting the admin flag on this workstation is enough to show the settings menu.
        validacao.AtualizarWorkstationAdmin(GDContext.Instancia.WorkstationId, 1)
        Assert.True(validacao.DeveExibirMenuConfiguracoes())
        ' Registering the same hardware again updates its label and server flag instead of adding
        ' a row, so the list still has a single entry.
        validacao.RegistrarWorkstation("CPU-1", "PLACA-1", "Servidor", 1)
        Assert.True(validacao.EhWorkstationServidor())
        Assert.Equal("Servidor", validacao.ListarWorkstations().Single().Rotulo)

        Assert.False(validacao.WorkstationTemFavoritosConfigurados())
        ' Favorites are saved for the current workstation, which turns the favorites check true
        ' and loads back exactly the saved names.
        validacao.SalvarFavoritosUsuario(New List(Of String) From {"Portal RH"})
        Assert.True(validacao.WorkstationTemFavoritosConfigurados())
        Assert.Equal({"Portal RH"}, validacao.CarregarNomesFavoritos())

        validacao.SalvarSerialWorkstationProduto("Escrita Fiscal", "SERIAL-1")
        ' A second serial for the same product replaces the first, leaving one row; the lookup
        ' below also works with a lowercase name.
        validacao.SalvarSerialWorkstationProduto("Escrita Fiscal", "SERIAL-2")
        Assert.True(validacao.WorkstationTemSerialProduto("escrita fiscal"))
        Assert.Equal("SERIAL-2", Ambiente.Consulta(Of String)("SELECT serial_key FROM workstation_produto"))
    End Sub
End Class
