/*
 * Carries the updated client from a synchronization, with an optional notice that is null when
 * none is given.
 */
namespace PainelBririLix.Application.DTOs;

public sealed record SincronizacaoResultado(ClienteDto ClienteAtualizado, AvisoMensagem? Aviso = null);

/// <summary>
/// A notice starts unread because Lida defaults to false.
/// </summary>
public sealed record AvisoMensagem(string Texto, string Departamento, DateTime DataHora, bool Lida = false);
