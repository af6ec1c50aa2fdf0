' Manages one row of PCSDBA.D_SURCHARGE_GROUPS, whose key is company, surcharge group code and
' surcharge code together. The caller sets ConnectString and all three key properties, then calls
' Save, Retrieve or Delete; each opens its own connection and filters on the full key. Save
' inserts the row when absent or rewrites it when present, Retrieve reports whether it exists and
' reloads the key values, and Delete removes it. Errors are caught into ErrorMessage and signalled
' by a False or zero result, except a failure to open the connection, which propagates.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Public Class clsSurchargeGroupItem

#Region "   -   Database   -   "
    ''' <summary>
    ''' Each database method opens a fresh connection from this, so it must be set before the first
    ''' call.
    ''' </summary>
    Private mstrConnection As String 'Connect to DB by this
    Private mintMaintainerID As Integer
    ''' <summary>
    ''' When True, every caught exception message is also echoed to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Last failure reason; nothing here clears it, so read it only after a False or zero result.
    ''' </summary>
    Private mstrErrorMessage As String

    ''' <summary>
    ''' Returns True only when exactly one row was inserted or updated; returns False on validation
    ''' failure or caught error.
    ''' </summary>
    Public Function Save() As Boolean
        Save = False

        Dim strSQL As String
        Dim iConn As New System.Data.SqlClient.SqlConnection
        iConn.ConnectionString = mstrConnection
        ' Open is outside the Try, so an unreachable server or bad connection string throws to the
        ' caller rather than reaching ErrorMessage.
        iConn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_SURCHARGE_GROUPS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND SURCHARGE_GROUP_CODE = @SurchargeGroupCode" & vbNewLine
            strSQL = strSQL & " AND SURCHARGE_CODE = @SurchargeCode" & vbNewLine

        Dim iCmd As New SqlCommand(strSQL, iConn)
        ' Each key left as Nothing is sent as an empty string, so every parameter has a value and
        ' the lookup simply finds no row.
        iCmd.Parameters.AddWithValue("@Company", If(Me.Company, ""))
        iCmd.Parameters.AddWithValue("@SurchargeGroupCode", If(Me.SurchargeGroupCode, ""))
        iCmd.Parameters.AddWithValue("@SurchargeCode", If(Me.SurchargeCode, ""))
        Dim iDataAdapter As New SqlDataAdapter
        Dim iDataSet As New DataSet("dsInsert")
        Dim irow As DataRow
        iDataAdapter.SelectCommand = iCmd
        ' Fill builds the table schema from SELECT * even when nothing matches, so the new row
        ' below has every column.
        iDataAdapter.Fill(iDataSet, "Insert")

        Dim iRowCount As Integer
        ' The builder derives INSERT and UPDATE statements from the SELECT for the adapter's
        ' Update call; for updates this needs a primary key or unique column in the result.
        Dim iCmdBuilder As New SqlCommandBuilder(iDataAdapter)

        ' Disposes the connection on every exit from this block, including the Exit Function paths
        ' below.
        Using iConn
            ' Example: key (A, G1, S1) absent gives zero rows, so an added row becomes an INSERT;
            ' if present, row 0 is edited and becomes an UPDATE.
            If iDataSet.Tables(0).Rows.Count = 0 Then
                irow = iDataSet.Tables(0).NewRow
                iDataSet.Tables(0).Rows.Add(irow)
            Else
                irow = iDataSet.Tables(0).Rows(0)
            End If

            ' In VB a Nothing string compares equal to "", so Nothing is rejected too; leaving
            ' before Update means nothing is written and Save stays False.
            If Me.Company = "" Then
                mstrErrorMessage = "The property for string field Company cannot be null."
                Exit Function
            Else
                irow("COMPANY") = Me.Company
            End If

            If Me.SurchargeGroupCode = "" Then
                mstrErrorMessage = "The property for string field SurchargeGroupCode cannot be null."
                Exit Function
            Else
                irow("SURCHARGE_GROUP_CODE") = Me.SurchargeGroupCode
            End If

            ' All three checks guard key columns only, since this table row holds no other field
            ' set by this class.
            If Me.SurchargeCode = "" Then
                mstrErrorMessage = "The property for string field SurchargeCode cannot be null."
                Exit Function
            Else
                irow("SURCHARGE_CODE") = Me.SurchargeCode
            End If

            ' Update returns the count of rows affected, and only a count of 1 counts as success.
            iRowCount = iDataAdapter.Update(iDataSet, "Insert")
            If iRowCount = 1 Then 'update success
                Save = True
            End If
        End Using

            iDataAdapter = Nothing
            iDataSet = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        iConn.Close()
    End Function

    ''' <summary>
    ''' Returns True only when the full three-part key matches exactly one row; since all selected
    ''' columns are key columns, a hit mainly confirms that the row exists.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False

        Dim strSQL As String
        Dim iConn As New System.Data.SqlClient.SqlConnection
        iConn.ConnectionString = mstrConnection
        iConn.Open()
        Try

            strSql = "SELECT *" & vbNewLine
            strSql = strSql & " FROM PCSDBA.D_SURCHARGE_GROUPS" & vbNewLine
            strSql = strSql & " WHERE COMPANY = @Company" & vbNewLine
            strSql = strSql & " AND SURCHARGE_GROUP_CODE = @SurchargeGroupCode" & vbNewLine
            strSql = strSql & " AND SURCHARGE_CODE = @SurchargeCode" & vbNewLine

        Dim iCmd As New SqlCommand(strSQL, iConn)
        iCmd.Parameters.AddWithValue("@Company", If(Me.Company, ""))
        iCmd.Parameters.AddWithValue("@SurchargeGroupCode", If(Me.SurchargeGroupCode, ""))
        iCmd.Parameters.AddWithValue("@SurchargeCode", If(Me.SurchargeCode, ""))
        Dim iDataAdapter As New SqlDataAdapter
        Dim iDataSet As New DataSet("dsLookup")
        Dim irow As DataRow

        iDataAdapter.SelectCommand = iCmd
        iDataAdapter.Fill(iDataSet, "Lookup")

        ' Zero matches leaves every property untouched and returns False.
        If iDataSet.Tables(0).Rows.Count = 1 Then
                irow = iDataSet.Tables(0).Rows(0)

                ' CStr throws on a DBNull column; the catch then records the error, but properties
                ' already assigned above keep their new values.
                Me.Company = CStr(irow("COMPANY"))
                Me.SurchargeGroupCode = CStr(irow("SURCHARGE_GROUP_CODE"))
                Me.SurchargeCode = CStr(irow("SURCHARGE_CODE"))
                Retrieve = True
            End If

            iDataAdapter = Nothing
            iDataSet = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        iConn.Close()
    End Function

    ''' <summary>
    ''' Returns the number of rows removed, and 0 both when nothing matched and when an error was
    ''' caught; check ErrorMessage to tell them apart.
    ''' </summary>
    Public Function Delete() As Integer
        Delete = 0

        Dim strSQL As String
        Dim iConn As New System.Data.SqlClient.SqlConnection
        iConn.ConnectionString = mstrConnection
        iConn.Open()
        Try
            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_SURCHARGE_GROUPS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND SURCHARGE_GROUP_CODE = @SurchargeGroupCode" & vbNewLine
            strSQL = strSQL & " AND SURCHARGE_CODE = @SurchargeCode" & vbNewLine

        Dim iCmd As New SqlCommand(strSql, iConn)
        iCmd.Parameters.AddWithValue("@Company", If(Me.Company, ""))
        iCmd.Parameters.AddWithValue("@SurchargeGroupCode", If(Me.SurchargeGroupCode, ""))
        iCmd.Parameters.AddWithValue("@SurchargeCode", If(Me.SurchargeCode, ""))
        ' Example: Company "A", SurchargeGroupCode "G1", SurchargeCode "S1" matching one row
        ' returns 1; if any part differs, no row matches and 0 is returned.
        Delete = iCmd.ExecuteNonQuery
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        iConn.Close()
    End Function

    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            'Connect to DB by this
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
#End Region

#Region "   -   Fields   -   "
    ''' <summary>
    ''' These three values together identify one row, and every query filters on all of them.
    ''' </summary>
    Private mstrCompany As String 'COMPANY  ( Primary Key )
    Private mstrSurchargeGroupCode As String 'SURCHARGE_GROUP_CODE  ( Primary Key )
    Private mstrSurchargeCode As String 'SURCHARGE_CODE  ( Primary Key )

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property SurchargeGroupCode() As String
        Get
            Return mstrSurchargeGroupCode
        End Get
        Set(ByVal Value As String)
            mstrSurchargeGroupCode = Value
        End Set
    End Property

    Public Property SurchargeCode() As String
        Get
            Return mstrSurchargeCode
        End Get
        Set(ByVal Value As String)
            mstrSurchargeCode = Value
        End Set
    End Property

#End Region
End Class
