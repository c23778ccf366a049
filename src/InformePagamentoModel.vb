''' <summary>
''' Aggregates, for one company code and Competencia, a batch id, a CNPJ, a free-text Status, three
''' Decimal totals and the InformeParcelaModel rows in Parcelas. The totals are stored values only:
''' nothing here sums Parcelas or relates TotalPrevisto to TotalRepassado and totalNaoDescontado, so
''' whatever fills the object must keep them consistent. Parcelas starts as a fresh empty list for
''' each instance, so rows can be added without a null check. Each row also carries its own IdLote
''' and Competencia, which this class never compares with its own.
''' </summary>
Public Class InformePagamentoModel
    Public Property CodEmpresa As [String]
        Get
            Return m_CodEmpresa
        End Get
        Set
            m_CodEmpresa = Value
        End Set
    End Property
    Private m_CodEmpresa As [String]
    Public Property Competencia As Int32
        Get
            Return m_Competencia
        End Get
        Set
            m_Competencia = Value
        End Set
    End Property
    Private m_Competencia As [Int32]
    Public Property IdLote As [String]
        Get
            Return m_IdLote
        End Get
        Set
            m_IdLote = Value
        End Set
    End Property
    Private m_IdLote As [String]
    Public Property CNPJ As [String]
        Get
            Return m_CNPJ
        End Get
        Set
            m_CNPJ = Value
        End Set
    End Property
    Private m_CNPJ As [String]
    Public Property Status As [String]
        Get
            Return m_Status
        End Get
        Set
            m_Status = Value
        End Set
    End Property
    Private m_Status As [String]
    Public Property TotalPrevisto As [Decimal]
        Get
            Return m_TotalPrevisto
        End Get
        Set
            m_TotalPrevisto = Value
        End Set
    End Property
    Private m_TotalPrevisto As [Decimal]
    Public Property TotalRepassado As [Decimal]
        Get
            Return m_TotalRepassado
        End Get
        Set
            m_TotalRepassado = Value
        End Set
    End Property
    Private m_TotalRepassado As [Decimal]
    Public Property totalNaoDescontado As [Decimal]
        Get
            Return m_totalNaoDescontado
        End Get
        Set
            m_totalNaoDescontado = Value
        End Set
    End Property
    Private m_totalNaoDescontado As [Decimal]
    Public Property Parcelas As List(Of InformeParcelaModel) = New List(Of InformeParcelaModel)()
End Class
