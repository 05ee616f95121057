' Detects whether a given program is installed by scanning registry uninstall entries. When the
' expected one is absent, it warns the user and launches a bundled installer with elevation.
' VerificarRegistroDLLsEOCXs wraps RegOcx so that any failure ends in a generic message box.
' RegOcx relies on IsProgramInstalled, which searches machine-wide keys before the current user's
' key and stops at the first match.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Microsoft.Win32
Public Class ValidaRegOcx
    Public Sub VerificarRegistroDLLsEOCXs()
        Try
            RegOcx()
        Catch ex As Exception
            XtraMessageBox.Show("Ocorreu um erro ao verificar o registro das DLLs e OCXs")
        End Try
    End Sub
    ''' <summary>
    ''' Matching is an ordinal, case-sensitive substring test, so "Tool 2.0" matches the display
    ''' name "Tool 2.0 x64" but not "tool 2.0". An empty programName matches any entry that has a
    ''' display name, and keys that cannot be opened are skipped.
    ''' </summary>
    Public Function IsProgramInstalled(programName As String) As Boolean

        ' The keys are searched in order: the native view, the 32-bit WOW6432Node view, then
        ' Windows Installer products registered for LocalSystem (S-1-5-18).
        Dim uninstallKeys As String() = {
      "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall",
      "SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall",
      "SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Products"
        }

        For Each keyPath In uninstallKeys
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(keyPath)
                If key IsNot Nothing Then
                    Dim subKeyNames As String() = key.GetSubKeyNames()
                    For Each subKeyName In subKeyNames
                        Using subKey As RegistryKey = key.OpenSubKey(subKeyName)
                            If subKey IsNot Nothing Then
                                ' Installer products keep DisplayName one level down, under InstallProperties.
                                Dim displayName = TryCast(If(subKey.GetValue("DisplayName"), subKey.OpenSubKey("InstallProperties")?.GetValue("DisplayName")), String)
                                ' TryCast gives Nothing for non-string values, and the emptiness
                                ' test then rejects them.
                                If Not String.IsNullOrEmpty(displayName) AndAlso displayName.Contains(programName) Then
                                    Return True
                                End If
                            End If
                        End Using
                    Next
                End If
            End Using
        Next

        ' Per-user entries are read last, and this pass has no InstallProperties fallback.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
            If key IsNot Nothing Then
                Dim subKeyNames As String() = key.GetSubKeyNames()
                For Each subKeyName In subKeyNames
                    Using subKey As RegistryKey = key.OpenSubKey(subKeyName)
                        If subKey IsNot Nothing Then
                            Dim displayName = TryCast(subKey.GetValue("DisplayName"), String)
                            If Not String.IsNullOrEmpty(displayName) AndAlso displayName.Contains(programName) Then Return True
                        End If
                    End Using
                Next
            End If
        End Using

        Return False
    End Function
    Public Sub RegOcx()
        ' The installer is started without waiting and nothing re-checks afterwards, so the caller
        ' resumes right away.
        If Not IsProgramInstalled("RegOcx versão 2.0") Then
            XtraMessageBox.Show("Você precisa realizar a instalação do RegOcx para utilizar o Painel BririLix.", "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Dim pathExecutavel As String = AppDomain.CurrentDomain.BaseDirectory & "RegOcx\NewRegOcx.exe"
            ' "runas" together with UseShellExecute = True asks Windows for elevation through the
            ' consent prompt.
            Dim processo As New ProcessStartInfo() With {
                .FileName = pathExecutavel,
                .Verb = "runas",
                .UseShellExecute = True,
                .CreateNoWindow = False
            }

            Try
                Process.Start(processo)?.Dispose()
            Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
                ' 1223 is the Win32 cancelled-operation code, raised when the elevation prompt is
                ' declined; it is only logged to the console.
                Console.WriteLine("Ação cancelada pelo usuário.")
            Catch ex As Exception
                XtraMessageBox.Show($"Não foi possível iniciar o instalador do RegOcx: {ex.Message}", "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
End Class
