/*
 * Immutable record of five hardware and system text values that IFingerprintService.Collect
 * returns.
 */
namespace PainelBririLix.Domain.Entities;

public sealed record HardwareData(string PlacaMaeId, string BiosSerial, string SystemUUID, string OsCaption, string Rotulo);
