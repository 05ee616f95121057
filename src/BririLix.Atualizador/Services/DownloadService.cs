/*
 * Downloads a file from a URL into a fixed path under the user's temp folder, streaming it in 80
 * KB chunks and reporting whole-number percentages through IProgress. The method creates the
 * folder, starts the request, copies the body chunk by chunk to disk while tracking bytes read,
 * logs the size and returns the saved path. Each call overwrites the same pacote.zip.
 */
using System;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using BririLix.Atualizador.Helpers;

namespace BririLix.Atualizador.Services
{
    /// <summary>
    /// Faz o download do pacote .zip com suporte a IProgress (0-100%).
    /// Salva em TEMP para não contaminar a pasta de instalação.
    /// </summary>
    class DownloadService
    {
        private readonly HttpClient _http = new() { Timeout = TimeSpan.FromMinutes(15) };

        public async Task<string> BaixarAsync(string url, IProgress<int> progresso, CancellationToken ct = default)
        {
            // Pasta temporária dedicada
            string pastaTemp = System.IO.Path.Combine(
                System.IO.Path.GetTempPath(), "BririLixUpdate");
            System.IO.Directory.CreateDirectory(pastaTemp);

            string destino = System.IO.Path.Combine(pastaTemp, "pacote.zip");

            LogHelper.Info($"Iniciando download: {url}");

            // ResponseHeadersRead returns as soon as headers arrive, so the body is not buffered
            // in memory and can be copied with progress.
            using var response = await _http.GetAsync(
                url, HttpCompletionOption.ResponseHeadersRead, ct).ConfigureAwait(false);

            response.EnsureSuccessStatusCode();

            // A missing Content-Length gives -1, and then no progress is reported at all.
            long totalBytes = response.Content.Headers.ContentLength ?? -1;
            byte[] buffer   = new byte[81920]; // 80 KB
            long   bytesLidos = 0;
            int    ultimoPct  = -1;

            await using var streamRemoto = await response.Content.ReadAsStreamAsync(ct).ConfigureAwait(false);
            await using var streamLocal  = System.IO.File.Create(destino);

            int lido;
            while ((lido = await streamRemoto.ReadAsync(buffer, ct).ConfigureAwait(false)) > 0)
            {
                await streamLocal.WriteAsync(buffer.AsMemory(0, lido), ct).ConfigureAwait(false);
                bytesLidos += lido;

                // Reporta apenas quando o percentual muda (evita flood na tela)
                if (totalBytes > 0)
                {
                    // Multiplying before dividing keeps integer precision: 5,000,000 of 10,000,000
                    // bytes gives 50.
                    int pct = (int)(bytesLidos * 100 / totalBytes);
                    if (pct != ultimoPct)
                    {
                        ultimoPct = pct;
                        progresso.Report(pct);
                    }
                }
            }

            // Divides by 1,048,576 bytes per MB.
            double mb = bytesLidos / 1_048_576.0;
            LogHelper.Info($"Download concluído ({mb:F1} MB) → {destino}");
            return destino;
        }
    }
}
