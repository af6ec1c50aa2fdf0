''' <summary>
''' The part of clsCommonForms that opens the comments dialogs of documents and their lines.
''' </summary>
Partial Public Class clsCommonForms

    ''' <summary>
    ''' Shows frmItemComments for a document line (or, with blnHeaderLevel, the document itself)
    ''' and returns True when the user pressed OK. With blnPopulateFromDocument the texts are read
    ''' from the database; otherwise strComments, strInternalComments and strReference are shown.
    ''' blnShowDIPD and blnShowFP add the package details and forward postings tabs;
    ''' blnDataIsReadOnly makes the boxes read-only. intLineNo, when above 0, names the line in the
    ''' caption, and blnCentreScreen centres the dialog on the screen instead of on its owner.
    ''' </summary>
    Public Shared Function ShowItemCommentsForm(ByVal dl As clsDatabaseLogon, _
                                                ByVal blnRequirementMode As Boolean, _
                                                ByVal blnCentreScreen As Boolean, _
                                                ByVal blnHeaderLevel As Boolean, _
                                                ByVal strItemID As String, _
                                                ByVal strDocumentNo As String, _
                                                ByVal intLineNo As Integer, _
                                                ByVal strComments As String, _
                                                ByVal strInternalComments As String, _
                                                ByVal strReference As String, _
                                                ByVal blnPopulateFromDocument As Boolean, _
                                                ByVal blnShowDIPD As Boolean, _
                                                ByVal blnShowFP As Boolean, _
                                                ByVal intReplicaItemSeq As Integer, _
                                                ByVal blnDataIsReadOnly As Boolean) As Boolean

        Dim blnOK As Boolean = False

        Using frm As New frmItemComments
            frm.DatabaseLogon = dl
            frm.RequirementMode = blnRequirementMode
            frm.HeaderLevel = blnHeaderLevel
            frm.ItemID = strItemID
            frm.DocumentNo = strDocumentNo
            frm.ReplicaItemSeq = intReplicaItemSeq
            frm.Comments = strComments
            frm.InternalComments = strInternalComments
            frm.Reference = strReference
            frm.PopulateFromDocument = blnPopulateFromDocument
            frm.ShowDIPD = blnShowDIPD
            frm.ShowFP = blnShowFP
            frm.DataIsReadOnly = blnDataIsReadOnly
            If intLineNo > 0 Then
                frm.FormCaption = "Comments for line " & intLineNo & " of " & strDocumentNo
            End If
            If blnCentreScreen Then
                frm.StartPosition = FormStartPosition.CenterScreen
            End If

            blnOK = (frm.ShowDialog() = DialogResult.OK)
        End Using

        Return blnOK

    End Function

    ''' <summary>
    ''' Shows the comments held apart from the document's header (DSDBA.DOCUMENT_COMMENTS, or
    ''' PCSDBA.D_REQUIREMENT_COMMENTS of intRequirementID with blnRequirementMode) in
    ''' frmDocumentCommentsViewer, a grid of type, date, user and comment. strCommentType names the
    ''' comment type in the caption; blnReadOnly keeps the grid read-only, and blnCentreScreen
    ''' centres the viewer on the screen.
    ''' </summary>
    Public Shared Sub ShowDocumentCommentsViewer(ByVal dl As clsDatabaseLogon, _
                                                 ByVal strDocumentNo As String, _
                                                 ByVal intRequirementID As Integer, _
                                                 ByVal blnRequirementMode As Boolean, _
                                                 ByVal blnReadOnly As Boolean, _
                                                 ByVal strCommentType As String, _
                                                 ByVal blnCentreScreen As Boolean)

        Using frm As New frmDocumentCommentsViewer
            frm.DatabaseLogon = dl
            frm.DocumentNo = strDocumentNo
            frm.RequirementID = intRequirementID
            frm.RequirementMode = blnRequirementMode
            frm.CommentType = strCommentType
            frm.DataIsReadOnly = blnReadOnly
            If blnCentreScreen Then
                frm.StartPosition = FormStartPosition.CenterScreen
            End If

            frm.ShowDialog()
        End Using

    End Sub

End Class
