''' <summary>
''' Values shared by the Taltavel classes.
''' </summary>
Public Class clsTaltavelCommon

    ''' <summary>
    ''' Key with which ssStrings.ssNetEncrypt hides passwords handed to other programs
    ''' (ssDatabaseServices.GetSaPassword). The maker's key is not part of this source.
    ''' </summary>
    Public Shared gstrFenbeNixEncryptionKey As String = "<FENBENIX_ENCRYPTION_KEY>"

End Class
