Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Public Class frmMain
    Private TheCert As New clsSSL
    ''' <summary>
    ''' Counts ticks of tmrCheckForFile between server cleanup checks; it starts at 0, and 0 Mod 30
    ''' = 0, so the first tick checks at once.
    ''' </summary>
    Private gbl_intdeletecon As Integer
   
    Private gbl_UserName As String
    Private gbl_Password As String
    Private gbl_Directory As String
    Private gbl_domain As String

    ''' <summary>
    ''' The startup host file and then the server's data dump file can both replace this value in
    ''' frmMain_Load, and UpdateHostLocation can replace it later.
    ''' </summary>
    Private gbl_Host As String = "bulkserver.example"
    ''' <summary>
    ''' After load this holds at most 16 upper-case characters from the key file. It names the
    ''' server files for this unit and doubles as the FTP password.
    ''' </summary>
    Private gbl_LCUSerialNumber As String = "LCUSERIAL0000000"
    ''' <summary>
    ''' tmrHB_Tick writes this flag and tmrCheckForFile_Tick reads it. Nothing is sent or refreshed
    ''' while it is False.
    ''' </summary>
    Private LCURunning As Boolean = False
    ''' <summary>
    ''' Tick counter that decides when GetTheFinalDataPoint is called again; frmMain_Load seeds it
    ''' with 126.
    ''' </summary>
    Private Cnt As Integer
    Dim gblAlreadyRunning As Boolean = False
    ''' <summary>
    ''' Kept in a field so the named semaphore stays referenced for the life of the form and later
    ''' copies can see it.
    ''' </summary>
    Dim TheFirstSemaphore As System.Threading.Semaphore = Nothing
    ''' <summary>
    ''' Returns True only when this call created the named semaphore, which makes this the first
    ''' copy running from that folder; a later copy gets False.
    ''' </summary>
    Private Function Create_Check_Semaphore() As Boolean
        Dim TheFirstSemaphoreExists As Boolean
        Dim TheSemaphoreName As String = ""
        ' StartupPath has no trailing backslash, so "C:\Apps\Bulk" gives
        ' "C:\Apps\BulkLCUBulkProcessing.exe", and the steps below turn that into
        ' "CAPPSBULKLCUBULKPROCESSING.EXE".
        TheSemaphoreName = Application.StartupPath + "LCUBulkProcessing.exe"
        TheSemaphoreName = TheSemaphoreName.Replace("\", "")
        TheSemaphoreName = TheSemaphoreName.Replace(":", "")
        TheSemaphoreName = TheSemaphoreName.ToUpper()
        Try
            ' If the constructor throws, the out flag stays False, so the caller treats the
            ' failure as another copy already running.
            TheFirstSemaphore = New System.Threading.Semaphore(1, 1, TheSemaphoreName, TheFirstSemaphoreExists)
        Catch ex As Exception

        End Try
        If TheFirstSemaphoreExists = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Text = "LCU Bulk Sending Version 2024 10 A"
        UpdateStatus("Application Started")
        ' The semaphore check runs after the first status line is shown; a second copy exits
        ' before it reads any settings or starts a timer.
        If Create_Check_Semaphore() = True Then
            gblAlreadyRunning = False
        Else
            gblAlreadyRunning = True
        End If

        If gblAlreadyRunning = True Then
            Application.Exit()
        Else
            ' The serial must be read first, because the user block below copies it into the
            ' password.
            If My.Computer.FileSystem.FileExists(Application.StartupPath + "\albedex_bb_key.tis") Then
                Dim TempSNRead As String
                TempSNRead = My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\albedex_bb_key.tis", System.Text.Encoding.ASCII)
                gbl_LCUSerialNumber = TempSNRead.ToUpper.TrimStart().TrimEnd()
                ' Mid keeps characters 1 to 16, so a longer key file is cut to 16 characters, and
                ' the trailing Trim removes any space left inside that cut.
                gbl_LCUSerialNumber = Mid(gbl_LCUSerialNumber, 1, 16).Trim()
            End If
            If My.Computer.FileSystem.FileExists(Application.StartupPath + "\ftpuser.tis") Then
                Dim UN As String = My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\ftpuser.tis", System.Text.Encoding.ASCII)
                gbl_UserName = UN.TrimStart().TrimEnd()
                ' The password is set only when the user file exists. Without the key file it is
                ' the default serial held in the field.
                gbl_Password = gbl_LCUSerialNumber
            End If
            ' This saved host file is the same one UpdateHostLocation rewrites, so a host received
            ' in an earlier run takes effect here.
            If My.Computer.FileSystem.FileExists(Application.StartupPath + "\w_s_tsoh.tis") Then
                Dim TheAddress As String = ""
                TheAddress = My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\w_s_tsoh.tis")

                TheAddress = TheAddress.TrimStart().TrimEnd()
                gbl_Host = TheAddress
            End If
            ' Starting at 126 makes the first periodic refresh come sooner. With no delay file it
            ' comes after 174 ticks, when Cnt reaches 300.
            Cnt = 126
            ' Asks the host just loaded for this unit's data dump file, whose contents may
            ' redirect gbl_Host before either timer starts.
            GetTheFinalDataPoint()

            tmrHB.Enabled = True

            tmrCheckForFile.Enabled = True
        End If
    End Sub
  
    Private Sub tmrHB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrHB.Tick
        ' The timer is off while the tick runs, so a tick raised during DoEvents cannot re-enter.
        ' It is turned back on only at the end of the non-development branch.
        tmrHB.Enabled = False
        ' On the machine named DEV-PC the LCU is assumed to be running and the timer is not
        ' re-enabled, so this check runs only once there.
        If My.Computer.Name = "DEV-PC" Then
            LCURunning = True
        Else
            Dim LineNUmber As Integer = 0
            Try
                LineNUmber = 1
                ' A new heartbeat is written only after the previous .wes file has been removed.
                ' The file is written under a .tmp name and then renamed, so the .wes name appears
                ' only once its timestamp is complete.
                If My.Computer.FileSystem.FileExists(Application.StartupPath + "\w_bulk_hb.wes") = False Then
                    LineNUmber = 2
                    My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\w_bulk_hb.tmp", Now.ToString("yyyy-MM-dd HH:mm:ss"), False, System.Text.Encoding.ASCII)
                    LineNUmber = 3
                    My.Computer.FileSystem.RenameFile(Application.StartupPath + "\w_bulk_hb.tmp", "w_bulk_hb.wes")
                    LineNUmber = 4
                End If
                LineNUmber = 5
                Dim iCount As Integer = 0
                LineNUmber = 6
                ' Any process whose name starts with the prefix counts, so one matching process is
                ' enough to set LCURunning.
                For Each pProcess As Process In System.Diagnostics.Process.GetProcesses
                    If pProcess.ProcessName.StartsWith("ALBEDEX_LCU") Then
                        iCount += 1
                    End If
                Next


                LineNUmber = 7
                If iCount < 1 Then
                    LCURunning = False
                Else
                    LCURunning = True
                End If
                LineNUmber = 8
            Catch ex As Exception
                ' LineNUmber holds the last step reached, which tells where the failure happened.
                ' The log uses a relative path, so it goes to the current directory rather than
                ' StartupPath.
                My.Computer.FileSystem.WriteAllText("HB_Log.txt", Now().ToString("yyyy-MM-dd HH:mm:ss") + ":There was a problem with the HB files (Line=" + LineNUmber.ToString + "). EX=" + ex.Message + vbCrLf, True, System.Text.Encoding.ASCII)
            End Try
            Application.DoEvents()
            ' The designer interval applies only to the first tick; after that the heartbeat
            ' repeats every 5 seconds.
            tmrHB.Interval = 5000
            tmrHB.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' DoEvents repaints the label at once, since callers run long FTP calls on the UI thread
    ''' between status updates.
    ''' </summary>
    Public Sub UpdateStatus(ByVal TextStatus As String)
        lblStatus.Text = Now.ToString("HH:mm:ss") + vbCrLf + TextStatus
        Application.DoEvents()
        If SlowStatusToolStripMenuItem.Checked = True Then
            ' With Slow Status checked, each status update blocks the UI thread for one second.
            System.Threading.Thread.Sleep(1000)

        End If

    End Sub
    ''' <summary>
    ''' Uses an FTP SIZE request (GetFileSize) as an existence test on the given URL with the stored
    ''' credentials over TLS. Success means the file is present.
    ''' </summary>
    Public Function CheckIfFtpFileExists(ByVal fileURL As String) As Boolean
        Dim request As FtpWebRequest = Nothing
        Dim TheReturnValue As Boolean
        TheReturnValue = True
        Try
            request = FtpWebRequest.Create(fileURL)
            request.Credentials = New NetworkCredential(gbl_UserName, gbl_Password)
            request.EnableSsl = True
            request.Method = WebRequestMethods.Ftp.GetFileSize
            request.Proxy = Nothing

            Try
                request.UsePassive = True

                Dim getResponse As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
                WriteToDebugFile("CheckIfFtpFileExists_0", "Response code:" + getResponse.StatusCode.ToString)
                getResponse.Close()
                TheReturnValue = True 'This file returns as ok file is on server

            Catch ex As WebException
                WriteToDebugFile("CheckIfFtpFileExists_1a", "Found Problem:" + ex.Message)
                ' If the WebException carries no FTP response, reading StatusCode throws inside
                ' this handler, and the outer Catch returns False.
                Dim getResponse As FtpWebResponse = CType(ex.Response, FtpWebResponse)
                WriteToDebugFile("CheckIfFtpFileExists_1b", "Response code:" + getResponse.StatusCode.ToString)
                Try
                    ' A 550 reply means the file is absent. For any other reply the file counts as
                    ' present only when the message contains the given text.
                    If getResponse.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then
                        TheReturnValue = False
                    Else
                        If ex.Message.ToLower.Contains("file already exists in this path") Then
                            TheReturnValue = True
                        Else
                            TheReturnValue = False
                        End If
                    End If
                Catch exin As Exception
                    WriteToDebugFile("CheckIfFtpFileExists2", "Found Problem:" + ex.Message)
                    TheReturnValue = False
                End Try
                getResponse.Close()
            End Try

        Catch ex As Exception
            ' Errors outside a WebException, including a bad URL, are logged and reported as the
            ' file being absent.
            WriteToDebugFile("CheckIfFtpFileExists3", "Found Problem:" + ex.Message)
            TheReturnValue = False
        End Try
        Return TheReturnValue

    End Function

    Private Sub WriteToDebugFile(ByVal PlaceinCode As String, ByVal StuffToWrite As String)
        ' Logging happens only while usedebug.tis exists in the current directory. PadRight(30)
        ' lines up the message column.
        If My.Computer.FileSystem.FileExists("usedebug.tis") Then
            Dim WriteMsg As String = Now.ToString("yyyy-MM-dd HH:mm:ss") + ":" + PlaceinCode.PadRight(30, " "c) + "-" + StuffToWrite + vbCrLf
            My.Computer.FileSystem.WriteAllText("Bulk_Debug.txt", WriteMsg, True)
            ' Once the log reaches 1,250,000 bytes it is renamed with a timestamp prefix, so the
            ' next write starts a new Bulk_Debug.txt.
            If My.Computer.FileSystem.GetFileInfo("Bulk_Debug.txt").Length >= 1250000 Then
                My.Computer.FileSystem.RenameFile("Bulk_Debug.txt", Now.ToString("yyyyMMddHHmmss") + "_Bulk_Debug.txt")
            End If

        End If
    End Sub
    ''' <summary>
    ''' Returns "Good" for a 250 FileActionOK reply and the server's status text for any other
    ''' reply. It returns "Busy Processing" when the error message mentions "File unavailable", and
    ''' the raw message otherwise.
    ''' </summary>
    Private Function DeleteFileOnServer(ByVal TheCompleteFileName As String) As String
        
        Dim TheReturnValue As String = ""
        ' The request is built outside the Try, so a malformed URL throws to the caller instead of
        ' being returned as text.
        Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(TheCompleteFileName), FtpWebRequest)
        request.Credentials = New NetworkCredential(gbl_UserName, gbl_Password)
        request.EnableSsl = True
        request.Method = WebRequestMethods.Ftp.DeleteFile
        request.Proxy = Nothing
        Try
           
            Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
            Dim TheStatusDescription As String = response.StatusDescription
            Dim TheStatusCode As FtpStatusCode = response.StatusCode
            response.Close()
            Select Case TheStatusCode
                Case FtpStatusCode.FileActionOK
                    TheReturnValue = "Good"

                Case Else
                    TheReturnValue = TheStatusDescription
                    
            End Select


        Catch ex As Exception
            If ex.Message.Contains("File unavailable") Then
                TheReturnValue = "Busy Processing"
            Else
                TheReturnValue = ex.Message
            End If

        End Try
        Return TheReturnValue
    End Function

    Private Function RenameFileOnServer(ByVal TheServerURL As String, ByVal OldFile As String, ByVal NewName As String) As String
        Dim TheReturnValue As String = ""
        Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(TheServerURL + ":8904/" + OldFile), FtpWebRequest)
        request.Credentials = New NetworkCredential(gbl_UserName, gbl_Password)
        request.EnableSsl = True
        request.Method = WebRequestMethods.Ftp.Rename
        request.Proxy = Nothing
        request.RenameTo = NewName
        Try
          
            Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
            Dim TheStatusDescription As String = response.StatusDescription
            Dim TheStatusCode As FtpStatusCode = response.StatusCode
            response.Close()
            Select Case TheStatusCode
                Case FtpStatusCode.FileActionOK
                    TheReturnValue = "Good"

                Case Else
                    TheReturnValue = TheStatusDescription
                  
            End Select

        Catch ex As Exception
            If ex.Message.Contains("File unavailable") Then
                TheReturnValue = "Busy Processing"
            Else
                TheReturnValue = ex.Message
            End If

        End Try
        Return TheReturnValue
    End Function

    ''' <summary>
    ''' Downloads the whole file as text using StreamReader's default encoding.
    ''' </summary>
    Private Function ReadDataInFTPFile(ByVal TheServerURL As String) As String
        Dim TheReturnString As String = ""
        Dim request As FtpWebRequest = DirectCast(WebRequest.Create(TheServerURL), FtpWebRequest)
        request.Credentials = New NetworkCredential(gbl_UserName, gbl_Password)
        request.EnableSsl = True
        request.Method = WebRequestMethods.Ftp.DownloadFile
        request.Proxy = Nothing
        ' Any failure is swallowed, so callers get an empty string and cannot tell an error from
        ' an empty file.
        Try
            Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
            Dim responseStream As New StreamReader(response.GetResponseStream())
            TheReturnString = responseStream.ReadToEnd()
            responseStream.Close()
            response.Close()
        Catch ex As Exception

        End Try
        Return TheReturnString
    End Function
    ''' <summary>
    ''' Upload trace that is written only while BulkDebugON.tis exists in the current directory.
    ''' </summary>
    Private Sub WriteOutput(ByVal output As String)
        If My.Computer.FileSystem.FileExists("BulkDebugON.tis") = True Then
            My.Computer.FileSystem.WriteAllText("BULKDEBUG.txt", Now.ToString("HH:mm:ss") + ":" + output + vbCrLf, True)
        End If
    End Sub
    ''' <summary>
    ''' Uploads LocalFilePath + Filename to the host on port 8904. It returns "Good" only after a
    ''' follow-up SIZE request finds the file, and a returned "Good" means the local file has been
    ''' deleted.
    ''' </summary>
    Private Function SendFileViaFTP(ByVal LocalFilePath As String, ByVal Filename As String) As String
        Dim TheReturnValue As String = ""

        Dim UseSSL As Boolean = False
        WriteOutput("Starting")
        If UseSSL = False Then
            Dim ServerFile As String = Filename
            ' The server copy takes a .tra extension: "readytosend.wes" becomes "readytosend.tra",
            ' which is the name tmrCheckForFile_Tick later renames to the serial.
            ServerFile = ServerFile.Replace(".wes", ".tra")
            WriteOutput("Temp File name=" + ServerFile)

            Try
                Dim getRequest As FtpWebRequest = FtpWebRequest.Create("ftp://" + gbl_Host + ":8904/" + ServerFile)
                getRequest.Credentials = New NetworkCredential(gbl_UserName, gbl_Password)

                WriteOutput("Set Credentials")
                WriteOutput("Enabled SSL")

                getRequest.Method = WebRequestMethods.Ftp.UploadFile
                getRequest.Proxy = Nothing
                ' Allows 120 seconds for the upload; the whole file is read into memory first and
                ' written in a single call.
                getRequest.Timeout = 120000
                getRequest.EnableSsl = True
                getRequest.UsePassive = True
                Dim TheFileInfo As New IO.FileInfo(LocalFilePath + Filename)
                Dim FileLength As Long = TheFileInfo.Length
                WriteOutput("--File Size --")
                WriteOutput("Bytes = " + FileLength.ToString)
                WriteOutput("--------------")
                Dim dataBytes() As Byte = System.IO.File.ReadAllBytes(LocalFilePath + Filename)

                WriteOutput("Data Read In")

                ' Disposing the request stream ends the upload before the separate verification
                ' request is made.
                Using reqStream As Stream = getRequest.GetRequestStream()
                    reqStream.Write(dataBytes, 0, dataBytes.Length)
                End Using

                WriteOutput("Upload")

                Dim request As FtpWebRequest = FtpWebRequest.Create("ftp://" + gbl_Host + ":8904/" + ServerFile)
                request.Credentials = New NetworkCredential(gbl_UserName, gbl_Password)
                request.Method = WebRequestMethods.Ftp.GetFileSize
                request.Proxy = Nothing
                request.EnableSsl = True
                WriteOutput("Checking upload")

                Try
                    request.UsePassive = True

                    Dim getResponse As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
                    getResponse.Close()
                    TheReturnValue = "Good"
                    WriteOutput("Clean Upload")
                    ' The local file is deleted only after the server has confirmed the upload.
                    ' Any failure leaves it in place for a later tick to resend.
                    My.Computer.FileSystem.DeleteFile(LocalFilePath + Filename)

                Catch ex As WebException
                    WriteOutput("Problem:" + ex.Message)
                    Dim response As FtpWebResponse = CType(ex.Response, FtpWebResponse)
                    ' A 550 reply returns the status name "ActionNotTakenFileUnavailable". Any
                    ' other WebException code leaves the result empty, which the caller treats as
                    ' "try later".
                    If FtpStatusCode.ActionNotTakenFileUnavailable = response.StatusCode Then

                        TheReturnValue = response.StatusCode.ToString
                    End If

                End Try

            Catch ex As Exception
                ' An exception returns its message, which is also not "Good", so the caller
                ' retries later.
                TheReturnValue = ex.Message
                WriteOutput("Problem:" + ex.Message)
            End Try
        Else
            TheReturnValue = "FilePresent"


        End If
        Return TheReturnValue
    End Function
    Private Sub SlowStatusToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlowStatusToolStripMenuItem.Click
        If SlowStatusToolStripMenuItem.Checked = True Then
            SlowStatusToolStripMenuItem.Checked = False
        Else
            SlowStatusToolStripMenuItem.Checked = True
        End If
    End Sub
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    ' Under Mono a quit taken by a tick's DoEvents leaves Application.Run waiting with no window, so the process ends here.
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub
    ''' <summary>
    ''' Moves a dropped address file to a working name before reading it, so a new drop cannot be
    ''' mixed up with the one being read. Any stale working file is deleted first.
    ''' </summary>
    Private Sub UpdateHostLocation()
        If My.Computer.FileSystem.FileExists(Application.StartupPath + "\albedex_bulk_address.tis") Then
            Try
                If My.Computer.FileSystem.FileExists(Application.StartupPath + "\Working_Loc.tis") Then
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath + "\Working_Loc.tis")
                End If
                My.Computer.FileSystem.RenameFile(Application.StartupPath + "\albedex_bulk_address.tis", "Working_Loc.tis")

            Catch ex As Exception

            End Try
            If My.Computer.FileSystem.FileExists(Application.StartupPath + "\Working_Loc.tis") Then
                Dim TheAddress As String = ""
                TheAddress = My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\Working_Loc.tis")
                TheAddress = TheAddress.Trim()
                If TheAddress.Contains("/") = False Then
                    TheAddress = ""
                End If
                If TheAddress <> "" Then
                    Dim TheDivsiorLocation As Integer = TheAddress.IndexOf("/")
                    ' A "/" at position 0 leaves nothing before it, so such a file is discarded
                    ' without changing the host.
                    If TheDivsiorLocation > 0 Then
                        TheAddress = Mid(TheAddress, 1, TheDivsiorLocation)
                        Try
                            ' The host is saved to the same startup file frmMain_Load reads, so it
                            ' also applies after a restart. gbl_Host changes only if that write
                            ' succeeds.
                            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\w_s_tsoh.tis", TheAddress, False, System.Text.Encoding.ASCII)
                            gbl_Host = TheAddress
                        Catch ex As Exception

                        End Try
                    End If
                End If
                Try
                    ' The working file is deleted whether or not it held a usable address, so each
                    ' dropped file is applied at most once.
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath + "\Working_Loc.tis")
                Catch ex As Exception

                End Try

            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads "&lt;serial&gt;_Data_Dump.tis" from the current host and, if it has content, uses its
    ''' trimmed text as the new host. This lets the server redirect the unit.
    ''' </summary>
    Private Sub GetTheFinalDataPoint()
        If CheckIfFtpFileExists("ftp://" + gbl_Host + ":8904/" + gbl_LCUSerialNumber + "_Data_Dump.tis") = True Then

            Dim TheReadInData As String = ""

            TheReadInData = ReadDataInFTPFile("ftp://" + gbl_Host + ":8904/" + gbl_LCUSerialNumber + "_Data_Dump.tis").Trim()
            ' A failed or empty download keeps the host already in use.
            If TheReadInData <> "" Then gbl_Host = TheReadInData
        Else
            gbl_Host = gbl_Host
        End If
    End Sub
    Private Sub tmrCheckForFile_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCheckForFile.Tick
        ' The timer is stopped during the tick because UpdateStatus calls DoEvents and the FTP
        ' calls are slow. It restarts at the end, so ticks are spaced by the interval after each
        ' tick finishes.
        tmrCheckForFile.Enabled = False
        UpdateHostLocation()
        LBLHOST.Text = gbl_Host
        HostToolStripMenuItem.Text = "Host: " + gbl_Host
        FolderToolStripMenuItem.Text = "Running Directory: " + Application.StartupPath
        FTPUserToolStripMenuItem.Text = "USER: " + gbl_UserName

        LCUSNToolStripMenuItem.Text = "LCU SN: " + gbl_LCUSerialNumber
        If LCURunning = True Then
            ' A new bulk file is promoted to readytosend.wes only while no earlier file is still
            ' waiting to be sent. And evaluates both FileExists checks.
            If My.Computer.FileSystem.FileExists(Application.StartupPath + "\albedex_copy_tmp\bulk_albedex.tis") And My.Computer.FileSystem.FileExists(Application.StartupPath + "\albedex_copy_tmp\readytosend.wes") = False Then
                My.Computer.FileSystem.RenameFile(Application.StartupPath + "\albedex_copy_tmp\bulk_albedex.tis", "readytosend.wes")
                UpdateStatus("Got New File To Send")
            End If

            If My.Computer.FileSystem.FileExists(Application.StartupPath + "\albedex_copy_tmp\readytosend.wes") Then

                Try


                    Dim UserRanFile As Boolean = False

                    ' A readytosend.tra already on the server is an upload that never got renamed.
                    ' It is renamed now, and no new upload is made on this tick.
                    If CheckIfFtpFileExists("ftp://" + gbl_Host + ":8904/readytosend.tra") And UserRanFile = False Then

                        Dim RenameResult As String = RenameFileOnServer("ftp://" + gbl_Host, "readytosend.tra", gbl_LCUSerialNumber + ".tis")
                        UpdateStatus(If(RenameResult = "Good", "File Renamed", RenameResult))
                        UserRanFile = True
                    End If

                    ' After that rename UserRanFile is True, so this test fails and the status
                    ' ends as "Waiting on Server to process". The same happens while
                    ' "<serial>.tis" is still on the server.
                    If CheckIfFtpFileExists("ftp://" + gbl_Host + ":8904/" + gbl_LCUSerialNumber + ".tis") = False And UserRanFile = False Then
                        UpdateStatus("Sending File Now...")
                        Dim ReturnInf As String
                        ReturnInf = SendFileViaFTP(Application.StartupPath + "\albedex_copy_tmp\", "readytosend.wes")
                        If ReturnInf = "Good" Then
                            UpdateStatus("File Uploaded")
                            ' The rename gives the uploaded .tra file its final "<serial>.tis"
                            ' name. If this fails, the next tick finds readytosend.tra and retries
                            ' the rename.
                            Dim RenameResult As String = RenameFileOnServer("ftp://" + gbl_Host, "readytosend.tra", gbl_LCUSerialNumber + ".tis")
                            UpdateStatus(If(RenameResult = "Good", "File Renamed", RenameResult))
                        ElseIf ReturnInf = "FilePresent" Then
                            UpdateStatus("Upload Failed: File Present")
                        Else

                            UpdateStatus("File could not be sent now coming back later...")
                        End If
                    Else

                        UpdateStatus("Waiting on Server to process")

                    End If
                Catch ex As Exception
                    My.Computer.FileSystem.WriteAllText("Log.txt", Now().ToString("yyyy-MM-dd HH:mm:ss") + ":" + "Problem Sending Data 007:" + ex.Message + vbCrLf, True)
                End Try

            Else
                UpdateStatus("No new data found")
            End If

            If My.Computer.FileSystem.FileExists("DelayUpload.txt") Then
                Dim TheNewDelay As Integer
                Try
                    ' A positive whole number of seconds sets the interval: 7 gives 7000 ms. A
                    ' value below 1 leaves the interval unchanged, and text that cannot be parsed
                    ' sets 5000 ms.
                    TheNewDelay = CInt(My.Computer.FileSystem.ReadAllText("DelayUpload.txt").Trim)
                    If TheNewDelay >= 1 Then
                        tmrCheckForFile.Interval = TheNewDelay * 1000
                    End If

                Catch ex As Exception
                    tmrCheckForFile.Interval = 5000
                End Try
                ' With a delay of 7, Ceiling(300/7) = 43. From Cnt = 126, the next values 127, 128
                ' and 129 give 129 Mod 43 = 0, so the refresh comes on the third tick and every 43
                ' ticks after that.
                Cnt += 1

                ' Ticks in 300 s, rounded up where the delay does not divide 300.
                If Cnt Mod Math.Ceiling(300 / TheNewDelay) = 0 Then
                    GetTheFinalDataPoint()
                    Cnt = 0
                End If
            Else
                Cnt += 1
                ' Without the delay file, the data point is refreshed every 300 ticks.
                If Cnt Mod 300 = 0 Then
                    GetTheFinalDataPoint()
                    Cnt = 0
                End If
            End If
        End If
        Try
            ' The check runs on ticks 1, 31, 61 and so on, whether or not the LCU is running. The
            ' delete result is not used.
            If gbl_intdeletecon Mod 30 = 0 Then
                gbl_intdeletecon = 1
                If CheckIfFtpFileExists("ftp://" + gbl_Host + ":8904/Dranolia_Connection.tis") Then

                    DeleteFileOnServer("ftp://" + gbl_Host + ":8904/Dranolia_Connection.tis")
                    
                End If
            Else
                gbl_intdeletecon += 1
            End If
        Catch ex As Exception
            My.Computer.FileSystem.WriteAllText("LogIntDel.txt", (Now().ToString("yyyy-MM-dd HH:mm:ss") + ":" + ex.Message + vbCrLf), True)
        End Try
        ' Re-enabling here also covers the case where the LCU is not running, so the host update
        ' and cleanup still run on every tick.
        tmrCheckForFile.Enabled = True
    End Sub

End Class
