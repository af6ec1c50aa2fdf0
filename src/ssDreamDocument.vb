''' <summary>
''' Pairs a document type string with a document number in two public fields.
''' </summary>
Public Class ssDreamDocument
    Public strDocumentType As String
    Public intDocumentNumber As Integer
End Class
