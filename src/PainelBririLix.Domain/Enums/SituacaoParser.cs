/*
 * Turns status text into SituacaoCliente or SituacaoContrato by upper-casing it with invariant
 * culture before matching.
 */
using System;

namespace PainelBririLix.Domain.Enums;

public static class SituacaoParser
{
    /// <summary>
    /// Null or unrecognized text gives Desconhecido. For example, "ativo" gives Ativo, but " ativo"
    /// with a leading space gives Desconhecido because nothing is trimmed.
    /// </summary>
    public static SituacaoCliente ParseCliente(string? valor) => valor?.ToUpperInvariant() switch
    {
        "ATIVO" => SituacaoCliente.Ativo,
        "BLOQUEADO" => SituacaoCliente.Bloqueado,
        "CANCELADO" => SituacaoCliente.Cancelado,
        "INACESSIVEL" => SituacaoCliente.Inacessivel,
        "PROCESSANDO" => SituacaoCliente.Processando,
        _ => SituacaoCliente.Desconhecido
    };

    /// <summary>
    /// Only three statuses are recognized here, so "INACESSIVEL" and "PROCESSANDO" give
    /// Desconhecido.
    /// </summary>
    public static SituacaoContrato ParseContrato(string? valor) => valor?.ToUpperInvariant() switch
    {
        "ATIVO" => SituacaoContrato.Ativo,
        "BLOQUEADO" => SituacaoContrato.Bloqueado,
        "CANCELADO" => SituacaoContrato.Cancelado,
        _ => SituacaoContrato.Desconhecido
    };
}
