''' <summary>
''' The lines of a quotation (PCSDBA.D_QUOTATION_ITEMS), held in load order. Item is 1-based or
''' by the key Add gives each line.
''' </summary>
Public Class clsQuotationItems
    Private i As Integer
    Public mcolQuotationItems As Collection

    Public Function Add(ByRef clsItem As clsQuotationItem) As clsQuotationItem
        Dim strKey As String

        Try
            i = i + 1

            strKey = Convert.ToString(i)
            mcolQuotationItems.Add(clsItem, strKey)

            'assign the key value
            clsItem.Key = strKey

            Add = clsItem
        Catch ex As Exception

        End Try
    End Function
    Public Function Reset() As Boolean
        Try
            mcolQuotationItems.Clear()
            Reset = True
        Catch ex As Exception

        End Try
    End Function

    Public Function Count() As Short
        Try
            Count = mcolQuotationItems.Count
        Catch ex As Exception

        End Try
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Object) As clsQuotationItem
        Get
            Item = mcolQuotationItems.Item(Index)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        mcolQuotationItems = New Collection
    End Sub
End Class
