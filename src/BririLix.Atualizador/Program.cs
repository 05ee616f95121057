using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using BririLix.Atualizador.Helpers;
using BririLix.Atualizador.Services;

namespace BririLix.Atualizador
{
    /// <summary>
    /// Ponto de entrada do atualizador.exe. Recebe do painel (AtualizacaoDisponivelForm)
    /// --versao, --url, --tipo e --uuid e baixa o pacote da versão.
    /// </summary>
    static class Program
    {
        static async Task<int> Main(string[] args)
        {
            var argumentos = LerArgumentos(args);
            argumentos.TryGetValue("--versao", out string? versao);
            argumentos.TryGetValue("--url", out string? url);
            argumentos.TryGetValue("--tipo", out string? tipo);
            argumentos.TryGetValue("--uuid", out string? uuid);

            if (string.IsNullOrWhiteSpace(url))
            {
                Console.Error.WriteLine("Argumento --url não informado: não há pacote para baixar.");
                return 1;
            }

            LogHelper.Info($"Atualização {versao} ({tipo}) uuid {uuid}");

            try
            {
                string destino = await new DownloadService().BaixarAsync(url, new ProgressoConsole());
                Console.WriteLine($"Pacote salvo em: {destino}");
                return 0;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine($"Falha no download de {url}: {ex.Message}");
                return 2;
            }
        }

        /// <summary>Lê pares "--nome valor"; um nome sem valor fica vazio.</summary>
        static Dictionary<string, string> LerArgumentos(string[] args)
        {
            var resultado = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < args.Length; i++)
            {
                if (!args[i].StartsWith("--")) continue;
                bool temValor = i + 1 < args.Length && !args[i + 1].StartsWith("--");
                resultado[args[i]] = temValor ? args[++i] : string.Empty;
            }
            return resultado;
        }

        /// <summary>Escreve o percentual na hora em que é reportado, na ordem do download.</summary>
        sealed class ProgressoConsole : IProgress<int>
        {
            public void Report(int pct) => Console.WriteLine($"Download: {pct}%");
        }
    }
}
