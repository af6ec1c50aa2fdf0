Imports System.Data.SqlClient
Imports System.IO
Imports FenbeNix.Net.ssFileServices

''' <summary>
''' Expected call order: set ConnectString, set MappingType, MappingAccount and MappingDoctype, call
''' RetrieveHeader, set DocumentNo, then CreateFile, WriteHeaderRow, WriteDataRows and Closefile.
''' </summary>
Public Class clsCSVMapping

#Region "Local Variables"
    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mstrDocumentNo As String
    ''' <summary>
    ''' Created by CreateFile and closed by Closefile; the write methods skip writing while it is
    ''' Nothing.
    ''' </summary>
    Private objWriter As StreamWriter

#End Region

#Region "Database Properties"
    ' Properties that will be saved to D_CSV_MAPPING
    Private mintMappingId As Integer                    ' PK int NOT NULL,
    Private mstrMappingType As String                   ' varchar(1) NOT NULL,
    Private mstrMappingOwner As String                  ' varchar(50) NOT NULL,
    Private mstrMappingName As String                   ' varchar(50) NOT NULL,
    Private mstrMappingAccount As String                ' varchar(9) NOT NULL,
    Private mstrMappingDoctype As String                ' varchar(3) NOT NULL,
    Private mstrStatus As String                        ' varchar(1) NOT NULL

    ' Properties that will be saved to D_CSV_MAPPING_ELEMENTS
    Private mintOurFieldMappingID As Integer
    Private mstrYourFieldName As String
    Private mintFieldSequence As Integer

#End Region

