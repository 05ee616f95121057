''' <summary>
''' Um banco de dados do cliente como a API de lista de bancos o recebe.
''' </summary>
Public Class Bancosdado
    Public Property idBancoCliente As Integer
    Public Property descricao As String
End Class
