' Maps tarefa_execucao_sistema rows, linking a task id to an optional ProdutoId and AditivoId plus
' several text columns.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("tarefa_execucao_sistema")>
Public Class TarefaExecucaoSistema

    <Key>
    <Column("id")>
    Public Property Id As Integer

    <Column("tarefa_id")>
    Public Property TarefaId As Integer

    ''' <summary>
    ''' ProdutoId and AditivoId are nullable, so either column may be null in the row.
    ''' </summary>
    <Column("produto_id")>
    Public Property ProdutoId As Integer?

    <Column("aditivo_id")>
    Public Property AditivoId As Integer?

    ''' <summary>
    ''' Empresas, Exercicios and Competencias are each one string column, so any list they carry is
    ''' packed into text outside this class.
    ''' </summary>
    <Column("empresas")>
    Public Property Empresas As String
    <Column("exercicios")>
    Public Property Exercicios As String
    <Column("competencias")>
    Public Property Competencias As String
    <Column("banco_dados")>
    Public Property BancoDados As String
End Class
End Namespace
