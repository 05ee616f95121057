' Maps one row of the configuracao_painel table through DataAnnotations attributes, so a data
' context that honours them can read and write the panel's settings by these column names.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Entity
<Table("configuracao_painel")>
Public Class Configuracao
    <Key>
    <Column("id")>
    Public Property Id As Integer

    ''' <summary>
    ''' Nullable, so a row with no recorded access reads as Nothing instead of a default date.
    ''' </summary>
    <Column("data_ultimo_acesso")>
    Public Property DataUltimoAcesso As Date?

    <Column("tipo_instalacao")>
    Public Property TipoInstalacao As String

    <Column("cnpj_cliente")>
    Public Property CnpjCliente As String

    ''' <summary>
    ''' Opt through Sat are all Integer?, so a NULL column stays Nothing rather than turning into 0.
    ''' </summary>
    <Column("opt")>
    Public Property Opt As Integer?

    <Column("remoto")>
    Public Property Remoto As Integer?

    <Column("vacum")>
    Public Property Vacum As Integer?

    <Column("bkp")>
    Public Property Bkp As Integer?

    <Column("homologacao")>
    Public Property Homologacao As Integer?

    <Column("sat")>
    Public Property Sat As Integer?


End Class
End Namespace
