Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Data access on SQL Server through System.Data.SqlClient, one connection a call. The connection
''' string is Web.config's connectionStrings entry "BrisaVia".
''' </summary>
Public NotInheritable Class DbHelper

    ''' <summary>
    ''' Read once when the class is first used; a missing BrisaVia entry makes that first use fail
    ''' with a type-initialization error.
    ''' </summary>
    Private Shared ReadOnly ConnectionString As String = ConfigurationManager.ConnectionStrings("BrisaVia").ConnectionString

    ''' <summary>
    ''' Nothing entries are skipped; the rest are added to the SqlCommand's collection, which
    ''' accepts only SqlParameter objects and only ones not already held by another command.
    ''' </summary>
    Private Shared Function NewCommand(ByVal Conn As SqlConnection, ByVal cmdType As CommandType, ByVal Sql As String, ByVal Params() As DbParameter) As SqlCommand
        Dim Cmd As New SqlCommand(Sql, Conn)
        Cmd.CommandType = cmdType
        If Params IsNot Nothing Then
            For Each P As DbParameter In Params
                If P IsNot Nothing Then Cmd.Parameters.Add(P)
            Next
        End If
        Return Cmd
    End Function

    ''' <summary>Runs the statements and returns the number of rows they changed.</summary>
    Public Shared Function ExecuteNonQuery(ByVal Sql As String, ByVal ParamArray Params() As DbParameter) As Integer
        ' Using closes the connection even when the command throws, so each call holds a
        ' connection only for its own duration.
        Using Conn As New SqlConnection(ConnectionString)
            Conn.Open()
            Return NewCommand(Conn, CommandType.Text, Sql, Params).ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Runs an INSERT and hands its new identity value back in NewId.</summary>
    Public Shared Function ExecuteNonQuery(ByRef NewId As Integer, ByVal Sql As String, ByVal ParamArray Params() As DbParameter) As Integer
        Using Conn As New SqlConnection(ConnectionString)
            Conn.Open()
            ' SCOPE_IDENTITY is appended to the same batch, so it sees the identity created by
            ' this statement on this connection; the INSERT returns no result set, so the reader's
            ' first row is that value, and a NULL leaves NewId unchanged.
            Dim Reader As SqlDataReader = NewCommand(Conn, CommandType.Text, Sql & ";Select SCOPE_IDENTITY()", Params).ExecuteReader()
            If Reader.Read() AndAlso Not Reader.IsDBNull(0) Then NewId = Convert.ToInt32(Reader(0))
            ' The reader is closed first because RecordsAffected is only final once it is closed;
            ' the SELECT adds nothing to that count.
            Reader.Close()
            Return Reader.RecordsAffected
        End Using
    End Function

    ''' <summary>
    ''' First column of the first row. When the query gives no row, a value that reads as 0 to
    ''' Convert.ToInt32, CType and Val, and as "" to ToString and Convert.ToString.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal cmdType As CommandType, ByVal Sql As String, ByVal ParamArray Params() As DbParameter) As Object
        Using Conn As New SqlConnection(ConnectionString)
            Conn.Open()
            Dim Result As Object = NewCommand(Conn, cmdType, Sql, Params).ExecuteScalar()
            ' SqlCommand.ExecuteScalar gives Nothing when there is no row; NoRow.Value replaces it
            ' so conversions still work, while a NULL in the first column still comes back as
            ' DBNull.
            If Result Is Nothing Then Return NoRow.Value
            Return Result
        End Using
    End Function

    Public Shared Function ExecuteScalarToStr(ByVal cmdType As CommandType, ByVal Sql As String, ByVal ParamArray Params() As DbParameter) As String
        ' Convert.ToString turns both NoRow and DBNull into an empty string.
        Return Convert.ToString(ExecuteScalar(cmdType, Sql, Params))
    End Function

    Public Shared Function ExecuteDataset(ByVal Sql As String) As DataSet
        Return ExecuteDataset(CommandType.Text, Sql)
    End Function

    Public Shared Function ExecuteDataset(ByVal cmdType As CommandType, ByVal Sql As String, ByVal ParamArray Params() As DbParameter) As DataSet
        Using Conn As New SqlConnection(ConnectionString)
            Conn.Open()
            Dim Ds As New DataSet
            Dim Adapter As New SqlDataAdapter(NewCommand(Conn, cmdType, Sql, Params))
            Adapter.Fill(Ds)
            ' A statement that returns no result set leaves Ds without tables; an empty table is
            ' added so callers can always index Tables(0).
            If Ds.Tables.Count = 0 Then Ds.Tables.Add()
            Return Ds
        End Using
    End Function

    ''' <summary>Opens a reader on its own connection, which closes with the reader.</summary>
    Public Shared Function ExecuteReader(ByVal cmdType As CommandType, ByVal Sql As String, ByVal ParamArray Params() As DbParameter) As SqlDataReader
        ' The connection is not in a Using block because it must outlive this method;
        ' CloseConnection hands it to the reader, so callers must close the reader.
        Dim Conn As New SqlConnection(ConnectionString)
        Conn.Open()
        Try
            Return NewCommand(Conn, cmdType, Sql, Params).ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            Conn.Close()
            Throw
        End Try
    End Function

    ''' <summary>The scalar result of a query that found no row.</summary>
    Private NotInheritable Class NoRow
        Implements IConvertible
        Public Shared ReadOnly Value As New NoRow
        Public Overrides Function ToString() As String
            Return ""
        End Function
        ''' <summary>
        ''' Reporting Int32 makes conversion helpers treat the value as an integer; every numeric
        ''' member below returns 0 and ToBoolean returns False.
        ''' </summary>
        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return TypeCode.Int32
        End Function
        Public Function ToBoolean(provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return False
        End Function
        Public Function ToChar(provider As IFormatProvider) As Char Implements IConvertible.ToChar
            ' Nothing here is the character with code 0.
            Return Nothing
        End Function
        Public Function ToSByte(provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return 0
        End Function
        Public Function ToByte(provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return 0
        End Function
        Public Function ToInt16(provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return 0
        End Function
        Public Function ToUInt16(provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return 0
        End Function
        Public Function ToInt32(provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return 0
        End Function
        Public Function ToUInt32(provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return 0
        End Function
        Public Function ToInt64(provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return 0
        End Function
        Public Function ToUInt64(provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return 0
        End Function
        Public Function ToSingle(provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return 0
        End Function
        Public Function ToDouble(provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return 0
        End Function
        Public Function ToDecimal(provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return 0
        End Function
        Public Function ToDateTime(provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            ' Dates have no zero value to fall back on, so this conversion throws.
            Throw New InvalidCastException()
        End Function
        Public Overloads Function ToString(provider As IFormatProvider) As String Implements IConvertible.ToString
            Return ""
        End Function
        Public Function ToType(conversionType As Type, provider As IFormatProvider) As Object Implements IConvertible.ToType
            ' Strings get an empty string; any other target gets Convert.ChangeType of the integer
            ' 0, e.g. 0D for Decimal or False for Boolean, which throws InvalidCastException where
            ' Int32 cannot convert.
            If conversionType Is GetType(String) Then Return ""
            Return Convert.ChangeType(0, conversionType, provider)
        End Function
    End Class
End Class
