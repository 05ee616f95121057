/*
 * Stores and reads machine records in the workstation table, keyed by fingerprint, through Dapper
 * with a fresh connection per call. Dates travel as invariant "yyyy-MM-dd HH:mm:ss" text. Writes
 * format them that way, and Map parses them back as UTC, turning missing or unparseable text into
 * default or null. SaveMachineAsync is an upsert done as a count followed by an insert or an
 * update. Reads go through SqlSelect, whose column aliases match MachineRow's property names.
 */
using System.Globalization;
using Dapper;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Data;

namespace PainelBririLix.Infrastructure.Repositories;

/// <summary>
/// Registro de licença desta máquina na tabela workstation, pela fingerprint. Datas em UTC.
/// </summary>
public sealed class LicenseRepository : ILicenseRepository
{
    /// <summary>
    /// Has no fractional seconds or offset, so a time of 14:05:09.750 is stored as 14:05:09 and
    /// reads back 750 ms earlier.
    /// </summary>
    private const string FormatoData = "yyyy-MM-dd HH:mm:ss";
    private readonly IDbConnectionFactory _db;
    public LicenseRepository(IDbConnectionFactory db) => _db = db;

    /// <summary>
    /// Every property is nullable so NULL columns and text dates load without conversion errors.
    /// Map then applies the defaults.
    /// </summary>
    private sealed class MachineRow
    {
        public int Id { get; init; }
        public string? Fingerprint { get; init; }
        public string? Tipo { get; init; }
        public string? PlacaMaeId { get; init; }
        public string? BiosSerial { get; init; }
        public string? SystemUuid { get; init; }
        public string? SistemaOperacional { get; init; }
        public string? Rotulo { get; init; }
        public string? SerialInstalacao { get; init; }
        public string? DataColeta { get; init; }
        public string? UltimoAcessoApi { get; init; }
        public int? LiberarAcesso { get; init; }
        public int? Admin { get; init; }
    }

    /// <summary>
    /// The aliases make snake_case columns such as placa_mae_id bind to MachineRow properties by
    /// name. Callers append their own WHERE clause to this text.
    /// </summary>
    private const string SqlSelect = """
        SELECT id AS Id, fingerprint AS Fingerprint, tipo AS Tipo, placa_mae_id AS PlacaMaeId,
               bios_serial AS BiosSerial, system_uuid AS SystemUuid, sistema_operacional AS SistemaOperacional,
               rotulo AS Rotulo, serial_instalacao AS SerialInstalacao, data_coleta AS DataColeta,
               ultimo_acesso_api AS UltimoAcessoApi, liberar_acesso AS LiberarAcesso, admin AS Admin
        FROM workstation
        """;

    public async Task SaveMachineAsync(MachineRecord r, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // One anonymous object supplies the parameters for both the COUNT and the insert or
        // update. SystemUuid gives the property the name written in the SQL. A null
        // UltimoAcessoApi stays null, so the UPDATE branch clears the stored value.
        var param = new
        {
            r.Fingerprint, r.Tipo, r.PlacaMaeId, r.BiosSerial, SystemUuid = r.SystemUUID, r.SistemaOperacional,
            r.Rotulo, r.SerialInstalacao, r.Admin, r.LiberarAcesso,
            DataColeta = r.DataColeta.ToString(FormatoData, CultureInfo.InvariantCulture),
            UltimoAcessoApi = r.UltimoAcessoApi?.ToString(FormatoData, CultureInfo.InvariantCulture)
        };
        // Zero matching rows selects the INSERT, and one or more selects the UPDATE, which
        // rewrites every row with that fingerprint. The count and the write are separate
        // statements with no transaction in this method.
        var existe = await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COUNT(*) FROM workstation WHERE fingerprint = @Fingerprint", param, cancellationToken: ct));
        // An existing row keeps its admin/liberar_acesso flags, and its label and serial when the
        // new ones are empty.
        await conn.ExecuteAsync(new CommandDefinition(existe == 0
            ? """
              INSERT INTO workstation
                  (fingerprint, tipo, placa_mae_id, bios_serial, system_uuid, sistema_operacional, rotulo,
                   serial_instalacao, admin, liberar_acesso, data_coleta, ultimo_acesso_api)
              VALUES (@Fingerprint, @Tipo, @PlacaMaeId, @BiosSerial, @SystemUuid, @SistemaOperacional, @Rotulo,
                      @SerialInstalacao, @Admin, @LiberarAcesso, @DataColeta, @UltimoAcessoApi)
              """
            : """
              UPDATE workstation
              SET tipo = @Tipo, placa_mae_id = @PlacaMaeId, bios_serial = @BiosSerial, system_uuid = @SystemUuid,
                  sistema_operacional = @SistemaOperacional,
                  rotulo = CASE WHEN @Rotulo = '' THEN rotulo ELSE @Rotulo END,
                  serial_instalacao = CASE WHEN @SerialInstalacao = '' THEN serial_instalacao ELSE @SerialInstalacao END,
                  data_coleta = @DataColeta, ultimo_acesso_api = @UltimoAcessoApi
              WHERE fingerprint = @Fingerprint
              """, param, cancellationToken: ct));
    }

