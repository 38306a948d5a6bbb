' Stand-in for the outside BSEEncryption library, which is not to be had: only the SymmCrypto
' class that Communication constructs, setting up the provider it names.
Imports System.Security.Cryptography

Public Class SymmCrypto
    Public Enum SymmProvEnum
        RC2
    End Enum

    Private lCryptoService As SymmetricAlgorithm

    Public Sub New(ByVal pProvider As SymmProvEnum)
        If pProvider = SymmProvEnum.RC2 Then
            lCryptoService = New RC2CryptoServiceProvider
        End If
    End Sub
End Class
