''' <summary>
''' Collects an error's code, texts, debug output and dialog branding through plain properties, then
''' either shows them in a modal frmError dialog or passes the debug text to a shared log-file
''' writer. Each property only stores its value, with no checks on set. ShowMessage and
''' WriteDebugFile read the fields when they are called, so callers must set the properties first.
''' Later changes do not reach a dialog already shown or a file already written.
''' </summary>
Public Class clsErrorMessage

#Region "Member variables"

    ''' <summary>
    ''' Error number shown in the dialog's intro sentence, where it appears in decimal.
    ''' </summary>
    Private mlngCode As Long
    Private mstrIntro As String
    Private mstrDetails As String
    Private mstrDebugFile As String
    Private mstrDebugText As String
    Private mblnIsOurs As Boolean
    Private mstrFormCaption As String
    Private mstrFormAppName As String
    Private mstrFormAppBuild As String
    Private mblnMelvizaLogoVisible As Boolean
    Private mblnFenbenixLogoVisible As Boolean


#End Region

#Region "Method and function definitions"

    Public Sub ShowMessage()

        Dim frmM As frmError

        ' Each call creates a new form, so repeated calls show separate dialogs with whatever the
        ' fields hold at that moment.
        frmM = New frmError

        'Fill the message box with stuff
        With frmM

            'Give the form an appropriate caption
            .FormCaption = mstrFormCaption
            .FormAppName = mstrFormAppName
            .FormAppBuild = mstrFormAppBuild
            .MelvizaLogoVisible = Me.MelvizaLogoVisible
            .FenbeNixLogoVisible = Me.FenbenixLogoVisible
            ' Joins the code and application name into one sentence. For example, Code 42 and
            ' FormAppName "Editor" give "Error number 42 has occurred in Editor". If FormAppName
            ' is Nothing, the sentence simply ends after "in".
            .lblIntro.Text = "Error number " & mlngCode & " has occurred in " & mstrFormAppName
            .txtIntro.Text = mstrIntro
            .txtDetails.Text = mstrDetails

            ' ShowDialog blocks until the user closes the form. A form closed this way is hidden
            ' rather than disposed, so Dispose must follow.
            .ShowDialog()

        End With

        frmM.Dispose()
        frmM = Nothing

    End Sub
    Public Sub LogMessage()
    End Sub
    Public Sub WriteDebugFile()
        ' Passes the stored path and text unchanged to the shared writer, so both should be set
        ' beforehand.
        FenbeNix.Net.ssLogFiles.WriteToFile(mstrDebugFile, mstrDebugText)
    End Sub
    Public Property Code() As Long
        Get
            Return mlngCode
        End Get
        Set(ByVal Value As Long)
            mlngCode = Value
        End Set
    End Property
    Public Property Intro() As String
        Get
            Return mstrIntro
        End Get
        Set(ByVal Value As String)
            mstrIntro = Value
        End Set
    End Property
    Public Property Details() As String
        Get
            Return mstrDetails
        End Get
        Set(ByVal Value As String)
            mstrDetails = Value
        End Set
    End Property
    Public Property DebugFile() As String
        Get
            Return mstrDebugFile
        End Get
        Set(ByVal Value As String)
            mstrDebugFile = Value
        End Set
    End Property
    Public Property DebugText() As String
        Get
            Return mstrDebugText
        End Get
        Set(ByVal Value As String)
            mstrDebugText = Value
        End Set
    End Property
    Public Property IsOurs() As Boolean
        Get
            Return mblnIsOurs
        End Get
        Set(ByVal Value As Boolean)
            mblnIsOurs = Value
        End Set
    End Property
    Public Property FormCaption() As String
        Get
            Return mstrFormCaption
        End Get
        Set(ByVal Value As String)
            mstrFormCaption = Value
        End Set
    End Property
    Public Property FormAppName() As String
        Get
            Return mstrFormAppName
        End Get
        Set(ByVal Value As String)
            mstrFormAppName = Value
        End Set
    End Property
    Public Property FormAppBuild() As String
        Get
            Return mstrFormAppBuild
        End Get
        Set(ByVal Value As String)
            mstrFormAppBuild = Value
        End Set
    End Property
    Public Property MelvizaLogoVisible() As Boolean
        Get
            Return mblnMelvizaLogoVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnMelvizaLogoVisible = Value
        End Set
    End Property
    Public Property FenbenixLogoVisible() As Boolean
        Get
            Return mblnFenbenixLogoVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnFenbenixLogoVisible = Value
        End Set
    End Property


#End Region

End Class
