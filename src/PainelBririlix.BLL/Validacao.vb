' Authenticates the client against a remote API, keeps the local store and the shared GDContext in
' step, and validates product serials and workstation settings. Login and the daily hash check
' deserialize the API's client JSON into ClienteDto and pass it to AtualizaDadosSQLite. They then
' judge client and contract status from _appContext.Cliente, and on API failure they write the
' response text into MensagemErro, as password reset does. Serial checks find the contracted
' product by name in that client and post its code with the serial and CnpjCliente as JSON.
' Workstation and favorites methods forward to PainelDAL with the context's WorkstationId, so the
' client and workstation must be loaded before these calls.
Imports System.Net.Http
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports PainelBririlix.Modelo
Imports PainelBririLix.DAL
Imports PainelBririlix.Modelo.Entity

Public Class Validacao
    Implements IValidacaoService
    ''' <summary>
    ''' _appContext is read for client, installation, hardware and workstation data, and it is
    ''' written with MensagemErro on failures.
    ''' </summary>
    Private ReadOnly _appContext As GDContext, _painelDAL As PainelDAL
    Private ReadOnly _atualizaDados As AtualizaDadosSQLite
    Private ReadOnly _validacaoLocal As ValidacoesMaquinaLocal
    Private ReadOnly _apiCliente As ClienteAPI, _criptografa As CriptografiaService
    ''' <summary>
    ''' Only the context is injected; the DAL, local-store, machine-check, API and crypto helpers
    ''' are created here.
    ''' </summary>
    Sub New(appContext As GDContext)
        If appContext Is Nothing Then
            Throw New ArgumentNullException(NameOf(appContext))
        End If
        Me._appContext = appContext
        _painelDAL = New PainelDAL
        _atualizaDados = New AtualizaDadosSQLite(appContext)
        _validacaoLocal = New ValidacoesMaquinaLocal(appContext)
        _apiCliente = New ClienteAPI()
        _criptografa = New CriptografiaService()
    End Sub
    Public Sub New()
        ' Binds to the process-wide GDContext.Instancia.
        MyClass.New(GDContext.Instancia)
    End Sub
    ''' <summary>
    ''' Returns True when the client has no CnpjCliente, or when the stored last-access date has
    ''' passed and the daily API check fails. Otherwise it loads the data a second time and returns
    ''' False. RegOcx runs before any data is loaded and may show dialogs and start an installer.
    ''' </summary>
    Public Function ValidaPrimeiroAcesso() As Boolean Implements IValidacaoService.ValidaPrimeiroAcesso
        ' VerificaSePossuiArquivoDB ends the process itself when the database file is missing, and
        ' on success it stores the file's path in the context.
        If Not _validacaoLocal.VerificaSePossuiArquivoDB() Then Return False
        Dim valida = New ValidaRegOcx()
        valida.RegOcx()
        _atualizaDados.CarregaDados()
        ' A missing client, or a client without CnpjCliente, counts as inactive and skips the date
        ' and API checks.
        If ClienteInativo() Then Return True
        If Not DataUltimoAcessoInvalida() Then Return True
        _atualizaDados.CarregaDados()
        Return False
    End Function
    Private Function ClienteInativo() As Boolean
        Return IsNothing(_appContext.Cliente?.CnpjCliente)
    End Function
    ''' <summary>
    ''' Returns True without a network call when the last access is today or later; otherwise the
    ''' daily API validation decides. For example, a last access dated yesterday leads to a
    ''' ValidaUsuarioAPIDia call, while one dated today does not.
    ''' </summary>
    Private Function DataUltimoAcessoInvalida() As Boolean
        If VerificaDataUltimoAcesso(_appContext.Cliente) Then Return True
        Return UsuarioAPIDiaValido()
    End Function
    Private Function UsuarioAPIDiaValido() As Boolean
        Return ValidaUsuarioAPIDia(_appContext.Cliente.CnpjCliente, False).Sucesso
    End Function
    ''' <summary>
    ''' On success, the client JSON updates the local store and then status is checked; a blocked
    ''' client or contract returns that error and skips the serial recheck. On API failure, the raw
    ''' response becomes both MensagemErro and the returned error.
    ''' </summary>
    Public Function ValidaUsuarioAPIDia(cnpjCliente As String, sincronizacao As Boolean) As ResultadoValidacao Implements IValidacaoService.ValidaUsuarioAPIDia
        Dim credenciais As Object = CriaCredencialHashJson()

        Dim resultado As (sucesso As Boolean, json As String) = _apiCliente.AutenticaUsuarioDia(credenciais)
        If resultado.sucesso Then
            Dim cliente = JsonConvert.DeserializeObject(Of ClienteDto)(resultado.json)
            _atualizaDados.AtualizaBaseDadosLocal(cliente, sincronizacao)

            Dim situacao = ValidaSituacaoAcesso()
            If Not situacao.Sucesso Then Return situacao
            ' Serial failures here only mark products; they never change the returned result.
            ValidaExistenciaDoSerialKey()
            Return ResultadoValidacao.Ok()
        Else
            _appContext.MensagemErro = resultado.json
            Return ResultadoValidacao.Erro(resultado.json)
        End If
    End Function
    ''' <summary>
    ''' Follows the same pattern as the daily check, but uses email and password, passes
    ''' sincronizacao False and does no serial recheck.
    ''' </summary>
    Public Function ValidaUsuarioAPI(email As String, senha As String) As ResultadoValidacao Implements IValidacaoService.ValidaUsuarioAPI
        Dim credenciais = CriaCredencialLoginJson(email, senha)

        Dim resultado As (sucesso As Boolean, json As String) = _apiCliente.AutenticaUsuario(credenciais)
        If resultado.sucesso Then
            Dim cliente = JsonConvert.DeserializeObject(Of ClienteDto)(resultado.json)
            _atualizaDados.AtualizaBaseDadosLocal(cliente, False)
            Return ValidaSituacaoAcesso()
        Else
            _appContext.MensagemErro = resultado.json
            Return ResultadoValidacao.Erro(resultado.json)
        End If
    End Function
    ''' <summary>
    ''' Reads _appContext.Cliente. A blocked client fails first. An active client fails if any
    ''' contracted product's contract parses as Bloqueado. Every other client situation passes
    ''' without looking at contracts. For example, an active client with one Bloqueado contract gets
    ''' "Contrato bloqueado".
    ''' </summary>
    Private Function ValidaSituacaoAcesso() As ResultadoValidacao
        Dim situacao = SituacaoParser.ParseSituacaoCliente(_appContext.Cliente.SituacaoCliente)

        If situacao = SituacaoCliente.Bloqueado Then
            Dim msg = "Cliente bloqueado. Entre em contato com o suporte BririLix."
            _appContext.MensagemErro = msg
            Return ResultadoValidacao.Erro(msg)
        End If

        If situacao = SituacaoCliente.Ativo Then
            Dim bloqueadoVal = _appContext.Cliente.ProdutosContratados.Any(Function(p) SituacaoParser.ParseSituacaoContrato(p.SituacaoContrato) = SituacaoContrato.Bloqueado)
            If bloqueadoVal Then
                Dim msg = "Contrato bloqueado. Entre em contato com o suporte BririLix."
                _appContext.MensagemErro = msg
                Return ResultadoValidacao.Erro(msg)
            End If
        End If
        Return ResultadoValidacao.Ok()
    End Function
    ''' <summary>
    ''' The server's reply goes to MensagemErro, while the caller gets a fixed hint about the e-mail
    ''' and CNPJ/CPF.
    ''' </summary>
    Public Function ResetarSenha(cnpj As String, email As String) As ResultadoValidacao Implements IValidacaoService.ResetarSenha
        Dim credenciais = CriaCredencialResetSenhaJson(email, cnpj)

        Dim resultado As (sucesso As Boolean, json As String) = _apiCliente.ResetSenhaUsuarioPainel(credenciais)
        If resultado.sucesso Then
            Return ResultadoValidacao.Ok("Solicitação de reset realizada com sucesso, as instruções foram encaminhadas ao seu e-mail.")
        Else
            _appContext.MensagemErro = resultado.json
            Return ResultadoValidacao.Erro("Não foi possível realizar a solicitação de reset. Verifique se o e-mail e CNPJ/CPF estão corretos.")
        End If
    End Function
    ''' <summary>
    ''' Rechecks every stored serial that is non-empty and not on a blocked contract; a rejected
    ''' serial marks its product INACESSIVEL via AtualizaStatusProduto. ValidaExistenciaSerial
    ''' rethrows, so one exception ends the loop and is swallowed here.
    ''' </summary>
    Private Sub ValidaExistenciaDoSerialKey()
        Try
            For Each item In _painelDAL.ObterSerialKey
                If Not String.IsNullOrEmpty(item.SerialKey) _
                    AndAlso SituacaoParser.ParseSituacaoContrato(item.Status) <> SituacaoContrato.Bloqueado Then
                    Dim resultado = ValidaExistenciaSerial(item.SerialKey, item.Nome)
                    If Not resultado.Sucesso Then _atualizaDados.AtualizaStatusProduto(item.Nome.Trim(), "INACESSIVEL", "produto_contratado")
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' An empty nomeProduto falls back to the installed product's trimmed name. Contracted names
    ''' are trimmed but compared case-sensitively. A matching product must exist, because its
    ''' codigoProduto is read unchecked.
    ''' </summary>
    Public Function ValidaSerialInstalacao(serialInstalacao As String, Optional nomeProduto As String = "") As ResultadoValidacao Implements IValidacaoService.ValidaSerialInstalacao
        Dim nome = If(String.IsNullOrEmpty(nomeProduto), _appContext.Instalacao.NomeProduto.Trim(), nomeProduto)
        Dim produtoSelecionado = _appContext.Cliente.ProdutosContratados.FirstOrDefault(Function(p) p.Nome.Trim().Equals(nome))
        Dim validacaoSerial = New With {.serialKey = serialInstalacao, .cnpjCliente = _appContext.Cliente.CnpjCliente, .codigoProduto = produtoSelecionado.codigoProduto}

        Dim resultado = _apiCliente.ValidaSerialInstalacao(JsonConvert.SerializeObject(validacaoSerial))
        Dim status As String = resultado.Item1

        ' Item1 is a status string. "401" fails; otherwise it must parse as Boolean
        ' ("True"/"False", any case), and False fails. Any other text makes Convert.ToBoolean
        ' throw FormatException.
        If status.Equals("401") OrElse Not Convert.ToBoolean(status) Then
            Return ResultadoValidacao.Erro(resultado.Item2)
        End If

        Return ResultadoValidacao.Ok(resultado.Item2)
    End Function
    ''' <summary>
    ''' Uses the same lookup and status rules as ValidaSerialInstalacao, but against the
    ''' authentication call. Any exception, a missing product included, is rethrown wrapped with the
    ''' original as InnerException.
    ''' </summary>
    Public Function ValidaExistenciaSerial(serialInstalacao As String, nome As String) As ResultadoValidacao Implements IValidacaoService.ValidaExistenciaSerial
        Try
            Dim nomeProduto = If(String.IsNullOrEmpty(nome), _appContext.Instalacao.NomeProduto.Trim(), nome)
            Dim produtoSelecionado As Produto = _appContext.Cliente.ProdutosContratados.FirstOrDefault(Function(p) p.Nome.Trim().Equals(nomeProduto))
            Dim validacaoSerial = New With {.serialKey = serialInstalacao, .cnpjCliente = _appContext.Cliente.CnpjCliente, .codigoProduto = produtoSelecionado.codigoProduto}

            Dim resultado = _apiCliente.AutenticaSerialInstalacao(JsonConvert.SerializeObject(validacaoSerial))
            Dim status As String = resultado.Item1

            If status.Equals("401") OrElse Not Convert.ToBoolean(status) Then
                Return ResultadoValidacao.Erro(resultado.Item2)
            End If
            Return ResultadoValidacao.Ok(resultado.Item2)
        Catch ex As Exception
            Throw New Exception("Falha Painel de Acesso BririLix...", ex)
        End Try
    End Function
    Public Sub ValidaNaAPIASucessoInstalacao() Implements IValidacaoService.ValidaNaAPIASucessoInstalacao
        Dim instalado = _appContext.Instalacao
        ' Here the contracted name is compared untrimmed against the trimmed installed name; for
        ' example, contracted "Folha " does not equal installed "Folha".
        Dim produtoSelecionado As Produto = _appContext.Cliente.ProdutosContratados.FirstOrDefault(Function(p) p.Nome.Equals(instalado.NomeProduto.Trim()))
        Dim instalacaoSucesso = New With {.serialKey = instalado.SerialInstalacao, .cnpjCliente = _appContext.Cliente.CnpjCliente, .codigoProduto = produtoSelecionado.codigoProduto}
        ' The API reply is not inspected.
        _apiCliente.ValidaNaAPIASucessoInstalacao(JsonConvert.SerializeObject(instalacaoSucesso))
    End Sub
    Public Function VerificaProdutosInstalados(nomeProduto As String) As Boolean Implements IValidacaoService.VerificaProdutosInstalados
        Return _painelDAL.VerificarSeProdutoEstaInstalado(nomeProduto)
    End Function

    Public Function VerificaStatusProdutosInstalados(nomeProduto As String) As (String, Boolean) Implements IValidacaoService.VerificaStatusProdutosInstalados
        Return _painelDAL.VerificarStatusProduto(nomeProduto)
    End Function
    Public Sub RegistrarWorkstation(processadorId As String, placaMaeId As String, rotulo As String, servidor As Integer) Implements IValidacaoService.RegistrarWorkstation
        _painelDAL.SalvarWorkstation(processadorId, placaMaeId, rotulo, servidor)
    End Sub
    Public Function ObterIdWorkstation(processadorId As String, placaMaeId As String) As Integer Implements IValidacaoService.ObterIdWorkstation
        Return _painelDAL.ObterIdWorkstation(processadorId, placaMaeId)
    End Function
    Public Function WorkstationTemFavoritosConfigurados() As Boolean Implements IValidacaoService.WorkstationTemFavoritosConfigurados
        Return _painelDAL.WorkstationTemFavoritosConfigurados(_appContext.WorkstationId)
    End Function
    Public Function CarregarNomesFavoritos() As List(Of String) Implements IValidacaoService.CarregarNomesFavoritos
        Return _painelDAL.BuscarNomesFavoritos(_appContext.WorkstationId)
    End Function
    Public Sub SalvarFavoritosUsuario(nomesFavoritos As List(Of String)) Implements IValidacaoService.SalvarFavoritosUsuario
        _painelDAL.SalvarFavoritos(_appContext.WorkstationId, nomesFavoritos)
    End Sub
    Public Function EhWorkstationServidor() As Boolean Implements IValidacaoService.EhWorkstationServidor
        ' A WorkstationId of 0 is treated as unset and answered False without a query; a server
        ' flag of 1 means server.
        If _appContext.WorkstationId = 0 Then Return False
        Return _painelDAL.ObterServidorWorkstation(_appContext.WorkstationId) = 1
    End Function
    ''' <summary>
    ''' With a nonzero id, server workstations qualify; otherwise admin flag 1 is needed.
    ''' </summary>
    Public Function DeveExibirMenuConfiguracoes() As Boolean Implements IValidacaoService.DeveExibirMenuConfiguracoes
        If _appContext.WorkstationId = 0 Then Return False
        If _painelDAL.ObterServidorWorkstation(_appContext.WorkstationId) = 1 Then Return True
        Return _painelDAL.ObterAdminWorkstation(_appContext.WorkstationId) = 1
    End Function
    Public Function WorkstationTemSerialProduto(nomeProduto As String) As Boolean Implements IValidacaoService.WorkstationTemSerialProduto
        If _appContext.WorkstationId = 0 Then Return False
        Return _painelDAL.WorkstationTemSerialProduto(_appContext.WorkstationId, nomeProduto)
    End Function
    ''' <summary>
    ''' Unlike the other lookups, names are trimmed on both sides and compared case-insensitively,
    ''' and a missing product gives an error result rather than an exception. The payload also
    ''' carries the context's processor and motherboard ids. Any exception, such as a non-Boolean
    ''' status, becomes an error result carrying its message.
    ''' </summary>
    Public Function ValidarSerialParaAbertura(serial As String, nomeProduto As String) As ResultadoValidacao Implements IValidacaoService.ValidarSerialParaAbertura
        Try
            Dim produto = _appContext.Cliente.ProdutosContratados.FirstOrDefault(Function(p) p.Nome.Trim().Equals(nomeProduto.Trim(), StringComparison.OrdinalIgnoreCase))
            If produto Is Nothing Then Return ResultadoValidacao.Erro("Produto não encontrado.")

            Dim payload = JsonConvert.SerializeObject(New With {.serialKey = serial, .codigoProduto = produto.codigoProduto, .processadorId = _appContext.ProcessadorId, .placaMaeId = _appContext.PlacaMaeId, .cnpjCliente = _appContext.Cliente.CnpjCliente})

            Dim resultado = _apiCliente.ValidarSerialAcesso(payload)
            If resultado.Item1.Equals("401") OrElse Not Convert.ToBoolean(resultado.Item1) Then
                Return ResultadoValidacao.Erro(resultado.Item2)
            End If

            Return ResultadoValidacao.Ok(resultado.Item2)
        Catch ex As Exception
            Return ResultadoValidacao.Erro("Erro ao validar serial: " & ex.Message)
        End Try
    End Function
    Public Sub SalvarSerialWorkstationProduto(nomeProduto As String, serial As String) Implements IValidacaoService.SalvarSerialWorkstationProduto
        _painelDAL.SalvarWorkstationProduto(_appContext.WorkstationId, nomeProduto, serial)
    End Sub
    Public Function ListarWorkstations() As List(Of PainelBririlix.Modelo.Entity.Workstation) Implements IValidacaoService.ListarWorkstations
        Return _painelDAL.ListarWorkstations()
    End Function
    Public Sub AtualizarWorkstationRotulo(id As Integer, rotulo As String) Implements IValidacaoService.AtualizarWorkstationRotulo
        _painelDAL.AtualizarWorkstationRotulo(id, rotulo)
    End Sub
    Public Sub AtualizarWorkstationAdmin(id As Integer, admin As Integer) Implements IValidacaoService.AtualizarWorkstationAdmin
        _painelDAL.AtualizarWorkstationAdmin(id, admin)
    End Sub
    Private Function CriaCredencialHashJson() As Object
        ' The hash comes from CriptografiaService over the client's CnpjCliente and the fixed tag
        ' "PAINEL", and it is sent as {"hash": ...}.
        Dim credencial = New With {.hash = _criptografa.EncryptedDadosCliente(_appContext.Cliente.CnpjCliente, "PAINEL")}
        Return JsonConvert.SerializeObject(credencial)
    End Function
    ''' <summary>
    ''' Declared As Object, but it returns the JSON string from SerializeObject, keyed email and
    ''' cnpjCliente.
    ''' </summary>
    Private Shared Function CriaCredencialResetSenhaJson(email As String, cnpj As String) As Object
        Return JsonConvert.SerializeObject(New With {.email = email, .cnpjCliente = cnpj})
    End Function
    ''' <summary>
    ''' The anonymous-type property names become the JSON keys: {"login": email, "senha": senha}.
    ''' </summary>
    Private Shared Function CriaCredencialLoginJson(email As String, senha As String) As Object
        Return JsonConvert.SerializeObject(New With {.login = email, .senha = senha})
    End Function
    ''' <summary>
    ''' Reads only the first Configuracao entry, so the list must not be empty. Not inverts "today
    ''' is after the last access", so a last access today or later gives True.
    ''' </summary>
    Private Function VerificaDataUltimoAcesso(cliente As ClienteDto) As Boolean
        Dim result = Date.Now.Date > cliente.Configuracao(0).DataUltimoAcesso
        result = Not result
        Return result
    End Function
End Class
