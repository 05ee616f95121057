/*
 * Declares a domain class with no members, so it carries no data.
 */
namespace PainelBririLix.Domain.Entities;

public class Aditivo
{
}