    /// <summary>
    /// Returns null when no row has the fingerprint. With duplicate fingerprints it returns
    /// whichever row the database yields first.
    /// </summary>
    public async Task<MachineRecord?> GetByFingerprintAsync(string fingerprint, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var row = await conn.QueryFirstOrDefaultAsync<MachineRow>(new CommandDefinition(
            SqlSelect + " WHERE fingerprint = @fingerprint", new { fingerprint }, cancellationToken: ct));
        return row is null ? null : Map(row);
    }

    /// <summary>
    /// The server record is the row with the lowest id whose tipo is 'servidor'. A row with a NULL
    /// tipo is not matched here, even though Map would read it as "workstation".
    /// </summary>
    public async Task<MachineRecord?> GetServidorAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var row = await conn.QueryFirstOrDefaultAsync<MachineRow>(new CommandDefinition(
            SqlSelect + " WHERE tipo = 'servidor' ORDER BY id LIMIT 1", cancellationToken: ct));
        return row is null ? null : Map(row);
    }

    /// <summary>
    /// Returns true only when the table has no rows of any tipo.
    /// </summary>
    public async Task<bool> IsEmptyAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        return await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            "SELECT COUNT(*) FROM workstation", cancellationToken: ct)) == 0;
    }

    /// <summary>
    /// Stamps the current UTC time in FormatoData. A fingerprint with no row changes nothing and
    /// raises no error.
    /// </summary>
    public async Task UpdateUltimoAcessoApiAsync(string fingerprint, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        await conn.ExecuteAsync(new CommandDefinition(
            "UPDATE workstation SET ultimo_acesso_api = @agora WHERE fingerprint = @fingerprint",
            new { fingerprint, agora = DateTime.UtcNow.ToString(FormatoData, CultureInfo.InvariantCulture) },
            cancellationToken: ct));
    }

    /// <summary>
    /// Returns null for null, empty or differently formatted text, for example text with a 'T'
    /// separator or with milliseconds. AssumeUniversal together with AdjustToUniversal gives a Kind
    /// of Utc without shifting the clock value.
    /// </summary>
    private static DateTime? LerData(string? valor) =>
        DateTime.TryParseExact(valor, FormatoData, CultureInfo.InvariantCulture,
            DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out var data) ? data : null;

    /// <summary>
    /// Fills defaults for NULL columns: empty strings, tipo "workstation" and flags 0. DataColeta
    /// becomes DateTime.MinValue when its text cannot be read.
    /// </summary>
    private static MachineRecord Map(MachineRow w) => new()
    {
        Id                 = w.Id,
        Fingerprint        = w.Fingerprint ?? string.Empty,
        Tipo               = w.Tipo ?? "workstation",
        PlacaMaeId         = w.PlacaMaeId ?? string.Empty,
        BiosSerial         = w.BiosSerial ?? string.Empty,
        SystemUUID         = w.SystemUuid ?? string.Empty,
        SistemaOperacional = w.SistemaOperacional ?? string.Empty,
        Rotulo             = w.Rotulo ?? string.Empty,
        SerialInstalacao   = w.SerialInstalacao ?? string.Empty,
        DataColeta         = LerData(w.DataColeta) ?? default,
        UltimoAcessoApi    = LerData(w.UltimoAcessoApi),
        LiberarAcesso      = w.LiberarAcesso ?? 0,
        Admin              = w.Admin ?? 0
    };
}