#Region "Database Methods"
    'Purpose     : Read records from D_CSV_MAPPING and D_CSV_MAPPING_ELEMENTS
    'Inputs      : None
    'Outputs     : True or False
    'Data Access : Read
    Public Function RetrieveHeader() As Boolean
        ' Instantiate the return value
        RetrieveHeader = False

        ' On an exception the return value stays False and the message is kept in ErrorMessage.
        Try

            Dim objConnection As SqlConnection
            Dim objCommand As SqlCommand
            Dim objAdapter As SqlDataAdapter
            Dim objDataSet As DataSet
            Dim objDataRow As DataRow
            Dim strSQL As String

            ' Set the database object(s)
            objConnection = New SqlConnection()
            objConnection.ConnectionString = mstrConnection
            objConnection.Open()

            ' Set the SQL statement
            strSQL = "SELECT M.*" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_CSV_MAPPING M" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_ELEMENTS ME" & vbCrLf
            ' The inner join returns one row per element. A mapping with no elements yields no
            ' rows, and the method returns False.
            strSQL = strSQL & " ON M.MAPPING_ID = ME.MAPPING_ID" & vbCrLf
            strSQL = strSQL & " WHERE M.MAPPING_TYPE = @MappingType" & vbCrLf
            strSQL = strSQL & " AND M.MAPPING_ACCOUNT = @MappingAccount" & vbCrLf
            strSQL = strSQL & " AND M.MAPPING_DOCTYPE = @MappingDoctype" & vbCrLf
            strSQL = strSQL & " AND M.STATUS = 'A'"

            ' Set the command object
            objCommand = New SqlCommand(strSQL, objConnection)
            ' MappingType, MappingAccount and MappingDoctype must be set before this call; they
            ' are the only filters on the mapping.
            objCommand.Parameters.Add("@MappingType", SqlDbType.VarChar).Value = mstrMappingType
            objCommand.Parameters.Add("@MappingAccount", SqlDbType.VarChar).Value = mstrMappingAccount
            objCommand.Parameters.Add("@MappingDoctype", SqlDbType.VarChar).Value = mstrMappingDoctype

            ' Set the data adapter(s)
            objAdapter = New SqlDataAdapter

            ' Set the dataset(s)
            objDataSet = New DataSet("dsLookup")

            ' Add the commands to the adapter
            objAdapter.SelectCommand = objCommand

            ' Get the data
            objAdapter.Fill(objDataSet, "Lookup")

            ' Process the HEADER record
            If objDataSet.Tables(0).Rows.Count > 0 Then

                ' Declare a datarow variable and put the first row into it
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' Load the properties
                mintMappingId = objDataRow("MAPPING_ID")
                mstrMappingType = objDataRow("MAPPING_TYPE")
                mstrMappingOwner = objDataRow("MAPPING_OWNER")
                mstrMappingName = objDataRow("MAPPING_NAME")
                mstrMappingAccount = objDataRow("MAPPING_ACCOUNT")
                mstrMappingDoctype = objDataRow("MAPPING_DOCTYPE")
                mstrStatus = objDataRow("STATUS")

                ' Say that it went O.K.
                RetrieveHeader = True

            End If

            ' Clean house
            objAdapter = Nothing
            objDataSet = Nothing

            ' Now close the database connection
            objConnection.Close()

        Catch objException As Exception
            ' Set the error condition
            mstrErrorMessage = objException.Message
        End Try
    End Function
    'Purpose     : Read records from D_CSV_MAPPING_ELEMENTS and D_CSV_MAPPING_FIELDS
    'Inputs      : None
    'Outputs     : Dataset containing the Detail data
    'Data Access : Read
    Public Function GetFields() As DataSet
        ' Instantiate the return value
        GetFields = Nothing

        Try

            Dim objConnection As SqlConnection
            Dim objCommand As SqlCommand
            Dim objAdapter As SqlDataAdapter
            Dim objDataSet As DataSet
            Dim strSQL As String

            ' Set the database object(s)
            objConnection = New SqlConnection()
            objConnection.ConnectionString = mstrConnection
            objConnection.Open()

            ' Set the SQL statement
            strSQL = "SELECT ME.YOUR_FIELD_NAME," & vbCrLf
            strSQL = strSQL & " MF.MAPPING_FIELD_NAME," & vbCrLf
            strSQL = strSQL & " MF.MAPPING_FIELD_LEVEL" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_CSV_MAPPING M" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_ELEMENTS ME" & vbCrLf
            strSQL = strSQL & " ON M.MAPPING_ID = ME.MAPPING_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_FIELDS MF" & vbCrLf
            strSQL = strSQL & " ON ME.OUR_FIELD_MAPPING_ID = MF.MAPPING_FIELD_ID" & vbCrLf
            ' Uses the MappingId loaded by RetrieveHeader or set through the MappingId property.
            ' With zero or an unknown id, no rows match and Nothing is returned.
            strSQL = strSQL & " WHERE M.MAPPING_ID = " & mintMappingId & vbCrLf
            strSQL = strSQL & " AND MF.STATUS = 'A'" & vbCrLf
            strSQL = strSQL & " ORDER BY ME.FIELD_SEQUENCE"

            ' Set the command object
            objCommand = New SqlCommand(strSQL, objConnection)

            ' Set the data adapter(s)
            objAdapter = New SqlDataAdapter

            ' Set the dataset(s)
            objDataSet = New DataSet("dsLookup")

            ' Add the commands to the adapter
            objAdapter.SelectCommand = objCommand

            ' Get the data
            objAdapter.Fill(objDataSet, "Lookup")

            ' Process the FIELD records
            If objDataSet.Tables(0).Rows.Count > 0 Then
                ' Return the data
                GetFields = objDataSet
            End If

            ' Clean house
            objAdapter = Nothing
            objDataSet = Nothing

            ' Now close the database connection
            objConnection.Close()

        Catch objException As Exception
            ' Set the error condition
            mstrErrorMessage = objException.Message
        End Try
    End Function

