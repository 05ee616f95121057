Imports System.IO
Imports System.IO.Compression

Namespace Global
    ''' <summary>
    ''' Extrai o pacote zip de um produto na pasta de destino, informando o progresso de 0 a 100.
    ''' </summary>
    Public Class GerenciadorExtracao
        Public Function ExtrairComProgressoAsync(arquivo As String, pastaDestino As String, progresso As Action(Of Integer)) As Task
            ' The work runs on a thread-pool thread, so progress is reported on that thread and UI
            ' callers must marshal it. Exceptions, such as a bad archive, surface through the
            ' returned Task.
            Return Task.Run(Sub()
                                Using zip = ZipFile.OpenRead(arquivo)
                                    Dim total = zip.Entries.Count, extraidos = 0
                                    progresso?.Invoke(0)
                                    For Each entrada In zip.Entries
                                        Dim destino = Path.Combine(pastaDestino, entrada.FullName)
                                        ' An entry with an empty Name is a directory, so only the
                                        ' folder is created.
                                        If String.IsNullOrEmpty(entrada.Name) Then
                                            Directory.CreateDirectory(destino)
                                        Else
                                            Directory.CreateDirectory(Path.GetDirectoryName(destino))
                                            ' Existing files are overwritten, so extracting again
                                            ' over an older install replaces it.
                                            entrada.ExtractToFile(destino, True)
                                        End If
                                        extraidos += 1
                                        ' Uses integer division: three entries report 33, 66 and
                                        ' then 100. An empty archive reports only 0, and the loop
                                        ' never divides by a zero total.
                                        progresso?.Invoke(extraidos * 100 \ total)
                                    Next
                                End Using
                            End Sub)
        End Function
    End Class
End Namespace
