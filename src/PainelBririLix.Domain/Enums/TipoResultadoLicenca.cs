/*
 * Lists four license result kinds, with Abrir as the default value zero.
 */
namespace PainelBririLix.Domain.Enums;

public enum TipoResultadoLicenca
{
    Abrir,
    Bloquear,
    AguardarLiberacao,
    Reativar
}
