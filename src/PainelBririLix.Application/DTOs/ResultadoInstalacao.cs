namespace PainelBririLix.Application.DTOs;

/// <summary>Resultado da instalação de um produto.</summary>
public class ResultadoInstalacao
{
}
