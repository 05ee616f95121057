/*
 * Lists and saves tasks as TarefaDto; saving returns no id or result.
 */
using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Services;

public interface ITarefaService
{
    Task<List<TarefaDto>> ListarAsync(CancellationToken ct = default);
    Task SalvarAsync(TarefaDto dto, CancellationToken ct = default);
}
