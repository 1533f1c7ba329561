' Stand-in for ODP.NET's Oracle.DataAccess.Client: hands every call on to Npgsql and a PostgreSQL database.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Namespace Oracle.DataAccess.Client

    Public Enum OracleDbType
        [Char]
        Varchar2
        Int32
        Int64
        [Decimal]
    End Enum

    Public Class OracleConnection
        Friend ReadOnly Npg As New NpgsqlConnection()

        ' Passed as it is to Npgsql, e.g. Host=localhost;Port=5432;Database=...;Username=...;Password=...
        Public Property ConnectionString As String
            Get
                Return Npg.ConnectionString
            End Get
            Set(value As String)
                Npg.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Npg.State
            End Get
        End Property

        Public Sub Open()
            Npg.Open()
        End Sub

        Public Sub Close()
            Npg.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(Npg.BeginTransaction())
        End Function
    End Class

    Public Class OracleTransaction
        Friend ReadOnly Npg As NpgsqlTransaction

        Friend Sub New(trn As NpgsqlTransaction)
            Npg = trn
        End Sub

        Public Sub Commit()
            Npg.Commit()
        End Sub

        Public Sub Rollback()
            Npg.Rollback()
        End Sub
    End Class

    Public Class OracleParameter
        Friend ReadOnly Name As String
        Friend ReadOnly DbType As OracleDbType
        ''' <summary>
        ''' Direction is stored but never read, so every parameter is bound as input and no output
        ''' value is written back. ODP.NET, by contrast, fills Value for output parameters after
        ''' execution.
        ''' </summary>
        Public Property Direction As ParameterDirection = ParameterDirection.Input
        Public Property Value As Object

        Public Sub New(name As String, type As OracleDbType)
            Me.Name = name
            DbType = type
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        Public Overloads Function Add(name As String, type As OracleDbType) As OracleParameter
            Dim prm As New OracleParameter(name, type)
            MyBase.Add(prm)
            Return prm
        End Function
    End Class

    Public Class OracleCommand
        ' Quoted text is kept as it is; '::' stays a cast; NVL( becomes COALESCE(; each :NAME becomes $1, $2, ...
        Private Shared ReadOnly rxSql As New Regex("'[^']*'|""[^""]*""|::|\bNVL\s*\(|:(\w+)", RegexOptions.IgnoreCase)
        ' Char binds as bpchar (blank-padded compare, like an Oracle CHAR bind); in OracleDbType order.
        Private Shared ReadOnly aNpgTypes() As NpgsqlDbType = {NpgsqlDbType.Char, NpgsqlDbType.Varchar, NpgsqlDbType.Integer, NpgsqlDbType.Bigint, NpgsqlDbType.Numeric}

        Public Property CommandType As CommandType = CommandType.Text
        Public Property CommandText As String
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection
        Public Property ArrayBindCount As Integer

        ' Binds by position, as ODP.NET does: the n-th placeholder takes the n-th parameter, whatever its name.
        Private Function MakeCommand() As NpgsqlCommand
            Dim intCnt As Integer = 0
            Dim strSQL As String = rxSql.Replace(CommandText,
                Function(m As Match)
                    If m.Groups(1).Success Then
                        intCnt += 1
                        Return "$" & intCnt
                    End If
                    If m.Value.EndsWith("(") Then Return "COALESCE("
                    Return m.Value
                End Function)
            Dim cmd As New NpgsqlCommand(strSQL, Connection.Npg)
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Npg
            For i As Integer = 0 To Math.Min(intCnt, Parameters.Count) - 1
                cmd.Parameters.Add(New NpgsqlParameter() With {.NpgsqlDbType = aNpgTypes(Parameters(i).DbType)})
            Next
            Return cmd
        End Function

        ' Sets the values for one run; with array binding each value is an array and intRow picks the element.
        Private Sub SetValues(cmd As NpgsqlCommand, intRow As Integer)
            For i As Integer = 0 To cmd.Parameters.Count - 1
                Dim objVal As Object = Parameters(i).Value
                If intRow >= 0 AndAlso objVal IsNot Nothing Then objVal = CType(objVal, Array).GetValue(intRow)
                If objVal Is Nothing OrElse IsDBNull(objVal) Then
                    objVal = DBNull.Value
                Else
                    Select Case Parameters(i).DbType
                        Case OracleDbType.Char, OracleDbType.Varchar2 : objVal = Convert.ToString(objVal, CultureInfo.InvariantCulture)
                        Case OracleDbType.Int32 : objVal = Convert.ToInt32(objVal)
                        Case OracleDbType.Int64 : objVal = Convert.ToInt64(objVal)
                        Case OracleDbType.Decimal : objVal = Convert.ToDecimal(objVal)
                    End Select
                End If
                cmd.Parameters(i).Value = objVal
            Next
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = MakeCommand()
                ' Array binding here runs the statement once per element, in separate round trips,
                ' and adds up the affected rows. ODP.NET sends all elements in a single execution.
                If ArrayBindCount <= 0 Then
                    SetValues(cmd, -1)
                    Return cmd.ExecuteNonQuery()
                End If
                Dim intTotal As Integer = 0
                For intRow As Integer = 0 To ArrayBindCount - 1
                    SetValues(cmd, intRow)
                    intTotal += cmd.ExecuteNonQuery()
                Next
                Return intTotal
            End Using
        End Function

        ' Reads the whole result into a DataTable with upper-case column names, as Oracle names them.
        Public Function ExecuteReader() As OracleDataReader
            ' The whole result is read into memory before the reader is returned. ODP.NET's
            ' reader, by contrast, fetches rows from the server as it reads.
            Dim dtb As New DataTable()
            Using cmd As NpgsqlCommand = MakeCommand()
                SetValues(cmd, -1)
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To rdr.FieldCount - 1
                        Dim strName As String = rdr.GetName(i).ToUpperInvariant()
                        ' A repeated column name is replaced with an empty one, which the
                        ' DataTable turns into a default name such as Column1, so that column
                        ' can't be found by its name. ODP.NET keeps duplicate names.
                        If dtb.Columns.Contains(strName) Then strName = ""
                        ' Column types are Npgsql's, for example Int32 for a PostgreSQL integer,
                        ' whereas ODP.NET gives Decimal for an Oracle NUMBER column.
                        dtb.Columns.Add(strName, rdr.GetFieldType(i))
                    Next
                    Dim aVal(rdr.FieldCount - 1) As Object
                    While rdr.Read()
                        rdr.GetValues(aVal)
                        dtb.Rows.Add(aVal)
                    End While
                End Using
            End Using
            dtb.AcceptChanges()
            Return New OracleDataReader(dtb)
        End Function
    End Class

    ' DataTableReader is sealed, so this hands every member on to one.
    Public Class OracleDataReader
        Inherits DbDataReader
        Private ReadOnly r As DataTableReader

        Friend Sub New(dtb As DataTable)
            r = New DataTableReader(dtb)
        End Sub

        Public Overrides Sub Close()
            r.Close()
        End Sub
        Public Overrides Function GetSchemaTable() As DataTable
            Return r.GetSchemaTable()
        End Function
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(i As Integer) As Object
            Get
                Return r(i)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Function GetName(i As Integer) As String
            Return r.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return r.GetDataTypeName(i)
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return r.GetFieldType(i)
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            Return r.GetValue(i)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return r.IsDBNull(i)
        End Function
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return r.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return r.GetByte(i)
        End Function
        Public Overrides Function GetBytes(i As Integer, pos As Long, buf() As Byte, off As Integer, len As Integer) As Long
            Return r.GetBytes(i, pos, buf, off, len)
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return r.GetChar(i)
        End Function
        Public Overrides Function GetChars(i As Integer, pos As Long, buf() As Char, off As Integer, len As Integer) As Long
            Return r.GetChars(i, pos, buf, off, len)
        End Function
        Public Overrides Function GetDateTime(i As Integer) As Date
            Return r.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return r.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return r.GetDouble(i)
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return r.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            Return r.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return r.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return r.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return r.GetInt64(i)
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return r.GetString(i)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
    End Class

End Namespace
