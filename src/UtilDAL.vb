Imports ADODB

''' <summary>
''' Reads the host's system parameters. All SQL runs on the connection passed in.
''' </summary>
Public Class UtilDAL
    Private ReadOnly _DBConexao As Connection
    Private ReadOnly _TipoBanco As Int16

    Public Sub New(DBConexao As Connection, TipoBanco As Int16)
        _DBConexao = DBConexao
        _TipoBanco = TipoBanco
    End Sub

    ''' <summary>
    ''' The content of the parameter of that type and number: Global ignores codEmpresa and
    ''' codFilial, Empresa ignores codFilial. An absent parameter gives "".
    ''' </summary>
    Public Function BuscaParametroSistema(tipo As ETipoParametro, nroSequencial As Integer, codEmpresa As String, codFilial As Integer) As String
        Dim cmd As New Command With {.ActiveConnection = _DBConexao}
        Dim parametros As Object()
        Select Case tipo
            Case ETipoParametro.Global
                cmd.CommandText = "SELECT parGloConteudoParam AS Conteudo FROM PARAMETRO_GLOBAL WHERE parGloNroSequencial = ?"
                parametros = {nroSequencial}
            Case ETipoParametro.Empresa
                cmd.CommandText = "SELECT parEmpConteudoParam AS Conteudo FROM PARAMETRO_EMPRESA WHERE parEmpNroSequencial = ? AND parEmpCodEmpresa = ?"
                parametros = {nroSequencial, codEmpresa}
            Case Else
                cmd.CommandText = "SELECT parFilConteudoParam AS Conteudo FROM PARAMETRO_FILIAL WHERE parFilNroSequencial = ? AND parFilCodEmpresa = ? AND parFilNroFilial = ?"
                parametros = {nroSequencial, codEmpresa, codFilial}
        End Select
        Dim RS As Recordset = cmd.Execute(, parametros)
        Dim conteudo As String = If(RS.EOF, "", CStr(Helpers.GetDBValue(RS.Fields("Conteudo"))))
        RS.Close()
        Return conteudo
    End Function
End Class
