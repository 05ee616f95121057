' Plain record of one connection's port, user, password and database name.
Imports Newtonsoft.Json

Public Class DadosConexao
    Public Property id As Integer
    Public Property porta As String
    Public Property usuario As String
    Public Property senha As String
    Public Property bancoDados As String
End Class
