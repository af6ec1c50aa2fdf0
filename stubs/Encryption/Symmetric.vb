' Stand-in for the third-party "Encryption" library (Encryption.Symmetric and Encryption.Data) that
' frmLicence reads the stored licence key with. Only the members FenbeNix.Common calls; the work is
' handed on to System.Security.Cryptography.
Imports System.Security.Cryptography
Imports System.Text

Namespace Encryption

    ''' <summary>
    ''' Bytes with text and Base64 views.
    ''' </summary>
    Public Class Data

        Private mbytData As Byte() = New Byte() {}

        Public Sub New()
        End Sub

        Public Sub New(ByVal bytData As Byte())
            mbytData = If(bytData, New Byte() {})
        End Sub

        Public Property Bytes As Byte()
            Get
                Return mbytData
            End Get
            Set(ByVal value As Byte())
                mbytData = If(value, New Byte() {})
            End Set
        End Property

        ''' <summary>The bytes as UTF-8 text.</summary>
        Public Property Text As String
            Get
                Return Encoding.UTF8.GetString(mbytData)
            End Get
            Set(ByVal value As String)
                mbytData = Encoding.UTF8.GetBytes(If(value, ""))
            End Set
        End Property

        ''' <summary>The bytes as Base64 text.</summary>
        Public Property Base64 As String
            Get
                Return Convert.ToBase64String(mbytData)
            End Get
            Set(ByVal value As String)
                mbytData = Convert.FromBase64String(If(value, ""))
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Symmetric decryption with a chosen provider. The key is taken from Key's bytes (for Key.Text
    ''' the SHA-256 of its UTF-8 text), cut to the provider's key size; with
    ''' useDefaultInitializationVector the initialisation vector is all zero bytes.
    ''' </summary>
    Public Class Symmetric

        Public Enum Provider
            DES
            RC2
            Rijndael
            TripleDES
        End Enum

        Private ReadOnly mobjAlgorithm As SymmetricAlgorithm
        Private ReadOnly mobjKey As New Data

        Public Sub New(ByVal enuProvider As Provider, ByVal useDefaultInitializationVector As Boolean)
            Select Case enuProvider
                Case Provider.DES
                    mobjAlgorithm = New DESCryptoServiceProvider()
                Case Provider.RC2
                    mobjAlgorithm = New RC2CryptoServiceProvider()
                Case Provider.Rijndael
                    mobjAlgorithm = New RijndaelManaged()
                Case Else
                    mobjAlgorithm = New TripleDESCryptoServiceProvider()
            End Select
            If useDefaultInitializationVector Then
                mobjAlgorithm.IV = New Byte(mobjAlgorithm.BlockSize \ 8 - 1) {}
            End If
        End Sub

        ''' <summary>The key; set Key.Text before Decrypt.</summary>
        Public ReadOnly Property Key As Data
            Get
                Return mobjKey
            End Get
        End Property

        Public Function Decrypt(ByVal encryptedData As Data) As Data
            Dim bytKey(mobjAlgorithm.KeySize \ 8 - 1) As Byte
            Dim bytHash As Byte()
            Using objSha As SHA256 = SHA256.Create()
                bytHash = objSha.ComputeHash(mobjKey.Bytes)
            End Using
            Array.Copy(bytHash, bytKey, Math.Min(bytHash.Length, bytKey.Length))
            mobjAlgorithm.Key = bytKey
            Using objDecryptor As ICryptoTransform = mobjAlgorithm.CreateDecryptor()
                Dim bytIn As Byte() = encryptedData.Bytes
                Return New Data(objDecryptor.TransformFinalBlock(bytIn, 0, bytIn.Length))
            End Using
        End Function

    End Class

End Namespace
