/*
 * Checks that the local SQLite schema can be reapplied without data loss, and that BuddyWin
 * parameters are read from and written to the panel's configuration row.
 */
using Microsoft.Extensions.Logging.Abstractions;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;
using PainelBririLix.Infrastructure.Repositories;

namespace PainelBririLix.Tests;

public class BancoLocalTests
{
    [Fact]
    public async Task EnsureSchema_ReaplicadoNumBancoExistenteMantemOsDados()
    {
        using var b = await BancoTemp.CriarAsync();
        await b.Painel.AtualizarClienteAsync(new ClienteDto { CnpjCliente = "11222333000181" });

        // Running EnsureSchemaAsync a second time on a database that already holds a client must
        // keep that row.
        await b.Db.EnsureSchemaAsync();

        Assert.Equal("11222333000181", await new ClienteRepository(b.Db).ObterCnpjAsync());
    }

    [Fact]
    public async Task BuddyWinParametros_GravaEmConfiguracaoPainel()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = new BuddyWinParametrosService(new BuddyWinParametrosRepository(b.Db), NullLogger<BuddyWinParametrosService>.Instance);
        Assert.Equal(ConfiguracaoBuddyWin.Vazia(), await servico.BuscarParametrosAsync());

        // Creates the configuration row with Bkp 1 before the parameters are written. The expected
        // tuple then shows Bkp turned to 0 and the third value, Vacum, set to 1.
        await b.Painel.AtualizarConfiguracaoAsync(new ConfiguracaoDto { CnpjCliente = "1", Bkp = 1 });
        await servico.GravarParametroAsync(BuddyWinParametro.Vacum, true);
        await servico.GravarParametroAsync(BuddyWinParametro.Bkp, false);

        Assert.Equal(new ConfiguracaoBuddyWin(0, 0, 1, 0, 0), await servico.BuscarParametrosAsync());
        Assert.Equal(1, (await b.Painel.ObterConfiguracaoAsync())!.Vacum);
    }
}
