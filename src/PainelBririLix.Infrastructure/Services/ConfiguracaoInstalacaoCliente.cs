using System.Runtime.Versioning;
using System.Text.Json;
using System.Text.Json.Serialization;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Infrastructure.Services;

/// <summary>
/// Lê o arquivo config.json gerado pelo instalador em modo cliente.
/// Localizado ao lado do executável.
///
/// Formato esperado (conteúdo JSON gravado em base64):
/// <code>
/// {
///   "mode": "workstation",
///   "server": {
///     "host":  "SERVIDOR",
///     "share": "COMPARTILHAMENTO"
///   },
///   "paths": {
///     "sharedRoot": "T:\\COMPARTILHAMENTO\\PASTA"
///   }
/// }
/// </code>
///
/// <para><b>Campo opcional</b> — quando presente, o serviço tenta mapear o drive
/// automaticamente usando WNetAddConnection2 P/Invoke.</para>
///
/// <para><b>Plataforma:</b> Windows-only (WNetAddConnection2 / mpr.dll).</para>
/// </summary>
[SupportedOSPlatform("windows")]
public sealed class ConfiguracaoInstalacaoCliente : IConfiguracaoInstalacao
{
    private static readonly string CaminhoConfig =
        Path.Combine(AppContext.BaseDirectory, "config.json");

    // ---- DTO privado de desserialização ----
    private sealed class ConfigJson
    {
        [JsonPropertyName("mode")]   public string?     Mode   { get; set; }
        [JsonPropertyName("server")] public ServerJson? Server { get; set; }
        [JsonPropertyName("paths")]  public PathsJson?  Paths  { get; set; }

        public sealed class ServerJson
        {
            [JsonPropertyName("host")]  public string? Host  { get; set; }
            [JsonPropertyName("share")] public string? Share { get; set; }
        }

        public sealed class PathsJson
        {
            [JsonPropertyName("sharedRoot")] public string? SharedRoot { get; set; }
        }
    }

    private static readonly JsonSerializerOptions JsonOpts = new()
    {
        PropertyNameCaseInsensitive = true,
        WriteIndented = true,
    };

    private ConfigJson? _configJson;

    public bool EhWorkstation { get; } = true;

    /// <summary>Raiz do compartilhamento. Null se toda a re-resolução falhou.</summary>
    public string? SharedRoot { get; private set; }

    /// <summary>Endereço do servidor na rede (usado para tentar o mapeamento automático).</summary>
    public string? ServerHost { get; private set; }
    public string? ServerShare { get; private set; }

    /// <summary>Preenchido quando <see cref="SharedRoot"/> é null, com o motivo legível.</summary>
    public string? ErroMapeamento { get; private set; }

    /// <summary>True quando o erro é de autenticação — sinaliza que vale a pena reaparecer com credenciais.</summary>
    public bool ErroExigeCredenciais { get; private set; }

    public ConfiguracaoInstalacaoCliente()
    {
        if (!File.Exists(CaminhoConfig))
        {
            ErroMapeamento =
                $"Arquivo de configuração não encontrado.\n\n" +
                $"Caminho esperado:\n{CaminhoConfig}\n\n" +
                $"Contate o suporte BririLix para reinstalar o cliente.";
            return;
        }

        try
        {
            // The whole file is base64 text; Trim drops the trailing newline an editor may add,
            // which Convert.FromBase64String would otherwise reject with a FormatException.
            string rawText = File.ReadAllText(CaminhoConfig).Trim();
            string json = System.Text.Encoding.UTF8.GetString(
                Convert.FromBase64String(rawText));

            var config = ParsearConfigJson(json);
            if (config is null)
            {
                ErroMapeamento = "Arquivo config.json com conteúdo inválido.";
                return;
            }

            _configJson   = config;
            SharedRoot    = NullIfEmpty(config.Paths?.SharedRoot);
            ServerHost    = NullIfEmpty(config.Server?.Host);
            ServerShare   = NullIfEmpty(config.Server?.Share);

            // Runs only after the fields above are set, since EnsureMapping reads SharedRoot,
            // ServerHost and ServerShare and may overwrite SharedRoot.
            EnsureMapping();
        }
        catch (FormatException)
        {
            ErroMapeamento = "O arquivo config.json não está em formato base64 válido.";
        }
        catch (Exception ex)
        {
            ErroMapeamento = $"Erro ao carregar configuração:\n{ex.Message}";
        }
    }

