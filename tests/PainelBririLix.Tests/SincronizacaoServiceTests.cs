/*
 * Tests for the sync service, which copies a client payload into the local panel database and the
 * in-memory session. Criar wires the service to a temporary database's panel repository and
 * session. Payload builds one full client: a contracted and a non-contracted product, one add-on
 * of each kind, a notice and a panel version. Each test changes a fresh copy to exercise one rule:
 * stored fields, repeated notices, blank serials, products moving between tables, or stale add-on
 * rows.
 */
using Dapper;
using Microsoft.Extensions.Logging.Abstractions;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;

namespace PainelBririLix.Tests;

public class SincronizacaoServiceTests
{
    private static SincronizacaoService Criar(BancoTemp b) =>
        new(b.Painel, b.Sessao, NullLogger<SincronizacaoService>.Instance);

    /// <summary>
    /// Products and add-ons are all ATIVO, so status never hides a row in these tests.
    /// </summary>
    private static ProdutoDto Produto(string codigo, string nome) => new()
    {
        CodigoProduto = codigo, Nome = nome, SituacaoProduto = "ATIVO", SituacaoContrato = "ATIVO"
    };

    private static AditivoDto Aditivo(string menuKey, string produto) => new()
    {
        MenuKey = menuKey, NomeAditivo = "Aditivo " + menuKey, Produto = produto, Situacao = "ATIVO", CodigoProduto = "P1"
    };

    /// <summary>
    /// The contracted product name has surrounding spaces the sync must trim, and the notice has an
    /// empty department so the default applies.
    /// </summary>
    private static ClienteDto Payload() => new()
    {
        IdClienteBririlix = 7, CnpjCliente = "11222333000181", RazaoSocial = "Escritório", SituacaoCliente = "ATIVO",
        NumeroSerie = "SERIE-1", CaminhoLogo = "logo.png",
        ProdutosContratados = [Produto("P1", " Escrita Fiscal ")],
        ProdutosNaoContratados = [Produto("P2", "Folha")],
        AditivosContratados = [Aditivo("MK1", "Escrita Fiscal")],
        AditivosNaoContratados = [Aditivo("MK2", "Escrita Fiscal")],
        Mensagem = new MensagemDto { Erro = "Manutenção às 22h", Departamento = "" },
        VersaoPainel = new VersaoDto { Versao = "3.1.0", Uuid = "uuid-nova", Detalhes = "a\nb" }
    };

    [Fact]
    public async Task Sincronizar_GravaPayloadNoBancoLocal()
    {
        using var b = await BancoTemp.CriarAsync();
        // The product serial is written afterwards by the uppercase product name, which must still
        // match the trimmed stored name.
        await Criar(b).AtualizarBaseDadosLocalAsync(Payload(), preservarUltimoAcesso: false);
        await b.Painel.AtualizarSerialProdutoAsync("SK-1", "ESCRITA FISCAL");

        var local = await b.Painel.BuscarClienteAsync();
        Assert.Equal(("11222333000181", "SERIE-1", "logo.png"), (local.CnpjCliente, local.NumeroSerie, local.CaminhoLogo));
        // The name comes back trimmed and carries the serial written by uppercase name, so that
        // name lookup ignores case.
        Assert.Equal(("Escrita Fiscal", "SK-1"), (local.ProdutosContratados.Single().Nome, local.ProdutosContratados.Single().SerialKey));
        Assert.Equal("P2", Assert.Single(local.ProdutosNaoContratados).CodigoProduto);
        // The sync also creates a single configuration row holding the client's CNPJ.
        Assert.Equal("11222333000181", Assert.Single(local.Configuracao).CnpjCliente);
        Assert.Equal("3.1.0", (await b.Painel.BuscarVersaoAsync())!.Versao);
        using var conn = b.Db.CreateConnection();
        Assert.Equal("MK1", await conn.ExecuteScalarAsync<string>("SELECT menu_key FROM aditivo_contratado"));
        Assert.Equal("MK2", await conn.ExecuteScalarAsync<string>("SELECT menu_key FROM aditivo_nao_contratado"));

        // O aviso vem de mensagem.erro, com o departamento padrão "BririLix".
        Assert.Equal(("Manutenção às 22h", "BririLix"), (b.Sessao.UltimoAviso!.Texto, b.Sessao.UltimoAviso.Departamento));
        // The session client is refreshed as part of the sync.
        Assert.Equal("11222333000181", b.Sessao.Cliente!.CnpjCliente);
    }

    [Fact]
    public async Task Sincronizar_AvisoRepetidoNaoVoltaESerialEmBrancoMantemOAnterior()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b);
        await servico.AtualizarBaseDadosLocalAsync(Payload(), false);

        // The second payload is the same except for a whitespace-only serial. The unchanged notice
        // is not returned again, and the earlier serial is kept.
        var segundo = Payload();
        segundo.NumeroSerie = " ";
        var resultado = await servico.SincronizarAsync(segundo, false);

        Assert.Null(resultado.Aviso);
        Assert.Equal("SERIE-1", await b.Painel.ObterNumeroSerieClienteAsync());
    }

    [Fact]
    public async Task Sincronizar_ProdutoQueDeixaDeSerContratadoMudaDeTabela()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b);
        await servico.SincronizarAsync(Payload(), false);

        var cancelado = Payload();
        // Moving P1 to the non-contracted list must remove it from the contracted table, not leave
        // it in both.
        cancelado.ProdutosNaoContratados = [Produto("P1", "Escrita Fiscal"), Produto("P2", "Folha")];
        cancelado.ProdutosContratados = [];
        await servico.SincronizarAsync(cancelado, false);

        var local = await b.Painel.BuscarClienteAsync();
        Assert.Empty(local.ProdutosContratados);
        // Order() makes the check independent of the order rows are read back.
        Assert.Equal(["P1", "P2"], local.ProdutosNaoContratados.Select(p => p.CodigoProduto).Order());
    }

    [Fact]
    public async Task Sincronizar_AditivoDuplicadoNasDuasTabelasFicaSoNaCerta()
    {
        using var b = await BancoTemp.CriarAsync();
        // MK1 is seeded into both tables under an old name. The sync must delete the
        // non-contracted row and rewrite the contracted one with the payload's name.
        await b.Painel.AdicionarAditivoAsync("Antigo", "Escrita Fiscal", "MK1", "ATIVO", "P1", Domain.Enums.TabelaAditivo.AditivoContratado);
        await b.Painel.AdicionarAditivoAsync("Antigo", "Escrita Fiscal", "MK1", "ATIVO", "P1", Domain.Enums.TabelaAditivo.AditivoNaoContratado);

        await Criar(b).SincronizarAsync(Payload(), false);

        using var conn = b.Db.CreateConnection();
        Assert.Equal(1, await conn.ExecuteScalarAsync<int>("SELECT COUNT(*) FROM aditivo_contratado WHERE menu_key = 'MK1'"));
        Assert.Equal(0, await conn.ExecuteScalarAsync<int>("SELECT COUNT(*) FROM aditivo_nao_contratado WHERE menu_key = 'MK1'"));
        Assert.Equal("Aditivo MK1", await conn.ExecuteScalarAsync<string>("SELECT nome_aditivo FROM aditivo_contratado"));
    }
}
