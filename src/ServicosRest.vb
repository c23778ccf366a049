Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Wraps one HttpClient per instance, so the target and subscription key are fixed for its
''' lifetime. Every call returns a RetornoAPIDTO instead of throwing; callers check Sucesso and
''' Exception.
''' </summary>
Public Class ServicosRest

    Const _apiURLPadrao As String = "https://api.linxpayhub.com.br/parceiro-consiga/v1/api/externo"
    ''' <summary>
    ''' The environment variable DORMEFEN_API_URL, when set, replaces the default base address.
    ''' </summary>
    Private ReadOnly _apiURL As String = If(Environment.GetEnvironmentVariable("DORMEFEN_API_URL"), _apiURLPadrao)
    Const _apiCompanyChannel = "MITADEX"
    Const _apiVersion = "1"

    Private ReadOnly _apiCompanyTarget As String
    Private ReadOnly _apiSubscriptionKey As String
    Private ReadOnly _client As HttpClient

    ''' <summary>
    ''' Headers go on DefaultRequestHeaders, so they apply to every request from this client. Add on
    ''' an existing name appends another value, so the Contains checks keep each header
    ''' single-valued across repeated calls.
    ''' </summary>
    Public Sub AddHeaders()
        If Not _client.DefaultRequestHeaders.Contains("Apim-Company-Target") Then
            _client.DefaultRequestHeaders.Add("Apim-Company-Target", _apiCompanyTarget)
        End If
        If Not _client.DefaultRequestHeaders.Contains("Apim-Company-Channel") Then
            _client.DefaultRequestHeaders.Add("Apim-Company-Channel", _apiCompanyChannel)
        End If
        If Not _client.DefaultRequestHeaders.Contains("Ocp-Apim-Subscription-Key") Then
            _client.DefaultRequestHeaders.Add("Ocp-Apim-Subscription-Key", _apiSubscriptionKey)
        End If
        If Not _client.DefaultRequestHeaders.Contains("api-version") Then
            _client.DefaultRequestHeaders.Add("api-version", _apiVersion)
        End If
    End Sub

    Public Sub New(Company_Target As String, Subscription_Key As String)
        Me._apiCompanyTarget = Company_Target
        Me._apiSubscriptionKey = Subscription_Key
        Me._client = New HttpClient
        ' Bodies larger than 256000 bytes fail while buffering; the exception is caught and
        ' recorded by the calling method.
        _client.MaxResponseContentBufferSize = 256000

        'Media type para aplicações que só usam API (servidor a servidor). Para browser usar application/x-www-form-urlencoded
        'Não é obrigatório para API, mas para o Portal é obrigatório
        'Json padrão para APIs ou XML
        _client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

        ' This is process-wide. It replaces the allowed protocol set for every connection in the
        ' application, not only this client's.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' An empty body, or JSON that is not an object (such as a list), gives an empty dictionary.
    ''' "message" goes under "Erro", and each item of "errors" under "Erro-1", "Erro-2", and so on.
    ''' A body that is not JSON makes the parse throw, which ends in the caller's catch.
    ''' </summary>
    Private Function AddErrosAPI(jsonResult As String, isSuccessStatusCode As Boolean) As Dictionary(Of String, String)
        Dim _result As New Dictionary(Of String, String)

        If String.IsNullOrEmpty(jsonResult) Then Return _result
        Dim jResult = JToken.Parse(jsonResult)
        If jResult.Type <> JTokenType.Object Then Return _result

        Dim jErros = jResult("errors")
        Dim jMsg = jResult("message")

        Dim index As Integer = 0
        If jMsg IsNot Nothing Then
            _result.Add("Erro", CStr(jMsg))
        End If
        If jErros IsNot Nothing Then
            For Each e In jErros
                index += 1
                _result.Add(String.Format("Erro-{0}", index), e.ToString())
            Next
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Destroi this instance (Despatches the client). Must be called otherwise it will hang the server with lots of connections.
    ''' </summary>
    Public Sub Dispose()
        _client.Dispose()
    End Sub

    ''' <summary>
    ''' Posts the specified action.
    ''' </summary>
    '''<param name="action">The "API Request URI".</param>
    '''<param name="objeto">Body. Object that represents the desired REST object, to be serialized and passed in the body of the request.</param>
    ''' <returns>
    ''' The requested resource or object.
    ''' </returns>
    Public Async Function Post(Of T As Class)(action As String, objeto As Object) As Task(Of RetornoAPIDTO(Of T))
        Dim ret As New RetornoAPIDTO(Of T)()
        Try
            Dim mediaType = "application/json"
            'content-type: application/json; charset=utf-8
            Dim content = New StringContent(JsonConvert.SerializeObject(objeto), Encoding.UTF8, mediaType)

            AddHeaders()

            ' The action is appended after a slash, so it is given without a leading one.
            Dim response = Await _client.PostAsync($"{_apiURL}/{action}", content)
            Dim jsonResult = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

            ' The order matters on failure. If deserializing or parsing errors throws,
            ' HttpStatusCode and RetornoJson are already set, but Sucesso is not.
            ret.HttpStatusCode = response.StatusCode
            ret.RetornoJson = jsonResult
            ret.Retorno = JsonConvert.DeserializeObject(Of T)(jsonResult)
            ret.ListaErros = AddErrosAPI(jsonResult, response.IsSuccessStatusCode)

            ' Sucesso is set last, so it is true only when the status is 2xx and every earlier
            ' step completed without an exception.
            ret.Sucesso = response.IsSuccessStatusCode
        Catch ex As Exception
            ' The exception is stored and returned rather than rethrown.
            ret.Exception = ex
            ret.ListaErros.Add("Exception Post ServicosRest", ex.Message)
        End Try

        Return ret
    End Function

    '''<summary>
    ''' Puts the specified action.
    ''' </summary>
    '''<param name="action">The "API Request URI".</param>
    '''<param name="objeto">Body. Object that represents the desired REST object, to be serialized and passed in the body of the request.</param>
    ''' <returns>
    ''' The requested resource or object.
    ''' </returns>
    Public Async Function Put(Of T As Class)(action As String, objeto As Object) As Task(Of RetornoAPIDTO(Of T))
        Dim ret As New RetornoAPIDTO(Of T)()
        Try
            Dim mediaType As String = "application/json"
            Dim content As StringContent = New StringContent(JsonConvert.SerializeObject(objeto), Encoding.UTF8, mediaType)

            AddHeaders()

            Dim response = Await _client.PutAsync($"{_apiURL}/{action}", content)
            Dim jsonResult = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

            ret.HttpStatusCode = response.StatusCode
            ret.RetornoJson = jsonResult
            ret.Retorno = JsonConvert.DeserializeObject(Of T)(jsonResult)
            ret.ListaErros = AddErrosAPI(jsonResult, response.IsSuccessStatusCode)

            ret.Sucesso = response.IsSuccessStatusCode
        Catch ex As Exception
            ret.Exception = ex
            ret.ListaErros.Add("Exception Put ServicosRest", ex.Message)
        End Try

        Return ret
    End Function

    '''<summary>
    ''' Patches the specified action.
    ''' </summary>
    '''<param name="action">The "API Request URI".</param>
    '''<param name="objeto">Body. Object that represents the desired REST object, to be serialized and passed in the body of the request.</param>
    ''' <returns>
    ''' The requested resource or object.
    ''' </returns>
    Public Async Function Patch(Of T As Class)(action As String, objeto As Object) As Task(Of RetornoAPIDTO(Of T))
        Dim ret As New RetornoAPIDTO(Of T)()
        Try
            Dim mediaType As String = "application/json"
            Dim content As StringContent = New StringContent(JsonConvert.SerializeObject(objeto), Encoding.UTF8, mediaType)

            AddHeaders()

            ' Unlike Post and Put, this relies on a PatchAsync that takes the URI as a string and
            ' the content.
            Dim response = Await _client.PatchAsync($"{_apiURL}/{action}", content)
            Dim jsonResult = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

            ret.HttpStatusCode = response.StatusCode
            ret.RetornoJson = jsonResult
            ret.Retorno = JsonConvert.DeserializeObject(Of T)(jsonResult)
            ret.ListaErros = AddErrosAPI(jsonResult, response.IsSuccessStatusCode)

            ret.Sucesso = response.IsSuccessStatusCode
        Catch ex As Exception
            ret.Exception = ex
            ret.ListaErros.Add("Exception Patch ServicosRest", ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Gets the specified action.
    ''' </summary>
    ''' <param name="action">The Action.</param>
    ''' <returns>The requested resource or object.</returns>
    Public Async Function [Get](Of T As Class)(action As String, Optional query As String = "") As Task(Of RetornoAPIDTO(Of T))
        Dim ret As New RetornoAPIDTO(Of T)()

        Try
            AddHeaders()
            ' The query is appended after "?" and is given without one; query "page=1" gives
            ' ".../externo/{action}?page=1". ResponseHeadersRead returns once the headers arrive,
            ' and the body is then read by ReadAsStringAsync.
            Dim response = Await _client.GetAsync($"{_apiURL}/{action}?{query}", HttpCompletionOption.ResponseHeadersRead)
            Dim jsonResult = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

            ret.HttpStatusCode = response.StatusCode
            ret.RetornoJson = jsonResult
            ret.Retorno = JsonConvert.DeserializeObject(Of T)(jsonResult)
            ret.ListaErros = AddErrosAPI(jsonResult, response.IsSuccessStatusCode)

            ret.Sucesso = response.IsSuccessStatusCode
        Catch ex As Exception
            ret.Exception = ex
            ret.ListaErros.Add("Exception Get ServicosRest", ex.Message)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Deletes the specified action.
    ''' </summary>
    ''' <param name="action">The Action to be deleted.</param>
    ''' <returns>A RetornoAPI</returns>
    Public Async Function Delete(Of T As Class)(action As String) As Task(Of RetornoAPIDTO(Of T))
        Dim ret As New RetornoAPIDTO(Of T)()

        Try
            AddHeaders()
            ' No body is sent; any identifiers must already be in the action path.
            Dim response = Await _client.DeleteAsync($"{_apiURL}/{action}")
            Dim jsonResult = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

            ret.HttpStatusCode = response.StatusCode
            ret.RetornoJson = jsonResult
            ret.Retorno = JsonConvert.DeserializeObject(Of T)(jsonResult)
            ret.ListaErros = AddErrosAPI(jsonResult, response.IsSuccessStatusCode)

            ret.Sucesso = response.IsSuccessStatusCode
        Catch ex As Exception
            ret.Exception = ex
            ret.ListaErros.Add("Exception Delete ServicosRest", ex.Message)
        End Try

        Return ret
    End Function

End Class
