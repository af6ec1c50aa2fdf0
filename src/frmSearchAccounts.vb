' Shows the result of a caller-supplied SQL query as a two-column pick list and hands back the
' chosen row as a string. Before showing the form, the caller sets DatabaseLogon, QueryString,
' ColumnHeadings and IncDescription. On load the headings are applied and PopulateListView fills
' one list row per result row. FormClosing then builds ReturnString from the selection, which the
' caller reads after the dialog closes.
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient

Public Class frmSearchAccounts

    Private mstrMyRegistryKey As String
    Private mblnLoading As Boolean
    Private mdl As FenbeNix.Common.clsDatabaseLogon
    Private mstrQueryString As String
    Private mstrReturnString As String
    ''' <summary>
    ''' Holds two headings; index 0 labels the key column and index 1 labels the description column.
    ''' </summary>
    Private mstrColumnHeadings(1) As String
    Private mblnIncDescription As Boolean

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' An empty query leaves the default headings and an empty list, so the properties must be
        ' set before the form loads.
        If mstrQueryString <> "" Then

            lvwSearch.Columns(0).Text = mstrColumnHeadings(0)
            lvwSearch.Columns(1).Text = mstrColumnHeadings(1)
            PopulateListView()

        End If


    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Preset the return value to avoid unexpected results.
        mstrReturnString = ""

        ' With IncDescription set, a selected row "1200" / "Cash" returns "1200|Cash"; without it,
        ' the result is just "1200".
        Select Case Me.DialogResult
            Case Windows.Forms.DialogResult.OK
                ' User clicked OK
                If lvwSearch.SelectedItems.Count = 1 Then
                    If mblnIncDescription Then
                        mstrReturnString = lvwSearch.SelectedItems.Item(0).Text & "|" & lvwSearch.SelectedItems.Item(0).SubItems(1).Text
                    Else
                        mstrReturnString = lvwSearch.SelectedItems.Item(0).Text
                    End If
                Else
                    ' Closing with OK and no row (or several rows) selected is cancelled, which
                    ' keeps the dialog open; so after OK, ReturnString always holds a single row.
                    e.Cancel = True
                End If
            Case Else
                ' Other buttons have been clicked.

        End Select

    End Sub

    Private Sub lvwSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSearch.DoubleClick

        ' Setting OK before Close sends a double-click through the same FormClosing check, so a
        ' double-click that selects nothing leaves the form open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub PopulateListView()

        Dim i As Integer

        ' Declare and set up temporary database connection.
        Dim objTempSQLConnection As New SqlConnection
        ' DatabaseLogon must be set, because this line reads the connection string from it.
        objTempSQLConnection.ConnectionString = mdl.ConnectString

        Try
        ' open the database connection
        objTempSQLConnection.Open()

        ' Open the records you want into ADO recordset from SQL Server database
        Dim cmdDB As New SqlCommand(mstrQueryString, objTempSQLConnection)
        Dim daDB As New SqlDataAdapter
        Dim dsLookup As New DataSet

        ' Open adapter with details from SQL command
        daDB.SelectCommand = cmdDB

        ' Fill the dataset with the records
        daDB.Fill(dsLookup)

        ' clear the list
        lvwSearch.Items.Clear()

        ' Start a loop
        For i = 0 To dsLookup.Tables(0).Rows.Count - 1

            ' Add work line to list.
            With dsLookup.Tables(0).Rows(i)
                ' Clearing the list first keeps item index i equal to row index i. Each row must
                ' supply at least two columns.
                lvwSearch.Items.Add(.Item(0))
                lvwSearch.Items(i).SubItems.Add(.Item(1))
            End With

        Next

        ' Close the dataset and objects.
        daDB = Nothing
        dsLookup = Nothing
        Finally
        ' The connection is closed even when the query or fill throws; the exception still reaches
        ' Me_Load.
        objTempSQLConnection.Close()
        End Try

    End Sub

    Public Property DatabaseLogon() As FenbeNix.Common.clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As FenbeNix.Common.clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property QueryString() As String
        Get
            Return mstrQueryString
        End Get
        Set(ByVal Value As String)
            mstrQueryString = Value
        End Set
    End Property

    Public Property ReturnString() As String
        Get
            Return mstrReturnString
        End Get
        Set(ByVal Value As String)
            mstrReturnString = Value
        End Set
    End Property

    Public Property ColumnHeadings() As System.Array
        Get
            Return mstrColumnHeadings
        End Get
        Set(ByVal Value As System.Array)
            mstrColumnHeadings = Value
        End Set
    End Property

    Public Property IncDescription() As Boolean
        Get
            Return mblnIncDescription
        End Get
        Set(ByVal Value As Boolean)
            mblnIncDescription = Value
        End Set
    End Property

End Class
