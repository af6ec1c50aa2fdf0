Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Imported by some files; none of its members are used by this library.
    ''' </summary>
    Public Module ssUtilities
    End Module

End Namespace
