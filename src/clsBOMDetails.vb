Option Strict Off
Option Explicit On

''' <summary>
''' Stores clsBOMDetail objects in a VB Collection, each under a string key taken from a running
''' counter.
''' </summary>
Public Class clsBOMDetails

  ' for this simple example we will use a collection to store Item details
  Public mcolBOMDetails As New Collection

  ' this private variable is used as a counter for the collection key
  Private mintCount As Integer

  ''' <summary>
  ''' Keys run "1", "2", "3"... Reset does not zero the counter, so after Reset the keys continue
  ''' where they left off and are never reused.
  ''' </summary>
  Public Function Add(ByRef cBomDeets As clsBOMDetail) As Object

    ' increment the count
    mintCount = mintCount + 1

    ' convert the integer to string
    Dim strCount As String
    strCount = Convert.ToString(mintCount)
    ' add to the collection
    mcolBOMDetails.Add(cBomDeets, strCount)

    ' this will set the Key property in the clsBOMDetail class to the collection key
    cBomDeets.Key = strCount
    Add = cBomDeets
    ' End of Function
  End Function

  Public Function Reset() As Boolean

    Dim blnAns As Boolean = False

    mcolBOMDetails.Clear()  ' Simply clear all item from the collection
    blnAns = True           ' if this line is reached everything must be okay
    Reset = blnAns

  End Function

  Public Function Remove(ByVal Index As Object) As Object

    mcolBOMDetails.Remove(Index) ' Remove an item from the collection at index
    Remove = Index

  End Function

  ''' <summary>
  ''' CShort throws once the collection holds more than 32767 items.
  ''' </summary>
  Public Function Count() As Short

    Count = CShort(mcolBOMDetails.Count)

  End Function

  ' a property Items - much like earlier properties
  Public ReadOnly Property Items() As Collection
    Get
      Items = mcolBOMDetails
    End Get

  End Property

  ''' <summary>
  ''' A numeric Index is a 1-based position and a string Index is a key.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal Index As Object) As clsBOMDetail
    ' used to retrieve a Detail item, specified by index
    Get
      Item = CType(mcolBOMDetails.Item(Index), clsBOMDetail)
    End Get

  End Property

End Class
