' Loads and saves one row of per-company, per-user-group settings in PCSDBA.USERGROUP_SETTINGS,
' keyed by COMPANY and USERGROUP. The DatabaseLogon object must be assigned first, because both
' Save and Retrieve take the connection string, company code and default user group from it.
' Retrieve copies the row's columns into the private fields, and the properties expose them. Save
' writes those fields back, inserting a row when none exists. Both methods report success as a
' Boolean and put any failure text in ErrorMessage.
Imports FenbeNix.DatabaseAccess

Public Class clsPXUserGroupSettings

#Region "Class Level Variables"

    ''' <summary>
    ''' Supplies ConnectString, CompanyCode and UserGroup. If it is Nothing, Save and Retrieve throw
    ''' inside their Try blocks, store the exception message and return False.
    ''' </summary>
    Private mdl As clsDatabaseLogon

    ''' <summary>
    ''' Holds the text of the last validation failure or caught exception. Neither method clears it
    ''' when it succeeds.
    ''' </summary>
    Private mstrErrorMessage As String
    Private mstrSalesLedgers As String
    Private mstrPurchaseLedgers As String
    ''' <summary>
    ''' Save requires this field, SurchargeAccess and HousekeepingAccess to be non-empty. The other
    ''' text fields are optional.
    ''' </summary>
    Private mstrDepositsOnly As String
    Private mstrSurchargeAccess As String
    Private mstrHousekeepingAccess As String
    ''' <summary>
    ''' Read from and written to the STANDARD_INVOICES column, not a column named after settlements.
    ''' </summary>
    Private mstrSettlementInvoices As String
    Private mstrCorporatePackageInvoices As String
    Private mstrAllocateOnSaveGRN As String 'UAT(1170) 20200507

#End Region
    ''' <summary>
    ''' Selects the matching row and either updates it or adds a new one, then writes it through the
    ''' adapter. Returns True only when the database reports exactly one affected row.
    ''' </summary>
    Public Function Save(Optional ByVal strUserGroup As String = "") As Boolean
        Dim blnReturn As Boolean

        Try
            Dim strSQL As String
            ' Fill uses this connection while it is open and leaves it open; the Using block below
            ' disposes of it.
            Dim cnCallsManagement As New SqlClient.SqlConnection(mdl.ConnectString)

            cnCallsManagement.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM PCSDBA.USERGROUP_SETTINGS" & vbNewLine '  Changed the table name - SNIP-13 
            strSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            strSQL &= " AND USERGROUP = @USERGROUP"

            Dim cmdSelect As New SqlClient.SqlCommand(strSQL, cnCallsManagement)
            ' Passing "" instead of Nothing means the parameter always carries a value, so a
            ' missing company code simply matches no rows.
            cmdSelect.Parameters.AddWithValue("@COMPANY", If(mdl.CompanyCode, ""))
            ' An empty argument falls back to the logon's user group, so both methods address the
            ' same row when they are called with the same argument.
            If strUserGroup = "" Then
                cmdSelect.Parameters.AddWithValue("@USERGROUP", If(mdl.UserGroup, ""))
            Else
                cmdSelect.Parameters.AddWithValue("@USERGROUP", strUserGroup)
            End If
            Dim daData As New SqlClient.SqlDataAdapter
            Dim dsSaveRecord As New DataSet("dsInsert")
            Dim cmbInsert As SqlClient.SqlCommandBuilder
            Dim drSaveRecord As DataRow
            Dim intReturnCode As Integer

            daData.SelectCommand = cmdSelect

            daData.Fill(dsSaveRecord, "Insert")

            ' The builder creates the INSERT and UPDATE commands from the SELECT * text when
            ' Update runs. Updating an existing row therefore needs a key it can recognise on the
            ' table.
            cmbInsert = New SqlClient.SqlCommandBuilder(daData)

            ' Disposing the connection here covers every exit from the block, including the early
            ' validation Returns.
            Using cnCallsManagement

                If dsSaveRecord.Tables(0).Rows.Count = 0 Then

                    drSaveRecord = dsSaveRecord.Tables(0).NewRow
                    ' The new row is added before the key checks. If a check fails, the method
                    ' returns before Update, so nothing reaches the database.
                    dsSaveRecord.Tables(0).Rows.Add(drSaveRecord)

                    ' In Visual Basic, a string comparison treats Nothing as equal to "". A
                    ' company code of Nothing therefore fails this check as well.
                    If mdl.CompanyCode <> "" Then
                        drSaveRecord("COMPANY") = mdl.CompanyCode
                    Else
                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Return blnReturn
                    End If
                    If strUserGroup = "" Then
                        If mdl.UserGroup <> "" Then
                            drSaveRecord("USERGROUP") = mdl.UserGroup
                        Else
                            mstrErrorMessage = "The property for string field Usergroup cannot be null."
                            Return blnReturn
                        End If
                    Else
                        If strUserGroup <> "" Then
                            drSaveRecord("USERGROUP") = strUserGroup
                        Else
                            mstrErrorMessage = "The property for string field Usergroup cannot be null."
                            Return blnReturn
                        End If
                    End If

                Else
                    ' An existing row keeps its COMPANY and USERGROUP values. Only the setting
                    ' columns below are overwritten.
                    drSaveRecord = dsSaveRecord.Tables(0).Rows(0)
                End If

                ' An empty or Nothing ledger value is stored as NULL rather than as an empty
                ' string.
                If mstrSalesLedgers <> "" Then
                    drSaveRecord("SALES_LEDGER") = mstrSalesLedgers
                Else
                    drSaveRecord("SALES_LEDGER") = DBNull.Value
                End If
                If mstrPurchaseLedgers <> "" Then
                    drSaveRecord("PURCHASE_LEDGER") = mstrPurchaseLedgers
                Else
                    drSaveRecord("PURCHASE_LEDGER") = DBNull.Value
                End If
                ' A failure here leaves the row half-filled in memory only. The early Return skips
                ' Update, so the stored row stays unchanged.
                If mstrDepositsOnly <> "" Then
                    drSaveRecord("DEPOSITS_ONLY") = mstrDepositsOnly
                Else
                    mstrErrorMessage = "The property for string field DepositsOnly cannot be null."
                    Return blnReturn
                End If
                If mstrSurchargeAccess <> "" Then
                    drSaveRecord("SURCHARGE_ACCESS") = mstrSurchargeAccess
                Else
                    mstrErrorMessage = "The property for string field SurchargeAccess cannot be null."
                    Return blnReturn
                End If
                If mstrHousekeepingAccess <> "" Then
                    drSaveRecord("HOUSEKEEPING_ACCESS") = mstrHousekeepingAccess
                Else
                    mstrErrorMessage = "The property for string field HousekeepingAccess cannot be null."
                    Return blnReturn
                End If
                If mstrSettlementInvoices <> "" Then
                    drSaveRecord("STANDARD_INVOICES") = mstrSettlementInvoices
                Else
                    drSaveRecord("STANDARD_INVOICES") = DBNull.Value
                End If
                If mstrCorporatePackageInvoices <> "" Then
                    drSaveRecord("CORPORATE_PACKAGE_INVOICES") = mstrCorporatePackageInvoices
                Else
                    drSaveRecord("CORPORATE_PACKAGE_INVOICES") = DBNull.Value
                End If
                'UAT(1170) 20200507, Updating "Allocate bins on save of GRN?" in database
                Try
                    ' The Try lets the save go ahead even if this column cannot be set, for
                    ' example when the table has no such column. An empty value is written as "N".
                    If mstrAllocateOnSaveGRN <> "" Then
                        drSaveRecord("ALLOCATE_ON_SAVE_GRN") = mstrAllocateOnSaveGRN
                    Else
                        drSaveRecord("ALLOCATE_ON_SAVE_GRN") = "N"
                    End If
                Catch ex As Exception
                End Try
                ' Update returns the number of rows it wrote. For example, one new or changed row
                ' gives 1 and sets the result to True; any other count leaves it False.
                intReturnCode = daData.Update(dsSaveRecord, "Insert")

                If intReturnCode = 1 Then
                    blnReturn = True
                End If

            End Using

            daData = Nothing
            dsSaveRecord = Nothing

            cnCallsManagement.Close()

        Catch ex As Exception
            ' Any database or conversion error ends up here, with the result still False.
            mstrErrorMessage = ex.Message
        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Loads the matching settings row into the fields and returns True only when exactly one row
    ''' is found.
    ''' </summary>
    Public Function Retrieve(Optional ByVal strUserGroup As String = "") As Boolean
        Dim blnReturn As Boolean

        ' These flags are reset to "N" before the query, so a missing row or a NULL column yields
        ' "N". SalesLedgers and PurchaseLedgers are not reset and keep whatever value they had
        ' before.
        mstrDepositsOnly = "N"
        mstrSurchargeAccess = "N"
        mstrHousekeepingAccess = "N"
        mstrSettlementInvoices = "N"
        mstrCorporatePackageInvoices = "N"
        mstrAllocateOnSaveGRN = "N" 'UAT(1170) 20200507

        Try

            Dim strSQL As String
            Dim cnCallsManagement As New SqlClient.SqlConnection(mdl.ConnectString)

            cnCallsManagement.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM PCSDBA.USERGROUP_SETTINGS" & vbNewLine '  Changed the table name - SNIP-13 
            strSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            strSQL &= " AND USERGROUP = @USERGROUP"

            Dim cmdSelect As New SqlClient.SqlCommand(strSQL, cnCallsManagement)
            cmdSelect.Parameters.AddWithValue("@COMPANY", If(mdl.CompanyCode, ""))
            If strUserGroup = "" Then
                cmdSelect.Parameters.AddWithValue("@USERGROUP", If(mdl.UserGroup, ""))
            Else
                cmdSelect.Parameters.AddWithValue("@USERGROUP", strUserGroup)
            End If
            Dim daData As New SqlClient.SqlDataAdapter
            Dim dsSource As New DataSet("dsLookup")
            Dim drSource As DataRow

            daData.SelectCommand = cmdSelect

            daData.Fill(dsSource, "Lookup")

            ' Zero rows or more than one row both return False. In that case the flags stay at
            ' their "N" defaults and the ledgers keep their prior values.
            If dsSource.Tables(0).Rows.Count = 1 Then

                drSource = dsSource.Tables(0).Rows(0)
                If Not drSource.IsNull("SALES_LEDGER") Then
                    ' The column value is converted implicitly from Object to String on
                    ' assignment.
                    mstrSalesLedgers = drSource("SALES_LEDGER")
                End If
                If Not drSource.IsNull("PURCHASE_LEDGER") Then
                    mstrPurchaseLedgers = drSource("PURCHASE_LEDGER")
                End If
                If Not drSource.IsNull("DEPOSITS_ONLY") Then
                    mstrDepositsOnly = drSource("DEPOSITS_ONLY")
                End If
                If Not drSource.IsNull("SURCHARGE_ACCESS") Then
                    mstrSurchargeAccess = drSource("SURCHARGE_ACCESS")
                End If
                If Not drSource.IsNull("HOUSEKEEPING_ACCESS") Then
                    mstrHousekeepingAccess = drSource("HOUSEKEEPING_ACCESS")
                End If
                If Not drSource.IsNull("STANDARD_INVOICES") Then
                    mstrSettlementInvoices = drSource("STANDARD_INVOICES")
                End If
                If Not drSource.IsNull("CORPORATE_PACKAGE_INVOICES") Then
                    mstrCorporatePackageInvoices = drSource("CORPORATE_PACKAGE_INVOICES")
                End If
                'UAT(1170) 20200507, retrieving "Allocate bins on save of GRN?" from database
                Try
                    ' The Try lets the load succeed if this column is absent; the field then stays
                    ' "N".
                    If Not drSource.IsNull("ALLOCATE_ON_SAVE_GRN") Then
                        mstrAllocateOnSaveGRN = drSource("ALLOCATE_ON_SAVE_GRN")
                    End If
                Catch ex As Exception

                End Try

                blnReturn = True

            End If

            daData = Nothing
            dsSource = Nothing

            cnCallsManagement.Close()

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try

        Return blnReturn

    End Function

#Region "Class Properties"

    ''' <summary>
    ''' Must be assigned before Save or Retrieve is called.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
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

    ''' <summary>
    ''' Save writes an empty or Nothing value as NULL in SALES_LEDGER.
    ''' </summary>
    Public Property SalesLedgers() As String
        Get
            Return mstrSalesLedgers
        End Get
        Set(ByVal Value As String)
            mstrSalesLedgers = Value
        End Set
    End Property

    Public Property PurchaseLedgers() As String
        Get
            Return mstrPurchaseLedgers
        End Get
        Set(ByVal Value As String)
            mstrPurchaseLedgers = Value
        End Set
    End Property

    ''' <summary>
    ''' Save fails with a message if this is empty or Nothing when it runs.
    ''' </summary>
    Public Property DepositsOnly() As String
        Get
            Return mstrDepositsOnly
        End Get
        Set(ByVal Value As String)
            mstrDepositsOnly = Value
        End Set
    End Property

    Public Property SurchargeAccess() As String
        Get
            Return mstrSurchargeAccess
        End Get
        Set(ByVal Value As String)
            mstrSurchargeAccess = Value
        End Set
    End Property

    Public Property HousekeepingAccess() As String
        Get
            Return mstrHousekeepingAccess
        End Get
        Set(ByVal Value As String)
            mstrHousekeepingAccess = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the STANDARD_INVOICES column in both Save and Retrieve.
    ''' </summary>
    Public Property SettlementInvoices() As String
        Get
            Return mstrSettlementInvoices
        End Get
        Set(ByVal Value As String)
            mstrSettlementInvoices = Value
        End Set
    End Property

    ''' <summary>
    ''' Save writes an empty or Nothing value as NULL in CORPORATE_PACKAGE_INVOICES.
    ''' </summary>
    Public Property CorporatePackageInvoices() As String
        Get
            Return mstrCorporatePackageInvoices
        End Get
        Set(ByVal Value As String)
            mstrCorporatePackageInvoices = Value
        End Set
    End Property
    'UAT(1170) 20200507

    Public Property AllocateOnSaveGRN() As String
        Get
            ' Retrieve sets this to "N" unless the row holds a value, and Save writes "N" when it
            ' is empty.
            Return mstrAllocateOnSaveGRN
        End Get
        Set(ByVal Value As String)
            mstrAllocateOnSaveGRN = Value
        End Set
    End Property

#End Region

End Class
