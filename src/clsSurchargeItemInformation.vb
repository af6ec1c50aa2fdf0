Option Explicit On

Imports System.Data.SqlClient
''' <summary>
''' One surcharge line of a document (PCSDBA.D_DOCUMENT_SURCHARGES) as the ledger postings need it:
''' its value and sign, the nominal and the two accounts it posts to, and its name. An account code
''' of "n" (header account) or "m" is resolved by the posting classes, not here.
''' </summary>
Public Class clsSurchargeItemInformation

    ''' <summary>0 adds the value to the document; any other value subtracts it.</summary>
    Public bytIsNegative As Byte = 0
    Public dblValue As Double = 0
    Public strNom As String = ""
    Public strAcc As String = ""
    Public str2Acc As String = ""
    Public strName As String = ""

    ''' <summary>
    ''' Returns the surcharges of a document of the logon's company, in the order they were added.
    ''' Surcharges are keyed by company, the first four characters of the document number (the
    ''' label) and the rest as an integer, as clsDocument deletes them. A document without
    ''' surcharges, or a number without a numeric part, gives an empty collection.
    ''' </summary>
    Public Shared Function GetSurchargesForDocument(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String) As Collection
        Dim colItems As New Collection
        Dim objItem As clsSurchargeItemInformation
        Dim strSQL As String
        Dim intDocNo As Integer

        If Not Integer.TryParse(Mid(strDocumentNo, 5), intDocNo) Then Return colItems

        strSQL = "SELECT DS.SURCHARGE_VALUE, DS.IS_NEGATIVE, DS.NOMINAL, DS.ACCOUNT, DS.ACCOUNT_2," & vbNewLine
        strSQL = strSQL & " ISNULL(S.SURCHARGE_NAME, DS.SURCHARGE_CODE) AS SURCHARGE_NAME" & vbNewLine
        strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_SURCHARGES DS" & vbNewLine
        strSQL = strSQL & " LEFT JOIN PCSDBA.M_SURCHARGES S ON S.COMPANY = DS.COMPANY AND S.SURCHARGE_CODE = DS.SURCHARGE_CODE" & vbNewLine
        strSQL = strSQL & " WHERE DS.COMPANY = @COMPANY" & vbNewLine
        strSQL = strSQL & " AND DS.DOCUMENT_LABEL = @DOCUMENT_LABEL" & vbNewLine
        strSQL = strSQL & " AND DS.DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
        strSQL = strSQL & " ORDER BY DS.SURCHARGE_SEQ"

        Using cn As New SqlConnection(dl.ConnectString)
            cn.Open()
            Dim cmd As New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@DOCUMENT_LABEL", Left(strDocumentNo, 4))
            cmd.Parameters.AddWithValue("@DOCUMENT_NO", intDocNo)
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            For Each dr As DataRow In dt.Rows
                objItem = New clsSurchargeItemInformation
                If Not IsDBNull(dr("SURCHARGE_VALUE")) Then objItem.dblValue = CDbl(dr("SURCHARGE_VALUE"))
                If Not IsDBNull(dr("IS_NEGATIVE")) Then objItem.bytIsNegative = CByte(dr("IS_NEGATIVE"))
                If Not IsDBNull(dr("NOMINAL")) Then objItem.strNom = CStr(dr("NOMINAL"))
                If Not IsDBNull(dr("ACCOUNT")) Then objItem.strAcc = CStr(dr("ACCOUNT"))
                If Not IsDBNull(dr("ACCOUNT_2")) Then objItem.str2Acc = CStr(dr("ACCOUNT_2"))
                If Not IsDBNull(dr("SURCHARGE_NAME")) Then objItem.strName = CStr(dr("SURCHARGE_NAME"))
                colItems.Add(objItem)
            Next
        End Using

        Return colItems
    End Function

End Class
