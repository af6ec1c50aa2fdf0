' Checks a document's header fields before import, copies selected parent lines into an invoice,
' authorises or unauthorises the document, formats its addresses and files it against a buyer.
' Public functions report failure by returning False after setting mstrImportStatus to "Failed"
' and a numeric mintReturnCode, so callers read those shared fields to learn which step stopped.
' AuthoriseDocument runs a fixed sequence: stock transactions, parent-document updates, mask
' replacement, then marking the document authorised, stopping at the first failure. Each database
' method opens its own SqlConnection from mdl.ConnectString, so mdl must be set before any of them
' run.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms

Partial Public Class clsDocument

    ''' <summary>
    ''' Returns True only when every check for the document type passes. On the first failing check
    ''' it sets mstrImportStatus to "Failed" and mintReturnCode, then returns False. Code 1710 means
    ''' a parent-linked GR, SR, DS or CR document was not updated from its parent; 1720 means a
    ''' required location, sublocation or issue-to department is empty.
    ''' </summary>
    Public Function Validate() As Boolean

        Validate = False

        ' Reset on every call: the document counts as manual unless a parent document number is
        ' present.
        mblnInvoiceFromOrder = False
        mblnManualDocument = True

        If mstrParentDoc <> "" Then
            mblnManualDocument = False
        Else
        End If

        'Do not UPDATE parent documents for non-final documents
        Select Case mstrDocType
            ' Only the GR, SR, DS and CR branch acts; the other listed types, and any unlisted
            ' type, pass with no check.
            Case "SO"
            Case "RQ"
            Case "QT"
            Case "PO"
            Case "SI", "SC", "PI", "PC", "DB"
            Case "PK", "SK"
            Case "GR", "SR", "DS", "CR"
                ' Example: a DS with a parent document set and mblnUpdatedFromParent False fails
                ' with 1710, while the same DS with no parent skips this check.
                If mstrParentDoc <> "" Then
                    If Not mblnUpdatedFromParent Then
                        mstrImportStatus = "Failed"
                        mintReturnCode = 1710
                        Exit Function
                    End If
                End If
            Case "SQ", "II", "IR", "IS", "RE"
            Case Else
        End Select

        Select Case mstrDocType
            ' These types need both a location and a sublocation. An empty location is caught
            ' first, but either failure gives the same code 1720.
            Case "GR", "SR", "DS", "CR", "IS", "RE"
                If mstrLocation = "" Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1720
                    Exit Function
                End If

                If mstrSublocation = "" Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1720
                    Exit Function
                End If
        End Select

        ' Any document in the ST module needs a location whatever its type, so a type already
        ' checked above may be checked again here.
        If mstrModule = "ST" Then
            If mstrLocation = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1720
                Exit Function
            End If
        End If


        If mstrDocType = "TF" Then
            If mstrSublocation = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1720
                Exit Function
            End If
        End If

        ' Example: an II document with its sublocation filled but its department empty fails at
        ' the second test with 1720.
        If mstrDocType = "II" Then
            If mstrSublocation = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1720
                Exit Function
            End If
            If mstrIssueToDepartment = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1720
                Exit Function
            End If
        End If

        ' IR has the same two requirements as II.
        If mstrDocType = "IR" Then
            If mstrSublocation = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1720
                Exit Function
            End If
            If mstrIssueToDepartment = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1720
                Exit Function
            End If
        End If

        ' Reached only when no check above exited.
        Validate = True

    End Function

    ''' <summary>
    ''' Copies charge-type lines from the parent document into this one: the three delivery item
    ''' IDs, DISCOUNT, and any item ID starting with INS. A line is skipped when it is already on a
    ''' DS document that shares the parent's reference_1. New lines are numbered after
    ''' intExistingItemCount, so the caller must pass the current line count. Returns False only if
    ''' SetDataFromParentItem fails; database exceptions reach the caller after the connection is
    ''' closed.
    ''' </summary>
    Public Function AddOrphanOrderItems(ByVal intExistingItemCount As Integer, ByVal strParentDocNum As String) As Boolean

        'Function to add order items into the invoice that exist on an order, 
        'but do not come through with the invoice.

        Dim clsItem As clsDocItem = Nothing
        Dim intItemsAdded As Integer = 0

        ' One connection serves every query in the loop, and the Finally block closes it on normal
        ' exit and on the early Return.
        Dim cnGetItems As New SqlConnection
        cnGetItems.ConnectionString = mdl.ConnectString()
        cnGetItems.Open()

        Try

        ' Five passes, one per item category. The pass number picks the filter below, and pass 4
        ' matches by the INS prefix instead of an exact ID.
        For i As Short = 0 To 4

            Dim strSQL As String = "SELECT di.item_id," & vbNewLine
            strSQL &= " di.description," & vbNewLine
            strSQL &= " di.quantity," & vbNewLine
            strSQL &= " di.price" & vbNewLine
            strSQL &= " from dsdba.documents d," & vbNewLine
            strSQL &= " dsdba.document_items di" & vbNewLine
            strSQL &= " where d.document_no = di.document_no" & vbNewLine
            strSQL &= " and d.document_no = @ParentDocNum" & vbNewLine
            If i = 0 Then
                strSQL &= " and di.item_id = 'CDELIVERY'" & vbNewLine
            ElseIf i = 1 Then
                strSQL &= " and di.item_id = 'IDELIVERY'" & vbNewLine
            ElseIf i = 2 Then
                strSQL &= " and di.item_id = 'DDELIVERY'" & vbNewLine
            ElseIf i = 3 Then
                strSQL &= " and di.item_id = 'DISCOUNT'" & vbNewLine
            Else
                strSQL &= " and left(di.item_id,3) = 'INS'" & vbNewLine
            End If
            ' Only parent lines with status B are considered.
            strSQL &= " and di.status = 'B'"

            Dim cmdGetItems As New SqlCommand(strSQL, cnGetItems)
            ' A Nothing document number is sent as an empty string.
            cmdGetItems.Parameters.AddWithValue("@ParentDocNum", If(strParentDocNum, ""))
            Dim daGetItems As New SqlDataAdapter()
            Dim dsGetItems As New DataSet("dsLookup")
            daGetItems.SelectCommand = cmdGetItems
            daGetItems.Fill(dsGetItems, "Lookup")
            Dim drGetItems As DataRow

            ' Only the first returned row is used in each pass, so a call adds at most five lines.
            If dsGetItems.Tables(0).Rows.Count() > 0 Then

                'Row 0.
                drGetItems = dsGetItems.Tables(0).Rows(0)

                'Check this item does not exist on the 
                'GR note that has already been 'imported'.

                strSQL = "SELECT count(*)" & vbNewLine
                ' The duplicate check links documents by reference_1, not by parent number. Any DS
                ' document with a status other than ZZ that shares the parent's reference_1 and
                ' already holds this item ID stops the copy.
                strSQL &= " from dsdba.documents d," & vbNewLine
                strSQL &= " dsdba.document_items di" & vbNewLine
                strSQL &= " where d.document_no = di.document_no" & vbNewLine
                strSQL &= " and d.reference_1 =" & vbNewLine
                strSQL &= " (select reference_1" & vbNewLine
                strSQL &= " from dsdba.documents" & vbNewLine
                strSQL &= " where document_no = @ParentDocNum)" & vbNewLine
                strSQL &= " and d.document_type = 'DS'" & vbNewLine
                strSQL &= " and d.status <> 'ZZ'" & vbNewLine
                strSQL += " and di.item_id = @ItemID"

                Dim objCheckCmd As New System.Data.SqlClient.SqlCommand
                objCheckCmd.Connection = cnGetItems
                objCheckCmd.CommandText = strSQL
                objCheckCmd.Parameters.AddWithValue("@ParentDocNum", If(strParentDocNum, ""))
                objCheckCmd.Parameters.AddWithValue("@ItemID", drGetItems.Item("item_id").ToString())

                ' ExecuteScalar returns an Object, which converts implicitly to Integer because
                ' Option Strict is Off.
                Dim num_items As Integer = objCheckCmd.ExecuteScalar
                If num_items = 0 Then


                    'OK. Item not on the GR note. Carry on.
                    intItemsAdded += 1

                    'Add the item into the invoice, at the required new row.
                    AddItem(intExistingItemCount + intItemsAdded)

                    'Populate it with the item.
                    clsItem = New clsDocItem
                    ' Fetches the line that AddItem just created at the same position. Example:
                    ' with intExistingItemCount 3, the first added item goes to position 4 and the
                    ' next to 5. intItemsAdded rises only when an item is actually added, so the
                    ' positions stay contiguous.
                    clsItem = Me.DocumentItem(intExistingItemCount + intItemsAdded)
                    ' The DataRow values convert implicitly to the item's property types because
                    ' Option Strict is Off. A DBNull in description, quantity or price would raise
                    ' a cast error.
                    clsItem.ItemID = drGetItems.Item("item_id")
                    clsItem.ReplicaItemSeq = 0
                    clsItem.Description = drGetItems.Item("description")
                    clsItem.Quantity = drGetItems.Item("quantity")
                    clsItem.Price = drGetItems.Item("price")
                    clsItem.DatabaseLogon = mdl
                    clsItem.ParentDocumentNumber = strParentDocNum

                    ' Any failure here ends the whole call with False, and lines already added
                    ' during this call stay in place.
                    If Not clsItem.SetDataFromParentItem(False, True, False, False) Then
                        Return False
                    End If

                Else
                    'The item IS on the GR note. Do nothing with it.

                End If

            Else
                'Done - one row per item ID.

            End If

            daGetItems = Nothing
            dsGetItems = Nothing

        Next

        Finally
            cnGetItems.Close()
        End Try

        clsItem = Nothing

        ' Also True when nothing was added, for example when the parent has no matching lines.
        Return True

    End Function

    ''' <summary>
    ''' Steps run in a fixed order, and the first failure exits with False: stock transactions
    ''' (4010), parent-document updates (4020), mask replacement (4050), then marking this document
    ''' authorised (4040). Nothing here reverses earlier steps, so a 4050 or 4040 failure leaves the
    ''' stock and parent updates already applied. blnRetail chooses which set of parent updates
    ''' runs.
    ''' </summary>
    Public Function AuthoriseDocument(Optional ByVal blnSkipMasks As Boolean = False, _
                                Optional ByVal dtAuthDate As Date = Nothing, _
                                Optional ByVal blnRetail As Boolean = False, _
                                Optional ByVal blnSeafood As Boolean = False, _
                                Optional ByVal blnMultiSource As Boolean = False) As Boolean

        Dim blnReturnValue As Boolean = False
        Dim strParentDocumentType As String

        ' strComments is passed to UpdateParentDocsFromInvoice and later to
        ' SetDocumentAsAuthorised. The second call receives whatever value it holds after the
        ' parent update.
        Dim strComments As String = "N"

        ' Stock transactions are skipped for seafood documents and when mblnSkipReturnToStock is
        ' set.
        If Not blnSeafood Then
            If mblnSkipReturnToStock = False Then

                If Not Me.CreateStockTransactions(False) Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 4010
                    Exit Function
                End If

            End If
        End If

        If blnRetail Then

            ' Retail path: only DS and SI documents with a parent update it, through
            ' clsTaltavelSPs. CR, SR and all other types do nothing here.
            If mstrParentDoc <> "" Then

                Select Case mstrDocType
                    Case "DS"
                        If Not clsTaltavelSPs.UpdateParentSaleFromDS(mdl, mstrDocumentNo, mstrParentDoc) Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4020
                            Exit Function
                        End If

                    Case "CR", "SR"
                        'Nothing.

                    Case "SI"
                        If Not clsTaltavelSPs.UpdateParentSaleFromInvoice(mdl, mstrDocumentNo) Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4020
                            Exit Function
                        End If

                    Case Else

                End Select
            End If

        Else

            ' Non-retail path: the parent is loaded once and cached in mcParentDoc, so a parent
            ' loaded earlier is reused without another database read.
            If mstrParentDoc <> "" Then

                'Get Parent Document details.
                If mcParentDoc Is Nothing Then
                    mcParentDoc = New clsDocument(Nothing, "")
                    mcParentDoc.DocumentNumber = mstrParentDoc
                    mcParentDoc.DatabaseLogon = mdl
                    mcParentDoc.LoadFromDatabase(False, "")
                End If

                Select Case mstrDocType
                    Case "DS", "GR"
                        ' DS and GR notes pass the parent's type, read from mcParentDoc, along
                        ' with both document numbers.
                        strParentDocumentType = mcParentDoc.DocumentType

                        If Not clsTaltavelSPs.UpdateParentOrderFromGoodsNote(mdl, mstrDocumentNo, _
                                                mstrParentDoc, strParentDocumentType) Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4020
                            Exit Function
                        End If
                        ' Runs only when the licence company name equals the shared licence-name
                        ' constant. Its result is not checked, so a failure here does not stop
                        ' authorisation.
                        If mdl.LicenceDetails.CompanyName = FenbeNix.Common.clsLorbetixConstants.LicenceName Then
                            clsTaltavelSPs.CompleteZeroOrderLines(mdl, mstrParentDoc)
                        End If

                    Case "CR", "SR"

                        If Not clsTaltavelSPs.UpdateParentDocsFromReturnOrCanx(mdl, mstrDocumentNo, _
                                                mstrParentDoc, False, False) Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4020
                            Exit Function
                        End If

                    Case "SI", "SC", "PI", "PC"

                        If Not clsTaltavelSPs.UpdateParentDocsFromInvoice(mdl, mstrDocumentNo, strComments, blnMultiSource) Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4020
                            Exit Function
                        End If

                    ' A stock take reaches this case only when a parent document is set, because
                    ' this whole Select is inside the parent check. The result is not checked, and
                    ' dtAuthDate is passed as given, which is the default Date value when the
                    ' caller omits it.
                    Case "ST"
                        '.... Stock Take. Set Stock Take Date on items table.
                        clsTaltavelUpdates.SetStockTakeDateOnItems(mdl, mstrDocumentNo, dtAuthDate)

                    Case Else

                End Select
            End If

        End If

        'Need to have this before calling UPDATE MASKS because need Activity Log on authorisation.
        If Not blnSkipMasks Then
            ' Runs unless blnSkipMasks is set. A failure here returns 4050 after the stock and
            ' parent updates have already run.
            If Not Me.ReplaceMasks Then
                mstrImportStatus = "Failed"
                mintReturnCode = 4050
                Exit Function
            End If
        End If

        ' dtAuthDate is passed unchanged; when the caller omits it, this call receives the default
        ' Date value.
        If Not Me.SetDocumentAsAuthorised(strComments, dtAuthDate) Then
            mstrImportStatus = "Failed"
            mintReturnCode = 4040
            Exit Function
        End If

        blnReturnValue = True

        Return blnReturnValue

    End Function

    ''' <summary>
    ''' Only clears the authorised state through SetDocumentAsUnAuthorised. Stock transactions and
    ''' parent updates made by AuthoriseDocument are not reversed here, and a failure uses the same
    ''' code 4040 as an authorisation failure.
    ''' </summary>
    Public Function UnAuthoriseDocument() As Boolean

        Dim blnReturnValue As Boolean = False

        If Not Me.SetDocumentAsUnAuthorised() Then
            mstrImportStatus = "Failed"
            mintReturnCode = 4040
            Exit Function
        End If

        blnReturnValue = True

        Return blnReturnValue

    End Function

    ''' <summary>
    ''' Builds a multi-line address from the delivery address ("D"), the invoice address ("I"), or
    ''' the document address for any other value, including the default empty string. Non-empty
    ''' fields are added in a fixed order and empty ones are skipped. Example: AddressName "Depot",
    ''' Address1 empty and PostTown "Town A" give "Depot", a line break, then "Town A". Every field
    ''' after the name gets a leading line break, so an empty AddressName makes the result start
    ''' with a line break.
    ''' </summary>
    Public Function GetAddress(Optional ByVal strType As String = "") As String

        'If licensee with sites then add 'Del to ' (single line).
        'Else add Delivery Address to Invoice (Standard mailing label).

        Dim strReturnValue As String = ""

        Select Case strType
            Case "D"
                If mpaDelyAddress.AddressName <> "" Then
                    strReturnValue += mpaDelyAddress.AddressName
                End If
                If mpaDelyAddress.Address1 <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.Address1
                End If
                If mpaDelyAddress.Address2 <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.Address2
                End If
                If mpaDelyAddress.Address3 <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.Address3
                End If
                If mpaDelyAddress.PostTown <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.PostTown
                End If
                If mpaDelyAddress.County <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.County
                End If
                If mpaDelyAddress.Postcode <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.Postcode
                End If
                If mpaDelyAddress.Country <> "" Then
                    strReturnValue += vbNewLine & mpaDelyAddress.Country
                End If

            Case "I"
                If mpaInvAddress.AddressName <> "" Then
                    strReturnValue += mpaInvAddress.AddressName
                End If
                If mpaInvAddress.Address1 <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.Address1
                End If
                If mpaInvAddress.Address2 <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.Address2
                End If
                If mpaInvAddress.Address3 <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.Address3
                End If
                If mpaInvAddress.PostTown <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.PostTown
                End If
                If mpaInvAddress.County <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.County
                End If
                If mpaInvAddress.Postcode <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.Postcode
                End If
                If mpaInvAddress.Country <> "" Then
                    strReturnValue += vbNewLine & mpaInvAddress.Country
                End If

            Case Else
                If mpaDocAddress.AddressName <> "" Then
                    strReturnValue += mpaDocAddress.AddressName
                End If
                If mpaDocAddress.Address1 <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.Address1
                End If
                If mpaDocAddress.Address2 <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.Address2
                End If
                If mpaDocAddress.Address3 <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.Address3
                End If
                If mpaDocAddress.PostTown <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.PostTown
                End If
                If mpaDocAddress.County <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.County
                End If
                If mpaDocAddress.Postcode <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.Postcode
                End If
                If mpaDocAddress.Country <> "" Then
                    strReturnValue += vbNewLine & mpaDocAddress.Country
                End If
        End Select

        Return strReturnValue

    End Function

    ''' <summary>
    ''' Returns True when dsdba.generic_items holds at least one row, and False when it is empty or
    ''' the query fails. On failure it sets mstrImportStatus to "Failed", code 1840 and
    ''' mstrErrorMessage, and shows the message only in test mode.
    ''' </summary>
    Public Function GetUsingDK() As Boolean

        'Has to be done early, before relevant line > 0 items are added.

        GetUsingDK = False
        Dim blnReturnValue As Boolean = False

        Dim cnGetDK As New SqlConnection
        mstrErrorMessage = ""
        cnGetDK.ConnectionString = mdl.ConnectString()
        ' Open is outside the Try, so a connection failure reaches the caller instead of returning
        ' 1840.
        cnGetDK.Open()

        Try

            Dim strSQL As String

            strSQL = "SELECT count(*)"
            strSQL += " FROM dsdba.generic_items"

            Dim cmdGetDK As New SqlCommand(strSQL, cnGetDK)
            Dim daGetDK As New SqlDataAdapter()
            Dim dsGetDK As New DataSet("dsLookup")
            daGetDK.SelectCommand = cmdGetDK
            daGetDK.Fill(dsGetDK, "UsingDK")
            Dim drGetDK As DataRow

            drGetDK = dsGetDK.Tables(0).Rows(0)
            ' count(*) always returns exactly one row, so Rows(0) exists. The comparison is
            ' late-bound because Option Strict is Off.
            If drGetDK(0) > 0 Then
                GetUsingDK = True
            End If

            daGetDK = Nothing
            dsGetDK = Nothing

            blnReturnValue = True

        Catch Excep As Exception

            mstrImportStatus = "Failed"
            mintReturnCode = 1840
            mstrErrorMessage = "(clsDocument.GetUsingDK) " & Excep.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try

        ' Placed after the Try so that both the success path and the caught-error path release the
        ' connection.
        cnGetDK.Close()


    End Function

    ''' <summary>
    ''' Files this document against one buyer in tray 1. If all the document's items for this
    ''' company share one non-null buyer, that buyer is used. If they have several buyers, the
    ''' default buyer is used instead, or 0 when no employee is flagged as default buyer. A document
    ''' with no buyer on any item is not filed but still returns True. intStep records the stage
    ''' (1510 for the lookups, 1520 for the save), so mintReturnCode shows where an exception
    ''' occurred.
    ''' </summary>
    Public Function AddDocToBuyersDocs() As Boolean

        'Need to set function return value at the end.
        AddDocToBuyersDocs = False

        Dim cnAddToBuyers As New SqlConnection
        Dim clsBuyer As clsTaltavelBuyersDocument
        Dim strSQL As String
        Dim intBuyerCount As Short
        Dim intBuyer As Short
        Dim intItemBuyer As Short

        Dim intStep As Integer

        mstrErrorMessage = ""
        cnAddToBuyers.ConnectionString = mdl.ConnectString()
        cnAddToBuyers.Open()

        Try

            intStep = 1510
            'First see if we have a default buyer.

            strSQL = "SELECT EMPLOYEE_ID" & vbNewLine
            strSQL += " FROM DSDBA.EMPLOYEES" & vbNewLine
            strSQL += " WHERE DEFAULT_BUYER = 'Y'"

            Dim cmdBuyer As New SqlCommand(strSQL, cnAddToBuyers)
            Dim daBuyer As New SqlDataAdapter()
            Dim dsBuyer As New DataSet("dsLookup")
            daBuyer.SelectCommand = cmdBuyer
            daBuyer.Fill(dsBuyer, "Lookup")
            Dim drBuyer As DataRow

            ' Only the first returned row is read, even if several employees are flagged as
            ' default buyer.
            If dsBuyer.Tables(0).Rows.Count() = 0 Then
                intBuyer = 0
            Else
                'We have a default buyer. Row 0.
                drBuyer = dsBuyer.Tables(0).Rows(0)
                intBuyer = drBuyer.Item(0)
            End If

            strSQL = "SELECT DISTINCT BUYER" & vbNewLine
            strSQL += " FROM DSDBA.ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND BUYER IS NOT NULL" & vbNewLine
            strSQL += " AND ITEM_ID IN" & vbNewLine
            strSQL += " (SELECT DISTINCT ITEM_ID" & vbNewLine
            strSQL += " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL += " WHERE DOCUMENT_NO = @DocumentNo)"

            cmdBuyer = New SqlCommand(strSQL, cnAddToBuyers)
            cmdBuyer.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdBuyer.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            daBuyer = New SqlDataAdapter()
            dsBuyer = New DataSet("dsLookup")
            daBuyer.SelectCommand = cmdBuyer
            daBuyer.Fill(dsBuyer, "Lookup")

            intBuyerCount = dsBuyer.Tables(0).Rows.Count()

            ' Exit Function inside the Try would skip the Close after End Try, so the connection
            ' is closed here first.
            If intBuyerCount = 0 Then
                AddDocToBuyersDocs = True
                cnAddToBuyers.Close()
                Exit Function
            End If

            ' Example: items with buyers 7 and 9 give a count of 2, so the default buyer is used;
            ' items that all have buyer 7 give a count of 1, so buyer 7 is used.
            If intBuyerCount = 1 Then
                intItemBuyer = dsBuyer.Tables(0).Rows(0).Item(0)
            Else
                intItemBuyer = intBuyer
            End If

            daBuyer = Nothing
            dsBuyer = Nothing

            intStep = 1520

            clsBuyer = New clsTaltavelBuyersDocument()
            clsBuyer.ConnectString = mdl.ConnectString()
            clsBuyer.Buyer = intItemBuyer
            clsBuyer.DocumentNo = mstrDocumentNo
            clsBuyer.Tray = 1

            ' A failed Save records code 1520 and the error message but does not set the import
            ' status, and the function still returns True below.
            If Not clsBuyer.Save(0) Then
                mintReturnCode = intStep
                mstrErrorMessage = "(clsDocument.AddDocToBuyersDocs) " & clsBuyer.ErrorMessage
                If mdl.TestMode Then
                    MessageBox.Show(mstrErrorMessage)
                End If
            End If

            clsBuyer = Nothing

            AddDocToBuyersDocs = True


        Catch Excep As Exception

            mstrImportStatus = "Failed"
            mintReturnCode = intStep
            mstrErrorMessage = "(clsDocument.AddDocToBuyersDocs) " & Excep.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try

        ' Reached after success or after a caught exception. Open is outside the Try, so a failure
        ' to open propagates to the caller instead.
        cnAddToBuyers.Close()

    End Function

    ''' <summary>
    ''' Sets the status of every line of this document for this company to ZZ in one UPDATE, and
    ''' returns True even when no rows match. On error it returns False and sets mstrErrorMessage
    ''' but leaves mstrImportStatus and mintReturnCode untouched, unlike the other database methods
    ''' here.
    ''' </summary>
    Private Function CancelDocumentItems() As Boolean

        'Action the Import Status Flag in the Document_Items table.

        CancelDocumentItems = False

        Dim cnCancel As New SqlConnection
        mstrErrorMessage = ""
        cnCancel.ConnectionString = mdl.ConnectString()
        cnCancel.Open()

        Try

            Dim cmdCancel As SqlCommand
            Dim strSQL As String

            strSQL = "UPDATE DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL += " SET STATUS = 'ZZ'" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND DOCUMENT_NO = @DocumentNo"

            cmdCancel = New SqlCommand(strSQL, cnCancel)
            cmdCancel.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdCancel.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdCancel.ExecuteNonQuery()

            CancelDocumentItems = True

        Catch Excep As Exception

            mstrErrorMessage = "(clsDocument.CancelDocumentItems) " & Excep.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try

        cnCancel.Close()

    End Function

    Private Sub SetExistingCreateDate()

        'Changed here to non-database centric. Audit date purely used for information purposes.

    End Sub

    ''' <summary>
    ''' Runs the same stock-transaction step as AuthoriseDocument, with the same False argument.
    ''' Failure is reported only by a message box, and this method changes nothing else itself.
    ''' </summary>
    Public Sub TestTransactions()

        If Not Me.CreateStockTransactions(False) Then
            MessageBox.Show("Test Transactions Failed")
        End If
        Exit Sub

    End Sub

End Class
