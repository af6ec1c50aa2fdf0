' Stand-in for the MELRETIX ledger's .NET API (MELRETIXNetObjects): the logon object that posts data
' items. The ledger cannot be had, so the items a program keeps with UpdateData live in memory for the
' life of the process, where DataItem finds them again by their keys.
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

        ' What the ledger holds, for every logon of the process: company|type|key1|key2 -> item.
        Private Shared ReadOnly mdicKept As New Dictionary(Of String, PSFNetDataItem)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly mobjLock As New Object

        Private mstrCompany As String = ""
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
                If mdicKept.TryGetValue(KeyOf(DataType, Key1, Key2), objKept) Then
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
        ''' Keeps a new or changed item (a document header with its lines), numbering a new document
        ''' from the last kept number of its type, or marks a kept item deleted.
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
                    If Val(If(objItem.Value("DOCNUM"), 0)) = 0 Then
                        objItem.SetValue("DOCNUM", NextDocumentNumber(CStr(objItem.Value("DOCTYPE"))))
                    End If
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

        Private Function NextDocumentNumber(ByVal strDocType As String) As Integer
            Dim intLast As Integer = 0
            Dim strPrefix = KeyOf(DataTypes.DOCUMENT_HEADER, strDocType, "")
            For Each kv In mdicKept
                If kv.Key.StartsWith(strPrefix, StringComparison.OrdinalIgnoreCase) Then
                    intLast = Math.Max(intLast, CInt(Val(kv.Value.Value("DOCNUM"))))
                End If
            Next
            Return intLast + 1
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
