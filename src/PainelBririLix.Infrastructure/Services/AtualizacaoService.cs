/*
 * Works out where a product update comes from, downloads it with progress, and prepares the
 * folders and processes around running the product silently. ResolverUrlDownloadAsync sends names
 * that match a fixed keyword set (the same set EhProdutoTratamentoEspecial tests) to fixed
 * packages and directories. Any other name is looked up in a text catalog fetched from the
 * configured downloads base. The catalog fetch and BaixarArquivoAsync both pass their address
 * through ExigirHttps. The two database checks open a fresh connection per call and read the
 * versao and conexao tables.
 */
using Dapper;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.Services;
using PainelBririLix.Infrastructure.Data;
using PainelBririLix.Infrastructure.Http;
using System.Collections.Generic;
using System.Linq;
namespace PainelBririLix.Infrastructure.Services
{
    public sealed class AtualizacaoService : IAtualizacaoService
    {
        private readonly IDbConnectionFactory _db;
        private readonly IResolvedorDiretorios _diretorios;
        /// <summary>
        /// The trailing slash is trimmed because every path appended below starts with "/"; a base
        /// ending in "/" would otherwise give "//downloads.txt".
        /// </summary>
        private readonly string _urlDownloads;

        public AtualizacaoService(IDbConnectionFactory db, IResolvedorDiretorios diretorios, IOptions<BririLixApiOptions> api)
        { _db = db; _diretorios = diretorios; _urlDownloads = api.Value.UrlDownloads.TrimEnd('/'); }

        /// <summary>
        /// Only the first row returned is read; no rows, a null or a blank tipo_atualizacao all
        /// give false.
        /// </summary>
        public async Task<bool> AtualizacaoEmAndamentoAsync(CancellationToken ct = default)
        {
            using var conn = _db.CreateConnection();
            var tipo = await conn.ExecuteScalarAsync<string>(
                new CommandDefinition("SELECT tipo_atualizacao FROM versao LIMIT 1", cancellationToken: ct));
            return !string.IsNullOrWhiteSpace(tipo);
        }

        /// <summary>
        /// True when the conexao table has at least one row.
        /// </summary>
        public async Task<bool> HaConexoesConfiguradasAsync(CancellationToken ct = default)
        {
            using var conn = _db.CreateConnection();
            var qtd = await conn.ExecuteScalarAsync<int>(new CommandDefinition("SELECT COUNT(*) FROM conexao", cancellationToken: ct));
            return qtd > 0;
        }

