''' <summary>
''' Holds the values for one product installation, including flags for system update, serial
''' validation and reset, plus window-side tile values; Limpar returns all of them to empty or False
''' so the instance can be reused.
''' </summary>
Public Class InstalacaoContext
    Public Property CodigoProduto As String
    Public Property NomeProduto As String
    Public Property CodDownload As String
    Public Property ValorTag As String
    Public Property SerialInstalacao As String
    Public Property PastaDestino As String
    Public Property EhAtualizacaoDeSistema As Boolean
    Public Property ValidaSerial As Boolean
    Public Property ResetarParaInstalacao As Boolean

    ' Propriedades de frontend (Janela)
    Public Property CodigoProdutoTile As String
    Public Property NomeProdutoTile As String
    Public Property ValorDoItem As String

    ''' <summary>
    ''' Sets strings to String.Empty, not Nothing, so code reading them after a reset gets empty
    ''' text; all twelve properties are covered.
    ''' </summary>
    Public Sub Limpar()
        Me.CodigoProduto = String.Empty
        Me.NomeProduto = String.Empty
        Me.CodDownload = String.Empty
        Me.ValorTag = String.Empty
        Me.SerialInstalacao = String.Empty
        Me.PastaDestino = String.Empty
        ' Booleans go back to False, their default value.
        Me.EhAtualizacaoDeSistema = False
        Me.ValidaSerial = False
        Me.ResetarParaInstalacao = False

        Me.CodigoProdutoTile = String.Empty
        Me.NomeProdutoTile = String.Empty
        Me.ValorDoItem = String.Empty
    End Sub
End Class
