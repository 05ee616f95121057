/*
 * Reads and writes the panel's local database through Dapper: the client record and its contracted
 * and non-contracted products, add-ons, panel configuration, version data, registered
 * workstations, per-workstation favourites and per-workstation product serials. Each public method
 * opens at least one connection from the injected factory, runs parameterized SQL and disposes the
 * connection before returning, so calls share no state beyond the factory and the logger. The
 * cliente, versao and configuracao_painel tables are kept to a single row: writers delete
 * everything and insert one row, and readers take the first row. Query results land in the private
 * row classes through column aliases, and the static mappers turn them into DTOs, replacing NULL
 * text with empty strings. Only BuscarClienteAsync and BuscarVersaoAsync route errors through
 * TratarExcecao, TemConexaoConfiguradaAsync turns any failure into false, and every other method
 * lets database exceptions reach the caller unchanged.
 */
using Dapper;
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Infrastructure.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Infrastructure.Repositories;

/// <summary>
/// The two readonly fields are the class's only state. Every method gets a fresh connection and
/// disposes it through using, so no connection outlives the call that opened it.
/// </summary>
public sealed class PainelRepository : IPainelRepository
{
    /// <summary>
    /// Source of every connection this class uses. A method that runs several statements reuses the
    /// one connection it opened.
    /// </summary>
    private readonly IDbConnectionFactory _db;
    /// <summary>
    /// Used only by SalvarWorkstationAsync, for one debug line per insert or update.
    /// </summary>
    private readonly ILogger<PainelRepository> _logger;

    /// <summary>
    /// Only db is checked for null. The logger is stored as given.
    /// </summary>
    public PainelRepository(IDbConnectionFactory db, ILogger<PainelRepository> logger)
    {
        // Checking before the assignment means an instance never exists without a connection
        // factory.
        ArgumentNullException.ThrowIfNull(db);
        _db = db;
        _logger = logger;
    }

    // ─── row types (leitura) ─

    private sealed class ClienteRow
    {
        /// <summary>
        /// Dapper fills these properties by matching the AS aliases in BuscarClienteAsync's SELECT.
        /// If an alias and a property name drift apart, the property keeps its default and no error
        /// is raised.
        /// </summary>
        public string? CnpjCliente { get; init; }
        public int IdClienteBririlix { get; init; }
        /// <summary>
        /// Stored as an integer flag. BuscarClienteAsync reads any non-zero value as true, and
        /// AtualizarClienteAsync writes back 1 or 0 through Convert.ToInt32.
        /// </summary>
        public int ExibirDadosRelatorio { get; init; }
        public string? RazaoSocial { get; init; }
        /// <summary>
        /// Column cliente_valido. It surfaces as SituacaoCliente in the DTO and is written back
        /// from that property.
        /// </summary>
        public string? ClienteValido { get; init; }
        public string? Email { get; init; }
        /// <summary>
        /// Copied to and from the DTO as stored, with NULL read as an empty string.
        /// </summary>
        public string? Senha { get; init; }
        public string? NumeroSerie { get; init; }
        /// <summary>
        /// Column logo. It maps to the DTO's CaminhoLogo and is written back from that property.
        /// </summary>
        public string? Logo { get; init; }
    }

    /// <summary>
    /// Matches the contracted-product SELECT. It has three more columns than the non-contracted
    /// row: installation path, logo path and serial key.
    /// </summary>
    private sealed class ProdutoContratadoRow
    {
        public string? Codigo { get; init; }
        public string? Nome { get; init; }
        public string? Logo { get; init; }
        public string? Status { get; init; }
        public string? LinkDownload { get; init; }
        public string? LinkInformativo { get; init; }
        /// <summary>
        /// NULL becomes 0 in MapProdutoContratado. ProdutoEstaInstaladoAsync treats any non-zero
        /// value as installed.
        /// </summary>
        public int? Instalado { get; init; }
        public string? MesCancelamento { get; init; }
        /// <summary>
        /// Read as decimal and cast to int by the mapper, which truncates. For example, a stored
        /// 2.9 becomes 2 and a NULL becomes 0.
        /// </summary>
        public decimal? QuantidadeEmpresas { get; init; }
        /// <summary>
        /// Any non-zero value maps to MostrarPainel = true.
        /// </summary>
        public int? MostrarPainel { get; init; }
        public string? SituacaoContrato { get; init; }
        public string? CaminhoInstalacao { get; init; }
        public string? CaminhoLogo { get; init; }
        /// <summary>
        /// MapProdutoContratado turns a NULL serial_key into an empty string, while
        /// ObterSeriaisAsync returns it without that replacement.
        /// </summary>
        public string? SerialKey { get; init; }
    }

    /// <summary>
    /// A separate type because the non-contracted SELECT has no path or serial columns. Otherwise
    /// it mirrors ProdutoContratadoRow field for field.
    /// </summary>
    private sealed class ProdutoNaoContratadoRow
    {
        public string? Codigo { get; init; }
        public string? Nome { get; init; }
        public string? Logo { get; init; }
        public string? Status { get; init; }
        public string? LinkDownload { get; init; }
        public string? LinkInformativo { get; init; }
        public int? Instalado { get; init; }
        public string? MesCancelamento { get; init; }
        /// <summary>
        /// Truncated to int in MapProdutoNaoContratado, in the same way as the contracted row.
        /// </summary>
        public decimal? QuantidadeEmpresas { get; init; }
        public int? MostrarPainel { get; init; }
        public string? SituacaoContrato { get; init; }
    }

    /// <summary>
    /// Shared by BuscarClienteAsync, which reads every row, and ObterConfiguracaoAsync, which reads
    /// one. The login columns are not part of it and are read separately by
    /// ObterCredenciaisLoginAsync.
    /// </summary>
    private sealed class ConfiguracaoRow
    {
        /// <summary>
        /// Kept as text. MapConfiguracao parses it into a DateTime, and AtualizarConfiguracaoAsync
        /// writes it back in "yyyy-MM-dd HH:mm:ss" form.
        /// </summary>
        public string? DataUltimoAcesso { get; init; }
        public string? TipoInstalacao { get; init; }
        public string? CnpjCliente { get; init; }
        /// <summary>
        /// These flags stay nullable on read and reach the DTO as null. AtualizarConfiguracaoAsync
        /// stores a null as 0, so a write followed by a read changes null into 0.
        /// </summary>
        public int? Opt { get; init; }
        public int? Remoto { get; init; }
        public int? Vacum { get; init; }
        public int? Bkp { get; init; }
        public int? Homologacao { get; init; }
    }

    /// <summary>
    /// Maps the single versao row. All columns are text except the release flag.
    /// </summary>
    private sealed class VersaoRow
    {
        public string? Versao { get; init; }
        public string? Detalhes { get; init; }
        public string? TipoAtualizacao { get; init; }
        public string? UrlPacote { get; init; }
        public string? Uuid { get; init; }
        /// <summary>
        /// Filled on every write by AtualizarVersaoPainelAsync from the local clock, not from the
        /// caller's DTO.
        /// </summary>
        public string? DataUltimaAtualizacao { get; init; }
        /// <summary>
        /// Nullable here and passed through unchanged by MapVersao. ObterExibirReleaseAsync reads
        /// the same column with COALESCE to 0.
        /// </summary>
        public int? ExibirRelease { get; init; }
    }

    /// <summary>
    /// Matches ListarWorkstationsAsync's SELECT. Admin and LiberarAcesso are non-nullable ints,
    /// while the other integer flags in this class are nullable.
    /// </summary>
    private sealed class WorkstationRow
    {
        public int Id { get; init; }
        public string? Fingerprint { get; init; }
        public string? PlacaMaeId { get; init; }
        public string? BiosSerial { get; init; }
        public string? SystemUuid { get; init; }
        public string? Rotulo { get; init; }
        /// <summary>
        /// MapWorkstation substitutes "workstation" when this is NULL. The SQL elsewhere compares
        /// tipo against 'servidor' only.
        /// </summary>
        public string? Tipo { get; init; }
        public int Admin { get; init; }
        /// <summary>
        /// Written by SalvarWorkstationAsync, SalvarSerialInstalacaoAsync and
        /// AtualizarSerialWorkstationAsync. It is read back by fingerprint or returned in the
        /// listing.
        /// </summary>
        public string? SerialInstalacao { get; init; }
        public string? SistemaOperacional { get; init; }
        public int LiberarAcesso { get; init; }
    }

