' Shared lookups for posting and printing: they resolve the credentials used to post, and they
' query the PCSDBA and DSDBA PRINT_TYPES tables to find which print formats are set up for a
' document type and to fetch a print type's file name, row or list. Other methods check that a
' document's stock lines will not overdraw stock and validate document type code strings. Each
' print-type query opens its own connection inside a Using block, binds its string values as
' parameters, fills a DataSet and reads only its first table. No state is kept between calls; the
' methods that reach the database or show messages take the clsDatabaseLogon that supplies the
' connection string, company code or message caption.
Imports FenbeNix.Net
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsTaltavelLookups

#Region "Posting"

    ''' <summary>
    ''' Returns a four-element array in the order user, password, database, server. strError is
    ''' cleared first and only set when the system settings cannot be retrieved. In that case, and
    ''' for every credential type other than "PX", all four elements stay empty strings, so callers
    ''' must look at strError and the contents rather than the array length.
    ''' </summary>
    Public Shared Function GetPostUser(ByVal dl As clsDatabaseLogon, ByRef strError As String, ByVal strCredentials As String, ByVal blnPSFIFACEPassword As Boolean) As String()
        'based on the type of post to be done, get the company code to be used
        'this is defined in PX_SYSTEM_SETTINGS
        'used to be PX_POST_USER, PWD and PDS (D=DB)
        'from 2.1.32 these are renamed to be the same as for sales ledger
        'PX_POST_SL_USER etc
        'and are now user, pwd and db

        Dim strPostDetails() As String = {"", "", "", ""}

        strError = ""

        Select Case strCredentials
            Case "PX"
                'retrieve from PXSS
                Dim pxs As New clsPXSystemSettings
                pxs.DatabaseLogon = dl
                If pxs.Retrieve = False Then
                    strError = " **** Error getting PX system settings:" & vbCrLf & pxs.ErrorMessage
                    Return strPostDetails
                End If

                ' With the flag set, the password comes from ssGetPSFIFACEPassword instead of the
                ' stored setting; otherwise the stored PostPassword is decrypted with
                ' ssEncryptionKey. User, database and server are read from the settings either
                ' way.
                If blnPSFIFACEPassword = True Then
                    strPostDetails(0) = pxs.PostUser
                    strPostDetails(1) = ssDatabaseServices.ssGetPSFIFACEPassword()
                    strPostDetails(2) = pxs.PostDatabase
                    strPostDetails(3) = pxs.PostServer
                Else
                    strPostDetails(0) = pxs.PostUser
                    strPostDetails(1) = ssNetDecrypt(pxs.PostPassword, ssEncryptionKey())
                    strPostDetails(2) = pxs.PostDatabase
                    strPostDetails(3) = pxs.PostServer
                End If

                pxs = Nothing

            ' "LO", "TL" and "B" are accepted but fill nothing, so they return the empty array
            ' with no error text.
            Case "LO"
                'E.g. for FenbeNix Interface

            Case "TL"
                'e.g. NP
            Case "B"
                'Base post user - not yet needed - added 4.4.2

        End Select

        GetPostUser = strPostDetails

    End Function

#End Region

