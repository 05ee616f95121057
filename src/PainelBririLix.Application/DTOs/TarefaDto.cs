/*
 * Describes a scheduled task. It holds what to run, the database connection it uses, and the
 * companies, Exercicios, Competencias and TiposNota to import. It also holds its scheduling, retry
 * and timeout settings.
 */
namespace PainelBririLix.Application.DTOs;

public class TarefaDto
{
    public int Id { get; set; }
    public string Nome { get; set; } = string.Empty;
    public string Descricao { get; set; } = string.Empty;
    /// <summary>
    /// Tipo defaults to ImportacaoNotas and Prioridade to Normal when not set.
    /// </summary>
    public string Tipo { get; set; } = "ImportacaoNotas";
    public string Prioridade { get; set; } = "Normal";
    public string CaminhoExecutavel { get; set; } = string.Empty;
    public string Argumentos { get; set; } = string.Empty;

    // Campos de conexão do banco de dados
    public int ConexaoId { get; set; }
    /// <summary>
    /// The connection fields are held flat as separate values rather than as a ConexaoDto.
    /// </summary>
    public string ConexaoDescricao { get; set; } = string.Empty;
    public string ConexaoServidor { get; set; } = string.Empty;
    public string ConexaoPorta { get; set; } = string.Empty;
    public string ConexaoUsuario { get; set; } = string.Empty;
    public string ConexaoSenha { get; set; } = string.Empty;
    public string ConexaoBancoDados { get; set; } = string.Empty;

    // ImportacaoNotas - Campos específicos
    public List<string> EmpresasSelecionadas { get; set; } = new();
    /// <summary>
    /// Exercicios and Competencias are single strings, while companies and note types are lists.
    /// </summary>
    public string Exercicios { get; set; } = string.Empty;
    public string Competencias { get; set; } = string.Empty;
    public List<string> TiposNota { get; set; } = new();

    public bool Ativa { get; set; } = true;
    /// <summary>
    /// Recorrencia defaults to Unica, while Cron starts empty and DataHoraUnica starts as null.
    /// </summary>
    public string Recorrencia { get; set; } = "Unica";
    public string Cron { get; set; } = string.Empty;
    public DateTime? DataHoraUnica { get; set; } = null;
    /// <summary>
    /// Defaults are 3 attempts, a 30-minute timeout, no overlap, not all companies, and version 1.
    /// </summary>
    public int Tentativas { get; set; } = 3;
    public int TimeoutMinutos { get; set; } = 30;
    public bool PermiteSobreposicao { get; set; } = false;
    public bool TodasEmpresas { get; set; } = false;
    public int Versao { get; set; } = 1;
}
