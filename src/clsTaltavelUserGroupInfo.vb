' Maps one row of DSDBA.USER_GROUP_INFO, keyed by user_group, onto private fields that are exposed
' as read/write properties. A caller sets ConnectString and UserGroup, then calls Retrieve to load
' the row into the fields, Save to insert or update the row from the fields, or Delete to remove
' it. Save treats a zero number or an empty string as no value and writes NULL for it. Retrieve
' leaves a field untouched when its column is NULL, so a zero that was saved reads back as
' whatever the field held before. Each database method opens its own connection, catches errors
' into ErrorMessage, and reports failure through its return value.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelUserGroupInfo

    ''' <summary>
    ''' Connection string each database method uses to open a new SqlConnection; it must be set
    ''' before Save, Retrieve or Delete.
    ''' </summary>
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    ''' <summary>
    ''' When True, the message of every caught exception is also written to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the message of the last caught exception or failed Save check. No method clears it, so
    ''' it can still hold a message from an earlier call; read it only after a failing return.
    ''' </summary>
    Private mstrErrorMessage As String
    Private mstrUserGroup As String
    ''' <summary>
    ''' Numeric settings: zero stands for no value, because Save writes NULL for 0 and Retrieve
    ''' skips NULL columns.
    ''' </summary>
    Private mdblInvmatchMinusPct As Double
    Private mdblInvmatchMinusVal As Double
    Private mdblInvmatchPlusPct As Double
    Private mdblInvmatchPlusVal As Double
    ''' <summary>
    ''' String settings: an empty string or Nothing stands for no value and is written as NULL.
    ''' </summary>
    Private mstrAdvancedMatching As String
    Private mdblBudgetPeriodPct As Double
    Private mdblBudgetYearPct As Double
    Private mdblBudgetTotalPct As Double
    ''' <summary>
    ''' Integer rather than Double, but it keeps the same rule that zero is stored as NULL.
    ''' </summary>
    Private mintGrnQuantityPct As Integer
    Private mstrAddGrnItems As String
    Private mstrCanPrintPreview As String
    Private mstrAutocalcDelydate As String
    Private mstrAccountEnq As String
    Private mstrItemEnq As String
    Private mstrChangeLicence As String
    Private mstrCompleteSalesOrder As String
    Private mstrCompletePurchaseOrder As String
    Private mstrTimesheetEntryType As String
    Private mstrCanViewCostOfSales As String
    Private mstrCanChangeCostOfSales As String
    Private mstrStockEnq As String
    Private mstrUnmatching As String
    Private mstrImport As String
    Private mstrExport As String
    Private mstrModifyNominal As String
    Private mstrDynamicEnq As String

    ''' <summary>
    ''' Inserts or updates the row whose user_group equals UserGroup. It returns UserGroup when
    ''' exactly one row was written, otherwise an empty string. It selects the row, lets a
    ''' SqlCommandBuilder derive INSERT and UPDATE commands from that SELECT, copies every field
    ''' into the row, then calls Update. An exception from conn.Open is outside the Try and reaches
    ''' the caller; later exceptions are caught into ErrorMessage.
    ''' </summary>
    Public Function Save() As String

        Dim strSQL As String
        Dim ds As DataSet
        Dim dr As DataRow
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim cb As SqlClient.SqlCommandBuilder
        Dim cn As SqlClient.SqlConnection
        Dim intUpdatedRows As Integer

        ' Default result. It stays empty on a failed check, on an exception, or when Update
        ' reports a count other than 1.
        Save = ""
        Dim conn As New SqlClient.SqlConnection

        conn.ConnectionString = mstrConnection
        conn.Open()
        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.USER_GROUP_INFO" & vbNewLine
            strSQL = strSQL & " WHERE user_group = @user_group" & vbNewLine
            cmd = New SqlCommand(strSQL, conn)
            ' If maps Nothing to an empty string so the parameter always has a value; an unset
            ' UserGroup therefore searches for an empty key.
            cmd.Parameters.AddWithValue("@user_group", If(mstrUserGroup, ""))
            da = New SqlDataAdapter
            ds = New DataSet("dsInsert")

            da.SelectCommand = cmd
            da.Fill(ds, "Insert")
            ' The builder attaches to da and supplies the INSERT and UPDATE commands that Update
            ' uses, so it must be created after SelectCommand is set. Generating the UPDATE needs
            ' a primary key or unique column in the selected table.
            cb = New SqlClient.SqlCommandBuilder(da)

            ' Using disposes the connection when the block ends, including on the early Return
            ' below.
            Using conn
                ' No match means insert: the blank row added here is sent as an INSERT by Update.
                ' A match means update: the first row is changed in place and sent as an UPDATE.
                If ds.Tables(0).Rows.Count = 0 Then
                    dr = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(dr)
                Else
                    dr = ds.Tables(0).Rows(0)
                End If

                ' UserGroup is the only required field, and VB compares Nothing equal to "", so
                ' Nothing fails too. The Return leaves before Update, so nothing reaches the
                ' database and Save returns "".
                If mstrUserGroup <> "" Then dr("user_group") = mstrUserGroup Else mstrErrorMessage = "The property for string field UserGroup cannot be null." : Return Save
                ' For each setting a nonzero or non-empty value is copied, otherwise the column is
                ' set to NULL. Example: InvmatchMinusPct = 2.5 writes 2.5, while 0 writes NULL, so
                ' a real zero cannot be stored and reads back as unset.
                If mdblInvmatchMinusPct <> 0 Then dr("invmatch_minus_pct") = mdblInvmatchMinusPct Else dr("invmatch_minus_pct") = DBNull.Value
                If mdblInvmatchMinusVal <> 0 Then dr("invmatch_minus_val") = mdblInvmatchMinusVal Else dr("invmatch_minus_val") = DBNull.Value
                If mdblInvmatchPlusPct <> 0 Then dr("invmatch_plus_pct") = mdblInvmatchPlusPct Else dr("invmatch_plus_pct") = DBNull.Value
                If mdblInvmatchPlusVal <> 0 Then dr("invmatch_plus_val") = mdblInvmatchPlusVal Else dr("invmatch_plus_val") = DBNull.Value
                If mstrAdvancedMatching <> "" Then dr("advanced_matching") = mstrAdvancedMatching Else dr("advanced_matching") = DBNull.Value
                If mdblBudgetPeriodPct <> 0 Then dr("budget_period_pct") = mdblBudgetPeriodPct Else dr("budget_period_pct") = DBNull.Value
                If mdblBudgetYearPct <> 0 Then dr("budget_year_pct") = mdblBudgetYearPct Else dr("budget_year_pct") = DBNull.Value
                If mdblBudgetTotalPct <> 0 Then dr("budget_total_pct") = mdblBudgetTotalPct Else dr("budget_total_pct") = DBNull.Value
                If mintGrnQuantityPct <> 0 Then dr("grn_quantity_pct") = mintGrnQuantityPct Else dr("grn_quantity_pct") = DBNull.Value
                If mstrAddGrnItems <> "" Then dr("add_grn_items") = mstrAddGrnItems Else dr("add_grn_items") = DBNull.Value
                If mstrCanPrintPreview <> "" Then dr("Can_Print_Preview") = mstrCanPrintPreview Else dr("Can_Print_Preview") = DBNull.Value
                If mstrAutocalcDelydate <> "" Then dr("autocalc_delydate") = mstrAutocalcDelydate Else dr("autocalc_delydate") = DBNull.Value
                If mstrAccountEnq <> "" Then dr("account_enq") = mstrAccountEnq Else dr("account_enq") = DBNull.Value
                If mstrItemEnq <> "" Then dr("item_enq") = mstrItemEnq Else dr("item_enq") = DBNull.Value
                If mstrChangeLicence <> "" Then dr("change_licence") = mstrChangeLicence Else dr("change_licence") = DBNull.Value
                If mstrCompleteSalesOrder <> "" Then dr("complete_sales_order") = mstrCompleteSalesOrder Else dr("complete_sales_order") = DBNull.Value
                If mstrCompletePurchaseOrder <> "" Then dr("complete_purchase_order") = mstrCompletePurchaseOrder Else dr("complete_purchase_order") = DBNull.Value
                If mstrTimesheetEntryType <> "" Then dr("timesheet_entry_type") = mstrTimesheetEntryType Else dr("timesheet_entry_type") = DBNull.Value
                If mstrCanViewCostOfSales <> "" Then dr("can_view_cost_of_sales") = mstrCanViewCostOfSales Else dr("can_view_cost_of_sales") = DBNull.Value
                If mstrCanChangeCostOfSales <> "" Then dr("can_change_cost_of_sales") = mstrCanChangeCostOfSales Else dr("can_change_cost_of_sales") = DBNull.Value
                If mstrStockEnq <> "" Then dr("stock_enq") = mstrStockEnq Else dr("stock_enq") = DBNull.Value
                If mstrUnmatching <> "" Then dr("unmatching") = mstrUnmatching Else dr("unmatching") = DBNull.Value
                If mstrImport <> "" Then dr("import") = mstrImport Else dr("import") = DBNull.Value
                If mstrExport <> "" Then dr("export") = mstrExport Else dr("export") = DBNull.Value
                If mstrModifyNominal <> "" Then dr("modify_nominal") = mstrModifyNominal Else dr("modify_nominal") = DBNull.Value
                ' Any failure while assigning dynamic_enq, such as the table having no column of
                ' that name, is swallowed so that the rest of the row is still saved.
                Try
                    If mstrDynamicEnq <> "" Then dr("dynamic_enq") = mstrDynamicEnq Else dr("dynamic_enq") = DBNull.Value
                Catch ex As Exception
                    ' ignore
                End Try

                ' Update returns the number of rows it sent to the database. One inserted or
                ' updated row gives 1.
                intUpdatedRows = da.Update(ds, "Insert")

                ' Example: saving UserGroup "SALES" over an existing row updates it, Update
                ' returns 1, and Save returns "SALES". Any other count leaves the result as "".
                If intUpdatedRows = 1 Then
                    Save = mstrUserGroup
                End If
            End Using

            da = Nothing
            ds = Nothing
        Catch ex As Exception
            ' Errors land here with the result still at its default. The message is kept for the
            ' caller and printed only in testing mode.
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        conn.Close()

    End Function

    ''' <summary>
    ''' Loads the row whose user_group equals UserGroup into the fields. It returns True only when
    ''' exactly one row matched. Zero or several matches leave every field as it was and return
    ''' False without setting ErrorMessage; an exception returns False with ErrorMessage set.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String
        Dim ds As DataSet
        Dim dr As DataRow
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim cn As SqlClient.SqlConnection

        Retrieve = False
        Dim conn As New SqlClient.SqlConnection

        conn.ConnectionString = mstrConnection
        conn.Open()
        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.USER_GROUP_INFO" & vbNewLine
            strSQL = strSQL & " WHERE user_group = @user_group" & vbNewLine

            cmd = New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue("@user_group", If(mstrUserGroup, ""))
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")

            ' Option Strict Off lets each Object column value convert implicitly to the type of
            ' its field.
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)
                ' user_group is read without a NULL check; Save never writes NULL to it.
                mstrUserGroup = dr("user_group")
                ' A NULL column leaves the field unchanged rather than resetting it, so reusing
                ' one object for another group can carry values over. Example: a field holding 5
                ' from an earlier Retrieve stays 5 when the new row has NULL.
                If dr.IsNull("invmatch_minus_pct") = False Then mdblInvmatchMinusPct = dr("invmatch_minus_pct")
                If dr.IsNull("invmatch_minus_val") = False Then mdblInvmatchMinusVal = dr("invmatch_minus_val")
                If dr.IsNull("invmatch_plus_pct") = False Then mdblInvmatchPlusPct = dr("invmatch_plus_pct")
                If dr.IsNull("invmatch_plus_val") = False Then mdblInvmatchPlusVal = dr("invmatch_plus_val")
                If dr.IsNull("advanced_matching") = False Then mstrAdvancedMatching = dr("advanced_matching")
                If dr.IsNull("budget_period_pct") = False Then mdblBudgetPeriodPct = dr("budget_period_pct")
                If dr.IsNull("budget_year_pct") = False Then mdblBudgetYearPct = dr("budget_year_pct")
                If dr.IsNull("budget_total_pct") = False Then mdblBudgetTotalPct = dr("budget_total_pct")
                If dr.IsNull("grn_quantity_pct") = False Then mintGrnQuantityPct = dr("grn_quantity_pct")
                If dr.IsNull("add_grn_items") = False Then mstrAddGrnItems = dr("add_grn_items")
                If dr.IsNull("Can_Print_Preview") = False Then mstrCanPrintPreview = dr("Can_Print_Preview")
                If dr.IsNull("autocalc_delydate") = False Then mstrAutocalcDelydate = dr("autocalc_delydate")
                If dr.IsNull("account_enq") = False Then mstrAccountEnq = dr("account_enq")
                If dr.IsNull("item_enq") = False Then mstrItemEnq = dr("item_enq")
                If dr.IsNull("change_licence") = False Then mstrChangeLicence = dr("change_licence")
                If dr.IsNull("complete_sales_order") = False Then mstrCompleteSalesOrder = dr("complete_sales_order")
                If dr.IsNull("complete_purchase_order") = False Then mstrCompletePurchaseOrder = dr("complete_purchase_order")
                If dr.IsNull("timesheet_entry_type") = False Then mstrTimesheetEntryType = dr("timesheet_entry_type")
                If dr.IsNull("can_view_cost_of_sales") = False Then mstrCanViewCostOfSales = dr("can_view_cost_of_sales")
                If dr.IsNull("can_change_cost_of_sales") = False Then mstrCanChangeCostOfSales = dr("can_change_cost_of_sales")
                If dr.IsNull("stock_enq") = False Then mstrStockEnq = dr("stock_enq")
                If dr.IsNull("unmatching") = False Then mstrUnmatching = dr("unmatching")
                If dr.IsNull("import") = False Then mstrImport = dr("import")
                If dr.IsNull("export") = False Then mstrExport = dr("export")
                If dr.IsNull("modify_nominal") = False Then mstrModifyNominal = dr("modify_nominal")
                ' As in Save, a failure reading dynamic_enq, such as the column being absent, is
                ' ignored so that the other fields still load.
                Try
                    If dr.IsNull("dynamic_enq") = False Then mstrDynamicEnq = dr("dynamic_enq")
                Catch ex As Exception
                    ' ignore
                End Try
                Retrieve = True
            End If

            da = Nothing
            ds = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        conn.Close()

    End Function

    ''' <summary>
    ''' Deletes every row whose user_group equals UserGroup and returns the count from
    ''' ExecuteNonQuery, so 0 means no row matched. An exception also returns 0; only the message
    ''' then set in ErrorMessage marks that case.
    ''' </summary>
    Public Function Delete() As Integer

        Dim strSQL As String
        Dim cmd As SqlClient.SqlCommand
        Dim cn As SqlClient.SqlConnection

        Delete = 0
        Dim conn As New SqlClient.SqlConnection

        conn.ConnectionString = mstrConnection
        conn.Open()
        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.USER_GROUP_INFO" & vbNewLine
            strSQL = strSQL & " WHERE user_group = @user_group" & vbNewLine
            cmd = New SqlCommand(strSQL, conn)
            ' Same Nothing-to-empty mapping as in Save and Retrieve, so an unset UserGroup deletes
            ' only rows with an empty key.
            cmd.Parameters.AddWithValue("@user_group", If(mstrUserGroup, ""))

            Delete = cmd.ExecuteNonQuery()
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        conn.Close()

    End Function

    ''' <summary>
    ''' Must be set before any database method, because each one opens a new connection with this
    ''' value.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property

    ''' <summary>
    ''' Turns on console output of caught error messages.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by the database methods on failure and also settable by the caller.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Key property: set it before Retrieve, Save or Delete; Save fails its check when it is empty.
    ''' </summary>
    Public Property UserGroup() As String
        Get
            UserGroup = mstrUserGroup
        End Get
        Set(ByVal Value As String)
            mstrUserGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero means unset, because Save stores NULL for it.
    ''' </summary>
    Public Property InvmatchMinusPct() As Double
        Get
            InvmatchMinusPct = mdblInvmatchMinusPct
        End Get
        Set(ByVal Value As Double)
            mdblInvmatchMinusPct = Value
        End Set
    End Property

    Public Property InvmatchMinusVal() As Double
        Get
            InvmatchMinusVal = mdblInvmatchMinusVal
        End Get
        Set(ByVal Value As Double)
            mdblInvmatchMinusVal = Value
        End Set
    End Property

    Public Property InvmatchPlusPct() As Double
        Get
            InvmatchPlusPct = mdblInvmatchPlusPct
        End Get
        Set(ByVal Value As Double)
            mdblInvmatchPlusPct = Value
        End Set
    End Property

    Public Property InvmatchPlusVal() As Double
        Get
            InvmatchPlusVal = mdblInvmatchPlusVal
        End Get
        Set(ByVal Value As Double)
            mdblInvmatchPlusVal = Value
        End Set
    End Property

    Public Property AdvancedMatching() As String
        Get
            AdvancedMatching = mstrAdvancedMatching
        End Get
        Set(ByVal Value As String)
            mstrAdvancedMatching = Value
        End Set
    End Property

    ''' <summary>
    ''' Budget percentages follow the same rule: 0 is written as NULL.
    ''' </summary>
    Public Property BudgetPeriodPct() As Double
        Get
            BudgetPeriodPct = mdblBudgetPeriodPct
        End Get
        Set(ByVal Value As Double)
            mdblBudgetPeriodPct = Value
        End Set
    End Property

    Public Property BudgetYearPct() As Double
        Get
            BudgetYearPct = mdblBudgetYearPct
        End Get
        Set(ByVal Value As Double)
            mdblBudgetYearPct = Value
        End Set
    End Property

    Public Property BudgetTotalPct() As Double
        Get
            BudgetTotalPct = mdblBudgetTotalPct
        End Get
        Set(ByVal Value As Double)
            mdblBudgetTotalPct = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer-valued setting; zero is stored as NULL like the Double settings.
    ''' </summary>
    Public Property GrnQuantityPct() As Integer
        Get
            GrnQuantityPct = mintGrnQuantityPct
        End Get
        Set(ByVal Value As Integer)
            mintGrnQuantityPct = Value
        End Set
    End Property

    ''' <summary>
    ''' String settings from here on are stored as NULL when empty or Nothing.
    ''' </summary>
    Public Property AddGrnItems() As String
        Get
            AddGrnItems = mstrAddGrnItems
        End Get
        Set(ByVal Value As String)
            mstrAddGrnItems = Value
        End Set
    End Property

    Public Property CanPrintPreview() As String
        Get
            Return mstrCanPrintPreview
        End Get
        Set(ByVal Value As String)
            mstrCanPrintPreview = Value
        End Set
    End Property

    Public Property AutocalcDelydate() As String
        Get
            AutocalcDelydate = mstrAutocalcDelydate
        End Get
        Set(ByVal Value As String)
            mstrAutocalcDelydate = Value
        End Set
    End Property

    Public Property AccountEnq() As String
        Get
            AccountEnq = mstrAccountEnq
        End Get
        Set(ByVal Value As String)
            mstrAccountEnq = Value
        End Set
    End Property

    Public Property ItemEnq() As String
        Get
            ItemEnq = mstrItemEnq
        End Get
        Set(ByVal Value As String)
            mstrItemEnq = Value
        End Set
    End Property

    Public Property ChangeLicence() As String
        Get
            ChangeLicence = mstrChangeLicence
        End Get
        Set(ByVal Value As String)
            mstrChangeLicence = Value
        End Set
    End Property

    Public Property CompleteSalesOrder() As String
        Get
            CompleteSalesOrder = mstrCompleteSalesOrder
        End Get
        Set(ByVal Value As String)
            mstrCompleteSalesOrder = Value
        End Set
    End Property

    Public Property CompletePurchaseOrder() As String
        Get
            CompletePurchaseOrder = mstrCompletePurchaseOrder
        End Get
        Set(ByVal Value As String)
            mstrCompletePurchaseOrder = Value
        End Set
    End Property

    Public Property TimesheetEntryType() As String
        Get
            TimesheetEntryType = mstrTimesheetEntryType
        End Get
        Set(ByVal Value As String)
            mstrTimesheetEntryType = Value
        End Set
    End Property

    Public Property CanViewCostOfSales() As String
        Get
            CanViewCostOfSales = mstrCanViewCostOfSales
        End Get
        Set(ByVal Value As String)
            mstrCanViewCostOfSales = Value
        End Set
    End Property

    Public Property CanChangeCostOfSales() As String
        Get
            CanChangeCostOfSales = mstrCanChangeCostOfSales
        End Get
        Set(ByVal Value As String)
            mstrCanChangeCostOfSales = Value
        End Set
    End Property

    Public Property StockEnq() As String
        Get
            StockEnq = mstrStockEnq
        End Get
        Set(ByVal Value As String)
            mstrStockEnq = Value
        End Set
    End Property

    Public Property Unmatching() As String
        Get
            Unmatching = mstrUnmatching
        End Get
        Set(ByVal Value As String)
            mstrUnmatching = Value
        End Set
    End Property

    Public Property Import() As String
        Get
            Import = mstrImport
        End Get
        Set(ByVal Value As String)
            mstrImport = Value
        End Set
    End Property

    Public Property Export() As String
        Get
            Export = mstrExport
        End Get
        Set(ByVal Value As String)
            mstrExport = Value
        End Set
    End Property

    Public Property ModifyNominal() As String
        Get
            ModifyNominal = mstrModifyNominal
        End Get
        Set(ByVal Value As String)
            mstrModifyNominal = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the dynamic_enq column, whose read and write failures are ignored by Retrieve and
    ''' Save.
    ''' </summary>
    Public Property DynamicEnq() As String
        Get
            DynamicEnq = (mstrDynamicEnq)
        End Get
        Set(ByVal Value As String)
            mstrDynamicEnq = Value
        End Set
    End Property

End Class
