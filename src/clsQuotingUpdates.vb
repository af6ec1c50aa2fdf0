Imports System.IO
Imports System.Windows.Forms
Imports FenbeNix.Net

Public Class clsQuotingUpdates

  ''' <summary>
  ''' Runs in two passes. First, existing groups and attachments are checked against the disk and
  ''' marked "I" when gone. Then every subfolder and file is inserted or reactivated. Shows message
  ''' boxes, so it must run on the UI thread. Returns True when both passes finish, even if single
  ''' saves failed.
  ''' </summary>
  Public Shared Function UpdateQuotationAttachmentsFromFolder(ByVal gdl As clsDatabaseLogon, ByVal strRootFolder As String) As Boolean

    Dim blnReturn As Boolean = False

    ' A missing root folder stops the run before any database access and returns False.
    If ssFileServices.ssFolderExists(strRootFolder) = False Then

      MessageBox.Show("Sorry but folder " & strRootFolder & " doesn't exist!", gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return blnReturn

    End If

    Try

      Dim shtFiles As Integer = 0

      Dim intAttachmentGroupId As Integer
      Dim objAttachmentGroup As clsAttachmentGroup
      Dim objAttachment As clsAttachment

      '# Does PCSDBA.M_ATTACHMENT_GROUPS exist? If not, create a new group for each folder
      Dim strSQL As String = ""
      Dim strError As String = ""
      Dim rdoRows As DataSet
      Dim rdoRow As DataRow
      Dim rdoRows2 As DataSet
      Dim blnNoResults As Boolean = False

      strError = ""

      strSQL = "SELECT * FROM PCSDBA.M_ATTACHMENT_GROUPS"
      rdoRows = ssDatabaseServices.ssGetDataset(gdl, strError, strSQL, "", "", 0)
      ' Nothing with an empty error is treated as having no groups.
      If rdoRows Is Nothing Then
        If strError <> "" Then
          MessageBox.Show("Error finding existing attachment groups:" & vbNewLine & strError, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
          blnNoResults = True
        End If
      Else
        If rdoRows.Tables(0).Rows.Count = 0 Then blnNoResults = True
      End If

      ' With no groups the first pass is skipped, and the folder walk below creates them all.
      If blnNoResults Then

        '# No attachment groups, so add a new one for each folder

      Else

        ' The Short counter caps this pass at 32,767 rows. A larger count overflows CShort and
        ' ends the run in the Catch below.
        For shtGroup As Short = 0 To CShort(rdoRows.Tables(0).Rows.Count - 1)

          rdoRow = rdoRows.Tables(0).Rows(shtGroup)

          Dim strFolder As String = strRootFolder
          ' Adds the separator only once, so "C:\Root" and "C:\Root\" both give "C:\Root\Name".
          If Right(strFolder, 1) <> "\" Then strFolder &= "\"
          strFolder += rdoRow("DESCRIPTION")

          '#===================> ATTACHMENT GROUPS <======================

          intAttachmentGroupId = rdoRow("ATTACHMENT_GROUP_ID")

          ' ----------------------------------------------------
          ' Need to make sure that this job ID exists
          ' ----------------------------------------------------
          objAttachmentGroup = New clsAttachmentGroup()
          objAttachmentGroup.ConnectString = gdl.ConnectString
          objAttachmentGroup.AttachmentGroupId = intAttachmentGroupId
          objAttachmentGroup.Retrieve()

          '# Status
          If ssFileServices.ssFolderExists(strFolder) = False Then objAttachmentGroup.Status = "I" Else objAttachmentGroup.Status = "A"

          ' Every existing group gets 0 here. The folder walk overwrites it with the folder's
          ' position, so only groups it does not reach keep 0.
          objAttachmentGroup.DisplaySeq = 0

          ' ---------------------------------------------------------------------
          ' Call the save method of the object to save the record to the database
          ' ---------------------------------------------------------------------
          If objAttachmentGroup.Save() = 0 Then

            ' ------------------------------------------
            ' Yes, that this record was not saved in db.
            ' ------------------------------------------
            MessageBox.Show("Could not update attachment group " & rdoRow("DESCRIPTION") & ":" & vbNewLine & objAttachmentGroup.ErrorMessage, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

          End If

          objAttachmentGroup = Nothing

          '#=================> ATTACHMENTS <================================

          blnNoResults = False
          strError = ""

          '# Get all attachments for this group so we can loop to update them
          strSQL = "SELECT * FROM PCSDBA.M_ATTACHMENTS WHERE ATTACHMENT_GROUP_ID = " & intAttachmentGroupId
          rdoRows2 = ssDatabaseServices.ssGetDataset(gdl, strError, strSQL, "", "", 0)
          If rdoRows2 Is Nothing Then
            If strError <> "" Then
              MessageBox.Show("Error finding existing attachment groups:" & vbNewLine & strError, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
              ' A failed attachment query ends the whole run with False, leaving later groups and
              ' the folder walk undone.
              Return blnReturn
            Else
              blnNoResults = True
            End If
          Else
            If rdoRows2.Tables(0).Rows.Count = 0 Then blnNoResults = True
          End If

          If blnNoResults Then

            '# No attachments for this group, so add new ones

          Else

            If rdoRows2 IsNot Nothing Then

              For shtAttachment As Short = 0 To CShort(rdoRows2.Tables(0).Rows.Count - 1)

                Dim rdoRow2 As DataRow = rdoRows2.Tables(0).Rows(shtAttachment)

                ' Only files missing at their stored full path are touched here. Files still
                ' present are handled by the folder walk.
                Dim strFile As String = rdoRow2("FILE_PATH")
                Dim intAttachmentId As Integer = rdoRow2("ATTACHMENT_ID")

                If ssFileServices.ssFileExists(strFile) = False Then

                  ' ----------------------------------------------------
                  ' Need to make sure that this job ID exists
                  ' ----------------------------------------------------
                  objAttachment = New clsAttachment()
                  objAttachment.ConnectString = gdl.ConnectString
                  objAttachment.AttachmentId = intAttachmentId
                  ' Retrieve supplies Description and FilePath, which Save requires. If it finds
                  ' no row, they stay empty and Save fails with a message.
                  objAttachment.Retrieve()

                  '# Status
                  objAttachment.Status = "I"

                  ' ---------------------------------------------------------------------
                  ' Call the save method of the object to save the record to the database
                  ' ---------------------------------------------------------------------
                  If objAttachment.Save() = 0 Then

                    ' ------------------------------------------
                    ' Yes, that this record was not saved in db.
                    ' ------------------------------------------
                    MessageBox.Show("Could not update attachment " & rdoRow2("DESCRIPTION") & ":" & vbNewLine & objAttachment.ErrorMessage, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                  End If

                  objAttachment = Nothing

                End If

              Next

            End If

          End If

        Next

        rdoRows = Nothing
        rdoRows2 = Nothing

      End If

      '#===================> ATTACHMENT GROUPS <======================

      '#===================> ATTACHMENTS <======================

      Dim di As New IO.DirectoryInfo(strRootFolder)
      ' Groups are numbered 1, 2, 3 in the order GetDirectories returns the folders. That order is
      ' not guaranteed to be alphabetical.
      Dim intLinkOrder As Integer = 0

      For Each fdir As DirectoryInfo In di.GetDirectories

        '#===================> ATTACHMENT GROUPS <======================

        intLinkOrder += 1

        objAttachmentGroup = New clsAttachmentGroup()
        objAttachmentGroup.ConnectString = gdl.ConnectString
        objAttachmentGroup.Description = fdir.Name

        ' ----------------------------------------------------
        ' Does the group exist?
        ' ----------------------------------------------------
        If objAttachmentGroup.RetrieveFromDescription() = False Then

          '# Set the display sequence to that given
          objAttachmentGroup.DisplaySeq = 0
          objAttachmentGroup.Status = "A"
          objAttachmentGroup.DisplaySeq = intLinkOrder

          ' ------------------------------------
          ' No, this is record a new one. Insert
          ' ------------------------------------
          If objAttachmentGroup.Save() = 0 Then

            ' ------------------------------------------
            ' Yes, that this record was not saved in db.
            ' ------------------------------------------
            MessageBox.Show("Could not add folder " & fdir.Name & " as an attachment group:" & vbNewLine & objAttachmentGroup.ErrorMessage, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Without a saved group there is no group id for its files, so this folder's files are
            ' skipped.
            Continue For

          End If

        Else

          '# Set the display sequence to that given
          objAttachmentGroup.DisplaySeq = intLinkOrder
          ' A failed update of an existing group is reported, and its files are still
          ' processed under its id.
          If objAttachmentGroup.Save() = 0 Then

            MessageBox.Show("Could not update attachment group " & fdir.Name & ":" & vbNewLine & objAttachmentGroup.ErrorMessage, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

          End If

        End If

        intAttachmentGroupId = objAttachmentGroup.AttachmentGroupId
        objAttachmentGroup = Nothing

        '#=================> ATTACHMENTS <=====================

        For Each fi As FileInfo In fdir.GetFiles

          shtFiles += 1

          Dim strFile As String = ssFileServices.ssFileName(fi.FullName, False)

          objAttachment = New clsAttachment
          objAttachment.ConnectString = gdl.ConnectString
          objAttachment.AttachmentGroupId = intAttachmentGroupId
          objAttachment.Description = strFile

          ' ----------------------------------------------------
          ' Does the record exist?
          ' ----------------------------------------------------
          If objAttachment.RetrieveFromGroupAndDescription() = False Then

          End If

          ' Whether or not a row was found, the file is marked active with its current path. A
          ' found row carries its AttachmentId, so Save updates it and reactivates a file marked
          ' "I" above. Otherwise AttachmentId is 0 and Save inserts.
          objAttachment.Status = "A"
          objAttachment.FilePath = fi.FullName

          ' ------------------------------------
          ' No, this is record a new one. Insert
          ' ------------------------------------
          If objAttachment.Save() = 0 Then

            ' ------------------------------------------
            ' Yes, that this record was not saved in db.
            ' ------------------------------------------
            MessageBox.Show("Could not add file " & fi.Name & " as an attachment:" & vbNewLine & objAttachment.ErrorMessage, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

          Else

          End If

        Next

      Next

      objAttachmentGroup = Nothing
      objAttachment = Nothing

      blnReturn = True
      MessageBox.Show("Refresh complete across " & intLinkOrder & " sub-folders.", gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

    Catch ex As Exception

      ' Attachment rows saved before the error stay saved, because each Save commits on its own
      ' connection.
      MessageBox.Show("Error refreshing attachments:" & vbNewLine & ex.Message, gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

    End Try

    Return blnReturn

  End Function

End Class
