' Stand-in for the MELRETIX ledger's .NET API (MELRETIXNetObjects): the logon object that posts data
' items. The ledger program cannot be had, so UpdateData writes a document's header, lines and line user
' fields into the ledger's tables (SQSDBA.M_DOCUMENT, D_DETAILS, D_DETAIL_USERFIELDS: only the columns
' FenbeNix.Common reads back) of the database that Initialise names, where DataItem finds it again; other
' items live in memory for the life of the process, where DataItem finds them again by their keys.
Namespace MELRETIXNetObjects

    Public Interface IPSFNetAPI
        Inherits IDisposable
        Function Initialise(ByVal strServer As String, ByVal strDatabase As String, ByVal strCompany As String, ByVal strUser As String, ByVal strPassword As String) As Boolean
        Property AppMode As MELRETIXNetSystem.AppModes
        ReadOnly Property DocPostingOptions As MELRETIXOpts_Documents
        ReadOnly Property Errors As MELRETIXErrors
        Function NewDataItem(ByVal DataType As DataTypes) As IPSFNetDataItem
        Function DataItem(ByVal DataType As DataTypes, ByVal Key1 As Object, ByVal Key2 As Object, ByVal Key3 As Object, ByVal Key4 As Object) As IPSFNetDataItem
        Function UpdateData(ByVal Item As IPSFNetDataItem) As MELRETIXBusinessObjectBase.StatusUpdateResult
        Sub ShowLastError(ByVal strTitle As String, ByVal blnShowDetail As Boolean)
    End Interface

    ''' <summary>The document posting options of a logon.</summary>
    Public Class MELRETIXOpts_Documents
        Public Enum optDocCurrencySource
            optDocCurrencySource_SupplierCustomer
            optDocCurrencySource_DocType
            optDocCurrencySource_Logic
        End Enum
        Public Enum optMissingMandatoryUserfield
            optMissingMandatoryUserfield_Ignore
            optMissingMandatoryUserfield_Error
        End Enum
        Public Property AllowAfterPeriodEnd As Boolean
        Public Property AllowBeforePeriodStart As Boolean
        Public Property AllowBeforeOldDays As Boolean
        Public Property AllowAfterToday As Boolean
        Public Property ComputeCurrencies As Boolean
        Public Property IgnoreTaxDates As Boolean
        Public Property DocCurrencySource As optDocCurrencySource
        Public Property MissingMandatoryUserfield As optMissingMandatoryUserfield
    End Class

    ''' <summary>The errors of the last operation; ToString gives them one a line.</summary>
    Public Class MELRETIXErrors
        Private ReadOnly mlstErrors As New List(Of String)
        Friend Sub Clear()
            mlstErrors.Clear()
        End Sub
        Friend Sub Add(ByVal strError As String)
            mlstErrors.Add(strError)
        End Sub
        Public Overrides Function ToString() As String
            Return String.Join(vbCrLf, mlstErrors)
        End Function
    End Class

    Public Class MELRETIXNetAPI
        Implements IPSFNetAPI

        ' What the ledger holds but documents, for every logon of the process: company|type|key1|key2 -> item.
        Private Shared ReadOnly mdicKept As New Dictionary(Of String, PSFNetDataItem)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly mobjLock As New Object

        Private mstrCompany As String = ""
        Private mstrConnect As String = ""
        Private mblnLoggedOn As Boolean
        Private ReadOnly mcOptions As New MELRETIXOpts_Documents
        Private ReadOnly mcErrors As New MELRETIXErrors

        Public Property AppMode As MELRETIXNetSystem.AppModes = MELRETIXNetSystem.AppModes.AppMode_Interactive Implements IPSFNetAPI.AppMode

        Public ReadOnly Property DocPostingOptions As MELRETIXOpts_Documents Implements IPSFNetAPI.DocPostingOptions
            Get
                Return mcOptions
            End Get
        End Property

        Public ReadOnly Property Errors As MELRETIXErrors Implements IPSFNetAPI.Errors
            Get
                Return mcErrors
            End Get
        End Property

        ''' <summary>
        ''' Logs on to a company of the ledger. Server, database, company and user must be given.
        ''' </summary>
        Public Function Initialise(ByVal strServer As String, ByVal strDatabase As String, ByVal strCompany As String, ByVal strUser As String, ByVal strPassword As String) As Boolean Implements IPSFNetAPI.Initialise
            mcErrors.Clear()
            mblnLoggedOn = False
            For Each strPart In {strServer, strDatabase, strCompany, strUser}
                If String.IsNullOrEmpty(strPart) Then
                    mcErrors.Add("Logon failed: server, database, company and user are needed.")
                    Return False
                End If
            Next
            mstrCompany = strCompany
            mstrConnect = New SqlConnectionStringBuilder With {.DataSource = strServer, .InitialCatalog = strDatabase, .UserID = strUser, .Password = strPassword}.ConnectionString
            mblnLoggedOn = True
            Return True
        End Function

        Public Function NewDataItem(ByVal DataType As DataTypes) As IPSFNetDataItem Implements IPSFNetAPI.NewDataItem
            Return New PSFNetDataItem(DataType)
        End Function

        ''' <summary>
        ''' The kept item with these keys (document type and number, or ledger and account); a new
        ''' item carrying the keys when the ledger has none.
        ''' </summary>
        Public Function DataItem(ByVal DataType As DataTypes, ByVal Key1 As Object, ByVal Key2 As Object, ByVal Key3 As Object, ByVal Key4 As Object) As IPSFNetDataItem Implements IPSFNetAPI.DataItem
            SyncLock mobjLock
                Dim objKept As PSFNetDataItem = Nothing
                If DataType = DataTypes.DOCUMENT_HEADER Then
                    objKept = ReadDocument(Key1, Key2)
                    If objKept IsNot Nothing Then Return objKept
                ElseIf mdicKept.TryGetValue(KeyOf(DataType, Key1, Key2), objKept) Then
                    Return objKept.Copy()
                End If
            End SyncLock
            Dim objNew As New PSFNetDataItem(DataType)
            Dim strKeys = PSFNetDataItem.KeyFields(DataType)
            objNew.SetValue(strKeys(0), Key1)
            objNew.SetValue(strKeys(1), Key2)
            Return objNew
        End Function

        ''' <summary>
        ''' Writes a new or changed document (header, lines, line user fields) to the ledger's tables,
        ''' numbering a new document from the last number of its type, or removes a document marked
        ''' deleted; keeps any other item, or marks a kept one deleted.
        ''' </summary>
        Public Function UpdateData(ByVal Item As IPSFNetDataItem) As MELRETIXBusinessObjectBase.StatusUpdateResult Implements IPSFNetAPI.UpdateData
            mcErrors.Clear()
            If Not mblnLoggedOn Then
                mcErrors.Add("Not logged on.")
                Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Failed
            End If
            Dim objItem = DirectCast(Item, PSFNetDataItem)
            Dim strKeys = PSFNetDataItem.KeyFields(objItem.DataType)
            SyncLock mobjLock
                If objItem.DataType = DataTypes.DOCUMENT_HEADER Then
                    If CStr(If(objItem.Value("DOCTYPE"), "")) = "" Then
                        mcErrors.Add("The document type is missing.")
                        Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Failed
                    End If
                    Try
                        Return WriteDocument(objItem)
                    Catch ex As Exception
                        mcErrors.Add(ex.Message)
                        Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Failed
                    End Try
                ElseIf CStr(If(objItem.Value(strKeys(0)), "")) = "" OrElse CStr(If(objItem.Value(strKeys(1)), "")) = "" Then
                    mcErrors.Add("The keys " & strKeys(0) & " and " & strKeys(1) & " are needed.")
                    Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Failed
                End If
                Dim strKey = KeyOf(objItem.DataType, objItem.Value(strKeys(0)), objItem.Value(strKeys(1)))
                If objItem.State = DataStates.DataState_Deleted AndAlso Not mdicKept.ContainsKey(strKey) Then
                    mcErrors.Add("Nothing to delete: " & strKey & " is not in the ledger.")
                    Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Failed
                End If
                objItem.Kept()
                mdicKept(strKey) = objItem.Copy()
            End SyncLock
            Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success
        End Function

        ' Item fields of a document line and the SQSDBA.D_DETAILS columns that hold them.
        Private Shared ReadOnly mstrLineFields As String() = {"NOMINAL", "ACCOUNT", "DESCRIPTION", "VALUE_HOME", "VALUE_USER", "TAX", "UF1", "UF2", "UF3"}
        Private Shared ReadOnly mstrLineColumns As String() = {"NOMINAL", "ACCOUNT", "DESCRIPTION", "VALUE", "USERVALUE", "TAXTYPE", "USERFIELD1", "USERFIELD2", "USERFIELD3"}
        Private Const DocumentWhere As String = " WHERE COMPANYCODE = @p0 AND DOCTYPE = @p1 AND DOCNUM = @p2"

        ''' <summary>The document with its lines and their user fields from the ledger's tables; Nothing when they have none.</summary>
        Private Function ReadDocument(ByVal Key1 As Object, ByVal Key2 As Object) As PSFNetDataItem
            Dim objKeys As Object() = {mstrCompany, Convert.ToString(Key1).Trim, Convert.ToString(Key2).Trim}
            Using cn As New SqlConnection(mstrConnect)
                cn.Open()
                Dim drHeader = DocumentHeader(cn, objKeys)
                If drHeader Is Nothing Then Return Nothing
                Dim objDoc As New PSFNetDataItem(DataTypes.DOCUMENT_HEADER)
                objDoc.SetValue("DOCTYPE", Key1)
                objDoc.SetValue("DOCNUM", Key2)
                objDoc.SetValue("YEARCODE", Convert.ToString(drHeader("YEARCODE")))
                objDoc.SetValue("PERIOD", Convert.ToString(drHeader("PERIOD")))
                For Each drLine As DataRow In Query(cn, "SELECT ID, " & String.Join(", ", mstrLineColumns) & " FROM SQSDBA.D_DETAILS" & DocumentWhere & " ORDER BY ID", objKeys).Rows
                    Dim objLine = objDoc.AssocList(DataTypes.DOCUMENT_DETAIL).AddNew()
                    objLine.SetValue("ID", drLine("ID"))
                    For i = 0 To mstrLineFields.Length - 1
                        objLine.SetValue(mstrLineFields(i), drLine(mstrLineColumns(i)))
                    Next
                    For Each drField As DataRow In Query(cn, "SELECT USERFIELD_ID, USERFIELD_VALUE FROM SQSDBA.D_DETAIL_USERFIELDS WHERE DETAIL_ID = @p0", drLine("ID")).Rows
                        Dim objField = objLine.AssocList(DataTypes.DOCUMENT_USERFIELD).AddNew()
                        objField.SetValue("USERFIELD_ID", drField(0))
                        objField.SetValue("VALUE", drField(1))
                    Next
                Next
                objDoc.Kept()
                Return objDoc
            End Using
        End Function

        ''' <summary>Writes the document to the ledger's tables; each new line takes the D_DETAILS identity as its ID.</summary>
        Private Function WriteDocument(ByVal objDoc As PSFNetDataItem) As MELRETIXBusinessObjectBase.StatusUpdateResult
            Using cn As New SqlConnection(mstrConnect)
                cn.Open()
                If Val(If(objDoc.Value("DOCNUM"), 0)) = 0 Then
                    objDoc.SetValue("DOCNUM", CInt(Query(cn, "SELECT ISNULL(MAX(CAST(DOCNUM AS INT)), 0) + 1 FROM SQSDBA.M_DOCUMENT WHERE COMPANYCODE = @p0 AND DOCTYPE = @p1", mstrCompany, objDoc.Value("DOCTYPE")).Rows(0)(0)))
                End If
                Dim objKeys As Object() = {mstrCompany, Convert.ToString(objDoc.Value("DOCTYPE")).Trim, Convert.ToString(objDoc.Value("DOCNUM")).Trim}
                Dim blnKept = DocumentHeader(cn, objKeys) IsNot Nothing
                If objDoc.State = DataStates.DataState_Deleted Then
                    If Not blnKept Then
                        mcErrors.Add("Nothing to delete: " & KeyOf(DataTypes.DOCUMENT_HEADER, objKeys(1), objKeys(2)) & " is not in the ledger.")
                        Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Failed
                    End If
                    Query(cn, "DELETE FROM SQSDBA.D_DETAIL_USERFIELDS WHERE DETAIL_ID IN (SELECT ID FROM SQSDBA.D_DETAILS" & DocumentWhere & "); DELETE FROM SQSDBA.D_DETAILS" & DocumentWhere & "; DELETE FROM SQSDBA.M_DOCUMENT" & DocumentWhere, objKeys)
                    Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success
                End If
                Dim objHeader As Object() = {objKeys(0), objKeys(1), objKeys(2), Convert.ToString(objDoc.Value("YEARCODE")), Convert.ToString(objDoc.Value("PERIOD"))}
                If blnKept Then
                    Query(cn, "UPDATE SQSDBA.M_DOCUMENT SET YEARCODE = @p3, PERIOD = @p4" & DocumentWhere, objHeader)
                Else
                    Query(cn, "INSERT INTO SQSDBA.M_DOCUMENT (COMPANYCODE, DOCTYPE, DOCNUM, YEARCODE, PERIOD) VALUES (@p0, @p1, @p2, @p3, @p4)", objHeader)
                End If
                For Each objLine As PSFNetDataItem In objDoc.AssocList(DataTypes.DOCUMENT_DETAIL)
                    Dim lstValues As New List(Of Object)(objKeys)
                    For Each strField In mstrLineFields
                        lstValues.Add(If(objLine.Value(strField), ""))
                    Next
                    If Val(If(objLine.Value("ID"), 0)) = 0 Then
                        objLine.SetValue("ID", CInt(Query(cn, "INSERT INTO SQSDBA.D_DETAILS (COMPANYCODE, DOCTYPE, DOCNUM, " & String.Join(", ", mstrLineColumns) & ") VALUES (@p0, @p1, @p2, " & String.Join(", ", mstrLineColumns.Select(Function(c, i) "@p" & (i + 3))) & "); SELECT SCOPE_IDENTITY()", lstValues.ToArray()).Rows(0)(0)))
                    Else
                        lstValues.Add(objLine.Value("ID"))
                        Query(cn, "UPDATE SQSDBA.D_DETAILS SET " & String.Join(", ", mstrLineColumns.Select(Function(c, i) c & " = @p" & (i + 3))) & DocumentWhere & " AND ID = @p" & (mstrLineColumns.Length + 3), lstValues.ToArray())
                    End If
                    Query(cn, "DELETE FROM SQSDBA.D_DETAIL_USERFIELDS WHERE DETAIL_ID = @p0", objLine.Value("ID"))
                    For Each objField As PSFNetDataItem In objLine.AssocList(DataTypes.DOCUMENT_USERFIELD)
                        Query(cn, "INSERT INTO SQSDBA.D_DETAIL_USERFIELDS (DETAIL_ID, USERFIELD_ID, USERFIELD_VALUE) VALUES (@p0, @p1, @p2)", objLine.Value("ID"), objField.Value("USERFIELD_ID"), objField.Value("VALUE"))
                    Next
                Next
            End Using
            objDoc.Kept()
            Return MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success
        End Function

        ''' <summary>The document's SQSDBA.M_DOCUMENT row (YEARCODE, PERIOD); Nothing when the ledger does not hold it.</summary>
        Private Shared Function DocumentHeader(ByVal cn As SqlConnection, ByVal objKeys As Object()) As DataRow
            Dim dt = Query(cn, "SELECT YEARCODE, PERIOD FROM SQSDBA.M_DOCUMENT" & DocumentWhere, objKeys)
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        End Function

        ''' <summary>Runs SQL with values as @p0, @p1, ...; the rows it returns.</summary>
        Private Shared Function Query(ByVal cn As SqlConnection, ByVal strSql As String, ParamArray objValues() As Object) As DataTable
            Dim dt As New DataTable
            Using cmd As New SqlCommand(strSql, cn)
                For i = 0 To objValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(objValues(i), DBNull.Value))
                Next
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        Private Function KeyOf(ByVal DataType As DataTypes, ByVal Key1 As Object, ByVal Key2 As Object) As String
            Return mstrCompany & "|" & DataType.ToString & "|" & Convert.ToString(Key1).Trim & "|" & Convert.ToString(Key2).Trim
        End Function

        ''' <summary>The ledger would show its last error; the stand-in writes it to the trace.</summary>
        Public Sub ShowLastError(ByVal strTitle As String, ByVal blnShowDetail As Boolean) Implements IPSFNetAPI.ShowLastError
            Diagnostics.Trace.WriteLine(strTitle & ": " & mcErrors.ToString)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mblnLoggedOn = False
        End Sub

    End Class

End Namespace
