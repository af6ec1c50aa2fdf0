' Reads and writes one row of DSDBA.genrule_conditions, keyed by rule_id and condition_id, with
' properties matching its columns. Set ConnectString, RuleId and ConditionId, then call Retrieve
' to load the remaining columns or Save to insert or update the row. Save pulls the matching row
' into a DataSet, fills in the property values and lets a SqlCommandBuilder send the insert or
' update; Retrieve copies the row back into the fields. Both return a Boolean and report failures
' through ErrorMessage rather than throwing.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Public Class clsGenerationRuleCondition

	Private mstrConnection As String
	Private mstrErrorMessage As String
    Private mstrRuleId As String
    Private mstrConditionId As String
    Private mstrCompany As String
    ''' <summary>
    ''' Not part of the key, so unlike the component class's sequence it can be changed on an
    ''' existing row.
    ''' </summary>
    Private mintConditionSeq As Integer
    Private mstrConditionType As String
    Private mstrConditionOperator As String
    Private mstrElementType As String
    Private mstrCondition As String
    Private mstrLogical As String
    Private mstrOpenBrackets As String
    Private mstrCloseBrackets As String

    ''' <summary>
    ''' Succeeds only when exactly one row is written; an empty required value stops before any
    ''' write and leaves its message in ErrorMessage.
    ''' </summary>
    Public Function Save() As Boolean

		Dim oClassCommand As SqlCommand
		Dim oClassData As SqlDataAdapter
		Dim oDataSet As DataSet
		Dim oDataRow As DataRow
		Dim intRows As Integer
		Dim oClassCommandBuilder As SqlCommandBuilder
		Dim strSQL As String

		Dim blnSaved As Boolean = False
		Dim p_oSQLConnection As SqlConnection

		Try
			p_oSQLConnection = New SqlConnection
			p_oSQLConnection.ConnectionString = mstrConnection
			p_oSQLConnection.Open()

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.genrule_conditions" & vbNewLine
            strSQL = strSQL & " WHERE rule_id = @rule_id" & vbNewLine
			' condition_seq is not in the WHERE clause, so two conditions with the same id and
			' different sequences cannot both exist through this class.
			strSQL = strSQL & " AND condition_id = @condition_id"

			oClassCommand = New SqlCommand(strSQL, p_oSQLConnection)
			' Unset ids become empty strings so the parameters always hold a value; such a lookup
			' finds no row and the required-field checks below then reject the insert.
			oClassCommand.Parameters.AddWithValue("@rule_id", If(mstrRuleId, ""))
			oClassCommand.Parameters.AddWithValue("@condition_id", If(mstrConditionId, ""))


			oClassData = New SqlDataAdapter
			oDataSet = New DataSet("dsInsert")

			oClassData.SelectCommand = oClassCommand
			oClassData.Fill(oDataSet, "Insert")

			' Generates the INSERT and UPDATE statements from the SELECT, which Update needs to
			' push the row back.
			oClassCommandBuilder = New SqlCommandBuilder(oClassData)

			Using p_oSQLConnection

				' No matching row: a new one is added to the table and given the key columns and
				' company, which existing rows never have rewritten.
				If oDataSet.Tables(0).Rows.Count = 0 Then
					oDataRow = oDataSet.Tables(0).NewRow
					oDataSet.Tables(0).Rows.Add(oDataRow)
					' A Nothing RuleId compares equal to "" in VB, so it is rejected too; the
					' early return discards the added row without touching the database.
					If mstrRuleId <> "" Then
						oDataRow("rule_id") = mstrRuleId
                    Else
                        mstrErrorMessage = "The property for string field RuleId cannot be null."
                        Return (blnSaved)
                    End If
				    If mstrConditionId <> "" Then
					    oDataRow("condition_id") = mstrConditionId
				    Else
					    mstrErrorMessage = "The property for string field ConditionId cannot be null."
					    Return (blnSaved)
				    End If
                If mstrCompany <> "" Then
                    oDataRow("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return (blnSaved)
                End If

				Else
					' Existing row: only the columns set below are changed, and company keeps its
					' stored value.
					oDataRow = oDataSet.Tables(0).Rows(0)

				End If

                    ' Written on both paths, so a default of 0 overwrites the stored sequence if
                    ' ConditionSeq was never set.
                    oDataRow("condition_seq") = mintConditionSeq

				' ConditionType and ConditionOperator are required even for updates; either one
				' empty returns False before any write.
				If mstrConditionType <> "" Then
					oDataRow("condition_type") = mstrConditionType
				Else
					mstrErrorMessage = "The property for string field ConditionType cannot be null."
					Return (blnSaved)
				End If

                    If mstrConditionOperator <> "" Then
                        ' The ConditionOperator property is stored in the column named operator.
                        oDataRow("operator") = mstrConditionOperator
                    Else
                        mstrErrorMessage = "The property for string field Operator cannot be null."
                        Return (blnSaved)
                    End If

					' These five columns are optional: an empty or unset property writes NULL, so
					' an update with, say, Logical left empty clears any stored logical value.
					If mstrElementType <> "" Then
						oDataRow("element_type") = mstrElementType
					Else
						oDataRow("element_type") = System.DBNull.Value
                    End If

					If mstrCondition <> "" Then
						oDataRow("condition") = mstrCondition
					Else
						oDataRow("condition") = System.DBNull.Value
                    End If

					If mstrLogical <> "" Then
						oDataRow("logical") = mstrLogical
					Else
						oDataRow("logical") = System.DBNull.Value
                    End If

					If mstrOpenBrackets <> "" Then
                        oDataRow("open_brackets") = mstrOpenBrackets
					Else
                        oDataRow("open_brackets") = System.DBNull.Value
                    End If

					If mstrCloseBrackets <> "" Then
                        oDataRow("close_brackets") = mstrCloseBrackets
					Else
                        oDataRow("close_brackets") = System.DBNull.Value
                    End If

					' Sends the generated INSERT for a new row or UPDATE for a changed one; the
					' return value is the number of rows affected.
					intRows = oClassData.Update(oDataSet, "Insert")

					If intRows = 1 Then
						blnSaved = True
					End If

			End Using

			oClassData = Nothing
			oDataSet = Nothing

			p_oSQLConnection.Close()

		Catch ex As Exception
			' Connection, SQL and conversion errors all end here, so Save returns False instead of
			' throwing.
			mstrErrorMessage = ex.Message
		Finally
			If p_oSQLConnection IsNot Nothing Then p_oSQLConnection.Dispose()
		End Try

		Save = blnSaved

	End Function

	''' <summary>
	''' Loads all columns of the matching row into the fields and returns True only when exactly one
	''' row is found.
	''' </summary>
	Public Function Retrieve() As Boolean

		Dim oClassCommand As SqlCommand
		Dim oClassData As SqlDataAdapter
		Dim oDataSet As DataSet
		Dim oDataRow As DataRow
		Dim strSQL As String
		Dim blnFound As Boolean

		blnFound = False
		Dim p_oSQLConnection As SqlConnection

		Try
			p_oSQLConnection = New SqlConnection
			p_oSQLConnection.ConnectionString = mstrConnection
			p_oSQLConnection.Open()

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.genrule_conditions" & vbNewLine
            strSQL = strSQL & " WHERE rule_id = @rule_id" & vbNewLine
			strSQL = strSQL & " AND condition_id = @condition_id"

			oClassCommand = New SqlCommand(strSQL, p_oSQLConnection)
			oClassCommand.Parameters.AddWithValue("@rule_id", If(mstrRuleId, ""))
			oClassCommand.Parameters.AddWithValue("@condition_id", If(mstrConditionId, ""))


			oClassData = New SqlDataAdapter
			oDataSet = New DataSet("dsLookup")

			oClassData.SelectCommand = oClassCommand
			oClassData.Fill(oDataSet, "Lookup")

			' With no matching row the fields keep their current values and ErrorMessage is not
			' set, so False alone does not show whether an error happened.
			If oDataSet.Tables(0).Rows.Count = 1 Then
				oDataRow = oDataSet.Tables(0).Rows(0)

                mstrRuleId = CStr(oDataRow.Item("rule_id"))
                mstrConditionId = CStr(oDataRow.Item("condition_id"))
                mstrCompany = CStr(oDataRow.Item("company"))
                ' These required columns are read without a NULL check; a NULL makes CStr or CInt
                ' throw, landing in the catch after earlier fields were already replaced.
                mintConditionSeq = CInt(oDataRow.Item("condition_seq"))
                mstrConditionType = CStr(oDataRow.Item("condition_type"))
                mstrConditionOperator = CStr(oDataRow.Item("operator"))
                ' NULL optional columns leave the field unchanged instead of clearing it, so
                ' reusing an object can mix values from two rows.
                If Not oDataRow.IsNull("element_type") Then mstrElementType = CStr(oDataRow.Item("element_type"))
                If Not oDataRow.IsNull("condition") Then mstrCondition = CStr(oDataRow.Item("condition"))
                If Not oDataRow.IsNull("logical") Then mstrLogical = CStr(oDataRow.Item("logical"))
                If Not oDataRow.IsNull("open_brackets") Then mstrOpenBrackets = CStr(oDataRow.Item("open_brackets"))
                If Not oDataRow.IsNull("close_brackets") Then mstrCloseBrackets = CStr(oDataRow.Item("close_brackets"))

                blnFound = True

			End If

			oClassData = Nothing
			oDataSet = Nothing

			p_oSQLConnection.Close()

		Catch ex As Exception
			mstrErrorMessage = ex.Message

		Finally
			If p_oSQLConnection IsNot Nothing Then p_oSQLConnection.Dispose()
		End Try

		Retrieve = blnFound

	End Function


    ''' <summary>
    ''' Read at the start of each call to build a new connection, so it must be set before Save or
    ''' Retrieve.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            Return (mstrConnection)
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by both methods on failure and never cleared by them; check it only after a False
    ''' result.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return (mstrErrorMessage)
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property RuleId() As String
        Get
            Return (mstrRuleId)
        End Get
        Set(ByVal Value As String)
            mstrRuleId = Value
        End Set
    End Property

    Public Property ConditionId() As String
        Get
            Return (mstrConditionId)
        End Get
        Set(ByVal Value As String)
            mstrConditionId = Value
        End Set
    End Property
    Public Property Company() As String
        Get
            Return (mstrCompany)
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property
    ''' <summary>
    ''' Part of the saved row but not of the lookup key used by Save and Retrieve.
    ''' </summary>
    Public Property ConditionSeq() As Integer
        Get
            Return (mintConditionSeq)
        End Get
        Set(ByVal Value As Integer)
            mintConditionSeq = Value
        End Set
    End Property

    Public Property ConditionType() As String
        Get
            Return (mstrConditionType)
        End Get
        Set(ByVal Value As String)
            mstrConditionType = Value
        End Set
    End Property

    Public Property ConditionOperator() As String
        Get
            Return (mstrConditionOperator)
        End Get
        Set(ByVal Value As String)
            mstrConditionOperator = Value
        End Set
    End Property

    Public Property ElementType() As String
        Get
            Return (mstrElementType)
        End Get
        Set(ByVal Value As String)
            mstrElementType = Value
        End Set
    End Property

    Public Property Condition() As String
        Get
            Return (mstrCondition)
        End Get
        Set(ByVal Value As String)
            mstrCondition = Value
        End Set
    End Property

    Public Property Logical() As String
        Get
            Return (mstrLogical)
        End Get
        Set(ByVal Value As String)
            mstrLogical = Value
        End Set
    End Property

    Public Property OpenBrackets() As String
        Get
            Return (mstrOpenBrackets)
        End Get
        Set(ByVal Value As String)
            mstrOpenBrackets = Value
        End Set
    End Property

    Public Property CloseBrackets() As String
        Get
            Return (mstrCloseBrackets)
        End Get
        Set(ByVal Value As String)
            mstrCloseBrackets = Value
        End Set
    End Property

End Class
