' Reads and writes one row of DSDBA.genrule_components, keyed by rule_id, component_id and
' section_seq, through properties that mirror its columns. Callers set ConnectString and the key
' properties, then call Retrieve to load the other columns or Save to insert or update the row.
' Each call opens its own connection and returns a Boolean; failures go into ErrorMessage instead
' of being thrown. Save loads the matching row into a DataSet, and a SqlCommandBuilder produces
' the INSERT or UPDATE that the adapter sends.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Public Class clsGenerationRuleComponent

	Private mstrConnection As String
	Private mstrErrorMessage As String
    Private mstrRuleId As String
    Private mstrComponentId As String
    Private mstrCompany As String
    ''' <summary>
    ''' Defaults to 0 when never set, so both methods then look up section_seq 0.
    ''' </summary>
    Private mintSectionSeq As Integer
    Private mstrSectionType As String
    ''' <summary>
    ''' ElementType and ExtraValueType are optional: Save writes an empty or unset value as NULL,
    ''' and Retrieve leaves the field unchanged when the column is NULL.
    ''' </summary>
    Private mstrElementType As String
    Private mstrExtraValueType As String

	''' <summary>
	''' Returns True only when the adapter reports exactly one affected row; a missing required
	''' value or any exception yields False with the reason in ErrorMessage.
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
			strSQL = strSQL & " FROM DSDBA.genrule_components" & vbNewLine
            strSQL = strSQL & " WHERE rule_id = @rule_id" & vbNewLine
			strSQL = strSQL & " AND component_id = @component_id" & vbNewLine
			strSQL = strSQL & " AND section_seq = @section_seq"

			oClassCommand = New SqlCommand(strSQL, p_oSQLConnection)
			' An unset key is sent as an empty string, so the parameter always carries a value and
			' the lookup just finds no row.
			oClassCommand.Parameters.AddWithValue("@rule_id", If(mstrRuleId, ""))
			oClassCommand.Parameters.AddWithValue("@component_id", If(mstrComponentId, ""))
			oClassCommand.Parameters.AddWithValue("@section_seq", mintSectionSeq)


			oClassData = New SqlDataAdapter
			oDataSet = New DataSet("dsInsert")

			oClassData.SelectCommand = oClassCommand
			' An empty result makes this save an insert; otherwise the first returned row is
			' updated in place.
			oClassData.Fill(oDataSet, "Insert")

			' The builder derives the INSERT and UPDATE commands from the SELECT above; without it
			' the Update call below has no command to run.
			oClassCommandBuilder = New SqlCommandBuilder(oClassData)

			Using p_oSQLConnection

				' Key columns and company are written only for a new row, so changing Company on
				' an existing record has no effect.
				If oDataSet.Tables(0).Rows.Count = 0 Then
					oDataRow = oDataSet.Tables(0).NewRow
					oDataSet.Tables(0).Rows.Add(oDataRow)
					' In VB a Nothing string compares equal to "", so an unset RuleId fails here
					' too; returning before Update means the added row is never sent.
					If mstrRuleId <> "" Then
						oDataRow("rule_id") = mstrRuleId
                    Else
                        mstrErrorMessage = "The property for string field RuleId cannot be null."
                        Return (blnSaved)
                    End If
				    If mstrComponentId <> "" Then
					    oDataRow("component_id") = mstrComponentId
				    Else
					    mstrErrorMessage = "The property for string field ComponentId cannot be null."
					    Return (blnSaved)
				    End If
                If mstrCompany <> "" Then
                    oDataRow("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return (blnSaved)
                End If
                    oDataRow("section_seq") = mintSectionSeq

				Else
					oDataRow = oDataSet.Tables(0).Rows(0)

				End If

                    ' Required on both paths, so an update without SectionType fails just like an
                    ' insert.
                    If mstrSectionType <> "" Then
                        oDataRow("section_type") = mstrSectionType
                    Else
                        mstrErrorMessage = "The property for string field SectionType cannot be null."
                        Return (blnSaved)
                    End If

					' An empty or unset value writes NULL, so saving over an existing row erases
					' any stored element_type.
					If mstrElementType <> "" Then
						oDataRow("element_type") = mstrElementType
					Else
						oDataRow("element_type") = System.DBNull.Value
                    End If

                    If mstrExtraValueType <> "" Then
                        oDataRow("extra_value_type") = mstrExtraValueType
                    Else
                        oDataRow("extra_value_type") = System.DBNull.Value
                    End If

					intRows = oClassData.Update(oDataSet, "Insert")

					If intRows = 1 Then
						blnSaved = True
					End If

			End Using

			oClassData = Nothing
			oDataSet = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
		Finally
			If p_oSQLConnection IsNot Nothing Then p_oSQLConnection.Dispose()
		End Try

		Save = blnSaved

	End Function

	''' <summary>
	''' Returns True only when exactly one row matches; zero or several rows return False and leave
	''' the fields and ErrorMessage untouched.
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
			strSQL = strSQL & " FROM DSDBA.genrule_components" & vbNewLine
            strSQL = strSQL & " WHERE rule_id = @rule_id" & vbNewLine
			strSQL = strSQL & " AND component_id = @component_id" & vbNewLine
			strSQL = strSQL & " AND section_seq = @section_seq"

			oClassCommand = New SqlCommand(strSQL, p_oSQLConnection)
			oClassCommand.Parameters.AddWithValue("@rule_id", If(mstrRuleId, ""))
			oClassCommand.Parameters.AddWithValue("@component_id", If(mstrComponentId, ""))
			oClassCommand.Parameters.AddWithValue("@section_seq", mintSectionSeq)


			oClassData = New SqlDataAdapter
			oDataSet = New DataSet("dsLookup")

			oClassData.SelectCommand = oClassCommand
			oClassData.Fill(oDataSet, "Lookup")

			If oDataSet.Tables(0).Rows.Count = 1 Then
				oDataRow = oDataSet.Tables(0).Rows(0)

                ' A NULL in any of these required columns makes CStr or CInt throw, ending in the
                ' catch with the earlier fields already overwritten.
                mstrRuleId = CStr(oDataRow.Item("rule_id"))
                mstrComponentId = CStr(oDataRow.Item("component_id"))
                mstrCompany = CStr(oDataRow.Item("company"))
                mintSectionSeq = CInt(oDataRow.Item("section_seq"))
                mstrSectionType = CStr(oDataRow.Item("section_type"))
                ' A NULL column leaves the field as it was, so a reused object can carry a value
                ' over from an earlier lookup.
                If Not oDataRow.IsNull("element_type") Then mstrElementType = CStr(oDataRow.Item("element_type"))
                If Not oDataRow.IsNull("extra_value_type") Then mstrExtraValueType = CStr(oDataRow.Item("extra_value_type"))

                blnFound = True

			End If

			oClassData = Nothing
			oDataSet = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message

		Finally
			If p_oSQLConnection IsNot Nothing Then p_oSQLConnection.Dispose()
		End Try

		Retrieve = blnFound

	End Function


    Public Property ConnectString() As String
        Get
            Return (mstrConnection)
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Both methods write this on failure but neither clears it, so read it only after a False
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

    Public Property ComponentId() As String
        Get
            Return (mstrComponentId)
        End Get
        Set(ByVal Value As String)
            mstrComponentId = Value
        End Set
    End Property
    Public Property Company() As String
        Get
            Return (mstrCompany)
        End Get
        Set(ByVal value As String)
            mstrCompany = value
        End Set
    End Property
    Public Property SectionSeq() As Integer
        Get
            Return (mintSectionSeq)
        End Get
        Set(ByVal Value As Integer)
            mintSectionSeq = Value
        End Set
    End Property

    Public Property SectionType() As String
        Get
            Return (mstrSectionType)
        End Get
        Set(ByVal Value As String)
            mstrSectionType = Value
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

    Public Property ExtraValueType() As String
        Get
            Return (mstrExtraValueType)
        End Get
        Set(ByVal Value As String)
            mstrExtraValueType = Value
        End Set
    End Property
End Class
