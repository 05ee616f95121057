using System.Security.Cryptography;
using System.Text;
using Microsoft.Extensions.Logging;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Infrastructure.Licensing
{
    /// <summary>
    /// Implementação da interface IFingerprintService de domínio, com ILogger de infraestrutura para detalhamento dos cálculos de hardware e hashes.
    /// 
    /// Aborda deliberadamente fingerprint determinístico para garantir estabilidade.
    /// 
    /// Considera a ordem de hardware entrada (PlacaMae + BIOS + UUID).
    /// </summary>
    public sealed class FingerprintService : IFingerprintService
    {
        private const int FingerprintLength = 16;

        private readonly IMachineInfoCollector _collector;
        private readonly ILogger<FingerprintService> _logger;

        public FingerprintService(IMachineInfoCollector collector, ILogger<FingerprintService> logger)
        {
            _collector = collector;
            _logger = logger;
        }

        // Calcula um fingerprint determinístico (SHA-256) baseado em Placa-Mãe + BIOS + UUID
        public string Calculate(string placaMaeId, string biosSerial, string systemUUID)
        {
            // The '|' separators keep field boundaries distinct, so ("ab","c") and ("a","bc") hash
            // differently; field order changes the result.
            string valor = $"{placaMaeId}|{biosSerial}|{systemUUID}";
            byte[] bytes = SHA256.HashData(Encoding.UTF8.GetBytes(valor));
            // 32 hash bytes give 64 hex characters, of which the first 16 are kept, so the
            // fingerprint holds 64 bits. Lowercasing keeps the output stable for comparison.
            string fingerprint = Convert.ToHexString(bytes).ToLowerInvariant()[..FingerprintLength];
            _logger.LogDebug("[FINGERPRINT] Calculado: {Fingerprint} (MB={PlacaMae}).", fingerprint, placaMaeId);
            return fingerprint;
        }

        // Coleta os dados de hardware
        public HardwareData Collect() => _collector.Coletar();
    }
}
