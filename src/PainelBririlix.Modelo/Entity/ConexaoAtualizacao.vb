' Maps a row of table conexao, named differently from the class, holding connection details as
' strings and a numeric connection type.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity

    <Table("conexao")>
    Public Class ConexaoAtualizacao
        <Key>
        <Column("id")>
        Public Property Id As Integer

        ''' <summary>
        ''' String columns have no default and start as Nothing.
        ''' </summary>
        <Column("descricao")>
        Public Property Descricao As String

        <Column("servidor")>
        Public Property Servidor As String

        <Column("banco_dados")>
        Public Property BancoDados As String

        <Column("senha")>
        Public Property Senha As String

        <Column("usuario")>
        Public Property Usuario As String

        <Column("porta")>
        Public Property Porta As String

        ''' <summary>
        ''' Starts at 0 on new instances.
        ''' </summary>
        <Column("tipo_conexao")>
        Public Property TipoConexao As Integer = 0


    End Class
End Namespace
