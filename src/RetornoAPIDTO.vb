Imports System.Net

''' <summary>
''' Result of one REST call. Sucesso is True only for a 2xx answer that was read whole; otherwise
''' ListaErros and Exception tell why.
''' </summary>
Public Class RetornoAPIDTO(Of T)
    Public Property Sucesso As Boolean
    Public Property HttpStatusCode As HttpStatusCode
    Public Property RetornoJson As String
    Public Property Retorno As T
    Public Property ListaErros As New Dictionary(Of String, String)
    Public Property Exception As Exception
End Class
