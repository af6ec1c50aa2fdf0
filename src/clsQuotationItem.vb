Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' One line of a quotation: a PCSDBA.D_QUOTATION_ITEMS row, or a PCSDBA.D_QUOTATION_BOQS row for
''' a bill-of-quantities line. The line is found by company, quotation number, revision, item and
''' replica sequence.
''' </summary>
Public Class clsQuotationItem

    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mdl As clsDatabaseLogon
    Private mintDreamVer As Integer
    Private mblnIsBoQ As Boolean
    Private mstrKey As String
    Private mstrRow As String

    Private mstrQuotationNo As String
    Private mintRevisionNo As Integer
    Private mstrDocumentType As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer
    Private mintLineNo As Integer
    Private mdblQuantity As Double

    Public Sub New(ByVal intDreamVer As Integer, ByVal blnIsBoQ As Boolean)
        mintDreamVer = intDreamVer
        mblnIsBoQ = blnIsBoQ
    End Sub

    ''' <summary>
    ''' Loads the line of the current quotation number and revision. Returns True when exactly one
    ''' row matches; otherwise False with ErrorMessage set.
    ''' </summary>
    Public Function LoadItemFromDatabase(ByVal strItemId As String, ByVal intReplicaItemSeq As Integer, _
                                         Optional ByVal blnEnquiryOnly As Boolean = False) As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        mstrErrorMessage = ""

        Dim cnT As SqlConnection = New SqlConnection
        ' The logon's connect string is used only when none was set, and it is kept in
        ' mstrConnection, so later loads reuse it even if the logon changes.
        If mstrConnection = "" And mdl IsNot Nothing Then mstrConnection = mdl.ConnectString
        cnT.ConnectionString = mstrConnection
        ' Open is outside the Try, so a bad connection string or an unreachable server raises to
        ' the caller instead of setting ErrorMessage.
        cnT.Open()

        Try

            ' mblnIsBoQ picks the table; the WHERE clause and the fields read below are the same
            ' for both.
            If mblnIsBoQ Then
                strSQL = "SELECT * FROM PCSDBA.D_QUOTATION_BOQS" & vbNewLine
            Else
                strSQL = "SELECT * FROM PCSDBA.D_QUOTATION_ITEMS" & vbNewLine
            End If
            ' Quotation number and revision come from the QuotationNo and RevisionNo properties,
            ' so they must be set before this call; only item id and replica sequence are passed
            ' in.
            strSQL = strSQL & " WHERE QUOTATION_NO = @QuotationNo" & vbNewLine
            strSQL = strSQL & " AND REVISION_NO = @RevisionNo" & vbNewLine
            strSQL = strSQL & " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " AND REPLICA_ITEM_SEQ = @ReplicaItemSeq"
            ' Without a logon there is no company filter, so the same line held by two companies
            ' gives two rows and fails the single-row check below.
            If mdl IsNot Nothing Then
                strSQL = strSQL & vbNewLine & " AND COMPANY = @Company"
            End If

            cmd = New SqlCommand(strSQL, cnT)
            ' If(...,"") sends an empty string instead of Nothing, so an unset quotation number
            ' matches only rows whose QUOTATION_NO is empty.
            cmd.Parameters.AddWithValue("@QuotationNo", If(mstrQuotationNo, ""))
            cmd.Parameters.AddWithValue("@RevisionNo", mintRevisionNo)
            cmd.Parameters.AddWithValue("@ItemId", If(strItemId, ""))
            cmd.Parameters.AddWithValue("@ReplicaItemSeq", intReplicaItemSeq)
            If mdl IsNot Nothing Then
                cmd.Parameters.AddWithValue("@Company", If(mdl.CompanyCode, ""))
            End If

            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Items")

            ' Zero rows and more than one row both count as not found; with item "X1" and sequence
            ' 2 the message reads "Quotation line X1 (2) not found."
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)

                ' Option Strict Off lets these Object values convert implicitly; a NULL ITEM_ID or
                ' REPLICA_ITEM_SEQ throws here and ends in the Catch with blnOK still False.
                mstrItemId = dr("ITEM_ID")
                mintReplicaItemSeq = dr("REPLICA_ITEM_SEQ")
                ' A NULL LINE_NO leaves the earlier value, which is 0 on a fresh object.
                If Not dr.IsNull("LINE_NO") Then mintLineNo = dr("LINE_NO")
                ' SELECT * on the two tables may not return the same columns, so QUANTITY is read
                ' only when present; otherwise Quantity keeps its earlier value.
                If dr.Table.Columns.Contains("QUANTITY") Then
                    If Not dr.IsNull("QUANTITY") Then mdblQuantity = dr("QUANTITY")
                End If

                blnOK = True
            Else
                mstrErrorMessage = "Quotation line " & strItemId & " (" & intReplicaItemSeq & ") not found."
            End If

            da = Nothing
            ds = Nothing

        Catch excep As Exception
            ' The class and method name prefix the driver's message so the caller can tell where
            ' it came from.
            mstrErrorMessage = "(clsQuotationItem.LoadItemFromDatabase) " & excep.Message
        End Try

        ' Reached after both success and a caught error, so the connection opened above is closed
        ' in either case.
        cnT.Close()

        Return blnOK

    End Function

    Public Property ConnectString As String
        Get
            Return mstrConnection
        End Get
        Set(value As String)
            mstrConnection = value
        End Set
    End Property

    Public Property Databaselogon As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            Return mstrErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' The Add of clsQuotationItems and of clsQuotationBoQItems sets this to the line's collection
    ''' key, "1" for the first line added, "2" for the next, so the line can be fetched again by
    ''' key.
    ''' </summary>
    Public Property Key As String
        Get
            Return mstrKey
        End Get
        Set(value As String)
            mstrKey = value
        End Set
    End Property

    Public Property Row As String
        Get
            Return mstrRow
        End Get
        Set(value As String)
            mstrRow = value
        End Set
    End Property

    Public Property IsBoQ As Boolean
        Get
            Return mblnIsBoQ
        End Get
        Set(value As Boolean)
            mblnIsBoQ = value
        End Set
    End Property

    Public Property QuotationNo As String
        Get
            Return mstrQuotationNo
        End Get
        Set(value As String)
            mstrQuotationNo = value
        End Set
    End Property

    Public Property RevisionNo As Integer
        Get
            Return mintRevisionNo
        End Get
        Set(value As Integer)
            mintRevisionNo = value
        End Set
    End Property

    Public Property DocumentType As String
        Get
            Return mstrDocumentType
        End Get
        Set(value As String)
            mstrDocumentType = value
        End Set
    End Property

    ''' <summary>
    ''' ItemId, ReplicaItemSeq, LineNo and Quantity have no setter; only a successful
    ''' LoadItemFromDatabase fills them.
    ''' </summary>
    Public ReadOnly Property ItemId As String
        Get
            Return mstrItemId
        End Get
    End Property

    Public ReadOnly Property ReplicaItemSeq As Integer
        Get
            Return mintReplicaItemSeq
        End Get
    End Property

    Public ReadOnly Property LineNo As Integer
        Get
            Return mintLineNo
        End Get
    End Property

    Public ReadOnly Property Quantity As Double
        Get
            Return mdblQuantity
        End Get
    End Property

End Class
