' Holds one company's row of PCSDBA.SYSTEM_SETTINGS in memory and moves it to and from SQL Server.
' A caller assigns DatabaseLogon first, because Save and Retrieve both take the connection string
' and company code from it. Retrieve resets every private field to a fixed default and then
' overlays the columns it finds. The properties expose those fields for reading or editing, and
' Save writes them back by updating the existing row or inserting a new one. Empty strings, zero
' numbers and an unset date go out as NULL, while NULL columns leave the defaults in place, so
' these values survive a round trip. Columns handled inside inner Try blocks are optional, and
' both methods report failure through a False result plus ErrorMessage instead of throwing.
Imports System.Data.SqlClient


''' <summary>
''' This class contains code to store record information needed for each individual PX system.
''' </summary>
Public Class clsPXSystemSettings

#Region "Declare variables"

    ''' <summary>
    ''' Supplies ConnectString and CompanyCode to both Save and Retrieve. When it is Nothing, either
    ''' method fails on its first access to it, and the resulting exception text ends up in
    ''' ErrorMessage.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' Written only when Save or Retrieve fails, with either a validation message or the exception
    ''' text. Neither method clears it on success, so it is meaningful only after a False result.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Zero stands for unset. Save stores NULL for 0, and Retrieve leaves 0 when the column is
    ''' NULL, so a stored value of 0 cannot be produced by this class.
    ''' </summary>
    Private mintPretaxSurchargesBeforeSeq As Integer
    ''' <summary>
    ''' The one mandatory setting besides the company code. An empty or Nothing value makes Save
    ''' return False, and Retrieve defaults it to "N".
    ''' </summary>
    Private mstrOverwriteOutput As String
    ''' <summary>
    ''' Six behaviour references that can also be read by number through the default property
    ''' BehaviourOfRef. Each one is saved as NULL when empty.
    ''' </summary>
    Private mstrBehaviourRef1 As String
    Private mstrBehaviourRef2 As String
    Private mstrBehaviourRef3 As String
    Private mstrBehaviourRef4 As String
    Private mstrBehaviourRef5 As String
    Private mstrBehaviourRef6 As String
    ''' <summary>
    ''' Six ledgers numbered like the behaviour references and readable through LedgerForRef(index).
    ''' Each one is saved as NULL when empty.
    ''' </summary>
    Private mstrLedgerForRef1 As String
    Private mstrLedgerForRef2 As String
    Private mstrLedgerForRef3 As String
    Private mstrLedgerForRef4 As String
    Private mstrLedgerForRef5 As String
    Private mstrLedgerForRef6 As String
    Private mstrLedgerForItems As String
    Private mstrLedgerForItemAcc As String
    Private mstrLedgerForItem2acc As String
    ''' <summary>
    ''' Byte item references where 0 means unset and is saved as NULL. A database value outside 0 to
    ''' 255 cannot convert to Byte, so Retrieve would throw and return False.
    ''' </summary>
    Private mbytItemRefForPerc As Byte
    Private mbytItemRefForSumm As Byte
    Private mbytItemRefForFneg As Byte
    Private mbytItemRefForPreo As Byte
    Private mstrPxSalesLedger As String
    Private mstrPxPurchaseLedger As String
    Private mstrSmtpServer As String
    ''' <summary>
    ''' Follows the same zero-means-NULL rule as the other item references, but it is exposed
    ''' through an untyped property.
    ''' </summary>
    Private mbytItemRefForLB As Byte
    Private mstrAllocateABCasMain As String
    Private mstrAllocateABCasSecondary As String
    ''' <summary>
    ''' Messaging settings, where 0 is saved as NULL and a NULL column reads back as 0.
    ''' </summary>
    Private mintMessagingStatements As Integer
    Private mintMessagingRemittances As Integer
    Private mintMessagingDespatches As Integer
    Private mintMessagingInvoices As Integer
    Private mintMessagingPurchOrders As Integer
    Private mintMessagingStatementsY As Integer
    Private mintMessagingAcknowledgements As Integer
    ''' <summary>
    ''' GDPR texts that are saved as NULL when empty. GdprNoticeOnEmails is the only one of the
    ''' three that Retrieve defaults to "N" rather than an empty string.
    ''' </summary>
    Private mstrGdprEmailNotice As String
    Private mstrGdprDefaultBasis As String
    Private mstrGdprNoticeOnEmails As String
    ''' <summary>
    ''' The five Post values are read and written together in one optional block, so if one of their
    ''' columns is missing, the later ones in that block are skipped as well.
    ''' </summary>
    Private mstrPostUser As String
    Private mstrPostPassword As String
    Private mstrPostDatabase As String
    Private mstrPostServer As String
    Private mstrPostSecGroup As String
    ''' <summary>
    ''' Both are defaulted to "N" by Retrieve and saved as NULL only when empty.
    ''' </summary>
    Private mstrReadReversalsFromMELRETIX As String
    Private mstrMELRETIXRulesAbsent As String
    ''' <summary>
    ''' Nothing, which is Date.MinValue, means unset. Save stores NULL for it and Retrieve restores
    ''' Nothing when the column is NULL.
    ''' </summary>
    Private mdtSearchCutoff As Date
    Private mstrSalesAlertsTo As String
    Private mstrAllowVariableSeqOnSpecItems As String
    ''' <summary>
    ''' Unlike the strings and numbers, these Boolean flags are written as they are on every Save,
    ''' so False is stored as a value rather than as NULL.
    ''' </summary>
    Private mblnUseItemGroupSecurity As Boolean
    Private mblnUseAccountSecurity As Boolean
    Private mblnForceCurrencyFromAccount As Boolean
    Private mblnForceVATFromAccount As Boolean
    Private mblnUseReadyDate As Boolean
    Private mblnClearRefOnCopyPO As Boolean
    Private mblnClearRefOnCopySO As Boolean
    ''' <summary>
    ''' Written even when zero. When the columns are NULL or absent, Retrieve gives them 2000 and
    ''' 4000.
    ''' </summary>
    Private mintUDOWarn As Integer
    Private mintUDOPrevent As Integer

#End Region

