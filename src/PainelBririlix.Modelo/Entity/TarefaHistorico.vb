' Maps one tarefa_historico row for a run of a task: start, optional end, elapsed milliseconds,
' status and message.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("tarefa_historico")>
Public Class TarefaHistorico

    <Key>
    <Column("id")>
    Public Property Id As Integer

    <Column("tarefa_id")>
    Public Property TarefaId As Integer

    <Column("data_inicio")>
    Public Property DataInicio As Date

    ''' <summary>
    ''' Nullable, unlike DataInicio, so a row may have a start with no end.
    ''' </summary>
    <Column("data_fim")>
    Public Property DataFim As Date?

    ''' <summary>
    ''' Long, and starts at 0 on a new instance.
    ''' </summary>
    <Column("tempo_execucao_ms")>
    Public Property TempoExecucaoMs As Long = 0

    <Column("status")>
    Public Property Status As String = String.Empty

    <Column("mensagem")>
    Public Property Mensagem As String
End Class
End Namespace