    /// <summary>
    /// Table names cannot be SQL parameters, so they are interpolated only from this fixed enum
    /// mapping. Unknown values throw instead of building SQL.
    /// </summary>
    private static string TabelaNome(TabelaProduto t) => t switch
    {
        TabelaProduto.ProdutoContratado    => "produto_contratado",
        TabelaProduto.ProdutoNaoContratado => "produto_nao_contratado",
        _                          => throw new ArgumentOutOfRangeException(nameof(t))
    };

    /// <summary>
    /// Add-on counterpart of the product mapping. Only the two known enum values produce a table
    /// name, and any other value throws before SQL text is built.
    /// </summary>
    private static string TabelaNome(TabelaAditivo t) => t switch
    {
        TabelaAditivo.AditivoContratado    => "aditivo_contratado",
        TabelaAditivo.AditivoNaoContratado => "aditivo_nao_contratado",
        _                          => throw new ArgumentOutOfRangeException(nameof(t))
    };

    /// <summary>
    /// Name lookups compare this against LOWER(nome), so the argument is trimmed and lower-cased
    /// here. Example: " Fiscal " matches a stored "FISCAL". SQLite's LOWER only folds ASCII
    /// letters, so accented names can still miss. A null or empty name becomes "".
    /// </summary>
    private static string Normalizar(string nome) =>
        string.IsNullOrEmpty(nome) ? string.Empty : nome.Trim().ToLowerInvariant();

    /// <summary>
    /// Always throws; it never returns. A message containing "no such table" is reported as a
    /// damaged install. Everything else becomes a generic database error, with the original kept as
    /// the inner exception.
    /// </summary>
    private static void TratarExcecao(Exception ex)
    {
        // The check is a case-insensitive substring match on the provider's message text. A
        // missing table is the only case singled out, and everything else falls to the generic
        // message below.
        if (ex.Message.Contains("no such table", StringComparison.OrdinalIgnoreCase))
            throw new InvalidOperationException(
                "Falha ao abrir conexão com banco de dados. Reinstale o Painel de Acesso BririLix.", ex);
        throw new InvalidOperationException("Erro inesperado no banco de dados.", ex);
    }

    // ─── Cliente ──────────────────────────────────────────────────────

    public async Task<ClienteDto> BuscarClienteAsync(CancellationToken ct = default)
    {
        // The try covers opening the connection as well as all four queries, so a failure to
        // connect also surfaces through TratarExcecao.
        try
        {
            // One connection is reused for the four sequential queries and disposed when the try
            // block exits, whether it exits normally or by exception.
            using var conn = _db.CreateConnection();
            const string sqlCliente = """
                SELECT
                    cnpj_cliente           AS CnpjCliente,
                    id_cliente_bririlix    AS IdClienteBririlix,
                    exibir_dados_relatorio AS ExibirDadosRelatorio,
                    razao_social           AS RazaoSocial,
                    cliente_valido         AS ClienteValido,
                    email                  AS Email,
                    senha                  AS Senha,
                    numero_serie           AS NumeroSerie,
                    logo                   AS Logo
                FROM cliente
                """;
            // Only the first cliente row is used. The writers keep at most one row.
            var row = await conn.QueryFirstOrDefaultAsync<ClienteRow>(
                new CommandDefinition(sqlCliente, cancellationToken: ct));
            // With no cliente row, the product and configuration tables are never read. The caller
            // gets an empty DTO even if those tables hold rows.
            if (row is null)
                return new ClienteDto();

            // Unlike the non-contracted query, this one also reads installation path, logo path
            // and serial key, because only produto_contratado has those columns.
            const string sqlContratado = """
                SELECT
                    codigo              AS Codigo,
                    nome                AS Nome,
                    logo                AS Logo,
                    status              AS Status,
                    link_download       AS LinkDownload,
                    link_informativo    AS LinkInformativo,
                    instalado           AS Instalado,
                    mes_cancelamento    AS MesCancelamento,
                    quantidade_empresas AS QuantidadeEmpresas,
                    mostrar_painel      AS MostrarPainel,
                    situacao_contrato   AS SituacaoContrato,
                    caminho_instalacao  AS CaminhoInstalacao,
                    caminho_logo        AS CaminhoLogo,
                    serial_key          AS SerialKey
                FROM produto_contratado
                """;
            // The rows are materialised into a list before the next query runs, and the mapping
            // into DTOs happens later in memory.
            var contratados = (await conn.QueryAsync<ProdutoContratadoRow>(
                new CommandDefinition(sqlContratado, cancellationToken: ct))).ToList();

            const string sqlNaoContratado = """
                SELECT
                    codigo              AS Codigo,
                    nome                AS Nome,
                    logo                AS Logo,
                    status              AS Status,
                    link_download       AS LinkDownload,
                    link_informativo    AS LinkInformativo,
                    instalado           AS Instalado,
                    mes_cancelamento    AS MesCancelamento,
                    quantidade_empresas AS QuantidadeEmpresas,
                    mostrar_painel      AS MostrarPainel,
                    situacao_contrato   AS SituacaoContrato
                FROM produto_nao_contratado
                """;
            // Rows come back in whatever order the database returns them, because no ORDER BY is
            // given.
            var naoContratados = (await conn.QueryAsync<ProdutoNaoContratadoRow>(
                new CommandDefinition(sqlNaoContratado, cancellationToken: ct))).ToList();

            // No LIMIT here, unlike ObterConfiguracaoAsync, so every configuracao_painel row
            // becomes an entry in Configuracao. AtualizarConfiguracaoAsync normally leaves at most
            // one.
            const string sqlConfig = """
                SELECT
                    data_ultimo_acesso AS DataUltimoAcesso,
                    tipo_instalacao    AS TipoInstalacao,
                    cnpj_cliente       AS CnpjCliente,
                    opt                AS Opt,
                    remoto             AS Remoto,
                    vacum              AS Vacum,
                    bkp                AS Bkp,
                    homologacao        AS Homologacao
                FROM configuracao_painel
                """;
            // An empty table gives an empty Configuracao list, not null.
            var config = (await conn.QueryAsync<ConfiguracaoRow>(
                new CommandDefinition(sqlConfig, cancellationToken: ct))).ToList();

            // NULL text columns become empty strings, so consumers never see null for these
            // fields.
            return new ClienteDto
            {
                CnpjCliente           = row.CnpjCliente ?? string.Empty,
                IdClienteBririlix     = row.IdClienteBririlix,
                ExibirDadosRelatorio  = row.ExibirDadosRelatorio != 0,
                RazaoSocial           = row.RazaoSocial ?? string.Empty,
                SituacaoCliente       = row.ClienteValido ?? string.Empty,
                Email                 = row.Email ?? string.Empty,
                Senha                 = row.Senha ?? string.Empty,
                NumeroSerie           = row.NumeroSerie ?? string.Empty,
                CaminhoLogo           = row.Logo ?? string.Empty,
                ProdutosContratados   = contratados.Select(MapProdutoContratado).ToList(),
                ProdutosNaoContratados = naoContratados.Select(MapProdutoNaoContratado).ToList(),
                Configuracao          = config.Select(MapConfiguracao).ToList()
            };
        }
        catch (Exception ex)
        {
            // The return after this call only satisfies the compiler, because TratarExcecao always
            // throws.
            TratarExcecao(ex);
            return new ClienteDto();
        }
    }

