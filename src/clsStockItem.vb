' Loads one stock item's description, status, price, stock figures, mass, units of measure and
' quarantined quantity for a company in a single query, and can test whether an item ID exists.
' Callers set ConnectString, Company and ItemID, then call Retrieve. The read-only properties hold
' what the last successful load copied, and they keep earlier values when a load fails. Each
' public method opens its own connection inside a Using block and reports any failure, including
' exceptions, only as a False result.
Imports System.Data.SqlClient

Public Class clsStockItem

    Private mstrConnectString As String
    Private mstrCompany As String
    Private mstrItemID As String
    Private mstrDescription As String
    Private mstrStatus As String
    Private mdblAveragePrice As Double
    Private mdblTotalStock As Double
    Private mdblFreeOnSite As Double
    Private mstrUOMsymbolST As String
    Private mstrUOMnameST As String
    Private mdblConvFactorST As Double
    Private mstrUOMsymbolPU As String
    Private mstrUOMnamePU As String
    Private mdblConvFactorPU As Double
    Private mdblMass As Double
    Private mdblStockInQuarantine As Double

    ''' <summary>
    ''' Succeeds only when exactly one row comes back. Zero or several rows leave every field as it
    ''' was and return False.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False

        Try

            Dim strSQL As String
            Dim cmdSQL As SqlCommand
            Dim daQuery As SqlDataAdapter
            Dim dsQuery As DataSet
            Dim drRow As DataRow

            Using cnSQL As New SqlConnection
            cnSQL.ConnectionString = mstrConnectString
            cnSQL.Open()

            strSQL = "SELECT MI.DESCRIPTION," & vbCrLf
            strSQL = strSQL & " I.STATUS," & vbCrLf
            strSQL = strSQL & " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
            strSQL = strSQL & " ISNULL(I.TOTAL_STOCK,0) AS TOTAL_STOCK," & vbCrLf
            ' FREE_ON_SITE subtracts customer orders and project and works allocations from total
            ' stock, with each NULL counting as 0. For example, 100 - 20 - 10 - 5 gives 65. The
            ' result goes negative when allocations exceed stock.
            strSQL = strSQL & " ISNULL(I.TOTAL_STOCK,0)" & vbCrLf
            strSQL = strSQL & " - ISNULL(I.ON_ORDER_FROM_CUSTOMER,0)" & vbCrLf
            strSQL = strSQL & " - ISNULL(I.ALLOC_TO_PROJECTS,0)" & vbCrLf
            strSQL = strSQL & " - ISNULL(I.ALLOC_TO_WORKS,0) AS FREE_ON_SITE," & vbCrLf
            strSQL = strSQL & " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
            strSQL = strSQL & " ISNULL(I.MASS_PER_BASE_UNIT,0) AS MASS," & vbCrLf
            strSQL = strSQL & " UST.SYMBOL AS UOM_SYMBOL_ST," & vbCrLf
            strSQL = strSQL & " UST.DESCRIPTION AS UOM_NAME_ST," & vbCrLf
            strSQL = strSQL & " UST.CONV_FACTOR AS CONV_FACTOR_ST," & vbCrLf
            ' The purchase unit comes from a LEFT JOIN, so an item without one gets 'NA' for
            ' symbol and name and a conversion factor of 1 rather than NULL.
            strSQL = strSQL & " ISNULL(UPU.SYMBOL,'NA') AS UOM_SYMBOL_PU," & vbCrLf
            strSQL = strSQL & " ISNULL(UPU.DESCRIPTION,'NA') AS UOM_NAME_PU," & vbCrLf
            strSQL = strSQL & " ISNULL(UPU.CONV_FACTOR,1) AS CONV_FACTOR_PU," & vbCrLf
            ' Get total in quarantine locations...
            strSQL = strSQL & " (SELECT ISNULL((SELECT SUM(QUANTITY)" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.STOCK_BALANCE" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND STOCK_LOCATION IN" & vbCrLf
            ' Only locations flagged as quarantine ('Y') that also count as free stock ('Y' or
            ' unset) contribute. The outer ISNULL turns the case of no balance rows into 0.
            ' Because the filter fixes one item, GROUP BY yields at most one sum.
            strSQL = strSQL & " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS WHERE ISNULL(QUARANTINE_LOCATION,'N') = 'Y' AND ISNULL(FREE_STOCK,'Y') = 'Y')" & vbCrLf
            strSQL = strSQL & " GROUP BY ITEM_ID),0)) AS STOCK_IN_QUARANTINE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbCrLf
            strSQL = strSQL & " ON I.COMPANY = MI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = MI.ITEM_ID" & vbCrLf
            ' The stock-keeping unit is an INNER JOIN, so an item whose SKU_UNITS has no matching
            ' unit row returns nothing and Retrieve fails.
            strSQL = strSQL & " INNER JOIN DSDBA.UNITS_OF_MEASURE UST" & vbCrLf
            strSQL = strSQL & " ON I.SKU_UNITS = UST.UOM_CODE" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = MI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " LEFT JOIN DSDBA.UNITS_OF_MEASURE UPU" & vbCrLf
            strSQL = strSQL & " ON I.PURCH_UOM = UPU.UOM_CODE" & vbCrLf
            strSQL = strSQL & " WHERE I.COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = @ItemID"
            ' Non-stock items and items without an 'ST' module row are excluded, so Retrieve
            ' returns False for them even though the item exists.
            strSQL = strSQL & " AND I.STOCK_ITEM = 'Y'"
            strSQL = strSQL & " AND MI.MODULE = 'ST'"

            cmdSQL = New SqlCommand(strSQL, cnSQL)
            ' Null inputs are sent as empty strings rather than as parameters without a value.
            cmdSQL.Parameters.AddWithValue("@Company", If(mstrCompany, String.Empty))
            cmdSQL.Parameters.AddWithValue("@ItemID", If(mstrItemID, String.Empty))
            daQuery = New SqlDataAdapter
            dsQuery = New DataSet("dsLookup")
            daQuery.SelectCommand = cmdSQL
            daQuery.Fill(dsQuery, "Lookup")
            If dsQuery.Tables(0).Rows.Count = 1 Then
                drRow = dsQuery.Tables(0).Rows(0)
                ' Each column is copied only when it is not NULL, so a NULL leaves the previous
                ' field value in place.
                If Not drRow.IsNull("DESCRIPTION") Then mstrDescription = drRow("DESCRIPTION")
                ' STATUS has no null check. A NULL value cannot be converted to the String field,
                ' so it throws and Retrieve returns False after Description has already been
                ' updated.
                mstrStatus = drRow("STATUS")
                If Not drRow.IsNull("AVERAGE_PRICE") Then mdblAveragePrice = drRow("AVERAGE_PRICE")
                If Not drRow.IsNull("MASS") Then mdblMass = drRow("MASS")
                If Not drRow.IsNull("TOTAL_STOCK") Then mdblTotalStock = drRow("TOTAL_STOCK")
                If Not drRow.IsNull("FREE_ON_SITE") Then mdblFreeOnSite = drRow("FREE_ON_SITE")
                If Not drRow.IsNull("UOM_SYMBOL_ST") Then mstrUOMsymbolST = drRow("UOM_SYMBOL_ST")
                If Not drRow.IsNull("UOM_NAME_ST") Then mstrUOMnameST = drRow("UOM_NAME_ST")
                If Not drRow.IsNull("CONV_FACTOR_ST") Then mdblConvFactorST = drRow("CONV_FACTOR_ST")
                If Not drRow.IsNull("UOM_SYMBOL_PU") Then mstrUOMsymbolPU = drRow("UOM_SYMBOL_PU")
                If Not drRow.IsNull("UOM_NAME_PU") Then mstrUOMnamePU = drRow("UOM_NAME_PU")
                If Not drRow.IsNull("CONV_FACTOR_PU") Then mdblConvFactorPU = drRow("CONV_FACTOR_PU")
                If Not drRow.IsNull("STOCK_IN_QUARANTINE") Then mdblStockInQuarantine = drRow("STOCK_IN_QUARANTINE")
                blnReturn = True
            End If
            daQuery = Nothing
            dsQuery = Nothing

            cnSQL.Close()
            End Using

        Catch ex As Exception

        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Returns True only for exactly one ITEMS row matching the ID and the Company property. No
    ''' match, duplicates or a database error all give False, so absence cannot be told apart from a
    ''' failed lookup. Unlike Retrieve it applies no STOCK_ITEM or module filter, so non-stock items
    ''' count as existing.
    ''' </summary>
    Public Function AlreadyExists(ByVal strItemID As String) As Boolean

        Dim blnReturn As Boolean = False

        Try

            Dim strSQL As String
            Dim cmdSQL As SqlCommand
            Dim daQuery As SqlDataAdapter
            Dim dsQuery As DataSet

            Using cnSQL As New SqlConnection
            cnSQL.ConnectionString = mstrConnectString
            cnSQL.Open()

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND COMPANY = @Company" & vbCrLf

            cmdSQL = New SqlCommand(strSQL, cnSQL)
            ' The ID comes from the argument, not from the ItemID property.
            cmdSQL.Parameters.AddWithValue("@ItemID", If(strItemID, String.Empty))
            cmdSQL.Parameters.AddWithValue("@Company", If(mstrCompany, String.Empty))
            daQuery = New SqlDataAdapter
            dsQuery = New DataSet("dsLookup")
            daQuery.SelectCommand = cmdSQL
            daQuery.Fill(dsQuery, "Lookup")
            If dsQuery.Tables(0).Rows.Count = 1 Then
                blnReturn = True
            End If
            daQuery = Nothing
            dsQuery = Nothing

            cnSQL.Close()
            End Using

        Catch ex As Exception

        End Try

        Return blnReturn

    End Function

    Public Property ConnectString() As String
        Set(ByVal Value As String)
            mstrConnectString = Value
        End Set
        Get
            Return mstrConnectString
        End Get
    End Property

    Public Property Company() As String
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
        Get
            Return mstrCompany
        End Get
    End Property

    Public Property ItemID() As String
        Set(ByVal Value As String)
            mstrItemID = Value
        End Set
        Get
            Return mstrItemID
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return mstrDescription
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return mstrStatus
        End Get
    End Property

    ''' <summary>
    ''' Returned unrounded; clsGooeyReplacement rounds it to four decimals when copying.
    ''' </summary>
    Public ReadOnly Property AveragePrice() As Double
        Get
            Return (mdblAveragePrice)
        End Get
    End Property

    Public ReadOnly Property TotalStock() As Double
        Get
            Return (mdblTotalStock)
        End Get
    End Property

    Public ReadOnly Property FreeOnSite() As Double
        Get
            Return (mdblFreeOnSite)
        End Get
    End Property

    ''' <summary>
    ''' The ST properties describe the stock-keeping unit from the inner join. The PU properties
    ''' describe the purchase unit, which defaults to 'NA' and 1.
    ''' </summary>
    Public ReadOnly Property UOMsymbolST() As String
        Get
            Return mstrUOMsymbolST
        End Get
    End Property

    Public ReadOnly Property UOMnameST() As String
        Get
            Return mstrUOMnameST
        End Get
    End Property

    ''' <summary>
    ''' A NULL CONV_FACTOR in the unit table leaves this at its earlier value, which is 0 on a new
    ''' instance.
    ''' </summary>
    Public ReadOnly Property ConvFactorST() As Double
        Get
            Return (mdblConvFactorST)
        End Get
    End Property

    Public ReadOnly Property UOMsymbolPU() As String
        Get
            Return mstrUOMsymbolPU
        End Get
    End Property

    Public ReadOnly Property UOMnamePU() As String
        Get
            Return mstrUOMnamePU
        End Get
    End Property

    Public ReadOnly Property ConvFactorPU() As Double
        Get
            Return (mdblConvFactorPU)
        End Get
    End Property

    ''' <summary>
    ''' Comes from MASS_PER_BASE_UNIT, with NULL read as 0.
    ''' </summary>
    Public ReadOnly Property Mass() As Double
        Get
            Return (mdblMass)
        End Get
    End Property

    ''' <summary>
    ''' Holds the summed quarantine balance, 0 when the item has no such balances.
    ''' </summary>
    Public ReadOnly Property StockInQuarantine() As Double
        Get
            Return mdblStockInQuarantine
        End Get
    End Property

End Class
