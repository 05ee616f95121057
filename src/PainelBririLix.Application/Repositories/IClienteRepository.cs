/*
 * Exposes a single read, the client CNPJ as a plain string.
 */
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Application.Repositories;

public interface IClienteRepository
{
    Task<string> ObterCnpjAsync(CancellationToken ct = default);
}
