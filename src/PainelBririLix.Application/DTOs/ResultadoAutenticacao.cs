namespace PainelBririLix.Application.DTOs;

/// <summary>Resultado da autenticação do painel.</summary>
public class ResultadoAutenticacao
{
}
