''' <summary>
''' One installment's outcome, as posted back to the API.
''' </summary>
Public Class ParcelaConfirmacaoDTO
    Public Property Id As String
    Public Property Status As String
End Class
