' Posts a JSON string to the given URL and returns the response's success flag and body as a text
' pair. Any exception shows an error dialog and ends the process, so callers never receive a
' failure result.
Imports System.Net.Http
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class APIConector
  Public Function PostAPI(jsonDadosUsuario As Object, conectorExterno As String) As (String, String)
    Dim ContentFromResponse As String = String.Empty
    ' Declared As String, so the Boolean from IsSuccessStatusCode is stored as the text "True" or
    ' "False".
    Dim isSuccessStatusCode As String = False

    Try
      System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
      Using client As New HttpClient()
        'Deve ser informado ao cliente como fica a estrutura do json de retorno'
        Dim JsonContent As New StringContent(CStr(jsonDadosUsuario), Encoding.UTF8, "application/json")
        ' .Result blocks the calling thread until the response arrives.
        Using Response As HttpResponseMessage = client.PostAsync(conectorExterno, JsonContent).Result
          ContentFromResponse = Response.Content.ReadAsStringAsync.Result()
          isSuccessStatusCode = Response.IsSuccessStatusCode
        End Using
      End Using
      Return (isSuccessStatusCode, ContentFromResponse)
    Catch ex As Exception
      RetornaMensagemErroAPI()
      Return Nothing
    End Try
  End Function

  Private Shared Sub RetornaMensagemErroAPI()
    XtraMessageBox.Show("Servidor de autenticação não encontrado, verifique sua conexão com a internet ou entre em contato com o suporte BririLix", "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Environment.Exit(0)
  End Sub

End Class
