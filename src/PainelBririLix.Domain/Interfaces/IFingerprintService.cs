/*
 * Contract for gathering HardwareData and computing a fingerprint string from three of its
 * identifiers.
 */
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Domain.Interfaces;

public interface IFingerprintService
{
    string Calculate(string placaMaeId, string biosSerial, string systemUUID);

    HardwareData Collect();
}
