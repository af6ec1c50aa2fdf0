Imports System.Data.SqlClient

''' <summary>
''' An item's average price and cost of sales for one ledger period, a row of
''' DSDBA.ITEM_PRICES_PERIOD keyed by company, item, year and period.
''' </summary>
Public Class clsItemPricesPeriod
    ''' <summary>
    ''' Set this before Retrieve or Save. Each of them opens its own connection from this string.
    ''' </summary>
    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mstrCompany As String
    Private mstrItemId As String
    Private mstrYearcode As String
    Private mstrPeriod As String
    ''' <summary>
    ''' Both amounts start at 0, and Save writes them exactly as they stand. A Save made without
    ''' setting them therefore stores zeros, even over amounts already in the row.
    ''' </summary>
    Private mdblAveragePrice As Double
    Private mdblCostOfSales As Double

    ''' <summary>
    ''' Loads the row for the key. True only when exactly one row matches; otherwise the values
    ''' are left as they were.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Dim strSQL As String

        Retrieve = False
        ' Cleared at the start, so a non-empty message after the call belongs to this call and not
        ' to an earlier one.
        mstrErrorMessage = ""

        Dim cnLookup As New SqlConnection
        cnLookup.ConnectionString = mstrConnection
        ' Open sits outside the Try. A connection failure therefore reaches the caller as an
        ' exception, instead of as a False return with ErrorMessage set.
        cnLookup.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM DSDBA.ITEM_PRICES_PERIOD" & vbNewLine
            strSQL &= " WHERE COMPANY = @Company" & vbNewLine
            strSQL &= " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL &= " AND YEARCODE = @Yearcode" & vbNewLine
            strSQL &= " AND PERIOD = @Period"

            Dim cmd As New SqlCommand(strSQL, cnLookup)
            ' A key property left as Nothing is sent as '', so all four parameters always carry a
            ' value.
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmd.Parameters.AddWithValue("@Yearcode", If(mstrYearcode, ""))
            cmd.Parameters.AddWithValue("@Period", If(mstrPeriod, ""))
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")

            ' Zero matches and several matches both return False, with both amounts left
            ' unchanged.
            If ds.Tables(0).Rows.Count = 1 Then
                Dim drRow As DataRow = ds.Tables(0).Rows(0)
                ' A NULL column keeps the amount already held. For example, an AveragePrice of
                ' 12.5 from an earlier Retrieve stays 12.5 instead of becoming 0.
                If Not drRow.IsNull("average_price") Then mdblAveragePrice = drRow("average_price")
                If Not drRow.IsNull("cost_of_sales") Then mdblCostOfSales = drRow("cost_of_sales")
                Retrieve = True
            End If

            da = Nothing
            ds = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try
        cnLookup.Close()
    End Function

    ''' <summary>
    ''' Inserts the row, or updates it when the key is already stored. True when exactly one row
    ''' was written.
    ''' </summary>
    Public Function Save() As Boolean
        Dim strSQL As String
        Dim drRow As DataRow

        Save = False
        mstrErrorMessage = ""

        Dim cnSave As New SqlConnection
        cnSave.ConnectionString = mstrConnection
        cnSave.Open()

        Try
            ' Uses the same four-part key as Retrieve. The number of rows found decides between an
            ' insert and an update.
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM DSDBA.ITEM_PRICES_PERIOD" & vbNewLine
            strSQL &= " WHERE COMPANY = @Company" & vbNewLine
            strSQL &= " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL &= " AND YEARCODE = @Yearcode" & vbNewLine
            strSQL &= " AND PERIOD = @Period"

            Dim cmd As New SqlCommand(strSQL, cnSave)
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmd.Parameters.AddWithValue("@Yearcode", If(mstrYearcode, ""))
            cmd.Parameters.AddWithValue("@Period", If(mstrPeriod, ""))
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet("dsInsert")
            da.SelectCommand = cmd
            da.Fill(ds, "Insert")
            ' The builder derives the INSERT or UPDATE that da.Update runs from this single-table
            ' SELECT. The SELECT must therefore stay on ITEM_PRICES_PERIOD alone.
            Dim cmb As New SqlCommandBuilder(da)

            ' Leaving the Using block, normally or through an exception, disposes the connection.
            ' The Close after the Try then acts on a connection that is already closed.
            Using cnSave
                ' With no stored row, a new row is added and given the key, with any Nothing key
                ' stored as ''. Otherwise the first row found is changed in place.
                If ds.Tables(0).Rows.Count = 0 Then
                    drRow = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(drRow)
                    drRow("company") = If(mstrCompany, "")
                    drRow("item_id") = If(mstrItemId, "")
                    drRow("yearcode") = If(mstrYearcode, "")
                    drRow("period") = If(mstrPeriod, "")
                Else
                    drRow = ds.Tables(0).Rows(0)
                End If
                ' Both amounts are written whether the row is new or already stored.
                drRow("average_price") = mdblAveragePrice
                drRow("cost_of_sales") = mdblCostOfSales

                ' Update returns the number of rows it wrote, which is one for either an insert or
                ' an update. Any other count leaves Save False.
                If da.Update(ds, "Insert") = 1 Then Save = True
            End Using

            da = Nothing
            ds = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try
        cnSave.Close()
    End Function

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Writable, so a caller can clear or set the message between calls.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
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

    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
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

    Public Property AveragePrice() As Double
        Get
            AveragePrice = mdblAveragePrice
        End Get
        Set(ByVal Value As Double)
            mdblAveragePrice = Value
        End Set
    End Property

    Public Property CostOfSales() As Double
        Get
            CostOfSales = mdblCostOfSales
        End Get
        Set(ByVal Value As Double)
            mdblCostOfSales = Value
        End Set
    End Property

End Class
