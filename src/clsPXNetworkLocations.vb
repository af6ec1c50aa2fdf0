''' <summary>
''' Network locations of the PX programs, held process-wide as clsFenbeNixCommonGlobals.gcPXNL.
''' Nothing in this library reads members of it yet.
''' </summary>
Public Class clsPXNetworkLocations
End Class
