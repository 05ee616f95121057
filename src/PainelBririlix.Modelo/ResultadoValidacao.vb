''' <summary>
''' Carries the outcome of a validation as a success flag plus a message. The private constructor
''' means instances come only from Ok or Erro. A null message becomes String.Empty at construction,
''' so Mensagem starts non-null.
''' </summary>
Public Class ResultadoValidacao
    Public Property Sucesso As Boolean
    Public Property Mensagem As String

    Private Sub New(sucesso As Boolean, mensagem As String)
        Me.Sucesso = sucesso
        Me.Mensagem = If(mensagem, String.Empty)
    End Sub

    Public Shared Function Ok() As ResultadoValidacao
        Return New ResultadoValidacao(True, String.Empty)
    End Function

    Public Shared Function Ok(mensagem As String) As ResultadoValidacao
        Return New ResultadoValidacao(True, mensagem)
    End Function

    Public Shared Function Erro(mensagem As String) As ResultadoValidacao
        Return New ResultadoValidacao(False, If(mensagem, String.Empty))
    End Function

End Class
