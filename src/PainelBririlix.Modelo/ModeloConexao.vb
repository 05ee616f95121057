' Describes a saved connection with its id, type, description, server and import flag, and exposes
' settings from its DadosConexao list through read-only properties.
Imports Newtonsoft.Json

''' <summary>
''' Only the first DadosConexao entry feeds porta, usuario, senha and bancoDados, and these
''' properties ignore any later entries.
''' </summary>
Public Class ModeloConexao
    Public Property Id As Integer
    Public Property tipoConexao As Integer
    Public Property descricao As String
    Public Property servidor As String
    Public Property importado As Boolean
    ''' <summary>
    ''' Initialized to an empty list so the getters below can call Count on a new instance;
    ''' assigning Nothing later would make them throw.
    ''' </summary>
    Public Property dadosConexao As List(Of DadosConexao) = New List(Of DadosConexao)

    Public ReadOnly Property porta As String
        Get
            ' With an empty list the getter returns String.Empty instead of indexing element 0,
            ' which would throw ArgumentOutOfRangeException.
            If dadosConexao.Count > 0 Then
                ' Can still return Nothing if that entry's porta was never set.
                Return dadosConexao(0).porta
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property usuario As String
        Get
            If dadosConexao.Count > 0 Then
                Return dadosConexao(0).usuario
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same empty-list guard as porta; returns the first entry's password as stored.
    ''' </summary>
    Public ReadOnly Property senha As String
        Get
            If dadosConexao.Count > 0 Then
                Return dadosConexao(0).senha
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property bancoDados As String
        Get
            If dadosConexao.Count > 0 Then
                Return dadosConexao(0).bancoDados
            Else
                Return String.Empty
            End If
        End Get
    End Property

End Class
