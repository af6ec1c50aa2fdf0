Imports FenbeNix.Net

Public Class frmLicence

    Private mdl As clsDatabaseLogon
    Private mblnSysAdminMode As Boolean
    Private mstrEnvironmentType As String
    Private mstrServerName As String
    Private mshtDaysGrace As Short
    Private mstrSupportName As String
    Private mblnValidLicenceEntered As Boolean
    Private mstrMyRegistryKey As String

    Private Sub frmLicence_Load(sender As Object, e As EventArgs) _
    Handles Me.Load

        'Set up registry key
        mstrMyRegistryKey = mdl.RegistryKeys(1)

        'check registry key is present under current user
        ssRegistryServices.ssCreateKeyInHKCU(mstrMyRegistryKey)

        'sysadmin mode
        btnGenerate.Visible = mblnSysAdminMode
        txtEnvironment.Enabled = mblnSysAdminMode
        txtLicenceExpiryDate.Enabled = mblnSysAdminMode
        txtNumberOfUsers.Enabled = mblnSysAdminMode
        If mstrEnvironmentType <> "" Then
            lblEnvironment.Text = ssStrings.ssSentenceCase(mstrEnvironmentType, True, True, False, False)
        End If

        'populate the licence details if available
        PopulateLicenceDeets()

        'no valid licence has yet been entered during this form visit
        mblnValidLicenceEntered = False

    End Sub

    Private Sub frmLicence_FormClosing(sender As Object, e As FormClosingEventArgs) _
