Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Unqualified database helpers for callers that import FenbeNix.Net. Each member hands
    ''' over to the class FenbeNix.Common.ssDatabaseServices, which does the work.
    ''' </summary>
    Public Module ssDatabaseServices

        ''' <summary>
        ''' Each member names the class as Global.FenbeNix.Common.ssDatabaseServices because, inside
        ''' namespace FenbeNix.Net, a bare ssDatabaseServices resolves to this module itself, and
        ''' the call would recurse instead of handing over.
        ''' </summary>
        Public Function ssFieldExists(ByVal dl As Global.FenbeNix.Common.clsDatabaseLogon,
                                      ByVal strTableName As String,
                                      ByVal strFieldName As String) As Boolean
            Return Global.FenbeNix.Common.ssDatabaseServices.ssFieldExists(dl, strTableName, strFieldName)
        End Function

        Public Function ssLookupInteger(ByVal dl As Global.FenbeNix.Common.clsDatabaseLogon,
                                        ByRef strError As String,
                                        ByVal strQuery As String,
                                        Optional ByVal strConnectOtherDB As String = "") As Integer
            Return Global.FenbeNix.Common.ssDatabaseServices.ssLookupInteger(dl, strError, strQuery, strConnectOtherDB)
        End Function

        ''' <summary>
        ''' Callers that leave out intTimeout always pass 30 on, whatever default the shared class
        ''' itself declares.
        ''' </summary>
        Public Function ssExecuteScript(ByVal dl As Global.FenbeNix.Common.clsDatabaseLogon,
                                        ByRef strError As String,
                                        ByVal strQuery As String,
                                        Optional ByVal intTimeout As Integer = 30) As Integer
            Return Global.FenbeNix.Common.ssDatabaseServices.ssExecuteScript(dl, strError, strQuery, intTimeout)
        End Function

    End Module

End Namespace
