Imports System.Globalization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the test database under pt-BR, as a host does, and lays a company with its paying branch.
''' </summary>
Public Module Banco
    Public Const CNPJ As String = "11222333000181"

    Public Function Prepara() As ADODB.Connection
        ' CurrentCulture is set on the current thread only, before any data is read.
        CultureInfo.CurrentCulture = New CultureInfo("pt-BR")
        Dim conexao As New ADODB.Connection
        conexao.Open(If(Environment.GetEnvironmentVariable("DORMEFEN_DB"), "Server=127.0.0.1;Database=dormefen;User ID=dormefen;Password=dormefen"))
        ' Every table the tests touch is emptied, so each test starts from only the rows inserted
        ' below. The tests share one database, which is why the assembly attribute above turns off
        ' parallel runs.
        For Each tabela In {"EMPRESA", "EMPRESA_DESCRITOR", "FILIAL", "PARAMETRO_EMPRESA", "PARAMETRO_GLOBAL", "MATRICULA_EXTERNA",
                            "PESSOA_PESS", "PESSOA_FISICA", "PESSOA_FUNC", "PESSOA_FIS_FUNC", "TIPO_PESSOA", "CES_CARGO", "TPLOGRAD",
                            "NACIONAL", "ESTCIVIL", "FICHAFINANC_DETALHE", "DORMEFEN_DEPARA_COLABORADOR", "DORMEFEN_INFORME_HEADER",
                            "DORMEFEN_INFORME_DETALHE", "DORMEFEN_INFORME_NOTIFICA"}
            conexao.Execute("DELETE FROM " & tabela)
        Next
        ' Company 2 has a branch Sede with another CNPJ. Both companies have parameter 87 set to
        ' '1'. Global parameter 101 holds the code list '501,502', which the FICHAFINANC_DETALHE
        ' rows in the tests are matched against.
        conexao.Execute("INSERT INTO EMPRESA VALUES ('1', 'Empresa Teste'), ('2', 'Outra Empresa');
            INSERT INTO EMPRESA_DESCRITOR VALUES ('1', '1'), ('2', '1');
            INSERT INTO FILIAL VALUES ('1', 1, 'Matriz', '" & CNPJ & "'), ('2', 1, 'Sede', '99888777000166');
            INSERT INTO PARAMETRO_EMPRESA VALUES ('1', 87, '1'), ('2', 87, '1');
            INSERT INTO PARAMETRO_GLOBAL VALUES (101, '501,502');
            INSERT INTO TIPO_PESSOA VALUES ('1', 'Empregado');
            INSERT INTO CES_CARGO VALUES ('1', '10', 'Analista');
            INSERT INTO TPLOGRAD VALUES ('1', 'Rua');
            INSERT INTO NACIONAL VALUES ('10', 'Brasileira');
            INSERT INTO ESTCIVIL VALUES ('2', '2')")
        Return conexao
    End Function

    ''' <summary>
    ''' Runs SQL whose "?" marks take the values given, in order.
    ''' </summary>
    Public Function Sql(conexao As ADODB.Connection, texto As String, ParamArray valores As Object()) As ADODB.Recordset
        ' The values go in through a ParamArray, so a call with none passes an empty array. In the
        ' ADODB used here, a Nothing value is sent as NULL.
        Return New ADODB.Command With {.ActiveConnection = conexao, .CommandText = texto}.Execute(, valores)
    End Function

    ''' <summary>
    ''' An active employee of company 1 with every required field; rg Nothing leaves the RG empty.
    ''' </summary>
    Public Sub Pessoa(conexao As ADODB.Connection, cod As Integer, nome As String, cpf As String,
                      Optional superv As Integer = 0, Optional situacao As String = "1", Optional empresa As String = "1",
                      Optional rg As String = "123456")
        ' The values follow the ? marks across all five statements: cod, empresa, cod*10, nome and
        ' situacao for MATRICULA_EXTERNA; cod and the e-mail for PESSOA_PESS; cod, cpf and rg for
        ' PESSOA_FISICA; cod and superv for PESSOA_FUNC; and cod for PESSOA_FIS_FUNC. For example,
        ' cod 2 gives the code 20.
        Sql(conexao, "INSERT INTO MATRICULA_EXTERNA VALUES (?, ?, 1, ?, ?, ?, 0);
            INSERT INTO PESSOA_PESS VALUES (?, '1', '01001000', '1', 'das Flores', '10', NULL, 'Centro', ?);
            INSERT INTO PESSOA_FISICA VALUES (?, ?, '1990-05-20', '1', '2', '10', 'Maria', ?, 'SSP', '2010-01-15', 'SP', '3550308');
            INSERT INTO PESSOA_FUNC VALUES (?, ?, '2020-03-01', '101');
            INSERT INTO PESSOA_FIS_FUNC VALUES (?, '10', 3500.00, 1)",
            cod, empresa, cod * 10, nome, situacao, cod, $"p{cod}@empresa.com.br", cod, cpf, rg, cod, superv, cod)
    End Sub
End Module
