Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Npgsql

''' <summary>
''' Testa a conexão com um servidor PostgreSQL e lista os seus bancos de dados no combo.
''' </summary>
Public Class TesteBancoDados
    ''' <summary>
    ''' Com a conexão aceita, o combo recebe os bancos do servidor e é habilitado; senão, mostra
    ''' o erro e o combo fica como estava.
    ''' </summary>
    Public Sub TesteBanco(combo As ComboBoxEdit, servidor As String, usuario As String, senha As String, porta As String)
        Dim construtor As New NpgsqlConnectionStringBuilder With {
            .Host = servidor, .Username = usuario, .Password = senha, .Database = "postgres", .Timeout = 10
        }
        Try
            construtor.Port = CInt(porta)
            Using conn As New NpgsqlConnection(construtor.ConnectionString)
                conn.Open()
                Using cmd As New NpgsqlCommand("SELECT datname FROM pg_database WHERE NOT datistemplate ORDER BY datname", conn)
                    Using leitor = cmd.ExecuteReader()
                        combo.Properties.Items.Clear()
                        While leitor.Read()
                            combo.Properties.Items.Add(leitor.GetString(0))
                        End While
                    End Using
                End Using
            End Using
            combo.Enabled = True
        Catch ex As Exception
            XtraMessageBox.Show("Não foi possível conectar ao banco de dados: " & ex.Message, "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