    /// <summary>
    /// Not wrapped in try/catch, so database errors reach the caller as thrown rather than through
    /// TratarExcecao. The client's product and configuration lists are not written here.
    /// </summary>
    public async Task AtualizarClienteAsync(ClienteDto c, CancellationToken ct = default)
    {
        // One connection carries the serial read, the delete and the insert, in that order.
        using var conn = _db.CreateConnection();

        // The stored serial has to be read before the DELETE below. Reading it afterwards would
        // always give null and lose the serial whenever the incoming one is blank.
        var serialExistente = await conn.ExecuteScalarAsync<string?>(
            new CommandDefinition("SELECT numero_serie FROM cliente LIMIT 1"
            , cancellationToken: ct));
        // Example: an incoming "  " with a stored "ABC" writes "ABC". An incoming "XYZ" writes
        // "XYZ". When neither is present, an empty string is written rather than NULL.
        var numeroSerie = !string.IsNullOrWhiteSpace(c.NumeroSerie) ? c.NumeroSerie : (serialExistente ?? string.Empty);

        // The table is cleared before the insert so that at most one row remains after this
        // method. The readers below rely on that with LIMIT 1 or QueryFirstOrDefault.
        await conn.ExecuteAsync(new CommandDefinition("DELETE FROM cliente"
            , cancellationToken: ct));
        // Parameter names follow the anonymous object below. @SituacaoCliente fills cliente_valido
        // and @Logo fills logo from the DTO's CaminhoLogo.
        const string sql = """
            INSERT INTO cliente
                (cnpj_cliente, id_cliente_bririlix, exibir_dados_relatorio,
                 razao_social, cliente_valido, email, senha, numero_serie, logo)
            VALUES
                (@CnpjCliente, @IdClienteBririlix, @ExibirDadosRelatorio,
                 @RazaoSocial, @SituacaoCliente, @Email, @Senha, @NumeroSerie, @Logo)
            """;

        // Convert.ToInt32 on the bool stores 1 or 0, which BuscarClienteAsync reads back with !=
        // 0.
        await conn.ExecuteAsync(new CommandDefinition(sql, new
        {
            c.CnpjCliente,
            c.IdClienteBririlix,
            ExibirDadosRelatorio = Convert.ToInt32(c.ExibirDadosRelatorio),
            c.RazaoSocial,
            c.SituacaoCliente,
            c.Email,
            c.Senha,
            NumeroSerie = numeroSerie,
            Logo = c.CaminhoLogo
        }, cancellationToken: ct));
    }

    /// <summary>
    /// Returns null when no workstation has this fingerprint or its serial_instalacao is NULL.
    /// ExecuteScalar takes the first column of the first row, so a duplicated fingerprint yields
    /// one of the rows.
    /// </summary>
    public async Task<string?> ObterSerialInstalacaoAsync(string fingerprint, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(
            new CommandDefinition(
                "SELECT serial_instalacao FROM workstation WHERE fingerprint = @fingerprint",
                new { fingerprint }, cancellationToken: ct));
    }

