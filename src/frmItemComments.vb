' Shows a dialog for editing the comments, internal comments and reference of a document header or
' of a single document item. The caller sets the properties before showing it. Load then fills the
' boxes either from the database, using the logon object's connection and company, or from the
' values passed in, and it can add extra tabs. When the form closes, the edited text is copied
' back into the same fields. If the dialog was not confirmed with OK, each field is set to the
' ssUserCancelledString marker instead, so the caller should read the properties only after the
' dialog has returned.
Option Explicit On

Imports System.Windows.Forms

Public Class frmItemComments

    ''' <summary>
    ''' Supplies the connect string and company code. It must be set before Load whenever
    ''' PopulateFromDocument or ShowFP is true, because both of those paths read from it.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mblnPopulateFromDocument As Boolean
    Private mstrDocumentNo As String
    Private mstrItemID As String
    Private mintRIS As Integer
    ''' <summary>
    ''' These three hold the caller's input before the form opens, and the edited result or the
    ''' cancel marker after it closes. Starting them at empty means an unset property reads as an
    ''' empty string.
    ''' </summary>
    Private mstrComments As String = ""
    Private mstrInternalComments As String = ""
    Private mstrReference As String = ""
    Private mblnRequirementMode As Boolean
    Private mblnHeaderLevel As Boolean
    Private mblnDataIsReadOnly As Boolean
    Private mblnShowDIPD As Boolean
    Private mblnShowFP As Boolean

    Private Sub frmStandardComments_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Clearing first discards the designer's tab set, so only the wanted tabs remain, with
        ' tpDocItem always first and selected.
        tabMain.TabPages.Clear()
        tabMain.TabPages.Add(tpDocItem)
        If mblnShowDIPD = True Then
            tabMain.TabPages.Add(tpPackage)
        End If
        If mblnShowFP = True Then
            tabMain.TabPages.Add(tpForwardPostings)
        End If
        tabMain.SelectedTab = tpDocItem

        If mblnPopulateFromDocument = True Then
            If mblnHeaderLevel = True Then
                Dim objDocument As New clsTaltavelDocument
                With objDocument
                    .ConnectString = mdl.ConnectString
                    .Company = mdl.CompanyCode
                    .DocumentNo = mstrDocumentNo
                    ' If Retrieve fails, the boxes keep their designer text. The Comments,
                    ' InternalComments and Reference properties are not used in this mode.
                    If .Retrieve(False, "") = True Then
                        txtComments.Text = .Comments
                        txtInternalComments.Text = .InternalComments
                        txtReference.Text = .Reference
                    End If
                End With
                objDocument = Nothing
            Else
                Dim objDocumentItem As New clsTaltavelDocumentItem
                With objDocumentItem
                    .ConnectString = mdl.ConnectString
                    .Company = mdl.CompanyCode
                    .DocumentNo = mstrDocumentNo
                    .ItemId = mstrItemID
                    .ReplicaItemSeq = mintRIS
                    ' The item is located by document number, ItemID and ReplicaItemSeq together.
                    If .Retrieve(False, 0, "", 0, False) = True Then
                        txtComments.Text = .Comments
                        txtInternalComments.Text = .InternalComments
                        txtReference.Text = .Reference
                    End If
                End With
                objDocumentItem = Nothing
            End If
        Else
            'Populate from properties
            txtComments.Text = mstrComments
            txtInternalComments.Text = mstrInternalComments

            ' At header level the reference box is hidden here, which is why FormClosing returns
            ' the marker for Reference in this case.
            If mblnHeaderLevel = True Then
                txtReference.Visible = False
                lblReference.Visible = False
            Else
                txtReference.Visible = True
                lblReference.Visible = True
                txtReference.Text = mstrReference
            End If
        End If

        ' This is applied after both population paths, so it covers every mode. The accrual fields
        ' further down are always read-only, whatever this flag says.
        txtComments.ReadOnly = mblnDataIsReadOnly
        txtInternalComments.ReadOnly = mblnDataIsReadOnly
        txtReference.ReadOnly = mblnDataIsReadOnly

        ' Runs independently of PopulateFromDocument and uses the same document, item and replica
        ' keys.
        If mblnShowFP = True Then
            Dim objAutoAccrual As New clsDocumentItemAutoAccrual
            With objAutoAccrual
                .ConnectString = mdl.ConnectString
                .Company = mdl.CompanyCode
                .DocumentNo = mstrDocumentNo
                .ItemId = mstrItemID
                .ReplicaItemSeq = mintRIS
                If .Retrieve = True Then
                    txtDocumentNo.Text = .AccrualDocumentNo
                    ' With NumPeriods at 0, only the accrual document number is shown and the
                    ' period boxes stay blank. With 3, the periods box shows "3" and the start
                    ' period is filled in.
                    If .NumPeriods > 0 Then
                        txtPeriods.Text = CStr(.NumPeriods)
                        txtStartPeriod.Text = .StartPeriod
                    End If
                End If
            End With

            txtDocumentNo.ReadOnly = True
            txtPeriods.ReadOnly = True
            txtStartPeriod.ReadOnly = True
            objAutoAccrual = Nothing
        End If

    End Sub

    Private Sub frmStandardComments_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only an OK result copies the text back. Any other result, such as closing the window,
        ' sets all three values to the marker.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            mstrComments = txtComments.Text
            mstrInternalComments = txtInternalComments.Text
            ' At header level populated from properties the reference box is hidden, so the marker
            ' is returned instead of the box's text.
            If mblnHeaderLevel = True AndAlso mblnPopulateFromDocument = False Then
                mstrReference = FenbeNix.Net.ssStrings.ssUserCancelledString()
            Else
                mstrReference = txtReference.Text
            End If
        Else
            mstrComments = FenbeNix.Net.ssStrings.ssUserCancelledString()
            mstrInternalComments = FenbeNix.Net.ssStrings.ssUserCancelledString()
            mstrReference = FenbeNix.Net.ssStrings.ssUserCancelledString()
        End If

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Write-only: the form only stores this object for Load to use.
    ''' </summary>
    Public WriteOnly Property DatabaseLogon() As clsDatabaseLogon
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    ''' <summary>
    ''' When true, Load reads the text from the database and ignores the values passed in through
    ''' the text properties.
    ''' </summary>
    Public WriteOnly Property PopulateFromDocument() As Boolean
        Set(ByVal value As Boolean)
            mblnPopulateFromDocument = value
        End Set
    End Property

    Public Property DocumentNo() As String
        Get
            Return mstrDocumentNo
        End Get
        Set(ByVal value As String)
            mstrDocumentNo = value
        End Set
    End Property

    Public Property ItemID() As String
        Get
            Return mstrItemID
        End Get
        Set(ByVal value As String)
            mstrItemID = value
        End Set
    End Property

    Public Property ReplicaItemSeq() As Integer
        Get
            Return mintRIS
        End Get
        Set(ByVal value As Integer)
            mintRIS = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return mstrComments
        End Get
        Set(ByVal value As String)
            mstrComments = value
        End Set
    End Property

    Public Property InternalComments() As String
        Get
            Return mstrInternalComments
        End Get
        Set(ByVal value As String)
            mstrInternalComments = value
        End Set
    End Property

    Public Property Reference() As String
        Get
            Return mstrReference
        End Get
        Set(ByVal value As String)
            mstrReference = value
        End Set
    End Property

    Public Property RequirementMode() As Boolean
        Get
            Return mblnRequirementMode
        End Get
        Set(ByVal value As Boolean)
            mblnRequirementMode = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the header record rather than an item record. When not populating from the database,
    ''' it also hides the reference box.
    ''' </summary>
    Public Property HeaderLevel() As Boolean
        Get
            Return mblnHeaderLevel
        End Get
        Set(ByVal value As Boolean)
            mblnHeaderLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Applied only to the three text boxes on the item tab.
    ''' </summary>
    Public Property DataIsReadOnly() As Boolean
        Get
            Return mblnDataIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            mblnDataIsReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Adds the tpPackage tab. It is read only during Load, so changing it afterwards has no
    ''' effect.
    ''' </summary>
    Public Property ShowDIPD() As Boolean
        Get
            Return mblnShowDIPD
        End Get
        Set(ByVal value As Boolean)
            mblnShowDIPD = value
        End Set
    End Property

    ''' <summary>
    ''' Adds the tpForwardPostings tab and, during Load, fills its read-only fields from the
    ''' auto-accrual record.
    ''' </summary>
    Public Property ShowFP() As Boolean
        Get
            Return mblnShowFP
        End Get
        Set(ByVal value As Boolean)
            mblnShowFP = value
        End Set
    End Property

#End Region

End Class
