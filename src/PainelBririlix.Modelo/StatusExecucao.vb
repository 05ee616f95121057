''' <summary>
''' Run outcomes where Sucesso is 0, so an unset value reads as Sucesso.
''' </summary>
Public Enum StatusExecucao
    Sucesso
    Erro
    EmAndamento
End Enum
