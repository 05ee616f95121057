/*
 * Validates the client's access to the panel and reads or writes the local records that access
 * depends on. Login and the daily check call the BririLix API and, when the reply holds a readable
 * client, hand it to the synchronization service to store; the daily variant authenticates with a
 * hash of the CNPJ instead of a password. Server queries, serial checks and workstation activation
 * build JSON with web defaults and parse replies through Ler, turning HTTP refusals and unreadable
 * bodies into ValidacaoResult errors. Server serial activation uses the license API client instead
 * and catches its exceptions. Machine-bound calls take the fingerprint and hardware from the
 * session and the CNPJ from the local database.
 */
using System.Text.Json;
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.Common;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Licensing;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Validações de acesso do painel: cliente na API (login e revalidação diária), seriais e
/// ativação do servidor, workstation desta máquina e credenciais lembradas.
/// A máquina é a da sessão (fingerprint e hardware de <see cref="SessaoUsuario"/>); o restante
/// passa direto ao <see cref="IPainelRepository"/>.
/// </summary>
public sealed class ValidacaoService : IValidacaoService
{
    /// <summary>
    /// Web defaults mean camelCase names and case-insensitive reading; Json and Ler share this
    /// instance so requests and replies follow the same conventions.
    /// </summary>
    private static readonly JsonSerializerOptions JsonOpts = new(JsonSerializerDefaults.Web);

    private readonly IPainelRepository _repo;
    private readonly ISincronizacaoService _sincronizacao;
    private readonly IBririLixApiClient _api;
    private readonly ILicenseApiClient _licencaApi;
    private readonly ICriptografiaService _criptografia;
    /// <summary>
    /// Supplies the fingerprint and hardware values sent with every machine-bound call, and holds
    /// the client that CarregarDadosAsync loads.
    /// </summary>
    private readonly SessaoUsuario _sessao;
    private readonly ILogger<ValidacaoService> _logger;

    public ValidacaoService(
        IPainelRepository repo,
        ISincronizacaoService sincronizacao,
        IBririLixApiClient api,
        ILicenseApiClient licencaApi,
        ICriptografiaService criptografia,
        SessaoUsuario sessao,
        ILogger<ValidacaoService> logger)
    {
        _repo = repo;
        _sincronizacao = sincronizacao;
        _api = api;
        _licencaApi = licencaApi;
        _criptografia = criptografia;
        _sessao = sessao;
        _logger = logger;
    }

    // ── Cliente: primeiro acesso, login e sincronização diária ────────────────

    /// <summary>
    /// Carrega o cliente local na sessão; sem CNPJ gravado é o primeiro acesso.
    /// </summary>
    public async Task<bool> ValidaPrimeiroAcessoAsync(CancellationToken ct = default)
    {
        // The load must run first, because the check reads the client that the load places in the
        // session; a null client counts as first access too.
        await _sincronizacao.CarregarDadosAsync(ct);
        return string.IsNullOrWhiteSpace(_sessao.Cliente?.CnpjCliente);
    }

    public async Task<ValidacaoResult> ValidaUsuarioApiAsync(string usuario, string senha, CancellationToken ct = default)
    {
        // Sends {"login":...,"senha":...}; a refused login returns the API body as the error
        // message.
        var resposta = await _api.AutenticarAsync(Json(new { login = usuario, senha }), ct);
        return await AtualizarClienteAsync(resposta, preservarUltimoAcesso: false, ct);
    }

    public async Task<ValidacaoResult> ValidaUsuarioApiDiaAsync(string cnpj, bool preservarUltimoAcesso = false, CancellationToken ct = default)
    {
        // The daily endpoint is authenticated with GerarToken, the SHA-256 hex of "{cnpj}|PAINEL",
        // so no password is needed; an empty CNPJ still produces a hash, of "|PAINEL".
        var resposta = await _api.AutenticarDiaAsync(Json(new { hash = _criptografia.GerarToken(cnpj, "PAINEL") }), ct);
        return await AtualizarClienteAsync(resposta, preservarUltimoAcesso, ct);
    }

