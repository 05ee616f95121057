/*
 * Reads, for a selection screen, the companies that have no revenue-closing date and belong to the
 * latest fiscal year among such companies. Each call builds a connection string from the
 * ConexaoDto, opens its own PostgreSQL connection, runs one fixed query through Dapper, logs the
 * row count and returns the list.
 */
using Dapper;
using Microsoft.Extensions.Logging;
using Npgsql;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;

namespace PainelBririLix.Infrastructure.Services;

/// <summary>
/// Lista empresas "abertas" para a tela de seleção.
///
/// Empresa aberta = <c>dataencerrareceita</c> NULL/vazia E a linha pertence ao
/// exercício mais recente entre as empresas abertas (<c>exercicio = MAX(exercicio)</c>).
/// </summary>
public sealed class EmpresaExternaService : IEmpresaExternaService
{
    private readonly ILogger<EmpresaExternaService> _logger;

    public EmpresaExternaService(ILogger<EmpresaExternaService> logger)
    {
        _logger = logger;
    }

    /// <inheritdoc />
    public async Task<List<EmpresaSelecionavelDto>> ListarEmpresasAbertasAsync(
        ConexaoDto conexao,
        CancellationToken ct = default)
    {
        // A null connection fails here, before any connection string is built.
        ArgumentNullException.ThrowIfNull(conexao);

        var cs = MontarConnectionString(conexao);

        // The connection is disposed when the method exits, including on cancellation or a failed
        // query.
        await using var conn = new NpgsqlConnection(cs);
        await conn.OpenAsync(ct);

        var rows = await conn.QueryAsync<EmpresaSelecionavelDto>(
            new CommandDefinition(Sql, cancellationToken: ct));

        var lista = rows.AsList();
        _logger.LogInformation(
            "Empresas abertas lidas de {Banco}@{Servidor}: {Total}.",
            conexao.BancoDados, conexao.Servidor, lista.Count);
        return lista;
    }

    /// <summary>
    /// The subquery repeats the open filter, so MAX comes only from open rows; with none, MAX is
    /// NULL and the result is empty.
    /// </summary>
    private const string Sql = """
        SELECT empresa     AS Empresa,
               razaosocial AS RazaoSocial,
               exercicio   AS Exercicio
        FROM empresas
        WHERE (dataencerrareceita IS NULL OR dataencerrareceita::text = '')
          AND exercicio = (SELECT MAX(exercicio) FROM empresas
                           WHERE (dataencerrareceita IS NULL OR dataencerrareceita::text = ''))
        ORDER BY empresa
        """;

    private static string MontarConnectionString(ConexaoDto c)
    {
        // A missing or non-numeric port falls back to 5432, so "abc" gives 5432 while "5433" gives
        // 5433.
        var port = int.TryParse(c.Porta, out var p) ? p : 5432;
        // Connecting may take up to 15 seconds and each command up to 30 seconds.
        return new NpgsqlConnectionStringBuilder
        {
            Host = c.Servidor,
            Port = port,
            Database = c.BancoDados,
            Username = c.Usuario,
            Password = c.Senha,
            Timeout = 15,
            CommandTimeout = 30,
        }.ConnectionString;
    }
}