    /// <summary>
    /// Update only. A fingerprint with no workstation row changes nothing and creates nothing, and
    /// rows are created by SalvarWorkstationAsync.
    /// </summary>
    public async Task SalvarSerialInstalacaoAsync(string fingerprint, string serial, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET serial_instalacao = @serial WHERE fingerprint = @fingerprint",
            new { serial, fingerprint }, cancellationToken: ct));
    }

    /// <summary>
    /// Returns null when the cliente table is empty. LIMIT 1 relies on AtualizarClienteAsync
    /// keeping a single row.
    /// </summary>
    public async Task<string?> ObterCnpjClienteAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(
            new CommandDefinition("SELECT cnpj_cliente FROM cliente LIMIT 1", cancellationToken: ct));
    }

    /// <summary>
    /// Reads the same value AtualizarClienteAsync falls back to when it is given a blank serial.
    /// </summary>
    public async Task<string?> ObterNumeroSerieClienteAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(
            new CommandDefinition("SELECT numero_serie FROM cliente LIMIT 1", cancellationToken: ct));
    }

    /// <summary>
    /// Returns null for an empty versao table. Errors are rethrown through TratarExcecao, like
    /// BuscarClienteAsync.
    /// </summary>
    public async Task<VersaoDto?> BuscarVersaoAsync(CancellationToken ct = default)
    {
        try
        {
            using var conn = _db.CreateConnection();
            const string sql = """
                SELECT
                    versao              AS Versao,
                    detalhes            AS Detalhes,
                    tipo_atualizacao    AS TipoAtualizacao,
                    url_pacote          AS UrlPacote,
                    uuid                AS Uuid,
                    data_ultima_atualizacao AS DataUltimaAtualizacao,
                    exibir_release      AS ExibirRelease
                FROM versao
                """;
            // Takes the first row. AtualizarVersaoPainelAsync keeps the table to one row with id
            // 1.
            var row = await conn.QueryFirstOrDefaultAsync<VersaoRow>(
                new CommandDefinition(sql, cancellationToken: ct));
            return row is null ? null : MapVersao(row);
        }
        catch (Exception ex)
        {
            TratarExcecao(ex);
            // Only satisfies the compiler, since TratarExcecao never returns.
            return null;
        }
    }

    /// <summary>
    /// The caller's ExibirRelease and DataUltimaAtualizacao are ignored. The flag is carried over
    /// from the stored row, and the date comes from the local clock.
    /// </summary>
    public async Task AtualizarVersaoPainelAsync(VersaoDto v, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // Preserva o valor atual de exibir_release
        var exibirAtual = await conn.ExecuteScalarAsync<int>(
            new CommandDefinition("SELECT COALESCE(exibir_release, 0) FROM versao LIMIT 1"
            , cancellationToken: ct));
        // The flag was read before this delete because the delete removes it. With an empty table,
        // ExecuteScalar's default gives 0, so the first version row starts with exibir_release =
        // 0.
        await conn.ExecuteAsync(new CommandDefinition("DELETE FROM versao"
            , cancellationToken: ct));
        // The id is fixed at 1, so the replacement row always gets the same key.
        const string sql = """
            INSERT INTO versao
                (id, versao, detalhes, tipo_atualizacao, url_pacote,
                 uuid, data_ultima_atualizacao, exibir_release)
            VALUES
                (1, @Versao, @Detalhes, @TipoAtualizacao, @UrlPacote, @Uuid, @DataUltimaAtualizacao, @ExibirRelease)
            """;
        // The timestamp uses DateTime.Now, which is local time with no offset, formatted as
        // "yyyy-MM-dd HH:mm:ss" text.
        await conn.ExecuteAsync(new CommandDefinition(sql, new
        {
            v.Versao,
            v.Detalhes,
            v.TipoAtualizacao,
            v.UrlPacote,
            v.Uuid,
            DataUltimaAtualizacao = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"),
            ExibirRelease = exibirAtual
        }, cancellationToken: ct));
    }

    /// <summary>
    /// No versao row and a NULL flag both give 0 through COALESCE or ExecuteScalar's default, so
    /// the method returns false.
    /// </summary>
    public async Task<bool> ObterExibirReleaseAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var val = await conn.ExecuteScalarAsync<int>(
            new CommandDefinition("SELECT COALESCE(exibir_release, 0) FROM versao LIMIT 1"
            , cancellationToken: ct));
        // Only the exact value 1 counts as set. Any other non-zero value reads as false here.
        return val == 1;
    }

    /// <summary>
    /// Sets every versao row to 0, and does nothing when the table is empty.
    /// AtualizarVersaoPainelAsync then carries the 0 forward on the next version write.
    /// </summary>
    public async Task LimparExibirReleaseAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition("UPDATE versao SET exibir_release = 0"
            , cancellationToken: ct));
    }

    // ─── Produtos ─────────────────────────────────────────────────────

    public async Task<List<ProdutoSerialDto>> ObterSeriaisAsync(CancellationToken ct = default)
    {
        // Maps straight into ProdutoSerialDto through the aliases without a row class, so NULL
        // columns are not replaced with empty strings as MapProdutoContratado does.
        using var conn = _db.CreateConnection();
        var rows = await conn.QueryAsync<ProdutoSerialDto>(
            new CommandDefinition("SELECT serial_key AS SerialKey, nome AS Nome, status AS Status, situacao_contrato AS SituacaoContrato FROM produto_contratado"
            , cancellationToken: ct));
        return rows.ToList();
    }

    /// <summary>
    /// The name is compared after Normalizar. No match gives null, and several matching rows give
    /// the first row's serial.
    /// </summary>
    public async Task<string?> ObterSerialKeyProdutoAsync(string nomeProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(
            new CommandDefinition("SELECT serial_key FROM produto_contratado WHERE LOWER(nome) = @nome",
                new { nome = Normalizar(nomeProduto) }, cancellationToken: ct));
    }

    /// <summary>
    /// codigo is compared exactly, with no trimming or case folding, unlike the name-based lookups.
    /// The table comes from the enum mapping only.
    /// </summary>
    public async Task<bool> ProdutoExisteAsync(TabelaProduto tabela, string codigoProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var count = await conn.ExecuteScalarAsync<int>(
            new CommandDefinition(
                $"SELECT COUNT(*) FROM {TabelaNome(tabela)} WHERE codigo = @codigo",
                new { codigo = codigoProduto }, cancellationToken: ct));
        return count > 0;
    }

    /// <summary>
    /// A missing product and a NULL instalado both give false. Any non-zero value gives true, for
    /// example 2.
    /// </summary>
    public async Task<bool> ProdutoEstaInstaladoAsync(string nomeProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var result = await conn.ExecuteScalarAsync<int?>(
            new CommandDefinition(
                "SELECT instalado FROM produto_contratado WHERE LOWER(nome) = @nome",
                new { nome = Normalizar(nomeProduto) }, cancellationToken: ct));
        return result.HasValue && result.Value != 0;
    }

    public async Task<(string Status, bool Instalado)> ObterStatusProdutoAsync(
        string nomeProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // Dapper fills the value tuple by column position, so the SELECT order status, instalado
        // has to stay in step with the tuple's order.
        var row = await conn.QueryFirstOrDefaultAsync<(string? Status, int? Instalado)>(
            new CommandDefinition(
                "SELECT status, instalado FROM produto_contratado WHERE LOWER(nome) = @nome",
                new { nome = Normalizar(nomeProduto) }, cancellationToken: ct));
        // No matching product yields a default tuple, which gives ("", false). Instalado counts as
        // true for any non-zero value.
        return (row.Status ?? string.Empty, row.Instalado is not (null or 0));
    }

    /// <summary>
    /// ParamsProduto trims Nome, stores a null QuantidadeEmpresas as 0 and a null MostrarPainel as
    /// 0. An empty MesCancelamento is replaced with the current local month as "MM/yyyy".
    /// </summary>
    public async Task AdicionarProdutoAsync(ProdutoDto p, TabelaProduto tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // Only the contracted table has the install-path and logo-path columns, so each table gets
        // its own column list.
        var sql = tabela == TabelaProduto.ProdutoContratado
            ? $"INSERT INTO {TabelaNome(tabela)} (codigo, nome, logo, status, link_download, link_informativo, quantidade_empresas, mes_cancelamento, mostrar_painel, situacao_contrato, caminho_instalacao, caminho_logo) VALUES (@Codigo, @Nome, @Logo, @Status, @LinkDownload, @LinkInformativo, @QuantidadeEmpresas, @MesCancelamento, @MostrarPainel, @SituacaoContrato, @CaminhoInstalacao, @CaminhoLogo)"
            : $"INSERT INTO {TabelaNome(tabela)} (codigo, nome, logo, status, link_download, link_informativo, quantidade_empresas, mes_cancelamento, mostrar_painel, situacao_contrato) VALUES (@Codigo, @Nome, @Logo, @Status, @LinkDownload, @LinkInformativo, @QuantidadeEmpresas, @MesCancelamento, @MostrarPainel, @SituacaoContrato)";
        // No existence check is made here. ProdutoExisteAsync is separate, and a repeat codigo is
        // left to the table's own constraints.
        await conn.ExecuteAsync(new CommandDefinition(sql, ParamsProduto(p), cancellationToken: ct));
    }

    /// <summary>
    /// Keyed by codigo, which is never changed. A codigo with no row updates nothing. The same
    /// ParamsProduto defaults apply, so an empty MesCancelamento is overwritten with the current
    /// month.
    /// </summary>
    public async Task AtualizarProdutoAsync(ProdutoDto p, TabelaProduto tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var sql = tabela == TabelaProduto.ProdutoContratado
            ? $"UPDATE {TabelaNome(tabela)} SET nome = @Nome, logo = @Logo, status = @Status, link_download = @LinkDownload, link_informativo = @LinkInformativo, quantidade_empresas = @QuantidadeEmpresas, mes_cancelamento = @MesCancelamento, mostrar_painel = @MostrarPainel, situacao_contrato = @SituacaoContrato, caminho_instalacao = @CaminhoInstalacao, caminho_logo = @CaminhoLogo WHERE codigo = @Codigo"
            : $"UPDATE {TabelaNome(tabela)} SET nome = @Nome, logo = @Logo, status = @Status, link_download = @LinkDownload, link_informativo = @LinkInformativo, quantidade_empresas = @QuantidadeEmpresas, mes_cancelamento = @MesCancelamento, mostrar_painel = @MostrarPainel, situacao_contrato = @SituacaoContrato WHERE codigo = @Codigo";
        await conn.ExecuteAsync(new CommandDefinition(sql, ParamsProduto(p), cancellationToken: ct));
    }

    /// <summary>
    /// Deletes every row with this exact codigo from the chosen table. Favourites or workstation
    /// links that point at the product's id are not touched here.
    /// </summary>
    public async Task RemoverProdutoAsync(string codigoProduto, TabelaProduto tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            $"DELETE FROM {TabelaNome(tabela)} WHERE codigo = @codigo",
            new { codigo = codigoProduto }, cancellationToken: ct));
    }

    /// <summary>
    /// Every contracted row whose lower-cased name equals the normalised argument receives the
    /// serial, so two products sharing a name get the same key.
    /// </summary>
    public async Task AtualizarSerialProdutoAsync(string serialKey, string nomeProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE produto_contratado SET serial_key = @serialKey WHERE LOWER(nome) = @nome",
            new { serialKey, nome = Normalizar(nomeProduto) }, cancellationToken: ct));
    }

    /// <summary>
    /// The integer is stored as given, without clamping to 0 or 1. Readers treat any non-zero value
    /// as installed.
    /// </summary>
    public async Task AtualizarInstalacaoProdutoAsync(string nomeProduto, int instalado, TabelaProduto tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            $"UPDATE {TabelaNome(tabela)} SET instalado = @status WHERE LOWER(nome) = @nome",
            new { status = instalado, nome = Normalizar(nomeProduto) }, cancellationToken: ct));
    }

    /// <summary>
    /// Matches by normalised name in either product table, without checking the serial. Compare
    /// AtualizarStatusProdutoContratadoAsync.
    /// </summary>
    public async Task AtualizarStatusProdutoAsync(string nomeProduto, string novoStatus, TabelaProduto tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            $"UPDATE {TabelaNome(tabela)} SET status = @status WHERE LOWER(nome) = @nome",
            new { status = novoStatus, nome = Normalizar(nomeProduto) }, cancellationToken: ct));
    }

    /// <summary>
    /// Unlike AtualizarStatusProdutoAsync, this only changes the row whose serial also matches. A
    /// product with a NULL serial_key never matches.
    /// </summary>
    public async Task AtualizarStatusProdutoContratadoAsync(string serialKey, string nomeProduto, string status, CancellationToken ct = default)
    {
        // Passing a null serialKey also matches nothing, because the comparison with NULL is never
        // true in SQL.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE produto_contratado SET status = @status WHERE LOWER(nome) = @nome AND serial_key = @serialKey",
            new { status, nome = Normalizar(nomeProduto), serialKey }, cancellationToken: ct));
    }

    /// <summary>
    /// Returns null when no configuration row exists.
    /// </summary>
    public async Task<ConfiguracaoDto?> ObterConfiguracaoAsync(CancellationToken ct = default)
    {
        // LIMIT 1 takes just the first configuration row, while BuscarClienteAsync reads them all.
        using var conn = _db.CreateConnection();
        const string sql = """
            SELECT
                data_ultimo_acesso AS DataUltimoAcesso,
                tipo_instalacao    AS TipoInstalacao,
                cnpj_cliente       AS CnpjCliente,
                opt                AS Opt,
                remoto             AS Remoto,
                vacum              AS Vacum,
                bkp                AS Bkp,
                homologacao        AS Homologacao
            FROM configuracao_painel
            LIMIT 1
            """;
        var row = await conn.QueryFirstOrDefaultAsync<ConfiguracaoRow>(
            new CommandDefinition(sql, cancellationToken: ct));
        // When a row exists, MapConfiguracao turns an unparseable date into null and passes the
        // flags through as stored.
        return row is null ? null : MapConfiguracao(row);
    }

    /// <summary>
    /// Replaces the single configuration row, keeping the saved login credentials. Null flags are
    /// stored as 0 and a null date is stored as NULL.
    /// </summary>
    public async Task AtualizarConfiguracaoAsync(ConfiguracaoDto c, CancellationToken ct = default)
    {
        // The saved login has to be read before the DELETE below, because it lives in the same row
        // and would otherwise be lost with it.
        var credenciais = await ObterCredenciaisLoginAsync(ct);
        using var conn = _db.CreateConnection();
        // Removes every configuration row so the insert leaves exactly one.
        await conn.ExecuteAsync(new CommandDefinition("DELETE FROM configuracao_painel"
            , cancellationToken: ct));
        const string sql = """
            INSERT INTO configuracao_painel
                (data_ultimo_acesso, tipo_instalacao, cnpj_cliente, opt, remoto, vacum, bkp, homologacao)
            VALUES
                (@DataUltimoAcesso, @TipoInstalacao, @CnpjCliente, @Opt, @Remoto, @Vacum, @Bkp, @Homologacao)
            """;
        // The insert lists no login columns, so the new row starts without credentials until the
        // restore below runs.
        await conn.ExecuteAsync(new CommandDefinition(sql, new
        {
            DataUltimoAcesso = c.DataUltimoAcesso?.ToString("yyyy-MM-dd HH:mm:ss"),
            c.TipoInstalacao,
            c.CnpjCliente,
            Opt = c.Opt ?? 0,
            Remoto = c.Remoto ?? 0,
            Vacum = c.Vacum ?? 0,
            Bkp = c.Bkp ?? 0,
            Homologacao = c.Homologacao ?? 0
        }, cancellationToken: ct));
        // The pattern unwraps the nullable tuple. With no saved login, nothing is restored and the
        // login columns stay as the insert left them.
        if (credenciais is { } salvas)
            await SalvarCredenciaisLoginAsync(salvas.Email, salvas.SenhaCriptografada, ct);
    }

    // ─── Aditivos ─────────────────────────────────────────────────────

    public async Task<bool> AditivoExisteAsync(
        TabelaAditivo tabela, string menuKey, string codigoProduto, CancellationToken ct = default)
    {
        // Both menu_key and codigo_produto have to match. The table name comes only from the enum
        // mapping.
        using var conn = _db.CreateConnection();
        var count = await conn.ExecuteScalarAsync<int>(
            new CommandDefinition(
                $"SELECT COUNT(*) FROM {TabelaNome(tabela)} WHERE menu_key = @menuKey AND codigo_produto = @codigoProduto",
                new { menuKey, codigoProduto }, cancellationToken: ct));
        return count > 0;
    }

    /// <summary>
    /// No duplicate check is done here. AditivoExisteAsync is separate, and
    /// RemoverAditivosDuplicadosAsync removes pairs that end up in both tables or twice in one.
    /// </summary>
    public async Task AdicionarAditivoAsync(
        string nomeAditivo, string produto, string menuKey,
        string situacao, string codigoProduto, TabelaAditivo tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            $"INSERT INTO {TabelaNome(tabela)} (nome_aditivo, produto, menu_key, situacao, codigo_produto) " +
            "VALUES (@NomeAditivo, @Produto, @MenuKey, @Situacao, @CodigoProduto)",
            new { NomeAditivo = nomeAditivo, Produto = produto, MenuKey = menuKey, Situacao = situacao, CodigoProduto = codigoProduto }, cancellationToken: ct));
    }

    /// <summary>
    /// Matches on produto, not codigo_produto as AditivoExisteAsync does, and deletes every row
    /// with that menu_key and produto.
    /// </summary>
    public async Task RemoverAditivoAsync(string menuKey, string produto, TabelaAditivo tabela, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            $"DELETE FROM {TabelaNome(tabela)} WHERE menu_key = @menuKey AND produto = @produto",
            new { menuKey, produto }, cancellationToken: ct));
    }

    /// <summary>
    /// Looks only at (menu_key, produto) pairs, so a pair that appears twice in the same table also
    /// counts, not just one found in both tables.
    /// </summary>
    public async Task RemoverAditivosDuplicadosAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();

        // Identifica duplicados em ambas as tabelas simultaneamente
        const string sqlDuplicados =
            "SELECT menu_key AS MenuKey, produto AS Produto " +
            "FROM (SELECT menu_key, produto FROM aditivo_contratado " +
            "      UNION ALL " +
            "      SELECT menu_key, produto FROM aditivo_nao_contratado) " +
            "GROUP BY menu_key, produto " +
            "HAVING COUNT(*) > 1";

        // The tuple is filled by column position, in the order MenuKey, Produto. Example: a pair
        // with one row in each table has a count of 2, so it is listed once.
        var duplicados = (await conn.QueryAsync<(string MenuKey, string Produto)>(
            new CommandDefinition(sqlDuplicados, cancellationToken: ct))).ToList();

        // For each duplicated pair, every row with that key is deleted from both tables, and no
        // copy is kept. A later sync has to insert it again into the right table.
        foreach (var (menuKey, produto) in duplicados)
        {
            // The table names are literals here rather than going through TabelaNome, so the
            // interpolated SQL only ever sees these two names.
            foreach (var tabela in new[] { "aditivo_contratado", "aditivo_nao_contratado" })
            {
                // Up to two deletes run per duplicated pair, one per table, on the same
                // connection.
                await conn.ExecuteAsync(new CommandDefinition(
                    $"DELETE FROM {tabela} WHERE menu_key = @menuKey AND produto = @produto",
                    new { menuKey, produto }, cancellationToken: ct));
            }
        }
    }

    /// <summary>
    /// Keeps only the aditivo rows whose menu_key is still in the client's lists. A null client
    /// returns without touching anything. Null menu keys are dropped from the lists.
    /// </summary>
    public async Task RemoverMenuKeysAusentesAsync(ClienteDto cliente, CancellationToken ct = default)
    {
        // This check comes before any list is read or any connection opened.
        if (cliente is null) return;

        // Only the add-on lists are read from the client. Its product lists play no part here.
        var keysContratados   = cliente.AditivosContratados?.Where(a => a.MenuKey != null).Select(a => a.MenuKey!).ToList()
                                ?? new List<string>();
        // A null list and a list with no non-null keys both end up empty, which skips that table's
        // delete below.
        var keysNaoContratados = cliente.AditivosNaoContratados?.Where(a => a.MenuKey != null).Select(a => a.MenuKey!).ToList()
                                 ?? new List<string>();

        // Opened only after the key lists are built, so a null client never opens a connection.
        using var conn = _db.CreateConnection();
        // An empty list skips the delete entirely, so a client with no add-ons of one kind leaves
        // that table unchanged instead of emptying it. Dapper expands NOT IN @keys into one
        // parameter per key.
        if (keysContratados.Count > 0)
        {
            // Rows whose menu_key is NULL are kept, because NULL NOT IN (...) never evaluates to
            // true.
            await conn.ExecuteAsync(new CommandDefinition(
                "DELETE FROM aditivo_contratado WHERE menu_key NOT IN @keys", new { keys = keysContratados }, cancellationToken: ct));
        }

        if (keysNaoContratados.Count > 0)
        {
            await conn.ExecuteAsync(new CommandDefinition(
                "DELETE FROM aditivo_nao_contratado WHERE menu_key NOT IN @keys", new { keys = keysNaoContratados }, cancellationToken: ct));
        }
    }

    // ─── Seleção de Produtos / Favoritos (multi-workstation) ─────────

    public async Task<bool> WorkstationTemFavoritosAsync(int workstationId, CancellationToken ct = default)
    {
        // True when the workstation has at least one favourite row, whether or not its products
        // still exist.
        using var conn = _db.CreateConnection();
        var count = await conn.ExecuteScalarAsync<int>(
            new CommandDefinition(
                "SELECT COUNT(*) FROM produto_favorito WHERE workstation_id = @workstationId",
                new { workstationId }, cancellationToken: ct));
        return count > 0;
    }

    /// <summary>
    /// The inner join drops favourites whose produto_id no longer matches a contracted product, so
    /// deleted products vanish from the result without cleanup.
    /// </summary>
    public async Task<List<string>> BuscarNomesFavoritosAsync(int workstationId, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var result = await conn.QueryAsync<string>(new CommandDefinition(
            "SELECT pc.nome FROM produto_favorito pf " +
            "INNER JOIN produto_contratado pc ON pf.produto_id = pc.id " +
            "WHERE pf.workstation_id = @workstationId",
            new { workstationId }, cancellationToken: ct));
        // An empty list means no favourites or none that still resolve. Order follows the
        // database.
        return result.ToList();
    }

    /// <summary>
    /// Replaces the workstation's favourites: all of its rows are removed first, then one row is
    /// inserted per name. A name with no matching contracted product inserts nothing. A name
    /// matching several products inserts one row for each.
    /// </summary>
    public async Task SalvarFavoritosAsync(int workstationId, List<string> nomesFavoritos, CancellationToken ct = default)
    {
        // Deleting first makes the save a full replacement, and an empty nomesFavoritos simply
        // clears the workstation.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "DELETE FROM produto_favorito WHERE workstation_id = @workstationId",
            new { workstationId }, cancellationToken: ct));
        // One insert runs per name. A repeated name in the list inserts the same product again.
        foreach (var nome in nomesFavoritos)
        {
            // nome is compared as given, without Normalizar, unlike the other name lookups in this
            // class.
            await conn.ExecuteAsync(new CommandDefinition(
                "INSERT INTO produto_favorito (produto_id, workstation_id) " +
                "SELECT id, @workstationId FROM produto_contratado WHERE nome = @nome",
                new { workstationId, nome }, cancellationToken: ct));
        }
    }

    /// <summary>
    /// Ordered by id, so the listing has a stable order across calls.
    /// </summary>
    public async Task<List<WorkstationDto>> ListarWorkstationsAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        const string sql = """
            SELECT
                id                  AS Id,
                fingerprint         AS Fingerprint,
                placa_mae_id        AS PlacaMaeId,
                bios_serial         AS BiosSerial,
                system_uuid         AS SystemUuid,
                rotulo              AS Rotulo,
                tipo                AS Tipo,
                admin               AS Admin,
                serial_instalacao   AS SerialInstalacao,
                sistema_operacional AS SistemaOperacional,
                liberar_acesso      AS LiberarAcesso
            FROM workstation
            ORDER BY id
            """;
        var rows = await conn.QueryAsync<WorkstationRow>(
            new CommandDefinition(sql, cancellationToken: ct));
        // MapWorkstation fills NULL text with empty strings and a NULL tipo with "workstation".
        return rows.Select(MapWorkstation).ToList();
    }

    /// <summary>
    /// No matching fingerprint yields 0 through ExecuteScalar's default. Callers treat 0 as "not
    /// registered".
    /// </summary>
    public async Task<int> ObterIdWorkstationAsync(string fingerprint, CancellationToken ct = default)
    {
        // When several rows share the fingerprint, ExecuteScalar takes the first row's id.
        using var conn = _db.CreateConnection();
        // COALESCE does not apply when no row exists; the 0 then comes from ExecuteScalar's
        // default.
        return await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COALESCE(id, 0) FROM workstation WHERE fingerprint = @fingerprint",
            new { fingerprint }, cancellationToken: ct));
    }

    /// <summary>
    /// Returns 1 only for tipo exactly 'servidor'. A missing id also gives 0.
    /// </summary>
    public async Task<int> ObterServidorWorkstationAsync(int workstationId, CancellationToken ct = default)
    {
        // Example: tipo 'Servidor' with a capital gives 0, because the comparison is exact.
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT CASE WHEN tipo = 'servidor' THEN 1 ELSE 0 END FROM workstation WHERE id = @id",
            new { id = workstationId }, cancellationToken: ct));
    }

    /// <summary>
    /// Returns the stored admin value as is, and only NULL becomes 0. A missing id also gives 0
    /// through ExecuteScalar's default.
    /// </summary>
    public async Task<int> ObterAdminWorkstationAsync(int workstationId, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COALESCE(admin, 0) FROM workstation WHERE id = @id",
            new { id = workstationId }, cancellationToken: ct));
    }

    /// <summary>
    /// Null for an unknown id or a NULL rotulo.
    /// </summary>
    public async Task<string?> ObterRotuloWorkstationAsync(int workstationId, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(new CommandDefinition(
            "SELECT rotulo FROM workstation WHERE id = @id",
            new { id = workstationId }, cancellationToken: ct));
    }

    /// <summary>
    /// Runs the same query as ObterSerialInstalacaoAsync, keyed by fingerprint.
    /// </summary>
    public async Task<string?> ObterSerialWorkstationAsync(string fingerprint, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(new CommandDefinition(
            "SELECT serial_instalacao FROM workstation WHERE fingerprint = @fingerprint",
            new { fingerprint }, cancellationToken: ct));
    }

    /// <summary>
    /// Keyed by id, whereas SalvarSerialInstalacaoAsync writes the same column by fingerprint. An
    /// unknown id changes nothing.
    /// </summary>
    public async Task AtualizarSerialWorkstationAsync(int workstationId, string serial, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET serial_instalacao = @serial WHERE id = @id",
            new { id = workstationId, serial }, cancellationToken: ct));
    }

    /// <summary>
    /// No check that the id exists. An unknown id updates nothing and raises no error.
    /// </summary>
    public async Task AtualizarRotuloWorkstationAsync(int id, string rotulo, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET rotulo = @rotulo WHERE id = @id",
            new { id, rotulo }, cancellationToken: ct));
    }

    /// <summary>
    /// Stored as given. AcessoPermitidoAsync only counts admin = 1, so any other value does not
    /// grant access.
    /// </summary>
    public async Task AtualizarAdminWorkstationAsync(int id, int admin, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET admin = @admin WHERE id = @id",
            new { id, admin }, cancellationToken: ct));
    }

    /// <summary>
    /// Server rows are excluded from the update, so their access cannot be revoked through this
    /// method. AcessoPermitidoAsync always grants them access through tipo anyway.
    /// </summary>
    public async Task AtualizarLiberarAcessoWorkstationAsync(int id, int liberarAcesso, CancellationToken ct = default)
    {
        // An unknown id or a server row leaves the update with no effect, and nothing tells the
        // caller.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET liberar_acesso = @liberarAcesso WHERE id = @id AND tipo != 'servidor'",
            new { id, liberarAcesso }, cancellationToken: ct));
    }

    /// <summary>
    /// Access is granted when any one of these holds: the workstation is a server, it is admin, or
    /// it has been explicitly released. NULL flags count as 0, and an unknown id returns false.
    /// </summary>
    public async Task<bool> AcessoPermitidoAsync(int workstationId, CancellationToken ct = default)
    {
        // The flags have to equal exactly 1. Example: admin = 2 and liberar_acesso = 0 on a
        // non-server gives a count of 0, so access is denied.
        using var conn = _db.CreateConnection();
        var count = await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COUNT(*) FROM workstation WHERE id = @id AND " +
            "(tipo = 'servidor' OR COALESCE(admin,0) = 1 OR COALESCE(liberar_acesso,0) = 1)",
            new { id = workstationId }, cancellationToken: ct));
        return count > 0;
    }

    /// <summary>
    /// Upserts by fingerprint. A new server starts as admin with access released; any other type
    /// starts with both off.
    /// </summary>
    public async Task SalvarWorkstationAsync(
        string fingerprint,
        string placaMaeId,
        string biosSerial,
        string systemUuid,
        string rotulo,
        string tipo,
        string sistemaOperacional,
        string serialInstalacao = "",
        CancellationToken ct = default)
    {
        // The count and the later insert or update are separate statements on one connection, with
        // no transaction around them.
        using var conn = _db.CreateConnection();
        var existe = await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COUNT(*) FROM workstation WHERE fingerprint = @fingerprint",
            new { fingerprint }, cancellationToken: ct));

        // Both flags derive from tipo alone, so a server gets admin = 1 and liberar_acesso = 1 on
        // insert.
        var adminInit = tipo == "servidor" ? 1 : 0;
        // The comparison is exact and case-sensitive, like the SQL checks on 'servidor'.
        var liberarAcessoInit = tipo == "servidor" ? 1 : 0;

        // The debug line records which branch is about to run.
        _logger.LogDebug("[REPO] Workstation {Fingerprint} — {Acao} (tipo={Tipo}).",
            fingerprint, existe == 0 ? "INSERT" : "UPDATE", tipo);

        // A count of 0 means no row has this fingerprint, so a new row is inserted. Any other
        // count takes the update branch, which touches every row with the fingerprint.
        if (existe == 0)
        {
            // New rows take the flags from tipo and the serial exactly as given, so the default ""
            // is stored as an empty string.
            await conn.ExecuteAsync(new CommandDefinition("""
                INSERT INTO workstation
                    (fingerprint, placa_mae_id, bios_serial, system_uuid, rotulo, tipo, admin, liberar_acesso, sistema_operacional, serial_instalacao)
                VALUES (@fingerprint, @placaMaeId, @biosSerial, @systemUuid, @rotulo, @tipo, @adminInit, @liberarAcessoInit, @sistemaOperacional, @SerialInstalacao)
                """, new { fingerprint, placaMaeId, biosSerial, systemUuid, rotulo, tipo, adminInit, liberarAcessoInit, sistemaOperacional, SerialInstalacao = serialInstalacao }, cancellationToken: ct));
        }
        else
        {
            // MAX keeps the flags from going down. Example: a row with admin 1 re-saved as tipo
            // "workstation" computes MAX(1, 0) = 1 and stays admin. An empty serial keeps the
            // stored one.
            await conn.ExecuteAsync(new CommandDefinition("""
                UPDATE workstation
                SET rotulo              = @rotulo,
                    tipo                = @tipo,
                    placa_mae_id        = @placaMaeId,
                    bios_serial         = @biosSerial,
                    system_uuid         = @systemUuid,
                    admin               = MAX(COALESCE(admin, 0), @adminInit),
                    liberar_acesso      = MAX(COALESCE(liberar_acesso, 0), @liberarAcessoInit),
                    sistema_operacional = @sistemaOperacional,
                    serial_instalacao   = CASE WHEN @SerialInstalacao = '' THEN serial_instalacao ELSE @SerialInstalacao END
                WHERE fingerprint = @fingerprint
                """, new { fingerprint, placaMaeId, biosSerial, systemUuid, rotulo, tipo, adminInit, liberarAcessoInit, sistemaOperacional, SerialInstalacao = serialInstalacao }, cancellationToken: ct));
        }
    }

    /// <summary>
    /// Null for an unknown id or a workstation with no version recorded yet.
    /// </summary>
    public async Task<string?> ObterVersaoUuidWorkstationAsync(int workstationId, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(new CommandDefinition(
            "SELECT versao_uuid FROM workstation WHERE id = @id",
            new { id = workstationId }, cancellationToken: ct));
    }

    /// <summary>
    /// Records the version this workstation has seen. releaseExibido defaults to false, so a
    /// version change shows the release note again unless the caller says otherwise.
    /// </summary>
    public async Task AtualizarVersaoWorkstationAsync(int workstationId, string versaoUuid, string versaoAtual, bool releaseExibido = false, CancellationToken ct = default)
    {
        // All three columns are overwritten together. An unknown id changes nothing.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET versao_uuid = @versaoUuid, versao_atual = @versaoAtual, release_exibido = @exibido WHERE id = @id",
            new { id = workstationId, versaoUuid, versaoAtual, exibido = releaseExibido ? 1 : 0 }, cancellationToken: ct));
    }

    /// <summary>
    /// Only 1 counts as shown. NULL, a missing id and any other value read as false.
    /// </summary>
    public async Task<bool> ObterReleaseExibidoWorkstationAsync(int workstationId, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var val = await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COALESCE(release_exibido, 0) FROM workstation WHERE id = @id",
            new { id = workstationId }, cancellationToken: ct));
        return val == 1;
    }

    /// <summary>
    /// Sets the flag that ObterReleaseExibidoWorkstationAsync reads. An unknown id changes nothing.
    /// </summary>
    public async Task MarcarReleaseExibidoWorkstationAsync(int workstationId, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET release_exibido = 1 WHERE id = @id",
            new { id = workstationId }, cancellationToken: ct));
    }

    /// <summary>
    /// Only links with ativo = 1 count. The product name is normalised and compared against
    /// LOWER(pc.nome), and no active link gives null.
    /// </summary>
    public async Task<string?> ObterSerialWorkstationProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<string?>(new CommandDefinition(
            "SELECT wp.serial_key FROM workstation_produto wp " +
            "INNER JOIN produto_contratado pc ON wp.produto_id = pc.id " +
            "WHERE wp.workstation_id = @workstationId AND LOWER(pc.nome) = @nome AND wp.ativo = 1",
            new { workstationId, nome = Normalizar(nomeProduto) }, cancellationToken: ct));
    }

    /// <summary>
    /// Applies the same join and filters as ObterSerialWorkstationProdutoAsync but counts rows. An
    /// active link whose serial_key is NULL still counts.
    /// </summary>
    public async Task<bool> WorkstationTemSerialProdutoAsync(int workstationId, string nomeProduto, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var count = await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COUNT(*) FROM workstation_produto wp " +
            "INNER JOIN produto_contratado pc ON wp.produto_id = pc.id " +
            "WHERE wp.workstation_id = @workstationId AND LOWER(pc.nome) = @nome AND wp.ativo = 1",
            new { workstationId, nome = Normalizar(nomeProduto) }, cancellationToken: ct));
        return count > 0;
    }

    /// <summary>
    /// Links a serial to the workstation for the named contracted product. ON CONFLICT depends on a
    /// unique key over (workstation_id, produto_id), so a repeat call updates the serial,
    /// reactivates the link and refreshes the date. If no product matches the name, nothing is
    /// inserted.
    /// </summary>
    public async Task SalvarWorkstationProdutoAsync(int workstationId, string nomeProduto, string serial, CancellationToken ct = default)
    {
        // The validation time is the local clock as "yyyy-MM-dd HH:mm:ss" text. A name that
        // matches several products writes one link per product.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "INSERT INTO workstation_produto (workstation_id, produto_id, serial_key, ativo, data_validacao) " +
            "SELECT @workstationId, pc.id, @serial, 1, @dataValidacao " +
            "FROM produto_contratado pc WHERE LOWER(pc.nome) = @nome " +
            "ON CONFLICT(workstation_id, produto_id) DO UPDATE SET serial_key = @serial, ativo = 1, data_validacao = @dataValidacao",
            new { workstationId, nome = Normalizar(nomeProduto), serial, dataValidacao = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") },
            cancellationToken: ct));
    }

    // ─── Verificação de persistência ──────────────────────────────────

    public async Task<bool> TemConexaoConfiguradaAsync(CancellationToken ct = default)
    {
        // SELECT 1 makes a full round trip, so a connection that fails to open or to query both
        // end up in the catch.
        try
        {
            using var conn = _db.CreateConnection();
            await conn.ExecuteScalarAsync<int>(new CommandDefinition("SELECT 1"
            , cancellationToken: ct));
            return true;
        }
        catch
        {
            // The bare catch also swallows cancellation and any other exception, so a cancelled
            // token reads as "not configured" rather than being thrown.
            return false;
        }
    }

    public async Task<(string Email, string SenhaCriptografada)?> ObterCredenciaisLoginAsync(
        CancellationToken ct = default)
    {
        // Reads the login columns from the configuration row that AtualizarConfiguracaoAsync
        // preserves across its delete and insert.
        using var conn = _db.CreateConnection();
        const string sql = """
            SELECT login_email AS Email, login_senha_enc AS SenhaCriptografada
            FROM configuracao_painel
            LIMIT 1
            """;
        // Filled by column position, so login_email has to stay first and login_senha_enc second.
        // With no row, both fields are null.
        var row = await conn.QueryFirstOrDefaultAsync<(string? Email, string? SenhaCriptografada)>(
            new CommandDefinition(sql, cancellationToken: ct));

        // A row with both fields empty or NULL, or no row at all, means "no saved login" and
        // returns null. A single non-empty field is still returned.
        if (string.IsNullOrEmpty(row.Email) && string.IsNullOrEmpty(row.SenhaCriptografada))
            return null;

        // The fields come back as stored. One can be null or empty while the other is not.
        return row;
    }

    /// <summary>
    /// Writes to every configuracao_painel row with no WHERE clause. If the table is empty, nothing
    /// is saved.
    /// </summary>
    public async Task SalvarCredenciaisLoginAsync(
        string email, string senhaCriptografada, CancellationToken ct = default)
    {
        // Every row gets the same pair. AtualizarConfiguracaoAsync calls this right after its
        // insert, so the new single row receives the preserved credentials.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition("""
            UPDATE configuracao_painel
            SET login_email = @Email, login_senha_enc = @Senha
            """,
            new { Email = email, Senha = senhaCriptografada }, cancellationToken: ct));
    }

    /// <summary>
    /// Writes empty strings rather than NULL. ObterCredenciaisLoginAsync treats both empty as "no
    /// saved login" and returns null.
    /// </summary>
    public async Task LimparCredenciaisLoginAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition("""
            UPDATE configuracao_painel
            SET login_email = '', login_senha_enc = ''
            """
            , cancellationToken: ct));
    }

    /// <summary>
    /// Clears the client data, all workstation–product serial links and the product serials.
    /// Workstations, favourites, configuration and credentials are kept.
    /// </summary>
    public async Task LimparDadosSessaoAsync(CancellationToken ct = default)
    {
        // The three statements run one after another on one connection. If one fails, the ones
        // before it stay applied.
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition("DELETE FROM cliente"
            , cancellationToken: ct));
        await conn.ExecuteAsync(new CommandDefinition("DELETE FROM workstation_produto"
            , cancellationToken: ct));
        // Products stay in place. Only their serials are set to NULL, so ObterSeriaisAsync
        // afterwards returns rows with no serial.
        await conn.ExecuteAsync(new CommandDefinition("UPDATE produto_contratado SET serial_key = NULL"
            , cancellationToken: ct));
    }

    // ─── Mappers ──────────────────────────────────────────────────────

    private static ProdutoDto MapProdutoContratado(ProdutoContratadoRow p) => new()
    {
        CodigoProduto     = p.Codigo ?? string.Empty,
        Nome               = p.Nome ?? string.Empty,
        Logo               = p.Logo ?? string.Empty,
        SituacaoProduto    = p.Status ?? string.Empty,
        LinkDownload       = p.LinkDownload ?? string.Empty,
        LinkInformativo    = p.LinkInformativo ?? string.Empty,
        Instalado          = p.Instalado ?? 0,
        MesCancelamento    = p.MesCancelamento ?? string.Empty,
        QuantidadeEmpresas = (int)(p.QuantidadeEmpresas ?? 0m),
        MostrarPainel      = (p.MostrarPainel ?? 0) != 0,
        SituacaoContrato   = p.SituacaoContrato ?? string.Empty,
        CaminhoInstalacao  = p.CaminhoInstalacao ?? string.Empty,
        CaminhoLogo        = p.CaminhoLogo ?? string.Empty,
        SerialKey          = p.SerialKey ?? string.Empty
    };

    /// <summary>
    /// The non-contracted DTO has no path or serial values set here, so those properties keep
    /// whatever defaults ProdutoDto gives them.
    /// </summary>
    private static ProdutoDto MapProdutoNaoContratado(ProdutoNaoContratadoRow p) => new()
    {
        CodigoProduto      = p.Codigo ?? string.Empty,
        Nome               = p.Nome ?? string.Empty,
        Logo               = p.Logo ?? string.Empty,
        SituacaoProduto    = p.Status ?? string.Empty,
        LinkDownload       = p.LinkDownload ?? string.Empty,
        LinkInformativo    = p.LinkInformativo ?? string.Empty,
        Instalado          = p.Instalado ?? 0,
        MesCancelamento    = p.MesCancelamento ?? string.Empty,
        QuantidadeEmpresas = (int)(p.QuantidadeEmpresas ?? 0m),
        MostrarPainel      = (p.MostrarPainel ?? 0) != 0,
        SituacaoContrato   = p.SituacaoContrato ?? string.Empty
    };

    /// <summary>
    /// DateTime.TryParse uses the current culture. A NULL or unparseable value becomes null, and
    /// the stored "yyyy-MM-dd HH:mm:ss" form parses back.
    /// </summary>
    private static ConfiguracaoDto MapConfiguracao(ConfiguracaoRow c) => new()
    {
        DataUltimoAcesso = DateTime.TryParse(c.DataUltimoAcesso, out var dt) ? dt : null,
        TipoInstalacao   = c.TipoInstalacao ?? string.Empty,
        CnpjCliente      = c.CnpjCliente ?? string.Empty,
        Opt              = c.Opt,
        Remoto           = c.Remoto,
        Vacum            = c.Vacum,
        Bkp              = c.Bkp,
        Homologacao      = c.Homologacao
    };

    /// <summary>
    /// Only Versao is replaced with an empty string when NULL. The other text fields and
    /// ExibirRelease stay null.
    /// </summary>
    private static VersaoDto MapVersao(VersaoRow v) => new()
    {
        Versao                = v.Versao ?? string.Empty,
        Detalhes              = v.Detalhes,
        TipoAtualizacao       = v.TipoAtualizacao,
        UrlPacote             = v.UrlPacote,
        Uuid                  = v.Uuid,
        DataUltimaAtualizacao = v.DataUltimaAtualizacao,
        ExibirRelease         = v.ExibirRelease
    };

    /// <summary>
    /// SerialInstalacao and SistemaOperacional are passed through without the empty-string fallback
    /// the other text fields get.
    /// </summary>
    private static WorkstationDto MapWorkstation(WorkstationRow w) => new()
    {
        Id                 = w.Id,
        Fingerprint        = w.Fingerprint ?? string.Empty,
        PlacaMaeId         = w.PlacaMaeId ?? string.Empty,
        BiosSerial         = w.BiosSerial ?? string.Empty,
        SystemUuid         = w.SystemUuid ?? string.Empty,
        Rotulo             = w.Rotulo ?? string.Empty,
        Tipo               = w.Tipo ?? "workstation",
        Admin              = w.Admin,
        SerialInstalacao   = w.SerialInstalacao,
        SistemaOperacional = w.SistemaOperacional,
        LiberarAcesso      = w.LiberarAcesso
    };

    /// <summary>
    /// Shared by insert and update. The non-contracted SQL ignores the two path parameters.
    /// </summary>
    private static object ParamsProduto(ProdutoDto p) => new
    {
        Codigo             = p.CodigoProduto,
        Nome               = p.Nome.Trim(),   // remove espaços nas extremidades
        p.Logo,
        Status             = p.SituacaoProduto,
        p.LinkDownload,
        p.LinkInformativo,
        QuantidadeEmpresas = p.QuantidadeEmpresas ?? 0,
        MesCancelamento    = string.IsNullOrEmpty(p.MesCancelamento) ? DateTime.Now.ToString("MM/yyyy") : p.MesCancelamento,
        MostrarPainel      = Convert.ToInt32(p.MostrarPainel ?? false),
        p.SituacaoContrato,
        p.CaminhoLogo,
        p.CaminhoInstalacao
    };
}
