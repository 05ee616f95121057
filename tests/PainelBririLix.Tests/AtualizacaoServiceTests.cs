/*
 * Exercises AtualizacaoService against a temporary database, local HttpListener servers and a
 * shell script standing in for the product executable. Each test builds the service through Criar,
 * which places a fake painel.exe inside the temp folder so directory resolution stays there. The
 * download tests serve exactly as many requests as the service is expected to make, and await the
 * server task at the end so listener errors fail the test.
 */
using System.Net;
using System.Text;
using Dapper;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;
using PainelBririLix.Infrastructure.Http;
using PainelBririLix.Infrastructure.Services;

namespace PainelBririLix.Tests;

public class AtualizacaoServiceTests
{
    /// <summary>
    /// The exe path puts a BririLix folder under the temp folder, so every resolved directory, such
    /// as DiretorioBuddyWin, lands inside it. With no options given, default API options are used.
    /// </summary>
    private static (AtualizacaoService Servico, ResolvedorDiretorios Dirs) Criar(BancoTemp b, BririLixApiOptions? api = null)
    {
        var dirs = Diretorios.Criar(Path.Combine(b.Pasta, "BririLix", "PainelBririLix", "painel.exe"));
        return (new AtualizacaoService(b.Db, dirs, Options.Create(api ?? new BririLixApiOptions())), dirs);
    }

