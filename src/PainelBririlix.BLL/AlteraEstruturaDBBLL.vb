' Creates the conexao table and a single-row atualizacao table that flags whether an update is
' running, passing each script to the DAL.
Imports PainelBririLix.DAL

Public Class AlteraEstruturaDBBLL
  Private AlteraEstruturaSQLite As New AlteraEstruturaDBDAL

  Public Sub AdicionaNovaColunaNaTabela()
    Dim Script As String = "CREATE TABLE conexao (id INTEGER PRIMARY KEY AUTOINCREMENT, descricao TEXT, servidor TEXT, banco_dados TEXT, senha TEXT, usuario TEXT, porta TEXT); "
    AlteraEstruturaSQLite.AlteraEstruturaTabela("conexao", Script, False)

    'Criando Tabela atualizacao para verificar se exite atualizacao em edamento'
    Script = "CREATE TABLE IF NOT EXISTS atualizacao (Id INTEGER PRIMARY KEY CHECK (Id = 1), Atualizando BOOLEAN NOT NULL DEFAULT 0); INSERT OR IGNORE INTO atualizacao (Id, Atualizando) VALUES (1, 0);"
    ' CHECK (Id = 1) allows only one row, and INSERT OR IGNORE seeds it once, so running this
    ' again adds nothing.
    AlteraEstruturaSQLite.AlteraEstruturaTabela("atualizacao", Script, False)
  End Sub

  Public Sub ExecutandoReparo()

  End Sub

  Public Sub PossuiReparo()

  End Sub
End Class
