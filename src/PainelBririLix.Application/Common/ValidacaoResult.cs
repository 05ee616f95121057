namespace PainelBririLix.Application.Common;

/// <summary>
/// Representa o resultado de uma operação de conferência/validação.
/// </summary>
/// <param name="Sucesso">Indica se a operação foi bem-sucedida</param>
/// <param name="Mensagem">Mensagem descritiva do resultado</param>
/// <param name="Dados">Dados adicionais retornados (opcional)</param>
public sealed record ValidacaoResult(
    bool Sucesso,
    string Mensagem,
    string? Dados = null)
{
    /// <summary>
    /// Cria um resultado de sucesso.
    /// </summary>
    public static ValidacaoResult Ok(string? dados = null) => new(true, string.Empty, dados);

    /// <summary>
    /// Cria um resultado de erro.
    /// </summary>
    public static ValidacaoResult Erro(string mensagem) => new(false, mensagem);

    /// <summary>
    /// Cria um resultado de acesso negado (bloqueado).
    /// </summary>
    public static ValidacaoResult AcessoBloqueado(string mensagem) => new(false, mensagem) { EhBloqueado = true };

    /// <summary>
    /// Indica se o erro é de acesso bloqueado.
    /// </summary>
    public bool EhBloqueado { get; init; }
}
