''' <summary>
''' One ACCOUNTS row keyed by company, ledger and account. Retrieve fills the fields from it, Save
''' inserts or updates it from them, and Delete removes it. Each call opens and closes its own
''' connection.
''' </summary>
Public Class clsAccount
    ''' <summary>
    ''' Connection string that Save, Retrieve and Delete each copy into a new SqlConnection of their
    ''' own. No connection is kept between calls. It has to be set through ConnectString before the
    ''' first call. If it is unset, Open fails: Save and Retrieve report that through ErrorMessage,
    ''' while Delete lets the exception reach the caller.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' When True, each of the three Catch blocks also prints the exception message to the console.
    ''' It changes no return value and no stored message.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' No method clears this, so it holds the last failure until the caller resets it. Read it only
    ''' after a False or 0 result.
    ''' </summary>
    Private mstrErrorMessage As String

    Private mstrCompany As String
    Private mstrLedger As String
    Private mstrAccount As String
    ''' <summary>
    ''' Type is the fourth value an insert demands. An existing row never receives it, and Retrieve
    ''' fills it from a column read without a NULL check.
    ''' </summary>
    Private mstrType As String
    ''' <summary>
    ''' ItemCurrency is the only non-key value Save refuses to run without, on insert and update
    ''' alike. Retrieve also reads it without a NULL check.
    ''' </summary>
    Private mstrItemCurrency As String
    Private mstrInvAddressName As String
    Private mstrInvAddress1 As String
    Private mstrInvAddress2 As String
    Private mstrInvAddress3 As String
    Private mstrInvCounty As String
    Private mstrInvPostTown As String
    Private mstrInvPostCode As String
    Private mstrInvCountry As String
    Private mstrDelyAddressName As String
    Private mstrDelyAddress1 As String
    Private mstrDelyAddress2 As String
    Private mstrDelyAddress3 As String
    Private mstrDelyPostTown As String
    Private mstrDelyCounty As String
    Private mstrDelyPostCode As String
    Private mstrDelyCountry As String
    ''' <summary>
    ''' Status has its own fallback: an empty value is saved as "A" instead of NULL.
    ''' </summary>
    Private mstrStatus As String
    Private mstrOverrideVatCode As String
    ''' <summary>
    ''' In Save, 0 in any Integer or Double field means "no value" and is written as NULL, except
    ''' the discount rate.
    ''' </summary>
    Private mintSeriesId As Integer
    ''' <summary>
    ''' Filled only by Retrieve from M_ACCOUNT and never written back.
    ''' </summary>
    Private mstrDreamTitle As String
    ''' <summary>
    ''' Title maps to the TITLE column of ACCOUNTS and is saved like any other optional text field.
    ''' It is independent of DreamTitle, which Retrieve fills from a different table.
    ''' </summary>
    Private mstrTitle As String
    Private mstrAddressname As String
    Private mstrAddress1 As String
    Private mstrAddress2 As String
    Private mstrAddress3 As String
    Private mstrPosttown As String
    Private mstrCounty As String
    ''' <summary>
    ''' Postcode1 and Postcode2 are two separate columns, each read, written and nulled on its own.
    ''' </summary>
    Private mstrPostcode1 As String
    Private mstrPostcode2 As String
    Private mstrCountry As String
    Private mstrTelephone As String
    ''' <summary>
    ''' Currency is optional and saved as NULL when empty, unlike ItemCurrency, whose emptiness
    ''' stops the save.
    ''' </summary>
    Private mstrCurrency As String
    Private mstrFaxno As String
    Private mstrContact As String
    ''' <summary>
    ''' Creditlimit, Turnoverlimit and AutoAuthLimit follow the numeric rule. Save writes 0 as NULL,
    ''' and Retrieve leaves the field alone on NULL, so a limit set to 0 and saved only reads back
    ''' as 0 if the field already held 0.
    ''' </summary>
    Private mdblCreditlimit As Double
    Private mdblTurnoverlimit As Double
    ''' <summary>
    ''' Seven flags fall back to "N" when empty: AccountItems, RetItemsByGroup, InternalAccount,
    ''' Authorisation, AuthWebreqOrders and the two DfltAdrFromAccount flags. Inputallowed falls
    ''' back to "Y" instead.
    ''' </summary>
    Private mstrAccountItems As String
    Private mstrTaxctrycode As String
    Private mstrSalutation As String
    Private mstrTaxnumber As String
    Private mstrPrename As String
    Private mstrEMail As String
    Private mstrInspection As String
    Private mstrRetItemsByGroup As String
    Private mstrInternalAccount As String
    ''' <summary>
    ''' EuCountry and CountryOfOrigin are Integers, and a value of 0 is written as NULL, so no code
    ''' of 0 can be stored through Save.
    ''' </summary>
    Private mintEuCountry As Integer
    Private mintCountryOfOrigin As Integer
    ''' <summary>
    ''' DiscountRate is the single numeric field whose 0 is written as 0, so a saved 0 reads back as
    ''' 0.
    ''' </summary>
    Private mdblDiscountRate As Double
    ''' <summary>
    ''' HasSettlementTerms looks like a flag but gets no default: an empty value is saved as NULL.
    ''' </summary>
    Private mstrHasSettlementTerms As String
    ''' <summary>
    ''' Read by Retrieve but never written by Save.
    ''' </summary>
    Private mintAccountId As Integer
    ''' <summary>
    ''' Authorisation and AuthWebreqOrders are read by Retrieve without NULL checks. Save's "N"
    ''' fallback means a row written by this class has a value in both.
    ''' </summary>
    Private mstrAuthorisation As String
    Private mstrAuthWebreqOrders As String
    Private mstrComments As String
    Private mstrUrl As String
    Private mstrReference1 As String
    Private mstrReference2 As String
    Private mstrReference3 As String
    Private mstrReference4 As String
    Private mstrReference5 As String
    Private mstrReference6 As String
    Private mstrReference7 As String
    Private mstrReference8 As String
    ''' <summary>
    ''' The AutoAuth fields are plain optional columns. The four strings become NULL when empty, and
    ''' AutoAuthLimit becomes NULL at 0.
    ''' </summary>
    Private mstrAutoAuthType As String
    Private mstrAutoAuthFormat As String
    Private mstrAutoAuthPrinter As String
    Private mdblAutoAuthLimit As Double
    Private mstrAutoAuthSender As String
    ''' <summary>
    ''' DelyAddressId and InvAddressId sit beside the address text fields, but Save does not relate
    ''' them. Each is written from its own field, with 0 becoming NULL.
    ''' </summary>
    Private mintDelyAddressId As Integer
    Private mintInvAddressId As Integer
    Private mstrDfltInvAdrFromAccount As String
    Private mstrDfltDelyAdrFromAccount As String
    ''' <summary>
    ''' Inputallowed falls back to "Y" on save, which keeps the column non-NULL for Retrieve's
    ''' unchecked read.
    ''' </summary>
    Private mstrInputallowed As String
    ''' <summary>
    ''' OurAccountNo is the one column that both Save and Retrieve treat as possibly absent from
    ''' ACCOUNTS. The field keeps its value whenever the column is missing.
    ''' </summary>
    Private mstrOurAccountNo As String



    ''' <summary>
    ''' Returns True only when exactly one row was inserted or updated. On a missing required value
    ''' or an exception it returns False and sets ErrorMessage.
    ''' </summary>
    Public Function Save() As Boolean

        ' Stays at its default False until the single assignment after Update, so each early
        ' Return below reports failure without further work.
        Dim blnSaved As Boolean
        ' Declared outside the Try so the Finally block can still reach and close it after an
        ' exception.
        Dim objConnection As SqlClient.SqlConnection
        Dim strSql As String
        Dim objCommand As SqlClient.SqlCommand
        Dim objDA As SqlClient.SqlDataAdapter
        Dim MyDataSet As DataSet
        Dim objInsRow As DataRow
        Dim objSqlCB As SqlClient.SqlCommandBuilder
        ' Receives the count from DataAdapter.Update, which counts the rows inserted or updated.
        Dim intAckRows As Integer


        ' Save loads the existing row first and lets the adapter choose INSERT or UPDATE from the
        ' row state, rather than building either statement itself. Every column named in step 5 is
        ' written on each run. An instance loaded for one account and then given a new key
        ' therefore carries all its fields into the save. For example, after Retrieve sets
        ' Telephone and Company is changed to a key with no row, Save inserts a new row that has
        ' that telephone.
        Try

            ' STEP 1: Open the connection
            objConnection = New SqlClient.SqlConnection
            ' The connection opens and the SELECT runs before any field is checked. A call that
            ' fails on a missing value therefore still costs a connection and a query.
            objConnection.ConnectionString = mstrConnection
            objConnection.Open()

            ' STEP 2: Get a keyed record from the ACCOUNTS Table
            strSql = "SELECT *" + vbNewLine
            ' Retrieve and Delete use the same three-column WHERE clause, so all three methods
            ' agree on which row is the account.
            strSql = strSql + " FROM DSDBA.ACCOUNTS" + vbNewLine
            strSql = strSql + " WHERE COMPANY = @Company" + vbNewLine
            strSql = strSql + " AND LEDGER = @Ledger" + vbNewLine
            strSql = strSql + " AND ACCOUNT = @Account"

            ' STEP 3: Prepare to receive data from the table
            objCommand = New SqlClient.SqlCommand(strSql, objConnection)
            ' SqlClient treats a parameter whose value is Nothing as not supplied and fails the
            ' query. The coalesce sends an empty string instead, which simply matches no row.
            objCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            objCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            objCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            objDA = New SqlClient.SqlDataAdapter
            ' The DataSet name has no effect. The table name "Insert" given to Fill must match the
            ' one passed to Update in step 6, or Update fails.
            MyDataSet = New DataSet("dsInsert")
            ' SelectCommand supplies both the rows for Fill and the query the command builder
            ' reads its columns from.
            objDA.SelectCommand = objCommand
            ' The schema comes from SELECT *, so every column named below must exist in ACCOUNTS
            ' or the assignment throws. OUR_ACCOUNT_NO is the only one guarded.
            objDA.Fill(MyDataSet, "Insert")
            ' The builder derives INSERT and UPDATE commands from the SELECT * on the adapter, so
            ' it must be created after SelectCommand is set. For UPDATE it needs the select to
            ' return a primary key or unique column of ACCOUNTS.
            objSqlCB = New SqlClient.SqlCommandBuilder(objDA)

            ' STEP 4: If there is no record then create one
            Using objConnection

                ' No row for the key means an insert. Then Company, Ledger, Account and Type must
                ' all be non-empty and are checked in that order, and the first empty one ends the
                ' save.
                If MyDataSet.Tables(0).Rows.Count = 0 Then
                    objInsRow = MyDataSet.Tables(0).NewRow
                    ' The new row joins the table before the key checks run. An early Return below
                    ' discards the DataSet without calling Update, so nothing reaches the
                    ' database.
                    MyDataSet.Tables(0).Rows.Add(objInsRow)
                    ' In VB a String compared with "" is also equal when it is Nothing. So an
                    ' unset property and an empty one both count as missing here and in every
                    ' check below.
                    If Not mstrCompany = "" Then
                        ' Key values are copied exactly as set, with no trimming or case change,
                        ' so the stored key is what the caller supplied.
                        objInsRow.Item("company") = mstrCompany
                    Else
                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Return blnSaved
                    End If
                    If Not mstrLedger = "" Then
                        objInsRow.Item("ledger") = mstrLedger
                    Else
                        mstrErrorMessage = "The property for string field Ledger cannot be null."
                        Return blnSaved
                    End If
                    If Not mstrAccount = "" Then
                        objInsRow.Item("account") = mstrAccount
                    Else
                        mstrErrorMessage = "The property for string field Account cannot be null."
                        Return blnSaved
                    End If
                    If Not mstrType = "" Then
                        ' Type is checked last of the four. With Company set but Ledger empty, for
                        ' example, the message names Ledger and Type is never looked at.
                        objInsRow.Item("type") = mstrType
                    Else
                        mstrErrorMessage = "The property for string field Type cannot be null."
                        Return blnSaved
                    End If
                Else
                    ' For an existing row the key columns and type are never written, so the Type
                    ' property is ignored on update. Changing Company, Ledger or Account before
                    ' Save does not rename a record: it finds no row and inserts a new one.
                    objInsRow = MyDataSet.Tables(0).Rows(0)
                End If


                ' STEP 5: Set the columns to their new values
                If Not mstrItemCurrency = "" Then
                    ' For a new row this check runs only after all four insert values passed, so a
                    ' missing ItemCurrency is reported after any missing key part.
                    objInsRow.Item("item_currency") = mstrItemCurrency
                Else
                    ' ItemCurrency is checked for inserts and updates alike. An empty value stops
                    ' the save of an existing row as well, and that row is not sent.
                    mstrErrorMessage = "The property for string field ItemCurrency cannot be null."
                    Return blnSaved
                End If
                ' Optional text columns follow one rule: an empty or unset property writes NULL,
                ' and it overwrites any value already stored.
                If Not mstrInvAddressName = "" Then
                    ' Here and below, a value of only spaces does not equal "" and is written as
                    ' it stands.
                    objInsRow.Item("inv_address_name") = mstrInvAddressName
                Else
                    ' An optional field the caller never set clears whatever the row held. To keep
                    ' stored values on an update, load them with Retrieve before changing fields
                    ' and saving.
                    objInsRow.Item("inv_address_name") = DBNull.Value
                End If
                If Not mstrInvAddress1 = "" Then
                    objInsRow.Item("inv_address1") = mstrInvAddress1
                Else
                    objInsRow.Item("inv_address1") = DBNull.Value
                End If
                If Not mstrInvAddress2 = "" Then
                    objInsRow.Item("inv_address2") = mstrInvAddress2
                Else
                    objInsRow.Item("inv_address2") = DBNull.Value
                End If
                If Not mstrInvAddress3 = "" Then
                    objInsRow.Item("inv_address3") = mstrInvAddress3
                Else
                    objInsRow.Item("inv_address3") = DBNull.Value
                End If
                If Not mstrInvCounty = "" Then
                    objInsRow.Item("inv_county") = mstrInvCounty
                Else
                    objInsRow.Item("inv_county") = DBNull.Value
                End If
                If Not mstrInvPostTown = "" Then
                    objInsRow.Item("inv_post_town") = mstrInvPostTown
                Else
                    objInsRow.Item("inv_post_town") = DBNull.Value
                End If
                If Not mstrInvPostCode = "" Then
                    objInsRow.Item("inv_post_code") = mstrInvPostCode
                Else
                    objInsRow.Item("inv_post_code") = DBNull.Value
                End If
                If Not mstrInvCountry = "" Then
                    objInsRow.Item("inv_country") = mstrInvCountry
                Else
                    objInsRow.Item("inv_country") = DBNull.Value
                End If
                If Not mstrDelyAddressName = "" Then
                    objInsRow.Item("dely_address_name") = mstrDelyAddressName
                Else
                    objInsRow.Item("dely_address_name") = DBNull.Value
                End If
                If Not mstrDelyAddress1 = "" Then
                    objInsRow.Item("dely_address1") = mstrDelyAddress1
                Else
                    objInsRow.Item("dely_address1") = DBNull.Value
                End If
                If Not mstrDelyAddress2 = "" Then
                    objInsRow.Item("dely_address2") = mstrDelyAddress2
                Else
                    objInsRow.Item("dely_address2") = DBNull.Value
                End If
                If Not mstrDelyAddress3 = "" Then
                    objInsRow.Item("dely_address3") = mstrDelyAddress3
                Else
                    objInsRow.Item("dely_address3") = DBNull.Value
                End If
                If Not mstrDelyPostTown = "" Then
                    objInsRow.Item("dely_post_town") = mstrDelyPostTown
                Else
                    objInsRow.Item("dely_post_town") = DBNull.Value
                End If
                If Not mstrDelyCounty = "" Then
                    objInsRow.Item("dely_county") = mstrDelyCounty
                Else
                    objInsRow.Item("dely_county") = DBNull.Value
                End If
                If Not mstrDelyPostCode = "" Then
                    objInsRow.Item("dely_post_code") = mstrDelyPostCode
                Else
                    objInsRow.Item("dely_post_code") = DBNull.Value
                End If
                If Not mstrDelyCountry = "" Then
                    objInsRow.Item("dely_country") = mstrDelyCountry
                Else
                    objInsRow.Item("dely_country") = DBNull.Value
                End If
                If Not mstrStatus = "" Then
                    objInsRow.Item("status") = mstrStatus
                Else
                    ' An empty Status becomes "A" on every save, so a status cannot be cleared to
                    ' NULL through this class.
                    objInsRow.Item("status") = "A"
                End If
                If Not mstrOverrideVatCode = "" Then
                    objInsRow.Item("override_vat_code") = mstrOverrideVatCode
                Else
                    objInsRow.Item("override_vat_code") = DBNull.Value
                End If
                ' Integer and Double fields are compared with Nothing, which for value types means
                ' zero. So a zero SeriesId, EuCountry, CountryOfOrigin, limit or address id is
                ' stored as NULL, not 0.
                If Not mintSeriesId = Nothing Then
                    objInsRow.Item("series_id") = mintSeriesId
                Else
                    objInsRow.Item("series_id") = DBNull.Value
                End If
                If Not mstrTitle = "" Then
                    ' Column names vary in case, for example TITLE here and item_currency above.
                    ' DataRow looks names up without regard to case, so the casing need not match
                    ' ACCOUNTS exactly.
                    objInsRow.Item("TITLE") = mstrTitle
                Else
                    objInsRow.Item("TITLE") = DBNull.Value
                End If
                If Not mstrAddressname = "" Then
                    objInsRow.Item("ADDRESSNAME") = mstrAddressname
                Else
                    objInsRow.Item("ADDRESSNAME") = DBNull.Value
                End If
                If Not mstrAddress1 = "" Then
                    objInsRow.Item("ADDRESS1") = mstrAddress1
                Else
                    objInsRow.Item("ADDRESS1") = DBNull.Value
                End If
                If Not mstrAddress2 = "" Then
                    objInsRow.Item("ADDRESS2") = mstrAddress2
                Else
                    objInsRow.Item("ADDRESS2") = DBNull.Value
                End If
                If Not mstrAddress3 = "" Then
                    objInsRow.Item("ADDRESS3") = mstrAddress3
                Else
                    objInsRow.Item("ADDRESS3") = DBNull.Value
                End If
                If Not mstrPosttown = "" Then
                    objInsRow.Item("POSTTOWN") = mstrPosttown
                Else
                    objInsRow.Item("POSTTOWN") = DBNull.Value
                End If
                If Not mstrCounty = "" Then
                    objInsRow.Item("COUNTY") = mstrCounty
                Else
                    objInsRow.Item("COUNTY") = DBNull.Value
                End If
                If Not mstrPostcode1 = "" Then
                    ' The two postcode parts are nulled independently. A value in Postcode1 with
                    ' Postcode2 empty saves that value and NULL.
                    objInsRow.Item("POSTCODE1") = mstrPostcode1
                Else
                    objInsRow.Item("POSTCODE1") = DBNull.Value
                End If
                If Not mstrPostcode2 = "" Then
                    objInsRow.Item("POSTCODE2") = mstrPostcode2
                Else
                    objInsRow.Item("POSTCODE2") = DBNull.Value
                End If
                If Not mstrCountry = "" Then
                    objInsRow.Item("COUNTRY") = mstrCountry
                Else
                    objInsRow.Item("COUNTRY") = DBNull.Value
                End If
                If Not mstrTelephone = "" Then
                    objInsRow.Item("TELEPHONE") = mstrTelephone
                Else
                    objInsRow.Item("TELEPHONE") = DBNull.Value
                End If
                If Not mstrCurrency = "" Then
                    ' Currency is allowed to be empty here, while ItemCurrency above is not.
                    objInsRow.Item("CURRENCY") = mstrCurrency
                Else
                    objInsRow.Item("CURRENCY") = DBNull.Value
                End If
                If Not mstrFaxno = "" Then
                    objInsRow.Item("FAXNO") = mstrFaxno
                Else
                    objInsRow.Item("FAXNO") = DBNull.Value
                End If
                If Not mstrContact = "" Then
                    objInsRow.Item("CONTACT") = mstrContact
                Else
                    objInsRow.Item("CONTACT") = DBNull.Value
                End If
                ' For example, setting Creditlimit to 0 on an account that held 2500 saves NULL,
                ' not 0. A later Retrieve then leaves the field at whatever it held before.
                If Not mdblCreditlimit = Nothing Then
                    objInsRow.Item("CREDITLIMIT") = mdblCreditlimit
                Else
                    objInsRow.Item("CREDITLIMIT") = DBNull.Value
                End If
                If Not mdblTurnoverlimit = Nothing Then
                    ' TurnoverLimit uses the same 0-to-NULL rule as Creditlimit. For example,
                    ' saving 0 over a stored 10000 leaves the column NULL.
                    objInsRow.Item("TURNOVERLIMIT") = mdblTurnoverlimit
                Else
                    objInsRow.Item("TURNOVERLIMIT") = DBNull.Value
                End If
                If Not mstrAccountItems = "" Then
                    objInsRow.Item("account_items") = mstrAccountItems
                Else
                    ' These Y/N flags are never saved as NULL. An empty value becomes "N", which
                    ' also overwrites a stored "Y" if the property was never filled.
                    objInsRow.Item("account_items") = "N"
                End If
                If Not mstrTaxctrycode = "" Then
                    objInsRow.Item("TAXCTRYCODE") = mstrTaxctrycode
                Else
                    objInsRow.Item("TAXCTRYCODE") = DBNull.Value
                End If
                If Not mstrSalutation = "" Then
                    objInsRow.Item("SALUTATION") = mstrSalutation
                Else
                    objInsRow.Item("SALUTATION") = DBNull.Value
                End If
                If Not mstrTaxnumber = "" Then
                    objInsRow.Item("TAXNUMBER") = mstrTaxnumber
                Else
                    objInsRow.Item("TAXNUMBER") = DBNull.Value
                End If
                If Not mstrPrename = "" Then
                    objInsRow.Item("PRENAME") = mstrPrename
                Else
                    objInsRow.Item("PRENAME") = DBNull.Value
                End If
                If Not mstrEMail = "" Then
                    ' EMail is written in mixed case, and the case-insensitive lookup still finds
                    ' the column.
                    objInsRow.Item("EMail") = mstrEMail
                Else
                    objInsRow.Item("EMail") = DBNull.Value
                End If
                If Not mstrInspection = "" Then
                    objInsRow.Item("inspection") = mstrInspection
                Else
                    objInsRow.Item("inspection") = DBNull.Value
                End If
                If Not mstrRetItemsByGroup = "" Then
                    ' Same "N" fallback as account_items above.
                    objInsRow.Item("ret_items_by_group") = mstrRetItemsByGroup
                Else
                    objInsRow.Item("ret_items_by_group") = "N"
                End If
                If Not mstrInternalAccount = "" Then
                    objInsRow.Item("internal_account") = mstrInternalAccount
                Else
                    objInsRow.Item("internal_account") = "N"
                End If
                If Not mintEuCountry = Nothing Then
                    ' For example, EuCountry 1 saves 1, but EuCountry 0 saves NULL, and a later
                    ' Retrieve of that row leaves the field at its previous value.
                    objInsRow.Item("eu_country") = mintEuCountry
                Else
                    objInsRow.Item("eu_country") = DBNull.Value
                End If
                If Not mintCountryOfOrigin = Nothing Then
                    objInsRow.Item("country_of_origin") = mintCountryOfOrigin
                Else
                    objInsRow.Item("country_of_origin") = DBNull.Value
                End If
                If Not mdblDiscountRate = Nothing Then
                    ' Because 0 is written as 0 here, this column reads back unchanged. For
                    ' example, a DiscountRate of 0 saves 0 and Retrieve then sets the field to 0.
                    objInsRow.Item("discount_rate") = mdblDiscountRate
                Else
                    ' Unlike the other numeric columns, an unset discount rate is stored as 0
                    ' rather than NULL.
                    objInsRow.Item("discount_rate") = 0
                End If
                If Not mstrHasSettlementTerms = "" Then
                    ' Has_Settlement_Terms takes NULL, not "N", when empty, unlike the flag
                    ' columns around it.
                    objInsRow.Item("Has_Settlement_Terms") = mstrHasSettlementTerms
                Else
                    objInsRow.Item("Has_Settlement_Terms") = DBNull.Value
                End If
                If Not mstrAuthorisation = "" Then
                    ' The "N" fallback here and on auth_webreq_orders matters to Retrieve, which
                    ' reads both columns without a NULL check.
                    objInsRow.Item("authorisation") = mstrAuthorisation
                Else
                    objInsRow.Item("authorisation") = "N"
                End If
                If Not mstrAuthWebreqOrders = "" Then
                    objInsRow.Item("auth_webreq_orders") = mstrAuthWebreqOrders
                Else
                    objInsRow.Item("auth_webreq_orders") = "N"
                End If
                If Not mstrComments = "" Then
                    objInsRow.Item("comments") = mstrComments
                Else
                    objInsRow.Item("comments") = DBNull.Value
                End If
                If Not mstrUrl = "" Then
                    objInsRow.Item("url") = mstrUrl
                Else
                    objInsRow.Item("url") = DBNull.Value
                End If
                If Not mstrReference1 = "" Then
                    ' The eight reference columns share the optional-text rule, each independent
                    ' of the others.
                    objInsRow.Item("reference_1") = mstrReference1
                Else
                    objInsRow.Item("reference_1") = DBNull.Value
                End If
                If Not mstrReference2 = "" Then
                    objInsRow.Item("reference_2") = mstrReference2
                Else
                    objInsRow.Item("reference_2") = DBNull.Value
                End If
                If Not mstrReference3 = "" Then
                    objInsRow.Item("reference_3") = mstrReference3
                Else
                    objInsRow.Item("reference_3") = DBNull.Value
                End If
                If Not mstrReference4 = "" Then
                    objInsRow.Item("reference_4") = mstrReference4
                Else
                    objInsRow.Item("reference_4") = DBNull.Value
                End If
                If Not mstrReference5 = "" Then
                    objInsRow.Item("reference_5") = mstrReference5
                Else
                    objInsRow.Item("reference_5") = DBNull.Value
                End If
                If Not mstrReference6 = "" Then
                    objInsRow.Item("reference_6") = mstrReference6
                Else
                    objInsRow.Item("reference_6") = DBNull.Value
                End If
                If Not mstrReference7 = "" Then
                    objInsRow.Item("reference_7") = mstrReference7
                Else
                    objInsRow.Item("reference_7") = DBNull.Value
                End If
                If Not mstrReference8 = "" Then
                    objInsRow.Item("reference_8") = mstrReference8
                Else
                    objInsRow.Item("reference_8") = DBNull.Value
                End If
                If Not mstrAutoAuthType = "" Then
                    ' The auto_auth text columns are optional and become NULL when empty.
                    objInsRow.Item("auto_auth_type") = mstrAutoAuthType
                Else
                    objInsRow.Item("auto_auth_type") = DBNull.Value
                End If
                If Not mstrAutoAuthFormat = "" Then
                    objInsRow.Item("auto_auth_format") = mstrAutoAuthFormat
                Else
                    objInsRow.Item("auto_auth_format") = DBNull.Value
                End If
                If Not mstrAutoAuthPrinter = "" Then
                    objInsRow.Item("auto_auth_printer") = mstrAutoAuthPrinter
                Else
                    objInsRow.Item("auto_auth_printer") = DBNull.Value
                End If
                If Not mdblAutoAuthLimit = Nothing Then
                    ' For example, AutoAuthLimit 500 saves 500, while 0 saves NULL, the same as
                    ' the other limits.
                    objInsRow.Item("auto_auth_limit") = mdblAutoAuthLimit
                Else
                    objInsRow.Item("auto_auth_limit") = DBNull.Value
                End If
                If Not mstrAutoAuthSender = "" Then
                    objInsRow.Item("auto_auth_sender") = mstrAutoAuthSender
                Else
                    objInsRow.Item("auto_auth_sender") = DBNull.Value
                End If
                ' An id of 0 is saved as NULL, so 0 cannot be stored as a real address id.
                If Not mintDelyAddressId = Nothing Then
                    objInsRow.Item("dely_address_id") = mintDelyAddressId
                Else
                    objInsRow.Item("dely_address_id") = DBNull.Value
                End If
                If Not mintInvAddressId = Nothing Then
                    objInsRow.Item("inv_address_id") = mintInvAddressId
                Else
                    objInsRow.Item("inv_address_id") = DBNull.Value
                End If
                If Not mstrDfltInvAdrFromAccount = "" Then
                    ' Both default-address flags fall back to "N" when empty, the same as the
                    ' other flag columns.
                    objInsRow.Item("DFLT_INV_ADR_FROM_ACCOUNT") = mstrDfltInvAdrFromAccount
                Else
                    objInsRow.Item("DFLT_INV_ADR_FROM_ACCOUNT") = "N"
                End If
                If Not mstrDfltDelyAdrFromAccount = "" Then
                    objInsRow.Item("DFLT_DELY_ADR_FROM_ACCOUNT") = mstrDfltDelyAdrFromAccount
                Else
                    objInsRow.Item("DFLT_DELY_ADR_FROM_ACCOUNT") = "N"
                End If
                If Not mstrInputallowed = "" Then
                    objInsRow.Item("inputallowed") = mstrInputallowed
                Else
                    ' Inputallowed is the one flag that defaults to "Y" when empty.
                    objInsRow.Item("inputallowed") = "Y"
                End If
                ' Assigning a column name the table lacks throws. This Try swallows that case, so
                ' the rest of the row still saves when ACCOUNTS has no OUR_ACCOUNT_NO column.
                Try
                    If Not mstrOurAccountNo = "" Then
                        ' This assignment throws when the column is missing. The Else branch would
                        ' throw the same way, so the column then gets neither a value nor NULL.
                        objInsRow.Item("OUR_ACCOUNT_NO") = mstrOurAccountNo
                    Else
                        objInsRow.Item("OUR_ACCOUNT_NO") = DBNull.Value
                    End If
                Catch x As Exception
                End Try


                ' STEP 6: Update the table
                intAckRows = objDA.Update(MyDataSet, "Insert")

                ' STEP 7: Are we successful?
                If intAckRows = 1 Then
                    ' Update returns the number of rows it inserted or updated. Only exactly one
                    ' counts as success. Any other count returns False with ErrorMessage left
                    ' unchanged.
                    blnSaved = True
                End If
            End Using

            ' STEP 8: Clean up
            objDA = Nothing
            ' Dropping the adapter and DataSet references here does not undo anything. The row
            ' changes have already reached the database or been abandoned.
            MyDataSet = Nothing
            objConnection.Close()
        Catch x As Exception
            ' Any exception, including a failed Open, ends up here. The message is kept for the
            ' caller and Save returns False. The Finally block closes the connection.
            mstrErrorMessage = x.Message
            ' Console output is the only effect of Testing. The stored message and the False
            ' result are the same without it.
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        Finally
            ' The Nothing check covers an exception raised before objConnection was assigned. On
            ' every other path the connection is closed here, whether Save succeeded or not.
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
        End Try

        ' True only when step 7 ran and Update reported exactly one row. Every other path returns
        ' the initial False.
        Return blnSaved

    End Function

    ''' <summary>
    ''' Loads the fields for the current Company, Ledger and Account. Returns True only when exactly
    ''' one row matched and every required column was read.
    ''' </summary>
    Public Function Retrieve() As Boolean

        ' Set True only as the last step inside the With block, so any exception during loading
        ' leaves it False.
        Dim blnFound As Boolean
        Dim objConnection As SqlClient.SqlConnection
        Dim strSql As String
        Dim objCommand As SqlClient.SqlCommand
        Dim objDA As SqlClient.SqlDataAdapter
        Dim objDS As DataSet

        Try

            ' STEP 1: Open the connection
            objConnection = New SqlClient.SqlConnection
            objConnection.ConnectionString = mstrConnection
            ' An Open failure is caught below, so a bad ConnectString makes Retrieve return False
            ' with ErrorMessage set.
            objConnection.Open()

            ' STEP 2: Get a keyed record from the ACCOUNTS Table limited to company and ledger
            strSql = "SELECT A.*," & vbNewLine
            ' The subquery matches on ledger and account only, not company. If M_ACCOUNT holds
            ' more than one such row, SQL Server rejects the whole statement and Retrieve returns
            ' False. If it holds none, DREAM_TITLE comes back NULL.
            strSql = strSql & " (SELECT TITLE FROM SQSDBA.M_ACCOUNT" + vbNewLine
            ' One @Ledger parameter and one @Account parameter serve both the subquery and the
            ' outer WHERE clause.
            strSql = strSql + " WHERE LEDGER = @Ledger" + vbNewLine
            ' No line break follows the alias, so the leading space on the next line is what keeps
            ' DREAM_TITLE and FROM apart. Without it the statement would read DREAM_TITLEFROM.
            strSql = strSql + " AND ACCOUNT = @Account) AS DREAM_TITLE"
            ' A.* returns every ACCOUNTS column, so the names Save writes are all available here,
            ' along with the computed DREAM_TITLE.
            strSql = strSql & " FROM DSDBA.ACCOUNTS A" + vbNewLine
            strSql = strSql + " WHERE A.COMPANY = @Company" + vbNewLine
            strSql = strSql + " AND A.LEDGER = @Ledger" + vbNewLine
            strSql = strSql + " AND A.ACCOUNT = @Account"
            objCommand = New SqlClient.SqlCommand(strSql, objConnection)
            ' As in Save, an unset key part is sent as an empty string. It then matches only rows
            ' whose value is empty, and with no match the result is False without an error
            ' message.
            objCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            objCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            objCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            objDA = New SqlClient.SqlDataAdapter
            ' Fill leaves an already open connection open. The connection stays open through the
            ' load and is closed in step 4 or in Finally.
            objDS = New DataSet("dsLookup")
            objDA.SelectCommand = objCommand
            ' An empty result still creates the Lookup table, so Tables(0) exists and the row
            ' count check below handles zero matches.
            objDA.Fill(objDS, "Lookup")

            ' STEP 3: Set attributes equal to their table counterparts
            If objDS.Tables(0).Rows.Count = 1 Then
                ' Only a single match loads anything. Zero or several rows return False without
                ' setting ErrorMessage and without touching the fields.
                With objDS.Tables(0).Rows(0)
                    ' These columns are read without an IsNull check. A NULL in any of them fails
                    ' the DBNull-to-String cast, the outer Catch returns False, and the fields
                    ' assigned up to that point stay changed.
                    mstrCompany = .Item("company")
                    ' The key columns are read first. For example, a NULL item_currency fails
                    ' after Company, Ledger, Account and Type have been set from the row.
                    mstrLedger = .Item("ledger")
                    mstrAccount = .Item("account")
                    mstrType = .Item("type")
                    mstrItemCurrency = .Item("item_currency")
                    ' Fields are not reset before loading. A NULL column leaves whatever value the
                    ' field already held. For example, an instance that earlier read CREDITLIMIT
                    ' 2500 keeps 2500 after loading an account whose CREDITLIMIT is NULL.
                    If Not .IsNull("inv_address_name") Then
                        ' Assigning the Object from .Item to a String field relies on VB's
                        ' implicit conversion, which requires Option Strict Off. A value that
                        ' cannot convert throws into the outer Catch.
                        mstrInvAddressName = .Item("inv_address_name")
                    End If
                    If Not .IsNull("inv_address1") Then
                        mstrInvAddress1 = .Item("inv_address1")
                    End If
                    If Not .IsNull("inv_address2") Then
                        mstrInvAddress2 = .Item("inv_address2")
                    End If
                    If Not .IsNull("inv_address3") Then
                        mstrInvAddress3 = .Item("inv_address3")
                    End If
                    If Not .IsNull("inv_county") Then
                        mstrInvCounty = .Item("inv_county")
                    End If
                    If Not .IsNull("inv_post_town") Then
                        mstrInvPostTown = .Item("inv_post_town")
                    End If
                    If Not .IsNull("inv_post_code") Then
                        mstrInvPostCode = .Item("inv_post_code")
                    End If
                    If Not .IsNull("inv_country") Then
                        mstrInvCountry = .Item("inv_country")
                    End If
                    If Not .IsNull("dely_address_name") Then
                        mstrDelyAddressName = .Item("dely_address_name")
                    End If
                    If Not .IsNull("dely_address1") Then
                        mstrDelyAddress1 = .Item("dely_address1")
                    End If
                    If Not .IsNull("dely_address2") Then
                        mstrDelyAddress2 = .Item("dely_address2")
                    End If
                    If Not .IsNull("dely_address3") Then
                        mstrDelyAddress3 = .Item("dely_address3")
                    End If
                    If Not .IsNull("dely_post_town") Then
                        mstrDelyPostTown = .Item("dely_post_town")
                    End If
                    If Not .IsNull("dely_county") Then
                        mstrDelyCounty = .Item("dely_county")
                    End If
                    If Not .IsNull("dely_post_code") Then
                        mstrDelyPostCode = .Item("dely_post_code")
                    End If
                    If Not .IsNull("dely_country") Then
                        mstrDelyCountry = .Item("dely_country")
                    End If
                    If Not .IsNull("status") Then
                        ' The "A" fallback exists only in Save. A NULL status written elsewhere
                        ' leaves this field unchanged.
                        mstrStatus = .Item("status")
                    End If
                    If Not .IsNull("override_vat_code") Then
                        mstrOverrideVatCode = .Item("override_vat_code")
                    End If
                    If Not .IsNull("series_id") Then
                        ' series_id and the other Integer fields use the same implicit conversion.
                        ' A value that does not fit an Integer throws and ends the load.
                        mintSeriesId = .Item("series_id")
                    End If
                    If Not .IsNull("TITLE") Then
                        ' TITLE from ACCOUNTS goes to Title. The M_ACCOUNT title arrives
                        ' separately as DREAM_TITLE near the end.
                        mstrTitle = .Item("TITLE")
                    End If
                    If Not .IsNull("ADDRESSNAME") Then
                        mstrAddressname = .Item("ADDRESSNAME")
                    End If
                    If Not .IsNull("ADDRESS1") Then
                        mstrAddress1 = .Item("ADDRESS1")
                    End If
                    If Not .IsNull("ADDRESS2") Then
                        mstrAddress2 = .Item("ADDRESS2")
                    End If
                    If Not .IsNull("ADDRESS3") Then
                        mstrAddress3 = .Item("ADDRESS3")
                    End If
                    If Not .IsNull("POSTTOWN") Then
                        mstrPosttown = .Item("POSTTOWN")
                    End If
                    If Not .IsNull("COUNTY") Then
                        mstrCounty = .Item("COUNTY")
                    End If
                    If Not .IsNull("POSTCODE1") Then
                        mstrPostcode1 = .Item("POSTCODE1")
                    End If
                    If Not .IsNull("POSTCODE2") Then
                        mstrPostcode2 = .Item("POSTCODE2")
                    End If
                    If Not .IsNull("COUNTRY") Then
                        mstrCountry = .Item("COUNTRY")
                    End If
                    If Not .IsNull("TELEPHONE") Then
                        mstrTelephone = .Item("TELEPHONE")
                    End If
                    If Not .IsNull("CURRENCY") Then
                        mstrCurrency = .Item("CURRENCY")
                    End If
                    If Not .IsNull("FAXNO") Then
                        mstrFaxno = .Item("FAXNO")
                    End If
                    If Not .IsNull("CONTACT") Then
                        mstrContact = .Item("CONTACT")
                    End If
                    If Not .IsNull("CREDITLIMIT") Then
                        ' The limit columns convert to Double. A NULL skips the assignment, which
                        ' is how a limit saved as 0 fails to come back as 0.
                        mdblCreditlimit = .Item("CREDITLIMIT")
                    End If
                    If Not .IsNull("TURNOVERLIMIT") Then
                        mdblTurnoverlimit = .Item("TURNOVERLIMIT")
                    End If
                    If Not .IsNull("account_items") Then
                        mstrAccountItems = .Item("account_items")
                    End If
                    If Not .IsNull("TAXCTRYCODE") Then
                        mstrTaxctrycode = .Item("TAXCTRYCODE")
                    End If
                    If Not .IsNull("SALUTATION") Then
                        mstrSalutation = .Item("SALUTATION")
                    End If
                    If Not .IsNull("TAXNUMBER") Then
                        mstrTaxnumber = .Item("TAXNUMBER")
                    End If
                    If Not .IsNull("PRENAME") Then
                        mstrPrename = .Item("PRENAME")
                    End If
                    If Not .IsNull("EMail") Then
                        mstrEMail = .Item("EMail")
                    End If
                    If Not .IsNull("inspection") Then
                        mstrInspection = .Item("inspection")
                    End If
                    If Not .IsNull("ret_items_by_group") Then
                        mstrRetItemsByGroup = .Item("ret_items_by_group")
                    End If
                    If Not .IsNull("internal_account") Then
                        mstrInternalAccount = .Item("internal_account")
                    End If
                    If Not .IsNull("eu_country") Then
                        mintEuCountry = .Item("eu_country")
                    End If
                    If Not .IsNull("country_of_origin") Then
                        mintCountryOfOrigin = .Item("country_of_origin")
                    End If
                    If Not .IsNull("discount_rate") Then
                        ' Rows written by Save hold 0 rather than NULL here, so for them this
                        ' assignment always runs.
                        mdblDiscountRate = .Item("discount_rate")
                    End If
                    If Not .IsNull("Has_Settlement_Terms") Then
                        mstrHasSettlementTerms = .Item("Has_Settlement_Terms")
                    End If
                    ' account_id, authorisation and auth_webreq_orders are cast without a NULL
                    ' check. A NULL in any of them aborts the load as described above.
                    mintAccountId = .Item("account_id")
                    mstrAuthorisation = .Item("authorisation")
                    mstrAuthWebreqOrders = .Item("auth_webreq_orders")
                    If Not .IsNull("comments") Then
                        mstrComments = .Item("comments")
                    End If
                    If Not .IsNull("url") Then
                        mstrUrl = .Item("url")
                    End If
                    If Not .IsNull("reference_1") Then
                        mstrReference1 = .Item("reference_1")
                    End If
                    If Not .IsNull("reference_2") Then
                        mstrReference2 = .Item("reference_2")
                    End If
                    If Not .IsNull("reference_3") Then
                        mstrReference3 = .Item("reference_3")
                    End If
                    If Not .IsNull("reference_4") Then
                        mstrReference4 = .Item("reference_4")
                    End If
                    If Not .IsNull("reference_5") Then
                        mstrReference5 = .Item("reference_5")
                    End If
                    If Not .IsNull("reference_6") Then
                        mstrReference6 = .Item("reference_6")
                    End If
                    If Not .IsNull("reference_7") Then
                        mstrReference7 = .Item("reference_7")
                    End If
                    If Not .IsNull("reference_8") Then
                        mstrReference8 = .Item("reference_8")
                    End If
                    If Not .IsNull("auto_auth_type") Then
                        mstrAutoAuthType = .Item("auto_auth_type")
                    End If
                    If Not .IsNull("auto_auth_format") Then
                        mstrAutoAuthFormat = .Item("auto_auth_format")
                    End If
                    If Not .IsNull("auto_auth_printer") Then
                        mstrAutoAuthPrinter = .Item("auto_auth_printer")
                    End If
                    If Not .IsNull("auto_auth_limit") Then
                        mdblAutoAuthLimit = .Item("auto_auth_limit")
                    End If
                    If Not .IsNull("auto_auth_sender") Then
                        mstrAutoAuthSender = .Item("auto_auth_sender")
                    End If
                    If Not .IsNull("dely_address_id") Then
                        ' An address id of 0 that Save stored as NULL is skipped here and leaves
                        ' the field as it was.
                        mintDelyAddressId = .Item("dely_address_id")
                    End If
                    If Not .IsNull("inv_address_id") Then
                        mintInvAddressId = .Item("inv_address_id")
                    End If
                    If Not .IsNull("DFLT_INV_ADR_FROM_ACCOUNT") Then
                        mstrDfltInvAdrFromAccount = .Item("DFLT_INV_ADR_FROM_ACCOUNT")
                    End If
                    If Not .IsNull("DFLT_DELY_ADR_FROM_ACCOUNT") Then
                        mstrDfltDelyAdrFromAccount = .Item("DFLT_DELY_ADR_FROM_ACCOUNT")
                    End If
                    ' inputallowed is also read without a NULL check. Save always writes it,
                    ' defaulting to "Y", so rows saved here never hold NULL in it.
                    mstrInputallowed = .Item("inputallowed")
                    Try
                        ' IsNull on a column the result lacks throws, and the Catch absorbs it.
                        ' OurAccountNo then keeps its previous value when ACCOUNTS has no
                        ' OUR_ACCOUNT_NO column.
                        If Not .IsNull("OUR_ACCOUNT_NO") Then
                            mstrOurAccountNo = .Item("OUR_ACCOUNT_NO")
                        End If
                    Catch x As Exception
                        ' Do Nothing
                    End Try
                    ' Any failure reading DREAM_TITLE is ignored so the load still counts as
                    ' successful. DreamTitle then keeps its previous value.
                    Try
                        ' DREAM_TITLE is part of the result whenever the statement runs, since the
                        ' SELECT names it. NULL means M_ACCOUNT had no row for this ledger and
                        ' account, or its TITLE was NULL.
                        If Not .IsNull("DREAM_TITLE") Then
                            mstrDreamTitle = .Item("DREAM_TITLE")
                        End If
                    Catch x As Exception
                        ' Do nothing
                    End Try

                    ' Reached only after every unchecked read succeeded. The two guarded blocks
                    ' above cannot prevent it.
                    blnFound = True

                End With
            End If

            ' STEP 4: Clean up
            objDA = Nothing
            objDS = Nothing
            objConnection.Close()
        Catch x As Exception
            ' Overwrites any earlier message. When zero or several rows match, this line does not
            ' run and the old message stays.
            mstrErrorMessage = x.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        Finally
            ' Closes the connection whether loading succeeded, found no row or threw.
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
        End Try

        ' A caller can tell the False cases apart only through ErrorMessage. No row or several
        ' rows leave the message untouched, while an exception sets it.
        Return blnFound

    End Function

    ''' <summary>
    ''' Deletes the row for the current Company, Ledger and Account and returns the affected row
    ''' count. The loaded fields stay as they were.
    ''' </summary>
    Public Function Delete() As Integer

        ' Starts at 0 and changes only if ExecuteNonQuery completes, so a failing command returns
        ' 0.
        Dim intAckRows As Integer
        Dim objConnection As SqlClient.SqlConnection
        Dim strSql As String
        Dim objCommand As SqlClient.SqlCommand

        ' STEP 1: Open the connection
        objConnection = New SqlClient.SqlConnection
        objConnection.ConnectionString = mstrConnection
        ' Open is outside the Try, so a bad connection string or unreachable server throws to the
        ' caller instead of setting ErrorMessage.
        objConnection.Open()

        ' The Try covers building and running the command, and the connection is closed after it
        ' on both paths.
        Try

            ' STEP 2: Delete a keyed record
            strSql = "DELETE" + vbNewLine
            ' This WHERE clause matches Save and Retrieve, so Delete removes the row Retrieve
            ' would load. If the key matches several rows, all of them are deleted and the count
            ' reflects that.
            strSql = strSql + " FROM DSDBA.ACCOUNTS" + vbNewLine
            strSql = strSql + " WHERE COMPANY = @Company" + vbNewLine
            strSql = strSql + " AND LEDGER = @Ledger" + vbNewLine
            strSql = strSql + " AND ACCOUNT = @Account"
            objCommand = New SqlClient.SqlCommand(strSql, objConnection)
            ' The key values are bound as parameters, so quotes or other characters in them are
            ' taken as data, not as SQL.
            objCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            objCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            objCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))

            ' STEP 3: Issue the command
            intAckRows = objCommand.ExecuteNonQuery()

        Catch x As Exception
            mstrErrorMessage = x.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' STEP 4: Clean up
        objConnection.Close()

        ' Rows deleted: 0 when no row matched the key and also when the command failed. Only in
        ' the failure case is ErrorMessage set.
        Return intAckRows

    End Function


    ''' <summary>
    ''' Must be set before Save, Retrieve or Delete. Each opens its own connection from this string
    ''' and closes it before returning once Open has succeeded.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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


    ''' <summary>
    ''' Writable so the caller can clear a stale message before the next call.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ' Holds the message of the most recent exception or failed check from any of the three
            ' methods, which may come from an earlier call.
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            ' Setting Nothing or "" before a call lets the caller tell a fresh failure from an old
            ' message.
            mstrErrorMessage = Value
        End Set
    End Property


    ''' <summary>
    ''' Company, Ledger and Account form the key used by Save, Retrieve and Delete. All three must
    ''' be non-empty to insert.
    ''' </summary>
    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            ' Changing Company after Retrieve points the next Save, Retrieve or Delete at another
            ' key. No other field is cleared.
            mstrCompany = Value
        End Set
    End Property

    Public Property Ledger() As String
        Get
            ' Ledger and Account together also link to M_ACCOUNT for DreamTitle in Retrieve,
            ' without Company.
            Return mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            ' After a successful Retrieve this holds the value stored in the matched row.
            Return mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Written only when Save inserts a new row.
    ''' </summary>
    Public Property Type() As String
        Get
            Return mstrType
        End Get
        Set(ByVal Value As String)
            mstrType = Value
        End Set
    End Property


    ''' <summary>
    ''' Must be non-empty for every Save, whether the row is new or existing.
    ''' </summary>
    Public Property ItemCurrency() As String
        Get
            Return mstrItemCurrency
        End Get
        Set(ByVal Value As String)
            mstrItemCurrency = Value
        End Set
    End Property

    ''' <summary>
    ''' Each of the eight invoice address fields is optional. Empty saves NULL, and a NULL column
    ''' leaves the field unchanged on Retrieve.
    ''' </summary>
    Public Property InvAddressName() As String
        Get
            Return mstrInvAddressName
        End Get
        Set(ByVal Value As String)
            mstrInvAddressName = Value
        End Set
    End Property

    Public Property InvAddress1() As String
        Get
            Return mstrInvAddress1
        End Get
        Set(ByVal Value As String)
            mstrInvAddress1 = Value
        End Set
    End Property


    Public Property InvAddress2() As String
        Get
            Return mstrInvAddress2
        End Get
        Set(ByVal Value As String)
            mstrInvAddress2 = Value
        End Set
    End Property

    Public Property InvAddress3() As String
        Get
            Return mstrInvAddress3
        End Get
        Set(ByVal Value As String)
            mstrInvAddress3 = Value
        End Set
    End Property


    Public Property InvCounty() As String
        Get
            Return mstrInvCounty
        End Get
        Set(ByVal Value As String)
            mstrInvCounty = Value
        End Set
    End Property


    Public Property InvPostTown() As String
        Get
            Return mstrInvPostTown
        End Get
        Set(ByVal Value As String)
            mstrInvPostTown = Value
        End Set
    End Property


    Public Property InvPostCode() As String
        Get
            Return mstrInvPostCode
        End Get
        Set(ByVal Value As String)
            mstrInvPostCode = Value
        End Set
    End Property

    Public Property InvCountry() As String
        Get
            Return mstrInvCountry
        End Get
        Set(ByVal Value As String)
            mstrInvCountry = Value
        End Set
    End Property




    Public Property DelyAddressName() As String
        Get
            ' The eight delivery address fields follow the same optional rule as the invoice ones.
            Return mstrDelyAddressName
        End Get
        Set(ByVal Value As String)
            mstrDelyAddressName = Value
        End Set
    End Property

    Public Property DelyAddress1() As String
        Get
            Return mstrDelyAddress1
        End Get
        Set(ByVal Value As String)
            mstrDelyAddress1 = Value
        End Set
    End Property


    Public Property DelyAddress2() As String
        Get
            Return mstrDelyAddress2
        End Get
        Set(ByVal Value As String)
            mstrDelyAddress2 = Value
        End Set
    End Property

    Public Property DelyAddress3() As String
        Get
            Return mstrDelyAddress3
        End Get
        Set(ByVal Value As String)
            mstrDelyAddress3 = Value
        End Set
    End Property


    Public Property DelyPostTown() As String
        Get
            Return mstrDelyPostTown
        End Get
        Set(ByVal Value As String)
            mstrDelyPostTown = Value
        End Set
    End Property


    Public Property DelyCounty() As String
        Get
            Return mstrDelyCounty
        End Get
        Set(ByVal Value As String)
            mstrDelyCounty = Value
        End Set
    End Property


    Public Property DelyPostCode() As String
        Get
            Return mstrDelyPostCode
        End Get
        Set(ByVal Value As String)
            mstrDelyPostCode = Value
        End Set
    End Property

    Public Property DelyCountry() As String
        Get
            Return mstrDelyCountry
        End Get
        Set(ByVal Value As String)
            mstrDelyCountry = Value
        End Set
    End Property


    Public Property Status() As String
        Get
            ' An empty Status saves as "A". Retrieve returns whatever the column holds, or leaves
            ' the field unchanged on NULL.
            Return mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property
    Public Property OverrideVatCode() As String
        Get
            ' Optional: empty saves NULL.
            Return mstrOverrideVatCode
        End Get
        Set(ByVal Value As String)
            mstrOverrideVatCode = Value
        End Set
    End Property
    Public Property SeriesId() As Integer
        Get
            ' 0 is saved as NULL, so a SeriesId of 0 is not stored as a value.
            Return mintSeriesId
        End Get
        Set(ByVal Value As Integer)
            mintSeriesId = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only: set by Retrieve and never saved.
    ''' </summary>
    Public ReadOnly Property DreamTitle() As String
        Get
            ' Stays Nothing until a Retrieve finds a matching M_ACCOUNT row with a non-NULL TITLE.
            Return mstrDreamTitle
        End Get
    End Property

    Public Property Title() As String
        Get
            ' Saved to and loaded from the TITLE column of ACCOUNTS. In this class it has no link
            ' to DreamTitle.
            Return mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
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


    Public Property Postcode1() As String
        Get
            Return mstrPostcode1
        End Get
        Set(ByVal Value As String)
            mstrPostcode1 = Value
        End Set
    End Property

    Public Property Postcode2() As String
        Get
            Return mstrPostcode2
        End Get
        Set(ByVal Value As String)
            mstrPostcode2 = Value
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


    Public Property Telephone() As String
        Get
            Return mstrTelephone
        End Get
        Set(ByVal Value As String)
            mstrTelephone = Value
        End Set
    End Property


    Public Property Currency() As String
        Get
            ' Optional, unlike ItemCurrency.
            Return mstrCurrency
        End Get
        Set(ByVal Value As String)
            mstrCurrency = Value
        End Set
    End Property

    Public Property Faxno() As String
        Get
            Return mstrFaxno
        End Get
        Set(ByVal Value As String)
            mstrFaxno = Value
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


    ''' <summary>
    ''' 0 is saved as NULL.
    ''' </summary>
    Public Property Creditlimit() As Double
        Get
            Return mdblCreditlimit
        End Get
        Set(ByVal Value As Double)
            mdblCreditlimit = Value
        End Set
    End Property


    Public Property Turnoverlimit() As Double
        Get
            ' 0 is saved as NULL, as for Creditlimit.
            Return mdblTurnoverlimit
        End Get
        Set(ByVal Value As Double)
            mdblTurnoverlimit = Value
        End Set
    End Property

    Public Property AccountItems() As String
        Get
            ' Empty saves as "N".
            Return mstrAccountItems
        End Get
        Set(ByVal Value As String)
            mstrAccountItems = Value
        End Set
    End Property

    Public Property Taxctrycode() As String
        Get
            Return mstrTaxctrycode
        End Get
        Set(ByVal Value As String)
            mstrTaxctrycode = Value
        End Set
    End Property

    Public Property Salutation() As String
        Get
            Return mstrSalutation
        End Get
        Set(ByVal Value As String)
            mstrSalutation = Value
        End Set
    End Property

    Public Property Taxnumber() As String
        Get
            Return mstrTaxnumber
        End Get
        Set(ByVal Value As String)
            mstrTaxnumber = Value
        End Set
    End Property


    Public Property Prename() As String
        Get
            Return mstrPrename
        End Get
        Set(ByVal Value As String)
            mstrPrename = Value
        End Set
    End Property

    Public Property EMail() As String
        Get
            Return mstrEMail
        End Get
        Set(ByVal Value As String)
            mstrEMail = Value
        End Set
    End Property

    Public Property Inspection() As String
        Get
            Return mstrInspection
        End Get
        Set(ByVal Value As String)
            mstrInspection = Value
        End Set
    End Property


    Public Property RetItemsByGroup() As String
        Get
            ' Empty saves as "N".
            Return mstrRetItemsByGroup
        End Get
        Set(ByVal Value As String)
            mstrRetItemsByGroup = Value
        End Set
    End Property


    Public Property InternalAccount() As String
        Get
            Return mstrInternalAccount
        End Get
        Set(ByVal Value As String)
            mstrInternalAccount = Value
        End Set
    End Property


    Public Property EuCountry() As Integer
        Get
            ' 0 is saved as NULL.
            Return mintEuCountry
        End Get
        Set(ByVal Value As Integer)
            mintEuCountry = Value
        End Set
    End Property


    Public Property CountryOfOrigin() As Integer
        Get
            Return mintCountryOfOrigin
        End Get
        Set(ByVal Value As Integer)
            mintCountryOfOrigin = Value
        End Set
    End Property


    ''' <summary>
    ''' 0 is saved as 0, not NULL.
    ''' </summary>
    Public Property DiscountRate() As Double
        Get
            Return mdblDiscountRate
        End Get
        Set(ByVal Value As Double)
            mdblDiscountRate = Value
        End Set
    End Property

    Public Property HasSettlementTerms() As String
        Get
            ' Empty saves as NULL, not "N".
            Return mstrHasSettlementTerms
        End Get
        Set(ByVal Value As String)
            mstrHasSettlementTerms = Value
        End Set
    End Property


    ''' <summary>
    ''' Save never writes this value.
    ''' </summary>
    Public Property AccountId() As Integer
        Get
            ' Filled by Retrieve from account_id, which must be non-NULL for the load to succeed.
            Return mintAccountId
        End Get
        Set(ByVal Value As Integer)
            mintAccountId = Value
        End Set
    End Property


    Public Property Authorisation() As String
        Get
            ' Empty saves as "N", and Retrieve reads it without a NULL check.
            Return mstrAuthorisation
        End Get
        Set(ByVal Value As String)
            mstrAuthorisation = Value
        End Set
    End Property


    Public Property AuthWebreqOrders() As String
        Get
            Return mstrAuthWebreqOrders
        End Get
        Set(ByVal Value As String)
            mstrAuthWebreqOrders = Value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return mstrComments
        End Get
        Set(ByVal Value As String)
            mstrComments = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            Return mstrUrl
        End Get
        Set(ByVal Value As String)
            mstrUrl = Value
        End Set
    End Property

    Public Property Reference1() As String
        Get
            ' Reference1 to Reference8 are independent optional text columns.
            Return mstrReference1
        End Get
        Set(ByVal Value As String)
            mstrReference1 = Value
        End Set
    End Property

    Public Property Reference2() As String
        Get
            Return mstrReference2
        End Get
        Set(ByVal Value As String)
            mstrReference2 = Value
        End Set
    End Property

    Public Property Reference3() As String
        Get
            Return mstrReference3
        End Get
        Set(ByVal Value As String)
            mstrReference3 = Value
        End Set
    End Property

    Public Property Reference4() As String
        Get
            Return mstrReference4
        End Get
        Set(ByVal Value As String)
            mstrReference4 = Value
        End Set
    End Property

    Public Property Reference5() As String
        Get
            Return mstrReference5
        End Get
        Set(ByVal Value As String)
            mstrReference5 = Value
        End Set
    End Property

    Public Property Reference6() As String
        Get
            Return mstrReference6
        End Get
        Set(ByVal Value As String)
            mstrReference6 = Value
        End Set
    End Property

    Public Property Reference7() As String
        Get
            Return mstrReference7
        End Get
        Set(ByVal Value As String)
            mstrReference7 = Value
        End Set
    End Property

    Public Property Reference8() As String
        Get
            Return mstrReference8
        End Get
        Set(ByVal Value As String)
            mstrReference8 = Value
        End Set
    End Property


    Public Property AutoAuthType() As String
        Get
            Return mstrAutoAuthType
        End Get
        Set(ByVal Value As String)
            mstrAutoAuthType = Value
        End Set
    End Property


    Public Property AutoAuthFormat() As String
        Get
            Return mstrAutoAuthFormat
        End Get
        Set(ByVal Value As String)
            mstrAutoAuthFormat = Value
        End Set
    End Property

    Public Property AutoAuthPrinter() As String
        Get
            Return mstrAutoAuthPrinter
        End Get
        Set(ByVal Value As String)
            mstrAutoAuthPrinter = Value
        End Set
    End Property

    Public Property AutoAuthLimit() As Double
        Get
            ' 0 is saved as NULL.
            Return mdblAutoAuthLimit
        End Get
        Set(ByVal Value As Double)
            mdblAutoAuthLimit = Value
        End Set
    End Property


    Public Property AutoAuthSender() As String
        Get
            Return mstrAutoAuthSender
        End Get
        Set(ByVal Value As String)
            mstrAutoAuthSender = Value
        End Set
    End Property


    Public Property DelyAddressId() As Integer
        Get
            ' 0 is saved as NULL, and the same holds for InvAddressId.
            Return mintDelyAddressId
        End Get
        Set(ByVal Value As Integer)
            mintDelyAddressId = Value
        End Set
    End Property


    Public Property InvAddressId() As Integer
        Get
            Return mintInvAddressId
        End Get
        Set(ByVal Value As Integer)
            mintInvAddressId = Value
        End Set
    End Property

    Public Property DfltInvAdrFromAccount() As String
        Get
            ' Empty saves as "N".
            Return mstrDfltInvAdrFromAccount
        End Get
        Set(ByVal Value As String)
            mstrDfltInvAdrFromAccount = Value
        End Set
    End Property

    Public Property DfltDelyAdrFromAccount() As String
        Get
            Return mstrDfltDelyAdrFromAccount
        End Get
        Set(ByVal Value As String)
            mstrDfltDelyAdrFromAccount = Value
        End Set
    End Property

    Public Property Inputallowed() As String
        Get
            ' Empty saves as "Y", the only flag with that fallback.
            Return mstrInputallowed
        End Get
        Set(ByVal Value As String)
            mstrInputallowed = Value
        End Set
    End Property

    Public Property OurAccountNo() As String
        Get
            ' Saved and loaded only when ACCOUNTS has an OUR_ACCOUNT_NO column. Otherwise Save
            ' skips it and Retrieve leaves it unchanged.
            Return mstrOurAccountNo
        End Get
        Set(ByVal Value As String)
            mstrOurAccountNo = Value
        End Set
    End Property


End Class
