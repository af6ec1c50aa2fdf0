''' <summary>
''' Checks a program licence typed into frmLicence: a licence name with its key, for an environment
''' (this PC or a server). Validate returns -1 when no key is supplied, 0 for a valid licence and
''' above 0 when the key is refused. No key scheme is known to this library, so no key can be shown
''' to be valid: every supplied key is refused (1), and Generate makes no key (GeneratedKey stays "").
''' </summary>
Public Class clsProgramLicence

    Private mstrSuppliedKey As String = ""
    Private mstrSuppliedName As String = ""
    Private mstrSuppliedEnvironmentType As String = ""
    Private mstrSuppliedEnvironment As String = ""
    Private mstrMessageBoxHeader As String = ""
    Private mstrSupportName As String = ""
    Private mshtDaysGrace As Short = 0
    Private mstrGeneratedKey As String = ""

    ''' <summary>
    ''' -1 when no name or key is supplied; otherwise 1: the key cannot be verified, so it is refused.
    ''' </summary>
    Public Function Validate(ByVal dl As clsDatabaseLogon) As Short

        If mstrSuppliedKey = "" OrElse mstrSuppliedName = "" Then
            Return -1
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Makes no key: GeneratedKey stays "".
    ''' </summary>
    Public Sub Generate()
        mstrGeneratedKey = ""
    End Sub

    Public Property SuppliedKey() As String
        Get
            Return mstrSuppliedKey
        End Get
        Set(ByVal value As String)
            mstrSuppliedKey = If(value, "")
        End Set
    End Property

    Public Property SuppliedName() As String
        Get
            Return mstrSuppliedName
        End Get
        Set(ByVal value As String)
            mstrSuppliedName = If(value, "")
        End Set
    End Property

    Public Property SuppliedEnvironmentType() As String
        Get
            Return mstrSuppliedEnvironmentType
        End Get
        Set(ByVal value As String)
            mstrSuppliedEnvironmentType = If(value, "")
        End Set
    End Property

    Public Property SuppliedEnvironment() As String
        Get
            Return mstrSuppliedEnvironment
        End Get
        Set(ByVal value As String)
            mstrSuppliedEnvironment = If(value, "")
        End Set
    End Property

    Public Property MessageBoxHeader() As String
        Get
            Return mstrMessageBoxHeader
        End Get
        Set(ByVal value As String)
            mstrMessageBoxHeader = If(value, "")
        End Set
    End Property

    Public Property SupportName() As String
        Get
            Return mstrSupportName
        End Get
        Set(ByVal value As String)
            mstrSupportName = If(value, "")
        End Set
    End Property

    Public Property DaysGrace() As Short
        Get
            Return mshtDaysGrace
        End Get
        Set(ByVal value As Short)
            mshtDaysGrace = value
        End Set
    End Property

    Public ReadOnly Property GeneratedKey() As String
        Get
            Return mstrGeneratedKey
        End Get
    End Property

End Class
