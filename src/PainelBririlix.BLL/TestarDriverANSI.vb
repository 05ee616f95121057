''' <summary>
''' Nome do driver PostgreSQL 16 que a lista de tipos de conexão mostra (tipo 1).
''' </summary>
Public Class TestarDriverANSI
    Public Shared Function RetornaDriverPostgreSQL16() As String
        Return "PostgreSQL 16"
    End Function
End Class
