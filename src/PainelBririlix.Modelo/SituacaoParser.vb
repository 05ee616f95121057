''' <summary>
''' Maps status text to the SituacaoCliente and SituacaoContrato enums. Null, empty or whitespace
''' input returns Desconhecido. Other input is trimmed and upper-cased with the invariant culture
''' before matching, so " ativo " yields Ativo. Unmatched text, including INACESSIVEL or PROCESSANDO
''' for contracts, also returns Desconhecido instead of throwing.
''' </summary>
Public Module SituacaoParser

    Public Function ParseSituacaoCliente(valor As String) As SituacaoCliente
        If String.IsNullOrWhiteSpace(valor) Then Return SituacaoCliente.Desconhecido

        Select Case valor.Trim().ToUpperInvariant()
            Case "ATIVO" : Return SituacaoCliente.Ativo
            Case "BLOQUEADO" : Return SituacaoCliente.Bloqueado
            Case "CANCELADO" : Return SituacaoCliente.Cancelado
            Case "INACESSIVEL" : Return SituacaoCliente.Inacessivel
            Case "PROCESSANDO" : Return SituacaoCliente.Processando
            Case Else : Return SituacaoCliente.Desconhecido
        End Select
    End Function

    Public Function ParseSituacaoContrato(valor As String) As SituacaoContrato
        If String.IsNullOrWhiteSpace(valor) Then Return SituacaoContrato.Desconhecido

        Select Case valor.Trim().ToUpperInvariant()
            Case "ATIVO" : Return SituacaoContrato.Ativo
            Case "BLOQUEADO" : Return SituacaoContrato.Bloqueado
            Case "CANCELADO" : Return SituacaoContrato.Cancelado
            Case Else : Return SituacaoContrato.Desconhecido
        End Select
    End Function


End Module
