Imports System.Net
Imports DormeFen.API.ExecDormeFen

Public Class ServicosTests

    <Fact>
    Public Async Function ColaboradorEnviar_CadastraEDepoisAtualiza() As Task
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 11, "Ana", "11111111111")
        Dim dal As New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus)
        Using servico = Api.Servico(conexao)
            Dim primeiro = Await servico.ColaboradorEnviar(dal.BuscaTodos()(0))
            Assert.Equal(HttpStatusCode.Created, primeiro.HttpStatusCode)
            Dim colaborador = dal.BuscaTodos()(0)
            Assert.Equal(primeiro.Retorno.Dados.Id, colaborador.IdDormeFen)
            ' The flag changes only in memory, so the second send must carry it to the API and
            ' back into the database.
            Assert.False(colaborador.AceitouTermoPrivacidade)
            colaborador.AceitouTermoPrivacidade = True

            ' IdDormeFen is now set, so the same call updates instead of creating and answers 200
            ' OK.
            Dim segundo = Await servico.ColaboradorEnviar(colaborador)

            Assert.Equal(HttpStatusCode.OK, segundo.HttpStatusCode)
            Dim salvo = dal.BuscaTodos()(0)
            Assert.Equal(primeiro.Retorno.Dados.Id, salvo.IdDormeFen)
            Assert.True(salvo.AceitouTermoPrivacidade)
            Assert.Equal(EOrigemServico.Humanus, salvo.OrigemExportacao)
        End Using
    End Function

    <Fact>
    Public Async Function ColaboradorDemitir_DesligaQuemFoiCadastrado() As Task
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 12, "Bruno", "22222222222")
        Using servico = Api.Servico(conexao)
            Dim colaborador = New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus).BuscaTodos()(0)
            ' Registering first gives the collaborator an IdDormeFen. The assertion further down
            ' compares against this same instance, so ColaboradorEnviar has to fill the id on the
            ' object it receives.
            Await servico.ColaboradorEnviar(colaborador)

            Dim retorno = Await servico.ColaboradorDemitir(colaborador.Email)
            ' An unknown e-mail comes back as an unsuccessful 404 result instead of an exception.
            ' Its single error, under key Erro, formats as "Erro: message" with no trailing
            ' semicolon.
            Dim desconhecido = Await servico.ColaboradorDemitir("ninguem@empresa.com.br")

            Assert.True(retorno.Sucesso)
            Assert.Equal(colaborador.IdDormeFen, retorno.Retorno.Dados.Id)
            Assert.False(desconhecido.Sucesso)
            Assert.Equal(HttpStatusCode.NotFound, desconhecido.HttpStatusCode)
            Assert.Equal("Erro: Colaborador ninguem@empresa.com.br não encontrado.", Helpers.FormataMensagemRetornoAPI(desconhecido.ListaErros))
        End Using
    End Function

    <Fact>
    Public Async Function FormataMensagemRetornoAPI_MostraOQueAApiRecusouENadaEGuardado() As Task
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 13, "", "")
        Using servico = Api.Servico(conexao)
            Dim retorno = Await servico.ColaboradorEnviar(New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus).BuscaTodos()(0))

            Assert.False(retorno.Sucesso)
            Assert.Equal(HttpStatusCode.BadRequest, retorno.HttpStatusCode)
            ' With several errors, each key and message becomes "key: message;" in order, so the
            ' text ends with a semicolon.
            Assert.Equal("Erro-1: DadosPessoais.CPF é obrigatório.;Erro-2: DadosPessoais.NomeCompleto é obrigatório.;",
                         Helpers.FormataMensagemRetornoAPI(retorno.ListaErros))
            ' A rejected send must leave the collaborator mapping table empty; the count is
            ' compared as a Long.
            Assert.Equal(0L, Banco.Sql(conexao, "SELECT COUNT(*) AS Total FROM DORMEFEN_DEPARA_COLABORADOR").Fields("Total").Value)
        End Using
    End Function

    <Fact>
    Public Async Function InformePagamentoConsulta_GuardaTodasAsPaginas() As Task
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Banco.Pessoa(conexao, 2, "Bruno", "22222222222")
        Banco.Pessoa(conexao, 3, "Carla", "33333333333")
        Using servico = Api.Servico(conexao)
            ' The reply carries a page of two items, but the service walks every page before
            ' saving, so P1 to P3 are all stored.
            Dim retorno = Await servico.InformePagamentoConsulta(Banco.CNPJ, 12, 2026, 2)

            Assert.True(retorno.Sucesso)
            Assert.Equal(2, retorno.Retorno.Informe.Parcela.ItensParcela.Count)
            ' Reference month 12/2026 is stored under competence 202611, one month earlier.
            Dim salvo = New InformePagamentoDAL(conexao, 3).BuscaInforme("1", 202611)
            Assert.Equal({"P1", "P2", "P3"}, salvo.Parcelas.Select(Function(p) p.IdParcela))
            Assert.Equal(1500.5D, salvo.TotalPrevisto)
            ' P3 stored under another contract: saving page 2 inserts its row again and fails.
            Banco.Sql(conexao, "UPDATE DORMEFEN_INFORME_DETALHE SET ipdIdContrato = ? WHERE ipdIdParcela = ?", "C9", "P3")
            Assert.False((Await servico.InformePagamentoConsulta(Banco.CNPJ, 12, 2026, 2)).Sucesso)
        End Using
    End Function

    <Fact>
    Public Async Function InformePagamentoConsulta_NaoGuardaInformeQueNaoEstaPendente() As Task
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Using servico = Api.Servico(conexao)
            ' This first query only supplies the lot id for the notification.
            Dim lote = (Await servico.InformePagamentoConsulta(Banco.CNPJ, 10, 2026)).Retorno.Informe.IdLote
            Dim aviso As New InformeNotificacaoModel With {.IdLote = lote, .IdParcela = "P6",
                .StatusDesconto = EInformeStatusDesconto.NaoDescontado, .StatusNotificacao = EInformeStatusNotificacao.desligado}
            ' Notifying P6 as not deducted takes the remote report out of pending, as the
            ' "processado" assertion shows.
            Assert.True((Await servico.InformePagamentoEnviaNotificacao(New List(Of InformeNotificacaoModel) From {aviso})).Sucesso)
            ' With the headers deleted, the competence check below sees only what the second query
            ' saves.
            Banco.Sql(conexao, "DELETE FROM DORMEFEN_INFORME_HEADER")

            Dim retorno = Await servico.InformePagamentoConsulta(Banco.CNPJ, 10, 2026)

            Assert.Equal("processado", retorno.Retorno.Informe.Status)
            ' The processed report is returned but not stored, so competence 202609 (month
            ' 10/2026) stays empty.
            Assert.False(New InformePagamentoDAL(conexao, 3).PossuiInformeNaCompetencia("1", 202609))
        End Using
    End Function

    <Fact>
    Public Async Function InformePagamentoEnviaNotificacao_EnviaAsNaoDescontadasEParciaisEMarcaEnviadas() As Task
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Banco.Pessoa(conexao, 2, "Bruno", "22222222222")
        Banco.Pessoa(conexao, 3, "Carla", "33333333333")
        Using servico = Api.Servico(conexao)
            Await servico.InformePagamentoConsulta(Banco.CNPJ, 11, 2026)
            ' The host's payroll: Ana's installment not deducted (dismissed), Bruno's deducted,
            ' Carla's deducted in part (margin exceeded).
            Banco.Sql(conexao, "UPDATE DORMEFEN_INFORME_DETALHE SET ipdStatusDesconto = CASE ipdIdParcela WHEN ? THEN ? WHEN ? THEN ? ELSE ? END",
                      "P4", CInt(EInformeStatusDesconto.NaoDescontado), "P7", CInt(EInformeStatusDesconto.DescontadoParcial), CInt(EInformeStatusDesconto.Descontado))
            ' Notification rows start with 0 in their last column. These are the rows
            ' BuscarParcelasPendenteRepasseDormeFen returns for competence 202610, which is month
            ' 11/2026.
            Banco.Sql(conexao, "INSERT INTO DORMEFEN_INFORME_NOTIFICA SELECT ipdIdLote, ipdIdParcela, CASE ipdIdParcela WHEN ? THEN ? WHEN ? THEN ? ELSE ? END, 0 FROM DORMEFEN_INFORME_DETALHE",
                      "P4", CInt(EInformeStatusNotificacao.desligado), "P7", CInt(EInformeStatusNotificacao.margemExcedida), CInt(EInformeStatusNotificacao.descontado))
            Dim dal As New InformePagamentoDAL(conexao, 3)
            Dim pendentes = dal.BuscarParcelasPendenteRepasseDormeFen("1", 202610)
            Assert.Equal(3, pendentes.Count)

            Dim retorno = Await servico.InformePagamentoEnviaNotificacao(pendentes)

            Assert.True(retorno.Sucesso)
            ' Sending marks each notification as sent, so the same query now finds nothing.
            Assert.Empty(dal.BuscarParcelasPendenteRepasseDormeFen("1", 202610))
            Dim informe = (Await servico.InformePagamentoConsulta(Banco.CNPJ, 11, 2026)).Retorno.Informe
            ' Remote statuses follow the notification kinds, and the fully deducted installment
            ' shows as aberta. The not-deducted total becomes 270 while the report stays pendente.
            Assert.Equal({"desligado", "aberta", "margemExcedida"}, informe.Parcela.ItensParcela.Select(Function(p) p.Status))
            Assert.Equal({270D, "pendente"}, {CObj(informe.totalNaoDescontado), informe.Status})
        End Using
    End Function

    <Fact>
    Public Async Function ServicosRest_DevolvemRespostasEFalhasSemLancar() As Task
        ' The service is built and disposed at once and never kept; from here on the test calls
        ' ServicosRest directly.
        Api.Servico(Banco.Prepara()).Dispose()
        Dim rest As New ServicosRest("alvo", "chave")

        Dim consulta = Await rest.Get(Of InformePagamentoDataDTO)("informe-pagamento", $"cnpj={Banco.CNPJ}&mesReferencia=12&anoReferencia=2026&pageSize=5&pageNumber=1")
        Dim endereco = Environment.GetEnvironmentVariable("DORMEFEN_API_URL")
        ' A local HttpListener under the same base URL answers with a JSON array. This shows Get
        ' can deserialize a list and call a path with no query string.
        Dim lista As New HttpListener
        lista.Prefixes.Add(endereco & "/lista/")
        lista.Start()
        ' ContinueWith handles only the first incoming request, closing its response with the body
        ' written.
        Dim atende = lista.GetContextAsync().ContinueWith(Sub(c) c.Result.Response.Close(Text.Encoding.UTF8.GetBytes("[{""id"":""P1""}]"), False))
        Dim itens = Await rest.Get(Of List(Of ItemParcelaDTO))("lista/parcelas")
        lista.Close()
        ' An unknown route comes back as 404 with the message under key Erro, not as an exception.
        Dim rotaDesconhecida = Await rest.Delete(Of DormeFenResponseDTO)("colaborador/x")
        ' An empty key yields 401 and an unsuccessful result.
        Dim semChave = Await New ServicosRest("alvo", "").Patch(Of DormeFenResponseDTO)("colaborador/x", New ColaboradorDTO)
        ' Nothing listens on loopback port 1, so the Post fails to connect. The failure is caught
        ' into Exception and into ListaErros under "Exception Post ServicosRest".
        Environment.SetEnvironmentVariable("DORMEFEN_API_URL", "http://127.0.0.1:1")
        Dim foraDoAr = Await New ServicosRest("alvo", "chave").Post(Of DormeFenResponseDTO)("colaborador", New ColaboradorDTO)
        ' The original URL is restored right away so later tests reach the usual endpoint.
        Environment.SetEnvironmentVariable("DORMEFEN_API_URL", endereco)

        Assert.True(consulta.Sucesso)
        Assert.Equal(3, consulta.Retorno.Informe.Parcela.TotalItens)
        Assert.Equal((True, "P1"), (itens.Sucesso, itens.Retorno.Single().Id))
        Assert.Equal((HttpStatusCode.NotFound, "Rota desconhecida."), (rotaDesconhecida.HttpStatusCode, rotaDesconhecida.ListaErros("Erro")))
        Assert.Equal((HttpStatusCode.Unauthorized, False), (semChave.HttpStatusCode, semChave.Sucesso))
        Assert.False(foraDoAr.Sucesso)
        Assert.NotNull(foraDoAr.Exception)
        Assert.True(foraDoAr.ListaErros.ContainsKey("Exception Post ServicosRest"))
    End Function

    <Fact>
    Public Sub New_RecusaConexaoOuChaveAusenteEDisposeEncerraOServico()
        Dim conexao = Banco.Prepara()
        ' A missing connection throws a plain Exception with this message; an empty key is refused
        ' too, here with the Portal origin.
        Assert.Equal("DBConexao. É obrigatório.", Assert.Throws(Of Exception)(Function() New ServicosDormeFen(Nothing, 3, "chave", EOrigemServico.Humanus)).Message)
        Assert.Throws(Of Exception)(Function() New ServicosDormeFen(conexao, 3, "", EOrigemServico.Portal))
        Dim servico = Api.Servico(conexao)

        servico.Dispose()

        ' After Dispose, calls do not throw: the ObjectDisposedException comes back inside the
        ' result.
        Dim retorno = servico.ColaboradorDemitir("ana@empresa.com.br").Result
        Assert.False(retorno.Sucesso)
        Assert.IsType(Of ObjectDisposedException)(retorno.Exception)
    End Sub

End Class
