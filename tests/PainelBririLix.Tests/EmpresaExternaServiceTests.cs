/*
 * Integration test that runs the external company service against a real PostgreSQL server. Each
 * run creates a throwaway database, seeds a companies table and queries it through the service,
 * using a connection DTO built from the same server settings, then drops the database. A second
 * test gives the service a database name that does not exist. It expects the server's error to
 * come out as an exception rather than an empty result.
 */
using Microsoft.Extensions.Logging.Abstractions;
using Npgsql;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Infrastructure.Services;

namespace PainelBririLix.Tests;

/// <summary>
/// Contra o PostgreSQL de PAINEL_TESTE_POSTGRES (padrão: postgres/postgres em localhost:5432), num banco criado para o teste.
/// </summary>
public class EmpresaExternaServiceTests
{
    /// <summary>
    /// Server settings shared by both tests. When the environment variable is set it replaces the
    /// default entirely. Each use copies the connection string into a new builder before changing
    /// Database, so this instance is never modified.
    /// </summary>
    private static readonly NpgsqlConnectionStringBuilder Servidor = new(
        Environment.GetEnvironmentVariable("PAINEL_TESTE_POSTGRES") ?? "Host=localhost;Port=5432;Username=postgres;Password=postgres");

    [Fact]
    public async Task ListarEmpresasAbertas_SoAsAbertasDoUltimoExercicio()
    {
        // Eight hex characters from a GUID give a lowercase name that works unquoted in CREATE
        // DATABASE and is unlikely to clash between runs.
        var banco = "painel_teste_" + Guid.NewGuid().ToString("N")[..8];
        // The database is created through the maintenance database postgres, because the target
        // does not exist yet.
        await Executar(new NpgsqlConnectionStringBuilder(Servidor.ConnectionString) { Database = "postgres" }, $"CREATE DATABASE {banco}");
        var noBanco = new NpgsqlConnectionStringBuilder(Servidor.ConnectionString) { Database = banco };
        try
        {
            // The seed covers each filter case: two open companies of the latest year inserted out
            // of code order, one with a closing date, and one from an earlier year.
            await Executar(noBanco, """
                CREATE TABLE empresas (empresa text, razaosocial text, exercicio int, dataencerrareceita date);
                INSERT INTO empresas VALUES
                    ('002', 'Beta Ltda', 2025, NULL), ('001', 'Alfa SA', 2025, NULL),
                    ('003', 'Encerrada ME', 2025, '2025-06-30'), ('004', 'Antiga', 2024, NULL);
                """);

            var empresas = await new EmpresaExternaService(NullLogger<EmpresaExternaService>.Instance).ListarEmpresasAbertasAsync(new ConexaoDto
            {
                Servidor = Servidor.Host!, Porta = Servidor.Port.ToString(), Usuario = Servidor.Username!, Senha = Servidor.Password!, BancoDados = banco
            });

            // Only 001 and 002 are expected, in ascending code order although 002 was inserted
            // first. So the service must keep the latest year, drop closed companies and sort by
            // code.
            Assert.Equal([("001", "Alfa SA", 2025), ("002", "Beta Ltda", 2025)], empresas!.Select(e => (e.Empresa, e.RazaoSocial, e.Exercicio)));
        }
        finally
        {
            // Pooled connections still attached to the test database would make DROP DATABASE
            // fail, so the pools are cleared first.
            NpgsqlConnection.ClearAllPools();
            await Executar(new NpgsqlConnectionStringBuilder(Servidor.ConnectionString) { Database = "postgres" }, $"DROP DATABASE IF EXISTS {banco}");
        }
    }

    [Fact]
    public async Task ListarEmpresasAbertas_BancoInexistenteLancaErro()
    {
        var servico = new EmpresaExternaService(NullLogger<EmpresaExternaService>.Instance);
        // Porta is empty here, and the expected PostgresException is a server-side error. So the
        // service must still reach the server with a blank port and let the unknown-database error
        // through.
        await Assert.ThrowsAsync<PostgresException>(() => servico.ListarEmpresasAbertasAsync(new ConexaoDto
        {
            Servidor = Servidor.Host!, Porta = "", Usuario = Servidor.Username!, Senha = Servidor.Password!, BancoDados = "painel_nao_existe"
        }));
    }

    /// <summary>
    /// Runs one statement on its own connection, disposed on return, so setup and cleanup never
    /// share a session with the service under test.
    /// </summary>
    private static async Task Executar(NpgsqlConnectionStringBuilder cs, string sql)
    {
        await using var conn = new NpgsqlConnection(cs.ConnectionString);
        await conn.OpenAsync();
        await using var cmd = new NpgsqlCommand(sql, conn);
        await cmd.ExecuteNonQueryAsync();
    }
}