    /// <summary>
    /// Tenta novamente o fluxo de mapeamento. Usado pelo botão
    /// "Tentar conectar novamente" na página de credenciais.
    /// </summary>
    public void TentarMapearNovamente()
    {
        // A null _configJson means the constructor failed before parsing, so there is no host or
        // share to retry with and ErroMapeamento keeps its original message.
        if (_configJson is null) return;
        ErroMapeamento        = null;
        ErroExigeCredenciais  = false;
        EnsureMapping();
    }

    /// <summary>
    /// Tenta mapear o drive usando o usuário e senha informados pelo cliente na tela
    /// de credenciais. Sobrescreve credenciais salvas em cache quando aplicável.
    /// </summary>
    public void TentarMapearComCredenciais(string usuario, string senha)
    {
        if (_configJson is null) return;
        ErroMapeamento       = null;
        ErroExigeCredenciais = false;

        var mapeador = new MapeadorRedeService();

        string? letra;
        if (!string.IsNullOrWhiteSpace(SharedRoot))
        {
            // A configured drive letter is reused so the mapped path still matches sharedRoot; a
            // free letter is used only when sharedRoot is not a drive path.
            letra = ExtrairLetraDrive(SharedRoot) ?? mapeador.EncontrarLetraDisponivel();
        }
        else
        {
            // Legacy format: reuse a letter already pointing at the host before allocating a new
            // one, to avoid mapping the same server twice.
            letra = mapeador.EncontrarDriveMapeado(ServerHost ?? string.Empty)
                    ?? mapeador.EncontrarLetraDisponivel();
        }

        if (letra is null)
        {
            ErroMapeamento = "Nenhuma letra de drive disponível para mapear o servidor de rede.";
            return;
        }

        TentarMapear(mapeador, letra, usuario, senha);
    }

    // -------------------------------------------------------------------------

    private void EnsureMapping()
    {
        var mapeador = new MapeadorRedeService();

        // Quando sharedRoot é conhecido, o caminho já está completo.
        // Apenas tentar mapear o drive, não modificar.
        if (!string.IsNullOrWhiteSpace(SharedRoot))
        {
            // Tentar extrair letra do drive para mapeamento de rede
            var letra = ExtrairLetraDrive(SharedRoot);
            // UNC or other rooted paths cannot be mapped to a letter, so the only check left is
            // whether the folder is reachable; an absent folder sets the error, a present one is
            // accepted.
            if (letra is null)
            {
                // Caminho não é um drive (pode ser UNC ou absoluto local)
                if (!Directory.Exists(SharedRoot))
                    ErroMapeamento = $"Caminho de rede não acessível:\n{SharedRoot}\n\n" +
                                    $"Verifique se o servidor está ligado e acessível na rede.";
                return;
            }

            // Se drive já está mapeado e acessível, nada mais a fazer
            if (mapeador.DriveJaMapeado(letra))
            {
                // A letter can be mapped yet point at a different share or be disconnected, so the
                // folder itself is checked before accepting; otherwise the code falls through to
                // remap.
                if (Directory.Exists(SharedRoot))
                {
                    SalvarConfiguracao(); // regrava com o caminho correto
                    return;
                }
            }

            // Tentar mapear o drive
            TentarMapear(mapeador, letra);
            return;
        }

        // Formato legado: sem sharedRoot, apenas server.host
        if (string.IsNullOrWhiteSpace(ServerHost))
        {
            ErroMapeamento =
                "Configuração incompleta: 'paths.sharedRoot' e 'server.host' estão ausentes.\n\n" +
                "Contate o suporte BririLix.";
            return;
        }

        // 1. Procurar drive existente apontando para o mesmo servidor
        var letraExistente = mapeador.EncontrarDriveMapeado(ServerHost);
        if (letraExistente is not null)
        {
            // SharedRoot is replaced by the resolved path even when the check below fails, so the
            // error message shows the path that was tried.
            SharedRoot = DeterminarSharedRoot(letraExistente);
            if (!Directory.Exists(SharedRoot))
            {
                ErroMapeamento =
                    $"Servidor já mapeado em {letraExistente}, mas a pasta não foi encontrada:\n{SharedRoot}\n\n" +
                    $"Verifique a configuração com o suporte BririLix.";
                return;
            }
            SalvarConfiguracao();
            return;
        }

        // 2. Alocar letra disponível e tentar mapear
        var letraLivre = mapeador.EncontrarLetraDisponivel();
        if (letraLivre is null)
        {
            ErroMapeamento = "Nenhuma letra de drive disponível para mapear o servidor de rede.";
            return;
        }

        TentarMapear(mapeador, letraLivre);
    }

