''' <summary>
''' Body of the employee register and update calls. The nested objects exist from the start, so
''' ModelParaDTO can write straight into them.
''' </summary>
Public Class ColaboradorDTO
    Public Property Id As String
    ''' <summary>
    ''' Both nested objects, and the address inside DadosPessoais, are created with each DTO, so a
    ''' field such as DadosPessoais.Endereco.EndCEP can be written on a fresh instance without a
    ''' null check.
    ''' </summary>
    Public Property DadosCorporativo As New DadosCorporativoDTO
    Public Property DadosPessoais As New DadosPessoaisDTO

    Public Class DadosCorporativoDTO
        Public Property EmailCorporativo As String
        Public Property CNPJEmpregrador As String
        Public Property Perfil As String
        ''' <summary>
        ''' Dates here are strings, not Date values, so whatever fills the DTO decides their text
        ''' form. DataAceiteTermos and the RG date follow the same rule.
        ''' </summary>
        Public Property DataAdmissao As String
        Public Property SalarioLiquido As Decimal
        Public Property Cargo As String
        Public Property Lider As Boolean
        Public Property Ativo As Boolean
        Public Property DataAceiteTermos As String
    End Class

    Public Class DadosPessoaisDTO
        ''' <summary>
        ''' CPF, RG and the IBGE city id are kept as text, which keeps any leading zeros that a
        ''' number would drop.
        ''' </summary>
        Public Property CPF As String
        Public Property NomeCompleto As String
        Public Property PossuiOutroConsignado As Boolean
        Public Property DataNascimento As String
        Public Property Sexo As String
        Public Property EstadoCivil As String
        Public Property Nacionalidade As String
        Public Property NomeMae As String
        Public Property RG As String
        Public Property RGOrgaoEmissor As String
        Public Property RGDataEmissao As String
        Public Property RGUF As String
        Public Property Endereco As New EnderecoDTO
    End Class

    Public Class EnderecoDTO
        Public Property EndCEP As String
        Public Property EndRua As String
        Public Property EndNumero As String
        Public Property EndComplemento As String
        Public Property EndBairro As String
        Public Property EndIdCidadeIBGE As String
    End Class
End Class