#Region "Save and Retrieve"

    ''' <summary>
    '''     This method is called to save the PX system
    '''     settings entity data to the database. The 
    '''     database logon is used as well. If no DatabaseLogon
    '''     is found in this instance then an error is returned.
    ''' </summary>
    ''' <returns>Boolean to indicate success or failure.</returns>
    ''' <remarks></remarks>
    Public Function Save() As Boolean

        ' Stays False on every early return and on any exception. It becomes True only after the
        ' adapter update has completed without throwing.
        Dim blnReturn As Boolean = False

        Dim strSQL As String
        Dim sqcSystemSettings As SqlConnection = Nothing
        Dim sdaSystemSettings As SqlDataAdapter
        Dim sdsSystemSettings As DataSet
        Dim sdrSystemSettings As DataRow
        Dim scmbSystemSettings As SqlCommandBuilder
        Dim intResult As Integer

        Try

            ' Create the command object and data set
            sqcSystemSettings = New SqlConnection
            ' This is the first access to mdl, so a missing DatabaseLogon surfaces here as an
            ' exception that the outer Catch turns into ErrorMessage.
            sqcSystemSettings.ConnectionString = mdl.ConnectString
            sqcSystemSettings.Open()

            ' Save the data
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.SYSTEM_SETTINGS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            ' The same SELECT is used to load the current row and to give the command builder a
            ' table shape to generate INSERT and UPDATE statements from.
            Dim sdcTemp As New SqlCommand(strSQL, sqcSystemSettings)
            ' The company code is passed as a parameter rather than placed in the SQL text.
            ' Appending an empty string turns a Nothing code into a zero-length string, because VB
            ' concatenation treats Nothing as empty.
            sdcTemp.Parameters.AddWithValue("@COMPANY", mdl.CompanyCode & "")
            sdaSystemSettings = New SqlDataAdapter
            ' The DataSet and its table name exist only for this call. The same table name has to
            ' be passed to Fill and Update so both work on the same table.
            sdsSystemSettings = New DataSet("dsInsert")
            sdaSystemSettings.SelectCommand = sdcTemp
            'save the date to the dataset with a tablename
            sdaSystemSettings.Fill(sdsSystemSettings, "Insert")
            ' The builder attaches itself to the adapter and produces the INSERT and UPDATE
            ' commands when Update runs. Generating an UPDATE depends on key information that the
            ' SELECT * returns from the table.
            scmbSystemSettings = New SqlCommandBuilder(sdaSystemSettings)

            ' Leaving this block, including through the validation Returns inside it, disposes the
            ' connection.
            Using sqcSystemSettings
                ' Add the data
                If sdsSystemSettings.Tables(0).Rows.Count = 0 Then
                    sdrSystemSettings = sdsSystemSettings.Tables(0).NewRow
                    sdsSystemSettings.Tables(0).Rows.Add(sdrSystemSettings)
                    ' Only a new row needs the company code. For example, an empty CompanyCode
                    ' with no matching row sets this message and returns False before anything
                    ' reaches the database.
                    If mdl.CompanyCode <> "" Then
                        sdrSystemSettings.Item("COMPANY") = mdl.CompanyCode
                    Else
                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Return blnReturn
                    End If
                Else
                    ' Assigning columns on the fetched row marks it as modified, so the later
                    ' Update sends an UPDATE for this company's row instead of an INSERT.
                    sdrSystemSettings = sdsSystemSettings.Tables(0).Rows(0)
                End If
                ' Zero goes out as NULL. After a Retrieve that found NULL, the field holds 0 and
                ' writes NULL again, so the column does not change on a plain load-and-save.
                If mintPretaxSurchargesBeforeSeq <> 0 Then
                    sdrSystemSettings.Item("PRETAX_SURCHARGES_BEFORE_SEQ") = mintPretaxSurchargesBeforeSeq
                Else
                    ' CounterpointPRO does not always put a value in here. Allow this to be null.
                    sdrSystemSettings.Item("PRETAX_SURCHARGES_BEFORE_SEQ") = DBNull.Value
                End If
                ' A blank value returns False with this message before Update runs, so the
                ' database row is left as it was. A new instance that never ran Retrieve holds
                ' Nothing here, which VB compares equal to an empty string, so Save fails until
                ' OverwriteOutput is set.
                If mstrOverwriteOutput <> "" Then
                    sdrSystemSettings.Item("OVERWRITE_OUTPUT") = mstrOverwriteOutput
                Else
                    mstrErrorMessage = "The property for string field OverwriteOutput cannot be null."
                    Return blnReturn
                End If
                ' Each string from here on follows one pattern. A non-empty value is written, and
                ' an empty or Nothing value becomes DBNull, so the column holds NULL rather than a
                ' zero-length string.
                If mstrBehaviourRef1 <> "" Then
                    sdrSystemSettings.Item("BEHAVIOUR_REF1") = mstrBehaviourRef1
                Else
                    sdrSystemSettings.Item("BEHAVIOUR_REF1") = DBNull.Value
                End If
                If mstrBehaviourRef2 <> "" Then
                    sdrSystemSettings.Item("BEHAVIOUR_REF2") = mstrBehaviourRef2
                Else
                    sdrSystemSettings.Item("BEHAVIOUR_REF2") = DBNull.Value
                End If
                If mstrBehaviourRef3 <> "" Then
                    sdrSystemSettings.Item("BEHAVIOUR_REF3") = mstrBehaviourRef3
                Else
                    sdrSystemSettings.Item("BEHAVIOUR_REF3") = DBNull.Value
                End If
                If mstrBehaviourRef4 <> "" Then
                    sdrSystemSettings.Item("BEHAVIOUR_REF4") = mstrBehaviourRef4
                Else
                    sdrSystemSettings.Item("BEHAVIOUR_REF4") = DBNull.Value
                End If
                If mstrBehaviourRef5 <> "" Then
                    sdrSystemSettings.Item("BEHAVIOUR_REF5") = mstrBehaviourRef5
                Else
                    sdrSystemSettings.Item("BEHAVIOUR_REF5") = DBNull.Value
                End If
                If mstrBehaviourRef6 <> "" Then
                    sdrSystemSettings.Item("BEHAVIOUR_REF6") = mstrBehaviourRef6
                Else
                    sdrSystemSettings.Item("BEHAVIOUR_REF6") = DBNull.Value
                End If
                ' The ledger strings follow the same empty-to-NULL rule. For example,
                ' LedgerForRef1 = "" stores NULL, and Retrieve then reads it back as "".
                If mstrLedgerForRef1 <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_REF1") = mstrLedgerForRef1
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_REF1") = DBNull.Value
                End If
                If mstrLedgerForRef2 <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_REF2") = mstrLedgerForRef2
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_REF2") = DBNull.Value
                End If
                If mstrLedgerForRef3 <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_REF3") = mstrLedgerForRef3
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_REF3") = DBNull.Value
                End If
                If mstrLedgerForRef4 <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_REF4") = mstrLedgerForRef4
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_REF4") = DBNull.Value
                End If
                If mstrLedgerForRef5 <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_REF5") = mstrLedgerForRef5
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_REF5") = DBNull.Value
                End If
                If mstrLedgerForRef6 <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_REF6") = mstrLedgerForRef6
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_REF6") = DBNull.Value
                End If
                If mstrLedgerForItems <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_ITEMS") = mstrLedgerForItems
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_ITEMS") = DBNull.Value
                End If
                If mstrLedgerForItemAcc <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_ITEM_ACC") = mstrLedgerForItemAcc
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_ITEM_ACC") = DBNull.Value
                End If
                If mstrLedgerForItem2acc <> "" Then
                    sdrSystemSettings.Item("LEDGER_FOR_ITEM_2ACC") = mstrLedgerForItem2acc
                Else
                    sdrSystemSettings.Item("LEDGER_FOR_ITEM_2ACC") = DBNull.Value
                End If
                ' Byte and Integer settings use the same rule, with zero as the empty value. For
                ' example, ItemRefForPerc = 0 stores NULL and ItemRefForPerc = 3 stores 3.
                If mbytItemRefForPerc <> 0 Then
                    sdrSystemSettings.Item("ITEM_REF_FOR_PERC") = mbytItemRefForPerc
                Else
                    sdrSystemSettings.Item("ITEM_REF_FOR_PERC") = DBNull.Value
                End If
                If mbytItemRefForSumm <> 0 Then
                    sdrSystemSettings.Item("ITEM_REF_FOR_SUMM") = mbytItemRefForSumm
                Else
                    sdrSystemSettings.Item("ITEM_REF_FOR_SUMM") = DBNull.Value
                End If
                If mbytItemRefForFneg <> 0 Then
                    sdrSystemSettings.Item("ITEM_REF_FOR_FNEG") = mbytItemRefForFneg
                Else
                    sdrSystemSettings.Item("ITEM_REF_FOR_FNEG") = DBNull.Value
                End If
                If mbytItemRefForPreo <> 0 Then
                    sdrSystemSettings.Item("ITEM_REF_FOR_PREO") = mbytItemRefForPreo
                Else
                    sdrSystemSettings.Item("ITEM_REF_FOR_PREO") = DBNull.Value
                End If
                ' The sales ledger, purchase ledger and SMTP server are written as NULL when
                ' empty.
                If mstrPxSalesLedger <> "" Then
                    sdrSystemSettings.Item("PX_SALES_LEDGER") = mstrPxSalesLedger
                Else
                    sdrSystemSettings.Item("PX_SALES_LEDGER") = DBNull.Value
                End If
                If mstrPxPurchaseLedger <> "" Then
                    sdrSystemSettings.Item("PX_PURCHASE_LEDGER") = mstrPxPurchaseLedger
                Else
                    sdrSystemSettings.Item("PX_PURCHASE_LEDGER") = DBNull.Value
                End If
                If mstrSmtpServer <> "" Then
                    sdrSystemSettings.Item("SMTP_SERVER") = mstrSmtpServer
                Else
                    sdrSystemSettings.Item("SMTP_SERVER") = DBNull.Value
                End If
                ' The field is a Byte even though its property is untyped, so the value compared
                ' and written here is always between 0 and 255.
                If mbytItemRefForLB <> 0 Then
                    sdrSystemSettings.Item("ITEM_REF_FOR_LB") = mbytItemRefForLB
                Else
                    sdrSystemSettings.Item("ITEM_REF_FOR_LB") = DBNull.Value
                End If

                ' These two columns sit in their own Try. If the table has no such column,
                ' DataRow.Item throws and the empty Catch ignores it, so the remaining settings
                ' still save. A failure on the first column also skips the second one in the same
                ' block.
                Try
                    If mstrAllocateABCasMain <> "" Then
                        sdrSystemSettings.Item("ALLOCATE_ABC_AS_MAIN") = mstrAllocateABCasMain
                    Else
                        sdrSystemSettings.Item("ALLOCATE_ABC_AS_MAIN") = DBNull.Value
                    End If
                    If mstrAllocateABCasSecondary <> "" Then
                        sdrSystemSettings.Item("ALLOCATE_ABC_AS_SECONDARY") = mstrAllocateABCasSecondary
                    Else
                        sdrSystemSettings.Item("ALLOCATE_ABC_AS_SECONDARY") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' Six messaging columns share one handler. If, for example, MESSAGING_INVOICES
                ' were missing, the PURCH_ORDERS, STATEMENTS_Y and ACKNOWLEDGEMENTS columns after
                ' it would also be skipped, while STATEMENTS and REMITTANCES would already have
                ' been set.
                Try
                    If mintMessagingStatements <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_STATEMENTS") = mintMessagingStatements
                    Else
                        sdrSystemSettings.Item("MESSAGING_STATEMENTS") = DBNull.Value
                    End If
                    If mintMessagingRemittances <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_REMITTANCES") = mintMessagingRemittances
                    Else
                        sdrSystemSettings.Item("MESSAGING_REMITTANCES") = DBNull.Value
                    End If
                    If mintMessagingInvoices <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_INVOICES") = mintMessagingInvoices
                    Else
                        sdrSystemSettings.Item("MESSAGING_INVOICES") = DBNull.Value
                    End If
                    If mintMessagingPurchOrders <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_PURCH_ORDERS") = mintMessagingPurchOrders
                    Else
                        sdrSystemSettings.Item("MESSAGING_PURCH_ORDERS") = DBNull.Value
                    End If
                    If mintMessagingStatementsY <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_STATEMENTS_Y") = mintMessagingStatementsY
                    Else
                        sdrSystemSettings.Item("MESSAGING_STATEMENTS_Y") = DBNull.Value
                    End If
                    If mintMessagingAcknowledgements <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_ACKNOWLEDGEMENTS") = mintMessagingAcknowledgements
                    Else
                        sdrSystemSettings.Item("MESSAGING_ACKNOWLEDGEMENTS") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' MESSAGING_DESPATCHES has a handler of its own, so whether this column exists has
                ' no effect on the other messaging columns.
                Try
                    If mintMessagingDespatches <> 0 Then
                        sdrSystemSettings.Item("MESSAGING_DESPATCHES") = mintMessagingDespatches
                    Else
                        sdrSystemSettings.Item("MESSAGING_DESPATCHES") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' The three GDPR columns are optional together. A missing GDPR_EMAIL_NOTICE column
                ' would also skip the two columns after it.
                Try
                    If mstrGdprEmailNotice <> "" Then
                        sdrSystemSettings.Item("GDPR_EMAIL_NOTICE") = mstrGdprEmailNotice
                    Else
                        sdrSystemSettings.Item("GDPR_EMAIL_NOTICE") = DBNull.Value
                    End If
                    If mstrGdprDefaultBasis <> "" Then
                        sdrSystemSettings.Item("GDPR_DEFAULT_BASIS") = mstrGdprDefaultBasis
                    Else
                        sdrSystemSettings.Item("GDPR_DEFAULT_BASIS") = DBNull.Value
                    End If
                    If mstrGdprNoticeOnEmails <> "" Then
                        sdrSystemSettings.Item("GDPR_NOTICE_ON_EMAILS") = mstrGdprNoticeOnEmails
                    Else
                        sdrSystemSettings.Item("GDPR_NOTICE_ON_EMAILS") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' The Post columns are written together under one handler, and empty values go out
                ' as NULL like the other strings.
                Try
                    If mstrPostUser <> "" Then
                        sdrSystemSettings.Item("POST_USER") = mstrPostUser
                    Else
                        sdrSystemSettings.Item("POST_USER") = DBNull.Value
                    End If
                    If mstrPostPassword <> "" Then
                        sdrSystemSettings.Item("POST_PASSWORD") = mstrPostPassword
                    Else
                        sdrSystemSettings.Item("POST_PASSWORD") = DBNull.Value
                    End If
                    If mstrPostDatabase <> "" Then
                        sdrSystemSettings.Item("POST_DATABASE") = mstrPostDatabase
                    Else
                        sdrSystemSettings.Item("POST_DATABASE") = DBNull.Value
                    End If
                    If mstrPostServer <> "" Then
                        sdrSystemSettings.Item("POST_SERVER") = mstrPostServer
                    Else
                        sdrSystemSettings.Item("POST_SERVER") = DBNull.Value
                    End If
                    If mstrPostSecGroup <> "" Then
                        sdrSystemSettings.Item("POST_SEC_GROUP") = mstrPostSecGroup
                    Else
                        sdrSystemSettings.Item("POST_SEC_GROUP") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' Both columns are optional and are written as NULL when empty, even though
                ' Retrieve defaults them to "N".
                Try
                    If mstrReadReversalsFromMELRETIX <> "" Then
                        sdrSystemSettings.Item("READ_REVERSALS_FROM_MELRETIX") = mstrReadReversalsFromMELRETIX
                    Else
                        sdrSystemSettings.Item("READ_REVERSALS_FROM_MELRETIX") = DBNull.Value
                    End If
                    If mstrMELRETIXRulesAbsent <> "" Then
                        sdrSystemSettings.Item("MELRETIX_RULES_ABSENT") = mstrMELRETIXRulesAbsent
                    Else
                        sdrSystemSettings.Item("MELRETIX_RULES_ABSENT") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                Try
                    ' #12:00:00 AM# is a Date literal with no date part, which makes it the same
                    ' value as Date.MinValue and as the Nothing that Retrieve assigns. Only a
                    ' later date is stored, so an unset cutoff goes out as NULL.
                    If mdtSearchCutoff > #12:00:00 AM# Then
                        sdrSystemSettings.Item("SEARCH_CUTOFF") = mdtSearchCutoff
                    Else
                        sdrSystemSettings.Item("SEARCH_CUTOFF") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' This single optional column is saved as NULL when empty, and its absence affects
                ' nothing else.
                Try
                    If mstrSalesAlertsTo <> "" Then
                        sdrSystemSettings.Item("SALES_ALERTS_TO") = mstrSalesAlertsTo
                    Else
                        sdrSystemSettings.Item("SALES_ALERTS_TO") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' This optional flag is saved as NULL when empty, even though Retrieve defaults it
                ' to "N" when the column is NULL.
                Try
                    If mstrAllowVariableSeqOnSpecItems <> "" Then
                        sdrSystemSettings.Item("ALLOW_VARIABLE_SEQ_ON_SPEC_ITEMS") = mstrAllowVariableSeqOnSpecItems
                    Else
                        sdrSystemSettings.Item("ALLOW_VARIABLE_SEQ_ON_SPEC_ITEMS") = DBNull.Value
                    End If
                Catch ex As Exception
                End Try

                ' Booleans are assigned directly, so False is stored as a value. The surrounding
                ' Try only guards against the columns being absent from the table.
                Try
                    sdrSystemSettings.Item("USE_ITEM_GROUP_SECURITY") = mblnUseItemGroupSecurity
                    sdrSystemSettings.Item("USE_ACCOUNT_SECURITY") = mblnUseAccountSecurity
                Catch ex As Exception
                End Try

                ' These three flags go out together, so a missing FORCE_CURRENCY_FROM_ACCOUNT
                ' column would also leave the VAT and ready-date columns unset in the row.
                Try
                    sdrSystemSettings.Item("FORCE_CURRENCY_FROM_ACCOUNT") = mblnForceCurrencyFromAccount
                    sdrSystemSettings.Item("FORCE_VAT_FROM_ACCOUNT") = mblnForceVATFromAccount
                    sdrSystemSettings.Item("USE_READY_DATE") = mblnUseReadyDate
                Catch ex As Exception
                End Try

                ' These two copy-related flags are written directly. A missing PO column also
                ' skips the SO column.
                Try
                    sdrSystemSettings.Item("CLEAR_REF_ON_COPY_PO") = mblnClearRefOnCopyPO
                    sdrSystemSettings.Item("CLEAR_REF_ON_COPY_SO") = mblnClearRefOnCopySO
                Catch ex As Exception
                End Try

                ' There is no zero-to-NULL mapping here, so 0 is stored as 0, unlike the Messaging
                ' values.
                Try
                    sdrSystemSettings.Item("UDO_WARNING") = mintUDOWarn
                    sdrSystemSettings.Item("UDO_PREVENT") = mintUDOPrevent
                Catch ex As Exception
                End Try

                ' Update the database
                intResult = sdaSystemSettings.Update(sdsSystemSettings, "Insert")

            End Using

            ' Return the result
            blnReturn = True

            ' Close
            sdaSystemSettings = Nothing
            sdsSystemSettings = Nothing
            sqcSystemSettings.Close()

        Catch ex As System.Exception
            ' Every failure that is not handled by an inner block ends here, including a missing
            ' DatabaseLogon and SQL errors. The exception text becomes ErrorMessage and the method
            ' returns False instead of throwing.
            mstrErrorMessage = ex.Message
        Finally
            ' Runs on every path, including the validation Returns, so the connection is released
            ' even when Fill or Open threw before the Using block was reached.
            If sqcSystemSettings IsNot Nothing Then sqcSystemSettings.Dispose()
        End Try

        Return blnReturn
    End Function ' Save

    ''' <summary>
    '''     This method is called to retrieve the PX system
    '''     settings entity data from the database for the 
    '''     specified DatabaseLogon. If no DatabaseLogon
    '''     is found in this instance then an error is returned.
    ''' </summary>
    ''' <returns>Boolean to indicate success or failure.</returns>
    ''' <remarks></remarks>
    Public Function Retrieve() As Boolean

        ' True only when exactly one row matched. With zero or several matching rows, the result
        ' stays False, ErrorMessage is left untouched, and every field keeps the default set
        ' below.
        Dim blnReturn As Boolean = False

        ' Start with the defaults
        mintPretaxSurchargesBeforeSeq = 0
        mstrOverwriteOutput = "N"
        mstrBehaviourRef1 = ""
        mstrBehaviourRef2 = ""
        mstrBehaviourRef3 = ""
        mstrBehaviourRef4 = ""
        mstrBehaviourRef5 = ""
        mstrBehaviourRef6 = ""
        mstrLedgerForRef1 = ""
        mstrLedgerForRef2 = ""
        mstrLedgerForRef3 = ""
        mstrLedgerForRef4 = ""
        mstrLedgerForRef5 = ""
        mstrLedgerForRef6 = ""
        mstrLedgerForItems = ""
        mstrLedgerForItemAcc = ""
        mstrLedgerForItem2acc = ""
        mbytItemRefForPerc = 0
        mbytItemRefForSumm = 0
        mbytItemRefForFneg = 0
        mbytItemRefForPreo = 0
        mstrPxSalesLedger = ""
        mstrPxPurchaseLedger = ""
        mstrSmtpServer = ""
        mbytItemRefForLB = 0
        mstrAllocateABCasMain = ""
        mstrAllocateABCasSecondary = ""
        mintMessagingStatements = 0
        mintMessagingRemittances = 0
        mintMessagingDespatches = 0
        mintMessagingInvoices = 0
        mintMessagingPurchOrders = 0
        mintMessagingStatementsY = 0
        mintMessagingAcknowledgements = 0
        mstrGdprEmailNotice = ""
        mstrGdprDefaultBasis = ""
        ' Of the GDPR settings, only this one starts at "N"; the other two start empty.
        mstrGdprNoticeOnEmails = "N"
        mstrPostUser = ""
        mstrPostPassword = ""
        mstrPostDatabase = ""
        mstrPostServer = ""
        mstrPostSecGroup = ""
        mstrReadReversalsFromMELRETIX = "N"
        mstrMELRETIXRulesAbsent = "N"
        ' Nothing for a Date is Date.MinValue, which Save treats as unset and writes as NULL.
        mdtSearchCutoff = Nothing
        mstrSalesAlertsTo = ""
        mstrAllowVariableSeqOnSpecItems = "N"
        mblnUseItemGroupSecurity = False
        mblnUseAccountSecurity = False
        mblnForceCurrencyFromAccount = False
        mblnForceVATFromAccount = False
        mblnUseReadyDate = False
        mblnClearRefOnCopyPO = False
        mblnClearRefOnCopySO = False
        ' These two are the only numeric defaults that are not zero, so a NULL or missing column
        ' still leaves callers with a working pair of limits.
        mintUDOWarn = 2000
        mintUDOPrevent = 4000

        Dim sqcSystemSettings As SqlConnection = Nothing
        Try

            Dim sdaSystemSettings As SqlDataAdapter
            Dim sdsSystemSettings As DataSet
            Dim sdrSystemSettings As DataRow
            Dim strSQL As String

            ' Create the command object and data set
            sqcSystemSettings = New SqlConnection
            ' As in Save, this is the first access to mdl, so an unset DatabaseLogon is reported
            ' through ErrorMessage here.
            sqcSystemSettings.ConnectionString = mdl.ConnectString
            sqcSystemSettings.Open()

            ' Retrieve the specified record
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.SYSTEM_SETTINGS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf

            Dim sdcSystemSettings As New SqlCommand(strSQL, sqcSystemSettings)
            ' The company code is parameterised in the same way as in Save, and a Nothing code is
            ' sent as a zero-length string.
            sdcSystemSettings.Parameters.AddWithValue("@COMPANY", mdl.CompanyCode & "")
            sdaSystemSettings = New SqlDataAdapter
            sdsSystemSettings = New DataSet("dsLookup")
            sdaSystemSettings.SelectCommand = sdcSystemSettings
            ' Only reads are done here. No command builder is attached, because Retrieve never
            ' writes anything back.
            sdaSystemSettings.Fill(sdsSystemSettings, "Lookup")

            ' Convert data into properties
            If sdsSystemSettings.Tables(0).Rows.Count = 1 Then
                ' From here on, the Object held in each column is converted implicitly to the type
                ' of its field. For example, a SEQ column value of 5 becomes the Integer 5.
                sdrSystemSettings = sdsSystemSettings.Tables(0).Rows(0)

                ' Each column is copied only when it is not NULL, and the default is kept
                ' otherwise. A NULL PRETAX_SURCHARGES_BEFORE_SEQ therefore leaves 0, which Save
                ' maps back to NULL.
                If Not sdrSystemSettings.IsNull("PRETAX_SURCHARGES_BEFORE_SEQ") Then mintPretaxSurchargesBeforeSeq = sdrSystemSettings.Item("PRETAX_SURCHARGES_BEFORE_SEQ")
                ' OVERWRITE_OUTPUT is read without a NULL check, which matches Save never writing
                ' it empty. A NULL here cannot convert to String, so the outer Catch would record
                ' the error and Retrieve would return False, with the fields read before it
                ' already replaced.
                mstrOverwriteOutput = sdrSystemSettings.Item("OVERWRITE_OUTPUT")
                If Not sdrSystemSettings.IsNull("BEHAVIOUR_REF1") Then mstrBehaviourRef1 = sdrSystemSettings.Item("BEHAVIOUR_REF1")
                If Not sdrSystemSettings.IsNull("BEHAVIOUR_REF2") Then mstrBehaviourRef2 = sdrSystemSettings.Item("BEHAVIOUR_REF2")
                If Not sdrSystemSettings.IsNull("BEHAVIOUR_REF3") Then mstrBehaviourRef3 = sdrSystemSettings.Item("BEHAVIOUR_REF3")
                If Not sdrSystemSettings.IsNull("BEHAVIOUR_REF4") Then mstrBehaviourRef4 = sdrSystemSettings.Item("BEHAVIOUR_REF4")
                If Not sdrSystemSettings.IsNull("BEHAVIOUR_REF5") Then mstrBehaviourRef5 = sdrSystemSettings.Item("BEHAVIOUR_REF5")
                If Not sdrSystemSettings.IsNull("BEHAVIOUR_REF6") Then mstrBehaviourRef6 = sdrSystemSettings.Item("BEHAVIOUR_REF6")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_REF1") Then mstrLedgerForRef1 = sdrSystemSettings.Item("LEDGER_FOR_REF1")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_REF2") Then mstrLedgerForRef2 = sdrSystemSettings.Item("LEDGER_FOR_REF2")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_REF3") Then mstrLedgerForRef3 = sdrSystemSettings.Item("LEDGER_FOR_REF3")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_REF4") Then mstrLedgerForRef4 = sdrSystemSettings.Item("LEDGER_FOR_REF4")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_REF5") Then mstrLedgerForRef5 = sdrSystemSettings.Item("LEDGER_FOR_REF5")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_REF6") Then mstrLedgerForRef6 = sdrSystemSettings.Item("LEDGER_FOR_REF6")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_ITEMS") Then mstrLedgerForItems = sdrSystemSettings.Item("LEDGER_FOR_ITEMS")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_ITEM_ACC") Then mstrLedgerForItemAcc = sdrSystemSettings.Item("LEDGER_FOR_ITEM_ACC")
                If Not sdrSystemSettings.IsNull("LEDGER_FOR_ITEM_2ACC") Then mstrLedgerForItem2acc = sdrSystemSettings.Item("LEDGER_FOR_ITEM_2ACC")
                ' The ITEM_REF values are converted to Byte. A stored number above 255 would throw
                ' and end the whole Retrieve through the outer handler.
                If Not sdrSystemSettings.IsNull("ITEM_REF_FOR_PERC") Then mbytItemRefForPerc = sdrSystemSettings.Item("ITEM_REF_FOR_PERC")
                If Not sdrSystemSettings.IsNull("ITEM_REF_FOR_SUMM") Then mbytItemRefForSumm = sdrSystemSettings.Item("ITEM_REF_FOR_SUMM")
                If Not sdrSystemSettings.IsNull("ITEM_REF_FOR_FNEG") Then mbytItemRefForFneg = sdrSystemSettings.Item("ITEM_REF_FOR_FNEG")
                If Not sdrSystemSettings.IsNull("ITEM_REF_FOR_PREO") Then mbytItemRefForPreo = sdrSystemSettings.Item("ITEM_REF_FOR_PREO")
                If Not sdrSystemSettings.IsNull("PX_SALES_LEDGER") Then mstrPxSalesLedger = sdrSystemSettings.Item("PX_SALES_LEDGER")
                If Not sdrSystemSettings.IsNull("PX_PURCHASE_LEDGER") Then mstrPxPurchaseLedger = sdrSystemSettings.Item("PX_PURCHASE_LEDGER")
                If Not sdrSystemSettings.IsNull("SMTP_SERVER") Then mstrSmtpServer = sdrSystemSettings.Item("SMTP_SERVER")
                If Not sdrSystemSettings.IsNull("ITEM_REF_FOR_LB") Then mbytItemRefForLB = sdrSystemSettings.Item("ITEM_REF_FOR_LB")

                ' Optional columns are read inside their own handlers. IsNull throws for a column
                ' missing from the result, the exception is ignored, and the affected fields keep
                ' their defaults, so a table without these columns still loads.
                Try
                    If Not sdrSystemSettings.IsNull("ALLOCATE_ABC_AS_MAIN") Then mstrAllocateABCasMain = sdrSystemSettings.Item("ALLOCATE_ABC_AS_MAIN")
                    If Not sdrSystemSettings.IsNull("ALLOCATE_ABC_AS_SECONDARY") Then mstrAllocateABCasSecondary = sdrSystemSettings.Item("ALLOCATE_ABC_AS_SECONDARY")
                Catch ex As Exception
                End Try

                ' One handler covers six columns, so a missing column here stops the remaining
                ' columns in this block from loading, even if they exist.
                Try
                    If Not sdrSystemSettings.IsNull("MESSAGING_STATEMENTS") Then mintMessagingStatements = sdrSystemSettings.Item("MESSAGING_STATEMENTS")
                    If Not sdrSystemSettings.IsNull("MESSAGING_REMITTANCES") Then mintMessagingRemittances = sdrSystemSettings.Item("MESSAGING_REMITTANCES")
                    If Not sdrSystemSettings.IsNull("MESSAGING_INVOICES") Then mintMessagingInvoices = sdrSystemSettings.Item("MESSAGING_INVOICES")
                    If Not sdrSystemSettings.IsNull("MESSAGING_PURCH_ORDERS") Then mintMessagingPurchOrders = sdrSystemSettings.Item("MESSAGING_PURCH_ORDERS")
                    If Not sdrSystemSettings.IsNull("MESSAGING_STATEMENTS_Y") Then mintMessagingStatementsY = sdrSystemSettings.Item("MESSAGING_STATEMENTS_Y")
                    If Not sdrSystemSettings.IsNull("MESSAGING_ACKNOWLEDGEMENTS") Then mintMessagingAcknowledgements = sdrSystemSettings.Item("MESSAGING_ACKNOWLEDGEMENTS")
                Catch ex As Exception
                End Try

                ' Read in its own block, mirroring Save, so this column can be missing without
                ' affecting the other messaging values.
                Try
                    If Not sdrSystemSettings.IsNull("MESSAGING_DESPATCHES") Then mintMessagingDespatches = sdrSystemSettings.Item("MESSAGING_DESPATCHES")
                Catch ex As Exception
                End Try

                ' If the GDPR_NOTICE_ON_EMAILS column is absent or NULL, the "N" default stays in
                ' place.
                Try
                    If Not sdrSystemSettings.IsNull("GDPR_EMAIL_NOTICE") Then mstrGdprEmailNotice = sdrSystemSettings.Item("GDPR_EMAIL_NOTICE")
                    If Not sdrSystemSettings.IsNull("GDPR_DEFAULT_BASIS") Then mstrGdprDefaultBasis = sdrSystemSettings.Item("GDPR_DEFAULT_BASIS")
                    If Not sdrSystemSettings.IsNull("GDPR_NOTICE_ON_EMAILS") Then mstrGdprNoticeOnEmails = sdrSystemSettings.Item("GDPR_NOTICE_ON_EMAILS")
                Catch ex As Exception
                End Try

                ' The five Post values load together. A missing column leaves it and the ones
                ' after it at their empty defaults.
                Try
                    If Not sdrSystemSettings.IsNull("POST_USER") Then mstrPostUser = sdrSystemSettings.Item("POST_USER")
                    If Not sdrSystemSettings.IsNull("POST_PASSWORD") Then mstrPostPassword = sdrSystemSettings.Item("POST_PASSWORD")
                    If Not sdrSystemSettings.IsNull("POST_DATABASE") Then mstrPostDatabase = sdrSystemSettings.Item("POST_DATABASE")
                    If Not sdrSystemSettings.IsNull("POST_SERVER") Then mstrPostServer = sdrSystemSettings.Item("POST_SERVER")
                    If Not sdrSystemSettings.IsNull("POST_SEC_GROUP") Then mstrPostSecGroup = sdrSystemSettings.Item("POST_SEC_GROUP")
                Catch ex As Exception
                End Try

                ' When these columns are NULL or absent, both keep their "N" defaults.
                Try
                    If Not sdrSystemSettings.IsNull("READ_REVERSALS_FROM_MELRETIX") Then mstrReadReversalsFromMELRETIX = sdrSystemSettings.Item("READ_REVERSALS_FROM_MELRETIX")
                    If Not sdrSystemSettings.IsNull("MELRETIX_RULES_ABSENT") Then mstrMELRETIXRulesAbsent = sdrSystemSettings.Item("MELRETIX_RULES_ABSENT")
                Catch ex As Exception
                End Try

                Try
                    ' The column value is converted implicitly to Date. A NULL or missing column
                    ' leaves Nothing, which a later Save writes back as NULL.
                    If Not sdrSystemSettings.IsNull("SEARCH_CUTOFF") Then mdtSearchCutoff = sdrSystemSettings.Item("SEARCH_CUTOFF")
                Catch ex As Exception
                End Try

                Try
                    ' When this column is NULL or absent, it stays an empty string, which Save
                    ' writes back as NULL.
                    If Not sdrSystemSettings.IsNull("SALES_ALERTS_TO") Then mstrSalesAlertsTo = sdrSystemSettings.Item("SALES_ALERTS_TO")
                Catch ex As Exception
                End Try

                Try
                    ' When this column is NULL or absent, it keeps the "N" default.
                    If Not sdrSystemSettings.IsNull("ALLOW_VARIABLE_SEQ_ON_SPEC_ITEMS") Then mstrAllowVariableSeqOnSpecItems = sdrSystemSettings.Item("ALLOW_VARIABLE_SEQ_ON_SPEC_ITEMS")
                Catch ex As Exception
                End Try

                ' Bit columns convert directly to Boolean. When they are NULL or absent, the flags
                ' stay False.
                Try
                    If Not sdrSystemSettings.IsNull("USE_ITEM_GROUP_SECURITY") Then mblnUseItemGroupSecurity = sdrSystemSettings.Item("USE_ITEM_GROUP_SECURITY")
                    If Not sdrSystemSettings.IsNull("USE_ACCOUNT_SECURITY") Then mblnUseAccountSecurity = sdrSystemSettings.Item("USE_ACCOUNT_SECURITY")
                Catch ex As Exception
                End Try

                ' The three account and ready-date flags load together. A missing first column
                ' leaves all three False.
                Try
                    If Not sdrSystemSettings.IsNull("FORCE_CURRENCY_FROM_ACCOUNT") Then mblnForceCurrencyFromAccount = sdrSystemSettings.Item("FORCE_CURRENCY_FROM_ACCOUNT")
                    If Not sdrSystemSettings.IsNull("FORCE_VAT_FROM_ACCOUNT") Then mblnForceVATFromAccount = sdrSystemSettings.Item("FORCE_VAT_FROM_ACCOUNT")
                    If Not sdrSystemSettings.IsNull("USE_READY_DATE") Then mblnUseReadyDate = sdrSystemSettings.Item("USE_READY_DATE")
                Catch ex As Exception
                End Try

                ' Both copy flags stay False when their columns are NULL or absent.
                Try
                    If Not sdrSystemSettings.IsNull("CLEAR_REF_ON_COPY_PO") Then mblnClearRefOnCopyPO = sdrSystemSettings.Item("CLEAR_REF_ON_COPY_PO")
                    If Not sdrSystemSettings.IsNull("CLEAR_REF_ON_COPY_SO") Then mblnClearRefOnCopySO = sdrSystemSettings.Item("CLEAR_REF_ON_COPY_SO")
                Catch ex As Exception
                End Try

                Try
                    ' When these columns are NULL or absent, the 2000 and 4000 defaults remain.
                    If Not sdrSystemSettings.IsNull("UDO_WARNING") Then mintUDOWarn = sdrSystemSettings.Item("UDO_WARNING")
                    If Not sdrSystemSettings.IsNull("UDO_PREVENT") Then mintUDOPrevent = sdrSystemSettings.Item("UDO_PREVENT")
                Catch ex As Exception
                End Try

                ' This is set only after every read outside the inner handlers has succeeded. The
                ' optional blocks cannot prevent it, because they ignore their own errors.
                blnReturn = True
            End If

            ' Close
            sdaSystemSettings = Nothing
            sdsSystemSettings = Nothing
            sqcSystemSettings.Close()

        Catch ex As System.Exception
            ' A failed open, a failed query or an unconvertible mandatory column ends here.
            ' ErrorMessage receives the exception text and the method returns False.
            mstrErrorMessage = ex.Message
        Finally
            ' Runs on every path, so the connection is released even when Open or Fill threw.
            If sqcSystemSettings IsNot Nothing Then sqcSystemSettings.Dispose()
        End Try

        Return blnReturn
    End Function ' Retrieve
