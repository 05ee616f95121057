/*
 * End-to-end tests that launch the two external programs as child processes and check their exit
 * code, output and files. Each test gets its own temporary folder, removed in Dispose. Executar
 * points TMPDIR, TEMP and TMP at that folder and puts the regsvr32 stub folder first in PATH. It
 * also sets REGSVR32_REGISTRO so registrations are written to a file there. The download test
 * serves a random package from a local HttpListener, and the registration test runs the built
 * net48 executable under mono next to sample files.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using Xunit;

namespace PainelBririLix.Tests
{
    /// <summary>
    /// Os dois programas que o painel lança: atualizador.exe, rodado com dotnet, e
    /// NewRegOcx.exe, rodado com mono e o substituto do regsvr32 de stubs/ no PATH.
    /// </summary>
    public class UpdaterTests : IDisposable
    {
        /// <summary>
        /// Repository root, found by walking up from the test output folder until the solution file
        /// appears; it locates the stubs and the built NewRegOcx.
        /// </summary>
        private static readonly string Raiz = AcharRaiz(AppContext.BaseDirectory);
        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets its own folder.
        /// </summary>
        private readonly string _pasta = Directory.CreateTempSubdirectory("atualizador-testes").FullName;

        public void Dispose() => Directory.Delete(_pasta, true);

        [Fact]
        public async Task Atualizador_BaixaPacoteDaUrlComProgresso()
        {
            // Seed 7 makes the package content reproducible; the byte comparison later checks the
            // whole file arrived intact.
            byte[] pacote = new byte[300_000];
            new Random(7).NextBytes(pacote);
            int porta = PortaLivre();
            using var servidor = new HttpListener();
            servidor.Prefixes.Add($"http://localhost:{porta}/");
            servidor.Start();
            // Answers one request, whatever its path, with the whole package and a declared
            // length.
            var servindo = Task.Run(async () =>
            {
                var ctx = await servidor.GetContextAsync();
                ctx.Response.ContentLength64 = pacote.Length;
                await ctx.Response.OutputStream.WriteAsync(pacote);
                ctx.Response.Close();
            });

            // The saved file takes the last URL segment, pacote.zip, under BririLixUpdate inside
            // the redirected temp folder.
            var (codigo, saida) = await Executar("dotnet", null, Path.Combine(AppContext.BaseDirectory, "atualizador.dll"),
                "--versao", "2.1.0", "--url", $"http://localhost:{porta}/downloads/pacote.zip", "--tipo", "", "--uuid", "abc");
            // Awaiting the server task surfaces any error raised while sending.
            await servindo;

            Assert.Equal(0, codigo);
            string destino = Path.Combine(_pasta, "BririLixUpdate", "pacote.zip");
            Assert.Equal(pacote, File.ReadAllBytes(destino));
            Assert.Contains("Download: 100%", saida);
            Assert.Contains($"Pacote salvo em: {destino}", saida);
        }

        [Fact]
        public async Task Atualizador_SemUrl_SaiComErro()
        {
            var (codigo, saida) = await Executar("dotnet", null, Path.Combine(AppContext.BaseDirectory, "atualizador.dll"),
                "--versao", "2.1.0", "--tipo", "completa");

            // Without --url the updater must exit with an error, name the missing option and
            // create no download folder.
            Assert.NotEqual(0, codigo);
            Assert.Contains("--url", saida);
            Assert.False(Directory.Exists(Path.Combine(_pasta, "BririLixUpdate")));
        }

        [Fact]
        public async Task NewRegOcx_CopiaERegistraComponentesEIgnoraOutros()
        {
            // The parent of the output folder is the build configuration name, so the matching
            // NewRegOcx build is copied.
            string configuracao = new DirectoryInfo(AppContext.BaseDirectory).Parent!.Name;
            string instalador = Path.Combine(_pasta, "RegOcx");
            Directory.CreateDirectory(Path.Combine(instalador, "regocx"));
            File.Copy(Path.Combine(Raiz, "src", "NewRegOcx", "bin", configuracao, "net48", "NewRegOcx.exe"),
                Path.Combine(instalador, "NewRegOcx.exe"));
            // The sample files cover each branch: dll and OCX are copied and registered, dep is
            // only copied, and txt is ignored.
            foreach (string nome in new[] { "biblioteca.dll", "controle.OCX", "controle.dep", "leia.txt" })
                File.WriteAllText(Path.Combine(instalador, "regocx", nome), nome);
            // No Mono as pastas System e Windows vêm vazias: os arquivos vão para a pasta de trabalho.
            string sistema = Directory.CreateDirectory(Path.Combine(_pasta, "sistema")).FullName;

            // The working directory is the sistema folder, where the files land under Mono.
            var (codigo, saida) = await Executar("mono", sistema, Path.Combine(instalador, "NewRegOcx.exe"));

            Assert.Equal(0, codigo);
            Assert.Equal(new[] { "biblioteca.dll", "controle.OCX", "controle.dep" },
                Directory.GetFiles(sistema).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal));
            // Only the dll and the OCX reach the regsvr32 stub, each by its full path in the
            // copied location.
            Assert.Equal(new[] { Path.Combine(sistema, "biblioteca.dll"), Path.Combine(sistema, "controle.OCX") },
                File.ReadAllLines(Path.Combine(_pasta, "registro.txt")).OrderBy(n => n, StringComparer.Ordinal));
            Assert.Contains("arquivo ignorado: leia.txt", saida);
        }

        private static string AcharRaiz(string pasta) =>
            File.Exists(Path.Combine(pasta, "PainelBririLix.sln")) ? pasta : AcharRaiz(Path.GetDirectoryName(pasta)!);

        private static int PortaLivre()
        {
            // Port 0 lets the OS pick a free loopback port, which is read back and released for
            // HttpListener to use.
            var tcp = new TcpListener(IPAddress.Loopback, 0);
            tcp.Start();
            int porta = ((IPEndPoint)tcp.LocalEndpoint).Port;
            tcp.Stop();
            return porta;
        }

        /// <summary>Roda o programa com TEMP e o registro do regsvr32 dentro da pasta do teste.</summary>
        private async Task<(int, string)> Executar(string programa, string? pastaTrabalho, params string[] argumentos)
        {
            // Standard input is redirected and closed at once, so a program that reads input gets
            // end-of-stream instead of waiting.
            var psi = new ProcessStartInfo(programa)
            {
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                WorkingDirectory = pastaTrabalho ?? _pasta
            };
            foreach (string a in argumentos) psi.ArgumentList.Add(a);
            // All three temp variables point at the test folder, so the temp path resolves there
            // whichever variable the program reads.
            foreach (string v in new[] { "TMPDIR", "TEMP", "TMP" }) psi.Environment[v] = _pasta;
            psi.Environment["REGSVR32_REGISTRO"] = Path.Combine(_pasta, "registro.txt");
            // The stub folder comes first in PATH so it is found before any real regsvr32.
            psi.Environment["PATH"] = Path.Combine(Raiz, "stubs", "regsvr32") + Path.PathSeparator + psi.Environment["PATH"];

            using var processo = Process.Start(psi)!;
            processo.StandardInput.Close();
            // Both streams are read while the process runs; waiting for exit first could deadlock
            // once a pipe buffer fills.
            var saida = processo.StandardOutput.ReadToEndAsync();
            var erro = processo.StandardError.ReadToEndAsync();
            await processo.WaitForExitAsync();
            // Output and error are joined, so assertions search both.
            return (processo.ExitCode, await saida + await erro);
        }
    }
}
