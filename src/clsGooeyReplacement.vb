' Looks up an original item and a substitute item for one company and exposes their details as
' read-only properties. Callers set ConnectString, Company, OriginalItem and SubstituteItem first,
' then call Retrieve. Retrieve reads the original item's amount and description with its own
' query, then gets the substitute's stock, price and mass through clsStockItem. Retrieve returns
' True only when both steps succeed, and a failure in the first step skips the second. Results
' stay in the private fields between calls, so when a later lookup finds nothing, values from an
' earlier Retrieve remain visible.
Imports System.Data.SqlClient

Public Class clsGooeyReplacement

    Private mstrConnectString As String
    Private mstrCompany As String
    Private mstrOriginalItem As String
    Private mstrSubstituteItem As String
    Private mstrOriginalName As String
    Private mdblOriginalAmount As Double
    Private mstrSubstituteName As String
    Private mdblSubstituteMass As Double
    Private mdblSubstituteCost As Double
    Private mdblTotalStock As Double
    Private mdblFreeOnSite As Double

    ''' <summary>
    ''' The steps run in order: GetSubstituteItemData runs only after GetOriginalItemData returns
    ''' True. On False the caller cannot tell which step failed, and the substitute fields may still
    ''' hold older data.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False

        If GetOriginalItemData() = True Then

            If GetSubstituteItemData() = True Then

                blnReturn = True

            End If

        End If

        Return blnReturn

    End Function

    Private Function GetOriginalItemData() As Boolean

        Dim blnReturn As Boolean = False

        Dim cnSQL As New SqlConnection
        Dim strSQL As String
        Dim cmdSQL As SqlCommand
        Dim daQuery As SqlDataAdapter
        Dim dsQuery As DataSet
        Dim ctr As Integer
        Dim drRow As DataRow

        Try

            ' AMOUNT comes from a text column cast to integer, with NULL treated as 0. Text that
            ' SQL Server cannot convert raises an error, and the empty Catch turns that into a
            ' False result. Only the 'ST' module row of MODULE_ITEMS supplies the description.
            strSQL = "SELECT CAST(ISNULL(I.TEXT_FIELD_5,0) AS INTEGER) AS 'AMOUNT'," & vbCrLf
            strSQL = strSQL & " MI.DESCRIPTION" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbCrLf
            strSQL = strSQL & " ON I.COMPANY = MI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = MI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " WHERE I.COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND MI.MODULE = 'ST'"

            ' Open a database connection
            cnSQL.ConnectionString = mstrConnectString
            cnSQL.Open()

            cmdSQL = New SqlCommand(strSQL, cnSQL)
            ' Nothing is replaced by an empty string so each parameter carries a string value. An
            ' unset company or item then matches only rows whose key is empty.
            cmdSQL.Parameters.AddWithValue("@Company", If(mstrCompany, String.Empty))
            cmdSQL.Parameters.AddWithValue("@ItemID", If(mstrOriginalItem, String.Empty))
            daQuery = New SqlDataAdapter
            dsQuery = New DataSet("dsLookup")
            daQuery.SelectCommand = cmdSQL
            daQuery.Fill(dsQuery, "Lookup")
            ' There is no row count check. With zero matches the loop is skipped, the method still
            ' returns True, and the original name and amount stay unchanged. With several matches
            ' the last row's values are the ones kept.
            For ctr = 0 To dsQuery.Tables(0).Rows.Count - 1
                drRow = dsQuery.Tables(0).Rows(ctr)
                mdblOriginalAmount = drRow("AMOUNT")
                mstrOriginalName = drRow("DESCRIPTION")
            Next
            daQuery = Nothing
            dsQuery = Nothing

            blnReturn = True

        Catch ex As Exception

        Finally
            ' Disposing in Finally closes the connection whether the query succeeded or threw.
            cnSQL.Dispose()
        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Copies the substitute's description, stock figures, average price and mass from a
    ''' clsStockItem lookup. Any exception, including one raised while copying, is swallowed and
    ''' yields False.
    ''' </summary>
    Private Function GetSubstituteItemData() As Boolean

        Dim blnReturn As Boolean = False

        Dim cnSQL As New SqlConnection

        Try
            ' clsStockItem needs its connection string, company and item set before its Retrieve
            ' is called.
            Dim objStockItem As New clsStockItem
            objStockItem.ConnectString = mstrConnectString
            objStockItem.Company = mstrCompany
            objStockItem.ItemID = mstrSubstituteItem
            ' When the stock item lookup fails, the fields keep their earlier values and this
            ' method returns False, so Retrieve reports failure.
            If objStockItem.Retrieve = True Then
                mstrSubstituteName = objStockItem.Description
                mdblTotalStock = objStockItem.TotalStock
                mdblFreeOnSite = objStockItem.FreeOnSite
                ' Price and mass are rounded to four decimals, so 12.345678 becomes 12.3457. The
                ' stock figures are copied unrounded.
                mdblSubstituteCost = Math.Round(objStockItem.AveragePrice, 4)
                mdblSubstituteMass = Math.Round(objStockItem.Mass, 4)
                blnReturn = True
            End If
            objStockItem = Nothing

            ' Close the database connection
            cnSQL.Close()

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

    Public Property OriginalItem() As String
        Set(ByVal Value As String)
            mstrOriginalItem = Value
        End Set
        Get
            Return mstrOriginalItem
        End Get
    End Property

    Public Property SubstituteItem() As String
        Set(ByVal Value As String)
            mstrSubstituteItem = Value
        End Set
        Get
            Return mstrSubstituteItem
        End Get
    End Property

    Public ReadOnly Property OriginalName() As String
        Get
            Return mstrOriginalName
        End Get
    End Property

    ''' <summary>
    ''' Holds the integer from TEXT_FIELD_5 as a Double. It is 0 when that column is NULL and is
    ''' refreshed only when a matching row exists.
    ''' </summary>
    Public ReadOnly Property OriginalAmount() As Double
        Get
            Return mdblOriginalAmount
        End Get
    End Property

    Public ReadOnly Property SubstituteName() As String
        Get
            Return mstrSubstituteName
        End Get
    End Property

    Public ReadOnly Property SubstituteMass() As Double
        Get
            Return mdblSubstituteMass
        End Get
    End Property

    Public ReadOnly Property SubstituteCost() As Double
        Get
            Return mdblSubstituteCost
        End Get
    End Property

    ''' <summary>
    ''' TotalStock and FreeOnSite are copied as clsStockItem computed them, so FreeOnSite is total
    ''' stock less customer orders and project and works allocations.
    ''' </summary>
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

End Class
