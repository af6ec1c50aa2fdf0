' Fills placeholder tags written as <<Name>> in clause and message text with values taken from a
' data table, a quotation or a document. ReplaceClauseTags edits each row of a table in place. The
' ReplaceMessageTags overloads and ReplaceMessageBars work on one string and return a new one.
' Each message routine first turns every "|" into a carriage return and line feed, unless the
' field flag is "S". All members are Shared and keep no state, so they can be called in any order.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports FenbeNix.Net
Public Class clsCommonUDO

    ''' <summary>
    ''' Returns the same table it was given, changed in place. The return value is set before the
    ''' loop, so if a row throws, the error is swallowed and the caller still gets the table.
    ''' Earlier rows, and earlier tags of the failing row, are already replaced; the rest stay as
    ''' they were.
    ''' </summary>
    Public Shared Function ReplaceClauseTags(ByVal dtIn As DataTable) As DataTable
        ReplaceClauseTags = dtIn
        Try
            For intCounter As Integer = 0 To dtIn.Rows.Count - 1
                ' The "0.00" pattern gives two decimals, so 25 becomes "25.00" and 7.5 becomes
                ' "7.50". Only the two money tags are formatted this way; the text tags go through
                ' NullToText instead.
                dtIn.Rows(intCounter)("CLAUSE_TEXT") = Replace(dtIn.Rows(intCounter)("CLAUSE_TEXT"), "<<UKMOC>>", Format(dtIn.Rows(intCounter)("MIN_ORDER_VALUE"), "0.00"))
                dtIn.Rows(intCounter)("CLAUSE_TEXT") = Replace(dtIn.Rows(intCounter)("CLAUSE_TEXT"), "<<UKCAP>>", Format(dtIn.Rows(intCounter)("CARRIAGE_VALUE"), "0.00"))
                ' A DBNull in these columns fills the tag with an empty string.
                dtIn.Rows(intCounter)("CLAUSE_TEXT") = Replace(dtIn.Rows(intCounter)("CLAUSE_TEXT"), "<<Mass>>", NullToText(dtIn.Rows(intCounter)("MASS")))
                dtIn.Rows(intCounter)("CLAUSE_TEXT") = Replace(dtIn.Rows(intCounter)("CLAUSE_TEXT"), "<<Validity>>", NullToText(dtIn.Rows(intCounter)("VALIDITY_DAYS")))
                dtIn.Rows(intCounter)("CLAUSE_TEXT") = Replace(dtIn.Rows(intCounter)("CLAUSE_TEXT"), "<<DespatchTime>>", NullToText(dtIn.Rows(intCounter)("LEAD_TIME_TEXT")))
                dtIn.Rows(intCounter)("CLAUSE_TEXT") = Replace(dtIn.Rows(intCounter)("CLAUSE_TEXT"), "<<GrossWeight>>", NullToText(dtIn.Rows(intCounter)("REFERENCE_6")))
            Next intCounter
            ReplaceClauseTags = dtIn
        Catch erException As Exception
        End Try
    End Function

    ''' <summary>
    ''' Only DBNull is mapped to an empty string; any other value goes through CStr, so a number
    ''' such as 14 becomes "14".
    ''' </summary>
    Private Shared Function NullToText(ByVal objValue As Object) As String
        If IsDBNull(objValue) Then Return ""
        Return CStr(objValue)
    End Function

    ''' <summary>
    ''' With no Option Compare statement, Replace compares in binary, so a tag must match its case
    ''' exactly and &lt;&lt;quotationno&gt;&gt; would stay in the text. The closing &gt;&gt; stops
    ''' &lt;&lt;Reference&gt;&gt; from matching inside &lt;&lt;Reference1&gt;&gt;, so the order of
    ''' these replacements does not change the result.
    ''' </summary>
    Public Shared Function ReplaceMessageTags(ByVal strIn As String, ByVal strSBF As String, ByVal cQuotation As clsQuotation) As String

        ReplaceMessageTags = strIn

        If strSBF <> "S" Then ReplaceMessageTags = Replace(ReplaceMessageTags, "|", vbCrLf) ' | is constant for carriage return when not a bar code entry field
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentTitle>>", cQuotation.DocumentTitle)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<QuotationNo>>", cQuotation.QuotationNo)
        ' The slashes in this .NET date pattern become the current culture's date separator, so
        ' the output is two-digit day, two-digit month and four-digit year, in that order.
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<QuotationDate>>", Format(cQuotation.QuotationDate, "dd/MM/yyyy"))
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference>>", cQuotation.Reference)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference1>>", cQuotation.Reference1)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference2>>", cQuotation.Reference2)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference3>>", cQuotation.Reference3)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference4>>", cQuotation.Reference4)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference5>>", cQuotation.Reference5)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference6>>", cQuotation.Reference6)
        ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Employee>>", cQuotation.SalesPerson)

    End Function

    ''' <summary>
    ''' When blnMultipleDocs is True the tags get fixed wording such as "multiple", and cDocument is
    ''' never read, so it may be Nothing in that case. This overload has no &lt;&lt;Employee&gt;&gt;
    ''' tag, so that tag stays as written in document messages.
    ''' </summary>
    Public Shared Function ReplaceMessageTags(ByVal strIn As String, ByVal strSBF As String, ByVal cDocument As clsDocument, Optional ByVal blnMultipleDocs As Boolean = False) As String

        ReplaceMessageTags = strIn

        If strSBF <> "S" Then ReplaceMessageTags = Replace(ReplaceMessageTags, "|", vbCrLf) ' | is constant for carriage return when not a bar code entry field
        If blnMultipleDocs = True Then
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentTitle>>", "documents")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentNo>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentDate>>", "multiple dates")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference1>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference2>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference3>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference4>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference5>>", "multiple")
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference6>>", "multiple")
        Else
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentTitle>>", cDocument.DocumentTitle)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentNo>>", cDocument.DocumentNumber)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<DocumentDate>>", Format(cDocument.DocumentDate, "dd/MM/yyyy"))
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference>>", cDocument.DocumentReference)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference1>>", cDocument.Reference1)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference2>>", cDocument.Reference2)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference3>>", cDocument.Reference3)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference4>>", cDocument.Reference4)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference5>>", cDocument.Reference5)
            ReplaceMessageTags = Replace(ReplaceMessageTags, "<<Reference6>>", cDocument.Reference6)
        End If

    End Function

    ''' <summary>
    ''' Does only the bar to line-break step, for text that carries no tags; with strSBF "S" the
    ''' input comes back unchanged.
    ''' </summary>
    Public Shared Function ReplaceMessageBars(ByVal strIn As String, ByVal strSBF As String) As String
        ReplaceMessageBars = strIn
        If strSBF <> "S" Then ReplaceMessageBars = Replace(ReplaceMessageBars, "|", vbCrLf) ' | is constant for carriage return when not a bar code entry field
    End Function

End Class
