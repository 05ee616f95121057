/*
 * Reports whether the SQLite database file exists. It checks the DataSource path parsed from the
 * configured connection string, which is read once at construction.
 */
using Microsoft.Data.Sqlite;
using Microsoft.Extensions.Options;

using PainelBririLix.Application.Interfaces;
using PainelBririLix.Infrastructure.Data;

namespace PainelBririLix.Infrastructure.Local
{
    public sealed class ValidacoesMaquinaLocalService(IOptions<DatabaseOptions> opts) : IValidacoesMaquinaLocalService
    {
        private readonly string _dbPath = new SqliteConnectionStringBuilder(opts.Value.ConnectionString).DataSource;
        private readonly string _connectionString = opts.Value.ConnectionString;

        public bool BancoDadosExiste() => File.Exists(_dbPath);
    }
}
