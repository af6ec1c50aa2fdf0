''' <summary>
''' Keeps a keyed list of clsDocItem objects in a Collection made by the constructor. Add keys each
''' item from a running counter, and the other members clear, remove, count or fetch items by key or
''' by 1-based position, swallowing any errors.
''' </summary>
Public Class clsDocItems
    Private i As Integer
    Public mcolDocItems As Collection

    Public Function Add(ByRef clsItem As clsDocItem) As Object
        Dim objNewMember As clsDocItem
        Dim strKey As String

        Try
            objNewMember = clsItem

            ' Reset does not reset this counter, so keys stay unique after a clear; the third item
            ' added gets key "3".
            i = i + 1

            strKey = Convert.ToString(i)
            ' If this throws, the item gets no key and Add returns Nothing.
            mcolDocItems.Add(clsItem, strKey, Nothing, Nothing)

            'assign the key value
            clsItem.Key = strKey

            Add = objNewMember
        Catch ex As Exception

        End Try
    End Function
    Public Function Reset() As Boolean
        Try
            mcolDocItems.Clear()
            ' Stays False if Clear throws.
            Reset = True
        Catch ex As Exception

        End Try
    End Function
    Public Function Remove(ByVal Index As Object) As Object
        Try
            Call mcolDocItems.Remove(Index)
        Catch ex As Exception

        End Try
    End Function

    Public Function Count() As Short
        Try
            Count = mcolDocItems.Count
        Catch ex As Exception

        End Try
    End Function

    Public ReadOnly Property Items() As Collection
        Get
            Items = mcolDocItems
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Object) As clsDocItem
        Get
            ' Index may be a key string from Add or a 1-based position.
            Item = mcolDocItems.Item(Index)
        End Get
    End Property

    Private Sub Class_Initialize_Renamed()
        mcolDocItems = New Collection
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mcolDocItems = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
