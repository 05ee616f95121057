/*
 * Carries the settings of one database connection.
 */
namespace PainelBririLix.Application.DTOs;

/// <summary>Transferência dos dados de conexão com o banco de dados.</summary>
public class ConexaoDto
{
    public int    Id          { get; set; }
    /// <summary>
    /// TipoConexao defaults to the string "0", not a number.
    /// </summary>
    public string TipoConexao { get; set; } = "0";
    public string Descricao   { get; set; } = string.Empty;
    public string Servidor    { get; set; } = string.Empty;
    /// <summary>
    /// The port is kept as a string and defaults to "5432", the usual PostgreSQL port.
    /// </summary>
    public string Porta       { get; set; } = "5432";
    public string Usuario     { get; set; } = string.Empty;
    public string Senha       { get; set; } = string.Empty;
    public string BancoDados  { get; set; } = string.Empty;
}
