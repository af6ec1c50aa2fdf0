Imports System.Data.SqlClient

''' <summary>
''' One stock movement, a row of DSDBA.STOCK_TRANSACTIONS. Stock balances are the sum of QUANTITY,
''' so issues are stored negative and receipts positive.
''' </summary>
Public Class clsStockTransaction
    ''' <summary>
    ''' Connection string for Insert, which opens and closes its own connection. An exception from
    ''' Open reaches the caller because Open runs before the Try.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' Cleared at the start of Insert. On an exception it is set to the message, prefixed with the
    ''' class and method name.
    ''' </summary>
    Private mstrErrorMessage As String
    Private mstrDocumentType As String
    ''' <summary>
    ''' When left at the Date default, Insert replaces it with the current time and keeps that value
    ''' in this field.
    ''' </summary>
    Private mdtTransactionDate As Date
    Private mstrItemId As String
    Private mstrStockLocation As String
    Private mstrCompany As String
    Private mintSequenceNo As Integer
    Private mstrDocumentNo As String
    Private mstrYearcode As String
    Private mstrPeriod As String
    ''' <summary>
    ''' Stored without regard to its sign: Insert takes the absolute value and gives it the sign of
    ''' the transaction type.
    ''' </summary>
    Private mdblQuantity As Double
    ''' <summary>
    ''' IS or RE. When it is empty or Nothing, Insert derives it from the document type.
    ''' </summary>
    Private mstrTransactionType As String
    Private mstrBatchNo As String
    Private mdblPrice As Double
    Private mstrReverseTransaction As String

    ''' <summary>
    ''' Writes the movement. TransactionType "IS" stores the quantity as an issue (negative), "RE"
    ''' as a receipt (positive). When no type is given it follows the document type: SR, DS, II
    ''' and IS issue stock, the other types receive it. True when the row was written.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim strSQL As String
        Dim strType As String
        Dim dblQuantity As Double

        Insert = False
        mstrErrorMessage = ""

        ' Appending an empty string turns Nothing into an empty string, so an unset type takes the
        ' document-type path. A non-empty type is used as given, and any value other than IS, for
        ' example XX, is stored with a positive quantity.
        strType = mstrTransactionType & ""
        If strType = "" Then
            ' A Nothing document type compares equal to an empty string in Visual Basic and so
            ' falls to Case Else. For example, with no types set, quantity 4 is written as RE with
            ' 4; with DocumentType DS it is written as IS with -4.
            Select Case mstrDocumentType
                Case "SR", "DS", "II", "IS"
                    strType = "IS"
                Case Else
                    strType = "RE"
            End Select
        End If
        ' For example 5 issued is stored as -5, 5 received as 5.
        If strType = "IS" Then dblQuantity = -Math.Abs(mdblQuantity) Else dblQuantity = Math.Abs(mdblQuantity)

        Dim cnInsert As New SqlConnection
        cnInsert.ConnectionString = mstrConnection
        cnInsert.Open()

        Try
            strSQL = "INSERT INTO DSDBA.STOCK_TRANSACTIONS" & vbNewLine
            strSQL &= " (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, ITEM_ID, SEQUENCE_NO, STOCK_LOCATION, TRANSACTION_DATE," & vbNewLine
            strSQL &= " TRANSACTION_TYPE, QUANTITY, PRICE, BATCH_NO, YEARCODE, PERIOD, REVERSE_TRANSACTION)" & vbNewLine
            strSQL &= " VALUES (@Company, @DocumentNo, @DocumentType, @ItemId, @SequenceNo, @StockLocation, @TransactionDate," & vbNewLine
            strSQL &= " @TransactionType, @Quantity, @Price, @BatchNo, @Yearcode, @Period, @ReverseTransaction)"

            Dim cmdInsert As New SqlCommand(strSQL, cnInsert)
            cmdInsert.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdInsert.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdInsert.Parameters.AddWithValue("@DocumentType", If(mstrDocumentType, ""))
            cmdInsert.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            ' SequenceNo and Price are sent as they stand, which is 0 when they were never set.
            cmdInsert.Parameters.AddWithValue("@SequenceNo", mintSequenceNo)
            cmdInsert.Parameters.AddWithValue("@StockLocation", If(mstrStockLocation, ""))
            ' The Date default equals this literal, so an unset date becomes the current time. The
            ' field itself is overwritten, so a second Insert on the same object writes the first
            ' call's time again.
            If mdtTransactionDate = #12:00:00 AM# Then mdtTransactionDate = Now
            cmdInsert.Parameters.AddWithValue("@TransactionDate", mdtTransactionDate)
            cmdInsert.Parameters.AddWithValue("@TransactionType", strType)
            cmdInsert.Parameters.AddWithValue("@Quantity", dblQuantity)
            cmdInsert.Parameters.AddWithValue("@Price", mdblPrice)
            ' Nothing also compares equal to an empty string here, so both an unset and an empty
            ' batch number are written as NULL rather than as an empty string.
            If mstrBatchNo <> "" Then
                cmdInsert.Parameters.AddWithValue("@BatchNo", mstrBatchNo)
            Else
                cmdInsert.Parameters.AddWithValue("@BatchNo", DBNull.Value)
            End If
            cmdInsert.Parameters.AddWithValue("@Yearcode", If(mstrYearcode, ""))
            cmdInsert.Parameters.AddWithValue("@Period", If(mstrPeriod, ""))
            ' Only Nothing is replaced with N. An empty string set by the caller is written as an
            ' empty string.
            cmdInsert.Parameters.AddWithValue("@ReverseTransaction", If(mstrReverseTransaction, "N"))

            ' ExecuteNonQuery returns the number of rows affected, and the single-row INSERT gives
            ' 1 when it succeeds. A failure raises an exception that is caught below, leaving
            ' Insert False.
            If cmdInsert.ExecuteNonQuery() = 1 Then Insert = True
        Catch e As Exception
            mstrErrorMessage = "(clsStockTransaction.Insert) " & e.Message
        End Try
        cnInsert.Close()
    End Function

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property DocumentType() As String
        Get
            DocumentType = mstrDocumentType
        End Get
        Set(ByVal Value As String)
            mstrDocumentType = Value
        End Set
    End Property

    Public Property TransactionDate() As Date
        Get
            TransactionDate = mdtTransactionDate
        End Get
        Set(ByVal Value As Date)
            mdtTransactionDate = Value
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

    Public Property StockLocation() As String
        Get
            StockLocation = mstrStockLocation
        End Get
        Set(ByVal Value As String)
            mstrStockLocation = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property SequenceNo() As Integer
        Get
            SequenceNo = mintSequenceNo
        End Get
        Set(ByVal Value As Integer)
            mintSequenceNo = Value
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

    Public Property Yearcode() As String
        Get
            Yearcode = mstrYearcode
        End Get
        Set(ByVal Value As String)
            mstrYearcode = Value
        End Set
    End Property

    Public Property Period() As String
        Get
            Period = mstrPeriod
        End Get
        Set(ByVal Value As String)
            mstrPeriod = Value
        End Set
    End Property

    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(ByVal Value As Double)
            mdblQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads back unchanged after Insert: the derived IS or RE goes only to the database, not into
    ''' this field.
    ''' </summary>
    Public Property TransactionType() As String
        Get
            TransactionType = mstrTransactionType
        End Get
        Set(ByVal Value As String)
            mstrTransactionType = Value
        End Set
    End Property

    Public Property BatchNo() As String
        Get
            BatchNo = mstrBatchNo
        End Get
        Set(ByVal Value As String)
            mstrBatchNo = Value
        End Set
    End Property

    Public Property Price() As Double
        Get
            Price = mdblPrice
        End Get
        Set(ByVal Value As Double)
            mdblPrice = Value
        End Set
    End Property

    Public Property ReverseTransaction() As String
        Get
            ReverseTransaction = mstrReverseTransaction
        End Get
        Set(ByVal Value As String)
            mstrReverseTransaction = Value
        End Set
    End Property

End Class
