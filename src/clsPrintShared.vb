''' <summary>
''' Holds the settings for one print, email or fax job in a nested structure, stPrint. It covers the
''' document's identity, the output format, which objects and specs to include, and flags for
''' requirement, hospitality and quotation documents.
''' </summary>
Public Class clsPrintShared

    ''' <summary>
    ''' As a Structure this is a value type: assigning it copies every field. A fresh one starts
    ''' with Nothing strings, zero numbers and False flags.
    ''' </summary>
    Structure stPrint
        Dim Document_Type As String
        Dim SeqNo As Integer
        Dim document_no As String
        Dim Currency_report As String
        Dim status As String
        Dim strAuthStatus As String
        Dim document_currency As String
        Dim confirmation As Boolean
        Dim email As Boolean
        Dim format As String
        Dim email_address As String
        Dim include_header_objects As Boolean
        Dim include_item_objects As Boolean
        Dim include_item_specs As Boolean
        Dim fax As Boolean
        Dim action As String
        Dim blnUseExcel As Boolean
        Dim blnUseText As Boolean
        Dim PrintOrder As String
        Dim HeaderRows As Integer
        Dim strItemTFforSummariseItem As String
        Dim blnIsRequirement As Boolean
        Dim blnIsHospitality As Boolean
        Dim blnCurrencyPrint As Boolean
        Dim strModule As String
        Dim intRequirementID As Integer
        Dim strRequirementAlias As String
        Dim blnIsQuotation As Boolean
        Dim strQuotationNo As String
        Dim intQuotationRevNo As Integer
        Dim blnQuotationUsesProspect As Boolean
    End Structure

End Class
