Imports System.IO
Imports System.IO.Compression
Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo
Imports Xunit

''' <summary>
''' Joins the shared Ambiente collection. Tests in it run one at a time, which matters because
''' GDContext.Instancia and the BuddyWin folder are shared by the whole process.
''' </summary>
<Collection("Painel")>
Public Class ConexaoTestes
    ''' <summary>
    ''' This is the real BuddyWin folder next to the startup folder, not a temporary one. Each test
    ''' therefore deletes the config files it writes.
    ''' </summary>
    Private ReadOnly _buddyWin As String = GDContext.Instancia.DiretorioBuddyWin

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets a fresh coff.dat with no
    ''' client and no workstation. The injected fixture is used only through its Shared members.
    ''' </summary>
    Public Sub New(ambiente As Ambiente)
        Ambiente.NovoBanco()
    End Sub

    ''' <summary>
    ''' Builds a type-1 connection with a single DadosConexao. BuscaConexao later exposes that
    ''' entry's port, user, password and database as fields of the listed item.
    ''' </summary>
    Private Shared Function NovaConexao(descricao As String, banco As String) As ModeloConexao
        Return New ModeloConexao With {.tipoConexao = 1, .descricao = descricao, .servidor = "localhost",
            .dadosConexao = New List(Of DadosConexao) From {New DadosConexao With {.porta = "5432", .usuario = "postgres", .senha = "segredo", .bancoDados = banco}}}
    End Function

    <Fact>
    Public Sub ConexoesGravadasListadasExcluidasEConfigDoBuddyWin()
        Dim conexao As New Conexao()
        Dim config = Path.Combine(_buddyWin, "config.txt")
        conexao.GravaConexao(NovaConexao("Matriz", "contabil"))
        conexao.GravaConexao(NovaConexao("Filial", "filial"))
        ' Regenerates config.txt from the stored connections: one pipe-delimited line per
        ' connection, in insertion order.
        Call New GeraConfg().CriarOuAdicionarConfig()

        Dim lista = conexao.BuscaConexao()
        Assert.Equal({"Matriz", "Filial"}, lista.Select(Function(c) c.descricao))
        Assert.Equal("contabil", lista(0).bancoDados)
        Assert.Equal(1, lista(0).tipoConexao)
        Assert.Equal({"|server=localhost|porta=5432|usuario=postgres|senha=segredo|bancodados=contabil|driver=1|",
                      "|server=localhost|porta=5432|usuario=postgres|senha=segredo|bancodados=filial|driver=1|"}, File.ReadAllLines(config))

        ' After removing by Id and regenerating, only one line remains. This shows the file is
        ' rewritten rather than appended.
        conexao.ExcluiConexao(lista(0).Id)
        Call New GeraConfg(GDContext.Instancia).CriarOuAdicionarConfig()
        Assert.Equal("Filial", conexao.BuscaConexao().Single().descricao)
        Assert.Single(File.ReadAllLines(config))
        File.Delete(config)
    End Sub

    <Fact>
    Public Sub ConexaoPortalRHLidaDoConfigDosFormularios()
        Dim pasta = Path.Combine(_buddyWin, "Formularios")
        Dim config = Path.Combine(pasta, "config.txt")
        If File.Exists(config) Then File.Delete(config)
        ' With no Formularios config file, the lookup still returns an object, but its origin
        ' database is Nothing.
        Assert.Null(New Conexao().BuscaConexaoPortalRH().bancoDadosOrigem)

        Directory.CreateDirectory(pasta)
        ' Only the DESTINO line carries driver=1, yet the test expects tipoConexaoOrigem to be 1.
        File.WriteAllLines(config, {"|conexao=ORIGEM|server=srv1|porta=5433|usuario=u1|senha=s1|bancodados=folha",
                                    "|conexao=DESTINO|server=srv2|porta=5434|usuario=u2|senha=s2|bancodados=portal|driver=1"})
        Dim rh = New Conexao().BuscaConexaoPortalRH()
        ' The file is deleted before the assertions, so a failing assert does not leave it behind
        ' for other tests.
        File.Delete(config)

        Assert.Equal({"srv1", "5433", "u1", "s1", "folha"}, {rh.servidorOrigem, rh.portaOrigem, rh.usuarioOrigem, rh.senhaOrigem, rh.bancoDadosOrigem})
        Assert.Equal({"srv2", "5434", "u2", "s2", "portal"}, {rh.servidorDestino, rh.portaDestino, rh.usuarioDestino, rh.senhaDestino, rh.bancoDadosDestino})
        Assert.Equal(1, rh.tipoConexaoOrigem)
    End Sub

    <Fact>
    Public Sub TesteBancoListaOsBancosDoPostgreSQL()
        ' The combo starts disabled, so Enabled=True proves the success path ran. This needs a
        ' PostgreSQL server on localhost:5432 accepting this login; on failure a message box
        ' appears and the combo stays disabled.
        Dim combo As New ComboBoxEdit With {.Enabled = False}
        Call New TesteBancoDados().TesteBanco(combo, "localhost", "postgres", "postgres", "5432")

        Assert.True(combo.Enabled)
        Assert.Contains("postgres", combo.Properties.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
    End Sub

    <Fact>
    Public Sub ParametrosBuddyWinGravadosESobrevivemASincronizacao()
        Dim validacao As New Validacao()
        Assert.True(validacao.ValidaUsuarioAPI("contato@escritorioexemplo.com.br", "exemplo123").Sucesso)
        Dim parametros As New GravaParametrosBuddyWin()
        ' Boolean values are read back from configuracao_painel as integers: True gives 1 and
        ' False gives 0.
        parametros.GravaParametrosBuddyWin("vacum", True)
        parametros.GravaParametrosBuddyWin("bkp", False)

        ' A synchronisation call runs between the save and the read, to prove it does not
        ' overwrite the locally saved parameters.
        validacao.ValidaUsuarioAPIDia("11222333000181", True)

        Dim configuracao = parametros.BuscaParametrosBuddyWin()
        Assert.Equal(1, configuracao.Vacum)
        Assert.Equal(0, configuracao.Bkp)
    End Sub

    <Fact>
    Public Sub AtualizacaoComErroNaEstruturaNaoEConcluida()
        ' Logs in first so the context holds a client before the update runs.
        Assert.True(New Validacao().ValidaUsuarioAPI("contato@escritorioexemplo.com.br", "exemplo123").Sucesso)
        Dim pasta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim executavel = Path.Combine(pasta, "Falha.exe")
        ' A shell script named .exe and made executable, which exits with code 3. The update runs
        ' it as the product executable, and the nonzero code must surface as an error.
        File.WriteAllText(executavel, "#!/bin/sh" & vbLf & "exit 3" & vbLf)
        Process.Start("chmod", $"+x ""{executavel}""").WaitForExit()
        Dim atualizacao As New Atualizacao(), etapas As New List(Of String)
        ' The handler's third argument is the step text. It is collected to show the completion
        ' step is never reported.
        AddHandler atualizacao.ProgressoAtualizado, Sub(nome, progresso, etapa) etapas.Add(etapa)
        Dim produto As New Produto With {.Nome = "Escrita Fiscal", .executavel = executavel, .bancoAtualizacao = NovaConexao("Matriz", "contabil"),
            .urlDownloadProduto = Configuration.ConfigurationManager.AppSettings("UrlApiBririLix") & "/downloads/EscritaFiscal.zip", .pastaDestinoDownload = pasta & ".zip", .pastaDestinoExtrair = pasta}

        ' Waiting on Task.Run wraps the failure in an AggregateException, so the message to check
        ' is on InnerException.
        Dim erro = Assert.Throws(Of AggregateException)(Sub() Task.Run(Function() atualizacao.DownloadEAtualizarProgresso(produto)).Wait())
        Assert.Contains("código 3", erro.InnerException.Message)
        Assert.DoesNotContain("Atualização concluída!", etapas)
        Directory.Delete(pasta, True)
        File.Delete(pasta & ".zip")
    End Sub

    <Fact>
    Public Sub ExtracaoDoPacoteComProgresso()
        Dim pasta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim pacote = pasta & ".zip"
        Directory.CreateDirectory(Path.Combine(pasta, "origem", "bin"))
        File.WriteAllText(Path.Combine(pasta, "origem", "leia.txt"), "a")
        File.WriteAllText(Path.Combine(pasta, "origem", "bin", "Produto.exe"), "b")
        ZipFile.CreateFromDirectory(Path.Combine(pasta, "origem"), pacote)
        Dim progresso As New List(Of Integer)

        ' The pack includes a nested bin folder, which checks that subfolders are recreated.
        ' Progress values must never decrease and must end at 100.
        Call New GerenciadorExtracao().ExtrairComProgressoAsync(pacote, Path.Combine(pasta, "destino"), Sub(p) progresso.Add(p)).Wait()

        Assert.Equal("b", File.ReadAllText(Path.Combine(pasta, "destino", "bin", "Produto.exe")))
        Assert.Equal(100, progresso.Last())
        Assert.Equal(progresso.OrderBy(Function(p) p), progresso)
        Directory.Delete(pasta, True)
        File.Delete(pacote)
    End Sub
End Class
