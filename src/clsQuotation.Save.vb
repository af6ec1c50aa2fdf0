Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class clsQuotation

#Region "Save"
    ''' <summary>
    ''' Writes this quotation to PCSDBA.M_QUOTATIONS. It inserts when no row has mintQuotationId and
    ''' otherwise updates that row. It returns the quotation id, or 0 with mstrErrorMessage set when
    ''' a required field is empty or the database call throws. Required are Company, QuotationNo,
    ''' DocumentType, DocumentTitle, QuotationDate, DeliveryDate, GoodsOrService, Status and
    ''' CreatedDate.
    ''' </summary>
    Public Function Save() As Integer
        ' conn is declared outside the Try so that the Close after End Try can reach it. That
        ' Close runs on every path that falls through to the end of the function, whether the Try
        ' finished normally or went through the Catch.
        Dim conn As SqlConnection
        ' sqlInsert only ever holds the SELECT text. The INSERT and UPDATE statements that
        ' actually write the row come from the command builder and never pass through this
        ' variable.
        Dim sqlInsert As String
        ' One adapter instance both fills the table and later sends the changed row back. The
        ' command builder is attached to this instance, so Fill, the builder and Update must all
        ' use it.
        Dim adptInsert As SqlDataAdapter
        Dim cmdInsert As SqlCommand
        ' drInsert is either a row newly added to the filled table or the first fetched row. Every
        ' column write below goes through it, and Update later reads its state to choose between
        ' INSERT and UPDATE.
        Dim drInsert As DataRow
        ' intRowCount receives the count Update returns. Only a count of exactly 1 leads on to
        ' reading a new key.
        Dim intRowCount As Integer
        ' sqlRet is created only on the insert path, after Update has returned a count of 1.
        Dim sqlRet As SqlClient.SqlCommand
        Dim dsInsert As DataSet
        ' blnNewRow starts False, as every VB Boolean local does, and is set True only when the
        ' SELECT found no row. On an update it stays False, so the @@IDENTITY query is skipped and
        ' mintQuotationId is returned unchanged.
        Dim blnNewRow As Boolean

        ' The connection is opened outside the Try. A failure to open is thrown to the caller
        ' rather than turned into a return of 0 with an error message.
        conn = New SqlClient.SqlConnection(mstrConnection)
        ' Opening before Fill matters because Fill and Update both leave an already open
        ' connection open. The Fill, the Update and the @@IDENTITY read therefore all run in one
        ' session on this connection.
        conn.Open()

        ' Save never clears mstrErrorMessage. After a successful call it still holds whatever an
        ' earlier failure left there, so the return value is what tells success from failure.
        Try

            sqlInsert = "SELECT *" & vbNewLine
            ' The table is named with its PCSDBA schema, so SQL Server resolves it under that
            ' schema whatever default schema the login has.
            sqlInsert = sqlInsert & " FROM PCSDBA.M_QUOTATIONS" & vbNewLine
            ' The id is an Integer, so the text joined into the query holds only digits and an
            ' optional minus sign.
            sqlInsert = sqlInsert & " WHERE QUOTATION_ID = " & mintQuotationId & vbNewLine

            ' Fill, the command builder and the SELECT all run before the Using block starts. If
            ' one of them throws, the Using has not taken the connection yet, so control goes to
            ' the Catch and the conn.Close after End Try is what closes it.
            cmdInsert = New SqlClient.SqlCommand(sqlInsert, conn)
            ' The adapter starts with no commands. It gets its SELECT two lines below, and the
            ' command builder supplies the INSERT and UPDATE it uses in Update.
            adptInsert = New SqlClient.SqlDataAdapter
            ' The DataSet's own name is not used again. Only the table name passed to Fill and
            ' Update has to match.
            dsInsert = New DataSet("dsInsert")
            ' The command builder derives its statements from this SelectCommand, so it must be
            ' set before the builder is created. For the UPDATE, the builder also needs the query
            ' to return a primary key or unique column, which SELECT * includes when the table has
            ' one.
            adptInsert.SelectCommand = cmdInsert
            ' The table is filled under the name "Insert". Update below must use the same name to
            ' find the changed row.
            adptInsert.Fill(dsInsert, "Insert")
            ' The command builder generates the adapter's INSERT and UPDATE commands from the
            ' SELECT * query. It has to exist before Update is called, because no commands are
            ' written by hand.
            Dim cb As New SqlClient.SqlCommandBuilder(adptInsert)
            ' Leaving this block, including through any Return 0 below, disposes the connection
            ' opened above.
            Using conn
                ' An empty result means no stored row has this id, which includes a quotation not
                ' yet saved. A new row is added and Update will insert it. Otherwise the fetched
                ' row is changed in place and Update writes it back.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    ' NewRow only creates a row with the filled table's columns. It does not
                    ' belong to the table until it is added on the next line.
                    drInsert = dsInsert.Tables(0).NewRow()
                    ' Adding the row marks it as Added, and that state is what makes Update send
                    ' an INSERT for it. A row that was never added would be ignored by Update.
                    dsInsert.Tables(0).Rows.Add(drInsert)
                    ' This flag, not the value of mintQuotationId, decides later whether the key
                    ' is read back. A nonzero id with no stored row also takes this branch: the
                    ' row is inserted and mintQuotationId is then replaced by whatever @@IDENTITY
                    ' returns.
                    blnNewRow = True
                Else
                    ' If the query returns more than one row, only the first is changed. The
                    ' others stay as fetched, and Update sends nothing for unchanged rows.
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' Required fields are checked one at a time in the order below, mixed in with the
                ' writes. The first empty one sets the message and returns 0. Update has not run
                ' yet, so nothing reaches the database, and the half-filled row is dropped with
                ' the local DataSet.
                If mstrCompany <> "" Then
                    ' Item looks up the column by name in the filled table. A name that is not a
                    ' column of the query result throws, and the Catch turns that into a return of
                    ' 0.
                    drInsert.Item("COMPANY") = mstrCompany
                Else
                    ' In VB, a String that is Nothing compares equal to "", so both Nothing and an
                    ' empty string reach this branch, even though the message speaks only of null.
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    ' Return leaves the function at once, so the conn.Close at the end does not
                    ' run on this path. The connection is disposed by the Using block instead.
                    Return 0
                End If

                If mstrQuotationNo <> "" Then
                    ' Because the checks run in order, a quotation with both Company and
                    ' QuotationNo empty gets a message naming Company only. QuotationNo is
                    ' reported on the next call, after Company is filled.
                    drInsert.Item("QUOTATION_NO") = mstrQuotationNo
                Else
                    mstrErrorMessage = "The property for string field QuotationNo cannot be null."
                    Return 0
                End If

                ' Unlike the other numeric fields, the revision number is always written, so 0 is
                ' stored as 0 rather than NULL.
                drInsert.Item("REVISION_NO") = mintRevisionNo

                ' From here on, an empty string, a zero number or Date.MinValue means not set and
                ' is written as NULL. A real zero, such as a trade discount of 0, is therefore
                ' stored as NULL too.
                If mintPrototypeNo <> 0 Then
                    ' For example, a prototype number of 0, the default of an unassigned Integer,
                    ' is stored as NULL, while 3 is stored as 3.
                    drInsert.Item("PROTOTYPE_NO") = mintPrototypeNo
                Else
                    ' On an update, an empty or zero optional field overwrites the stored value
                    ' with NULL. The object must therefore hold every value it wants kept, not
                    ' just the ones that changed.
                    drInsert.Item("PROTOTYPE_NO") = System.DBNull.Value
                End If

                If mstrDocumentType <> "" Then
                    ' DocumentType and DocumentTitle are required like Company, and each is
                    ' reassigned on every Save. An existing row keeps its stored value only if the
                    ' object still holds that same value.
                    drInsert.Item("DOCUMENT_TYPE") = mstrDocumentType
                Else
                    mstrErrorMessage = "The property for string field DocumentType cannot be null."
                    Return 0
                End If

                If mstrDocumentTitle <> "" Then
                    drInsert.Item("DOCUMENT_TITLE") = mstrDocumentTitle
                Else
                    mstrErrorMessage = "The property for string field DocumentTitle cannot be null."
                    Return 0
                End If

                ' Date.MinValue is the default of an unassigned Date field, so it counts as
                ' missing.
                If mdtQuotationDate <> Date.MinValue Then
                    ' Only Date.MinValue counts as missing. Any other date, however early, passes
                    ' and is written as held, time part included.
                    drInsert.Item("QUOTATION_DATE") = mdtQuotationDate
                Else
                    mstrErrorMessage = "The property for date field QuotationDate cannot be null."
                    Return 0
                End If

                If mdtDeliveryDate <> Date.MinValue Then
                    ' DeliveryDate uses the same test as QuotationDate, and Save does not compare
                    ' the two dates with each other.
                    drInsert.Item("DELIVERY_DATE") = mdtDeliveryDate
                Else
                    mstrErrorMessage = "The property for date field DeliveryDate cannot be null."
                    Return 0
                End If

                If mstrGoodsOrService <> "" Then
                    drInsert.Item("GOODS_OR_SERVICE") = mstrGoodsOrService
                Else
                    mstrErrorMessage = "The property for string field GoodsOrService cannot be null."
                    Return 0
                End If

                If mstrStatus <> "" Then
                    ' Status is the last required field before the optional block. After it,
                    ' CreatedDate is the only required field still to be checked.
                    drInsert.Item("STATUS") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Return 0
                End If

                If mintCopiesPrinted <> 0 Then
                    ' Only exactly 0 becomes NULL. A negative count passes the <> 0 test and is
                    ' stored, unlike ContactID further down, which uses > 0.
                    drInsert.Item("COPIES_PRINTED") = mintCopiesPrinted
                Else
                    drInsert.Item("COPIES_PRINTED") = System.DBNull.Value
                End If

                If mstrHomeCurrency <> "" Then
                    drInsert.Item("HOME_CURRENCY") = mstrHomeCurrency
                Else
                    drInsert.Item("HOME_CURRENCY") = System.DBNull.Value
                End If

                If mdblHomeNetValue <> 0 Then
                    ' Doubles are compared for exact equality. For example, 0.0 becomes NULL,
                    ' while 0.0001 left over from rounding is written as it is.
                    drInsert.Item("HOME_NET_VALUE") = mdblHomeNetValue
                Else
                    drInsert.Item("HOME_NET_VALUE") = System.DBNull.Value
                End If

                If mdblCostOfSales <> 0 Then
                    drInsert.Item("COST_OF_SALES") = mdblCostOfSales
                Else
                    drInsert.Item("COST_OF_SALES") = System.DBNull.Value
                End If

                If mstrDocumentCurrency <> "" Then
                    ' DocumentCurrency and HomeCurrency are separate columns. Save does not
                    ' compare them, so the same code may be stored in both.
                    drInsert.Item("DOCUMENT_CURRENCY") = mstrDocumentCurrency
                Else
                    drInsert.Item("DOCUMENT_CURRENCY") = System.DBNull.Value
                End If

                ' For example, an exchange rate of 1.25 is stored as 1.25, while an unset rate of
                ' 0 is stored as NULL rather than as a rate of zero.
                If mdblDocumentExchRate <> 0 Then
                    drInsert.Item("DOCUMENT_EXCH_RATE") = mdblDocumentExchRate
                Else
                    drInsert.Item("DOCUMENT_EXCH_RATE") = System.DBNull.Value
                End If

                If mdblDocumentNetValue <> 0 Then
                    ' The document net value is written as held. Save computes nothing from
                    ' HomeNetValue or the exchange rate, so keeping these figures consistent is up
                    ' to the code that sets them.
                    drInsert.Item("DOCUMENT_NET_VALUE") = mdblDocumentNetValue
                Else
                    drInsert.Item("DOCUMENT_NET_VALUE") = System.DBNull.Value
                End If

                If mdblMinOrderValue <> 0 Then
                    drInsert.Item("MIN_ORDER_VALUE") = mdblMinOrderValue
                Else
                    drInsert.Item("MIN_ORDER_VALUE") = System.DBNull.Value
                End If

                If mdblCarriageValue <> 0 Then
                    drInsert.Item("CARRIAGE_VALUE") = mdblCarriageValue
                Else
                    drInsert.Item("CARRIAGE_VALUE") = System.DBNull.Value
                End If

                If mstrLeadTimeText <> "" Then
                    drInsert.Item("LEAD_TIME_TEXT") = mstrLeadTimeText
                Else
                    drInsert.Item("LEAD_TIME_TEXT") = System.DBNull.Value
                End If

                If mstrOverrideVatCode <> "" Then
                    drInsert.Item("OVERRIDE_VAT_CODE") = mstrOverrideVatCode
                Else
                    drInsert.Item("OVERRIDE_VAT_CODE") = System.DBNull.Value
                End If

                ' Each of the three VAT code slots, and each matching total below, is handled on
                ' its own. Any slot can be NULL while the others hold values.
                If mstrVatCodeRate1 <> "" Then
                    drInsert.Item("VAT_CODE_RATE1") = mstrVatCodeRate1
                Else
                    drInsert.Item("VAT_CODE_RATE1") = System.DBNull.Value
                End If

                If mstrVatCodeRate2 <> "" Then
                    drInsert.Item("VAT_CODE_RATE2") = mstrVatCodeRate2
                Else
                    drInsert.Item("VAT_CODE_RATE2") = System.DBNull.Value
                End If

                If mstrVatCodeRate3 <> "" Then
                    drInsert.Item("VAT_CODE_RATE3") = mstrVatCodeRate3
                Else
                    drInsert.Item("VAT_CODE_RATE3") = System.DBNull.Value
                End If

                If mdblVatTotalRate1 <> 0 Then
                    drInsert.Item("VAT_TOTAL_RATE1") = mdblVatTotalRate1
                Else
                    drInsert.Item("VAT_TOTAL_RATE1") = System.DBNull.Value
                End If

                If mdblVatTotalRate2 <> 0 Then
                    drInsert.Item("VAT_TOTAL_RATE2") = mdblVatTotalRate2
                Else
                    drInsert.Item("VAT_TOTAL_RATE2") = System.DBNull.Value
                End If

                If mdblVatTotalRate3 <> 0 Then
                    drInsert.Item("VAT_TOTAL_RATE3") = mdblVatTotalRate3
                Else
                    drInsert.Item("VAT_TOTAL_RATE3") = System.DBNull.Value
                End If

                ' The document-currency VAT totals are written separately from the home-currency
                ' totals above. Save converts nothing between them.
                If mdblDocumentVatTotalRate1 <> 0 Then
                    drInsert.Item("DOCUMENT_VAT_TOTAL_RATE1") = mdblDocumentVatTotalRate1
                Else
                    drInsert.Item("DOCUMENT_VAT_TOTAL_RATE1") = System.DBNull.Value
                End If

                If mdblDocumentVatTotalRate2 <> 0 Then
                    drInsert.Item("DOCUMENT_VAT_TOTAL_RATE2") = mdblDocumentVatTotalRate2
                Else
                    drInsert.Item("DOCUMENT_VAT_TOTAL_RATE2") = System.DBNull.Value
                End If

                If mdblDocumentVatTotalRate3 <> 0 Then
                    drInsert.Item("DOCUMENT_VAT_TOTAL_RATE3") = mdblDocumentVatTotalRate3
                Else
                    drInsert.Item("DOCUMENT_VAT_TOTAL_RATE3") = System.DBNull.Value
                End If

                If mstrLedger <> "" Then
                    drInsert.Item("LEDGER") = mstrLedger
                Else
                    drInsert.Item("LEDGER") = System.DBNull.Value
                End If

                If mstrAccount <> "" Then
                    ' Ledger, Account, AccountId and AccountTitle are four independent columns.
                    ' Save does not check that they match one another.
                    drInsert.Item("ACCOUNT") = mstrAccount
                Else
                    drInsert.Item("ACCOUNT") = System.DBNull.Value
                End If

                If mintAccountId <> 0 Then
                    ' Ids such as account, the three address ids, project and print sequence use
                    ' <> 0. A negative id is therefore stored, unlike ContactID, which is tested
                    ' with > 0.
                    drInsert.Item("ACCOUNT_ID") = mintAccountId
                Else
                    drInsert.Item("ACCOUNT_ID") = System.DBNull.Value
                End If

                If mstrAccountTitle <> "" Then
                    drInsert.Item("ACCOUNT_TITLE") = mstrAccountTitle
                Else
                    drInsert.Item("ACCOUNT_TITLE") = System.DBNull.Value
                End If

                If mintAddressId <> 0 Then
                    drInsert.Item("ADDRESS_ID") = mintAddressId
                Else
                    drInsert.Item("ADDRESS_ID") = System.DBNull.Value
                End If

                If mstrAddressName <> "" Then
                    drInsert.Item("ADDRESS_NAME") = mstrAddressName
                Else
                    drInsert.Item("ADDRESS_NAME") = System.DBNull.Value
                End If

                ' The main, invoice and delivery addresses are each written column by column with
                ' no copying between them. For example, an empty invoice address stays NULL and is
                ' not filled from the main address.
                If mstrAddress1 <> "" Then
                    drInsert.Item("ADDRESS1") = mstrAddress1
                Else
                    drInsert.Item("ADDRESS1") = System.DBNull.Value
                End If

                If mstrAddress2 <> "" Then
                    drInsert.Item("ADDRESS2") = mstrAddress2
                Else
                    drInsert.Item("ADDRESS2") = System.DBNull.Value
                End If

                If mstrAddress3 <> "" Then
                    drInsert.Item("ADDRESS3") = mstrAddress3
                Else
                    drInsert.Item("ADDRESS3") = System.DBNull.Value
                End If

                If mstrCounty <> "" Then
                    drInsert.Item("COUNTY") = mstrCounty
                Else
                    drInsert.Item("COUNTY") = System.DBNull.Value
                End If

                If mstrPostTown <> "" Then
                    drInsert.Item("POST_TOWN") = mstrPostTown
                Else
                    drInsert.Item("POST_TOWN") = System.DBNull.Value
                End If

                If mstrPostCode <> "" Then
                    drInsert.Item("POST_CODE") = mstrPostCode
                Else
                    drInsert.Item("POST_CODE") = System.DBNull.Value
                End If

                If mstrCountry <> "" Then
                    drInsert.Item("COUNTRY") = mstrCountry
                Else
                    drInsert.Item("COUNTRY") = System.DBNull.Value
                End If

                If mintInvAddressId <> 0 Then
                    drInsert.Item("INV_ADDRESS_ID") = mintInvAddressId
                Else
                    drInsert.Item("INV_ADDRESS_ID") = System.DBNull.Value
                End If

                If mstrInvAddressName <> "" Then
                    ' The invoice address block follows the same pattern as the main one, and each
                    ' of its columns becomes NULL on its own when empty.
                    drInsert.Item("INV_ADDRESS_NAME") = mstrInvAddressName
                Else
                    drInsert.Item("INV_ADDRESS_NAME") = System.DBNull.Value
                End If

                If mstrInvAddress1 <> "" Then
                    drInsert.Item("INV_ADDRESS1") = mstrInvAddress1
                Else
                    drInsert.Item("INV_ADDRESS1") = System.DBNull.Value
                End If

                If mstrInvAddress2 <> "" Then
                    drInsert.Item("INV_ADDRESS2") = mstrInvAddress2
                Else
                    drInsert.Item("INV_ADDRESS2") = System.DBNull.Value
                End If

                If mstrInvAddress3 <> "" Then
                    drInsert.Item("INV_ADDRESS3") = mstrInvAddress3
                Else
                    drInsert.Item("INV_ADDRESS3") = System.DBNull.Value
                End If

                If mstrInvCounty <> "" Then
                    drInsert.Item("INV_COUNTY") = mstrInvCounty
                Else
                    drInsert.Item("INV_COUNTY") = System.DBNull.Value
                End If

                If mstrInvPostTown <> "" Then
                    drInsert.Item("INV_POST_TOWN") = mstrInvPostTown
                Else
                    drInsert.Item("INV_POST_TOWN") = System.DBNull.Value
                End If

                If mstrInvPostCode <> "" Then
                    drInsert.Item("INV_POST_CODE") = mstrInvPostCode
                Else
                    drInsert.Item("INV_POST_CODE") = System.DBNull.Value
                End If

                If mstrInvCountry <> "" Then
                    drInsert.Item("INV_COUNTRY") = mstrInvCountry
                Else
                    drInsert.Item("INV_COUNTRY") = System.DBNull.Value
                End If

                If mintDelyAddressId <> 0 Then
                    drInsert.Item("DELY_ADDRESS_ID") = mintDelyAddressId
                Else
                    drInsert.Item("DELY_ADDRESS_ID") = System.DBNull.Value
                End If

                If mstrDelyAddressName <> "" Then
                    drInsert.Item("DELY_ADDRESS_NAME") = mstrDelyAddressName
                Else
                    drInsert.Item("DELY_ADDRESS_NAME") = System.DBNull.Value
                End If

                If mstrDelyAddress1 <> "" Then
                    drInsert.Item("DELY_ADDRESS1") = mstrDelyAddress1
                Else
                    drInsert.Item("DELY_ADDRESS1") = System.DBNull.Value
                End If

                If mstrDelyAddress2 <> "" Then
                    drInsert.Item("DELY_ADDRESS2") = mstrDelyAddress2
                Else
                    drInsert.Item("DELY_ADDRESS2") = System.DBNull.Value
                End If

                If mstrDelyAddress3 <> "" Then
                    drInsert.Item("DELY_ADDRESS3") = mstrDelyAddress3
                Else
                    drInsert.Item("DELY_ADDRESS3") = System.DBNull.Value
                End If

                If mstrDelyPostTown <> "" Then
                    ' The delivery post town is written before the county, unlike in the other two
                    ' address blocks. The order of optional writes has no effect, because each
                    ' value goes to its own named column.
                    drInsert.Item("DELY_POST_TOWN") = mstrDelyPostTown
                Else
                    drInsert.Item("DELY_POST_TOWN") = System.DBNull.Value
                End If

                If mstrDelyCounty <> "" Then
                    drInsert.Item("DELY_COUNTY") = mstrDelyCounty
                Else
                    drInsert.Item("DELY_COUNTY") = System.DBNull.Value
                End If

                If mstrDelyPostCode <> "" Then
                    drInsert.Item("DELY_POST_CODE") = mstrDelyPostCode
                Else
                    drInsert.Item("DELY_POST_CODE") = System.DBNull.Value
                End If

                If mstrDelyCountry <> "" Then
                    drInsert.Item("DELY_COUNTRY") = mstrDelyCountry
                Else
                    drInsert.Item("DELY_COUNTRY") = System.DBNull.Value
                End If

                If mstrSalesPerson <> "" Then
                    drInsert.Item("SALES_PERSON") = mstrSalesPerson
                Else
                    drInsert.Item("SALES_PERSON") = System.DBNull.Value
                End If

                If mintValidityDays <> 0 Then
                    ' For example, a validity of 30 days is stored as 30, while 0 is stored as
                    ' NULL.
                    drInsert.Item("VALIDITY_DAYS") = mintValidityDays
                Else
                    drInsert.Item("VALIDITY_DAYS") = System.DBNull.Value
                End If

                If mdblTradeDiscount <> 0 Then
                    drInsert.Item("TRADE_DISCOUNT") = mdblTradeDiscount
                Else
                    drInsert.Item("TRADE_DISCOUNT") = System.DBNull.Value
                End If

                If mintProjectId <> 0 Then
                    ' An unset project id of 0 is stored as NULL, so the row is left without a
                    ' project link.
                    drInsert.Item("PROJECT_ID") = mintProjectId
                Else
                    drInsert.Item("PROJECT_ID") = System.DBNull.Value
                End If

                If mstrSendFormat <> "" Then
                    drInsert.Item("SEND_FORMAT") = mstrSendFormat
                Else
                    drInsert.Item("SEND_FORMAT") = System.DBNull.Value
                End If

                If mstrPrintDocumentType <> "" Then
                    drInsert.Item("PRINT_DOCUMENT_TYPE") = mstrPrintDocumentType
                Else
                    drInsert.Item("PRINT_DOCUMENT_TYPE") = System.DBNull.Value
                End If

                If mintPrintTypeSeqno <> 0 Then
                    drInsert.Item("PRINT_TYPE_SEQNO") = mintPrintTypeSeqno
                Else
                    drInsert.Item("PRINT_TYPE_SEQNO") = System.DBNull.Value
                End If

                If mstrSentToContact <> "" Then
                    ' SentToContact and SentToEmail are stored as plain text with no format check.
                    ' An empty value becomes NULL.
                    drInsert.Item("SENT_TO_CONTACT") = mstrSentToContact
                Else
                    drInsert.Item("SENT_TO_CONTACT") = System.DBNull.Value
                End If

                If mstrSentToEmail <> "" Then
                    drInsert.Item("SENT_TO_EMAIL") = mstrSentToEmail
                Else
                    drInsert.Item("SENT_TO_EMAIL") = System.DBNull.Value
                End If

                If mstrDepartment <> "" Then
                    drInsert.Item("DEPARTMENT") = mstrDepartment
                Else
                    drInsert.Item("DEPARTMENT") = System.DBNull.Value
                End If

                If mstrDivision <> "" Then
                    drInsert.Item("DIVISION") = mstrDivision
                Else
                    drInsert.Item("DIVISION") = System.DBNull.Value
                End If

                If mstrReference <> "" Then
                    ' REFERENCE and REFERENCE_1 to REFERENCE_6 are seven separate columns. Each is
                    ' NULL when its field is empty, so gaps between them are allowed.
                    drInsert.Item("REFERENCE") = mstrReference
                Else
                    drInsert.Item("REFERENCE") = System.DBNull.Value
                End If

                If mstrReference1 <> "" Then
                    drInsert.Item("REFERENCE_1") = mstrReference1
                Else
                    drInsert.Item("REFERENCE_1") = System.DBNull.Value
                End If

                If mstrReference2 <> "" Then
                    drInsert.Item("REFERENCE_2") = mstrReference2
                Else
                    drInsert.Item("REFERENCE_2") = System.DBNull.Value
                End If

                If mstrReference3 <> "" Then
                    drInsert.Item("REFERENCE_3") = mstrReference3
                Else
                    drInsert.Item("REFERENCE_3") = System.DBNull.Value
                End If

                If mstrReference4 <> "" Then
                    drInsert.Item("REFERENCE_4") = mstrReference4
                Else
                    drInsert.Item("REFERENCE_4") = System.DBNull.Value
                End If

                If mstrReference5 <> "" Then
                    drInsert.Item("REFERENCE_5") = mstrReference5
                Else
                    drInsert.Item("REFERENCE_5") = System.DBNull.Value
                End If

                If mstrReference6 <> "" Then
                    drInsert.Item("REFERENCE_6") = mstrReference6
                Else
                    drInsert.Item("REFERENCE_6") = System.DBNull.Value
                End If

                If mstrComments <> "" Then
                    ' Comments and internal comments go to two different columns, each written
                    ' only from its own field.
                    drInsert.Item("COMMENTS") = mstrComments
                Else
                    drInsert.Item("COMMENTS") = System.DBNull.Value
                End If

                If mstrInternalComments <> "" Then
                    drInsert.Item("INTERNAL_COMMENTS") = mstrInternalComments
                Else
                    drInsert.Item("INTERNAL_COMMENTS") = System.DBNull.Value
                End If

                If mstrDeliveryReference <> "" Then
                    drInsert.Item("DELIVERY_REFERENCE") = mstrDeliveryReference
                Else
                    drInsert.Item("DELIVERY_REFERENCE") = System.DBNull.Value
                End If

                If mdtStartDate <> Date.MinValue Then
                    ' Optional dates use the same Date.MinValue test as the required ones, but
                    ' they write NULL instead of failing. START_DATE and END_DATE are not compared
                    ' with each other.
                    drInsert.Item("START_DATE") = mdtStartDate
                Else
                    drInsert.Item("START_DATE") = System.DBNull.Value
                End If

                If mdtEndDate <> Date.MinValue Then
                    drInsert.Item("END_DATE") = mdtEndDate
                Else
                    drInsert.Item("END_DATE") = System.DBNull.Value
                End If

                If mintTransport <> 0 Then
                    ' Transport and DeliveryTerms are Integer fields here, so 0 is stored as NULL,
                    ' like the other optional numbers.
                    drInsert.Item("TRANSPORT") = mintTransport
                Else
                    drInsert.Item("TRANSPORT") = System.DBNull.Value
                End If

                If mintDeliveryTerms <> 0 Then
                    drInsert.Item("DELIVERY_TERMS") = mintDeliveryTerms
                Else
                    drInsert.Item("DELIVERY_TERMS") = System.DBNull.Value
                End If

                If mstrTransactionType <> "" Then
                    drInsert.Item("TRANSACTION_TYPE") = mstrTransactionType
                Else
                    drInsert.Item("TRANSACTION_TYPE") = System.DBNull.Value
                End If

                ' CountryOfOrigin and EuCountry are Integer fields, unlike the text COUNTRY
                ' columns in the address blocks.
                If mintCountryOfOrigin <> 0 Then
                    drInsert.Item("COUNTRY_OF_ORIGIN") = mintCountryOfOrigin
                Else
                    drInsert.Item("COUNTRY_OF_ORIGIN") = System.DBNull.Value
                End If

                If mintEuCountry <> 0 Then
                    drInsert.Item("EU_COUNTRY") = mintEuCountry
                Else
                    drInsert.Item("EU_COUNTRY") = System.DBNull.Value
                End If

                If mdblMass <> 0 Then
                    ' Mass is a Double, compared exactly with 0 like the money fields above.
                    drInsert.Item("MASS") = mdblMass
                Else
                    drInsert.Item("MASS") = System.DBNull.Value
                End If

                ' CreatedDate is required on updates as well as inserts. An object holding an
                ' existing quotation must still carry its creation date or Save returns 0.
                If mdtCreatedDate <> Date.MinValue Then
                    ' This required check sits after all the optional writes, so a missing
                    ' CreatedDate is only found once the row is otherwise filled. The row is still
                    ' discarded and nothing is written.
                    drInsert.Item("CREATED_DATE") = mdtCreatedDate
                Else
                    mstrErrorMessage = "The property for date field CreatedDate cannot be null."
                    Return 0
                End If

                If mstrCreatedBy <> "" Then
                    ' CreatedBy is optional even though CreatedDate is required, so a creation
                    ' date can be stored with a NULL user.
                    drInsert.Item("CREATED_BY") = mstrCreatedBy
                Else
                    drInsert.Item("CREATED_BY") = System.DBNull.Value
                End If

                If mdtLastModifiedDate <> Date.MinValue Then
                    ' Save does not stamp LastModifiedDate or LastModifiedBy itself. It writes
                    ' what the fields hold, so they stay as last set unless the caller updates
                    ' them before calling.
                    drInsert.Item("LAST_MODIFIED_DATE") = mdtLastModifiedDate
                Else
                    drInsert.Item("LAST_MODIFIED_DATE") = System.DBNull.Value
                End If

                If mstrLastModifiedBy <> "" Then
                    drInsert.Item("LAST_MODIFIED_BY") = mstrLastModifiedBy
                Else
                    drInsert.Item("LAST_MODIFIED_BY") = System.DBNull.Value
                End If

                If mdtAuthorisationDate <> Date.MinValue Then
                    ' Authorisation, conversion and cancellation each pair a date with a user
                    ' name, and the two are written independently. A date can be stored with a
                    ' NULL name, or a name with a NULL date.
                    drInsert.Item("AUTHORISATION_DATE") = mdtAuthorisationDate
                Else
                    drInsert.Item("AUTHORISATION_DATE") = System.DBNull.Value
                End If

                If mstrAuthorisedBy <> "" Then
                    drInsert.Item("AUTHORISED_BY") = mstrAuthorisedBy
                Else
                    drInsert.Item("AUTHORISED_BY") = System.DBNull.Value
                End If

                If mdtConversionDate <> Date.MinValue Then
                    drInsert.Item("CONVERSION_DATE") = mdtConversionDate
                Else
                    drInsert.Item("CONVERSION_DATE") = System.DBNull.Value
                End If

                If mstrConvertedBy <> "" Then
                    drInsert.Item("CONVERTED_BY") = mstrConvertedBy
                Else
                    drInsert.Item("CONVERTED_BY") = System.DBNull.Value
                End If

                If mdtCancellationDate <> Date.MinValue Then
                    drInsert.Item("CANCELLATION_DATE") = mdtCancellationDate
                Else
                    drInsert.Item("CANCELLATION_DATE") = System.DBNull.Value
                End If

                If mstrCancelledBy <> "" Then
                    drInsert.Item("CANCELLED_BY") = mstrCancelledBy
                Else
                    drInsert.Item("CANCELLED_BY") = System.DBNull.Value
                End If

                If mstrCancelReason <> "" Then
                    drInsert.Item("CANCEL_REASON") = mstrCancelReason
                Else
                    drInsert.Item("CANCEL_REASON") = System.DBNull.Value
                End If

                If mstrPaymentTermCode <> "" Then
                    drInsert.Item("PAYMENT_TERM_CODE") = mstrPaymentTermCode
                Else
                    drInsert.Item("PAYMENT_TERM_CODE") = System.DBNull.Value
                End If

                ' This test is > 0 rather than <> 0, so a negative contact id is also written as
                ' NULL.
                If mintContactID > 0 Then
                    ' For example, -1 and 0 are both stored as NULL, while 42 is stored as 42.
                    drInsert.Item("CONTACT_ID") = mintContactID
                Else
                    drInsert.Item("CONTACT_ID") = System.DBNull.Value
                End If

                If mstrOriginatingProgram <> "" Then
                    ' The originating program and screen are the last columns written. After them
                    ' the row is complete and Update runs.
                    drInsert.Item("ORIGINATING_PROGRAM") = mstrOriginatingProgram
                Else
                    drInsert.Item("ORIGINATING_PROGRAM") = System.DBNull.Value
                End If

                If mstrOriginatingScreen <> "" Then
                    drInsert.Item("ORIGINATING_SCREEN") = mstrOriginatingScreen
                Else
                    drInsert.Item("ORIGINATING_SCREEN") = System.DBNull.Value
                End If


                ' Update sends an INSERT for the added row or an UPDATE for the fetched one, and
                ' returns how many rows it affected.
                intRowCount = adptInsert.Update(dsInsert, "Insert")

                ' The key is read only when Update reports exactly one row written. With any other
                ' count, a new quotation keeps id 0 and Save returns 0 without setting an error
                ' message.
                If intRowCount = 1 Then
                    ' Only a new quotation needs its key read back. For example, with
                    ' mintQuotationId = 0 the SELECT finds no row and Update inserts one. If the
                    ' database assigns 1234, mintQuotationId becomes 1234, so a later Save on this
                    ' object updates that row instead of inserting again.
                    If blnNewRow Then
                        ' The command is built by hand rather than through the adapter. It runs on
                        ' conn while still inside the Using block, so the connection is open when
                        ' it executes.
                        sqlRet = New SqlCommand
                        sqlRet.Connection = conn
                        ' @@IDENTITY is read on the same open connection because it reports the
                        ' last identity value made in that session. A separate connection would
                        ' not see the insert.
                        sqlRet.CommandText = "SELECT @@IDENTITY"
                        ' ExecuteScalar returns the identity as a numeric object, which
                        ' Convert.ToInt32 turns into an Integer. If the result is DBNull or
                        ' outside Integer range, Convert throws, the Catch runs, and the row
                        ' already sent by Update stays in the table while mintQuotationId keeps
                        ' its old value.
                        mintQuotationId = Convert.ToInt32(sqlRet.ExecuteScalar())
                    End If
                End If
            End Using

            ' On success this is the existing id for an update or the new identity for an insert.
            Save = mintQuotationId
            ' These two lines only drop local references, and nothing reads either variable
            ' afterwards. They run only when the Try completes without an exception.
            adptInsert = Nothing
            dsInsert = Nothing

        Catch ex As Exception
            ' An exception from the query, a column name or Update leaves Save at its default of 0
            ' and keeps the message. The caller gets 0 just as for a missing required field.
            mstrErrorMessage = ex.Message
            ' mblnTesting only adds console output. The message is stored in mstrErrorMessage
            ' whether the flag is set or not, and the caller gets 0 either way.
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' On the normal path the Using block has already disposed the connection. Close on a
        ' disposed SqlConnection does not throw.
        conn.Close()

        ' Save holds mintQuotationId after a successful run and 0 when an exception was caught.
        Return Save
    End Function
#End Region

End Class
