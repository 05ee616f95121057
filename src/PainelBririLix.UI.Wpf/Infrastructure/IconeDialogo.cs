/*
 * Three dialog icon kinds: information, warning and error.
 */
namespace PainelBririLix.UI.Wpf.Infrastructure;

public enum IconeDialogo
{
    Informacao,
    Aviso,
    Erro
}
