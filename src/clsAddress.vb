''' <summary>
''' Plain holder for one address (document, delivery or invoice address, or a ledger account's
''' name and address). It has no database access; string values start as "" and AddressId as 0.
''' </summary>
Public Class clsAddress

    ''' <summary>
    ''' Setters store values exactly as given, with no trimming, validation or check for Nothing. So
    ''' after a property is set to Nothing it returns Nothing, even though its field started as "".
    ''' </summary>
    Private mstrAddressName As String = ""
    Private mstrAddress1 As String = ""
    Private mstrAddress2 As String = ""
    Private mstrAddress3 As String = ""
    Private mstrPostTown As String = ""
    Private mstrPostcode As String = ""
    Private mstrCounty As String = ""
    Private mstrCountry As String = ""
    Private mstrContact As String = ""
    Private mstrPhone As String = ""
    Private mstrEmail As String = ""
    ''' <summary>
    ''' Nothing in the class ties this id to Ledger, Account or any other field, so each must be set
    ''' separately.
    ''' </summary>
    Private mintAddressId As Integer
    Private mstrLedger As String = ""
    Private mstrAccount As String = ""
    Private mstrTitle As String = ""
    Private mstrPrename As String = ""
    ''' <summary>
    ''' PostCode1 and PostCode2 are stored apart from Postcode, and setting any one of the three
    ''' leaves the other two unchanged.
    ''' </summary>
    Private mstrPostCode1 As String = ""
    Private mstrPostCode2 As String = ""
    Private mstrFax As String = ""
    Private mstrSalutation As String = ""

    ''' <summary>
    ''' AddressName is independent of Title, Prename and Salutation: none is built from the others,
    ''' so any combined display name is assembled outside this class.
    ''' </summary>
    Public Property AddressName() As String
        Get
            Return mstrAddressName
        End Get
        Set(ByVal Value As String)
            mstrAddressName = Value
        End Set
    End Property

    ''' <summary>
    ''' Address1 to Address3 are free-text lines, and nothing moves a later line up when an earlier
    ''' one is blank.
    ''' </summary>
    Public Property Address1() As String
        Get
            Return mstrAddress1
        End Get
        Set(ByVal Value As String)
            mstrAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return mstrAddress2
        End Get
        Set(ByVal Value As String)
            mstrAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return mstrAddress3
        End Get
        Set(ByVal Value As String)
            mstrAddress3 = Value
        End Set
    End Property

    Public Property PostTown() As String
        Get
            Return mstrPostTown
        End Get
        Set(ByVal Value As String)
            mstrPostTown = Value
        End Set
    End Property

    ''' <summary>
    ''' Postcode is a separate field from PostCode1 and PostCode2, so reading it never reflects
    ''' values written to those two.
    ''' </summary>
    Public Property Postcode() As String
        Get
            Return mstrPostcode
        End Get
        Set(ByVal Value As String)
            mstrPostcode = Value
        End Set
    End Property

    Public Property County() As String
        Get
            Return mstrCounty
        End Get
        Set(ByVal Value As String)
            mstrCounty = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return mstrCountry
        End Get
        Set(ByVal Value As String)
            mstrCountry = Value
        End Set
    End Property

    ''' <summary>
    ''' Contact is a free-text name kept apart from AddressName, and neither property fills the
    ''' other.
    ''' </summary>
    Public Property Contact() As String
        Get
            Return mstrContact
        End Get
        Set(ByVal Value As String)
            mstrContact = Value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return mstrPhone
        End Get
        Set(ByVal Value As String)
            mstrPhone = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return mstrEmail
        End Get
        Set(ByVal Value As String)
            mstrEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting AddressId does not fill or clear any other property, and the object keeps no link to
    ''' a stored row.
    ''' </summary>
    Public Property AddressId() As Integer
        Get
            Return mintAddressId
        End Get
        Set(ByVal Value As Integer)
            mintAddressId = Value
        End Set
    End Property

    ''' <summary>
    ''' Ledger and Account are plain text with no check that they exist or match each other.
    ''' </summary>
    Public Property Ledger() As String
        Get
            Return mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            Return mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property

    Public Property Prename() As String
        Get
            Return mstrPrename
        End Get
        Set(ByVal Value As String)
            mstrPrename = Value
        End Set
    End Property

    Public Property PostCode1() As String
        Get
            Return mstrPostCode1
        End Get
        Set(ByVal Value As String)
            mstrPostCode1 = Value
        End Set
    End Property

    Public Property PostCode2() As String
        Get
            Return mstrPostCode2
        End Get
        Set(ByVal Value As String)
            mstrPostCode2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Fax, Phone and Email are kept as given, with no format checks.
    ''' </summary>
    Public Property Fax() As String
        Get
            Return mstrFax
        End Get
        Set(ByVal Value As String)
            mstrFax = Value
        End Set
    End Property

    ''' <summary>
    ''' Like every string field here, Salutation starts as "", so a new address reads as blanks
    ''' until it is filled.
    ''' </summary>
    Public Property Salutation() As String
        Get
            Return mstrSalutation
        End Get
        Set(ByVal Value As String)
            mstrSalutation = Value
        End Set
    End Property

End Class
