' Holds one employee's registration data for JSON exchange through Newtonsoft.Json. Every field
' except MotivoInvalido is a property over a private backing field, and its JSON key comes from
' the JsonProperty attribute rather than the property name. The accessors add no logic, so values
' pass through unchanged in both directions. ValidaDados is the only behaviour: in a fixed order,
' it hands selected fields, each with a Portuguese display label, to the ValidaPropriedadeString,
' ValidaPropriedadeDate and ValidaPropriedadeDecimal helpers. MotivoInvalido is a per-instance
' list of MotivoInvalidoModel title/message pairs that starts empty.
Imports Newtonsoft.Json

''' <summary>
''' Inherits NotificacaoModel; Newtonsoft.Json serializes the public properties of the base type
''' along with the ones declared here.
''' </summary>
Public Class ColaboradorModel
	Inherits NotificacaoModel
    ''' <summary>
    ''' Employee registration record. ValidaDados checks only the fields it names; IdDormeFen,
    ''' UltimoEnvio, OrigemExportacao and the flags are not passed to it.
    ''' </summary>
    <JsonProperty("IdDormeFen")>
    Public Property IdDormeFen As [String]
        Get
            Return m_IdDormeFen
        End Get
        Set
            m_IdDormeFen = Value
        End Set
    End Property
    Private m_IdDormeFen As [String]
    <JsonProperty("UltimoEnvio")>
    Public Property UltimoEnvio As [String]
        Get
            Return m_UltimoEnvio
        End Get
        Set
            m_UltimoEnvio = Value
        End Set
    End Property
    Private m_UltimoEnvio As [String]
    ''' <summary>
    ''' With default Newtonsoft.Json settings this enum is written as its numeric value, and an
    ''' instance that never sets it holds the value 0.
    ''' </summary>
    <JsonProperty("OrigemExportacao")>
    Public Property OrigemExportacao As EOrigemServico
        Get
            Return m_OrigemExportacao
        End Get
        Set
            m_OrigemExportacao = Value
        End Set
    End Property
    Private m_OrigemExportacao As EOrigemServico
    ''' <summary>
    ''' AceitouTermoPrivacidade and AceitouTermoConsultaSCR default to False, so JSON that omits
    ''' them reads the same as an explicit false.
    ''' </summary>
    <JsonProperty("AceitouTermoPrivacidade")>
    Public Property AceitouTermoPrivacidade As [Boolean]
        Get
            Return m_AceitouTermoPrivacidade
        End Get
        Set
            m_AceitouTermoPrivacidade = Value
        End Set
    End Property
    Private m_AceitouTermoPrivacidade As [Boolean]
    <JsonProperty("AceitouTermoConsultaSCR")>
    Public Property AceitouTermoConsultaSCR As [Boolean]
        Get
            Return m_AceitouTermoConsultaSCR
        End Get
        Set
            m_AceitouTermoConsultaSCR = Value
        End Set
    End Property
    Private m_AceitouTermoConsultaSCR As [Boolean]
    ''' <summary>
    ''' CodPessoa is Int32 here, while InformeParcelaModel and InformeNotificacaoModel hold it as
    ''' Int64; a value above 2147483647 fits there but cannot be stored in this property.
    ''' </summary>
    <JsonProperty("CodPessoa")>
    Public Property CodPessoa As Int32
        Get
            Return m_CodPessoa
        End Get
        Set
            m_CodPessoa = Value
        End Set
    End Property
    Private m_CodPessoa As [Int32]
    <JsonProperty("CodEmpresa")>
    Public Property CodEmpresa As [String]
        Get
            Return m_CodEmpresa
        End Get
        Set
            m_CodEmpresa = Value
        End Set
    End Property
    Private m_CodEmpresa As [String]
    ''' <summary>
    ''' The property is NomeEmpresa but the JSON key is "Empresa". Renaming the property leaves the
    ''' wire format alone, while changing the attribute breaks callers that send or read "Empresa".
    ''' </summary>
    <JsonProperty("Empresa")>
    Public Property NomeEmpresa As [String]
        Get
            Return m_NomeEmpresa
        End Get
        Set
            m_NomeEmpresa = Value
        End Set
    End Property
    Private m_NomeEmpresa As [String]
    <JsonProperty("CodFilial")>
    Public Property CodFilial As Int32
        Get
            Return m_CodFilial
        End Get
        Set
            m_CodFilial = Value
        End Set
    End Property
    Private m_CodFilial As [Int32]
    ''' <summary>
    ''' The same mapping applies here: NomeFilial travels as "Filial", and NomeTipoPessoa below
    ''' travels as "TipoPessoa".
    ''' </summary>
    <JsonProperty("Filial")>
    Public Property NomeFilial As [String]
        Get
            Return m_NomeFilial
        End Get
        Set
            m_NomeFilial = Value
        End Set
    End Property
    Private m_NomeFilial As [String]
    ''' <summary>
    ''' Kept as a string, so punctuation and leading zeros survive. ValidaDados checks it under the
    ''' plain label "CNPJ".
    ''' </summary>
    <JsonProperty("CNPJFilialPagadora")>
    Public Property CNPJFilialPagadora As [String]
        Get
            Return m_CNPJFilialPagadora
        End Get
        Set
            m_CNPJFilialPagadora = Value
        End Set
    End Property
    Private m_CNPJFilialPagadora As [String]
    ''' <summary>
    ''' NroMatricula is an Int32 that defaults to 0 and is never passed to ValidaDados, so a missing
    ''' registration number triggers no check.
    ''' </summary>
    <JsonProperty("NroMatricula")>
    Public Property NroMatricula As Int32
        Get
            Return m_NroMatricula
        End Get
        Set
            m_NroMatricula = Value
        End Set
    End Property
    Private m_NroMatricula As [Int32]
    <JsonProperty("Nome")>
    Public Property Nome As [String]
        Get
            Return m_Nome
        End Get
        Set
            m_Nome = Value
        End Set
    End Property
    Private m_Nome As [String]
    <JsonProperty("CodTipoPessoa")>
    Public Property CodTipoPessoa As [String]
        Get
            Return m_CodTipoPessoa
        End Get
        Set
            m_CodTipoPessoa = Value
        End Set
    End Property
    Private m_CodTipoPessoa As [String]
    <JsonProperty("TipoPessoa")>
    Public Property NomeTipoPessoa As [String]
        Get
            Return m_NomeTipoPessoa
        End Get
        Set
            m_NomeTipoPessoa = Value
        End Set
    End Property
    Private m_NomeTipoPessoa As [String]
    <JsonProperty("CodSituacao")>
    Public Property CodSituacao As [String]
        Get
            Return m_CodSituacao
        End Get
        Set
            m_CodSituacao = Value
        End Set
    End Property
    Private m_CodSituacao As [String]
    ''' <summary>
    ''' Gestor and PossuiOutroConsignado are plain Booleans that default to False and are not
    ''' validated.
    ''' </summary>
    <JsonProperty("Gestor")>
    Public Property Gestor As [Boolean]
        Get
            Return m_Gestor
        End Get
        Set
            m_Gestor = Value
        End Set
    End Property
    Private m_Gestor As [Boolean]
    <JsonProperty("PossuiOutroConsignado")>
    Public Property PossuiOutroConsignado As [Boolean]
        Get
            Return m_PossuiOutroConsignado
        End Get
        Set
            m_PossuiOutroConsignado = Value
        End Set
    End Property
    Private m_PossuiOutroConsignado As [Boolean]
    ''' <summary>
    ''' CPF is a string, so it reaches the validation helper exactly as received, with or without
    ''' punctuation; no format check happens in this class.
    ''' </summary>
    <JsonProperty("CPF")>
    Public Property CPF As [String]
        Get
            Return m_CPF
        End Get
        Set
            m_CPF = Value
        End Set
    End Property
    Private m_CPF As [String]
    ''' <summary>
    ''' The dates here are nullable, so Nothing marks a missing value. Salario is different: it
    ''' reads as 0 when never set.
    ''' Nullable so a missing date serializes as null instead of the Date default. RGDataEmissao and
    ''' DataAdmissao follow the same rule.
    ''' </summary>
    <JsonProperty("DataNascimento")>
    Public Property DataNascimento As Nullable(Of DateTime)
        Get
            Return m_DataNascimento
        End Get
        Set
            m_DataNascimento = Value
        End Set
    End Property
    Private m_DataNascimento As Nullable(Of DateTime)
    <JsonProperty("CodSexo")>
    Public Property CodSexo As [String]
        Get
            Return m_CodSexo
        End Get
        Set
            m_CodSexo = Value
        End Set
    End Property
    Private m_CodSexo As [String]
    <JsonProperty("CodEstadoCivil")>
    Public Property CodEstadoCivil As [String]
        Get
            Return m_CodEstadoCivil
        End Get
        Set
            m_CodEstadoCivil = Value
        End Set
    End Property
    Private m_CodEstadoCivil As [String]
    ''' <summary>
    ''' Only CodEstadoCivil is validated. This RAIS code and CodNacionalidade below are carried
    ''' without any check.
    ''' </summary>
    <JsonProperty("CodEstadoCivilRAIS")>
    Public Property CodEstadoCivilRAIS As [String]
        Get
            Return m_CodEstadoCivilRAIS
        End Get
        Set
            m_CodEstadoCivilRAIS = Value
        End Set
    End Property
    Private m_CodEstadoCivilRAIS As [String]
    <JsonProperty("CodNacionalidade")>
    Public Property CodNacionalidade As [String]
        Get
            Return m_CodNacionalidade
        End Get
        Set
            m_CodNacionalidade = Value
        End Set
    End Property
    Private m_CodNacionalidade As [String]
    <JsonProperty("Nacionalidade")>
    Public Property Nacionalidade As [String]
        Get
            Return m_Nacionalidade
        End Get
        Set
            m_Nacionalidade = Value
        End Set
    End Property
    Private m_Nacionalidade As [String]
    <JsonProperty("NomeMae")>
    Public Property NomeMae As [String]
        Get
            Return m_NomeMae
        End Get
        Set
            m_NomeMae = Value
        End Set
    End Property
    Private m_NomeMae As [String]
    <JsonProperty("RG")>
    Public Property RG As [String]
        Get
            Return m_RG
        End Get
        Set
            m_RG = Value
        End Set
    End Property
    Private m_RG As [String]
    <JsonProperty("RGOrgaoEmissor")>
    Public Property RGOrgaoEmissor As [String]
        Get
            Return m_RGOrgaoEmissor
        End Get
        Set
            m_RGOrgaoEmissor = Value
        End Set
    End Property
    Private m_RGOrgaoEmissor As [String]
    <JsonProperty("RGDataEmissao")>
    Public Property RGDataEmissao As Nullable(Of DateTime)
        Get
            Return m_RGDataEmissao
        End Get
        Set
            m_RGDataEmissao = Value
        End Set
    End Property
    Private m_RGDataEmissao As Nullable(Of DateTime)
    <JsonProperty("RGEstado")>
    Public Property RGEstado As [String]
        Get
            Return m_RGEstado
        End Get
        Set
            m_RGEstado = Value
        End Set
    End Property
    Private m_RGEstado As [String]
    <JsonProperty("EndCEP")>
    Public Property EndCEP As [String]
        Get
            Return m_EndCEP
        End Get
        Set
            m_EndCEP = Value
        End Set
    End Property
    Private m_EndCEP As [String]
    <JsonProperty("EndRua")>
    Public Property EndRua As [String]
        Get
            Return m_EndRua
        End Get
        Set
            m_EndRua = Value
        End Set
    End Property
    Private m_EndRua As [String]
    <JsonProperty("EndNumero")>
    Public Property EndNumero As [String]
        Get
            Return m_EndNumero
        End Get
        Set
            m_EndNumero = Value
        End Set
    End Property
    Private m_EndNumero As [String]
    ''' <summary>
    ''' EndComplemento is the one address field that ValidaDados skips, so an empty complement never
    ''' reaches a helper.
    ''' </summary>
    <JsonProperty("EndComplemento")>
    Public Property EndComplemento As [String]
        Get
            Return m_EndComplemento
        End Get
        Set
            m_EndComplemento = Value
        End Set
    End Property
    Private m_EndComplemento As [String]
    <JsonProperty("EndBairro")>
    Public Property EndBairro As [String]
        Get
            Return m_EndBairro
        End Get
        Set
            m_EndBairro = Value
        End Set
    End Property
    Private m_EndBairro As [String]
    ''' <summary>
    ''' The IBGE municipality code is held as a string and goes to the string helper like the other
    ''' address fields, not as a number.
    ''' </summary>
    <JsonProperty("EndCodMunicipioIBGE")>
    Public Property EndCodMunicipioIBGE As [String]
        Get
            Return m_EndCodMunicipioIBGE
        End Get
        Set
            m_EndCodMunicipioIBGE = Value
        End Set
    End Property
    Private m_EndCodMunicipioIBGE As [String]
    <JsonProperty("DataAdmissao")>
    Public Property DataAdmissao As Nullable(Of DateTime)
        Get
            Return m_DataAdmissao
        End Get
        Set
            m_DataAdmissao = Value
        End Set
    End Property
    Private m_DataAdmissao As Nullable(Of DateTime)
    <JsonProperty("CodCargo")>
    Public Property CodCargo As [String]
        Get
            Return m_CodCargo
        End Get
        Set
            m_CodCargo = Value
        End Set
    End Property
    Private m_CodCargo As [String]
    <JsonProperty("Cargo")>
    Public Property Cargo As [String]
        Get
            Return m_Cargo
        End Get
        Set
            m_Cargo = Value
        End Set
    End Property
    Private m_Cargo As [String]
    <JsonProperty("Salario")>
    Public Property Salario As [Decimal]
        Get
            Return m_Salario
        End Get
        Set
            m_Salario = Value
        End Set
    End Property
    Private m_Salario As [Decimal]
    <JsonProperty("Email")>
    Public Property Email As [String]
        Get
            Return m_Email
        End Get
        Set
            m_Email = Value
        End Set
    End Property
    Private m_Email As [String]
    ''' <summary>
    ''' Has no JsonProperty attribute, so Newtonsoft.Json uses the name "MotivoInvalido". The
    ''' initializer gives every instance its own empty list. With default settings, deserializing
    ''' adds incoming items to this existing list rather than replacing it.
    ''' </summary>
    Public Property MotivoInvalido As List(Of MotivoInvalidoModel) = New List(Of MotivoInvalidoModel)()

    ''' <summary>
    ''' Runs 22 checks in a fixed order: 18 string fields, 3 dates (admission, birth and RG issue)
    ''' and 1 decimal (salary). Each call gets the value plus a Portuguese label, so the label, not
    ''' the property name, identifies the field to the helper; for example, CNPJFilialPagadora goes
    ''' in as "CNPJ". It returns nothing and does not clear MotivoInvalido first, so a second call
    ''' simply runs all 22 checks again.
    ''' </summary>
    Public Sub ValidaDados()
        ValidaPropriedadeString(CNPJFilialPagadora, "CNPJ")
        ValidaPropriedadeDate(DataAdmissao, "Data de Admissão")
        ' Salario goes to the Decimal helper as a plain value, so an explicit 0 and a never-set
        ' salary arrive there identically.
        ValidaPropriedadeDecimal(Salario, "Salário")
        ValidaPropriedadeString(Cargo, "Cargo")
        ValidaPropriedadeString(CodSituacao, "Situação")
        ValidaPropriedadeString(CPF, "CPF")
        ValidaPropriedadeString(Nome, "Nome")
        ValidaPropriedadeDate(DataNascimento, "Data de Nascimento")
        ValidaPropriedadeString(CodSexo, "Sexo")
        ValidaPropriedadeString(CodEstadoCivil, "Estado Civil")
        ValidaPropriedadeString(Nacionalidade, "Nacionalidade")
        ValidaPropriedadeString(NomeMae, "Nome da Mãe")
        ' The RG number, issuing body, issue date and issuing state are passed as four separate
        ' calls; nothing here relates them to one another.
        ValidaPropriedadeString(RG, "Número do RG")
        ValidaPropriedadeString(RGOrgaoEmissor, "Orgão Emissor RG")
        ValidaPropriedadeDate(RGDataEmissao, "Data Emissão RG")
        ValidaPropriedadeString(RGEstado, "Estado de Emissor RG")
        ' The address checks cover CEP, street, number, neighbourhood and IBGE code in that order,
        ' each as a string.
        ValidaPropriedadeString(EndCEP, "Endereço - CEP")
        ValidaPropriedadeString(EndRua, "Endereço - Rua")
        ValidaPropriedadeString(EndNumero, "Endereço - Número")
        ValidaPropriedadeString(EndBairro, "Endereço - Bairro")
        ValidaPropriedadeString(EndCodMunicipioIBGE, "Endereço: Código Município IBGE")
        ValidaPropriedadeString(Email, "E-mail")
    End Sub
End Class