#End Region

    Public Sub CreateFile(ByVal strFilename As String)

        ' If the file exists, then delete it
        If ssFileExists(strFilename) Then
            ssDeleteFile(strFilename)
        End If

        ' Open the export file
        objWriter = File.CreateText(strFilename)

    End Sub

    Public Function WriteHeaderRow() As Boolean
        ' Instantiate the return value
        WriteHeaderRow = False

        ' Declarations
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow
        Dim strSQL As String
        Dim iCounter As Short
        Dim iFieldCount As Short
        Dim strRow As String = ""       ' Will hold the completed data row (string)
        Dim strField As String = ""     ' Will hold the actual field data

        Try
            ' Set the database object(s)
            objConnection = New SqlConnection()
            objConnection.ConnectionString = mstrConnection
            objConnection.Open()

            ' Set the SQL statement
            strSQL = "SELECT ME.YOUR_FIELD_NAME" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_CSV_MAPPING M" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_ELEMENTS ME" & vbCrLf
            strSQL = strSQL & " ON M.MAPPING_ID = ME.MAPPING_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_FIELDS MF" & vbCrLf
            strSQL = strSQL & " ON ME.OUR_FIELD_MAPPING_ID = MF.MAPPING_FIELD_ID" & vbCrLf
            strSQL = strSQL & " WHERE M.MAPPING_ID = " & mintMappingId & vbCrLf
            ' Only mappings of type E produce header names. For any other type, or a mapping with
            ' no elements, an empty line is written and the method still returns True.
            strSQL = strSQL & " AND M.MAPPING_TYPE = 'E'" & vbCrLf
            strSQL = strSQL & " ORDER BY ME.FIELD_SEQUENCE"

            ' Set the command object
            objCommand = New SqlCommand(strSQL, objConnection)

            ' Set the data adapter(s)
            objAdapter = New SqlDataAdapter

            ' Set the dataset(s)
            objDataSet = New DataSet("dsLookup")

            ' Add the commands to the adapter
            objAdapter.SelectCommand = objCommand

            ' Get the data
            objAdapter.Fill(objDataSet, "Lookup")

            ' Get the number of fields we should process
            iFieldCount = objDataSet.Tables(0).Rows.Count

            ' Assemble the HEADER string
            For iCounter = 0 To iFieldCount - 1

                ' Set a datarow variable 
                objDataRow = objDataSet.Tables(0).Rows(iCounter)

                ' Set the field (a null name gives an empty field)
                strField = If(objDataRow.IsNull("YOUR_FIELD_NAME"), "", objDataRow.Item("YOUR_FIELD_NAME"))

                ' Add it to the HEADER string (add double quotes in case "commas MIGHT be present in the data",
                ' and double any double quote within it)
                strRow = strRow + chr(34)
                strRow = strRow + Replace(strField, chr(34), chr(34) & chr(34))
                strRow = strRow + chr(34)

                ' Only add a comma if we have more fields
                If iCounter < iFieldCount - 1 Then

                    ' Add a comma
                    strRow = strRow & ","
                End If

            Next iCounter

            ' Write out the completed row
            If Not objWriter Is Nothing Then
                objWriter.WriteLine(strRow)
            End If

            ' Clean house
            objAdapter = Nothing
            objDataSet = Nothing

            ' Now close the database connection
            objConnection.Close()

            ' Say that it went O.K.
            WriteHeaderRow = True

        Catch objException As Exception
            ' Set the error condition
            mstrErrorMessage = objException.Message

        End Try

    End Function

    Public Function WriteDataRows() As Boolean
        ' Instantiate the return value
        WriteDataRows = False

        ' Declarations
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow
        Dim strSQL As String
        Dim iRowCounter As Short        ' Loop counter
        Dim iFieldCounter As Short      ' Loop counter
        Dim iRowCount As Short          ' Number of data rows returned by the query
        Dim iFieldCount As Integer        ' Number of data fields per row in the query
        Dim strRow As String = ""       ' Holds the complete row of data
        Dim strField As String = ""     ' Holds the individual field of data

        ' Set the database object(s)
        objConnection = New SqlConnection()
        objConnection.ConnectionString = mstrConnection
        ' The connection is opened outside the Try, so a failure to open propagates to the caller
        ' instead of setting ErrorMessage.
        objConnection.Open()

        Try
            ' Get the export SELECT statement
            strSQL = GetExportQuery()

            ' Set the command object
            objCommand = New SqlCommand(strSQL, objConnection)

            ' Set the data adapter(s)
            objAdapter = New SqlDataAdapter

            ' Set the dataset(s)
            objDataSet = New DataSet("dsLookup")

            ' Add the commands to the adapter
            objAdapter.SelectCommand = objCommand

            ' Get the data
            objAdapter.Fill(objDataSet, "Lookup")

            ' Get the number of rows we should process
            iRowCount = objDataSet.Tables(0).Rows.Count

            For iRowCounter = 0 To iRowCount - 1

                'Set a datarow variable
                objDataRow = objDataSet.Tables(0).Rows(iRowCounter)

                ' Get the number of fields we should process
                iFieldCount = objDataRow.ItemArray.Length

                ' Loop through the number of fields returned
                ' Assemble a single row of data
                For iFieldCounter = 0 To iFieldCount - 1

                    ' Set the field (a null value gives an empty field)
                    strField = If(objDataRow.IsNull(iFieldCounter), "", objDataRow(iFieldCounter))

                    ' The value is tested by its type, so a number or text that reads as a date
                    ' (1.5) stays as it is. A date value is written as yyyy-MM-dd, which
                    ' drops any time of day.
                    If TypeOf objDataRow(iFieldCounter) Is Date Then

                        ' Format the date appropriately
                        strField = Format(objDataRow(iFieldCounter), "yyyy-MM-dd")

                    End If

                    ' Add it to the data row string, doubling any double quote within it
                    strRow = strRow + chr(34)
                    strRow = strRow + Replace(strField, chr(34), chr(34) & chr(34))
                    strRow = strRow + chr(34)

                    ' Only add a comma if we have more fields
                    If iFieldCounter < iFieldCount - 1 Then

                        ' Add a comma
                        strRow = strRow & ","

                    End If

                Next iFieldCounter

                ' Write out the completed row
                If Not objWriter Is Nothing Then
                    objWriter.WriteLine(strRow)
                    ' Reset the data string for the next row iteration
                    strRow = ""
                End If

            Next iRowCounter

            ' Clean house
            objAdapter = Nothing
            objDataSet = Nothing

            ' P13/037 - changed to return True
            WriteDataRows = True

        Catch objException As Exception
            ' Set the error condition
            mstrErrorMessage = objException.Message

        End Try

        objConnection.Close()

    End Function

    ' Close the output file
    Public Sub Closefile()
        ' Throws if CreateFile was never called, since objWriter is still Nothing.
        objWriter.Close()
    End Sub

    Private Function GetExportQuery() As String
        ' Declarations
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow
        Dim strSQL As String
        Dim iCounter As Short
        Dim iFieldCount As Short
        Dim strLevel As String
        Dim strFileField As String = ""     ' Will hold the actual field data
        Dim strExportQuery As String = ""

        ' Assign the default 
        GetExportQuery = ""

        Try
            ' Set the database object(s)
            objConnection = New SqlConnection()
            objConnection.ConnectionString = mstrConnection
            objConnection.Open()

            ' Set the SQL statement
            strSQL = "SELECT MF.MAPPING_FIELD_NAME," & vbCrLf
            strSQL = strSQL & " MF.MAPPING_FIELD_LEVEL" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_CSV_MAPPING M" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_ELEMENTS ME" & vbCrLf
            strSQL = strSQL & " ON M.MAPPING_ID = ME.MAPPING_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_CSV_MAPPING_FIELDS MF" & vbCrLf
            strSQL = strSQL & " ON ME.OUR_FIELD_MAPPING_ID = MF.MAPPING_FIELD_ID" & vbCrLf
            strSQL = strSQL & " WHERE M.MAPPING_ID = " & mintMappingId & vbCrLf
            strSQL = strSQL & " AND M.MAPPING_TYPE = 'E'" & vbCrLf
            strSQL = strSQL & " AND M.STATUS = 'A'" & vbCrLf
            strSQL = strSQL & " ORDER BY ME.FIELD_SEQUENCE"

            ' Set the command object
            objCommand = New SqlCommand(strSQL, objConnection)

            ' Set the data adapter(s)
            objAdapter = New SqlDataAdapter

            ' Set the dataset(s)
            objDataSet = New DataSet("dsLookup")

            ' Add the commands to the adapter
            objAdapter.SelectCommand = objCommand

            ' Get the data
            objAdapter.Fill(objDataSet, "Lookup")

            ' Assign the basic SELECT statement for the export
            strExportQuery = "SELECT"

            ' Get the number of fields we should process
            iFieldCount = objDataSet.Tables(0).Rows.Count

            ' Loop through the number of fields returned
            ' Assemble the field list
            For iCounter = 0 To iFieldCount - 1

                ' Set a datarow variable 
                objDataRow = objDataSet.Tables(0).Rows(iCounter)

                ' Set the field - add the level prefix for each field name
                strLevel = objDataRow.Item("MAPPING_FIELD_LEVEL")

                Select Case strLevel

                    Case "H"

                        ' Add the table prefix
                        strExportQuery = strExportQuery & " D."

                    Case "I"

                        ' Add the table prefix
                        strExportQuery = strExportQuery & " DI."

                    Case "U"

                        ' Add the table prefix
                        strExportQuery = strExportQuery & " U."

                    ' An unprefixed column must exist in exactly one of the three joined tables,
                    ' or SQL Server rejects it as ambiguous.
                    Case Else

                        ' Fields with any other level will carry no prefix
                        strExportQuery = strExportQuery & " "

                End Select

                ' Set the field
                strLevel = objDataRow.Item("MAPPING_FIELD_NAME")

                ' Add the individual field to the string
                ' Handle the special fields
                Select Case strLevel

                    ' These mapping names are not real column names and are swapped for the column
                    ' that holds the value.
                    Case "CURRENCY"

                        ' Here we will grab the currency code 
                        strFileField = "DOCUMENT_CURRENCY"

                    Case "TOTAL_NET"

                        ' Here we will grab the net value
                        strFileField = "HOME_NET_VALUE"

                    Case "UNITS"

                        ' Here we will grab the unit description
                        strFileField = "DESCRIPTION"

                    Case "OTHERS"

                        ' We don't care about these: an empty column, without the table prefix,
                        ' keeps the line in step with the header
                        strExportQuery = Left(strExportQuery, InStrRev(strExportQuery, " "))
                        strFileField = "''"

                    Case Else

                        strFileField = strLevel

                End Select

                ' Example: rows (H, DOCUMENT_NO) and (I, TOTAL_NET) give "SELECT D.DOCUMENT_NO,"
                ' and " DI.HOME_NET_VALUE" on separate lines before the FROM clause. The columns
                ' are in FIELD_SEQUENCE order, which matches the header row.
                strExportQuery = strExportQuery & strFileField

                ' Only add a comma if we have more fields
                If iCounter < iFieldCount - 1 Then

                    ' Add a comma
                    strExportQuery = strExportQuery & ","

                End If

                ' Add RETURN
                strExportQuery = strExportQuery & vbCrLf

            Next

            ' Add the From string
            strExportQuery = strExportQuery & " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strExportQuery = strExportQuery & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strExportQuery = strExportQuery & " ON D.COMPANY = DI.COMPANY " & vbCrLf
            strExportQuery = strExportQuery & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
            strExportQuery = strExportQuery & " INNER JOIN DSDBA.UNITS_OF_MEASURE U" & vbCrLf
            strExportQuery = strExportQuery & " ON DI.UOM_CODE = U.UOM_CODE" & vbCrLf
            ' Single quotes in the document number are doubled so it stays one SQL literal; for
            ' example AB'1 is sent as 'AB''1'.
            strExportQuery = strExportQuery & " WHERE D.DOCUMENT_NO = '" & Replace(mstrDocumentNo, "'", "''") & "'" & vbCrLf

            ' Clean house
            objAdapter = Nothing
            objDataSet = Nothing

            ' Now close the database connection
            objConnection.Close()

        Catch objException As Exception
            ' Set the error condition
            mstrErrorMessage = objException.Message
            ' Return the error message so the calling function can write out an error row 
            ' to the file if appropriate
            strExportQuery = mstrErrorMessage
        End Try

        ' Assign the return value
        GetExportQuery = strExportQuery

    End Function

