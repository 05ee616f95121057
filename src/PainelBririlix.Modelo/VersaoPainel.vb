''' <summary>
''' Describes a panel version through an Id, a version string, a details text and a UUId, each a
''' property over a private field. Its Id, Versao and UUId share names with the idVersao,
''' VersaoPainel and UUId values kept in ParametrosGlobais.
''' </summary>
Public Class VersaoPainel
    Private _id As Integer
    Private _versao As String
    Private _detalhes As String
    Private _uuid As String

    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    Public Property Versao() As String
        Get
            Return _versao
        End Get
        Set(ByVal value As String)
            _versao = value
        End Set
    End Property
    Public Property Detalhes() As String
        Get
            Return _detalhes
        End Get
        Set(ByVal value As String)
            _detalhes = value
        End Set
    End Property
    Public Property UUId() As String
        Get
            Return _uuid
        End Get
        Set(ByVal value As String)
            _uuid = value
        End Set
    End Property
End Class
