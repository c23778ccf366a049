''' <summary>
''' Carries one notification record for a person: CodPessoa, the IdLote and IdParcela it refers to,
''' a discount status, a notification status, the ValorIncluidoNaFolha amount, and an Enviado flag.
''' All members are plain properties over private fields with no logic. The two status enums are
''' non-nullable, so an unset instance holds their 0 value, whereas InformeParcelaModel keeps the
''' same enums nullable. CodPessoa is Int64, matching InformeParcelaModel but not the Int32 in
''' ColaboradorModel. Enviado defaults to False.
''' </summary>
Public Class InformeNotificacaoModel
    Public Property CodPessoa As Int64
        Get
            Return m_CodPessoa
        End Get
        Set
            m_CodPessoa = Value
        End Set
    End Property
    Private m_CodPessoa As Int64
    Public Property IdLote As [String]
        Get
            Return m_IdLote
        End Get
        Set
            m_IdLote = Value
        End Set
    End Property
    Private m_IdLote As [String]
    Public Property IdParcela As [String]
        Get
            Return m_IdParcela
        End Get
        Set
            m_IdParcela = Value
        End Set
    End Property
    Private m_IdParcela As [String]
    Public Property StatusDesconto As EInformeStatusDesconto
        Get
            Return m_StatusDesconto
        End Get
        Set
            m_StatusDesconto = Value
        End Set
    End Property
    Private m_StatusDesconto As EInformeStatusDesconto
    Public Property StatusNotificacao As EInformeStatusNotificacao
        Get
            Return m_StatusNotificacao
        End Get
        Set
            m_StatusNotificacao = Value
        End Set
    End Property
    Private m_StatusNotificacao As EInformeStatusNotificacao
    Public Property ValorIncluidoNaFolha As [Decimal]
        Get
            Return m_ValorIncluidoNaFolha
        End Get
        Set
            m_ValorIncluidoNaFolha = Value
        End Set
    End Property
    Private m_ValorIncluidoNaFolha As [Decimal]
    Public Property Enviado As Boolean
        Get
            Return m_Enviado
        End Get
        Set
            m_Enviado = Value
        End Set
    End Property
    Private m_Enviado As Boolean
End Class
