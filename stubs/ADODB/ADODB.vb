' Stand-in for the ADODB COM library (Connection, Recordset) that frmAccessUsers uses on Access/Jet
' databases: not the real library. It hands the work on to System.Data.OleDb with the same connect string,
' which needs the Jet/ACE provider (Windows); elsewhere Open fails as OleDb does.
Imports System.Data.OleDb

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Class Connection
        Friend OleDb As OleDbConnection

        Public Sub Open(connectionString As String)
            OleDb = New OleDbConnection(connectionString)
            OleDb.Open()
        End Sub

        ''' <summary>
        ''' Gives the number of rows affected, where ADO's Connection.Execute gives a Recordset.
        ''' </summary>
        Public Function Execute(commandText As String) As Integer
            Using cmd As New OleDbCommand(commandText, OleDb)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Close()
            If OleDb IsNot Nothing Then OleDb.Close()
        End Sub
    End Class

    Public Class Field
        Public ReadOnly Property Value As Object
        Friend Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class Recordset
        Private mdtRows As DataTable
        Private mintRow As Integer

        ''' <summary>
        ''' This stub ignores cursorType, lockType and options and reads every row into memory at
        ''' once, whereas ADO opens the cursor and lock kind that is asked for.
        ''' </summary>
        Public Sub Open(source As String, activeConnection As Connection, cursorType As CursorTypeEnum, lockType As LockTypeEnum, options As Integer)
            mdtRows = New DataTable
            Using da As New OleDbDataAdapter(source, activeConnection.OleDb)
                da.Fill(mdtRows)
            End Using
            mintRow = 0
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return mintRow >= mdtRows.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(index As Integer) As Field
            Get
                Return New Field(mdtRows.Rows(mintRow)(index))
            End Get
        End Property

        Public Sub MoveNext()
            mintRow += 1
        End Sub

        Public Sub Close()
            mdtRows = Nothing
        End Sub
    End Class

End Namespace
