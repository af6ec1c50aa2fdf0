''' <summary>
''' The lines of a clsTaltavelDocument, in the order they were added. Items are reached by their
''' 1-based position; the keys ("1", "2", ...) keep rising after Reset and are never reused.
''' </summary>
Public Class clsTaltavelDocumentItems
    Private i As Integer
    Public mcolDocumentItems As Collection

    ''' <summary>
    ''' Adds the line and returns it, with its Key set. Returns Nothing when it cannot be added.
    ''' </summary>
    Public Function Add(ByRef clsItem As clsTaltavelDocumentItem) As Object
        Dim strKey As String

        Try
            i = i + 1

            strKey = Convert.ToString(i)
            mcolDocumentItems.Add(clsItem, strKey, Nothing, Nothing)

            clsItem.Key = strKey

            Add = clsItem
        Catch ex As Exception
            Add = Nothing
        End Try
    End Function

    Public Function Reset() As Boolean
        Try
            mcolDocumentItems.Clear()
            Reset = True
        Catch ex As Exception

        End Try
    End Function

    Public Function Count() As Short
        Try
            Count = mcolDocumentItems.Count
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The line at a 1-based position (or under a key string).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As clsTaltavelDocumentItem
        Get
            Item = mcolDocumentItems.Item(Index)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        mcolDocumentItems = New Collection
    End Sub
End Class
