Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsDocument

    ''' <summary>
    ''' Creates an empty document with its line collection, references 0 to 6 and the VAT slots
    ''' ready. Both arguments may be Nothing or ""; callers then set DatabaseLogon, Company and
    ''' DocumentNumber before loading or creating.
    ''' </summary>
    Public Sub New(ByVal strCompany As String, ByVal strDocumentNo As String)
        MyBase.New()

        Dim intCounter As Short

        mstrCompany = strCompany
        mstrDocumentNo = strDocumentNo

        mclsItems = New clsDocItems

        ' References 0 to 6 and VAT codes 0 to 2 start empty; VAT values use slots 1 to 3 (0 is
        ' kept so the indexes used by LoadFromDatabase and the Vat properties all exist).
        ReDim mstrReference(6)
        For intCounter = 0 To 6
            mstrReference(intCounter) = ""
        Next
        ReDim mstrVATCodeRate(2)
        For intCounter = 0 To 2
            mstrVATCodeRate(intCounter) = ""
        Next
        ReDim mdblVATValueRate(3)
        ReDim mdblDocumentVATValueRate(3)

        mpaDocAddress = New clsAddress
        mpaDelyAddress = New clsAddress
        mpaInvAddress = New clsAddress
    End Sub

#Region " Lines "

    ''' <summary>
    ''' Adds an empty line to the document. The line takes shtRow as its line number; it is reached
    ''' afterwards through DocumentItem(position).
    ''' </summary>
    Public Sub AddItem(ByVal shtRow As Short)
        Dim clsItem As New clsDocItem
        clsItem.LineNumber = shtRow
        mclsItems.Add(clsItem)
    End Sub

    ''' <summary>
    ''' The line at a 1-based position. The position is used rather than the collection key,
    ''' because keys keep rising after the lines are reset and reloaded.
    ''' </summary>
    Public Function DocumentItem(ByVal intIndex As Integer) As clsDocItem
        Return mclsItems.Items.Item(intIndex)
    End Function

    Public Function ItemCount() As Short
        Return mclsItems.Count()
    End Function

    ''' <summary>
    ''' The lines in position order, for For Each.
    ''' </summary>
    Public ReadOnly Property DocumentItems() As Collection
        Get
            Return mclsItems.Items
        End Get
    End Property

#End Region

