/*
 * Contract with one method that gathers a HardwareData snapshot.
 */
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Domain.Interfaces;

public interface IMachineInfoCollector
{
    HardwareData Coletar();
}
