Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the API stand-in once, in-process on a free port, points the library at it through
''' DORMEFEN_API_URL and creates ServicosDormeFen as a host does.
''' </summary>
Public Module Api
    ''' <summary>
    ''' This is shared by every test in the run. Later calls reuse the same server and its in-memory
    ''' state, so employees and notices sent by one test are still there for the next.
    ''' </summary>
    Private _servidor As ServidorDormeFen

    Public Function Servico(conexao As ADODB.Connection) As ServicosDormeFen
        If _servidor Is Nothing Then
            Dim livre As New TcpListener(IPAddress.Loopback, 0)
            livre.Start()
            Dim endereco = $"http://127.0.0.1:{CType(livre.LocalEndpoint, IPEndPoint).Port}/v1/api/externo"
            livre.Stop()
            Dim arquivo = Path.GetTempFileName()
            ' The file holds seven installments under the test CNPJ: three due in one month, three
            ' in the month before, and one a month earlier still.
            File.WriteAllLines(arquivo, {
                $"{Banco.CNPJ};11111111111;C1;P1;1000.50;2026-12-10", $"{Banco.CNPJ};22222222222;C2;P2;200.00;2026-12-15",
                $"{Banco.CNPJ};33333333333;C3;P3;300.00;2026-12-20", $"{Banco.CNPJ};11111111111;C4;P4;150.00;2026-11-10",
                $"{Banco.CNPJ};22222222222;C5;P5;250.00;2026-11-10", $"{Banco.CNPJ};11111111111;C6;P6;80.00;2026-10-10",
                $"{Banco.CNPJ};33333333333;C7;P7;120.00;2026-11-10"})
            _servidor = New ServidorDormeFen(endereco, arquivo)
            _servidor.Inicia()
            Environment.SetEnvironmentVariable("DORMEFEN_API_URL", endereco)
        End If
        ' A new ServicosDormeFen is built on each call, always after DORMEFEN_API_URL has been
        ' set.
        Return New ServicosDormeFen(conexao, 3, "chave-teste", EOrigemServico.Humanus)
    End Function
End Module
