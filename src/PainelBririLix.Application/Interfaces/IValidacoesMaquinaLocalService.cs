namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Verificação da máquina local: se o banco de dados da connection string existe.
/// </summary>
public interface IValidacoesMaquinaLocalService
{
    /// <summary>
    /// Exposes only the database existence check.
    /// </summary>
    bool BancoDadosExiste();
}
