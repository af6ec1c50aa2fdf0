Imports FenbeNix.Net
Imports System.Data.SqlClient

''' <summary>
''' This class holds general routines that update records to Taltavel
''' </summary>
Public Class clsTaltavelUpdates

    ''' <summary>
    ''' Sets a sales order that has reached despatch status as despatched, header and items.
    ''' </summary>
    ''' <param name="dl">a valid database logon object</param>
    ''' <param name="strTaltavelDoc">a valid sales order document number</param>
    ''' <returns>TRUE = Order was updated correctly</returns>
    Public Shared Function CloseOrder(ByVal dl As clsDatabaseLogon, _
                                   ByVal strTaltavelDoc As String) _
                                   As Boolean

        Dim blnReturn As Boolean = False
        Dim sqlConnection1 As New SqlClient.SqlConnection
        Dim strSQL As String

        Try

            ' Open the database
            sqlConnection1.ConnectionString = dl.ConnectString
            sqlConnection1.Open()

            ' Look up the document type of the document
            strSQL = "SELECT * FROM DSDBA.DOCUMENTS"
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo"
            Dim mycommand As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(mycommand, "@DocumentNo", strTaltavelDoc)
            Dim myDA As New SqlClient.SqlDataAdapter
            Dim myDataSet As New DataSet("dsLookupDocument")
            myDA.SelectCommand = mycommand
            myDA.Fill(myDataSet, "LookupDocument")
            ' Rows(0) throws when no document has this number. The exception is caught, nothing is
            ' updated, and the result is False.
            Dim myRow As DataRow = myDataSet.Tables(0).Rows(0)
            ' A NULL DOCUMENT_TYPE also throws here and gives False before any update runs.
            Dim strDocumentType As String = CStr(myRow.Item("DOCUMENT_TYPE"))

            ' Clean up after the lookup
            myDA = Nothing
            myDataSet = Nothing

            ' Set the header as despatched
            strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
            strSQL = strSQL & " SET STATUS = 'D'" & vbNewLine
            ' On the development machines the document is also set as invoiced and matched
            Select Case My.Computer.Name
                ' On the listed development machine names the header is also marked invoiced and
                ' matched. Each extra fragment starts with a comma, so STATUS must stay the first
                ' assignment.
                Case "devbox1.example", "devbox2.example", "devbox3.example"
                    strSQL = strSQL & ", INVOICE_STATUS = 'IV'" & vbNewLine
                    strSQL = strSQL & ", MATCHED = 'Y'" & vbNewLine
                Case Else
                    ' Do nothing
            End Select
            ' The lookup above does not filter by company but the updates do. A document number
            ' that belongs to another company is found, no rows are updated, and the result is
            ' still True.
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@DocumentNo", strTaltavelDoc)
            command.ExecuteNonQuery()

            ' Set all items as despatched
            strSQL = "UPDATE DSDBA.DOCUMENT_ITEMS" & vbNewLine
            ' The order is used as a trigger to despatch items in Taltavel, hence you lose stocks which you don't
            ' stock in your warehouse which dispatches the goods.  This means that stocks don't match
            If strDocumentType = "SO" Then
                ' Sales order items get 'DS' while every other document type gets 'D'. The header
                ' always gets 'D'.
                strSQL = strSQL & " SET STATUS = 'DS'" & vbNewLine
            Else
                strSQL = strSQL & " SET STATUS = 'D'" & vbNewLine
            End If
            Select Case My.Computer.Name
                Case "devbox1.example", "devbox2.example", "devbox3.example"
                    strSQL = strSQL & ", INVOICE_STATUS = 'IV'" & vbNewLine
                    strSQL = strSQL & ", COMPLETE = 'Y'" & vbNewLine
                Case Else
                    ' Do nothing
            End Select
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            ' The header and item updates are not in one transaction. If this statement fails, the
            ' header keeps status 'D' and False is returned.
            command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@DocumentNo", strTaltavelDoc)
            command.ExecuteNonQuery()

            ' Close the database
            sqlConnection1.Close()
            ' True means both statements ran without an exception. The number of rows affected is
            ' not checked.
            blnReturn = True


        Catch ex As Exception
            ' Do nothing

        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' This simple routine changes the document date on a given document - nothing more.
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="dtNewDate">The date to insert on the document</param>
    ''' <returns>TRUE = Update is ok</returns>
    Public Shared Function UpdateDocumentDate(ByVal dl As clsDatabaseLogon, _
                                               ByVal strDocumentNo As String, _
                                               ByVal dtNewDate As DateTime) _
                                       As Boolean

        Dim blnReturn As Boolean = False
        Dim sqlConnection1 As New SqlClient.SqlConnection
        Dim strSQL As String

        ' Open the database
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Build up the SQL statement to update the tables
        strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
        ' Only the date is written, so any time of day in dtNewDate is dropped.
        strSQL = strSQL & " SET DOCUMENT_DATE = '" & ssDatesAndTimes.ssSQLDateString(dtNewDate) & "'" & vbNewLine
        ' There is no company filter, so every document with this number is changed, whichever
        ' company it belongs to.
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine

        ' Perform the updates
        Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
        AddParameter(command, "@DocumentNo", strDocumentNo)
        command.ExecuteNonQuery()

        ' Close the database
        sqlConnection1.Close()
        ' There is no Try, so errors reach the caller. When True is returned, no matched row is
        ' implied.
        blnReturn = True

        ' Return the result
        Return blnReturn

    End Function

    ''' <summary>
    ''' Changes the account used for VAT when a supplier delivery details do not match what has been selected.
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="intRateNumber">A value between 1 and 3.  It is the VAT rate on the document we want to arrange</param>
    ''' <param name="strVATAccount">The nominal account to use</param>
    ''' <returns>TRUE = Update is ok</returns>
    Public Shared Function UpdateVATAccountOnDocument(ByVal dl As clsDatabaseLogon, _
                                                           ByVal strDocumentNo As String, _
                                                           ByVal intRateNumber As Integer, _
                                                           ByVal strVATAccount As String) _
                                                   As Boolean

        Dim blnReturn As Boolean = False
        Dim sqlConnection1 As New SqlClient.SqlConnection
        Dim strSQL As String

        ' Open the database
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Set the VAT account on the document header
        strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
        ' Column names cannot be parameters, so the rate number is built into the name: 2 gives
        ' VAT_ACCOUNT_RATE2. Only 1 to 3 are documented.
        strSQL = strSQL & " SET VAT_ACCOUNT_RATE" & CStr(intRateNumber) & vbNewLine
        strSQL = strSQL & " = @VATAccount" & vbNewLine
        ' As with the date update, there is no company filter on this statement.
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine

        ' Perform the updates
        Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
        AddParameter(command, "@VATAccount", strVATAccount)
        AddParameter(command, "@DocumentNo", strDocumentNo)
        command.ExecuteNonQuery()

        ' Close the database
        sqlConnection1.Close()
        blnReturn = True

        ' Return the result
        Return blnReturn

    End Function

    ''' <summary>
    ''' Changes the VAT rate on all of the items on the given document, recalculates the VAT value
    ''' for each line and then updates the header up to the stated rate
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="dblDocXrate">The document exchange rate</param>
    ''' <param name="intRateNumber">A number between 1 and 3 inclusive</param>
    ''' <param name="strRateCode">An existing Taltavel VAT rate code (usually the person running this check will have deally with this.</param>
    ''' <param name="dblNewRate">The new VAT rate</param>
    ''' <returns>The value of the relevant VAT total</returns>
    ''' <remarks>Will return 0 if no lines carry the rate code.</remarks>
    Public Shared Function UpdateVatRateOnDocument(ByVal dl As clsDatabaseLogon, _
                                                           ByVal strDocumentNo As String, _
                                                           ByVal dblDocXrate As Double, _
                                                           ByVal intRateNumber As Integer, _
                                                           ByVal strRateCode As String, _
                                                           ByVal dblNewRate As Double) _
                                                   As Double

        ' There is no Try in this routine, so connection or SQL errors reach the caller instead of
        ' a return value.
        Dim dblReturn As Double = 0.0
        Dim sqlConnection1 As New SqlClient.SqlConnection
        Dim strSQL As String

        ' Open the database
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Update the lines on the document - the VAT totals won't match initially
        strSQL = "UPDATE DSDBA.DOCUMENT_ITEMS" & vbNewLine
        strSQL = strSQL & " SET TAX_RATE = " & CStr(dblNewRate) & "," & vbNewLine
        ' For example, a rate of 20 becomes a multiplier of 0.2, and a line with HOME_NET_VALUE
        ' 123.45 gets VAT_VALUE ROUND(24.69, 2) = 24.69.
        strSQL = strSQL & " VAT_VALUE = ROUND(HOME_NET_VALUE * " & CStr(dblNewRate / 100) & ", 2)," & vbNewLine
        ' The document currency VAT is derived from the home net value times the exchange rate.
        ' For example, 123.45 * 0.2 * 1.1 = 27.159, which rounds to 27.16.
        strSQL = strSQL & " DOCUMENT_VAT_VALUE = ROUND(HOME_NET_VALUE * " & CStr(dblNewRate / 100) & " * " & CStr(dblDocXrate) & ", 2)" & vbNewLine
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
        strSQL = strSQL & " AND TAX_CODE = @RateCode"
        Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
        AddParameter(command, "@DocumentNo", strDocumentNo)
        AddParameter(command, "@RateCode", strRateCode)
        ' The lines are updated first so that the header sums below read the new line values.
        ' Running the header update first would store the old totals.
        command.ExecuteNonQuery()

        ' Correct the header VAT totals
        strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
        ' The rate number picks the header column pair and the rate code picks the lines. Nothing
        ' here checks that they refer to the same rate. With 2, the columns are VAT_TOTAL_RATE2
        ' and DOCUMENT_VAT_TOTAL_RATE2.
        strSQL = strSQL & " SET VAT_TOTAL_RATE" & CStr(intRateNumber) & " =" & vbNewLine
        ' SUM over no rows gives NULL, so when no line carries the rate code both header totals
        ' are set to NULL rather than 0.
        strSQL = strSQL & " (SELECT SUM(VAT_VALUE)" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
        strSQL = strSQL & " AND TAX_CODE = @RateCode)," & vbNewLine
        strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE" & CStr(intRateNumber) & " =" & vbNewLine
        strSQL = strSQL & " (SELECT SUM(DOCUMENT_VAT_VALUE)" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
        strSQL = strSQL & " AND TAX_CODE = @RateCode)" & vbNewLine
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
        command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
        AddParameter(command, "@DocumentNo", strDocumentNo)
        AddParameter(command, "@RateCode", strRateCode)
        command.ExecuteNonQuery()

        ' Return the result from the lines
        strSQL = "SELECT SUM(VAT_VALUE)" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
        strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
        strSQL = strSQL & " AND TAX_CODE = @RateCode"
        Dim mycommand As New SqlClient.SqlCommand(strSQL, sqlConnection1)
        AddParameter(mycommand, "@DocumentNo", strDocumentNo)
        AddParameter(mycommand, "@RateCode", strRateCode)
        Dim myDA As New SqlClient.SqlDataAdapter
        Dim myDataSet As New DataSet("dsLookup")

        myDA.SelectCommand = mycommand
        myDA.Fill(myDataSet, "Lookup")

        ' Grab the value from the result (it stays zero when there is no total)
        If myDataSet.Tables(0).Rows.Count > 0 Then
            Dim myRow As DataRow = myDataSet.Tables(0).Rows(0)
            ' A NULL sum leaves the return at 0, which is how the "no lines" case in the remarks
            ' comes about.
            If Not IsDBNull(myRow(0)) Then dblReturn = CDbl(myRow(0))
        End If

        ' Clean up after the lookup
        myDA = Nothing
        myDataSet = Nothing

        ' Close the database
        sqlConnection1.Close()

        ' Return
        Return dblReturn

    End Function

    ''' <summary>
    ''' Sets a shop flooring job as posted into the accounts.
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="strNewMELRETIXDocumentNo">A valid generated MELRETIX document number</param>
    ''' <param name="blnUnSet">If TRUE, the status will revert to authorised</param>
    ''' <returns>TRUE = Document successfully updated</returns>
    Public Shared Function SetDocumentAsPosted(ByVal dl As clsDatabaseLogon, _
                                                   ByVal strDocumentNo As String, _
                                                   ByVal strNewMELRETIXDocumentNo As String, _
                                                   ByVal blnUnSet As Boolean) _
                                           As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        ' The connection is opened outside the Try, so a failure to open reaches the caller rather
        ' than returning False.
        sqlConnection1.Open()

        Dim command As SqlClient.SqlCommand
        Try
            Using sqlConnection1
                command = New SqlClient.SqlCommand
                command.Connection = sqlConnection1

                ' Build up the SQL statement to update the tables
                strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
                ' Unsetting clears the accounting number and posted date and returns the status to
                ' 'A'. In that case the MELRETIX number is ignored.
                If blnUnSet = True Then
                    strSQL = strSQL & " SET ACCOUNTING_DOC_NUM = NULL," & vbNewLine
                    strSQL = strSQL & " POSTED_DATE = NULL," & vbNewLine
                    strSQL = strSQL & " STATUS = 'A'" & vbNewLine
                Else
                    strSQL = strSQL & " SET ACCOUNTING_DOC_NUM = @MELRETIXDocumentNo," & vbNewLine
                    ' The posted time comes from the clock of the machine running this code, not
                    ' from the database server.
                    strSQL = strSQL & " POSTED_DATE = '" & Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "'," & vbNewLine
                    strSQL = strSQL & " STATUS = 'P'" & vbNewLine
                    ' The parameter is added only in this branch, the only one whose SQL refers to
                    ' it.
                    AddParameter(command, "@MELRETIXDocumentNo", strNewMELRETIXDocumentNo)
                End If
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
                AddParameter(command, "@Company", dl.CompanyCode)
                AddParameter(command, "@DocumentNo", strDocumentNo)
                command.CommandText = strSQL
                command.ExecuteNonQuery()
                blnReturn = True
            End Using
        Catch ex As Exception
            ' The message appears only in test mode. Otherwise the caller sees just False.
            If dl.TestMode = True Then MessageBox.Show("Error in SetDocumentAsPosted: " & ex.Message)

        End Try
        sqlConnection1.Close()
        Return blnReturn

    End Function

    ''' <summary>
    ''' Records the document as having being acknowledged as printed into the accounts
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="blnRelease">If TRUE, the document will be set for posting</param>
    ''' <returns>TRUE = Document successfully updated</returns>
    Public Shared Function SetDocumentAsAcknowledged(ByVal dl As clsDatabaseLogon, _
                                       ByVal strDocumentNo As String, _
                                       ByVal blnRelease As Boolean) _
                               As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Dim command As SqlClient.SqlCommand
        Try
            Using sqlConnection1
                command = New SqlClient.SqlCommand
                command.Connection = sqlConnection1

                ' Update the document header as acknowledged
                strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
                strSQL = strSQL & " SET CP_ACKNOWLEDGED = 'Y'," & vbNewLine
                strSQL = strSQL & " CP_ACKNOWLEDGED_BY = @UserName," & vbNewLine
                ' Only the date is stored, without a time of day.
                strSQL = strSQL & " CP_ACKNOWLEDGED_DATE = '" & ssDatesAndTimes.ssSQLDateString(Date.Now) & "'," & vbNewLine
                ' ISNULL makes the first acknowledgement count 1 instead of leaving NULL. Every
                ' call adds one more.
                strSQL = strSQL & " COPIES_PRINTED = ISNULL(COPIES_PRINTED,0) + 1" & vbNewLine
                ' The release fields are appended with leading commas, so COPIES_PRINTED must
                ' remain the last unconditional assignment.
                If blnRelease Then
                    strSQL = strSQL & ", CP_RELEASED = 'Y'" & vbNewLine
                    strSQL = strSQL & ", CP_RELEASED_BY = @UserName" & vbNewLine
                    strSQL = strSQL & ", CP_RELEASED_DATE = '" & ssDatesAndTimes.ssSQLDateString(Date.Now) & "'" & vbNewLine
                End If
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
                ' One @UserName parameter serves both the acknowledged-by and released-by
                ' references.
                AddParameter(command, "@UserName", dl.UserName)
                AddParameter(command, "@Company", dl.CompanyCode)
                AddParameter(command, "@DocumentNo", strDocumentNo)
                command.CommandText = strSQL
                command.ExecuteNonQuery()
                blnReturn = True
            End Using
        Catch ex As Exception
            If dl.TestMode = True Then MessageBox.Show("Error in SetDocumentAsAcknowledged: " & ex.Message)

        End Try
        sqlConnection1.Close()
        Return blnReturn
    End Function

    ''' <summary>
    ''' Sets any other data in response to changes within the user interface
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="strWhich">Specify whether this is acknowledge of release</param>
    ''' <param name="strYN">The value to be set</param>
    ''' <returns>TRUE = Document successfully updated</returns>
    Public Shared Function SetCPStatus(dl As clsDatabaseLogon, _
                                       strDocumentNo As String, _
                                       strWhich As String, _
                                       strYN As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        Dim command As SqlClient.SqlCommand
        Try
            Using sqlConnection1
                command = New SqlClient.SqlCommand
                command.Connection = sqlConnection1

                ' Update the requested status on the document header
                Dim strColumn As String = "CP_" & Replace(strWhich, "]", "]]")
                strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
                strSQL = strSQL & " SET [" & strColumn & "] = @YN," & vbNewLine
                strSQL = strSQL & " [" & strColumn & "_BY] = @UserName," & vbNewLine
                ' The user and date are written whatever value strYN sets, including when a flag
                ' is being cleared.
                strSQL = strSQL & " [" & strColumn & "_DATE] = '" & ssDatesAndTimes.ssSQLDateString(Date.Now) & "'" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
                AddParameter(command, "@YN", strYN)
                AddParameter(command, "@UserName", dl.UserName)
                AddParameter(command, "@Company", dl.CompanyCode)
                AddParameter(command, "@DocumentNo", strDocumentNo)
                command.CommandText = strSQL
                command.ExecuteNonQuery()
                blnReturn = True
            End Using
        Catch ex As Exception
            If dl.TestMode = True Then MessageBox.Show("Error in SetCPStatus: " & ex.Message)

        End Try
        sqlConnection1.Close()
        Return blnReturn
    End Function

    ''' <summary>
    ''' This routine performs a simple delete on a document line and its potential sub items
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="strItemID">A valid item id</param>
    ''' <param name="intReplicaItemSeq">The replica line number to be removed</param>
    ''' <returns>TRUE = Item and potential children deleted</returns>
    Public Shared Function RemoveItemAndSubItems(ByVal dl As clsDatabaseLogon, _
                                                 ByVal strDocumentNo As String, _
                                                 ByVal strItemID As String, _
                                                 ByVal intReplicaItemSeq As Integer) _
                                                 As Boolean

        Dim blnReturn As Boolean = False

        Try
            Dim strSQL As String
            Dim sqlConnection1 As New SqlClient.SqlConnection
            sqlConnection1.ConnectionString = dl.ConnectString
            ' Here the open is inside the Try, so a connection failure returns False instead of
            ' raising.
            sqlConnection1.Open()
            Using sqlConnection1
                Dim command As New SqlClient.SqlCommand
                command.Connection = sqlConnection1
                ' The parameters are added once and reused by both statements, because only
                ' CommandText changes on the same command.
                AddParameter(command, "@Company", dl.CompanyCode)
                AddParameter(command, "@DocumentNo", strDocumentNo)
                AddParameter(command, "@ItemID", strItemID)

                ' Firstly remove all potential sub items
                strSQL = "DELETE FROM " & vbNewLine
                strSQL = strSQL & " PCSDBA.D_DOCUMENT_SUBITEMS" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
                strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbNewLine
                ' An Integer converts to digits and an optional minus sign only, so it can be
                ' placed directly in the text.
                strSQL = strSQL & " AND REPLICA_ITEM_SEQ = " & CStr(intReplicaItemSeq)
                command.CommandText = strSQL
                command.ExecuteNonQuery()

                ' Now remove the item
                strSQL = "DELETE FROM " & vbNewLine
                strSQL = strSQL & " DSDBA.DOCUMENT_ITEMS" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
                strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbNewLine
                strSQL = strSQL & " AND REPLICA_ITEM_SEQ = " & CStr(intReplicaItemSeq)
                command.CommandText = strSQL
                command.ExecuteNonQuery()
                ' Set the return value
                blnReturn = True

            End Using

            ' Close the database
            sqlConnection1.Close()

        Catch ex As Exception
            ' Do nothing

        End Try

        ' Return
        Return blnReturn

    End Function

    ''' <summary>
    ''' This routine clears the delay_allocation field on all sales orders.  This is to cope with the
    ''' situation of orders being used to secure stock allocation until despatches occurred.
    ''' As it happens, this field causes Taltavel to dump the order into Advanced
    ''' Allocation which generally isn't the case with these orders.
    ''' Strictly speaking, this is an unneeded field as it really serves one particular purpose and should
    ''' be removed.
    ''' Found the problem when a run caused all of the ship allocs on Taltavel to become detached
    ''' near Christmas 2011.  The real problem is with the Check of alcs.  1/ Make sure Advanced Allocation
    ''' is not switched off.  2/ Allocations are illogically set to the user running the server.
    ''' </summary>
    ''' <param name="dl">a valid database logon object</param>
    ''' <returns>TRUE = flags reset ok</returns>
    Public Shared Function ClearAllocateOnPrintFlags(ByVal dl As clsDatabaseLogon) As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String

        ' Open the database
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Clear the flags
        Try

            ' Build up the SQL statement
            ' This query clears the delay allocation flag on all sales orders which have it set
            strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
            strSQL = strSQL & " SET DELAY_ALLOCATION = NULL" & vbNewLine
            ' This affects every company. Only rows flagged 'Y' are touched, and they are set to
            ' NULL rather than 'N'.
            strSQL = strSQL & " WHERE DOCUMENT_TYPE = 'SO' " & vbNewLine
            strSQL = strSQL & " AND DELAY_ALLOCATION = 'Y'"

            ' Run the update and set the return value
            Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            command.ExecuteNonQuery()
            blnReturn = True
        Catch ex As Exception
            If dl.TestMode = True Then MessageBox.Show("Error:" & vbNewLine & ex.Message)
        End Try

        ' Close the database
        sqlConnection1.Close()

        ' Return value
        Return blnReturn

    End Function

    ''' <summary>
    ''' Recalculates the number of items currently on PO, SO or WO and updates the relevant ITEM record
    ''' </summary>
    ''' <param name="dl">a valid database logon object</param>
    ''' <param name="strWhich">This would be SO, PO or WO to indicated which on orders figures are to be updated</param>
    ''' <returns>TRUE = on order figures updated ok</returns>
    Public Shared Function UpdateOnOrderFigures(ByVal dl As clsDatabaseLogon, _
                                               ByVal strWhich As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String

        ' Open the database
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Get the items and update their on order figures
        Try

            ' Build up the SQL statement
            ' First get a list of all items in the module that we want
            strSQL = "SELECT I.ITEM_ID" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbNewLine
            ' Without a module filter the join returns one row per module an item belongs to. The
            ' same item can then be passed on more than once.
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbNewLine
            strSQL = strSQL & " ON MI.COMPANY = I.COMPANY" & vbNewLine
            strSQL = strSQL & " AND MI.ITEM_ID = I.ITEM_ID" & vbNewLine
            strSQL = strSQL & " WHERE I.COMPANY = @Company " & vbNewLine
            strSQL = strSQL & " AND I.STATUS = 'A'" & vbNewLine
            ' Items with zero or null total stock are skipped here, so their on-order figures are
            ' not recalculated by this routine.
            strSQL = strSQL & " AND ISNULL(I.TOTAL_STOCK,0) <> 0" & vbNewLine

            ' Now add the correct components for the requested module
            Select Case strWhich
                Case "SO"
                    strSQL = strSQL & " AND MI.MODULE = 'SA'" & vbNewLine
                Case "PO"
                    strSQL = strSQL & " AND MI.MODULE = 'PU'" & vbNewLine
                Case "WO"
                    strSQL = strSQL & " AND MI.MODULE = 'ST'" & vbNewLine
                ' An unrecognised value adds no module filter, so active stocked items from every
                ' module are returned, and the value is still passed on unchanged.
                Case Else
                    ' Do nothing
            End Select
            strSQL = strSQL & " ORDER BY I.ITEM_ID"

            ' Get the list from Taltavel; if none in there then the loop below will not execute
            Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@Company", dl.CompanyCode)
            Dim myDA As New SqlClient.SqlDataAdapter
            Dim myDataSet As New DataSet("dsLookup")
            myDA.SelectCommand = command
            myDA.Fill(myDataSet, "Lookup")

            ' Now perform the updates
            Dim intCount As Integer
            For intCount = 0 To myDataSet.Tables(0).Rows.Count - 1
                ' The result is overwritten on every pass, so it reflects only the last item
                ' processed. An earlier failure is not kept, and with no matching items the result
                ' stays False.
                blnReturn = clsTaltavelSPs.UpdateOnOrderFigs(dl, _
                                                             CStr(myDataSet.Tables(0).Rows(intCount).Item(0)), _
                                                             strWhich)
            Next

        Catch ex As Exception
            If dl.TestMode = True Then MessageBox.Show("Error:" & vbNewLine & ex.Message)
        End Try

        ' Close the database
        sqlConnection1.Close()

        ' Return value
        Return blnReturn

    End Function

    ''' <summary>
    ''' Puts the lowest level sublocation in the warehouse as the default
    ''' </summary>
    ''' <param name="dl">a valid database logon object</param>
    ''' <param name="strItemID">the item to apply the setting to</param>
    ''' <param name="strMainLoc">the main sublocation or warehosue code</param>
    ''' <param name="strSubLoc">the child sublocation or stock location</param>
    ''' <returns>TRUE = sublocation set as default in taltavel</returns>
    Public Shared Function SetDefaultSubLocation(ByVal dl As clsDatabaseLogon, _
                                                  ByVal strItemID As String, _
                                                  ByVal strMainLoc As String, _
                                                  ByVal strSubLoc As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String

        ' Initialise the logon and check that all is correct
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Set the default location
        Try

            ' Insert or update the stock location record for the item
            strSQL = "IF NOT EXISTS (SELECT 'x'" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.STOCKLOCATION_ITEM" & vbNewLine
            strSQL = strSQL & " WHERE STOCK_LOCATION = @MainLoc" & vbNewLine
            strSQL = strSQL & " AND ITEM_ID = @ItemID)" & vbNewLine
            strSQL = strSQL & " INSERT DSDBA.STOCKLOCATION_ITEM" & vbNewLine
            ' The INSERT has no column list, so it depends on the table's column order: item, main
            ' location, company, sublocation, then six NULLs. Adding or reordering columns in
            ' STOCKLOCATION_ITEM changes what this writes.
            strSQL = strSQL & " SELECT @ItemID, @MainLoc, @Company, " _
                     & "@SubLoc, NULL, NULL, NULL, NULL, NULL, NULL" & vbNewLine
            strSQL = strSQL & " ELSE" & vbNewLine
            strSQL = strSQL & " UPDATE DSDBA.STOCKLOCATION_ITEM" & vbNewLine
            strSQL = strSQL & " SET SUBLOCATION = @SubLoc" & vbNewLine
            strSQL = strSQL & " WHERE STOCK_LOCATION = @MainLoc" & vbNewLine
            strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbNewLine
            Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@ItemID", strItemID)
            AddParameter(command, "@MainLoc", strMainLoc)
            AddParameter(command, "@SubLoc", strSubLoc)
            AddParameter(command, "@Company", dl.CompanyCode)
            command.ExecuteNonQuery()

            ' Return the result
            blnReturn = True
        Catch ex As Exception
            ' Do nothing
        End Try

        ' Close the database
        sqlConnection1.Close()

        ' Return
        Return blnReturn

    End Function

    ''' <summary>
    ''' Updates all items with a given stocktake date
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strDocumentNo">A valid document number</param>
    ''' <param name="dtStocktakeDate">A valid date</param>
    ''' <returns>TRUE = Document successfully updated</returns>
    Public Shared Function SetStockTakeDateOnItems(ByVal dl As clsDatabaseLogon, _
                                                   ByVal strDocumentNo As String, _
                                                   Optional ByVal dtStocktakeDate As Date = Nothing) _
                                           As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String

        'Initialise the logon and check that all is correct
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Set the stocktake date to NOW if no date is supplied
        If dtStocktakeDate = Nothing Then dtStocktakeDate = Date.Now

        ' Perform the update
        Dim command As SqlClient.SqlCommand
        Try
            Using sqlConnection1
                command = New SqlClient.SqlCommand
                command.Connection = sqlConnection1

                ' Update the detail lines
                strSQL = "UPDATE DSDBA.ITEMS" & vbNewLine
                strSQL = strSQL & " SET LAST_STOCKTAKE = '" & ssDatesAndTimes.ssSQLDateString(dtStocktakeDate) & "'" & vbNewLine
                strSQL = strSQL & " WHERE ITEM_ID IN " & vbNewLine
                strSQL = strSQL & " (SELECT DISTINCT ITEM_ID " & vbNewLine
                strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
                ' Lines with status 'ZZ' are left out. Neither the line lookup nor the ITEMS
                ' update filters by company.
                strSQL = strSQL & " AND STATUS <> 'ZZ')"
                AddParameter(command, "@DocumentNo", strDocumentNo)
                command.CommandText = strSQL
                command.ExecuteNonQuery()
                blnReturn = True
            End Using
        Catch ex As Exception
            If dl.TestMode = True Then MessageBox.Show("Error in SetDocumentAsAcknowledged: " & ex.Message)

        End Try

        ' Close the Taltavel database
        sqlConnection1.Close()

        ' Return the result
        Return blnReturn

    End Function

    ''' <summary>
    ''' Delete any previous values and update the figures from Taltavel into the Stock Period Value table on MELRETIX.
    ''' </summary>
    ''' <param name="dl">a valid database logon object</param>
    ''' <param name="strYearAndPeriod">The year and period separated by a colon</param>
    ''' <returns>NUMBER OF VALUES WRITTEN - negative  if error</returns>
    Public Shared Function UpdateStockPeriodValue(ByVal dl As clsDatabaseLogon, _
                                                  ByVal strYearAndPeriod As String) As Integer

        Dim intReturn As Integer = 0
        Dim strSQL As String
        Dim sqlConnection1 As New SqlClient.SqlConnection

        ' First delete any values for the given year and period
        Try
            ' The text left of the colon is used as the year code and the text right of it as the
            ' period.
            Dim strYear As String = ssStrings.ssLeftOfChar(strYearAndPeriod, ":")
            Dim strPeriod As String = ssStrings.ssRightOfChar(strYearAndPeriod, ":")

            ' Initialise the logon and check that all is correct
            sqlConnection1.ConnectionString = dl.ConnectString
            sqlConnection1.Open()

            ' Get the number of existing records
            strSQL = "SELECT COUNT(*)" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.STOCK_PERIOD_VALUE" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND YEARCODE = @Year" & vbNewLine
            strSQL = strSQL & " AND PERIOD = @Period"
            Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@Year", strYear)
            AddParameter(command, "@Period", strPeriod)
            ' The delete runs only when rows already exist, so a first load for a period skips
            ' straight to the insert.
            Dim intNumRecords As Integer = CType(command.ExecuteScalar, Integer)

            If intNumRecords > 0 Then
                ' Delete the current records for the given period
                strSQL = "DELETE" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.STOCK_PERIOD_VALUE" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND YEARCODE = @Year" & vbNewLine
                strSQL = strSQL & " AND PERIOD = @Period"
                command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
                AddParameter(command, "@Company", dl.CompanyCode)
                AddParameter(command, "@Year", strYear)
                AddParameter(command, "@Period", strPeriod)
                Dim intRowsDeleted As Integer = command.ExecuteNonQuery()
                ' Return codes are -1 when rows were counted but none were deleted, and -2 on any
                ' exception. Otherwise the result is the number of rows inserted, which can be 0.
                If intRowsDeleted = 0 Then Return -1
            End If

            ' Insert whatever is in the Taltavel MELRETIX for the given period
            strSQL = "INSERT DSDBA.STOCK_PERIOD_VALUE" & vbNewLine
            strSQL = strSQL & " SELECT SB.COMPANY," & vbNewLine
            strSQL = strSQL & " SB.ITEM_ID," & vbNewLine
            strSQL = strSQL & " @Year," & vbNewLine
            strSQL = strSQL & " @Period, " & vbNewLine
            ' The quantity is scaled by the SKU factor over the purchase factor, then multiplied
            ' by the average price. For example, factors 12 and 4 with quantity 2 give 6, and a
            ' price of 1.5 gives 9.0000. A missing unit defaults to a factor of 1, and a missing
            ' price gives 0.
            strSQL = strSQL & " ROUND(SUM(( ISNULL(UD.CONV_FACTOR,1)" & vbNewLine
            strSQL = strSQL & " / ISNULL(UP.CONV_FACTOR,1))* SB.QUANTITY)" & vbNewLine
            strSQL = strSQL & " * ISNULL(I.AVERAGE_PRICE,0),4) AS VALUE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.STOCK_BALANCE SB" & vbNewLine
            strSQL = strSQL & " INNER JOIN DSDBA.ITEMS I" & vbNewLine
            strSQL = strSQL & " ON SB.COMPANY = I.COMPANY" & vbNewLine
            strSQL = strSQL & " AND SB.ITEM_ID = I.ITEM_ID" & vbNewLine
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbNewLine
            strSQL = strSQL & " ON SB.COMPANY = MI.COMPANY" & vbNewLine
            strSQL = strSQL & " AND SB.ITEM_ID = MI.ITEM_ID" & vbNewLine
            strSQL = strSQL & " LEFT JOIN DSDBA.UNITS_OF_MEASURE UP" & vbNewLine
            strSQL = strSQL & " ON I.PURCH_UOM = UP.UOM_CODE" & vbNewLine
            strSQL = strSQL & " LEFT JOIN DSDBA.UNITS_OF_MEASURE UD" & vbNewLine
            strSQL = strSQL & " ON I.SKU_UNITS = UD.UOM_CODE" & vbNewLine
            strSQL = strSQL & " WHERE SB.COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND MI.MODULE = 'ST'" & vbNewLine
            ' Grouping by item sums all stock balance rows for an item into one value row.
            strSQL = strSQL & " GROUP BY SB.COMPANY, SB.ITEM_ID, I.AVERAGE_PRICE" & vbNewLine
            strSQL = strSQL & " ORDER BY SB.COMPANY, SB.ITEM_ID"
            command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@Year", strYear)
            AddParameter(command, "@Period", strPeriod)
            intReturn = command.ExecuteNonQuery

            ' Close the database
            sqlConnection1.Close()

        Catch ex As Exception
            intReturn = -2

        End Try

        ' Return
        Return intReturn

    End Function

    ''' <summary>
    ''' Adds the relevant default addresses to each of the supplied document types in MELRETIX
    ''' </summary>
    ''' <param name="dl">a valid database logon object</param>
    ''' <param name="strDocumentLabel">the document type</param>
    Public Shared Sub AddDefaultReferences(ByVal dl As clsDatabaseLogon, _
                                           ByVal strDocumentLabel As String)

        Dim strSQL As String
        Dim strError As String

        ' Now add the six reference fields
        Dim intCount As Short
        ' Six rows are added per call, REFERENCE_1 to REFERENCE_6, labelled "Reference 1" to
        ' "Reference 6".
        For intCount = 1 To 6

            ' Create the insert statement
            strSQL = "INSERT DSDBA.TEXT_FIELDS" & vbNewLine
            ' Like the location insert, this relies on the column order of TEXT_FIELDS because no
            ' column list is given.
            strSQL = strSQL & " SELECT 'DOCUMENTS'," & vbNewLine
            strSQL = strSQL & " 'REFERENCE_" & intCount.ToString & "'," & vbNewLine
            strSQL = strSQL & " 'Y'," & vbNewLine
            strSQL = strSQL & " 'Reference " & intCount.ToString & "'," & vbNewLine
            ' Doubling single quotes keeps the label inside one SQL string literal, so A'B becomes
            ' 'A''B'.
            strSQL = strSQL & " 'N','N','TF','" & Replace(strDocumentLabel, "'", "''") & "'" & vbNewLine

            ' Clear the error message box
            strError = ""

            ' Now execute the script to insert the reference field
            Dim result As Integer = ssDatabaseServices.ssExecuteScript(dl, strError, _
                                         strSQL, 30)

            ' Construct the standard user message
            If result <> 1 Then
                ' Any result other than 1 is reported, once per failing field, and the loop
                ' carries on with the remaining fields.
                MessageBox.Show("Error adding defaults:" & vbNewLine & strError, _
                                dl.AppAndVersion(2), _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Runs a number of quick update on the deliver and invoice addresses.
    ''' If a record is set as the default, it will do. Unfortunately, a default check box will also be marked
    ''' on the drop down press.  This routine will find out the most recent address and set that as default, ie
    ''' the last deliver or invoice address, whichever is the highest sequence number.
    ''' </summary>
    ''' <param name="dl">A valid database logon object</param>
    ''' <param name="strLedger">The ledger of the mini record</param>
    ''' <param name="strAccount">The account of the mini record</param>
    ''' <param name="strAddressType">The address type of the mini record</param>
    ''' <param name="strSubType">The subtype of the mini record</param>
    ''' <param name="intSeqNo">The sequence number of the mini record</param>
    Public Shared Sub SetOtherAddressesAsNonDefault(ByVal dl As clsDatabaseLogon, _
             ByVal strLedger As String, _
             ByVal strAccount As String, _
             ByVal strAddressType As String, _
             ByVal strSubType As String, _
             ByVal intSeqNo As Integer)


        ' Work out the other sub type
        Dim strSQL As String
        ' Any sub type other than "I" maps to "I", so "D" gives "I", and so does any unexpected
        ' value.
        Dim strNewSubType As String = "I"
        If strSubType = "I" Then strNewSubType = "D"
        Dim sqlConnection1 As New SqlClient.SqlConnection
        sqlConnection1.ConnectionString = dl.ConnectString
        sqlConnection1.Open()

        ' Errors are swallowed and the Sub returns nothing, so the caller cannot tell whether any
        ' of the three updates ran.
        Try

            ' Setting all addresses of the same type as non default except the one we want
            strSQL = "UPDATE DSDBA.ADDRESSES" & vbNewLine
            strSQL = strSQL & " SET DEFAULT_ADDRESS = 'N'" & vbNewLine
            strSQL = strSQL & " WHERE ADDRESS_TYPE = @AddressType" & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
            strSQL = strSQL & " AND ACCOUNT = @Account" & vbNewLine
            strSQL = strSQL & " AND SUB_TYPE = @SubType" & vbNewLine
            ' The record with intSeqNo is excluded from all three updates, so its own default flag
            ' is never changed here.
            strSQL = strSQL & " AND SEQNO <> " & CStr(intSeqNo)
            Dim command As New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@AddressType", strAddressType)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@Ledger", strLedger)
            AddParameter(command, "@Account", strAccount)
            AddParameter(command, "@SubType", strSubType)
            command.ExecuteNonQuery()

            ' Set the master address as non default
            strSQL = "UPDATE DSDBA.ADDRESSES" & vbNewLine
            strSQL = strSQL & " SET DEFAULT_ADDRESS = 'N'" & vbNewLine
            strSQL = strSQL & " WHERE ADDRESS_TYPE = @AddressType" & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
            strSQL = strSQL & " AND ACCOUNT = @Account" & vbNewLine
            strSQL = strSQL & " AND SUB_TYPE = 'A'" & vbNewLine
            ' Master address rows (SUB_TYPE 'A') use DEFAULT_ADDRESS to hold a sub type letter as
            ' well as Y or N. A master row flagged for this sub type loses that flag.
            strSQL = strSQL & " AND DEFAULT_ADDRESS = @SubType" & vbNewLine
            strSQL = strSQL & " AND SEQNO <> " & CStr(intSeqNo)
            command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@AddressType", strAddressType)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@Ledger", strLedger)
            AddParameter(command, "@Account", strAccount)
            AddParameter(command, "@SubType", strSubType)
            command.ExecuteNonQuery()

            ' Now set the record which cannot be altered as the default
            strSQL = "UPDATE DSDBA.ADDRESSES" & vbNewLine
            ' A master row still marked 'Y' is narrowed to the other sub type. For example, with
            ' strSubType "D", a 'Y' master row becomes 'I' and a 'D' master row became 'N' above.
            strSQL = strSQL & " SET DEFAULT_ADDRESS = @NewSubType" & vbNewLine
            strSQL = strSQL & " WHERE ADDRESS_TYPE = @AddressType" & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
            strSQL = strSQL & " AND ACCOUNT = @Account" & vbNewLine
            strSQL = strSQL & " AND SUB_TYPE = 'A'" & vbNewLine
            strSQL = strSQL & " AND DEFAULT_ADDRESS = 'Y'" & vbNewLine
            strSQL = strSQL & " AND SEQNO <> " & CStr(intSeqNo)
            command = New SqlClient.SqlCommand(strSQL, sqlConnection1)
            AddParameter(command, "@NewSubType", strNewSubType)
            AddParameter(command, "@AddressType", strAddressType)
            AddParameter(command, "@Company", dl.CompanyCode)
            AddParameter(command, "@Ledger", strLedger)
            AddParameter(command, "@Account", strAccount)
            command.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' Close the connection
        sqlConnection1.Close()

    End Sub

    ''' <summary>
    ''' Adds a string value to a command as a parameter; a missing value is passed as an empty string
    ''' </summary>
    ''' <param name="command">The command to add the parameter to</param>
    ''' <param name="strName">The parameter name</param>
    ''' <param name="strValue">The value of the parameter</param>
    Private Shared Sub AddParameter(ByVal command As SqlClient.SqlCommand, _
                                    ByVal strName As String, _
                                    ByVal strValue As String)
        ' A missing value is sent as an empty string, not NULL, so comparisons match rows holding
        ' empty text rather than none.
        command.Parameters.AddWithValue(strName, If(strValue, ""))
    End Sub

End Class
