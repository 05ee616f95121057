/*
 * Immutable record of five optional integer settings; Vazia returns one with every value null.
 */
namespace PainelBririLix.Domain.Entities;

public sealed record ConfiguracaoBuddyWin(int? Opt, int? Remoto, int? Vacum, int? Bkp, int? Homologacao)
{
    public static ConfiguracaoBuddyWin Vazia() => new(null, null, null, null, null);
}
