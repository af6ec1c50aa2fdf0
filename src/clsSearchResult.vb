''' <summary>
''' What a search/pick-list form gives back: the chosen row's code and description, and its id as
''' text or as a number, whichever the form uses. Fields left unset stay "" / 0.
''' </summary>
Public Class clsSearchResult
    Public strCode As String = ""
    Public strDescription As String = ""
    Public strID As String = ""
    Public intID As Integer = 0
End Class
