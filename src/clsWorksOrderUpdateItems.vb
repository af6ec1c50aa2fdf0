''' <summary>
''' The in-memory item lines of a works-order update (clsWorksOrderUpdate), indexed from 1 or by
''' the key Add gives each line.
''' </summary>
Public Class clsWorksOrderUpdateItems
  Private i As Integer
  Public mcolWorksOrderUpdateItems As Collection

  Public Function Add(ByRef clsItem As clsWorksOrderUpdateItem) As clsWorksOrderUpdateItem
    Dim strKey As String

    Try
      i = i + 1

      strKey = Convert.ToString(i)
      mcolWorksOrderUpdateItems.Add(clsItem, strKey)

      Add = clsItem
    Catch ex As Exception

    End Try
  End Function

  Public Function Count() As Short
    Try
      Count = mcolWorksOrderUpdateItems.Count
    Catch ex As Exception

    End Try
  End Function

  Default Public ReadOnly Property Item(ByVal Index As Object) As clsWorksOrderUpdateItem
    Get
      Item = mcolWorksOrderUpdateItems.Item(Index)
    End Get
  End Property

  Public Sub New()
    MyBase.New()
    mcolWorksOrderUpdateItems = New Collection
  End Sub
End Class
