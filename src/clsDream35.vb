''' <summary>
''' Wraps DrmExt.dll for V3.5 of Dream (DreamVersion 305). The library's interface for the calls
''' clsDreamExternalConnection makes is the one of V3.4, so this class takes all of its ss methods
''' from clsDream34.
''' </summary>
Public Class clsDream35
    Inherits clsDream34

    ' This is the DRMEXTDLL.DLL interface to V3.5 of Dream
    '//////////////////////////////////////////////////////

End Class
