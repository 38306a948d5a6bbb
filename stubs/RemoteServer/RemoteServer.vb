' Stand-in for the remote server that MFIML logs in to, which is not to be had. It listens on
' 127.0.0.1 at the port given on its command line, answers MFIML's login record, then prints
' each line MFIML sends and sends each line typed on this console.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Simplicit.Net.Lzo

Module RemoteServer
    Dim lReader As StreamReader
    Dim lDataHeader As Boolean
    Dim lCompressor As New LZOCompressor

    Sub Main(ByVal pArguments() As String)
        Dim lListener As New TcpListener(IPAddress.Loopback, CInt(pArguments(0)))
        lListener.Start()
        Console.WriteLine("Remote server stand-in listening on 127.0.0.1:" & pArguments(0))
        Dim lStream As NetworkStream = lListener.AcceptTcpClient().GetStream()
        lReader = New StreamReader(lStream)
        Dim lWriter As New StreamWriter(lStream)
        ' The login record: request code 10, member id 10, login id 25, StAR MF id 30, the
        ' data-header flag 1 and the version 5.
        Dim lLogin As String = lReader.ReadLine().PadRight(81)
        Console.WriteLine("Login: " & lLogin)
        lDataHeader = lLogin.Substring(75, 1) = "Y"
        If lLogin.Substring(10, 10).Trim = "" Or lLogin.Substring(20, 25).Trim = "" Then
            lWriter.WriteLine("1902Member Id And Login Id Are Required")
            lWriter.Flush()
            Return
        End If
        lWriter.WriteLine("1901Logged In As " & lLogin.Substring(20, 25).Trim)
        lWriter.Flush()
        Dim lThread As New Thread(AddressOf ReceiveFromMFIML)
        lThread.IsBackground = True
        lThread.Start()
        Dim lLine As String = Console.ReadLine()
        Do While lLine IsNot Nothing
            If lDataHeader Then
                lLine = Convert.ToBase64String(lCompressor.Compress(Encoding.Default.GetBytes(lLine)))
            End If
            lWriter.WriteLine(lLine)
            lWriter.Flush()
            lLine = Console.ReadLine()
        Loop
    End Sub

    Private Sub ReceiveFromMFIML()
        Dim lLine As String = lReader.ReadLine()
        Do While lLine IsNot Nothing
            If lDataHeader Then
                lLine = Encoding.Default.GetString(lCompressor.Decompress(Convert.FromBase64String(lLine)))
            End If
            Console.WriteLine("From MFIML: " & lLine)
            lLine = lReader.ReadLine()
        Loop
        Console.WriteLine("MFIML disconnected")
    End Sub
End Module
