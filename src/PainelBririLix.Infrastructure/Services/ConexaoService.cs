/*
 * Stores connection records through the repository and mirrors them into pipe-delimited text
 * files. Each save or delete rewrites the BuddyWin config.txt from the full stored list, so the
 * file follows the repository. Write errors there are logged, not thrown. The PortalRH config
 * holds one ORIGEM and one DESTINO connection, parsed by ParsePipe and written with the same
 * content to two locations. MapDto and MapEntidade copy fields one to one.
 */
using System.IO; using System.Text; using System.Linq;
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Interfaces;
namespace PainelBririLix.Infrastructure.Services
{
    public sealed class ConexaoService : IConexaoService
    {
        private readonly IConexaoRepository _repo;
        private readonly IResolvedorDiretorios _diretorios;
        private readonly ILogger<ConexaoService> _logger;

        public ConexaoService(IConexaoRepository repo, IResolvedorDiretorios diretorios,
                              ILogger<ConexaoService> logger)
        { _repo = repo; _diretorios = diretorios; _logger = logger; }
        /// <summary>
        /// These paths are recomputed from DiretorioBuddyWin on every access.
        /// </summary>
        private string PastaFormularios     => Path.Combine(_diretorios.DiretorioBuddyWin, "Formularios");
        private string ConfigPortalRH     => Path.Combine(PastaFormularios, "config.txt");
        private string ConfigPortalRHTray => Path.Combine(PastaFormularios, "FormulariosTray", "config.txt");
        private string ConfigBuddyWin     => Path.Combine(_diretorios.DiretorioBuddyWin, "config.txt");
        public async Task<List<ConexaoDto>> ListarAsync(CancellationToken ct = default)
        {
            var entidades = await _repo.ListarAsync(ct);
            return entidades.Select(MapDto).ToList();
        }
        public async Task<int> SalvarAsync(ConexaoDto dto, CancellationToken ct = default)
        {
            var entidade = MapEntidade(dto);
            int id;
            // Id 0 means a new record and the repository's id is returned; any other id updates
            // and returns that id.
            if (dto.Id == 0) id = await _repo.InserirAsync(entidade, ct);
            else { await _repo.AtualizarAsync(entidade, ct); id = dto.Id; }
            // The config is regenerated after either branch so the file reflects the change.
            await GerarConfigTxtAsync(ct);
            return id;
        }

        public async Task ExcluirAsync(int id, CancellationToken ct = default)
        {
            await _repo.ExcluirAsync(id, ct);
            await GerarConfigTxtAsync(ct);
        }

