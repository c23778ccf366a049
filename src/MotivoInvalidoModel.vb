''' <summary>
''' Holds one validation problem as a title and a message. The only constructor takes both, so an
''' instance cannot be created without arguments. ColaboradorModel keeps a list of these in
''' MotivoInvalido.
''' </summary>
Public Class MotivoInvalidoModel
    Public Property Titulo As [String]
        Get
            Return m_Titulo
        End Get
        Set
            m_Titulo = Value
        End Set
    End Property
    Private m_Titulo As [String]
    Public Property Mensagem As [String]
        Get
            Return m_Mensagem
        End Get
        Set
            m_Mensagem = Value
        End Set
    End Property
    Private m_Mensagem As [String]

    Public Sub New(pTitulo As [String], pMensagem As [String])
        Titulo = pTitulo
        Mensagem = pMensagem
    End Sub
End Class
