/*
 * Holds only a product name for an installation, with no default.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class InstalacaoInfo
{
    public string NomeProduto { get; set; }
}
