''' <summary>
''' Returns a success flag with a message. Sucesso defaults to False and Mensagem to Nothing until
''' they are set.
''' </summary>
Public Class SucessoModel
	Public Property Sucesso As Boolean
        Get
            Return m_Sucesso
        End Get
        Set
            m_Sucesso = Value
        End Set
    End Property
    Private m_Sucesso As Boolean
    Public Property Mensagem As [String]
        Get
            Return m_Mensagem
        End Get
        Set
            m_Mensagem = Value
        End Set
    End Property
    Private m_Mensagem As [String]
End Class