        public async Task<(string Url, string DiretorioExtracao)> ResolverUrlDownloadAsync(
            string nomeProduto, string caminhoInstalacao, CancellationToken ct = default)
        {
            // Spaces are removed, then RemoverAcentos and lower-casing are applied, so a name like
            // "Portal RH" matches "portalrh".
            var nomeNorm = Application.Helpers.TextoUtil.RemoverAcentos(nomeProduto.Replace(" ", string.Empty)).ToLowerInvariant();
            // The checks run in this order and the first match wins, so a name containing both
            // "administrativo" and "portalrh" gets the administrativo package.
            if (nomeNorm.Contains("administrativo")) return (_urlDownloads + "/downloads/buddyweb/BuddywebAdministrativoUpdate.exe", _diretorios.DiretorioBuddyWeb);
            if (nomeNorm.Contains("frentedecaixa") || nomeNorm.Contains("frentecaixa")) return (_urlDownloads + "/downloads/buddyweb/BuddywebFrenteCaixaUpdate.exe", _diretorios.DiretorioBuddyWeb);
            if (nomeNorm.Contains("buddywebclient") || nomeNorm.Contains("nf-e")) return (_urlDownloads + "/downloads/buddyweb/BuddywebClientUpdate.exe", _diretorios.DiretorioBuddyWeb);
            if (nomeNorm.Contains("portalrh")) return (_urlDownloads + "/downloads/FormulariosUpdate.exe", _diretorios.DiretorioBuddyWin);
            // Fallback: the lookup key is only the first space-separated word of the original
            // name, normalised the same way; "Xyz Gestao" searches for "xyz".
            var dirExtracao = _diretorios.ResolverPastaExtracao(caminhoInstalacao);
            var chave = Application.Helpers.TextoUtil.RemoverAcentos(nomeProduto.Split(' ')[0]).ToLowerInvariant();
            using var http = new HttpClient { Timeout = TimeSpan.FromSeconds(30) };
            // The catalog is fetched on every call with a 30-second limit; a non-success status
            // makes GetStringAsync throw.
            var conteudo = await http.GetStringAsync(ExigirHttps(_urlDownloads + UrlCatalogoTxt), ct);
            foreach (var linha in conteudo.Split('\n', StringSplitOptions.RemoveEmptyEntries))
            {
                // Trim drops the '\r' left by CRLF lines; fields are separated by "<*>". A line
                // needs at least three fields, field 1 equal to "true" ignoring case, and field 2
                // containing the key. The first such line wins, so "a<*>true<*>Xyz.exe" with key
                // "xyz" yields base + "/downloads/Xyz.exe".
                var campos = linha.Trim().Split("<*>", StringSplitOptions.None);
                if (campos.Length > 2 && string.Equals(campos[1].Trim(), "true", StringComparison.OrdinalIgnoreCase)
                    && Application.Helpers.TextoUtil.RemoverAcentos(campos[2]).ToLowerInvariant().Contains(chave))
                {
                    return (_urlDownloads + UrlBaseProdutos + campos[2].Trim(), dirExtracao);
                }
            }
            // Reached when no catalog line qualifies, including an empty catalog.
            throw new InvalidOperationException($"Produto '{nomeProduto}' não encontrado no catálogo de downloads.");
        }

        /// <summary>
        /// Must list the same keywords as the fixed branches of ResolverUrlDownloadAsync; keep both
        /// in step when adding a product.
        /// </summary>
        public bool EhProdutoTratamentoEspecial(string nomeProduto)
        {
            var n = Application.Helpers.TextoUtil.RemoverAcentos(nomeProduto.Replace(" ", string.Empty)).ToLowerInvariant();
            return n.Contains("administrativo") || n.Contains("frentedecaixa") || n.Contains("frentecaixa")
                || n.Contains("buddywebclient") || n.Contains("nf-e") || n.Contains("portalrh");
        }

        private const string UrlBaseProdutos = "/downloads/";
        private const string UrlCatalogoTxt = "/downloads.txt";

        // O catálogo e os pacotes vêm sem hash: HTTP puro só é aceito em loopback (a API local).
        private static string ExigirHttps(string url) =>
            Uri.TryCreate(url, UriKind.Absolute, out var uri) && uri.Scheme == Uri.UriSchemeHttp && !uri.IsLoopback
                ? throw new InvalidOperationException($"Endereço de download sem HTTPS recusado: {url}") : url;
    
        /// <summary>
        /// ResponseHeadersRead streams the body in 80 KB chunks instead of buffering it, and
        /// File.Create overwrites any existing file. With Content-Length, progress is
        /// read*100/total, held at 99 until the loop ends; 50 MB of 100 MB reports 50. Without it,
        /// one point is reported per 200 KiB read, so 1 MiB gives 1048576/204800 = 5. 100 is
        /// reported only after the last chunk.
        /// </summary>
        public async Task BaixarArquivoAsync(string url, string arquivoDestino, IProgress<int> progresso, CancellationToken ct = default)
        {
            using var http = new HttpClient { Timeout = TimeSpan.FromMinutes(60) };
            using var response = await http.GetAsync(ExigirHttps(url), HttpCompletionOption.ResponseHeadersRead, ct);
            response.EnsureSuccessStatusCode();
            var totalBytes = response.Content.Headers.ContentLength ?? 0;
            await using var stream = await response.Content.ReadAsStreamAsync(ct);
            await using var fs = File.Create(arquivoDestino);
            var buffer = new byte[81920]; long lido = 0; int bytesLidos;
            while ((bytesLidos = await stream.ReadAsync(buffer, ct)) > 0)
            {
                await fs.WriteAsync(buffer.AsMemory(0, bytesLidos), ct);
                lido += bytesLidos;
                var pct = totalBytes > 0 ? (int)(lido * 100 / totalBytes) : Math.Min((int)(lido / (200 * 1024)), 99);
                progresso?.Report(Math.Min(pct, 99));
            }
            progresso?.Report(100);
        }