    /// <summary>
    /// Sincroniza agora com a API sem mudar a data do último acesso.
    /// </summary>
    public async Task<ValidacaoResult> ExecutarSincronizacaoAsync(CancellationToken ct = default)
        => await ValidaUsuarioApiDiaAsync(await ObterCnpjAsync(ct), preservarUltimoAcesso: true, ct);

    /// <summary>
    /// Necessária quando o último acesso gravado é anterior a hoje (ou não existe).
    /// </summary>
    public async Task<bool> SincronizacaoDiariaNecessariaAsync(CancellationToken ct = default)
    {
        var config = await _repo.ObterConfiguracaoAsync(ct);
        // Compares local calendar dates: a last access yesterday at 23:59 gives true, today at
        // 00:01 gives false, and a missing configuration row or a null date gives true.
        return config?.DataUltimoAcesso is not DateTime ultimo || ultimo.Date < DateTime.Today;
    }

    /// <summary>
    /// Passes preservarUltimoAcesso false, so the local update may stamp the last access, the date
    /// SincronizacaoDiariaNecessariaAsync checks.
    /// </summary>
    public async Task<ValidacaoResult> SincronizarDiariamenteAsync(CancellationToken ct = default)
        => await ValidaUsuarioApiDiaAsync(await ObterCnpjAsync(ct), preservarUltimoAcesso: false, ct);

    public async Task<ValidacaoResult> ResetarSenhaAsync(string email, string cnpj, CancellationToken ct = default)
    {
        var resposta = await _api.ResetarSenhaAsync(Json(new { email, cnpjCliente = cnpj }), ct);
        // Both branches carry the raw response body as the message.
        return resposta.Sucesso ? ValidacaoResult.Ok(resposta.Conteudo) : ValidacaoResult.Erro(resposta.Conteudo);
    }

    public Task<bool> TemConexaoConfiguradaAsync(CancellationToken ct = default)
        => _repo.TemConexaoConfiguradaAsync(ct);

    public Task LimparDadosSessaoAsync(CancellationToken ct = default)
        => _repo.LimparDadosSessaoAsync(ct);

    // ── Servidor na API ───────────────────────────────────────────────────────

    /// <summary>
    /// Sucesso com Dados = serial do servidor do cliente, que a workstation grava.
    /// </summary>
    public async Task<ValidacaoResult> ValidarServidorNaApiAsync(CancellationToken ct = default)
    {
        var (resposta, consulta) = await ConsultarServidorAsync(await ObterCnpjAsync(ct), ct);
        // Ok carries the serial only when the reply says Existe.
        if (consulta?.Existe == true) return ValidacaoResult.Ok(consulta.Serial);
        // A successful call with Existe false or an unreadable body reads as not found, while a
        // refused call passes on the API's own message.
        return ValidacaoResult.Erro(resposta.Sucesso ? "Servidor não encontrado na API." : resposta.Conteudo);
    }

    /// <summary>
    /// Sucesso quando o cliente já tem um servidor cadastrado; a mensagem é o aviso a exibir.
    /// </summary>
    public async Task<ValidacaoResult> ServidorJaExisteNaApiAsync(CancellationToken ct = default)
    {
        var (resposta, consulta) = await ConsultarServidorAsync(await ObterCnpjAsync(ct), ct);
        if (consulta?.Existe == true)
            return new ValidacaoResult(true,
                "Já existe um servidor cadastrado para este cliente. Instale esta máquina como workstation.");
        // Success here means a server already exists, so this machine should not become one; an
        // error with an empty message means none was found and the call worked, which callers must
        // tell apart from an error carrying failure text.
        return ValidacaoResult.Erro(resposta.Sucesso ? string.Empty : resposta.Conteudo);
    }

    public async Task<bool> ServidorJaCadastradoNaApiAsync(string cnpj, CancellationToken ct = default)
        => (await ConsultarServidorAsync(cnpj, ct)).Consulta?.Existe == true;

