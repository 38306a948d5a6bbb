' Appends lines to text files and looks up key=value settings in Settings.ini. Both methods
' swallow every exception, so callers never see I/O errors.
Imports System.IO

Public Class File
    Public Const FILE_PARAMETERS As String = "Settings.ini"

    Public Sub WriteInFile(ByVal pFName As String, ByVal pMessage As String)
        Try
            ' Append mode creates the file if it is missing. FileShare.ReadWrite lets other
            ' readers and writers keep the file open at the same time.
            Dim lfilestream As FileStream = System.IO.File.Open(pFName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            Dim lstwriter As New StreamWriter(lfilestream)
            lstwriter.WriteLine(pMessage)
            lstwriter.Flush()
            lstwriter.Close()
            lfilestream.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Function ReadParameters(ByVal lReqOption As String) As String
        Dim sr As StreamReader = Nothing
        Dim sLine As String
        Dim sArray() As String
        Dim lreturn As String = ""
        Try
            ' The relative name resolves against the process's current directory.
            sr = New StreamReader(FILE_PARAMETERS)

            'Read the first line of text
            sLine = sr.ReadLine()

            'Continue to read until you reach end of file
            Do While Not sLine Is Nothing
                ' A line with no "=" or with more than one "=" does not split into exactly two
                ' parts and is skipped, so a value that contains "=" is never found. Keys match
                ' after trimming and ignoring case, and the first match wins. For example, "
                ' dataheader = y " returns "y".
                sArray = sLine.Split("=")
                If sArray.Length = 2 Then
                    Dim lSubPara As String
                    lSubPara = UCase(Trim(sArray(0)))
                    If lSubPara = UCase(Trim(lReqOption)) Then
                        lreturn = Trim(sArray(1))
                        Exit Do
                    End If
                End If
                sLine = sr.ReadLine()
            Loop
            ' If opening or reading throws, this assignment is skipped and the function returns
            ' Nothing instead of "".
            ReadParameters = lreturn
        Catch ex As Exception
        Finally
            If Not sr Is Nothing Then
                sr.Close()
            End If
        End Try
    End Function

End Class
