''' <summary>
''' One in-memory item line of a works-order update: the item and the row it was added at.
''' </summary>
Public Class clsWorksOrderUpdateItem

  Private mstrItemId As String
  Private mstrRow As String

  Public Property ItemId() As String
    Get
      ItemId = mstrItemId
    End Get
    Set(ByVal Value As String)
      mstrItemId = Value
    End Set
  End Property

  Public Property Row() As String
    Get
      Row = mstrRow
    End Get
    Set(ByVal Value As String)
      mstrRow = Value
    End Set
  End Property

End Class
