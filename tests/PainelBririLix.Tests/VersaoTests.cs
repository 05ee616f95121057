/*
 * Tests two services that read version data from a temporary database: the update check against
 * the panel version, and the release-notes prompt tied to a workstation. Each test builds a fresh
 * BancoTemp, changes panel or workstation versions through b.Painel, and checks the service's
 * answer after each change.
 */
using Microsoft.Extensions.Logging.Abstractions;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;

namespace PainelBririLix.Tests;

public class VersaoTests
{
    [Fact]
    public async Task VerificacaoVersao_PendenteSoQuandoUuidEVersaoDiferem()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = new VerificacaoVersaoService(b.Painel, b.Sessao, NullLogger<VerificacaoVersaoService>.Instance);
        Assert.False(await servico.TemAtualizacaoPendenteAsync());

        // A new UUID with version 3.0.0 still yields no pending update.
        await b.Painel.AtualizarVersaoPainelAsync(new VersaoDto { Versao = "3.0.0", Uuid = "uuid-nova" });
        Assert.False(await servico.TemAtualizacaoPendenteAsync());

        await b.Painel.AtualizarVersaoPainelAsync(new VersaoDto { Versao = "3.1.0", Uuid = "uuid-nova" });
        Assert.True(await servico.TemAtualizacaoPendenteAsync());
        Assert.Equal("3.1.0", (await servico.ObterVersaoDisponivelAsync())!.Versao);
    }

    [Fact]
    public async Task ReleaseNotes_PendenteAteSerMarcadoComoExibido()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = new ReleaseNotesLocalService(b.Painel, b.Sessao, NullLogger<ReleaseNotesLocalService>.Instance);
        // The details text "Correção A\r\n\n  Melhoria B " is expected to become two trimmed
        // items, with the empty line dropped.
        await b.Painel.AtualizarVersaoPainelAsync(new VersaoDto { Versao = "", Detalhes = "Correção A\r\n\n  Melhoria B " });
        await b.Painel.SalvarWorkstationAsync("fp1", "mb", "bios", "uuid", "Caixa", "workstation", "Linux");
        // The session's workstation id is set before any check, because the notes check is tied to
        // that workstation.
        b.Sessao.WorkstationId = await b.Painel.ObterIdWorkstationAsync("fp1");

        // Versão da estação diferente da sessão: nada a mostrar.
        await b.Painel.AtualizarVersaoWorkstationAsync(b.Sessao.WorkstationId, "uuid-antiga", "2.0.0");
        Assert.Null(await servico.VerificarPendenteAsync());

        await b.Painel.AtualizarVersaoWorkstationAsync(b.Sessao.WorkstationId, "UUID-ATUAL", "3.0.0");
        var notas = await servico.VerificarPendenteAsync();
        Assert.Equal("3.0.0", notas!.Versao);
        Assert.Equal(["Correção A", "Melhoria B"], notas.Itens);

        // Once marked as shown, the same version no longer returns notes.
        await servico.MarcarComoExibidoAsync();
        Assert.Null(await servico.VerificarPendenteAsync());
    }
}
