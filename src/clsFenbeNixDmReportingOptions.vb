''' <summary>
''' Document-manager reporting options, held process-wide as clsFenbeNixCommonGlobals.gcDMRO.
''' Nothing in this library reads members of it yet.
''' </summary>
Public Class clsFenbeNixDmReportingOptions
End Class
