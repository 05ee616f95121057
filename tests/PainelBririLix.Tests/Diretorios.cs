/*
 * Builds a ResolvedorDiretorios for a server installation whose executable sits at the given path,
 * with logging discarded, so tests can set up directories in one call.
 */
using Microsoft.Extensions.Logging.Abstractions;
using Microsoft.Extensions.Options;
using PainelBririLix.Infrastructure.Configuration;
using PainelBririLix.Infrastructure.Services;

namespace PainelBririLix.Tests;

/// <summary>ResolvedorDiretorios de um servidor cujo executável está em <paramref name="caminhoExe"/>.</summary>
public static class Diretorios
{
    public static ResolvedorDiretorios Criar(string caminhoExe) => new(
        Options.Create(new AppCaminhoOptions { CaminhoExecutavel = caminhoExe }),
        NullLogger<ResolvedorDiretorios>.Instance,
        new ConfiguracaoInstalacaoServidor());
}
