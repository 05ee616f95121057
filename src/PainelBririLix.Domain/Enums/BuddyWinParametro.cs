/*
 * Names the five settings held by ConfiguracaoBuddyWin and maps each one to a lowercase column
 * name.
 */
using System;

namespace PainelBririLix.Domain.Enums;

public enum BuddyWinParametro
{
    Opt,
    Remoto,
    Vacum,
    Bkp,
    Homologacao
}

public static class BuddyWinParametroExtensions
{
    /// <summary>
    /// Any value outside the five named members, such as an integer cast to the enum, throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    public static string ToNomeColuna(this BuddyWinParametro parametro) => parametro switch
    {
        BuddyWinParametro.Opt => "opt",
        BuddyWinParametro.Remoto => "remoto",
        BuddyWinParametro.Vacum => "vacum",
        BuddyWinParametro.Bkp => "bkp",
        BuddyWinParametro.Homologacao => "homologacao",
        _ => throw new ArgumentOutOfRangeException(nameof(parametro))
    };
}
