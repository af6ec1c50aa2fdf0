' Two record classes that read and write single rows of SQL Server tables through ADO.NET data
' adapters. A caller sets ConnectString and any key properties, then calls Retrieve, Save or
' Delete. Each call opens its own connection. Save fills a DataSet with the matching row, adds a
' new row when none exists, copies the fields in, and lets SqlCommandBuilder produce the INSERT or
' UPDATE. Most failures are not thrown: the message is kept in ErrorMessage, and the method
' returns False, an empty string or zero.
#Region "Imports statements"

Imports System.Reflection
Imports FenbeNix.BusObj
Imports System.Drawing.Printing
Imports System.Security.Cryptography

#End Region

''' <summary>
''' Works on the Licence_Details table as a whole, with no key. Save edits whichever row the SELECT
''' returns first, and Retrieve accepts the table only when it holds exactly one row.
''' </summary>
Public Class clsLicenceDetails

    ' local variable(s) to hold property value(s)
    Private mstrConnection As String 'local copy
    ''' <summary>
    ''' Holds the validation text or caught exception message from the last failing call. No method
    ''' clears it before running, so after a success it may still hold an older message. Check the
    ''' return value before reading it.
    ''' </summary>
    Private mstrErrorMessage As String 'local copy
    Private mstrCompanyName As String 'local copy
    Private mstrLicenceNo As String 'local copy

    ''' <summary>
    ''' Returns True only when the adapter reports exactly one row written. An empty table gets a
    ''' new row, which the adapter inserts. Otherwise the first row is edited in place and updated.
    ''' </summary>
    Public Function Save() As Boolean

        ' Every early Exit Function below leaves this default, so a validation failure returns
        ' False with the reason in ErrorMessage.
        Save = False

        Try

            Dim strSQL As String
            Dim intAffected As Integer
            Dim adpUpdate As SqlClient.SqlDataAdapter
            Dim objCommandBuilder As SqlClient.SqlCommandBuilder
            Dim dsUpdate As DataSet
            Dim drRow As DataRow
            Dim sqlConn As SqlClient.SqlConnection
            Dim sqlComm As SqlClient.SqlCommand

            ' The connection is opened before Fill, and Fill leaves an already open connection
            ' open. The generated commands later run on that same connection inside the Using
            ' block.
            sqlConn = New SqlClient.SqlConnection
            sqlConn.ConnectionString = mstrConnection
            sqlConn.Open()

            ' There is no WHERE clause, so every row of the table is loaded. Only row 0 is ever
            ' touched.
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.Licence_Details"

            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            adpUpdate = New SqlClient.SqlDataAdapter()
            dsUpdate = New DataSet("dsInsert")
            adpUpdate.SelectCommand = sqlComm
            ' The DataSet table is named "Insert", and Update below must use the same name to find
            ' the changed row.
            adpUpdate.Fill(dsUpdate, "Insert")

            ' The builder hooks onto the adapter and derives INSERT and UPDATE commands from the
            ' SELECT. It can only build the UPDATE when the selected columns include a primary key
            ' or unique column.
            objCommandBuilder = New SqlClient.SqlCommandBuilder(adpUpdate)

            ' Disposing the connection at the end of this block also closes it on the Exit
            ' Function paths below. Validation failures therefore do not leave it open.
            Using sqlConn
                ' A row added here is in the Added state, so Update issues an INSERT for it. An
                ' existing row 0 becomes Modified and gets an UPDATE.
                If dsUpdate.Tables(0).Rows.Count = 0 Then
                    drRow = dsUpdate.Tables(0).NewRow
                    dsUpdate.Tables(0).Rows.Add(drRow)
                Else
                    drRow = dsUpdate.Tables(0).Rows(0)
                End If

                ' In Visual Basic, Nothing compares equal to "", so an unset CompanyName is
                ' rejected the same as an empty one.
                If mstrCompanyName <> "" Then

                    drRow("company_name") = mstrCompanyName

                Else

                    ' The new row is already in the DataSet, but Update is never reached, so
                    ' nothing is written to the database.
                    mstrErrorMessage = "The property for string field CompanyName cannot be null."
                    Exit Function

                End If
                If mstrLicenceNo <> "" Then

                    drRow("licence_no") = mstrLicenceNo

                Else

                    mstrErrorMessage = "The property for string field LicenceNo cannot be null."
                    Exit Function

                End If

                ' Update runs the generated command for each changed row and returns the total
                ' affected, for example 1 for the single insert or update.
                intAffected = adpUpdate.Update(dsUpdate, "Insert")

                If intAffected = 1 Then
                    Save = True
                End If

            End Using

            adpUpdate = Nothing
            dsUpdate = Nothing

            sqlConn.Close()

        Catch e As Exception
            ' Catches failures from Open, Fill, command building and Update alike. The return
            ' value stays False.
            mstrErrorMessage = e.Message
        End Try

    End Function

    ''' <summary>
    ''' Copies company name and licence number from the table when it holds exactly one row. Zero or
    ''' several rows return False and leave both the fields and ErrorMessage untouched.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String
        Dim adpLookup As SqlClient.SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drRow As DataRow
        Dim sqlConn As SqlClient.SqlConnection
        Dim sqlComm As SqlClient.SqlCommand

        Retrieve = False

        Try

            sqlConn = New SqlClient.SqlConnection
            sqlConn.ConnectionString = mstrConnection
            sqlConn.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.Licence_Details"

            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            adpLookup = New SqlClient.SqlDataAdapter()
            dsLookup = New DataSet("dsLookup")
            adpLookup.SelectCommand = sqlComm

            adpLookup.Fill(dsLookup, "Lookup")
            ' For example, a table with two rows fails this test, so nothing is loaded and False
            ' is returned with no message.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drRow = dsLookup.Tables(0).Rows(0)
                ' Both columns are read without a null check. A DBNull cannot convert to String,
                ' so the exception is caught below and the method returns False.
                mstrCompanyName = drRow("company_name")
                mstrLicenceNo = drRow("licence_no")
                Retrieve = True
            End If

            adpLookup = Nothing
            dsLookup = Nothing

            sqlConn.Close()

        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try

    End Function

