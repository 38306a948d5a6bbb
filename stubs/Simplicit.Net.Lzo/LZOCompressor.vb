' Stand-in for the outside Simplicit.Net.Lzo library: LZOCompressor hands the LZO1X work on to
' Debian's LZO library (liblzo2.so.2). Compress puts the original length, 4 bytes, ahead of the
' LZO data so that Decompress gives back the exact bytes.
Imports System.Runtime.InteropServices

Public Class LZOCompressor
    <DllImport("liblzo2.so.2")> _
    Private Shared Function lzo1x_1_compress(ByVal pSource As Byte(), ByVal pSourceLength As IntPtr, ByVal pTarget As Byte(), ByRef pTargetLength As IntPtr, ByVal pWorkMemory As Byte()) As Integer
    End Function

    <DllImport("liblzo2.so.2")> _
    Private Shared Function lzo1x_decompress_safe(ByVal pSource As Byte(), ByVal pSourceLength As IntPtr, ByVal pTarget As Byte(), ByRef pTargetLength As IntPtr, ByVal pWorkMemory As Byte()) As Integer
    End Function

    Public Function Compress(ByVal pData As Byte()) As Byte()
        ' LZO1X-1 needs 16384 pointers of work memory, and its output can grow past the input.
        Dim lTarget(pData.Length + pData.Length \ 16 + 67) As Byte
        Dim lLength As IntPtr
        If lzo1x_1_compress(pData, New IntPtr(pData.Length), lTarget, lLength, New Byte(16384 * IntPtr.Size) {}) <> 0 Then
            Throw New InvalidOperationException("LZO compression failed")
        End If
        Dim lResult(lLength.ToInt32 + 3) As Byte
        BitConverter.GetBytes(pData.Length).CopyTo(lResult, 0)
        Array.Copy(lTarget, 0, lResult, 4, lLength.ToInt32)
        Return lResult
    End Function

    Public Function Decompress(ByVal pData As Byte()) As Byte()
        Dim lResult(BitConverter.ToInt32(pData, 0) - 1) As Byte
        Dim lLength As New IntPtr(lResult.Length)
        Dim lSource(pData.Length - 5) As Byte
        Array.Copy(pData, 4, lSource, 0, lSource.Length)
        If lzo1x_decompress_safe(lSource, New IntPtr(lSource.Length), lResult, lLength, Nothing) <> 0 Or lLength.ToInt32 <> lResult.Length Then
            Throw New InvalidOperationException("LZO data is not valid")
        End If
        Return lResult
    End Function
End Class
