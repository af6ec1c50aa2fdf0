''' <summary>
''' Read-only list of the comments held apart from a document's header (or a requirement's
''' comments), opened by clsCommonForms.ShowDocumentCommentsViewer. Set the properties before
''' showing it; Load fills the grid once through clsTaltavelPopulate.PopulateCommentsGrid.
''' </summary>
Public Class frmDocumentCommentsViewer

    ''' <summary>
    ''' Set only through the write-only DatabaseLogon and passed to PopulateCommentsGrid unchecked.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mstrDocumentNo As String = ""
    Private mintRequirementID As Integer
    ''' <summary>
    ''' Chooses which of RequirementID or DocumentNo the caption names; both values are passed to
    ''' the grid fill either way.
    ''' </summary>
    Private mblnRequirementMode As Boolean
    Private mstrCommentType As String = ""
    ''' <summary>
    ''' Defaults to True, so the grid is read-only unless the caller clears DataIsReadOnly before
    ''' Load.
    ''' </summary>
    Private mblnDataIsReadOnly As Boolean = True

    Private Sub frmDocumentCommentsViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If mblnRequirementMode Then
            FormCaption = "Comments for requirement " & mintRequirementID
        Else
            FormCaption = "Comments for document " & mstrDocumentNo
        End If
        ' An empty comment type leaves the form comment unset.
        If mstrCommentType <> "" Then FormComment = "Comment type: " & mstrCommentType

        ' Applied before the fill so the grid's edit state is in place when the rows arrive.
        dgvComments.ReadOnly = mblnDataIsReadOnly
        ' The False, "" and 0 arguments are the same on every load; only the mode, type, ID and
        ' document number vary.
        clsTaltavelPopulate.PopulateCommentsGrid(mdl, dgvComments, False, mblnRequirementMode, mstrCommentType, "", 0, mintRequirementID, mstrDocumentNo)

    End Sub

    Public WriteOnly Property DatabaseLogon() As clsDatabaseLogon
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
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

    Public Property RequirementID() As Integer
        Get
            Return mintRequirementID
        End Get
        Set(ByVal value As Integer)
            mintRequirementID = value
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

    Public Property CommentType() As String
        Get
            Return mstrCommentType
        End Get
        Set(ByVal value As String)
            mstrCommentType = value
        End Set
    End Property

    Public Property DataIsReadOnly() As Boolean
        Get
            Return mblnDataIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            mblnDataIsReadOnly = value
        End Set
    End Property

End Class