    /// <summary>
    /// Dados = serial devolvido pela API.
    /// </summary>
    public async Task<ValidacaoResult> AtivarRegistroServidorAsync(int workstationId, string serialKey, CancellationToken ct = default)
    {
        // The CNPJ comes from the local database and the fingerprint from the session.
        var resposta = await _api.AtivarWorkstationServidorAsync(Json(new
        {
            idWorkstation = workstationId,
            serialKey,
            cnpjCliente = await ObterCnpjAsync(ct),
            fingerprint = _sessao.Fingerprint
        }), ct);
        // An HTTP refusal passes on the raw body or the status text.
        if (!resposta.Sucesso) return ValidacaoResult.Erro(resposta.Conteudo);

        // An HTTP success can still be a refusal: the Sucesso inside the body decides, and a body
        // that cannot be parsed gives the generic message.
        var ativacao = Ler<ActivationResponse>(resposta.Conteudo);
        // As with activation, a non-blank serial from the API replaces the one sent.
        return ativacao?.Sucesso == true
            ? ValidacaoResult.Ok(string.IsNullOrWhiteSpace(ativacao.SerialGerado) ? serialKey : ativacao.SerialGerado)
            : ValidacaoResult.Erro(ativacao?.Mensagem ?? "Resposta inesperada do servidor de licenças.");
    }

    // ── Seriais ───────────────────────────────────────────────────────────────

    /// <summary>
    /// /auth/activate com o serial, o CNPJ, a fingerprint da sessão e o hardware informado.
    /// </summary>
    public async Task<ValidacaoResult> ValidarEAtivarSerialServidorAsync(
        string serial, string cnpj, HardwareData hardware, CancellationToken ct = default)
    {
        ActivationResponse ativacao;
        try
        {
            // Goes through the license API client rather than the BririLix client, with the type
            // fixed to "SERVER", the fingerprint from the session and the hardware from the
            // caller.
            ativacao = await _licencaApi.ActivateAsync(new ActivationRequest
            {
                Fingerprint      = _sessao.Fingerprint,
                SerialInstalacao = serial,
                Cnpj             = cnpj,
                Tipo             = "SERVER",
                PlacaMaeId       = hardware.PlacaMaeId,
                BiosSerial       = hardware.BiosSerial,
                SystemUUID       = hardware.SystemUUID,
                OsCaption        = hardware.OsCaption,
                Rotulo           = hardware.Rotulo
            }, ct);
        }
        catch (Exception ex) when (ex is not OperationCanceledException)
        {
            // Cancellation propagates; any other exception becomes an error result instead of
            // being thrown.
            _logger.LogError(ex, "[VALIDACAO] Falha em /auth/activate.");
            return ValidacaoResult.Erro("Não foi possível validar o serial. Verifique a conexão.");
        }

        // A non-blank generated serial wins over the serial passed in; a refusal with no message
        // falls back to a fixed text.
        if (ativacao.Sucesso)
            return ValidacaoResult.Ok(string.IsNullOrWhiteSpace(ativacao.SerialGerado) ? serial : ativacao.SerialGerado);
        return ValidacaoResult.Erro(string.IsNullOrWhiteSpace(ativacao.Mensagem)
            ? "Serial de instalação não autorizado."
            : ativacao.Mensagem);
    }

    public async Task<ValidacaoResult> ValidarSerialDeInstalacaoAsync(string serial, string cnpj, CancellationToken ct = default)
        => Resultado(await _api.AutenticarSerialInstalacaoAsync(Json(new { serialKey = serial, cnpjCliente = cnpj }), ct));

    public async Task<ValidacaoResult> ValidarSerialKeyAsync(string cnpj, string serial, CancellationToken ct = default)
        => Resultado(await _api.ValidarSerialAcessoAsync(
            Json(new { serialKey = serial, cnpjCliente = cnpj, fingerprint = _sessao.Fingerprint }), ct));

