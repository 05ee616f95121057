''' <summary>
''' Contract states with implicit values 0 to 3; Desconhecido is 0 and the default.
''' </summary>
Public Enum SituacaoContrato
    Desconhecido
    Ativo
    Bloqueado
    Cancelado
End Enum
