' Stand-in for the MELRETIX ledger's .NET API (MELRETIXNetObjects): a data item (document header,
' document line, line user field or account) holds its fields by name; a data list holds the items of
' one kind that belong to an item (a document's lines, a line's user fields).
Namespace MELRETIXNetObjects

    Public Interface IPSFNetDataItem
        Inherits IDisposable
        Sub SetValue(ByVal strName As String, ByVal objValue As Object)
        Function Value(ByVal strName As String) As Object
        Function OriginalValue(ByVal intIndex As Integer) As Object
        Function AssocList(ByVal DataType As DataTypes) As IPSFNetDataList
        Sub MarkDeleted()
        ReadOnly Property State As DataStates
    End Interface

    Public Interface IPSFNetDataList
        Inherits IEnumerable, IDisposable
        Function AddNew() As IPSFNetDataItem
        ReadOnly Property Item(ByVal intIndex As Integer) As IPSFNetDataItem
        ReadOnly Property Count As Integer
    End Interface

    Friend Class PSFNetDataItem
        Implements IPSFNetDataItem

        Friend ReadOnly DataType As DataTypes
        Private mdicValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private mdicOriginal As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mdicLists As New Dictionary(Of DataTypes, PSFNetDataList)
        Private mState As DataStates = DataStates.DataState_New

        Friend Sub New(ByVal DataType As DataTypes)
            Me.DataType = DataType
        End Sub

        ''' <summary>The two fields that find a kept item of this kind.</summary>
        Friend Shared Function KeyFields(ByVal DataType As DataTypes) As String()
            Select Case DataType
                Case DataTypes.ACCOUNT : Return {"LEDGER", "ACCOUNT"}
                Case DataTypes.DOCUMENT_HEADER : Return {"DOCTYPE", "DOCNUM"}
                Case DataTypes.DOCUMENT_DETAIL : Return {"DOCTYPE", "ID"}
                Case Else : Return {"DETAIL_ID", "USERFIELD_ID"}
            End Select
        End Function

        ''' <summary>The fields by position, as OriginalValue numbers them (a user field's id is 2).</summary>
        Private Shared Function FieldOrder(ByVal DataType As DataTypes) As String()
            Select Case DataType
                Case DataTypes.DOCUMENT_USERFIELD : Return {"ID", "DETAIL_ID", "USERFIELD_ID", "VALUE"}
                Case DataTypes.DOCUMENT_DETAIL : Return {"ID", "DOCTYPE", "DOCNUM", "NOMINAL", "ACCOUNT", "VALUE_HOME", "VALUE_DOC"}
                Case DataTypes.DOCUMENT_HEADER : Return {"DOCTYPE", "DOCNUM", "DOCDATE", "YEARCODE", "PERIOD", "CURRENCY"}
                Case Else : Return {"LEDGER", "ACCOUNT", "TITLE"}
            End Select
        End Function

        Public Sub SetValue(ByVal strName As String, ByVal objValue As Object) Implements IPSFNetDataItem.SetValue
            mdicValues(strName) = objValue
        End Sub

        ''' <summary>The field's value, or Nothing when it was never set.</summary>
        Public Function Value(ByVal strName As String) As Object Implements IPSFNetDataItem.Value
            Dim objValue As Object = Nothing
            mdicValues.TryGetValue(strName, objValue)
            Return objValue
        End Function

        ''' <summary>The field's value as the ledger held it when the item was read.</summary>
        Public Function OriginalValue(ByVal intIndex As Integer) As Object Implements IPSFNetDataItem.OriginalValue
            Dim strFields = FieldOrder(DataType)
            Dim objValue As Object = Nothing
            If intIndex >= 0 AndAlso intIndex < strFields.Length Then mdicOriginal.TryGetValue(strFields(intIndex), objValue)
            Return objValue
        End Function

        Public Function AssocList(ByVal DataType As DataTypes) As IPSFNetDataList Implements IPSFNetDataItem.AssocList
            Dim lst As PSFNetDataList = Nothing
            If Not mdicLists.TryGetValue(DataType, lst) Then
                lst = New PSFNetDataList(DataType)
                mdicLists(DataType) = lst
            End If
            Return lst
        End Function

        Public Sub MarkDeleted() Implements IPSFNetDataItem.MarkDeleted
            mState = DataStates.DataState_Deleted
        End Sub

        Public ReadOnly Property State As DataStates Implements IPSFNetDataItem.State
            Get
                Return mState
            End Get
        End Property

        ''' <summary>Numbers new user fields (a document's lines have their D_DETAILS ID by now) and makes the values the original ones.</summary>
        Friend Sub Kept()
            If mState <> DataStates.DataState_Deleted Then mState = DataStates.DataState_Load
            For Each lst In mdicLists.Values
                Dim intLine As Integer = 0
                For Each objChild As PSFNetDataItem In lst
                    intLine += 1
                    If Val(If(objChild.Value("ID"), 0)) = 0 Then objChild.SetValue("ID", intLine)
                    If lst.DataType = DataTypes.DOCUMENT_DETAIL Then
                        objChild.SetValue("DOCTYPE", Value("DOCTYPE"))
                        objChild.SetValue("DOCNUM", Value("DOCNUM"))
                    ElseIf lst.DataType = DataTypes.DOCUMENT_USERFIELD Then
                        objChild.SetValue("DETAIL_ID", Value("ID"))
                    End If
                    objChild.Kept()
                Next
            Next
            mdicOriginal = New Dictionary(Of String, Object)(mdicValues, StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>A deep copy, so that a program's changes reach the ledger only through UpdateData.</summary>
        Friend Function Copy() As PSFNetDataItem
            Dim objCopy As New PSFNetDataItem(DataType)
            objCopy.mdicValues = New Dictionary(Of String, Object)(mdicValues, StringComparer.OrdinalIgnoreCase)
            objCopy.mdicOriginal = New Dictionary(Of String, Object)(mdicOriginal, StringComparer.OrdinalIgnoreCase)
            objCopy.mState = mState
            For Each kv In mdicLists
                Dim lst = DirectCast(objCopy.AssocList(kv.Key), PSFNetDataList)
                For Each objChild As PSFNetDataItem In kv.Value
                    lst.Add(objChild.Copy())
                Next
            Next
            Return objCopy
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Friend Class PSFNetDataList
        Implements IPSFNetDataList

        Friend ReadOnly DataType As DataTypes
        Private ReadOnly mlstItems As New List(Of PSFNetDataItem)

        Friend Sub New(ByVal DataType As DataTypes)
            Me.DataType = DataType
        End Sub

        Friend Sub Add(ByVal objItem As PSFNetDataItem)
            mlstItems.Add(objItem)
        End Sub

        Public Function AddNew() As IPSFNetDataItem Implements IPSFNetDataList.AddNew
            Dim objItem As New PSFNetDataItem(DataType)
            mlstItems.Add(objItem)
            Return objItem
        End Function

        Public ReadOnly Property Item(ByVal intIndex As Integer) As IPSFNetDataItem Implements IPSFNetDataList.Item
            Get
                Return mlstItems(intIndex)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements IPSFNetDataList.Count
            Get
                Return mlstItems.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mlstItems.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
