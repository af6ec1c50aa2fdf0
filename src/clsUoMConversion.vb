' Maintains the unit-of-measure conversion text stored per company and item in
' M_ITEM_UOM_CONVERSIONS. The caller sets ConnectString, Company and ItemID, which together select
' the row. It then calls Save to insert or update it, Retrieve to load UoMConversion, or Delete to
' remove it. Each method opens its own connection and, on failure, leaves the exception text in
' ErrorMessage and returns False. Option Strict Off lets Retrieve assign DataRow values to String
' fields without explicit conversion.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class clsUoMConversion
	
	''' <summary>
	''' Read by every method; it must be set through ConnectString before any call.
	''' </summary>
	Private mstrConnection As String
	''' <summary>
	''' No method clears it, so a message from an earlier call stays until replaced.
	''' </summary>
	Private mstrErrorMessage As String
	Private mstrCompany As String
	Private mstrItemID As String
	Private mstrUoMConversion As String
	
	Public Sub New()
		
		MyBase.New()
		
	End Sub
	
	''' <summary>
	''' Finds the row for Company and ItemID, adds one when none exists, sets UOM_CONVERSION and
	''' writes it back through the adapter. Returns True once Update has run without throwing; the
	''' affected-row count in llngReturn is not checked. Returns False when a check fails or an
	''' exception is caught.
	''' </summary>
	Public Function Save() As Boolean
		
		Dim lstrSelect As String
		Dim llngReturn As Integer
        Dim myConnectionString As String
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim myDataAdapter As SqlDataAdapter
        Dim myDataSet As DataSet
        Dim myCommandBuilder As SqlCommandBuilder
        Dim myDataRow As DataRow

        Try

            myConnection = New SqlConnection
            myConnection.ConnectionString = mstrConnection
            myConnection.Open()

            'Build the select string
            lstrSelect = "SELECT *" & vbNewLine
            lstrSelect = lstrSelect & " FROM PCSDBA.M_ITEM_UOM_CONVERSIONS" & vbNewLine
            lstrSelect = lstrSelect & " WHERE COMPANY = @Company" & vbNewLine
            lstrSelect = lstrSelect & " AND ITEM_ID = @ItemID"

            myCommand = New SqlCommand(lstrSelect, myConnection)
            ' The If operator substitutes an empty string for Nothing so each parameter is sent
            ' with a value.
            myCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            myCommand.Parameters.AddWithValue("@ItemID", If(mstrItemID, ""))
            myDataAdapter = New SqlDataAdapter
            myDataSet = New DataSet("dsInsert")

            'Fill the dataset.
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Insert")

            ' Derives INSERT and UPDATE commands from the SELECT text; it must exist before Update
            ' is called.
            myCommandBuilder = New SqlCommandBuilder(myDataAdapter)

            Using myConnection

                ' Key columns are filled only for a new row; an existing row already carries the
                ' Company and ItemID it was found by.
                If myDataSet.Tables(0).Rows.Count = 0 Then

                    'Create a record
                    myDataRow = myDataSet.Tables(0).NewRow
                    myDataSet.Tables(0).Rows.Add(myDataRow)

                    'Set the key.
                    If mstrCompany <> "" Then
                        myDataRow("COMPANY") = mstrCompany
                    Else
                        ' A Nothing string compares equal to "" here, so an unset Company or
                        ' ItemID fails the check. Exit Function then returns False and nothing is
                        ' written.
                        mstrErrorMessage = "The property for string field " & "Company" & " cannot be null."
                        Exit Function
                    End If

                    'Set the key.
                    If mstrItemID <> "" Then
                        myDataRow("ITEM_ID") = mstrItemID
                    Else
                        mstrErrorMessage = "The property for string field " & "ItemID" & " cannot be null."
                        Exit Function
                    End If

                Else

                    'Use an existing record
                    myDataRow = myDataSet.Tables(0).Rows(0)

                End If

                'Update the UoMConversion field.
                If mstrUoMConversion <> "" Then
                    myDataRow("UOM_CONVERSION") = mstrUoMConversion
                Else
                    ' This check applies to new and existing rows alike, so Save never stores an
                    ' empty conversion; an empty or Nothing value returns False without writing.
                    mstrErrorMessage = "The property for string field " & "UoMConversion" & " cannot be null."
                    Exit Function
                End If

                'Call update on the dataadapter to perform the insert transaction.
                llngReturn = myDataAdapter.Update(myDataSet, "Insert")

            End Using
            'Release object references.

            Save = True
            'UPGRADE_NOTE: Object myDataAdapter may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            myDataAdapter = Nothing
            'UPGRADE_NOTE: Object myDataSet may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            myDataSet = Nothing

            'Close the connection.
            myConnection.Close()

        Catch ex As Exception

            mstrErrorMessage = ex.Message
            If myConnection IsNot Nothing Then myConnection.Close()

        End Try

    End Function
	
	''' <summary>
	''' Loads COMPANY, ITEM_ID and UOM_CONVERSION for the current key and returns True only when
	''' exactly one row matches. Zero rows return False with the fields untouched.
	''' </summary>
	Public Function Retrieve() As Boolean
		
		Dim lstrSelect As String
        Dim myConnectionString As String
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim myDataAdapter As SqlDataAdapter
        Dim myDataSet As DataSet
        Dim myDataRow As DataRow

        Try

            myConnection = New SqlConnection
            myConnection.ConnectionString = mstrConnection
            myConnection.Open()

            'Build the select string
            lstrSelect = "SELECT *" & vbNewLine
            lstrSelect = lstrSelect & " FROM PCSDBA.M_ITEM_UOM_CONVERSIONS" & vbNewLine
            lstrSelect = lstrSelect & " WHERE COMPANY = @Company" & vbNewLine
            lstrSelect = lstrSelect & " AND ITEM_ID = @ItemID"

            myCommand = New SqlCommand(lstrSelect, myConnection)
            myCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            myCommand.Parameters.AddWithValue("@ItemID", If(mstrItemID, ""))
            myDataAdapter = New SqlDataAdapter
            myDataSet = New DataSet("dsLookup")

            'Fill the dataset.
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Lookup")

            'Setup the data row and return the row field values
            If myDataSet.Tables(0).Rows.Count = 1 Then

                myDataRow = myDataSet.Tables(0).Rows(0)

                'Populate the properties with the row values
                mstrCompany = myDataRow("COMPANY")
                ' COMPANY and ITEM_ID are converted implicitly; a DBNull in either throws, and the
                ' Catch records the message and returns False.
                mstrItemID = myDataRow("ITEM_ID")

                ' When the column is null the previous UoMConversion value is kept, so a reused
                ' object can still hold an earlier item's conversion.
                If Not myDataRow.IsNull("UOM_CONVERSION") Then
                    mstrUoMConversion = myDataRow("UOM_CONVERSION")
                End If

                Retrieve = True

            End If
            'Release object references.
            'UPGRADE_NOTE: Object myDataAdapter may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            myDataAdapter = Nothing
            'UPGRADE_NOTE: Object myDataSet may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            myDataSet = Nothing

            'Close the connection.
            myConnection.Close()

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If myConnection IsNot Nothing Then myConnection.Close()
        End Try

    End Function
	
	''' <summary>
	''' Deletes every row matching Company and ItemID and returns True once the command runs,
	''' whether or not any row was removed.
	''' </summary>
	Public Function Delete() As Boolean

        Dim lstrSelect As String
        Dim myConnectionString As String
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand

        Try

            myConnection = New SqlConnection
            With myConnection
                .ConnectionString = mstrConnection
                .Open()

                'Build the delete string
                lstrSelect = "DELETE" & vbNewLine
                lstrSelect = lstrSelect & " FROM PCSDBA.M_ITEM_UOM_CONVERSIONS" & vbNewLine
                lstrSelect = lstrSelect & " WHERE COMPANY = @Company" & vbNewLine
                lstrSelect = lstrSelect & " AND ITEM_ID = @ItemID"

                myCommand = New SqlCommand(lstrSelect, myConnection)
                myCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                myCommand.Parameters.AddWithValue("@ItemID", If(mstrItemID, ""))
                ' The affected-row count returned here is discarded; only an exception makes
                ' Delete return False.
                myCommand.ExecuteNonQuery()

                Delete = True

                .Close()

            End With

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If myConnection IsNot Nothing Then myConnection.Close()
        End Try

    End Function
	
	''' <summary>
	''' Supplies the connection string used by Save, Retrieve and Delete.
	''' </summary>
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
		End Set
	End Property
	
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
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
	
	Public Property ItemID() As String
		Get
			ItemID = mstrItemID
		End Get
		Set(ByVal Value As String)
			mstrItemID = Value
		End Set
	End Property
	
	Public Property UoMConversion() As String
		Get
			UoMConversion = mstrUoMConversion
		End Get
		Set(ByVal Value As String)
			mstrUoMConversion = Value
		End Set
	End Property
End Class
