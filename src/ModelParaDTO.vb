''' <summary>
''' Copies domain models into the DTO shapes sent to the API. The collaborator converter writes
''' straight into the DTO's nested corporate, personal and address objects, so these must already
''' exist once the DTO is constructed. It turns code fields into fixed lowercase words and turns
''' dates into ISO text or Nothing through Helpers.FormataData. The notification converter reduces
''' each notification to a parcel id and status pair.
''' </summary>
Public Class ModelParaDTO

    Public Shared Function ConversorColaborador(colaborador As ColaboradorModel) As ColaboradorDTO
        Dim _dto As New ColaboradorDTO

        _dto.Id = colaborador.IdDormeFen

        _dto.DadosCorporativo.EmailCorporativo = colaborador.Email
        _dto.DadosCorporativo.CNPJEmpregrador = colaborador.CNPJFilialPagadora
        _dto.DadosCorporativo.Perfil = "colaborador"
        _dto.DadosCorporativo.DataAdmissao = Helpers.FormataData(colaborador.DataAdmissao)
        _dto.DadosCorporativo.SalarioLiquido = colaborador.Salario
        _dto.DadosCorporativo.Cargo = colaborador.Cargo
        _dto.DadosCorporativo.Lider = colaborador.Gestor
        ' Only situation code "3" marks the person inactive; any other code, empty included,
        ' counts as active.
        _dto.DadosCorporativo.Ativo = IIf(colaborador.CodSituacao <> "3", True, False)
        ' Both terms must be accepted. The stamp is the date at conversion time, not a stored
        ' acceptance date, and IIf formats it even when the result is discarded.
        _dto.DadosCorporativo.DataAceiteTermos = IIf(colaborador.AceitouTermoConsultaSCR And colaborador.AceitouTermoPrivacidade,
                                                     Helpers.FormataData(DateTime.Now), Nothing)

        _dto.DadosPessoais.CPF = colaborador.CPF
        _dto.DadosPessoais.NomeCompleto = colaborador.Nome
        _dto.DadosPessoais.PossuiOutroConsignado = colaborador.PossuiOutroConsignado
        _dto.DadosPessoais.DataNascimento = Helpers.FormataData(colaborador.DataNascimento)
        ' Only code "1" maps to masculino; every other value, empty included, becomes feminino.
        _dto.DadosPessoais.Sexo = IIf(colaborador.CodSexo = "1", "masculino", "feminino")

        ' Marital codes 1 to 5 map to fixed words; any other code, a missing one too, becomes
        ' outros.
        Select Case colaborador.CodEstadoCivilRAIS
            Case "1"
                _dto.DadosPessoais.EstadoCivil = "solteiro"
            Case "2"
                _dto.DadosPessoais.EstadoCivil = "casado"
            Case "3"
                _dto.DadosPessoais.EstadoCivil = "divorciado"
            Case "4"
                _dto.DadosPessoais.EstadoCivil = "separado"
            Case "5"
                _dto.DadosPessoais.EstadoCivil = "viuvo"
            Case Else
                _dto.DadosPessoais.EstadoCivil = "outros"
        End Select

        _dto.DadosPessoais.Nacionalidade = colaborador.Nacionalidade
        _dto.DadosPessoais.NomeMae = colaborador.NomeMae

        _dto.DadosPessoais.RG = colaborador.RG
        _dto.DadosPessoais.RGOrgaoEmissor = colaborador.RGOrgaoEmissor
        _dto.DadosPessoais.RGDataEmissao = Helpers.FormataData(colaborador.RGDataEmissao)
        _dto.DadosPessoais.RGUF = colaborador.RGEstado

        _dto.DadosPessoais.Endereco.EndCEP = colaborador.EndCEP
        _dto.DadosPessoais.Endereco.EndRua = colaborador.EndRua
        _dto.DadosPessoais.Endereco.EndNumero = colaborador.EndNumero
        _dto.DadosPessoais.Endereco.EndComplemento = colaborador.EndComplemento
        _dto.DadosPessoais.Endereco.EndBairro = colaborador.EndBairro
        _dto.DadosPessoais.Endereco.EndIdCidadeIBGE = colaborador.EndCodMunicipioIBGE

        Return _dto
    End Function

    Public Shared Function ConversorInformeNotificacao(notificacoes As List(Of InformeNotificacaoModel)) As List(Of ParcelaConfirmacaoDTO)
        Dim _listaDTO As New List(Of ParcelaConfirmacaoDTO)

        For Each notificacao As InformeNotificacaoModel In notificacoes
            Dim _dto As New ParcelaConfirmacaoDTO

            _dto.Id = notificacao.IdParcela
            ' Status is the enum member's name, so margemExcedida sends "margemExcedida" and
            ' renaming a member changes the API text; an undefined value sends its number.
            _dto.Status = notificacao.StatusNotificacao.ToString()

            _listaDTO.Add(_dto)
        Next

        Return _listaDTO
    End Function

End Class
