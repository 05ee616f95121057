Imports PainelBririlix.Modelo

''' <summary>
''' Validações de acesso do painel: primeiro acesso, cliente na API, seriais, workstation e
''' favoritos.
''' </summary>
Public Interface IValidacaoService
    ''' <summary>
    ''' The result reports whether the first access is still pending; its implementation is not part
    ''' of this interface.
    ''' </summary>
    Function ValidaPrimeiroAcesso() As Boolean
    ''' <summary>
    ''' Takes the client's CNPJ as a plain digit string. With sincronizacao True, the tests expect
    ''' the BuddyWin parameters already saved in configuracao_painel to come through unchanged.
    ''' </summary>
    Function ValidaUsuarioAPIDia(cnpjCliente As String, sincronizacao As Boolean) As ResultadoValidacao
    ''' <summary>
    ''' In the tests, a result whose Sucesso is True leaves GDContext.Instancia.Cliente loaded with
    ''' the contracted products, which later calls and forms read.
    ''' </summary>
    Function ValidaUsuarioAPI(email As String, senha As String) As ResultadoValidacao
    Function ResetarSenha(cnpj As String, email As String) As ResultadoValidacao
    Function ValidaSerialInstalacao(serialInstalacao As String, Optional nomeProduto As String = "") As ResultadoValidacao
    Function ValidaExistenciaSerial(serialInstalacao As String, nome As String) As ResultadoValidacao
    Sub ValidaNaAPIASucessoInstalacao()
    Function VerificaProdutosInstalados(nomeProduto As String) As Boolean
    ''' <summary>
    ''' Returns an unnamed tuple, so callers read its parts as Item1 (text) and Item2 (flag).
    ''' </summary>
    Function VerificaStatusProdutosInstalados(nomeProduto As String) As (String, Boolean)
    Sub RegistrarWorkstation(processadorId As String, placaMaeId As String, rotulo As String, servidor As Integer)
    Function ObterIdWorkstation(processadorId As String, placaMaeId As String) As Integer
    Function WorkstationTemFavoritosConfigurados() As Boolean
    Function CarregarNomesFavoritos() As List(Of String)
    Sub SalvarFavoritosUsuario(nomesFavoritos As List(Of String))
    Function EhWorkstationServidor() As Boolean
    Function DeveExibirMenuConfiguracoes() As Boolean
    Function WorkstationTemSerialProduto(nomeProduto As String) As Boolean
    Function ValidarSerialParaAbertura(serial As String, nomeProduto As String) As ResultadoValidacao
    Sub SalvarSerialWorkstationProduto(nomeProduto As String, serial As String)
    ''' <summary>
    ''' Lists Workstation entities, which the two update methods below then change by id.
    ''' </summary>
    Function ListarWorkstations() As List(Of Global.PainelBririlix.Modelo.Entity.Workstation)
    Sub AtualizarWorkstationRotulo(id As Integer, rotulo As String)
    Sub AtualizarWorkstationAdmin(id As Integer, admin As Integer)
End Interface
