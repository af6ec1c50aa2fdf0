' Holds one row of PCSDBA.M_QUOTE_SETTINGS, keyed by company, and moves it between the database
' and a set of public properties. A caller sets ConnectString and Company, then calls Retrieve to
' load the row into the fields, Save to insert or update it from the fields, or Delete to remove
' it. Each of the three opens its own SqlConnection from the stored connection string, so no
' connection stays open between calls. Exceptions inside each method are caught and their message
' kept in ErrorMessage, echoed to the console when Testing is set, while the return value reports
' the outcome.
Option Explicit On
Option Strict On

Public Class clsQuoteSettings

    ''' <summary>
    ''' Connection string used by each method to open a new connection; it must be set before any
    ''' call, because Open runs before the Try block and its failure reaches the caller.
    ''' </summary>
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    ''' <summary>
    ''' When True, every caught exception message is also written to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Last error text, set by a caught exception or a failed required-field check in Save; the
    ''' methods assign it but never clear it.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key value: every SELECT and DELETE filters on COMPANY with this value, and Save returns it
    ''' on success.
    ''' </summary>
    Private mstrCompany As String
    ''' <summary>
    ''' ProspectLedger through AllowSmtp, except DefaultTemplate and MinMargin, are required by
    ''' Save: an empty or Nothing value stops the save before anything is written.
    ''' </summary>
    Private mstrProspectLedger As String
    Private mstrAreaKey As String
    Private mstrHomeArea As String
    Private mstrStandardVat As String
    Private mstrZeroVat As String
    Private mstrDefaultValidity As String
    Private mintDefaultTemplate As Integer
    Private mstrQuotationSavePathRoot As String
    Private mdblMinMargin As Double
    Private mstrAllowSmtp As String
    ''' <summary>
    ''' From here down the fields map to nullable columns: Save writes NULL for an empty string, a
    ''' zero number or an unset date, and Retrieve leaves the field unchanged when the column is
    ''' NULL.
    ''' </summary>
    Private mstrAllowQtyDps As String
    Private mintEuFlagOnRef As Integer
    Private mintDefaultOrdTemplate As Integer
    Private mstrDefaultUnknownItemId As String
    Private mstrDefaultUnknownItemNom As String
    Private mstrAttachmentFolder As String
    ''' <summary>
    ''' Save compares this with the Date default, midnight on 1 January of year 1, and treats that
    ''' value as unset.
    ''' </summary>
    Private mdtLastFolderRefresh As Date
    Private mdblMinOrderChargeGbp As Double
    Private mdblMinOrderChargeEur As Double
    Private mdblMinOrderChargeUsd As Double

    ''' <summary>
    ''' Inserts or updates the settings row for Company and returns Company when exactly one row was
    ''' written, or an empty string otherwise. It reads the current row with a keyed SELECT, lets a
    ''' SqlCommandBuilder derive the INSERT and UPDATE commands from that SELECT, edits or adds a
    ''' single DataRow, then writes it with one Update call. Example: for a company with no row, the
    ''' fill returns zero rows, a new row is added and filled, and Update inserts it and reports 1.
    ''' </summary>
    Public Function Save() As String

        Dim strReturn As String
        Dim strSQL As String
        Dim cnSave As SqlClient.SqlConnection
        Dim cmSave As SqlClient.SqlCommand
        Dim daSave As SqlClient.SqlDataAdapter
        Dim dsSave As DataSet
        Dim dcbSave As SqlClient.SqlCommandBuilder
        Dim drSave As DataRow
        Dim intAffected As Integer

        strReturn = ""

        cnSave = New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Opened outside the Try, so a bad connection string or an unreachable server throws to
        ' the caller instead of filling ErrorMessage.
        cnSave.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_SETTINGS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf

            cmSave = New SqlClient.SqlCommand(strSQL, cnSave)
            ' If() turns a Nothing Company into an empty string, so the parameter always carries a
            ' value.
            cmSave.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            daSave = New SqlClient.SqlDataAdapter
            dsSave = New DataSet("dsInsert")

            daSave.SelectCommand = cmSave
            daSave.Fill(dsSave, "Insert")

            ' Created after SelectCommand is set; the builder hooks the adapter and generates
            ' INSERT and UPDATE from the SELECT's schema when Update runs, which needs the table's
            ' key columns in the result.
            dcbSave = New SqlClient.SqlCommandBuilder(daSave)

            ' Using disposes the connection on every path out of this block, including the early
            ' Returns from the failed field checks below.
            Using cnSave

                ' No row for this key means a new row is added in memory and later inserted;
                ' otherwise the first fetched row is edited and later updated.
                If dsSave.Tables(0).Rows.Count = 0 Then
                    drSave = dsSave.Tables(0).NewRow
                    dsSave.Tables(0).Rows.Add(drSave)
                Else
                    drSave = dsSave.Tables(0).Rows(0)
                End If

                ' VB treats Nothing as equal to "", so Nothing and empty both fail these required
                ' checks. The first failing check, in the order below, sets the message and
                ' returns "" before Update, so the database is not touched. Example: Company set
                ' but ProspectLedger empty gives the ProspectLedger message and an empty result.
                If mstrCompany <> "" Then
                    drSave.Item("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return strReturn
                End If

                If mstrProspectLedger <> "" Then
                    drSave.Item("PROSPECT_LEDGER") = mstrProspectLedger
                Else
                    mstrErrorMessage = "The property for string field ProspectLedger cannot be null."
                    Return strReturn
                End If

                If mstrAreaKey <> "" Then
                    drSave.Item("AREA_KEY") = mstrAreaKey
                Else
                    mstrErrorMessage = "The property for string field AreaKey cannot be null."
                    Return strReturn
                End If

                If mstrHomeArea <> "" Then
                    drSave.Item("HOME_AREA") = mstrHomeArea
                Else
                    mstrErrorMessage = "The property for string field HomeArea cannot be null."
                    Return strReturn
                End If

                If mstrStandardVat <> "" Then
                    drSave.Item("STANDARD_VAT") = mstrStandardVat
                Else
                    mstrErrorMessage = "The property for string field StandardVat cannot be null."
                    Return strReturn
                End If

                If mstrZeroVat <> "" Then
                    drSave.Item("ZERO_VAT") = mstrZeroVat
                Else
                    mstrErrorMessage = "The property for string field ZeroVat cannot be null."
                    Return strReturn
                End If

                If mstrDefaultValidity <> "" Then
                    drSave.Item("DEFAULT_VALIDITY") = mstrDefaultValidity
                Else
                    mstrErrorMessage = "The property for string field DefaultValidity cannot be null."
                    Return strReturn
                End If

                ' Always written, so 0 is stored as 0 rather than NULL, unlike the optional
                ' integers below.
                drSave.Item("DEFAULT_TEMPLATE") = mintDefaultTemplate

                If mstrQuotationSavePathRoot <> "" Then
                    drSave.Item("QUOTATION_SAVE_PATH_ROOT") = mstrQuotationSavePathRoot
                Else
                    mstrErrorMessage = "The property for string field QuotationSavePathRoot cannot be null."
                    Return strReturn
                End If

                ' Written as is, including 0.
                drSave.Item("MIN_MARGIN") = mdblMinMargin

                If mstrAllowSmtp <> "" Then
                    drSave.Item("ALLOW_SMTP") = mstrAllowSmtp
                Else
                    mstrErrorMessage = "The property for string field AllowSmtp cannot be null."
                    Return strReturn
                End If

                ' Optional columns from here on: an empty string or Nothing is stored as NULL.
                If mstrAllowQtyDps <> "" Then
                    drSave.Item("ALLOW_QTY_DPS") = mstrAllowQtyDps
                Else
                    drSave.Item("ALLOW_QTY_DPS") = DBNull.Value
                End If

                ' Zero means unset: 0 is written as NULL, so this path never stores a 0, and a
                ' NULL read back by Retrieve leaves the field at its previous value.
                If mintEuFlagOnRef <> 0 Then
                    drSave.Item("EU_FLAG_ON_REF") = mintEuFlagOnRef
                Else
                    drSave.Item("EU_FLAG_ON_REF") = DBNull.Value
                End If

                If mintDefaultOrdTemplate <> 0 Then
                    drSave.Item("DEFAULT_ORD_TEMPLATE") = mintDefaultOrdTemplate
                Else
                    drSave.Item("DEFAULT_ORD_TEMPLATE") = DBNull.Value
                End If

                If mstrDefaultUnknownItemId <> "" Then
                    drSave.Item("DEFAULT_UNKNOWN_ITEM_ID") = mstrDefaultUnknownItemId
                Else
                    drSave.Item("DEFAULT_UNKNOWN_ITEM_ID") = DBNull.Value
                End If

                If mstrDefaultUnknownItemNom <> "" Then
                    drSave.Item("DEFAULT_UNKNOWN_ITEM_NOM") = mstrDefaultUnknownItemNom
                Else
                    drSave.Item("DEFAULT_UNKNOWN_ITEM_NOM") = DBNull.Value
                End If

                If mstrAttachmentFolder <> "" Then
                    drSave.Item("ATTACHMENT_FOLDER") = mstrAttachmentFolder
                Else
                    drSave.Item("ATTACHMENT_FOLDER") = DBNull.Value
                End If

                ' The literal equals the Date default, so a date that was never assigned is
                ' written as NULL.
                If mdtLastFolderRefresh <> #12:00:00 AM# Then
                    drSave.Item("LAST_FOLDER_REFRESH") = mdtLastFolderRefresh
                Else
                    drSave.Item("LAST_FOLDER_REFRESH") = DBNull.Value
                End If

                ' For a Double, Nothing is 0.0, so a charge of 0 is stored as NULL while, for
                ' example, 25.5 is stored as 25.5; the EUR and USD charges below follow the same
                ' rule.
                If mdblMinOrderChargeGbp <> Nothing Then
                    drSave.Item("MIN_ORDER_CHARGE_GBP") = mdblMinOrderChargeGbp
                Else
                    drSave.Item("MIN_ORDER_CHARGE_GBP") = DBNull.Value
                End If

                If mdblMinOrderChargeEur <> Nothing Then
                    drSave.Item("MIN_ORDER_CHARGE_EUR") = mdblMinOrderChargeEur
                Else
                    drSave.Item("MIN_ORDER_CHARGE_EUR") = DBNull.Value
                End If

                If mdblMinOrderChargeUsd <> Nothing Then
                    drSave.Item("MIN_ORDER_CHARGE_USD") = mdblMinOrderChargeUsd
                Else
                    drSave.Item("MIN_ORDER_CHARGE_USD") = DBNull.Value
                End If

                ' Update runs the derived INSERT for an added row or UPDATE for an edited one; a
                ' database error or a concurrency conflict raises an exception that the Catch
                ' records.
                intAffected = daSave.Update(dsSave, "Insert")

                ' Only a count of exactly 1 is taken as success; any other count leaves the result
                ' empty.
                If intAffected = 1 Then
                    strReturn = mstrCompany
                End If

            End Using

            daSave = Nothing
            dsSave = Nothing

        Catch objException As Exception

            ' Any exception from the select, the builder or the update ends here, and the method
            ' then returns "".
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        ' Closes the connection on paths where the Using block was not reached; Close on an
        ' already disposed connection raises no error.
        cnSave.Close()

        Return strReturn

    End Function

    ''' <summary>
    ''' Loads the row keyed by Company into the fields and returns True only when exactly one row is
    ''' found; zero rows returns False without setting ErrorMessage. Required columns are converted
    ''' directly, so a NULL in one of them throws inside the Try, returns False and leaves the
    ''' fields assigned before it already overwritten.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim cnRetrieve As SqlClient.SqlConnection
        Dim cmSelect As SqlClient.SqlCommand
        Dim daSelect As SqlClient.SqlDataAdapter
        Dim dsSelect As DataSet
        Dim drSelect As DataRow

        cnRetrieve = New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        cnRetrieve.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_SETTINGS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf

            cmSelect = New SqlClient.SqlCommand(strSQL, cnRetrieve)
            cmSelect.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            daSelect = New SqlClient.SqlDataAdapter
            dsSelect = New DataSet("dsLookup")

            daSelect.SelectCommand = cmSelect
            daSelect.Fill(dsSelect, "Lookup")

            If dsSelect.Tables(0).Rows.Count = 1 Then

                drSelect = dsSelect.Tables(0).Rows(0)

                mstrCompany = CStr(drSelect("COMPANY"))
                mstrProspectLedger = CStr(drSelect("PROSPECT_LEDGER"))
                mstrAreaKey = CStr(drSelect("AREA_KEY"))
                mstrHomeArea = CStr(drSelect("HOME_AREA"))
                mstrStandardVat = CStr(drSelect("STANDARD_VAT"))
                mstrZeroVat = CStr(drSelect("ZERO_VAT"))
                mstrDefaultValidity = CStr(drSelect("DEFAULT_VALIDITY"))
                mintDefaultTemplate = CInt(drSelect("DEFAULT_TEMPLATE"))
                mstrQuotationSavePathRoot = CStr(drSelect("QUOTATION_SAVE_PATH_ROOT"))
                mdblMinMargin = CDbl(drSelect("MIN_MARGIN"))
                mstrAllowSmtp = CStr(drSelect("ALLOW_SMTP"))
                ' Nullable columns are read only when not NULL; otherwise the field keeps its
                ' current value, which is the type default on a new instance, and Save would turn
                ' that default back into NULL.
                If Not drSelect.IsNull("ALLOW_QTY_DPS") Then
                    mstrAllowQtyDps = CStr(drSelect("ALLOW_QTY_DPS"))
                End If
                If Not drSelect.IsNull("EU_FLAG_ON_REF") Then
                    mintEuFlagOnRef = CInt(drSelect("EU_FLAG_ON_REF"))
                End If
                If Not drSelect.IsNull("DEFAULT_ORD_TEMPLATE") Then
                    mintDefaultOrdTemplate = CInt(drSelect("DEFAULT_ORD_TEMPLATE"))
                End If
                If Not drSelect.IsNull("DEFAULT_UNKNOWN_ITEM_ID") Then
                    mstrDefaultUnknownItemId = CStr(drSelect("DEFAULT_UNKNOWN_ITEM_ID"))
                End If
                If Not drSelect.IsNull("DEFAULT_UNKNOWN_ITEM_NOM") Then
                    mstrDefaultUnknownItemNom = CStr(drSelect("DEFAULT_UNKNOWN_ITEM_NOM"))
                End If
                If Not drSelect.IsNull("ATTACHMENT_FOLDER") Then
                    mstrAttachmentFolder = CStr(drSelect("ATTACHMENT_FOLDER"))
                End If
                If Not drSelect.IsNull("LAST_FOLDER_REFRESH") Then
                    mdtLastFolderRefresh = CDate(drSelect("LAST_FOLDER_REFRESH"))
                End If
                If Not drSelect.IsNull("MIN_ORDER_CHARGE_GBP") Then
                    mdblMinOrderChargeGbp = CDbl(drSelect("MIN_ORDER_CHARGE_GBP"))
                End If
                If Not drSelect.IsNull("MIN_ORDER_CHARGE_EUR") Then
                    mdblMinOrderChargeEur = CDbl(drSelect("MIN_ORDER_CHARGE_EUR"))
                End If
                If Not drSelect.IsNull("MIN_ORDER_CHARGE_USD") Then
                    mdblMinOrderChargeUsd = CDbl(drSelect("MIN_ORDER_CHARGE_USD"))
                End If

                blnReturn = True

            End If

            daSelect = Nothing
            dsSelect = Nothing

        Catch objException As Exception

            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnRetrieve.Close()

        Return blnReturn

    End Function

    ''' <summary>
    ''' Deletes every row whose COMPANY matches and returns the count from ExecuteNonQuery, which is
    ''' 0 both when no row matched and when an exception was caught.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intReturn As Integer = 0
        Dim strSQL As String
        Dim cnDelete As SqlClient.SqlConnection
        Dim cmDelete As SqlClient.SqlCommand

        cnDelete = New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        cnDelete.Open()

        Try

            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_SETTINGS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf

            cmDelete = New SqlClient.SqlCommand(strSQL, cnDelete)
            cmDelete.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))

            intReturn = cmDelete.ExecuteNonQuery()

        Catch objException As Exception

            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnDelete.Close()

        Return intReturn

    End Function


    ''' <summary>
    ''' Must be set before Save, Retrieve or Delete, each of which opens a fresh connection from it.
    ''' </summary>
    Public Property ConnectString As String
        Get
            Return mstrConnection
        End Get
        Set(Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property

    Public Property Testing As Boolean
        Get
            Return mblnTesting
        End Get
        Set(Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage As String
        Get
            Return mstrErrorMessage
        End Get
        Set(Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property Company As String
        Get
            Return mstrCompany
        End Get
        Set(Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property ProspectLedger As String
        Get
            Return mstrProspectLedger
        End Get
        Set(Value As String)
            mstrProspectLedger = Value
        End Set
    End Property

    Public Property AreaKey As String
        Get
            Return mstrAreaKey
        End Get
        Set(Value As String)
            mstrAreaKey = Value
        End Set
    End Property

    Public Property HomeArea As String
        Get
            Return mstrHomeArea
        End Get
        Set(Value As String)
            mstrHomeArea = Value
        End Set
    End Property

    Public Property StandardVat As String
        Get
            Return mstrStandardVat
        End Get
        Set(Value As String)
            mstrStandardVat = Value
        End Set
    End Property

    Public Property ZeroVat As String
        Get
            Return mstrZeroVat
        End Get
        Set(Value As String)
            mstrZeroVat = Value
        End Set
    End Property

    Public Property DefaultValidity As String
        Get
            Return mstrDefaultValidity
        End Get
        Set(Value As String)
            mstrDefaultValidity = Value
        End Set
    End Property

    Public Property DefaultTemplate As Integer
        Get
            Return mintDefaultTemplate
        End Get
        Set(Value As Integer)
            mintDefaultTemplate = Value
        End Set
    End Property

    Public Property QuotationSavePathRoot As String
        Get
            Return mstrQuotationSavePathRoot
        End Get
        Set(Value As String)
            mstrQuotationSavePathRoot = Value
        End Set
    End Property

    Public Property MinMargin As Double
        Get
            Return mdblMinMargin
        End Get
        Set(Value As Double)
            mdblMinMargin = Value
        End Set
    End Property

    Public Property AllowSmtp As String
        Get
            Return mstrAllowSmtp
        End Get
        Set(Value As String)
            mstrAllowSmtp = Value
        End Set
    End Property

    Public Property AllowQtyDps As String
        Get
            Return mstrAllowQtyDps
        End Get
        Set(Value As String)
            mstrAllowQtyDps = Value
        End Set
    End Property

    Public Property EuFlagOnRef As Integer
        Get
            Return mintEuFlagOnRef
        End Get
        Set(Value As Integer)
            mintEuFlagOnRef = Value
        End Set
    End Property

    Public Property DefaultOrdTemplate As Integer
        Get
            Return mintDefaultOrdTemplate
        End Get
        Set(Value As Integer)
            mintDefaultOrdTemplate = Value
        End Set
    End Property

    Public Property DefaultUnknownItemId As String
        Get
            Return mstrDefaultUnknownItemId
        End Get
        Set(Value As String)
            mstrDefaultUnknownItemId = Value
        End Set
    End Property

    Public Property DefaultUnknownItemNom As String
        Get
            Return mstrDefaultUnknownItemNom
        End Get
        Set(Value As String)
            mstrDefaultUnknownItemNom = Value
        End Set
    End Property

    Public Property AttachmentFolder As String
        Get
            Return mstrAttachmentFolder
        End Get
        Set(Value As String)
            mstrAttachmentFolder = Value
        End Set
    End Property

    Public Property LastFolderRefresh As Date
        Get
            Return mdtLastFolderRefresh
        End Get
        Set(Value As Date)
            mdtLastFolderRefresh = Value
        End Set
    End Property

    Public Property MinOrderChargeGbp As Double
        Get
            Return mdblMinOrderChargeGbp
        End Get
        Set(Value As Double)
            mdblMinOrderChargeGbp = Value
        End Set
    End Property

    Public Property MinOrderChargeEur As Double
        Get
            Return mdblMinOrderChargeEur
        End Get
        Set(Value As Double)
            mdblMinOrderChargeEur = Value
        End Set
    End Property

    Public Property MinOrderChargeUsd As Double
        Get
            Return mdblMinOrderChargeUsd
        End Get
        Set(Value As Double)
            mdblMinOrderChargeUsd = Value
        End Set
    End Property

End Class
