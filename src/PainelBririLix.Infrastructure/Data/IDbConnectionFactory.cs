using System.Data.Common;

namespace PainelBririLix.Infrastructure.Data;

/// <summary>
/// Cria a conexão (fechada) com o banco local coff.dat; os repositórios a descartam após o uso.
/// </summary>
public interface IDbConnectionFactory
{
    DbConnection CreateConnection();
}
