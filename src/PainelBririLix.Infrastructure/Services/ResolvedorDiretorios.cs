using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Configuration;

namespace PainelBririLix.Infrastructure.Services;

/// <summary>
/// Implementa IResolvedorDiretorios centralizando a resolução de caminhos.
///
/// Caminho da raiz em modo normal: derivado de CaminhoExecutavel subindo até
/// encontrar a pasta "BririLix" na hierarquia, que passa a ser a raiz.
/// Ex: "C:\BririLix\PainelBririLix\painelBririLix.exe" → "C:\BririLix"
///
/// Caminho da raiz em modo cliente: lida diretamente de ConfiguracaoInstalacao.SharedRoot.
/// </summary>
public sealed class ResolvedorDiretorios : IResolvedorDiretorios
{
    private readonly string _raizServidor;
    private readonly ILogger<ResolvedorDiretorios> _logger;

    public ResolvedorDiretorios(
        IOptions<AppCaminhoOptions> options,
        ILogger<ResolvedorDiretorios> logger,
        IConfiguracaoInstalacao configuracao)
    {
        ArgumentNullException.ThrowIfNull(options);
        ArgumentNullException.ThrowIfNull(logger);
        ArgumentNullException.ThrowIfNull(configuracao);

        _logger = logger;

        // Modo cliente: usa SharedRoot do arquivo de configuração
        _raizServidor = configuracao.EhWorkstation && !string.IsNullOrWhiteSpace(configuracao.SharedRoot)
            ? configuracao.SharedRoot
            : ResolverRaizServidor(options.Value.CaminhoExecutavel);
    }

    public string RaizServidor => _raizServidor;

    public string DiretorioPainel => Path.Combine(_raizServidor, "PainelBririLix");
    public string DiretorioDownloads => Path.Combine(DiretorioPainel, "Downloads");
    public string DiretorioBuddyWin => Path.Combine(_raizServidor, "BuddyWin");
    public string DiretorioBuddyWeb => Path.Combine(_raizServidor, "BuddyWeb");
    public string CaminhoBancoDados => Path.Combine(DiretorioPainel, "coff.dat");

    public string ResolverPastaExtracao(string caminhoInstalacao)
    {
        if (string.IsNullOrWhiteSpace(caminhoInstalacao))
            return DiretorioBuddyWin;

        // DriveInfo.Name retorna com barra invertida ("E:\"), Path.Combine(raiz, "")
        // trunca os separadores e produz "E:BuddyWin" — inválido. Usar raiz limpa.
        var raiz  = Path.GetPathRoot(caminhoInstalacao) ?? string.Empty;
        // Example: "E:\Apps\BuddyWeb\bin" splits into Apps, BuddyWeb, bin; the first known folder
        // wins, giving raiz\BuddyWeb.
        var partes = caminhoInstalacao[raiz.Length..]
            .Split(Path.DirectorySeparatorChar)
            .Where(s => !string.IsNullOrWhiteSpace(s))
            .ToArray();

        var pastasConhecidas = new[] { "BuddyWin", "BuddyWeb", "PainelBririLix" };
        foreach (var seg in partes)
        {
            if (Array.Exists(pastasConhecidas, c => c.Equals(seg, StringComparison.OrdinalIgnoreCase)))
                return Path.Combine(_raizServidor, seg);
        }

        // No known folder: only the first segment is kept, so "E:\Outros\x" becomes raiz\Outros.
        return partes.Length > 0 ? Path.Combine(_raizServidor, partes[0]) : DiretorioBuddyWin;
    }