    /// <summary>
    /// Confere cada serial de produto gravado (exceto de contrato bloqueado); o produto cujo
    /// serial a API recusa fica INACESSIVEL.
    /// </summary>
    public async Task ValidarSeriaisProdutosAsync(CancellationToken ct = default)
    {
        // The CNPJ is read once, and then each serial costs a separate, sequential API call.
        var cnpj = await ObterCnpjAsync(ct);
        foreach (var item in await _repo.ObterSeriaisAsync(ct))
        {
            // Rows with no serial or with a blocked contract are skipped, so they are never
            // switched to INACESSIVEL here.
            if (string.IsNullOrEmpty(item.SerialKey)
                || SituacaoParser.ParseContrato(item.SituacaoContrato) == SituacaoContrato.Bloqueado)
                continue;
            // Any non-success, including the connection failure the API client reports as Falha,
            // marks the product INACESSIVEL under its trimmed name; a serial that passes does not
            // restore an earlier status.
            if (!(await ValidarSerialDeInstalacaoAsync(item.SerialKey, cnpj, ct)).Sucesso)
                await _repo.AtualizarStatusProdutoAsync(item.Nome.Trim(), "INACESSIVEL", TabelaProduto.ProdutoContratado, ct);
        }
    }

    /// <summary>
    /// O serial de instalação gravado para esta máquina; vazio quando não há.
    /// </summary>
    public async Task<string> ObterSerialServidorAsync(CancellationToken ct = default)
        => await _repo.ObterSerialInstalacaoAsync(_sessao.Fingerprint, ct) ?? string.Empty;

    /// <summary>
    /// No primeiro login o servidor ainda não tem registro local, e o serial só é gravado numa
    /// linha existente: a linha é criada aqui, com o hardware da sessão.
    /// </summary>
    public async Task SalvarSerialInstalacaoAsync(string fingerprint, string serial, CancellationToken ct = default)
    {
        // An id of 0 means no row exists for the fingerprint; the new row uses the machine name as
        // its label and the type "servidor".
        if (await _repo.ObterIdWorkstationAsync(fingerprint, ct) == 0)
            await _repo.SalvarWorkstationAsync(fingerprint, _sessao.PlacaMaeId, _sessao.BiosSerial, _sessao.SystemUuid,
                Environment.MachineName, "servidor", _sessao.SistemaOperacional, serial, ct);
        else
            await _repo.SalvarSerialInstalacaoAsync(fingerprint, serial, ct);
    }

    public async Task<string> ObterSerialWorkstationAsync(CancellationToken ct = default)
        => await _repo.ObterSerialWorkstationAsync(_sessao.Fingerprint, ct) ?? string.Empty;

    public async Task<string> ObterSerialWorkstationProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default)
        => await _repo.ObterSerialWorkstationProdutoAsync(workstationId, nomeProduto, ct) ?? string.Empty;

    public Task<bool> WorkstationTemSerialProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default)
        => _repo.WorkstationTemSerialProdutoAsync(workstationId, nomeProduto, ct);

    public Task SalvarWorkstationProdutoAsync(int workstationId, string nomeProduto, string serial, CancellationToken ct = default)
        => _repo.SalvarWorkstationProdutoAsync(workstationId, nomeProduto, serial, ct);

    public Task<List<ProdutoSerialDto>> ObterSeriaisAsync(CancellationToken ct = default)
        => _repo.ObterSeriaisAsync(ct);

    public async Task<(string StatusProduto, bool ProdutoInstalado)> ObterStatusProdutoAsync(string nomeProduto, CancellationToken ct = default)
        => await _repo.ObterStatusProdutoAsync(nomeProduto, ct);

    public Task AtualizarStatusProdutoContratadoAsync(string serialKey, string nomeProduto, string status, CancellationToken ct = default)
        => _repo.AtualizarStatusProdutoContratadoAsync(serialKey, nomeProduto, status, ct);

    // ── Workstation desta máquina ─────────────────────────────────────────────

    public Task<int> ObterIdWorkstationAsync(CancellationToken ct = default)
        => _repo.ObterIdWorkstationAsync(_sessao.Fingerprint, ct);

    public async Task<ValidacaoResult> RegistrarWorkstationAsync(string rotulo, string tipo = "workstation", CancellationToken ct = default)
    {
        // No serial is passed, and repository exceptions propagate, so the result is Ok whenever
        // the call returns.
        await _repo.SalvarWorkstationAsync(_sessao.Fingerprint, _sessao.PlacaMaeId, _sessao.BiosSerial,
            _sessao.SystemUuid, rotulo, tipo, _sessao.SistemaOperacional, ct: ct);
        return ValidacaoResult.Ok();
    }

    public async Task<ValidacaoResult> AtualizarSerialWorkstationAsync(int workstationId, string serial, CancellationToken ct = default)
    {
        // Always Ok when it returns; repository failures throw instead of becoming Erro.
        await _repo.AtualizarSerialWorkstationAsync(workstationId, serial, ct);
        return ValidacaoResult.Ok();
    }

    public Task<bool> AcessoPermitidoAsync(int workstationId, CancellationToken ct = default)
        => _repo.AcessoPermitidoAsync(workstationId, ct);

    public Task<List<WorkstationDto>> ListarWorkstationsAsync(CancellationToken ct = default)
        => _repo.ListarWorkstationsAsync(ct);

    public async Task<string> ObterRotuloWorkstationAsync(int workstationId, CancellationToken ct = default)
        => await _repo.ObterRotuloWorkstationAsync(workstationId, ct) ?? string.Empty;

    public Task AtualizarRotuloWorkstationAsync(int id, string rotulo, CancellationToken ct = default)
        => _repo.AtualizarRotuloWorkstationAsync(id, rotulo, ct);

    public Task<int> ObterAdminWorkstationAsync(int workstationId, CancellationToken ct = default)
        => _repo.ObterAdminWorkstationAsync(workstationId, ct);

    public Task<int> ObterServidorWorkstationAsync(int workstationId, CancellationToken ct = default)
        => _repo.ObterServidorWorkstationAsync(workstationId, ct);

    public Task AtualizarAdminWorkstationAsync(int id, int admin, CancellationToken ct = default)
        => _repo.AtualizarAdminWorkstationAsync(id, admin, ct);

    public Task AtualizarLiberarAcessoWorkstationAsync(int id, int liberarAcesso, CancellationToken ct = default)
        => _repo.AtualizarLiberarAcessoWorkstationAsync(id, liberarAcesso, ct);

    public async Task<string> ObterVersaoUuidWorkstationAsync(int workstationId, CancellationToken ct = default)
        => await _repo.ObterVersaoUuidWorkstationAsync(workstationId, ct) ?? string.Empty;

    public Task AtualizarVersaoWorkstationAsync(int workstationId, string versaoUuid, string versaoAtual, bool releaseExibido = false, CancellationToken ct = default)
        => _repo.AtualizarVersaoWorkstationAsync(workstationId, versaoUuid, versaoAtual, releaseExibido, ct);

    // ── Favoritos ─────────────────────────────────────────────────────────────

    public Task<bool> WorkstationTemFavoritosAsync(int workstationId, CancellationToken ct = default)
        => _repo.WorkstationTemFavoritosAsync(workstationId, ct);

    public Task<List<string>> BuscarNomesFavoritosAsync(int workstationId, CancellationToken ct = default)
        => _repo.BuscarNomesFavoritosAsync(workstationId, ct);

    public Task SalvarFavoritosAsync(int workstationId, List<string> nomesFavoritos, CancellationToken ct = default)
        => _repo.SalvarFavoritosAsync(workstationId, nomesFavoritos, ct);

    // ── Credenciais lembradas (senha gravada cifrada) ─────────────────────────

    public async Task<(string? login, string? senha)?> CarregarCredenciaisLembrarAsync(CancellationToken ct = default)
    {
        var credenciais = await _repo.ObterCredenciaisLoginAsync(ct);
        // The pattern rejects a null result, meaning nothing is saved; a password encrypted under
        // another machine or user decrypts to an empty string instead of throwing.
        if (credenciais is not (var email, var senhaCriptografada)) return null;
        return (email, _criptografia.Descriptografar(senhaCriptografada));
    }

    public Task SalvarCredenciaisLembrarAsync(string email, string senha, CancellationToken ct = default)
        => _repo.SalvarCredenciaisLoginAsync(email, _criptografia.Criptografar(senha), ct);

    public Task LimparCredenciaisLembrarAsync(CancellationToken ct = default)
        => _repo.LimparCredenciaisLoginAsync(ct);

    // ── Auxiliares ────────────────────────────────────────────────────────────

    private async Task<string> ObterCnpjAsync(CancellationToken ct)
        => await _repo.ObterCnpjClienteAsync(ct) ?? string.Empty;

    /// <summary>
    /// Grava o cliente devolvido pela API no banco local, o que também o põe na sessão.
    /// </summary>
    private async Task<ValidacaoResult> AtualizarClienteAsync(ApiResponse resposta, bool preservarUltimoAcesso, CancellationToken ct)
    {
        // A refused call returns the API body as the error and leaves local data untouched.
        if (!resposta.Sucesso) return ValidacaoResult.Erro(resposta.Conteudo);

        // A successful reply that does not parse to a client, or is the literal null, becomes an
        // error rather than overwriting the local data.
        var cliente = Ler<ClienteDto>(resposta.Conteudo);
        if (cliente is null) return ValidacaoResult.Erro("Resposta inesperada do servidor de autenticação.");

        // The flag goes straight through and decides whether the last access date moves.
        await _sincronizacao.AtualizarBaseDadosLocalAsync(cliente, preservarUltimoAcesso, ct);
        return ValidacaoResult.Ok();
    }

    /// <summary>
    /// /maquina/consulta pelo servidor do cliente; Consulta é null quando a API recusa ou responde
    /// fora do contrato.
    /// </summary>
    private async Task<(ApiResponse Resposta, ConsultaResponse? Consulta)> ConsultarServidorAsync(string cnpj, CancellationToken ct)
    {
        // Asks about the client's server (type SERVER) and also sends this machine's fingerprint.
        var resposta = await _api.ConsultarMaquinaAsync(
            Json(new { cnpjCliente = cnpj, fingerprint = _sessao.Fingerprint, tipo = "SERVER" }), ct);
        // The body is parsed only on success; on failure Consulta stays null and callers use
        // Resposta.Conteudo.
        return (resposta, resposta.Sucesso ? Ler<ConsultaResponse>(resposta.Conteudo) : null);
    }

    private static ValidacaoResult Resultado(ApiResponse resposta)
        => resposta.Sucesso ? ValidacaoResult.Ok(resposta.Conteudo) : ValidacaoResult.Erro(resposta.Conteudo);

    /// <summary>
    /// The anonymous member names are already lower camelCase, so new { serialKey = "X",
    /// cnpjCliente = "1" } gives {"serialKey":"X","cnpjCliente":"1"}.
    /// </summary>
    private static string Json(object valor) => JsonSerializer.Serialize(valor, JsonOpts);

    /// <summary>
    /// An instance method so that it can log; an empty body raises JsonException and yields null,
    /// and the literal null also yields null.
    /// </summary>
    private T? Ler<T>(string conteudo) where T : class
    {
        try
        {
            return JsonSerializer.Deserialize<T>(conteudo, JsonOpts);
        }
        catch (JsonException ex)
        {
            // Only JsonException is absorbed; any other exception still reaches the caller.
            _logger.LogWarning(ex, "[VALIDACAO] Resposta da API fora do formato esperado.");
            return null;
        }
    }
}