    [Fact]
    public async Task ProdutosEspeciais_TemUrlEPastaFixas()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, dirs) = Criar(b);

        // Special products get a fixed URL and folder without consulting any catalog. The second
        // argument does not move the folder: Portal RH goes to the BuddyWin directory even when
        // given a BuddyWeb path, while Frente de Caixa goes to BuddyWeb.
        Assert.Equal(("https://downloads.example/downloads/buddyweb/BuddywebFrenteCaixaUpdate.exe", dirs.DiretorioBuddyWeb),
            await servico.ResolverUrlDownloadAsync("Frente de Caixa", null));
        Assert.Equal(("https://downloads.example/downloads/FormulariosUpdate.exe", dirs.DiretorioBuddyWin),
            await servico.ResolverUrlDownloadAsync("Portal RH", "C:\\BririLix\\BuddyWeb"));
        Assert.True(servico.EhProdutoTratamentoEspecial("BuddyWeb Administrativo"));
        Assert.False(servico.EhProdutoTratamentoEspecial("Escrita Fiscal"));
    }

    [Fact]
    public async Task ResolverUrlDownload_LeOCatalogoDoEnderecoConfigurado()
    {
        using var b = await BancoTemp.CriarAsync();
        var url = $"http://localhost:{ApiBririLixFixture.PortaLivre()}";
        var (servico, dirs) = Criar(b, new BririLixApiOptions { UrlDownloads = url });
        using var listener = new HttpListener();
        listener.Prefixes.Add(url + "/");
        listener.Start();
        var servidor = Task.Run(async () =>
        {
            // Serves two requests because each of the two ResolverUrlDownloadAsync calls below
            // fetches the catalog again. Any path other than /downloads.txt gets a 404.
            for (var i = 0; i < 2; i++)
            {
                var ctx = await listener.GetContextAsync();
                if (ctx.Request.Url!.AbsolutePath == "/downloads.txt")
                    await ctx.Response.OutputStream.WriteAsync("Escrita<*>false<*>EscritaAntiga.zip\nFolha<*>true<*>FolhaPagamento.zip\nEscrita<*>true<*>EscritaFiscal.zip\n"u8.ToArray());
                else ctx.Response.StatusCode = 404;
                ctx.Response.Close();
            }
        });

        // Catalog lines are name<*>flag<*>file. Of the two Escrita lines, the expected result uses
        // the one flagged true, EscritaFiscal.zip, and prefixes it with the configured base URL
        // plus /downloads/.
        Assert.Equal(($"{url}/downloads/EscritaFiscal.zip", dirs.DiretorioBuddyWin), await servico.ResolverUrlDownloadAsync("Escrita Fiscal", null));
        // A product with no catalog line is an InvalidOperationException whose message names the
        // product.
        var erro = await Assert.ThrowsAsync<InvalidOperationException>(() => servico.ResolverUrlDownloadAsync("Contábil", null));
        Assert.Equal("Produto 'Contábil' não encontrado no catálogo de downloads.", erro.Message);
        await servidor;
    }

    [Fact]
    public async Task EstadoLocal_AtualizacaoEmAndamentoEConexoes()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, _) = Criar(b);
        Assert.False(await servico.AtualizacaoEmAndamentoAsync());
        Assert.False(await servico.HaConexoesConfiguradasAsync());

        // A panel version of type "obrigatoria" is what turns on the update-in-progress state, and
        // any row in conexao counts as a configured connection.
        await b.Painel.AtualizarVersaoPainelAsync(new VersaoDto { Versao = "3.1.0", TipoAtualizacao = "obrigatoria" });
        using (var conn = b.Db.CreateConnection())
            await conn.ExecuteAsync("INSERT INTO conexao (descricao, servidor) VALUES ('Matriz', 'localhost')");

        Assert.True(await servico.AtualizacaoEmAndamentoAsync());
        Assert.True(await servico.HaConexoesConfiguradasAsync());
    }

    [Fact]
    public async Task GravarConfigAgente_GravaLinhaUnicaEmLatin1()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, _) = Criar(b);
        // No Porta is given, yet the written line carries porta=5432, so a missing port is filled
        // with that default. Reading back as Latin-1 checks that "joão" was written one byte per
        // character.
        servico.GravarConfigAgente(b.Pasta, new ConexaoDto { Servidor = "localhost", Usuario = "joão", Senha = "s", BancoDados = "db" });

        Assert.Equal("|server=localhost|porta=5432|usuario=joão|senha=s|bancodados=db|driver=1|",
            File.ReadAllText(Path.Combine(b.Pasta, "config_agente.txt"), Encoding.Latin1));
    }

    [Fact]
    public async Task BaixarArquivo_DeServidorLocalComProgressoAte100()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, _) = Criar(b);
        // 300,000 random bytes, sent with an explicit Content-Length, give the download several
        // progress reports. The server answers two requests, one for each download below.
        var conteudo = new byte[300_000];
        Random.Shared.NextBytes(conteudo);

        var porta = ApiBririLixFixture.PortaLivre();
        using var listener = new HttpListener();
        listener.Prefixes.Add($"http://localhost:{porta}/");
        listener.Start();
        var servidor = Task.Run(async () =>
        {
            for (var i = 0; i < 2; i++)
            {
                var ctx = await listener.GetContextAsync();
                ctx.Response.ContentLength64 = conteudo.Length;
                await ctx.Response.OutputStream.WriteAsync(conteudo);
                ctx.Response.Close();
            }
        });

        var progresso = new List<int>();
        var destino = Path.Combine(b.Pasta, "pacote.exe");
        await servico.BaixarArquivoAsync($"http://localhost:{porta}/downloads/pacote.exe", destino, new ProgressoSincrono(progresso.Add));
        Assert.Equal(conteudo, File.ReadAllBytes(destino));
        // The last report is exactly 100, there is more than one report, and every earlier report
        // is below 100, so 100 appears only at the end.
        Assert.Equal(100, progresso[^1]);
        Assert.True(progresso.Count > 1 && progresso.SkipLast(1).All(p => p < 100));

        // O progresso é opcional.
        await ((IAtualizacaoService)servico).BaixarArquivoAsync($"http://localhost:{porta}/downloads/pacote.exe", destino + "2", null);
        Assert.Equal(conteudo.Length, new FileInfo(destino + "2").Length);
        await servidor;
    }

    [Fact]
    public async Task BaixarArquivo_RecusaHttpForaDeLoopbackSemRequisicao()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, _) = Criar(b);
        var destino = Path.Combine(b.Pasta, "x.exe");
        // An http URL on a non-loopback host is refused with InvalidOperationException before any
        // connection is made, and no file is created. That is why no listener is started here.
        await Assert.ThrowsAsync<InvalidOperationException>(() => servico.BaixarArquivoAsync("http://downloads.example/x.exe", destino, null!));
        Assert.False(File.Exists(destino));
    }

    [Fact]
    public async Task ChamarBuddyWinSilencioso_ExecutaComArgumentosNaPastaDoExecutavel()
    {
        // The executable is a POSIX shell script, so the test returns early on Windows.
        if (OperatingSystem.IsWindows()) return;
        using var b = await BancoTemp.CriarAsync();
        var (servico, _) = Criar(b);
        var exe = Path.Combine(b.Pasta, "BWClient");
        // The script writes its working directory and only its first argument into chamada.txt in
        // that directory. The expected text therefore shows that the process ran in the
        // executable's folder and that "/silenciosa/acessopainel/nobkp" arrived as one argument.
        // noBkp true appended /nobkp, and noVacuum false appended nothing.
        File.WriteAllText(exe, "#!/bin/sh\necho \"$PWD $1\" > chamada.txt\n");
        File.SetUnixFileMode(exe, UnixFileMode.UserRead | UnixFileMode.UserWrite | UnixFileMode.UserExecute);

        await servico.ChamarBuddyWinSilenciosoAsync(exe, noBkp: true, noVacuum: false);

        Assert.Equal($"{b.Pasta} /silenciosa/acessopainel/nobkp", File.ReadAllText(Path.Combine(b.Pasta, "chamada.txt")).Trim());
    }

    /// <summary>
    /// Calls the action inline, unlike Progress&lt;T&gt;, which posts to the captured context.
    /// Every report is therefore recorded before BaixarArquivoAsync returns and the list is read.
    /// </summary>
    private sealed class ProgressoSincrono(Action<int> acao) : IProgress<int>
    {
        public void Report(int value) => acao(value);
    }
}