#Region "Property Accessors"
    ''' <summary>
    ''' Must be set before any other method is called, because each method builds a fresh connection
    ''' from it.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    ''' <summary>
    ''' Writable, so a caller can clear an old message before the next call.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property CompanyName() As String
        Get
            CompanyName = mstrCompanyName
        End Get
        Set(ByVal Value As String)
            mstrCompanyName = Value
        End Set
    End Property
    Public Property LicenceNo() As String
        Get
            LicenceNo = mstrLicenceNo
        End Get
        Set(ByVal Value As String)
            mstrLicenceNo = Value
        End Set
    End Property

#End Region

End Class

'----------- FenbeNix MODULES_ITEMS class ----------------------------------------------------
' These classes contain record level methods and properties and are intended to represent
' corresponding single records in the corresponding database table. 
' Each class is built specifically for one table, and handles all data access
' and browse requirements for that table.

Public Class clsModuleItem

    ' local variable(s) to hold property value(s)
    Private mstrConnection As String 'local copy
    ''' <summary>
    ''' Receives validation messages and caught exception text. It is never reset by the methods, so
    ''' a value can survive a later success.
    ''' </summary>
    Private mstrErrorMessage As String 'local copy
    ''' <summary>
    ''' Module, company and item ID together form the key used in the WHERE clause of Save, Retrieve
    ''' and Delete.
    ''' </summary>
    Private mstrItemModule As String 'local copy
    Private mstrCompany As String 'local copy
    Private mstrItemId As String 'local copy
    Private mstrDescription As String 'local copy
    ''' <summary>
    ''' Written on every save, zero included. It also selects the group that GetNextSequenceInGroup
    ''' searches.
    ''' </summary>
    Private mintGroupId As Integer 'local copy
    ''' <summary>
    ''' Zero means "not assigned": Save then asks GetNextSequenceInGroup for the next number instead
    ''' of writing zero.
    ''' </summary>
    Private mintSequenceNo As Integer 'local copy
    ''' <summary>
    ''' Always written, even when zero, unlike the secondary and retail prices.
    ''' </summary>
    Private mdblPrice As Double 'local copy
    ''' <summary>
    ''' Zero is stored as NULL by Save. Retrieve skips NULL columns, so a fresh instance reads it
    ''' back as zero.
    ''' </summary>
    Private mdblSecondaryPrice As Double 'local copy
    ''' <summary>
    ''' Optional text columns: Save writes Nothing or "" as NULL, and Retrieve only overwrites the
    ''' field when the column is not NULL.
    ''' </summary>
    Private mstrNominalMask As String 'local copy
    Private mstrAccountMask As String 'local copy
    Private mstrProjNominalMask As String 'local copy
    Private mstrProjAccountMask As String 'local copy
    Private mstrPrintDescription As String 'local copy
    Private mstrAttributeCode1 As String 'local copy
    Private mstrEntryCode1 As String 'local copy
    Private mstrAttributeCode2 As String 'local copy
    Private mstrEntryCode2 As String 'local copy
    Private mstrL3AccountMask As String 'local copy
    Private mdblRetailPrice As Double 'local copy
    Private mstrToNominalMask As String 'local copy
    Private mstrToAccountMask As String 'local copy
    Private mstrToL3AccountMask As String 'local copy
    ''' <summary>
    ''' Zero is stored as NULL, the same as SectionStaffId below.
    ''' </summary>
    Private mintElementMapping As Integer 'local copy
    Private mintSectionStaffId As Integer 'local copy
    ''' <summary>
    ''' The eight nominal element fields follow the optional-column rule: empty means NULL on save,
    ''' and NULL is skipped on retrieve.
    ''' </summary>
    Private mstrNominalElement1 As String 'local copy
    Private mstrNominalElement2 As String 'local copy
    Private mstrNominalElement3 As String 'local copy
    Private mstrNominalElement4 As String 'local copy
    Private mstrNominalElement5 As String 'local copy
    Private mstrNominalElement6 As String 'local copy
    Private mstrNominalElement7 As String 'local copy
    Private mstrNominalElement8 As String 'local copy

    ''' <summary>
    ''' Looks up the row by its three-part key. When no row exists, it builds one and requires all
    ''' three keys. An existing row keeps its stored keys untouched. Description is required on both
    ''' paths, and every other column is then written from the fields.
    ''' </summary>
    Public Function Save() As String

        '**********************************************************************************
        '* Description: Saves a database record. Adds new record if it does not exist,
        '*              otherwise updates existing record.
        '* Returns: The item ID if the record was saved, "" otherwise
        '**********************************************************************************

        Save = ""

        ' Any exception in the lookup, the sequence query or the update lands in the Catch, and
        ' the function returns "".
        Try

            Dim strSQL As String
            Dim intAffected As Integer
            Dim adpUpdate As SqlClient.SqlDataAdapter
            Dim objCommandBuilder As SqlClient.SqlCommandBuilder
            Dim dsUpdate As DataSet
            Dim drRow As DataRow
            Dim sqlConn As SqlClient.SqlConnection
            Dim sqlComm As SqlClient.SqlCommand

            sqlConn = New SqlClient.SqlConnection
            sqlConn.ConnectionString = mstrConnection
            sqlConn.Open()

            ' The key values go in as parameters, so they need no quoting here.
            strSQL = "SELECT * " & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND MODULE = @ItemModule" & vbNewLine

            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            ' If(x, "") turns an unset property into "", so each parameter carries a value even
            ' when the property was never assigned.
            sqlComm.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@ItemModule", If(mstrItemModule, ""))
            adpUpdate = New SqlClient.SqlDataAdapter()
            dsUpdate = New DataSet("dsInsert")
            adpUpdate.SelectCommand = sqlComm
            ' The table name "Insert" must match the name passed to Update later.
            adpUpdate.Fill(dsUpdate, "Insert")

            ' The builder derives the INSERT and UPDATE from this SELECT. It needs the selected
            ' columns to include a primary key or unique column to build the UPDATE.
            objCommandBuilder = New SqlClient.SqlCommandBuilder(adpUpdate)

            Using sqlConn
                ' The key columns are assigned only on this new-row path. An existing row's keys
                ' are never rewritten, which also means Save cannot move a record to a new key.
                If dsUpdate.Tables(0).Rows.Count = 0 Then
                    drRow = dsUpdate.Tables(0).NewRow
                    dsUpdate.Tables(0).Rows.Add(drRow)

                    ' Nothing and "" both fail this test, because Visual Basic compares Nothing
                    ' equal to "".
                    If mstrItemModule <> "" Then

                        drRow("module") = mstrItemModule

                    Else

                        mstrErrorMessage = "The property for string field Module cannot be null."
                        ' The half-filled new row stays only in the local DataSet, so the database
                        ' is unchanged and Save returns "".
                        Exit Function

                    End If
                    If mstrCompany <> "" Then

                        drRow("company") = mstrCompany

                    Else

                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Exit Function

                    End If
                    If mstrItemId <> "" Then

                        drRow("item_id") = mstrItemId

                    Else

                        mstrErrorMessage = "The property for string field ItemId cannot be null."
                        Exit Function

                    End If


                Else
                    ' Editing this row marks it Modified, so Update sends an UPDATE keyed on the
                    ' original values.
                    drRow = dsUpdate.Tables(0).Rows(0)
                End If

                ' Description is checked after the key checks, so with every field empty the
                ' reported error is about Module first.
                If mstrDescription <> "" Then

                    drRow("description") = mstrDescription

                Else

                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Exit Function

                End If

                drRow("group_id") = mintGroupId

                ' GetNextSequenceInGroup opens its own connection and reads the highest sequence
                ' in this company, module and group. For example, sequences 1, 2 and 7 give 8, and
                ' an empty group gives 1. The result goes only into the row; mintSequenceNo keeps
                ' its zero.
                If mintSequenceNo = 0 Then
                    drRow("sequence_no") = GetNextSequenceInGroup()
                Else
                    drRow("sequence_no") = mintSequenceNo
                End If
                drRow("price") = mdblPrice
                ' A zero secondary price is written as NULL rather than 0.
                If mdblSecondaryPrice <> 0 Then
                    drRow("secondary_price") = mdblSecondaryPrice
                Else
                    drRow("secondary_price") = System.DBNull.Value
                End If
                ' Each optional text column below follows the same pattern: Nothing or "" becomes
                ' DBNull, and anything else is written as is.
                If mstrNominalMask <> "" Then
                    drRow("nominal_mask") = mstrNominalMask
                Else
                    drRow("nominal_mask") = System.DBNull.Value
                End If
                If mstrAccountMask <> "" Then
                    drRow("account_mask") = mstrAccountMask
                Else
                    drRow("account_mask") = System.DBNull.Value
                End If
                If mstrProjNominalMask <> "" Then
                    drRow("proj_nominal_mask") = mstrProjNominalMask
                Else
                    drRow("proj_nominal_mask") = System.DBNull.Value
                End If
                If mstrProjAccountMask <> "" Then
                    drRow("proj_account_mask") = mstrProjAccountMask
                Else
                    drRow("proj_account_mask") = System.DBNull.Value
                End If
                If mstrPrintDescription <> "" Then
                    drRow("print_description") = mstrPrintDescription
                Else
                    drRow("print_description") = System.DBNull.Value
                End If
                If mstrAttributeCode1 <> "" Then
                    drRow("attribute_code_1") = mstrAttributeCode1
                Else
                    drRow("attribute_code_1") = System.DBNull.Value
                End If
                If mstrEntryCode1 <> "" Then
                    drRow("entry_code_1") = mstrEntryCode1
                Else
                    drRow("entry_code_1") = System.DBNull.Value
                End If
                If mstrAttributeCode2 <> "" Then
                    drRow("attribute_code_2") = mstrAttributeCode2
                Else
                    drRow("attribute_code_2") = System.DBNull.Value
                End If
                If mstrEntryCode2 <> "" Then
                    drRow("entry_code_2") = mstrEntryCode2
                Else
                    drRow("entry_code_2") = System.DBNull.Value
                End If
                If mstrL3AccountMask <> "" Then
                    drRow("l3_account_mask") = mstrL3AccountMask
                Else
                    drRow("l3_account_mask") = System.DBNull.Value
                End If
                ' Zero retail price is stored as NULL, like the secondary price.
                If mdblRetailPrice <> 0 Then
                    drRow("retail_price") = mdblRetailPrice
                Else
                    drRow("retail_price") = System.DBNull.Value
                End If
                If mstrToNominalMask <> "" Then
                    drRow("to_nominal_mask") = mstrToNominalMask
                Else
                    drRow("to_nominal_mask") = System.DBNull.Value
                End If
                If mstrToAccountMask <> "" Then
                    drRow("to_account_mask") = mstrToAccountMask
                Else
                    drRow("to_account_mask") = System.DBNull.Value
                End If
                If mstrToL3AccountMask <> "" Then
                    drRow("to_l3_account_mask") = mstrToL3AccountMask
                Else
                    drRow("to_l3_account_mask") = System.DBNull.Value
                End If
                ' Zero for the integer mapping and staff columns means NULL, so a real value of 0
                ' cannot be stored through this class.
                If mintElementMapping <> 0 Then
                    drRow("element_mapping") = mintElementMapping
                Else
                    drRow("element_mapping") = System.DBNull.Value
                End If
                If mintSectionStaffId <> 0 Then
                    drRow("section_staff_id") = mintSectionStaffId
                Else
                    drRow("section_staff_id") = System.DBNull.Value
                End If
                If mstrNominalElement1 <> "" Then
                    drRow("nominal_element1") = mstrNominalElement1
                Else
                    drRow("nominal_element1") = System.DBNull.Value
                End If
                If mstrNominalElement2 <> "" Then
                    drRow("nominal_element2") = mstrNominalElement2
                Else
                    drRow("nominal_element2") = System.DBNull.Value
                End If
                If mstrNominalElement3 <> "" Then
                    drRow("nominal_element3") = mstrNominalElement3
                Else
                    drRow("nominal_element3") = System.DBNull.Value
                End If
                If mstrNominalElement4 <> "" Then
                    drRow("nominal_element4") = mstrNominalElement4
                Else
                    drRow("nominal_element4") = System.DBNull.Value
                End If
                If mstrNominalElement5 <> "" Then
                    drRow("nominal_element5") = mstrNominalElement5
                Else
                    drRow("nominal_element5") = System.DBNull.Value
                End If
                If mstrNominalElement6 <> "" Then
                    drRow("nominal_element6") = mstrNominalElement6
                Else
                    drRow("nominal_element6") = System.DBNull.Value
                End If
                If mstrNominalElement7 <> "" Then
                    drRow("nominal_element7") = mstrNominalElement7
                Else
                    drRow("nominal_element7") = System.DBNull.Value
                End If
                If mstrNominalElement8 <> "" Then
                    drRow("nominal_element8") = mstrNominalElement8
                Else
                    drRow("nominal_element8") = System.DBNull.Value
                End If

                ' A single call runs either the INSERT for an added row or the UPDATE for an
                ' edited one.
                intAffected = adpUpdate.Update(dsUpdate, "Insert")

                ' The returned ID is the property value, which equals the key used in the lookup
                ' when an existing row was found.
                If intAffected = 1 Then
                    Save = mstrItemId
                End If

            End Using

            adpUpdate = Nothing
            dsUpdate = Nothing

            sqlConn.Close()

        Catch e As Exception
            ' The exception text replaces any earlier message, and the function keeps its ""
            ' result.
            mstrErrorMessage = e.Message
        End Try

    End Function

    ''' <summary>
    ''' Loads one record by its three-part key. When strABCClass is given, it also requires a
    ''' matching ABC class on the item's ITEMS row for the same company. Returns False on a missing
    ''' key, no match, or an error.
    ''' </summary>
    Public Function Retrieve(Optional ByVal strABCClass As String = "") As Boolean

        '**********************************************************************************
        '* Description: Retrieves specified single record data into this class instance
        '*   Returns True if record successfully retrieved, False otherwise
        '**********************************************************************************

        Dim strSQL As String
        Dim adpLookup As SqlClient.SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drRow As DataRow
        Dim sqlConn As SqlClient.SqlConnection
        Dim sqlComm As SqlClient.SqlCommand

        Retrieve = False

        ' The three key checks run before any connection is opened. Nothing passes as "" in these
        ' comparisons, so unset keys are caught here.
        If mstrItemId = "" Then
            mstrErrorMessage = "No item ID specified"
            Exit Function
        End If

        If mstrCompany = "" Then
            mstrErrorMessage = "No Company specified"
            Exit Function
        End If

        If mstrItemModule = "" Then
            mstrErrorMessage = "No Module specified"
            Exit Function
        End If

        Try

            sqlConn = New SqlClient.SqlConnection
            sqlConn.ConnectionString = mstrConnection
            sqlConn.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND MODULE = @ItemModule" & vbNewLine

            ' The subquery compares the ITEMS row's ABC_CLASS with LIKE, so the caller may pass a
            ' pattern such as "A%". If there is no ITEMS row, the comparison yields NULL and the
            ' record is not returned. More than one ITEMS row raises a SQL error that the Catch
            ' keeps.
            If strABCClass <> "" Then
                strSQL = strSQL & " AND (SELECT ABC_CLASS" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.ITEMS" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
                strSQL = strSQL & " AND ITEM_ID = @ItemId)" & vbNewLine
                strSQL = strSQL & " LIKE @ABCClass"
            End If

            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@ItemModule", If(mstrItemModule, ""))
            ' The ABC parameter is added whether or not the filter text was appended, so the
            ' command always carries the same four parameters.
            sqlComm.Parameters.AddWithValue("@ABCClass", If(strABCClass, ""))
            adpLookup = New SqlClient.SqlDataAdapter()
            dsLookup = New DataSet("dsLookup")
            adpLookup.SelectCommand = sqlComm

            adpLookup.Fill(dsLookup, "Lookup")
            ' Only a single match is loaded. No match returns False without setting ErrorMessage.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drRow = dsLookup.Tables(0).Rows(0)

                ' The key and required columns through sequence_no are read with no null check. A
                ' NULL in any of them fails conversion, so the Catch records it and the method
                ' returns False.
                mstrItemModule = drRow("module")
                mstrCompany = drRow("company")
                mstrItemId = drRow("item_id")
                mstrDescription = drRow("description")
                mintGroupId = drRow("group_id")
                mintSequenceNo = drRow("sequence_no")
                ' Each nullable column only overwrites its field when not NULL. A NULL leaves
                ' whatever the instance already held, which on a reused instance may come from an
                ' earlier record or from values the caller set.
                If Not drRow.IsNull("price") Then
                    mdblPrice = drRow("price")
                End If
                If Not drRow.IsNull("secondary_price") Then
                    mdblSecondaryPrice = drRow("secondary_price")
                End If
                If Not drRow.IsNull("nominal_mask") Then
                    mstrNominalMask = drRow("nominal_mask")
                End If
                If Not drRow.IsNull("account_mask") Then
                    mstrAccountMask = drRow("account_mask")
                End If
                If Not drRow.IsNull("proj_nominal_mask") Then
                    mstrProjNominalMask = drRow("proj_nominal_mask")
                End If
                If Not drRow.IsNull("proj_account_mask") Then
                    mstrProjAccountMask = drRow("proj_account_mask")
                End If
                If Not drRow.IsNull("print_description") Then
                    mstrPrintDescription = drRow("print_description")
                End If
                If Not drRow.IsNull("attribute_code_1") Then
                    mstrAttributeCode1 = drRow("attribute_code_1")
                End If
                If Not drRow.IsNull("entry_code_1") Then
                    mstrEntryCode1 = drRow("entry_code_1")
                End If
                If Not drRow.IsNull("attribute_code_2") Then
                    mstrAttributeCode2 = drRow("attribute_code_2")
                End If
                If Not drRow.IsNull("entry_code_2") Then
                    mstrEntryCode2 = drRow("entry_code_2")
                End If
                If Not drRow.IsNull("l3_account_mask") Then
                    mstrL3AccountMask = drRow("l3_account_mask")
                End If
                If Not drRow.IsNull("retail_price") Then
                    mdblRetailPrice = drRow("retail_price")
                End If
                If Not drRow.IsNull("to_nominal_mask") Then
                    mstrToNominalMask = drRow("to_nominal_mask")
                End If
                If Not drRow.IsNull("to_account_mask") Then
                    mstrToAccountMask = drRow("to_account_mask")
                End If
                If Not drRow.IsNull("to_l3_account_mask") Then
                    mstrToL3AccountMask = drRow("to_l3_account_mask")
                End If
                If Not drRow.IsNull("element_mapping") Then
                    mintElementMapping = drRow("element_mapping")
                End If
                If Not drRow.IsNull("section_staff_id") Then
                    mintSectionStaffId = drRow("section_staff_id")
                End If
                If Not drRow.IsNull("nominal_element1") Then
                    mstrNominalElement1 = drRow("nominal_element1")
                End If
                If Not drRow.IsNull("nominal_element2") Then
                    mstrNominalElement2 = drRow("nominal_element2")
                End If
                If Not drRow.IsNull("nominal_element3") Then
                    mstrNominalElement3 = drRow("nominal_element3")
                End If
                If Not drRow.IsNull("nominal_element4") Then
                    mstrNominalElement4 = drRow("nominal_element4")
                End If
                If Not drRow.IsNull("nominal_element5") Then
                    mstrNominalElement5 = drRow("nominal_element5")
                End If
                If Not drRow.IsNull("nominal_element6") Then
                    mstrNominalElement6 = drRow("nominal_element6")
                End If
                If Not drRow.IsNull("nominal_element7") Then
                    mstrNominalElement7 = drRow("nominal_element7")
                End If
                If Not drRow.IsNull("nominal_element8") Then
                    mstrNominalElement8 = drRow("nominal_element8")
                End If
                Retrieve = True
            End If

            adpLookup = Nothing
            dsLookup = Nothing

            sqlConn.Close()

        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the three-part key and returns the count. Unlike Retrieve, the keys are not
    ''' validated, and unset ones are sent as "". A query error returns 0 with the message kept.
    ''' </summary>
    Public Function Delete() As Integer

        '**********************************************************************************
        '* Description: Deletes the specified record from the database.
        '* Returns: The number of records deleted
        '**********************************************************************************

        Dim intAffected As Integer
        Dim strSQL As String
        Dim sqlConn As SqlClient.SqlConnection
        Dim sqlComm As SqlClient.SqlCommand

        sqlConn = New SqlClient.SqlConnection
        sqlConn.ConnectionString = mstrConnection
        ' Open runs before the Try, so a connection failure is not caught here and reaches the
        ' caller as an exception.
        sqlConn.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND MODULE = @ItemModule" & vbNewLine

            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@ItemModule", If(mstrItemModule, ""))
            ' Returns the number of rows removed, which is 0 when no row matches.
            intAffected = sqlComm.ExecuteNonQuery()

        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try

        ' Placed after the Try so the connection is closed even when the DELETE fails.
        sqlConn.Close()

        Return intAffected

    End Function

    ''' <summary>
    ''' Returns one more than the highest SEQUENCE_NO in the current company, module and GroupId, or
    ''' 1 when the group is empty. Any error is swallowed and also gives 1. Save calls it when
    ''' SequenceNo is zero.
    ''' </summary>
    Public Function GetNextSequenceInGroup() As Integer

        '******************************************************************
        '* Returns the next available sequence number within the current 
        ' group

        GetNextSequenceInGroup = 1

        Try

            Dim strSQL As String
            Dim adpLookup As SqlClient.SqlDataAdapter
            Dim dsLookup As DataSet
            Dim drRow As DataRow
            Dim sqlConn As SqlClient.SqlConnection
            Dim sqlComm As SqlClient.SqlCommand

            sqlConn = New SqlClient.SqlConnection
            sqlConn.ConnectionString = mstrConnection
            sqlConn.Open()

            strSQL = "SELECT TOP 1 SEQUENCE_NO " & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            ' The group ID is concatenated as an Integer, which formats to plain digits. Company
            ' and module go in as parameters.
            strSQL = strSQL & " WHERE GROUP_ID = " & mintGroupId & vbNewLine
            strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND MODULE = @ItemModule" & vbNewLine
            ' Sorting descending and taking TOP 1 yields the maximum sequence in the group.
            strSQL = strSQL & " ORDER BY SEQUENCE_NO DESC"

            sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@ItemModule", If(mstrItemModule, ""))
            adpLookup = New SqlClient.SqlDataAdapter()
            dsLookup = New DataSet("dsLookup")
            adpLookup.SelectCommand = sqlComm

            adpLookup.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drRow = dsLookup.Tables(0).Rows(0)

                ' A NULL top value, meaning the group only has NULL sequences, leaves the result
                ' at 1.
                If Not drRow.IsNull(0) Then
                    'Set return value to max+1
                    GetNextSequenceInGroup = drRow(0)
                    ' For example, a stored maximum of 7 becomes 8.
                    GetNextSequenceInGroup = GetNextSequenceInGroup + 1
                End If
            End If

            adpLookup = Nothing
            dsLookup = Nothing

            sqlConn.Close()

        Catch e As Exception
        End Try

    End Function