#Region "Print Types"

    ''' <summary>
    ''' Sets five flags, each True when at least one PRINT_TYPES row for the document type has a
    ''' file name of that kind. All flags are reset to False before the query, so values the caller
    ''' passed in never survive.
    ''' </summary>
    Public Shared Sub GetPrintOptionsInUse(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByRef blnExcelInUse As Boolean, ByRef blnSSRSinUse As Boolean, ByRef blnTextInUse As Boolean, ByRef blnWordInUse As Boolean, ByRef blnOtherUDOInUse As Boolean)
        'used to determine whether Excel and/or Text (and/or SSRS)
        'printing options have been set up for at least one document type
        'direct type of forms

        Dim strSQL As String

        Using sqlConn As New SqlClient.SqlConnection
        sqlConn.ConnectionString = dl.ConnectString
        sqlConn.Open()

        blnExcelInUse = False
        blnTextInUse = False
        blnSSRSinUse = False
        blnWordInUse = False
        blnOtherUDOInUse = False

        'Excel
        strSQL = "SELECT ISNULL(MAX(SEQNO),0)" & vbCrLf
        ' Each of the five SELECTs returns exactly one row, because MAX over no rows gives NULL,
        ' which ISNULL turns into 0; a value above 0 is then read as in use.
        strSQL &= " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL &= " AND UDO_FILENAME IS NOT NULL" & vbCrLf
        strSQL &= " AND RIGHT(UPPER(UDO_FILENAME),3) = 'XLS'" & vbCrLf
        'SSRS
        strSQL &= " UNION ALL" & vbCrLf
        strSQL &= " SELECT ISNULL(MAX(SEQNO),0)" & vbCrLf
        strSQL &= " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL &= " AND UDO_FILENAME IS NOT NULL" & vbCrLf
        strSQL &= " AND RIGHT(UPPER(UDO_FILENAME),4) = 'RDLC'" & vbCrLf
        'Text
        strSQL &= " UNION ALL" & vbCrLf
        strSQL &= " SELECT ISNULL(MAX(SEQNO),0)" & vbCrLf
        strSQL &= " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL &= " AND UDO_FILENAME IS NOT NULL" & vbCrLf
        ' Text is any file name that is neither RDLC nor XLS, e.g. "notes.txt"; "inv.rdlc" lands
        ' only in the SSRS row and "inv.xls" only in the Excel row.
        strSQL &= " AND RIGHT(UPPER(UDO_FILENAME),4) <> 'RDLC'" & vbCrLf
        strSQL &= " AND RIGHT(UPPER(UDO_FILENAME),3) <> 'XLS'" & vbCrLf
        'Word
        'was Text now word - CP123 30/06/2009
        strSQL &= " UNION ALL" & vbCrLf
        strSQL &= " SELECT ISNULL(MAX(SEQNO),0)" & vbCrLf
        ' The Word and other-file results read DSDBA.PRINT_TYPES, while the first three read
        ' PCSDBA.PRINT_TYPES. RTF files count as Word, and any other non-null file name counts as
        ' other.
        strSQL &= " FROM DSDBA.PRINT_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL &= " AND UDO_FILENAME IS NOT NULL" & vbCrLf
        strSQL &= " AND RIGHT(UPPER(UDO_FILENAME),3) = 'RTF'" & vbCrLf
        'Other UDOs
        strSQL &= " UNION ALL" & vbCrLf
        strSQL &= " SELECT ISNULL(MAX(SEQNO),0)" & vbCrLf
        strSQL &= " FROM DSDBA.PRINT_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL &= " AND UDO_FILENAME IS NOT NULL" & vbCrLf
        strSQL &= " AND RIGHT(UPPER(UDO_FILENAME),3) <> 'RTF'" & vbCrLf

        Dim i As Short

        Dim acmd As New SqlCommand(strSQL, sqlConn)
        ' A Nothing document type is bound as an empty string.
        acmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")

        da.SelectCommand = acmd

        da.Fill(ds, "Lookup")

        ' Rows are read by position: 0 Excel, 1 SSRS, 2 Text, 3 Word, 4 Other, matching the order
        ' in which the SELECTs were joined with UNION ALL.
        For i = 0 To 4
            Dim dr As DataRow
            dr = ds.Tables(0).Rows(i)

            If i = 0 Then
                If dr(0) > 0 Then
                    blnExcelInUse = True
                End If
            End If

            If i = 1 Then
                If dr(0) > 0 Then
                    blnSSRSinUse = True
                End If
            End If

            If i = 2 Then
                If dr(0) > 0 Then
                    blnTextInUse = True
                End If
            End If

            If i = 3 Then
                If dr(0) > 0 Then
                    blnWordInUse = True
                End If
            End If

            If i = 4 Then
                If dr(0) > 0 Then
                    blnOtherUDOInUse = True
                End If
            End If

        Next i

        da = Nothing
        ds = Nothing
        sqlConn.Close()
        End Using

    End Sub


    ''' <summary>
    ''' Returns how many print types of a document type have a file name ending in the given
    ''' extension. The table is PCSDBA when blnPX is set, else DSDBA.
    ''' </summary>
    Public Shared Function CountPrintTypesForDocType(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByVal strCurrencyPrint As String, ByVal strExtension As String, ByVal blnPX As Boolean, Optional ByVal blnRequirements As Boolean = False) As Short
        'PX/PT only - used for direct printing
        'currencyprint is Y/N/B
        'extension could be XLS, TXT or RDLC
        'when called from PO/SO, setting will be a currency of A
        'this will return a total of both currency and non-currency based print types 
        '22/4/2010 CP66 - changes to handle requirements

        Dim intCount As Short = 0
        Using sqlConn As New SqlClient.SqlConnection
        Dim strSQL As String

        strSQL = "SELECT COUNT(*)" & vbCrLf
        If blnPX = True Then
            strSQL = strSQL & " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        Else
            strSQL = strSQL & " FROM DSDBA.PRINT_TYPES" & vbCrLf
        End If
        strSQL = strSQL & " WHERE DOCUMENT_TYPE = @DocType" & vbCrLf
        ' Comparing the last LEN(@Extension) characters lets the extension be any length: with
        ' "RDLC" the last four characters are compared, with "XLS" the last three. A null file
        ' name becomes 'ZZZZ' before the comparison.
        strSQL = strSQL & " AND RIGHT(ISNULL(UDO_FILENAME,'ZZZZ'),LEN(@Extension)) = @Extension" & vbCrLf
        ' A currency print value of "A" drops the currency filter, so both currency and
        ' non-currency print types are counted. The @Currency parameter is still added below but
        ' is then not referenced.
        If strCurrencyPrint <> "A" Then
            strSQL = strSQL & " AND CURRENCY = @Currency" & vbCrLf
        End If

        'only need requirement print types on PX/PT and requirements
        If blnPX = True Then 'only do this on pcs-dba.print_types
            ' Requirement filtering applies only to the PCSDBA table. With blnRequirements, only
            ' rows flagged 'Y' count; without it, rows flagged 'N' or null count.
            If blnRequirements Then
                'requirement types only
                strSQL = strSQL & " AND REQUIREMENT_PRINT = 'Y'"
            Else
                'ignore requirement types when not required  
                strSQL = strSQL & " AND ISNULL(REQUIREMENT_PRINT,'N') = 'N'"
            End If
        End If

        sqlConn.ConnectionString = dl.ConnectString
        sqlConn.Open()

        Dim acmd As New SqlCommand(strSQL, sqlConn)
        acmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))
        acmd.Parameters.AddWithValue("@Extension", If(strExtension, ""))
        acmd.Parameters.AddWithValue("@Currency", If(strCurrencyPrint, ""))

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        Dim dr As DataRow

        da.SelectCommand = acmd

        da.Fill(ds, "Lookup")

        ' COUNT(*) always returns one row; its value is narrowed into the Short result.
        If ds.Tables(0).Rows.Count > 0 Then
            dr = ds.Tables(0).Rows(0)
            intCount = dr(0)
        End If

        da = Nothing
        ds = Nothing
        sqlConn.Close()
        End Using

        Return intCount

    End Function

    ''' <summary>
    ''' Returns the UDO_FILENAME of one print type for the logon's company, or an empty string when
    ''' no row matches; a null file name also comes back as an empty string through ToString.
    ''' </summary>
    Public Shared Function GetPrintFilePath(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByVal intSeqNo As Integer, Optional ByVal blnExcelTextOrSSRS As Boolean = False) As String

        Dim strFilePath As String = ""
        Dim strSQL As String

        Using sqlConn As New SqlClient.SqlConnection
        sqlConn.ConnectionString = dl.ConnectString
        sqlConn.Open()

        strSQL = "SELECT UDO_FILENAME" & vbCrLf
        ' The flag picks PCSDBA for Excel, text or SSRS files and DSDBA otherwise.
        If blnExcelTextOrSSRS Then
            strSQL = strSQL & " FROM PCSDBA.PRINT_TYPES" & vbCrLf

        Else
            strSQL = strSQL & " FROM DSDBA.PRINT_TYPES" & vbCrLf
        End If
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND DOCUMENT_TYPE = @DocType" & vbCrLf
        ' The sequence number is an Integer, so it is appended to the text as a literal rather
        ' than bound as a parameter.
        strSQL = strSQL & " AND SEQNO = " & intSeqNo

        Dim acmd As New SqlCommand(strSQL, sqlConn)
        acmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        acmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        Dim dr As DataRow

        da.SelectCommand = acmd

        da.Fill(ds, "Lookup")

        If ds.Tables(0).Rows.Count > 0 Then
            dr = ds.Tables(0).Rows(0)
            strFilePath = dr(0).ToString()
        End If

        da = Nothing
        ds = Nothing
        sqlConn.Close()
        End Using

        Return strFilePath


    End Function

    ''' <summary>
    ''' Returns the SEQNO and DESCRIPTION of the print types matching company, document type,
    ''' currency and format, ordered by SEQNO, or Nothing when none match.
    ''' </summary>
    Public Shared Function GetPrintTypes(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByVal strCurrencyYN As String, ByVal intPrintTypeFormat As Integer) As DataSet
        'used by auto print process
        Dim ds As DataSet = Nothing

        Using sqlConn As New SqlClient.SqlConnection
        sqlConn.ConnectionString = dl.ConnectString
        sqlConn.Open()

        Dim strSQL As String

        strSQL = "SELECT SEQNO," & vbCrLf
        strSQL = strSQL & " DESCRIPTION" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.PRINT_TYPES" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL = strSQL & " AND CURRENCY = @Currency" & vbCrLf
        strSQL = strSQL & " AND PRINT_TYPE_FORMAT = " & intPrintTypeFormat & vbCrLf
        strSQL = strSQL & " ORDER BY SEQNO"

        Dim acmd As New SqlCommand(strSQL, sqlConn)
        acmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        acmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))
        acmd.Parameters.AddWithValue("@Currency", If(strCurrencyYN, ""))

        Dim da As New SqlDataAdapter

        ds = New DataSet("dsLookup")

        da.SelectCommand = acmd

        da.Fill(ds, "Lookup")

        ' The return value is only assigned when rows exist, so an empty result leaves the
        ' function returning Nothing. Clearing ds afterwards does not affect the reference already
        ' assigned.
        If ds.Tables(0).Rows.Count > 0 Then
            GetPrintTypes = ds
        End If

        da = Nothing
        ds = Nothing
        sqlConn.Close()
        End Using

    End Function

    ''' <summary>
    ''' Returns the whole PRINT_TYPES row for one sequence number, or Nothing when none matches.
    ''' </summary>
    Public Shared Function GetPrintFileData(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByVal intSeqNo As Integer, Optional ByVal blnExcel As Boolean = False, Optional ByVal blnText As Boolean = False, Optional ByVal blnReport As Boolean = False) As DataRow
        'used by auto print process
        Dim dr As DataRow = Nothing

        Dim strSQL As String

        Using sqlConn As New SqlClient.SqlConnection
        sqlConn.ConnectionString = dl.ConnectString
        sqlConn.Open()

        strSQL = "SELECT *" & vbCrLf
        ' Any of the three flags selects PCSDBA; with none set, DSDBA is read.
        If blnExcel Then
            strSQL = strSQL & " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        ElseIf blnText Then
            strSQL = strSQL & " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        ElseIf blnReport Then
            strSQL = strSQL & " FROM PCSDBA.PRINT_TYPES" & vbCrLf
        Else
            strSQL = strSQL & " FROM DSDBA.PRINT_TYPES" & vbCrLf
        End If
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND DOCUMENT_TYPE = @DocType" & vbCrLf
        strSQL = strSQL & " AND SEQNO = " & intSeqNo


        Dim acmd As New SqlCommand(strSQL, sqlConn)
        acmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        acmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")

        da.SelectCommand = acmd

        da.Fill(ds, "Lookup")

        If ds.Tables(0).Rows.Count > 0 Then
            ' The row stays usable after ds is released because it still references its table.
            dr = ds.Tables(0).Rows(0)

        End If

        da = Nothing
        ds = Nothing
        sqlConn.Close()
        End Using

        Return dr

    End Function

    ''' <summary>
    ''' Checks each detail line against stock and decides whether the document may proceed,
    ''' according to strAllow. "Y" skips the check, "W" asks the user, and "N" blocks with a
    ''' message. Any other value blocks silently when there is a shortfall.
    ''' </summary>
    Public Shared Function AreResultingBalancesAllowed(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByVal strAllow As String, ByVal objDetails As Object) As Boolean
        Dim blnOK As Boolean = False
        Dim intRows As Short
        Dim i As Short
        Dim strItem As String
        Dim strLocation As String
        Dim strSubLocation As String
        Dim dblQty As Double
        Dim dblStock As Double
        Dim strErrors As String = ""
        Dim blnError As Boolean = False

        ' GR, CR, RE and IR are always allowed, without any stock check.
        Select Case strDocType
            Case "GR", "CR", "RE", "IR"
                Return True
            Case Else
        End Select

        'exit immediately if this option is not being used
        If strAllow = "Y" Then
            Return True
        End If

        ' objDetails is used late-bound as a two-dimensional array. Its first index is the field
        ' (0 item, 1 quantity, 2 location, 3 sublocation) and its second index is the line.
        ' GetUpperBound(1) gives the last line index, so the loop below runs inclusive of it.
        intRows = objDetails.GetUpperBound(1)

        For i = 0 To intRows
            strItem = objDetails.GetValue(0, i)
            dblQty = objDetails.GetValue(1, i)
            strLocation = objDetails.GetValue(2, i)
            strSubLocation = objDetails.GetValue(3, i)

            ' Stock is looked up at the sublocation when one is given, otherwise at the location.
            dblStock = GetStockAtSubLocation(dl, strItem, If(strSubLocation <> "", strSubLocation, strLocation))

            ' Example: a quantity of 5 against stock of 3 appends "5 x ITEM from location L -
            ' stock is only 3." and marks an error; a quantity equal to the stock passes.
            If dblQty > dblStock Then
                blnError = True
                strErrors &= vbCrLf
                strErrors &= dblQty & " x " & strItem & " from location " & strLocation & " - stock is only " & dblStock & "."

            End If
        Next i

        If blnError Then

            Select Case strAllow
                Case "W"

                    Dim intResponse As DialogResult = MessageBox.Show("This document will result in negative stock balances. Continue?" & strErrors, dl.AppAndVersion(2), MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question)

                    If intResponse = DialogResult.Yes Then
                        blnOK = True
                    End If

                Case "N"
                    MessageBox.Show("This document would result in negative stock balances and your settings prevent that!" & strErrors, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' Values other than "W" and "N" leave blnOK False without telling the user.
                Case Else
                    'nothing to do
            End Select

        Else
            blnOK = True
        End If

        Return blnOK

    End Function

    ''' <summary>
    ''' Same check as the overload above, but it reads the details from a DataTable by column
    ''' position: 0 item, 1 quantity, 2 location, 3 sublocation. An empty table skips the loop and
    ''' returns True.
    ''' </summary>
    Public Shared Function AreResultingBalancesAllowed(ByVal dl As clsDatabaseLogon, ByVal strDocType As String, ByVal strAllow As String, ByVal dtDetails As DataTable) As Boolean
        Dim blnOK As Boolean = False
        Dim intRows As Short
        Dim i As Short
        Dim strItem As String
        Dim strLocation As String
        Dim strSubLocation As String
        Dim dblQty As Double
        Dim dblStock As Double
        Dim strErrors As String = ""
        Dim blnError As Boolean = False

        Select Case strDocType
            Case "GR", "CR", "RE", "IR"
                Return True
            Case Else
        End Select

        'exit immediately if this option is not being used
        If strAllow = "Y" Then
            Return True
        End If

        intRows = dtDetails.Rows.Count

        ' Rows.Count is a count rather than an upper bound, hence the loop to intRows - 1.
        For i = 0 To intRows - 1
            strItem = dtDetails.Rows(i).Item(0)
            dblQty = dtDetails.Rows(i).Item(1)
            strLocation = dtDetails.Rows(i).Item(2)
            strSubLocation = dtDetails.Rows(i).Item(3)

            dblStock = GetStockAtSubLocation(dl, strItem, If(strSubLocation <> "", strSubLocation, strLocation))

            If dblQty > dblStock Then
                blnError = True
                strErrors &= vbCrLf
                strErrors &= dblQty & " x " & strItem & " from location " & strLocation & " - stock is only " & dblStock & "."

            End If


        Next i

        If blnError Then

            Select Case strAllow
                Case "W"

                    Dim intResponse As DialogResult = MessageBox.Show("This document will result in negative stock balances. Continue?" & strErrors, dl.AppAndVersion(2), MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question)

                    If intResponse = DialogResult.Yes Then
                        blnOK = True
                    End If

                Case "N"
                    MessageBox.Show("This document would result in negative stock balances and your settings prevent that!" & strErrors, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case Else
                    'nothing to do
            End Select

        Else
            blnOK = True
        End If


        Return blnOK

    End Function

#End Region

#Region "Miscellaneous"

    ''' <summary>
    ''' Only the user groups "MAN" and "ADM" count as super users.
    ''' </summary>
    Public Shared Function UsergroupIsSuperUser(ByVal strIn As String) As Boolean
        Select Case strIn
            Case "MAN", "ADM"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Reads a document type code from characters 4-5 of strTypes and checks what follows it.
    ''' Besides the codes 1 to 4 listed below, 0 is returned when a paired code comes with only the
    ''' seven-character header, and also when an exception is caught.
    ''' </summary>
    Public Shared Function CheckValidDocTypeCombination(ByVal strTypes As String) As Short
        '1 means at least one "real" doc type entry
        '2 means valid combination
        '3 means invalid combination
        '4 means inconsistent documents selected
        Dim intReturn As Short = 0

        Try

            Dim strLine2 As String = ""

            ' Anything longer than 13 characters is invalid.
            If Len(strTypes) > 13 Then
                Return 3
            End If

            Select Case Mid(strTypes, 4, 2)
                ' These types stand alone: a string of up to 7 characters returns 1, and a longer
                ' one returns 3.
                Case "AC", "AD", "RV", "CP", "CS", "RQ", "PO", "SO", "DB", "TF", "WO", "WU", "PT", "QT", "RD", "RS", "SQ", "ST"
                    If Len(strTypes) > 7 Then
                        Return 3
                    End If
                    Return 1
                ' The remaining codes come in pairs, each naming its partner, e.g. PI with PC, SI
                ' with SC, GR with SR.
                Case "PI"
                    strLine2 = "PC"
                Case "PC"
                    strLine2 = "PI"
                Case "SI"
                    strLine2 = "SC"
                Case "SC"
                    strLine2 = "SI"
                Case "II"
                    strLine2 = "IR"
                Case "IR"
                    strLine2 = "II"
                Case "IS"
                    strLine2 = "RE"
                Case "RE"
                    strLine2 = "IS"
                Case "GR"
                    strLine2 = "SR"
                Case "SR"
                    strLine2 = "GR"
                Case "CR"
                    strLine2 = "DS"
                Case "DS"
                    strLine2 = "CR"

            End Select

            'If continue to this point, either query is inconsistent OR one cannot be the same
            'as determined by being "in list"

            If Len(strTypes) = 7 Then
                'means there will be only the header type, not the details
                Return 0
            End If

            ' Valid only when the string is exactly 13 characters and the partner code appears
            ' anywhere in it; e.g. a 13-character string with "SI" at characters 4-5 that also
            ' contains "SC" returns 2. An unlisted code leaves strLine2 empty, so it returns 4
            ' unless the string is 7 characters.
            If Len(strTypes) = 13 And strLine2 <> "" And InStr(1, strTypes, strLine2) > 0 Then
                Return 2
            End If

            Return 4

        Catch ex As Exception

        End Try

        ' Reached only when an exception was caught, so the result is 0.
        Return intReturn

    End Function

#End Region

End Class
