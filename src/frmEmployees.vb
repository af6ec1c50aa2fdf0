' Provides a Windows form for listing, viewing, adding and editing employee records. Load fills
' the status combo and the employee list. Picking a single employee loads it into the detail boxes
' through clsMelviZaEmployee. Saving copies the boxes back into that object, validates, saves and
' refills the list. The mblnLoading and mblnDataChanged flags are shared across all handlers: they
' separate user edits from programmatic changes, so unsaved edits trigger a prompt before
' selecting another employee, starting a new one or closing.
Imports FenbeNix.Net

Public Class frmEmployees

    ''' <summary>
    ''' Supplies the message-box caption through AppAndVersion(2). It is cleared on close, so it
    ''' must be set before the form is shown.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mstrConnectionSSDB As String
    Private mstrMyRegistryKey As String
    ''' <summary>
    ''' True while code refills controls, so change handlers ignore the events this raises.
    ''' </summary>
    Private mblnLoading As Boolean
    ''' <summary>
    ''' Set by any user edit and reset after a load, clear or successful save. It decides whether to
    ''' prompt before discarding changes.
    ''' </summary>
    Private mblnDataChanged As Boolean
    ''' <summary>
    ''' The employee being edited; Nothing means the boxes describe a new employee that SaveChanges
    ''' will create.
    ''' </summary>
    Private mcEE As clsMelviZaEmployee

#Region "Properties"
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property ConnectionSSDB() As String
        Get
            Return mstrConnectionSSDB
        End Get
        Set(ByVal Value As String)
            mstrConnectionSSDB = Value
        End Set
    End Property

    Public Property MyRegistryKey() As String
        Get
            Return mstrMyRegistryKey
        End Get
        Set(ByVal Value As String)
            mstrMyRegistryKey = Value
        End Set
    End Property
#End Region

