''' <summary>
''' Client states with implicit values 0 to 5; Desconhecido is 0 and the default.
''' </summary>
Public Enum SituacaoCliente As Integer
    Desconhecido
    Ativo
    Bloqueado
    Cancelado
    Inacessivel
    Processando
End Enum
