' Shared conversion helpers that keep no state between calls. One folds a key/value error
' dictionary into a single message, and one replaces null ADO field values with defaults based on
' the field type. The rest reshape dates and numbers as text: ISO yyyy-MM-dd, a pt-BR clock
' string, a yyyyMM integer, or a SQL date literal chosen by a numeric database class, plus
' comma-decimal to dot-decimal numbers.
Imports ADODB
Imports System.Text.RegularExpressions

Public Class Helpers
    Public Shared Function FormataMensagemRetornoAPI(ListaErros As Dictionary(Of String, String)) As String
        Dim _MensagemRetorno As String = String.Empty
        ' The separator follows every entry, the last one too, but only when there are two or
        ' more: {A: x, B: y} gives "A: x;B: y;", {A: x} gives "A: x", and an empty dictionary
        ' gives an empty string.
        Dim _finalLinha = IIf(ListaErros.Count > 1, ";", String.Empty)
        For Each msg In ListaErros
            _MensagemRetorno = _MensagemRetorno & String.Format("{0}: {1}{2}", msg.Key, msg.Value, _finalLinha)
        Next
        Return _MensagemRetorno
    End Function

    Public Shared Function GetDBValue(ByVal field As ADODB.Field) As Object
        ' Null small int, int and numeric fields become 0 and null varchar becomes ""; any other
        ' null type, dates included, returns Nothing, while non-null values pass through
        ' untouched.
        If IsDBNull(field.Value) Then
            Select Case field.Type
                Case DataTypeEnum.adSmallInt, DataTypeEnum.adInteger, DataTypeEnum.adNumeric
                    Return 0
                Case DataTypeEnum.adVarChar
                    Return ""
                Case Else
                    Return Nothing
            End Select
        Else
            Return field.Value
        End If
    End Function

    Public Shared Function FormataData(Data As Date?) As String
        ' A missing date yields Nothing rather than an empty string.
        If Not Data.HasValue Then
            Return Nothing
        End If

        Return Data.Value.ToString("yyyy-MM-dd")
    End Function

    Public Shared Function ExtrairApenasNumeros(ByVal Texto As String) As String
        Dim Tratamento As New Regex("[^\d]+")

        ' Texto must not be Nothing, since Trim is called on it. Empty or whitespace-only text
        ' comes back unchanged; otherwise every non-digit run is removed, so "12.345-6" gives
        ' "123456".
        If String.IsNullOrEmpty(Texto.Trim()) Then
            Return Texto
        End If

        Return Tratamento.Replace(Texto, "")
    End Function

    Public Shared Function GetDiaHoraAtualPtBr() As String
        Return DateTime.Now.ToString("dd/MM/yyyy HH:mm")
    End Function

    Public Shared Function GetCompetenciaAtual() As Integer
        ' The yyyyMM text is implicitly converted to Integer, giving a six-digit year-then-month
        ' number.
        Return DateTime.Now.ToString("yyyyMM")
    End Function

    Public Shared Function ValorFormatoIngles(ByVal Valor As String) As String
        Dim vPos As Short
        Dim vPos1 As Short
        Dim vTmp As String
        Dim vDecimais As String
        Dim vLet As String
        Dim vValor As String = ""

        Try
            vDecimais = ""
            If IsDBNull(Valor) Then vValor = "0"
            ' VB's Trim treats Nothing as empty, so Nothing or blank input returns "0".
            If Trim(Valor) = "" Then vValor = "0"

            If Not vValor = "0" Then
                vTmp = Valor
                ' For "1.234,56" the comma is at position 6 of 8, so vDecimais is ".56", vPos1 is
                ' 3 and vPos is 5. The loop then copies "1.234" without dots, giving "1234.56";
                ' with no comma the whole text is scanned, so "1.000" gives "1000".
                vPos = InStr(vTmp, ",")
                If vPos = 0 Then
                    vPos = Len(vTmp)
                Else
                    vDecimais = "." & Right(vTmp, Len(vTmp) - vPos)
                    vPos1 = Len(vTmp) - vPos + 1
                    vPos = Len(vTmp) - vPos1
                End If
                vValor = ""
                For index = 1 To vPos
                    vLet = Mid(vTmp, index, 1)
                    If vLet <> "." Then
                        vValor = vValor & vLet
                    End If
                Next
            End If
            ValorFormatoIngles = vValor & vDecimais
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Shared Function FormataDataSQL(ByVal DataDMA As String, pClasseBD As Short, Optional ClausulaWhere As Boolean = False) As String
        Dim vData As String
        Dim vDataFormatada As String
        Dim vData2 As Date
        Dim vDelimitador As String

        Try
            ' Input that can't be parsed returns the unquoted word NULL, or INVALID when a WHERE
            ' clause was requested.
            If Not IsDate(DataDMA) Then
                If ClausulaWhere Then
                    FormataDataSQL = "INVALID"
                Else
                    FormataDataSQL = "NULL"
                End If
                Exit Function
            End If

            vData = "{0:MM/dd/yyyy}" 'default

            If ClausulaWhere Then
                vDelimitador = "#"
            Else
                vDelimitador = "'"
            End If

            vData2 = CDate(DataDMA)
            ' Class 0 wraps MM/dd/yyyy in # for WHERE clauses and in quotes otherwise, and 1
            ' quotes the input text as given. Classes 3 and 4 use year-first patterns, while 2 and
            ' any other value use quoted MM/dd/yyyy. CDate parsing and the / separator both follow
            ' the current culture.
            Select Case pClasseBD
                Case 0 ' Access
                    vDataFormatada = vDelimitador & String.Format(vData, vData2) & vDelimitador
                Case 1 ' Oracle - entre aspas simples
                    vDataFormatada = "'" & DataDMA & "'"
                Case 2 ' SQL Server - entre aspas simples
                    vDataFormatada = "'" & String.Format(vData, vData2) & "'"
                Case 3 ' postgressql
                    vData = "{0:yyyy-MM-dd}"
                    vDataFormatada = "'" & String.Format(vData, vData2) & "'"
                Case 4 ' firebird
                    vData = "{0:yyyy/MM/dd}"
                    vDataFormatada = "'" & String.Format(vData, vData2) & "'"
                Case Else
                    vDataFormatada = "'" & String.Format(vData, vData2) & "'"
            End Select

            FormataDataSQL = vDataFormatada
        Catch ex As Exception
            Throw New Exception("erro ao converter a data para o banco. " & ex.Message & " " & vbCrLf & ex.StackTrace)
        End Try
    End Function
End Class
