' Loads active attachment groups and their active attachments from SQL Server into a three-level
' tree: a fixed root, one node per group, and one node per attachment. Users mark attachments by
' painting their nodes light green. PopulateTree must run first, because the other public methods
' walk tvItems.Nodes(0) and the group and attachment levels beneath it. Each attachment node's Tag
' holds ID, code and description joined by "|", and the selection handlers split it into the
' fields the read-only properties return. SetSelections, ClearSelections, double-click and the
' context menu set or clear marks, and GetSelectedAttachments collects the marked IDs.
Imports FenbeNix.Net

Public Class ucAttachmentTree

    Private mblnExpandRoot As Boolean
    Private mblnExpandAll As Boolean
    Private mblnSortAlpha As Boolean
    Private mstrGroupNameFilter As String

    ''' <summary>
    ''' Details of the last selected node, filled by AfterSelect and DoubleClick; an attachment ID
    ''' of "0" means the selected node is the root or a group.
    ''' </summary>
    Private mstrAttachmentID As String
    Private mstrAttachmentCode As String
    Private mstrAttachmentDescription As String
    Private mintGroupID As Integer
    Private mstrGroupName As String
    ''' <summary>
    ''' Reset to Nothing on every AfterSelect and set only for attachment nodes, so the context-menu
    ''' handlers touch it only after checking the ID is above zero.
    ''' </summary>
    Private mndSelectedNode As TreeNode

    ''' <summary>
    ''' Kept from PopulateTree; SelectItemInTree reads TestMode from it when reporting errors.
    ''' </summary>
    Private mdl As clsDatabaseLogon

    Public Delegate Sub ItemSelectedEventHandler()
    ''' <summary>
    ''' Raised after every AfterSelect, whatever the node's level; handlers read AttachmentID to
    ''' tell an attachment from a group or the root.
    ''' </summary>
    Public Event ItemSelected As ItemSelectedEventHandler

    Private Sub ucAttachmentTree_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from one joined query ordered by group display sequence, then attachment
    ''' description, so each group's rows arrive together. The connection is opened before the Try,
    ''' so a failing Open reaches the caller. A failing query or fill is swallowed instead, leaving
    ''' the tree cleared.
    ''' </summary>
    Public Sub PopulateTree(dl As clsDatabaseLogon)
        Dim cnn As New SqlClient.SqlConnection
        Dim sSQL As String
        Dim intIndex As Integer
        Dim dadTemp As SqlClient.SqlDataAdapter
        Dim dsTemp As DataSet
        Dim drSelected As DataRow
        Dim ndRoot, ndSubRoot, ndTag As TreeNode
        Dim strLastGroup, strGroup As String
        Dim strTag(2) As String
        Dim strAttachmentID As String
        Dim strAttachmentDescription As String
        Dim strTest As String = ssStrings.ssUserCancelledString

        With Me.tvItems
            mdl = dl
            cnn.ConnectionString = mdl.ConnectString
            cnn.Open()
            Try

                sSQL = "SELECT 1 AS GROUP_LEVEL," & vbCrLf
                sSQL += " AG.ATTACHMENT_GROUP_ID," & vbCrLf
                sSQL += " AG.DESCRIPTION AS GROUP_DESCRIPTION," & vbCrLf
                sSQL += " A.ATTACHMENT_ID," & vbCrLf
                sSQL += " A.DESCRIPTION AS ATTACHMENT_DESCRIPTION" & vbCrLf
                sSQL += " FROM PCSDBA.M_ATTACHMENT_GROUPS AG" & vbCrLf
                sSQL += " INNER JOIN PCSDBA.M_ATTACHMENTS A" & vbCrLf
                sSQL += " ON AG.ATTACHMENT_GROUP_ID = A.ATTACHMENT_GROUP_ID" & vbCrLf
                sSQL += " WHERE AG.STATUS = 'A'" & vbCrLf
                sSQL += " AND A.STATUS = 'A'" & vbCrLf
                sSQL += " ORDER BY AG.DISPLAY_SEQ," & vbCrLf
                sSQL += " A.DESCRIPTION"

                Dim cmdTemp As New SqlClient.SqlCommand(sSQL, cnn)
                dadTemp = New SqlClient.SqlDataAdapter
                dsTemp = New DataSet("dsLookup")
                dadTemp.SelectCommand = cmdTemp
                dadTemp.Fill(dsTemp, "Lookup")
                .Nodes.Clear()
                ' Seeding the previous-group value with a string no group is expected to have
                ' makes the first row create a group node.
                strLastGroup = "JaneXSample"
                strGroup = ""
                ndRoot = New TreeNode
                ndSubRoot = New TreeNode
                ndRoot = .Nodes.Add("Attachments", "Attachments", 0, 0)
                ' An empty Tag has no "|", so AfterSelect treats the root as a non-attachment.
                ndRoot.Tag = ""
                For intIndex = 0 To dsTemp.Tables(0).Rows.Count - 1
                    drSelected = dsTemp.Tables(0).Rows(intIndex)

                    strAttachmentID = drSelected("ATTACHMENT_ID")
                    strAttachmentDescription = drSelected("ATTACHMENT_DESCRIPTION")
                    strGroup = drSelected("GROUP_DESCRIPTION")
                    ' A new group node starts only when the description differs from the previous
                    ' row's. For rows (A,x), (A,y), (B,z), group A gets x and y, then B gets z.
                    If strGroup <> strLastGroup Then
                        ndSubRoot = ndRoot.Nodes.Add(strGroup, strGroup, 1, 2)
                        ' A group's Tag holds its ID with no "|", so the selection handlers treat
                        ' groups as non-attachments.
                        ndSubRoot.Tag = drSelected("ATTACHMENT_GROUP_ID")
                    End If
                    ndTag = ndSubRoot.Nodes.Add(strAttachmentDescription, strAttachmentDescription, 3, 4)
                    ' The code slot is always empty here. The three parts are read back by
                    ' ssSplitStringOnChar at indexes 0, 1 and 2, so AttachmentCode comes out
                    ' empty.
                    strTag(0) = drSelected("ATTACHMENT_ID")
                    strTag(1) = ""
                    strTag(2) = drSelected("ATTACHMENT_DESCRIPTION")
                    ndTag.Tag = ssArrays.ssConcatenateWithChar(strTag, "|")

                    strLastGroup = strGroup
                    strTest = strAttachmentID
                Next

                ' Only the root sits in the top-level collection, so this loop expands just the
                ' root; setting SelectedNode fires AfterSelect and so ItemSelected.
                For Each nodExpand As TreeNode In .Nodes
                    .SelectedNode = nodExpand
                    nodExpand.Expand()
                Next

                .SelectedNode = ndRoot
                ndRoot.Expand()


                dadTemp = Nothing
                dsTemp = Nothing
            Catch ex As Exception
            End Try
            cnn.Close()
        End With
    End Sub

    ''' <summary>
    ''' Matches exact node text depth-first, starting at the group level; the root itself is never
    ''' compared. The first match wins, so a group sharing text with an attachment is chosen before
    ''' the attachment. The third and fourth levels stay empty with the tree PopulateTree builds.
    ''' </summary>
    Public Sub SelectItemInTree(strItem As String)
        Try
            For Each nodTopLevel As TreeNode In tvItems.Nodes(0).Nodes
                Dim strTest = nodTopLevel.Text
                If strTest = strItem Then
                    tvItems.SelectedNode = nodTopLevel
                    tvItems.Select()
                    tvItems.Focus()
                    Exit Sub
                Else
                    For Each nodSecondLevel As TreeNode In nodTopLevel.Nodes
                        strTest = nodSecondLevel.Text
                        If strTest = strItem Then
                            tvItems.SelectedNode = nodSecondLevel
                            tvItems.Select()
                            tvItems.Focus()
                            Exit Sub
                        End If
                        For Each nodThirdLevel As TreeNode In nodSecondLevel.Nodes
                            strTest = nodThirdLevel.Text
                            If strTest = strItem Then
                                tvItems.SelectedNode = nodThirdLevel
                                tvItems.Select()
                                tvItems.Focus()
                                Exit Sub
                            End If
                            For Each nodFourthLevel As TreeNode In nodThirdLevel.Nodes
                                strTest = nodFourthLevel.Text
                                If strTest = strItem Then
                                    tvItems.SelectedNode = nodFourthLevel
                                    tvItems.Select()
                                    tvItems.Focus()
                                    Exit Sub
                                End If
                            Next
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
            ' The error is shown only in test mode; otherwise a failed search does nothing.
            If mdl.TestMode Then
                MessageBox.Show("Error selecting item in tree!" & vbCrLf & ex.Message, mdl.AppAndVersion(2),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' From the root, Parent is Nothing, which clears the selection; with nothing selected, the
    ''' exception is swallowed.
    ''' </summary>
    Public Sub SelectItemParentInTree()
        Dim nodSelected As TreeNode
        Try
            nodSelected = tvItems.SelectedNode
            tvItems.SelectedNode = nodSelected.Parent
        Catch ex As Exception

        End Try

    End Sub

    Public Sub SelectRootOfTree()
        Try
            Dim nodSelected As TreeNode = tvItems.Nodes(0)
            tvItems.SelectedNode = nodSelected
            tvItems.Select()
            tvItems.Focus()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Collapsing everything first and then expanding the root leaves only the group list visible.
    ''' </summary>
    Public Sub CollapseAndSelectRootOfTree()
        Try
            tvItems.CollapseAll()
            Dim nodSelected As TreeNode = tvItems.Nodes(0)
            tvItems.SelectedNode = nodSelected
            nodSelected.Expand()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Element 0 is preset to 0 and is overwritten by the first marked node, because intIndex
    ''' starts at -1. Marked IDs 5 and 9 give {5, 9}, while no marks give {0}, so callers must read
    ''' a lone 0 as no selection.
    ''' </summary>
    Public Function GetSelectedAttachments() As Integer()
        Dim intIndex As Integer = -1
        Dim intAttachmentIDS() As Integer

        ReDim Preserve intAttachmentIDS(0)
        intAttachmentIDS(0) = 0
        Dim ndRoot As TreeNode = tvItems.Nodes(0)

        For Each ndL1 As TreeNode In ndRoot.Nodes
            For Each ndL2 As TreeNode In ndL1.Nodes
                If ndL2.BackColor = Color.LightGreen Then
                    intIndex += 1
                    ReDim Preserve intAttachmentIDS(intIndex)
                    ' Index 0 of the Tag is the attachment ID, converted implicitly to Integer.
                    intAttachmentIDS(intIndex) = ssArrays.ssSplitStringOnChar(ndL2.Tag, "|", 0, False)
                End If
            Next
        Next


        Return intAttachmentIDS
    End Function

    ''' <summary>
    ''' For each data row, scans every attachment node and marks those whose Tag ID equals
    ''' ATTACHMENT_ID. Existing marks are never cleared here, so call ClearSelections first when
    ''' reloading. Returns True only if the scan finishes; an exception (for example, an empty tree)
    ''' returns False and keeps any marks already applied.
    ''' </summary>
    Public Function SetSelections(dsTemp As DataSet) As Boolean
        Dim intIndex As Integer = -1
        Dim drSelected As DataRow
        ' Counts matches; it is only used to decide whether to expand the whole tree.
        Dim shtCounter As Int16 = -1

        Try
            Dim nodRoot As TreeNode = tvItems.Nodes(0)
            For intIndex = 0 To dsTemp.Tables(0).Rows.Count - 1
                drSelected = dsTemp.Tables(0).Rows(intIndex)

                For Each nodLevel1 As TreeNode In nodRoot.Nodes
                    For Each nodLevel2 As TreeNode In nodLevel1.Nodes
                        If ssArrays.ssSplitStringOnChar(nodLevel2.Tag, "|", 0, False) = drSelected("ATTACHMENT_ID") Then
                            shtCounter += 1
                            nodLevel2.BackColor = Color.LightGreen
                        End If
                    Next
                Next

            Next
            'If we found at least 1 Attachment expand All the nodes
            If shtCounter > -1 Then tvItems.ExpandAll()
            SetSelections = True

        Catch ex As Exception

        End Try
    End Function

    ' New Sub for clearing Selections if this case is reopened
    Public Sub ClearSelections()
        ' Window colour is what GetSelectedAttachments reads as unmarked. With no Try here,
        ' calling this before PopulateTree throws.
        For Each nodGroup As TreeNode In tvItems.Nodes(0).Nodes
            For Each nodAttachment As TreeNode In nodGroup.Nodes
                nodAttachment.BackColor = Color.FromKnownColor(KnownColor.Window)
            Next
        Next
    End Sub

    Private Sub tvItems_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvItems.NodeMouseDoubleClick

    End Sub

    ''' <summary>
    ''' A "|" in the Tag identifies an attachment, and the group ID is then set to -2 instead of
    ''' read from the parent's Tag. For the root or a group, only the ID, code and description are
    ''' reset, so GroupID and GroupName keep their earlier values.
    ''' </summary>
    Private Sub tvItems_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvItems.AfterSelect

        mndSelectedNode = Nothing
        If InStr(e.Node.Tag, "|") > 0 Then
            mintGroupID = -2
            mstrGroupName = e.Node.Parent.Text
            mndSelectedNode = e.Node
            mstrAttachmentID = ssArrays.ssSplitStringOnChar(e.Node.Tag, "|", 0, False)
            mstrAttachmentCode = ssArrays.ssSplitStringOnChar(e.Node.Tag, "|", 1, False)
            mstrAttachmentDescription = ssArrays.ssSplitStringOnChar(e.Node.Tag, "|", 2, False)
        Else
            mstrAttachmentID = "0"
            mstrAttachmentCode = ""
            mstrAttachmentDescription = ""
        End If

        RaiseEvent ItemSelected()

    End Sub

    ''' <summary>
    ''' Keeps one branch open per level by collapsing the expanded node's siblings, then selects it,
    ''' which fires AfterSelect. For the root, Parent is Nothing, so the loop throws and the
    ''' exception is swallowed before the root is selected.
    ''' </summary>
    Private Sub tvItems_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles tvItems.AfterExpand
        Dim ndActive As TreeNode

        Try
            For Each ndActive In e.Node.Parent.Nodes
                If ndActive IsNot e.Node Then
                    ndActive.Collapse()
                End If
            Next
            tvItems.SelectedNode = e.Node

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Repeats the AfterSelect parsing without raising ItemSelected, then toggles the green mark.
    ''' </summary>
    Private Sub tvItems_DoubleClick(sender As Object, e As EventArgs) Handles tvItems.DoubleClick

        Dim nodSelected As TreeNode

        If tvItems.SelectedNode Is Nothing Then
            Exit Sub
        End If

        nodSelected = tvItems.SelectedNode

        If InStr(nodSelected.Tag, "|") > 0 Then
            mintGroupID = -2
            mstrGroupName = nodSelected.Parent.Text
            mndSelectedNode = nodSelected
            mstrAttachmentID = ssArrays.ssSplitStringOnChar(nodSelected.Tag, "|", 0, False)
            mstrAttachmentCode = ssArrays.ssSplitStringOnChar(nodSelected.Tag, "|", 1, False)
            mstrAttachmentDescription = ssArrays.ssSplitStringOnChar(nodSelected.Tag, "|", 2, False)
        Else
            mstrAttachmentID = "0"
            mstrAttachmentCode = ""
            mstrAttachmentDescription = ""
        End If

        ' Root and group nodes leave the ID at "0", so only attachments are toggled.
        If CDbl(mstrAttachmentID) > 0 Then
            If mndSelectedNode.BackColor = Color.LightGreen Then
                mndSelectedNode.BackColor = Color.FromKnownColor(KnownColor.Window)
            Else
                mndSelectedNode.BackColor = Color.LightGreen
            End If

        End If

    End Sub

    ''' <summary>
    ''' Acts on the attachment last remembered by AfterSelect or DoubleClick; the "0" ID of a group
    ''' or the root skips it.
    ''' </summary>
    Private Sub cmsAttachmentsAddThisAttachment_Click(sender As Object, e As EventArgs) Handles cmsAttachmentsAddThisAttachment.Click

        If CDbl(mstrAttachmentID) > 0 Then
            mndSelectedNode.BackColor = Color.LightGreen
        End If

    End Sub

    Private Sub cmsAttachmentsRemoveThisAttachment_Click(sender As Object, e As EventArgs) Handles cmsAttachmentsRemoveThisAttachment.Click

        If CDbl(mstrAttachmentID) > 0 Then
            mndSelectedNode.BackColor = Color.FromKnownColor(KnownColor.Window)
        End If

    End Sub

    Private Sub cmsAttachmentsCollapseAll_Click(sender As Object, e As EventArgs) Handles cmsAttachmentsCollapseAll.Click

        tvItems.CollapseAll()

    End Sub

#Region "Properties"
    Public Property ExpandRoot As Boolean
        Get
            Return mblnExpandRoot
        End Get
        Set(ByVal value As Boolean)
            mblnExpandRoot = value
        End Set
    End Property

    Public Property ExpandAll As Boolean
        Get
            Return mblnExpandAll
        End Get
        Set(ByVal value As Boolean)
            mblnExpandAll = value
        End Set
    End Property

    Public Property SortAlpha As Boolean
        Get
            Return mblnSortAlpha
        End Get
        Set(ByVal value As Boolean)
            mblnSortAlpha = value
        End Set
    End Property

    Public Property GroupNameFilter As String
        Get
            Return mstrGroupNameFilter
        End Get
        Set(ByVal value As String)
            mstrGroupNameFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Splits the selected node's Tag by "|"; for attachments, indexes 0 to 2 give ID, code and
    ''' description. It throws when nothing is selected.
    ''' </summary>
    Default Public ReadOnly Property ItemTag(index As Int16) As String
        Get
            Return ssArrays.ssSplitStringOnChar(tvItems.SelectedNode.Tag, "|", index, False)
        End Get
    End Property

    Public ReadOnly Property AttachmentID As String
        Get
            Return mstrAttachmentID
        End Get
    End Property

    Public ReadOnly Property AttachmentCode As String
        Get
            Return mstrAttachmentCode
        End Get
    End Property

    Public ReadOnly Property AttachmentDescription As String
        Get
            Return mstrAttachmentDescription
        End Get
    End Property

    ''' <summary>
    ''' -2 after any attachment selection; otherwise 0, the Integer default, until one occurs.
    ''' </summary>
    Public ReadOnly Property GroupID As Integer
        Get
            Return mintGroupID
        End Get
    End Property

    Public ReadOnly Property GroupName As String
        Get
            Return mstrGroupName
        End Get
    End Property

#End Region

End Class
