namespace PainelBririLix.Infrastructure.Data;

/// <summary>
/// Connection string do banco local coff.dat (ex.: "Data Source=C:\BririLix\PainelBririLix\coff.dat").
/// </summary>
public sealed class DatabaseOptions
{
    public string ConnectionString { get; set; } = string.Empty;
}