#Region "Property Procedures"
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    ''' <summary>
    ''' Methods set this only when they catch an exception and never clear it, so a message from an
    ''' earlier failure can remain after a later success.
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
    ''' Must be set before WriteDataRows; it selects the single document whose items are exported.
    ''' </summary>
    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting this directly lets the field and export methods run without RetrieveHeader.
    ''' </summary>
    Public Property MappingId() As Integer
        Get
            MappingId = mintMappingId
        End Get
        Set(ByVal Value As Integer)
            mintMappingId = Value
        End Set
    End Property
    Public Property MappingType() As String
        Get
            MappingType = mstrMappingType
        End Get
        Set(ByVal Value As String)
            mstrMappingType = Value
        End Set
    End Property
    Public Property MappingOwner() As String
        Get
            MappingOwner = mstrMappingOwner
        End Get
        Set(ByVal Value As String)
            mstrMappingOwner = Value
        End Set
    End Property
    Public Property MappingName() As String
        Get
            MappingName = mstrMappingName
        End Get
        Set(ByVal Value As String)
            mstrMappingName = Value
        End Set
    End Property
    Public Property MappingAccount() As String
        Get
            MappingAccount = mstrMappingAccount
        End Get
        Set(ByVal Value As String)
            mstrMappingAccount = Value
        End Set
    End Property
    Public Property MappingDoctype() As String
        Get
            MappingDoctype = mstrMappingDoctype
        End Get
        Set(ByVal Value As String)
            mstrMappingDoctype = Value
        End Set
    End Property
    Public Property OurFieldMappingID() As Integer
        Get
            OurFieldMappingID = mintOurFieldMappingID
        End Get
        Set(ByVal Value As Integer)
            mintOurFieldMappingID = Value
        End Set
    End Property
    Public Property YourFieldName() As String
        Get
            YourFieldName = mstrYourFieldName
        End Get
        Set(ByVal Value As String)
            mstrYourFieldName = Value
        End Set
    End Property
    Public Property FieldSequence() As Integer
        Get
            FieldSequence = mintFieldSequence
        End Get
        Set(ByVal Value As Integer)
            mintFieldSequence = Value
        End Set
    End Property
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

#End Region

End Class