#Region "Property Accessors"
    ''' <summary>
    ''' Read by every database method to open its own connection, so set it before calling any of
    ''' them.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    ''' <summary>
    ''' Writable, so a caller can clear a stale message before the next call.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property ItemModule() As String
        Get
            ItemModule = mstrItemModule
        End Get
        Set(ByVal Value As String)
            mstrItemModule = Value
        End Set
    End Property
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property
    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property
    Public Property GroupId() As Integer
        Get
            GroupId = mintGroupId
        End Get
        Set(ByVal Value As Integer)
            mintGroupId = Value
        End Set
    End Property
    ''' <summary>
    ''' Leaving this at zero makes Save pick the next number in the group. The chosen number is not
    ''' copied back here.
    ''' </summary>
    Public Property SequenceNo() As Integer
        Get
            SequenceNo = mintSequenceNo
        End Get
        Set(ByVal Value As Integer)
            mintSequenceNo = Value
        End Set
    End Property
    Public Property Price() As Double
        Get
            Price = mdblPrice
        End Get
        Set(ByVal Value As Double)
            mdblPrice = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero round-trips as NULL in the database.
    ''' </summary>
    Public Property SecondaryPrice() As Double
        Get
            SecondaryPrice = mdblSecondaryPrice
        End Get
        Set(ByVal Value As Double)
            mdblSecondaryPrice = Value
        End Set
    End Property
    Public Property NominalMask() As String
        Get
            NominalMask = mstrNominalMask
        End Get
        Set(ByVal Value As String)
            mstrNominalMask = Value
        End Set
    End Property
    Public Property AccountMask() As String
        Get
            AccountMask = mstrAccountMask
        End Get
        Set(ByVal Value As String)
            mstrAccountMask = Value
        End Set
    End Property
    Public Property ProjNominalMask() As String
        Get
            ProjNominalMask = mstrProjNominalMask
        End Get
        Set(ByVal Value As String)
            mstrProjNominalMask = Value
        End Set
    End Property
    Public Property ProjAccountMask() As String
        Get
            ProjAccountMask = mstrProjAccountMask
        End Get
        Set(ByVal Value As String)
            mstrProjAccountMask = Value
        End Set
    End Property
    Public Property PrintDescription() As String
        Get
            PrintDescription = mstrPrintDescription
        End Get
        Set(ByVal Value As String)
            mstrPrintDescription = Value
        End Set
    End Property
    Public Property AttributeCode1() As String
        Get
            AttributeCode1 = mstrAttributeCode1
        End Get
        Set(ByVal Value As String)
            mstrAttributeCode1 = Value
        End Set
    End Property
    Public Property EntryCode1() As String
        Get
            EntryCode1 = mstrEntryCode1
        End Get
        Set(ByVal Value As String)
            mstrEntryCode1 = Value
        End Set
    End Property
    Public Property AttributeCode2() As String
        Get
            AttributeCode2 = mstrAttributeCode2
        End Get
        Set(ByVal Value As String)
            mstrAttributeCode2 = Value
        End Set
    End Property
    Public Property EntryCode2() As String
        Get
            EntryCode2 = mstrEntryCode2
        End Get
        Set(ByVal Value As String)
            mstrEntryCode2 = Value
        End Set
    End Property
    Public Property L3AccountMask() As String
        Get
            L3AccountMask = mstrL3AccountMask
        End Get
        Set(ByVal Value As String)
            mstrL3AccountMask = Value
        End Set
    End Property
    Public Property RetailPrice() As Double
        Get
            RetailPrice = mdblRetailPrice
        End Get
        Set(ByVal Value As Double)
            mdblRetailPrice = Value
        End Set
    End Property
    Public Property ToNominalMask() As String
        Get
            ToNominalMask = mstrToNominalMask
        End Get
        Set(ByVal Value As String)
            mstrToNominalMask = Value
        End Set
    End Property
    Public Property ToAccountMask() As String
        Get
            ToAccountMask = mstrToAccountMask
        End Get
        Set(ByVal Value As String)
            mstrToAccountMask = Value
        End Set
    End Property
    Public Property ToL3AccountMask() As String
        Get
            ToL3AccountMask = mstrToL3AccountMask
        End Get
        Set(ByVal Value As String)
            mstrToL3AccountMask = Value
        End Set
    End Property
    Public Property ElementMapping() As Integer
        Get
            ElementMapping = mintElementMapping
        End Get
        Set(ByVal Value As Integer)
            mintElementMapping = Value
        End Set
    End Property
    Public Property SectionStaffId() As Integer
        Get
            SectionStaffId = mintSectionStaffId
        End Get
        Set(ByVal Value As Integer)
            mintSectionStaffId = Value
        End Set
    End Property
    Public Property NominalElement1() As String
        Get
            NominalElement1 = mstrNominalElement1
        End Get
        Set(ByVal Value As String)
            mstrNominalElement1 = Value
        End Set
    End Property
    Public Property NominalElement2() As String
        Get
            NominalElement2 = mstrNominalElement2
        End Get
        Set(ByVal Value As String)
            mstrNominalElement2 = Value
        End Set
    End Property
    Public Property NominalElement3() As String
        Get
            NominalElement3 = mstrNominalElement3
        End Get
        Set(ByVal Value As String)
            mstrNominalElement3 = Value
        End Set
    End Property
    Public Property NominalElement4() As String
        Get
            NominalElement4 = mstrNominalElement4
        End Get
        Set(ByVal Value As String)
            mstrNominalElement4 = Value
        End Set
    End Property
    Public Property NominalElement5() As String
        Get
            NominalElement5 = mstrNominalElement5
        End Get
        Set(ByVal Value As String)
            mstrNominalElement5 = Value
        End Set
    End Property
    Public Property NominalElement6() As String
        Get
            NominalElement6 = mstrNominalElement6
        End Get
        Set(ByVal Value As String)
            mstrNominalElement6 = Value
        End Set
    End Property
    Public Property NominalElement7() As String
        Get
            NominalElement7 = mstrNominalElement7
        End Get
        Set(ByVal Value As String)
            mstrNominalElement7 = Value
        End Set
    End Property
    Public Property NominalElement8() As String
        Get
            NominalElement8 = mstrNominalElement8
        End Get
        Set(ByVal Value As String)
            mstrNominalElement8 = Value
        End Set
    End Property

#End Region

End Class
