Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Data.SQLite
Imports Dapper
Imports Newtonsoft.Json.Linq
Imports PainelBririlix.Modelo
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Ambiente comum: a entrada do RegOcx no registro, o stand-in da API numa porta livre
''' (com as contas dele e mais um cliente ativo de contrato bloqueado) e um coff.dat novo por
''' teste, feito do esquema compartilhado.
''' </summary>
Public Class Ambiente
    Implements IDisposable

    Public Shared ReadOnly Raiz As String = AcharRaiz()
    Private Shared ReadOnly _pastaBancos As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), $"painel-testes-{Guid.NewGuid():N}")).FullName
    Private ReadOnly _api As Process
    Private ReadOnly _contas As String = Path.GetTempFileName()

    Public Sub New()
        Process.Start("bash", """" & Path.Combine(Raiz, "stubs", "RegOcx", "registrar-regocx.sh") & """").WaitForExit()

        Dim contas = JArray.Parse(File.ReadAllText(Path.Combine(Raiz, "stubs", "ApiBririLix", "contas.json")))
        Dim contratoBloqueado = contas(0).DeepClone()
        contratoBloqueado("login") = "contrato@bloqueado.com.br"
        contratoBloqueado("cliente")("produtosContratados")(0)("situacaoContrato") = "BLOQUEADO"
        contas.Add(contratoBloqueado)
        File.WriteAllText(_contas, contas.ToString())

        Dim escuta As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        escuta.Start()
        Dim url = $"http://127.0.0.1:{CType(escuta.LocalEndpoint, Net.IPEndPoint).Port}"
        escuta.Stop()
        Dim configuracao = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name
        Dim dll = Path.Combine(Raiz, "stubs", "ApiBririLix", "bin", configuracao, "net10.0", "ApiBririLix.dll")
        _api = Process.Start(New ProcessStartInfo("dotnet", $"""{dll}"" --urls {url} --Contas ""{_contas}""") With {.UseShellExecute = False})
        ' O Mono lê o appSettings uma vez e não o relê: o endereço vai para a configuração que ele guarda.
        Dim sistema = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim config = CType(sistema.GetType().GetProperty("Configuration", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(sistema), Configuration)
        config.AppSettings.Settings("UrlApiBririLix").Value = url
        Using http As New Net.Http.HttpClient()
            For tentativa = 1 To 120
                Try
                    http.GetAsync(url & "/downloads/nenhum").Result.Dispose()
                    Exit For
                Catch ex As AggregateException
                    Threading.Thread.Sleep(250)
                End Try
            Next
        End Using
    End Sub

    Private Shared Function AcharRaiz() As String
        Dim pasta = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(pasta.FullName, "PainelBririLix.sln"))
            pasta = pasta.Parent
        End While
        Return pasta.FullName
    End Function

    ''' <summary>
    ''' Cria um coff.dat a partir de coff.sql no caminho dado (ou num temporário) e aponta o
    ''' contexto para ele, sem cliente nem workstation.
    ''' </summary>
    Public Shared Function NovoBanco(Optional caminho As String = Nothing) As String
        caminho = If(caminho, Path.Combine(_pastaBancos, $"coff-{Guid.NewGuid():N}.dat"))
        If File.Exists(caminho) Then File.Delete(caminho)
        Using conn As New SQLiteConnection($"Data Source={caminho};Version=3;")
            conn.Open()
            conn.Execute(File.ReadAllText(Path.Combine(Raiz, "src", "PainelBririLix.Infrastructure", "Data", "coff.sql")))
        End Using
        With GDContext.Instancia
            .DiretorioDoBanco = caminho
            .Cliente = Nothing
            .WorkstationId = 0
        End With
        Return caminho
    End Function

    Public Shared Function Consulta(Of T)(sql As String) As T
        Using conn As New SQLiteConnection($"Data Source={GDContext.Instancia.DiretorioDoBanco};Version=3;")
            conn.Open()
            Return conn.ExecuteScalar(Of T)(sql)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _api.HasExited Then _api.Kill()
        File.Delete(_contas)
        Directory.Delete(_pastaBancos, True)
    End Sub
End Class

<CollectionDefinition("Painel")>
Public Class ColecaoPainel
    Implements ICollectionFixture(Of Ambiente)
End Class
