' A Windows form that relays text lines between a remote server and a local client program. On
' load it starts a worker thread that connects to the remote address read from parameters and
' sends one encrypted login record. Only if the reply is accepted does it start two more threads:
' a listener that accepts one local client at a time and forwards its lines to the remote, and a
' loop that reads remote lines and writes them to the current local client. These threads share
' the streams, the current local socket and the flags lConnected, lRunLocal and lRunRemote. All
' screen changes go through Me.Invoke, and traffic and errors are written to per-day files when
' the matching checkbox is ticked.
Imports System.Net.Sockets
Imports System.Net
Imports System.IO
Imports BSEEncryption.SBCREncryption
Imports System.Threading

Public Class MFIML
    ''' <summary>
    ''' Created and started in StartListener, and stopped by the remote receive loop when the remote
    ''' connection is lost.
    ''' </summary>
    Dim lTCPCListner As TcpListener
    ''' <summary>
    ''' Replaced on every accept, so replies from the remote always go to the most recently accepted
    ''' local client.
    ''' </summary>
    Dim lTCPClientLocal As Socket
    Dim lThreadProcess As Thread
    Dim lRemoteThreadProcess As Thread
    ''' <summary>
    ''' Gates the accept loop and the local read loop. The remote loop sets it back to True on every
    ''' pass and clears it only in its error handling.
    ''' </summary>
    Dim lConnected As Boolean = True
    Dim lRunLocal As Boolean = False
    Dim lRunRemote As Boolean = False
    Dim lLocalWriteStream As StreamWriter
    Dim lLocalReadStream As StreamReader
    Dim lRemoteWriteStream As StreamWriter
    Dim lRemoteReadStream As StreamReader
    ''' <summary>
    ''' A single client created with the form and connected once. Nothing here reconnects it after a
    ''' failure.
    ''' </summary>
    Dim lTCPClientRemote As New TcpClient
    Dim lNetworkStreamLocal As NetworkStream
    Dim lNetworkStreamRemote As NetworkStream
    ''' <summary>
    ''' Set to a new random value for each accepted local client and appended to every line sent to
    ''' the remote.
    ''' </summary>
    Dim lNetWorkID As String = ""
    Dim lRandom As New Random
    ''' <summary>
    ''' Kept as a field and appended to only by ValidateIMLSettings, which runs once per connection
    ''' attempt.
    ''' </summary>
    Dim lClientMessage As New System.Text.StringBuilder
    Dim lRequestCode As String = "1900"
    ''' <summary>
    ''' Built in MFIML_Load and selected by UPDATE_ERRORLOG and UPDATE_MESSLOG.
    ''' </summary>
    Dim lErrorFile, lRemoteSendFile, lRemoteReceiveFile, lCTCLSendFile, lCTCLReceiveFile As String
    Dim lFile As New File
    Dim lServerIp, lServerPort, lMFIMLIP, lMFIMLPORT As String
    ''' <summary>
    ''' lERROR and lLOG are the pFileType selectors for FileWrite.
    ''' </summary>
    Dim lERROR As Integer = 1
    Dim lLOG As Integer = 2
    Dim lCommunication As New Communication
    Private lCompress As System.IO.Compression.GZipStream

    Delegate Sub MSGUPDATE()
    Delegate Sub STATUSUPDATE(ByVal lStatusMess As String, ByVal lColorCode As String)
    Delegate Sub NEWSFEEDUPDATE(ByVal lStatusMess As String, ByVal lColorCode As String)
    Delegate Sub ERRORLOG(ByVal lErrorMess As String)
    Delegate Sub MESSLOG(ByVal lMess As String, ByVal lFileType As Integer)
    Private Sub MFIML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lThreadProcess As Thread
        lbl_RemoteStatus.Visible = False
        Me.Location = New Point(0, 0)
        Me.Width = Me.Parent.Size.Width
        Me.WindowState = FormWindowState.Maximized
        ' Day, month and year are joined without padding, so day 5 of month 1 gives the digits
        ' "51" followed by the year.
        lErrorFile = "ErrorFile" & DateTime.Today.Day.ToString & DateTime.Today.Month.ToString & DateTime.Today.Year.ToString
        lRemoteSendFile = "ToRemoteSendFile" & DateTime.Today.Day.ToString & DateTime.Today.Month.ToString & DateTime.Today.Year.ToString
        lRemoteReceiveFile = "FromRemoteReceiveFile" & DateTime.Today.Day.ToString & DateTime.Today.Month.ToString & DateTime.Today.Year.ToString
        lCTCLSendFile = "ToCTCLSendFile" & DateTime.Today.Day.ToString & DateTime.Today.Month.ToString & DateTime.Today.Year.ToString
        lCTCLReceiveFile = "FromCTCLReceiveFile" & DateTime.Today.Day.ToString & DateTime.Today.Month.ToString & DateTime.Today.Year.ToString
        ' The comparison ignores case, so "y" or "Y" ticks both log boxes. Any other value leaves
        ' both unticked.
        If lFile.ReadParameters("DEFAULTLOG").ToUpper = "Y" Then
            chkbox_ErrLog.Checked = True
            chkBox_MessLog.Checked = True
        Else
            chkbox_ErrLog.Checked = False
            chkBox_MessLog.Checked = False
        End If
        ' The connection runs on a worker thread so the blocking Connect and the login read do not
        ' hold up the form.
        lThreadProcess = New Thread(AddressOf RemoteConnect)
        lThreadProcess.Start()
    End Sub

    Private Sub RemoteConnect()
        Try
            Dim lThreadProcess As Thread
            Dim lThread As Thread
            lServerIp = lFile.ReadParameters("REMOTESERVERIP")
            lServerPort = lFile.ReadParameters("REMOTESERVERPORT")
            ' A failed connection raises SocketException, which the Catch below turns into red
            ' status messages and an error log entry.
            lTCPClientRemote.Connect(lServerIp, CInt(lServerPort))
            If lTCPClientRemote.Connected Then
                ' The remote receive loop runs, and local messages are forwarded, only while
                ' lRunRemote is True.
                lRunRemote = True
                lNetworkStreamRemote = lTCPClientRemote.GetStream
                lRemoteReadStream = New StreamReader(lNetworkStreamRemote)
                lRemoteWriteStream = New StreamWriter(lNetworkStreamRemote)
                ' The login reply is read synchronously on the remote stream, so this must finish
                ' before the receive thread starts reading the same stream.
                If Not ValidateIMLSettings() Then
                    lTCPClientRemote.Close()
                    Exit Sub
                End If
                ' The local listener opens only after the remote accepts the login, so local
                ' clients can never connect while there is no remote session.
                lThread = New Thread(AddressOf StartListener)
                lThread.Start()
                lThreadProcess = New Thread(AddressOf ProcessReceiveMessageFormRemote)
                lThreadProcess.Start()
            Else
                UpdateStatusMess("Unable to Connect Remote Machine", "2")
                FileWrite(lERROR, "Unable to Connect Remote Machine", Nothing)
            End If
        Catch ex As SocketException
            UpdateStatusMess("Connectivity Is Not Available For Remote" & vbNewLine & "Server, Check the Connectivity And Restart IML", "2")
            UpdateCTCLStatusMess("Connectivity For CTCL Will Be Not Available " & vbNewLine & "Due To Unavailability Of Remote Server", "2")
            FileWrite(lERROR, ex.Message, Nothing)
        End Try
    End Sub

