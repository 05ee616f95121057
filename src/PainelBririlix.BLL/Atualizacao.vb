Imports PainelBririlix.Modelo
Imports GerenciadorExtracao
Imports System.IO
Imports System.Text
Imports System.Environment
Imports System.Management
Imports System.Threading.Tasks

''' <summary>
''' Updates one product in stages: it downloads the package, kills the running programs installed
''' under the application directory, extracts the package, and then runs the product's executable
''' silently to update the database structure. Each stage reports its progress through the
''' ProgressoAtualizado event.
''' </summary>
Public Class Atualizacao
    ''' <summary>
    ''' Supplies the install directory used to decide which processes to kill, and the client data
    ''' checked before the structure update.
    ''' </summary>
    Private ReadOnly _appContext As GDContext

    Public Sub New(appContext As GDContext)
        If appContext Is Nothing Then
            Throw New ArgumentNullException(NameOf(appContext))
        End If
        _appContext = appContext
    End Sub

    ''' <summary>
    ''' Uses the shared GDContext.Instancia, so the null check in the other constructor also applies
    ''' to it.
    ''' </summary>
    Public Sub New()
        Me.New(GDContext.Instancia)
    End Sub

    Public Sub FechaAplicacao()
        Dim NomeProjeto As New List(Of String) From
            {"CadastroGeral",
             "ClubeHipico",
             "Contábil",
             "Controller",
             "Cooperativa",
             "Custos",
             "Declarar",
             "EscritaFiscal",
             "Fluxo",
             "FolhaPagamento",
             "Formulários",
             "Lalur",
             "CertificadoDigital.UI.Windows",
             "Importacao.UI.Windows",
             "RelatorioPersonalizado.UI.Windows",
             "Declaracao.UI.Windows",
             "Relatorio.UI.Windows",
             "Defis.UI.Windows",
             "CRUD.UI.Windows",
             "WebService.UI.Windows",
             "ComumWin.UI.Windows",
             "Email.UI.Windows",
             "eSocialCargaInicial.UI",
             "eSocialMensageria.UI",
             "ApuracaoMensal.UI.Windows",
             "CEP.UI.Windows",
             "CND.UI.Windows",
             "IBPT.UI.Windows",
             "PGDASD.UI.Windows"
            }


        ' Each name is lower-cased and passed with the install directory, so only copies that run
        ' from that directory are killed.
        For Each nome In NomeProjeto
            EncerrarProcesso(nome.ToLower, _appContext.DiretorioBuddyWin)
        Next
    End Sub

    Private Shared Sub EncerrarProcesso(ByVal nomeApp As String, ByVal diretorioBase As String)
        ' The ".exe" suffix is stripped because GetProcessesByName expects a process name without
        ' its extension.
        Dim processos = Process.GetProcessesByName(nomeApp.Replace(".exe", ""))
        For Each processo In processos
            ' MainModule can throw for processes that cannot be inspected or have already exited.
            ' The empty Catch skips those, so one failure does not stop the loop.
            Try
                ' This is a case-sensitive substring match on the executable's full path.
                If processo.MainModule.FileName.Contains(diretorioBase) Then
                    processo.Kill()
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Raised synchronously on the calling thread. Progress runs from 0 to 100, and processo holds
    ''' the stage label ("DOWNLOAD", "EXTRACAO" or a status text).
    ''' </summary>
    Public Event ProgressoAtualizado(nomeProduto As String, progresso As Integer, processo As String)
    Public Delegate Sub ProgressoAtualizadoHandler(nomeProduto As String, progresso As Integer, processo As String)

    Public Sub AtualizarProgresso(nomeProduto As String, progresso As Integer, processo As String)
        RaiseEvent ProgressoAtualizado(nomeProduto, progresso, processo)
    End Sub

