/*
 * Declares a client domain class that has no members and no state.
 */
namespace PainelBririLix.Domain.Entities;

public class Cliente
{
}
