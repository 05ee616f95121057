/*
 * Copies the files from a "regocx" folder next to the executable into Windows system folders,
 * registers them, and installs fonts. Main first makes sure the process runs as Administrator,
 * relaunching itself elevated through the shell if needed. It then walks the folder once. The file
 * extension decides the handling: .dll/.ocx files are copied and registered with regsvr32, .ttf
 * fonts are copied and added to the system font table, and some companion extensions are only
 * copied. Each failure is printed to the console, and processing moves on to the next file.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Threading;
using Microsoft.Win32;

class Program
{
    /// <summary>
    /// Well-known Win32 values: the message that tells top-level windows the font table changed,
    /// and the broadcast handle that sends it to all of them.
    /// </summary>
    private const int WM_FONTCHANGE = 0x001D;
    /// <summary>
    /// HRESULT that .NET puts on an IOException for a Win32 sharing violation; the copy retry loop
    /// matches only this code.
    /// </summary>
    private const int ERROR_SHARING_VIOLATION_HRESULT = unchecked((int)0x80070020);
    private static readonly IntPtr HWND_BROADCAST = new IntPtr(0xffff);

    [DllImport("gdi32.dll", CharSet = CharSet.Auto)]
    private static extern int AddFontResource(string lpFileName);

    [DllImport("user32.dll", CharSet = CharSet.Auto)]
    private static extern bool PostMessage(IntPtr hWnd, int Msg, IntPtr wParam, IntPtr lParam);

    static void Main()
    {
        // Either returns with admin rights already present, or ends this process, so everything
        // below runs elevated.
        VerificarPermissaoAdministrador();

        string pastaDLL = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "regocx");
        // The System folder is always the copy target; SysWOW64 is used below only if it exists.
        string pastaSystem32 = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System);
        string pastaWindows = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Windows);
        string pastaSysWow64 = Path.Combine(pastaWindows, "SysWOW64");
        string pastaFonts = Path.Combine(pastaWindows, "Fonts");

        if (!Directory.Exists(pastaDLL))
        {
            Console.WriteLine($"Pasta de arquivos não encontrada: {pastaDLL}");
            Console.WriteLine("Pressione qualquer tecla para sair...");
            Console.ReadKey();
            return;
        }

        CopiarERegistrarArquivos(pastaDLL, pastaSystem32, pastaSysWow64, pastaFonts);
    }

    static void VerificarPermissaoAdministrador()
    {
        if (!IsAdministrator())
        {
            RestartAsAdministrator();
        }
    }

    static bool IsAdministrator()
    {
        WindowsIdentity identity = WindowsIdentity.GetCurrent();
        WindowsPrincipal principal = new WindowsPrincipal(identity);
        return principal.IsInRole(WindowsBuiltInRole.Administrator);
    }

    static void RestartAsAdministrator()
    {
        // MainModule can be null, so the path is null-checked before it is used to relaunch.
        string? exePath = Process.GetCurrentProcess().MainModule?.FileName;
        if (exePath == null)
        {
            Console.WriteLine("Não foi possível determinar o caminho do executável.");
            Console.WriteLine("Pressione qualquer tecla para sair...");
            Console.ReadKey();
            Environment.Exit(1);
            return;
        }

        // The "runas" verb needs the shell (UseShellExecute = true) and triggers the elevation
        // prompt.
        var psi = new ProcessStartInfo(exePath)
        {
            UseShellExecute = true,
            Verb = "runas"
        };

        try
        {
            Process.Start(psi);
            // The elevated copy does the work, so this non-elevated instance exits right away with
            // code 0.
            Environment.Exit(0);
        }
        catch (Exception ex)
        {
            // Reached when Process.Start throws, for example when the user declines the elevation
            // prompt.
            Console.WriteLine("Não foi possível reiniciar com permissões de administrador.");
            Console.WriteLine($"Motivo: {ex.Message}");
            Console.WriteLine("Execute o programa manualmente como Administrador.");
            Console.WriteLine("Pressione qualquer tecla para sair...");
            Console.ReadKey();
            Environment.Exit(1);
        }
    }

    static void CopiarERegistrarArquivos(string pastaDLL, string pastaSystem32, string pastaSysWow64, string pastaFonts)
    {
        // Takes only the files directly inside the folder, not subfolders. An empty folder still
        // prints a count of 0 and the closing lines.
        string[] arquivos = Directory.GetFiles(pastaDLL);
        Console.WriteLine($"Iniciando registro de {arquivos.Length} arquivo(s)...");
        Console.WriteLine("=======================================================================================");

        foreach (string arquivo in arquivos)
        {
            string nomeArquivo = Path.GetFileName(arquivo);
            // Lowercased so "X.OCX" matches ".ocx". A file with no extension gets "", which falls
            // to the warning branch.
            string extensao = Path.GetExtension(nomeArquivo).ToLower();

            // The try sits inside the loop, so a copy that throws skips only the rest of that
            // file's steps and the loop continues.
            try
            {
                if (extensao == ".dll" || extensao == ".ocx")
                {
                    string destino32 = Path.Combine(pastaSystem32, nomeArquivo);
                    CopiarArquivoComNovaTentativa(arquivo, destino32);
                    // Registration runs on the copied file in the system folder, not on the source
                    // file.
                    RegistrarDLL(destino32);
                    if (Directory.Exists(pastaSysWow64))
                    {
                        string destino64 = Path.Combine(pastaSysWow64, nomeArquivo);
                        CopiarArquivoComNovaTentativa(arquivo, destino64);
                        RegistrarDLL(destino64);
                    }
                }
                else if (extensao == ".ttf")
                {
                    string destinoFont = Path.Combine(pastaFonts, nomeArquivo);
                    CopiarArquivoComNovaTentativa(arquivo, destinoFont);
                    RegistrarFont(destinoFont, nomeArquivo);
                }
                else if (extensao == ".dep" || extensao == ".oca" || extensao == ".lib" || extensao == ".exp")
                {
                    string destinoSys32 = Path.Combine(pastaSystem32, nomeArquivo);
                    CopiarArquivoComNovaTentativa(arquivo, destinoSys32);
                    if (Directory.Exists(pastaSysWow64))
                    {
                        string destinoSysWow = Path.Combine(pastaSysWow64, nomeArquivo);
                        CopiarArquivoComNovaTentativa(arquivo, destinoSysWow);
                    }
                }
                else
                {
                    Console.WriteLine($"[AVISO] Extensão não reconhecida, arquivo ignorado: {nomeArquivo}");
                }
            }
            catch (UnauthorizedAccessException ex)
            {
                Console.WriteLine($"[ERRO] Permissão negada ao processar {nomeArquivo}: {ex.Message}");
            }
            catch (Exception ex)
            {
                Console.WriteLine($"[ERRO] Falha ao processar {nomeArquivo}: {ex.Message}");
            }
        }

        Console.WriteLine("=======================================================================================");
        Console.WriteLine("Concluído.");
        Console.WriteLine("Pressione qualquer tecla para sair...");
        Console.ReadKey();
    }

    static void CopiarArquivoComNovaTentativa(string origem, string destino, int tentativas = 5, int delayMs = 1000)
    {
        // With the defaults, a file that stays locked is tried 5 times. Each failure is followed
        // by a 1000 ms wait, the last one included, so about 5 s pass before the exception below.
        for (int i = 0; i < tentativas; i++)
        {
            try
            {
                // Overwrites an existing destination. Any IOException other than a sharing
                // violation is not caught here and goes straight up to the caller's per-file
                // handler.
                File.Copy(origem, destino, true);
                Console.WriteLine($"Copiado: {destino}");
                return;
            }
            catch (IOException ex) when (ex.HResult == ERROR_SHARING_VIOLATION_HRESULT)
            {
                Console.WriteLine($"[AVISO] Arquivo em uso, tentativa {i + 1}/{tentativas}. Aguardando {delayMs}ms...");
                Thread.Sleep(delayMs);
            }
        }
        throw new IOException($"Não foi possível copiar '{origem}' após {tentativas} tentativas.");
    }

    static void RegistrarDLL(string dllPath)
    {
        try
        {
            // /s runs regsvr32 silently; without it, a dialog would block WaitForExit until
            // someone closed it.
            var psi = new ProcessStartInfo("regsvr32", $"/s \"{dllPath}\"")
            {
                CreateNoWindow = true,
                UseShellExecute = false
            };
            using (Process? proc = Process.Start(psi))
            {
                proc?.WaitForExit();
                // If Process.Start returned null, proc?.ExitCode is null, so the error branch runs
                // with an empty code.
                if (proc?.ExitCode == 0)
                    Console.WriteLine($"Registrado: {dllPath}");
                else
                    Console.WriteLine($"[ERRO] Falha ao registrar (código {proc?.ExitCode}): {dllPath}");
            }
        }
        catch (Exception ex)
        {
            Console.WriteLine($"[ERRO] Exceção ao registrar {dllPath}: {ex.Message}");
        }
    }

    static void RegistrarFont(string fontPath, string nomeArquivo)
    {
        try
        {
            // AddFontResource returns how many fonts it added; 0 means failure, and in that case
            // no registry entry is written.
            if (AddFontResource(fontPath) > 0)
            {
                // Maps the display name to the file name. For example, "Foo.ttf" becomes the value
                // "Foo (TrueType)" = "Foo.ttf".
                Registry.SetValue(
                    @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts",
                    Path.GetFileNameWithoutExtension(nomeArquivo) + " (TrueType)",
                    nomeArquivo
                );
                // Posted after the registry write so running applications can refresh their font
                // lists.
                PostMessage(HWND_BROADCAST, WM_FONTCHANGE, IntPtr.Zero, IntPtr.Zero);
                Console.WriteLine($"Fonte registrada: {fontPath}");
            }
            else
            {
                Console.WriteLine($"[ERRO] Falha ao registrar fonte: {fontPath}");
            }
        }
        catch (Exception ex)
        {
            Console.WriteLine($"[ERRO] Exceção ao registrar fonte {fontPath}: {ex.Message}");
        }
    }
}
