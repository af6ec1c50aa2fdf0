Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsQuotation

    ''' <summary>
    ''' The logon's company, or the quotation's own company when there is no logon.
    ''' </summary>
    Private ReadOnly Property CompanyCode As String
        Get
            If mdl IsNot Nothing Then Return mdl.CompanyCode
            Return mstrCompany
        End Get
    End Property

    ''' <summary>
    ''' Test mode follows the logon when there is one, otherwise the quotation's own flag. It only
    ''' decides whether the error handlers below show a message box.
    ''' </summary>
    Private ReadOnly Property TestMode As Boolean
        Get
            If mdl IsNot Nothing Then Return mdl.TestMode
            Return mblnTesting
        End Get
    End Property

    ''' <summary>
    ''' The home currency of the logon's company, "" when unknown.
    ''' </summary>
    Private Function GetHomeCurrencyLocal() As String
        ' With no logon the result is "", and a null home currency is also turned into "". Insert
        ' keeps a non-empty result in mstrHomeCurrency.
        If mdl Is Nothing Then Return ""
        Return If(mdl.HomeCurrency, "")
    End Function

    ''' <summary>
    ''' Returns True when dsdba.generic_items holds any row (dynamic kitting in use). On a
    ''' database error it returns False with ReturnCode 1840.
    ''' </summary>
    Public Function GetUsingDK() As Boolean

        ' Starts False, so both an empty table and a caught error give False.
        Dim blnReturnValue As Boolean = False

        Dim cnGetDK As New SqlConnection
        mstrErrorMessage = ""
        ' The connection string comes from mdl with no fallback, so mdl must be set before this is
        ' called.
        cnGetDK.ConnectionString = mdl.ConnectString()
        ' Opening happens before the Try, so a failure to connect reaches the caller instead of
        ' setting code 1840.
        cnGetDK.Open()

        Try

            Dim strSQL As String

            strSQL = "SELECT count(*)"
            strSQL += " FROM dsdba.generic_items"

            Dim cmdGetDK As New SqlCommand(strSQL, cnGetDK)
            ' ExecuteScalar returns the single COUNT(*) value. For example, 0 rows gives False and
            ' 3 rows gives True.
            If Convert.ToInt32(cmdGetDK.ExecuteScalar()) > 0 Then blnReturnValue = True

        Catch excError As Exception
            ' The error is reported through the same status and code fields that Insert uses, and
            ' it is not rethrown.
            mstrErrorMessage = "(clsQuotation.GetUsingDK) " & excError.Message
            mstrImportStatus = "Failed"
            mintReturnCode = 1840
        End Try

        ' Close is reached on both paths, because the Catch does not rethrow.
        cnGetDK.Close()

        Return blnReturnValue

    End Function

    ''' <summary>
    ''' Deletes the lines (and the BoQ lines when the quotation has them) of this quotation number
    ''' and revision and, unless told to keep it, the M_QUOTATIONS header. With blnIncClauses the
    ''' quotation's clauses, comments and attachments go too. Each DELETE commits on its own.
    ''' </summary>
    Private Function DeleteQuotation(ByVal blnLeaveQuotationHeader As Boolean, ByVal blnIncClauses As Boolean, _
                                     ByVal blnHasBoQs As Boolean) As Boolean
        ' The function name is the return value. It stays False unless every statement in the Try
        ' completes.
        DeleteQuotation = False
        mstrErrorMessage = ""
        Dim strDelete As String
        Dim cmdExecute As SqlCommand
        Dim cnWrite As New SqlConnection
        ' Like GetUsingDK, this uses the logon's connection string, so mdl must not be Nothing.
        cnWrite.ConnectionString = mdl.ConnectString
        cnWrite.Open()
        Try
            ' Clauses, comments and attachments are keyed by QUOTATION_ID rather than by number
            ' and revision. An ID of 0 skips them even when blnIncClauses is True.
            If blnIncClauses And mintQuotationId <> 0 Then
                For Each strTable As String In New String() {"D_QUOTATION_CLAUSES", "D_QUOTATION_COMMENTS", "D_QUOTATION_ATTACHMENTS"}
                    strDelete = "DELETE FROM PCSDBA." & strTable
                    strDelete = strDelete & " WHERE QUOTATION_ID = @QUOTATION_ID"
                    cmdExecute = New SqlCommand(strDelete, cnWrite)
                    cmdExecute.Parameters.AddWithValue("@QUOTATION_ID", mintQuotationId)
                    cmdExecute.ExecuteNonQuery()
                Next
            End If
            ' BoQ lines are matched on company, number and revision, the same key used for the
            ' item lines.
            If blnHasBoQs Then
                strDelete = "DELETE FROM PCSDBA.D_QUOTATION_BOQS"
                strDelete = strDelete & " WHERE COMPANY = @COMPANY AND QUOTATION_NO = @QUOTATION_NO AND REVISION_NO = @REVISION_NO"
                cmdExecute = New SqlCommand(strDelete, cnWrite)
                ' A null company or number is sent as "", so it matches no rows instead of passing
                ' DBNull.
                cmdExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                cmdExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
                cmdExecute.Parameters.AddWithValue("@REVISION_NO", mintRevisionNo)
                cmdExecute.ExecuteNonQuery()
            End If
            ' Item lines are always deleted. The header follows only after them, so if a step
            ' throws, the header is still there and the earlier deletes stay committed.
            strDelete = "DELETE FROM PCSDBA.D_QUOTATION_ITEMS"
            strDelete = strDelete & " WHERE COMPANY = @COMPANY AND QUOTATION_NO = @QUOTATION_NO AND REVISION_NO = @REVISION_NO"
            cmdExecute = New SqlCommand(strDelete, cnWrite)
            cmdExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            cmdExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
            cmdExecute.Parameters.AddWithValue("@REVISION_NO", mintRevisionNo)
            cmdExecute.ExecuteNonQuery()
            ' Passing True removes only the child rows and keeps the M_QUOTATIONS row.
            If blnLeaveQuotationHeader = False Then
                strDelete = "DELETE FROM PCSDBA.M_QUOTATIONS"
                strDelete = strDelete & " WHERE COMPANY = @COMPANY AND QUOTATION_NO = @QUOTATION_NO AND REVISION_NO = @REVISION_NO"
                cmdExecute = New SqlCommand(strDelete, cnWrite)
                cmdExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                cmdExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
                cmdExecute.Parameters.AddWithValue("@REVISION_NO", mintRevisionNo)
                cmdExecute.ExecuteNonQuery()
            End If

            ' Reached only when every DELETE ran. After a failure, deletes that already ran are
            ' not undone.
            DeleteQuotation = True
        Catch exErr As Exception
            mstrErrorMessage = "(clsQuotation.DeleteQuotation) " & exErr.Message
            If TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try
        cmdExecute = Nothing
        cnWrite.Close()
    End Function

    ''' <summary>
    ''' Replaces the nominal masks on the quotation's lines: a line whose NOMINAL is empty or the
    ''' marker 'ITEMS' takes its item's sales nominal mask (DSDBA.MODULE_ITEMS, module SA), or the
    ''' quotation's own nominal when the item has none. Returns False on a database error.
    ''' </summary>
    Private Function ReplaceMasks() As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim cmdMask As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim cb As SqlCommandBuilder
        Dim objMask As Object

        mstrErrorMessage = ""
        Dim cnT As New SqlConnection
        ' This uses mstrConnection, not mdl.ConnectString, so it also works without a logon.
        cnT.ConnectionString = mstrConnection
        cnT.Open()

        Try
            strSQL = "SELECT * FROM PCSDBA.D_QUOTATION_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND QUOTATION_NO = @QuotationNo" & vbNewLine
            strSQL = strSQL & " AND REVISION_NO = @RevisionNo"

            cmd = New SqlCommand(strSQL, cnT)
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@QuotationNo", If(mstrQuotationNo, ""))
            cmd.Parameters.AddWithValue("@RevisionNo", mintRevisionNo)
            da = New SqlDataAdapter
            ds = New DataSet("dsUpdate")
            da.SelectCommand = cmd
            ' Every line of this number and revision is loaded into the "Items" table and edited
            ' in memory.
            da.Fill(ds, "Items")
            ' The builder supplies the UPDATE that da.Update needs. Generating it relies on a key
            ' column in the SELECT * result.
            cb = New SqlCommandBuilder(da)

            ' The mask query is built once and reused for each line. Excluding 'ITEMS' stops a
            ' line from being set back to the marker.
            strSQL = "SELECT NOMINAL_MASK FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " AND MODULE = 'SA'" & vbNewLine
            strSQL = strSQL & " AND NOMINAL_MASK <> 'ITEMS'"

            For Each dr As DataRow In ds.Tables(0).Rows
                ' Only blank or marker lines are touched. For example, "  " trims to "" and is
                ' replaced, while "4000" is kept as it is.
                If dr.IsNull("NOMINAL") OrElse Trim(dr("NOMINAL")) = "" OrElse dr("NOMINAL") = "ITEMS" Then
                    cmdMask = New SqlCommand(strSQL, cnT)
                    cmdMask.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                    cmdMask.Parameters.AddWithValue("@ItemId", dr("ITEM_ID"))
                    ' ExecuteScalar gives Nothing when the item has no SA row, and DBNull when the
                    ' mask column is null.
                    objMask = cmdMask.ExecuteScalar()
                    ' For example, an item mask "4100" wins. With no mask and mstrNominal "4000",
                    ' the line gets "4000".
                    If objMask IsNot Nothing AndAlso Not IsDBNull(objMask) AndAlso Trim(objMask) <> "" Then
                        dr("NOMINAL") = objMask
                    ElseIf mstrNominal <> "" Then
                        dr("NOMINAL") = mstrNominal
                    End If
                End If
            Next

            ' Only rows changed in the loop produce UPDATE statements.
            da.Update(ds, "Items")
            blnOK = True

        Catch excep As Exception
            mstrErrorMessage = "(clsQuotation.ReplaceMasks) " & excep.Message
            If TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnT.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Marks this quotation number and revision as authorised now by the logged-on user. Returns
    ''' True when exactly one header row was updated. strComments is not stored on a quotation.
    ''' </summary>
    Private Function SetDocumentAsAuthorised(ByVal strComments As String) As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim cmd As SqlCommand
        ' A single timestamp is used for both the database and mdtAuthorisationDate, so the two
        ' agree.
        Dim dtNow As Date = Now

        mstrErrorMessage = ""
        Dim cnT As New SqlConnection
        cnT.ConnectionString = mstrConnection
        cnT.Open()

        Try
            strSQL = "UPDATE PCSDBA.M_QUOTATIONS" & vbNewLine
            strSQL = strSQL & " SET AUTHORISATION_DATE = @AuthDate," & vbNewLine
            strSQL = strSQL & " AUTHORISED_BY = @AuthBy" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND QUOTATION_NO = @QuotationNo" & vbNewLine
            strSQL = strSQL & " AND REVISION_NO = @RevisionNo"

            cmd = New SqlCommand(strSQL, cnT)
            cmd.Parameters.AddWithValue("@AuthDate", dtNow)
            ' The authoriser is the logon's user name, or mstrLastModifiedBy when there is no
            ' logon. A null in either case becomes "".
            cmd.Parameters.AddWithValue("@AuthBy", If(If(mdl Is Nothing, mstrLastModifiedBy, mdl.UserName), ""))
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@QuotationNo", If(mstrQuotationNo, ""))
            cmd.Parameters.AddWithValue("@RevisionNo", mintRevisionNo)

            ' Any row count other than 1, including 0 when the header is missing, leaves the
            ' in-memory fields unchanged and returns False.
            If cmd.ExecuteNonQuery() = 1 Then
                mdtAuthorisationDate = dtNow
                ' The name is read back from the parameter, so the field holds exactly what was
                ' written, including any "" substitution.
                mstrAuthorisedBy = cmd.Parameters("@AuthBy").Value
                blnOK = True
            End If

        Catch excep As Exception
            mstrErrorMessage = "(clsQuotation.SetDocumentAsAuthorised) " & excep.Message
            If TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnT.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' The quotation line at a 1-based position (or key).
    ''' </summary>
    Public ReadOnly Property Item(ByVal Index As Object) As clsQuotationItem
        Get
            ' Lookup is delegated to the line collection, so the index rules and the error for a
            ' bad index come from that collection.
            Return mclsQuotationItems.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' The bill-of-quantities line at a 1-based position (or key).
    ''' </summary>
    Public ReadOnly Property QuotationBoQItem(ByVal Index As Object) As clsQuotationItem
        Get
            ' BoQ lines are kept in a separate collection but use the same line class as ordinary
            ' lines.
            Return mclsQuotationBoQItems.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Insert sets this to "OK" or "Failed", and GetUsingDK sets "Failed" on error. Callers read it
    ''' after each call, because errors are not thrown.
    ''' </summary>
    Public Property ImportStatus As String
        Get
            Return mstrImportStatus
        End Get
        Set(value As String)
            mstrImportStatus = value
        End Set
    End Property

    ''' <summary>
    ''' 1000 means success. Each failing step sets its own code, for example 1840 in GetUsingDK or
    ''' 1290 in Insert.
    ''' </summary>
    Public Property ReturnCode As Short
        Get
            Return mintReturnCode
        End Get
        Set(value As Short)
            mintReturnCode = value
        End Set
    End Property

    ''' <summary>
    ''' When True, Insert loads and rewrites the stored row for this number and revision instead of
    ''' adding a new row, and it keeps the stored status.
    ''' </summary>
    Public Property ForceUpdateNotNew As Boolean
        Get
            Return mblnForceUpdateNotNew
        End Get
        Set(value As Boolean)
            mblnForceUpdateNotNew = value
        End Set
    End Property

    Public Property CreatingNewRevision As Boolean
        Get
            Return mblnCreatingNewRevision
        End Get
        Set(value As Boolean)
            mblnCreatingNewRevision = value
        End Set
    End Property

    Public Property UseClientAccountAddress As Boolean
        Get
            Return mblnUseClientAccountAddress
        End Get
        Set(value As Boolean)
            mblnUseClientAccountAddress = value
        End Set
    End Property

    Public Property UseClientDeliveryAddress As Boolean
        Get
            Return mblnUseClientDeliveryAddress
        End Get
        Set(value As Boolean)
            mblnUseClientDeliveryAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Insert joins this label to the next sequence number when no quotation number was given. For
    ''' example, "Q" and 42 give "Q42".
    ''' </summary>
    Public ReadOnly Property DocLabel As String
        Get
            Return mstrDocLabel
        End Get
    End Property

    ''' <summary>
    ''' ReplaceMasks falls back to this nominal for lines whose item has no sales mask.
    ''' </summary>
    Public ReadOnly Property Nominal As String
        Get
            Return mstrNominal
        End Get
    End Property

    Public ReadOnly Property DocStatusName As String
        Get
            Return mstrDocStatusName
        End Get
    End Property

    Public ReadOnly Property DocCurrencyName As String
        Get
            Return mstrDocCurrencyName
        End Get
    End Property

End Class
