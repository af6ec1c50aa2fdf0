' Stores one row of PCSDBA.D_QUOTATION_ATTACHMENTS, keyed by QUOTATION_ATTACHMENT_ID, in private
' fields that are exposed as properties. The caller sets ConnectString and the id, plus the other
' fields before a save, and then calls Save, Retrieve or Delete. Each of these methods opens its
' own SqlConnection and closes it before returning. Save inserts a row when none has the current
' id and updates the row otherwise, then writes the new identity back into the id after an insert.
' Caught exceptions go to ErrorMessage, which is not cleared when a later call succeeds.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

Public Class clsQuotationAttachment

#Region "Class-level Variable Declarations"
    ''' <summary>
    ''' Each method opens a new connection from this string; the Open call sits outside the Try
    ''' block, so a missing or bad value raises to the caller instead of reaching ErrorMessage.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' When True, each caught exception message is also written to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' This is the key for every query; after an insert, Save replaces it with the identity value
    ''' it reads back.
    ''' </summary>
    Private mintQuotationAttachmentId As Integer
    Private mintQuotationId As Integer
    Private mintAttachmentId As Integer
    ''' <summary>
    ''' An empty or Nothing value is saved as a NULL FILE_PATH.
    ''' </summary>
    Private mstrFileNamePath As String
#End Region

#Region "Class-level Property Declarations"
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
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

    Public Property QuotationAttachmentId() As Integer
        Get
            QuotationAttachmentId = mintQuotationAttachmentId
        End Get
        Set(ByVal Value As Integer)
            mintQuotationAttachmentId = Value
        End Set
    End Property

    Public Property QuotationId() As Integer
        Get
            QuotationId = mintQuotationId
        End Get
        Set(ByVal Value As Integer)
            mintQuotationId = Value
        End Set
    End Property

    Public Property AttachmentId() As Integer
        Get
            AttachmentId = mintAttachmentId
        End Get
        Set(ByVal Value As Integer)
            mintAttachmentId = Value
        End Set
    End Property

    Public Property FileNamePath() As String
        Get
            FileNamePath = mstrFileNamePath
        End Get
        Set(ByVal Value As String)
            mstrFileNamePath = Value
        End Set
    End Property

#End Region

