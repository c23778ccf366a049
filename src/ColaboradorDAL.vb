''' <summary>
''' Reads employees for export and keeps the DORMEFEN_DEPARA_COLABORADOR record per person. All SQL
''' runs on the connection passed in, which this class never opens or closes.
''' </summary>
Public Class ColaboradorDAL
    ''' <summary>
    ''' Every query in this class runs through this connection's Execute. Each method holds the
    ''' returned recordset in a local and closes it in its Finally block if it is still open.
    ''' </summary>
    Private ReadOnly _DBConexao As ADODB.Connection
    ''' <summary>
    ''' This value is used only to build _UtilDAL. No query in this class reads it directly.
    ''' </summary>
    Private ReadOnly _TipoBanco As Int16
    ''' <summary>
    ''' This value is written as an integer into dcOrigemExportacao, and only on the INSERT branch
    ''' of Salvar. Later saves of the same person never change it.
    ''' </summary>
    Private ReadOnly _OrigemServico As EOrigemServico
    ''' <summary>
    ''' This helper is built on the same connection and TipoBanco. BuscaTodos uses it to read global
    ''' parameter 101, a comma-separated list of rubric codes that drives the PossuiOutroConsignado
    ''' flag.
    ''' </summary>
    Private ReadOnly _UtilDAL As UtilDAL

    ''' <summary>
    ''' The constructor only stores its arguments and validates none of them. A Nothing connection
    ''' surfaces only when the first query calls Execute.
    ''' </summary>
    Public Sub New(DBConexao As ADODB.Connection, TipoBanco As Int16, OrigemServico As EOrigemServico)
        _DBConexao = DBConexao
        _TipoBanco = TipoBanco
        _OrigemServico = OrigemServico
        _UtilDAL = New UtilDAL(DBConexao, TipoBanco)
    End Sub

    ''' <summary>
    ''' The method runs up to three queries in sequence on one recordset variable: the employee
    ''' read, then supervisor counts, then last month's payroll rubrics. Gestor and
    ''' PossuiOutroConsignado are set only after all three are read. Each filter is optional, and an
    ''' empty list is returned when nothing matches.
    ''' </summary>
    Public Function BuscaTodos(Optional ByVal codEmpresa As String = "", Optional ByVal codFilial As Integer = 0, Optional ByVal listaCodPessoa As List(Of Integer) = Nothing) As List(Of ColaboradorModel)

        Dim retornoQuery As ADODB.Recordset = New ADODB.Recordset
        Dim lista As New List(Of ColaboradorModel)

        ' Single quotes are doubled so the company code stays inside its string literal. For
        ' example, O'X becomes 'O''X'. An empty or Nothing code drops the filter entirely.
        Dim whereEmpresa As String = IIf(String.IsNullOrEmpty(codEmpresa), String.Empty, String.Format("AND mteCodEmpresa = '{0}'", Replace(codEmpresa, "'", "''")))
        ' The branch number is inserted unquoted, so 5 gives "AND mteNroFilial = 5", and 0 or a
        ' negative value means all branches. The filter tests mteNroFilial, while the CodFilial
        ' returned comes from the paying-branch join, a different column.
        Dim whereFilial As String = IIf(codFilial <= 0, String.Empty, String.Format("AND mteNroFilial = {0}", codFilial))
        Dim whereColaborador As String = ""

        If listaCodPessoa IsNot Nothing AndAlso listaCodPessoa.Count > 0 Then
            ' The codes are joined without quotes, so {10, 20} becomes "AND mteCodPessoa IN
            ' (10,20)". A Nothing or empty list leaves the query unrestricted by person.
            whereColaborador = String.Format("AND mteCodPessoa IN ({0})", String.Join(",", listaCodPessoa))
        End If

        ' Each code is wrapped in quotes and joined into the NOT IN on pfuESCodCateg. People whose
        ' category is in this list never appear in the result.
        Dim listaRubricasGestorPrevidenciaria As List(Of String) = New List(Of String) From {"103", "901", "701", "711", "712"}

        Dim sql As String = ""

        Try
            ' INNER JOINs drop anyone missing a company parameter row, paying branch, person,
            ' cargo or type row. The LEFT JOIN to DORMEFEN_DEPARA_COLABORADOR keeps never-exported
            ' people, whose dc* columns come back null. Rows are ordered by company, paying
            ' branch, then name.
            sql = String.Format("SELECT
                        mteCodPessoa,
                        mteCodEmpresa,  
                        empRazaoSocial,
						FILIALPAGADOR.filNroFilial,
						FILIALPAGADOR.filNomeFilial,
						FILIALPAGADOR.filCGCCompleto AS 'filPagadorCGCCompleto',
                        mteNroMatrExterno,
                        mteNomeExtenso,
                        pesTipoPessoa,
                        tppDenominacao,
                        mteUltSituacao,
                        pfiCPFNumeroDigito,
                        pfiDataNascim,
                        pfiSexo,
                        pfiEstadoCivil,
                        ESTCIVIL.cadCodRais AS 'codEstadoCivilRAIS',
                        pfiNacionalidade,
                        NACIONAL.cadDenominacao AS 'nacionalidade',
                        pfiNomeMae,
                        pfiDINumero,
                        pfiDIOrgaoEmissor,
                        pfiDIDtEmissao,
                        pfiDIEstado,
                        pesEndCEP,
                        TPLOGRAD.cadDenominacao AS 'logradouro',
                        pesEndRua,
                        pesEndNumero,
                        pesEndComplem,
                        pesEndBairro,
                        pfiESNascCodMunicipio,
                        pfuDtInicioContrato,
                        pffCodCargo,
                        CES_CARGO.Denominacao AS 'cargo',
                        pesEmail,
                        pffValorSalario,
                        dcIdDormeFen,
                        dcOrigemExportacao,
                        dcUltimoEnvio,
                        dcAceitouTermoPrivacidade,
                        dcAceitouTermoConsultaSCR
                    FROM MATRICULA_EXTERNA
                        INNER JOIN EMPRESA ON mteCodEmpresa = empCodEmpresa
                        INNER JOIN PARAMETRO_EMPRESA ON parEmpCodEmpresa = mteCodEmpresa AND parEmpNroSequencial = {0}
                        INNER JOIN FILIAL AS FILIALPAGADOR ON mteCodEmpresa = FILIALPAGADOR.filCodEmpresa AND FILIALPAGADOR.filNroFilial = parEmpConteudoParam
                        INNER JOIN PESSOA_PESS ON mteCodPessoa = pesCodPessoa
                        INNER JOIN PESSOA_FISICA ON mteCodPessoa = pfiCodPessoa
                        INNER JOIN PESSOA_FUNC ON mteCodPessoa = pfuCodPessoa
                        INNER JOIN PESSOA_FIS_FUNC ON mteCodPessoa = pffCodPessoa
                        LEFT JOIN DORMEFEN_DEPARA_COLABORADOR ON mteCodPessoa = dcCodPessoa
                        INNER JOIN TIPO_PESSOA ON pesTipoPessoa = tppCodTipoPessoa
                        INNER JOIN EMPRESA_DESCRITOR ON dcrCodEmpresa = mteCodEmpresa
                        INNER JOIN CES_CARGO ON CES_CARGO.CodEmpresa = dcrCodEmpCargo AND CES_CARGO.CodCargo = pffCodCargo
                        LEFT JOIN TPLOGRAD ON pesESEndTpLogradouro = TPLOGRAD.cadCodDetAssunto
                        LEFT JOIN NACIONAL ON pfiNacionalidade = NACIONAL.cadCodDetAssunto
                        LEFT JOIN ESTCIVIL ON pfiEstadoCivil = ESTCIVIL.cadCodDetAssunto
                    WHERE mteUltSituacao <> '3'
                          AND mteCandidato = 0
                          AND pffESTpRegimeTrab = {1}
                          AND pfuESCodCateg NOT IN ({2})
                          {3}
                          {4}
                          {5}
                     ORDER BY mteCodEmpresa, FILIALPAGADOR.filNroFilial, mteNomeExtenso",
                                87, 1, String.Join(",", listaRubricasGestorPrevidenciaria.Select(Function(x) String.Format("'{0}'", x)).ToArray), whereEmpresa, whereFilial, whereColaborador)
            ' The first format argument, 87, picks the PARAMETRO_EMPRESA row whose content names
            ' the paying branch. The second, 1, must equal pffESTpRegimeTrab.
            retornoQuery = _DBConexao.Execute(sql)

            While Not retornoQuery.EOF

                Dim novoColaborador As ColaboradorModel = New ColaboradorModel

                ' The dc* columns come from the LEFT JOIN. They are null for anyone with no
                ' DORMEFEN_DEPARA_COLABORADOR row yet, which is the row Salvar later creates.
                novoColaborador.IdDormeFen = Helpers.GetDBValue(retornoQuery.Fields("dcIdDormeFen"))
                novoColaborador.OrigemExportacao = Helpers.GetDBValue(retornoQuery.Fields("dcOrigemExportacao"))
                novoColaborador.UltimoEnvio = Helpers.GetDBValue(retornoQuery.Fields("dcUltimoEnvio"))
                novoColaborador.AceitouTermoPrivacidade = IIf(CBool(Helpers.GetDBValue(retornoQuery.Fields("dcAceitouTermoPrivacidade"))), True, False)
                novoColaborador.AceitouTermoConsultaSCR = IIf(CBool(Helpers.GetDBValue(retornoQuery.Fields("dcAceitouTermoConsultaSCR"))), True, False)

                ' CodPessoa is the key used afterwards to build both IN lists and to match
                ' supervisor and payroll results back to each person.
                novoColaborador.CodPessoa = CInt(Helpers.GetDBValue(retornoQuery.Fields("mteCodPessoa")))

                novoColaborador.CodEmpresa = CStr(Helpers.GetDBValue(retornoQuery.Fields("mteCodEmpresa")))
                novoColaborador.NomeEmpresa = CStr(Helpers.GetDBValue(retornoQuery.Fields("empRazaoSocial")))
                ' This is the paying branch reached through the parameter join, not the person's
                ' own mteNroFilial.
                novoColaborador.CodFilial = CInt(Helpers.GetDBValue(retornoQuery.Fields("filNroFilial")))
                novoColaborador.NomeFilial = CStr(Helpers.GetDBValue(retornoQuery.Fields("filNomeFilial")))
                novoColaborador.CNPJFilialPagadora = CStr(Helpers.GetDBValue(retornoQuery.Fields("filPagadorCGCCompleto")))

                novoColaborador.NroMatricula = CInt(Helpers.GetDBValue(retornoQuery.Fields("mteNroMatrExterno")))
                novoColaborador.Nome = CStr(Helpers.GetDBValue(retornoQuery.Fields("mteNomeExtenso")))
                novoColaborador.CodTipoPessoa = CStr(Helpers.GetDBValue(retornoQuery.Fields("pesTipoPessoa")))
                novoColaborador.NomeTipoPessoa = CStr(Helpers.GetDBValue(retornoQuery.Fields("tppDenominacao")))
                novoColaborador.CodSituacao = CStr(Helpers.GetDBValue(retornoQuery.Fields("mteUltSituacao")))

                novoColaborador.CPF = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiCPFNumeroDigito")))
                novoColaborador.DataNascimento = CType(Helpers.GetDBValue(retornoQuery.Fields("pfiDataNascim")), Date?)
                novoColaborador.CodSexo = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiSexo")))
                novoColaborador.CodEstadoCivil = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiEstadoCivil")))
                novoColaborador.CodEstadoCivilRAIS = CStr(Helpers.GetDBValue(retornoQuery.Fields("codEstadoCivilRAIS")))
                novoColaborador.CodNacionalidade = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiNacionalidade")))
                novoColaborador.Nacionalidade = CStr(Helpers.GetDBValue(retornoQuery.Fields("nacionalidade")))
                novoColaborador.NomeMae = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiNomeMae")))
                novoColaborador.RG = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiDINumero")))
                novoColaborador.RGOrgaoEmissor = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiDIOrgaoEmissor")))
                novoColaborador.RGDataEmissao = CType(Helpers.GetDBValue(retornoQuery.Fields("pfiDIDtEmissao")), Date?)
                novoColaborador.RGEstado = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiDIEstado")))
                novoColaborador.EndCEP = CStr(Helpers.GetDBValue(retornoQuery.Fields("pesEndCEP")))
                ' The street-type description and street name are joined with a single space. For
                ' example, "Rua" and "das Flores" give "Rua das Flores". The type comes from a
                ' LEFT JOIN and can be missing.
                novoColaborador.EndRua = String.Concat(Helpers.GetDBValue(retornoQuery.Fields("logradouro")), " ", Helpers.GetDBValue(retornoQuery.Fields("pesEndRua")))
                novoColaborador.EndNumero = CStr(Helpers.GetDBValue(retornoQuery.Fields("pesEndNumero")))
                novoColaborador.EndComplemento = CStr(Helpers.GetDBValue(retornoQuery.Fields("pesEndComplem")))
                novoColaborador.EndBairro = CStr(Helpers.GetDBValue(retornoQuery.Fields("pesEndBairro")))
                ' The municipality code is read from pfiESNascCodMunicipio.
                novoColaborador.EndCodMunicipioIBGE = CStr(Helpers.GetDBValue(retornoQuery.Fields("pfiESNascCodMunicipio")))

                novoColaborador.DataAdmissao = CType(Helpers.GetDBValue(retornoQuery.Fields("pfuDtInicioContrato")), Date?)
                novoColaborador.CodCargo = CStr(Helpers.GetDBValue(retornoQuery.Fields("pffCodCargo")))
                novoColaborador.Cargo = CStr(Helpers.GetDBValue(retornoQuery.Fields("cargo")))
                novoColaborador.Email = CStr(Helpers.GetDBValue(retornoQuery.Fields("pesEmail")))
                ' The salary is formatted with grouping and two decimals, then parsed back by CDec
                ' under the same current culture. This rounds it to cents: 1234.567 becomes
                ' 1234.57.
                novoColaborador.Salario = CDec(String.Format("{0:#,##0.00}", Helpers.GetDBValue(retornoQuery.Fields("pffValorSalario"))))

                ' Both flags start False. They can only be switched on by the loop after the
                ' follow-up queries.
                novoColaborador.Gestor = False
                novoColaborador.PossuiOutroConsignado = False

                lista.Add(novoColaborador)

                retornoQuery.MoveNext()
            End While

            ' Each tuple holds a supervisor's person code and the number of active people who
            ' report to that supervisor.
            Dim listaGestores As New List(Of Tuple(Of Int64, Integer))
            Dim listaPossuiOutroConsignado As New List(Of Integer)

            ' The follow-up queries are skipped for an empty result because joining zero codes
            ' would produce "IN ()", which is not valid SQL.
            If lista.Count > 0 Then
                'buscando os gestores das pessoas encontradas
                sql = String.Format("SELECT 
                            pfuCodPessoaSuperv,
                            COUNT(pfuCodPessoa) as Qtd
                        FROM PESSOA_FUNC 
                            INNER JOIN MATRICULA_EXTERNA ON pfuCodPessoa = mteCodPessoa
                        WHERE mteUltSituacao <> '3' AND pfuCodPessoaSuperv > 0
                            GROUP BY pfuCodPessoaSuperv
                        HAVING pfuCodPessoaSuperv IN ({0})", String.Join(",", lista.Select(Function(x) x.CodPessoa.ToString).ToArray))
                ' The employee recordset is closed before the variable is reused. The next query
                ' counts people whose situation is not '3' per supervisor, and HAVING keeps only
                ' supervisors present in the loaded list. If person 10 supervises three such
                ' people, the result is (10, 3).
                retornoQuery.Close
                retornoQuery = _DBConexao.Execute(sql)

                While Not retornoQuery.EOF
                    ' GetDBValue results are implicitly converted to Int64 and Integer when the
                    ' tuple is built.
                    listaGestores.Add(New Tuple(Of Int64, Integer)(Helpers.GetDBValue(retornoQuery.Fields("pfuCodPessoaSuperv")), Helpers.GetDBValue(retornoQuery.Fields("Qtd"))))
                    retornoQuery.MoveNext()
                End While

                'pegando rubricas configuradas para agosto
                Dim listaRubricas As String = _UtilDAL.BuscaParametroSistema(ETipoParametro.Global, 101, "", 0)
                ' The parameter is split on commas and empty pieces are dropped, so "A,,B," yields
                ' {"A","B"}. The entries are later placed unquoted in the IN list.
                Dim listaRubricasSplit = listaRubricas.Split(","c).Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

                ' With no rubrics configured, the payroll query never runs and
                ' PossuiOutroConsignado stays False for everyone.
                If listaRubricasSplit.Count > 0 Then
                    ' The competence month is the previous calendar month by the machine clock. A
                    ' run in January therefore looks at December of the prior year.
                    Dim dataMesAnterior As Date = Date.Now.AddMonths(-1)
                    ' The "0#" format pads the month to two digits, so year Y and month 3 give the
                    ' integer Y*100+3, written as Y followed by "03".
                    Dim dataCompet As Integer = Convert.ToInt32(String.Format("{0}", dataMesAnterior.Year) & String.Format("{0:0#}", dataMesAnterior.Month))

                    'buscando na ficha financeira qual dos colaboradores da lista possui consignado
                    sql = String.Format("SELECT DISTINCT 
                                finCodPessoa
                            FROM FICHAFINANC_DETALHE 
                            WHERE finDataCompet = {0}
                                AND finCodigoRubrica IN ({1})
                                AND finCodPessoa IN ({2})", dataCompet, String.Join(",", listaRubricasSplit), String.Join(",", lista.Select(Function(x) x.CodPessoa.ToString).ToArray))
                    ' DISTINCT returns each person at most once, however many matching rubric
                    ' lines they have in that month.
                    retornoQuery.Close
                    retornoQuery = _DBConexao.Execute(sql)

                    While Not retornoQuery.EOF
                        listaPossuiOutroConsignado.Add(CInt(Helpers.GetDBValue(retornoQuery.Fields("finCodPessoa"))))
                        retornoQuery.MoveNext()
                    End While
                End If

            End If

            'verificando quem é o gestor na lista de colaboradores
            For Each colab In lista
                ' A person is marked Gestor when their code appears as a supervisor with a
                ' positive count. Item1 is Int64 and is compared against the Integer CodPessoa.
                If listaGestores.Any(Function(x) x.Item1 = colab.CodPessoa And x.Item2 > 0) Then colab.Gestor = True
                ' PossuiOutroConsignado is set when the person has at least one configured rubric
                ' in last month's payroll detail.
                If listaPossuiOutroConsignado.Contains(colab.CodPessoa) Then colab.PossuiOutroConsignado = True
            Next

        Catch ex As Exception
            ' The exception is rewrapped with the same message and the original kept as
            ' InnerException. The Finally block still runs first.
            Throw New Exception(ex.Message, ex)
        Finally
            ' A State of 0 means the recordset is closed. Checking it avoids calling Close on a
            ' recordset that is already closed, or that was never opened.
            If retornoQuery IsNot Nothing Then
                If retornoQuery.State <> 0 Then
                    retornoQuery.Close
                End If
            End If
        End Try

        ' The list is returned after Finally. Any failure above has already thrown, so callers
        ' never receive a partial list.
        Return lista
    End Function

#Region "Salvar"

    ''' <summary>
    ''' Salvar is an upsert in two round trips: JaExisteRegistro checks for a row, then one UPDATE
    ''' or INSERT runs. The last-sent time is always the current timestamp from
    ''' Helpers.GetDiaHoraAtualPtBr.
    ''' </summary>
    Public Sub Salvar(colaborador As ColaboradorModel)
        Dim retornoQuery As ADODB.Recordset = New ADODB.Recordset
        Dim sql As String

        ' The Booleans become 1 or 0 so they can be placed directly into the SQL as numeric
        ' literals.
        Dim aceitouTermoPrivacidade = IIf(colaborador.AceitouTermoPrivacidade, 1, 0)
        Dim aceitouTermoConsultaSCR = IIf(colaborador.AceitouTermoConsultaSCR, 1, 0)

        Try
            ' The UPDATE leaves dcIdDormeFen and dcOrigemExportacao untouched, so they keep the
            ' values from the first insert.
            If JaExisteRegistro(colaborador.CodPessoa) Then
                'atualiza colaborador
                sql = String.Format("UPDATE DORMEFEN_DEPARA_COLABORADOR SET
                               dcUltimoEnvio = '{0}',
                               dcAceitouTermoPrivacidade = {1},
                               dcAceitouTermoConsultaSCR = {2}
                        WHERE dcCodPessoa = {3}", Helpers.GetDiaHoraAtualPtBr, aceitouTermoPrivacidade, aceitouTermoConsultaSCR, colaborador.CodPessoa)
            Else
                'insere colaborador
                sql = String.Format("INSERT INTO DORMEFEN_DEPARA_COLABORADOR (dcCodPessoa, dcIdDormeFen, dcOrigemExportacao, dcUltimoEnvio, dcAceitouTermoPrivacidade, dcAceitouTermoConsultaSCR)
	                    VALUES ({0}, '{1}', {2}, '{3}', {4}, {5})", colaborador.CodPessoa, Replace(colaborador.IdDormeFen, "'", "''"), CInt(_OrigemServico), Helpers.GetDiaHoraAtualPtBr, aceitouTermoPrivacidade, aceitouTermoConsultaSCR)
            End If

            ' UPDATE and INSERT return no rows, so ADO hands back a closed recordset, and the
            ' Finally check skips Close.
            retornoQuery = _DBConexao.Execute(sql)

        Catch ex As Exception
            ' The exception is rewrapped with its original as InnerException, so callers see the
            ' database error message unchanged.
            Throw New Exception(ex.Message, ex)
        Finally
            If retornoQuery IsNot Nothing Then
                If retornoQuery.State <> 0 Then
                    retornoQuery.Close
                End If
            End If
        End Try
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' True when at least one DORMEFEN_DEPARA_COLABORADOR row exists for the person. Salvar uses it
    ''' to choose UPDATE or INSERT.
    ''' </summary>
    Private Function JaExisteRegistro(codPessoa As Integer) As Boolean
        ' This recordset is always replaced by the one Execute returns. The instance created here
        ' only matters if Execute throws.
        Dim retornoQuery As ADODB.Recordset = New ADODB.Recordset
        Dim sql As String = ""

        Try
            sql = String.Format("SELECT
                            COUNT(*) AS Total
                        FROM DORMEFEN_DEPARA_COLABORADOR 
	                      WHERE dcCodPessoa = {0}", codPessoa)

            retornoQuery = _DBConexao.Execute(sql)

            ' COUNT(*) always yields exactly one row, so Total exists even when no record does.
            ' The Return still passes through Finally, which closes the recordset.
            Return Helpers.GetDBValue(retornoQuery.Fields("Total")) > 0

        Catch ex As Exception
            ' A failure here propagates out of Salvar before any UPDATE or INSERT is attempted.
            Throw New Exception(ex.Message, ex)
        Finally
            If retornoQuery IsNot Nothing Then
                If retornoQuery.State <> 0 Then
                    retornoQuery.Close
                End If
            End If
        End Try
    End Function

#End Region

End Class
