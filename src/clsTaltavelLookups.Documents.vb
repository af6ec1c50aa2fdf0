' Reads sales-document data from the DSDBA.DOCUMENTS, DOCUMENT_ITEMS and DOCUMENT_XREF tables for
' the shared clsTaltavelLookups class. Each public method opens its own SqlConnection from
' dl.ConnectString, builds the SQL text, binds every caller value as a parameter, fills a DataSet
' named "dsLookup" and closes the connection before it returns. The four private helpers at the
' top work as a set: a comma-separated list of document types is split into values, turned into
' numbered placeholders for an IN clause, and bound under the same numbered names. Column names
' supplied by callers are bracket-quoted instead of being bound as parameters. The methods with an
' empty Catch return their default value when the query fails, while the methods with only Finally
' or no handler pass the exception to the caller.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports FenbeNix.Net

Partial Public Class clsTaltavelLookups

    ''' <summary>
    ''' Turns text such as "('SO', 'IN')" into the list SO, IN. It trims the text, strips one pair
    ''' of outer parentheses, splits on every comma, and removes one pair of single quotes from each
    ''' trimmed item, turning a doubled quote back into a single one, so 'O''B' becomes O'B. Items
    ''' without quotes are kept as trimmed text. An empty body such as "()" still yields one empty
    ''' string, so the list is never empty.
    ''' </summary>
    Private Shared Function SplitLookupInList(strList As String) As List(Of String)
        Dim lstValues As New List(Of String)
        Dim strBody As String = strList.Trim()
        If strBody.StartsWith("(") AndAlso strBody.EndsWith(")") Then
            strBody = strBody.Substring(1, strBody.Length - 2)
        End If
        For Each strItem As String In strBody.Split(","c)
            Dim strValue As String = strItem.Trim()
            ' The length check stops a lone "'" from matching both StartsWith and EndsWith, which
            ' would make Substring(1, -1) throw.
            If strValue.Length >= 2 AndAlso strValue.StartsWith("'") AndAlso strValue.EndsWith("'") Then
                strValue = strValue.Substring(1, strValue.Length - 2).Replace("''", "'")
            End If
            lstValues.Add(strValue)
        Next
        Return lstValues
    End Function

    Private Shared Function LookupInListPlaceholders(strPrefix As String, intCount As Integer) As String
        Dim lstNames As New List(Of String)
        For i As Integer = 0 To intCount - 1
            lstNames.Add(strPrefix & i.ToString())
        Next
        Return "(" & String.Join(",", lstNames) & ")"
    End Function

    ''' <summary>
    ''' Binds each value under prefix plus its zero-based index, in the same order that
    ''' LookupInListPlaceholders wrote them. A Nothing list adds nothing, which matches the callers
    ''' that add no IN clause when no type list was given.
    ''' </summary>
    Private Shared Sub AddLookupInListValues(objCommand As SqlCommand, strPrefix As String, lstValues As List(Of String))
        If lstValues Is Nothing Then Return
        For i As Integer = 0 To lstValues.Count - 1
            objCommand.Parameters.AddWithValue(strPrefix & i.ToString(), lstValues(i))
        Next
    End Sub

    ''' <summary>
    ''' Wraps a caller-supplied column name as a bracketed SQL Server identifier and doubles any
    ''' "]", so "a]b" becomes "[a]]b]". Nothing becomes "[]".
    ''' </summary>
    Private Shared Function QuoteLookupColumnName(strName As String) As String
        Return "[" & If(strName, "").Replace("]", "]]") & "]"
    End Function


    ''' <summary>
    ''' Returns an adapter whose SelectCommand reads one document's header row, but it does not run
    ''' the query itself. The caller must call Fill, and SqlDataAdapter.Fill opens the closed
    ''' connection and closes it again, so the adapter still works after the Close below. The
    ''' document is matched on DOCUMENT_NO alone, with no company filter.
    ''' </summary>
    Public Shared Function GetDocumentAsAdapter(dl As clsDatabaseLogon, strDocumentNo As String, blnUseDocRefOnVD As Boolean,
                                                Optional strDocumentTypes As String = "") As SqlDataAdapter
        Dim objDA As SqlDataAdapter = Nothing
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim SQL As String
        Dim blnElecDocs As Boolean

        ' When ssFieldExists returns True, the real ELECTRONIC_DOC_TAG column is selected.
        ' Otherwise an empty-string column with the same name is selected, so callers always find
        ' that column in the result.
        blnElecDocs = ssFieldExists(dl, "dsdba.documents", "ELECTRONIC_DOC_TAG")

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()

        SQL = "SELECT D.DOCUMENT_NO," & vbNewLine
        ' Both branches alias the chosen reference column as REFERENCE, and a NULL shows as the
        ' text [BLANK].
        If blnUseDocRefOnVD Then
            SQL = SQL & " ISNULL(D.REFERENCE,'[BLANK]') AS REFERENCE," & vbNewLine
        Else
            SQL = SQL & " ISNULL(D.REFERENCE_1,'[BLANK]') AS REFERENCE," & vbNewLine
        End If
        SQL = SQL & " D.DOCUMENT_TITLE," & vbNewLine
        SQL = SQL & " D.DOCUMENT_TYPE," & vbNewLine
        SQL = SQL & " DSD.DESCRIPTION AS STATUS_NAME," & vbNewLine
        SQL = SQL & " ISNULL(DSI.DESCRIPTION,'') AS INV_STATUS_NAME," & vbNewLine
        SQL = SQL & " D.DOCUMENT_DATE," & vbNewLine
        SQL = SQL & " D.DELIVERY_DATE," & vbNewLine
        SQL = SQL & " A.TITLE AS ACCOUNT_TITLE," & vbNewLine
        SQL = SQL & " ISNULL(D.COPIES_PRINTED,0) AS COPIES_PRINTED," & vbNewLine
        SQL = SQL & " ISNULL(D.DELIVERY_REFERENCE,'') AS DELIVERY_REFERENCE," & vbNewLine
        SQL = SQL & " D.HOME_NET_VALUE," & vbNewLine
        SQL = SQL & " D.DOCUMENT_CURRENCY," & vbNewLine
        SQL = SQL & " D.DOCUMENT_NET_VALUE," & vbNewLine
        If blnElecDocs Then
            SQL = SQL & " D.ELECTRONIC_DOC_TAG," & vbNewLine
        Else
            SQL = SQL & " '' AS ELECTRONIC_DOC_TAG," & vbNewLine
        End If
        SQL = SQL & " (SELECT SYMBOL FROM SQSDBA.M_CURRENCY WHERE CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_SYMBOL" & vbNewLine
        SQL = SQL & " FROM DSDBA.DOCUMENTS D" & vbNewLine
        SQL = SQL & " INNER JOIN DSDBA.DOC_STATUS DSD" & vbNewLine
        SQL = SQL & " ON D.STATUS = DSD.STATUS" & vbNewLine
        SQL = SQL & " LEFT JOIN DSDBA.DOC_STATUS DSI" & vbNewLine
        SQL = SQL & " ON D.INVOICE_STATUS = DSI.STATUS" & vbNewLine
        ' The account join depends on dl.DreamVersion. Above zero, it joins SQSDBA.M_ACCOUNT on
        ' ledger and account only. At zero or below, it joins DSDBA.ACCOUNTS and also matches
        ' company. Both are LEFT JOINs, so a missing account leaves ACCOUNT_TITLE NULL instead of
        ' dropping the document.
        If dl.DreamVersion > 0 Then
            SQL = SQL & " LEFT JOIN SQSDBA.M_ACCOUNT A" & vbNewLine
            SQL = SQL & " ON D.LEDGER = A.LEDGER" & vbNewLine
            SQL = SQL & " AND D.ACCOUNT = A.ACCOUNT" & vbNewLine
        Else
            SQL = SQL & " LEFT JOIN DSDBA.ACCOUNTS A" & vbNewLine
            SQL = SQL & " ON D.LEDGER = A.LEDGER" & vbNewLine
            SQL = SQL & " AND D.ACCOUNT = A.ACCOUNT" & vbNewLine
            SQL = SQL & " AND D.COMPANY = A.COMPANY" & vbNewLine
        End If
        SQL = SQL & " WHERE D.DOCUMENT_NO = @DocumentNo"
        Dim lstDocTypes As List(Of String) = Nothing
        ' In VB, Nothing = "" is True, so a Nothing type list also skips the IN clause and leaves
        ' lstDocTypes as Nothing. For example, "('SO','SI')" appends "AND D.DOCUMENT_TYPE IN
        ' (@DocType0,@DocType1)".
        If Not strDocumentTypes = "" Then
            lstDocTypes = SplitLookupInList(strDocumentTypes)
            SQL = SQL & " AND D.DOCUMENT_TYPE IN " & LookupInListPlaceholders("@DocType", lstDocTypes.Count) & vbNewLine
        End If

        objCommand = New SqlCommand(SQL, objCon)
        ' A Nothing document number is sent as an empty string so AddWithValue never gets a null
        ' value.
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        AddLookupInListValues(objCommand, "@DocType", lstDocTypes)
        Dim objAdapter As New SqlDataAdapter()
        objAdapter.SelectCommand = objCommand
        objDA = objAdapter
        objAdapter = Nothing
        objCon.Close()

        Return objDA
    End Function


    ''' <summary>
    ''' Lists DOCUMENT_NO and DOCUMENT_DATE, oldest first, for documents of one type and status
    ''' whose PARENT_DOCUMENT_NO is the given order, within dl.CompanyCode. It reports the row count
    ''' through intCount. If the query fails, the empty Catch leaves intCount unchanged and the
    ''' method returns Nothing. The Open happens before the Try, so a connection failure still
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function GetChildDocuments(dl As clsDatabaseLogon, strParentOrderNo As String, strChildDocType As String,
                                             strChildStatus As String, ByRef intCount As Integer) As DataTable
      
        Dim sSQL As String
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDT As DataTable = Nothing

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()

        Try
            sSQL = "SELECT DOCUMENT_NO," & vbNewLine
            sSQL = sSQL & " DOCUMENT_DATE" & vbNewLine
            sSQL = sSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
            sSQL = sSQL & " WHERE COMPANY = @Company" & vbNewLine
            sSQL = sSQL & " AND DOCUMENT_TYPE = @DocType" & vbNewLine
            ' There is no line break after @Status, but the next fragment starts with a space, so
            ' the SQL stays valid.
            sSQL = sSQL & " AND STATUS = @Status"
            sSQL = sSQL & " AND PARENT_DOCUMENT_NO = @ParentOrderNo" & vbNewLine
            sSQL = sSQL & " ORDER BY DOCUMENT_DATE"

            objCommand = New SqlCommand(sSQL, objCon)
            objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objCommand.Parameters.AddWithValue("@DocType", If(strChildDocType, ""))
            objCommand.Parameters.AddWithValue("@Status", If(strChildStatus, ""))
            objCommand.Parameters.AddWithValue("@ParentOrderNo", If(strParentOrderNo, ""))
            objAdapter = New SqlDataAdapter()
            objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")

            ' intCount is set only on success, so callers should seed it before the call if they
            ' read it after a failure.
            intCount = objDS.Tables(0).Rows.Count

            objDT = objDS.Tables(0)
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception
            '' Do Nothing
        End Try

        objCon.Close()

        Return objDT
    End Function


    ''' <summary>
    ''' Returns True only when exactly one DOCUMENTS row in dl.CompanyCode has this number and, if
    ''' given, one of the listed types. A count of 0, a count of 2 or more, or any exception
    ''' (including a failed Open, which is inside the Try here) gives False.
    ''' </summary>
    Public Shared Function CheckValidDocument(dl As clsDatabaseLogon, strDocument As String, Optional strDocTypes As String = "") As Boolean
        Dim blnOK As Boolean = False

        Dim SQL As String
        Dim objCon As New SqlConnection

        Try
            objCon.ConnectionString = dl.ConnectString
            objCon.Open()

            SQL = "SELECT COUNT(*)" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
            SQL = SQL & " WHERE COMPANY = @Company" & vbNewLine
            SQL = SQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            Dim lstDocTypes As List(Of String) = Nothing
            ' Same IN-list handling as GetDocumentAsAdapter: the list is split, a placeholder is
            ' written for each value, and each value is bound under the matching @DocTypeN name.
            If Not strDocTypes = "" Then
                lstDocTypes = SplitLookupInList(strDocTypes)
                SQL = SQL & " AND DOCUMENT_TYPE IN " & LookupInListPlaceholders("@DocType", lstDocTypes.Count) & vbNewLine
            End If

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
            AddLookupInListValues(objCommand, "@DocType", lstDocTypes)
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            Dim objDR As DataRow
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            objDR = objDS.Tables(0).Rows(0)
            ' COUNT(*) always returns exactly one row, so Rows(0) is safe here. The comparison
            ' relies on late binding between the boxed Integer and 1.
            If objDR(0) = 1 Then
                blnOK = True
            End If
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        Finally
            objCon.Close()
        End Try

        Return blnOK
    End Function

    ''' <summary>
    ''' Returns True when at least one item row on the document in dl.CompanyCode has PRICE of zero
    ''' or below. Failures give False, so an error reads the same as "no zero-value items".
    ''' </summary>
    Public Shared Function OrderHasZeroValueItems(dl As clsDatabaseLogon, strDocument As String) As Boolean
        Dim blnOK As Boolean = False

        Dim SQL As String
        Dim objCon As New SqlConnection

        Try
            objCon.ConnectionString = dl.ConnectString
            objCon.Open()

            SQL = "SELECT COUNT(*)"
            SQL = SQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            SQL = SQL & " WHERE COMPANY = @Company" & vbNewLine
            SQL = SQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            ' "<= 0" counts negative prices as well as zero. A NULL PRICE matches neither, so such
            ' rows are not counted.
            SQL = SQL & " AND PRICE <= 0"

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            Dim objDR As DataRow
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            objDR = objDS.Tables(0).Rows(0)
            If objDR(0) > 0 Then
                blnOK = True
            End If
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        Finally
            objCon.Close()
        End Try

        Return blnOK
    End Function

    ''' <summary>
    ''' Counts a document's item rows by returning the literal 'x' once per matching row and taking
    ''' the size of the filled table, instead of using COUNT(*). Any failure returns 0.
    ''' </summary>
    Public Shared Function GetOrderItemCount(dl As clsDatabaseLogon, strDocument As String, blnNonCanxOnly As Boolean) As Integer
        Dim intCount As Integer = 0

        Dim SQL As String
        Dim objCon As New SqlConnection

        Try
            objCon.ConnectionString = dl.ConnectString
            objCon.Open()

            SQL = "SELECT 'x'"
            SQL = SQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            SQL = SQL & " WHERE COMPANY = @Company" & vbNewLine
            SQL = SQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            ' When blnNonCanxOnly is set, items with STATUS 'ZZ' are left out of the count. The
            ' same 'ZZ' exclusion appears in the quantity and related-document queries below.
            If blnNonCanxOnly Then
                SQL = SQL & " AND STATUS <> 'ZZ'"
            End If

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            intCount = objDS.Tables(0).Rows.Count
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        Finally
            objCon.Close()
        End Try

        Return intCount
    End Function

    ''' <summary>
    ''' Sums DELIVERED_QUANTITY over every non-'ZZ' line of the given item on the document. Lines
    ''' where the item appears more than once are added together.
    ''' </summary>
    Public Shared Function GetItemDelyQtyOnDocument(dl As clsDatabaseLogon, strDocument As String, strItemID As String) As Double
        Dim dblQty As Double = 0.0

        Dim SQL As String
        Dim objCon As New SqlConnection

        Try
            objCon.ConnectionString = dl.ConnectString
            objCon.Open()

            ' The sum is wrapped in an outer SELECT ISNULL(...,0) so the query returns a row of 0
            ' even when no line matches (SUM over no rows is NULL). Rows(0) therefore exists
            ' whenever the query succeeds. Any exception leaves the result at 0.0.
            SQL = "SELECT ISNULL((SELECT SUM(ISNULL(DELIVERED_QUANTITY, 0))" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            SQL = SQL & " WHERE COMPANY = @Company" & vbNewLine
            SQL = SQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            SQL = SQL & " AND ITEM_ID = @ItemID" & vbNewLine
            SQL = SQL & " AND STATUS <> 'ZZ'),0)"

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
            objCommand.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            Dim objDR As DataRow
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            objDR = objDS.Tables(0).Rows(0)
            dblQty = objDR(0)
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        Finally
            objCon.Close()
        End Try

        Return dblQty
    End Function

    ''' <summary>
    ''' Same pattern as GetItemDelyQtyOnDocument, but it sums the ordered QUANTITY rather than the
    ''' delivered quantity. With lines of 5 and 3 and a cancelled 'ZZ' line of 2, it returns 8.
    ''' </summary>
    Public Shared Function GetItemQtyOnDocument(dl As clsDatabaseLogon, strDocument As String, strItemID As String) As Double
        Dim dblQty As Double = 0.0

        Dim SQL As String
        Dim objCon As New SqlConnection

        Try
            objCon.ConnectionString = dl.ConnectString
            objCon.Open()

            SQL = "SELECT ISNULL((SELECT SUM(ISNULL(QUANTITY, 0))" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            SQL = SQL & " WHERE COMPANY = @Company" & vbNewLine
            SQL = SQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            SQL = SQL & " AND ITEM_ID = @ItemID" & vbNewLine
            SQL = SQL & " AND STATUS <> 'ZZ'),0)"

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
            objCommand.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            Dim objDR As DataRow
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            objDR = objDS.Tables(0).Rows(0)
            dblQty = objDR(0)
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        Finally
            objCon.Close()
        End Try

        Return dblQty
    End Function

    ''' <summary>
    ''' Reads ACCOUNTING_DOC_NUM for a document number (any company) and splits it at "." into the
    ''' returned structure. The text left of the dot becomes strDocumentType, and the text right of
    ''' it is converted to an Int32 number. For example, "SI.1234" gives type SI and number 1234.
    ''' </summary>
    Public Shared Function GetPostedDocumentNumber(dl As clsDatabaseLogon, strTaltavelDocumentNo As String) As ssDreamDocument
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDR As DataRow
        Dim sSQL As String

        ' The defaults of "" and 0 are what callers get when the document is missing or its
        ' ACCOUNTING_DOC_NUM is NULL.
        Dim objDreamDocument As New ssDreamDocument
        objDreamDocument.strDocumentType = ""
        objDreamDocument.intDocumentNumber = 0

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT ACCOUNTING_DOC_NUM" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
        sSQL = sSQL & " WHERE DOCUMENT_NO = @DocumentNo"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strTaltavelDocumentNo, ""))
        objAdapter = New SqlDataAdapter()
        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        ' This Try has only a Finally, so a Fill error or a non-numeric right-hand part passed to
        ' Convert.ToInt32 still reaches the caller, but only after the connection is closed.
        Try
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count > 0 Then
                objDR = objDS.Tables(0).Rows(0)
                If Not objDR.IsNull(0) Then
                    objDreamDocument.strDocumentType = ssStrings.ssLeftOfChar(objDR(0), ".")
                    objDreamDocument.intDocumentNumber = Convert.ToInt32(ssStrings.ssRightOfChar(objDR(0), "."))
                End If
            End If
            objAdapter = Nothing
            objDS = Nothing
        Finally
            objCon.Close()
        End Try

        Return objDreamDocument
    End Function

    ''' <summary>
    ''' Does the reverse of GetPostedDocumentNumber. It finds the DOCUMENT_NO whose
    ''' ACCOUNTING_DOC_NUM equals the given text, such as "SI.1234", and returns "" when there is no
    ''' match or a NULL. If several documents share the number, only the first returned row is used.
    ''' Fill is not in a Try, so on an error the connection is not closed here.
    ''' </summary>
    Public Shared Function GetOriginalDocumentNoFromPostedDocumentNo(dl As clsDatabaseLogon, strPostedDocumentNo As String) As String
        Dim strOriginalDoc As String = ""
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDR As DataRow
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT DOCUMENT_NO" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
        sSQL = sSQL & " WHERE ACCOUNTING_DOC_NUM = @PostedDocumentNo"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@PostedDocumentNo", If(strPostedDocumentNo, ""))
        objAdapter = New SqlDataAdapter()
        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDS, "Lookup")
        If objDS.Tables(0).Rows.Count > 0 Then
            objDR = objDS.Tables(0).Rows(0)
            If Not objDR.IsNull(0) Then
                strOriginalDoc = objDR(0)
            End If
        End If
        objAdapter = Nothing
        objDS = Nothing
        objCon.Close()

        Return strOriginalDoc
    End Function

    ''' <summary>
    ''' Returns one column of a company document's header as text. The column is named at runtime by
    ''' strWhat and is bracket-quoted by QuoteLookupColumnName, because identifiers cannot be bound
    ''' as parameters. An unknown column name makes Fill throw, after which the Finally closes the
    ''' connection.
    ''' </summary>
    Public Shared Function GetDStringFromDocnum(dl As clsDatabaseLogon, strDocument As String, strWhat As String) As String
        Dim strValue As String
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDR As DataRow
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT D." & QuoteLookupColumnName(strWhat) & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS D" & vbNewLine
        sSQL = sSQL & " WHERE D.COMPANY = @Company"
        sSQL = sSQL & " AND D.DOCUMENT_NO = @DocumentNo"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
        objAdapter = New SqlDataAdapter()
        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        Try
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count > 0 Then
                objDR = objDS.Tables(0).Rows(0)
                ' Convert.ToString turns DBNull into "", so a NULL column and a missing document
                ' both come back as "".
                strValue = Convert.ToString(objDR(0))
            Else
                strValue = ""
            End If
            objAdapter = Nothing
            objDS = Nothing
        Finally
            objCon.Close()
        End Try

        Return strValue
    End Function

    Public Shared Function GetDNumberFromDocnum(dl As clsDatabaseLogon, strDocument As String, strWhat As String) As Double
        Dim dblValue As Double
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDR As DataRow
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT D." & QuoteLookupColumnName(strWhat) & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS D" & vbNewLine
        sSQL = sSQL & " WHERE D.COMPANY = @Company"
        sSQL = sSQL & " AND D.DOCUMENT_NO = @DocumentNo"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
        objAdapter = New SqlDataAdapter()
        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        Try
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count > 0 Then
                objDR = objDS.Tables(0).Rows(0)
                dblValue = If(objDR.IsNull(0), 0.0, Convert.ToDouble(objDR(0)))
            Else
                dblValue = 0.0
            End If
            objAdapter = Nothing
            objDS = Nothing
        Finally
            objCon.Close()
        End Try

        Return dblValue
    End Function

    ''' <summary>
    ''' Reads a column named by strWhat from DOCUMENT_ITEMS, joined to its header on company and
    ''' document number. Only the first returned row is used and there is no ORDER BY, so for a
    ''' multi-line document the line it comes from is not fixed.
    ''' </summary>
    Public Shared Function GetDiStringFromDocnum(dl As clsDatabaseLogon, strDocument As String, strWhat As String) As String
        Dim strValue As String
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDR As DataRow
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT DI." & QuoteLookupColumnName(strWhat) & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS D," & vbNewLine
        sSQL = sSQL & " DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
        sSQL = sSQL & " WHERE D.COMPANY = DI.COMPANY" & vbNewLine
        sSQL = sSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbNewLine
        sSQL = sSQL & " AND D.COMPANY = @Company"
        sSQL = sSQL & " AND D.DOCUMENT_NO = @DocumentNo"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocument, ""))
        objAdapter = New SqlDataAdapter()
        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        Try
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count > 0 Then
                objDR = objDS.Tables(0).Rows(0)
                strValue = Convert.ToString(objDR(0))
            Else
                strValue = ""
            End If
            objAdapter = Nothing
            objDS = Nothing
        Finally
            objCon.Close()
        End Try

        Return strValue
    End Function

    ''' <summary>
    ''' Finds the document number of the newest document (by DOCUMENT_DATE) of a type with
    ''' REFERENCE_1 equal to strRef1. It can optionally drop 'ZZ' status rows and limit to one
    ''' account, and returns "" when there is no match. It has no company filter, and ties on date
    ''' give whichever row SQL Server returns first.
    ''' </summary>
    Public Shared Function GetLastDocumentWithRef1(dl As clsDatabaseLogon, strType As String, strRef1 As String,
                                                   Optional blnExcCancelled As Boolean = False, Optional strAccount As String = "") As String
        Dim strDoc As String = ""
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objDR As DataRow
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT TOP 1 DOCUMENT_NO" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
        sSQL = sSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbNewLine
        sSQL = sSQL & " AND REFERENCE_1 = @Ref1" & vbNewLine
        If blnExcCancelled Then
            sSQL = sSQL & " AND STATUS <> 'ZZ'"
        End If
        ' A Nothing account compares equal to "" in VB, so it also skips the account filter.
        If Not strAccount = "" Then
            sSQL = sSQL & " AND ACCOUNT = @Account" & vbNewLine
        End If
        sSQL = sSQL & " ORDER BY DOCUMENT_DATE DESC" & vbNewLine
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@DocType", If(strType, ""))
        objCommand.Parameters.AddWithValue("@Ref1", If(strRef1, ""))
        ' @Account is bound even when the SQL does not reference it. SqlCommand accepts parameters
        ' that go unused.
        objCommand.Parameters.AddWithValue("@Account", If(strAccount, ""))
        objAdapter = New SqlDataAdapter()
        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDS, "Lookup")
        If objDS.Tables(0).Rows.Count > 0 Then
            objDR = objDS.Tables(0).Rows(0)
            strDoc = objDR(0)
        End If
        objAdapter = Nothing
        objDS = Nothing
        objCon.Close()

        Return strDoc
    End Function

    ''' <summary>
    ''' Returns every DOCUMENT_NO of the given type that shares REFERENCE_1, in the "Lookup" table
    ''' of a DataSet. It returns Nothing rather than an empty DataSet when nothing matches, so
    ''' callers must test for Nothing before reading Tables(0).
    ''' </summary>
    Public Shared Function GetRelatedDocsRef1(dl As clsDatabaseLogon, strRef1 As String, strDocType As String) As DataSet
        Dim objRet As DataSet = Nothing
        Dim objDS As DataSet
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT DOCUMENT_NO" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
        sSQL = sSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbNewLine
        sSQL = sSQL & " AND REFERENCE_1 = @Ref1"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@DocType", If(strDocType, ""))
        objCommand.Parameters.AddWithValue("@Ref1", If(strRef1, ""))
        objAdapter = New SqlDataAdapter()

        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDS, "Lookup")
        If objDS.Tables(0).Rows.Count > 0 Then
            objRet = objDS
        End If
        objAdapter = Nothing
        objDS = Nothing
        objCon.Close()

        Return objRet
    End Function

    ''' <summary>
    ''' Finds the latest date linked to strOrigDoc from two sources. One is its child documents by
    ''' PARENT_DOCUMENT_NO. The other is non-'ZZ' documents of strDocType in the lowest XREF match
    ''' group in which strOrigDoc appears as strRelatedType. Dim As Date = Nothing gives
    ''' Date.MinValue, and that value is returned when nothing is found or the query fails.
    ''' </summary>
    Public Shared Function GetLatestRelatedDocDate(dl As clsDatabaseLogon, strOrigDoc As String, strDocType As String, strRelatedType As String) As Date
        Dim dtRet As Date = Nothing
        Dim SQL As String
        Dim objCon As New SqlConnection

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()

        Try
            SQL = "SELECT TOP 1 DOCUMENT_DATE" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
            SQL = SQL & " WHERE PARENT_DOCUMENT_NO = @OrigDoc" & vbNewLine
            SQL = SQL & " AND DOCUMENT_DATE = (SELECT MAX(DOCUMENT_DATE) FROM DSDBA.DOCUMENTS WHERE PARENT_DOCUMENT_NO = @OrigDoc)" & vbNewLine
            ' UNION drops duplicate rows, so the result is one row only when both branches return
            ' the same date or only one branch finds anything. Dates of, for example, 1 May and 3
            ' May give two rows, and the Count = 1 test below then returns the default Date.
            SQL = SQL & " UNION" & vbNewLine
            SQL = SQL & " SELECT TOP 1 D.DOCUMENT_DATE" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENT_XREF X" & vbNewLine
            SQL = SQL & " INNER JOIN DSDBA.DOCUMENTS D" & vbNewLine
            SQL = SQL & " ON D.DOCUMENT_NO = X.DOCUMENT_NO" & vbNewLine
            SQL = SQL & " WHERE D.DOCUMENT_TYPE = @DocType" & vbNewLine
            SQL = SQL & " AND X.MATCH_NO = (SELECT MIN(MATCH_NO)" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENT_XREF" & vbNewLine
            SQL = SQL & " WHERE DOCUMENT_NO = @OrigDoc" & vbNewLine
            SQL = SQL & " AND DOCUMENT_TYPE = @RelatedType)" & vbNewLine
            SQL = SQL & " AND D.STATUS <> 'ZZ'" & vbNewLine
            SQL = SQL & " ORDER BY DOCUMENT_DATE DESC"

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@OrigDoc", If(strOrigDoc, ""))
            objCommand.Parameters.AddWithValue("@DocType", If(strDocType, ""))
            objCommand.Parameters.AddWithValue("@RelatedType", If(strRelatedType, ""))
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            ' The cell is assigned to a Date variable by late binding. A NULL DOCUMENT_DATE would
            ' throw here and be swallowed by the empty Catch, leaving the default.
            If objDS.Tables(0).Rows.Count = 1 Then dtRet = objDS.Tables(0).Rows(0)(0)
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        End Try

        objCon.Close()

        Return dtRet
    End Function

    ''' <summary>
    ''' Returns the newest DOCUMENT_DATE among non-'ZZ' child documents of strDocType under
    ''' strOrigDoc that carry a line with ITEM_ID strOrigItem. It returns Date.MinValue when there
    ''' is no such document or the query fails.
    ''' </summary>
    Public Shared Function GetLatestRelatedDocItemDate(dl As clsDatabaseLogon, strOrigDoc As String, strOrigItem As String,
                                                       intOrigRIS As Integer, strDocType As String, strRelatedType As String) As Date
        Dim dtRet As Date = Nothing
        Dim SQL As String
        Dim objCon As New SqlConnection

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()

        Try
            SQL = "SELECT TOP 1 D.DOCUMENT_DATE" & vbNewLine
            SQL = SQL & " FROM DSDBA.DOCUMENTS D" & vbNewLine
            SQL = SQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
            SQL = SQL & " ON DI.COMPANY = D.COMPANY" & vbNewLine
            SQL = SQL & " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
            SQL = SQL & " WHERE D.PARENT_DOCUMENT_NO = @OrigDoc" & vbNewLine
            SQL = SQL & " AND DI.ITEM_ID = @OrigItem" & vbNewLine
            SQL = SQL & " AND D.DOCUMENT_TYPE = @DocType" & vbNewLine
            SQL = SQL & " AND D.STATUS <> 'ZZ'" & vbNewLine
            SQL = SQL & " ORDER BY D.DOCUMENT_DATE DESC"

            Dim objCommand As SqlCommand = New SqlCommand(SQL, objCon)
            objCommand.Parameters.AddWithValue("@OrigDoc", If(strOrigDoc, ""))
            objCommand.Parameters.AddWithValue("@OrigItem", If(strOrigItem, ""))
            objCommand.Parameters.AddWithValue("@DocType", If(strDocType, ""))
            Dim objAdapter As New SqlDataAdapter()
            Dim objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDS, "Lookup")
            ' TOP 1 limits the result to at most one row, so Count = 1 simply means "found".
            If objDS.Tables(0).Rows.Count = 1 Then dtRet = objDS.Tables(0).Rows(0)(0)
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception

        End Try

        objCon.Close()

        Return dtRet
    End Function

    ''' <summary>
    ''' Finds the document of strRelatedType that shares an XREF match group with the given
    ''' document. By default it uses the document's highest MATCH_NO. When blnReverseSearch is set,
    ''' it drops DESC and uses the lowest instead. For example, if match groups 4 and 9 both contain
    ''' the document, it searches group 9 normally and group 4 in reverse.
    ''' </summary>
    Public Shared Function GetRelatedDocument(dl As clsDatabaseLogon, strDocumentNo As String, strDocumentType As String,
                                              strRelatedType As String, Optional blnReverseSearch As Boolean = False) As String
        Dim strOrigDoc As String = ""
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()
        sSQL = "SELECT DOCUMENT_NO" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENT_XREF" & vbNewLine
        sSQL = sSQL & " WHERE MATCH_NO = (SELECT TOP 1 MATCH_NO" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENT_XREF" & vbNewLine
        sSQL = sSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
        sSQL = sSQL & " AND DOCUMENT_TYPE = @DocType" & vbNewLine
        sSQL = sSQL & " ORDER BY MATCH_NO" & vbNewLine
        If Not blnReverseSearch Then
            sSQL = sSQL & " DESC" & vbNewLine
        End If
        sSQL = sSQL & " )" & vbNewLine
        sSQL = sSQL & " AND DOCUMENT_TYPE = @RelatedType"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        objCommand.Parameters.AddWithValue("@DocType", If(strDocumentType, ""))
        objCommand.Parameters.AddWithValue("@RelatedType", If(strRelatedType, ""))
        objAdapter = New SqlDataAdapter()

        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDS, "Lookup")
        ' A value is returned only when exactly one document of the related type is in that group.
        ' Zero matches or several matches both give "".
        If objDS.Tables(0).Rows.Count = 1 Then
            strOrigDoc = objDS.Tables(0).Rows(0)(0)
        End If
        objAdapter = Nothing
        objDS = Nothing
        objCon.Close()

        Return strOrigDoc
    End Function

    ''' <summary>
    ''' Lists related documents of strRelatedType that have status 'UA' or 'UO', taken from the
    ''' lowest XREF match group containing the given document. It returns Nothing instead of an
    ''' empty table when there are none. Column 0 is DOCUMENT_NO. Column 1 has no name and holds the
    ''' ELECTRONIC_DOCUMENT flag, defaulting to 'N'.
    ''' </summary>
    Public Shared Function GetRelatedUnauthorisedDocuments(dl As clsDatabaseLogon, strDocumentNo As String,
                                                           strDocumentType As String, strRelatedType As String) As DataTable
        Dim objDT As DataTable = Nothing
        Dim objCon As New SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim sSQL As String

        objCon.ConnectionString = dl.ConnectString
        objCon.Open()

        sSQL = "SELECT X1.DOCUMENT_NO," & vbNewLine
        ' If ssFieldExists returns False, the literal 'N' takes the column's place, so the table
        ' always has two columns for callers that read by position.
        If ssFieldExists(dl, "dsdba.documents", "ELECTRONIC_DOCUMENT") Then
            sSQL = sSQL & " ISNULL(D.ELECTRONIC_DOCUMENT,'N')" & vbNewLine
        Else
            sSQL = sSQL & " 'N'" & vbNewLine
        End If
        sSQL = sSQL & " FROM DSDBA.DOCUMENT_XREF X1" & vbNewLine
        sSQL = sSQL & " INNER JOIN DSDBA.DOCUMENTS D" & vbNewLine
        sSQL = sSQL & " ON D.DOCUMENT_NO = X1.DOCUMENT_NO" & vbNewLine
        ' Unlike GetRelatedDocument, the ORDER BY here has no DESC, so the lowest MATCH_NO is
        ' always used.
        sSQL = sSQL & " WHERE X1.MATCH_NO = (" & vbNewLine
        sSQL = sSQL & " SELECT TOP 1 MATCH_NO" & vbNewLine
        sSQL = sSQL & " FROM DSDBA.DOCUMENT_XREF X2" & vbNewLine
        sSQL = sSQL & " WHERE X2.DOCUMENT_NO = @DocumentNo" & vbNewLine
        sSQL = sSQL & " AND X2.DOCUMENT_TYPE = @DocType" & vbNewLine
        sSQL = sSQL & " ORDER BY X2.MATCH_NO)" & vbNewLine
        sSQL = sSQL & " AND X1.DOCUMENT_TYPE = @RelatedType" & vbNewLine
        sSQL = sSQL & " AND D.STATUS IN ('UA','UO')"
        objCommand = New SqlCommand(sSQL, objCon)
        objCommand.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        objCommand.Parameters.AddWithValue("@DocType", If(strDocumentType, ""))
        objCommand.Parameters.AddWithValue("@RelatedType", If(strRelatedType, ""))
        objAdapter = New SqlDataAdapter()

        objDS = New DataSet("dsLookup")
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDS, "Lookup")
        If objDS.Tables(0).Rows.Count > 0 Then
            objDT = objDS.Tables(0)
        End If
        objAdapter = Nothing
        objDS = Nothing
        objCon.Close()

        Return objDT
    End Function


End Class
