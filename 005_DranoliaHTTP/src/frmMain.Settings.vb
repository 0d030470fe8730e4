' Reads the application's settings from small text files into gbl_ values, giving each value a
' fixed default when its file is missing, empty or cannot be converted. ReadFilesIntoGbl first
' reads the connection, credential, interval, time-offset, certificate and client settings. It
' then sets the window title and rebuilds the duplicate-checking lists from LastData.tis. Next it
' restores the last-collected position for the configured PBX type from w_db_Lastid.tis, and
' finally shows the address and interval in the status bar. The PBX type has to be read before the
' position step, because that value alone decides which position is restored and whether it is an
' integer or a date.
Imports System.Net.Mail
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Net.Sockets

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every settings file except LastData.tis is named by a relative path, so it is resolved
    ''' against the process's current directory, not Application.StartupPath. Each read has its own
    ''' Try, so one bad file resets only its own value and the later reads still run.
    ''' </summary>
    Private Sub ReadFilesIntoGbl()

        WriteToDebug("Begin ReadFileIntoGbl", "NORMAL")

        Dim DisplayName As String
        Dim MUST_USE_CERT_AUTH_STR As String

        'Read the 3000 filename into memory
        Try
            ' A missing file and a failed read both give an empty file name. TrimStart().TrimEnd()
            ' removes surrounding spaces and line breaks, so a trailing newline in the file does
            ' not become part of the value.
            If My.Computer.FileSystem.FileExists("PBX_FileName.txt") = True Then
                Dim strReadFile As String = ""
                ' ASCII decoding replaces any byte above 127 with '?', so these settings files are
                ' only read correctly as plain ASCII text.
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_FileName.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                gbl_FileName = strReadFile
            Else
                gbl_FileName = ""
            End If
        Catch ex As Exception
            gbl_FileName = ""
        End Try
        Try
            If My.Computer.FileSystem.FileExists("PBX_Type.txt") = True Then
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_Type.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' A non-numeric value makes CInt throw, which lands in the catch. A bad file and a
                ' missing file therefore both give -1. That value matches none of the types tested
                ' further down, so it selects the general last-position branch at the end.
                gbl_PBXType = CInt(strReadFile)
            Else
                gbl_PBXType = -1
            End If
        Catch ex As Exception
            gbl_PBXType = -1
        End Try

        'Read the interval filename into memory
        Try
            If My.Computer.FileSystem.FileExists("PBX_Interval.txt") = True Then
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_Interval.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' The file holds seconds and the value is kept in milliseconds: a file containing
                ' 45 gives 45000. A missing or non-numeric file gives 30000, which the status bar
                ' later shows as 30s.
                gbl_interval = CInt(strReadFile) * 1000
            Else
                gbl_interval = 30000
            End If
        Catch ex As Exception
            gbl_interval = 30000
        End Try

        'Read HTTP user into memory
        Try
            If My.Computer.FileSystem.FileExists("PBX_Username.txt") = True Then
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_Username.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' A missing file and a failed read both leave the user name empty.
                gbl_Username = strReadFile
            Else
                gbl_Username = ""
            End If
        Catch ex As Exception
            gbl_Username = ""
        End Try

        'Read HTTP pass into memory
        Try
            If My.Computer.FileSystem.FileExists("PBX_Password.txt") = True Then
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_Password.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' The password is held as trimmed text, so leading or trailing spaces in the file
                ' are not part of it. A missing or unreadable file gives an empty string.
                gbl_Password = strReadFile
            Else
                gbl_Password = ""
            End If
        Catch ex As Exception
            gbl_Password = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_Port.txt") = True Then
                'Read the port into memory
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_Port.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' The port is kept as trimmed text, not converted to a number. Here it is only
                ' shown, together with the IP address, in the status bar at the end of this
                ' method.
                gbl_Port = strReadFile
            Else
                gbl_Port = ""
            End If
        Catch ex As Exception
            gbl_Port = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_IPAddr.txt") = True Then
                'Read the IP Address into memory
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_IPAddr.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' Follows the same pattern as the port: trimmed text, or an empty string when the
                ' file is missing or cannot be read.
                gbl_IPAddr = strReadFile
            Else
                gbl_IPAddr = ""
            End If
        Catch ex As Exception
            gbl_IPAddr = ""
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_GTMCorection.txt") = True Then
                'Read the GMT correction into memory
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_GTMCorection.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' Because of the inner Try, a file that exists but holds non-numeric text gives 0,
                ' just as a missing file does. The outer catch handles a failed file read.
                Try
                    gbl_GMTCorrection = CInt(strReadFile)
                Catch ex As Exception
                    gbl_GMTCorrection = 0
                End Try
            Else
                gbl_GMTCorrection = 0
            End If
        Catch ex As Exception
            gbl_GMTCorrection = 0
        End Try

        'Read the text used for the heading
        DisplayName = ""
        If My.Computer.FileSystem.FileExists("DisplayName.txt") = True Then
            Try
                ' This file is read with the library's default encoding rather than ASCII, so
                ' heading text outside ASCII is not turned into '?'.
                DisplayName = My.Computer.FileSystem.ReadAllText("DisplayName.txt")
                DisplayName = DisplayName.TrimStart().TrimEnd()
            Catch ex As Exception
                DisplayName = ""
            End Try
        Else
            ' A folder that cannot be written leaves no file, and the remaining settings are
            ' still read.
            Try
                ' When the file is first created with HTTP, DisplayName stays empty for this run.
                ' The title is then the bare version text now, and becomes the version followed by
                ' -HTTP on the next start.
                System.IO.File.WriteAllText("DisplayName.txt", "HTTP")
            Catch ex As Exception
            End Try
        End If
        If DisplayName <> "" Then
            ' For example, a file containing Sales gives the version text followed by -Sales. A
            ' file that is empty or holds only whitespace gives the bare version.
            Me.Text = Gbl_TheMainHeading_Version & "-" & DisplayName
        Else
            Me.Text = Gbl_TheMainHeading_Version
        End If

        Try
            If My.Computer.FileSystem.FileExists("PBX_UseCert.txt") = True Then
                'Read whether certificate authentication must be used
                MUST_USE_CERT_AUTH_STR = ""
                MUST_USE_CERT_AUTH_STR = My.Computer.FileSystem.ReadAllText("PBX_UseCert.txt", System.Text.Encoding.ASCII)
                MUST_USE_CERT_AUTH_STR = MUST_USE_CERT_AUTH_STR.TrimStart().TrimEnd()
                Try
                    ' The comparison ignores case and surrounding spaces: " yes " or "Yes" gives
                    ' YES, while "Y", "true" or an empty file gives NO. This method only ever
                    ' stores one of these two strings.
                    If MUST_USE_CERT_AUTH_STR.ToUpper.TrimStart().TrimEnd() = "YES" Then
                        gbl_MustUseCertAuth = "YES"
                    Else
                        gbl_MustUseCertAuth = "NO"
                    End If
                Catch ex As Exception
                    gbl_MustUseCertAuth = "NO"
                End Try
            Else
                gbl_MustUseCertAuth = "NO"
            End If
        Catch ex As Exception
            gbl_MustUseCertAuth = "NO"
        End Try

        'Read the client id into memory
        Try
            If My.Computer.FileSystem.FileExists("PBX_ClientID.txt") = True Then
                Dim strReadFile As String = ""
                strReadFile = My.Computer.FileSystem.ReadAllText("PBX_ClientID.txt", System.Text.Encoding.ASCII)
                strReadFile = strReadFile.TrimStart().TrimEnd()
                ' A missing or unreadable file gives an empty client id.
                gbl_clientID = strReadFile
            Else
                gbl_clientID = ""
            End If
        Catch ex As Exception
            gbl_clientID = ""
        End Try

        'Read in the Successfully processed lines/data from the past
        Try
            ' LastData.tis is found through Application.StartupPath, unlike the relative settings
            ' files. When it is absent the lists are not cleared and keep whatever they already
            ' held. Any failure while reading is swallowed by the outer catch, leaving the lists
            ' with the entries added before the failure.
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\LastData.tis") = True Then
                ' The lists are emptied first so that a repeated call rebuilds them from the file
                ' instead of adding every entry a second time.
                Checklist_Working_R2.Clear()
                Checklist_Working_R3.Clear()
                Checklist_Working_R4.Clear()
                Checklist_Working_R5.Clear()
                Checklist_Working_R7.Clear()
                Checklist_Working_R8.Clear()
                Checklist_Working_R9.Clear()
                Checklist_Working_R10.Clear()
                Checklist_Working_R11.Clear()
                Checklist_Working_R12.Clear()
                Checklist_Working_R13.Clear()
                Checklist_Working_R15.Clear()
                Checklist_Working_R16.Clear()

                ' Encoding.Default depends on the platform and the system settings. Record text
                ' outside ASCII therefore reads back correctly only if the file was written with
                ' that same encoding.
                Using reader As New StreamReader(Application.StartupPath & "\LastData.tis", System.Text.Encoding.Default)
                    'Continue to read until you reach end of file
                    While reader.Peek() <> -1
                        'Read each line from the file
                        Dim strLine As String
                        strLine = reader.ReadLine

                        ' A line must hold exactly one "|" and a date before it to be kept. A
                        ' record that itself contains "|" splits into three or more parts and is
                        ' skipped silently, as is a line with no separator or a date that does
                        ' not parse.
                        Dim SplitData() As String = strLine.Split(CChar("|"))
                        ' IsDate and CDate both use the current culture, so the date part has to
                        ' be in a form that culture accepts. For example, a line of the form
                        ' <date>|ABC gives DateAdded from the date text and CompleteRec "ABC".
                        If SplitData.Count = 2 AndAlso IsDate(SplitData(0)) Then
                            ' Each entry pairs the date a record was stored with the full record
                            ' text; the sorts below order the lists by that date.
                            Dim NewCheckData As New DuplicateChecking
                            NewCheckData.DateAdded = CDate(SplitData(0))
                            NewCheckData.CompleteRec = SplitData(1)
                            ' The same entry goes into every list, so each routine's list starts
                            ' from the same history whichever PBX type is configured.
                            Checklist_Working_R2.Add(NewCheckData)
                            Checklist_Working_R3.Add(NewCheckData)
                            Checklist_Working_R4.Add(NewCheckData)
                            Checklist_Working_R5.Add(NewCheckData)
                            Checklist_Working_R7.Add(NewCheckData)
                            Checklist_Working_R8.Add(NewCheckData)
                            Checklist_Working_R9.Add(NewCheckData)
                            Checklist_Working_R10.Add(NewCheckData)
                            Checklist_Working_R11.Add(NewCheckData)
                            Checklist_Working_R12.Add(NewCheckData)
                            Checklist_Working_R13.Add(NewCheckData)
                            Checklist_Working_R15.Add(NewCheckData)
                            Checklist_Working_R16.Add(NewCheckData)
                        End If

                    End While
                End Using

                ' Orders entries oldest first by DateAdded. List.Sort is not stable, so entries
                ' with equal dates may end up in either order.
                Checklist_Working_R2.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R5.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R7.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))

                Checklist_Working_R8.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R9.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R10.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R11.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R12.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R13.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R15.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
                Checklist_Working_R16.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))

            End If
        Catch ex As Exception
        End Try

        ' ReadFile is shared by several branches below. Only the branch that equals gbl_PBXType
        ' does any work. Types outside 2–5 and 7–16, including the -1 fallback, go to the final
        ' Else and fill gblLastCollectedValue instead of a per-routine value.
        Dim ReadFile As String
        ReadFile = ""

        ' First get the "Date Collected Value" from where we left off last time, 
        ' by reading this in from the w_db_Lastid.tis file

        If gbl_PBXType = 2 Or gbl_PBXType = 3 Or gbl_PBXType = 4 Or gbl_PBXType = 5 Or gbl_PBXType = 7 Or gbl_PBXType = 8 Or gbl_PBXType = 9 Or gbl_PBXType = 10 Or gbl_PBXType = 11 Or gbl_PBXType = 12 Or gbl_PBXType = 13 Or gbl_PBXType = 14 Or gbl_PBXType = 15 Or gbl_PBXType = 16 Then

            ' Routine 2 keeps an integer position. An empty file becomes -1, and text that CInt
            ' rejects, a failed read or a missing file all give 0. For example, a file holding "
            ' 1520 " gives 1520.
            If gbl_PBXType = 2 Then
                ReadFile = ""
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = "-1"
                        End If
                        gblLastCollectedValue_Routine2 = CInt(ReadFile)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine2 = 0
                    End Try
                Else
                    gblLastCollectedValue_Routine2 = 0
                    WriteToDebug("Could not find the file Last R2", "NORMAL")
                End If
            End If
            ' Routine 3 keeps a date position in the yyyy-MM-dd HH:mm:ss text form, which most of
            ' the routines below also use.
            If gbl_PBXType = 3 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ' An empty file is treated as the current time, so collection resumes
                            ' from now rather than from the past. Text that does not fit the
                            ' 24-hour pattern with seconds throws and falls back to one day ago.
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        ' Passing Nothing as the format provider makes ParseExact use the current
                        ' culture.
                        gblLastCollectedValue_Routine3 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine3 = Now.AddDays(-1)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine3 = Now.AddDays(-1)
                    ' A missing file leaves the position twelve hours back, while a failed read or
                    ' parse gives one day back.
                    gblLastCollectedValue_Routine3 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If
            If gbl_PBXType = 4 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        ' Routine 4 uses the same rules as routine 3: an empty file means now, bad
                        ' text means one day ago, and no file means twelve hours ago.
                        gblLastCollectedValue_Routine4 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine4 = Now.AddDays(-1)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine4 = Now.AddDays(-1)
                    gblLastCollectedValue_Routine4 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If
            If gbl_PBXType = 5 Then
                ReadFile = ""
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = "-1"
                        End If
                        ' Routine 5 mirrors routine 2: an integer position, -1 for an empty file,
                        ' and 0 when the file is missing or does not convert.
                        gblLastCollectedValue_Routine5 = CInt(ReadFile)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine5 = 0
                    End Try
                Else
                    gblLastCollectedValue_Routine5 = 0
                    WriteToDebug("Could not find the file Last R2", "NORMAL")
                End If
            End If
            If gbl_PBXType = 7 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    ' Try to read it
                    Try
                        ' Trim removes the same leading and trailing whitespace as the
                        ' TrimStart/TrimEnd pairs elsewhere. A failed read or parse gives the
                        ' current time, as does a missing file, so routine 7 starts from now
                        ' rather than reaching back.
                        Dim ReadFile7 = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis").Trim()
                        gblLastCollectedValue_Routine7 = DateTime.ParseExact(ReadFile7, "yyyy-MM-dd HH:mm:ss", Nothing)
                        If ReadFile7 = "" Then
                            ReadFile7 = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine7 = Now
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine7 = Now
                    WriteToDebug("Could not find the file Last R2", "NORMAL")
                End If
            End If

            If gbl_PBXType = 8 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    ' ServicePointManager settings apply to the whole process and affect every
                    ' later web request connection. They are applied here only when
                    ' w_db_Lastid.tis exists. Assigning Tls12 replaces the allowed protocols
                    ' rather than adding to them.
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        ' Routine 8 parses like routine 3: one day back for a bad value, twelve
                        ' hours back for a missing file.
                        gblLastCollectedValue_Routine8 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine8 = Now.AddDays(-1)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine8 = Now.AddDays(-1)
                    gblLastCollectedValue_Routine8 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If

            ' Routine 9 chooses the TLS version from marker files instead of always using Tls12.
            If gbl_PBXType = 9 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    System.Net.ServicePointManager.Expect100Continue = True

                    ' Each marker file assigns SecurityProtocol outright, so when several exist
                    ' the last one checked wins. HTTP_TLS.txt together with HTTP_TLS12.txt gives
                    ' Tls12, and HTTP_SSL3.txt overrides all the others. With no marker file the
                    ' protocol is left as it was.
                    If My.Computer.FileSystem.FileExists("HTTP_TLS.txt") = True Then
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls
                    End If

                    If My.Computer.FileSystem.FileExists("HTTP_TLS11.txt") = True Then
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11
                    End If
                    If My.Computer.FileSystem.FileExists("HTTP_TLS12.txt") = True Then
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    End If
                    If My.Computer.FileSystem.FileExists("HTTP_SSL3.txt") = True Then
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Ssl3
                    End If

                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        gblLastCollectedValue_Routine9 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)

                        ' A position more than five years old is replaced with twelve hours before
                        ' now. For example, a stored position six years back resumes from twelve
                        ' hours ago, while one four years back is kept.
                        If gblLastCollectedValue_Routine9 < Now.AddYears(-5) Then
                            gblLastCollectedValue_Routine9 = Now.AddHours(-12)
                            WriteToDebug("R9 Talsatix 1 - DateTime corrected", "NORMAL")
                        End If
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine9 = Now.AddDays(-1)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine9 = Now.AddDays(-1)
                    gblLastCollectedValue_Routine9 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If

            If gbl_PBXType = 10 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    System.Net.ServicePointManager.Expect100Continue = True
                    ' Routine 10 sets TLS like routine 8 and applies the five-year check like
                    ' routine 9.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        gblLastCollectedValue_Routine10 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)

                        If gblLastCollectedValue_Routine10 < Now.AddYears(-5) Then
                            gblLastCollectedValue_Routine10 = Now.AddHours(-12)
                            WriteToDebug("R10 Talsatix 1 - DateTime corrected", "NORMAL")
                        End If
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine10 = Now.AddDays(-1)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine10 = Now.AddDays(-1)
                    gblLastCollectedValue_Routine10 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If
            If gbl_PBXType = 11 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        gblLastCollectedValue_Routine11 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)

                        ' Routine 11 uses twelve hours back for every fallback: a missing file,
                        ' bad text, or a position older than five years.
                        If gblLastCollectedValue_Routine11 < Now.AddYears(-5) Then
                            gblLastCollectedValue_Routine11 = Now.AddHours(-12)
                            WriteToDebug("R11 Talsatix 1 - DateTime corrected", "NORMAL")
                        End If
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine11 = Now.AddHours(-12)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine11 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If

            If gbl_PBXType = 12 Then
                ReadFile = ""
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = "-1"
                        End If
                        ' Routine 12 keeps an integer position like routines 2 and 5. A missing or
                        ' unconvertible file gives the fixed value below instead of 0, while an
                        ' empty file still gives -1.
                        gblLastCollectedValue_Routine12 = CInt(ReadFile)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine12 = 1611100800  ' Default date in the past
                    End Try
                Else
                    gblLastCollectedValue_Routine12 = 1611100800  ' Default date in the past
                    WriteToDebug("Could not find the file Last R12", "NORMAL")
                End If
            End If

            If gbl_PBXType = 13 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    ' Try to read it
                    Try
                        ' The empty check runs before parsing here, so an empty file resumes from
                        ' the current time. A parse failure or a missing file also gives now.
                        Dim ReadFile13 = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis").Trim()
                        If ReadFile13 = "" Then
                            ReadFile13 = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        gblLastCollectedValue_Routine13 = DateTime.ParseExact(ReadFile13, "yyyy-MM-dd HH:mm:ss", Nothing)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine13 = Now
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine13 = Now
                    WriteToDebug("Could not find the file Last R13", "NORMAL")
                End If
            End If

            If gbl_PBXType = 14 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    ' Try to read it
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        gblLastCollectedValue_Routine14 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)

                        ' Routine 14 matches routine 11: Tls12, and twelve hours back for a
                        ' missing file, bad text or a value older than five years.
                        If gblLastCollectedValue_Routine14 < Now.AddYears(-5) Then
                            gblLastCollectedValue_Routine14 = Now.AddHours(-12)
                            WriteToDebug("R11 Talsatix 1 - DateTime corrected", "NORMAL")
                        End If
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine14 = Now.AddHours(-12)
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine14 = Now.AddHours(-12)
                    WriteToDebug("Could not find the file", "NORMAL")
                End If
            End If
            If gbl_PBXType = 15 Then
                ReadFile = ""
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    Try
                        ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                        ReadFile = ReadFile.TrimStart().TrimEnd()
                        If ReadFile = "" Then
                            ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        ' Routine 15 parses the same date pattern but has no five-year check, so
                        ' any old date that parses is kept as it is. A failure or a missing file
                        ' gives six hours before now.
                        gblLastCollectedValue_Routine15 = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine15 = Now.AddHours(-6)  ' Default six hours ago
                    End Try
                Else
                    gblLastCollectedValue_Routine15 = Now.AddHours(-6)  ' Default six hours ago
                    WriteToDebug("Could not find the file Last R12", "NORMAL")
                End If
            End If

            If gbl_PBXType = 16 Then
                If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                    ' Try to read it
                    Try
                        Dim ReadFile16 = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis").Trim()
                        ' Routine 16 behaves like routine 7: a failed read or parse and a missing
                        ' file both give the current time.
                        gblLastCollectedValue_Routine16 = DateTime.ParseExact(ReadFile16, "yyyy-MM-dd HH:mm:ss", Nothing)
                        If ReadFile16 = "" Then
                            ReadFile16 = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                    Catch ex As Exception
                        WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                        gblLastCollectedValue_Routine16 = Now
                    End Try
                Else
                    ' Nothing there, so put in a default value
                    gblLastCollectedValue_Routine16 = Now
                    WriteToDebug("Could not find the file Last R16", "NORMAL")
                End If
            End If
        Else

            ' No PBX Type = 3 so do the original

            If My.Computer.FileSystem.FileExists("w_db_Lastid.tis") = True Then
                ' Try to read it
                Try
                    ReadFile = My.Computer.FileSystem.ReadAllText("w_db_Lastid.tis")
                    ReadFile = ReadFile.TrimStart().TrimEnd()
                    If ReadFile = "" Then
                        ReadFile = Now.ToString("yyyy-MM-dd HH:mm:ss")
                    End If
                    ' The general position used by PBX types without their own routine, including
                    ' -1. An empty file means now, bad text means one day back, and a missing file
                    ' or a date older than five years means twelve hours back.
                    gblLastCollectedValue = DateTime.ParseExact(ReadFile, "yyyy-MM-dd HH:mm:ss", Nothing)
                    If gblLastCollectedValue < Now.AddYears(-5) Then
                        gblLastCollectedValue = Now.AddHours(-12)
                        WriteToDebug("R9 2 - DateTime corrected", "NORMAL")
                    End If
                Catch ex As Exception
                    WriteToDebug("Exception reading last id:" & ex.Message, "NORMAL")
                    gblLastCollectedValue = Now.AddDays(-1)
                End Try
            Else
                ' Nothing there, so put in a default value
                gblLastCollectedValue = Now.AddHours(-12)
                WriteToDebug("Could not find the file", "NORMAL")
            End If
        End If

        ' Shows the stored address and port text as they are. With neither file present, this
        ' reads "IP Addr: ()".
        statPBXIP.Text = "IP Addr: " & gbl_IPAddr.ToString & "(" & gbl_Port.ToString & ")"
        ' Converts milliseconds back to seconds for display: 45000 gives 45s, and the 30000
        ' default gives 30s.
        statInterval.Text = "Checking every: " & (gbl_interval / 1000).ToString() & "s"

        WriteToDebug("End ReadFileIntoGbl", "NORMAL")
    End Sub
End Class
