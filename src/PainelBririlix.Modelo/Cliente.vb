''' <summary>
''' Holds one client's data for JSON exchange through Newtonsoft, with each public property wrapping
''' a private field. Products and add-ons are split into contracted and not-contracted lists, and a
''' Mensagem and a VersaoPainel object travel with them. Email, Senha and Configuracao carry
''' JsonIgnore, so the serializer neither writes nor reads them and code must fill them in.
''' SituacaoCliente and numeroSerie upper-case whatever is assigned.
''' </summary>
Public Class ClienteDto
    ''' <summary>
    ''' These fields start as Nothing, so the list properties return Nothing rather than an empty
    ''' list until they are assigned or deserialized, and callers that iterate them must check
    ''' first.
    ''' </summary>
    Dim _cnpjCliente, _idClienteBririlix, _razaoSocial, _email, _senha, _numeroSerie As String
    Dim _situacaoCliente As String
    Dim _exibirDadosRelatorio As Boolean
    Dim _produtosContratados As List(Of Produto)
    Dim _produtosNaoContratados As List(Of Produto)

    Dim _aditivosContratados As List(Of Aditivo)
    Dim _aditivosNaoContratados As List(Of Aditivo)

    Dim _mensagem As Mensagem

    Dim _versaoPainel As VersaoPainel

    <Newtonsoft.Json.JsonProperty("cnpjCliente")>
    Public Property CnpjCliente() As String
        Get
            Return _cnpjCliente
        End Get
        Set(ByVal value As String)
            _cnpjCliente = value
        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("idClienteBririlix")>
    Public Property IdClienteBririlix() As String
        Get
            Return _idClienteBririlix
        End Get
        Set(ByVal value As String)
            _idClienteBririlix = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean defaults to False when the JSON omits this key.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("exibirDadosRelatorio")>
    Public Property ExibirDadosRelatorio() As Boolean
        Get
            Return _exibirDadosRelatorio
        End Get
        Set(ByVal value As Boolean)
            _exibirDadosRelatorio = value
        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("razaoSocial")>
    Public Property RazaoSocial() As String
        Get
            Return _razaoSocial
        End Get
        Set(ByVal value As String)
            _razaoSocial = value
        End Set
    End Property
    <Newtonsoft.Json.JsonProperty("situacaoCliente")>
    Public Property SituacaoCliente() As String
        Get
            Return _situacaoCliente
        End Get
        Set(ByVal value As String)
            ' Upper-cases on every set, so "abc" reads back as "ABC"; ToUpper follows the current
            ' culture, and a Nothing value, such as a JSON null, raises NullReferenceException.
            _situacaoCliente = value.ToUpper
        End Set
    End Property

    <Newtonsoft.Json.JsonIgnore>
    Public Property Email() As String
        Get
            Return _email
        End Get
        Set(ByVal value As String)
            _email = value
        End Set
    End Property

    <Newtonsoft.Json.JsonIgnore>
    Public Property Senha() As String
        Get
            Return _senha
        End Get
        Set(ByVal value As String)
            _senha = value
        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("numeroSerie")>
    Public Property numeroSerie() As String
        Get
            Return _numeroSerie
        End Get
        Set(ByVal value As String)
            ' Same upper-casing rule as SituacaoCliente; the lower-case property name differs from
            ' the others, but the attribute still fixes the JSON key as numeroSerie.
            _numeroSerie = value.ToUpper
        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("produtosContratados")>
    Public Property ProdutosContratados() As List(Of Produto)
        Get
            Return _produtosContratados
        End Get
        Set(ByVal value As List(Of Produto))
            _produtosContratados = value
        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("produtosNaoContratados")>
    Public Property ProdutosNaoContratados() As List(Of Produto)
        Get
            Return _produtosNaoContratados
        End Get
        Set(ByVal value As List(Of Produto))
            _produtosNaoContratados = value

        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("aditivosContratados")>
    Public Property AditivosContratados() As List(Of Aditivo)
        Get
            Return _aditivosContratados
        End Get
        Set(ByVal value As List(Of Aditivo))
            _aditivosContratados = value
        End Set
    End Property

    <Newtonsoft.Json.JsonProperty("aditivosNaoContratados")>
    Public Property AditivosNaoContratados() As List(Of Aditivo)
        Get
            Return _aditivosNaoContratados
        End Get
        Set(ByVal value As List(Of Aditivo))
            _aditivosNaoContratados = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for Configuracao, declared apart from the other fields; like them, it starts
    ''' as Nothing.
    ''' </summary>
    Private _configuracao As List(Of Configuracao)

    <Newtonsoft.Json.JsonProperty("mensagem")>
    Public Property Mensagem() As Mensagem
        Get
            Return _mensagem
        End Get
        Set(ByVal value As Mensagem)
            _mensagem = value
        End Set
    End Property

    ''' <summary>
    ''' Ignored by the serializer, so the configuration list never travels in the JSON and exists
    ''' only in memory on this object.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public Property Configuracao() As List(Of Configuracao)
        Get
            Return _configuracao
        End Get
        Set(ByVal value As List(Of Configuracao))
            _configuracao = value
        End Set
    End Property

    ''' <summary>
    ''' The nested object is written with VersaoPainel's own property names as keys, because that
    ''' class declares no JsonProperty attributes.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("versaoPainel")>
    Public Property VersaoPainel() As VersaoPainel
        Get
            Return _versaoPainel
        End Get
        Set(ByVal value As VersaoPainel)
            _versaoPainel = value

        End Set
    End Property

End Class
