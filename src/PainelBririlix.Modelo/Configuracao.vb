''' <summary>
''' Holds a client's installation configuration as plain properties over private fields, with no
''' JSON attributes, so Newtonsoft would use the property names as keys. ClienteDto keeps a list of
''' these outside its JSON. Next to the CNPJ, installation type, last access date and version
''' string, six Integer properties hold values that default to 0.
''' </summary>
Public Class Configuracao
    Private _cnpjCliente As String
    Public Property CnpjCliente() As String
        Get
            Return _cnpjCliente
        End Get
        Set(ByVal value As String)
            _cnpjCliente = value
        End Set
    End Property
    Private _tipoInstalacao As String
    Public Property TipoInstalacao() As String
        Get
            Return _tipoInstalacao
        End Get
        Set(ByVal value As String)
            _tipoInstalacao = value
        End Set
    End Property
    ''' <summary>
    ''' DateTime is a value type, so an unset last-access date reads as DateTime.MinValue rather
    ''' than Nothing.
    ''' </summary>
    Private _dataUltimoAcesso As DateTime
    Public Property DataUltimoAcesso() As DateTime
        Get
            Return _dataUltimoAcesso
        End Get
        Set(ByVal value As DateTime)
            _dataUltimoAcesso = value
        End Set
    End Property

    ''' <summary>
    ''' The field name differs from the property: Versao reads and writes _versaoPainel, which is a
    ''' plain string, not the VersaoPainel class.
    ''' </summary>
    Private _versaoPainel As String
    Public Property Versao() As String
        Get
            Return _versaoPainel
        End Get
        Set(ByVal value As String)
            _versaoPainel = value
        End Set
    End Property
    ''' <summary>
    ''' Like the five Integer properties after it, this defaults to 0, and its lower-case name is
    ''' used as it stands.
    ''' </summary>
    Private _remoto As Integer
    Public Property remoto() As Integer
        Get
            Return _remoto
        End Get
        Set(ByVal value As Integer)
            _remoto = value
        End Set
    End Property
    Private _vacum As Integer
    Public Property vacum() As Integer
        Get
            Return _vacum
        End Get
        Set(ByVal value As Integer)
            _vacum = value
        End Set
    End Property
    Private _bkp As Integer
    Public Property bkp() As Integer
        Get
            Return _bkp
        End Get
        Set(ByVal value As Integer)
            _bkp = value
        End Set
    End Property
    Private _opt As Integer
    Public Property opt() As Integer
        Get
            Return _opt
        End Get
        Set(ByVal value As Integer)
            _opt = value
        End Set
    End Property
    Private _homologacao As Integer
    Public Property homologacao() As Integer
        Get
            Return _homologacao
        End Get
        Set(ByVal value As Integer)
            _homologacao = value
        End Set
    End Property
    Private _sat As Integer
    Public Property sat() As Integer
        Get
            Return _sat
        End Get
        Set(ByVal value As Integer)
            _sat = value
        End Set
    End Property

End Class
