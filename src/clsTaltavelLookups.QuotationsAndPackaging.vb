' Shared read-only lookups against quotation, packaging, document-reference and report tables.
' Each database method opens its own SqlConnection from the clsDatabaseLogon connect string, fills
' a DataSet through a SqlDataAdapter and closes the connection before returning. No state is
' shared between calls, and the methods can be called in any order. Most methods catch exceptions
' raised by the query and hand back a neutral default (empty string, -1, False or Nothing), while
' the two packaging methods let errors reach the caller after closing the connection in Finally.
' The clause and comment queries keyed by quotation number and revision fall back to a one-row
' placeholder, so a successful call always gives the report a row; one helper reads an account
' code from combo box text without touching the database.
Imports System.Data
Imports System.Windows.Forms
Imports FenbeNix.Net.ssStrings

Partial Public Class clsTaltavelLookups

    ''' <summary>
    ''' Only a row whose DEFAULT_VALUE is 'Y' counts. The label is passed as a parameter, and a null
    ''' label is sent as an empty string.
    ''' </summary>
    Public Shared Function GetDefaultTFL(ByVal dl As clsDatabaseLogon, _
                                            ByVal strDocumentLabel As String, _
                                            ByVal intRef As Integer) As String
        '* Returns the default text field lookup value for the given document
        '* label and reference number
        Dim p_strValue As String = ""
        ' The connection is opened before the Try, so a failure to connect reaches the caller
        ' rather than the Catch below.
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
            Dim strSQL As String = "SELECT VALUE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbCrLf
            strSQL = strSQL & " WHERE TABLE_NAME = 'DOCUMENTS'" & vbCrLf
            ' The field name is built from the number, so intRef 3 matches FIELD_NAME
            ' 'REFERENCE_3'.
            strSQL = strSQL & " AND FIELD_NAME = 'REFERENCE_" & intRef.ToString & "'" & vbCrLf
            strSQL = strSQL & " AND DOCUMENT_LABEL = @DocumentLabel" & vbCrLf
            strSQL = strSQL & " AND DEFAULT_VALUE = 'Y'" & vbCrLf

            Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            sqlCommand1.Parameters.AddWithValue("@DocumentLabel", If(strDocumentLabel, ""))
            Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
            Dim DsLookup As New DataSet("dsLookup")

            sqlDataAdapter1.SelectCommand = sqlCommand1
            sqlDataAdapter1.Fill(DsLookup, "Lookup")

            ' Exactly one default row is required; zero rows, or several rows marked as default,
            ' leave the result as an empty string.
            If DsLookup.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow = DsLookup.Tables(0).Rows(0)
                ' A NULL VALUE makes CStr throw; the Catch absorbs it and the empty string is
                ' returned.
                p_strValue = CStr(dr.Item("VALUE"))
            End If

            sqlDataAdapter1 = Nothing
            DsLookup = Nothing

        Catch ex As Exception
            ' The exception is kept in a local and discarded, so a failed query gives the same
            ' empty string as a missing default.
            Dim exc As Exception = ex
        End Try
        '* Close the connection
        sqlConnection1.Close()

        Return p_strValue
    End Function
    ''' <summary>
    ''' Returns the row count of PCSDBA.EXCEL_REPORTS, or -1 when the query fails, for example when
    ''' the table does not exist; 0 means present but empty, and a table with 3 rows gives 3.
    ''' </summary>
    Public Shared Function ReportsTablePresentAndPopulated(ByVal dl As clsDatabaseLogon) As Integer
        Dim p_intRows As Integer = -1
        Dim strSQL As String
        Dim sqlConnection1 As New SqlClient.SqlConnection

        Try
            sqlConnection1.ConnectionString = dl.ConnectString
            sqlConnection1.Open()
            strSQL = "SELECT 'x'" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.EXCEL_REPORTS"

            Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
            Dim DsLookup As New DataSet("dsLookup")

            sqlDataAdapter1.SelectCommand = sqlCommand1
            sqlDataAdapter1.Fill(DsLookup, "Lookup")
            p_intRows = DsLookup.Tables(0).Rows.Count
            sqlDataAdapter1 = Nothing
            DsLookup = Nothing
        Catch ex As Exception
            Dim exc As Exception = ex
        Finally
            ' Finally closes the connection on every path, including when Open itself throws
            ' inside the Try.
            sqlConnection1.Close()
        End Try

        Return p_intRows
    End Function
    Public Shared Function GetAccountFromComboText(ByVal cbo As ComboBox) As String
        '* Takes a combobox with an account number at the start of the word and
        '* extracts the account number portion of the text
        Dim p_strCode As String = ""

        If cbo.Text = "" Then Return p_strCode
        ' The guards run in order: empty text, a SelectedValue of -1, the first list entry and any
        ' text containing '<' all give an empty code.
        If cbo.SelectedValue = -1 Then Return p_strCode
        If cbo.SelectedIndex = 0 Then Return p_strCode
        If InStr(cbo.Text, "<") > 0 Then Return p_strCode

        ' With no colon in the text, the bound SelectedValue becomes the code; the colon count
        ' below is then 0, so neither colon test changes it.
        If InStr(cbo.Text, ":") = 0 Then
            p_strCode = cbo.SelectedValue
        End If

        '* Work out how many delimiters...
        Dim str As String = cbo.Text
        Dim strTest As String = str.Replace(":", "")
        ' Colons are counted by length difference: 'AB:CD:EF' is 8 characters and 6 without
        ' colons, giving 2.
        Dim intColonCount As Integer = str.Length - strTest.Length
        ' One colon sends the text to ssLeftOfChar and two to ssBetweenTwoChars; three or more
        ' colons match neither test, so an empty string is returned.
        If intColonCount = 1 Then p_strCode = ssLeftOfChar(cbo.Text, ":")
        If intColonCount = 2 Then p_strCode = ssBetweenTwoChars(cbo.Text, ":")

        Return p_strCode
    End Function
    ''' <summary>
    ''' Returns Nothing, not an empty table, when the level has no packaging types. There is no Catch,
    ''' so database errors reach the caller. Columns are CODE and DESCRIPTION, ordered by ID.
    ''' </summary>
    Public Shared Function GetPackagingTypes(ByVal dl As clsDatabaseLogon, _
                                             ByVal intLevel As Integer) As DataTable
        Dim p_Table As DataTable = Nothing
        Dim strSQL As String

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
        strSQL = "SELECT PACKAGING_TYPE_ID AS CODE," & vbCrLf
        strSQL = strSQL & " DESCRIPTION" & vbCrLf
        strSQL = strSQL & " FROM PCSDBA.M_PACKAGING_TYPES" & vbCrLf
        ' The level is written into the SQL text as a number rather than passed as a parameter.
        strSQL = strSQL & " WHERE PACKAGING_LEVEL = " & intLevel & vbCrLf
        strSQL = strSQL & " ORDER BY PACKAGING_TYPE_ID"

        Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
        Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
        Dim DsLookup As New DataSet("dsLookup")

        sqlDataAdapter1.SelectCommand = sqlCommand1
        ' Fill with no table name creates a table named Table, read here as Tables(0).
        sqlDataAdapter1.Fill(DsLookup)

        If DsLookup.Tables(0).Rows.Count > 0 Then
            ' The returned table still belongs to DsLookup, so a caller must copy it before adding
            ' it to another DataSet.
            p_Table = DsLookup.Tables(0)
        End If

        sqlDataAdapter1 = Nothing
        DsLookup = Nothing

        Finally
        sqlConnection1.Close()
        End Try

        Return p_Table
    End Function
    ''' <summary>
    ''' Maps a packaging code at a given level to its PACKAGING_TYPE_ID. Both no match and more than
    ''' one match return 0. There is no Catch, so database errors reach the caller after Finally
    ''' closes the connection.
    ''' </summary>
    Public Shared Function GetPackagingIDFromCode(ByVal dl As clsDatabaseLogon, _
                                             ByVal strCode As String, _
                                             ByVal intLevel As Integer) As Integer
        Dim p_ID As Integer = 0
        Dim strSQL As String

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
        strSQL = "SELECT PACKAGING_TYPE_ID" & vbCrLf
        strSQL = strSQL & " FROM PCSDBA.M_PACKAGING_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE PACKAGING_CODE = @Code" & vbCrLf
        strSQL = strSQL & " AND PACKAGING_LEVEL = " & intLevel

        Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
        sqlCommand1.Parameters.AddWithValue("@Code", If(strCode, ""))
        Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
        Dim DsLookup As New DataSet("dsLookup")

        sqlDataAdapter1.SelectCommand = sqlCommand1
        sqlDataAdapter1.Fill(DsLookup)

        If DsLookup.Tables(0).Rows.Count = 1 Then
            ' The ID is read by position from the first column and converted with CInt.
            p_ID = CInt(DsLookup.Tables(0).Rows(0)(0))
        End If

        sqlDataAdapter1 = Nothing
        DsLookup = Nothing

        Finally
        sqlConnection1.Close()
        End Try

        Return p_ID
    End Function
    ''' <summary>
    ''' When several rows match, the first row returned is used. No match, or any error caught
    ''' below, gives an empty string.
    ''' </summary>
    Public Shared Function GetQuotationCurrency(ByVal dl As clsDatabaseLogon, _
                                                ByVal strQuotationNo As String, _
                                                ByVal intReveisionNo As Integer) As String
        '* Based on a specific quotation number and revision number, we
        '* pick up the default currency

        Dim p_strCurrency As String = ""
        Dim strSQL As String

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
            strSQL = "SELECT DOCUMENT_CURRENCY" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_QUOTATIONS" & vbCrLf
            strSQL = strSQL & " WHERE QUOTATION_NO = @QuotationNo" & vbCrLf
            strSQL = strSQL & " AND REVISION_NO = " & intReveisionNo

            Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            sqlCommand1.Parameters.AddWithValue("@QuotationNo", If(strQuotationNo, ""))
            Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
            Dim DsLookup As New DataSet("dsLookup")

            sqlDataAdapter1.SelectCommand = sqlCommand1
            sqlDataAdapter1.Fill(DsLookup, "Lookup")

            If DsLookup.Tables(0).Rows.Count > 0 Then
                ' A NULL currency makes CStr throw, which the Catch absorbs, leaving the empty
                ' string.
                p_strCurrency = CStr(DsLookup.Tables(0).Rows(0)(0))
            End If

            sqlDataAdapter1 = Nothing
            DsLookup = Nothing

        Catch ex As Exception
            Dim exc As Exception = ex
        End Try

        sqlConnection1.Close()

        Return p_strCurrency
    End Function
    ''' <summary>
    ''' Returns every column of the quotation's clause rows, ordered by CLAUSE_SEQ, in a DataSet
    ''' whose single table is named Lookup. It returns Nothing when there are no rows or the query
    ''' fails, so callers must test for Nothing.
    ''' </summary>
    Public Shared Function GetQuotationClauses(ByVal dl As clsDatabaseLogon, _
                                               ByVal intQuotationID As Integer) As DataSet
        '* Based on a specific quotation id, returns all the clauses
        Dim p_Ds As DataSet = Nothing
        Dim strSQL As String

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()


        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_CLAUSES" & vbCrLf
            strSQL = strSQL & " WHERE QUOTATION_ID = " & intQuotationID & vbCrLf
            strSQL = strSQL & " ORDER BY CLAUSE_SEQ"

            Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
            Dim DsLookup As New DataSet("dsLookup")

            sqlDataAdapter1.SelectCommand = sqlCommand1
            sqlDataAdapter1.Fill(DsLookup, "Lookup")

            If DsLookup.Tables(0).Rows.Count > 0 Then
                p_Ds = DsLookup
            End If

            sqlDataAdapter1 = Nothing
            DsLookup = Nothing

        Catch ex As Exception
            Dim exc As Exception = ex
        End Try

        sqlConnection1.Close()

        Return p_Ds
    End Function
    ''' <summary>
    ''' On success this overload never returns an empty result. Real clauses are joined with
    ''' quotation header values, and when there are none a one-row placeholder is used instead.
    ''' Either result passes through clsCommonUDO.ReplaceClauseTags, and Nothing comes back only
    ''' when a step fails.
    ''' </summary>
    Public Shared Function GetQuotationClauses(ByVal dl As clsDatabaseLogon, _
                                               ByVal strQuotationNo As String, _
                                               ByVal intRevisionNo As Integer) As DataSet
        '* Based on a specific quotation and revision, returns all the clauses
        Dim p_Ds As DataSet = Nothing
        Dim strSQL As String = ""

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
            strSQL = "SELECT C.CLAUSE_TEXT," & vbCrLf
            ' ISNULL turns missing header values into 0 or '', matching the values the placeholder
            ' below supplies for a quotation with no clauses.
            strSQL = strSQL & " ISNULL(Q.MIN_ORDER_VALUE,0) AS MIN_ORDER_VALUE," & vbCrLf
            strSQL = strSQL & " ISNULL(Q.CARRIAGE_VALUE,0) AS CARRIAGE_VALUE," & vbCrLf
            strSQL = strSQL & " ISNULL(Q.MASS,0) AS MASS," & vbCrLf
            strSQL = strSQL & " ISNULL(Q.VALIDITY_DAYS,0) AS VALIDITY_DAYS," & vbCrLf
            strSQL = strSQL & " ISNULL(Q.LEAD_TIME_TEXT,'') AS LEAD_TIME_TEXT," & vbCrLf
            strSQL = strSQL & " ISNULL(Q.REFERENCE_6,'') AS REFERENCE_6" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_CLAUSES C" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_QUOTATION_CLAUSES QC" & vbCrLf
            strSQL = strSQL & " ON QC.CLAUSE_ID = C.CLAUSE_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.M_QUOTATIONS Q" & vbCrLf
            strSQL = strSQL & " ON Q.QUOTATION_ID = QC.QUOTATION_ID" & vbCrLf
            strSQL = strSQL & " WHERE Q.QUOTATION_NO = @QuotationNo" & vbCrLf
            strSQL = strSQL & " AND Q.REVISION_NO = " & intRevisionNo & vbCrLf
            strSQL = strSQL & " ORDER BY QC.CLAUSE_SEQ"

            ' The loop runs at most twice. If the join returns no rows, strSQL is replaced by a
            ' constant SELECT with no FROM, which yields exactly one row, so the second pass
            ' always takes the Exit Do branch.
            Do
                Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
                sqlCommand1.Parameters.AddWithValue("@QuotationNo", If(strQuotationNo, ""))
                Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
                Dim DsLookup As New DataSet("dsLookup")

                sqlDataAdapter1.SelectCommand = sqlCommand1
                sqlDataAdapter1.Fill(DsLookup, "Lookup")

                If DsLookup.Tables(0).Rows.Count > 0 Then

                    '* Create a copy of this table
                    Dim dt As DataTable = DsLookup.Tables(0).Copy
                    '* Call a generic function which will set all the tag values
                    '* in the clause table
                    Dim dtTagged As New DataTable
                    dtTagged = clsCommonUDO.ReplaceClauseTags(dt)
                    p_Ds = New DataSet
                    p_Ds.Tables.Add(dtTagged)

                    dt = Nothing
                    dtTagged = Nothing

                    sqlDataAdapter1 = Nothing
                    DsLookup = Nothing

                    Exit Do
                Else
                    '* Identical data but within a 1 row table so it is "reportable" format
                    '* That means it will data join to any table we choose at ReportWorks Design time!
                    strSQL = "SELECT 'No additional clauses have been added to this quotation.' AS CLAUSE_TEXT," & vbCrLf
                    strSQL = strSQL & " 0 AS MIN_ORDER_VALUE," & vbCrLf
                    strSQL = strSQL & " 0 AS CARRIAGE_VALUE," & vbCrLf
                    strSQL = strSQL & " 0 AS MASS," & vbCrLf
                    strSQL = strSQL & " 0 AS VALIDITY_DAYS," & vbCrLf
                    strSQL = strSQL & " '' AS LEAD_TIME_TEXT," & vbCrLf
                    strSQL = strSQL & " '' AS REFERENCE_6" & vbCrLf

                End If
            Loop

        Catch ex As Exception
            Dim exc As Exception = ex
        End Try

        sqlConnection1.Close()

        Return p_Ds
    End Function
    ''' <summary>
    ''' Same shape as the clause lookup by ID: all columns ordered by COMMENT_SEQ in a table named
    ''' Lookup, or Nothing when there are no rows or the query fails.
    ''' </summary>
    Public Shared Function GetQuotationComments(ByVal dl As clsDatabaseLogon, _
                                               ByVal intQuotationID As Integer) As DataSet
        '* Based on a specific quotation id, returns all the comments
        Dim p_Ds As DataSet = Nothing
        Dim strSQL As String = ""

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()


        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_COMMENTS" & vbCrLf
            strSQL = strSQL & " WHERE QUOTATION_ID = " & intQuotationID & vbCrLf
            strSQL = strSQL & " ORDER BY COMMENT_SEQ"

            Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
            Dim DsLookup As New DataSet("dsLookup")

            sqlDataAdapter1.SelectCommand = sqlCommand1
            sqlDataAdapter1.Fill(DsLookup, "Lookup")

            If DsLookup.Tables(0).Rows.Count > 0 Then
                p_Ds = DsLookup
            End If

            sqlDataAdapter1 = Nothing
            DsLookup = Nothing

        Catch ex As Exception
            Dim exc As Exception = ex
        End Try

        sqlConnection1.Close()

        Return p_Ds
    End Function
    ''' <summary>
    ''' Returns only the COMMENT column for a quotation number and revision. It uses the same
    ''' two-pass fallback as the clause overload but without tag replacement, so on success the
    ''' DataSet holds at least one row.
    ''' </summary>
    Public Shared Function GetQuotationComments(ByVal dl As clsDatabaseLogon, _
                                               ByVal strQuotationNo As String, _
                                               ByVal intRevisionNo As Integer, _
                                               ByVal blnExcludeSystemComments As Boolean) As DataSet
        '* Based on a specific quotation and revision, returns all the comments
        Dim p_Ds As DataSet = Nothing
        Dim strSQL As String = ""

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
            strSQL = "SELECT COMMENT" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_COMMENTS QC" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.M_QUOTATIONS Q" & vbCrLf
            strSQL = strSQL & " ON Q.QUOTATION_ID = QC.QUOTATION_ID" & vbCrLf
            strSQL = strSQL & " WHERE Q.QUOTATION_NO = @QuotationNo" & vbCrLf
            strSQL = strSQL & " AND Q.REVISION_NO = " & intRevisionNo & vbCrLf
            ' When the flag is set, comments starting with 'SYS COMMENT' are dropped before the
            ' rows are counted, so a quotation whose comments are all system ones gets the
            ' placeholder row.
            If blnExcludeSystemComments Then
                strSQL = strSQL & " AND COMMENT NOT LIKE 'SYS COMMENT%'" & vbCrLf
            End If
            strSQL = strSQL & " ORDER BY QC.COMMENT_SEQ"

            Do
                Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
                sqlCommand1.Parameters.AddWithValue("@QuotationNo", If(strQuotationNo, ""))
                Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
                Dim DsLookup As New DataSet("dsLookup")

                sqlDataAdapter1.SelectCommand = sqlCommand1
                sqlDataAdapter1.Fill(DsLookup, "Lookup")

                If DsLookup.Tables(0).Rows.Count > 0 Then
                    ' DsLookup itself is returned, so the table is named Lookup in both the real
                    ' case and the placeholder case.
                    p_Ds = DsLookup
                    sqlDataAdapter1 = Nothing
                    DsLookup = Nothing
                    Exit Do
                Else
                    ' This one-row SELECT runs on the next pass and makes the loop exit.
                    strSQL = "SELECT 'No comments have been added to this quotation.' AS COMMENT" & vbCrLf
                End If
            Loop

        Catch ex As Exception
            Dim exc As Exception = ex
        End Try

        sqlConnection1.Close()

        Return p_Ds
    End Function
    ''' <summary>
    ''' True only when the first POSTING_DOC_TYPES row for REF_NO has REF_TYPE 'P'. Rows after the
    ''' first are ignored, and with no ORDER BY the first row is whichever the server returns first.
    ''' </summary>
    Public Shared Function PrototypeHasPostingDocType(ByVal dl As clsDatabaseLogon, _
                                                      ByVal IntPrototype As Integer) As Boolean
        '* Based on a specific prototype, returns a logical
        Dim p_blnHas As Boolean = False
        Dim strSQL As String = ""

        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Try
            strSQL = "SELECT REF_TYPE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.POSTING_DOC_TYPES" & vbCrLf
            strSQL = strSQL & " WHERE REF_NO = " & IntPrototype

            Dim sqlCommand1 As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            Dim sqlDataAdapter1 As New SqlClient.SqlDataAdapter
            Dim DsLookup As New DataSet("dsLookup")

            sqlDataAdapter1.SelectCommand = sqlCommand1
            sqlDataAdapter1.Fill(DsLookup, "Lookup")

            If DsLookup.Tables(0).Rows.Count > 0 Then
                ' Rows(0)(0) is an Object, so this comparison with "P" is late-bound.
                If DsLookup.Tables(0).Rows(0)(0) = "P" Then p_blnHas = True
            End If

            sqlDataAdapter1 = Nothing
            DsLookup = Nothing

        Catch ex As Exception
            ' Any error ends in False, the same result as a prototype with no row or a type other
            ' than 'P'.
            Dim exc As Exception = ex
        End Try

        sqlConnection1.Close()

        Return p_blnHas
    End Function

End Class
