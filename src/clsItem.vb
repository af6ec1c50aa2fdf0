Imports System.Data.SqlClient

''' <summary>
''' The item master for one Company and ItemId (DSDBA.ITEMS with its sales MODULE_ITEMS row). Set
''' ConnectString, Company and ItemId, call Retrieve, then read Status, SalesUom and
''' SalesDescription. An item typed in but not held in the database is flagged NonExistentItem.
''' </summary>
Public Class clsItem

    ''' <summary>
    ''' Set this before Retrieve. Each call opens its own connection from this string and closes it
    ''' again before returning.
    ''' </summary>
    Private mstrConnectString As String
    Private mstrCompany As String
    Private mstrItemId As String
    Private mstrStatus As String
    Private mstrSalesUom As String
    Private mstrSalesDescription As String
    ''' <summary>
    ''' Retrieve only ever sets this to False, and only on a one-row match. A True value can come
    ''' only from a caller, through the NonExistentItem property, for an item that was typed in but
    ''' not found.
    ''' </summary>
    Private mblnNonExistentItem As Boolean
    ''' <summary>
    ''' Set only when an exception is caught. Retrieve never clears it, so after a False return it
    ''' may still hold the message from an earlier call.
    ''' </summary>
    Private mstrErrorMessage As String

    ''' <summary>
    ''' Returns True only when exactly one item matches. blnActiveOnly finds only status "A" items,
    ''' blnStockItemsOnly only items flagged as stock items. With no row, several rows or an error
    ''' it returns False and the fields keep their earlier values.
    ''' </summary>
    Public Function Retrieve(Optional ByVal blnActiveOnly As Boolean = False, Optional ByVal blnStockItemsOnly As Boolean = False) As Boolean

        Dim blnReturn As Boolean = False
        ' Created outside the Try so that the Close after the Try runs on every path. That
        ' includes a failed Open or a failed query.
        Dim cnSQL As New SqlConnection

        Try

            Dim strSQL As String
            Dim cmdSQL As SqlCommand
            Dim daQuery As SqlDataAdapter
            Dim dsQuery As DataSet
            Dim drRow As DataRow

            cnSQL.ConnectionString = mstrConnectString
            cnSQL.Open()

            ' The LEFT JOIN keeps an item that has no 'SA' MODULE_ITEMS row; its DESCRIPTION then
            ' comes back NULL. ISNULL turns a NULL SALES_UOM into '', so SALES_UOM can be assigned
            ' below without a null check.
            strSQL = "SELECT I.STATUS," & vbCrLf
            strSQL = strSQL & " ISNULL(I.SALES_UOM,'') AS SALES_UOM," & vbCrLf
            strSQL = strSQL & " MI.DESCRIPTION" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " LEFT JOIN DSDBA.MODULE_ITEMS MI" & vbCrLf
            strSQL = strSQL & " ON I.COMPANY = MI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = MI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND MI.MODULE = 'SA'" & vbCrLf
            strSQL = strSQL & " WHERE I.COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = @ItemID"
            ' Each flag narrows the match. For example, with blnActiveOnly True, an item whose
            ' STATUS is 'I' returns no row, so Retrieve gives False and leaves every field as it
            ' was.
            If blnActiveOnly Then strSQL = strSQL & vbCrLf & " AND I.STATUS = 'A'"
            If blnStockItemsOnly Then strSQL = strSQL & vbCrLf & " AND I.STOCK_ITEM = 'Y'"

            cmdSQL = New SqlCommand(strSQL, cnSQL)
            ' A Company or ItemId left as Nothing is sent as an empty string, so both parameters
            ' always carry a value.
            cmdSQL.Parameters.AddWithValue("@Company", If(mstrCompany, String.Empty))
            cmdSQL.Parameters.AddWithValue("@ItemID", If(mstrItemId, String.Empty))
            daQuery = New SqlDataAdapter
            dsQuery = New DataSet("dsLookup")
            daQuery.SelectCommand = cmdSQL
            daQuery.Fill(dsQuery, "Lookup")
            ' Zero rows and more than one row both count as not found. Several rows can occur, for
            ' example, when more than one 'SA' module row joins to the same item.
            If dsQuery.Tables(0).Rows.Count = 1 Then
                drRow = dsQuery.Tables(0).Rows(0)
                If Not drRow.IsNull("STATUS") Then mstrStatus = drRow("STATUS") Else mstrStatus = ""
                mstrSalesUom = drRow("SALES_UOM")
                ' A NULL description leaves the previous value in place. So an item without a
                ' sales module row shows the description of whatever item this object loaded
                ' before it.
                If Not drRow.IsNull("DESCRIPTION") Then mstrSalesDescription = drRow("DESCRIPTION")
                mblnNonExistentItem = False
                blnReturn = True
            End If
            daQuery = Nothing
            dsQuery = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try

        ' Runs after a successful lookup and after a caught error alike, so the connection opened
        ' above is closed either way.
        cnSQL.Close()

        Return blnReturn

    End Function

    Public Property ConnectString() As String
        Get
            Return mstrConnectString
        End Get
        Set(ByVal Value As String)
            mstrConnectString = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property ItemId() As String
        Get
            Return mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return mstrStatus
        End Get
    End Property

    Public ReadOnly Property SalesUom() As String
        Get
            Return mstrSalesUom
        End Get
    End Property

    Public Property SalesDescription() As String
        Get
            Return mstrSalesDescription
        End Get
        Set(ByVal Value As String)
            mstrSalesDescription = Value
        End Set
    End Property

    Public Property NonExistentItem() As Boolean
        Get
            Return mblnNonExistentItem
        End Get
        Set(ByVal Value As Boolean)
            mblnNonExistentItem = Value
        End Set
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
    End Property

End Class
