' Maps the workstation table, with Id generated by the database as an identity column.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("workstation")>
Public Class Workstation
    <Key>
    <Column("id")>
    <DatabaseGenerated(DatabaseGeneratedOption.Identity)>
    Public Property Id As Integer

    <Column("processador_id")>
    Public Property ProcessadorId As String

    <Column("placa_mae_id")>
    Public Property PlacaMaeId As String

    <Column("rotulo")>
    Public Property Rotulo As String

    ''' <summary>
    ''' Servidor and Admin map to Integer columns rather than Boolean.
    ''' </summary>
    <Column("servidor")>
    Public Property Servidor As Integer

    <Column("admin")>
    Public Property Admin As Integer


End Class
End Namespace
