Imports System.Data.SqlClient

''' <summary>
''' One component of a kit line, a row of DSDBA.DOC_ITEM_COMPS keyed by document number, item ID,
''' replica item sequence, component ID and sequence number. Failures give False with the reason
''' in ErrorMessage.
''' </summary>
Public Class clsDocItemComponent
    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mstrCompany As String
    Private mstrDocumentNo As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer
    Private mstrComponentId As String
    Private mintSeqno As Integer
    Private mstrSourceItemId As String
    Private mdblQuantity As Double
    Private mdblUnitQuantity As Double
    Private mstrSublocation As String

    ''' <summary>
    ''' Inserts the component, or updates it when its key is already stored. With blnUpdateOnly a
    ''' missing row is not inserted and False is returned. True when exactly one row was written.
    ''' </summary>
    Public Function Save(ByVal blnUpdateOnly As Boolean) As Boolean
        Dim strSQL As String
        Dim drRow As DataRow
        Dim intRecordsAffected As Integer

        Save = False
        mstrErrorMessage = ""

        Dim cnSave As New SqlConnection
        cnSave.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a failed open is thrown to the caller rather than stored
        ' in ErrorMessage.
        cnSave.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM DSDBA.DOC_ITEM_COMPS" & vbNewLine
            strSQL &= " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
            strSQL &= " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL &= " AND REPLICA_ITEM_SEQ = @ReplicaItemSeq" & vbNewLine
            strSQL &= " AND COMPONENT_ID = @ComponentId" & vbNewLine
            strSQL &= " AND SEQNO = @Seqno"

            Dim cmdSave As New SqlCommand(strSQL, cnSave)
            ' A Nothing key part is looked up as an empty string. It finds no row and so takes the
            ' insert path, where it is rejected.
            cmdSave.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdSave.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmdSave.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            cmdSave.Parameters.AddWithValue("@ComponentId", If(mstrComponentId, ""))
            cmdSave.Parameters.AddWithValue("@Seqno", mintSeqno)
            Dim daSave As New SqlDataAdapter
            Dim dsSave As New DataSet("dsInsert")
            daSave.SelectCommand = cmdSave
            daSave.Fill(dsSave, "Insert")
            ' The builder derives the INSERT or UPDATE that Update runs later from this SELECT *,
            ' and the row's state decides which one is sent.
            Dim cmb As New SqlCommandBuilder(daSave)

            ' Each Exit Function inside this block still disposes the connection on the way out.
            Using cnSave
                If dsSave.Tables(0).Rows.Count = 0 Then
                    If blnUpdateOnly Then
                        mstrErrorMessage = "The component is not stored."
                        Exit Function
                    End If
                    ' In VB, Nothing equals "", so unset keys are rejected as well. This check
                    ' runs only for new rows, and the keys of an existing row are not checked.
                    If mstrDocumentNo = "" Or mstrItemId = "" Or mstrComponentId = "" Then
                        mstrErrorMessage = "DocumentNo, ItemId and ComponentId cannot be null."
                        Exit Function
                    End If
                    drRow = dsSave.Tables(0).NewRow
                    ' The row is added before its fields are set. Its state is Added, so Update
                    ' sends an INSERT.
                    dsSave.Tables(0).Rows.Add(drRow)
                    drRow("document_no") = mstrDocumentNo
                    drRow("item_id") = mstrItemId
                    drRow("replica_item_seq") = mintReplicaItemSeq
                    drRow("component_id") = mstrComponentId
                    drRow("seqno") = mintSeqno
                Else
                    ' The key columns of an existing row stay as read and only the columns below
                    ' are overwritten, so Update sends an UPDATE.
                    drRow = dsSave.Tables(0).Rows(0)
                End If

                ' Company is checked on both paths, after the row is prepared. Leaving here skips
                ' Update, so nothing reaches the database, even for a new row.
                If mstrCompany <> "" Then
                    drRow("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If
                ' Empty and Nothing both store NULL, so an empty string can never be saved in
                ' these optional columns.
                If mstrSourceItemId <> "" Then drRow("source_item_id") = mstrSourceItemId Else drRow("source_item_id") = DBNull.Value
                ' Both quantities are always written, and an unset value stores 0.
                drRow("quantity") = mdblQuantity
                drRow("unit_quantity") = mdblUnitQuantity
                If mstrSublocation <> "" Then drRow("sublocation") = mstrSublocation Else drRow("sublocation") = DBNull.Value

                intRecordsAffected = daSave.Update(dsSave, "Insert")
                ' Any other count leaves Save False, and ErrorMessage stays empty unless an
                ' exception was raised.
                If intRecordsAffected = 1 Then Save = True
            End Using

            daSave = Nothing
            dsSave = Nothing
        Catch e As Exception
            ' The raw exception text is stored, with no method name in front.
            mstrErrorMessage = e.Message
        End Try
        cnSave.Close()
    End Function

    ''' <summary>
    ''' Must be set before Save runs, or the Open before the Try throws to the caller.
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
    ''' Save clears this at its start, so it describes only the latest call.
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
    ''' Required on both insert and update. When it is empty, Save returns False without writing.
    ''' </summary>
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' This is part of the row key and is required when inserting.
    ''' </summary>
    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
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

    ''' <summary>
    ''' This integer key part is never validated, so an unset value saves as 0.
    ''' </summary>
    Public Property ReplicaItemSeq() As Integer
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property

    ''' <summary>
    ''' This is part of the row key and, like DocumentNo and ItemId, is required for an insert.
    ''' </summary>
    Public Property ComponentId() As String
        Get
            ComponentId = mstrComponentId
        End Get
        Set(ByVal Value As String)
            mstrComponentId = Value
        End Set
    End Property

    ''' <summary>
    ''' This integer key part is not validated, so 0 is accepted.
    ''' </summary>
    Public Property Seqno() As Integer
        Get
            Seqno = mintSeqno
        End Get
        Set(ByVal Value As Integer)
            mintSeqno = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional. An empty value is stored as NULL.
    ''' </summary>
    Public Property SourceItemId() As String
        Get
            SourceItemId = mstrSourceItemId
        End Get
        Set(ByVal Value As String)
            mstrSourceItemId = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range or sign check.
    ''' </summary>
    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(ByVal Value As Double)
            mdblQuantity = Value
        End Set
    End Property

    Public Property UnitQuantity() As Double
        Get
            UnitQuantity = mdblUnitQuantity
        End Get
        Set(ByVal Value As Double)
            mdblUnitQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional. Empty or Nothing is stored as NULL.
    ''' </summary>
    Public Property Sublocation() As String
        Get
            Sublocation = mstrSublocation
        End Get
        Set(ByVal Value As String)
            mstrSublocation = Value
        End Set
    End Property

End Class
