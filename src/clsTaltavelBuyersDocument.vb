Imports System.Data.SqlClient

''' <summary>
''' A document filed in a buyer's tray, a row of DSDBA.BUYERS_DOCUMENTS keyed by buyer and
''' document number. Tray 1 holds new purchase orders and requisitions.
''' </summary>
Public Class clsTaltavelBuyersDocument
    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mshtBuyer As Short
    Private mstrDocumentNo As String
    Private mintTray As Integer

    ''' <summary>
    ''' Files DocumentNo under Buyer in Tray. With intFromTray 0 the document's entry for the buyer
    ''' is created or moved to Tray; with intFromTray above 0 only an entry in that tray is moved,
    ''' and False is returned when there is none. True when one row was written.
    ''' </summary>
    Public Function Save(ByVal intFromTray As Integer) As Boolean
        Dim strSQL As String
        Dim drRow As DataRow

        Save = False
        mstrErrorMessage = ""

        Dim cnSave As New SqlConnection
        cnSave.ConnectionString = mstrConnection
        cnSave.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM DSDBA.BUYERS_DOCUMENTS" & vbNewLine
            strSQL &= " WHERE BUYER = @Buyer" & vbNewLine
            strSQL &= " AND DOCUMENT_NO = @DocumentNo"
            If intFromTray > 0 Then
                strSQL &= vbNewLine & " AND TRAY = @FromTray"
            End If

            Dim cmd As New SqlCommand(strSQL, cnSave)
            cmd.Parameters.AddWithValue("@Buyer", mshtBuyer)
            cmd.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmd.Parameters.AddWithValue("@FromTray", intFromTray)
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet("dsInsert")
            da.SelectCommand = cmd
            da.Fill(ds, "Insert")
            Dim cmb As New SqlCommandBuilder(da)

            Using cnSave
                If ds.Tables(0).Rows.Count = 0 Then
                    If intFromTray > 0 Then
                        mstrErrorMessage = "Document " & mstrDocumentNo & " is not in tray " & intFromTray & "."
                        Exit Function
                    End If
                    If mstrDocumentNo = "" Then
                        mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                        Exit Function
                    End If
                    drRow = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(drRow)
                    drRow("buyer") = mshtBuyer
                    drRow("document_no") = mstrDocumentNo
                Else
                    drRow = ds.Tables(0).Rows(0)
                End If
                drRow("tray") = mintTray

                If da.Update(ds, "Insert") = 1 Then Save = True
            End Using

            da = Nothing
            ds = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try
        cnSave.Close()
    End Function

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

    Public Property Buyer() As Short
        Get
            Buyer = mshtBuyer
        End Get
        Set(ByVal Value As Short)
            mshtBuyer = Value
        End Set
    End Property

    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property

    Public Property Tray() As Integer
        Get
            Tray = mintTray
        End Get
        Set(ByVal Value As Integer)
            mintTray = Value
        End Set
    End Property

End Class
