''' <summary>
''' One page of a month's payment statement, as the API answers it. Parcela holds this page's
''' installments and the paging numbers.
''' </summary>
Public Class InformePagamentoDTO
    Public Property IdLote As String
    Public Property Status As String
    Public Property Empresa As EmpresaDTO
    Public Property TotalPrevisto As Decimal
    Public Property TotalRepassado As Decimal
    Public Property totalNaoDescontado As Decimal
    Public Property Parcela As ParcelaDTO

    Public Class EmpresaDTO
        Public Property CNPJ As String
    End Class

    Public Class ParcelaDTO
        Public Property ItensParcela As New List(Of ItemParcelaDTO)
        Public Property PageSize As Integer
        Public Property TotalItens As Integer
        Public Property CurrentPage As Integer
        Public Property TotalPages As Integer
    End Class
End Class

Public Class ItemParcelaDTO
    Public Property Id As String
    Public Property IdContrato As String
    Public Property CPF As String
    Public Property Valor As Decimal
    Public Property Status As String
    Public Property DataVencimento As Date
End Class
