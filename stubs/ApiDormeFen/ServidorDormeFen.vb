' Stand-in for the DormeFen REST API, which is out of reach here: an HttpListener on 127.0.0.1 that
' serves only the routes the library calls, under the base address given, from its own state in
' memory and a data file of loan installments, one a line: CNPJ;CPF;contract;installment id;
' value (as 1234.56);due date (yyyy-MM-dd).
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Routes each request by its method, first path segment and segment count to one handler, serves
''' requests one at a time in a single loop, and answers every result as JSON, including a 500 for a
''' handler that throws. Employees are kept by e-mail, ignoring case, and the id given at creation
''' is kept across updates. A notice post is accepted only for a batch id that an earlier statement
''' query recorded for that CNPJ and month. Each installment's notified status then sets the
''' statement's status and totals.
''' </summary>
Public Class ServidorDormeFen
    Private ReadOnly _listener As New HttpListener
    Private ReadOnly _caminhoBase As String
    Private ReadOnly _parcelas As New List(Of Parcela)
    Private ReadOnly _colaboradores As New Dictionary(Of String, JObject)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _lotes As New Dictionary(Of String, List(Of Parcela))
    ' Status received for each installment id.
    Private ReadOnly _avisos As New Dictionary(Of String, String)

    Private Class Parcela
        Public CNPJ, CPF, Contrato, Id As String
        Public Valor As Decimal
        Public Vencimento As Date
    End Class

    Public Sub New(enderecoBase As String, arquivoParcelas As String)
        Dim prefixo = enderecoBase.TrimEnd("/"c) & "/"
        _listener.Prefixes.Add(prefixo)
        _caminhoBase = New Uri(prefixo).AbsolutePath
        For Each linha In File.ReadAllLines(arquivoParcelas)
            Dim c = linha.Split(";"c)
            If c.Length < 6 Then Continue For
            _parcelas.Add(New Parcela With {.CNPJ = c(0), .CPF = c(1), .Contrato = c(2), .Id = c(3),
                          .Valor = Decimal.Parse(c(4), CultureInfo.InvariantCulture),
                          .Vencimento = Date.ParseExact(c(5), "yyyy-MM-dd", CultureInfo.InvariantCulture)})
        Next
    End Sub

    Public Sub Inicia()
        _listener.Start()
        Task.Run(AddressOf Atende)
    End Sub

    Private Async Function Atende() As Task
        While _listener.IsListening
            Dim contexto As HttpListenerContext
            Try
                contexto = Await _listener.GetContextAsync()
            Catch ex As Exception
                Return
            End Try
            Dim resposta As (Status As Integer, Corpo As Object)
            Try
                resposta = Responde(contexto.Request)
            Catch ex As Exception
                resposta = (500, New With {.message = ex.Message})
            End Try
            Dim bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(resposta.Corpo))
            contexto.Response.StatusCode = resposta.Status
            contexto.Response.ContentType = "application/json"
            contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
            contexto.Response.Close()
        End While
    End Function

    Private Function Responde(pedido As HttpListenerRequest) As (Integer, Object)
        If String.IsNullOrEmpty(pedido.Headers("Ocp-Apim-Subscription-Key")) Then
            Return (401, New With {.message = "Chave de assinatura ausente."})
        End If
        Dim rota = Uri.UnescapeDataString(pedido.Url.AbsolutePath.Substring(_caminhoBase.Length)).Trim("/"c).Split("/"c)
        Dim corpo = New StreamReader(pedido.InputStream).ReadToEnd()
        Dim metodo = pedido.HttpMethod & " " & rota(0) & " " & rota.Length
        Select Case metodo
            Case "POST colaborador 1"
                Return Cadastra(JObject.Parse(corpo))
            Case "PATCH colaborador 2"
                Return Atualiza(rota(1), JObject.Parse(corpo))
            Case "PUT colaborador 3"
                If rota(2) = "desligar" Then Return Desliga(rota(1))
            Case "GET informe-pagamento 1"
                Return Informe(pedido.QueryString)
            Case "POST informe-pagamento 2"
                Return Notifica(rota(1), JObject.Parse(corpo))
        End Select
        Return (404, New With {.message = "Rota desconhecida."})
    End Function

    Private Function Cadastra(corpo As JObject) As (Integer, Object)
        Dim erros As New List(Of String)
        For Each campo In {"DadosPessoais.CPF", "DadosPessoais.NomeCompleto", "DadosCorporativo.EmailCorporativo", "DadosCorporativo.CNPJEmpregrador"}
            If String.IsNullOrWhiteSpace(Texto(corpo, campo)) Then erros.Add(campo & " é obrigatório.")
        Next
        If erros.Count > 0 Then Return (400, New With {.errors = erros})
        Dim email = Texto(corpo, "DadosCorporativo.EmailCorporativo")
        If _colaboradores.ContainsKey(email) Then Return (409, New With {.message = $"E-mail {email} já cadastrado."})
        corpo("Id") = Guid.NewGuid().ToString()
        _colaboradores(email) = corpo
        Return (201, Dados(corpo("Id")))
    End Function

    Private Function Atualiza(email As String, corpo As JObject) As (Integer, Object)
        If Not _colaboradores.ContainsKey(email) Then Return NaoEncontrado(email)
        corpo("Id") = _colaboradores(email)("Id")
        _colaboradores(email) = corpo
        Return (200, Dados(corpo("Id")))
    End Function

    Private Function Desliga(email As String) As (Integer, Object)
        If Not _colaboradores.ContainsKey(email) Then Return NaoEncontrado(email)
        _colaboradores(email)("Ativo") = False
        Return (200, Dados(_colaboradores(email)("Id")))
    End Function

    ''' <summary>
    ''' The CNPJ's installments due in the month asked, one page of them. The statement stays
    ''' "pendente" until every installment has a notice.
    ''' </summary>
    Private Function Informe(consulta As Specialized.NameValueCollection) As (Integer, Object)
        Dim cnpj = consulta("cnpj"), mes = CInt(consulta("mesReferencia")), ano = CInt(consulta("anoReferencia"))
        Dim tamanho = CInt(consulta("pageSize")), pagina = CInt(consulta("pageNumber"))
        Dim idLote = $"{cnpj}-{ano}{mes:00}"
        Dim parcelas = _parcelas.Where(Function(p) p.CNPJ = cnpj AndAlso p.Vencimento.Month = mes AndAlso p.Vencimento.Year = ano).ToList()
        _lotes(idLote) = parcelas
        Dim avisadas = parcelas.Where(Function(p) _avisos.ContainsKey(p.Id))
        Return (200, New With {.informe = New With {
            .idLote = idLote,
            .status = If(avisadas.Count = parcelas.Count, "processado", "pendente"),
            .empresa = New With {.cnpj = cnpj},
            .totalPrevisto = parcelas.Sum(Function(p) p.Valor),
            .totalRepassado = avisadas.Where(Function(p) _avisos(p.Id) = "descontado").Sum(Function(p) p.Valor),
            .totalNaoDescontado = avisadas.Where(Function(p) _avisos(p.Id) <> "descontado").Sum(Function(p) p.Valor),
            .parcela = New With {
                .itensParcela = parcelas.Skip((pagina - 1) * tamanho).Take(tamanho).Select(Function(p) New With {
                    .id = p.Id, .idContrato = p.Contrato, .cpf = p.CPF, .valor = p.Valor,
                    .status = If(_avisos.ContainsKey(p.Id), _avisos(p.Id), "aberta"), .dataVencimento = p.Vencimento.ToString("yyyy-MM-dd")}),
                .pageSize = tamanho, .totalItens = parcelas.Count, .currentPage = pagina,
                .totalPages = CInt(Math.Ceiling(parcelas.Count / tamanho))}}})
    End Function

    Private Function Notifica(idLote As String, corpo As JObject) As (Integer, Object)
        If Not _lotes.ContainsKey(idLote) Then Return (404, New With {.message = $"Lote {idLote} não encontrado."})
        Dim itens = corpo.GetValue("parcelas", StringComparison.OrdinalIgnoreCase).Cast(Of JObject)().ToList()
        Dim erros = itens.Where(Function(i) Not _lotes(idLote).Any(Function(p) p.Id = Texto(i, "id"))).
            Select(Function(i) $"Parcela {Texto(i, "id")} não pertence ao lote {idLote}.").ToList()
        If erros.Count > 0 Then Return (400, New With {.errors = erros})
        For Each item In itens
            _avisos(Texto(item, "id")) = Texto(item, "status")
        Next
        Return (200, Dados(idLote))
    End Function

    Private Shared Function Dados(id As Object) As Object
        Return New With {.dados = New With {.id = CStr(id)}}
    End Function

    Private Shared Function NaoEncontrado(email As String) As (Integer, Object)
        Return (404, New With {.message = $"Colaborador {email} não encontrado."})
    End Function

    ''' <summary>
    ''' The text at a dotted path, its names in any case; "" when absent.
    ''' </summary>
    Private Shared Function Texto(objeto As JObject, caminho As String) As String
        Dim token As JToken = objeto
        For Each nome In caminho.Split("."c)
            token = TryCast(token, JObject)?.GetValue(nome, StringComparison.OrdinalIgnoreCase)
        Next
        Return If(token?.ToString(), "")
    End Function
End Class

Module Programa
    ''' <summary>
    ''' Arguments: the base address (as http://127.0.0.1:5080/v1/api/externo) and the data file.
    ''' </summary>
    Sub Main(args As String())
        Dim servidor As New ServidorDormeFen(args(0), args(1))
        servidor.Inicia()
        Console.WriteLine($"DormeFen API (stand-in) em {args(0)}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
