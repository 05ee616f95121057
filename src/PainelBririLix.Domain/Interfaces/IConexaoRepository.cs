/*
 * Contract for listing, inserting, updating and deleting saved Conexao entries. Each call takes an
 * optional cancellation token, and deletion works by integer id.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Domain.Interfaces;

public interface IConexaoRepository
{
    Task<List<Conexao>> ListarAsync(CancellationToken ct = default);
    Task<int> InserirAsync(Conexao conexao, CancellationToken ct = default);
    Task AtualizarAsync(Conexao conexao, CancellationToken ct = default);
    Task ExcluirAsync(int id, CancellationToken ct = default);
}
