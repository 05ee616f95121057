' Maps one row of the produto_nao_contratado table. It has the same properties and column names as
' ProdutoContratado, so the two tables share one shape, but rows here are read and saved only
' through this class.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("produto_nao_contratado")>
Public Class ProdutoNaoContratado
    <Key>
    <Column("id")>
    Public Property Id As Integer

    <Column("codigo")>
    Public Property Codigo As String

    <Column("nome")>
    Public Property Nome As String

    <Column("img")>
    Public Property Img As String

    <Column("status")>
    Public Property Status As String

    <Column("link_download")>
    Public Property LinkDownload As String

    <Column("link_informativo")>
    Public Property LinkInformativo As String

    ''' <summary>
    ''' Instalado and MostrarPainel are Integer?, so a NULL column comes back as Nothing instead of
    ''' 0.
    ''' </summary>
    <Column("instalado")>
    Public Property Instalado As Integer?

    <Column("serial_key")>
    Public Property SerialKey As String

    <Column("mes_cancelamento")>
    Public Property MesCancelamento As String

    ''' <summary>
    ''' Decimal? keeps fractional quantities and lets a missing value stay Nothing.
    ''' </summary>
    <Column("quantidade_empresas")>
    Public Property QuantidadeEmpresas As Decimal?

    <Column("mostrar_painel")>
    Public Property MostrarPainel As Integer?

    <Column("situacao_contrato")>
    Public Property SituacaoContrato As String

End Class
End Namespace
