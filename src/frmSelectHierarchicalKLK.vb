Imports System
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Dialog showing one key list as a tree: a root node, first-level folders, their subfolders, and
''' items under either folder level. Only nodes tagged "Item" can be returned, by their KEYLISTKEY.
''' </summary>
Public Class frmSelectHierarchicalKLK

    Private mdl As FenbeNix.Common.clsDatabaseLogon
    Private mstrKeyList As String
    Private mstrExistingSelection As String
    Private mstrReturnKeyListKey As String

    ''' <summary>
    ''' The reset comes before PopulateTree and the preselection, because selecting a node in the
    ''' tree sets the return value through AfterSelect.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Preset the return value to avoid unexpected results.
        mstrReturnKeyListKey = ""
        PopulateTree()
        If mstrExistingSelection <> "" Then
            Me.SelectItemInTree(mstrExistingSelection)
        End If

    End Sub

    ''' <summary>
    ''' On OK the return value is whatever AfterSelect last set, so it can still be "" if a folder
    ''' was selected.
    ''' </summary>
    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then

            ' The user clicked Cancel
            mstrReturnKeyListKey = "CANX"

        End If

        ' The DialogResult is only set to OK by user action.
        If Me.DialogResult = System.Windows.Forms.DialogResult.None Then

            ' The user closed the form without clicking OK or Cancel
            mstrReturnKeyListKey = "CANX"

        End If

    End Sub

    Private Sub tvKeyListKeys_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvKeyListKeys.AfterSelect

        ' An item has been selected.  Alert program layer.
        If e.Node.Tag = "Item" Then
            ' The node Name is the KEYLISTKEY passed as the key when the node was added.
            mstrReturnKeyListKey = e.Node.Name
        Else
            ' Any other nodes should be ignored.
            mstrReturnKeyListKey = ""
        End If

    End Sub

    Private Sub PopulateTree()

        ' Changed to call on SQL Server rather than MS Access

        'Declare and set up temporary database connection.
        Dim objTempSQLConnection As New SqlConnection
        ' DatabaseLogon must be set before the form loads.
        objTempSQLConnection.ConnectionString = mdl.ConnectString

        ' open the database connection
        objTempSQLConnection.Open()

        ' The connection is opened outside this Try, so a connection failure reaches the caller.
        ' Any later failure is reported here, and the tree keeps whatever nodes were already added.
        Try

            ' Declare variables to store record source
            Dim strSQLstring As String
            Dim nodX As TreeNode
            Dim nodY As TreeNode
            Dim nodZ As TreeNode
            Dim nodItem As TreeNode
            Dim i As Integer
            Dim j As Integer
            Dim K As Integer

            ' Open the records you want into ADO recordset from SQL Server database
            strSQLstring = "SELECT ID," & vbNewLine
            strSQLstring = strSQLstring & " ISNULL(PARENT_NODE_ID,0) AS PARENT_NODE_ID," & vbNewLine
            strSQLstring = strSQLstring & " FOLDER," & vbNewLine
            strSQLstring = strSQLstring & " KEYLISTKEY," & vbNewLine
            strSQLstring = strSQLstring & " TITLE" & vbNewLine
            strSQLstring = strSQLstring & " FROM SQSDBA.D_KEYLISTKEY KLK" & vbNewLine
            strSQLstring = strSQLstring & " WHERE KLK.KEYLIST = @KeyList" & vbNewLine

            ' only get first level folders here
            strSQLstring = strSQLstring & " AND FOLDER = 1" & vbNewLine
            ' A first-level folder is one with no parent.
            strSQLstring = strSQLstring & " AND PARENT_NODE_ID IS NULL" & vbNewLine

            ' Sort by KeyListKey column
            strSQLstring = strSQLstring & " ORDER BY KEYLISTKEY"

            Dim cmdDB As New SqlCommand(strSQLstring, objTempSQLConnection)
            ' Nothing is sent as an empty string so the parameter always has a value.
            cmdDB.Parameters.AddWithValue("@KeyList", If(mstrKeyList, ""))
            Dim daDB As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")

            ' Open adapter with details from SQL command
            daDB.SelectCommand = cmdDB

            ' Fill the dataset with the records
            daDB.Fill(dsLookup, "Lookup")

            ' populate tree
            tvKeyListKeys.Nodes().Clear()

            ' add top level node
            nodX = tvKeyListKeys.Nodes().Add(mstrKeyList, mstrKeyList, 0, 0)
            ' This must stay the only root node, because SelectItemInTree searches from Nodes(0).
            ' It is tagged Group so that selecting it clears the return value.
            nodX.Tag = "Group"

            ' Start a loop
            For i = 0 To dsLookup.Tables(0).Rows().Count() - 1

                ' Add folder line to list.
                nodY = nodX.Nodes().Add(dsLookup.Tables(0).Rows(i)("KEYLISTKEY"), dsLookup.Tables(0).Rows(i)("TITLE"), 1, 2)
                ' Folders use image 1, and image 2 when selected.
                nodY.Tag = "Group"

                ' now get sub level folders
                strSQLstring = "SELECT ID," & vbNewLine
                strSQLstring = strSQLstring & " ISNULL(PARENT_NODE_ID,0) AS PARENT_NODE_ID," & vbNewLine
                strSQLstring = strSQLstring & " FOLDER," & vbNewLine
                strSQLstring = strSQLstring & " KEYLISTKEY," & vbNewLine
                strSQLstring = strSQLstring & " TITLE" & vbNewLine
                strSQLstring = strSQLstring & " FROM SQSDBA.D_KEYLISTKEY KLK" & vbNewLine
                strSQLstring = strSQLstring & " WHERE KLK.KEYLIST = @KeyList" & vbNewLine

                ' should be folders
                strSQLstring = strSQLstring & " AND FOLDER = 1" & vbNewLine

                ' set parent node id equal to folder id
                strSQLstring = strSQLstring & " AND PARENT_NODE_ID = " & dsLookup.Tables(0).Rows(i)("ID") & "" & vbNewLine

                strSQLstring = strSQLstring & " ORDER BY KEYLISTKEY"

                ' Fill leaves an already open connection open, so every level reuses this one
                ' connection with one query per folder.
                Dim cmdDB2 As New SqlCommand(strSQLstring, objTempSQLConnection)
                cmdDB2.Parameters.AddWithValue("@KeyList", If(mstrKeyList, ""))
                Dim daDB2 As New SqlDataAdapter
                Dim dsLookup2 As New DataSet("dsLookup2")

                ' Open adapter with details from SQL command
                daDB2.SelectCommand = cmdDB2

                ' Fill the dataset with the records
                daDB2.Fill(dsLookup2, "Lookup2")

                ' add subfolders
                For j = 0 To dsLookup2.Tables(0).Rows().Count() - 1

                    ' Add folder line to list.
                    nodZ = nodY.Nodes().Add(dsLookup2.Tables(0).Rows(j)("KEYLISTKEY"), dsLookup2.Tables(0).Rows(j)("TITLE"), 1, 2)
                    ' Second-level folder. The tree is never built deeper than the items below it.
                    nodZ.Tag = "Group"

                    ' now get the items in this folder
                    strSQLstring = "SELECT ID," & vbNewLine
                    strSQLstring = strSQLstring & " ISNULL(PARENT_NODE_ID,0) AS PARENT_NODE_ID," & vbNewLine
                    strSQLstring = strSQLstring & " FOLDER," & vbNewLine
                    strSQLstring = strSQLstring & " KEYLISTKEY," & vbNewLine
                    strSQLstring = strSQLstring & " TITLE" & vbNewLine
                    strSQLstring = strSQLstring & " FROM SQSDBA.D_KEYLISTKEY KLK" & vbNewLine
                    strSQLstring = strSQLstring & " WHERE KLK.KEYLIST = @KeyList" & vbNewLine

                    ' should NOT be folders
                    strSQLstring = strSQLstring & " AND FOLDER = 0" & vbNewLine

                    ' set parent node id equal to folder id
                    strSQLstring = strSQLstring & " AND PARENT_NODE_ID = " & dsLookup2.Tables(0).Rows(j)("ID") & "" & vbNewLine

                    strSQLstring = strSQLstring & " ORDER BY KEYLISTKEY"

                    ' Items inside a subfolder.
                    Dim cmdDB3 As New SqlCommand(strSQLstring, objTempSQLConnection)
                    cmdDB3.Parameters.AddWithValue("@KeyList", If(mstrKeyList, ""))
                    Dim daDB3 As New SqlDataAdapter
                    Dim dsLookup3 As New DataSet("dsLookup3")

                    ' Open adapter with details from SQL command
                    daDB3.SelectCommand = cmdDB3

                    ' Fill the dataset with the records
                    daDB3.Fill(dsLookup3, "Lookup3")

                    'final folders
                    For K = 0 To dsLookup3.Tables(0).Rows().Count() - 1

                        ' add an item to the list
                        nodItem = nodZ.Nodes().Add(dsLookup3.Tables(0).Rows(K)("KEYLISTKEY"), dsLookup3.Tables(0).Rows(K)("TITLE"), 3, 3)
                        ' Only nodes tagged Item set ReturnKeyListKey when selected.
                        nodItem.Tag = "Item"

                    Next

                Next


                ' now get the items in this folder
                strSQLstring = "SELECT ID," & vbNewLine
                strSQLstring = strSQLstring & " ISNULL(PARENT_NODE_ID,0) AS PARENT_NODE_ID," & vbNewLine
                strSQLstring = strSQLstring & " FOLDER," & vbNewLine
                strSQLstring = strSQLstring & " KEYLISTKEY," & vbNewLine
                strSQLstring = strSQLstring & " TITLE" & vbNewLine
                strSQLstring = strSQLstring & " FROM SQSDBA.D_KEYLISTKEY KLK" & vbNewLine
                strSQLstring = strSQLstring & " WHERE KLK.KEYLIST = @KeyList" & vbNewLine

                ' should NOT be folders
                strSQLstring = strSQLstring & " AND FOLDER = 0" & vbNewLine

                ' set parent node id equal to folder id
                strSQLstring = strSQLstring & " AND PARENT_NODE_ID = " & dsLookup.Tables(0).Rows(i)("ID") & "" & vbNewLine

                strSQLstring = strSQLstring & " ORDER BY KEYLISTKEY"

                ' Items held directly in a first-level folder. They are added after its
                ' subfolders, so they appear below them, and they use image 4 when selected.
                Dim cmdDB4 As New SqlCommand(strSQLstring, objTempSQLConnection)
                cmdDB4.Parameters.AddWithValue("@KeyList", If(mstrKeyList, ""))
                Dim daDB4 As New SqlDataAdapter
                Dim dsLookup4 As New DataSet("dsLookup4")

                ' Open adapter with details from SQL command
                daDB4.SelectCommand = cmdDB4

                ' Fill the dataset with the records
                daDB4.Fill(dsLookup4, "Lookup4")

                ' add items
                For K = 0 To dsLookup4.Tables(0).Rows().Count() - 1

                    ' add an item to the list
                    nodItem = nodY.Nodes().Add(dsLookup4.Tables(0).Rows(K)("KEYLISTKEY"), dsLookup4.Tables(0).Rows(K)("TITLE"), 3, 4)
                    nodItem.Tag = "Item"

                Next


            Next

            ' Only the root is expanded, so first-level folders start collapsed.
            nodX.Expand()

            ' Close the dataset and objects.
            daDB = Nothing
            dsLookup = Nothing

        Catch Excep As Exception

            ' Outside test mode the user is warned that the tree may be empty or partial.
            If mdl.TestMode = True Then
                MessageBox.Show(Excep.Message)
            Else
                MessageBox.Show("The list could not be loaded completely." & vbNewLine & Excep.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End Try

        ' Close the temp database connection.
        objTempSQLConnection.Close()

    End Sub

    ''' <summary>
    ''' Depth-first search by node Name, so folders can match as well as items, and with duplicate
    ''' keys the first one in tree order wins. If the tree has no root, Nodes(0) throws, the error
    ''' is caught, and False is returned. The root node itself is never compared.
    ''' </summary>
    Public Function SelectItemInTree(ByVal strItem As String) As Boolean

        ' Declare variables.
        Dim blnSuccess As Boolean = False
        Dim nodX As TreeNode
        Dim nodY As TreeNode
        Dim nodZ As TreeNode
        Dim nodTemp As TreeNode
        Dim strNodeName As String

        ' Code the body of the procedure.
        Try

            For Each nodX In tvKeyListKeys.Nodes(0).Nodes
                strNodeName = nodX.Name
                If strNodeName = strItem Then
                    ' Setting SelectedNode raises AfterSelect, which updates ReturnKeyListKey.
                    tvKeyListKeys.SelectedNode = nodX
                    tvKeyListKeys.Select()
                    tvKeyListKeys.Focus()
                    blnSuccess = True
                    Return blnSuccess
                Else
                    For Each nodY In nodX.Nodes
                        strNodeName = nodY.Name
                        If strNodeName = strItem Then
                            tvKeyListKeys.SelectedNode = nodY
                            tvKeyListKeys.Select()
                            tvKeyListKeys.Focus()
                            blnSuccess = True
                            Return blnSuccess
                        Else
                            For Each nodZ In nodY.Nodes
                                strNodeName = nodZ.Name
                                If strNodeName = strItem Then
                                    tvKeyListKeys.SelectedNode = nodZ
                                    tvKeyListKeys.Select()
                                    tvKeyListKeys.Focus()
                                    blnSuccess = True
                                    Return blnSuccess
                                Else
                                    For Each nodTemp In nodZ.Nodes
                                        strNodeName = nodTemp.Name
                                        If strNodeName = strItem Then
                                            tvKeyListKeys.SelectedNode = nodTemp
                                            tvKeyListKeys.Select()
                                            tvKeyListKeys.Focus()
                                            blnSuccess = True
                                            Return blnSuccess
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next

        Catch excCode As Exception
            If mdl.TestMode = True Then
                MessageBox.Show("Error selecting item in tree!" & vbNewLine & excCode.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try

        Return blnSuccess

    End Function

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property KeyList() As String
        Get
            Return mstrKeyList
        End Get
        Set(ByVal Value As String)
            mstrKeyList = Value
        End Set
    End Property

    Public Property ExistingSelection() As String
        Get
            Return mstrExistingSelection
        End Get
        Set(ByVal Value As String)
            mstrExistingSelection = Value
        End Set
    End Property

    ''' <summary>
    ''' "" when nothing or a folder was selected, "CANX" when closed by Cancel or without a result,
    ''' otherwise the chosen KEYLISTKEY.
    ''' </summary>
    Public ReadOnly Property ReturnKeyListKey() As String
        Get
            Return mstrReturnKeyListKey
        End Get
    End Property

End Class
