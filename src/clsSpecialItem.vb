' Reads and writes rows of DSDBA.SPECIAL_ITEMS, where each row is one component of a bill keyed by
' company, dynamic item id, component id and sequence number. A caller sets ConnectString and the
' key properties, then calls a function that opens its own connection and runs a parameterised
' query built from those fields. RetrieveComponent fills the same fields that SaveComponent writes
' back, so one instance can load, edit and save a row. Errors are caught inside each function and
' their text is left in ErrorMessage instead of being raised.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Public Class clsSpecialItem

    ''' <summary>
    ''' Every database function opens its connection with this string, so it must be set through
    ''' ConnectString first; otherwise Open fails and the failure lands in mstrErrorMessage.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' Written on errors and on validation failures but never cleared on success, so it may still
    ''' hold text from an earlier call.
    ''' </summary>
    Private mstrErrorMessage As String

    ''' <summary>
    ''' The single-row functions filter on company, dynamic item id, component id and sequence
    ''' number together, while the whole-bill functions use only company and dynamic item id.
    ''' </summary>
    Private mstrDynamicItemId As String
    Private mstrComponentId As String
    Private mintSeqno As Integer
    Private mstrCompany As String
    Private mstrItemId As String
    Private mdblQuantity As Double
    Private mstrDescription As String
    Private mdblMass As Double

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Inserts or updates the row named by the four key fields and returns True only when the
    ''' adapter reports exactly one row written.
    ''' </summary>
    Public Function SaveComponent() As Boolean

        Dim strSQL As String
        Dim intResults As Integer
        Dim blnInsert As Boolean = False

        SaveComponent = False

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId" & vbCrLf
            strSQL = strSQL & " AND COMPONENT_ID = @ComponentId" & vbCrLf
            strSQL = strSQL & " AND SEQNO = @Seqno"

            Dim com As New SqlCommand(strSQL, cnl)
            ' If() sends an unset property as an empty string rather than a null reference, so the
            ' query simply finds no row.
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            com.Parameters.AddWithValue("@ComponentId", If(mstrComponentId, ""))
            com.Parameters.AddWithValue("@Seqno", mintSeqno)
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsInsert")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Insert")

            ' The builder derives INSERT and UPDATE statements from the SELECT, so the one Update
            ' call below inserts an added row or updates a fetched one according to the row's
            ' state.
            Dim cbInsert As New SqlCommandBuilder(oAdapter)
            Using cnl
            With oData

                Dim rowNew As DataRow

                ' With no matching row a new row is added and later sent as an INSERT; otherwise
                ' the fetched row is edited and sent as an UPDATE.
                If .Tables(0).Rows.Count = 0 Then
                    rowNew = .Tables(0).NewRow
                    .Tables(0).Rows.Add(rowNew)
                Else
                    rowNew = .Tables(0).Rows(0)
                End If

                ' A Nothing string compares equal to "" in Visual Basic, so an unset property also
                ' fails here; leaving returns False before Update runs, so nothing is written.
                If mstrDynamicItemId <> "" Then
                    rowNew.Item("DYNAMIC_ITEM_ID") = mstrDynamicItemId
                Else
                    mstrErrorMessage = "The property for string field DynamicItemId cannot be null."
                    Exit Function
                End If

                If mstrComponentId <> "" Then
                    rowNew.Item("COMPONENT_ID") = mstrComponentId
                Else
                    mstrErrorMessage = "The property for string field ComponentId cannot be null."
                    Exit Function
                End If

                ' Sequence number and quantity are not checked, so their defaults of 0 are saved
                ' if never set.
                rowNew.Item("SEQNO") = mintSeqno

                If mstrCompany <> "" Then
                    rowNew.Item("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If

                If mstrItemId <> "" Then
                    rowNew.Item("ITEM_ID") = mstrItemId
                Else
                    mstrErrorMessage = "The property for string field ItemId cannot be null."
                    Exit Function
                End If

                rowNew.Item("QUANTITY") = mdblQuantity

                ' An empty description leaves the column untouched: an updated row keeps its
                ' stored text and a new row gets no value.
                If mstrDescription <> "" Then
                    rowNew.Item("DESCRIPTION") = mstrDescription
                End If

                ' Update returns the rows affected; one inserted or updated row gives 1 and the
                ' function returns True, while 0 leaves it False.
                intResults = oAdapter.Update(oData, "Insert")

                If intResults = 1 Then
                    SaveComponent = True
                End If

            End With
            End Using
            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Loads the row named by the four key fields into this object and returns True only when
    ''' exactly one row matches; no match returns False without any error message.
    ''' </summary>
    Public Function RetrieveComponent() As Boolean

        Dim strSQL As String

        RetrieveComponent = False

        Try
            Using cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId" & vbCrLf
            strSQL = strSQL & " AND COMPONENT_ID = @ComponentId" & vbCrLf
            strSQL = strSQL & " AND SEQNO = @Seqno"

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            com.Parameters.AddWithValue("@ComponentId", If(mstrComponentId, ""))
            com.Parameters.AddWithValue("@Seqno", mintSeqno)
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Lookup")

            If oData.Tables(0).Rows.Count = 1 Then
                With oData.Tables(0).Rows(0)
                    ' Columns convert implicitly; a null in any of these throws, the outer handler
                    ' records it and returns False, and fields already assigned keep their new
                    ' values.
                    mstrDynamicItemId = .Item("DYNAMIC_ITEM_ID")
                    mstrComponentId = .Item("COMPONENT_ID")
                    mintSeqno = .Item("SEQNO")
                    mstrCompany = .Item("COMPANY")
                    mstrItemId = .Item("ITEM_ID")
                    mdblQuantity = .Item("QUANTITY")

                    ' A null DESCRIPTION cannot convert to String, so it is read as an empty
                    ' string instead of failing the whole load.
                    Try
                        mstrDescription = .Item("DESCRIPTION")
                    Catch excError As Exception
                        mstrDescription = ""
                    End Try
                End With

                RetrieveComponent = True
            End If
            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
            End Using
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns all rows of the company whose dynamic item id starts with strLike, or Nothing when
    ''' none match or on error; only ErrorMessage tells the two apart.
    ''' </summary>
    Public Function RetrieveMatchingRows(strLike As String) As DataSet

        Dim strSQL As String

        RetrieveMatchingRows = Nothing

        Try
            Using cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            ' For strLike "AB" this matches "AB", "AB/1" and "ABC"; an empty strLike matches every
            ' non-null id of the company, and % or _ inside strLike also act as wildcards.
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID like @Like + '%'" & vbCrLf

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@Like", If(strLike, ""))
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Lookup")

            If oData.Tables(0).Rows.Count > 0 Then
                RetrieveMatchingRows = oData
            End If
            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
            End Using
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        End Try

    End Function

    ''' <summary>
    ''' Lists distinct dynamic item ids equal to strLike or lying under it after a slash, returning
    ''' Nothing when none are found or on error.
    ''' </summary>
    Public Function RetrieveMatchingBOMs(strLike As String) As DataSet

        Dim strSQL As String

        RetrieveMatchingBOMs = Nothing

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT DISTINCT DYNAMIC_ITEM_ID" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            ' For strLike "AB" this keeps "AB" and "AB/1" but not "ABC".
            strSQL = strSQL & " AND (DYNAMIC_ITEM_ID like @Like + '/%'" & vbCrLf
            strSQL = strSQL & " OR DYNAMIC_ITEM_ID = @Like)"

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@Like", If(strLike, ""))
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Lookup")

            If oData.Tables(0).Rows.Count > 0 Then
                RetrieveMatchingBOMs = oData
            End If
            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        End Try

    End Function

    ''' <summary>
    ''' Copies every component row of the current bill to the bill strToNewID, keeping company,
    ''' component id, sequence number, item id and quantity, and returns True when rows written
    ''' equal rows read.
    ''' </summary>
    Public Function CopyWholeBOM(strToNewID As String, Optional strNewdescription As String = "") As Boolean

        Dim strSQL As String
        Dim intIndx As Integer
        Dim intResults As Integer
        Dim intRows As Integer
        Dim rowFrom As DataRow

        CopyWholeBOM = False

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            'Read the special BOM
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId" & vbCrLf

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Lookup")

            'Read the receiving BOM
            'NOTE: for the lack of another long text variable, reusing strSQL from earlier
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @ToNewId" & vbCrLf

            Dim blnInsert As Boolean = False
            Dim com1 As New SqlCommand(strSQL, cnl)
            com1.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com1.Parameters.AddWithValue("@ToNewId", If(strToNewID, ""))
            Dim oAdapter1 As New SqlDataAdapter
            Dim oData1 As New DataSet("dsInsert")

            oAdapter1.SelectCommand = com1
            ' The receiving bill's existing rows give the adapter a table with the right schema;
            ' they stay unchanged and Update does not resend them.
            oAdapter1.Fill(oData1, "Insert")

            'Write the copy to the receiving BOM
            Dim rowNew As DataRow
            Dim cbInsert As New SqlCommandBuilder(oAdapter1)
            Using cnl
            With oData    'The origin data

                intRows = 0

                For intIndx = 0 To .Tables(0).Rows.Count - 1

                    rowFrom = .Tables(0).Rows(intIndx)

                    rowNew = oData1.Tables(0).NewRow   'The receiving data
                    ' Adding the row marks it Added, which makes the next Update send it as an
                    ' INSERT.
                    oData1.Tables(0).Rows.Add(rowNew)

                    'Populate the new row
                    rowNew.Item("DYNAMIC_ITEM_ID") = strToNewID 'Forcing the new BOM id
                    rowNew.Item("COMPANY") = rowFrom.Item("COMPANY")
                    rowNew.Item("COMPONENT_ID") = rowFrom.Item("COMPONENT_ID")
                    rowNew.Item("SEQNO") = rowFrom.Item("SEQNO")
                    rowNew.Item("ITEM_ID") = rowFrom.Item("ITEM_ID")
                    rowNew.Item("QUANTITY") = rowFrom.Item("QUANTITY")

                    'NOTE: Description is not mandatory; it is only set on the new BOM if a new description is given
                    If strNewdescription <> "" Then
                        ' Without a new description the column is left unset, so source
                        ' descriptions are not carried over.
                        rowNew.Item("DESCRIPTION") = strNewdescription
                    End If

                    ' Update sends only pending changes and then accepts them, so each pass
                    ' inserts just the row added in that pass; three source rows give 1 + 1 + 1 =
                    ' 3.
                    intRows = intRows + oAdapter1.Update(oData1, "Insert")
                Next

            End With
            End Using

            ' An empty source bill gives 0 = 0 and returns True without writing. An error midway
            ' leaves rows already inserted in place and returns False through the handler.
            If intRows = oData.Tables(0).Rows.Count Then
                CopyWholeBOM = True
            End If

            oAdapter1 = Nothing
            oData1 = Nothing
            cnl.Close()

        Catch excError As Exception
            mstrErrorMessage = excError.Message

        End Try

    End Function

    ''' <summary>
    ''' Returns True when at least one row exists for the current company and dynamic item id.
    ''' </summary>
    Public Function BOMExists() As Boolean

        Dim strSQL As String

        BOMExists = False

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT COUNT(*)" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId" & vbCrLf

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            ' COUNT(*) always yields one row, so the result rests on the count in its first
            ' column.
            oAdapter.Fill(oData, "Lookup")

            If oData.Tables(0).Rows.Count > 0 Then
                With oData.Tables(0).Rows(0)
                    If .Item(0) > 0 Then
                        BOMExists = True
                    End If
                End With
            End If
            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns the current bill's components joined to their component type, with the type's
    ''' description as COMP_DESC, ordered by sequence number when blnOrderBySeq is True and by
    ''' component id otherwise; Nothing when none qualify or on error.
    ''' </summary>
    Public Function GetSpecialItemComponents(Optional blnOrderBySeq As Boolean = False) As DataTable

        Dim strSQL As String

        GetSpecialItemComponents = Nothing

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT SI.COMPONENT_ID," & vbCrLf
            strSQL = strSQL & " SI.SEQNO," & vbCrLf
            strSQL = strSQL & " CT.DESCRIPTION AS COMP_DESC," & vbCrLf
            strSQL = strSQL & " SI.ITEM_ID AS COMP_ITEM_ID," & vbCrLf
            strSQL = strSQL & " SI.QUANTITY" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS SI" & vbCrLf
            ' As an inner join filtered on STATUS = 'A', a component whose type row is missing or
            ' not in status A is left out.
            strSQL = strSQL & " INNER JOIN DSDBA.COMPONENT_TYPES CT" & vbCrLf
            strSQL = strSQL & " ON SI.COMPANY = CT.COMPANY" & vbCrLf
            strSQL = strSQL & " AND SI.COMPONENT_ID = CT.COMPONENT_ID" & vbCrLf
            strSQL = strSQL & " WHERE SI.COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND SI.DYNAMIC_ITEM_ID = @DynamicItemId" & vbCrLf
            strSQL = strSQL & " AND CT.STATUS = 'A'" & vbCrLf
            If blnOrderBySeq = True Then
                strSQL = strSQL & " ORDER BY SI.SEQNO"
            Else
                strSQL = strSQL & " ORDER BY CT.COMPONENT_ID"
            End If

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Lookup")

            If oData.Tables(0).Rows.Count > 0 Then
                GetSpecialItemComponents = New DataTable
                GetSpecialItemComponents = oData.Tables(0)
            End If
            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        End Try

    End Function

    Public Function DeleteComponent() As Boolean

        Dim strSQL As String
        Dim intResults As Integer

        DeleteComponent = False

        Try
            Using cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId" & vbCrLf
            strSQL = strSQL & " AND COMPONENT_ID = @ComponentId" & vbCrLf
            strSQL = strSQL & " AND SEQNO = @Seqno"

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            com.Parameters.AddWithValue("@ComponentId", If(mstrComponentId, ""))
            com.Parameters.AddWithValue("@Seqno", mintSeqno)
            com.ExecuteNonQuery()

            ' True means the statement ran, not that a row was removed; a key matching nothing
            ' still returns True.
            DeleteComponent = True

            cnl.Close()
            End Using

        Catch excError As Exception
            mstrErrorMessage = excError.Message
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Deletes every component row of the current company and dynamic item id, returning True
    ''' whenever the statement runs, even when nothing matches.
    ''' </summary>
    Public Function DeleteAllComponents() As Boolean

        Dim strSQL As String
        Dim intResults As Integer

        DeleteAllComponents = False

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId"

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            com.ExecuteNonQuery()

            DeleteAllComponents = True

            cnl.Close()

        Catch excError As Exception
            mstrErrorMessage = excError.Message
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reads the description shared by the current bill's rows into mstrDescription.
    ''' </summary>
    Public Function RetrieveDescription() As Boolean

        Dim strSQL As String

        RetrieveDescription = False

        Try
            Dim cnl As New SqlConnection
            cnl.ConnectionString = mstrConnection
            cnl.Open()

            strSQL = "SELECT DISTINCT DESCRIPTION" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId"

            Dim com As New SqlCommand(strSQL, cnl)
            com.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            com.Parameters.AddWithValue("@DynamicItemId", If(mstrDynamicItemId, ""))
            Dim oAdapter As New SqlDataAdapter
            Dim oData As New DataSet("dsLookup")

            oAdapter.SelectCommand = com
            oAdapter.Fill(oData, "Lookup")

            ' Only exactly one distinct description replaces mstrDescription; with none or several
            ' it keeps its previous value, yet the function still returns True.
            If oData.Tables(0).Rows.Count = 1 Then
                With oData.Tables(0).Rows(0)

                    Try
                        ' A null description fails the string conversion and is replaced by
                        ' placeholder text rather than an empty string.
                        mstrDescription = .Item("DESCRIPTION")
                    Catch excError As Exception
                        mstrDescription = "[Unable to retrieve description]"
                    End Try

                End With
            End If

            RetrieveDescription = True

            oAdapter = Nothing
            oData = Nothing
            cnl.Close()
        Catch excError As Exception
            mstrErrorMessage = excError.Message
        Finally

        End Try

    End Function


#Region " Classwide Property Declarations "

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Only this property shows why a function returned False or Nothing.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property DynamicItemId() As String
        Get
            DynamicItemId = mstrDynamicItemId
        End Get
        Set(Value As String)
            mstrDynamicItemId = Value
        End Set
    End Property

    Public Property ComponentId() As String
        Get
            ComponentId = mstrComponentId
        End Get
        Set(Value As String)
            mstrComponentId = Value
        End Set
    End Property

    Public Property Seqno() As Integer
        Get
            Seqno = mintSeqno
        End Get
        Set(Value As Integer)
            mintSeqno = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(Value As String)
            mstrItemId = Value
        End Set
    End Property

    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(Value As Double)
            mdblQuantity = Value
        End Set
    End Property

    Public ReadOnly Property Mass() As Double
        Get
            Mass = mdblMass
        End Get
    End Property

    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(Value As String)
            mstrDescription = Value
        End Set
    End Property

#End Region

End Class
