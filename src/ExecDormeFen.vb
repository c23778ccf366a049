Namespace ExecDormeFen

    ''' <summary>
    ''' Answer of the employee calls and of the notice post; Dados.Id is the API's id of the record.
    ''' </summary>
    Public Class DormeFenResponseDTO
        Public Property Dados As DadosDTO

        Public Class DadosDTO
            Public Property Id As String
        End Class
    End Class

    ''' <summary>
    ''' Answer of the payment statement query.
    ''' </summary>
    Public Class InformePagamentoDataDTO
        Public Property Informe As InformePagamentoDTO
    End Class

End Namespace
