/*
 * Writes a client payload into the local database and mirrors the result in the shared
 * SessaoUsuario. AtualizarBaseDadosLocalAsync calls SincronizarAsync, which runs these steps in
 * order: update the client, move products and addenda between the contracted and not-contracted
 * tables, rewrite the configuration row, update the version row, and drop menu keys missing from
 * the payload. Last, it derives a notice for the session. CarregarDadosAsync and
 * CarregarDadosLocaisAsync both read the stored client, but only the first places it in the
 * session.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Orquestra o ciclo completo de sync: desmonta o payload da API e persiste
/// nos repositórios. Independe de infraestrutura — depende apenas de
/// IPainelRepository e SessaoUsuario.
/// </summary>
public sealed class SincronizacaoService : ISincronizacaoService
{
    private readonly IPainelRepository _repo;
    private readonly SessaoUsuario _sessao;
    private readonly ILogger<SincronizacaoService> _logger;

    public SincronizacaoService(
        IPainelRepository repo,
        SessaoUsuario sessao,
        ILogger<SincronizacaoService> logger)
    {
        ArgumentNullException.ThrowIfNull(repo);
        ArgumentNullException.ThrowIfNull(sessao);
        ArgumentNullException.ThrowIfNull(logger);
        _repo = repo;
        _sessao = sessao;
        _logger = logger;
    }

    // ── Carga inicial ─────────────────────────────────────────────────────────

    public async Task CarregarDadosAsync(CancellationToken ct = default)
    {
        // The session client is replaced by whatever the repository returns, which can be null.
        _sessao.Cliente = await _repo.BuscarClienteAsync(ct);
    }

    public async Task<ClienteDto?> CarregarDadosLocaisAsync(CancellationToken ct = default)
    {
        return await _repo.BuscarClienteAsync(ct);
    }

    // ── Fluxo principal ───────────────────────────────────────────────────────

    /// <summary>
    /// Sincroniza o payload no banco local e atualiza a sessão
    /// com o cliente sincronizado e o aviso, se houver.
    /// </summary>
    public async Task AtualizarBaseDadosLocalAsync(
        ClienteDto cliente,
        bool preservarUltimoAcesso,
        CancellationToken ct = default)
    {
        var resultado = await SincronizarAsync(cliente, preservarUltimoAcesso, ct);

        // Cliente is replaced on every call, but UltimoAviso changes only when a new notice was
        // derived. A previous notice therefore stays when the payload has none or repeats it.
        _sessao.Cliente = resultado.ClienteAtualizado;
        if (resultado.Aviso is not null)
            _sessao.UltimoAviso = resultado.Aviso;
    }

    /// <summary>
    /// Executa a sincronização persistindo todo o payload.
    /// </summary>
    public async Task<SincronizacaoResultado> SincronizarAsync(
        ClienteDto cliente,
        bool preservarUltimoAcesso,
        CancellationToken ct = default)
    {
        // A null payload writes nothing and yields an empty ClienteDto, which
        // AtualizarBaseDadosLocalAsync then stores as the session client.
        if (cliente is null) return new SincronizacaoResultado(new ClienteDto(), null);

        await _repo.AtualizarClienteAsync(cliente, ct);

        // Each list is written to its own table and removed from the opposite one, so a product
        // moves between the contracted and not-contracted tables when its contract changes.
        await SincronizarProdutosAsync(cliente.ProdutosContratados, TabelaProduto.ProdutoContratado, TabelaProduto.ProdutoNaoContratado, ct);
        // A product code present in both lists ends up not contracted. Suppose it is in neither
        // table: the first call inserts it as contracted, and the second inserts it as not
        // contracted and removes it from the contracted table.
        await SincronizarProdutosAsync(cliente.ProdutosNaoContratados, TabelaProduto.ProdutoNaoContratado, TabelaProduto.ProdutoContratado, ct);

        // Remove aditivos duplicados antes do upsert
        await _repo.RemoverAditivosDuplicadosAsync(ct);

        // The duplicate cleanup runs before these checks, so AditivoExisteAsync sees at most one
        // row per addendum.
        await SincronizarAditivosAsync(cliente.AditivosContratados, TabelaAditivo.AditivoContratado, TabelaAditivo.AditivoNaoContratado, ct);
        await SincronizarAditivosAsync(cliente.AditivosNaoContratados, TabelaAditivo.AditivoNaoContratado, TabelaAditivo.AditivoContratado, ct);

        await AtualizarConfiguracaoAsync(cliente, preservarUltimoAcesso, ct);
        await AtualizarVersaoPainelAsync(cliente, ct);

        // Remove menus cujas keys não estão mais no payload da API.
        await _repo.RemoverMenuKeysAusentesAsync(cliente, ct);

        // The notice is compared with the one already in the session, so an unchanged message does
        // not come back as a new notice.
        var aviso = ExtrairAviso(cliente, _sessao.UltimoAviso);

        _logger.LogDebug("Sincronização concluída para CNPJ {Cnpj}", cliente.CnpjCliente);
        return new SincronizacaoResultado(cliente, aviso);
    }

    // ── Atualizações pontuais ─────────────────────────────────────────────────

    public Task AtualizarSerialAsync(string serialKey, string nomeProduto, CancellationToken ct = default)
        => _repo.AtualizarSerialProdutoAsync(serialKey, nomeProduto, ct);

    public Task AtualizarInstalacaoProdutoAsync(string nomeProduto, int instalado, TabelaProduto tabela, CancellationToken ct = default)
        => _repo.AtualizarInstalacaoProdutoAsync(nomeProduto, instalado, tabela, ct);

    public Task AtualizarStatusProdutoAsync(string nomeProduto, string novoStatus, TabelaProduto tabela, CancellationToken ct = default)
        => _repo.AtualizarStatusProdutoAsync(nomeProduto, novoStatus, tabela, ct);

    // ── Métodos privados ──────────────────────────────────────────────────────

    private async Task SincronizarProdutosAsync(
        List<ProdutoDto>? produtos,
        TabelaProduto tabelaInsere,
        TabelaProduto tabelaRemove,
        CancellationToken ct)
    {
        // An absent or empty list changes neither table. Products missing from the payload are not
        // removed by this method.
        if (produtos is null || produtos.Count == 0) return;

        foreach (var produto in produtos)
        {
            // A product already in the target table is updated in place and the opposite table is
            // left alone. Removal from the other table happens only when the product is inserted.
            if (await _repo.ProdutoExisteAsync(tabelaInsere, produto.CodigoProduto, ct))
                await _repo.AtualizarProdutoAsync(produto, tabelaInsere, ct);
            else
            {
                await _repo.AdicionarProdutoAsync(produto, tabelaInsere, ct);
                await _repo.RemoverProdutoAsync(produto.CodigoProduto, tabelaRemove, ct);
            }
        }
    }

    private async Task SincronizarAditivosAsync(
        List<AditivoDto>? aditivos,
        TabelaAditivo tabelaInsere,
        TabelaAditivo tabelaRemove,
        CancellationToken ct)
    {
        if (aditivos is null || aditivos.Count == 0) return;

        foreach (var a in aditivos)
        {
            // Addenda are matched by MenuKey and CodigoProduto. One that already exists is not
            // updated. Null text fields are stored as empty strings.
            if (!await _repo.AditivoExisteAsync(tabelaInsere, a.MenuKey, a.CodigoProduto, ct))
            {
                await _repo.AdicionarAditivoAsync(
                    a.NomeAditivo ?? string.Empty, a.Produto ?? string.Empty,
                    a.MenuKey, a.Situacao ?? string.Empty,
                    a.CodigoProduto, tabelaInsere, ct);

                // Removal from the opposite table uses MenuKey and the product name, not the
                // product code used in the existence check.
                await _repo.RemoverAditivoAsync(a.MenuKey, a.Produto ?? string.Empty, tabelaRemove, ct);
            }
        }
    }

    private async Task AtualizarConfiguracaoAsync(ClienteDto cliente, bool preservarUltimoAcesso, CancellationToken ct)
    {
        var configAtual = await _repo.ObterConfiguracaoAsync(ct);
        // The stored last-access date is kept only when preservarUltimoAcesso is true and a date
        // exists. Otherwise the local DateTime.Now is written.
        var ultimoAcesso = preservarUltimoAcesso && configAtual?.DataUltimoAcesso.HasValue == true
            ? configAtual.DataUltimoAcesso.Value
            : DateTime.Now;

        // Opt, Remoto, Vacum, Bkp and Homologacao are copied from the current row, so the payload
        // never changes them. With no stored row they become null, and only the CNPJ comes from
        // the payload.
        await _repo.AtualizarConfiguracaoAsync(new ConfiguracaoDto
        {
            CnpjCliente      = cliente.CnpjCliente,
            DataUltimoAcesso = ultimoAcesso,
            Opt              = configAtual?.Opt,
            Remoto           = configAtual?.Remoto,
            Vacum            = configAtual?.Vacum,
            Bkp              = configAtual?.Bkp,
            Homologacao      = configAtual?.Homologacao
        }, ct);
    }

    private async Task AtualizarVersaoPainelAsync(ClienteDto cliente, CancellationToken ct)
    {
        // Without VersaoPainel the version row keeps its previous content and only a warning is
        // logged.
        if (cliente.VersaoPainel is null)
        {
            _logger.LogWarning("[SYNC] VersaoPainel é null — tabela versao não será atualizada.");
            return;
        }
        _logger.LogDebug("[SYNC] Atualizando versao: {Versao} uuid={Uuid}", cliente.VersaoPainel.Versao, cliente.VersaoPainel.Uuid);
        await _repo.AtualizarVersaoPainelAsync(cliente.VersaoPainel, ct);
    }

    private static AvisoMensagem? ExtrairAviso(ClienteDto cliente, AvisoMensagem? ultimoAviso)
    {
        // The text comes from Mensagem.Erro. A non-blank text implies Mensagem is not null, which
        // makes the Departamento access below safe. The comparison with the last notice is ordinal
        // and case-sensitive.
        var texto = cliente.Mensagem?.Erro;
        if (string.IsNullOrWhiteSpace(texto)) return null;
        if (ultimoAviso?.Texto == texto) return null;

        // A blank department is replaced by "BririLix", and the notice is stamped with the local
        // time.
        return new AvisoMensagem(
            texto,
            string.IsNullOrWhiteSpace(cliente.Mensagem.Departamento) ? "BririLix" : cliente.Mensagem.Departamento,
            DateTime.Now,
            false);
    }
}
