' Declares the private state of a quotation document for a partial class, with no behaviour of its
' own. The fields fall into groups: document header, home and document currency values, three VAT
' rate slots, three address blocks, references, delivery details, audit stamps, child item
' collections and runtime flags. Option Strict Off lets assignments to these typed fields narrow
' or late-bind implicitly instead of failing at compile time.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class clsQuotation

#Region " Class Variables "

	''' <summary>
	''' Connection, testing and error-message fields are separate from the quotation data itself.
	''' </summary>
	Private mstrConnection As String
	Private mblnTesting As Boolean
	Private mstrErrorMessage As String

	''' <summary>
	''' The integer id is stored next to the quotation number, revision number and prototype number,
	''' so a record can be identified either way.
	''' </summary>
	Private mintQuotationId As Integer
	Private mstrCompany As String
	Private mstrQuotationNo As String
	Private mintRevisionNo As Integer
	Private mintPrototypeNo As Integer
	Private mstrDocumentType As String
	Private mstrDocumentTitle As String
	Private mdtQuotationDate As Date
	Private mdtDeliveryDate As Date
	Private mstrGoodsOrService As String
	Private mstrStatus As String
	Private mintCopiesPrinted As Integer
	''' <summary>
	''' Values come in pairs, a home currency figure and a document currency figure, with the
	''' exchange rate stored alongside them.
	''' </summary>
	Private mstrHomeCurrency As String
	Private mdblHomeNetValue As Double
	Private mdblCostOfSales As Double
	Private mstrDocumentCurrency As String
	Private mdblDocumentExchRate As Double
	Private mdblDocumentNetValue As Double
	Private mdblMinOrderValue As Double
	Private mdblCarriageValue As Double
	Private mstrLeadTimeText As String
	Private mstrOverrideVatCode As String
	''' <summary>
	''' The three VAT slots run in parallel: suffix 1, 2 or 3 ties each VAT code to its home total
	''' and its document total.
	''' </summary>
	Private mstrVatCodeRate1 As String
	Private mstrVatCodeRate2 As String
	Private mstrVatCodeRate3 As String
	Private mdblVatTotalRate1 As Double
	Private mdblVatTotalRate2 As Double
	Private mdblVatTotalRate3 As Double
	Private mdblDocumentVatTotalRate1 As Double
	Private mdblDocumentVatTotalRate2 As Double
	Private mdblDocumentVatTotalRate3 As Double
	Private mstrLedger As String
	Private mstrAccount As String
	Private mintAccountId As Integer
	Private mstrAccountTitle As String
	''' <summary>
	''' The main address block uses an id, a name, three lines, county, post town, post code and
	''' country; the invoice and delivery blocks below repeat this shape.
	''' </summary>
	Private mintAddressId As Integer
	Private mstrAddressName As String
	Private mstrAddress1 As String
	Private mstrAddress2 As String
	Private mstrAddress3 As String
	Private mstrCounty As String
	Private mstrPostTown As String
	Private mstrPostCode As String
	Private mstrCountry As String
	Private mintInvAddressId As Integer
	Private mstrInvAddressName As String
	Private mstrInvAddress1 As String
	Private mstrInvAddress2 As String
	Private mstrInvAddress3 As String
	Private mstrInvCounty As String
	Private mstrInvPostTown As String
	Private mstrInvPostCode As String
	Private mstrInvCountry As String
	''' <summary>
	''' The delivery block declares post town before county, unlike the other two blocks, though the
	''' field set is the same.
	''' </summary>
	Private mintDelyAddressId As Integer
	Private mstrDelyAddressName As String
	Private mstrDelyAddress1 As String
	Private mstrDelyAddress2 As String
	Private mstrDelyAddress3 As String
	Private mstrDelyPostTown As String
	Private mstrDelyCounty As String
	Private mstrDelyPostCode As String
	Private mstrDelyCountry As String
	Private mstrSalesPerson As String
	Private mintValidityDays As Integer
	Private mdblTradeDiscount As Double
	Private mintProjectId As Integer
	Private mstrSendFormat As String
	Private mstrPrintDocumentType As String
	Private mintPrintTypeSeqno As Integer
	Private mstrSentToContact As String
	Private mstrSentToEmail As String
	Private mstrDepartment As String
	Private mstrDivision As String
	Private mstrReference As String
	Private mstrReference1 As String
	Private mstrReference2 As String
	Private mstrReference3 As String
	Private mstrReference4 As String
	Private mstrReference5 As String
	Private mstrReference6 As String
	Private mstrComments As String
	Private mstrInternalComments As String

	''' <summary>
	''' These delivery and shipping fields mix integer codes with text and a mass value.
	''' </summary>
	Private mstrDeliveryReference As String
	Private mdtStartDate As Date
	Private mdtEndDate As Date
	Private mintTransport As Integer
	Private mintDeliveryTerms As Integer
	Private mstrTransactionType As String
	Private mintCountryOfOrigin As Integer
	Private mintEuCountry As Integer
	Private mdblMass As Double

	''' <summary>
	''' Each audit event (created, last modified, authorised, converted, cancelled) pairs a date
	''' with the user who did it; cancellation also keeps a reason.
	''' </summary>
	Private mdtCreatedDate As Date
	Private mstrCreatedBy As String
	Private mdtLastModifiedDate As Date
	Private mstrLastModifiedBy As String
	Private mdtAuthorisationDate As Date
	Private mstrAuthorisedBy As String
	Private mdtConversionDate As Date
	Private mstrConvertedBy As String
	Private mdtCancellationDate As Date
	Private mstrCancelledBy As String
	Private mstrCancelReason As String

	Private mstrPaymentTermCode As String
	Private mintContactID As Integer
	Private mstrOriginatingProgram As String
	Private mstrOriginatingScreen As String
	''' <summary>
	''' The line items and BoQ items are held in two separate collection objects owned by this
	''' quotation.
	''' </summary>
	Private mclsQuotationItems As clsQuotationItems
	Private mclsQuotationBoQItems As clsQuotationBoQItems
	Private mdl As clsDatabaseLogon
	Private mblnForceUpdateNotNew As Boolean
	''' <summary>
	''' The existing created date and user are declared beside this flag and the
	''' force-update-not-new flag.
	''' </summary>
	Private mblnCreatingNewRevision As Boolean
	Private mdtExistingCreatedDate As Date
	Private mstrExistingCreatedBy As String
	Private mstrImportVersion As String
    Private mstrImportStatus As String

    ' return code to the calling program
    Private mintReturnCode As Short

	' document label
	Private mstrDocLabel As String

	' Use client account address master
	Private mblnUseClientAccountAddress As Boolean

	' Use client delivery address master
	Private mblnUseClientDeliveryAddress As Boolean

	' DB Preference using dynamic kitting?
	Private mblnUsingDK As Boolean
	''' <summary>
	''' The dynamic kitting preference is kept both as a Boolean and as a string.
	''' </summary>
	Private mstrDynamicKitting As String

	' module to which transaction belongs (SL, PL)
	Private mstrModule As String

	' nominal ledger for transaction
	Private mstrNominal As String

	Private mstrVATAccount As String
	Private mstrPostValues As String
	''' <summary>
	''' The three address objects sit apart from the flat address strings declared earlier.
	''' </summary>
	Private mpaDocAddress As clsAddress
	Private mpaDelyAddress As clsAddress
	Private mpaInvAddress As clsAddress
    ''' <summary>
    ''' Display names for status, division, department and currency are stored beside their codes.
    ''' </summary>
    Private mstrDocStatusName As String
    Private mstrInvStatusName As String
    Private mstrDivisionName As String
    Private mstrDepartmentName As String
    Private mstrManufDeptName As String
    Private mstrDocCurrencyName As String

#End Region

End Class
