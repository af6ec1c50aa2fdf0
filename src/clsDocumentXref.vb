Imports System.Data.SqlClient

''' <summary>
''' Cross references between documents in DSDBA.DOCUMENT_XREF. Documents that belong together share
''' a MATCH_NO: an order and its goods notes form one group, an invoice or credit note and the
''' documents it was raised from form another. Both members are Shared and each opens its own
''' connection from the logon.
''' </summary>
Public Class clsDocumentXref

    ''' <summary>
    ''' Records strDocumentNo against its parent cParent. A goods note (blnGoodsNote) joins the
    ''' parent's latest group, which is started when the parent has none. An invoice or credit note
    ''' starts a new group with its parent and with every further source document listed,
    ''' comma-separated, in strMultiSource. Nothing is written when there is no parent. The date is
    ''' the document's own and is held on DSDBA.DOCUMENTS, not here. False on a database error.
    ''' </summary>
    Public Shared Function SetDocumentXref(ByVal dl As clsDatabaseLogon, ByVal blnGoodsNote As Boolean, ByVal cParent As clsDocument,
                                           ByVal strDocType As String, ByVal strDocumentNo As String, ByVal dtDocDate As Date,
                                           ByVal strMultiSource As String) As Boolean

        Dim blnOK As Boolean = False
        Dim lngMatchNo As Long
        Dim objValue As Object

        If cParent Is Nothing OrElse cParent.DocumentNumber = "" Then
            Return True
        End If

        Dim cnXref As New SqlConnection
        cnXref.ConnectionString = dl.ConnectString
        cnXref.Open()

        Try
            If blnGoodsNote Then
                Dim cmdGroup As New SqlCommand("SELECT MAX(MATCH_NO) FROM DSDBA.DOCUMENT_XREF WHERE DOCUMENT_NO = @DocumentNo", cnXref)
                cmdGroup.Parameters.AddWithValue("@DocumentNo", cParent.DocumentNumber)
                objValue = cmdGroup.ExecuteScalar()
                If objValue Is Nothing OrElse IsDBNull(objValue) Then
                    lngMatchNo = NewMatchNo(cnXref)
                    AddToGroup(cnXref, lngMatchNo, cParent.DocumentNumber, cParent.DocumentType)
                Else
                    lngMatchNo = CLng(objValue)
                End If
            Else
                lngMatchNo = NewMatchNo(cnXref)
                AddToGroup(cnXref, lngMatchNo, cParent.DocumentNumber, cParent.DocumentType)
                If strMultiSource <> "" Then
                    For Each strSource As String In strMultiSource.Split(","c)
                        strSource = Trim(strSource)
                        If strSource <> "" AndAlso strSource <> cParent.DocumentNumber AndAlso strSource <> strDocumentNo Then
                            AddToGroup(cnXref, lngMatchNo, strSource, Nothing)
                        End If
                    Next
                End If
            End If

            AddToGroup(cnXref, lngMatchNo, strDocumentNo, strDocType)
            blnOK = True

        Catch ex As Exception
            If dl.TestMode Then
                MessageBox.Show("(clsDocumentXref.SetDocumentXref) " & ex.Message)
            End If
        End Try

        cnXref.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Documents related to strDocumentNo whose type is in strSearchList, written as a bracketed
    ''' list such as "('DS','SO')". Tables(0) holds document_no, document_type and
    ''' parent_document_no, one row per document; Nothing when there are none or on error.
    ''' By default the documents are those sharing a DOCUMENT_XREF group with strDocumentNo.
    ''' blnUseParents: instead, the documents strDocumentNo names as its parent (on the header or on
    ''' its lines). blnCheckChildren: also the documents that name strDocumentNo as their parent.
    ''' blnCheckItemChildren: also the documents with a line naming strDocumentNo as its parent.
    ''' Cancelled documents (ZZ) are left out unless blnIncludeCancelled.
    ''' </summary>
    Public Shared Function GetRelatedDocuments(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String, ByVal strSearchList As String,
                                               ByVal blnUseParents As Boolean, ByVal blnCheckChildren As Boolean,
                                               ByVal blnCheckItemChildren As Boolean, ByVal blnIncludeCancelled As Boolean) As DataSet

        Dim dsReturn As DataSet = Nothing
        Dim strSQL As String
        Dim strTypes() As String
        Dim intType As Integer

        Dim cnXref As New SqlConnection
        cnXref.ConnectionString = dl.ConnectString
        cnXref.Open()

        Try
            Dim cmdRelated As New SqlCommand
            cmdRelated.Connection = cnXref
            cmdRelated.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))

            strSQL = "SELECT D.DOCUMENT_NO AS document_no," & vbNewLine
            strSQL &= " D.DOCUMENT_TYPE AS document_type," & vbNewLine
            strSQL &= " D.PARENT_DOCUMENT_NO AS parent_document_no" & vbNewLine
            strSQL &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
            strSQL &= " WHERE D.DOCUMENT_NO <> @DocumentNo" & vbNewLine
            strSQL &= " AND D.DOCUMENT_NO IN (" & vbNewLine
            If blnUseParents Then
                strSQL &= " SELECT PARENT_DOCUMENT_NO FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
                strSQL &= " UNION SELECT PARENT_DOCUMENT_NO FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
            Else
                strSQL &= " SELECT X2.DOCUMENT_NO FROM DSDBA.DOCUMENT_XREF X1" & vbNewLine
                strSQL &= " INNER JOIN DSDBA.DOCUMENT_XREF X2 ON X2.MATCH_NO = X1.MATCH_NO" & vbNewLine
                strSQL &= " WHERE X1.DOCUMENT_NO = @DocumentNo" & vbNewLine
            End If
            If blnCheckChildren Then
                strSQL &= " UNION SELECT DOCUMENT_NO FROM DSDBA.DOCUMENTS WHERE PARENT_DOCUMENT_NO = @DocumentNo" & vbNewLine
            End If
            If blnCheckItemChildren Then
                strSQL &= " UNION SELECT DOCUMENT_NO FROM DSDBA.DOCUMENT_ITEMS WHERE PARENT_DOCUMENT_NO = @DocumentNo" & vbNewLine
            End If
            strSQL &= " )" & vbNewLine

            ' Each type of the list becomes a parameter: "('DS','SO')" gives @Type0 = DS, @Type1 = SO.
            strTypes = (strSearchList & "").Trim().TrimStart("("c).TrimEnd(")"c).Split(","c)
            strSQL &= " AND D.DOCUMENT_TYPE IN ("
            For intType = 0 To strTypes.Length - 1
                If intType > 0 Then strSQL &= ", "
                strSQL &= "@Type" & intType
                cmdRelated.Parameters.AddWithValue("@Type" & intType, strTypes(intType).Trim().Trim("'"c))
            Next
            strSQL &= ")" & vbNewLine
            If Not blnIncludeCancelled Then
                strSQL &= " AND D.STATUS <> 'ZZ'" & vbNewLine
            End If
            strSQL &= " ORDER BY D.DOCUMENT_NO"

            cmdRelated.CommandText = strSQL
            Dim daRelated As New SqlDataAdapter
            Dim dsRelated As New DataSet("dsLookup")
            daRelated.SelectCommand = cmdRelated
            daRelated.Fill(dsRelated, "Related")

            If dsRelated.Tables(0).Rows.Count > 0 Then
                dsReturn = dsRelated
            End If

            daRelated = Nothing

        Catch ex As Exception
            dsReturn = Nothing
            If dl.TestMode Then
                MessageBox.Show("(clsDocumentXref.GetRelatedDocuments) " & ex.Message)
            End If
        End Try

        cnXref.Close()

        Return dsReturn

    End Function

    ''' <summary>
    ''' One more than the highest group number in use, 1 for the first.
    ''' </summary>
    Private Shared Function NewMatchNo(ByVal cnXref As SqlConnection) As Long
        Dim cmdMatch As New SqlCommand("SELECT ISNULL(MAX(MATCH_NO),0) + 1 FROM DSDBA.DOCUMENT_XREF", cnXref)
        Return CLng(cmdMatch.ExecuteScalar())
    End Function

    ''' <summary>
    ''' Adds the document to the group unless it is already in it. With no type given, the type is
    ''' read from DSDBA.DOCUMENTS.
    ''' </summary>
    Private Shared Sub AddToGroup(ByVal cnXref As SqlConnection, ByVal lngMatchNo As Long, ByVal strDocumentNo As String, ByVal strDocType As String)
        Dim strSQL As String

        Dim cmdCheck As New SqlCommand("SELECT COUNT(*) FROM DSDBA.DOCUMENT_XREF WHERE MATCH_NO = @MatchNo AND DOCUMENT_NO = @DocumentNo", cnXref)
        cmdCheck.Parameters.AddWithValue("@MatchNo", lngMatchNo)
        cmdCheck.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        If CInt(cmdCheck.ExecuteScalar()) > 0 Then Exit Sub

        strSQL = "INSERT INTO DSDBA.DOCUMENT_XREF (MATCH_NO, DOCUMENT_NO, DOCUMENT_TYPE)" & vbNewLine
        If strDocType <> "" Then
            strSQL &= " VALUES (@MatchNo, @DocumentNo, @DocumentType)"
        Else
            strSQL &= " SELECT @MatchNo, DOCUMENT_NO, DOCUMENT_TYPE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @DocumentNo"
        End If

        Dim cmdAdd As New SqlCommand(strSQL, cnXref)
        cmdAdd.Parameters.AddWithValue("@MatchNo", lngMatchNo)
        cmdAdd.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        If strDocType <> "" Then cmdAdd.Parameters.AddWithValue("@DocumentType", strDocType)
        cmdAdd.ExecuteNonQuery()
    End Sub

End Class