#End Region


#Region "Properties"

    ''' <summary>
    ''' Must be assigned before Save or Retrieve, both of which read ConnectString and CompanyCode
    ''' from it on each call.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property ' DatabaseLogon

    ''' <summary>
    ''' Holds the last failure text from Save or Retrieve. Callers can clear it themselves, because
    ''' neither method resets it on success.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property ' ErrorMessage

    ''' <summary>
    ''' Setting this to 0 makes Save write NULL, and Retrieve returns 0 for a NULL column.
    ''' </summary>
    Public Property PretaxSurchargesBeforeSeq() As Integer
        Get
            Return mintPretaxSurchargesBeforeSeq
        End Get
        Set(ByVal Value As Integer)
            mintPretaxSurchargesBeforeSeq = Value
        End Set
    End Property

    ''' <summary>
    ''' Save returns False with an error if this is empty or Nothing when it runs.
    ''' </summary>
    Public Property OverwriteOutput() As String
        Get
            Return mstrOverwriteOutput
        End Get
        Set(ByVal Value As String)
            mstrOverwriteOutput = Value
        End Set
    End Property

    ''' <summary>
    ''' Each BehaviourRefN can also be read through BehaviourOfRef(N). Assigning an empty string
    ''' makes Save store NULL.
    ''' </summary>
    Public Property BehaviourRef1() As String
        Get
            Return mstrBehaviourRef1
        End Get
        Set(ByVal Value As String)
            mstrBehaviourRef1 = Value
        End Set
    End Property

    Public Property BehaviourRef2() As String
        Get
            Return mstrBehaviourRef2
        End Get
        Set(ByVal Value As String)
            mstrBehaviourRef2 = Value
        End Set
    End Property

    Public Property BehaviourRef3() As String
        Get
            Return mstrBehaviourRef3
        End Get
        Set(ByVal Value As String)
            mstrBehaviourRef3 = Value
        End Set
    End Property

    Public Property BehaviourRef4() As String
        Get
            Return mstrBehaviourRef4
        End Get
        Set(ByVal Value As String)
            mstrBehaviourRef4 = Value
        End Set
    End Property

    Public Property BehaviourRef5() As String
        Get
            Return mstrBehaviourRef5
        End Get
        Set(ByVal Value As String)
            mstrBehaviourRef5 = Value
        End Set
    End Property

    Public Property BehaviourRef6() As String
        Get
            Return mstrBehaviourRef6
        End Get
        Set(ByVal Value As String)
            mstrBehaviourRef6 = Value
        End Set
    End Property

    ''' <summary>
    ''' A default property, so indexing the object directly, as in settings(2), returns
    ''' BehaviourRef2. Any index outside 1 to 6, including 0 or a negative number, returns an empty
    ''' string rather than throwing.
    ''' </summary>
    Default Public ReadOnly Property BehaviourOfRef(ByVal index As Short) As String
        Get
            Select Case index
                Case 1
                    Return mstrBehaviourRef1
                Case 2
                    Return mstrBehaviourRef2
                Case 3
                    Return mstrBehaviourRef3
                Case 4
                    Return mstrBehaviourRef4
                Case 5
                    Return mstrBehaviourRef5
                Case 6
                    Return mstrBehaviourRef6
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Each LedgerForRefN can also be read through LedgerForRef(N). An empty value is saved as
    ''' NULL.
    ''' </summary>
    Public Property LedgerForRef1() As String
        Get
            Return mstrLedgerForRef1
        End Get
        Set(ByVal Value As String)
            mstrLedgerForRef1 = Value
        End Set
    End Property

    Public Property LedgerForRef2() As String
        Get
            Return mstrLedgerForRef2
        End Get
        Set(ByVal Value As String)
            mstrLedgerForRef2 = Value
        End Set
    End Property

    Public Property LedgerForRef3() As String
        Get
            Return mstrLedgerForRef3
        End Get
        Set(ByVal Value As String)
            mstrLedgerForRef3 = Value
        End Set
    End Property

    Public Property LedgerForRef4() As String
        Get
            Return mstrLedgerForRef4
        End Get
        Set(ByVal Value As String)
            mstrLedgerForRef4 = Value
        End Set
    End Property

    Public Property LedgerForRef5() As String
        Get
            Return mstrLedgerForRef5
        End Get
        Set(ByVal Value As String)
            mstrLedgerForRef5 = Value
        End Set
    End Property

    Public Property LedgerForRef6() As String
        Get
            Return mstrLedgerForRef6
        End Get
        Set(ByVal Value As String)
            mstrLedgerForRef6 = Value
        End Set
    End Property

    ''' <summary>
    ''' Not a default property, so it must be named, as in LedgerForRef(4). Indexes outside 1 to 6
    ''' return an empty string.
    ''' </summary>
    Public ReadOnly Property LedgerForRef(ByVal index As Short) As String
        Get
            Select Case index
                Case 1
                    Return mstrLedgerForRef1
                Case 2
                    Return mstrLedgerForRef2
                Case 3
                    Return mstrLedgerForRef3
                Case 4
                    Return mstrLedgerForRef4
                Case 5
                    Return mstrLedgerForRef5
                Case 6
                    Return mstrLedgerForRef6
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Saved as NULL when empty. The same applies to the two item-account ledgers that follow.
    ''' </summary>
    Public Property LedgerForItems() As String
        Get
            Return mstrLedgerForItems
        End Get
        Set(ByVal Value As String)
            mstrLedgerForItems = Value
        End Set
    End Property

    Public Property LedgerForItemAcc() As String
        Get
            Return mstrLedgerForItemAcc
        End Get
        Set(ByVal Value As String)
            mstrLedgerForItemAcc = Value
        End Set
    End Property

    Public Property LedgerForItem2acc() As String
        Get
            Return mstrLedgerForItem2acc
        End Get
        Set(ByVal Value As String)
            mstrLedgerForItem2acc = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a Byte from 0 to 255, where 0 means unset and is stored as NULL. The same rule covers
    ''' the Summ, Fneg and Preo references below.
    ''' </summary>
    Public Property ItemRefForPerc() As Byte
        Get
            Return mbytItemRefForPerc
        End Get
        Set(ByVal Value As Byte)
            mbytItemRefForPerc = Value
        End Set
    End Property

    Public Property ItemRefForSumm() As Byte
        Get
            Return mbytItemRefForSumm
        End Get
        Set(ByVal Value As Byte)
            mbytItemRefForSumm = Value
        End Set
    End Property

    Public Property ItemRefForFneg() As Byte
        Get
            Return mbytItemRefForFneg
        End Get
        Set(ByVal Value As Byte)
            mbytItemRefForFneg = Value
        End Set
    End Property

    Public Property ItemRefForPreo() As Byte
        Get
            Return mbytItemRefForPreo
        End Get
        Set(ByVal Value As Byte)
            mbytItemRefForPreo = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared without As, so the property type is Object. The getter returns the Byte boxed, and
    ''' the setter converts whatever is assigned to Byte, throwing for values that cannot convert or
    ''' that fall outside 0 to 255.
    ''' </summary>
    Public Property ItemRefForLB()
        Get
            Return mbytItemRefForLB
        End Get
        Set(ByVal Value)
            mbytItemRefForLB = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty ledger is saved as NULL and read back as an empty string.
    ''' </summary>
    Public Property PxSalesLedger() As String
        Get
            Return mstrPxSalesLedger
        End Get
        Set(ByVal Value As String)
            mstrPxSalesLedger = Value
        End Set
    End Property

    Public Property PxPurchaseLedger() As String
        Get
            Return mstrPxPurchaseLedger
        End Get
        Set(ByVal Value As String)
            mstrPxPurchaseLedger = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty server name is saved as NULL and read back as an empty string.
    ''' </summary>
    Public Property SmtpServer() As String
        Get
            Return mstrSmtpServer
        End Get
        Set(ByVal Value As String)
            mstrSmtpServer = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept in an optional column pair, so setting it has no effect in the database when the table
    ''' lacks the column.
    ''' </summary>
    Public Property AllocateABCasMain() As String
        Get
            Return mstrAllocateABCasMain
        End Get
        Set(ByVal Value As String)
            mstrAllocateABCasMain = Value
        End Set
    End Property

    Public Property AllocateABCasSecondary() As String
        Get
            Return mstrAllocateABCasSecondary
        End Get
        Set(ByVal Value As String)
            mstrAllocateABCasSecondary = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 is saved as NULL and NULL reads back as 0, so zero and NULL are interchangeable for every
    ''' Messaging value.
    ''' </summary>
    Public Property MessagingStatements() As Integer
        Get
            Return mintMessagingStatements
        End Get
        Set(ByVal Value As Integer)
            mintMessagingStatements = Value
        End Set
    End Property

    Public Property MessagingRemittances() As Integer
        Get
            Return mintMessagingRemittances
        End Get
        Set(ByVal Value As Integer)
            mintMessagingRemittances = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in a column with its own handler, so it saves and loads independently of the other
    ''' messaging settings.
    ''' </summary>
    Public Property MessagingDespatches() As Integer
        Get
            Return mintMessagingDespatches
        End Get
        Set(ByVal Value As Integer)
            mintMessagingDespatches = Value
        End Set
    End Property

    Public Property MessagingInvoices() As Integer
        Get
            Return mintMessagingInvoices
        End Get
        Set(ByVal Value As Integer)
            mintMessagingInvoices = Value
        End Set
    End Property

    Public Property MessagingPurchOrders() As Integer
        Get
            Return mintMessagingPurchOrders
        End Get
        Set(ByVal Value As Integer)
            mintMessagingPurchOrders = Value
        End Set
    End Property

    Public Property MessagingStatementsY() As Integer
        Get
            Return mintMessagingStatementsY
        End Get
        Set(ByVal Value As Integer)
            mintMessagingStatementsY = Value
        End Set
    End Property

    Public Property MessagingAcknowledgements() As Integer
        Get
            Return mintMessagingAcknowledgements
        End Get
        Set(ByVal Value As Integer)
            mintMessagingAcknowledgements = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty notice is saved as NULL. The column is optional, as described in Save.
    ''' </summary>
    Public Property GdprEmailNotice() As String
        Get
            Return mstrGdprEmailNotice
        End Get
        Set(ByVal Value As String)
            mstrGdprEmailNotice = Value
        End Set
    End Property

    Public Property GdprDefaultBasis() As String
        Get
            Return mstrGdprDefaultBasis
        End Get
        Set(ByVal Value As String)
            mstrGdprDefaultBasis = Value
        End Set
    End Property

    ''' <summary>
    ''' Retrieve gives "N" when the column is NULL or absent, while Save writes an empty value as
    ''' NULL.
    ''' </summary>
    Public Property GdprNoticeOnEmails() As String
        Get
            Return mstrGdprNoticeOnEmails
        End Get
        Set(ByVal Value As String)
            mstrGdprNoticeOnEmails = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as NULL when empty, and read and written in the same optional block as the other Post
    ''' values.
    ''' </summary>
    Public Property PostUser() As String
        Get
            Return mstrPostUser
        End Get
        Set(ByVal Value As String)
            mstrPostUser = Value
        End Set
    End Property

    Public Property PostPassword() As String
        Get
            Return mstrPostPassword
        End Get
        Set(ByVal Value As String)
            mstrPostPassword = Value
        End Set
    End Property

    Public Property PostDatabase() As String
        Get
            Return mstrPostDatabase
        End Get
        Set(ByVal Value As String)
            mstrPostDatabase = Value
        End Set
    End Property

    Public Property PostServer() As String
        Get
            Return mstrPostServer
        End Get
        Set(ByVal Value As String)
            mstrPostServer = Value
        End Set
    End Property

    Public Property PostSecGroup() As String
        Get
            Return mstrPostSecGroup
        End Get
        Set(ByVal Value As String)
            mstrPostSecGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "N" on Retrieve, and an empty value is saved as NULL.
    ''' </summary>
    Public Property ReadReversalsFromMELRETIX() As String
        Get
            Return mstrReadReversalsFromMELRETIX
        End Get
        Set(ByVal Value As String)
            mstrReadReversalsFromMELRETIX = Value
        End Set
    End Property

    Public Property MELRETIXRulesAbsent() As String
        Get
            Return mstrMELRETIXRulesAbsent
        End Get
        Set(ByVal Value As String)
            mstrMELRETIXRulesAbsent = Value
        End Set
    End Property

    ''' <summary>
    ''' Leave this at Nothing, which is Date.MinValue, for Save to store NULL. Any later date is
    ''' written to SEARCH_CUTOFF.
    ''' </summary>
    Public Property SearchCutoff() As Date
        Get
            Return mdtSearchCutoff
        End Get
        Set(ByVal Value As Date)
            mdtSearchCutoff = Value
        End Set
    End Property

    Public Property SalesAlertsTo() As String
        Get
            Return mstrSalesAlertsTo
        End Get
        Set(ByVal Value As String)
            mstrSalesAlertsTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "N" on Retrieve, and an empty value is saved as NULL.
    ''' </summary>
    Public Property AllowVariableSeqOnSpecItems() As String
        Get
            Return mstrAllowVariableSeqOnSpecItems
        End Get
        Set(ByVal Value As String)
            mstrAllowVariableSeqOnSpecItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Always written by Save, whether True or False. It is False after Retrieve when the column is
    ''' NULL or absent.
    ''' </summary>
    Public Property UseItemGroupSecurity() As Boolean
        Get
            Return mblnUseItemGroupSecurity
        End Get
        Set(ByVal Value As Boolean)
            mblnUseItemGroupSecurity = Value
        End Set
    End Property

    Public Property UseAccountSecurity() As Boolean
        Get
            Return mblnUseAccountSecurity
        End Get
        Set(ByVal Value As Boolean)
            mblnUseAccountSecurity = Value
        End Set
    End Property

    Public Property ForceCurrencyFromAccount() As Boolean
        Get
            Return mblnForceCurrencyFromAccount
        End Get
        Set(ByVal Value As Boolean)
            mblnForceCurrencyFromAccount = Value
        End Set
    End Property

    Public Property ForceVATFromAccount() As Boolean
        Get
            Return mblnForceVATFromAccount
        End Get
        Set(ByVal Value As Boolean)
            mblnForceVATFromAccount = Value
        End Set
    End Property

    Public Property UseReadyDate() As Boolean
        Get
            Return mblnUseReadyDate
        End Get
        Set(ByVal Value As Boolean)
            mblnUseReadyDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Written on every Save. It falls back to False when the column is NULL or missing.
    ''' </summary>
    Public Property ClearRefOnCopyPO() As Boolean
        Get
            Return mblnClearRefOnCopyPO
        End Get
        Set(ByVal Value As Boolean)
            mblnClearRefOnCopyPO = Value
        End Set
    End Property

    Public Property ClearRefOnCopySO() As Boolean
        Get
            Return mblnClearRefOnCopySO
        End Get
        Set(ByVal Value As Boolean)
            mblnClearRefOnCopySO = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved even when 0. Retrieve supplies 2000 when the column is NULL or absent.
    ''' </summary>
    Public Property UDOWarn() As Integer
        Get
            Return mintUDOWarn
        End Get
        Set(ByVal Value As Integer)
            mintUDOWarn = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved even when 0. Retrieve supplies 4000 when the column is NULL or absent.
    ''' </summary>
    Public Property UDOPrevent() As Integer
        Get
            Return mintUDOPrevent
        End Get
        Set(ByVal Value As Integer)
            mintUDOPrevent = Value
        End Set
    End Property

#End Region

End Class ' clsPXSystemSettings
