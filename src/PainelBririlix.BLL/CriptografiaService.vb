Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Token dos dados do cliente para a API: SHA-256 em hexadecimal minúsculo de "cnpj|sistema",
''' o mesmo que o GerarToken do painel C#.
''' </summary>
Public Class CriptografiaService
    Public Function EncryptedDadosCliente(cnpj As String, sistema As String) As String
        Using sha = SHA256.Create()
            Dim hash = sha.ComputeHash(Encoding.UTF8.GetBytes(If(cnpj, String.Empty) & "|" & If(sistema, String.Empty)))
            Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
        End Using
    End Function
End Class
