Imports System.Management
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo

''' <summary>
''' Início do painel: lê pela WMI as identificações do processador e da placa-mãe e decide entre o
''' login e o painel principal.
''' </summary>
Module Programa

    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Dim idProcessador = LerIdentificacaoWmi("SELECT ProcessorId FROM Win32_Processor", "ProcessorId")
        Dim idPlacaMae = LerIdentificacaoWmi("SELECT SerialNumber FROM Win32_BaseBoard", "SerialNumber")

        ' O programa termina quando o primeiro formulário fecha; o painel aberto pelo login
        ' termina o programa ao fechar.
        Application.Run(CriarFormularioInicial(idProcessador, idPlacaMae))
    End Sub

    ''' <summary>
    ''' True em ValidaPrimeiroAcesso pede o login; False abre direto o painel desta workstation.
    ''' </summary>
    Friend Function CriarFormularioInicial(idProcessador As String, idPlacaMae As String) As Form
        Dim appContext = GDContext.Instancia
        Dim validacao As New Validacao(appContext)

        If validacao.ValidaPrimeiroAcesso() Then
            Return New LoginXtraForm(idProcessador, idPlacaMae)
        End If

        appContext.WorkstationId = validacao.ObterIdWorkstation(idProcessador, idPlacaMae)
        appContext.ProcessadorId = idProcessador
        appContext.PlacaMaeId = idPlacaMae
        Return PainelBririLixModernXtraForm.CriarComCarrossel()
    End Function

    ''' <summary>
    ''' O valor da propriedade na primeira instância da consulta; vazio se a máquina não o informa.
    ''' </summary>
    Private Function LerIdentificacaoWmi(consulta As String, propriedade As String) As String
        Using pesquisa As New ManagementObjectSearcher(consulta)
            For Each item As ManagementObject In pesquisa.Get()
                Return Convert.ToString(item(propriedade)).Trim()
            Next
        End Using
        Return String.Empty
    End Function

End Module
