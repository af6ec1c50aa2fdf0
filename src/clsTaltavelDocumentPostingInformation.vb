''' <summary>
''' Carries five posting settings as plain read-write properties over private fields, with no
''' validation, defaults or database access of its own. Each setter stores its value unchanged. The
''' strings therefore stay Nothing and ForceMatch stays False until a caller assigns them. Nothing
''' here reads or writes a table. The code that fills the object and the code that acts on it decide
''' which values are valid and what an unset value means.
''' </summary>
Public Class clsTaltavelDocumentPostingInformation

    '---------------------------------------------------------------------------------------------------
    '-- Codes
    '---------------------------------------------------------------------------------------------------
    '-- UNIQUE_ID is not required here, as the object is not used to update the database
    '-- SYSTEM, DELETED and LAST_POST_DATE are not used for inbound postings.
    '---------------------------------------------------------------------------------------------------

    Private mstrPostingDocType As String
    Private mstrRangeType As String
    Private mblnForceMatch As Boolean
    Private mstrDepartment As String
    Private mstrDivision As String

    Public Property PostingDocType() As String
        Get
            Return mstrPostingDocType
        End Get
        Set(ByVal Value As String)
            mstrPostingDocType = Value
        End Set
    End Property

    Public Property RangeType() As String
        Get
            Return mstrRangeType
        End Get
        Set(ByVal Value As String)
            mstrRangeType = Value
        End Set
    End Property

    Public Property ForceMatch() As Boolean
        Get
            Return mblnForceMatch
        End Get
        Set(ByVal Value As Boolean)
            mblnForceMatch = Value
        End Set
    End Property

    Public Property Department() As String
        Get
            Return mstrDepartment
        End Get
        Set(ByVal Value As String)
            mstrDepartment = Value
        End Set
    End Property

    Public Property Division() As String
        Get
            Return mstrDivision
        End Get
        Set(ByVal Value As String)
            mstrDivision = Value
        End Set
    End Property

End Class
