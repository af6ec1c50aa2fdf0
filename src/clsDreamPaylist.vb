' Reads one row of SQSDBA.M_PAYLIST, chosen by the Paylist property, into private fields that the
' public properties expose. A caller sets ConnectString and Paylist, then calls Retrieve, which
' returns True only when exactly one row matches. Retrieve resets Amount and Currency before each
' lookup. Every other field keeps its earlier value whenever its column is NULL or no row is
' found.
Imports System.Data.SqlClient

Public Class clsDreamPaylist

    ''' <summary>
    ''' Retrieve passes this straight to its connection, so it must be set before that call.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' When True, Retrieve also writes a caught error message to the console.
    ''' </summary>
    Private mblnTesting As Boolean

    Private mstrErrorMessage As String
    Private mstrPaylist As String
    Private mstrTitle As String
    Private mdtDuedate As Date
    Private mdblAmount As Double
    Private mstrCurrency As String
    Private mstrMediatype As String
    Private mdtMediadate As Date
    Private mstrRemittance As String
    Private mstrCrdoctype As String
    Private mdtDocdate As Date
    Private mstrStatus As String
    Private mintSqsaccess As Integer
    Private mstrUsernid As String
    Private mstrCompanycode As String

    ''' <summary>
    ''' Opens its own connection, queries by Paylist and copies each non-NULL column into its field.
    ''' The connection is opened before the Try, so an empty or invalid connection string, or an
    ''' unreachable server, throws to the caller instead of setting ErrorMessage.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String
        Dim cnPaylist As New SqlClient.SqlConnection
        Retrieve = False
        cnPaylist.ConnectionString = mstrConnection
        cnPaylist.Open()
        ' Amount and Currency are cleared first, so a missing row or a NULL column leaves 0 and an
        ' empty string rather than the previous record's values; no other field is reset.
        mdblAmount = 0
        mstrCurrency = ""
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_PAYLIST" & vbNewLine
            strSQL = strSQL & " WHERE PAYLIST = @PAYLIST" & vbNewLine
            Dim cm As New SqlClient.SqlCommand(strSQL, cnPaylist)
            ' A Nothing Paylist is sent as an empty string.
            cm.Parameters.AddWithValue("@PAYLIST", If(mstrPaylist, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cm
            da.Fill(ds, "Lookup")
            ' Zero or several matches both return False with no message set.
            If ds.Tables(0).Rows.Count = 1 Then
                Dim rw As DataRow = ds.Tables(0).Rows(0)
                If Not rw.IsNull("PAYLIST") Then
                    mstrPaylist = rw("PAYLIST")
                End If
                If Not rw.IsNull("TITLE") Then
                    mstrTitle = rw("TITLE")
                End If
                If Not rw.IsNull("DUEDATE") Then
                    mdtDuedate = rw("DUEDATE")
                End If
                If Not rw.IsNull("AMOUNT") Then
                    mdblAmount = rw("AMOUNT")
                End If
                If Not rw.IsNull("CURRENCY") Then
                    mstrCurrency = rw("CURRENCY")
                End If
                If Not rw.IsNull("MEDIATYPE") Then
                    mstrMediatype = rw("MEDIATYPE")
                End If
                If Not rw.IsNull("MEDIADATE") Then
                    mdtMediadate = rw("MEDIADATE")
                End If
                If Not rw.IsNull("REMITTANCE") Then
                    mstrRemittance = rw("REMITTANCE")
                End If
                If Not rw.IsNull("CRDOCTYPE") Then
                    mstrCrdoctype = rw("CRDOCTYPE")
                End If
                If Not rw.IsNull("DOCDATE") Then
                    mdtDocdate = rw("DOCDATE")
                End If
                If Not rw.IsNull("STATUS") Then
                    mstrStatus = rw("STATUS")
                End If
                If Not rw.IsNull("SQSACCESS") Then
                    mintSqsaccess = rw("SQSACCESS")
                End If
                If Not rw.IsNull("USERNID") Then
                    mstrUsernid = rw("USERNID")
                End If
                If Not rw.IsNull("COMPANYCODE") Then
                    mstrCompanycode = rw("COMPANYCODE")
                End If
                Retrieve = True
            End If
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            ' The error is kept in ErrorMessage and Retrieve returns False; the connection is
            ' still closed below.
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        ' Because this line sits outside the Try, it runs after both success and a caught failure.
        cnPaylist.Close()

    End Function

    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal value As String)
            mstrConnection = value
        End Set
    End Property
    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal value As Boolean)
            mblnTesting = value
        End Set
    End Property
    ''' <summary>
    ''' Set by Retrieve on a caught failure and never cleared by it.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal value As String)
            mstrErrorMessage = value
        End Set
    End Property
    ''' <summary>
    ''' Set before Retrieve to select the row; when a row is found, it is overwritten with the
    ''' stored PAYLIST value.
    ''' </summary>
    Public Property Paylist() As String
        Get
            Return mstrPaylist
        End Get
        Set(ByVal value As String)
            mstrPaylist = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return mstrTitle
        End Get
        Set(ByVal value As String)
            mstrTitle = value
        End Set
    End Property
    Public Property Duedate() As Date
        Get
            Return mdtDuedate
        End Get
        Set(ByVal value As Date)
            mdtDuedate = value
        End Set
    End Property
    ''' <summary>
    ''' Reset to 0 at the start of every Retrieve.
    ''' </summary>
    Public Property Amount() As Double
        Get
            Return mdblAmount
        End Get
        Set(ByVal value As Double)
            mdblAmount = value
        End Set
    End Property
    ''' <summary>
    ''' Reset to an empty string at the start of every Retrieve.
    ''' </summary>
    Public Property Currency() As String
        Get
            Return mstrCurrency
        End Get
        Set(ByVal value As String)
            mstrCurrency = value
        End Set
    End Property
    Public Property Mediatype() As String
        Get
            Return mstrMediatype
        End Get
        Set(ByVal value As String)
            mstrMediatype = value
        End Set
    End Property
    Public Property Mediadate() As Date
        Get
            Return mdtMediadate
        End Get
        Set(ByVal value As Date)
            mdtMediadate = value
        End Set
    End Property
    Public Property Remittance() As String
        Get
            Return mstrRemittance
        End Get
        Set(ByVal value As String)
            mstrRemittance = value
        End Set
    End Property
    Public Property Crdoctype() As String
        Get
            Return mstrCrdoctype
        End Get
        Set(ByVal value As String)
            mstrCrdoctype = value
        End Set
    End Property
    Public Property Docdate() As Date
        Get
            Return mdtDocdate
        End Get
        Set(ByVal value As Date)
            mdtDocdate = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return mstrStatus
        End Get
        Set(ByVal value As String)
            mstrStatus = value
        End Set
    End Property
    Public Property Sqsaccess() As Integer
        Get
            Return mintSqsaccess
        End Get
        Set(ByVal value As Integer)
            mintSqsaccess = value
        End Set
    End Property
    Public Property Usernid() As String
        Get
            Return mstrUsernid
        End Get
        Set(ByVal value As String)
            mstrUsernid = value
        End Set
    End Property
    Public Property Companycode() As String
        Get
            Return mstrCompanycode
        End Get
        Set(ByVal value As String)
            mstrCompanycode = value
        End Set
    End Property

End Class
