' Describes one product as it is exchanged through Newtonsoft.Json. Properties marked JsonProperty
' are read and written under the given JSON names. Properties marked JsonIgnore hold local runtime
' state, such as the form, the install folder, download paths, progress and a checkbox, and JSON
' never fills or emits them. Most text setters trim their input, and SituacaoProduto also
' upper-cases it. The full constructor writes the backing fields directly and so skips that
' normalisation. The parameterless constructor lets the deserializer create an empty instance and
' fill it through the setters.
Imports Newtonsoft.Json
Imports PainelBririlix.Modelo.Entity
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class Produto
    ''' <summary>
    ''' Each argument goes straight into its backing field. So text passed here keeps surrounding
    ''' spaces and its original case, and Nothing is stored without the exception the trimming
    ''' setters would raise.
    ''' </summary>
    Public Sub New(codigoProduto As String, nome As String, icone As String, situacao As String, linkDownload As String, linkInformativo As String, instalado As Integer, mostrarPainel As Boolean, aditivo As List(Of AditivoContratado), mesCancelamento As String, quantidadeEmpresas As Integer, idContratoBririLix As Integer, situacaoContrato As String)
        Me._codigoProduto = codigoProduto
        Me._nome = nome
        Me._icone = icone
        Me._situacao = situacao
        Me._linkDownload = linkDownload
        Me._linkInformativo = linkInformativo
        Me._instalado = instalado
        Me._mostrarPainel = mostrarPainel
        Me._aditivo = aditivo
        Me._mesCancelamento = mesCancelamento
        Me._quantidadeEmpresas = quantidadeEmpresas
        Me._idContratoBririLix = idContratoBririLix
        Me._situacaoContrato = situacaoContrato
    End Sub

    ' Construtor padrão (necessário para o VB.NET)
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every property from here through NoVacuum is JsonIgnore. Each one keeps its default until
    ''' the program assigns it after construction or deserialization.
    ''' </summary>
    <JsonIgnore>
    Public Property form As Form

    <JsonIgnore>
    Public Property diretorioInstalacao As String

    <JsonIgnore>
    Public Property bancoAtualizacao As ModeloConexao

    <JsonIgnore>
    Public Property executavel As String

    <JsonIgnore>
    Public Property pastaDestinoDownload As String

    <JsonIgnore>
    Public Property urlDownloadProduto As String

    <JsonIgnore>
    Public Property pastaDestinoExtrair As String

    <JsonIgnore>
    Public Property linkDestino As String

    <JsonIgnore>
    Public Property Progresso As Integer

    <JsonIgnore>
    Public Property CheckBox As CheckBox

    <JsonIgnore>
    Public Property NoBkp As Boolean

    <JsonIgnore>
    Public Property NoVacuum As Boolean

    Private _codigoProduto As String

    ''' <summary>
    ''' With NullValueHandling.Ignore, Newtonsoft skips a JSON null on read, so the trimming setter
    ''' below is not called with null. A null field is also left out on write. Assigning Nothing
    ''' from code still throws NullReferenceException at Trim.
    ''' </summary>
    <JsonProperty("codigoProduto", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property codigoProduto As String
        Get
            Return _codigoProduto
        End Get
        Set(value As String)
            _codigoProduto = value.Trim()
        End Set
    End Property

    Private _nome As String

    <JsonProperty("nome", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Nome As String
        Get
            Return _nome
        End Get
        Set(value As String)
            _nome = value.Trim()
        End Set
    End Property

    Private _icone As String

    <JsonProperty("icone", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Icone As String
        Get
            Return _icone
        End Get
        Set(value As String)
            _icone = value.Trim()
        End Set
    End Property

    Private _situacao As String

    <JsonProperty("situacao", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SituacaoProduto As String
        Get
            Return _situacao
        End Get
        Set(value As String)
            ' The value is upper-cased and then trimmed, so " ativo " becomes "ATIVO". ToUpper
            ' follows the current culture, unlike the invariant upper-casing in SituacaoParser.
            _situacao = value.ToUpper().Trim()
        End Set
    End Property

    Private _linkDownload As String

    <JsonProperty("linkDownload", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LinkDownload As String
        Get
            Return _linkDownload
        End Get
        Set(value As String)
            _linkDownload = value.Trim()
        End Set
    End Property

    Private _linkInformativo As String

    <JsonProperty("linkInformativo", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LinkInformativo As String
        Get
            Return _linkInformativo
        End Get
        Set(value As String)
            _linkInformativo = value.Trim()
        End Set
    End Property

    Private _mesCancelamento As String

    ''' <summary>
    ''' There is no NullValueHandling and no trimming here, so a JSON null or padded text is stored
    ''' exactly as received.
    ''' </summary>
    <JsonProperty("mesCancelamento")>
    Public Property MesCancelamento As String
        Get
            Return _mesCancelamento
        End Get
        Set(value As String)
            _mesCancelamento = value
        End Set
    End Property

    Private _quantidadeEmpresas As Integer

    ''' <summary>
    ''' The property is exposed as nullable so that a JSON null can be assigned, but the backing
    ''' field is a plain Integer.
    ''' </summary>
    <JsonProperty("quantidadeEmpresas")>
    Public Property QuantidadeEmpresas As Integer?
        Get
            Return Me._quantidadeEmpresas
        End Get
        Set(value As Integer?)
            ' A null becomes 0 here. For example, null gives 0 and 5 stays 5, so the getter never
            ' returns Nothing.
            Me._quantidadeEmpresas = If(value, 0)
        End Set
    End Property

    Private _instalado As Integer

    <JsonProperty("instalado")>
    Public Property Instalado As Integer
        Get
            Return _instalado
        End Get
        Set(value As Integer)
            _instalado = value
        End Set
    End Property

    Private _mostrarPainel As Boolean

    <JsonProperty("mostrarPainel")>
    Public Property MostrarPainel As Boolean
        Get
            Return _mostrarPainel
        End Get
        Set(value As Boolean)
            _mostrarPainel = value
        End Set
    End Property

    Private _aditivo As List(Of AditivoContratado)

    ''' <summary>
    ''' The JSON key is plural while the property is singular. The setter stores the list reference
    ''' it receives without copying it.
    ''' </summary>
    <JsonProperty("aditivos")>
    Public Property Aditivo As List(Of AditivoContratado)
        Get
            Return _aditivo
        End Get
        Set(value As List(Of AditivoContratado))
            _aditivo = value
        End Set
    End Property

    Private _idContratoBririLix As Integer

    ''' <summary>
    ''' Unlike the other keys, this JSON key is written with a capital I.
    ''' </summary>
    <JsonProperty("IdContratoBririLix")>
    Public Property IdContratoBririLix As Integer
        Get
            Return _idContratoBririLix
        End Get
        Set(value As Integer)
            _idContratoBririLix = value
        End Set
    End Property

    Private _situacaoContrato As String

    <JsonProperty("situacaoContrato")>
    Public Property SituacaoContrato As String
        Get
            Return _situacaoContrato
        End Get
        Set(value As String)
            _situacaoContrato = value
        End Set
    End Property

End Class