    private void TentarMapear(
        MapeadorRedeService mapeador,
        string letraDrive,
        string? usuario = null,
        string? senha = null)
    {
        if (string.IsNullOrWhiteSpace(ServerHost))
        {
            ErroMapeamento =
                $"O drive {letraDrive} não está mapeado e o endereço do servidor não está configurado (server.host ausente).\n\n" +
                $"Contate o suporte BririLix.";
            return;
        }

        var (sucesso, codigo, descricao) = mapeador.MapearDrive(
            ServerHost, letraDrive, usuario, senha);

        if (!sucesso)
        {
            // Only the codes in ErrosDeAutenticacao make the UI offer the credentials page; every
            // other failure is shown as a plain connection error.
            ErroExigeCredenciais = MapeadorRedeService.ErrosDeAutenticacao.Contains(codigo);
            if (ErroExigeCredenciais)
            {
                // A null user means the attempt used the session's own credentials, so the message
                // asks for authentication instead of reporting wrong ones.
                ErroMapeamento = usuario is null
                    ? $"O recurso de rede exige autenticação:\n{ServerHost}"
                    : $"Usuário ou senha inválidos para:\n{ServerHost}\n\nVerifique as credenciais e tente novamente.";
            }
            else
            {
                ErroMapeamento =
                    $"Não foi possível conectar ao servidor.\n\n" +
                    $"Servidor : {ServerHost}\n" +
                    $"Drive    : {letraDrive}\n\n{descricao}";
            }
            return;
        }

        // Mapping succeeded, but the share may be the host root or the installation folder itself;
        // the resolver decides which by looking for the marker folder.
        SharedRoot = DeterminarSharedRoot(letraDrive);
        if (!Directory.Exists(SharedRoot))
        {
            ErroMapeamento =
                $"Conexão estabelecida, mas a pasta não foi encontrada:\n{SharedRoot}\n\n" +
                $"Verifique a configuração com o suporte BririLix.";
            return;
        }

        SalvarConfiguracao();
    }

    // -------------------------------------------------------------------------

    private void SalvarConfiguracao()
    {
        // Nothing to write when parsing failed, which also keeps a broken file from being
        // overwritten with an empty object.
        if (_configJson is null) return;
        try
        {
            _configJson.Paths ??= new ConfigJson.PathsJson();
            _configJson.Paths.SharedRoot = SharedRoot;
            // Written back in the same base64 form it was read in, so the next start decodes it
            // the same way; WriteIndented only affects the JSON inside.
            string json = JsonSerializer.Serialize(_configJson, JsonOpts);
            string saida = Convert.ToBase64String(
                System.Text.Encoding.UTF8.GetBytes(json));
            File.WriteAllText(CaminhoConfig, saida);
        }
        catch { /* melhor esforço — config local, não crítica */ }
    }

    /// <summary>
    /// Desserializa o JSON de config; se falhar por backslash não escapado (\T, \S, etc.
    /// dentro de strings — comum em config.json gerado por scripts), tenta novamente
    /// com \ convertido para \\ antes de parsear.
    /// </summary>
    private static ConfigJson? ParsearConfigJson(string json)
    {
        try
        {
            return JsonSerializer.Deserialize<ConfigJson>(json, JsonOpts);
        }
        catch (JsonException)
        {
            // Doubling every backslash also doubles ones that were already escaped, e.g. "T:\\X"
            // becomes "T:\\\\X"; a second JsonException here propagates to the constructor.
            var jsonCorrigido = json.Replace("\\", "\\\\");
            return JsonSerializer.Deserialize<ConfigJson>(jsonCorrigido, JsonOpts);
        }
    }

    /// <summary>Delegação para ResolvedorSharedRoot — mantida para compatibilidade com chamadores internos.</summary>
    private string DeterminarSharedRoot(string letraDrive)
    {
        // Turns "T:", "T:\" or "t:/" into "T:\" before resolving; the case of the letter is kept
        // as given.
        var letra = letraDrive.TrimEnd('\\', '/').TrimEnd(':') + ":\\";
        return ResolvedorSharedRoot.Resolver(letra, ServerShare, Directory.Exists);
    }

    private static string? ExtrairLetraDrive(string caminho)
    {
        // Verifica se começa com "X:\" ou "X:/" ou apenas "X:"
        if (caminho.Length >= 2 && char.IsLetter(caminho[0]) && caminho[1] == ':')
            return caminho[..2].ToUpperInvariant();
        return null;
    }

    private static string? NullIfEmpty(string? s) =>
        string.IsNullOrWhiteSpace(s) ? null : s;
}
