' Stand-in for Microsoft SQL Server (not the real product): the types that join the TDS front end
' (TdsServer.vb, Program.vb) to the T-SQL engine that runs the statements on PostgreSQL (Engine*.vb).

''' <summary>One column of a result set, as the TDS front end must describe it (COLMETADATA, TABNAME, COLINFO).</summary>
Public Class ColumnInfo
    Public Name As String
    ''' <summary>CLR type of the values: Integer, Long, Short, Byte, Boolean, Decimal, Double, Single, Date, String, Byte(), Guid.</summary>
    Public DataType As Type
    ''' <summary>Declared length for strings/binaries (-1 = MAX / unknown).</summary>
    Public MaxLength As Integer = -1
    Public Precision As Integer = 18
    Public Scale As Integer = 0
    ''' <summary>True for money columns (sent as MONEY), for DataType Decimal.</summary>
    Public IsMoney As Boolean
    ''' <summary>True for date-only columns (sent as DATE), for DataType Date.</summary>
    Public IsDateOnly As Boolean
    Public AllowNull As Boolean = True
    Public IsIdentity As Boolean
    ''' <summary>Filled for KeyInfo / FMTONLY requests: the base table (schema.table) and column the value comes from; Nothing for expressions.</summary>
    Public BaseSchema As String
    Public BaseTable As String
    Public BaseColumn As String
    Public IsKey As Boolean
    Public IsReadOnly As Boolean
End Class

''' <summary>One result of a statement: a row set (Columns not Nothing) and/or a row count.</summary>
Public Class StatementResult
    Public Columns As List(Of ColumnInfo)
    Public Rows As New List(Of Object())
    ''' <summary>Rows affected by INSERT/UPDATE/DELETE (or rows returned by SELECT); -1 when not applicable.</summary>
    Public RecordsAffected As Integer = -1
End Class

''' <summary>A parameter sent by the client (sp_executesql typed parameter or stored-procedure argument).</summary>
Public Class SqlParam
    ''' <summary>Name with its leading @.</summary>
    Public Name As String
    Public Value As Object        ' DBNull.Value for NULL
    Public IsOutput As Boolean
    ''' <summary>Declared T-SQL type text, e.g. "nvarchar(4000)", "int", "float", "datetime".</summary>
    Public TypeName As String
End Class

''' <summary>Everything one batch or procedure call produced.</summary>
Public Class ExecResult
    Public Results As New List(Of StatementResult)
    ''' <summary>RETURN value of a stored procedure (Nothing when none).</summary>
    Public ReturnValue As Integer?
    ''' <summary>Final values of the output parameters, by name with @.</summary>
    Public OutputValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
End Class

''' <summary>Raised for a statement that fails; the front end sends it to the client as an ERROR token.</summary>
Public Class TSqlException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(message As String, Optional number As Integer = 50000, Optional inner As Exception = Nothing)
        MyBase.New(message, inner)
        Me.Number = number
    End Sub
End Class
