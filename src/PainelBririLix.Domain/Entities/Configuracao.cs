/*
 * Declares a configuration class with no members and no state to hold.
 */
namespace PainelBririLix.Domain.Entities;

public class Configuracao
{
}
