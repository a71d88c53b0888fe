Imports System.Net
Imports System.IO

''' <summary>
''' Downloads files with WebClient, reporting progress through varStatusDown and an optional label.
''' </summary>
Public Class cDown
    Public varStatusDown As String '--Status do down

    Private WithEvents httpClient As WebClient
    Dim varDownCompleto As Boolean = False
    Dim varBaixando As Boolean = False
    Dim varArquivo As String '--Nome do arquivo
    Dim lblStatus As Label = Nothing 'var para setar o valor do label lblstatus do frmLoad

    ''' <summary>
    ''' Starts an asynchronous download and waits for it on the calling thread. Returns False and
    ''' deletes the destination when a 10-second window passes with no progress or the file ends up
    ''' empty.
    ''' </summary>
    Function Web_Down(varArquivoDown As String, varArquivoDestino As String, Optional ByRef vlblStatus As Label = Nothing) As Boolean
        lblStatus = vlblStatus
        Dim varRetVal As Boolean = False

        varArquivo = varArquivoDestino
        ' Keeps the text after the last backslash, e.g. "C:\a\b\f.zip" gives "f.zip" and the
        ' directory "C:\a\b\".
        Do While InStr(varArquivo, "\") <> 0
            varArquivo = Mid(varArquivo, InStr(varArquivo, "\") + 1)
        Loop

        httpClient = New WebClient

        AddHandler httpClient.DownloadFileCompleted, AddressOf Downloaded

        varDownCompleto = False

        '--Cria Dir
        cFile.MKDirSub(cFormat.Left(varArquivoDestino, varArquivoDestino.Length - varArquivo.Length), False)

        ' Faz download
        httpClient.DownloadFileAsync(New Uri(varArquivoDown), varArquivoDestino)

        '--Salva log
        cFile.GravaTXT(Funcoes.App_Path() + "/Update.txt", "Fazendo down...", False, False)

        Dim varTime As Date = TimeOfDay
        Do
            If varBaixando = False Then
                varStatusDown = "Sem conexão ... " & DateDiff(DateInterval.Second, varTime, TimeOfDay)
                Application.DoEvents()
            End If
            ' WebClient raises its events through the form's message loop. Without pumping
            ' messages here, no progress or completion would ever be seen.
            Application.DoEvents()

            If varDownCompleto = True Then Exit Do

            ' Each 10-second window needs at least one progress event. The flag is then cleared
            ' and the window restarts, so a stall aborts after 10 to 20 seconds.
            If DateDiff(DateInterval.Second, varTime, TimeOfDay) > 10 Then
                If varBaixando = False Then
                    Exit Do
                Else
                    varBaixando = False
                    varTime = TimeOfDay
                End If
            End If
        Loop
        If varDownCompleto = False Then
            varArquivo = ""
            ' The cancelled download may still hold the file. Deletion is tried up to five times,
            ' calling cFuncoes.TempoMilisec(3000, False) after each failure; after five failures
            ' the file stays.
            httpClient.CancelAsync()
            '--Apaga o arquivo
            For i = 1 To 5
                Try
                    Kill(varArquivoDestino)
                Catch ex As Exception
                    cFuncoes.TempoMilisec(3000, False)
                    Continue For
                End Try
                Exit For
            Next
        Else

            Dim varInfoArquivo As New FileInfo(varArquivoDestino)
            ' A failed download (the site lacks the file) leaves no file behind.
            If varInfoArquivo.Exists = False Then Return False
            ' A completed download of zero bytes still counts as failure.
            If varInfoArquivo.Length = 0 Then
                varDownCompleto = False
                varArquivo = ""
                For i = 1 To 5
                    Try
                        Kill(varArquivoDestino)
                    Catch ex As Exception
                        cFuncoes.TempoMilisec(3000, False)
                        Continue For
                    End Try
                    Exit For
                Next
            End If


        End If

        Return varDownCompleto
    End Function

    ''' <summary>
    ''' Blocking variant: errors from DownloadFile reach the caller, and it returns True whenever it
    ''' returns at all.
    ''' </summary>
    Function Web_DownSync(varArquivoDown As String, varArquivoDestino As String, Optional ByRef vlblStatus As Label = Nothing) As Boolean
        varArquivo = varArquivoDestino
        Do While InStr(varArquivo, "\") <> 0
            varArquivo = Mid(varArquivo, InStr(varArquivo, "\") + 1)
        Loop

        httpClient = New WebClient

        '--Cria Dir
        cFile.MKDirSub(cFormat.Left(varArquivoDestino, varArquivoDestino.Length - varArquivo.Length), False)
        httpClient.DownloadFile(New Uri(varArquivoDown), varArquivoDestino)
        '--Salva log
        cFile.GravaTXT(Funcoes.App_Path() + "/Update.txt", "Fazendo down...", False, False)
        Return True
    End Function
    Private Sub httpClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs) _
        Handles httpClient.DownloadProgressChanged

        If Not IsNothing(lblStatus) Then
            lblStatus.Text = "Baixando arquivo " & varArquivo & " ... " & e.ProgressPercentage & "%"

        End If
        varBaixando = True
        varStatusDown = "Baixando arquivo " & varArquivo & " ... " & e.ProgressPercentage & "%"
        ' Reaching 100% ends the wait even before DownloadFileCompleted is raised.
        If e.ProgressPercentage = 100 Then varDownCompleto = True
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' DownloadFileCompleted is raised on success, error and cancellation alike, so all three end
    ''' the wait as complete.
    ''' </summary>
    Private Sub Downloaded()

        varDownCompleto = True
        Application.DoEvents()
    End Sub
    Sub FTP_Upload()
        UploadFile("c:\DSC05192.JPG", "ftp://203.0.113.10/DSC05192.JPG", "FTP_USER", "FTP_PASSWORD")
    End Sub
    ''' <summary>
    ''' Errors are shown in a message box, not returned to the caller.
    ''' </summary>
    Sub UploadFile(ByVal _FileName As String, ByVal _UploadPath As String, ByVal _FTPUser As String, ByVal _FTPPass As String)

        Dim _FileInfo As New System.IO.FileInfo(_FileName)

        ' Create FtpWebRequest object from the Uri provided
        Dim _FtpWebRequest As System.Net.FtpWebRequest = DirectCast(System.Net.FtpWebRequest.Create(New System.Uri(_UploadPath)), System.Net.FtpWebRequest)

        ' Provide the WebRequestMethods.Ftp.UploadFile credentials
        _FtpWebRequest.Credentials = New System.Net.NetworkCredential(_FTPUser, _FTPPass)

        ' By default KeepAlive is true, where the control connection is 
        ' not closed after a command is executed.
        _FtpWebRequest.KeepAlive = False
        ' And adding some timeout for the connection - 20 seconds
        _FtpWebRequest.Timeout = 20000

        ' Specify the command to be executed.
        _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile

        ' Specify the data transfer type.
        _FtpWebRequest.UseBinary = True

        ' Notify the server how much data is being uploaded.
        _FtpWebRequest.ContentLength = _FileInfo.Length

        ' Define the buffer size to 2K
        Dim intBufferLength As Integer = 2048
        ' The bound is the last index, so this buffer holds exactly 2048 bytes.
        Dim byBuffer(intBufferLength - 1) As Byte

        ' Opens a file stream (System.IO.FileStream) to read the file to be uploaded
        Dim _FileStream As System.IO.FileStream = _FileInfo.OpenRead()
        Dim _Stream As System.IO.Stream = Nothing

        Try
            ' Stream to which the file to be upload is written.
            _Stream = _FtpWebRequest.GetRequestStream()

            ' Here the Upload start.
            Dim intContentLength As Integer = _FileStream.Read(byBuffer, 0, intBufferLength)

            ' Loops through the buffers until the buffer is empty.
            Do While intContentLength <> 0
                _Stream.Write(byBuffer, 0, intContentLength)
                ' Read returns 0 only at end of file. A short read is written with its real count.
                intContentLength = _FileStream.Read(byBuffer, 0, intBufferLength)
            Loop

            ' Cleanup.
            _Stream.Close()
            _Stream.Dispose()

            _FileStream.Close()
            _FileStream.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Upload Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Both streams are closed after an error too.
            If Not IsNothing(_Stream) Then _Stream.Dispose()
            _FileStream.Dispose()
        End Try

    End Sub
End Class