#Region "Common Methods"
    ''' <summary>
    ''' pFileKind matters only for lLOG, where it picks one of four traffic files in UPDATE_MESSLOG.
    ''' Passing Nothing yields 0. The delegate Invoke runs synchronously on the caller's thread.
    ''' </summary>
    Private Sub FileWrite(ByVal pFileType As Integer, ByVal pMessage As String, ByVal pFileKind As Integer)
        Select Case pFileType
            Case lERROR : If chkbox_ErrLog.Checked Then
                    Dim lTemp As New ERRORLOG(AddressOf UPDATE_ERRORLOG)
                    lTemp.Invoke(pMessage)
                End If
            Case lLOG : If chkBox_MessLog.Checked Then
                    Dim lTemp As New MESSLOG(AddressOf UPDATE_MESSLOG)
                    lTemp.Invoke(pMessage, pFileKind)
                End If
        End Select
    End Sub
    'Function is used for Validating the IML Settings For Remote Login
    Private Function ValidateIMLSettings() As Boolean
        Try
            ' The record has fixed-width fields: 10 + 10 + 25 + 30 + 1 + 5 = 81 characters.
            ' PadRight never truncates, so a value longer than its width shifts every later field.
            lClientMessage.Append(lRequestCode.PadRight(10, " "))
            lClientMessage.Append(lFile.ReadParameters("MEMBERID").Trim.PadRight(10, " "))
            lClientMessage.Append(lFile.ReadParameters("LOGINID").Trim.PadRight(25, " "))
            lClientMessage.Append(lFile.ReadParameters("STARMFID").Trim.PadRight(30, " "))
            ' PadRight(1) only supplies a space when DATAHEADER is empty. A longer value is sent
            ' whole.
            lClientMessage.Append(lFile.ReadParameters("DATAHEADER").Trim.ToUpper.PadRight(1, " "))
            lClientMessage.Append("1.0  ")  'Version Id for Remote Validation
            lRemoteWriteStream.WriteLine(lCommunication.Encryption(lClientMessage.ToString))
            lRemoteWriteStream.Flush()
            FileWrite(lLOG, lClientMessage.ToString, 2)
            ' If the remote closes instead of replying, ReadLine returns Nothing, and the call on
            ' it throws. The Catch then logs the error and returns False.
            Dim lClientAccept As String = lCommunication.Decryption(lRemoteReadStream.ReadLine().ToString)
            FileWrite(lLOG, lClientAccept, 3)
            ' The first four characters of the decrypted reply decide acceptance, and the rest is
            ' shown as the status text. A reply not starting with "1901", or a missing or short
            ' reply, returns False, and that stops the listener and receive thread from starting.
            If lClientAccept.Substring(0, 4) = "1901" Then
                UpdateStatusMess(lClientAccept.Substring(4, lClientAccept.Length - 4), "1")
            Else
                UpdateStatusMess(lClientAccept.Substring(4, lClientAccept.Length - 4), "2")
                UpdateCTCLStatusMess("Connectivity For CTCL Will Be Not Available " & vbNewLine & "Due To Unavailability Of Remote Server", "2")
                Return False
            End If
        Catch ex As Exception
            FileWrite(lERROR, ex.Message, Nothing)
            Return False
        End Try
        Return True
    End Function
    'This function is used for Processing the messages which is recieved from Remote server
    Private Sub ProcessReceiveMessageFormRemote()
        ' Runs on its own thread until lRunRemote is cleared or the error handling clears
        ' lConnected.
        Dim lServerData As String = ""
        Dim lScrip() As String
        While lRunRemote
            Try
                ' Resetting this on each pass means only an exception within the current pass can
                ' end the loop.
                lConnected = True
                lServerData = lRemoteReadStream.ReadLine
                ' Nothing means the remote closed the connection. Closing this end makes the next
                ' read fail, and the Catch below then reports the remote as disconnected.
                If lServerData Is Nothing Then
                    lTCPClientRemote.Close()
                End If
                lServerData = lCommunication.DeCompression(lServerData)
                If lServerData <> Nothing Then
                    FileWrite(lLOG, lServerData, 3)
                    ' For example, "1500|Market open" splits into "1500" and "Market open". The
                    ' news label then shows "Market open", and the whole line is still sent to the
                    ' local client.
                    lScrip = lServerData.Split("|")
                    If lScrip(0) = "1500" And lScrip.Length > 1 Then
                        UpdateNEWSFeed(lScrip(1), "2")
                    End If
                    SendToCTCL(lServerData)
                    ' The on-screen counter rises once for each non-empty remote message, whether
                    ' or not a local client received it.
                    UpdateRecordCount()
                End If
            Catch ex As Exception
                Try
                    ' Stopping the listener makes a blocked AcceptSocket in StartListener throw,
                    ' which wakes the accept loop so it can see lConnected.
                    If Not lTCPClientRemote.Connected Then
                        lTCPCListner.Stop()
                        UpdateStatusMess("Disconnected from Remote Machine" & vbNewLine & "Check the Connectivity And Restart IML", "2")
                        ' Setting lConnected False ends this receive loop and the accept loop in
                        ' StartListener.
                        lConnected = False
                    End If
                Catch ex1 As Exception
                    lConnected = False
                    FileWrite(lERROR, "01:-" & ex.ToString, Nothing)
                End Try
                Try
                    ' If no local client has ever connected, lTCPClientLocal is Nothing, and this
                    ' throws NullReferenceException. That handler stops the listener and ends the
                    ' loop even while the remote is still connected.
                    If lTCPClientLocal.Connected Then
                        lTCPClientLocal.Close()
                        UpdateCTCLStatusMess("Disconnected to CTCL.", "2")
                    Else
                        UpdateCTCLStatusMess("Disconnected to CTCL.", "2")
                    End If
                Catch ex1 As NullReferenceException
                    lTCPCListner.Stop()
                    UpdateCTCLStatusMess("Connectivity For CTCL Will Be Not Available " & vbNewLine & "Due To Unavailability Of Remote Server", "2")
                    FileWrite(lERROR, "02:-" & ex.ToString, Nothing)
                    lConnected = False
                End Try
                FileWrite(lERROR, "03:-" & ex.ToString, Nothing)
                ' When the remote is still connected and a local client existed, lConnected stays
                ' True and the loop keeps reading from the remote.
                If lConnected = False Then
                    Exit Sub
                End If
            End Try
        End While
    End Sub