        /// <summary>
        /// For each name, kills only the matching processes whose main module path starts with
        /// diretorioBuddyWin, waiting up to 5 seconds each. Errors reading a module or killing a
        /// process are swallowed per process, and lookup errors per name. Each Process object is
        /// disposed.
        /// </summary>
        public void FecharProcessosBuddyWin(IEnumerable<string> nomesExe, string diretorioBuddyWin)
        {
            foreach (var nome in nomesExe)
            {
                try
                {
                    foreach (var p in System.Diagnostics.Process.GetProcessesByName(nome))
                    {
                        try { if (p.MainModule?.FileName.StartsWith(diretorioBuddyWin, StringComparison.OrdinalIgnoreCase) == true) { p.Kill(); p.WaitForExit(5000); } }
                        catch { } finally { p.Dispose(); }
                    }
                }
                catch { }
            }
        }

        public void GravarConfigAgente(string diretorioExtracao, Application.DTOs.ConexaoDto conexao)
        {
            // Same pipe layout as the lines ConexaoService writes, but a single connection,
            // overwriting config_agente.txt and encoded in Latin1 rather than UTF-8.
            var conteudo = $"|server={conexao.Servidor}|porta={conexao.Porta}|usuario={conexao.Usuario}|senha={conexao.Senha}|bancodados={conexao.BancoDados}|driver=1|";
            var caminho = Path.Combine(diretorioExtracao, "config_agente.txt");
            File.WriteAllText(caminho, conteudo, System.Text.Encoding.Latin1);
        }

        /// <summary>
        /// For each of the three DLLs, the x86 subfolder of DiretorioPainel is tried before
        /// DiretorioPainel itself. A DLL found in neither is skipped, an existing destination file
        /// is never overwritten, and copy errors are ignored per file.
        /// </summary>
        public void CopiarDllsSQLite(string diretorioDestino)
        {
            if (string.IsNullOrWhiteSpace(diretorioDestino)) return;
            var origens = new[] { Path.Combine(_diretorios.DiretorioPainel, "x86"), _diretorios.DiretorioPainel };
            foreach (var dll in new[] { "SQLite.Interop.dll", "sqlite.dll", "sqlite3.dll" })
            {
                var origem = origens.Select(pasta => Path.Combine(pasta, dll)).FirstOrDefault(File.Exists);

                if (origem is null) continue;
                try
                {
                    Directory.CreateDirectory(diretorioDestino);
                    var destino = Path.Combine(diretorioDestino, dll);
                    if (!File.Exists(destino)) File.Copy(origem, destino);
                }
                catch { }
            }
        }

        public async Task ChamarBuddyWinSilenciosoAsync(string executavel,
                                                        bool noBkp, bool noVacuum,
                                                        CancellationToken ct = default)
        {
            // Switches are appended with no spaces; noBkp alone gives
            // "/silenciosa/acessopainel/nobkp".
            var args = new System.Text.StringBuilder("/silenciosa/acessopainel");
            if (noBkp) args.Append("/nobkp");
            if (noVacuum) args.Append("/novacuum");
            var psi = new System.Diagnostics.ProcessStartInfo(executavel, args.ToString())
            {
                WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden,
                UseShellExecute = false,
                WorkingDirectory = Path.GetDirectoryName(executavel) ?? string.Empty
            };
            using var proc = System.Diagnostics.Process.Start(psi)
                ?? throw new InvalidOperationException("Falha ao iniciar o processo do produto.");
            // The token passed to Task.Run only matters before the wait starts; once running,
            // cancelling neither stops the wait nor kills the process.
            await Task.Run(() => proc.WaitForExit(), ct);
        }
    }
}