#Region "Public Class Methods"
    ''' <summary>
    ''' Returns the id of the saved row, or 0 if an exception was caught. The row is fetched by id
    ''' into a DataSet, edited in memory and written back through the adapter, so one path handles
    ''' both insert and update.
    ''' </summary>
    Public Function Save() As Integer
        Save = 0
        Dim strsql As String
        Dim mcnPackages As New SqlConnection
        mcnPackages.ConnectionString = mstrConnection
        mcnPackages.Open()

        Try
            strsql = "SELECT *" & vbCrLf
            strsql = strsql & " FROM PCSDBA.D_QUOTATION_ATTACHMENTS" & vbCrLf
            strsql = strsql & " WHERE QUOTATION_ATTACHMENT_ID = @QUOTATION_ATTACHMENT_ID" & vbCrLf
            Dim cmdPackages As New SqlCommand(strsql, mcnPackages)
            cmdPackages.Parameters.AddWithValue("@QUOTATION_ATTACHMENT_ID", mintQuotationAttachmentId)
            Dim daChargeTo As New SqlDataAdapter
            Dim dstChargeTo As New DataSet("dsInsert")
            daChargeTo.SelectCommand = cmdPackages
            daChargeTo.Fill(dstChargeTo, "Insert")
            Dim drChargeTo As DataRow
            ' Creating the builder attaches it to the adapter, so Update can generate the INSERT
            ' or UPDATE statement from the SELECT; the variable itself is never read.
            Dim custCB As SqlCommandBuilder = New SqlCommandBuilder(daChargeTo)
            Dim insCommand As SqlCommand
            Dim intRecAffected As Integer
            Dim blnInserted As Boolean = False

            Using mcnPackages
                ' When no row matches, a new row is added in the Added state and Update issues an
                ' INSERT; otherwise the fetched row is changed and Update issues an UPDATE.
                If dstChargeTo.Tables(0).Rows.Count = 0 Then
                    drChargeTo = dstChargeTo.Tables(0).NewRow
                    dstChargeTo.Tables(0).Rows.Add(drChargeTo)
                    blnInserted = True
                Else
                    drChargeTo = dstChargeTo.Tables(0).Rows(0)
                End If


                drChargeTo.Item("QUOTATION_ID") = mintQuotationId
                drChargeTo.Item("ATTACHMENT_ID") = mintAttachmentId
                ' VB compares a Nothing string as equal to "", so an unset path also becomes NULL.
                If mstrFileNamePath <> "" Then
                    drChargeTo.Item("FILE_PATH") = mstrFileNamePath
                Else
                    drChargeTo.Item("FILE_PATH") = System.DBNull.Value
                End If

                ' Update returns the number of rows written; the table holds a single row, so 1
                ' means the write succeeded.
                intRecAffected = daChargeTo.Update(dstChargeTo, "Insert")


                If intRecAffected = 1 Then
                    ' This runs only after an insert. @@IDENTITY returns the last identity value
                    ' generated on this connection, so it must run inside Using, before the
                    ' connection is disposed. For example, an inserted identity of 57 sets the id
                    ' and the value Save returns to 57.
                    If blnInserted Then
                        insCommand = New SqlCommand
                        insCommand.Connection = mcnPackages
                        insCommand.CommandText = "SELECT @@IDENTITY"
                        mintQuotationAttachmentId = Convert.ToInt32(insCommand.ExecuteScalar)
                    End If
                End If
            End Using
            ' After an update the id is unchanged, so Save returns the id it was called with.
            Save = mintQuotationAttachmentId
            daChargeTo = Nothing
            dstChargeTo = Nothing
        Catch er As System.Exception
            mstrErrorMessage = er.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try


        mcnPackages.Close()
    End Function

    ''' <summary>
    ''' Copies the columns of the row whose id matches into the fields and returns True. It returns
    ''' False when no single row matches or when an exception was caught.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim strsql As String

        Dim mcnPackages As New SqlConnection
        mcnPackages.ConnectionString = mstrConnection
        mcnPackages.Open()

        Try
            strsql = "SELECT *" & vbCrLf
            strsql = strsql & " FROM PCSDBA.D_QUOTATION_ATTACHMENTS" & vbCrLf
            strsql = strsql & " WHERE QUOTATION_ATTACHMENT_ID = @QUOTATION_ATTACHMENT_ID" & vbCrLf
            Dim cmdPackages As New SqlCommand(strsql, mcnPackages)
            cmdPackages.Parameters.AddWithValue("@QUOTATION_ATTACHMENT_ID", mintQuotationAttachmentId)
            Dim daChargeTo As New SqlDataAdapter
            Dim dstChargeTo As New DataSet("dsLookup")
            Dim drChargeTo As DataRow


            daChargeTo.SelectCommand = cmdPackages
            daChargeTo.Fill(dstChargeTo, "Lookup")

            If dstChargeTo.Tables(0).Rows.Count = 1 Then
                drChargeTo = dstChargeTo.Tables(0).Rows(0)
                mintQuotationAttachmentId = CInt(drChargeTo.Item("QUOTATION_ATTACHMENT_ID"))
                mintQuotationId = CInt(drChargeTo.Item("QUOTATION_ID"))
                mintAttachmentId = CInt(drChargeTo.Item("ATTACHMENT_ID"))
                ' A NULL FILE_PATH leaves the field holding whatever value it had before the call.
                If Not (drChargeTo.IsNull("FILE_PATH")) Then
                    mstrFileNamePath = CStr(drChargeTo.Item("FILE_PATH"))
                End If
                Retrieve = True
            End If
            daChargeTo = Nothing
            dstChargeTo = Nothing
        Catch er As System.Exception
            mstrErrorMessage = er.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        mcnPackages.Close()
    End Function

    ''' <summary>
    ''' Removes the row with the current id and returns the count of deleted rows: 1 on a match, and
    ''' 0 when nothing matches or an exception was caught. The fields are not changed.
    ''' </summary>
    Public Function Delete() As Integer
        Delete = 0
        Dim strsql As String
        Dim mcnPackages As New SqlConnection
        mcnPackages.ConnectionString = mstrConnection
        mcnPackages.Open()

        Try
            strsql = "DELETE" & vbCrLf
            strsql = strsql & " FROM PCSDBA.D_QUOTATION_ATTACHMENTS" & vbCrLf
            strsql = strsql & " WHERE QUOTATION_ATTACHMENT_ID = @QUOTATION_ATTACHMENT_ID" & vbCrLf
            Dim cmdPackages As New SqlCommand(strsql, mcnPackages)
            cmdPackages.Parameters.AddWithValue("@QUOTATION_ATTACHMENT_ID", mintQuotationAttachmentId)

            Delete = cmdPackages.ExecuteNonQuery()
        Catch er As System.Exception
            mstrErrorMessage = er.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        mcnPackages.Close()
    End Function

#End Region
End Class