#End Region
#Region "Local Machine"
    'This function is used for Starting Listeners for the IML Port
    Private Sub StartListener()
        Try
            ' IPAddress.Parse accepts only a literal address. A bad address or port is caught by
            ' the outer Catch, which logs it and starts no listener.
            lMFIMLIP = lFile.ReadParameters("MFIMLIP")
            lMFIMLPORT = lFile.ReadParameters("MFIMLPORT")
            Dim lTempEndPoint As New IPEndPoint(IPAddress.Parse(lMFIMLIP), CInt(lMFIMLPORT))
            lTCPCListner = New TcpListener(lTempEndPoint)
            lTCPCListner.Start()

            While lConnected
                Try
                    ' Blocks until a client connects. Because ReceiveFromLocal runs on this same
                    ' thread, the next client is accepted only after the current one is dropped.
                    lTCPClientLocal = lTCPCListner.AcceptSocket()
                    lTCPClientLocal.NoDelay = True
                    UpdateCTCLStatusMess("Connected to CTCL.", "1")
                    lRunLocal = True
                    lNetworkStreamLocal = New NetworkStream(lTCPClientLocal)
                    lLocalReadStream = New StreamReader(lNetworkStreamLocal)
                    lLocalWriteStream = New StreamWriter(lNetworkStreamLocal)
                    ' Random.Next(1000, 2000) returns 1000 through 1999, so the ID is always four
                    ' digits before padding.
                    lNetWorkID = lRandom.Next(1000, 2000).ToString
                    ReceiveFromLocal()
                Catch ex As Exception
                    UpdateCTCLStatusMess("Disconnected to CTCL.", "2")
                End Try
            End While
        Catch ex As Exception
            FileWrite(lERROR, ex.Message, Nothing)
        End Try
    End Sub
    'Function is used for Sending Message to the remote server
    Private Sub ProcessSendMessageForRemote(ByVal pClientData As Object)
        ' While lRunRemote is False the message is not sent anywhere.
        If lRunRemote Then
            ' Runs on the local read thread, which is the only writer to the remote stream once
            ' login is done.
            PushData(CType(pClientData, String))
        Else

        End If
    End Sub
    'Function is used for Recieving messages from Local Machine(CTCL)
    Private Sub ReceiveFromLocal()
        Try
            Dim lClientData As String = ""
            While lConnected And lRunLocal
                ' ReadLine removes the line ending and returns Nothing once the client closes.
                lClientData = lLocalReadStream.ReadLine
                ' Both sides of Or are evaluated. An empty line, or Nothing when the client has
                ' closed, takes the Else branch and drops the client, while a line of spaces is
                ' still forwarded.
                If lClientData <> Nothing Or Trim(lClientData) <> "" Then
                    FileWrite(lLOG, lClientData, 1)
                    ProcessSendMessageForRemote(lClientData)
                Else
                    lRunLocal = False
                    Try
                        If lTCPClientLocal.Connected Then
                            lTCPClientLocal.Close()
                            UpdateCTCLStatusMess("Disconnected to CTCL Due to Nothing Data Receiving", "2")
                            FileWrite(lERROR, "04:-" & "Disconnected to CTCL Due to Nothing Data Receiving", Nothing)
                        Else
                            UpdateCTCLStatusMess("Disconnected to CTCL Due to Nothing Data Receiving", "2")
                            FileWrite(lERROR, "05:-" & "Disconnected to CTCL Due to Nothing Data Receiving", Nothing)
                        End If
                    Catch ex As Exception
                        FileWrite(lERROR, "06:-" & ex.ToString, Nothing)
                    End Try
                End If
            End While
        Catch ex As Exception
            ' Any read failure drops the current client. Control then returns to the accept loop
            ' in StartListener.
            lRunLocal = False
            Try
                If lTCPClientLocal.Connected Then
                    lTCPClientLocal.Close()
                    UpdateCTCLStatusMess("Disconnected to CTCL.", "2")
                    FileWrite(lERROR, "07:-" & "Disconnected to CTCL", Nothing)
                Else
                    UpdateCTCLStatusMess("Disconnected to CTCL.", "2")
                    FileWrite(lERROR, "08:-" & "Disconnected to CTCL", Nothing)
                End If
            Catch ex1 As Exception
                FileWrite(lERROR, "09:-" & ex1.ToString, Nothing)
            End Try
            FileWrite(lERROR, "10:-" & ex.Message, Nothing)
        End Try
    End Sub
