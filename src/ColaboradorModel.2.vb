Imports Newtonsoft.Json

''' <summary>
''' JSON shape of one exported employee. Keys come from the JsonProperty attributes, so renaming a
''' property keeps the payload, but changing an attribute changes it.
''' </summary>
Public Class ColaboradorModel

    <JsonProperty("IdDormeFen")>
    Public Property IdDormeFen As String

    <JsonProperty("OrigemExportacao")>
    Public Property OrigemExportacao As EOrigemServico

    <JsonProperty("UltimoEnvio")>
    Public Property UltimoEnvio As String

    <JsonProperty("AceitouTermoPrivacidade")>
    Public Property AceitouTermoPrivacidade As Boolean

    <JsonProperty("AceitouTermoConsultaSCR")>
    Public Property AceitouTermoConsultaSCR As Boolean

    <JsonProperty("CodPessoa")>
    Public Property CodPessoa As Integer

    <JsonProperty("CodEmpresa")>
    Public Property CodEmpresa As String

    ''' <summary>
    ''' Serialized as "Empresa", not "NomeEmpresa". The same holds for NomeFilial ("Filial") and
    ''' NomeTipoPessoa ("TipoPessoa").
    ''' </summary>
    <JsonProperty("Empresa")>
    Public Property NomeEmpresa As String

    <JsonProperty("CodFilial")>
    Public Property CodFilial As Integer

    <JsonProperty("Filial")>
    Public Property NomeFilial As String

    <JsonProperty("CNPJFilialPagadora")>
    Public Property CNPJFilialPagadora As String

    <JsonProperty("NroMatricula")>
    Public Property NroMatricula As Integer

    <JsonProperty("Nome")>
    Public Property Nome As String

    <JsonProperty("CodTipoPessoa")>
    Public Property CodTipoPessoa As String

    <JsonProperty("TipoPessoa")>
    Public Property NomeTipoPessoa As String

    <JsonProperty("CodSituacao")>
    Public Property CodSituacao As String

    <JsonProperty("CPF")>
    Public Property CPF As String

    ''' <summary>
    ''' Nullable so a missing date serializes as null instead of the Date default. RGDataEmissao and
    ''' DataAdmissao follow the same rule.
    ''' </summary>
    <JsonProperty("DataNascimento")>
    Public Property DataNascimento As Date?

    <JsonProperty("CodSexo")>
    Public Property CodSexo As String

    <JsonProperty("CodEstadoCivil")>
    Public Property CodEstadoCivil As String

    <JsonProperty("CodEstadoCivilRAIS")>
    Public Property CodEstadoCivilRAIS As String

    <JsonProperty("CodNacionalidade")>
    Public Property CodNacionalidade As String
    
    <JsonProperty("Nacionalidade")>
    Public Property Nacionalidade As String

    <JsonProperty("NomeMae")>
    Public Property NomeMae As String

    <JsonProperty("RG")>
    Public Property RG As String

    <JsonProperty("RGOrgaoEmissor")>
    Public Property RGOrgaoEmissor As String

    <JsonProperty("RGDataEmissao")>
    Public Property RGDataEmissao As Date?

    <JsonProperty("RGEstado")>
    Public Property RGEstado As String

    <JsonProperty("EndCEP")>
    Public Property EndCEP As String

    <JsonProperty("EndRua")>
    Public Property EndRua As String

    <JsonProperty("EndNumero")>
    Public Property EndNumero As String

    <JsonProperty("EndComplemento")>
    Public Property EndComplemento As String

    <JsonProperty("EndBairro")>
    Public Property EndBairro As String

    <JsonProperty("EndCodMunicipioIBGE")>
    Public Property EndCodMunicipioIBGE As String

    <JsonProperty("DataAdmissao")>
    Public Property DataAdmissao As Date?

    <JsonProperty("CodCargo")>
    Public Property CodCargo As String

    <JsonProperty("Cargo")>
    Public Property Cargo As String

    <JsonProperty("Email")>
    Public Property Email As String

    <JsonProperty("Salario")>
    Public Property Salario As Decimal

    ''' <summary>
    ''' Not read from a column. BuscaTodos sets it after loading all rows, and it stays False unless
    ''' this person supervises someone.
    ''' </summary>
    <JsonProperty("Gestor")>
    Public Property Gestor As Boolean

    ''' <summary>
    ''' Set only from the payroll-item lookup in BuscaTodos. It stays False when that lookup is
    ''' skipped or finds nothing.
    ''' </summary>
    <JsonProperty("PossuiOutroConsignado")>
    Public Property PossuiOutroConsignado As Boolean

End Class
