Imports System.Net.Http
Imports ADODB
Imports DormeFen.API.DbBeltaro
Imports DormeFen.API.ExecDormeFen
Imports Newtonsoft.Json

Public Class ServicosDormeFen
    Implements IDisposable
    Private ReadOnly _servico As ServicosRest
    Private ReadOnly _colaboradorBLL As ColaboradorBLL
    Private ReadOnly _informePagamentoBLL As InformePagamentoBLL
    Private ReadOnly _informeNotificacaoBLL As InformeNotificacaoBLL

    Sub New(DBConexao As Connection,
            TipoBanco As Short,
            Subscription_Key As String,
            OrigemServico As EOrigemServico)
        ' Attaching a debugger switches the company target from "beltaro-prd" to "beltaro-hmg", so
        ' debugging a build never reaches "beltaro-prd".
        Dim companyTarget As String = "beltaro-prd"
        If Debugger.IsAttached Then
            companyTarget = "beltaro-hmg"
        End If
        ' Arguments are checked before ServicosRest is created, so a rejected call leaves nothing
        ' to dispose.
        If DBConexao Is Nothing Then
            Throw New Exception("DBConexao. É obrigatório.")
        End If
        If String.IsNullOrEmpty(Subscription_Key) Then
            Throw New Exception("Chave de assinatura [Subscription_Key] de acesso à API. É Obrigatório")
        End If
        _servico = New ServicosRest(companyTarget, Subscription_Key)

        _colaboradorBLL = New ColaboradorBLL(DBConexao, TipoBanco, OrigemServico)
        _informePagamentoBLL = New InformePagamentoBLL(DBConexao, TipoBanco)
        _informeNotificacaoBLL = New InformeNotificacaoBLL(DBConexao, TipoBanco)
    End Sub

    ''' <summary>
    ''' Only the REST service is released here. DBConexao stays open and belongs to the caller.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _servico.Dispose()
    End Sub

    Public Async Function ColaboradorEnviar(
        ByVal colaborador As ColaboradorModel,
        Optional ByVal QtdColaboradoresSelecionadasParaEnvio As Integer = 1,
        Optional ByVal progresss As IProgress(Of Integer) = Nothing) _
        As Task(Of RetornoAPIDTO(Of DormeFenResponseDTO))
        Dim retorno = New RetornoAPIDTO(Of DormeFenResponseDTO)
        Try
            If progresss IsNot Nothing Then
                ' This reports one item's share of the whole, e.g. 4 selected gives 25 and 3 gives
                ' 33. A count of 0 overflows CInt, and the catch below turns that into Sucesso =
                ' False before anything is sent.
                progresss.Report(CInt(100 / QtdColaboradoresSelecionadasParaEnvio))
            End If
            ' An empty IdDormeFen creates the record. Otherwise the update is addressed by
            ' e-mail, not by id.
            If String.IsNullOrEmpty(colaborador.IdDormeFen) Then
                'Cadastra 
                retorno = Await ColaboradorPost(colaborador)
            Else 'Atualiza
                retorno = Await ColaboradorPatch(colaborador.Email, colaborador)
            End If
            'Retornou?
            If retorno.Sucesso Then
                ' The returned Id is copied only when the response has a body. The local record is
                ' saved on every successful send, with or without it.
                If retorno.Retorno IsNot Nothing Then
                    'retorno Id
                    colaborador.IdDormeFen = retorno.Retorno.Dados.Id
                End If

                _colaboradorBLL.Salvar(colaborador)
            End If

        Catch ex As Exception
            retorno.Sucesso = False
            retorno.ListaErros.Add("ColaboradorEnviar", ex.Message)
        End Try
        Return retorno
    End Function
    Private Async Function ColaboradorPost(ByVal Colaborador As ColaboradorModel) As Task(Of RetornoAPIDTO(Of DormeFenResponseDTO))
        Dim retorno = New RetornoAPIDTO(Of DormeFenResponseDTO)
        Try
            Dim colaboradorDTO = ModelParaDTO.ConversorColaborador(Colaborador)

            retorno = Await _servico.Post(Of DormeFenResponseDTO)("colaborador", colaboradorDTO)

            'concluido
            'funcionário inserido com sucesso,o id Beltaro.colaboradores deve ser enviado na alteração do funcionário para garantir o envio dos dados posteriormente na comunicação.
            'Não retorna um ID Beltaro.  Desta forma, eu que deverei atualizar o meu DB? (ou seja, buscar o id retornado na resposta e atualizar o id Consigalx no meu db?)
            'não enviar o id Beltaro.
        Catch ex As Exception
            retorno.Sucesso = False
            retorno.ListaErros.Add("ColaboradorPost", ex.Message)

        End Try
        Return retorno
    End Function
    Private Async Function ColaboradorPatch(ByVal EmaiCorporativo As String,
                                            ByVal Colaborador As ColaboradorModel) As Task(Of RetornoAPIDTO(Of DormeFenResponseDTO))
        Dim retorno = New RetornoAPIDTO(Of DormeFenResponseDTO)
        Try
            Dim colaboradorDTO = ModelParaDTO.ConversorColaborador(Colaborador)
            retorno = Await _servico.Patch(Of DormeFenResponseDTO)($"colaborador/{EmaiCorporativo}", colaboradorDTO)

        Catch ex As Exception
            retorno.Sucesso = False
            retorno.ListaErros.Add("ColaboradorPatch", ex.Message)

        End Try
        Return retorno
    End Function

    Public Async Function ColaboradorDemitir(ByVal EmaiCorporativo As String) As Task(Of RetornoAPIDTO(Of DormeFenResponseDTO))
        Dim retorno = New RetornoAPIDTO(Of DormeFenResponseDTO)
        Try
            retorno = Await _servico.Put(Of DormeFenResponseDTO)($"colaborador/{EmaiCorporativo}/desligar", Nothing)

        Catch ex As Exception
            retorno.Sucesso = False
            retorno.ListaErros.Add("ColaboradorDemitir", ex.Message)

        End Try
        Return retorno
    End Function

    Public Async Function InformePagamentoConsulta(ByVal CNPJ As String,
                                                    ByVal MesReferencia As Integer,
                                                    ByVal AnoReferencia As Integer,
                                                    Optional ByVal PageSize As Integer = 100,
                                                    Optional ByVal pageNumber As Integer = 1) As Task(Of RetornoAPIDTO(Of InformePagamentoDataDTO))
        Dim retorno As New RetornoAPIDTO(Of InformePagamentoDataDTO)

        Try
            retorno = Await _servico.Get(Of InformePagamentoDataDTO)("informe-pagamento",
                                                                     $"cnpj={CNPJ}&mesReferencia={MesReferencia}&anoReferencia={AnoReferencia}&pageSize={PageSize}&pageNumber={pageNumber}")
            ' A response without a body is returned before Sucesso is checked.
            If retorno.Retorno Is Nothing Then Return retorno
            ' Only a pending statement with at least one installment is stored and paged further.
            ' Any other result is returned without saving.
            If retorno.Sucesso AndAlso (retorno.Retorno.Informe.Status.ToLower = "pendente" And
                retorno.Retorno.Informe.Parcela.ItensParcela.Count > 0) Then
                _informePagamentoBLL.SalvaInforme(retorno.Retorno.Informe)

                'Há mais itens?
                If retorno.Retorno.Informe.Parcela.PageSize < retorno.Retorno.Informe.Parcela.TotalItens Then
                    ' Há mais páginas?
                    If retorno.Retorno.Informe.Parcela.CurrentPage < retorno.Retorno.Informe.Parcela.TotalPages Then
                        ' Each later page saves itself inside this call. When one fails, the caller
                        ' gets its retorno and errors in place of the first page's.
                        Dim proximaPagina = Await InformePagamentoConsulta(CNPJ, MesReferencia, AnoReferencia, PageSize, pageNumber + 1)
                        If Not proximaPagina.Sucesso Then retorno = proximaPagina
                    End If
                End If
            End If
        Catch ex As Exception
            retorno.Sucesso = False
            retorno.ListaErros.Add("InformePagamentoConsulta", ex.Message)
        End Try

        Return retorno
    End Function

    Public Async Function InformePagamentoEnviaNotificacao(ByVal Notificacoes As List(Of InformeNotificacaoModel),
                                                           Optional ByVal QtdNotificacoes As Integer = 1,
                                                           Optional ByVal progresss As IProgress(Of Integer) = Nothing) As Task(Of RetornoAPIDTO(Of DormeFenResponseDTO))
        Dim retorno As New RetornoAPIDTO(Of DormeFenResponseDTO)

        Try
            If progresss IsNot Nothing Then
                progresss.Report(CInt(100 / QtdNotificacoes))
            End If
            Dim NotificacoesNaoDescontadosTodas = (From x In Notificacoes
                                                   Where x.StatusDesconto = EInformeStatusDesconto.NaoDescontado).ToList

            Dim NotificacoesDescontadasParcialmentesTodas = (From x In Notificacoes
                                                             Where x.StatusDesconto = EInformeStatusDesconto.DescontadoParcial).ToList
            ' Partly deducted items are posted with the not-deducted ones.
            NotificacoesNaoDescontadosTodas.AddRange(NotificacoesDescontadasParcialmentesTodas)
            ' With no not-deducted or partly deducted items, nothing is posted or confirmed, and the
            ' fresh retorno is returned.
            If NotificacoesNaoDescontadosTodas.Count > 0 Then
                Dim NotificacoesNaoDescontados = New With {.parcelas = ModelParaDTO.ConversorInformeNotificacao(NotificacoesNaoDescontadosTodas)}
                ' Every posted item goes under the lot of the first one, so the list is expected to
                ' hold a single lot.
                retorno = Await _servico.Post(Of DormeFenResponseDTO)($"informe-pagamento/{NotificacoesNaoDescontadosTodas.FirstOrDefault.IdLote}", NotificacoesNaoDescontados)
                If retorno.Sucesso Then
                    'Atualiza os registros já confirmados
                    'Passar a lista da origem do pedido!
                    _informeNotificacaoBLL.ConfirmaEnvio(Notificacoes)
                End If
            End If
        Catch ex As Exception
            retorno.Sucesso = False
            retorno.ListaErros.Add("InformePagamentoEnviaNotificacao", ex.Message)
        End Try
        Return retorno

    End Function

End Class