#End Region
#Region "Remote Server"
    'Function is used for Sending message to Remote server
    Private Sub PushData(ByVal pClientData As String)
        Dim lClientMessage As String = ""
        Dim lData As String
        ' InStr is 1-based, so subtracting 1 gives the length of the text before the first CR LF.
        ' Lines from ReadLine normally contain none.
        If InStr(pClientData, vbNewLine) > 0 Then
            lData = pClientData.Substring(0, InStr(pClientData, vbNewLine) - 1)
        Else
            lData = pClientData
        End If
        ' Example: "ABC" with lNetWorkID "1234" becomes "ABC" + "1234 " + "1.0  " = "ABC1234 1.0
        ' ".
        lData = lData + lNetWorkID.PadRight(5) & "1.0  "
        '***********For pushing the data to the Remote Server*************
        lRemoteWriteStream.WriteLine(lCommunication.Compression(lData))
        lRemoteWriteStream.Flush()
        FileWrite(lLOG, lData, 2)
    End Sub
    'Function is used for Sending message to Local machine(CTCL)
    Private Sub SendToCTCL(ByVal pClientData As Object)
        ' Until the first CTCL connects there is no stream, and the message goes to no CTCL.
        If lLocalWriteStream Is Nothing Then
            Exit Sub
        End If
        ' Runs on the remote receive thread. If the local client has gone, the write throws, and
        ' the remote loop's error handling deals with it.
        lLocalWriteStream.WriteLine(pClientData)
        lLocalWriteStream.Flush()
        FileWrite(lLOG, CStr(pClientData), 4)
    End Sub
