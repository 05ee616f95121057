/*
 * Declares a product domain class with no members and no data.
 */
namespace PainelBririLix.Domain.Entities;

public class Produto
{
}
