''' <summary>
''' Describes one installment row: CodPessoa (Int64), Matricula, Nome and CPF, the IdLote and
''' Competencia it belongs to, contract and installment ids, Valor and ValorIncluidoNaFolha as
''' separate Decimals, and a due date. DataVencimento, StatusDesconto and StatusNotificacaoRepasse
''' are nullable, so Nothing means "not set" rather than the Date default or the enum's 0 member.
''' InformeNotificacaoModel holds the same two status enums as plain values and shares the IdLote,
''' IdParcela and CodPessoa fields. PendenteRepasseDormeFen defaults to False, and no member
''' performs any calculation or validation.
''' </summary>
Public Class InformeParcelaModel
    Public Property CodPessoa As Int64
        Get
            Return m_CodPessoa
        End Get
        Set
            m_CodPessoa = Value
        End Set
    End Property
    Private m_CodPessoa As Int64
    Public Property Matricula As Int32
        Get
            Return m_Matricula
        End Get
        Set
            m_Matricula = Value
        End Set
    End Property
    Private m_Matricula As Int32
    Public Property Nome As [String]
        Get
            Return m_Nome
        End Get
        Set
            m_Nome = Value
        End Set
    End Property
    Private m_Nome As [String]
    Public Property CPF As [String]
        Get
            Return m_CPF
        End Get
        Set
            m_CPF = Value
        End Set
    End Property
    Private m_CPF As [String]
    Public Property IdLote As [String]
        Get
            Return m_IdLote
        End Get
        Set
            m_IdLote = Value
        End Set
    End Property
    Private m_IdLote As [String]
    Public Property Competencia As Int32
        Get
            Return m_Competencia
        End Get
        Set
            m_Competencia = Value
        End Set
    End Property
    Private m_Competencia As [Int32]
    Public Property IdContrato As [String]
        Get
            Return m_IdContrato
        End Get
        Set
            m_IdContrato = Value
        End Set
    End Property
    Private m_IdContrato As [String]
    Public Property IdParcela As [String]
        Get
            Return m_IdParcela
        End Get
        Set
            m_IdParcela = Value
        End Set
    End Property
    Private m_IdParcela As [String]
    Public Property Valor As [Decimal]
        Get
            Return m_Valor
        End Get
        Set
            m_Valor = Value
        End Set
    End Property
    Private m_Valor As [Decimal]
    Public Property DataVencimento As Nullable(Of DateTime)
        Get
            Return m_DataVencimento
        End Get
        Set
            m_DataVencimento = Value
        End Set
    End Property
    Private m_DataVencimento As Nullable(Of DateTime)
    Public Property StatusDesconto As Nullable(Of EInformeStatusDesconto)
        Get
            Return m_StatusDesconto
        End Get
        Set
            m_StatusDesconto = Value
        End Set
    End Property
    Private m_StatusDesconto As Nullable(Of EInformeStatusDesconto)
    Public Property ValorIncluidoNaFolha As [Decimal]
        Get
            Return m_ValorIncluidoNaFolha
        End Get
        Set
            m_ValorIncluidoNaFolha = Value
        End Set
    End Property
    Private m_ValorIncluidoNaFolha As [Decimal]
    Public Property PendenteRepasseDormeFen As [Boolean]
        Get
            Return m_PendenteRepasseDormeFen
        End Get
        Set
            m_PendenteRepasseDormeFen = Value
        End Set
    End Property
    Private m_PendenteRepasseDormeFen As [Boolean]
    Public Property StatusNotificacaoRepasse As Nullable(Of EInformeStatusNotificacao)
        Get
            Return m_StatusNotificacaoRepasse
        End Get
        Set
            m_StatusNotificacaoRepasse = Value
        End Set
    End Property
    Private m_StatusNotificacaoRepasse As Nullable(Of EInformeStatusNotificacao)
End Class
