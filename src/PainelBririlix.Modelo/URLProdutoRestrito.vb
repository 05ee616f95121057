''' <summary>
''' Holds default values for restricted product downloads in settable properties. LinkProduto starts
''' as a base download address ending in a slash, and each remaining property names one product.
''' Fourteen of them start with an upper-case code prefixed GD- with hyphenated words, such as
''' GD-FOLHA, and the other ten start empty. The defaults come from property initializers, so every
''' new instance begins with them, and the caller can overwrite any of them.
''' </summary>
Public Class URLProdutoRestrito
    Public Property LinkProduto As String = "http://downloads.produtos.example/downloads/teste/"
    Public Property Folha As String = "GD-FOLHA"
    Public Property Controller As String = ""
    Public Property Contabil As String = "GD-CONTABIL"
    Public Property Declarar As String = "GD-DECLARAR"
    Public Property Escrita As String = "GD-ESCRITA"
    Public Property Administrativo As String = "GD-ADMINISTRATIVO"
    Public Property Arquivo As String = "GD-ARQUIVO"
    Public Property CadastroGeral As String = "GD-CADASTRO-GERAL"
    Public Property ClubeHipico As String = "GD-CLUBE-HIPICO"
    Public Property CooperativaRadioTaxi As String = "GD-COOPERATIVA-RADIO-TAXI"
    Public Property Custos As String = "GD-CUSTOS"
    Public Property RdfMonitor As String = "GD-RDF-MONITOR"
    Public Property BuddyWebClientNFE As String = ""
    Public Property BuddyWinControllerContasDOS As String = ""
    Public Property Fluxo As String = "GD-FLUXO"
    Public Property Lalur As String = "GD-LALUR"
    Public Property FrenteDeCaixa As String = "GD-FRENTE-CAIXA"
    Public Property AcessoCloud As String = ""
    Public Property PortalRHOnLine As String = ""
    Public Property PortalReinfAtvi As String = ""
    Public Property SpedFiscal As String = ""
    Public Property SpedContabil As String = ""
    Public Property SpedPisCofins As String = ""
    Public Property DarfCodBarra As String = ""
End Class
