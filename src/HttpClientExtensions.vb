Imports System.Net.Http
Imports System.Threading

''' <summary>
''' PATCH helpers for HttpClient, which in .NET Framework 4.0 has no PatchAsync. The overloads chain
''' down to the Uri plus CancellationToken version.
''' </summary>
Module HttpClientExtensions

    ''' <summary>
    ''' A convenience method for performing a Patch operation.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function PatchAsync(client As HttpClient, ByVal requestUri As String, content As HttpContent) As Task(Of HttpResponseMessage)
        Return PatchAsync(client, CreateUri(requestUri), content)
    End Function

    ''' <summary>
    ''' A convenience method for performing a Patch operation.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function PatchAsync(client As HttpClient, requestUri As Uri, content As HttpContent) As Task(Of HttpResponseMessage)
        Return PatchAsync(client, requestUri, content, CancellationToken.None)
    End Function

    ''' <summary>
    ''' A convenience method for performing a Patch operation.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function PatchAsync(client As HttpClient, ByVal requestUri As String, content As HttpContent, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
        Return PatchAsync(client, CreateUri(requestUri), content, cancellationToken)
    End Function

    ''' <summary>
    ''' A convenience method for performing a Patch operation.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function PatchAsync(client As HttpClient, requestUri As Uri, content As HttpContent, ByVal cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)

        ' HttpMethod has no Patch member here, so the method is built from the "PATCH" string.
        Dim request = New HttpRequestMessage(New HttpMethod("PATCH"), requestUri) With {.Content = content}

        Return client.SendAsync(request, cancellationToken)

    End Function

    ''' <summary>
    ''' An empty or Nothing string gives Nothing instead of throwing. The request then has no URI of
    ''' its own.
    ''' </summary>
    Private Function CreateUri(ByVal uri As String) As Uri
        If String.IsNullOrEmpty(uri) Then
            Return Nothing
        End If
        ' RelativeOrAbsolute accepts relative paths, which HttpClient resolves against its
        ' BaseAddress.
        Return New Uri(uri, UriKind.RelativeOrAbsolute)

    End Function
End Module
