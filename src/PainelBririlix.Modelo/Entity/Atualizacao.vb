' Maps a row of table atualizacao holding an id and a Boolean flag.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema


Namespace Entity
    <Table("atualizacao")>
    Public Class Atualizacao

        <Key>
        <Column("id")>
        Public Property Id As Integer

        ''' <summary>
        ''' False until set.
        ''' </summary>
        <Column("atualizando")>
        Public Property Atualizando As Boolean

    End Class
End Namespace
