/*
 * Declares every read and write against the local store as async calls with an optional
 * CancellationToken, grouped by client, installation parameters, version, product serials,
 * products, configuration, add-ons, favorites, workstations, per-product workstation serials and
 * login credentials. Workstations are reached two ways: a few members are keyed by a fingerprint
 * string, and the rest take the int id that ObterIdWorkstationAsync returns for a fingerprint.
 * Product and add-on operations take a TabelaProduto or TabelaAditivo argument, so one method
 * serves whichever table the caller names.
 */
using PainelBririLix.Application.DTOs;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Repositório do banco local SQLite (coff.dat).
/// Responsabilidade: acesso direto ao banco local.
/// </summary>
public interface IPainelRepository
{
    // ─── Cliente ──────────────────────────────────────────────────
    Task<ClienteDto?> BuscarClienteAsync(CancellationToken ct = default);
    /// <summary>
    /// Takes a whole ClienteDto rather than single fields, and BuscarClienteAsync can return null,
    /// so a read-then-update caller has to handle the null case first.
    /// </summary>
    Task AtualizarClienteAsync(ClienteDto cliente, CancellationToken ct = default);
    
    // ─── Parâmetros iniciais ─────────────────────────────────────
    Task<string> ObterCnpjClienteAsync(CancellationToken ct = default);
    /// <summary>
    /// Returns a plain string, not a nullable one, so the signature gives no null case to check.
    /// </summary>
    Task<string> ObterNumeroSerieClienteAsync(CancellationToken ct = default);
    /// <summary>
    /// The installation serial is keyed by machine fingerprint; SalvarSerialInstalacaoAsync on the
    /// next line writes it under the same key.
    /// </summary>
    Task<string> ObterSerialInstalacaoAsync(string fingerprint, CancellationToken ct = default);
    Task SalvarSerialInstalacaoAsync(string fingerprint, string serial, CancellationToken ct = default);
    
    // ─── Versão ───────────────────────────────────────────────────
    Task<VersaoDto?> BuscarVersaoAsync(CancellationToken ct = default);
    /// <summary>
    /// Takes a VersaoDto, which BuscarVersaoAsync may return as null.
    /// </summary>
    Task AtualizarVersaoPainelAsync(VersaoDto versao, CancellationToken ct = default);
    /// <summary>
    /// These two members take no workstation, so they cover one store-wide flag; the
    /// per-workstation release flag is handled by ObterReleaseExibidoWorkstationAsync and
    /// MarcarReleaseExibidoWorkstationAsync.
    /// </summary>
    Task<bool> ObterExibirReleaseAsync(CancellationToken ct = default);
    Task LimparExibirReleaseAsync(CancellationToken ct = default);
    
    // ─── Seriais de produtos ──────────────────────────────────────
    Task<List<ProdutoSerialDto>> ObterSeriaisAsync(CancellationToken ct = default);
    /// <summary>
    /// Product serials are looked up by product name, while ProdutoExisteAsync and
    /// RemoverProdutoAsync take a product code, so callers need the right key for each method.
    /// </summary>
    Task<string> ObterSerialKeyProdutoAsync(string nomeProduto, CancellationToken ct = default);
    
    // ─── Produtos ───────────────────────────────────────────────
    Task<bool> ProdutoExisteAsync(TabelaProduto tabela, string codigoProduto, CancellationToken ct = default);
    /// <summary>
    /// Returns just the installed flag; ObterStatusProdutoAsync returns the same flag together with
    /// the status text.
    /// </summary>
    Task<bool> ProdutoEstaInstaladoAsync(string nomeProduto, CancellationToken ct = default);
    /// <summary>
    /// Returns both the status text and the installed flag in a single call.
    /// </summary>
    Task<(string Status, bool Instalado)> ObterStatusProdutoAsync(string nomeProduto, CancellationToken ct = default);
    /// <summary>
    /// Adding, updating and removing all take the target table explicitly, so the same ProdutoDto
    /// can go into either product table.
    /// </summary>
    Task AdicionarProdutoAsync(ProdutoDto produto, TabelaProduto tabela, CancellationToken ct = default);
    Task AtualizarProdutoAsync(ProdutoDto produto, TabelaProduto tabela, CancellationToken ct = default);
    Task RemoverProdutoAsync(string codigoProduto, TabelaProduto tabela, CancellationToken ct = default);
    /// <summary>
    /// Unlike the install and status updates below, this serial update takes no TabelaProduto, only
    /// the serial and the product name.
    /// </summary>
    Task AtualizarSerialProdutoAsync(string serialKey, string nomeProduto, CancellationToken ct = default);
    /// <summary>
    /// The installed state is passed as an int here, although ProdutoEstaInstaladoAsync and
    /// ObterStatusProdutoAsync report it as a bool.
    /// </summary>
    Task AtualizarInstalacaoProdutoAsync(string nomeProduto, int instalado, TabelaProduto tabela, CancellationToken ct = default);
    Task AtualizarStatusProdutoAsync(string nomeProduto, string novoStatus, TabelaProduto tabela, CancellationToken ct = default);
    /// <summary>
    /// Takes the serial key, the product name and the status together, with no table argument.
    /// </summary>
    Task AtualizarStatusProdutoContratadoAsync(string serialKey, string nomeProduto, string status, CancellationToken ct = default);
    
