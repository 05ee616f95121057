' Maps a row of table cliente via data annotations; no JSON attributes are applied here.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity

    <Table("cliente")>
    Public Class Cliente
        <Key>
        <Column("id")>
        Public Property Id As Integer

        ''' <summary>
        ''' Only CnpjCliente defaults to empty; the other strings start as Nothing.
        ''' </summary>
        <Column("cnpj_cliente")>
        Public Property CnpjCliente As String = String.Empty

        <Column("razao_social")>
        Public Property RazaoSocial As String

        ''' <summary>
        ''' Stored as text, not Boolean.
        ''' </summary>
        <Column("cliente_valido")>
        Public Property ClienteValido As String

        <Column("email")>
        Public Property Email As String

        <Column("senha")>
        Public Property Senha As String

        <Column("numero_serie")>
        Public Property NumeroSerie As String

        <Column("id_cliente_bririlix")>
        Public Property IdClienteBririlix As String

        ''' <summary>
        ''' Nullable, so a database NULL maps to Nothing instead of 0.
        ''' </summary>
        <Column("exibir_dados_relatorio")>
        Public Property ExibirDadosRelatorio As Int32?


    End Class
End Namespace
