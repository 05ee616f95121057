using System.Runtime.InteropServices;
using System.Runtime.Versioning;

namespace PainelBririLix.Infrastructure.Services;

[SupportedOSPlatform("windows")]
internal sealed class MapeadorRedeService
{
    [DllImport("mpr.dll", CharSet = CharSet.Unicode)]
    private static extern int WNetAddConnection2(
        ref NETRESOURCE lpNetResource,
        string? lpPassword,
        string? lpUsername,
        uint dwFlags);

    [DllImport("mpr.dll", CharSet = CharSet.Unicode)]
    private static extern int WNetGetConnection(
        string lpLocalName,
        System.Text.StringBuilder lpRemoteName,
        ref int lpnLength);

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    private struct NETRESOURCE
    {
        public uint   dwScope;
        public uint   dwType;
        public uint   dwDisplayType;
        public uint   dwUsage;
        public string lpLocalName;
        public string lpRemoteName;
        public string lpComment;
        public string lpProvider;
    }

    private const uint RESOURCETYPE_DISK = 1;

    // CONNECT_UPDATE_PROFILE: persiste o vínculo em HKCU\Network\<letra>
    // para o conector de rede do Windows reconectar nas próximas sessões.
    private const uint CONNECT_UPDATE_PROFILE = 0x00000001;

    /// <summary>Verifica se uma letra de drive específica já está mapeada como NetWork.</summary>
    public bool DriveJaMapeado(string letraDrive)
    {
        var letra = NormalizarLetra(letraDrive);
        return DriveInfo.GetDrives()
            .Any(d => d.DriveType == DriveType.Network &&
                      d.Name.StartsWith(letra, StringComparison.OrdinalIgnoreCase));
    }

    /// <summary>
    /// Procura um drive já mapeado cujo destino UNC corresponda ao caminho fornecido.
    /// Retorna a letra do drive (ex.: "T:") ou null se não encontrado.
    /// </summary>
    public string? EncontrarDriveMapeado(string uncPath)
    {
        foreach (var drive in DriveInfo.GetDrives().Where(d => d.DriveType == DriveType.Network))
        {
            var letra = NormalizarLetra(drive.Name);
            // 300 characters is the buffer size; a remote name longer than that makes the call
            // fail and the drive is skipped.
            var sb    = new System.Text.StringBuilder(300);
            var len   = sb.Capacity;
            // Comparison is against the full UNC text, so "\\HOST" does not match a drive mapped
            // to "\\HOST\SHARE".
            if (WNetGetConnection(letra, sb, ref len) == 0 &&
                string.Equals(sb.ToString(), uncPath, StringComparison.OrdinalIgnoreCase))
                return letra;
        }
        return null;
    }

    /// <summary>
    /// Retorna a próxima letra livre a partir da Z (de trás para frente),
    /// ignorando A-C (reservadas por convenção para discos locais).
    /// Null se nenhuma disponível.
    /// </summary>
    public string? EncontrarLetraDisponivel()
    {
        var emUso = DriveInfo.GetDrives()
            .Select(d => char.ToUpperInvariant(d.Name[0]))
            .ToHashSet();

        // The search runs from Z down to D, e.g. with D:, E: and Z: in use it returns "Y:".
        for (var c = 'Z'; c >= 'D'; c--)
        {
            if (!emUso.Contains(c))
                return c + ":";
        }
        return null;
    }

    /// <summary>
    /// Mapeia <paramref name="uncPath"/> para <paramref name="letraDrive"/>.
    /// Persiste com CONNECT_UPDATE_PROFILE para reconectar nas próximas sessões.
    /// </summary>
    public (bool Sucesso, int CodigoErro, string? Descricao) MapearDrive(
        string  uncPath,
        string  letraDrive,
        string? usuario = null,
        string? senha   = null)
    {
        var resource = new NETRESOURCE
        {
            dwType       = RESOURCETYPE_DISK,
            lpLocalName  = NormalizarLetra(letraDrive),
            lpRemoteName = uncPath,
        };

        // The Win32 API takes the password before the user name, the reverse of this method's
        // parameters.
        int resultado = WNetAddConnection2(ref resource, senha, usuario, CONNECT_UPDATE_PROFILE);

        return resultado switch
        {
            0     => (true,  0,        null), // mapeado com sucesso
            85 when EncontrarDriveMapeado(uncPath) == resource.lpLocalName
                  => (true,  0,        null), // já atribuída a este compartilhamento — ok
            _     => (false, resultado, DescricaoErro(resultado)),
        };
    }

    private static string NormalizarLetra(string letraDrive) =>
        letraDrive.TrimEnd('\\', '/').TrimEnd(':').ToUpperInvariant() + ":";

    internal static string DescricaoErro(int codigo) => codigo switch
    {
        5    => "Acesso negado. O servidor exige autenticação.",
        53   => "Servidor não encontrado. Verifique se ele está ligado e acessível na rede.",
        67   => "Nome de compartilhamento inválido.",
        85   => "A letra de drive já está em uso por outro recurso.",
        86   => "Senha incorreta.",
        1219 => "Conflito de sessão. Feche outras conexões com este servidor e tente novamente.",
        1222 => "Nenhuma rede disponível. Verifique sua conexão.",
        1326 => "Usuário ou senha incorretos.",
        _    => $"Erro de rede (código {codigo}).",
    };

    /// <summary>Códigos Win32 que indicam necessidade de credenciais — vale a pena pedir ao cliente.</summary>
    internal static readonly HashSet<int> ErrosDeAutenticacao = new()
    {
        5,    // ACCESS_DENIED
        86,   // WRONG_PASSWORD
        1326, // LOGON_FAILURE (wrong username/password)
        1327, // ACCOUNT_RESTRICTION
        1328, // INVALID_LOGON_HOURS
    };
}
