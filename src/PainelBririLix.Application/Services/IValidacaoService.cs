/*
 * Declares the validation surface for login, licensing and workstation setup. API-facing checks
 * report through ValidacaoResult, while many workstation, serial, favorite and status members
 * share name and parameters with IPainelRepository members. ObterIdWorkstationAsync and
 * ObterSerialWorkstationAsync take no arguments here, whereas the repository versions need a
 * fingerprint.
 */
using PainelBririLix.Application.Common;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Application.Services;

public interface IValidacaoService
{
    /// <summary>
    /// Returns a bare bool, not a ValidacaoResult, so a false result carries no message.
    /// </summary>
    Task<bool>               ValidaPrimeiroAcessoAsync(CancellationToken ct = default);
    Task<ValidacaoResult>    ValidaUsuarioApiAsync(string usuario, string senha, CancellationToken ct = default);
    /// <summary>
    /// preservarUltimoAcesso defaults to false, the same flag name that
    /// ISincronizacaoService.SincronizarAsync takes.
    /// </summary>
    Task<ValidacaoResult>    ValidaUsuarioApiDiaAsync(string cnpj, bool preservarUltimoAcesso = false, CancellationToken ct = default);
    Task<ValidacaoResult>    ExecutarSincronizacaoAsync(CancellationToken ct = default);
    Task<ValidacaoResult>    ValidarServidorNaApiAsync(CancellationToken ct = default);
    Task<bool>               TemConexaoConfiguradaAsync(CancellationToken ct = default);
    /// <summary>
    /// Takes no arguments and returns a ValidacaoResult, whereas ServidorJaCadastradoNaApiAsync
    /// takes a CNPJ and returns only a bool.
    /// </summary>
    Task<ValidacaoResult>    ServidorJaExisteNaApiAsync(CancellationToken ct = default);
    /// <summary>
    /// Needs no fingerprint argument, unlike IPainelRepository.ObterIdWorkstationAsync.
    /// </summary>
    Task<int>                ObterIdWorkstationAsync(CancellationToken ct = default);
    /// <summary>
    /// tipo defaults to the string "workstation", so only rotulo must be supplied.
    /// </summary>
    Task<ValidacaoResult>    RegistrarWorkstationAsync(string rotulo, string tipo = "workstation", CancellationToken ct = default);
    Task<bool>               AcessoPermitidoAsync(int workstationId, CancellationToken ct = default);
    /// <summary>
    /// Pairs a workstation id with a serial key and reports the outcome as a ValidacaoResult.
    /// </summary>
    Task<ValidacaoResult>    AtivarRegistroServidorAsync(int workstationId, string serialKey, CancellationToken ct = default);
    /// <summary>
    /// Same arguments as the repository method, but returns a ValidacaoResult instead of a plain
    /// Task.
    /// </summary>
    Task<ValidacaoResult>    AtualizarSerialWorkstationAsync(int workstationId, string serial, CancellationToken ct = default);
    Task<List<WorkstationDto>> ListarWorkstationsAsync(CancellationToken ct = default);
    Task<string>             ObterRotuloWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task AtualizarRotuloWorkstationAsync(int id, string rotulo, CancellationToken ct = default);
    Task<int>                ObterAdminWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task<int>                ObterServidorWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task                     AtualizarAdminWorkstationAsync(int id, int admin, CancellationToken ct = default);
    Task AtualizarLiberarAcessoWorkstationAsync(int id, int liberarAcesso, CancellationToken ct = default);
    Task<string> ObterVersaoUuidWorkstationAsync(int workstationId, CancellationToken ct = default);
    Task                     AtualizarVersaoWorkstationAsync(int workstationId, string versaoUuid, string versaoAtual, bool releaseExibido = false, CancellationToken ct = default);
    /// <summary>
    /// Takes the CNPJ and the serial as separate strings.
    /// </summary>
    Task<ValidacaoResult>    ValidarSerialKeyAsync(string cnpj, string serial, CancellationToken ct = default);
    /// <summary>
    /// No fingerprint argument, unlike IPainelRepository.ObterSerialWorkstationAsync.
    /// </summary>
    Task<string>             ObterSerialWorkstationAsync(CancellationToken ct = default);
    Task<string>             ObterSerialWorkstationProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default);
    Task<bool>               WorkstationTemSerialProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default);
    Task                     SalvarWorkstationProdutoAsync(int workstationId, string nomeProduto, string serial, CancellationToken ct = default);
    Task                     LimparDadosSessaoAsync(CancellationToken ct = default);
    /// <summary>
    /// This bool check and SincronizarDiariamenteAsync take no arguments; the second reports its
    /// outcome as a ValidacaoResult.
    /// </summary>
    Task<bool>               SincronizacaoDiariaNecessariaAsync(CancellationToken ct = default);
    Task<ValidacaoResult>    SincronizarDiariamenteAsync(CancellationToken ct = default);
    /// <summary>
    /// Returns only a bool for the given CNPJ.
    /// </summary>
    Task<bool>               ServidorJaCadastradoNaApiAsync(string cnpj, CancellationToken ct = default);
    Task ValidarSeriaisProdutosAsync(CancellationToken ct = default);

    // ─── Seriais por tipo de instalação ──────────────────────────
    Task<ValidacaoResult>    ValidarSerialDeInstalacaoAsync(
        string serial,
        string cnpj,
        CancellationToken ct = default);

    /// <summary>
    /// Takes HardwareData on top of the serial and CNPJ that ValidarSerialDeInstalacaoAsync needs.
    /// </summary>
    Task<ValidacaoResult>    ValidarEAtivarSerialServidorAsync(
        string serial,
        string cnpj,
        HardwareData hardware,
        CancellationToken ct = default);

    /// <summary>
    /// Takes no arguments.
    /// </summary>
    Task<string>             ObterSerialServidorAsync(
        CancellationToken ct = default);

    // ─── Serial de instalação/cliente ────────────────────────
    Task                     SalvarSerialInstalacaoAsync(
        string fingerprint,
        string serial,
        CancellationToken ct = default);

    // ─── Seriais por produto ─────────────────────────────────────
    Task<List<ProdutoSerialDto>> ObterSeriaisAsync(CancellationToken ct = default);
    /// <summary>
    /// The repository's (Status, Instalado) under the names StatusProduto and ProdutoInstalado.
    /// </summary>
    Task<(string StatusProduto, bool ProdutoInstalado)> ObterStatusProdutoAsync(string nomeProduto, CancellationToken ct = default); 
    /// <summary>
    /// Has the same parameters as the repository method of the same name.
    /// </summary>
    Task AtualizarStatusProdutoContratadoAsync(string serialKey, string nomeProduto, string status, CancellationToken ct = default);

    // ─── Favoritos ───────────────────────────────────────────────
    Task<bool> WorkstationTemFavoritosAsync(int workstationId, CancellationToken ct = default);
    Task<List<string>> BuscarNomesFavoritosAsync(int workstationId, CancellationToken ct = default);
    /// <summary>
    /// Favorites pass through as name lists keyed by workstation id, the shape
    /// BuscarNomesFavoritosAsync returns.
    /// </summary>
    Task SalvarFavoritosAsync(int workstationId, List<string> nomesFavoritos, CancellationToken ct = default);

    // ─── Reset de senha ──────────────────────────────────────────
    Task<ValidacaoResult> ResetarSenhaAsync(string email, string cnpj, CancellationToken ct = default);
    /// <summary>
    /// Both the tuple and each element are nullable, so a null result and a null login or senha
    /// inside a returned tuple are separate cases to check.
    /// </summary>
    Task<(string? login, string? senha)?> CarregarCredenciaisLembrarAsync(CancellationToken ct = default);

    /// <summary>
    /// Takes a parameter named senha, while IPainelRepository.SalvarCredenciaisLoginAsync takes
    /// senhaCriptografada.
    /// </summary>
    Task SalvarCredenciaisLembrarAsync(string email, string senha, CancellationToken ct = default);

    /// <summary>
    /// Takes no arguments.
    /// </summary>
    Task LimparCredenciaisLembrarAsync(CancellationToken ct = default);

}
