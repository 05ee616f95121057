/*
 * Tests how ResolvedorDiretorios derives the install root and product folders from the executable
 * path, for a server and for a workstation. It also covers LocalFileService's checks of the
 * database and installed products on disk, and the hardware fingerprint hash. Paths are built with
 * the platform separator so the same expectations hold on Windows and Linux.
 */
using Microsoft.Extensions.Logging.Abstractions;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Configuration;
using PainelBririLix.Infrastructure.Licensing;
using PainelBririLix.Infrastructure.Local;
using PainelBririLix.Infrastructure.Services;

namespace PainelBririLix.Tests;

public class DiretoriosEArquivosTests
{
    private static readonly char S = Path.DirectorySeparatorChar;

    [Fact]
    public void ResolvedorDiretorios_RaizEhAPastaBririLixMaisInterna()
    {
        // Two BririLix folders are on the path; the root is the inner one, and the database and
        // Downloads folder sit under root/PainelBririLix.
        var raiz = $"{S}dados{S}BririLix{S}sub{S}BririLix";
        var dirs = Diretorios.Criar($"{raiz}{S}PainelBririLix{S}painel.exe");

        Assert.Equal(raiz, dirs.RaizServidor);
        Assert.Equal($"{raiz}{S}PainelBririLix{S}coff.dat", dirs.CaminhoBancoDados);
        Assert.Equal($"{raiz}{S}PainelBririLix{S}Downloads", dirs.DiretorioDownloads);
        // With no BririLix folder on the path, the root falls back to the executable's own folder.
        Assert.Equal($"{S}opt{S}app", Diretorios.Criar($"{S}opt{S}app{S}painel.exe").RaizServidor);
    }

    [Fact]
    public void ResolvedorDiretorios_PastaDeExtracaoECaminhoDoExecutavel()
    {
        var raiz = $"{S}BririLix";
        var dirs = Diretorios.Criar($"{raiz}{S}PainelBririLix{S}painel.exe");

        // Examples: an empty path gives the BuddyWin directory, a path containing BuddyWeb gives
        // root/BuddyWeb, /Outros/x gives root/Outros, and a relative path is joined onto the root.
        Assert.Equal(dirs.DiretorioBuddyWin, dirs.ResolverPastaExtracao(""));
        Assert.Equal($"{raiz}{S}BuddyWeb", dirs.ResolverPastaExtracao($"{S}apps{S}BuddyWeb{S}bin"));
        Assert.Equal($"{raiz}{S}Outros", dirs.ResolverPastaExtracao($"{S}Outros{S}x"));
        Assert.Equal($"{raiz}{S}BuddyWin{S}favicons{S}a.ico", dirs.ResolverCaminhoAbsoluto($"BuddyWin{S}favicons{S}a.ico"));

        ProdutoDto[] produtos = [new() { CodigoProduto = "P1", CaminhoInstalacao = $"{S}x{S}BuddyWin{S}Fiscal{S}Fiscal.exe" }];
        // "p1" finds product "P1", so the code match ignores case. The part of the stored path
        // from its BuddyWin segment onward is moved under this root, and an unknown code gives "".
        Assert.Equal($"{raiz}{S}BuddyWin{S}Fiscal{S}Fiscal.exe", dirs.MapeaOCaminhoDoExecutavel("p1", produtos));
        Assert.Equal("", dirs.MapeaOCaminhoDoExecutavel("P9", produtos));
    }

    [Fact]
    public void ResolvedorDiretorios_WorkstationUsaOSharedRoot()
    {
        // In a workstation setup, BuddyWin comes from the shared root rather than from the
        // executable's local path.
        var dirs = new ResolvedorDiretorios(
            Options.Create(new AppCaminhoOptions { CaminhoExecutavel = $"{S}local{S}BririLix{S}PainelBririLix{S}painel.exe" }),
            NullLogger<ResolvedorDiretorios>.Instance, new Workstation($"{S}mnt{S}T"));
        Assert.Equal($"{S}mnt{S}T{S}BuddyWin", dirs.DiretorioBuddyWin);
    }

    [Fact]
    public async Task LocalFileService_BancoEProdutosInstalados()
    {
        using var b = await BancoTemp.CriarAsync();
        var raiz = Path.Combine(b.Pasta, "BririLix");
        var dirs = Diretorios.Criar(Path.Combine(raiz, "PainelBririLix", "painel.exe"));
        var sessao = new SessaoUsuario { Cliente = new ClienteDto { ProdutosContratados = [new() { CodigoProduto = "P1", CaminhoInstalacao = "Fiscal" }] } };
        var servico = new LocalFileService(dirs, new ArquivoSistema(), sessao);

        // Before the file is copied into place the check reports (false, ""), and afterwards it
        // returns the database path.
        Assert.Equal((false, ""), servico.VerificarBancoDados());
        Directory.CreateDirectory(dirs.DiretorioPainel);
        File.Copy(b.CaminhoBanco, dirs.CaminhoBancoDados);
        Assert.Equal((true, dirs.CaminhoBancoDados), servico.VerificarBancoDados());
        Assert.True(servico.BancoDadosExiste());

        // The padded name " Fiscal " is accepted once Fiscal/Fiscal.exe exists, and before that it
        // is reported as not installed.
        Assert.False(servico.ProdutoInstaladoNoDiretorio(" Fiscal "));
        Directory.CreateDirectory(Path.Combine(dirs.DiretorioBuddyWin, "Fiscal"));
        File.WriteAllText(Path.Combine(dirs.DiretorioBuddyWin, "Fiscal", "Fiscal.exe"), "");
        Assert.True(servico.ProdutoInstaladoNoDiretorio(" Fiscal "));
        // The session product's CaminhoInstalacao "Fiscal" maps to the folder under BuddyWin, not
        // to the exe inside it.
        Assert.Equal(Path.Combine(dirs.DiretorioBuddyWin, "Fiscal"), servico.MapearCaminhoExecutavel("P1"));
    }

    [Fact]
    public void Fingerprint_Primeiros16HexDoSha256NaOrdemPlacaBiosUuid()
    {
        // Calculate never collects hardware, so a null collector is enough here.
        var servico = new FingerprintService(null!, NullLogger<FingerprintService>.Instance);
        // printf 'MB1|BIOS1|UUID1' | sha256sum
        Assert.Equal("19e9bd38aebc50bc", servico.Calculate("MB1", "BIOS1", "UUID1"));
        // Swapping the first two values changes the hash, so the order of the inputs matters.
        Assert.NotEqual(servico.Calculate("MB1", "BIOS1", "UUID1"), servico.Calculate("BIOS1", "MB1", "UUID1"));
    }

    /// <summary>
    /// Reports a workstation with fixed values, so that only SharedRoot affects the resolved paths.
    /// </summary>
    private sealed class Workstation(string raiz) : IConfiguracaoInstalacao
    {
        public bool EhWorkstation => true;
        public string SharedRoot => raiz;
        public string ServerHost => "SERVIDOR";
        public string ServerShare => "BririLix";
    }
}
