/*
 * Tests ConexaoService on a temporary database, checking the connection list together with the
 * config files it writes under the BuddyWin directory.
 */
using System.Text;
using Microsoft.Extensions.Logging.Abstractions;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Infrastructure.Repositories;
using PainelBririLix.Infrastructure.Services;

namespace PainelBririLix.Tests;

public class ConexaoServiceTests
{
    private static (ConexaoService Servico, ResolvedorDiretorios Dirs) Criar(BancoTemp b)
    {
        var dirs = Diretorios.Criar(Path.Combine(b.Pasta, "BririLix", "PainelBririLix", "painel.exe"));
        return (new ConexaoService(new ConexaoRepository(b.Db), dirs, NullLogger<ConexaoService>.Instance), dirs);
    }

    [Fact]
    public async Task SalvarListarExcluir_RegeraConfigTxtDoBuddyWin()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, dirs) = Criar(b);

        // Saving without an Id inserts and returns the new id; the third call passes id and
        // replaces that row's password.
        var id = await servico.SalvarAsync(new ConexaoDto { Descricao = "Matriz", Servidor = "localhost", Usuario = "u", Senha = "s", BancoDados = "db1" });
        var id2 = await servico.SalvarAsync(new ConexaoDto { Descricao = "Filial", Servidor = "srv2", Porta = "5433", BancoDados = "db2" });
        await servico.SalvarAsync(new ConexaoDto { Id = id, Descricao = "Matriz", Servidor = "localhost", Usuario = "u", Senha = "s2", BancoDados = "db1" });

        var lista = await servico.ListarAsync();
        // The empty port of the first connection reads back as 5432, and the unset password of the
        // second reads back as "".
        Assert.Equal([(id, "s2", "5432"), (id2, "", "5433")], lista.Select(c => (c.Id, c.Senha, c.Porta)));
        var config = Path.Combine(dirs.DiretorioBuddyWin, "config.txt");
        // config.txt is rewritten on each change with one line per connection, in the order of the
        // list above. After the deletion below it holds a single line.
        Assert.Equal(
            ["|server=localhost|porta=5432|usuario=u|senha=s2|bancodados=db1|driver=1|", "|server=srv2|porta=5433|usuario=|senha=|bancodados=db2|driver=1|"],
            File.ReadAllLines(config, Encoding.UTF8));

        await servico.ExcluirAsync(id);
        Assert.Equal(id2, Assert.Single(await servico.ListarAsync()).Id);
        Assert.Single(File.ReadAllLines(config));
    }

    [Fact]
    public async Task PortalRH_GravaOrigemEDestinoELeDeVolta()
    {
        using var b = await BancoTemp.CriarAsync();
        var (servico, dirs) = Criar(b);
        // With nothing saved, reading the Portal RH settings yields empty fields rather than
        // failing.
        Assert.Equal("", servico.LerPortalRH().Origem.Servidor);

        // Origin and destination are written to Formularios/FormulariosTray/config.txt under
        // BuddyWin. On reading back, the origin's missing port comes back as 5432.
        servico.SalvarPortalRH(
            new ConexaoPortalRHDto { Servidor = "prod", Usuario = "rh", Senha = "x", BancoDados = "folha" },
            new ConexaoPortalRHDto { Servidor = "treino", Porta = "5433", BancoDados = "folha_t" });

        var (origem, destino) = servico.LerPortalRH();
        Assert.Equal(("prod", "5432", "rh", "x", "folha"), (origem.Servidor, origem.Porta, origem.Usuario, origem.Senha, origem.BancoDados));
        Assert.Equal(("treino", "5433", "folha_t"), (destino.Servidor, destino.Porta, destino.BancoDados));
        Assert.True(File.Exists(Path.Combine(dirs.DiretorioBuddyWin, "Formularios", "FormulariosTray", "config.txt")));
    }
}
