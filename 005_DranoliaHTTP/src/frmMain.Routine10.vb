' Collects conversation records from the PureCloud REST API in one pass. Routine10 gets a bearer
' token, fills a USERS folder with one extension file per user from the paged users list, and
' posts paged analytics queries over the last 24 hours. It flattens each conversation into one
' $-separated line appended to w_db_DatabaseCDR.tmp, then deletes the token. The flattening scans
' characters and counts braces rather than parsing JSON, so it depends on the exact spelling and
' layout of the replies. The users list must run before the data, because ProcessLineForRoutine10
' reads the USERS files to fill in extensions, and Checklist_Working_R10 carries written records
' between calls so repeats are skipped.
Imports System.Net
Imports System.Text
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Cap on Checklist_Working_R10. Once the list reaches it, CheckR10_Buffer drops the five
    ''' oldest entries after each new record.
    ''' </summary>
    Private Const gbl_MaxBuffer_Large As Integer = 30000
    Public gbl_Username As String
    Public gbl_Password As String
    ''' <summary>
    ''' Hours added to Now when stamping DateAdded on duplicate-check entries. AddHours also accepts
    ''' a negative value.
    ''' </summary>
    Public gbl_GMTCorrection As Integer
    ''' <summary>
    ''' Only the exact string "YES" installs a per-request callback, which accepts the server
    ''' certificate only when there are no SSL policy errors. Any other value, including Nothing,
    ''' leaves the default validation.
    ''' </summary>
    Public gbl_MustUseCertAuth As String
    ''' <summary>
    ''' Set to Now each time a record passes the filters in ProcessDataForRountine_10, and saved
    ''' with the working list at the end of GetRoutine10_Data. If no record passed during the run,
    ''' its earlier value is saved instead.
    ''' </summary>
    Private gblLastCollectedValue_Routine10 As Date
    Private gbl_UseDebug As Boolean
    ''' <summary>
    ''' Records already written, compared by their whole text (CompleteRec) so a conversation that
    ''' reappears is not written twice while it is still in the list.
    ''' </summary>
    Public Checklist_Working_R10 As New List(Of DuplicateChecking)

    ''' <summary>
    ''' Pages through the users list 500 at a time, from page 1, until a page has an empty entities
    ''' array or a request fails. Each page's users are written into USERS by
    ''' ProcessUserListForRountine_10. ReturnStatus is never changed, so the result is always an
    ''' empty string.
    ''' </summary>
    Private Function GetRoutine10_UsersList(ByVal TokenID As String) As String
        Dim ReturnStatus As String = ""
        Dim NothingMoreToCollect As Boolean = False
        Dim tmpPageCounter As Integer = 1


        While NothingMoreToCollect = False
            Dim tmpConnectStr As String = ""
            tmpConnectStr = "https://api.mypurecloud.ie/api/v2/users?pageSize=500&pageNumber=" & tmpPageCounter.ToString

            WriteToDebug("R10_2 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")
            Dim myClient As HttpWebRequest = DirectCast(WebRequest.Create(New Uri(tmpConnectStr)), HttpWebRequest)
            ' Five-minute limits, both on the whole request and on each read or write.
            myClient.Timeout = 300000
            myClient.ReadWriteTimeout = 300000
            myClient.Method = "GET"
            WriteToDebug("R10_2 (001b) - Client Set Up", "NORMAL")
            myClient.ContentType = "application/json"
            myClient.Headers.Add("Authorization", "Bearer " & TokenID)


            WriteToDebug("R10_2 (001d) - Headers Added", "NORMAL")
            WriteToDebug("R10_2 (002)- Setup HTTP Request", "NORMAL")

            If gbl_MustUseCertAuth = "YES" Then
                WriteToDebug("R10_2(002a) - Cert On", "NORMAL")
                myClient.ServerCertificateValidationCallback = Function(ByVal sender As Object,
                                                                        ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                                                                        ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                                                                        ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
                                                                   Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
                                                               End Function
                WriteToDebug("R10_2(002b) - Cert Done", "NORMAL")

            Else
                WriteToDebug("R10_2(002c) - No Cert", "NORMAL")

            End If

            ' An exception is logged and ends the list, so no page is requested again.
            Try
                ' Encoding.Default decodes the reply, whatever charset the server declares.
                Dim myResp As WebResponse = myClient.GetResponse
                Dim myResponse As Stream = myResp.GetResponseStream
                Dim readStream As New StreamReader(myResponse, Encoding.Default)
                Dim DataFromService As String = readStream.ReadToEnd()
                WriteToDebug("R10_2(002d) - GOT DATA", "NORMAL")
                readStream.Close()
                readStream = Nothing
                myResponse.Close()
                myResponse = Nothing
                myResp.Close()
                myResp = Nothing

                ' The end test is a plain text match for "entities":[] with no spaces, so an empty
                ' page is recognised only in that compact form. Only a page with users advances
                ' the page counter.
                If Not DataFromService.Contains("entities"":[]") Then
                    'Get Data
                    ProcessUserListForRountine_10(DataFromService)
                    tmpPageCounter = tmpPageCounter + 1

                Else
                    NothingMoreToCollect = True
                    WriteToDebug("R10_2 (05)- No Valid Data", "NORMAL")
                End If

                WriteToDebug("R10_2 (004)- Done Evalulating", "NORMAL")

            Catch ex As Exception
                ' Closes the error response, if there is one, so its connection is released. The
                ' null-conditional calls do nothing for exceptions that are not WebExceptions.
                TryCast(ex, WebException)?.Response?.Close()
                WriteToDebug("R10_2(002b) - PROB=" & ex.Message, "NORMAL")
                NothingMoreToCollect = True
            End Try
        End While
        WriteToDebug("End Routine 10_2(000)", "NORMAL")
        Return ReturnStatus


    End Function
    ''' <summary>
    ''' Posts analytics conversation-detail queries for the last 24 hours, 100 conversations a page,
    ''' until a near-empty reply or an error, handing each page to ProcessDataForRountine_10.
    ''' Afterwards the working duplicate list is saved. The result is always an empty string.
    ''' </summary>
    Private Function GetRoutine10_Data(ByVal TokenID As String) As String
        Dim ReturnStatus As String = ""
        Dim NothingMoreToCollect As Boolean = False
        Dim tmpPageCounter As Integer = 1

        Dim StartDateTime As String
        Dim EndDateTime As String
        ' Both ends use local time with no zone suffix; run at 14:05, the window is yesterday
        ' 14:05:00 to today 14:05:00, formatted as yyyy-MM-ddTHH:mm:ss.
        Dim WindowDate As DateTime = Now
        WindowDate = WindowDate.AddHours(-24)
        StartDateTime = WindowDate.ToString("yyyy-MM-ddTHH:mm:ss")
        WindowDate = Now
        EndDateTime = WindowDate.ToString("yyyy-MM-ddTHH:mm:ss")


        ' The window is fixed before the loop, so every page queries the same interval and only
        ' pageNumber changes.
        While NothingMoreToCollect = False
            Dim tmpConnectStr As String = ""
            tmpConnectStr = "https://api.mypurecloud.ie/api/v2/analytics/conversations/details/query"

            WriteToDebug("R10_3 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")
            Dim myClient As HttpWebRequest = DirectCast(WebRequest.Create(New Uri(tmpConnectStr)), HttpWebRequest)
            myClient.Timeout = 300000
            myClient.ReadWriteTimeout = 300000
            myClient.Method = "POST"
            WriteToDebug("R10_3 (001b) - Client Set Up", "NORMAL")
            myClient.ContentType = "application/json"
            myClient.Headers.Add("Authorization", "Bearer " & TokenID)


            WriteToDebug("R10_3 (001d) - Headers Added", "NORMAL")
            Dim postData As String = ""
            ' Relative path, resolved against the working directory rather than
            ' Application.StartupPath. When present, its content is sent unchanged, so
            ' tmpPageCounter never reaches the body and it is posted once a run.
            If My.Computer.FileSystem.FileExists("W_db_Specify.tis") Then
                ' Set before the read, so the loop ends after this single post whatever the reply
                ' holds.
                NothingMoreToCollect = True
                Try
                    ' If the read fails, postData stays empty and an empty body is still posted.
                    postData = My.Computer.FileSystem.ReadAllText("W_db_Specify.tis")
                Catch ex As Exception
                    WriteToDebug("R10 - Problem with W_DB_SPECIFY", "PROBLEM")
                End Try

            Else
                postData = "{"
                ' For page 2 the body becomes
                ' {"interval":"START/END","paging":{"pageSize":100,"pageNumber":2}}.
                postData = postData & """interval"":""" & StartDateTime & "/" & EndDateTime & ""","
                postData = postData & """paging"":{""pageSize"":100,"

                postData = postData & """pageNumber"":" & tmpPageCounter.ToString & "}"
                postData = postData & "}"

            End If
            ' ASCII encoding turns any non-ASCII character in a specify file into a question mark.
            Dim bytePostData As Byte() = ASCIIEncoding.ASCII.GetBytes(postData)
            Using myRequestStream As Stream = myClient.GetRequestStream
                myRequestStream.Write(bytePostData, 0, bytePostData.Length)
            End Using
            WriteToDebug("R10_3 (002)- Setup HTTP Request", "NORMAL")

            If gbl_MustUseCertAuth = "YES" Then
                WriteToDebug("R10_3(002a) - Cert On", "NORMAL")
                myClient.ServerCertificateValidationCallback = Function(ByVal sender As Object,
                                                                        ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                                                                        ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                                                                        ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
                                                                   Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
                                                               End Function
                WriteToDebug("R10_3(002b) - Cert Done", "NORMAL")

            Else
                WriteToDebug("R10_3(002c) - No Cert", "NORMAL")

            End If


            ' An exception is logged and ends the paging, so no page is posted again.
            Try
                Dim myResp As WebResponse = myClient.GetResponse
                Dim myResponse As Stream = myResp.GetResponseStream
                Dim readStream As New StreamReader(myResponse, Encoding.Default)
                Dim DataFromService As String = readStream.ReadToEnd()
                readStream.Close()
                readStream = Nothing
                myResponse.Close()
                myResponse = Nothing
                myResp.Close()
                myResp = Nothing

                ' A page with no conversations is expected to be only the short totalHits object.
                ' For example, {"totalHits":0} is 15 characters and ends the loop, while the
                ' length limit keeps a full page that also contains totalHits from ending it.
                If DataFromService.Contains("totalHits") And DataFromService.Length < 30 Then
                    'NO MORE TO COLLECT
                    NothingMoreToCollect = True
                    WriteToDebug("R10_3 - Empty Data set", "NORMAL")

                Else
                    'GOT SOME DATA
                    WriteToDebug("R10_3 - Got Some Data", "NORMAL")
                    ' One more marker closes the page's last conversation.
                    ProcessDataForRountine_10(DataFromService & "{""conversationEnd"":")
                    ' The counter advances only after a page with data, so the status line shows
                    ' the next page to be requested.
                    tmpPageCounter = tmpPageCounter + 1
                    UpdateStatus("Current Page number = " & tmpPageCounter.ToString, False)
                    WriteToDebug("R10_3 - Done Breaking up data", "NORMAL")

                End If

                WriteToDebug("R10_3 (004)- Done Evalulating", "NORMAL")

            Catch ex As Exception
                TryCast(ex, WebException)?.Response?.Close()
                WriteToDebug("R10_3 - PROB=" & ex.Message, "NORMAL")
                NothingMoreToCollect = True
            End Try
        End While

        WriteToDebug("R10_3 Saving tmp data", "NORMAL")
        ' Runs even when the loop ended on an error, so records taken from earlier pages are still
        ' passed to Save_TempData together with the last-collected time.
        Save_TempData(Checklist_Working_R10, gblLastCollectedValue_Routine10.ToString("yyyy-MM-dd HH:mm:ss"))



        WriteToDebug("End Routine 10_3", "NORMAL")
        Return ReturnStatus


    End Function
    ''' <summary>
    ''' Splits a page into one chunk per conversation by watching the growing text for the key
    ''' conversationEnd. Each time tmpBuild ends with that key, the text gathered since the previous
    ''' split is taken as a record. A chunk longer than 100 characters is flattened by
    ''' ProcessLineForRoutine10, filtered, checked against the working list and, if new, appended to
    ''' w_db_DatabaseCDR.tmp; shorter chunks are dropped.
    ''' </summary>
    Private Sub ProcessDataForRountine_10(ByVal DataFromPbx As String)
        Dim InRecord As Boolean = False
        Dim tmpBuild As String = ""

        ' Text after the last "conversationEnd" stays in tmpBuild when the loop ends and is not
        ' processed, so GetRoutine10_Data ends each page with one more marker.
        For br = 0 To DataFromPbx.Length - 1

            ' Ensures Mid below has at least 15 characters, the length of conversationEnd.
            If tmpBuild.Length > 15 Then
                If Mid(tmpBuild, tmpBuild.Length - 14) = "conversationEnd" Then

                    ' Chunks of 100 characters or fewer, such as the array opening before the
                    ' first conversation, are discarded, because tmpBuild is cleared below either
                    ' way.
                    If tmpBuild.Length > 100 Then
                        If Not tmpBuild.Length < 20 Then
                            ' Drops the next conversation's key together with the two characters
                            ' before it (17 in all, for example {"conversationEnd). The key name
                            ' is then put back at the front, where the chunk starts with this
                            ' conversation's own conversationEnd value.
                            tmpBuild = Mid(tmpBuild, 1, tmpBuild.Length - 17)
                        End If
                        tmpBuild = "conversationEnd " & tmpBuild

                        Dim OriginalRec As String = ""
                        Dim SkipUnwanted As Boolean = False

                        OriginalRec = ProcessLineForRoutine10(tmpBuild)
                        ''NOW SAVE RECORD


                        If Trim(OriginalRec) = "conversationEnd" Then
                            'ONLY REC IN DATA IS END, JUST IGNORE
                            SkipUnwanted = True
                        End If

                        Dim tmpIndex As Integer = -1
                        tmpIndex = OriginalRec.IndexOf("conversationId")
                        ' A record holding conversationId a second time spans more than one
                        ' conversation and is skipped. For example, with the first at 40, the
                        ' search restarts at 55. If there is none at all, tmpIndex is -1 and the
                        ' search from 14 finds nothing.
                        If OriginalRec.IndexOf("conversationId", tmpIndex + 15) >= 15 Then
                            SkipUnwanted = True
                        End If

                        If SkipUnwanted = False Then

                            gblLastCollectedValue_Routine10 = Now
                            ' Quotes are stripped before the duplicate comparison, so the stored
                            ' text and the file line are identical.
                            OriginalRec = "STARTOFREC=" & OriginalRec.Replace("""", "")

                            Dim AlreadyGot As Boolean = False
                            ' Linear scan over up to gbl_MaxBuffer_Large entries for every record.
                            For Each DupChk As DuplicateChecking In Checklist_Working_R10
                                If DupChk.CompleteRec = OriginalRec Then
                                    AlreadyGot = True
                                    Exit For
                                End If
                            Next
                            If AlreadyGot = False Then
                                WriteToDebug("R10 Saving Rec=" & OriginalRec, "NORMAL")
                                Dim tmpDupCheck As New DuplicateChecking
                                ' DateAdded only orders entries for trimming in CheckR10_Buffer;
                                ' the correction shifts every entry alike.
                                tmpDupCheck.DateAdded = Now.AddHours(gbl_GMTCorrection)
                                tmpDupCheck.CompleteRec = OriginalRec
                                Checklist_Working_R10.Add(tmpDupCheck)

                                ' One record per CRLF-terminated line, appended to a file beside
                                ' the executable, unlike the relative W_db_Specify.tis.
                                My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_DatabaseCDR.tmp", OriginalRec & vbCrLf, True, System.Text.Encoding.ASCII)


                                CheckR10_Buffer()

                            Else
                                WriteToDebug("R10 (010b) Already Got Rec=" & OriginalRec, "NORMAL")
                            End If
                        Else
                            ' Skipped chunks go to the debug log under the UnusedData category
                            ' with a millisecond timestamp.
                            WriteToDebug(DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & "->" & tmpBuild & vbCrLf, "UnusedData")
                        End If

                    End If
                    tmpBuild = ""
                End If

            End If

            tmpBuild = tmpBuild & DataFromPbx.Chars(br)

        Next

    End Sub
    ''' <summary>
    ''' Walks a users page by brace depth and, for each top-level object, reads a key value and an
    ''' extension at fixed offsets, then writes USERS\&lt;key&gt;.txt containing the extension. A
    ''' user missing either value gets no file.
    ''' </summary>
    Private Sub ProcessUserListForRountine_10(ByVal DataFromPbx As String)
        Dim tmpData As String = DataFromPbx
        ' IndexOf is 0-based and Mid is 1-based, so this keeps the text from one character before
        ' the second opening brace, for example the [ before the first user object.
        tmpData = Mid(tmpData, DataFromPbx.IndexOf("{", 2))
        Dim tmpReadData As String = ""
        Dim tmpBuild As String = ""
        Dim OpenBrace As Integer = 0
        Dim StartPoint As Integer = 0
        For br = 0 To tmpData.Length - 1

            tmpBuild = tmpBuild & tmpData.Chars(br)

            If tmpData.Chars(br) = "{" Then

                If StartPoint = 0 Then
                    StartPoint = br
                    tmpReadData = ""
                End If
                OpenBrace = OpenBrace + 1
            End If
            If tmpData.Chars(br) = "}" Then
                OpenBrace = OpenBrace - 1
                'End of Rec
            End If
            If OpenBrace = 0 And StartPoint <> 0 Then
                'End of Rec

                Dim tmpUsername As String = ""
                Dim tmpUserEXT As String = ""
                Dim tmpIndex As Integer = -1
                ' tmpBuild starts with one character before the object, for example
                ' ,{"id":"abc","name". Mid from 8 with length IndexOf("name") - 10 = 14 - 10 = 4
                ' gives "abc, so the file is named after the object's first value, not its name
                ' field.
                tmpUsername = Mid(tmpBuild, 8, tmpBuild.IndexOf("name") - 10)
                tmpUsername = tmpUsername.Replace("""", "")
                Try
                    tmpIndex = tmpBuild.IndexOf("extension")
                Catch ex As Exception
                    tmpIndex = -1
                End Try

                Try
                    ' IndexOf + 12 in 1-based Mid lands on the opening quote of the value after
                    ' extension":. The next line cuts at the closing quote, so "extension":"1234"
                    ' gives 1234.
                    tmpUserEXT = Mid(tmpBuild, tmpIndex + 12)
                    tmpUserEXT = Mid(tmpUserEXT, 1, tmpUserEXT.IndexOf("""", 2))
                    tmpUserEXT = tmpUserEXT.Replace("""", "")

                Catch ex As Exception
                    tmpUserEXT = ""
                End Try

                ' Requiring tmpIndex >= 1 rejects users with no extension key. Hyphens become
                ' spaces, the same change ProcessLineForRoutine10 applies to userId before it
                ' looks up this file.
                If tmpIndex >= 1 And tmpUserEXT <> "" And tmpUsername <> "" Then
                    tmpUsername = tmpUsername.Replace("-", " ")
                    ' Overwrites any earlier file for the same key, so the latest page wins.
                    My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\USERS\" & tmpUsername & ".txt", tmpUserEXT, False, System.Text.Encoding.ASCII)

                    If gbl_UseDebug = True Then
                        ' Debug-only listing; the extension is padded with NUL characters, not
                        ' spaces.
                        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\R10_USERLIST.txt", tmpUsername.PadRight(30, " "c) & ">" & tmpUserEXT.PadRight(10, Chr(0)) & vbCrLf, True, System.Text.Encoding.ASCII)
                    End If

                End If
                tmpBuild = ""
                StartPoint = 0
            Else
                tmpReadData = tmpReadData & tmpData.Chars(br)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Flattens one conversation chunk. Characters at brace depth 0 are kept as they are, and each
    ''' top-level {...} block, with everything nested in it, is searched for userId, ani, direction,
    ''' dnis and mediaType. userId from the first block fills FIRST_, and a later block with a
    ''' userId overwrites LAST_. ani, direction, dnis and mediaType keep the value from the last
    ''' block that has them. These are appended as $-separated fields, followed by sessionDnis from
    ''' its last occurrence in the chunk.
    ''' </summary>
    Private Function ProcessLineForRoutine10(ByVal LineToProcess As String) As String
        Dim ReturnMessage As String = ""
        Dim tmpParticipantCount As Integer = 0
        Dim tmpReadData As String = ""
        Dim OpenBrace As Integer = 0
        Dim StartPoint As Integer = 0
        Dim FIRST_userId As String = "NA"
        Dim LAST_userId As String = "NA"
        Dim First_ext As String = "NA"
        Dim LAST_ext As String = "NA"
        Dim tmpANI As String = "NA"
        Dim tmpDIRECTION As String = "NA"
        Dim tmpDNIS As String = "NA"
        Dim tmpMediaType As String = "NA"

        For br = 0 To LineToProcess.Length - 1
            ' Braces at depth 0 go to the else branch, so only plain top-level text, such as the
            ' conversation's own keys and "participants":[, reaches ReturnMessage.
            If OpenBrace = 0 And LineToProcess.Chars(br) <> "}" And LineToProcess.Chars(br) <> "{" Then
                ReturnMessage &= LineToProcess.Chars(br)
            Else

                If LineToProcess.Chars(br) = "{" Then

                    If StartPoint = 0 Then
                        StartPoint = br
                        tmpReadData = ""
                    End If
                    OpenBrace = OpenBrace + 1
                End If

                If LineToProcess.Chars(br) = "}" Then
                    OpenBrace = OpenBrace - 1
                    'End of Rec
                End If

                ' Depth back to 0 closes a top-level block. StartPoint <> 0 relies on the chunk
                ' never starting with a brace, which holds because the caller prefixes
                ' "conversationEnd ".
                If OpenBrace = 0 And StartPoint <> 0 Then
                    'End of Rec
                    tmpParticipantCount = tmpParticipantCount + 1
                    tmpReadData = tmpReadData.Replace(vbCrLf, "")
                    tmpReadData = tmpReadData.Replace(vbCr, "")
                    tmpReadData = tmpReadData.Replace(vbLf, "")
                    tmpReadData = tmpReadData.Replace("$", "")
                    tmpReadData = tmpReadData.Replace("""", "")
                    'Get Participant ID
                    Dim tmpPartData As String = ""
                    tmpPartData = "PARTCIPANT:" & tmpParticipantCount.ToString & ","

                    Dim tmpStr As String = ""
                    ' FindStringUntilNextComma gives "userId:VALUE" or "userId:NA". Removing the
                    ' key, the commas and NA leaves the bare value, with hyphens turned into
                    ' spaces to match the USERS file names.
                    tmpStr = FindStringUntilNextComma(tmpReadData, "userId") & ","
                    tmpStr = tmpStr.Replace("userId:", "")
                    tmpStr = tmpStr.Replace(",", "")
                    tmpStr = tmpStr.Replace("NA", "")
                    tmpStr = tmpStr.Replace("-", " ")
                    If Trim(tmpStr) = "" Then
                        tmpPartData = tmpPartData & "userId:NA,EXT:NA,"
                    Else
                        ' The extension file is read once for the summary field and again for
                        ' tmpPartData.
                        If tmpParticipantCount = 1 Then
                            FIRST_userId = "FIRST_userId:" & tmpStr
                            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\USERS\" & tmpStr & ".txt") Then
                                First_ext = "First_ext:" & My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\USERS\" & tmpStr & ".txt", System.Text.Encoding.ASCII)
                                tmpPartData = tmpPartData & "userId:" & tmpStr.Replace(" ", "_") & ",EXT:" & My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\USERS\" & tmpStr & ".txt", System.Text.Encoding.ASCII) & ","
                            Else
                                tmpPartData = tmpPartData & "userId:" & tmpStr.Replace(" ", "_") & ",EXT:NOT_FOUND,"
                            End If
                        Else
                            LAST_userId = "LAST_userId:" & tmpStr
                            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\USERS\" & tmpStr & ".txt") Then
                                LAST_ext = "LAST_ext:" & My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\USERS\" & tmpStr & ".txt", System.Text.Encoding.ASCII)
                                tmpPartData = tmpPartData & "userId:" & tmpStr.Replace(" ", "_") & ",EXT:" & My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\USERS\" & tmpStr & ".txt", System.Text.Encoding.ASCII) & ","
                            Else
                                tmpPartData = tmpPartData & "userId:" & tmpStr.Replace(" ", "_") & ",EXT:NOT_FOUND,"
                            End If

                        End If
                    End If

                    ' Each search is repeated for the comparison and the assignment. Labels come
                    ' back as found, so a value keeps the key's case (ani:), while the missing
                    ' form added later is ANI:NA.
                    If FindStringUntilNextComma(tmpReadData, "ani") <> "ani:NA" Then
                        tmpANI = FindStringUntilNextComma(tmpReadData, "ani")
                        tmpPartData = tmpPartData & tmpANI & ","
                    Else
                        tmpPartData = tmpPartData & "ani:NA,"
                    End If

                    If FindStringUntilNextComma(tmpReadData, "direction") <> "direction:NA" Then
                        tmpDIRECTION = FindStringUntilNextComma(tmpReadData, "direction")
                        tmpPartData = tmpPartData & tmpDIRECTION & ","
                    Else
                        tmpPartData = tmpPartData & "direction:NA,"
                    End If
                    If FindStringUntilNextComma(tmpReadData, "dnis") <> "dnis:NA" Then
                        tmpDNIS = FindStringUntilNextComma(tmpReadData, "dnis")
                        tmpPartData = tmpPartData & tmpDNIS & ","
                    Else
                        tmpPartData = tmpPartData & "dnis:NA,"
                    End If


                    If FindStringUntilNextComma(tmpReadData, "mediaType") <> "mediaType:NA" Then
                        Dim tmpMedia As String = ""
                        tmpMedia = FindStringUntilNextComma(tmpReadData, "mediaType")


                        tmpMediaType = tmpMedia
                        tmpPartData = tmpPartData & tmpMediaType & ","
                    Else
                        tmpPartData = tmpPartData & "dnis:NA,"
                    End If
                    tmpPartData = tmpPartData.Replace(",", "$")

                    StartPoint = 0
                Else
                    tmpReadData = tmpReadData & LineToProcess.Chars(br)
                End If


            End If
        Next
        ' With 3 top-level blocks, "participants" becomes "participants=2".
        If ReturnMessage.IndexOf("participants") >= 0 Then

            Dim tmpStr1 As String = "participants=" & (tmpParticipantCount - 1).ToString
            ReturnMessage = ReturnMessage.Replace("participants", tmpStr1)
        End If


        '----------------
        'DONE WITH DATA AND REAR END OF RECORD
        'APPEND PARTICIPANTS WITH START AND END RECFORD.


        If FIRST_userId = "NA" And First_ext = "NA" And LAST_userId = "NA" And LAST_ext = "NA" And tmpANI = "NA" And tmpDIRECTION = "NA" And tmpDNIS = "NA" Then
            'NOTHING TO ADD
        Else
            ' Output labels differ between the two forms: a found extension is First_ext, a
            ' missing one FIRST_ext:NA. A full tail looks like $FIRST_userId:a
            ' b$First_ext:1234$LAST_userId:NA$LAST_ext:NA$ani:X$direction:Y$dnis:Z$mediaType:voice$.
            If FIRST_userId = "NA" Then
                ReturnMessage = ReturnMessage & "$FIRST_userId:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & FIRST_userId
            End If
            If First_ext = "NA" Then
                ReturnMessage = ReturnMessage & "$FIRST_ext:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & First_ext
            End If

            If LAST_userId = "NA" Then
                ReturnMessage = ReturnMessage & "$LAST_userId:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & LAST_userId
            End If
            If LAST_ext = "NA" Then
                ReturnMessage = ReturnMessage & "$LAST_ext:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & LAST_ext
            End If


            If tmpANI = "NA" Then
                ReturnMessage = ReturnMessage & "$ANI:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & tmpANI
            End If

            If tmpDIRECTION = "NA" Then
                ReturnMessage = ReturnMessage & "$direction:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & tmpDIRECTION
            End If

            If tmpDNIS = "NA" Then
                ReturnMessage = ReturnMessage & "$dnis:NA"
            Else
                ReturnMessage = ReturnMessage & "$" & tmpDNIS
            End If

            If tmpMediaType = "NA" Then
                ReturnMessage = ReturnMessage & "$mediaType:NA$"
            Else
                ReturnMessage = ReturnMessage & "$" & tmpMediaType & "$"
            End If
            ' Reduces a chat record to the bare marker, which ProcessDataForRountine_10 discards,
            ' so no sessionDnis is appended to it below.
            If ReturnMessage.Contains("mediaType:chat") Then
                ReturnMessage = "conversationEnd"
            End If


            ' Mid from the 0-based LastIndexOf starts one character earlier, at the key's opening
            ' quote. The quotes kept in the appended value are removed by the caller.
            If LineToProcess.Contains("sessionDnis") And ReturnMessage <> "conversationEnd" Then
                'Get last 
                Dim FinalInstanceIndex As Integer = LineToProcess.LastIndexOf("sessionDnis")
                Dim tmpSessionDnis As String = ""
                tmpSessionDnis = FindStringUntilNextComma(Mid(LineToProcess, FinalInstanceIndex), "sessionDnis")

                ReturnMessage = ReturnMessage & tmpSessionDnis & "$"


            End If
        End If


        '--------------
        ReturnMessage = ReturnMessage.Replace(",", "")
        ' Every comma was removed just above, so depth-0 fields run together: "conversationEnd
        ' ":"X","conversationId":"Y" ends up as conversationEnd :XconversationId:Y once the caller
        ' strips quotes.
        Return ReturnMessage
    End Function
    ''' <summary>
    ''' Returns the text from the first occurrence of SearchStr, which may sit inside a longer key
    ''' or value, up to but not including the next comma. For example, "x,ani:123,d" gives
    ''' "ani:123". If the key or a following comma is missing, it returns SearchStr &amp; ":NA".
    ''' </summary>
    Private Function FindStringUntilNextComma(ByVal InputString As String, ByVal SearchStr As String) As String
        Dim ReturnString As String = SearchStr & ":NA"
        Dim tmpIndex As Integer = -1
        tmpIndex = InputString.IndexOf(SearchStr)
        If tmpIndex >= 0 Then
            Dim tmpcommaIndex As Integer = -1
            tmpcommaIndex = InputString.IndexOf(",", tmpIndex + 1)
            If tmpcommaIndex >= 0 Then
                ReturnString = Mid(InputString, tmpIndex + 1, tmpcommaIndex - tmpIndex)
            End If

        End If
        Return ReturnString
    End Function
    ''' <summary>
    ''' Called after every added record, so the count never passes the cap. At 30000 entries the
    ''' list is sorted oldest first by DateAdded and five are removed, leaving 29995. The sort
    ''' reorders the list in place, and any exception is ignored.
    ''' </summary>
    Private Sub CheckR10_Buffer()


        If Checklist_Working_R10.Count >= gbl_MaxBuffer_Large Then
            Try
                Checklist_Working_R10.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))

                Checklist_Working_R10.RemoveAt(0)
                Checklist_Working_R10.RemoveAt(0)
                Checklist_Working_R10.RemoveAt(0)
                Checklist_Working_R10.RemoveAt(0)
                Checklist_Working_R10.RemoveAt(0)

            Catch ex As Exception

            End Try


        End If


    End Sub

    ''' <summary>
    ''' Sends DELETE to tokens/me with the bearer token after the data run. The reply is stripped of
    ''' quotes and braces and only logged; a failure only closes the error response and is not
    ''' logged.
    ''' </summary>
    Private Sub GetRoutine10_DestoryToken(ByVal TokenID As String)
        Dim tmpConnectStr As String = ""
        tmpConnectStr = "https://api.mypurecloud.ie/api/v2/tokens/me"

        WriteToDebug("R10_4 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")
        Dim myClient As HttpWebRequest = DirectCast(WebRequest.Create(New Uri(tmpConnectStr)), HttpWebRequest)
        myClient.Timeout = 300000
        myClient.ReadWriteTimeout = 300000
        myClient.Method = "DELETE"
        WriteToDebug("R10_4 (001b) - Client Set Up", "NORMAL")
        myClient.ContentType = "application/json"
        myClient.Headers.Add("Authorization", "Bearer " & TokenID)


        WriteToDebug("R10_4 (001d) - Headers Added", "NORMAL")
        WriteToDebug("R10_4 (002)- Setup HTTP Request", "NORMAL")

        If gbl_MustUseCertAuth = "YES" Then
            WriteToDebug("R10_4(002a) - Cert On", "NORMAL")
            myClient.ServerCertificateValidationCallback = Function(ByVal sender As Object,
                                                                    ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                                                                    ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                                                                    ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
                                                               Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
                                                           End Function
            WriteToDebug("R10_4(002b) - Cert Done", "NORMAL")

        Else
            WriteToDebug("R10_4(002c) - No Cert", "NORMAL")

        End If

        Try
            Dim myResp As WebResponse = myClient.GetResponse
            Dim myResponse As Stream = myResp.GetResponseStream
            Dim readStream As New StreamReader(myResponse, Encoding.Default)
            Dim DataFromService As String = readStream.ReadToEnd()
            DataFromService = DataFromService.Replace("""", "")
            DataFromService = DataFromService.Replace("{", "")
            DataFromService = DataFromService.Replace("}", "")
            DataFromService = DataFromService.Trim
            WriteToDebug("R10_4 (004)- Result=" & DataFromService, "NORMAL")
            readStream.Close()
            readStream = Nothing
            myResponse.Close()
            myResponse = Nothing
            myResp.Close()
            myResp = Nothing

            WriteToDebug("R10_4 (004)- Done Evalulating", "NORMAL")

        Catch ex As Exception
            TryCast(ex, WebException)?.Response?.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Token, then the USERS folder, the user list, the conversations and the token's removal.
    ''' </summary>
    Private Sub Routine10()
        WriteToDebug("*******  Begin Routine 10 ********", "NORMAL")
        ' The USERS folder must exist before GetRoutine10_UsersList writes into it.
        If Not My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\USERS\") Then My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "\USERS\")
        Dim tmpToken As String = GetRoutine10_Token()
        ' On "PROB" the users list, data collection and token deletion are all skipped, and the
        ' failure is shown in the status.
        If tmpToken <> "PROB" Then
            GetRoutine10_UsersList(tmpToken)
            GetRoutine10_Data(tmpToken)
            GetRoutine10_DestoryToken(tmpToken)
        Else
            UpdateStatus("Routine 10 - token problem", True)
        End If
        WriteToDebug("---------- End Routine 10 ---------", "NORMAL")
    End Sub

    ''' <summary>
    ''' Client-credentials token from PureCloud, with Basic authorization from the user name (client
    ''' id) and password (secret). Returns "PROB" on failure.
    ''' </summary>
    Private Function GetRoutine10_Token() As String
        Dim tmpToken As String = "PROB"
        Dim EncodeString As String = ""
        ' Basic credentials are user:password as UTF-8 in Base64, so "a:b" becomes "YTpi".
        EncodeString = Convert.ToBase64String(UTF8Encoding.UTF8.GetBytes(gbl_Username & ":" & gbl_Password))
        Dim myClient As HttpWebRequest = DirectCast(WebRequest.Create(New Uri("https://login.mypurecloud.ie/oauth/token")), HttpWebRequest)
        myClient.Timeout = 300000
        myClient.ReadWriteTimeout = 300000
        myClient.Method = "POST"
        myClient.ContentType = "application/x-www-form-urlencoded"
        myClient.Headers.Add("Authorization", "Basic " & EncodeString)
        Try
            Dim bytePostData As Byte() = ASCIIEncoding.ASCII.GetBytes("grant_type=client_credentials")
            Using myRequestStream As Stream = myClient.GetRequestStream
                myRequestStream.Write(bytePostData, 0, bytePostData.Length)
            End Using
            Dim myResp As WebResponse = myClient.GetResponse
            Dim readStream As New StreamReader(myResp.GetResponseStream, Encoding.Default)
            ' Quotes and braces are removed first, so the token appears as plain
            ' access_token:VALUE text.
            Dim DataFromService As String = readStream.ReadToEnd().Replace("""", "").Replace("{", "").Replace("}", "")
            readStream.Close()
            myResp.Close()
            ' FindTextInCDR_R12 gives "access_token:VALUE"; Mid from 14 skips the key.
            tmpToken = Mid(FindTextInCDR_R12("access_token", DataFromService), 14)
        Catch ex As Exception
            TryCast(ex, WebException)?.Response?.Close()
            WriteToDebug("R10_1 - PROB=" & ex.Message, "NORMAL")
            tmpToken = "PROB"
        End Try
        Return tmpToken
    End Function

End Class
