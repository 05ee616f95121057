/*
 * Contract for saving MachineRecord entries, fetching one by fingerprint, fetching the server
 * record, checking whether the store is empty, and recording a machine's latest API access by
 * fingerprint.
 */
using System.Threading;
using System.Threading.Tasks;
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Domain.Interfaces;

public interface ILicenseRepository
{
    Task SaveMachineAsync(MachineRecord record, CancellationToken ct = default);
    /// <summary>
    /// A null result means no record matches the given fingerprint.
    /// </summary>
    Task<MachineRecord?> GetByFingerprintAsync(string fingerprint, CancellationToken ct = default);
    Task<MachineRecord?> GetServidorAsync(CancellationToken ct = default);
    Task<bool> IsEmptyAsync(CancellationToken ct = default);
    Task UpdateUltimoAcessoApiAsync(string fingerprint, CancellationToken ct = default);
}