    /// <summary>
    /// Resolve um caminho relativo contra DiretorioBuddyWin.
    /// Caminhos com letra de drive são mantidos como estão; um prefixo legado
    /// com o nome da pasta BuddyWin é removido antes de combinar.
    /// </summary>
    public string ResolverCaminhoAbsoluto(string caminho)
    {
        if (string.IsNullOrWhiteSpace(caminho))
            return caminho;

        // Caminho absoluto com drive: retorna como está
        if (caminho.Length >= 2 && caminho[1] == ':')
            return caminho;

        // Caminho relativo: se começa com o nome da pasta BuddyWin (legado),
        // remove esse prefixo antes de ancorar em DiretorioBuddyWin
        var pastaBuddyWin = Path.GetFileName(DiretorioBuddyWin.TrimEnd(Path.DirectorySeparatorChar));
        var caminhoNormalizado = caminho.TrimStart(Path.DirectorySeparatorChar);
        if (caminhoNormalizado.StartsWith(pastaBuddyWin + Path.DirectorySeparatorChar,
            StringComparison.OrdinalIgnoreCase))
        {
            // Example: "BuddyWin\favicons\a.ico" becomes "favicons\a.ico", so the folder is not
            // doubled under DiretorioBuddyWin.
            caminhoNormalizado = caminhoNormalizado[(pastaBuddyWin.Length + 1)..];
        }

        // Caminho relativo legítimo (ex: favicons\admin\admin.ico)
        return Path.Combine(DiretorioBuddyWin, caminhoNormalizado);
    }

    /// <summary>
    /// Mapeia um código de produto para o caminho absoluto do executável
    /// usando o catálogo de produtos contratados. Fallback: caminho relativo
    /// da instalação ancorado em DiretorioBuddyWin.
    /// </summary>
    public string MapeaOCaminhoDoExecutavel(string codigoProduto, IEnumerable<ProdutoDto> produtosContratados)
    {
        if (string.IsNullOrWhiteSpace(codigoProduto))
            return string.Empty;

        var produto = produtosContratados.FirstOrDefault(p =>
            string.Equals(p.CodigoProduto, codigoProduto, StringComparison.OrdinalIgnoreCase));

        if (produto is null || string.IsNullOrWhiteSpace(produto.CaminhoInstalacao))
            return string.Empty;

        // Normaliza o CaminhoInstalacao: remove a raiz de drive (rooted path do SO)
        var raizInstalacao = Path.GetPathRoot(produto.CaminhoInstalacao) ?? string.Empty;
        var caminhoRelativo = produto.CaminhoInstalacao[raizInstalacao.Length..]
            .TrimStart(Path.DirectorySeparatorChar);

        var partes = caminhoRelativo
            .Split(Path.DirectorySeparatorChar)
            .Where(s => !string.IsNullOrWhiteSpace(s))
            .ToArray();

        // Encontra o índice de BuddyWin ou BuddyWeb na hierarquia
        var pastasRaiz = new[] { "BuddyWin", "BuddyWeb" };
        for (int i = 0; i < partes.Length; i++)
        {
            if (Array.Exists(pastasRaiz, c => c.Equals(partes[i], StringComparison.OrdinalIgnoreCase)))
                return Path.Combine(_raizServidor, string.Join(Path.DirectorySeparatorChar, partes[i..]));
        }

        // Caminho relativo que não passa por BuddyWin/BuddyWeb → ancora em DiretorioBuddyWin
        return Path.Combine(DiretorioBuddyWin, caminhoRelativo);
    }

    internal static string ResolverRaizServidor(string caminhoExe)
    {
        var exe = caminhoExe.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);

        // Caminho padrão: ...\BririLix\PainelBririLix\painelBririLix.exe
        // -> raiz do servidor = ...\BririLix (ocorrência mais interna)
        var separador = Path.DirectorySeparatorChar.ToString();
        // Splits only on the platform separator, so forward slashes in the configured path are not
        // treated as boundaries.
        var segmentos = exe.Split(Path.DirectorySeparatorChar);
        // The search goes from the end, so the innermost "BririLix" folder is the root when the
        // name appears more than once.
        for (var i = segmentos.Length - 1; i >= 0; i--)
        {
            if (segmentos[i].Equals("BririLix", StringComparison.OrdinalIgnoreCase))
                return string.Join(separador, segmentos.Take(i + 1));
        }

