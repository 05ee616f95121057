/*
 * Defines two installation kinds, with Servidor as the default value zero.
 */
namespace PainelBririLix.Domain.Enums;

public enum TipoInstalacao
{
    Servidor,

    Workstation
}
