''' <summary>
''' Holds one paying branch: company code and name, branch code and name, and the branch CNPJ, each
''' a plain property over a private field with no validation. CodFilial reads 0 when unset and the
''' strings read Nothing. These are the same company and branch fields that ColaboradorModel
''' carries, where the CNPJ is named CNPJFilialPagadora.
''' </summary>
Public Class FilialPagadoraModel
	Public Property CodEmpresa As [String]
		Get
			Return m_CodEmpresa
		End Get
		Set
			m_CodEmpresa = Value
		End Set
	End Property
	Private m_CodEmpresa As [String]
	Public Property NomeEmpresa As [String]
		Get
			Return m_NomeEmpresa
		End Get
		Set
			m_NomeEmpresa = Value
		End Set
	End Property
	Private m_NomeEmpresa As [String]
	Public Property CodFilial As Int32
		Get
			Return m_CodFilial
		End Get
		Set
			m_CodFilial = Value
		End Set
	End Property
	Private m_CodFilial As [Int32]
	Public Property NomeFilial As [String]
		Get
			Return m_NomeFilial
		End Get
		Set
			m_NomeFilial = Value
		End Set
	End Property
	Private m_NomeFilial As [String]
	Public Property CNPJFilial As [String]
		Get
			Return m_CNPJFilial
		End Get
		Set
			m_CNPJFilial = Value
		End Set
	End Property
	Private m_CNPJFilial As [String]
End Class
