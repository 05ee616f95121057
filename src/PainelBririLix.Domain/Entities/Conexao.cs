/*
 * Holds the settings for one database connection as plain mutable properties. Every text property
 * has a default, so none starts out null. The port is kept as text with a numeric default.
 */
namespace PainelBririLix.Domain.Entities;

public class Conexao
{
    public int Id { get; set; }
    public string TipoConexao { get; set; } = "0";
    public string Descricao { get; set; } = string.Empty;
    public string Servidor { get; set; } = string.Empty;
    public string Porta { get; set; } = "5432";
    public string Usuario { get; set; } = string.Empty;
    public string Senha { get; set; } = string.Empty;
    public string BancoDados { get; set; } = string.Empty;
}
