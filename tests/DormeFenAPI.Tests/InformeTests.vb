''' <summary>
''' Saves a payment report twice through InformePagamentoBLL, then reads it back with
''' InformePagamentoDAL to check the header totals, the stored installment and the competence
''' queries. Parcela builds each item with contract "C" plus its id and status "aberta".
''' Installments whose CPF matches no person seeded by Banco.Pessoa are dropped, so only P1 is kept.
''' The report due 2026-12-10 is found under competence 202611 and not 202612. After every detail
''' row is forced to Descontado, ExistemParcelasNaoProcessadas turns from True to False.
''' </summary>
Public Class InformeTests

    Friend Shared Function Parcela(id As String, cpf As String, valor As Decimal, vencimento As Date) As ItemParcelaDTO
        Return New ItemParcelaDTO With {.Id = id, .IdContrato = "C" & id, .CPF = cpf, .Valor = valor, .Status = "aberta", .DataVencimento = vencimento}
    End Function

    <Fact>
    Public Sub SalvaInforme_GuardaParcelasDeCPFConhecidoELeDeVolta()
        Dim conexao = Banco.Prepara()
        Banco.Pessoa(conexao, 1, "Ana", "11111111111")
        Dim informe As New InformePagamentoDTO With {
            .IdLote = "L1", .Status = "pendente", .TotalPrevisto = 1234.56D, .TotalRepassado = 1000.5D, .totalNaoDescontado = 234.06D,
            .Empresa = New InformePagamentoDTO.EmpresaDTO With {.CNPJ = Banco.CNPJ},
            .Parcela = New InformePagamentoDTO.ParcelaDTO With {.ItensParcela = New List(Of ItemParcelaDTO) From {
                Parcela("P1", "11111111111", 1000.5D, #2026-12-10#), Parcela("P2", "99999999999", 234.06D, #2026-12-10#)}}}
        Dim bll As New DbBeltaro.InformePagamentoBLL(conexao, 3)

        bll.SalvaInforme(informe)
        ' Saving the same report again must not duplicate rows, or the single-item assertion below
        ' fails.
        bll.SalvaInforme(informe)

        Dim dal As New InformePagamentoDAL(conexao, 3)
        Dim salvo = dal.BuscaInforme("1", 202611)
        Assert.Equal("L1", salvo.IdLote)
        Assert.Equal({1234.56D, 1000.5D, 234.06D}, {salvo.TotalPrevisto, salvo.TotalRepassado, salvo.totalNaoDescontado})
        Dim guardada = Assert.Single(salvo.Parcelas)
        Assert.Equal({"Ana", "P1"}, {guardada.Nome, guardada.IdParcela})
        Assert.Equal(1000.5D, guardada.Valor)
        Assert.Equal(#2026-12-10#, guardada.DataVencimento.Value)
        ' A freshly saved installment starts as NaoProcessado until a payroll status is written
        ' over it.
        Assert.Equal(EInformeStatusDesconto.NaoProcessado, guardada.StatusDesconto)
        Assert.True(dal.PossuiInformeNaCompetencia("1", 202611))
        Assert.False(dal.PossuiInformeNaCompetencia("1", 202612))
        Assert.True(dal.ExistemParcelasNaoProcessadas("L1"))
        Banco.Sql(conexao, "UPDATE DORMEFEN_INFORME_DETALHE SET ipdStatusDesconto = ?", CInt(EInformeStatusDesconto.Descontado))
        Assert.False(dal.ExistemParcelasNaoProcessadas("L1"))
        Dim filial = dal.BuscaFiliaisPagadoras().Single(Function(f) f.CodEmpresa = "1")
        Assert.Equal({"Matriz", Banco.CNPJ}, {filial.NomeFilial, filial.CNPJFilial})
        Assert.Equal(1, filial.CodFilial)
    End Sub

End Class
