''' <summary>
''' Action states numbered from 1, so an uninitialized value 0 matches no member.
''' </summary>
Public Enum EnuStatusAcao
    Pendente = 1
    Processando = 2
    Sucesso = 3
End Enum