#End Region
#Region "Screen Updation Methods"
    Public Sub UpdateRecordCount()
        ' Me.Invoke runs lblUpdate on the UI thread and blocks the calling worker until it
        ' finishes.
        Me.Invoke(New MSGUPDATE(AddressOf lblUpdate))
    End Sub

    Public Sub lblUpdate()
        ' The counter is kept only in the label text and parsed back on each update.
        If Len(lbl_cnt.Text) > 0 Then
            lbl_cnt.Text = CStr(Integer.Parse(lbl_cnt.Text) + 1)
        Else
            lbl_cnt.Text = "1"
        End If
    End Sub

    Public Sub UPDATE_ERRORLOG(ByVal lErrorMessage As String)
        lFile.WriteInFile(lErrorFile, lErrorMessage)
    End Sub

    ''' <summary>
    ''' Kinds: 1 = received from the local client, 2 = sent to the remote, 3 = received from the
    ''' remote, 4 = sent to the local client. Any other value, including 0, writes nothing.
    ''' </summary>
    Public Sub UPDATE_MESSLOG(ByVal lMess As String, ByVal lFileType As Integer)
        If lFileType = 1 Then
            lFile.WriteInFile(lCTCLReceiveFile, lMess)
        ElseIf lFileType = 2 Then
            lFile.WriteInFile(lRemoteSendFile, lMess)
        ElseIf lFileType = 3 Then
            lFile.WriteInFile(lRemoteReceiveFile, lMess)
        ElseIf lFileType = 4 Then
            lFile.WriteInFile(lCTCLSendFile, lMess)
        End If
    End Sub

    Public Sub UpdateStatusMess(ByVal lStatusMess As String, ByVal lColorCode As String)
        ' The string array is spread over the delegate's two parameters when it runs on the UI
        ' thread.
        Me.Invoke(New STATUSUPDATE(AddressOf lblStatusMessUpdate), New String() {lStatusMess, lColorCode})
    End Sub

    Public Sub UpdateNEWSFeed(ByVal lStatusMess As String, ByVal lColorCode As String)
        Me.Invoke(New NEWSFEEDUPDATE(AddressOf lblNEWSFeedUpdate), New String() {lStatusMess, lColorCode})
    End Sub

    Public Sub lblNEWSFeedUpdate(ByVal lStatusMess As String, ByVal lColorCode As String)
        lblNewsFeed.Visible = True
        lblNewsFeed.Text = "NEWS : " & lStatusMess
        ' Across all callers, "1" marks a good state and is shown in blue. Every other code is
        ' shown in red.
        If lColorCode = "1" Then
            lblNewsFeed.ForeColor = Color.Blue
        Else
            lblNewsFeed.ForeColor = Color.Red
        End If
    End Sub
    Public Sub lblStatusMessUpdate(ByVal lStatusMess As String, ByVal lColorCode As String)
        lbl_RemoteStatus.Visible = True
        lbl_RemoteStatus.Text = "Remote Server Status : " & lStatusMess
        If lColorCode = "1" Then
            lbl_RemoteStatus.ForeColor = Color.Blue
        Else
            lbl_RemoteStatus.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Shares the STATUSUPDATE delegate type with UpdateStatusMess but targets the local client's
    ''' status label.
    ''' </summary>
    Public Sub UpdateCTCLStatusMess(ByVal lStatusMess As String, ByVal lColorCode As String)
        Me.Invoke(New STATUSUPDATE(AddressOf lblCTCLStatusMessUpdate), New String() {lStatusMess, lColorCode})
    End Sub

    Public Sub lblCTCLStatusMessUpdate(ByVal lStatusMess As String, ByVal lColorCode As String)
        lbl_CTCLStatus.Visible = True
        lbl_CTCLStatus.Text = "CTCL Status : " & lStatusMess
        If lColorCode = "1" Then
            lbl_CTCLStatus.ForeColor = Color.Blue
        Else
            lbl_CTCLStatus.ForeColor = Color.Red
        End If
    End Sub
#End Region
End Class
