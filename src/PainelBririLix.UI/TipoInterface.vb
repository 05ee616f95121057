''' <summary>
''' Lists two interface choices, numbered from 1, so zero matches neither member.
''' </summary>
Public Enum TipoInterface

    Branco = 1
    Preto = 2

End Enum