#Region " Numbering, posting and authorisation "

    ''' <summary>
    ''' True when the document's template has a posting document type (DSDBA.POSTING_DOC_TYPES),
    ''' i.e. the document is posted to the ledgers. False when it has none or on error.
    ''' </summary>
    Private Function GetPostingDoc() As Boolean
        Return clsTaltavelLookups.PrototypeHasPostingDocType(mdl, mintPrototype)
    End Function

    ''' <summary>
    ''' Works out the next number of the open range for strLabel in DSDBA.DOCUMENT_RANGES, without
    ''' writing it back. Returns -1 on failure: 1110 when every range for the label is used up,
    ''' 1820 when no range exists or the read fails.
    ''' </summary>
    Private Function GetNextDocumentNumber(ByRef strLabel As String) As Integer

        Dim strSQL As String
        Dim intNextDocumentNo As Integer = -1

        Dim cnDocumentNo As SqlConnection = New SqlConnection()
        cnDocumentNo.ConnectionString = mdl.ConnectString
        cnDocumentNo.Open()

        Try
            strSQL = "SELECT DOCUMENT_NO_SEQ,"
            strSQL = strSQL & vbNewLine & " START_RANGE,"
            strSQL = strSQL & vbNewLine & " END_RANGE"
            strSQL = strSQL & vbNewLine & " FROM DSDBA.DOCUMENT_RANGES"
            strSQL = strSQL & vbNewLine & " WHERE DOCUMENT_LABEL = @DocumentLabel"
            ' The lowest open range first, as SetNextDocumentNumber writes back to it.
            strSQL = strSQL & vbNewLine & " ORDER BY CASE WHEN DOCUMENT_NO_SEQ < END_RANGE THEN 0 ELSE 1 END, START_RANGE"

            Dim cmdDocumentNo As SqlCommand = New SqlCommand(strSQL, cnDocumentNo)
            cmdDocumentNo.Parameters.AddWithValue("@DocumentLabel", If(strLabel, ""))
            Dim daDocumentNo As SqlDataAdapter = New SqlDataAdapter()
            Dim dsDocumentNo As DataSet = New DataSet("dsLookup")

            daDocumentNo.SelectCommand = cmdDocumentNo
            daDocumentNo.Fill(dsDocumentNo, "NextSeq")

            ' No range for the label: Rows(0) throws and the Catch gives 1820.
            Dim objrowDocumentNo As DataRow = dsDocumentNo.Tables(0).Rows(0)

            ' A sequence of 0 means nothing has been issued yet, so the range start is used.
            If objrowDocumentNo(0) < objrowDocumentNo(2) Then
                If objrowDocumentNo(0) = 0 Then
                    intNextDocumentNo = objrowDocumentNo(1)
                Else
                    intNextDocumentNo = objrowDocumentNo(0) + 1
                End If
            Else
                mstrImportStatus = "Failed"
                mintReturnCode = 1110
            End If

            daDocumentNo = Nothing
            dsDocumentNo = Nothing

        Catch objException As Exception
            mstrImportStatus = "Failed"
            mintReturnCode = 1820
            mstrErrorMessage = "(clsDocument.GetNextDocumentNumber) " & objException.Message
        End Try

        cnDocumentNo.Close()

        Return intNextDocumentNo

    End Function

    ''' <summary>
    ''' Writes lngSeq into DOCUMENT_NO_SEQ of the lowest open range for strLabel. True only when
    ''' exactly one row was updated; False (the number is taken or no open range) otherwise.
    ''' </summary>
    Private Function SetNextDocumentNumber(ByRef strLabel As String, ByRef lngSeq As Integer) As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim intRowsAffected As Integer

        Dim cnT As SqlConnection = New SqlConnection
        cnT.ConnectionString = mdl.ConnectString
        cnT.Open()

        Try
            strSQL = "SELECT TOP 1" & vbNewLine
            strSQL = strSQL & " DOCUMENT_LABEL," & vbNewLine
            strSQL = strSQL & " START_RANGE," & vbNewLine
            strSQL = strSQL & " DOCUMENT_NO_SEQ" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_RANGES" & vbNewLine
            strSQL = strSQL & " WHERE DOCUMENT_LABEL = @DocumentLabel" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO_SEQ < END_RANGE" & vbNewLine
            ' A number at or below the stored sequence has already been issued.
            strSQL = strSQL & " AND DOCUMENT_NO_SEQ < @Seq" & vbNewLine
            strSQL = strSQL & " ORDER BY START_RANGE"

            Using cnT
                Dim cmd As New SqlCommand(strSQL, cnT)
                cmd.Parameters.AddWithValue("@DocumentLabel", If(strLabel, ""))
                cmd.Parameters.AddWithValue("@Seq", lngSeq)

                Dim da As New SqlDataAdapter
                Dim ds As New DataSet("dsUpdate")
                da.SelectCommand = cmd
                da.Fill(ds, "NextSeq")

                Dim dr As DataRow = ds.Tables(0).Rows(0)
                Dim cb As New SqlCommandBuilder(da)

                dr.Item("DOCUMENT_NO_SEQ") = lngSeq
                intRowsAffected = da.Update(ds, "NextSeq")

                If intRowsAffected = 1 Then blnOK = True

                da = Nothing
                ds = Nothing
            End Using

        Catch excep As Exception
            mstrErrorMessage = "(clsDocument.SetNextDocumentNumber) " & excep.Message
        End Try

        cnT.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Fills the nominal of each line that has none (empty or the marker 'ITEMS') from its item's
    ''' nominal mask for the document's module (DSDBA.MODULE_ITEMS), or else from the document's
    ''' own nominal. Returns False on a database error.
    ''' </summary>
    Public Function ReplaceMasks() As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim objMask As Object

        mstrErrorMessage = ""
        Dim cnT As New SqlConnection
        cnT.ConnectionString = mdl.ConnectString
        cnT.Open()

        Try
            strSQL = "SELECT * FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"

            Dim cmd As New SqlCommand(strSQL, cnT)
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet("dsUpdate")
            da.SelectCommand = cmd
            da.Fill(ds, "Items")
            Dim cb As New SqlCommandBuilder(da)

            strSQL = "SELECT NOMINAL_MASK FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " AND MODULE = @Module" & vbNewLine
            strSQL = strSQL & " AND NOMINAL_MASK <> 'ITEMS'"

            For Each dr As DataRow In ds.Tables(0).Rows
                If dr.IsNull("NOMINAL") OrElse Trim(dr("NOMINAL")) = "" OrElse dr("NOMINAL") = "ITEMS" Then
                    Dim cmdMask As New SqlCommand(strSQL, cnT)
                    cmdMask.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                    cmdMask.Parameters.AddWithValue("@ItemId", dr("ITEM_ID"))
                    cmdMask.Parameters.AddWithValue("@Module", If(mstrModule, ""))
                    objMask = cmdMask.ExecuteScalar()
                    If objMask IsNot Nothing AndAlso Not IsDBNull(objMask) AndAlso Trim(objMask) <> "" Then
                        dr("NOMINAL") = objMask
                    ElseIf mstrNominal <> "" Then
                        dr("NOMINAL") = mstrNominal
                    End If
                End If
            Next

            da.Update(ds, "Items")
            blnOK = True

        Catch excep As Exception
            mstrErrorMessage = "(clsDocument.ReplaceMasks) " & excep.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnT.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Marks the document authorised (AO for orders, A otherwise) by the current user on dtAuthDate,
    ''' or now when no date is given, and stores strComments in MATCHED. True when the header row
    ''' was updated.
    ''' </summary>
    Public Function SetDocumentAsAuthorised(ByVal strComments As String, ByVal dtAuthDate As Date) As Boolean

        Dim strStatus As String
        If dtAuthDate = #12:00:00 AM# Then dtAuthDate = Now
        strStatus = clsTaltavelLookups.GetStatusCodeFromName("Authorised", mstrDocType = "PO" Or mstrDocType = "SO")

        If SetAuthorisation(strStatus, mdl.UserName, dtAuthDate, strComments, "SetDocumentAsAuthorised") Then
            mstrDocStatus = strStatus
            mstrAuthUser = mdl.UserName
            mdtAuthDate = dtAuthDate
            mstrMatched = strComments
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns the document to unauthorised (UO for orders, UA otherwise) and clears the
    ''' authoriser and date. True when the header row was updated.
    ''' </summary>
    Public Function SetDocumentAsUnAuthorised() As Boolean

        Dim strStatus As String
        If mstrDocType = "PO" Or mstrDocType = "SO" Then strStatus = "UO" Else strStatus = "UA"

        If SetAuthorisation(strStatus, Nothing, Nothing, Nothing, "SetDocumentAsUnAuthorised") Then
            mstrDocStatus = strStatus
            mstrAuthUser = ""
            mdtAuthDate = Nothing
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Writes status, authoriser, authorised date and (when given) MATCHED on the header. A Nothing
    ''' authoriser clears authoriser and date.
    ''' </summary>
    Private Function SetAuthorisation(ByVal strStatus As String, ByVal strAuthUser As String, ByVal dtAuthDate As Date,
                                      ByVal strMatched As String, ByVal strCaller As String) As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String

        mstrErrorMessage = ""
        Dim cnT As New SqlConnection
        cnT.ConnectionString = mdl.ConnectString
        cnT.Open()

        Try
            strSQL = "UPDATE DSDBA.DOCUMENTS" & vbNewLine
            strSQL = strSQL & " SET STATUS = @Status," & vbNewLine
            strSQL = strSQL & " AUTHORISOR = @AuthUser," & vbNewLine
            strSQL = strSQL & " AUTHORISED_DATE = @AuthDate" & vbNewLine
            If strMatched IsNot Nothing Then
                strSQL = strSQL & " , MATCHED = @Matched" & vbNewLine
            End If
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"

            Dim cmd As New SqlCommand(strSQL, cnT)
            cmd.Parameters.AddWithValue("@Status", strStatus)
            If strAuthUser Is Nothing Then
                cmd.Parameters.AddWithValue("@AuthUser", DBNull.Value)
                cmd.Parameters.AddWithValue("@AuthDate", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@AuthUser", strAuthUser)
                cmd.Parameters.AddWithValue("@AuthDate", dtAuthDate)
            End If
            If strMatched IsNot Nothing Then
                cmd.Parameters.AddWithValue("@Matched", strMatched)
            End If
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))

            If cmd.ExecuteNonQuery() = 1 Then blnOK = True

        Catch excep As Exception
            mstrErrorMessage = "(clsDocument." & strCaller & ") " & excep.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnT.Close()

        Return blnOK

    End Function

#End Region

#Region " Properties "

    Public Property OriginatingProgram() As String
        Get
            OriginatingProgram = mstrOriginatingProgram
        End Get
        Set(ByVal Value As String)
            mstrOriginatingProgram = Value
        End Set
    End Property

    Public Property OriginatingScreen() As String
        Get
            OriginatingScreen = mstrOriginatingScreen
        End Get
        Set(ByVal Value As String)
            mstrOriginatingScreen = Value
        End Set
    End Property

    Public Property ParentOrderNo() As String
        Get
            ParentOrderNo = mstrParentOrderNo
        End Get
        Set(ByVal Value As String)
            mstrParentOrderNo = Value
        End Set
    End Property

    Public Property eStatusReview() As String
        Get
            eStatusReview = mstreStatusReview
        End Get
        Set(ByVal Value As String)
            mstreStatusReview = Value
        End Set
    End Property

    Public Property CopiedFromDocumentNo() As String
        Get
            CopiedFromDocumentNo = mstrCopiedFromDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrCopiedFromDocumentNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Description of the status, filled by LoadFromDatabase ("Unknown" when not found).
    ''' </summary>
    Public ReadOnly Property DocStatusName() As String
        Get
            DocStatusName = mstrDocStatusName
        End Get
    End Property

    ''' <summary>
    ''' Description of the invoice status, filled by LoadFromDatabase ("Uninvoiced" when none).
    ''' </summary>
    Public ReadOnly Property InvStatusName() As String
        Get
            InvStatusName = mstrInvStatusName
        End Get
    End Property

    ''' <summary>
    ''' Reference 0 (the main reference) to 6 (REFERENCE_6).
    ''' </summary>
    Public ReadOnly Property Reference(ByVal intIndex As Integer) As String
        Get
            Reference = mstrReference(intIndex)
        End Get
    End Property

    ''' <summary>
    ''' A VAT total forced on the header: UpdateHeaderFromItems puts it into VAT slot 1 instead of
    ''' the line sums. 0 means none.
    ''' </summary>
    Public Property VATForcedTotal() As Double
        Get
            VATForcedTotal = mdblVATForcedTotal
        End Get
        Set(ByVal Value As Double)
            mdblVATForcedTotal = Value
        End Set
    End Property

#End Region

End Class