        /// <summary>
        /// Writes one line per stored connection; an empty list writes an empty file. A listing
        /// failure propagates, but any write failure is only logged, including cancellation during
        /// the write.
        /// </summary>
        public async Task GerarConfigTxtAsync(CancellationToken ct = default)
        {
            var conexoes = await _repo.ListarAsync(ct);
            var sb = new StringBuilder();
            foreach (var c in conexoes)
                sb.AppendLine($"|server={c.Servidor}|porta={c.Porta}|usuario={c.Usuario}|senha={c.Senha}|bancodados={c.BancoDados}|driver=1|");
            try
            {
                Directory.CreateDirectory(_diretorios.DiretorioBuddyWin);
                await File.WriteAllTextAsync(ConfigBuddyWin, sb.ToString(), Encoding.UTF8, ct);
                _logger.LogDebug("[CONEXAO] config.txt gerado em {Caminho}.", ConfigBuddyWin);
            }
            catch (Exception ex)
            {
                _logger.LogWarning(ex, "[CONEXAO] Falha ao gravar config.txt em {Caminho}.", ConfigBuddyWin);
            }
        }
        public (ConexaoPortalRHDto Origem, ConexaoPortalRHDto Destino) LerPortalRH()
        {
            // A missing file yields two empty DTOs.
            if (!File.Exists(ConfigPortalRH))
                return (new ConexaoPortalRHDto(), new ConexaoPortalRHDto());

            var linhas = File.ReadAllLines(ConfigPortalRH);
            ConexaoPortalRHDto? origem = null, destino = null;

            foreach (var linha in linhas)
            {
                var p = ParsePipe(linha);

                // Lines without a conexao key are skipped.
                if (!p.TryGetValue("conexao", out var tipo)) continue;

                // A missing porta defaults to "5432"; other missing fields become empty.
                var dto = new ConexaoPortalRHDto
                {
                    Servidor  = p.GetValueOrDefault("server",   string.Empty),
                    Porta     = p.GetValueOrDefault("porta",    "5432"),
                    Usuario   = p.GetValueOrDefault("usuario",  string.Empty),
                    Senha     = p.GetValueOrDefault("senha",    string.Empty),
                    BancoDados= p.GetValueOrDefault("bancodados", string.Empty)
                };

                // A type other than ORIGEM or DESTINO is ignored, and a later line of the same
                // type replaces an earlier one.
                if (tipo.Equals("ORIGEM",  StringComparison.OrdinalIgnoreCase)) origem  = dto;
                if (tipo.Equals("DESTINO", StringComparison.OrdinalIgnoreCase)) destino = dto;
            }

            return (origem ?? new ConexaoPortalRHDto(), destino ?? new ConexaoPortalRHDto());
        }

        public void SalvarPortalRH(ConexaoPortalRHDto origem, ConexaoPortalRHDto destino)
        {
            var conteudo = FormatarPortalRH(origem, destino);
            // No error handling: if the first write throws, the tray copy is not written.
            GravarArquivo(ConfigPortalRH, conteudo);
            GravarArquivo(ConfigPortalRHTray, conteudo);
        }

        private static string FormatarPortalRH(ConexaoPortalRHDto o, ConexaoPortalRHDto d)
        {
            var sb = new StringBuilder();
            sb.AppendLine($"|conexao=ORIGEM|server={o.Servidor}|porta={o.Porta}|usuario={o.Usuario}|senha={o.Senha}|bancodados={o.BancoDados}|driver=1|");
            sb.AppendLine($"|conexao=DESTINO|server={d.Servidor}|porta={d.Porta}|usuario={d.Usuario}|senha={d.Senha}|bancodados={d.BancoDados}|driver=1|");
            return sb.ToString();
        }

        private static void GravarArquivo(string caminho, string conteudo)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(caminho)!);
            File.WriteAllText(caminho, conteudo, Encoding.UTF8);
        }

        private static Dictionary<string, string> ParsePipe(string linha)
        {
            var dict = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            // Outer pipes, spaces and line breaks are trimmed before splitting, so
            // "|server=db|porta=5432|" yields server=db and porta=5432.
            var partes = linha.Trim('|', ' ', '\r', '\n').Split('|');
            foreach (var parte in partes)
            {
                // Split at the first '=', so values may contain '='. Parts with no '=' or a
                // leading '=' are skipped, duplicate keys keep the last value, and keys match
                // case-insensitively.
                var eq = parte.IndexOf('=');
                if (eq > 0) dict[parte[..eq].Trim()] = parte[(eq + 1)..].Trim();
            }
            return dict;
        }
        private static ConexaoDto MapDto(Conexao c) => new()
        {
            Id = c.Id, TipoConexao = c.TipoConexao, Descricao = c.Descricao,
            Servidor = c.Servidor, Porta = c.Porta, Usuario = c.Usuario, Senha = c.Senha, BancoDados = c.BancoDados
        };
        private static Conexao MapEntidade(ConexaoDto dto) => new()
        {
            Id = dto.Id, TipoConexao = dto.TipoConexao, Descricao = dto.Descricao,
            Servidor = dto.Servidor, Porta = dto.Porta, Usuario = dto.Usuario, Senha = dto.Senha, BancoDados = dto.BancoDados
        };
    }
}
