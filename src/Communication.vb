' Optionally packs outgoing message text into LZO-compressed Base64 and unpacks incoming text the
' same way. Whether this happens is decided by the DATAHEADER setting, which File reads from disk
' on every call. Encryption and Decryption return their input as is.
Imports System
Imports BSEEncryption

Public Class Communication
    Dim lFile As New File
    Dim lEncryption As SymmCrypto = New SymmCrypto(SymmCrypto.SymmProvEnum.RC2)
    Public Function Compression(ByVal pMessage As String) As String
        ' The setting is reread on each call. Only "Y", in any case, turns compression on. A
        ' missing key or settings file gives an empty or Nothing value, and UCase of either is not
        ' "Y", so the text passes through unchanged.
        If UCase(lFile.ReadParameters("DATAHEADER")) = "Y" Then
            Dim lCompressor As Simplicit.Net.Lzo.LZOCompressor = New Simplicit.Net.Lzo.LZOCompressor()
            ' The text becomes bytes in the system default code page, and Base64 keeps the
            ' compressed bytes printable. DeCompression must use the same code page to get the
            ' text back.
            Dim lCompressed As Byte() = lCompressor.Compress(System.Text.Encoding.Default.GetBytes(pMessage))
            Return Convert.ToBase64String(lCompressed)
        Else
            Return pMessage
        End If
    End Function

    Public Function DeCompression(ByVal pMessage As String) As String
        If UCase(lFile.ReadParameters("DATAHEADER")) = "Y" Then
            Dim lCompressor As Simplicit.Net.Lzo.LZOCompressor = New Simplicit.Net.Lzo.LZOCompressor()
            ' When the setting is "Y", the input must be Base64 from Compression, because
            ' FromBase64String throws on anything else.
            Return Text.Encoding.Default.GetString(lCompressor.Decompress(Convert.FromBase64String(pMessage)))
        Else
            Return pMessage
        End If
    End Function

    Public Function Encryption(ByVal pMessage As String) As String
        Return pMessage
    End Function

    Public Function Decryption(ByVal pMessage As String) As String
        Return pMessage
    End Function
   
End Class
