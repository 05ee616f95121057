/*
 * Defines four enums: product and addendum table choices, and client and contract status. Both
 * status enums list Desconhecido first, so it is their default value.
 */
namespace PainelBririLix.Domain.Enums;

public enum TabelaProduto
{
    ProdutoContratado,
    ProdutoNaoContratado
}

public enum TabelaAditivo
{
    AditivoContratado,
    AditivoNaoContratado
}

public enum SituacaoCliente
{
    Desconhecido,
    Ativo,
    Bloqueado,
    Cancelado,
    Inacessivel,
    Processando
}

public enum SituacaoContrato
{
    Desconhecido,
    Ativo,
    Bloqueado,
    Cancelado
}