#Region "Atualização"
    ''' <summary>
    ''' One shared client serves every instance and every download.
    ''' </summary>
    Private Shared ReadOnly _httpClient As New Net.Http.HttpClient()

    Public Async Function DownloadEAtualizarProgresso(produto As Modelo.Produto) As Task
        Try

            'Inicio do processo de atualização
            Await BaixarArquivo(produto)

            ' Programs are killed only after the download succeeds, so a failed download leaves
            ' them running.
            FechaAplicacao()

            'Começo da extração
            Await ExtrairArquivo(produto)

            'Começo da atualização
            Await AtualizarEstrutura(produto)

        Catch ex As Exception
            ' Any stage failure is rethrown with the product name, and the original exception is
            ' kept as the inner exception.
            Throw New Exception($"Falha ao atualizar '{produto.Nome}': {ex.Message}", ex)
        End Try
    End Function


    Private Async Function BaixarArquivo(produto As Modelo.Produto) As Task
        AtualizarProgresso(produto.Nome, 0, "DOWNLOAD")

        ' ResponseHeadersRead lets the body be streamed to disk in chunks instead of being
        ' buffered in memory first.
        Using response = Await _httpClient.GetAsync(New Uri(produto.urlDownloadProduto), Net.Http.HttpCompletionOption.ResponseHeadersRead)
            response.EnsureSuccessStatusCode()
            ' When the server sends no Content-Length, totalBytes stays 0. Only the 0 and 100
            ' reports are then made.
            Dim totalBytes As Long = If(response.Content.Headers.ContentLength.HasValue,
                                            response.Content.Headers.ContentLength.Value,
                                            0L)

            Dim pastaDestino = Path.GetDirectoryName(produto.pastaDestinoDownload)
            If Not String.IsNullOrEmpty(pastaDestino) Then
                Directory.CreateDirectory(pastaDestino)
            End If

            Using stream = Await response.Content.ReadAsStreamAsync()
                ' FileMode.Create overwrites any earlier download at the same path.
                Using fileStream As New FileStream(produto.pastaDestinoDownload, FileMode.Create, FileAccess.Write, FileShare.None, 81920, True)
                    Dim buffer(81920 - 1) As Byte
                    Dim bytesBaixados As Long = 0, lido As Integer, ultimoPercentual = -1, percentual As Integer

                    While True
                        lido = Await stream.ReadAsync(buffer, 0, buffer.Length)
                        If lido = 0 Then Exit While

                        Await fileStream.WriteAsync(buffer, 0, lido)

                        bytesBaixados += lido
                        If totalBytes > 0 Then
                            ' The percentage uses integer division; for example, 30,000,000 of
                            ' 60,000,000 bytes gives 50. An event fires only when the value
                            ' changes, and it is capped at 99 so that 100 is reported only after
                            ' the file is closed.
                            percentual = CInt((bytesBaixados * 100) \ totalBytes)
                            If percentual <> ultimoPercentual Then
                                ultimoPercentual = percentual
                                AtualizarProgresso(produto.Nome, Math.Min(percentual, 99), "DOWNLOAD")
                            End If
                        End If
                    End While
                End Using
            End Using
        End Using

        AtualizarProgresso(produto.Nome, 100, "DOWNLOAD")
    End Function

    Private Async Function ExtrairArquivo(produto As Modelo.Produto) As Task
        ' Extração com progresso
        AtualizarProgresso(produto.Nome, 0, "EXTRACAO")
        Directory.CreateDirectory(produto.pastaDestinoExtrair)
        Dim gerenciador = New GerenciadorExtracao()
        ' The extractor's percentages are forwarded under the "EXTRACAO" stage.
        Await gerenciador.ExtrairComProgressoAsync(produto.pastaDestinoDownload, produto.pastaDestinoExtrair, Sub(pct) AtualizarProgresso(produto.Nome, pct, "EXTRACAO"))
        AtualizarProgresso(produto.Nome, 100, "EXTRACAO")
    End Function

    Private Async Function AtualizarEstrutura(produto As Modelo.Produto) As Task
        ' For serial "150" with no update database configured, the structure step is skipped and
        ' completion is reported right away.
        If _appContext.Cliente.numeroSerie.Equals("150") AndAlso produto.bancoAtualizacao Is Nothing Then
            AtualizarProgresso(produto.Nome, 100, "Atualização concluída!")
            Return
        End If

        Await ChamarBuddyWinSilencioso(produto)
    End Function
    Private Async Function ChamarBuddyWinSilencioso(produto As Modelo.Produto) As Task
        ' If the executable does not exist, nothing runs and no completion progress is reported.
        If File.Exists(produto.executavel) Then
            ' The config file is rewritten on every run. It holds pipe-delimited key=value pairs
            ' taken from the first dadosConexao entry and is written in latin1.
            Dim caminhoConfig As String = Path.Combine(produto.pastaDestinoExtrair, "config_agente.txt")
            If File.Exists(caminhoConfig) Then File.Delete(caminhoConfig)
            Dim configTexto As String = $"|server={produto.bancoAtualizacao.servidor}|porta={produto.bancoAtualizacao.porta}|usuario={produto.bancoAtualizacao.dadosConexao(0).usuario}|senha={produto.bancoAtualizacao.dadosConexao(0).senha}|bancodados={produto.bancoAtualizacao.dadosConexao(0).bancoDados}|driver={produto.bancoAtualizacao.tipoConexao.ToString()}"
            Using escritor As New StreamWriter(caminhoConfig, False, Encoding.GetEncoding("latin1"))
                escritor.Write(configTexto)
            End Using
            AtualizarProgresso(produto.Nome, 0, "Atualizando estrutura...")
            Dim parametros As String = "/silenciosa/acessopainel"
            ' The extra flags are added only when the executable path contains "BuddyWin",
            ' compared case-insensitively. They are appended with no separator, e.g.
            ' "/silenciosa/acessopainel/nobkp/novacuum".
            If produto.executavel.IndexOf("BuddyWin", StringComparison.OrdinalIgnoreCase) >= 0 Then
                If produto.NoBkp Then parametros &= "/nobkp"
                If produto.NoVacuum Then parametros &= "/novacuum"
            End If

            Dim startInfo As New ProcessStartInfo()
            startInfo.FileName = produto.executavel
            startInfo.Arguments = parametros
            startInfo.WindowStyle = ProcessWindowStyle.Hidden
            startInfo.UseShellExecute = False
            startInfo.CreateNoWindow = True

            ' The blocking wait runs on a pool thread. A non-zero exit code throws, and the
            ' exception surfaces through Await and is wrapped by DownloadEAtualizarProgresso.
            Await Task.Run(Sub()
                               Using proc = Process.Start(startInfo)
                                   proc.WaitForExit()
                                   If proc.ExitCode <> 0 Then Throw New Exception($"A atualização da estrutura terminou com o código {proc.ExitCode}.")
                               End Using
                           End Sub)

            AtualizarProgresso(produto.Nome, 100, "Atualização concluída!")

        End If
    End Function
#End Region


End Class
