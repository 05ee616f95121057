/*
 * Contract for opening database connections and asynchronously ensuring the schema exists.
 */
using System.Data;
using System.Threading.Tasks;

namespace PainelBririLix.Domain.Interfaces;

public interface IDbManager
{
    IDbConnection CriarConexao();
    Task EnsureSchemaAsync();
}
