''' <summary>
''' Checks ColaboradorDAL.BuscaTodos and ColaboradorModel.ValidaDados against rows laid down by
''' Banco. Each database test first calls Banco.Prepara, which empties and reseeds the tables, then
''' adds people with Banco.Pessoa and reads them back, so no test depends on another's rows. The
''' assertions fix which people are listed and in what order, how the manager and other-loan flags
''' come out, how the company, branch and person filters narrow the list, and which notices
''' ValidaDados gives for missing data. One ValidaDados test builds a model in memory and uses no
''' database.
''' </summary>
Public Class ColaboradorTests

    <Fact>
    Public Sub BuscaTodos_ListaElegiveisComGestorEOutroConsignado()
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Banco.Pessoa(conexao, 2, "Bruno", "22222222222", superv:=1)
        Banco.Pessoa(conexao, 3, "Carla", "33333333333", superv:=2, situacao:="3")
        Banco.Pessoa(conexao, 4, "Davi", "44444444444", empresa:="2")
        ' Competences are yyyyMM integers relative to today. A run in 2027-03, for example, gives
        ' 202702 and 202701.
        Dim mesAnterior = CInt(Date.Now.AddMonths(-1).ToString("yyyyMM"))
        Dim doisMesesAntes = CInt(Date.Now.AddMonths(-2).ToString("yyyyMM"))
        ' Bruno has code 502 last month, which is in Global 101's list. Ana's 999 last month is
        ' not in that list, and her 501 is two months back, so her PossuiOutroConsignado is False.
        Banco.Sql(conexao, "INSERT INTO FICHAFINANC_DETALHE VALUES (2, ?, 502), (1, ?, 999), (1, ?, 501)", mesAnterior, mesAnterior, doisMesesAntes)

        Dim lista = New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus).BuscaTodos()

        ' Carla, with situacao 3, is left out. Davi, of company 2, is listed, because BuscaTodos
        ' without arguments does not limit the company.
        Assert.Equal({"Ana", "Bruno", "Davi"}, lista.Select(Function(c) c.Nome))
        Dim ana = lista(0)
        ' Ana is a manager because Bruno, who is active, has superv 1.
        Assert.True(ana.Gestor)
        Assert.False(ana.PossuiOutroConsignado)
        ' Bruno supervises only a dismissed employee, and has a code of Global 101 last month.
        Assert.False(lista(1).Gestor)
        Assert.True(lista(1).PossuiOutroConsignado)
        ' With no DORMEFEN_DEPARA_COLABORADOR row, the id reads as an empty string.
        Assert.Equal("", ana.IdDormeFen)
        Assert.Equal(Banco.CNPJ, ana.CNPJFilialPagadora)
        ' 3500 is the salary that Banco.Pessoa inserts, and EndRua joins TPLOGRAD's 'Rua' with
        ' 'das Flores'.
        Assert.Equal(3500D, ana.Salario)
        Assert.Equal("Rua das Flores", ana.EndRua)
        Assert.Equal(#1990-05-20#, ana.DataNascimento.Value)
    End Sub

    <Fact>
    Public Sub BuscaTodos_FiltraPorEmpresaFilialEPessoas()
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Banco.Pessoa(conexao, 2, "Bruno", "22222222222")
        Banco.Pessoa(conexao, 4, "Davi", "44444444444", empresa:="2")
        Dim dal As New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus)

        Assert.Equal({1, 2}, dal.BuscaTodos("1").Select(Function(c) c.CodPessoa))
        Assert.Equal({1, 2}, dal.BuscaTodos("1", 1).Select(Function(c) c.CodPessoa))
        ' Company 1 has only branch 1, so branch 2 gives nothing. A list of people is not limited
        ' by company here, so Davi of company 2 comes back.
        Assert.Empty(dal.BuscaTodos("1", 2))
        Assert.Equal({2, 4}, dal.BuscaTodos(listaCodPessoa:=New List(Of Integer) From {2, 4}).Select(Function(c) c.CodPessoa))
    End Sub

    <Fact>
    Public Sub ValidaDados_ApontaOQueFaltaAoColaborador()
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Banco.Pessoa(conexao, 2, "Bruno", "22222222222", rg:=Nothing)
        Dim lista = New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus).BuscaTodos()

        lista(0).ValidaDados()
        lista(1).ValidaDados()

        Assert.Empty(lista(0).Notificacoes)
        ' Bruno differs from Ana only in the missing RG number, so that is his one notice.
        Assert.Equal({"Número do RG"}, lista(1).Notificacoes.Select(Function(n) n.Propriedade))
    End Sub

    <Fact>
    Public Sub ValidaDados_ColaboradorSemDadosRecebeUmAvisoPorCampo()
        Dim colaborador As New ColaboradorModel With {.Nome = "Ana", .Salario = 0D, .EndRua = " "}

        colaborador.ValidaDados()

        ' Every checked field except Nome, which is set, gives one notice. A blank EndRua still
        ' counts as missing, and a zero salary gets its own message.
        Assert.Equal(21, colaborador.Notificacoes.Count)
        Assert.DoesNotContain(colaborador.Notificacoes, Function(n) n.Propriedade = "Nome")
        Assert.Contains(colaborador.Notificacoes, Function(n) n.Propriedade = "Endereço - Rua")
        Assert.Equal("Valor deve ser maior que 0", colaborador.Notificacoes.Single(Function(n) n.Propriedade = "Salário").Mensagem)
        Assert.Equal("Campo obrigatório", colaborador.Notificacoes.Single(Function(n) n.Propriedade = "Data de Admissão").Mensagem)
    End Sub

    <Fact>
    Public Sub BuscaTodos_LeOsTermosAceitosGuardados()
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Banco.Pessoa(conexao, 2, "Bruno", "22222222222")
        ' The last two values of each row are the privacy and SCR flags: Ana has 1 and 1, Bruno
        ' has 0 and 1, as the assertion below reads them.
        Banco.Sql(conexao, "INSERT INTO DORMEFEN_DEPARA_COLABORADOR VALUES (1, 'id-1', 1, '', ?, ?), (2, 'id-2', 1, '', ?, ?)", 1, 1, 0, 1)

        Dim lista = New ColaboradorDAL(conexao, 3, EOrigemServico.Humanus).BuscaTodos()

        Assert.Equal({True, True, False, True}, {lista(0).AceitouTermoPrivacidade, lista(0).AceitouTermoConsultaSCR,
                                                 lista(1).AceitouTermoPrivacidade, lista(1).AceitouTermoConsultaSCR})
        Assert.Equal("id-1", lista(0).IdDormeFen)
    End Sub

End Class