Handles Me.FormClosing

        'no valid licence was entered when the form loaded
        If mblnValidLicenceEntered = False Then

            'see if there is a valid licence present
            mblnValidLicenceEntered = CheckLicence()
        End If

    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) _
    Handles btnGenerate.Click

        'generate a licence 
        GenerateLicence()

    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) _
    Handles btnApply.Click

        'no valid licence has been entered at this point
        mblnValidLicenceEntered = False

        'licence must have a name
        If txtLicenceName.Text = "" Then
            MessageBox.Show("You can't leave the licence name blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'licence must have a key
        If txtLicenceKey.Text = "" Then
            MessageBox.Show("You can't leave the licence key blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'if we have both a name and a key, see if the entries form a valid licence
        mblnValidLicenceEntered = CheckLicence()

        'valid licence entered : display valid details
        If mblnValidLicenceEntered Then
            'update the registry key with the new valid name and key (given by txtLicenceName.Text and txtLicenceKey.Text)
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Licence Name", txtLicenceName.Text)
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Licence Key", txtLicenceKey.Text)

            'populate the licence details 
            PopulateLicenceDeets()
        End If

    End Sub

    Private Sub PopulateLicenceDeets()

        'declare local variables
        Dim strLicenceName As String                    'name of the licence
        Dim strLicenceKey As String                     'the key for the licence
        Dim dtmExpiryDate As Date                       'date value - licence expires
        Dim strDecryptedKey As String                   'the decrypted licence text
        Dim strItem As String                           'one item of the decrypted licence text

        'get the licence name and required fields from this computer's registry (leave them blank if required)
        strLicenceName = ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Licence Name", "", False)
        strLicenceKey = ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Licence Key", "", False)

        'declare local variables
        Dim enumProvider As Encryption.Symmetric.Provider = Encryption.Symmetric.Provider.TripleDES
        Dim strEncryptionKey = ssStrings.ssEncryptionKey()
        Dim objEncryptionSymmetric As New Encryption.Symmetric(enumProvider, True)
        Dim objEncryptionData As New Encryption.Data

        'no licence key was found in this computer's registry
        'in this instance we have no licence, so simply display the prompts
        If strLicenceKey = "" Then
            'no licence as yet
            If lblExpiryComment.Text = "Comments" Then
                lblExpiryComment.Visible = False
            Else
                lblExpiryComment.Visible = True
            End If

            'no more to do in this Sub
            Exit Sub
        End If

        'we have a licence name & key, so get their details

        'decrypt the string
        objEncryptionSymmetric.Key.Text = strEncryptionKey
        objEncryptionData.Base64 = strLicenceKey
        strDecryptedKey = objEncryptionSymmetric.Decrypt(objEncryptionData).Text

        'extract the items
        'licence name should be the same as the one we found
        strItem = ssArrays.ssSplitStringOnChar(strDecryptedKey, "|", 0, False)
        txtLicenceName.Text = strItem
        txtLicenceKey.Text = strLicenceKey

        'number of users
        strItem = ssArrays.ssSplitStringOnChar(strDecryptedKey, "|", 1, False)
        txtNumberOfUsers.Text = CType(Convert.ToInt16(strItem), String)

        'expiry date
        strItem = ssArrays.ssSplitStringOnChar(strDecryptedKey, "|", 2, False)

        'if expiry date is 'open' then the licence doesn't expire,
        'otherwise it should expire on the given date
        If strItem = "Open" Then
            dtmExpiryDate = Date.MinValue
            txtLicenceExpiryDate.Text = "<none>"
        Else
            dtmExpiryDate = Convert.ToDateTime(strItem)
            txtLicenceExpiryDate.Text = Format(dtmExpiryDate, "dd/MM/yyyy")
        End If

        'environment type should be 'PC' or 'Server' or 'any'
        strItem = ssArrays.ssSplitStringOnChar(strDecryptedKey, "|", 3, False)
        txtEnvironment.Text = strItem

        'show the expiry notice (if applicable)
        ShowExpiryNotice(dtmExpiryDate)

    End Sub

    Private Sub GenerateLicence()

        'should only be available to sysadmin
        'licence must have a name
        If txtLicenceName.Text = "" Then
            MessageBox.Show("You can't leave the licence name blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'licence must have number of users
        If txtNumberOfUsers.Text = "" Then
            MessageBox.Show("You can't leave the number of users blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'number of users should be a number
        If Not IsNumeric(txtNumberOfUsers.Text) Then
            MessageBox.Show("Your number of users must be a number!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNumberOfUsers.Focus()
            Exit Sub
        End If

        'if we have a name and a number of users then get an expiry date
        Dim dtmExpiry As Date

        'if no expiry date was supplied, take it that the licence never expires
        If txtLicenceExpiryDate.Text <> "" AndAlso txtLicenceExpiryDate.Text <> "<none>" Then
            'if an expiry date has been supplied, check it's a valid date
            If Not IsDate(txtLicenceExpiryDate.Text) Then
                MessageBox.Show("Your expiry date (if present) must be a valid date!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtLicenceExpiryDate.Focus()
                Exit Sub
            Else
                dtmExpiry = Convert.ToDateTime(txtLicenceExpiryDate.Text)
            End If
        Else
            dtmExpiry = Date.MinValue
            txtLicenceExpiryDate.Text = "<none>"
        End If

        'environment type is compulsory
        If txtEnvironment.Text = "" Then
            MessageBox.Show("You must enter a " & mstrEnvironmentType & " name!",
                            mdl.AppAndVersion(2), MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            txtEnvironment.Focus()
            Exit Sub
        End If

        'display the expiry information
        ShowExpiryNotice(dtmExpiry)

        'generate the licence

        'build the text to be encrypted
        'licence should be tied to a name, a number of users, an expiry date and an environment type ("pc","server" or "any" )
        'Licence Name | Number of Users | Expiry Date |  Environment Type 
        'where licence expiry date is either "Open" for a Licence that does not expire or yyyy-MM-dd for one that expires on a certain date
        Dim strText As String

        'add licence name
        strText = txtLicenceName.Text
        strText &= "|"

        'add number of users
        strText &= txtNumberOfUsers.Text
        strText &= "|"

        'add expiry date
        If txtLicenceExpiryDate.Text = "<none>" Then
            strText &= "Open"
        Else
            strText &= Format(dtmExpiry, "yyyy-MM-dd")
        End If
        strText &= "|"

        'add environment type
        strText &= UCase(txtEnvironment.Text)

        'now create the licence
        Dim licCreate As New clsProgramLicence

        'set the supplied key (= the first stage licence key ) to the text we have generated
        'this will be the value encrypted into the text
        licCreate.SuppliedKey = strText

        'now generate the licence
        licCreate.Generate()

        'fill the form with the new deets
        txtLicenceKey.Text = licCreate.GeneratedKey
        licCreate = Nothing

        'inform the user that we have completed this process
        MessageBox.Show("New Licence Generated. You must now Press 'Apply' to apply it.",
                        mdl.AppAndVersion(2), MessageBoxButtons.OK,
                        MessageBoxIcon.Information)

    End Sub

    Private Sub ShowExpiryNotice(dtExpiry As Date)

        'Sets a descriptive comment indicating the days time until licence expiry

        'if no date supplied then the licence does not expire
        If dtExpiry = Date.MinValue Then
            lblExpiryComment.Text = "This licence does not expire."
        Else
            Dim shtDaysToGo As Short
            shtDaysToGo = CShort(DateDiff(DateInterval.Day, Date.Today, dtExpiry))

            lblExpiryComment.Text = "This licence expires in " & shtDaysToGo & " days."
        End If

        'make sure the words are visible
        If lblExpiryComment.Text = "Comments" Then
            lblExpiryComment.Visible = False
        Else
            lblExpiryComment.Visible = True
        End If

    End Sub

    Private Function CheckLicence() As Boolean

        'returns TRUE if we have a valid licence
        'returns FALSE if no licence or an invalid licence

        Dim blnValid As Boolean

        'create new Licence object
        Dim licCreate As New clsProgramLicence

        'populate with basic details
        With licCreate
            .MessageBoxHeader = mdl.AppAndVersion(2)
            .SuppliedName = txtLicenceName.Text
            .SuppliedKey = txtLicenceKey.Text
            .SuppliedEnvironmentType = mstrEnvironmentType

            'we need to know the environment in which this code is running
            Select Case mstrEnvironmentType
                Case "pc"
                    .SuppliedEnvironment = My.Computer.Name
                Case "server"
                    .SuppliedEnvironment = mstrServerName
            End Select

            .DaysGrace = mshtDaysGrace
            .SupportName = mstrSupportName

        End With

        'check if the supplied licence is valid

        Dim shtLicenceValid As Short

        shtLicenceValid = licCreate.Validate(mdl)

        'interpret the result of the validation
        Select Case shtLicenceValid
            Case -1

                'no valid licence entered : fail
                'no registry key signifies that no licence has been entered : fail
                Exit Function

            Case 0

                'valid licence in place - no messages needed
                blnValid = True

            Case Is > 0

                'an error occurred - don't let them in

        End Select

        Return blnValid

    End Function

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    Public Property SysAdminMode() As Boolean
        Get
            Return mblnSysAdminMode
        End Get
        Set(value As Boolean)
            mblnSysAdminMode = value
        End Set
    End Property

    Public Property EnvironmentType() As String
        Get
            Return mstrEnvironmentType
        End Get
        Set(value As String)
            mstrEnvironmentType = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return mstrServerName
        End Get
        Set(value As String)
            mstrServerName = value
        End Set
    End Property

    Public Property DaysGrace() As Short
        Get
            Return mshtDaysGrace
        End Get
        Set(value As Short)
            mshtDaysGrace = value
        End Set
    End Property

    Public Property SupportName() As String
        Get
            Return mstrSupportName
        End Get
        Set(value As String)
            mstrSupportName = value
        End Set
    End Property

    Public ReadOnly Property ValidLicenceEntered() As Boolean
        Get
            Return mblnValidLicenceEntered
        End Get
    End Property

End Class