    // ─── Configuração ────────────────────────────────────────────
    Task<ConfiguracaoDto> ObterConfiguracaoAsync(CancellationToken ct = default);
    /// <summary>
    /// Takes the whole ConfiguracaoDto that ObterConfiguracaoAsync returns, which is declared
    /// non-null.
    /// </summary>
    Task AtualizarConfiguracaoAsync(ConfiguracaoDto config, CancellationToken ct = default);
    
    // ─── Aditivos ───────────────────────────────────────────────
    Task<bool> AditivoExisteAsync(TabelaAditivo tabela, string menuKey, string codigoProduto, CancellationToken ct = default);
    /// <summary>
    /// Adding an add-on needs both menuKey and codigoProduto, the same pair AditivoExisteAsync
    /// checks, whereas RemoverAditivoAsync keys on menuKey and the product name instead.
    /// </summary>
    Task AdicionarAditivoAsync(string nomeAditivo, string produto, string menuKey, string situacao, string codigoProduto, TabelaAditivo tabela, CancellationToken ct = default);
    Task RemoverAditivoAsync(string menuKey, string produto, TabelaAditivo tabela, CancellationToken ct = default);
    /// <summary>
    /// Takes no arguments, so the cleanup covers the add-on tables as a whole rather than one
    /// product.
    /// </summary>
    Task RemoverAditivosDuplicadosAsync(CancellationToken ct = default);
    Task RemoverMenuKeysAusentesAsync(ClienteDto cliente, CancellationToken ct = default);
    
    // ─── Favoritos / Workstation ────────────────────────────────
    Task<bool> WorkstationTemFavoritosAsync(int workstationId, CancellationToken ct = default);
    /// <summary>
    /// Favorites are stored as plain name strings per workstation id, the same List&lt;string&gt;
    /// shape SalvarFavoritosAsync takes.
    /// </summary>
    Task<List<string>> BuscarNomesFavoritosAsync(int workstationId, CancellationToken ct = default);
    Task SalvarFavoritosAsync(int workstationId, List<string> nomesFavoritos, CancellationToken ct = default);
    
    // ─── Workstation ───────────────────────────────────────────
    Task<List<WorkstationDto>> ListarWorkstationsAsync(CancellationToken ct = default);
    /// <summary>
    /// Maps a fingerprint to the int id that the id-based workstation members take.
    /// </summary>
    Task<int> ObterIdWorkstationAsync(string fingerprint, CancellationToken ct = default);
    /// <summary>
    /// Server and admin flags come back as ints, matching the int admin and liberarAcesso
    /// parameters of the update methods below.
    /// </summary>
    Task<int> ObterServidorWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task<int> ObterAdminWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task<string> ObterRotuloWorkstationAsync(int workstationId, CancellationToken ct = default);
    /// <summary>
    /// The workstation serial is read by fingerprint but written by id through
    /// AtualizarSerialWorkstationAsync.
    /// </summary>
    Task<string> ObterSerialWorkstationAsync(string fingerprint, CancellationToken ct = default);
    Task AtualizarSerialWorkstationAsync(int workstationId, string serial, CancellationToken ct = default);
    Task AtualizarRotuloWorkstationAsync(int id, string rotulo, CancellationToken ct = default);
    Task AtualizarAdminWorkstationAsync(int id, int admin, CancellationToken ct = default);
    Task AtualizarLiberarAcessoWorkstationAsync(int id, int liberarAcesso, CancellationToken ct = default);
    Task<bool> AcessoPermitidoAsync(int workstationId, CancellationToken ct = default);
    /// <summary>
    /// Returns no id, so a caller that needs the new workstation's id gets it from
    /// ObterIdWorkstationAsync with the same fingerprint; serialInstalacao defaults to an empty
    /// string when omitted.
    /// </summary>
    Task SalvarWorkstationAsync(string fingerprint, string placaMaeId, string biosSerial, string systemUuid, string rotulo, string tipo, string sistemaOperacional, string serialInstalacao = "", CancellationToken ct = default);
    Task<string> ObterVersaoUuidWorkstationAsync(int workstationId, CancellationToken ct = default);
    /// <summary>
    /// releaseExibido defaults to false when a caller leaves it out.
    /// </summary>
    Task AtualizarVersaoWorkstationAsync(int workstationId, string versaoUuid, string versaoAtual, bool releaseExibido = false, CancellationToken ct = default);
    Task<bool> ObterReleaseExibidoWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task MarcarReleaseExibidoWorkstationAsync(int workstationId, CancellationToken ct = default);
    
    // ─── Serial por produto (workstation) ───────────────────────
    Task<string> ObterSerialWorkstationProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default);
    /// <summary>
    /// A per-product serial is keyed by both workstation id and product name, so one workstation
    /// can hold a different serial for each product.
    /// </summary>
    Task<bool> WorkstationTemSerialProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default);
    Task SalvarWorkstationProdutoAsync(int workstationId, string nomeProduto, string serial, CancellationToken ct = default);
    
    // ─── Credenciais de login ───────────────────────────────────
    Task<(string Email, string SenhaCriptografada)?> ObterCredenciaisLoginAsync(CancellationToken ct = default);
    Task SalvarCredenciaisLoginAsync(string email, string senhaCriptografada, CancellationToken ct = default);
    Task LimparCredenciaisLoginAsync(CancellationToken ct = default);
    /// <summary>
    /// Separate from LimparCredenciaisLoginAsync, so clearing session data and clearing saved login
    /// are two distinct calls.
    /// </summary>
    Task LimparDadosSessaoAsync(CancellationToken ct = default);
    Task<bool> TemConexaoConfiguradaAsync(CancellationToken ct = default);
}
