' Maps the tarefa_atualizacao_sistema table; TarefaId holds a task id as a plain integer, with no
' navigation property linking it to Tarefa.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("tarefa_atualizacao_sistema")>
Public Class TarefaAtualizacaoSistema

    <Key>
    <Column("id")>
    Public Property Id As Integer

    <Column("tarefa_id")>
    Public Property TarefaId As Integer

    <Column("sistemas")>
    Public Property Sistemas As String

    <Column("bancos_dados")>
    Public Property BancosDados As String

    <Column("parametros")>
    Public Property Parametros As String

End Class
End Namespace
