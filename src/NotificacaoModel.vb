''' <summary>
''' Holds one field/message pair. The validators below append failures to Notificacoes.
''' </summary>
Public Class NotificacaoModel

    ''' <summary>
    ''' Propriedade and Mensagem are set only by the two-argument constructor; the parameterless one
    ''' leaves them Nothing and acts as the container whose list gathers failures.
    ''' </summary>
    Public Property Propriedade() As String
    Public Property Mensagem() As String

    ''' <summary>
    ''' Failures only accumulate here; nothing in this class clears the list.
    ''' </summary>
    Public Notificacoes As List(Of NotificacaoModel)

    Public Sub New()
        Notificacoes = New List(Of NotificacaoModel)()
    End Sub

    Public Sub New(pPropriedade As String, pMensagem As String)
        Me.Propriedade = pPropriedade
        Me.Mensagem = pMensagem
        ' Every notification created by a validator also gets its own empty list, which the
        ' validators never fill.
        Notificacoes = New List(Of NotificacaoModel)()
    End Sub

    ''' <summary>
    ''' Each validator adds exactly one notification and returns False on failure, so several checks
    ''' can run in turn before Notificacoes is inspected.
    ''' </summary>
    Public Function ValidaPropriedadeString(valor As String, nomePropriedade As String) As Boolean

        ' A blank nomePropriedade also fails, recording a notification with that blank name.
        If (String.IsNullOrWhiteSpace(valor) Or (String.IsNullOrWhiteSpace(nomePropriedade))) Then
            Notificacoes.Add(New NotificacaoModel(nomePropriedade, "Campo obrigatório"))
            Return False
        End If
        Return True
    End Function

    Public Function ValidaPropriedadeInt(valor As Integer, nomePropriedade As String) As Boolean

        ' Zero and negatives fail: valor = 0 records "Valor deve ser maior que 0", while valor = 1
        ' passes.
        If (valor < 1 Or (String.IsNullOrWhiteSpace(nomePropriedade))) Then
            Notificacoes.Add(New NotificacaoModel(nomePropriedade, "Valor deve ser maior que 0"))
            Return False
        End If
        Return True
    End Function

    Public Function ValidaPropriedadeDecimal(valor As Decimal, nomePropriedade As String) As Boolean

        ' Any positive amount passes, even 0.01; zero fails.
        If (valor <= 0 Or (String.IsNullOrWhiteSpace(nomePropriedade))) Then
            Notificacoes.Add(New NotificacaoModel(nomePropriedade, "Valor deve ser maior que 0"))
            Return False
        End If
        Return True
    End Function

    Public Function ValidaPropriedadeDate(valor As Date?, nomePropriedade As String) As Boolean

        ' Only a missing date fails; any present value, including Date.MinValue, passes.
        If (Not valor.HasValue Or (String.IsNullOrWhiteSpace(nomePropriedade))) Then
            Notificacoes.Add(New NotificacaoModel(nomePropriedade, "Campo obrigatório"))
            Return False
        End If
        Return True
    End Function

End Class
