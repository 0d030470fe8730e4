' Polls a remote server on a timer, over plain FTP or SFTP, for data files and passes them one at
' a time to a local consumer through files in the program folder. Load turns on debug logging if
' asked, checks for another running copy, reads settings from text files into the form's fields,
' and then starts two timers. The authentication timer exchanges heartbeat files and sets
' canprocess. The main timer counts ticks and, on each interval, runs the selected routine, which
' saves downloads into the CDR folder. CheckForFileMoving then hands those files out one by one as
' w_db_DatabaseCDR.tis, and a failed heartbeat ends the application on the next interval.
Imports System.Threading
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports Renci.SshNet.Common
Imports System.IO

Public Class frmMain
    Private Const Gbl_TheMainHeading_Version As String = "Dranolia FTP Ver 2024 10 A"
    Private gbl_IAmFirst As Boolean
    ''' <summary>
    ''' Set by the authentication timer to "YES" or "Heartbeat not received". The main timer runs a
    ''' routine only while it reads "YES" in any case, and exits the application otherwise. It
    ''' starts as "YES", so the first interval does not wait for a heartbeat.
    ''' </summary>
    Private canprocess As String = "YES"

    ''' <summary>
    ''' Time of the last accepted heartbeat. The authentication timer fails the check once this is
    ''' more than 188 seconds old.
    ''' </summary>
    Private gbl_LastHeartBeat As DateTime

    Private gbl_UseDebug As Boolean
    Private gblLastCollectedValue As DateTime


    Private gbl_LastConn As DateTime
    ''' <summary>
    ''' Counts main-timer ticks since the last routine run and is reset to 0 when a run starts.
    ''' </summary>
    Private gbl_TmrTick As Integer
    ''' <summary>
    ''' Selects the routine. 1 collects by file name over FTP, or by write-time watermark over SFTP.
    ''' 2 collects SFTP files whose names are not in the saved listing. Any other value only logs.
    ''' </summary>
    Public gbl_RoutineNum As Integer
    ''' <summary>
    ''' When not empty, every occurrence of it in downloaded data is replaced by a comma before the
    ''' file is saved.
    ''' </summary>
    Public gbl_FieldSepChar As String
    Public gbl_GMTCorrection As Integer
    ''' <summary>
    ''' Collection interval in milliseconds, read from PBX_Interval.txt as seconds and multiplied by
    ''' 1000.
    ''' </summary>
    Public gbl_interval As Integer

    Public gbl_IPAddr As String
    Public gbl_UserName As String
    Public gbl_Password As String
    Public gbl_Path As String
    Public gbl_FileName As String
    Public gbl_FileExtension As String
    ''' <summary>
    ''' True makes routine 1 use the SSH.NET client; False makes it use FtpWebRequest.
    ''' </summary>
    Public gbl_sFTP As Boolean

    ''' <summary>
    ''' Watermark for routine 1 over SFTP: a file counts as new when its write time is later than
    ''' this. It is persisted to w_sFTP_Lastid.tis in whole seconds.
    ''' </summary>
    Public gbl_LastData_DateTime As DateTime


    Private gblAlreadyRunning As Boolean = False
    ''' <summary>
    ''' Kept in a field, so the named semaphore stays open while the form lives and a copy started
    ''' later from the same folder finds it already existing.
    ''' </summary>
    Private TheFirstSemaphore As System.Threading.Semaphore = Nothing
    Public Checklist_Working As New List(Of DuplicateChecking)
    Public Class DuplicateChecking
        Public Property DateAdded As DateTime
        Public Property CompleteRec As String
    End Class
    ''' <summary>
    ''' Entry of the routine 2 listing. Because it is a Structure, an item read from a list is a
    ''' copy, and a change must be stored back into the list to take effect.
    ''' </summary>
    Public Structure FileDetails
        Dim FileName As String
        Dim OnLiveSystem As Boolean
    End Structure
    ''' <summary>
    ''' Appends a timestamped ASCII line, but only when usedebug.tis was found at load. "NORMAL"
    ''' goes to DebugDataForFTP.tis and any other reason to its own file, so "Auth" writes
    ''' DebugDataForFTP_Auth.tis. Both paths are relative to the current directory.
    ''' </summary>
    Private Sub WriteToDebug(ByVal TextToWrite As String, ByVal SpecialReason As String)
        If gbl_UseDebug = True Then
            If SpecialReason = "NORMAL" Then
                My.Computer.FileSystem.WriteAllText("DebugDataForFTP.tis", Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            Else
                My.Computer.FileSystem.WriteAllText("DebugDataForFTP_" & SpecialReason & ".tis", Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stops its own timer on entry, so a long pass, or the DoEvents inside it, cannot start a
    ''' second pass. The exits below set a 5 second interval and enable the timer again.
    ''' </summary>
    Private Sub tmrAuthentication_Tick(sender As Object, e As EventArgs) Handles tmrAuthentication.Tick
        'Routine checks and accepts variables from Hudranolia
        tmrAuthentication.Enabled = False
        WriteToDebug("Authentication Start", "AUTH")
        Try
            ' On the machine with this fixed name the heartbeat is taken as received, and the file
            ' exchange below is skipped.
            If My.Computer.Name = "DEV-WORKSTATION" Then
                tsDranoliaHB.Text = "Temp HB :" & Now.ToString("HH:mm:ss")
                canprocess = "YES"
                gbl_LastHeartBeat = Now
                Exit Sub
            End If
            ' Bump here and RaisedOuter after the 500 ms sleep make the status item flash once per
            ' pass. DoEvents repaints it while the handler is still running.
            tsDranoliaHB.BorderStyle = Border3DStyle.Bump
            Application.DoEvents()

            'Write Heart beat file to the lcu 

            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_FTP_hb.wes") = False Then
                ' A heartbeat is written only when the previous w_FTP_hb.wes is gone, so at most
                ' one is waiting at any time.
                WriteToDebug("Auth (010) - Sending HB to LCU ", "AUTH")
                Try
                    If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_FTP_hb.tmp") Then
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\w_FTP_hb.tmp")
                    End If

                    If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_FTP_hb.wes") = False Then
                        ' The time is first written as .tmp and then renamed, so the .wes name
                        ' only appears once the text is complete. Any failure in this block is
                        ' ignored, and the next pass tries again.
                        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_FTP_hb.tmp", Now.ToString("yyyy-MM-dd HH:mm:ss"), False, System.Text.Encoding.ASCII)
                        My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_FTP_hb.tmp", "w_FTP_hb.wes")
                    End If
                Catch ex As Exception

                End Try
            End If


            ' Acts only when a request file is present. canprocess only ever holds "YES" or
            ' "Heartbeat not received" in this form, so the second condition holds for both
            ' values. Without a request file, the Else branch checks only how old the heartbeat
            ' is.
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_FTPtofile.tis") = True And (canprocess = "YES" Or canprocess = "Heartbeat not received") Then
                WriteToDebug("Auth (001) - Waiting access To access File", "Auth")
                Dim tmpret As String
                Try
                    If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_FTPtofile.tmp") Then
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_FTPtofile.tmp")
                    End If
                    ' Renaming to .tmp claims the request before it is read, so a new .tis written
                    ' meanwhile is kept separate. If the rename throws, the pass ends and is
                    ' retried in 5 seconds.
                    My.Computer.FileSystem.RenameFile(Application.StartupPath & "\man_FTPtofile.tis", "man_FTPtofile.tmp")
                Catch ex As Exception
                    WriteToDebug("Auth Caught Ex (008) - " & ex.Message, "Auth")
                    tmrAuthentication.Interval = 5000
                    tmrAuthentication.Enabled = True
                    Exit Sub
                End Try

                ' If the read fails, tmpret is left empty and the request is dropped without
                ' changing canprocess.
                Try
                    tmpret = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\man_FTPtofile.tmp")
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_FTPtofile.tmp")
                Catch ex As Exception
                    WriteToDebug("Auth Caught Ex (007) - " & ex.Message, "Auth")
                    tmpret = ""

                End Try

                If tmpret <> "" Then
                    ' Comma-separated, and fields 2 and 3 are used, so at least four fields are
                    ' needed. Fewer fields, or a non-number in field 2, throw; the outer handler
                    ' catches this, logs it and retries in 5 seconds.
                    Dim tmpArray() As String = tmpret.Split(",")
                    ' Field 3, trimmed, must equal this program's folder with a trailing
                    ' backslash, compared without regard to case.
                    If tmpArray(3).TrimStart.TrimEnd.ToUpper = (Application.StartupPath & "\").ToUpper Then
                        'good to go
                        WriteToDebug("Auth (004) - Got Valid file checking second check", "Auth")
                        ' Field 2 minus 88 must equal today's DayOfWeek plus 1, where Sunday is 0.
                        ' On a Wednesday DayOfWeek is 3, so field 2 must read 92.
                        If ((DateAndTime.Now.DayOfWeek) + 1) = (CInt(tmpArray(2).TrimStart.TrimEnd) - 88) Then
                            WriteToDebug("Auth (005) - Passed Second check", "Auth")
                            tsDranoliaHB.Text = "HB Received:" & Now.ToString("HH:mm:ss")
                            canprocess = "YES"
                            gbl_LastHeartBeat = Now
                        Else
                            'failed second check
                            WriteToDebug("Auth (006) - Failed Second Check", "Auth")
                            canprocess = "Heartbeat not received"
                            tsDranoliaHB.Text = "Invalid Heartbeat"

                        End If
                    Else
                        canprocess = "Heartbeat not received"
                        tsDranoliaHB.Text = "Invalid Heartbeat"
                        WriteToDebug("Auth (003) - Got An invalid File", "Auth")
                    End If
                    Try
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_HTTPtofile.tmp")
                    Catch ex As Exception
                        tmrAuthentication.Interval = 5000
                        tmrAuthentication.Enabled = True
                        Exit Sub
                    End Try
                End If
            Else
                ' With no request file, the heartbeat times out 188 seconds after the last
                ' accepted one. Load sets the last heartbeat 150 seconds in the past, so a fresh
                ' start that never gets a valid file fails here about 38 seconds in. The main
                ' timer then exits on its next interval.
                If gbl_LastHeartBeat.AddSeconds(188) < Now Then
                    WriteToDebug("Auth (002) - Last Heart Beat timedout", "Auth")
                    canprocess = "Heartbeat not received"
                    tsDranoliaHB.Text = "Invalid Heartbeat"

                End If
            End If
            Threading.Thread.Sleep(500)
            tsDranoliaHB.BorderStyle = Border3DStyle.RaisedOuter
            Application.DoEvents()
        Catch ex As Exception
            WriteToDebug("Auth Caught Ex (001) - " & ex.Message, "Auth")
            tmrAuthentication.Interval = 5000
            tmrAuthentication.Enabled = True
        End Try
        WriteToDebug("Authentication Finish", "Auth")
        tmrAuthentication.Interval = 5000
        tmrAuthentication.Enabled = True
    End Sub
    ''' <summary>
    ''' Shows Status with a timestamp on the form. With mustpassthrough set, it also publishes the
    ''' line as w_db_status.wes, but only when the previous one has already been removed; otherwise
    ''' that update is not published.
    ''' </summary>
    Private Sub UpdateStatus(ByVal Status As String, Optional ByVal mustpassthrough As Boolean = False)
        Dim outstring As String = ""
        'Throttles the startus text so the use can read what has been done
        outstring = Now.ToString("yyyy-MM-dd HH:mm:ss") & ":" & vbCrLf & Status
        lblStatus.Text = outstring
        If mustpassthrough = True Then
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_status.wes") = False Then
                Dim tmpoutstring As String = ""
                tmpoutstring = Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & Status
                ' Line breaks become "|" and only the first 251 characters are kept. The
                ' 19-character timestamp and ": " take 21 of them, which leaves 230 for the status
                ' text.
                tmpoutstring = tmpoutstring.Replace(vbCrLf, "|")
                tmpoutstring = Mid(tmpoutstring, 1, 251)
                If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_status.tmp") Then
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\w_db_status.tmp")
                End If

                My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_status.tmp", tmpoutstring, False, System.Text.Encoding.ASCII)
                ' Written as .tmp and renamed, so the .wes name appears only once the text is
                ' complete.
                My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_db_status.tmp", "w_db_status.wes")
            End If
        End If

        ' DoEvents lets the label repaint, and it also handles any pending events, timer ticks
        ' included, in the middle of the caller's work.
        Application.DoEvents()
        ' With the menu item checked, every message other than "Waiting for Interval" holds the UI
        ' thread for 1.5 seconds. The idle message is left out, so waiting ticks stay short.
        If SlowStatusToolStripMenuItem.Checked Then
            If Not Status = "Waiting for Interval" Then
                Threading.Thread.Sleep(1500)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hands out one downloaded file per call. Only when w_db_DatabaseCDR.tis is absent is the
    ''' first file that GetFiles returns moved out of CDR. It is moved to .tmp and then renamed, so
    ''' the .tis name appears only after the move. The main timer calls this on every tick and again
    ''' after each routine.
    ''' </summary>
    Private Sub CheckForFileMoving()

        If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_DatabaseCDR.tis") = False Then
            'Does the directory exists ?
            If My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\CDR\") Then
                Dim mydir As New DirectoryInfo(Application.StartupPath & "\CDR\")

                Dim tmp_Files() As FileInfo = mydir.GetFiles()
                If tmp_Files.Count >= 1 Then
                    UpdateStatus("Moving tmp File")
                    Dim TMFile As FileInfo = tmp_Files(0)
                    My.Computer.FileSystem.MoveFile(TMFile.FullName, Application.StartupPath & "\w_db_DatabaseCDR.tmp")
                    My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_db_DatabaseCDR.tmp", "w_db_DatabaseCDR.tis")
                    ' The status bar shows the date of the last hand-off.
                    statLastConn.Text = Now.ToString("yyyy-MM-dd")
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Resolves a name taken from the server inside the CDR folder. It throws IOException when the
    ''' result lies outside the folder or is the folder itself. For example, "a.csv" resolves to
    ''' CDR\a.csv and is returned, while "..\x.csv" resolves to x.csv in the program folder, fails
    ''' the prefix test and throws.
    ''' </summary>
    Private Function GetCDRFilePath(ByVal FileName As String) As String
        ' The base path keeps its trailing separator, so a sibling folder such as CDRX does not
        ' pass the StartsWith test.
        Dim tmp_BaseFull As String = Path.GetFullPath(Application.StartupPath & "\CDR\")
        Dim tmp_Full As String = Path.GetFullPath(Path.Combine(tmp_BaseFull, FileName))
        If Not tmp_Full.StartsWith(tmp_BaseFull, StringComparison.OrdinalIgnoreCase) OrElse tmp_Full.Length = tmp_BaseFull.Length Then
            Throw New IOException("File name is outside the CDR folder: " & FileName)
        End If
        Return tmp_Full
    End Function
    ''' <summary>
    ''' Replaces any file of that name in CDR with the downloaded data, with the field separator
    ''' turned into commas: with separator "|", "a|b|c" is saved as "a,b,c". The text is written as
    ''' ASCII, so characters outside that range become "?".
    ''' </summary>
    Private Sub SaveIntoCDRFolder(ByVal FileName As String, ByVal FileData As String)
        If My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "/CDR") = False Then
            My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "/CDR")
        End If
        Dim tmp_FilePath As String = GetCDRFilePath(FileName)

        Dim tmpDataString As String = ""
        If My.Computer.FileSystem.FileExists(tmp_FilePath) Then
            ' The old file is deleted first, because the write below appends.
            My.Computer.FileSystem.DeleteFile(tmp_FilePath)
        End If
        If gbl_FieldSepChar = "" Then
            tmpDataString = FileData
        Else
            tmpDataString = FileData.Replace(gbl_FieldSepChar, ",")
        End If

        My.Computer.FileSystem.WriteAllText(tmp_FilePath, tmpDataString, True, System.Text.Encoding.ASCII)

    End Sub
    ''' <summary>
    ''' Deletes the file on the FTP server with a single request built in the same form as the
    ''' download URL. Any error is swallowed, so the file then stays on the server and matches again
    ''' on a later pass.
    ''' </summary>
    Private Sub DeleteCollectedFile(ByVal filename As String)
        'Removes the collected file from the server

        Dim tmp_dubSpacer As String = ""
        If My.Computer.FileSystem.FileExists("PBX_MustUseDoubleSpacer.txt") = True Then
            tmp_dubSpacer = "/"
        Else
            tmp_dubSpacer = ""
        End If
        Try
            Dim request As System.Net.FtpWebRequest = System.Net.WebRequest.Create("ftp://" & gbl_IPAddr & tmp_dubSpacer & gbl_Path & "/" & filename)
            request.Credentials = New System.Net.NetworkCredential(gbl_UserName, gbl_Password)
            request.KeepAlive = True
            request.Method = System.Net.WebRequestMethods.Ftp.DeleteFile
            ' With Proxy set to Nothing, the request goes directly to the server instead of
            ' through a system proxy.
            request.Proxy = Nothing
            request.GetResponse().Close()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Routine 1 over plain FTP. It lists the configured directory, then downloads each matching
    ''' name, saves it into CDR and deletes it on the server. With gbl_FileName "*", a name matches
    ''' on its extension; otherwise only the exact name plus extension matches, without regard to
    ''' case. Any exception ends the whole pass, and CHECKING.txt in the current directory gets
    ''' either "100" or "PROB:" with the message.
    ''' </summary>
    Private Sub TryAndGetData_Normal()

        Dim tmp_dubSpacer As String = ""
        ' Same flag file and URL form as in DeleteCollectedFile, so the listing, download and
        ' delete all address the same directory.
        If My.Computer.FileSystem.FileExists("PBX_MustUseDoubleSpacer.txt") = True Then
            tmp_dubSpacer = "/"
        Else
            tmp_dubSpacer = ""
        End If

        UpdateStatus("Checking for new data")


        Dim request1 As System.Net.FtpWebRequest = System.Net.WebRequest.Create("ftp://" & gbl_IPAddr & tmp_dubSpacer & gbl_Path)
        request1.Credentials = New System.Net.NetworkCredential(gbl_UserName, gbl_Password)
        request1.KeepAlive = True
        request1.Method = System.Net.WebRequestMethods.Ftp.ListDirectory
        Try
            Dim rdr As New StreamReader(request1.GetResponse().GetResponseStream())

            'Look at each file
            Dim tmpFileArray() As String = rdr.ReadToEnd.Split(vbCr)
            ' The listing is split on CR only, so the LF of each CRLF stays at the front of the
            ' next name.
            rdr.Close()

            For Each file In tmpFileArray


                ' Trimming removes that leftover LF: "a.csv\r\nb.csv\r\n" yields "a.csv", "b.csv"
                ' and a final blank entry, which is reported as a blank name.
                file = file.TrimStart.TrimEnd
                UpdateStatus("File Found (" & file & ")")

                If file <> "" Then
                    If gbl_FileName = "*" Then 'Less restricted filename
                        UpdateStatus("Transporting file(s) that match *" & gbl_FileExtension, True)
                        ' Compares the last four characters (a shorter name whole), so the
                        ' extension must include its dot, e.g. ".csv".
                        If Strings.Right(file, 4) = gbl_FileExtension Then
                            'collect the file
                            'Create new ftri request to collect the file
                            Dim tmprequest As System.Net.FtpWebRequest = System.Net.WebRequest.Create("ftp://" & gbl_IPAddr & tmp_dubSpacer & gbl_Path & "/" & file)
                            tmprequest.Credentials = request1.Credentials
                            tmprequest.KeepAlive = True
                            tmprequest.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
                            tmprequest.Proxy = Nothing
                            ' Allows up to 600000 ms, which is ten minutes, for reading the
                            ' download stream.
                            tmprequest.ReadWriteTimeout = 600000
                            UpdateStatus("Downloading file " & file)
                            Dim tmp_SReader As New StreamReader(tmprequest.GetResponse().GetResponseStream())
                            Dim tmpDataString As String = ""
                            ' The whole file is read into memory as text before it is saved.
                            tmpDataString = tmp_SReader.ReadToEnd
                            tmp_SReader.Close()
                            UpdateStatus("Saving data for file " & file)
                            'write The data to the CDR folder
                            SaveIntoCDRFolder(file, tmpDataString)
                            UpdateStatus("Cleaning Up file " & file)
                            'Removes the current file from the server
                            DeleteCollectedFile(file)
                        End If

                    Else ' Specific file name is being searched for
                        ' Both sides are lowercased: name "CDR" with extension ".TXT" gives
                        ' "cdr.txt", which matches a server file named "Cdr.Txt".
                        If gbl_FileName.ToLower & gbl_FileExtension.ToLower = file.ToLower Then
                            UpdateStatus("Transporting a specific file: " & file, True)
                            'collect the file 

                            'Create new ftri request to collect the file
                            Dim tmprequest As System.Net.FtpWebRequest = System.Net.WebRequest.Create("ftp://" & gbl_IPAddr & tmp_dubSpacer & gbl_Path & "/" & file)
                            tmprequest.Credentials = request1.Credentials
                            tmprequest.KeepAlive = True
                            tmprequest.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
                            tmprequest.Proxy = Nothing
                            tmprequest.ReadWriteTimeout = 600000
                            UpdateStatus("Downloading file " & file)

                            Dim tmp_SReader As New StreamReader(tmprequest.GetResponse().GetResponseStream())
                            Dim tmpDataString As String = ""
                            tmpDataString = tmp_SReader.ReadToEnd
                            tmp_SReader.Close()
                            UpdateStatus("Saving data")
                            'write The data to the CDR folder 
                            SaveIntoCDRFolder(file, tmpDataString)
                            UpdateStatus("Cleaning Up")
                            'Removes the current file from the server
                            DeleteCollectedFile(file)

                        End If
                    End If

                Else
                    UpdateStatus("File Found: File name is blank")
                End If

            Next
            ' Appended only when the loop over every name finishes without an exception.
            My.Computer.FileSystem.WriteAllText("CHECKING.txt", "100" & vbCrLf, True)
        Catch ex As Exception
            UpdateStatus("There was a problem:" & ex.Message)
            My.Computer.FileSystem.WriteAllText("CHECKING.txt", "PROB:" & ex.Message & vbCrLf, True)

        End Try
        ' Runs after both success and failure, so the end of each pass is always published.
        UpdateStatus("Done Checking", True)
    End Sub
    ''' <summary>
    ''' Routine 1 over SFTP. It connects with password login, lists the server's root directory, and
    ''' downloads each entry whose name contains the extension and whose write time is later than
    ''' the watermark. The watermark then moves to the newest downloaded write time and is saved to
    ''' w_sFTP_Lastid.tis. Files are not deleted on the server, so the watermark is what keeps them
    ''' from being collected twice.
    ''' </summary>
    Private Sub TryAndGetData_sFTP()

        Dim tmp_dubSpacer As String = ""
        If My.Computer.FileSystem.FileExists("PBX_MustUseDoubleSpacer.txt") = True Then
            tmp_dubSpacer = "/"

            WriteToDebug("Double Spacer used", "NORMAL")
        Else
            tmp_dubSpacer = ""
            WriteToDebug("Double Spacer NOT used", "NORMAL")
        End If
        ' An address in the form host:port sets both values; otherwise the default SFTP port 22 is
        ' used. For "host:2222", IndexOf(":") returns 4, counting from zero. Mid counts from 1, so
        ' it reads from position 6 for the port "2222" and takes 4 characters for the host "host".
        Dim ThePort As Integer = 22
        Dim TheHost As String = gbl_IPAddr
        If gbl_IPAddr.Contains(":") Then
            WriteToDebug("Contains :", "NORMAL")
            ThePort = Mid(gbl_IPAddr, gbl_IPAddr.IndexOf(":") + 2)
            TheHost = Mid(gbl_IPAddr, 1, gbl_IPAddr.IndexOf(":"))
            WriteToDebug("IP:" & TheHost, "NORMAL")
            WriteToDebug("Port:" & ThePort.ToString, "NORMAL")
        Else
            WriteToDebug("IP:" & gbl_IPAddr, "NORMAL")
            WriteToDebug("Default Port Set to:" & ThePort.ToString, "NORMAL")
        End If


        Try
            Dim IsConnected As Boolean = False

            Dim sftpclient As New SftpClient(TheHost, ThePort, gbl_UserName, gbl_Password)
            WriteToDebug("Client Created", "NORMAL")
            Try
                WriteToDebug("Trying to connect", "NORMAL")
                ' A failed connect is only logged and leaves IsConnected False. The pass then logs
                ' that it is not connected and ends without saving the watermark.
                sftpclient.Connect()
                WriteToDebug("Through connect", "NORMAL")
                If sftpclient.IsConnected Then
                    IsConnected = True

                    WriteToDebug("I am Connected", "NORMAL")
                Else
                    IsConnected = False
                    WriteToDebug("FAILED to connect", "NORMAL")
                End If

            Catch ex As Exception
                WriteToDebug("Problem in connecting function", "NORMAL")
            End Try

            If IsConnected Then
                ' Downloads are written straight into CDR, so it must exist as for the FTP path.
                My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "\CDR")
                'Read the directory
                Dim TheList As List(Of SftpFile) = sftpclient.ListDirectory("/", Nothing)
                If TheList.Count >= 1 Then
                    WriteToDebug("Got a directory listing.TheList.Count =" & TheList.Count.ToString, "NORMAL")
                Else
                    WriteToDebug("Directory listing blank or did not get", "NORMAL")
                End If

                ' The watermark this run started from, as the listing need not be in time order.
                Dim tmp_StartWatermark As DateTime = gbl_LastData_DateTime
                For Each item As SftpFile In TheList
                    ' Contains finds the extension anywhere in the name, so ".csv" also matches
                    ' "a.csv.bak". A write time equal to the starting watermark counts as already
                    ' collected.
                    If item.Name.Contains(gbl_FileExtension) = True And item.LastWriteTime > tmp_StartWatermark Then
                        'Found the file that we want

                        Try
                            WriteToDebug("Got Valid file", "NORMAL")
                            UpdateStatus("File Found (" & item.Name & ")")
                            ' The name is checked against the CDR folder before the local file is
                            ' created. A rejected name throws into the Catch below, and only that
                            ' entry is skipped.
                            Using fs As Stream = File.Create(GetCDRFilePath(item.Name))
                                WriteToDebug("Starting Download", "NORMAL")
                                sftpclient.DownloadFile("/" & item.Name, fs, Nothing)
                                UpdateStatus("File Has Downloaded " & item.Name)
                                ' The watermark advances to the newest downloaded file's write time
                                ' and is saved after the loop, so a restart resumes from it.
                                If item.LastWriteTime > gbl_LastData_DateTime Then gbl_LastData_DateTime = item.LastWriteTime

                                WriteToDebug("LD has been updated", "NORMAL")
                            End Using
                        Catch ex As Exception
                            ' A failed download is logged and the loop goes on. The watermark was
                            ' not moved for this file, because the update follows DownloadFile.
                            WriteToDebug("PROBLEM in the download section", "NORMAL")
                        End Try
                    Else
                        WriteToDebug("Got old file or non- " & gbl_FileExtension & " file. File Name=" & item.Name & "| DateTime=" & item.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss"), "NORMAL")
                    End If
                Next

                Try
                    ' Saved even when nothing was downloaded, in the exact "yyyy-MM-dd HH:mm:ss"
                    ' pattern that ReadFilesIntoGbl parses with ParseExact.
                    My.Computer.FileSystem.WriteAllText("w_sFTP_Lastid.tis", gbl_LastData_DateTime.ToString("yyyy-MM-dd HH:mm:ss"), False, System.Text.Encoding.ASCII)

                    WriteToDebug("Last Unique id saved as " & gbl_LastData_DateTime.ToString("yyyy-MM-dd HH:mm:ss.fff"), "NORMAL")
                Catch ex As Exception
                    WriteToDebug("PROBLEM Could not up the gbl_LastData_DateTime", "NORMAL")
                End Try

            Else
                WriteToDebug("The Client is not connected", "NORMAL")
            End If
            sftpclient.Dispose()

        Catch ex As Exception
            UpdateStatus("There was a problem:" & ex.Message)
            My.Computer.FileSystem.WriteAllText("CHECKING.txt", "PROB:" & ex.Message & vbCrLf, True)
        End Try
        UpdateStatus("Done Checking", True)
    End Sub

    ''' <summary>
    ''' Stops the timer for the whole handler. The routines call UpdateStatus, and its DoEvents
    ''' could otherwise run this handler again inside itself. Each tick first tries to hand out a
    ''' waiting CDR file, then counts toward the interval.
    ''' </summary>
    Private Sub tmrMainChat_Tick(sender As Object, e As EventArgs) Handles tmrMainChat.Tick
        tmrMainChat.Enabled = False
        gbl_TmrTick += 1


        WriteToDebug("Checking for file move", "NORMAL")
        'check for file movements 'w_db_DatabaseCDR.tis'
        CheckForFileMoving()

        ' gbl_interval / 1000 is the interval in seconds, as a Double. A routine runs when the
        ' tick count is a multiple of it, and the count then goes back to 0. With the default of
        ' 30000, that is every 30th tick.
        If gbl_TmrTick Mod (gbl_interval / 1000) = 0 Then
            WriteToDebug("Begin MainChat tmr", "NORMAL")
            gbl_TmrTick = 0


            ' Any value other than "YES" publishes the reason and ends the application.
            If canprocess.ToUpper = "YES" Then
                WriteToDebug("Can Process = Yes", "NORMAL")
                WriteToDebug("Routine #" & gbl_RoutineNum.ToString, "NORMAL")
                Select Case gbl_RoutineNum
                    Case 1
                        If gbl_sFTP Then
                            WriteToDebug("sFTP - Start", "NORMAL")
                            TryAndGetData_sFTP()
                            WriteToDebug("sFTP - Done", "NORMAL")
                        Else
                            WriteToDebug("Normal FTP - Start", "NORMAL")
                            TryAndGetData_Normal()
                            WriteToDebug("Normal FTP - End", "NORMAL")
                        End If

                    Case 2 'Directory Listing
                        Routine2_sFTP_DirectoyListing()
                    Case Else
                        WriteToDebug("No Routine Selected", "NORMAL")
                End Select
                WriteToDebug("Check for file move", "NORMAL")
                CheckForFileMoving()
                WriteToDebug("DONE - Check for file move", "NORMAL")

            Else
                WriteToDebug("Can Process = No", "NORMAL")
                UpdateStatus("Problem Authenticating: " & canprocess.ToString, True)
                ' Application.Exit does not leave this handler, so the remaining lines,
                ' re-enabling the timer included, still run before the message loop stops.
                Application.Exit()
            End If

        Else
            WriteToDebug("Waiting for Interval", "NORMAL")

            UpdateStatus("Waiting for Interval")
        End If
        WriteToDebug("End MainChat tmr", "NORMAL")

        tmrMainChat.Enabled = True
    End Sub

    ''' <summary>
    ''' Routine 2 over SFTP. Instead of a time watermark, it keeps the names already collected in
    ''' PBX_LastDirectoryListing.txt. Each root entry is looked up in that list: a known name is
    ''' marked as still present, and an unknown name containing the extension is downloaded into CDR
    ''' and added. The saved list holds only names seen in this listing, so a name that leaves the
    ''' server is dropped and would be fetched again if it returned.
    ''' </summary>
    Private Sub Routine2_sFTP_DirectoyListing()

        Dim tmp_dubSpacer As String = ""
        If My.Computer.FileSystem.FileExists("PBX_MustUseDoubleSpacer.txt") = True Then
            tmp_dubSpacer = "/"
            WriteToDebug("Double Spacer used", "NORMAL")
        Else
            tmp_dubSpacer = ""
            WriteToDebug("Double Spacer NOT used", "NORMAL")
        End If
        Dim ThePort As Integer = 22
        Dim TheHost As String = gbl_IPAddr
        If gbl_IPAddr.Contains(":") Then
            WriteToDebug("Contains :", "NORMAL")
            ThePort = Mid(gbl_IPAddr, gbl_IPAddr.IndexOf(":") + 2)
            TheHost = Mid(gbl_IPAddr, 1, gbl_IPAddr.IndexOf(":"))
            WriteToDebug("IP:" & TheHost, "NORMAL")
            WriteToDebug("Port:" & ThePort.ToString, "NORMAL")
        Else
            WriteToDebug("IP:" & gbl_IPAddr, "NORMAL")
            WriteToDebug("Default Port Set to:" & ThePort.ToString, "NORMAL")
        End If
        ' Loaded before connecting. If the file does not exist, the list is empty and every
        ' matching file on the server is downloaded.
        Dim tmp_PrevTimeStampList As List(Of FileDetails) = R2_GetPreviousList()
        Try
            Dim IsConnected As Boolean = False

            Dim sftpclient As New SftpClient(TheHost, ThePort, gbl_UserName, gbl_Password)
            WriteToDebug("Client Created", "NORMAL")
            Try
                WriteToDebug("Trying to connect", "NORMAL")
                sftpclient.Connect()
                WriteToDebug("Through connect", "NORMAL")
                If sftpclient.IsConnected Then
                    IsConnected = True

                    WriteToDebug("I am Connected", "NORMAL")
                Else
                    IsConnected = False
                    WriteToDebug("FAILED to connect", "NORMAL")
                End If

            Catch ex As Exception
                WriteToDebug("Problem in connecting function", "NORMAL")
            End Try

            If IsConnected Then
                ' Downloads are written straight into CDR, so it must exist as for the FTP path.
                My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "\CDR")
                'Read the directory
                Dim TheList As List(Of SftpFile) = sftpclient.ListDirectory("/", Nothing)
                If TheList.Count >= 1 Then
                    WriteToDebug("Got a directory listing.TheList.Count =" & TheList.Count.ToString, "NORMAL")
                Else
                    WriteToDebug("Directory listing blank or did not get", "NORMAL")
                End If

                For Each item As SftpFile In TheList
                    'check against list
                    Dim tmp_FoundItem As Boolean = False
                    ' A linear search on the exact, case-sensitive name, which stops at the first
                    ' match.
                    For tmp_PrevIndex As Integer = 0 To tmp_PrevTimeStampList.Count - 1
                        ' TPrD is a copy, so changing it alone would leave the list unchanged; it
                        ' is written back at the same index.
                        Dim TPrD As FileDetails = tmp_PrevTimeStampList(tmp_PrevIndex)
                        If TPrD.FileName = item.Name Then
                            TPrD.OnLiveSystem = True
                            tmp_PrevTimeStampList(tmp_PrevIndex) = TPrD
                            tmp_FoundItem = True
                            Exit For
                        End If
                    Next


                    ' Names already in the list are skipped whatever their write time. A new name
                    ' needs the extension somewhere in it.
                    If tmp_FoundItem = False And item.Name.Contains(gbl_FileExtension) Then

                        'Found the file that we want
                        Try
                            WriteToDebug("Got Valid file", "NORMAL")
                            UpdateStatus("File Found (" & item.Name & ")")
                            Using fs As Stream = File.Create(GetCDRFilePath(item.Name))
                                WriteToDebug("Starting Download", "NORMAL")
                                sftpclient.DownloadFile("/" & item.Name, fs, Nothing)
                                UpdateStatus("File Has Downloaded " & item.Name)
                                Dim tmp_FileDetails As FileDetails
                                tmp_FileDetails.FileName = item.Name
                                tmp_FileDetails.OnLiveSystem = True
                                ' The entry is added only after DownloadFile returns, so a failed
                                ' download is not recorded and is tried again on the next pass.
                                tmp_PrevTimeStampList.Add(tmp_FileDetails)

                                ' Holds the write time of the last file downloaded in listing
                                ' order, which need not be the newest. This routine saves it but
                                ' does not read it back.
                                gbl_LastData_DateTime = item.LastWriteTime

                                WriteToDebug("LD has been updated", "NORMAL")
                            End Using
                        Catch ex As Exception
                            WriteToDebug("PROBLEM in the download section", "NORMAL")
                        End Try
                    Else
                        WriteToDebug("Got a prev file or non- " & gbl_FileExtension & " file. File Name=" & item.Name & "| DateTime=" & item.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss"), "NORMAL")
                    End If
                Next

                Try
                    My.Computer.FileSystem.WriteAllText("w_sFTP_Lastid.tis", gbl_LastData_DateTime.ToString("yyyy-MM-dd HH:mm:ss"), False, System.Text.Encoding.ASCII)

                    WriteToDebug("Last Unique id saved as " & gbl_LastData_DateTime.ToString("yyyy-MM-dd HH:mm:ss.fff"), "NORMAL")
                Catch ex As Exception
                    WriteToDebug("PROBLEM Could not up the gbl_LastData_DateTime", "NORMAL")
                End Try
                'Save the listing to file
                Try
                    ' Any error while saving the list is ignored.
                    R2_SavePreviousList(tmp_PrevTimeStampList)
                Catch ex As Exception

                End Try


            Else
                WriteToDebug("The Client is not connected", "NORMAL")
            End If
            sftpclient.Dispose()

        Catch ex As Exception
            UpdateStatus("There was a problem:" & ex.Message)
            My.Computer.FileSystem.WriteAllText("CHECKING.txt", "PROB:" & ex.Message & vbCrLf, True)
        End Try
        UpdateStatus("Done Checking", True)
    End Sub

    ''' <summary>
    ''' Reads PBX_LastDirectoryListing.txt from the current directory, one trimmed name per line,
    ''' with each entry marked as not yet seen. A blank line gives an entry with an empty name,
    ''' which no server entry matches. A missing file gives an empty list.
    ''' </summary>
    Private Function R2_GetPreviousList() As List(Of FileDetails)
        Dim OutputList As New List(Of FileDetails)
        If My.Computer.FileSystem.FileExists("PBX_LastDirectoryListing.txt") = True Then
            Dim MyFile As New StreamReader("PBX_LastDirectoryListing.txt", System.Text.Encoding.Default)
            Dim slinedata As String = ""
            ' Peek returns -1 at the end of the stream, which ends the loop.
            Do While Not MyFile.Peek = -1
                Try
                    slinedata = MyFile.ReadLine
                    slinedata = slinedata.TrimStart.TrimEnd
                    Dim tmp_FileDetails As New FileDetails
                    tmp_FileDetails.FileName = slinedata
                    tmp_FileDetails.OnLiveSystem = False

                    OutputList.Add(tmp_FileDetails)
                Catch ex As Exception

                End Try
            Loop
            MyFile.Close()
        End If
        Return OutputList

    End Function


    ''' <summary>
    ''' Writes the names marked as seen, one per line. The first name overwrites the file and each
    ''' later one appends. When no entry is marked, nothing is written and the old file stays as it
    ''' was, so an empty listing keeps the previous names.
    ''' </summary>
    Private Sub R2_SavePreviousList(ByVal ListToSave As List(Of FileDetails))
        Dim loopid As Integer = 0

        For Each item In ListToSave
            If item.OnLiveSystem = True Then
                If loopid = 0 Then
                    My.Computer.FileSystem.WriteAllText("PBX_LastDirectoryListing.txt", item.FileName & vbCrLf, False)
                Else
                    My.Computer.FileSystem.WriteAllText("PBX_LastDirectoryListing.txt", item.FileName & vbCrLf, True)
                End If
                loopid += 1
            End If
        Next



    End Sub

    ''' <summary>
    ''' Asks for a password. Only when it equals a fixed value, compared without regard to case,
    ''' does it open the settings form and reload every setting. Returns True only in that case.
    ''' frmPassword and frmSettings are default instances, so after Dispose the next use creates a
    ''' new form.
    ''' </summary>
    Private Function GetSettingsForm(Optional ByVal mustdisplaymessage As Boolean = False) As Boolean
        Dim outputBool As Boolean = False
        If mustdisplaymessage = True Then
            MessageBox.Show("It appears that some settings are missing/need to be confirmed.", "Missing settings", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If

        frmPassword.ShowDialog()

        ' Read before Dispose, while the form still holds the value.
        Dim PasswordEntered As String = frmPassword.PasswordEntered
        frmPassword.Dispose()
        If PasswordEntered.ToUpper = "TIS" Then
            frmSettings.ShowDialog()
            frmSettings.Dispose()
            outputBool = True
            ReadFilesIntoGbl()

        End If
        Return outputBool
    End Function

    ''' <summary>
    ''' Loads each setting, trimmed, from its own text file in the current directory. Every read has
    ''' its own Try, so a missing or bad file resets only that setting to its default and the rest
    ''' still load. Finally it sets the window title and the status bar from the values read.
    ''' </summary>
    Private Sub ReadFilesIntoGbl()
        'Reads in the gbl variables which are then written to the debugging file
        WriteToDebug("Begin ReadFileIntoGbl", "NORMAL")
        Dim tmpret As String

        Try
            If My.Computer.FileSystem.FileExists("PBX_FieldSep.txt") Then
                Dim tmpsep As String = ""
                tmpsep = My.Computer.FileSystem.ReadAllText("PBX_FieldSep.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                gbl_FieldSepChar = tmpsep
            Else
                gbl_FieldSepChar = ""

            End If
        Catch ex As Exception
            gbl_FieldSepChar = ""
        End Try


        Try
            If My.Computer.FileSystem.FileExists("PBX_Interval.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_Interval.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                ' Stored in seconds, so "45" gives 45000. A non-number throws and falls back to
                ' 30000, which is 30 seconds.
                gbl_interval = CInt(tmpret2) * 1000
            Else
                gbl_interval = 30000
            End If
        Catch ex As Exception
            gbl_interval = 30000
        End Try



        Try
            If My.Computer.FileSystem.FileExists("PBX_Username.txt") Then
                gbl_UserName = My.Computer.FileSystem.ReadAllText("PBX_Username.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
            Else
                gbl_UserName = ""
            End If
        Catch ex As Exception
            gbl_UserName = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_Password.txt") Then
                gbl_Password = My.Computer.FileSystem.ReadAllText("PBX_Password.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
            Else
                gbl_Password = ""
            End If
        Catch ex As Exception
            gbl_Password = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_IPAddr.txt") Then
                gbl_IPAddr = My.Computer.FileSystem.ReadAllText("PBX_IPAddr.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
            Else
                gbl_IPAddr = ""
            End If
        Catch ex As Exception
            gbl_IPAddr = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_GTMCorection.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_GTMCorection.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                Try
                    ' A value that is not an integer gives 0.
                    gbl_GMTCorrection = CInt(tmpret2)
                Catch ex As Exception
                    gbl_GMTCorrection = 0
                End Try

            Else
                gbl_GMTCorrection = 0
            End If
        Catch ex As Exception
            gbl_GMTCorrection = 0
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_Path.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_Path.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                gbl_Path = tmpret2
            Else
                ' Without the file, the root "/" is used.
                gbl_Path = "/"
            End If
        Catch ex As Exception
            gbl_Path = "/"
        End Try


        Try
            If My.Computer.FileSystem.FileExists("PBX_FileName.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_FileName.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                gbl_FileName = tmpret2
            Else
                gbl_FileName = ""
            End If
        Catch ex As Exception
            gbl_FileName = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_sFTP.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_sFTP.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                ' "YES", compared without regard to case, selects SFTP; any other text selects
                ' plain FTP.
                If tmpret2.ToUpper = "YES" Then
                    gbl_sFTP = True
                Else
                    gbl_sFTP = False
                End If
            Else
                gbl_sFTP = False
            End If
        Catch ex As Exception
            gbl_sFTP = False
        End Try
        'gbl_LastData_DateTime
        Try
            If My.Computer.FileSystem.FileExists("w_sFTP_Lastid.tis") Then
                Dim tmpret3 As String = ""
                tmpret3 = My.Computer.FileSystem.ReadAllText("w_sFTP_Lastid.tis", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                ' Must match the pattern written after each SFTP pass. A missing or unparsable
                ' file sets the watermark two hours before now, so on a first run only files
                ' written in the last two hours are collected.
                gbl_LastData_DateTime = DateTime.ParseExact(tmpret3, "yyyy-MM-dd HH:mm:ss", Nothing)
                WriteToDebug("Got LastData DateTime = " & gbl_LastData_DateTime.ToString("yyyy-MM-dd HH:mm:ss"), "NORMAL")
            Else
                gbl_LastData_DateTime = Now.AddHours(-2)
                WriteToDebug("The gbl_LastData_dateTime file did not exist have default to: " & gbl_LastData_DateTime.ToString("yyyy-MM-dd HH:mm:ss"), "NORMAL")
            End If
        Catch ex As Exception
            WriteToDebug("Problem getting the gbl_LastData_dateTime", "NORMAL")
            gbl_LastData_DateTime = Now.AddHours(-2)
        End Try


        Try
            If My.Computer.FileSystem.FileExists("PBX_Extension.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_Extension.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                gbl_FileExtension = tmpret2
            Else
                gbl_FileExtension = ""
            End If
        Catch ex As Exception
            gbl_FileExtension = ""
        End Try
        tmpret = ""
        If My.Computer.FileSystem.FileExists("DisplayName.txt") Then
            Try
                ' Optional text appended to the window title after the version.
                tmpret = My.Computer.FileSystem.ReadAllText("DisplayName.txt")
                tmpret = tmpret.TrimStart.TrimEnd
            Catch ex As Exception
                tmpret = ""
            End Try
        End If
        If tmpret <> "" Then
            'Display Name is something that can be added so the user knows what dataset is 
            Me.Text = Gbl_TheMainHeading_Version & "-" & tmpret
        Else
            Me.Text = Gbl_TheMainHeading_Version
        End If

        'gbl_RoutineNum
        Try
            If My.Computer.FileSystem.FileExists("PBX_RoutineNum.txt") Then
                Dim tmpret2 As String = ""
                tmpret2 = My.Computer.FileSystem.ReadAllText("PBX_RoutineNum.txt", System.Text.Encoding.ASCII).TrimStart.TrimEnd
                ' A non-number throws and falls back to routine 1.
                gbl_RoutineNum = CInt(tmpret2)
            Else
                gbl_RoutineNum = 1
            End If
        Catch ex As Exception
            gbl_RoutineNum = 1
        End Try

        statPBXIP.Text = "IP Addr: " & gbl_IPAddr.ToString
        ' Shown in seconds: 30000 gives "Checking every: 30s".
        statInterval.Text = "Checking every: " & (gbl_interval / 1000).ToString & "s"
        WriteToDebug("End ReadFileIntoGbl", "NORMAL")
    End Sub

    ''' <summary>
    ''' Stops the main timer while the dialogs are open, because WinForms timers still tick under a
    ''' modal dialog and a routine could otherwise run while settings change. The authentication
    ''' timer keeps running.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        tmrMainChat.Enabled = False
        GetSettingsForm()
        tmrMainChat.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns True only when this call created the named semaphore, meaning no copy from the same
    ''' folder holds it. If the constructor throws, createdNew stays False, so the result is False.
    ''' </summary>
    Private Function Create_Check_Semaphore() As Boolean
        Dim outputbool As Boolean
        Dim mutexName As String = ""
        ' The name depends on the install folder: "C:\Apps\M" gives "CAPPSMDRANOLIAHTTP.EXE".
        ' Copies in different folders can therefore run together.
        mutexName = Application.StartupPath & "DranoliaHttp.exe"
        mutexName = mutexName.Replace("\", "")
        mutexName = mutexName.Replace(":", "")
        mutexName = mutexName.ToUpper
        Try
            TheFirstSemaphore = New System.Threading.Semaphore(1, 1, mutexName, outputbool)
        Catch ex As Exception

        End Try
        If outputbool = True Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The order matters: debug mode is set first so later logging works, then come the instance
    ''' checks, then the settings, and only then the timers.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Routine Starts up here
        If My.Computer.FileSystem.FileExists("usedebug.tis") Then
            ' usedebug.tis is looked up in the current directory, and debug mode stays on for the
            ' life of the process.
            gbl_UseDebug = True
        End If

        ' When more than one DHS_LCU process is running, the duplicate DranoliaFTP check is
        ' skipped.
        Dim processcheck As Process() = Process.GetProcessesByName("DHS_LCU")
        If processcheck.Count > 1 Then

        Else
            processcheck = Process.GetProcessesByName("DranoliaFTP")
            If processcheck.Count > 1 Then
                MessageBox.Show("There is already an instance of the DranoliaFTP running.")
                ' Application.Exit does not return from Load, so the semaphore check and the rest
                ' below still run.
                Application.Exit()

            End If
        End If

        If Create_Check_Semaphore() Then

            gblAlreadyRunning = False

        Else


            gblAlreadyRunning = True

        End If


        If gblAlreadyRunning = True Then
            Application.Exit()
        Else

            gbl_TmrTick = 0

            WriteToDebug("Application Started", "NORMAL")


            gbl_LastConn = Now.AddYears(-10)
            ' Set 150 seconds in the past, which against the 188 second limit leaves 38 seconds
            ' for the first valid heartbeat.
            gbl_LastHeartBeat = Now.AddSeconds(-150)
            statPBXIP.Text = ""
            statLastConn.Text = "Last Con: ?????"


            ReadFilesIntoGbl()


            ' User name, password and address must all be non-empty. Otherwise the settings dialog
            ' is forced, and the application quits if the password is not accepted.
            If gbl_UserName <> "" And gbl_Password <> "" And gbl_IPAddr <> "" Then

            Else
                Dim gblSettingCollected As Boolean = GetSettingsForm(True)
                If gblSettingCollected = False Then
                    Application.Exit()
                    Exit Sub
                End If
            End If

            'Start the authentication timer
            tmrAuthentication.Interval = 10
            ' A 10 ms interval makes the first authentication pass run almost at once; the handler
            ' then switches itself to 5 seconds.
            tmrAuthentication.Enabled = True

            Application.DoEvents()

            UpdateStatus("Application Started", True)
            ' Started last, so the first routine runs with the settings loaded and authentication
            ' already under way.
            tmrMainChat.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' UpdateStatus reads this item's Checked state; the handler itself does nothing.
    ''' </summary>
    Private Sub SlowStatusToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SlowStatusToolStripMenuItem.Click


    End Sub

    ' Under Mono a quit taken by a tick's DoEvents leaves Application.Run waiting with no window, so the process ends here.
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub

    ' Application.Exit raises no FormClosed under Mono; closing the form does.
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