#Region "Form events"
    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WebHelpURL = "http://help.example/Help/System/Employees.htm"
        ' Uses the MyRegistryKey and ConnectionSSDB properties, so both must be set before the
        ' form loads.
        ssCreateKeyInHKCU(mstrMyRegistryKey)

        mblnLoading = True
        clsTaltavelPopulate.PopulateSimpleStatusCombo(cboStatus)
        clsMelvizaPopulate.PopulateEmployeeList(mstrConnectionSSDB, lstEmployees, False, False)
        ' Deselects everything so no employee is loaded until the user picks one.
        SelectAllOrNoneInListBox(lstEmployees, False)
        mblnLoading = False
        ' For the time being at least, don't allow user to change the Id - it may well be linked to the Deal Entry system
        txtID.ReadOnly = True
    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If mblnDataChanged Then
            ' Answering No closes without saving. Answering Yes closes only if SaveChanges
            ' succeeds; otherwise e.Cancel keeps the form open.
            If MessageBox.Show("Data has changed. Save Changes?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                e.Cancel = False
                Exit Sub
            Else
                If Not SaveChanges() Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If
        mcEE = Nothing
        mdl = Nothing
    End Sub

    Private Sub txtTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTraderLogon.TextChanged, txtTraderEmployeeId.TextChanged, txtTitle.TextChanged, txtFirstName.TextChanged, txtMidInit.TextChanged, txtSurname.TextChanged, txtMobile.TextChanged, txtEmail.TextChanged, txtTelephone.TextChanged, txtAddress1.TextChanged, txtAddress2.TextChanged, txtAddress3.TextChanged, txtPostCode.TextChanged, txtTown.TextChanged, txtCounty.TextChanged, txtCountry.TextChanged, txtSalutation.TextChanged, txtID.TextChanged
        If mblnLoading Then Exit Sub
        mblnDataChanged = True
    End Sub

    Private Sub cboStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboStatus.SelectedIndexChanged
        If mblnLoading Then Exit Sub
        mblnDataChanged = True
    End Sub

    Private Sub lstEmployees_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstEmployees.SelectedIndexChanged
        If mblnLoading Then Exit Sub
        ' Zero selected items also ends here, which happens when ClearScreen sets SelectedIndex to
        ' -1.
        If lstEmployees.SelectedItems.Count <> 1 Then
            ' Can't display multiple employees
            Exit Sub
        End If

        Dim intEE As Int32 = CInt(lstEmployees.SelectedValue)

        If mblnDataChanged Then
            If MessageBox.Show("Data has changed. Save Changes?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                ' Declining to save leaves the edited boxes untouched and does not load the newly
                ' selected employee.
                Exit Sub
            Else
                If Not SaveChanges() Then Exit Sub
            End If
        End If

        ' Passes True so the list selection just made is kept while only the boxes are emptied.
        ClearScreen(True)

        mcEE = New clsMelviZaEmployee
        With mcEE
            .ConnectString = mstrConnectionSSDB
            .EmployeeId = intEE
            If Not .Retrieve() Then
                MessageBox.Show("Error retrieving employee!" & vbNewLine & .ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                ' An id of 0 or less leaves txtID empty.
                If mcEE.EmployeeId > 0 Then txtID.Text = CStr(mcEE.EmployeeId)
                txtTraderLogon.Text = mcEE.TraderLogon
                txtTraderEmployeeId.Text = CStr(mcEE.TraderEmployeeId)
                txtTitle.Text = mcEE.Title
                txtFirstName.Text = mcEE.FirstName
                txtMidInit.Text = mcEE.MidInit
                txtSurname.Text = mcEE.Surname
                txtEmail.Text = mcEE.Email
                txtMobile.Text = mcEE.Mobile
                txtTelephone.Text = mcEE.Telephone
                txtSalutation.Text = mcEE.Salutation
                txtAddress1.Text = mcEE.Address1
                txtAddress2.Text = mcEE.Address2
                txtAddress3.Text = mcEE.Address3
                txtTown.Text = mcEE.Posttown
                txtPostCode.Text = mcEE.Postcode
                txtCounty.Text = mcEE.County
                txtCountry.Text = mcEE.Country

                ' Any status other than "A" is shown as Inactive.
                If mcEE.Status = "A" Then
                    SetComboText(cboStatus, "Active", False, False, False, False, "")
                Else
                    SetComboText(cboStatus, "Inactive", False, False, False, False, "")
                End If

                ' Filling the boxes above fires TextChanged with mblnLoading off, setting the
                ' flag. It is reset here so a freshly loaded record counts as unchanged.
                mblnDataChanged = False
            End If

        End With

    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click

        If mblnDataChanged Then
            If MessageBox.Show("Data has changed. Save Changes?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            Else
                If Not SaveChanges() Then Exit Sub
            End If
        End If

        ClearScreen(False)

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If SaveChanges() Then
            ClearScreen(False)
        End If
    End Sub

#End Region

#Region "Form sub etc"
    Private Function ValidateInput() As Boolean
        ' Any entry in the trader employee id box must be numeric; an empty box passes this check.
        If Not CheckValidNumberInTextBoxIfPresent(txtTraderEmployeeId, Me.lblTraderEmployeeId.Text, mdl.AppAndVersion(2), False, False, False) Then
            Return False
        End If

        ' Only direct children of gbDetails are checked. A box is treated as mandatory when its
        ' BackColor is LemonChiffon, except the two id boxes.
        For Each objControl As Control In Me.gbDetails.Controls
            If TypeOf (objControl) Is TextBox Then
                Select Case DirectCast(objControl, TextBox).Name
                    Case "txtID", "txtTraderEmployeeId"
                    Case Else
                        If DirectCast(objControl, TextBox).BackColor = Color.LemonChiffon Then
                            If DirectCast(objControl, TextBox).Text = "" Then
                                ' The label comes from the control name, e.g. txtSurname gives
                                ' 'Surname'.
                                MessageBox.Show("You must enter something in the '" & Replace(DirectCast(objControl, TextBox).Name, "txt", "") & "' box!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return False
                            End If
                        End If
                End Select
            End If
        Next

        Return True
    End Function

    Private Function SaveChanges() As Boolean
        If Not ValidateInput() Then Return False

        ' With no current employee, an empty txtID means a new record. A filled txtID with no
        ' object is refused.
        If mcEE Is Nothing Then
            ' New Employee
            If txtID.Text = "" Then
                mcEE = New clsMelviZaEmployee
                mcEE.ConnectString = mstrConnectionSSDB
            Else
                MessageBox.Show("Null object reference saving employee!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        If txtID.Text <> "" Then mcEE.EmployeeId = CInt(txtID.Text)
        mcEE.TraderLogon = txtTraderLogon.Text
        ' Defaults to 0, so an empty or non-numeric entry saves as 0.
        mcEE.TraderEmployeeId = 0
        If txtTraderEmployeeId.Text <> "" Then
            If IsNumeric(txtTraderEmployeeId.Text) Then
                mcEE.TraderEmployeeId = Convert.ToInt32(txtTraderEmployeeId.Text)
            End If
        End If

        mcEE.Title = txtTitle.Text
        mcEE.FirstName = txtFirstName.Text
        mcEE.MidInit = txtMidInit.Text
        mcEE.Surname = txtSurname.Text
        mcEE.Email = txtEmail.Text
        mcEE.Mobile = txtMobile.Text
        mcEE.Telephone = txtTelephone.Text
        mcEE.Salutation = txtSalutation.Text
        mcEE.Address1 = txtAddress1.Text
        mcEE.Address2 = txtAddress2.Text
        mcEE.Address3 = txtAddress3.Text
        mcEE.Posttown = txtTown.Text
        mcEE.Postcode = txtPostCode.Text
        mcEE.County = txtCounty.Text
        mcEE.Country = txtCountry.Text
        ' Stores the first letter of the combo text, e.g. "Active" gives "A" and "Inactive" gives
        ' "I", matching the check used when loading.
        mcEE.Status = Microsoft.VisualBasic.Left(cboStatus.Text, 1)

        ' A return value of 0 from Save signals failure. The object and boxes are kept so the user
        ' can correct and retry.
        If mcEE.Save() = 0 Then
            MessageBox.Show("Error saving employee!" & vbNewLine & mcEE.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            ' Shows the id that Save left on the object, so a new record gains its id here.
            txtID.Text = CStr(mcEE.EmployeeId)
            ' The refill and deselect raise SelectedIndexChanged; the flag stops those events from
            ' loading an employee or prompting.
            mblnLoading = True
            clsMelvizaPopulate.PopulateEmployeeList(mstrConnectionSSDB, lstEmployees, False, False)
            SelectAllOrNoneInListBox(lstEmployees, False)
            mblnLoading = False
            mblnDataChanged = False
            Return True
        End If

    End Function

    ''' <summary>
    ''' Empties every detail box and resets the status to Active. Passing False also deselects the
    ''' list, which is used to start a new employee.
    ''' </summary>
    Private Sub ClearScreen(ByVal blnTextBoxesOnly As Boolean)

        If Not blnTextBoxesOnly Then lstEmployees.SelectedIndex = -1

        txtID.Text = ""
        txtTraderLogon.Text = ""
        txtTraderEmployeeId.Text = ""
        txtTitle.Text = ""
        txtFirstName.Text = ""
        txtMidInit.Text = ""
        txtSurname.Text = ""
        txtEmail.Text = ""
        txtMobile.Text = ""
        txtTelephone.Text = ""
        txtSalutation.Text = ""
        txtAddress1.Text = ""
        txtAddress2.Text = ""
        txtAddress3.Text = ""
        txtTown.Text = ""
        txtPostCode.Text = ""
        txtCounty.Text = ""
        txtCountry.Text = ""

        SetComboText(cboStatus, "Active", False, False, False, False, "")

        ' Clearing the boxes fires TextChanged and sets the flag, so it is reset afterwards.
        mblnDataChanged = False
        ' Dropping the object makes the next SaveChanges create a new employee.
        mcEE = Nothing

    End Sub


#End Region

End Class
