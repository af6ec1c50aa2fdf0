' Loads, saves and deletes one print type format row, chosen by FormatId, in one of two tables:
' blnPX True uses PCSDBA.S_PRINT_TYPE_FORMATS and False uses DSDBA.PRINT_TYPE_FORMATS. Callers set
' ConnectString and FormatId first. Retrieve copies the row's columns into the properties, and
' Save writes the properties back, inserting a row when none matches. Each method opens its own
' connection; once it is open, an exception is stored in ErrorMessage (and echoed to the console
' when Testing is True) and the method returns its failure value. The shuffle_blanks column is
' read and written only when blnPX is False.
Imports System.Data.SqlClient
Public Class clsPrintTypeFormat
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key of the row that every method targets. Save replaces it with the new identity after an
    ''' insert, and Retrieve reloads it from the row it finds.
    ''' </summary>
    Private mintFormatId As Integer
    Private mstrFormatDescription As String
    Private mstrFormatExtension As String
    ''' <summary>
    ''' Used only for the DSDBA table; Save and Retrieve skip it when blnPX is True.
    ''' </summary>
    Private mstrShuffleBlanks As String
    Private mstrNewline As String
    Private mstrTagPrefix As String
    Private mstrTagSuffix As String
    ''' <summary>
    ''' Returns FormatId as it stands after the write: the new identity after an insert, or the
    ''' caller's value after an update. Returns 0 when a required property is empty (with
    ''' ErrorMessage set) or when an exception is caught. Example: FormatId 0 with no matching row
    ''' takes the insert path; if the database assigns 17, FormatId becomes 17 and Save returns 17.
    ''' </summary>
    Public Function Save(blnPX As Boolean) As Integer
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim intCount As Integer
        Dim objCmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objBuilder As SqlCommandBuilder
        Dim objRow As DataRow
        Dim blnInsert As Boolean = False
        Save = 0
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Open sits outside the Try, so a bad connection string or an unreachable server throws to
        ' the caller instead of setting ErrorMessage.
        objCon.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            If blnPX Then
                strSQL += " FROM PCSDBA.S_PRINT_TYPE_FORMATS" & vbNewLine
            Else
                strSQL += " FROM DSDBA.PRINT_TYPE_FORMATS" & vbNewLine
            End If
            ' Retrieve and Delete use the same WHERE clause, so for a given FormatId and blnPX all
            ' three methods address the same row.
            strSQL = strSQL & " WHERE FORMAT_ID = " & CStr(mintFormatId) & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsInsert")
            objAdapter.SelectCommand = objCmd
            ' The number of rows returned (zero or the matching row) decides below between insert
            ' and update.
            objAdapter.Fill(objDS, "Insert")
            ' Creating the builder attaches it to the adapter, which lets Update generate the
            ' INSERT or UPDATE statement from this SELECT. It must exist before Update runs.
            objBuilder = New SqlCommandBuilder(objAdapter)
            ' The Using alias is the same connection, so leaving this block, including through
            ' Exit Function, disposes objCon.
            Using objTrans As SqlConnection = objCon
                If objDS.Tables(0).Rows.Count = 0 Then
                    'insert mode
                    blnInsert = True
                    objRow = objDS.Tables(0).NewRow
                    ' The new row exists only in the DataSet until Update, so an early exit below
                    ' writes nothing to the database.
                    objDS.Tables(0).Rows.Add(objRow)
                Else
                    'update mode
                    objRow = objDS.Tables(0).Rows(0)
                End If
                'Allow for missing fields but of incorrect length
                If mstrFormatDescription <> "" Then
                    objRow("format_description") = mstrFormatDescription
                Else
                    ' VB compares Nothing as equal to "", so an unset property also lands here.
                    ' Save then returns 0 with this message.
                    mstrErrorMessage = "The property for string field FormatDescription cannot be null."
                    Exit Function
                End If
                'Allow for missing fields but of incorrect length
                If mstrFormatExtension <> "" Then
                    objRow("format_extension") = mstrFormatExtension
                Else
                    mstrErrorMessage = "The property for string field FormatExtension cannot be null."
                    Exit Function
                End If
                ' shuffle_blanks is required only for the DSDBA table. For the PCSDBA table the
                ' column is not touched.
                If Not blnPX Then
                    'Allow for missing fields but of incorrect length
                    If mstrShuffleBlanks <> "" Then
                        objRow("shuffle_blanks") = mstrShuffleBlanks
                    Else
                        mstrErrorMessage = "The property for string field ShuffleBlanks cannot be null."
                        Exit Function
                    End If
                End If

                'Allow for missing fields but of incorrect length
                If mstrNewline <> "" Then
                    objRow("newline") = mstrNewline
                Else
                    ' Optional columns store NULL for Nothing or "", and Retrieve turns NULL back
                    ' into Nothing.
                    objRow("newline") = DBNull.Value
                End If
                If mstrTagPrefix <> "" Then
                    objRow("TagPrefix") = mstrTagPrefix
                Else
                    objRow("TagPrefix") = DBNull.Value
                End If
                If mstrTagSuffix <> "" Then
                    objRow("TagSuffix") = mstrTagSuffix
                Else
                    objRow("TagSuffix") = DBNull.Value
                End If
                'If no errors generated - commit whole update
                intCount = objAdapter.Update(objDS, "Insert")
                ' Update returns the number of rows written. The identity read-back runs only when
                ' exactly one row was affected.
                If intCount = 1 Then
                    ' Every insert reads the new id back. An update keeps FormatId as given.
                    If blnInsert Then
                        'Insert mode - get last id
                        Dim objIDCmd As New SqlCommand
                        With objIDCmd
                            .Connection = objCon
                            ' @@IDENTITY returns the last identity value generated on this
                            ' connection, so it runs on objCon right after Update and before the
                            ' Using block disposes the connection.
                            .CommandText = "SELECT @@IDENTITY"
                            mintFormatId = CInt(objIDCmd.ExecuteScalar())
                        End With
                    End If
                End If
            End Using
            Save = mintFormatId
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception
            ' A caught failure leaves Save at 0, and the message stays in ErrorMessage until it is
            ' overwritten.
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()
    End Function
    ''' <summary>
    ''' Returns True only when exactly one row matches FormatId, after copying its columns into the
    ''' properties. No match returns False and leaves the properties and ErrorMessage as they were.
    ''' An exception, such as CStr on a NULL required column, returns False with ErrorMessage set,
    ''' possibly after some properties have already been overwritten.
    ''' </summary>
    Public Function Retrieve(blnPX As Boolean) As Boolean
        Dim blnOK As Boolean
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim objCmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objRow As DataRow
        blnOK = False
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        objCon.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            If blnPX Then
                strSQL += " FROM PCSDBA.S_PRINT_TYPE_FORMATS" & vbNewLine
            Else
                strSQL += " FROM DSDBA.PRINT_TYPE_FORMATS" & vbNewLine
            End If
            strSQL = strSQL & " WHERE FORMAT_ID = " & CStr(mintFormatId) & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count = 1 Then
                objRow = objDS.Tables(0).Rows(0)
                mintFormatId = CInt(objRow.Item("format_id"))
                mstrFormatDescription = CStr(objRow.Item("format_description"))
                mstrFormatExtension = CStr(objRow.Item("format_extension"))
                ' For blnPX the ShuffleBlanks property keeps its previous value.
                If Not blnPX Then
                    mstrShuffleBlanks = CStr(objRow.Item("shuffle_blanks"))
                End If
                ' NULL in these optional columns sets the matching property to Nothing.
                If Not objRow.IsNull("newline") Then
                    mstrNewline = CStr(objRow.Item("newline"))
                Else
                    mstrNewline = Nothing
                End If
                If Not objRow.IsNull("TagPrefix") Then
                    mstrTagPrefix = CStr(objRow.Item("TagPrefix"))
                Else
                    mstrTagPrefix = Nothing
                End If
                If Not objRow.IsNull("TagSuffix") Then
                    mstrTagSuffix = CStr(objRow.Item("TagSuffix"))
                Else
                    mstrTagSuffix = Nothing
                End If
                blnOK = True
            End If
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()
        Retrieve = blnOK
    End Function

    ''' <summary>
    ''' Returns the number of rows deleted: 1 for a matching FormatId, and 0 for no match or for a
    ''' caught exception. The properties keep their values after the delete.
    ''' </summary>
    Public Function Delete(blnPX As Boolean) As Integer
        Dim intRecord As Integer
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim objCmd As SqlCommand
        intRecord = 0
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        objCon.Open()
        Try
            strSQL = "DELETE" & vbNewLine
            If blnPX Then
                strSQL += " FROM PCSDBA.S_PRINT_TYPE_FORMATS" & vbNewLine
            Else
                strSQL += " FROM DSDBA.PRINT_TYPE_FORMATS" & vbNewLine
            End If
            strSQL = strSQL & " WHERE FORMAT_ID = " & CStr(mintFormatId) & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            intRecord = objCmd.ExecuteNonQuery
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()
        Delete = intRecord
    End Function
    ''' <summary>
    ''' Must be set before any Save, Retrieve or Delete call, because each of them opens a new
    ''' connection from it.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal strValue As String)
            mstrConnection = strValue
        End Set
    End Property
    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal intValue As Integer)
            mintMaintainerID = intValue
        End Set
    End Property
    ''' <summary>
    ''' When True, each caught exception message is also written to the console.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal blnValue As Boolean)
            mblnTesting = blnValue
        End Set
    End Property
    ''' <summary>
    ''' Written by a failed Save, Retrieve or Delete, so it is read together with their return
    ''' values.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strValue As String)
            mstrErrorMessage = strValue
        End Set
    End Property
    Public Property FormatId() As Integer
        Get
            FormatId = mintFormatId
        End Get
        Set(ByVal intValue As Integer)
            mintFormatId = intValue
        End Set
    End Property
    ''' <summary>
    ''' Required by Save; an empty value stops the save before anything is written.
    ''' </summary>
    Public Property FormatDescription() As String
        Get
            FormatDescription = mstrFormatDescription
        End Get
        Set(ByVal strValue As String)
            mstrFormatDescription = strValue
        End Set
    End Property
    Public Property FormatExtension() As String
        Get
            FormatExtension = mstrFormatExtension
        End Get
        Set(ByVal strValue As String)
            mstrFormatExtension = strValue
        End Set
    End Property
    Public Property ShuffleBlanks() As String
        Get
            ShuffleBlanks = mstrShuffleBlanks
        End Get
        Set(ByVal strValue As String)
            mstrShuffleBlanks = strValue
        End Set
    End Property
    ''' <summary>
    ''' Newline, TagPrefix and TagSuffix are optional: Save stores NULL for an empty value, and
    ''' Retrieve returns Nothing for NULL.
    ''' </summary>
    Public Property Newline() As String
        Get
            Newline = mstrNewline
        End Get
        Set(ByVal strValue As String)
            mstrNewline = strValue
        End Set
    End Property
    Public Property TagPrefix() As String
        Get
            TagPrefix = mstrTagPrefix
        End Get
        Set(ByVal strValue As String)
            mstrTagPrefix = strValue
        End Set
    End Property
    Public Property TagSuffix() As String
        Get
            TagSuffix = mstrTagSuffix
        End Get
        Set(ByVal strValue As String)
            mstrTagSuffix = strValue
        End Set
    End Property

End Class
