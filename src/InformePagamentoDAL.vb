' Reads and writes payment-notice records in a relational database through an ADODB connection:
' one header per company, competence and lot, detail rows per installment, and notification rows
' that track sending. SalvaInforme resolves the company from the CNPJ and each person from the
' CPF, then inserts only the header and detail rows not already present. BuscaInforme loads a
' header and its installments through BuscaParcelas, joined with their notification state.
' BuscarParcelasPendenteRepasseDormeFen lists notices still marked unsent, and ConfirmaEnvio flags
' them as sent. Every query method catches any error, rethrows it wrapped, and closes its
' recordset if still open.
Imports ADODB

''' <summary>
''' Data-access class whose methods all share one connection supplied by the caller; it never opens
''' or closes that connection itself.
''' </summary>
Public Class InformePagamentoDAL

    Private ReadOnly _DBConexao As Connection
    ''' <summary>
    ''' Only used to tell Helpers.FormataDataSQL how to format the due date in the detail insert.
    ''' </summary>
    Private ReadOnly _TipoBanco As Int16

    Public Sub New(DBConexao As Connection, TipoBanco As Int16)
        Me._DBConexao = DBConexao
        Me._TipoBanco = TipoBanco
    End Sub

    ''' <summary>
    ''' Converts the value with Convert.ToString, so Nothing becomes an empty string, and doubles
    ''' each single quote so the text can sit inside a quoted SQL literal.
    ''' </summary>
    Private Function TextoSQL(Valor As Object) As String
        Return Convert.ToString(Valor).Replace("'", "''")
    End Function

    Public Sub SalvaInforme(informe As InformePagamentoDTO)
        Dim RS As New Recordset
        Try
            Dim SqlInsert As String = ""
            ' Runs first so an unknown CNPJ raises an error before anything is written.
            Dim CodEmpresa As String = BuscaCodEmpresaPorCNPJ(informe.Empresa.CNPJ)
            ' The competence for the header and every detail row comes from the first item alone,
            ' and First throws on an empty item list, which the Catch below wraps.
            Dim DtConsulta As Date = Convert.ToDateTime(informe.Parcela.ItensParcela.First().DataVencimento)
            Dim DtCompetencia As Date = DtConsulta.AddMonths(-1)
            ' Takes the previous month and builds a yyyyMM integer; the {0:0#} pad turns month 3
            ' into 03, and a due date in month 1 wraps to month 12 of the prior year.
            Dim Competencia As Integer = Convert.ToInt32(String.Format("{0}", DtCompetencia.Year) & String.Format("{0:0#}", DtCompetencia.Month))
            ' The header key is company, competence and lot, so resending the same lot adds no
            ' second header but still goes on to the detail rows.
            If Not ExisteInformeHeader(CodEmpresa, Competencia, informe.IdLote) Then
                SqlInsert = String.Format("INSERT INTO DORMEFEN_INFORME_HEADER (iphCodEmpresa, iphCompetencia, iphIdLote, iphCNPJ, iphStatus, iphTotalPrevisto, iphTotalRepassado, iphTotalNaoConsignado)
	                  VALUES ('{0}', {1}, '{2}', '{3}', '{4}', {5}, {6}, {7})",
                            TextoSQL(CodEmpresa), Competencia, TextoSQL(informe.IdLote), TextoSQL(informe.Empresa.CNPJ), TextoSQL(informe.Status), Helpers.ValorFormatoIngles(informe.TotalPrevisto), Helpers.ValorFormatoIngles(informe.TotalRepassado), Helpers.ValorFormatoIngles(informe.totalNaoDescontado))
                RS = _DBConexao.Execute(SqlInsert)
            End If

            ' Items whose CPF resolves to no person (code 0) are skipped without error.
            For Each item As ItemParcelaDTO In informe.Parcela.ItensParcela
                Dim CodPessoa As Long = BuscaCodPessoaPeloCPF_PrefereAtivo(item.CPF)
                If CodPessoa > 0 Then
                    ' The duplicate check uses competence, person and contract but not the lot, so
                    ' the same contract in the same competence is skipped even when it arrives in
                    ' another lot.
                    If Not ExisteInformeDetalhe(Competencia, CodPessoa, item.IdContrato) Then
                        ' New rows are written with discount status 0 and a zero payroll amount,
                        ' which is the state ExistemParcelasNaoProcessadas counts as unprocessed;
                        ' the due date is formatted as dd/MM/yyyy before FormataDataSQL converts
                        ' it.
                        SqlInsert = String.Format("INSERT INTO DORMEFEN_INFORME_DETALHE (ipdIdLote, ipdCompetencia, ipdCodPessoa, ipdIdContrato, ipdIdParcela, ipdCPF, ipdValor, ipdStatus, ipdDataVencimento, ipdStatusDesconto, ipdValorIncluidoNaFolha)
	                      VALUES ('{0}', {1}, {2}, '{3}', '{4}', '{5}', {6}, '{7}', {8}, {9}, 0)",
                                TextoSQL(informe.IdLote), Competencia, CodPessoa, TextoSQL(item.IdContrato), TextoSQL(item.Id), TextoSQL(item.CPF), Helpers.ValorFormatoIngles(item.Valor), TextoSQL(item.Status), Helpers.FormataDataSQL(String.Format("{0:dd/MM/yyyy}", item.DataVencimento), Me._TipoBanco, False), 0)
                        RS = _DBConexao.Execute(SqlInsert)
                    End If
                End If
            Next
        Catch ex As Exception
            ' The rethrow keeps the message and puts the original as inner exception, so callers
            ' see a plain Exception type.
            Throw New Exception(ex.Message, ex)
        Finally
            ' A State of 0 means closed; inserts return no open recordset, so this mainly covers
            ' the query paths.
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Counts headers for the company and competence regardless of lot, so any lot makes this true.
    ''' </summary>
    Public Function PossuiInformeNaCompetencia(CodEmpresa As String, Competencia As Integer) As Boolean
        Dim RS As New Recordset
        Try
            Dim SQL As String = String.Format("SELECT 
                            COUNT(iphCompetencia) AS Total
                        FROM DORMEFEN_INFORME_HEADER
                        WHERE iphCodEmpresa = '{0}' 
                            AND iphCompetencia = {1}", TextoSQL(CodEmpresa), Competencia)

            RS = _DBConexao.Execute(SQL)
            Return Helpers.GetDBValue(RS.Fields("Total")) > 0
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    Public Function BuscaFiliaisPagadoras() As List(Of FilialPagadoraModel)
        Dim RS As New Recordset
        Dim ListaRegistro As New List(Of FilialPagadoraModel)
        Try
            ' Each company appears once per parameter row with sequence 87, and the parameter
            ' content must match a branch number of that same company for the row to appear.
            Dim SQL As String = "SELECT 
                	        empCodEmpresa,
                	        empRazaoSocial,
                	        parEmpConteudoParam AS 'NroFilialPagadora',
                            filNomeFilial,
                	        filCGCCompleto
                        FROM EMPRESA
                	        INNER JOIN PARAMETRO_EMPRESA ON empCodEmpresa = parEmpCodEmpresa
                	        INNER JOIN FILIAL ON filCodEmpresa = empCodEmpresa AND filNroFilial = parEmpConteudoParam
                        WHERE parEmpNroSequencial = 87"

            RS = _DBConexao.Execute(SQL)
            While Not RS.EOF
                Dim item As New FilialPagadoraModel
                item.CodEmpresa = Helpers.GetDBValue(RS.Fields("empCodEmpresa"))
                item.NomeEmpresa = Helpers.GetDBValue(RS.Fields("empRazaoSocial"))
                item.CodFilial = Helpers.GetDBValue(RS.Fields("NroFilialPagadora"))
                item.NomeFilial = Helpers.GetDBValue(RS.Fields("filNomeFilial"))
                item.CNPJFilial = Helpers.GetDBValue(RS.Fields("filCGCCompleto"))
                ListaRegistro.Add(item)
                RS.MoveNext()
            End While

            Return ListaRegistro
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' When no header matches, returns a fresh model with unset fields and no installment list, not
    ''' Nothing.
    ''' </summary>
    Public Function BuscaInforme(CodEmpresa As String, Competencia As Integer) As InformePagamentoModel
        Dim RS As New Recordset
        Dim R As New InformePagamentoModel
        Try
            Dim SQL As String = String.Format("SELECT 
                        	iphCodEmpresa,
                            iphCompetencia,
                            iphIdLote,
                            iphCNPJ,
                            iphStatus,
                            iphTotalPrevisto,
                            iphTotalRepassado,
                            iphTotalNaoConsignado
                        FROM DORMEFEN_INFORME_HEADER
                        WHERE iphCodEmpresa = '{0}'
                            AND iphCompetencia = {1}", TextoSQL(CodEmpresa), Competencia)

            RS = _DBConexao.Execute(SQL)
            ' Only the first matching header is read; with several lots in one competence, the
            ' others are ignored.
            If Not RS.EOF Then
                R.CodEmpresa = Helpers.GetDBValue(RS.Fields("iphCodEmpresa"))
                R.Competencia = Helpers.GetDBValue(RS.Fields("iphCompetencia"))
                R.IdLote = Helpers.GetDBValue(RS.Fields("iphIdLote"))
                R.CNPJ = Helpers.GetDBValue(RS.Fields("iphCNPJ"))
                R.Status = Helpers.GetDBValue(RS.Fields("iphStatus"))
                ' Totals are turned into display strings with thousands separators and two
                ' decimals, using the current culture's symbols.
                R.TotalPrevisto = String.Format("{0:#,##0.00}", Helpers.GetDBValue(RS.Fields("iphTotalPrevisto")))
                R.TotalRepassado = String.Format("{0:#,##0.00}", Helpers.GetDBValue(RS.Fields("iphTotalRepassado")))
                R.totalNaoDescontado = String.Format("{0:#,##0.00}", Helpers.GetDBValue(RS.Fields("iphTotalNaoConsignado")))
                ' Loads installments by the lot only, so they come from the lot of the header read
                ' above.
                R.Parcelas = BuscaParcelas(R.IdLote)
            End If

            Return R
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns one entry per detail row of the lot, sorted by name, with the notification columns
    ''' empty when no notification row exists.
    ''' </summary>
    Private Function BuscaParcelas(IdLote As String) As List(Of InformeParcelaModel)
        Dim RS As New Recordset
        Dim ListaRegistro As New List(Of InformeParcelaModel)
        Try
            ' The inner join on MATRICULA_EXTERNA drops detail rows whose person has no entry
            ' there, and a person with several entries yields repeated rows.
            Dim SQL As String = String.Format("SELECT 
                        	mteCodPessoa,
                            mteNroMatrExterno,
                            mteNomeExtenso,
                            ipdCPF,
                            ipdIdLote,
                            ipdCompetencia,
                  	        ipdIdContrato,
                        	ipdIdParcela,
                        	ipdValor,
                        	ipdDataVencimento,
                        	ipdStatusDesconto,
                            ipdValorIncluidoNaFolha,
                            ipnIdLote,
                            ipnEnviado,
                            ipnStatus
                        FROM DORMEFEN_INFORME_DETALHE
                            INNER JOIN DORMEFEN_INFORME_HEADER ON ipdCompetencia = iphCompetencia AND ipdIdLote = iphIdLote
                            INNER JOIN MATRICULA_EXTERNA ON ipdCodPessoa = mteCodPessoa
                            LEFT JOIN DORMEFEN_INFORME_NOTIFICA ON ipnIdLote = ipdIdLote AND ipnIdParcela = ipdIdParcela
                        WHERE ipdIdLote = '{0}'
                            ORDER BY mteNomeExtenso", TextoSQL(IdLote))

            RS = _DBConexao.Execute(SQL)
            While Not RS.EOF
                Dim item As New InformeParcelaModel
                item.CodPessoa = Helpers.GetDBValue(RS.Fields("mteCodPessoa"))
                item.Matricula = Helpers.GetDBValue(RS.Fields("mteNroMatrExterno"))
                item.Nome = Helpers.GetDBValue(RS.Fields("mteNomeExtenso"))
                item.CPF = Helpers.GetDBValue(RS.Fields("ipdCPF"))
                item.IdLote = Helpers.GetDBValue(RS.Fields("ipdIdLote"))
                item.Competencia = Helpers.GetDBValue(RS.Fields("ipdCompetencia"))
                item.IdContrato = Helpers.GetDBValue(RS.Fields("ipdIdContrato"))
                item.IdParcela = Helpers.GetDBValue(RS.Fields("ipdIdParcela"))
                item.Valor = String.Format("{0:#,##0.00}", Helpers.GetDBValue(RS.Fields("ipdValor")))
                item.DataVencimento = Helpers.GetDBValue(RS.Fields("ipdDataVencimento"))
                ' A null discount status leaves StatusDesconto at its default instead of failing
                ' the CInt conversion.
                If Not IsDBNull(RS.Fields("ipdStatusDesconto").Value) Then
                    item.StatusDesconto = CInt(Helpers.GetDBValue(RS.Fields("ipdStatusDesconto")))
                End If
                item.ValorIncluidoNaFolha = String.Format("{0:#,##0.00}", Helpers.GetDBValue(RS.Fields("ipdValorIncluidoNaFolha")))
                ' Pending is true only when a notification row exists and its sent flag is not 1;
                ' no notification row or a sent flag of 1 gives False.
                item.PendenteRepasseDormeFen = IIf(IsDBNull(RS.Fields("ipnEnviado").Value) OrElse Helpers.GetDBValue(RS.Fields("ipnEnviado")) = 1, False, True)
                If Not IsDBNull(RS.Fields("ipnStatus").Value) Then
                    item.StatusNotificacaoRepasse = CInt(Helpers.GetDBValue(RS.Fields("ipnStatus")))
                End If
                ListaRegistro.Add(item)
                RS.MoveNext()
            End While

            Return ListaRegistro
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists only notices whose sent flag is 0 for the company and competence; after ConfirmaEnvio
    ''' sets the flag to 1 they drop out.
    ''' </summary>
    Public Function BuscarParcelasPendenteRepasseDormeFen(CodEmpresa As String, Competencia As Integer) As List(Of InformeNotificacaoModel)
        Dim RS As New Recordset
        Dim ListaRegistro As New List(Of InformeNotificacaoModel)
        Try
            Dim SQL As String = String.Format("SELECT 
                        	ipdCodPessoa,
                        	ipdIdLote,
                        	ipdIdParcela,
                        	ipdStatusDesconto,
                        	ipnStatus,
                        	ipdValorIncluidoNaFolha
                        FROM DORMEFEN_INFORME_NOTIFICA
                        	INNER JOIN DORMEFEN_INFORME_DETALHE ON ipdIdLote = ipnIdLote AND ipdIdParcela = ipnIdParcela
                        	INNER JOIN DORMEFEN_INFORME_HEADER ON ipdCompetencia = iphCompetencia AND ipdIdLote = iphIdLote
                        WHERE ipnEnviado = 0 
                           AND iphCodEmpresa = '{0}' 
                           AND ipdCompetencia = {1}", TextoSQL(CodEmpresa), Competencia)

            RS = _DBConexao.Execute(SQL)
            While Not RS.EOF
                Dim item As New InformeNotificacaoModel
                item.CodPessoa = Helpers.GetDBValue(RS.Fields("ipdCodPessoa"))
                item.IdLote = Helpers.GetDBValue(RS.Fields("ipdIdLote"))
                item.IdParcela = Helpers.GetDBValue(RS.Fields("ipdIdParcela"))
                ' An empty or null discount status is reported as NaoProcessado rather than left
                ' blank.
                If String.IsNullOrEmpty(Helpers.GetDBValue(RS.Fields("ipdStatusDesconto"))) Then
                    item.StatusDesconto = EInformeStatusDesconto.NaoProcessado
                Else
                    item.StatusDesconto = Helpers.GetDBValue(RS.Fields("ipdStatusDesconto"))
                End If
                ' Likewise, a missing notification status is reported as Comunicado.
                If String.IsNullOrEmpty(Helpers.GetDBValue(RS.Fields("ipnStatus"))) Then
                    item.StatusNotificacao = EInformeStatusNotificacao.Comunicado
                Else
                    item.StatusNotificacao = Helpers.GetDBValue(RS.Fields("ipnStatus"))
                End If
                item.ValorIncluidoNaFolha = String.Format("{0:#,##0.00}", Helpers.GetDBValue(RS.Fields("ipdValorIncluidoNaFolha")))
                ' Always False here, since the query already keeps only unsent rows.
                item.Enviado = False
                ListaRegistro.Add(item)
                RS.MoveNext()
            End While

            Return ListaRegistro
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Marks the notices as sent, so BuscarParcelasPendenteRepasseDormeFen no longer returns them.
    ''' </summary>
    Public Sub ConfirmaEnvio(notificacoes As List(Of InformeNotificacaoModel))
        ' The two ? placeholders are filled by position from the array passed to Execute, lot
        ' first and installment second.
        Dim cmd As New Command With {
            .ActiveConnection = _DBConexao,
            .CommandText = "UPDATE DORMEFEN_INFORME_NOTIFICA SET ipnEnviado = 1 WHERE ipnIdLote = ? AND ipnIdParcela = ?"}
        ' Each notice is updated by its own call, so an error partway leaves the earlier notices
        ' already flagged; an empty list updates nothing.
        For Each notificacao In notificacoes
            cmd.Execute(, New Object() {notificacao.IdLote, notificacao.IdParcela})
        Next
    End Sub

    ''' <summary>
    ''' True when the lot still has any detail row with discount status 0, the value SalvaInforme
    ''' writes for new rows.
    ''' </summary>
    Public Function ExistemParcelasNaoProcessadas(IdLote As Object) As Boolean
        Dim RS As New Recordset
        Try
            Dim SQL As String = String.Format("SELECT 
                        	COUNT(ipdCodPessoa) AS Total 
                        FROM DORMEFEN_INFORME_DETALHE
                          WHERE ipdStatusDesconto = 0
                            AND ipdIdLote = '{0}'", TextoSQL(IdLote))

            RS = _DBConexao.Execute(SQL)
            Return Helpers.GetDBValue(RS.Fields("Total")) > 0
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the company code of the branch whose full registration number matches; if several
    ''' branches match, the first row returned wins.
    ''' </summary>
    Private Function BuscaCodEmpresaPorCNPJ(CNPJ As String) As String
        Dim RS As New Recordset
        Try
            Dim SQL As String = String.Format("SELECT 
                            filCodEmpresa 
                        FROM FILIAL
                        WHERE filCGCCompleto = '{0}'", TextoSQL(CNPJ))

            RS = _DBConexao.Execute(SQL)
            Dim CodEmpresa As String = ""
            If Not RS.EOF Then CodEmpresa = Helpers.GetDBValue(RS.Fields("filCodEmpresa"))
            ' No branch or an empty company code becomes an error naming the CNPJ, so SalvaInforme
            ' never writes a header without a company.
            If String.IsNullOrEmpty(CodEmpresa) Then
                Throw New Exception(String.Format("Nenhuma Empresa encontrada para o CNPJ informado: {0}", CNPJ))
            End If

            Return CodEmpresa
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Resolves a CPF to a person code in two passes: a count decides which situation filter to
    ''' use, then the first row by contract start is returned, or 0 when nothing matches.
    ''' </summary>
    Private Function BuscaCodPessoaPeloCPF_PrefereAtivo(pCPFNumeroDigito As String) As Long
        Dim RS As New Recordset
        Try
            Dim strJoin As String = " FROM PESSOA_FISICA, MATRICULA_EXTERNA, PESSOA_FUNC "
            Dim strSQL As String = ""

            strJoin &= " WHERE mteCodPessoa = pfiCodPessoa AND pfuCodPessoa = mteCodPessoa "
            strJoin &= " AND pfiCPFNumeroDigito = '" & TextoSQL(pCPFNumeroDigito) & "'"
            ' The first pass excludes registrations whose last situation is '3'.
            strJoin &= " AND mteUltSituacao <> '3'"

            strSQL = "SELECT COUNT(1) AS TotReg" & strJoin

            RS = _DBConexao.Execute(strSQL)

            ' Prefixing 0 makes a null or empty count read as 0 through Val.
            If Val(0 & RS.Fields("TotReg").Value) = 0 Then
                'Pode ter sido desligado e voltado e o contrato nao foi encerrado
                strJoin = Replace(strJoin, " AND mteUltSituacao <> '3'", " AND mteUltSituacao = '3'")
                ' Replace only works while this fragment matches the text appended above exactly,
                ' including spaces.
                strJoin &= " Order by pfuDtInicioContrato"
                strSQL = "SELECT pfiCodPessoa" & strJoin
            Else
                strJoin &= " Order by pfuDtInicioContrato"
                strSQL = "SELECT pfiCodPessoa" & strJoin
            End If

            ' The count recordset is closed before the variable is reused for the second query.
            RS.Close()
            RS = _DBConexao.Execute(strSQL)

            ' Ordering by contract start ascending means the earliest contract's person code is
            ' returned.
            If RS.EOF Then
                'nao achou por nada. Retorna zero
                Return 0
            Else
                Return Helpers.GetDBValue(RS.Fields("pfiCodPessoa"))
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Used by SalvaInforme so repeated saves of the same lot do not insert a second header.
    ''' </summary>
    Private Function ExisteInformeHeader(CodEmpresa As String, Competencia As Integer, IdLote As String) As Boolean
        Dim RS As New Recordset
        Try
            Dim SQL As String = String.Format("SELECT 
                            COUNT(*) AS Total
                        FROM DORMEFEN_INFORME_HEADER
                        WHERE iphCodEmpresa = '{0}' 
                            AND iphCompetencia = {1}
                            AND iphIdLote = '{2}'", TextoSQL(CodEmpresa), Competencia, TextoSQL(IdLote))

            RS = _DBConexao.Execute(SQL)
            Return Helpers.GetDBValue(RS.Fields("Total")) > 0
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Used by SalvaInforme to skip installments already stored for that person and contract in the
    ''' competence.
    ''' </summary>
    Private Function ExisteInformeDetalhe(Competencia As Integer, CodPessoa As Long, IdContrato As String) As Boolean
        Dim RS As New Recordset
        Try
            Dim SQL As String = String.Format("SELECT 
                            COUNT(*) AS Total
                        FROM DORMEFEN_INFORME_DETALHE
                        WHERE ipdCompetencia = {0}
                            AND ipdCodPessoa = {1}
                            AND ipdIdContrato = '{2}'", Competencia, CodPessoa, TextoSQL(IdContrato))

            RS = _DBConexao.Execute(SQL)
            Return Helpers.GetDBValue(RS.Fields("Total")) > 0
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If RS IsNot Nothing AndAlso RS.State <> 0 Then
                RS.Close()
            End If
        End Try
    End Function

End Class