        // Último fallback: se exe está em algo como C:\app\, pai é C:\
        return Directory.GetParent(exe)?.FullName ?? exe;
    }
}

/// <summary>
/// Resolve o caminho completo de <c>sharedRoot</c> combinando o drive mapeado
/// com o nome do share e distinguindo o formato padrão da topologia de dois servidores:
///
/// • Formato padrão (mesmo servidor): drive mapeado aponta direto para a pasta do BririLix
///   (ex.: <c>T:\</c> == pasta da instalação). Retorna o drive mapeado sem combinar com o share.
/// • Formato de dois servidores: drive aponta para a raiz do file-host
///   e a pasta do BririLix é o sub-diretório do share (ex.: <c>T:\COMPARTILHAMENTO</c>).
///   Retorna <c>drive + share</c>.
///
/// A distinção é feita verificando se o caminho candidato contém o marcador de identidade
/// <c>PainelBririLix</c> — se o drive já for a pasta do BririLix, a sub-pasta com
/// esse nome está nele; se for a raiz do host, ela está sob o share.
/// </summary>
public static class ResolvedorSharedRoot
{
    // Marcador de identidade da pasta do BririLix em qualquer distribuição
    private const string MarcadorPainel = "PainelBririLix";

    /// <summary>
    /// Resolve o <c>sharedRoot</c> correto a partir do drive mapeado e, opcionalmente,
    /// do share configurado no <c>config.json</c>.
    /// </summary>
    /// <param name="baseRaiz">Caminho raiz do drive mapeado (ex.: <c>T:\</c>).</param>
    /// <param name="share">Nome do share configurado (ex.: <c>COMPARTILHAMENTO</c>), ou <c>null</c>.</param>
    /// <param name="existeDiretorio">
    /// Função de verificação de existência de diretório — injetada para testabilidade.
    /// Normalmente <c>Directory.Exists</c>.
    /// </param>
    /// <returns>
    /// O caminho completo de <c>sharedRoot</c>. Se nenhum candidato contiver o marcador,
    /// retorna o caminho baseado em drive sem combinar com o share (comportamento conservador).
    /// </returns>
    public static string Resolver(string baseRaiz, string? share, Func<string, bool> existeDiretorio)
    {
        ArgumentException.ThrowIfNullOrWhiteSpace(baseRaiz);
        ArgumentNullException.ThrowIfNull(existeDiretorio);

        var normalizado = NormalizarRaiz(baseRaiz);

        foreach (var candidato in Candidatos(normalizado, share))
        {
            // The standard candidate is tried first, so if both contain the marker the drive root
            // wins over drive plus share.
            if (existeDiretorio(Path.Combine(candidato, MarcadorPainel)))
                return candidato;
        }

        // Nenhum candidato contém o marcador — usa drive sem combinar (formato padrão)
        return normalizado;
    }

    private static IEnumerable<string> Candidatos(string baseRaiz, string? share)
    {
        yield return baseRaiz; // standard format: drive IS the installation folder
        if (!string.IsNullOrWhiteSpace(share))
            yield return Path.Combine(baseRaiz, share); // 2-server format: drive is file-host root
    }

    /// <summary>
    /// Normaliza a raiz de um drive letter para o formato canônico do .NET.
    /// "T:" → "T:\"; "T:\" e "T:/" → "T:\"; caminhos UNC e letras multi-char ficam inalterados.
    /// </summary>
    private static string NormalizarRaiz(string caminho)
    {
        var limpo = caminho.TrimEnd('\\', '/');
        // Only a bare "X:" gets a separator; "T:" becomes "T:\", while UNC paths only lose their
        // trailing separators.
        return limpo.Length == 2 && limpo[1] == ':'
            ? limpo + Path.DirectorySeparatorChar
            : limpo;
    }
}
