Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' The forward-posting (auto accrual) record of one document line, in
''' PCSDBA.D_DOCUMENT_ITEM_AUTO_ACCRUALS, keyed by Company, DocumentNo, ItemId and ReplicaItemSeq:
''' the accrual document made for it, over how many periods and from which period.
''' </summary>
Public Class clsDocumentItemAutoAccrual

    Private mstrConnection As String
    Private mstrErrorMessage As String

    Private mstrCompany As String
    Private mstrDocumentNo As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer
    ''' <summary>
    ''' Starts as "" so the result properties read empty before any successful Retrieve; a later
    ''' Retrieve that finds no single row leaves the earlier values in place, as does the field
    ''' below.
    ''' </summary>
    Private mstrAccrualDocumentNo As String = ""
    Private mintNumPeriods As Integer
    Private mstrStartPeriod As String = ""

    ''' <summary>
    ''' Loads the line's accrual record. True only when exactly one row matches; NULL columns load
    ''' as "" or 0.
    ''' </summary>
    Public Function Retrieve() As Boolean

        ' Each call opens its own connection and closes it again before returning, so no
        ' connection is held between calls.
        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        ' Stays False unless exactly one row is loaded, including when the query fails and the
        ' exception is caught.
        Retrieve = False
        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "SELECT ACCRUAL_DOCUMENT_NO," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " NUM_PERIODS," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " START_PERIOD" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.D_DOCUMENT_ITEM_AUTO_ACCRUALS" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE COMPANY = @COMPANY" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND ITEM_ID = @ITEM_ID" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND REPLICA_ITEM_SEQ = @REPLICA_ITEM_SEQ" & vbNewLine

            Dim mcmdLookup As New SqlCommand(mstrSQLCommand, mcnDatabase)
            ' Unset string keys are sent as empty strings instead of Nothing, so the WHERE clause
            ' compares the column against "".
            mcmdLookup.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            mcmdLookup.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            mcmdLookup.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
            ' An unset sequence is 0 and is matched as 0.
            mcmdLookup.Parameters.AddWithValue("@REPLICA_ITEM_SEQ", mintReplicaItemSeq)
            Dim maddLookup As New SqlDataAdapter
            Dim mdsLookup As New DataSet("dsLookup")
            maddLookup.SelectCommand = mcmdLookup
            maddLookup.Fill(mdsLookup, "Lookup")

            ' Zero rows, or two rows sharing the same four key values, both fail this test; for
            ' example two matching rows give False and load neither.
            If mdsLookup.Tables(0).Rows.Count = 1 Then
                With mdsLookup.Tables(0).Rows(0)
                    mstrAccrualDocumentNo = .Item("ACCRUAL_DOCUMENT_NO").ToString
                    If IsDBNull(.Item("NUM_PERIODS")) Then
                        mintNumPeriods = 0
                    Else
                        ' NUM_PERIODS is converted with CInt, so a stored 12 gives NumPeriods =
                        ' 12.
                        mintNumPeriods = CInt(.Item("NUM_PERIODS"))
                    End If
                    mstrStartPeriod = .Item("START_PERIOD").ToString
                End With
                Retrieve = True
            End If

            maddLookup = Nothing
            mdsLookup = Nothing

        Catch ex As Exception
            ' The exception is kept as text and not rethrown, so the caller sees only False and
            ' must read ErrorMessage; the connection is still closed below.
            mstrErrorMessage = ex.Message
        End Try

        mcnDatabase.Close()

    End Function

    ''' <summary>
    ''' Must be set before Retrieve, which builds its connection from this value.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the message of the last caught failure; a later successful Retrieve does not clear it.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
    End Property
    ''' <summary>
    ''' Company, DocumentNo, ItemId and ReplicaItemSeq together form the lookup key and should all
    ''' be set before Retrieve.
    ''' </summary>
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property
    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property
    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property
    Public Property ReplicaItemSeq() As Integer
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only: only Retrieve fills this and the two properties after it.
    ''' </summary>
    Public ReadOnly Property AccrualDocumentNo() As String
        Get
            AccrualDocumentNo = mstrAccrualDocumentNo
        End Get
    End Property
    Public ReadOnly Property NumPeriods() As Integer
        Get
            NumPeriods = mintNumPeriods
        End Get
    End Property
    Public ReadOnly Property StartPeriod() As String
        Get
            StartPeriod = mstrStartPeriod
        End Get
    End Property
End Class
