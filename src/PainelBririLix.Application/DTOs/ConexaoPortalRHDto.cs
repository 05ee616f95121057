namespace PainelBririLix.Application.DTOs;

/// <summary>Transferência dos dados de conexão com o banco de dados do portal do servidor.</summary>
public class ConexaoPortalRHDto
{
    /// <summary>
    /// Same shape as ConexaoDto without Id, TipoConexao or Descricao. Porta also defaults to
    /// "5432".
    /// </summary>
    public string Servidor   { get; set; } = string.Empty;
    public string Porta      { get; set; } = "5432";
    public string Usuario    { get; set; } = string.Empty;
    public string Senha      { get; set; } = string.Empty;
    public string BancoDados { get; set; } = string.Empty;
}
