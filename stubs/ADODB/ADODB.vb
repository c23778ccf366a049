' Stand-in for ADO (ADODB), the Windows COM data library whose Connection the host hands in; it
' cannot be had here. It keeps ADO's names and hands the work on to MySqlConnector over MariaDB.
' Each result is read whole at Execute, so a recordset stays readable while another is open.
Imports MySqlConnector

Namespace ADODB

    ''' <summary>
    ''' ADO's own codes for the column types that the library tells apart.
    ''' </summary>
    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adNumeric = 131
        adDBTimeStamp = 135
        adVarChar = 200
    End Enum

    Public Class Connection
        Private _conexao As MySqlConnection

        ''' <summary>
        ''' Takes a MySqlConnector connection string.
        ''' </summary>
        Public Sub Open(ConnectionString As String)
            _conexao = New MySqlConnection(ConnectionString)
            _conexao.Open()
        End Sub

        Public Sub Close()
            _conexao.Dispose()
            _conexao = Nothing
        End Sub

        Public Function Execute(CommandText As String) As Recordset
            Return Executa(CommandText, Nothing)
        End Function

        Friend Function Executa(sql As String, parametros As Object()) As Recordset
            Using cmd As New MySqlCommand(sql, _conexao)
                For Each valor In If(parametros, New Object() {})
                    cmd.Parameters.Add(New MySqlParameter With {.Value = If(valor, DBNull.Value)})
                Next
                Using leitor = cmd.ExecuteReader()
                    Return New Recordset(leitor)
                End Using
            End Using
        End Function
    End Class

    ''' <summary>
    ''' A parameterised statement: Parameters holds the values of the "?" marks in CommandText, in
    ''' order.
    ''' </summary>
    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String

        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional Parameters As Object() = Nothing) As Recordset
            Return ActiveConnection.Executa(CommandText, Parameters)
        End Function
    End Class

    Public Class Recordset
        Private ReadOnly _linhas As New List(Of Object())
        Private ReadOnly _colunas As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private _tipos As DataTypeEnum()
        Private _posicao As Integer

        ''' <summary>
        ''' 0 closed, 1 open. A statement that returns no rows gives a closed recordset.
        ''' </summary>
        Public Property State As Integer

        Public Sub New()
        End Sub

        Friend Sub New(leitor As MySqlDataReader)
            If leitor.FieldCount = 0 Then Return
            State = 1
            ReDim _tipos(leitor.FieldCount - 1)
            For i = 0 To leitor.FieldCount - 1
                If Not _colunas.ContainsKey(leitor.GetName(i)) Then _colunas.Add(leitor.GetName(i), i)
                _tipos(i) = TipoADO(leitor.GetFieldType(i))
            Next
            While leitor.Read()
                Dim valores(leitor.FieldCount - 1) As Object
                leitor.GetValues(valores)
                _linhas.Add(valores)
            End While
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return _posicao >= _linhas.Count
            End Get
        End Property

        Public Sub MoveNext()
            _posicao += 1
        End Sub

        Public Sub Close()
            State = 0
        End Sub

        ''' <summary>
        ''' The named column of the current row; there is none past the last row.
        ''' </summary>
        Public ReadOnly Property Fields(Nome As String) As Field
            Get
                If EOF Then Throw New InvalidOperationException("Recordset: não há registro atual (EOF).")
                Dim i = _colunas(Nome)
                Return New Field(_linhas(_posicao)(i), _tipos(i))
            End Get
        End Property

        Private Shared Function TipoADO(tipo As System.Type) As DataTypeEnum
            Select Case System.Type.GetTypeCode(tipo)
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16
                    Return DataTypeEnum.adSmallInt
                Case TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    Return DataTypeEnum.adInteger
                Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single
                    Return DataTypeEnum.adNumeric
                Case TypeCode.String
                    Return DataTypeEnum.adVarChar
                Case Else
                    Return DataTypeEnum.adDBTimeStamp
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Value is DBNull for NULL.
    ''' </summary>
    Public Class Field
        Public ReadOnly Property Value As Object
        Public ReadOnly Property Type As DataTypeEnum

        Friend Sub New(valor As Object, tipo As DataTypeEnum)
            Value = valor
            Type = tipo
        End Sub
    End Class

End Namespace
