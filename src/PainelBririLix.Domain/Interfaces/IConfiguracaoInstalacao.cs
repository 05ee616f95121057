/*
 * Exposes whether this install is a workstation, along with its shared-root and server path
 * settings.
 */
namespace PainelBririLix.Domain.Interfaces;

public interface IConfiguracaoInstalacao
{
    bool EhWorkstation { get; }
    string SharedRoot { get; }
    string ServerHost { get; }
    string ServerShare { get; }
}
