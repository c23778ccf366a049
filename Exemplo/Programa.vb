Imports System.Globalization

' The host's part, in short: sends the sample company's employees, fetches the sample month's
' statement, plays payroll for it and sends the notices back.
Module Programa
    ''' <summary>
    ''' The month asked of the API. The statement is then read from the database under the
    ''' competence one month earlier, worked out below.
    ''' </summary>
    Const MesReferencia As Integer = 1, AnoReferencia As Integer = 2027

    Sub Main()
        ' Under pt-BR, the :N2 amounts print as 1.000,50, and dates and numbers on this thread
        ' follow the same culture.
        CultureInfo.CurrentCulture = New CultureInfo("pt-BR")
        Dim conexao As New ADODB.Connection
        ' When DORMEFEN_DB is set, it replaces the local default connection string.
        conexao.Open(If(Environment.GetEnvironmentVariable("DORMEFEN_DB"), "Server=127.0.0.1;Database=dormefen;User ID=dormefen;Password=dormefen"))
        ' The same 3 goes to every DAL built here. The Using block disposes the service before the
        ' connection is closed at the end.
        Using servico As New ServicosDormeFen(conexao, 3, "chave-exemplo", EOrigemServico.Humanus)
            Dim informes As New InformePagamentoDAL(conexao, 3)
            ' Only the first paying branch is used, and its CodEmpresa limits both the employees
            ' sent and the statement read.
            Dim filial = informes.BuscaFiliaisPagadoras()(0)
            Console.WriteLine($"{filial.NomeEmpresa}, filial pagadora {filial.NomeFilial} ({filial.CNPJFilial})")

            For Each colaborador In New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus).BuscaTodos(filial.CodEmpresa)
                ' ValidaDados fills Notificacoes. An employee with any notice is listed by field
                ' name and skipped, so only records without notices reach the API.
                colaborador.ValidaDados()
                If colaborador.Notificacoes.Count > 0 Then
                    Console.WriteLine($"{colaborador.Nome}: falta {String.Join(", ", colaborador.Notificacoes.Select(Function(n) n.Propriedade))}")
                    Continue For
                End If
                ' .Result waits for the call to end. A refused send is printed from ListaErros,
                ' and the loop goes on with the next employee.
                Dim envio = servico.ColaboradorEnviar(colaborador).Result
                Console.WriteLine($"{colaborador.Nome}: " & If(envio.Sucesso,
                    $"enviado (HTTP {CInt(envio.HttpStatusCode)}, id {colaborador.IdDormeFen}, gestor {colaborador.Gestor}, outro consignado {colaborador.PossuiOutroConsignado})",
                    "recusado: " & Helpers.FormataMensagemRetornoAPI(envio.ListaErros)))
            Next

            Dim consulta = servico.InformePagamentoConsulta(filial.CNPJFilial, MesReferencia, AnoReferencia).Result
            ' A refused query ends the run before any payroll change or notice is made.
            If Not consulta.Sucesso Then
                Console.WriteLine("Informe recusado: " & Helpers.FormataMensagemRetornoAPI(consulta.ListaErros))
                Return
            End If
            ' Example: 1 and 2027 give 2027-01-01, one month earlier is 2026-12-01, so the text is
            ' "202612" and the competence is 202612.
            Dim competencia = CInt(New Date(AnoReferencia, MesReferencia, 1).AddMonths(-1).ToString("yyyyMM"))
            Dim informe = informes.BuscaInforme(filial.CodEmpresa, competencia)
            Console.WriteLine($"Informe {informe.IdLote} ({informe.Status}), competência {informe.Competencia}: previsto R$ {informe.TotalPrevisto:N2}, repassado R$ {informe.TotalRepassado:N2}, não descontado R$ {informe.totalNaoDescontado:N2}")
            For Each parcela In informe.Parcelas
                Console.WriteLine($"  {parcela.Nome} ({parcela.CPF}), parcela {parcela.IdParcela}: R$ {parcela.Valor:N2}, vence {parcela.DataVencimento:dd/MM/yyyy}")
            Next

            ' Payroll: the last installment by name is Davi's, who was dismissed, so it is not deducted.
            Dim naoDescontada = informe.Parcelas.Last()
            ' The command holds two statements, filled in order by six values. The first three
            ' mark the installment as not deducted, and the last three record its notice with
            ' ipnEnviado 0. REPLACE swaps out any row with the same primary or unique key instead
            ' of failing on it.
            Dim folha As New ADODB.Command With {.ActiveConnection = conexao, .CommandText =
                "UPDATE DORMEFEN_INFORME_DETALHE SET ipdStatusDesconto = ? WHERE ipdIdLote = ? AND ipdIdParcela = ?;
                 REPLACE INTO DORMEFEN_INFORME_NOTIFICA (ipnIdLote, ipnIdParcela, ipnStatus, ipnEnviado) VALUES (?, ?, ?, 0)"}
            folha.Execute(, {CInt(EInformeStatusDesconto.NaoDescontado), informe.IdLote, naoDescontada.IdParcela,
                             informe.IdLote, naoDescontada.IdParcela, CInt(EInformeStatusNotificacao.desligado)})

            ' This is read after the update above, so the new status and notice row are already in
            ' the database.
            Dim pendentes = informes.BuscarParcelasPendenteRepasseDormeFen(filial.CodEmpresa, competencia)
            Dim aviso = servico.InformePagamentoEnviaNotificacao(pendentes).Result
            ' The pending count is queried once more after the post, so the output shows what the
            ' send left pending.
            Console.WriteLine($"Avisos enviados ({String.Join(", ", pendentes.Select(Function(p) $"{p.IdParcela} {p.StatusNotificacao}"))}): " &
                If(aviso.Sucesso, $"HTTP {CInt(aviso.HttpStatusCode)}", "recusados: " & Helpers.FormataMensagemRetornoAPI(aviso.ListaErros)) &
                $"; pendentes agora: {informes.BuscarParcelasPendenteRepasseDormeFen(filial.CodEmpresa, competencia).Count}")
        End Using
        conexao.Close()
    End Sub
End Module
