''' <summary>
''' Holds a return code and a connection string for a caller to set and read. ReturnCode is a Short,
''' so it takes only -32,768 to 32,767.
''' </summary>
Public Class clsImportFromFile

    'Create clsDocument and clsItem class
    Private miDoc As clsDocument
    Private miItem As clsDocItem

    'Create string holder that accepts the filename
    Private mstrFile As String

    'Create variable to hold the return code
    Private mintReturnCode As Short

    'Create db connection string
    Private mstrConnection As String


    'Create the public properties 
    Public Property ReturnCode() As Short

        Get
            ReturnCode = mintReturnCode
        End Get
        Set(ByVal Value As Short)
            mintReturnCode = Value
        End Set

    End Property

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set

    End Property

End Class
