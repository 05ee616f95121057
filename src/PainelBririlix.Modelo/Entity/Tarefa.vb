' Maps a row of the tarefa table through DataAnnotations attributes, with Id as key and
' UltimaExecucao nullable.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("tarefa")>
Public Class Tarefa

    <Key>
    <Column("id")>
    Public Property Id As Integer

    <Column("descricao")>
    Public Property Descricao As String = String.Empty

    <Column("tipo_tarefa")>
    Public Property TipoTarefa As String = String.Empty

    <Column("expressao_cron")>
    Public Property ExpressaoCron As String

    <Column("status")>
    Public Property Status As String

    <Column("criado_em")>
    Public Property CriadoEm As Date

    ''' <summary>
    ''' Nullable, so it can hold no value when the column is null.
    ''' </summary>
    <Column("ultima_execucao")>
    Public Property UltimaExecucao As Date?


End Class
End Namespace
