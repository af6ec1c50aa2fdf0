' Loads a single quotation row from PCSDBA.M_QUOTATIONS into the class's private fields, deletes
' that row, and exposes those fields through read/write properties. Both Retrieve and Delete pick
' the row by mintQuotationId and connect with mstrConnection, so callers set ConnectString and
' QuotationId before calling either one. They share mstrErrorMessage for the text of any caught
' exception and mblnTesting to echo that text to the console. The properties only read and write
' fields and do no database work; with Option Strict Off, Retrieve relies on implicit late-bound
' conversion from each column's Object value into the typed fields.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class clsQuotation

	''' <summary>
	''' Returns True only when exactly one row matches mintQuotationId and every assignment below
	''' completes. It returns False for no match, for duplicate matches, or for a caught exception.
	''' A caught exception partway through the row leaves the fields assigned before it already
	''' overwritten.
	''' </summary>
	Public Function Retrieve() As Boolean

		' False stays the result on every path except the final assignment inside the With block,
		' so an exception thrown midway still reports failure.
		Retrieve = False
		Dim strSQLString As String
		' The connection is opened before the Try, so a bad connection string or an unreachable
		' server is not caught here and the exception goes to the caller with mstrErrorMessage
		' unchanged.
		Dim objSqlConnection As New SqlConnection
		objSqlConnection.ConnectionString = mstrConnection
		objSqlConnection.Open()

		Try
			' The id is concatenated as text. For QuotationId 42 the command reads "SELECT * FROM
			' PCSDBA.M_QUOTATIONS WHERE QUOTATION_ID = 42", with a line break after each part.
			strSQLString = "SELECT *" & vbNewLine
			strSQLString = strSQLString & " FROM PCSDBA.M_QUOTATIONS" & vbNewLine
			strSQLString = strSQLString & " WHERE QUOTATION_ID = " & CStr(mintQuotationId) & vbNewLine

			Dim objCommand As New SqlClient.SqlCommand(strSQLString, objSqlConnection)
			Dim objDataAdapter As New SqlClient.SqlDataAdapter
			Dim objDataSet As New DataSet("dsLookup")
			objDataAdapter.SelectCommand = objCommand
			' The connection is already open, so Fill runs on it and leaves it open. The single
			' Close after the Try remains the only place it is closed.
			objDataAdapter.Fill(objDataSet, "Lookup")

			' Zero rows and more than one row both skip every assignment, leave all fields as they
			' were, return False and set no error message, so callers cannot tell a missing id
			' from a duplicate.
			If objDataSet.Tables(0).Rows.Count = 1 Then
				With objDataSet.Tables(0).Rows(0)
					' Columns read without an IsNull check, such as COMPANY, QUOTATION_NO,
					' REVISION_NO, DOCUMENT_TYPE, DOCUMENT_TITLE, QUOTATION_DATE, GOODS_OR_SERVICE
					' and STATUS, throw on a DBNull value. That exception is caught below, and the
					' fields set before it keep their new values.
					mintQuotationId = .Item("QUOTATION_ID")
					mstrCompany = .Item("COMPANY")
					mstrQuotationNo = .Item("QUOTATION_NO")
					mintRevisionNo = .Item("REVISION_NO")
					' Each nullable column is copied only when it has a value. A null leaves the
					' field holding whatever it held before, either its default or a value from an
					' earlier Retrieve or property set, so reusing one instance across quotations
					' can carry old values forward.
					If Not .IsNull("PROTOTYPE_NO") Then
						mintPrototypeNo = .Item("PROTOTYPE_NO")
					End If
					mstrDocumentType = .Item("DOCUMENT_TYPE")
					mstrDocumentTitle = .Item("DOCUMENT_TITLE")
					' QUOTATION_DATE has no null check, unlike DELIVERY_DATE just below, so a row
					' with a null quotation date fails here.
					mdtQuotationDate = .Item("QUOTATION_DATE")
					If Not .IsNull("DELIVERY_DATE") Then
						mdtDeliveryDate = .Item("DELIVERY_DATE")
					End If
					mstrGoodsOrService = .Item("GOODS_OR_SERVICE")
					mstrStatus = .Item("STATUS")
					If Not .IsNull("COPIES_PRINTED") Then
						mintCopiesPrinted = .Item("COPIES_PRINTED")
					End If
					' The home currency fields are filled independently. Any of them may stay at a
					' prior value when its column is null.
					If Not .IsNull("HOME_CURRENCY") Then
						mstrHomeCurrency = .Item("HOME_CURRENCY")
					End If
					If Not .IsNull("HOME_NET_VALUE") Then
						mdblHomeNetValue = .Item("HOME_NET_VALUE")
					End If
					If Not .IsNull("COST_OF_SALES") Then
						mdblCostOfSales = .Item("COST_OF_SALES")
					End If

					' The document currency, its exchange rate and its net value are read as
					' stored. This method does not check or recompute any relation between them
					' and the home values.
					If Not .IsNull("DOCUMENT_CURRENCY") Then
						mstrDocumentCurrency = .Item("DOCUMENT_CURRENCY")
					End If
					If Not .IsNull("DOCUMENT_EXCH_RATE") Then
						mdblDocumentExchRate = .Item("DOCUMENT_EXCH_RATE")
					End If
					If Not .IsNull("DOCUMENT_NET_VALUE") Then
						mdblDocumentNetValue = .Item("DOCUMENT_NET_VALUE")
					End If
					If Not .IsNull("MIN_ORDER_VALUE") Then
						mdblMinOrderValue = .Item("MIN_ORDER_VALUE")
					End If
					If Not .IsNull("CARRIAGE_VALUE") Then
						mdblCarriageValue = .Item("CARRIAGE_VALUE")
					End If
					If Not .IsNull("LEAD_TIME_TEXT") Then
						mstrLeadTimeText = .Item("LEAD_TIME_TEXT")
					End If

					' The override VAT code and the three rate codes and totals are separate
					' nullable columns. Each null column leaves only its own field unchanged.
					If Not .IsNull("OVERRIDE_VAT_CODE") Then
						mstrOverrideVatCode = .Item("OVERRIDE_VAT_CODE")
					End If
					If Not .IsNull("VAT_CODE_RATE1") Then
						mstrVatCodeRate1 = .Item("VAT_CODE_RATE1")
					End If
					If Not .IsNull("VAT_CODE_RATE2") Then
						mstrVatCodeRate2 = .Item("VAT_CODE_RATE2")
					End If
					If Not .IsNull("VAT_CODE_RATE3") Then
						mstrVatCodeRate3 = .Item("VAT_CODE_RATE3")
					End If
					If Not .IsNull("VAT_TOTAL_RATE1") Then
						mdblVatTotalRate1 = .Item("VAT_TOTAL_RATE1")
					End If

					If Not .IsNull("VAT_TOTAL_RATE2") Then
						mdblVatTotalRate2 = .Item("VAT_TOTAL_RATE2")
					End If
					If Not .IsNull("VAT_TOTAL_RATE3") Then
						mdblVatTotalRate3 = .Item("VAT_TOTAL_RATE3")
					End If

					' These are the document-level counterparts of the three VAT totals just read,
					' and they are copied the same way, each guarded for null on its own.
					If Not .IsNull("DOCUMENT_VAT_TOTAL_RATE1") Then
						mdblDocumentVatTotalRate1 = .Item("DOCUMENT_VAT_TOTAL_RATE1")
					End If
					If Not .IsNull("DOCUMENT_VAT_TOTAL_RATE2") Then
						mdblDocumentVatTotalRate2 = .Item("DOCUMENT_VAT_TOTAL_RATE2")
					End If
					If Not .IsNull("DOCUMENT_VAT_TOTAL_RATE3") Then
						mdblDocumentVatTotalRate3 = .Item("DOCUMENT_VAT_TOTAL_RATE3")
					End If
					' Ledger, account code, account id and account title are each guarded on their
					' own, so one can be refreshed while another keeps an older value.
					If Not .IsNull("LEDGER") Then
						mstrLedger = .Item("LEDGER")
					End If
					If Not .IsNull("ACCOUNT") Then
						mstrAccount = .Item("ACCOUNT")
					End If
					If Not .IsNull("ACCOUNT_ID") Then
						mintAccountId = .Item("ACCOUNT_ID")
					End If
					If Not .IsNull("ACCOUNT_TITLE") Then
						mstrAccountTitle = .Item("ACCOUNT_TITLE")
					End If
					' Three address sets follow: the main address, the INV_ set and the DELY_ set.
					' Each has its own id, name, three lines, county, post town, post code and
					' country, copied field by field.
					If Not .IsNull("ADDRESS_ID") Then
						mintAddressId = .Item("ADDRESS_ID")
					End If
					If Not .IsNull("ADDRESS_NAME") Then
						mstrAddressName = .Item("ADDRESS_NAME")
					End If
					If Not .IsNull("ADDRESS1") Then
						mstrAddress1 = .Item("ADDRESS1")
					End If
					If Not .IsNull("ADDRESS2") Then
						mstrAddress2 = .Item("ADDRESS2")
					End If
					If Not .IsNull("ADDRESS3") Then
						mstrAddress3 = .Item("ADDRESS3")
					End If
					If Not .IsNull("COUNTY") Then
						mstrCounty = .Item("COUNTY")
					End If
					If Not .IsNull("POST_TOWN") Then
						mstrPostTown = .Item("POST_TOWN")
					End If
					If Not .IsNull("POST_CODE") Then
						mstrPostCode = .Item("POST_CODE")
					End If
					If Not .IsNull("COUNTRY") Then
						mstrCountry = .Item("COUNTRY")
					End If
					If Not .IsNull("INV_ADDRESS_ID") Then
						mintInvAddressId = .Item("INV_ADDRESS_ID")
					End If
					If Not .IsNull("INV_ADDRESS_NAME") Then
						mstrInvAddressName = .Item("INV_ADDRESS_NAME")
					End If
					If Not .IsNull("INV_ADDRESS1") Then
						mstrInvAddress1 = .Item("INV_ADDRESS1")
					End If
					If Not .IsNull("INV_ADDRESS2") Then
						mstrInvAddress2 = .Item("INV_ADDRESS2")
					End If
					If Not .IsNull("INV_ADDRESS3") Then
						mstrInvAddress3 = .Item("INV_ADDRESS3")
					End If
					If Not .IsNull("INV_COUNTY") Then
						mstrInvCounty = .Item("INV_COUNTY")
					End If
					If Not .IsNull("INV_POST_TOWN") Then
						mstrInvPostTown = .Item("INV_POST_TOWN")
					End If
					If Not .IsNull("INV_POST_CODE") Then
						mstrInvPostCode = .Item("INV_POST_CODE")
					End If
					If Not .IsNull("INV_COUNTRY") Then
						mstrInvCountry = .Item("INV_COUNTRY")
					End If
					If Not .IsNull("DELY_ADDRESS_ID") Then
						mintDelyAddressId = .Item("DELY_ADDRESS_ID")
					End If
					If Not .IsNull("DELY_ADDRESS_NAME") Then
						mstrDelyAddressName = .Item("DELY_ADDRESS_NAME")
					End If
					If Not .IsNull("DELY_ADDRESS1") Then
						mstrDelyAddress1 = .Item("DELY_ADDRESS1")
					End If
					If Not .IsNull("DELY_ADDRESS2") Then
						mstrDelyAddress2 = .Item("DELY_ADDRESS2")
					End If
					If Not .IsNull("DELY_ADDRESS3") Then
						mstrDelyAddress3 = .Item("DELY_ADDRESS3")
					End If
					' In the DELY_ set the post town is read before the county, the reverse of the
					' other two sets. Every assignment is independent, so the order does not
					' affect the result.
					If Not .IsNull("DELY_POST_TOWN") Then
						mstrDelyPostTown = .Item("DELY_POST_TOWN")
					End If
					If Not .IsNull("DELY_COUNTY") Then
						mstrDelyCounty = .Item("DELY_COUNTY")
					End If
					If Not .IsNull("DELY_POST_CODE") Then
						mstrDelyPostCode = .Item("DELY_POST_CODE")
					End If
					If Not .IsNull("DELY_COUNTRY") Then
						mstrDelyCountry = .Item("DELY_COUNTRY")
					End If
					If Not .IsNull("SALES_PERSON") Then
						mstrSalesPerson = .Item("SALES_PERSON")
					End If
					' VALIDITY_DAYS goes into an Integer field and TRADE_DISCOUNT into a Double.
					' Under Option Strict Off, a stored value that cannot convert throws and ends
					' the load through the Catch.
					If Not .IsNull("VALIDITY_DAYS") Then
						mintValidityDays = .Item("VALIDITY_DAYS")
					End If
					If Not .IsNull("TRADE_DISCOUNT") Then
						mdblTradeDiscount = .Item("TRADE_DISCOUNT")
					End If
					If Not .IsNull("PROJECT_ID") Then
						mintProjectId = .Item("PROJECT_ID")
					End If
					If Not .IsNull("SEND_FORMAT") Then
						mstrSendFormat = .Item("SEND_FORMAT")
					End If
					If Not .IsNull("PRINT_DOCUMENT_TYPE") Then
						mstrPrintDocumentType = .Item("PRINT_DOCUMENT_TYPE")
					End If
					If Not .IsNull("PRINT_TYPE_SEQNO") Then
						mintPrintTypeSeqno = .Item("PRINT_TYPE_SEQNO")
					End If
					' The sent-to contact and email are copied as stored text with no format
					' check.
					If Not .IsNull("SENT_TO_CONTACT") Then
						mstrSentToContact = .Item("SENT_TO_CONTACT")
					End If
					If Not .IsNull("SENT_TO_EMAIL") Then
						mstrSentToEmail = .Item("SENT_TO_EMAIL")
					End If
					If Not .IsNull("DEPARTMENT") Then
						mstrDepartment = .Item("DEPARTMENT")
					End If
					If Not .IsNull("DIVISION") Then
						mstrDivision = .Item("DIVISION")
					End If
					If Not .IsNull("REFERENCE") Then
						mstrReference = .Item("REFERENCE")
					End If
					' REFERENCE_1 to REFERENCE_6 map to fields without the underscore. Any
					' renaming of a column has to be matched in the string literal here.
					If Not .IsNull("REFERENCE_1") Then
						mstrReference1 = .Item("REFERENCE_1")
					End If
					If Not .IsNull("REFERENCE_2") Then
						mstrReference2 = .Item("REFERENCE_2")
					End If
					If Not .IsNull("REFERENCE_3") Then
						mstrReference3 = .Item("REFERENCE_3")
					End If
					If Not .IsNull("REFERENCE_4") Then
						mstrReference4 = .Item("REFERENCE_4")
					End If
					If Not .IsNull("REFERENCE_5") Then
						mstrReference5 = .Item("REFERENCE_5")
					End If
					If Not .IsNull("REFERENCE_6") Then
						mstrReference6 = .Item("REFERENCE_6")
					End If
					If Not .IsNull("COMMENTS") Then
						mstrComments = .Item("COMMENTS")
					End If
					If Not .IsNull("INTERNAL_COMMENTS") Then
						mstrInternalComments = .Item("INTERNAL_COMMENTS")
					End If
					If Not .IsNull("DELIVERY_REFERENCE") Then
						mstrDeliveryReference = .Item("DELIVERY_REFERENCE")
					End If
					' START_DATE and END_DATE are copied separately. This method applies no
					' ordering rule between them.
					If Not .IsNull("START_DATE") Then
						mdtStartDate = .Item("START_DATE")
					End If
					If Not .IsNull("END_DATE") Then
						mdtEndDate = .Item("END_DATE")
					End If
					If Not .IsNull("TRANSPORT") Then
						' TRANSPORT, DELIVERY_TERMS, COUNTRY_OF_ORIGIN and EU_COUNTRY go into
						' Integer fields, while TRANSACTION_TYPE stays a string.
						mintTransport = .Item("TRANSPORT")
					End If
					If Not .IsNull("DELIVERY_TERMS") Then
						mintDeliveryTerms = .Item("DELIVERY_TERMS")
					End If
					If Not .IsNull("TRANSACTION_TYPE") Then
						mstrTransactionType = .Item("TRANSACTION_TYPE")
					End If
					If Not .IsNull("COUNTRY_OF_ORIGIN") Then
						mintCountryOfOrigin = .Item("COUNTRY_OF_ORIGIN")
					End If
					If Not .IsNull("EU_COUNTRY") Then
						mintEuCountry = .Item("EU_COUNTRY")
					End If
					If Not .IsNull("MASS") Then
						mdblMass = .Item("MASS")
					End If
					' CREATED_DATE is read without a null check, so a null creation date throws
					' and makes Retrieve return False, even though every earlier field has already
					' been loaded.
					mdtCreatedDate = .Item("CREATED_DATE")
					If Not .IsNull("CREATED_BY") Then
						mstrCreatedBy = .Item("CREATED_BY")
					End If
					If Not .IsNull("LAST_MODIFIED_DATE") Then
						mdtLastModifiedDate = .Item("LAST_MODIFIED_DATE")
					End If
					If Not .IsNull("LAST_MODIFIED_BY") Then
						mstrLastModifiedBy = .Item("LAST_MODIFIED_BY")
					End If
					' Authorisation, conversion and cancellation each have a date and a user
					' column, guarded separately, so a row can supply one half of a pair without
					' the other.
					If Not .IsNull("AUTHORISATION_DATE") Then
						mdtAuthorisationDate = .Item("AUTHORISATION_DATE")
					End If
					If Not .IsNull("AUTHORISED_BY") Then
						mstrAuthorisedBy = .Item("AUTHORISED_BY")
					End If
					If Not .IsNull("CONVERSION_DATE") Then
						mdtConversionDate = .Item("CONVERSION_DATE")
					End If
					If Not .IsNull("CONVERTED_BY") Then
						mstrConvertedBy = .Item("CONVERTED_BY")
					End If
					If Not .IsNull("CANCELLATION_DATE") Then
						mdtCancellationDate = .Item("CANCELLATION_DATE")
					End If
					If Not .IsNull("CANCELLED_BY") Then
						mstrCancelledBy = .Item("CANCELLED_BY")
					End If
					If Not .IsNull("CANCEL_REASON") Then
						mstrCancelReason = .Item("CANCEL_REASON")
					End If
					If Not .IsNull("PAYMENT_TERM_CODE") Then
						mstrPaymentTermCode = .Item("PAYMENT_TERM_CODE")
					End If

					' CONTACT_ID is the only column here copied into the field spelled
					' mintContactID with a capital D.
					If Not .IsNull("CONTACT_ID") Then
						mintContactID = .Item("CONTACT_ID")
					End If

					' The originating program and screen are the last columns read. Any exception
					' before this point means they were not refreshed.
					If Not .IsNull("ORIGINATING_PROGRAM") Then
						mstrOriginatingProgram = .Item("ORIGINATING_PROGRAM")
					End If
					If Not .IsNull("ORIGINATING_SCREEN") Then
						mstrOriginatingScreen = .Item("ORIGINATING_SCREEN")
					End If

					' This assignment runs only after every column read above has succeeded, so
					' True means the whole row was copied.
					Retrieve = True
				End With

			End If

			' Setting these locals to Nothing only drops the references. The command and
			' connection are not disposed here.
			objDataAdapter = Nothing
			objDataSet = Nothing

		Catch ex As Exception
			' Any exception from the query or the conversions is swallowed. Its message is kept
			' for the ErrorMessage property, and execution goes on to close the connection.
			mstrErrorMessage = ex.Message
			' With Testing on, the same message is also written to the console. Otherwise it is
			' available only through ErrorMessage.
			If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		' Close runs after both the success path and the caught path because the Catch does not
		' rethrow. An exception from Open never reaches this line.
		objSqlConnection.Close()

	End Function

	''' <summary>
	''' Returns the number of rows ExecuteNonQuery reports as affected. That is 0 when no row has
	''' the id or when an exception is caught, so callers check ErrorMessage to tell the two apart.
	''' </summary>
	Public Function Delete() As Integer

		' Zero is kept as the result if the command throws before ExecuteNonQuery returns.
		Delete = 0
		Dim strSQLString As String
		Dim objSqlConnection As New SqlConnection
		objSqlConnection.ConnectionString = mstrConnection
		' As in Retrieve, Open comes before the Try, so a connection failure propagates to the
		' caller instead of setting mstrErrorMessage.
		objSqlConnection.Open()

		Try

			strSQLString = "DELETE" & vbNewLine
			strSQLString = strSQLString & " FROM PCSDBA.M_QUOTATIONS" & vbNewLine
			' This uses the same WHERE clause as Retrieve, so for QuotationId 42 the target is the
			' row with QUOTATION_ID = 42. An id matching several rows deletes all of them and
			' returns that count.
			strSQLString = strSQLString & " WHERE QUOTATION_ID = " & CStr(mintQuotationId) & vbNewLine

			Dim objCommand As New SqlClient.SqlCommand(strSQLString, objSqlConnection)
			' The count comes straight from the server's affected-row total. The fields in this
			' object are left as they were, so they still describe the deleted row.
			Delete = objCommand.ExecuteNonQuery()

		Catch ex As Exception
			' The error handling matches Retrieve: the message is stored and, in testing mode,
			' echoed to the console.
			mstrErrorMessage = ex.Message
			If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
			End If
		End Try

	' The connection is closed whether the delete succeeded or a caught exception occurred.
	objSqlConnection.Close()
    End Function

    ''' <summary>
    ''' Retrieve and Delete both open their connection from this value, so it has to be set before
    ''' either is called.
    ''' </summary>
    Public Property ConnectString As String
        Get
            Return mstrConnection
        End Get
        Set(value As String)
            mstrConnection = value
        End Set
    End Property

    ''' <summary>
    ''' When True, Retrieve and Delete print caught exception messages to the console as well as
    ''' storing them.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' This holds the message of the last caught exception. Neither Retrieve nor Delete clears it
    ''' on success, so an old message can still be here after a later successful call unless the
    ''' caller resets it through this setter.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' This id is the only key used by Retrieve and Delete. A successful Retrieve writes the stored
    ''' QUOTATION_ID back into the field.
    ''' </summary>
    Public Property QuotationId() As Integer
        Get
            QuotationId = mintQuotationId
        End Get
        Set(Value As Integer)
            mintQuotationId = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property QuotationNo() As String
        Get
            QuotationNo = mstrQuotationNo
        End Get
        Set(Value As String)
            mstrQuotationNo = Value
        End Set
    End Property

    Public Property RevisionNo() As Integer
        Get
            RevisionNo = mintRevisionNo
        End Get
        Set(Value As Integer)
            mintRevisionNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Retrieve sets this only when PROTOTYPE_NO is not null. Otherwise it keeps its earlier value.
    ''' </summary>
    Public Property PrototypeNo() As Integer
        Get
            PrototypeNo = mintPrototypeNo
        End Get
        Set(Value As Integer)
            mintPrototypeNo = Value
        End Set
    End Property

    Public Property DocumentType() As String
        Get
            DocumentType = mstrDocumentType
        End Get
        Set(Value As String)
            mstrDocumentType = Value
        End Set
    End Property

    Public Property DocumentTitle() As String
        Get
            DocumentTitle = mstrDocumentTitle
        End Get
        Set(Value As String)
            mstrDocumentTitle = Value
        End Set
    End Property

    Public Property QuotationDate() As Date
        Get
            QuotationDate = mdtQuotationDate
        End Get
        Set(Value As Date)
            mdtQuotationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' A null DELIVERY_DATE leaves this at its earlier value, which for a new instance is the
    ''' default Date.
    ''' </summary>
    Public Property DeliveryDate() As Date
        Get
            DeliveryDate = mdtDeliveryDate
        End Get
        Set(Value As Date)
            mdtDeliveryDate = Value
        End Set
    End Property

    Public Property GoodsOrService() As String
        Get
            GoodsOrService = mstrGoodsOrService
        End Get
        Set(Value As String)
            mstrGoodsOrService = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(Value As String)
            mstrStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' CopiesPrinted is plain storage. Nothing in this class increments it.
    ''' </summary>
    Public Property CopiesPrinted() As Integer
        Get
            CopiesPrinted = mintCopiesPrinted
        End Get
        Set(Value As Integer)
            mintCopiesPrinted = Value
        End Set
    End Property

    Public Property HomeCurrency() As String
        Get
            HomeCurrency = mstrHomeCurrency
        End Get
        Set(Value As String)
            mstrHomeCurrency = Value
        End Set
    End Property

    Public Property HomeNetValue() As Double
        Get
            HomeNetValue = mdblHomeNetValue
        End Get
        Set(Value As Double)
            mdblHomeNetValue = Value
        End Set
    End Property

    Public Property CostOfSales() As Double
        Get
            CostOfSales = mdblCostOfSales
        End Get
        Set(Value As Double)
            mdblCostOfSales = Value
        End Set
    End Property

    Public Property DocumentCurrency() As String
        Get
            DocumentCurrency = mstrDocumentCurrency
        End Get
        Set(Value As String)
            mstrDocumentCurrency = Value
        End Set
    End Property

    ''' <summary>
    ''' DocumentExchRate is filled by Retrieve as stored. No conversion in this class uses it.
    ''' </summary>
    Public Property DocumentExchRate() As Double
        Get
            DocumentExchRate = mdblDocumentExchRate
        End Get
        Set(Value As Double)
            mdblDocumentExchRate = Value
        End Set
    End Property

    Public Property DocumentNetValue() As Double
        Get
            DocumentNetValue = mdblDocumentNetValue
        End Get
        Set(Value As Double)
            mdblDocumentNetValue = Value
        End Set
    End Property

    Public Property MinOrderValue() As Double
        Get
            MinOrderValue = mdblMinOrderValue
        End Get
        Set(Value As Double)
            mdblMinOrderValue = Value
        End Set
    End Property

    Public Property CarriageValue() As Double
        Get
            CarriageValue = mdblCarriageValue
        End Get
        Set(Value As Double)
            mdblCarriageValue = Value
        End Set
    End Property

    Public Property LeadTimeText() As String
        Get
            LeadTimeText = mstrLeadTimeText
        End Get
        Set(Value As String)
            mstrLeadTimeText = Value
        End Set
    End Property

    Public Property OverrideVatCode() As String
        Get
            OverrideVatCode = mstrOverrideVatCode
        End Get
        Set(Value As String)
            mstrOverrideVatCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Together with VatCodeRate2 and VatCodeRate3, this mirrors the three VAT code columns, each
    ''' loaded independently.
    ''' </summary>
    Public Property VatCodeRate1() As String
        Get
            VatCodeRate1 = mstrVatCodeRate1
        End Get
        Set(Value As String)
            mstrVatCodeRate1 = Value
        End Set
    End Property

    Public Property VatCodeRate2() As String
        Get
            VatCodeRate2 = mstrVatCodeRate2
        End Get
        Set(Value As String)
            mstrVatCodeRate2 = Value
        End Set
    End Property

    Public Property VatCodeRate3() As String
        Get
            VatCodeRate3 = mstrVatCodeRate3
        End Get
        Set(Value As String)
            mstrVatCodeRate3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Together with the two properties after it, this holds the VAT_TOTAL_RATE columns as loaded,
    ''' with no total computed here.
    ''' </summary>
    Public Property VatTotalRate1() As Double
        Get
            VatTotalRate1 = mdblVatTotalRate1
        End Get
        Set(Value As Double)
            mdblVatTotalRate1 = Value
        End Set
    End Property

    Public Property VatTotalRate2() As Double
        Get
            VatTotalRate2 = mdblVatTotalRate2
        End Get
        Set(Value As Double)
            mdblVatTotalRate2 = Value
        End Set
    End Property

    Public Property VatTotalRate3() As Double
        Get
            VatTotalRate3 = mdblVatTotalRate3
        End Get
        Set(Value As Double)
            mdblVatTotalRate3 = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the next two expose the DOCUMENT_VAT_TOTAL_RATE columns, kept apart from the
    ''' VatTotalRate values above.
    ''' </summary>
    Public Property DocumentVatTotalRate1() As Double
        Get
            DocumentVatTotalRate1 = mdblDocumentVatTotalRate1
        End Get
        Set(Value As Double)
            mdblDocumentVatTotalRate1 = Value
        End Set
    End Property

    Public Property DocumentVatTotalRate2() As Double
        Get
            DocumentVatTotalRate2 = mdblDocumentVatTotalRate2
        End Get
        Set(Value As Double)
            mdblDocumentVatTotalRate2 = Value
        End Set
    End Property

    Public Property DocumentVatTotalRate3() As Double
        Get
            DocumentVatTotalRate3 = mdblDocumentVatTotalRate3
        End Get
        Set(Value As Double)
            mdblDocumentVatTotalRate3 = Value
        End Set
    End Property

    Public Property Ledger() As String
        Get
            Ledger = mstrLedger
        End Get
        Set(Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            Account = mstrAccount
        End Get
        Set(Value As String)
            mstrAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' AccountId comes from ACCOUNT_ID and is held separately from the Account code string.
    ''' Retrieve does not check that the two agree.
    ''' </summary>
    Public Property AccountId() As Integer
        Get
            AccountId = mintAccountId
        End Get
        Set(Value As Integer)
            mintAccountId = Value
        End Set
    End Property

    Public Property AccountTitle() As String
        Get
            AccountTitle = mstrAccountTitle
        End Get
        Set(Value As String)
            mstrAccountTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' The main AddressId and the related address text properties are loaded as a group from the
    ''' unprefixed address columns.
    ''' </summary>
    Public Property AddressId() As Integer
        Get
            AddressId = mintAddressId
        End Get
        Set(Value As Integer)
            mintAddressId = Value
        End Set
    End Property

    Public Property AddressName() As String
        Get
            AddressName = mstrAddressName
        End Get
        Set(Value As String)
            mstrAddressName = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Address1 = mstrAddress1
        End Get
        Set(Value As String)
            mstrAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = mstrAddress2
        End Get
        Set(Value As String)
            mstrAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Address3 = mstrAddress3
        End Get
        Set(Value As String)
            mstrAddress3 = Value
        End Set
    End Property

    Public Property County() As String
        Get
            County = mstrCounty
        End Get
        Set(Value As String)
            mstrCounty = Value
        End Set
    End Property

    Public Property PostTown() As String
        Get
            PostTown = mstrPostTown
        End Get
        Set(Value As String)
            mstrPostTown = Value
        End Set
    End Property

    Public Property PostCode() As String
        Get
            PostCode = mstrPostCode
        End Get
        Set(Value As String)
            mstrPostCode = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Country = mstrCountry
        End Get
        Set(Value As String)
            mstrCountry = Value
        End Set
    End Property

    ''' <summary>
    ''' The Inv properties hold the INV_ column set and are loaded independently of the main
    ''' address.
    ''' </summary>
    Public Property InvAddressId() As Integer
        Get
            InvAddressId = mintInvAddressId
        End Get
        Set(Value As Integer)
            mintInvAddressId = Value
        End Set
    End Property

    Public Property InvAddressName() As String
        Get
            InvAddressName = mstrInvAddressName
        End Get
        Set(Value As String)
            mstrInvAddressName = Value
        End Set
    End Property

    Public Property InvAddress1() As String
        Get
            InvAddress1 = mstrInvAddress1
        End Get
        Set(Value As String)
            mstrInvAddress1 = Value
        End Set
    End Property

    Public Property InvAddress2() As String
        Get
            InvAddress2 = mstrInvAddress2
        End Get
        Set(Value As String)
            mstrInvAddress2 = Value
        End Set
    End Property

    Public Property InvAddress3() As String
        Get
            InvAddress3 = mstrInvAddress3
        End Get
        Set(Value As String)
            mstrInvAddress3 = Value
        End Set
    End Property

    Public Property InvCounty() As String
        Get
            InvCounty = mstrInvCounty
        End Get
        Set(Value As String)
            mstrInvCounty = Value
        End Set
    End Property

    Public Property InvPostTown() As String
        Get
            InvPostTown = mstrInvPostTown
        End Get
        Set(Value As String)
            mstrInvPostTown = Value
        End Set
    End Property

    Public Property InvPostCode() As String
        Get
            InvPostCode = mstrInvPostCode
        End Get
        Set(Value As String)
            mstrInvPostCode = Value
        End Set
    End Property

    Public Property InvCountry() As String
        Get
            InvCountry = mstrInvCountry
        End Get
        Set(Value As String)
            mstrInvCountry = Value
        End Set
    End Property

    ''' <summary>
    ''' The Dely properties hold the DELY_ column set, and each keeps its earlier value when its
    ''' column is null.
    ''' </summary>
    Public Property DelyAddressId() As Integer
        Get
            DelyAddressId = mintDelyAddressId
        End Get
        Set(Value As Integer)
            mintDelyAddressId = Value
        End Set
    End Property

    Public Property DelyAddressName() As String
        Get
            DelyAddressName = mstrDelyAddressName
        End Get
        Set(Value As String)
            mstrDelyAddressName = Value
        End Set
    End Property

    Public Property DelyAddress1() As String
        Get
            DelyAddress1 = mstrDelyAddress1
        End Get
        Set(Value As String)
            mstrDelyAddress1 = Value
        End Set
    End Property

    Public Property DelyAddress2() As String
        Get
            DelyAddress2 = mstrDelyAddress2
        End Get
        Set(Value As String)
            mstrDelyAddress2 = Value
        End Set
    End Property

    Public Property DelyAddress3() As String
        Get
            DelyAddress3 = mstrDelyAddress3
        End Get
        Set(Value As String)
            mstrDelyAddress3 = Value
        End Set
    End Property

    Public Property DelyPostTown() As String
        Get
            DelyPostTown = mstrDelyPostTown
        End Get
        Set(Value As String)
            mstrDelyPostTown = Value
        End Set
    End Property

    Public Property DelyCounty() As String
        Get
            DelyCounty = mstrDelyCounty
        End Get
        Set(Value As String)
            mstrDelyCounty = Value
        End Set
    End Property

    Public Property DelyPostCode() As String
        Get
            DelyPostCode = mstrDelyPostCode
        End Get
        Set(Value As String)
            mstrDelyPostCode = Value
        End Set
    End Property

    Public Property DelyCountry() As String
        Get
            DelyCountry = mstrDelyCountry
        End Get
        Set(Value As String)
            mstrDelyCountry = Value
        End Set
    End Property

    Public Property SalesPerson() As String
        Get
            SalesPerson = mstrSalesPerson
        End Get
        Set(Value As String)
            mstrSalesPerson = Value
        End Set
    End Property

    ''' <summary>
    ''' ValidityDays is stored as loaded. Nothing in this class derives a date from it.
    ''' </summary>
    Public Property ValidityDays() As Integer
        Get
            ValidityDays = mintValidityDays
        End Get
        Set(Value As Integer)
            mintValidityDays = Value
        End Set
    End Property

    ''' <summary>
    ''' TradeDiscount is a Double stored as read. It is not applied to any value in this class.
    ''' </summary>
    Public Property TradeDiscount() As Double
        Get
            TradeDiscount = mdblTradeDiscount
        End Get
        Set(Value As Double)
            mdblTradeDiscount = Value
        End Set
    End Property

    Public Property ProjectId() As Integer
        Get
            ProjectId = mintProjectId
        End Get
        Set(Value As Integer)
            mintProjectId = Value
        End Set
    End Property

    ''' <summary>
    ''' SendFormat mirrors the SEND_FORMAT column and, like the other properties, only reads and
    ''' writes its field.
    ''' </summary>
    Public Property SendFormat() As String
        Get
            SendFormat = mstrSendFormat
        End Get
        Set(Value As String)
            mstrSendFormat = Value
        End Set
    End Property

End Class
