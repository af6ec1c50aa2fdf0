' Reads, writes and deletes one row of PCSDBA.M_SURCHARGE_GROUPS, keyed on company and surcharge
' group code. The caller sets ConnectString and the key properties, then calls Save, Retrieve or
' Delete, each of which opens and closes its own connection. Save inserts or updates the row from
' Company, SurchargeGroupCode and SurchargeGroupName, and Retrieve copies a found row back into
' those same properties. Failures are caught and reported through ErrorMessage plus a False or
' zero result, not thrown.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Public Class clsSurchargeGroup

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
            strSQL = strSQL & " FROM PCSDBA.M_SURCHARGE_GROUPS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND SURCHARGE_GROUP_CODE = @SurchargeGroupCode" & vbNewLine

        Dim iCmd As New SqlCommand(strSQL, iConn)
        ' A key left as Nothing is sent as an empty string, so the parameter always has a value
        ' and the lookup simply finds no row.
        iCmd.Parameters.AddWithValue("@Company", If(Me.Company, ""))
        iCmd.Parameters.AddWithValue("@SurchargeGroupCode", If(Me.SurchargeGroupCode, ""))
        Dim iDataAdapter As New SqlDataAdapter
        Dim iDataSet As New DataSet("dsInsert")
        Dim irow As DataRow
        iDataAdapter.SelectCommand = iCmd
        ' Fill builds the table schema from SELECT * even when no row matches, which lets NewRow
        ' below carry every column.
        iDataAdapter.Fill(iDataSet, "Insert")

        Dim iRowCount As Integer
        ' The builder derives INSERT and UPDATE statements from the SELECT for the adapter's
        ' Update call; for updates this needs a primary key or unique column in the result.
        Dim iCmdBuilder As New SqlCommandBuilder(iDataAdapter)

        ' Disposes the connection on every exit from this block, including the Exit Function paths
        ' below.
        Using iConn
            ' Example: key (A, X) absent gives zero rows, so an added row becomes an INSERT; if
            ' present, row 0 is edited and becomes an UPDATE.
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

            If Me.SurchargeGroupName = "" Then
                mstrErrorMessage = "The property for string field SurchargeGroupName cannot be null."
                Exit Function
            Else
                irow("SURCHARGE_GROUP_NAME") = Me.SurchargeGroupName
            End If

            ' Update returns the number of rows affected, so one insert or one update gives 1 and
            ' success.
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
    ''' Returns True only when the key matches exactly one row; the properties are then overwritten
    ''' with the stored values.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False

        Dim strSQL As String
        Dim iConn As New System.Data.SqlClient.SqlConnection
        iConn.ConnectionString = mstrConnection
        iConn.Open()
        Try

            strSql = "SELECT *" & vbNewLine
            strSql = strSql & " FROM PCSDBA.M_SURCHARGE_GROUPS" & vbNewLine
            strSql = strSql & " WHERE COMPANY = @Company" & vbNewLine
            strSql = strSql & " AND SURCHARGE_GROUP_CODE = @SurchargeGroupCode" & vbNewLine

        Dim iCmd As New SqlCommand(strSQL, iConn)
        iCmd.Parameters.AddWithValue("@Company", If(Me.Company, ""))
        iCmd.Parameters.AddWithValue("@SurchargeGroupCode", If(Me.SurchargeGroupCode, ""))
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
                Me.SurchargeGroupName = CStr(irow("SURCHARGE_GROUP_NAME"))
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
            strSQL = strSQL & " FROM PCSDBA.M_SURCHARGE_GROUPS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND SURCHARGE_GROUP_CODE = @SurchargeGroupCode" & vbNewLine

        Dim iCmd As New SqlCommand(strSql, iConn)
        iCmd.Parameters.AddWithValue("@Company", If(Me.Company, ""))
        iCmd.Parameters.AddWithValue("@SurchargeGroupCode", If(Me.SurchargeGroupCode, ""))
        ' Example: with Company "A" and SurchargeGroupCode "X" matching one row this returns 1,
        ' and an unmatched pair returns 0.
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
    ''' Company and SurchargeGroupCode together form the key used by every query; SurchargeGroupName
    ''' is the only non-key column written.
    ''' </summary>
    Private mstrCompany As String 'COMPANY  ( Primary Key )
    Private mstrSurchargeGroupCode As String 'SURCHARGE_GROUP_CODE  ( Primary Key )
    Private mstrSurchargeGroupName As String 'SURCHARGE_GROUP_NAME 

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

    Public Property SurchargeGroupName() As String
        Get
            Return mstrSurchargeGroupName
        End Get
        Set(ByVal Value As String)
            mstrSurchargeGroupName = Value
        End Set
    End Property

#End Region
End Class
