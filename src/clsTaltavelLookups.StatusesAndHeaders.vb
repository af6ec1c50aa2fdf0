Imports System.Data.SqlClient
Imports FenbeNix.Net

Partial Public Class clsTaltavelLookups

    ''' <summary>
    ''' Get the status code for a given description
    ''' </summary>
    ''' <param name="strDescription">The description to convert into a status code</param>
    ''' <param name="blnIsOrder">Whether the status code relates to an order or else a requisition</param>
    ''' <returns>The status code for the specified description</returns>
    Public Shared Function GetStatusCodeFromName(ByVal strDescription As String, ByVal blnIsOrder As Boolean) As String

        Dim strRtn As String = ""

        ' Only an exact listed name maps. Anything else returns an empty string. Only Authorised
        ' and Unauthorised depend on blnIsOrder.
        Select Case strDescription
            Case "Authorised"
                If blnIsOrder Then
                    strRtn = "AO"
                Else
                    strRtn = "A"
                End If

            Case "Cancelled"
                strRtn = "ZZ"

            Case "Complete"
                strRtn = "C"

            Case "Credited"
                strRtn = "CR"

            Case "Delivered"
                strRtn = "D"

            Case "In Progress"
                strRtn = "IP"

            Case "Invoiced"
                strRtn = "IV"

            Case "Issued"
                strRtn = "I"

            Case "Ordered"
                strRtn = "O"

            Case "On Invoice"
                strRtn = "OI"

            Case "Out of Stock"
                strRtn = "OS"

            Case "Part Credited"
                strRtn = "PC"

            Case "Part Delivered"
                strRtn = "PD"

            Case "Part Invoiced"
                strRtn = "PI"

            Case "Part Ordered"
                strRtn = "PO"

            Case "Part Issued"
                strRtn = "PU"

            Case "Posted"
                strRtn = "P"

            Case "Requested"
                strRtn = "RQ"

            Case "Unauthorised"
                If blnIsOrder Then
                    strRtn = "UO"
                Else
                    strRtn = "UA"
                End If

            Case "Uninvoiced"
                strRtn = "UI"

        End Select

        Return strRtn

    End Function

    ''' <summary>
    ''' Get the item status code for a given description
    ''' </summary>
    ''' <param name="strDescription">The description to convert into a status code</param>
    ''' <param name="blnIsOrder">Whether the status code relates to an order item or else a requisition item</param>
    ''' <returns>The status code for the specified description</returns>
    Public Shared Function GetItemStatusCodeFromName(ByVal strDescription As String, ByVal blnIsOrder As Boolean) As String

        Dim strRtn As String = ""

        ' These codes differ from the document codes for the same name. "Complete" is CP here but
        ' C for documents, and "In Progress" is PR here while IP means "Pt Inv (Direct)". Keep the
        ' two tables separate.
        Select Case strDescription

            Case "Cancelled"
                strRtn = "ZZ"

            Case "Complete"
                strRtn = "CP"

            Case "Counted"
                strRtn = "C"

            Case "Credited"
                strRtn = "CR"

            Case "Delivered"
                strRtn = "D"

            Case "Despatched"
                strRtn = "DS"

            Case "In Progress"
                strRtn = "PR"

            Case "Inv/Cancelled"
                strRtn = "IZ"

            Case "Invoiced"
                strRtn = "IV"

            Case "Invoiced (Direct)"
                strRtn = "ID"

            Case "Issued"
                strRtn = "I"

            Case "Ordered"
                strRtn = "B"

            Case "Out of Stock"
                strRtn = "OS"

            Case "Part Credited"
                strRtn = "PC"

            Case "Part Delivered"
                strRtn = "PD"

            Case "Part Despatched"
                strRtn = "PS"

            Case "Part Invoiced"
                strRtn = "PI"

            Case "Part Issued"
                strRtn = "PU"

            Case "Pt Inv (Direct)"
                strRtn = "IP"

            Case "Received"
                strRtn = "RC"

            Case "Requested"
                strRtn = "RQ"

            Case "Returned"
                strRtn = "R"

            Case "Scheduled"
                strRtn = "S"

            Case "Substituted"
                strRtn = "SB"

            Case "Transferred"
                strRtn = "T"

        End Select

        Return strRtn

    End Function

    ''' <summary>
    ''' Get description of given supplier status code
    ''' </summary>
    ''' <returns>The supplier status code description</returns>
    Public Shared Function GetSuppStatusDesc(ByVal intIn As Integer) As String

        ' -2, 2 and -999 all read as Listed. Any code other than -2, 2, -999, -1 and 0 reads as
        ' Preferred.
        Select Case intIn
            Case -2, 2, -999 : Return "Listed"
            Case -1 : Return "Blocked"
            Case 0 : Return "Approved"
            Case Else : Return "Preferred"
        End Select

    End Function

    ''' <summary>
    ''' Given a supplier status description, get the numeric code
    ''' </summary>
    ''' <returns>The supplier status code</returns>
    Public Shared Function GetSuppStatusCode(ByVal strIn As String) As Integer

        ' Listed always maps back to -2, so 2 and -999 do not round-trip. Any unrecognised text
        ' returns 1, the same as Preferred.
        Select Case strIn
            Case "Approved" : Return 0
            Case "Listed" : Return -2
            Case "Blocked" : Return -1
            Case Else : Return 1
        End Select

    End Function

    ''' <summary>
    ''' Get description of given item status code
    ''' </summary>
    ''' <returns>The item status code description</returns>
    Public Shared Function GetItemStatusDesc(ByVal strIn As String) As String

        Select Case strIn
            Case "A" : Return "Active"
            Case "I" : Return "Withdrawn"
            Case Else : Return ""
        End Select

    End Function

    ''' <summary>
    ''' Given an item status description, get the item status code
    ''' </summary>
    ''' <returns>The item status code</returns>
    Public Shared Function GetItemStatusCode(ByVal strIn As String) As String

        ' Only the two exact descriptions map. Anything else returns an empty string, which
        ' GetItemStatusDesc also maps to an empty string.
        Select Case strIn
            Case "Active" : Return "A"
            Case "Withdrawn" : Return "I"
            Case Else : Return ""
        End Select

    End Function

    ''' <summary>
    ''' Get the behaviour of a user defined item field
    ''' </summary>
    ''' <param name="strField">The field in question</param>
    ''' <param name="lngPrototypeID">The prototype ID of the user defined item data</param>
    ''' <param name="blnSimpleInput">Whether the request is for simple mode input</param>
    ''' <param name="dl">Database Logon object containing database connection information</param>
    Public Shared Function GetUDIFieldBehaviour(ByVal dl As clsDatabaseLogon, ByVal lngPrototypeID As Long, ByVal strField As String, ByVal blnSimpleInput As Boolean) As String

        Dim dbcConnection As SqlConnection = New SqlConnection
        Dim dbcCommand As SqlCommand
        Dim strSQL As String
        Dim dadProtos As SqlDataAdapter
        Dim ds As DataSet
        Dim drProto As DataRow
        Dim strAllowed As String = ""

        GetUDIFieldBehaviour = ""
        dbcConnection.ConnectionString = dl.ConnectString
        ' Open sits outside the Try, so a connection failure reaches the caller, while query
        ' errors below are swallowed and give an empty string.
        dbcConnection.Open()

        Try
            ' The outer SELECT has no FROM, so it always returns exactly one row. ISNULL prefers
            ' the SIMPLE or STANDARD entry and falls back to the GRN entry for the same field and
            ' prototype. If neither exists, the value is null and the result is an empty string.
            strSQL = "SELECT ISNULL((SELECT ACCESS_ALLOWED" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.UDI" & vbNewLine
            strSQL = strSQL & " WHERE FIELD_NAME = @FieldName" & vbNewLine
            If blnSimpleInput Then
                strSQL = strSQL & " AND INPUT_METHOD = 'SIMPLE'" & vbNewLine
            Else
                strSQL = strSQL & " AND INPUT_METHOD = 'STANDARD'" & vbNewLine
            End If
            strSQL = strSQL & " AND PROTOTYPE_NO = " & lngPrototypeID & ")," & vbNewLine
            strSQL = strSQL & " (SELECT ACCESS_ALLOWED" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.UDI" & vbNewLine
            strSQL = strSQL & " WHERE FIELD_NAME = @FieldName" & vbNewLine
            strSQL = strSQL & " AND INPUT_METHOD = 'GRN'" & vbNewLine
            strSQL = strSQL & " AND PROTOTYPE_NO = " & lngPrototypeID & "))"

            dbcCommand = New SqlCommand(strSQL, dbcConnection)
            ' A Nothing value would leave the parameter without a value, so it is sent as empty
            ' text instead.
            dbcCommand.Parameters.AddWithValue("@FieldName", If(strField, ""))
            dadProtos = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            dadProtos.SelectCommand = dbcCommand
            dadProtos.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count = 1 Then
                drProto = ds.Tables(0).Rows(0)

                ' An ACCESS_ALLOWED value of NULL leaves the result empty.
                If Not drProto.IsNull(0) Then
                    strAllowed = drProto.Item(0)
                End If

            End If

            dadProtos = Nothing
            ds = Nothing

        Catch objException As Exception

            'Do nothing

        End Try

        ' Close sits after the Try block, so the connection is closed whether or not the query
        ' failed.
        dbcConnection.Close()

        Return strAllowed

    End Function

    ''' <summary>
    ''' Get the definition of a Taltavel document/other field
    ''' </summary>
    ''' <param name="dl">Database Logon object containing database connection information</param>
    ''' <param name="strTableName">The table in question</param>
    ''' <param name="strFieldName">The field in question</param>
    ''' <param name="strLabel">Optional Label</param>
    ''' <param name="strDocType">Optional Document Type</param>
    Public Shared Function GetTaltavelFieldHeader(ByVal dl As clsDatabaseLogon, ByVal strTableName As String, ByVal strFieldName As String, Optional ByVal strLabel As String = "", Optional ByVal strDocType As String = "") As String

        Dim dbcConnection As New SqlConnection With {.ConnectionString = dl.ConnectString}
        Dim dbcCommand As SqlCommand
        Dim strSQL As String
        Dim dadFields As SqlDataAdapter
        Dim ds As DataSet
        Dim drField As DataRow
        Dim strHead As String = ""

        dbcConnection.Open()

        Try
            ' A document type takes precedence and the label is then ignored. DISTINCT merges
            ' identical headings across every label of that type. If the headings differ, the
            ' first row is used, and with no ORDER BY which one that is is not fixed.
            If strDocType <> "" Then

                strSQL = "SELECT DISTINCT HEADING" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
                strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
                strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_LABEL IN" & vbNewLine
                strSQL = strSQL & " (SELECT DOCUMENT_LABEL" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
                strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType)"

            Else

                strSQL = "SELECT HEADING" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
                strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
                strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
                If strLabel <> "" Then strSQL = strSQL & " AND DOCUMENT_LABEL = @Label"

            End If

            dbcCommand = New SqlCommand(strSQL, dbcConnection)
            ' Nothing arguments become empty text so every parameter carries a value.
            dbcCommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
            dbcCommand.Parameters.AddWithValue("@FieldName", If(strFieldName, ""))
            ' Both parameters are always added even when the chosen SQL does not reference them.
            ' SQL Server ignores parameters the text does not use.
            dbcCommand.Parameters.AddWithValue("@DocType", If(strDocType, ""))
            dbcCommand.Parameters.AddWithValue("@Label", If(strLabel, ""))
            dadFields = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            dadFields.SelectCommand = dbcCommand
            dadFields.Fill(ds, "Lookup")

            If strDocType <> "" Then

                If ds.Tables(0).Rows.Count > 0 Then
                    drField = ds.Tables(0).Rows(0)
                    strHead = drField.Item(0)
                End If

            Else

                ' Without a document type, exactly one heading must match. No match, or several
                ' matches because no label narrowed the search, both return an empty string.
                If ds.Tables(0).Rows.Count = 1 Then
                    drField = ds.Tables(0).Rows(0)

                    ' A stored NULL heading is returned as an empty string.
                    If Not drField.IsNull(0) Then
                        strHead = drField.Item(0)
                    End If
                End If

            End If

            dadFields = Nothing
            ds = Nothing

        Catch objException As Exception

            'Ignore error

        End Try

        dbcConnection.Close()

        Return strHead

    End Function

    ''' <summary>
    ''' Get headers of user-defined item fields
    ''' </summary>
    ''' <param name="blnNonsenseIfNotDisplayed">Whether to put some nonsense in if the given field is not enabled</param>
    ''' <param name="blnForDMHeading">Whether to attach DM detail to the heading</param>
    ''' <param name="blnGenericItems">Whether the user-defined fields are to be sourced from the ordinary items or generic items</param>
    ''' <returns>An array containing the user-defined item field headings</returns>
    Public Shared Function GetItemTextFieldHeaders(ByVal dl As clsDatabaseLogon, ByVal blnNonsenseIfNotDisplayed As Boolean, Optional ByVal blnForDMHeading As Boolean = False, Optional ByVal blnGenericItems As Boolean = False) As String()

        Dim dbcConnection As SqlConnection = New SqlConnection
        Dim dbcCommand As SqlCommand
        Dim strSQL As String
        Dim dadReference As SqlDataAdapter
        Dim ds As DataSet
        Dim drRef As DataRow
        Dim shtCount As Short
        Dim saRtn() As String = Nothing

        dbcConnection.ConnectionString = dl.ConnectString
        dbcConnection.Open()

        Try

            ' blnGenericItems only changes this DM query. The other branch always reads ITEMS.
            If blnForDMHeading Then
                strSQL = "SELECT FIELD_NAME," & vbNewLine
                strSQL = strSQL & " ISNULL(HEADING,FIELD_NAME) AS HEADING," & vbNewLine
                ' Unrecognised display codes show as 'Unknown'. A DM heading comes out like "Cost
                ' Centre (List)".
                strSQL = strSQL & " CASE DISPLAY_TYPE WHEN 'DT' THEN 'Date'" & vbNewLine
                strSQL = strSQL & " WHEN 'LB' THEN 'List'" & vbNewLine
                strSQL = strSQL & " WHEN 'TF' THEN 'Text'" & vbNewLine
                strSQL = strSQL & " ELSE 'Unknown' END AS DISPLAY" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine

                If blnGenericItems Then
                    strSQL = strSQL & " WHERE TABLE_NAME = 'GENERIC_ITEMS'" & vbNewLine
                Else
                    strSQL = strSQL & " WHERE TABLE_NAME = 'ITEMS'" & vbNewLine
                End If

                ' Sorting on the numeric suffix puts TEXT_FIELD_10 after TEXT_FIELD_2 rather than
                ' after TEXT_FIELD_1. A FIELD_NAME without a numeric suffix makes the cast fail,
                ' the error is swallowed, and Nothing is returned.
                strSQL = strSQL & " ORDER BY CAST(REPLACE(FIELD_NAME,'TEXT_FIELD_','') AS NUMERIC)"
            Else
                strSQL = "SELECT ISNULL(HEADING, FIELD_NAME)," & vbNewLine
                strSQL = strSQL & " FIELD_NAME," & vbNewLine
                strSQL = strSQL & " DISPLAYED" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
                strSQL = strSQL & " WHERE TABLE_NAME = 'ITEMS'" & vbNewLine
                strSQL = strSQL & " ORDER BY CAST(REPLACE(FIELD_NAME,'TEXT_FIELD_','') AS NUMERIC)"
            End If

            dbcCommand = New SqlCommand(strSQL, dbcConnection)
            dadReference = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            dadReference.SelectCommand = dbcCommand
            dadReference.Fill(ds, "Lookup")

            ' This seeds a single empty element, so a query with no rows returns {""}. Only a
            ' failure before this point returns Nothing.
            ReDim Preserve saRtn(0)
            saRtn(0) = ""

            For shtCount = 0 To ds.Tables(0).Rows.Count - 1
                drRef = ds.Tables(0).Rows(shtCount)
                ' The array grows by one per row, so each index equals the row's position in the
                ' sorted result.
                ReDim Preserve saRtn(shtCount)

                If blnForDMHeading Then
                    'Attach display type to field name when doing DMs
                    saRtn(shtCount) = drRef("HEADING") & " (" & drRef("DISPLAY") & ")"
                Else
                    If blnNonsenseIfNotDisplayed Then
                        ' A hidden field (DISPLAYED = 'N') still occupies its slot, filled from
                        ' ssStrings.ssEncryptionKey(), so later indexes stay aligned with the
                        ' field numbers.
                        If drRef.Item(2) = "N" Then
                            saRtn(shtCount) = ssStrings.ssEncryptionKey()
                        Else

                            ' ISNULL(HEADING, FIELD_NAME) equals FIELD_NAME when no heading is
                            ' set. A generic label numbered by position is used instead; for
                            ' example, the third row gives "Text Field 3".
                            If drRef.Item(1) = drRef.Item(0) Then
                                saRtn(shtCount) = "Text Field " & (shtCount + 1).ToString
                            Else
                                saRtn(shtCount) = drRef.Item(0)
                            End If

                        End If

                    Else
                        saRtn(shtCount) = drRef.Item(0)
                    End If
                End If

            Next shtCount

            dadReference = Nothing
            ds = Nothing

        Catch objException As Exception

            'Ignore error

        End Try

        dbcConnection.Close()

        Return saRtn

    End Function

    ''' <summary>
    ''' Get Account reference headers
    ''' </summary>
    ''' <param name="blnNonsenseIfNotDisplayed">Whether to put some nonsense in if the given field is not enabled</param>
    ''' <param name="blnForDMHeading">Whether to attach DM detail to the heading</param>
    ''' <returns>An array containing the account reference headings</returns>
    Public Shared Function GetAccountReferenceHeaders(ByVal dl As clsDatabaseLogon, ByVal strTableName As String, ByVal blnNonsenseIfNotDisplayed As Boolean, Optional ByVal blnForDMHeading As Boolean = False) As String()

        Dim dbcConnection As SqlConnection = New SqlConnection
        Dim dbcCommand As SqlCommand
        Dim strSQL As String
        Dim dadReference As SqlDataAdapter
        Dim ds As DataSet
        Dim drRef As DataRow
        Dim shtCount As Short
        Dim saRtn() As String = Nothing

        dbcConnection.ConnectionString = dl.ConnectString
        dbcConnection.Open()

        Try

            If blnForDMHeading Then
                strSQL = "SELECT FIELD_NAME," & vbNewLine
                strSQL = strSQL & " ISNULL(HEADING,FIELD_NAME) AS HEADING," & vbNewLine
                strSQL = strSQL & " CASE DISPLAY_TYPE WHEN 'DT' THEN 'Date'" & vbNewLine
                strSQL = strSQL & " WHEN 'LB' THEN 'List'" & vbNewLine
                strSQL = strSQL & " WHEN 'TF' THEN 'Text'" & vbNewLine
                strSQL = strSQL & " ELSE 'Unknown' END AS DISPLAY" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
                strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
                ' Sorting on the numeric suffix orders REFERENCE_10 after REFERENCE_2. A name
                ' without a numeric suffix fails the cast, and Nothing is returned.
                strSQL = strSQL & " ORDER BY CAST(REPLACE(FIELD_NAME,'REFERENCE_','') AS NUMERIC)"
            Else
                strSQL = "SELECT ISNULL(HEADING, FIELD_NAME)," & vbNewLine
                strSQL = strSQL & " FIELD_NAME," & vbNewLine
                strSQL = strSQL & " DISPLAYED" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
                strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
                strSQL = strSQL & " ORDER BY CAST(REPLACE(FIELD_NAME,'REFERENCE_','') AS NUMERIC)"
            End If

            dbcCommand = New SqlCommand(strSQL, dbcConnection)
            ' Nothing becomes empty text so the parameter always carries a value.
            dbcCommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
            dadReference = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            dadReference.SelectCommand = dbcCommand
            dadReference.Fill(ds, "Lookup")

            ReDim Preserve saRtn(0)
            saRtn(0) = ""

            For shtCount = 0 To ds.Tables(0).Rows.Count - 1
                drRef = ds.Tables(0).Rows(shtCount)
                ReDim Preserve saRtn(shtCount)

                If blnForDMHeading Then
                    'Attach display type to field name when doing DMs
                    saRtn(shtCount) = drRef("HEADING") & " (" & drRef("DISPLAY") & ")"
                Else

                    If blnNonsenseIfNotDisplayed Then

                        ' Hidden references keep their slot so later indexes still line up with
                        ' the reference numbers.
                        If drRef.Item(2) = "N" Then
                            saRtn(shtCount) = ssStrings.ssEncryptionKey()
                        Else

                            ' No heading is set, so a positional label is used; for example, the
                            ' second row gives "Reference 2".
                            If drRef.Item(1) = drRef.Item(0) Then
                                saRtn(shtCount) = "Reference " & (shtCount + 1).ToString
                            Else
                                saRtn(shtCount) = drRef.Item(0)
                            End If

                        End If

                    Else
                        saRtn(shtCount) = drRef.Item(0)
                    End If
                End If

            Next shtCount

            dadReference = Nothing
            ds = Nothing

        Catch objException As Exception

            'Ignore error

        End Try

        dbcConnection.Close()

        Return saRtn

    End Function

    ''' <summary>
    ''' NB DO NOT CALL THIS FUNCTION DIRECTLY... LOAD1 will do
    ''' </summary>
    ''' <param name="pafwhich">The enum value from ssenTaltavelAliasField signifying which alias is being requested</param>
    Public Shared Function xGetTaltavelFieldAlias(ByVal dl As clsDatabaseLogon, ByVal pafwhich As ssenTaltavelAliasField) As String

        Dim dbcConnection As SqlConnection = New SqlConnection
        Dim dbcCommand As SqlCommand
        Dim strSQL As String
        Dim dadAlias As SqlDataAdapter
        Dim ds As DataSet
        Dim drAlias As DataRow
        Dim lonAliasRequired As Integer
        Dim strRtn As String

        ' The enum value is used directly as a column ordinal into the SELECT below, so
        ' ssenTaltavelAliasField values must match the column order 0 to 14. For example, value 3
        ' reads SHORT_DIVISION, or 'Div' when that column is null.
        lonAliasRequired = Convert.ToInt16(pafwhich)
        dbcConnection.ConnectionString = dl.ConnectString

        dbcConnection.Open()

        ' Column order here is the contract with ssenTaltavelAliasField. Inserting or reordering a
        ' column shifts every alias after it. ISNULL supplies the built-in wording when the
        ' company has no value set.
        strSQL = "SELECT"
        strSQL = strSQL & " ISNULL(SHORT_DEPARTMENT,'Dep'),"
        strSQL = strSQL & " ISNULL(LONG_DEPARTMENT,'Department'),"
        strSQL = strSQL & " ISNULL(DISPLAY_DEPARTMENT,'Department'),"
        strSQL = strSQL & " ISNULL(SHORT_DIVISION,'Div'),"
        strSQL = strSQL & " ISNULL(LONG_DIVISION,'Division'),"
        strSQL = strSQL & " ISNULL(SHORT_NOMINAL,'Nom'),"
        strSQL = strSQL & " ISNULL(LONG_NOMINAL,'Nominal'),"
        strSQL = strSQL & " ISNULL(SHORT_STOCK_LOCATION,'Loc'),"
        strSQL = strSQL & " ISNULL(LONG_STOCK_LOCATION,'Location'),"
        strSQL = strSQL & " ISNULL(SHORT_SUB_LOCATION,'Sub'),"
        strSQL = strSQL & " ISNULL(LONG_SUB_LOCATION,'Sublocation'),"
        strSQL = strSQL & " ISNULL(BATCH_DESC_SHORT,'Batch'),"
        strSQL = strSQL & " ISNULL(BATCH_DESC_SH_PL,'Batches'),"
        strSQL = strSQL & " ISNULL(BATCH_DESC_LONG,'Batch Number'),"
        strSQL = strSQL & " ISNULL(BATCH_DESC_L_PL,'Batch Numbers')"
        strSQL = strSQL & " FROM DSDBA.SYSTEM_SETTINGS"
        strSQL = strSQL & " WHERE COMPANY = @Company"

        dbcCommand = New SqlCommand(strSQL, dbcConnection)
        ' A missing company code is sent as empty text so the parameter always has a value.
        dbcCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        dadAlias = New SqlDataAdapter
        ds = New DataSet("dsLookup")
        dadAlias.SelectCommand = dbcCommand
        dadAlias.Fill(ds, "Lookup")

        ' No settings row for the company gives an empty string. Several rows use the first. This
        ' method has no Try block, so a failed query or an ordinal past the last column throws to
        ' the caller.
        If ds.Tables(0).Rows.Count > 0 Then
            drAlias = ds.Tables(0).Rows(0)
            strRtn = drAlias.Item(lonAliasRequired)
        Else
            strRtn = ""
        End If

        dadAlias = Nothing
        ds = Nothing
        dbcConnection.Close()

        Return strRtn

    End Function

End Class
