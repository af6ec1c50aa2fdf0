''' <summary>
''' Keeps one branch record from the PCSDBA.D_ORGANISATION table in private fields, with public
''' properties to read and set it and methods to load, save and delete it. Every database method
''' opens its own connection from ConnectString and picks its row by BRANCH_ID. Retrieve fills the
''' fields from the matching row, Save writes them back as an insert or an update, and Delete
''' removes the row. Failures are caught, and their text is kept in ErrorMessage and echoed to the
''' console when Testing is on. Callers find out what happened from each method's return value.
''' GetAddressAsClass copies the address fields into a separate clsAddress object.
''' </summary>
Public Class clsOrganisationBranch

    ''' <summary>
    ''' Connection string used by every database method. It must be set before Save, Retrieve or
    ''' Delete is called, because each of them opens a connection with it straight away.
    ''' </summary>
    Private mstrConnection As String
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key used by Save, Retrieve and Delete in their WHERE clauses. After Save inserts a row, it
    ''' holds the id read back from the database.
    ''' </summary>
    Private mintBranchId As Integer
    Private mstrBranchName As String
    Private mintOrganisationId As Integer
    ''' <summary>
    ''' Address and contact fields start as "", so any that are never set are saved as database
    ''' NULLs rather than as empty strings.
    ''' </summary>
    Private mstrAddressname As String = ""
    Private mstrAddress1 As String = ""
    Private mstrAddress2 As String = ""
    Private mstrAddress3 As String = ""
    Private mstrPosttown As String = ""
    Private mstrCounty As String = ""
    Private mstrPostcode As String = ""
    Private mstrCountry As String = ""
    Private mstrContact As String = ""
    Private mstrTelephone As String = ""
    Private mstrEmail As String = ""
    ''' <summary>
    ''' These three start as Nothing. VB string comparison treats Nothing as equal to "", so Save
    ''' handles an unset value exactly like an empty one.
    ''' </summary>
    Private mstrNotes As String
    Private mstrBranchCode As String
    Private mstrBranchStatus As String

    ''' <summary>
    ''' Returns the saved row's BRANCH_ID on success and 0 on any validation failure or caught
    ''' exception. For example, with BranchId 0 the SELECT finds no row, so a row is inserted; if
    ''' the database then gives it id 57, BranchId becomes 57 and 57 is returned.
    ''' </summary>
    Public Function Save() As Integer
        Dim strSQL As String
        Dim objConnection As New SqlClient.SqlConnection
        Dim objCommand As SqlClient.SqlCommand
        Dim lintRows As Integer
        Dim lintReturnValue As Integer = 0
        Dim lblnNewRow As Boolean = False

        objConnection.ConnectionString = mstrConnection
        ' The connection is opened outside the Try, so a failure to open is thrown to the caller
        ' and does not set ErrorMessage.
        objConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM PCSDBA.D_ORGANISATION" & vbNewLine
            strSQL &= " WHERE BRANCH_ID = " & mintBranchId & vbNewLine

            Dim objSQLCommand As New SqlClient.SqlCommand(strSQL, objConnection)
            Dim objSQLDataAdapter As New SqlClient.SqlDataAdapter
            Dim objSQLDataSet As New DataSet("dsInsert")
            objSQLDataAdapter.SelectCommand = objSQLCommand
            objSQLDataAdapter.Fill(objSQLDataSet, "Insert")

            Dim objDataRow As DataRow
            ' The command builder generates the INSERT and UPDATE commands from the SELECT *
            ' query. This lets the adapter's Update call below write the row without any
            ' hand-written SQL.
            Dim objSQLCommandBuilder As New SqlClient.SqlCommandBuilder(objSQLDataAdapter)

            ' Disposing the connection at End Using also covers the early Returns on validation
            ' failure, which skip the Close at the end of the method.
            Using objConnection

                ' No matching row means insert. A BranchId of 0 matches nothing, so a new branch
                ' gets a new row. A nonzero id with no matching row also inserts, and the new id
                ' is read back below.
                If objSQLDataSet.Tables(0).Rows.Count = 0 Then
                    lblnNewRow = True
                    objDataRow = objSQLDataSet.Tables(0).NewRow
                    objSQLDataSet.Tables(0).Rows.Add(objDataRow)
                Else
                    objDataRow = objSQLDataSet.Tables(0).Rows(0)
                End If

                ' BranchName is required. Because the check runs after the new row has been added
                ' to the table but before Update, an empty or unset name returns 0 and nothing is
                ' written to the database.
                If mstrBranchName <> "" Then
                    objDataRow.Item("BRANCH_NAME") = mstrBranchName
                Else
                    mstrErrorMessage = "The property for string field BranchName cannot be null."
                    Return lintReturnValue
                End If

                objDataRow.Item("ORGANISATION_ID") = mintOrganisationId
                ' Each optional column follows the same rule: a non-empty value is written as it
                ' is, and "" or Nothing is written as DBNull.Value.
                If mstrAddressname <> "" Then
                    objDataRow.Item("ADDRESSNAME") = mstrAddressname
                Else
                    objDataRow.Item("ADDRESSNAME") = DBNull.Value
                End If

                If mstrAddress1 <> "" Then
                    objDataRow.Item("ADDRESS1") = mstrAddress1
                Else
                    objDataRow.Item("ADDRESS1") = DBNull.Value
                End If

                If mstrAddress2 <> "" Then
                    objDataRow.Item("ADDRESS2") = mstrAddress2
                Else
                    objDataRow.Item("ADDRESS2") = DBNull.Value
                End If

                If mstrAddress3 <> "" Then
                    objDataRow.Item("ADDRESS3") = mstrAddress3
                Else
                    objDataRow.Item("ADDRESS3") = DBNull.Value
                End If

                If mstrPosttown <> "" Then
                    objDataRow.Item("POSTTOWN") = mstrPosttown
                Else
                    objDataRow.Item("POSTTOWN") = DBNull.Value
                End If

                If mstrCounty <> "" Then
                    objDataRow.Item("COUNTY") = mstrCounty
                Else
                    objDataRow.Item("COUNTY") = DBNull.Value
                End If

                If mstrPostcode <> "" Then
                    objDataRow.Item("POSTCODE") = mstrPostcode
                Else
                    objDataRow.Item("POSTCODE") = DBNull.Value
                End If

                If mstrCountry <> "" Then
                    objDataRow.Item("COUNTRY") = mstrCountry
                Else
                    objDataRow.Item("COUNTRY") = DBNull.Value
                End If

                If mstrContact <> "" Then
                    objDataRow.Item("CONTACT") = mstrContact
                Else
                    objDataRow.Item("CONTACT") = DBNull.Value
                End If

                If mstrTelephone <> "" Then
                    objDataRow.Item("TELEPHONE") = mstrTelephone
                Else
                    objDataRow.Item("TELEPHONE") = DBNull.Value
                End If

                If mstrEmail <> "" Then
                    objDataRow.Item("EMAIL") = mstrEmail
                Else
                    objDataRow.Item("EMAIL") = DBNull.Value
                End If

                If mstrNotes <> "" Then
                    objDataRow.Item("NOTES") = mstrNotes
                Else
                    objDataRow.Item("NOTES") = DBNull.Value
                End If

                If mstrBranchCode <> "" Then
                    objDataRow.Item("BRANCH_CODE") = mstrBranchCode
                Else
                    objDataRow.Item("BRANCH_CODE") = DBNull.Value
                End If

                ' BranchStatus is required, just like BranchName. Every column assignment above it
                ' only changes the in-memory row, so returning here leaves the database untouched.
                If mstrBranchStatus <> "" Then
                    objDataRow.Item("BRANCH_STATUS") = mstrBranchStatus
                Else
                    mstrErrorMessage = "The property for string field BranchStatus cannot be null."
                    Return lintReturnValue
                End If

                ' Update sends the single added or modified row through the builder's generated
                ' command and returns the number of rows affected.
                lintRows = objSQLDataAdapter.Update(objSQLDataSet, "Insert")
                If lintRows = 1 Then
                    If lblnNewRow Then
                        objCommand = New SqlClient.SqlCommand
                        objCommand.Connection = objConnection
                        'select the value just inserted
                        objCommand.CommandText = "SELECT @@IDENTITY"
                        ' This query runs on the same open connection as the insert, so @@IDENTITY
                        ' reads the identity value produced in this session.
                        mintBranchId = Convert.ToInt32(objCommand.ExecuteScalar)
                    End If
                End If
            End Using
            ' For an update this is the unchanged BranchId. For an insert it is the id that was
            ' just read back.
            lintReturnValue = mintBranchId

            objSQLDataAdapter = Nothing
            objSQLDataSet = Nothing
        Catch objException As Exception
            ' The failure text replaces ErrorMessage. A successful call does not clear an earlier
            ' message, so callers should rely on the return value rather than the message.
            mstrErrorMessage = objException.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        ' This Close still runs after a caught exception. That matters when the exception happens
        ' before the Using block is entered, for example during Fill.
        objConnection.Close()
        Return lintReturnValue
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches BranchId. With no match the fields are left
    ''' as they were and False is returned.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Dim strSQL As String
        Dim objconnection As New SqlClient.SqlConnection
        Dim lblnReturnValue As Boolean = False

        objconnection.ConnectionString = mstrConnection
        objconnection.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM PCSDBA.D_ORGANISATION" & vbNewLine
            strSQL &= " WHERE BRANCH_ID = " & mintBranchId & vbNewLine

            Dim objSQLCommand As New SqlClient.SqlCommand(strSQL, objconnection)
            Dim objSQLDataAdapter As New SqlClient.SqlDataAdapter
            Dim objSQLDataSet As New DataSet("dsLookup")
            Dim objDataRow As DataRow

            objSQLDataAdapter.SelectCommand = objSQLCommand
            objSQLDataAdapter.Fill(objSQLDataSet, "Lookup")

            If objSQLDataSet.Tables(0).Rows.Count = 1 Then
                objDataRow = objSQLDataSet.Tables(0).Rows(0)
                ' BRANCH_ID, BRANCH_NAME, ORGANISATION_ID and BRANCH_STATUS are cast without a
                ' NULL check. A NULL in any of them makes the cast throw, so the catch runs and
                ' False is returned, and any fields already assigned keep their new values.
                mintBranchId = CType(objDataRow("BRANCH_ID"), Integer)
                mstrBranchName = CType(objDataRow("BRANCH_NAME"), String)
                mintOrganisationId = CType(objDataRow("ORGANISATION_ID"), Integer)

                ' A NULL column resets its field to its initial empty value, so reusing one
                ' instance for another branch does not keep the earlier branch's values.
                If Not objDataRow.IsNull("ADDRESSNAME") Then mstrAddressname = CType(objDataRow("ADDRESSNAME"), String) Else mstrAddressname = ""
                If Not objDataRow.IsNull("ADDRESS1") Then mstrAddress1 = CType(objDataRow("ADDRESS1"), String) Else mstrAddress1 = ""
                If Not objDataRow.IsNull("ADDRESS2") Then mstrAddress2 = CType(objDataRow("ADDRESS2"), String) Else mstrAddress2 = ""
                If Not objDataRow.IsNull("ADDRESS3") Then mstrAddress3 = CType(objDataRow("ADDRESS3"), String) Else mstrAddress3 = ""
                If Not objDataRow.IsNull("POSTTOWN") Then mstrPosttown = CType(objDataRow("POSTTOWN"), String) Else mstrPosttown = ""
                If Not objDataRow.IsNull("COUNTY") Then mstrCounty = CType(objDataRow("COUNTY"), String) Else mstrCounty = ""
                If Not objDataRow.IsNull("POSTCODE") Then mstrPostcode = CType(objDataRow("POSTCODE"), String) Else mstrPostcode = ""
                If Not objDataRow.IsNull("COUNTRY") Then mstrCountry = CType(objDataRow("COUNTRY"), String) Else mstrCountry = ""
                If Not objDataRow.IsNull("CONTACT") Then mstrContact = CType(objDataRow("CONTACT"), String) Else mstrContact = ""
                If Not objDataRow.IsNull("TELEPHONE") Then mstrTelephone = CType(objDataRow("TELEPHONE"), String) Else mstrTelephone = ""
                If Not objDataRow.IsNull("EMAIL") Then mstrEmail = CType(objDataRow("EMAIL"), String) Else mstrEmail = ""
                ' Unlike the address fields, NOTES and BRANCH_CODE reset to Nothing when NULL.
                ' Save treats Nothing and "" the same way.
                If Not objDataRow.IsNull("NOTES") Then mstrNotes = CType(objDataRow("NOTES"), String) Else mstrNotes = Nothing
                If Not objDataRow.IsNull("BRANCH_CODE") Then mstrBranchCode = CType(objDataRow("BRANCH_CODE"), String) Else mstrBranchCode = Nothing
                mstrBranchStatus = CType(objDataRow("BRANCH_STATUS"), String)
                lblnReturnValue = True
            End If

            objSQLDataAdapter = Nothing
            objSQLDataSet = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        objconnection.Close()

        Return lblnReturnValue

    End Function

    ''' <summary>
    ''' Returns the number of rows deleted, which is 0 both when no row has this BranchId and when
    ''' an exception was caught. The object's fields are left unchanged, so a later Save with the
    ''' same BranchId would insert the branch again.
    ''' </summary>
    Public Function Delete() As Integer
        Dim strSQL As String
        Dim objConnection As New SqlClient.SqlConnection
        Dim objCommand As SqlClient.SqlCommand
        Dim lintReturnValue As Integer = 0

        objConnection.ConnectionString = mstrConnection
        objConnection.Open()

        Try
            strSQL = "DELETE" & vbNewLine
            strSQL &= " FROM PCSDBA.D_ORGANISATION" & vbNewLine
            strSQL &= " WHERE BRANCH_ID = " & mintBranchId & vbNewLine

            objCommand = New SqlClient.SqlCommand(strSQL, objConnection)
            lintReturnValue = objCommand.ExecuteNonQuery()
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        objConnection.Close()

        Return lintReturnValue

    End Function
    ''' <summary>
    ''' Copies the eleven address and contact fields into a new clsAddress, with Telephone mapped to
    ''' Phone. Notes, BranchCode, BranchStatus and the ids are not included.
    ''' </summary>
    Public Function GetAddressAsClass() As clsAddress
        Dim objAddress As New clsAddress
        With objAddress
            .AddressName = mstrAddressname
            .Address1 = mstrAddress1
            .Address2 = mstrAddress2
            .Address3 = mstrAddress3
            .PostTown = mstrPosttown
            .Postcode = mstrPostcode
            .County = mstrCounty
            .Country = mstrCountry
            .Contact = mstrContact
            .Phone = mstrTelephone
            .Email = mstrEmail
        End With
        Return objAddress
    End Function

    Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the text of the most recent caught exception or validation failure from Save, Retrieve
    ''' or Delete.
    ''' </summary>
    Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting this to 0 before Save makes Save insert a new row. Any other value updates the
    ''' matching row if one exists and inserts a new one otherwise.
    ''' </summary>
    Public Property BranchId() As Integer
        Get
            Return mintBranchId
        End Get
        Set(ByVal Value As Integer)
            mintBranchId = Value
        End Set
    End Property

    ''' <summary>
    ''' Save refuses to write when this is empty or unset and returns 0 with a message.
    ''' </summary>
    Public Property BranchName() As String
        Get
            Return mstrBranchName
        End Get
        Set(ByVal Value As String)
            mstrBranchName = Value
        End Set
    End Property

    Public Property OrganisationId() As Integer
        Get
            Return mintOrganisationId
        End Get
        Set(ByVal Value As Integer)
            mintOrganisationId = Value
        End Set
    End Property

    Public Property Addressname() As String
        Get
            Return mstrAddressname
        End Get
        Set(ByVal Value As String)
            mstrAddressname = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return mstrAddress1
        End Get
        Set(ByVal Value As String)
            mstrAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return mstrAddress2
        End Get
        Set(ByVal Value As String)
            mstrAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return mstrAddress3
        End Get
        Set(ByVal Value As String)
            mstrAddress3 = Value
        End Set
    End Property

    Public Property Posttown() As String
        Get
            Return mstrPosttown
        End Get
        Set(ByVal Value As String)
            mstrPosttown = Value
        End Set
    End Property

    Public Property County() As String
        Get
            Return mstrCounty
        End Get
        Set(ByVal Value As String)
            mstrCounty = Value
        End Set
    End Property

    Public Property Postcode() As String
        Get
            Return mstrPostcode
        End Get
        Set(ByVal Value As String)
            mstrPostcode = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return mstrCountry
        End Get
        Set(ByVal Value As String)
            mstrCountry = Value
        End Set
    End Property

    Public Property Contact() As String
        Get
            Return mstrContact
        End Get
        Set(ByVal Value As String)
            mstrContact = Value
        End Set
    End Property

    Public Property Telephone() As String
        Get
            Return mstrTelephone
        End Get
        Set(ByVal Value As String)
            mstrTelephone = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return mstrEmail
        End Get
        Set(ByVal Value As String)
            mstrEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty or unset value here is stored as NULL by Save.
    ''' </summary>
    Public Property Notes() As String
        Get
            Return mstrNotes
        End Get
        Set(ByVal Value As String)
            mstrNotes = Value
        End Set
    End Property

    Public Property BranchCode() As String
        Get
            Return mstrBranchCode
        End Get
        Set(ByVal Value As String)
            mstrBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save, in the same way as BranchName.
    ''' </summary>
    Public Property BranchStatus() As String
        Get
            Return mstrBranchStatus
        End Get
        Set(ByVal Value As String)
            mstrBranchStatus = Value
        End Set
    End Property

End Class
