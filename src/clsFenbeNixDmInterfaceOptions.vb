''' <summary>
''' Document-manager interface options, held process-wide as clsFenbeNixCommonGlobals.gcDMIO.
''' Nothing in this library reads members of it yet.
''' </summary>
Public Class clsFenbeNixDmInterfaceOptions
End Class
