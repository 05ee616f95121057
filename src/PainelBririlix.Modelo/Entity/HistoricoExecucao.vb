' Maps one row of historico_execucoes, which records a single run of the task given by TarefaId.
' Status is stored as plain text, and the unmapped StatusEnum converts it to and from
' StatusExecucao, so callers can use the enum while the column keeps the member name.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("historico_execucoes")>
Public Class HistoricoExecucao

    <Key>
    <Column("id")>
    Public Property Id As Integer

    <Column("tarefa_id")>
    Public Property TarefaId As Integer

    ''' <summary>
    ''' Kept as text rather than a date. It starts empty, so a new record never holds Nothing here.
    ''' </summary>
    <Column("data_hora_execucao")>
    Public Property DataHoraExecucao As String = String.Empty


    <Column("status")>
    Public Property Status As String = String.Empty


    <Column("mensagem")>
    Public Property Mensagem As String

    ''' <summary>
    ''' Defaults to 1, so a newly created record counts as the first attempt.
    ''' </summary>
    <Column("tentativa")>
    Public Property Tentativa As Integer = 1

    <Column("tempo_execucao_ms")>
    Public Property TempoExecucaoMs As Integer?


    ''' <summary>
    ''' NotMapped keeps this computed view out of the table. It reads and writes the same Status
    ''' text.
    ''' </summary>
    <NotMapped>
    Public Property StatusEnum As StatusExecucao
        Get
            ' Enum.Parse throws on the default empty Status or on any text that is not a
            ' StatusExecucao name. Matching ignores case.
            Return CType([Enum].Parse(GetType(StatusExecucao), Status, True), StatusExecucao)
        End Get
        Set(value As StatusExecucao)
            ' Stores the member name, which the getter's Parse can turn back into the same value.
            Status = value.ToString()
        End Set
    End Property

End Class
End Namespace
