' Collects call records from two sources and appends them, one line each, to a shared CDR temp
' file in the startup folder. Routine13 gets a bearer token from the phone server, fetches call
' history since a resume time, and hands the text to a character-by-character parser. That parser
' tags each endpoint leg by flow and disposition and moves the resume time forward. Routine14 gets
' a Microsoft Graph token, rebuilds per-user extension files and user lists, then pages through
' PSTN and direct-routing call records. Both routines check new lines against an in-memory list,
' trim it to a size limit, and save it with their resume time.
Imports System.IO
Imports System.Text

Partial Public Class frmMain
	Inherits Form

#Region "Globals"
	'************** Globals ******************
	Public gbl_clientID As String
	''' <summary>
	''' Resume point for Routine13: the history request starts here, and each parsed record's
	''' published time overwrites it.
	''' </summary>
	Private gblLastCollectedValue_Routine13 As Date
	''' <summary>
	''' Start of Routine14's call-record window. It is set to Now only after a run gets a token and
	''' finishes all three Graph steps.
	''' </summary>
	Private gblLastCollectedValue_Routine14 As Date
	''' <summary>
	''' Lines already written by Routine14 through ProcessDataForRountine_14PSTN, kept to skip
	''' duplicates. Despite the R11 in its name, only Routine14 code uses it here.
	''' </summary>
	Public Checklist_Working_R11 As New List(Of DuplicateChecking)
	''' <summary>
	''' Lines already written by Routine13, with the time each was added, so CheckR13_Buffer can
	''' drop the oldest.
	''' </summary>
	Public Checklist_Working_R13 As New List(Of DuplicateChecking)
#End Region


#Region "Routine13_CallHist==================================================================================================="

    ''' <summary>
    ''' Parses the history text without a JSON library. It builds a buffer one character at a time
    ''' and treats each "id": key as the start of a new record, so the buffer then holds the whole
    ''' record before it. Each record is split into endpoint legs, and each leg becomes one tagged
    ''' CSV line.
    ''' </summary>
    Private Sub ProcessDataForRountine_13(ByVal DataFromPbx As String)
		Dim tmpInputString As String = ""
		Dim tmpCounter As Integer
		Dim tmpNewRecord As String

		' The check below runs before the current character is appended (at the end of the loop),
		' so a record is flushed one character after its following "id": key arrives.
		For tmpCounter = 0 To DataFromPbx.Length - 1

			If tmpInputString.Length > 15 Then
				' Mid with start Length-4 returns the last five characters, which is exactly the
				' length of "id":.
				If Mid(tmpInputString, tmpInputString.Length - 4) = """id"":" Then
					' A short buffer, such as the text before the first record, is discarded
					' unprocessed through the reset after this block.
					If tmpInputString.Length > 100 Then
						Dim tmp_EndofRecord As Integer
						If tmpInputString.Length >= 20 Then
							' Cuts the buffer just before its last "}", which drops the closing
							' brace of the record and the ,{"id": that starts the next one. The
							' "id:" prefix restores the key this record's value followed.
							tmp_EndofRecord = tmpInputString.LastIndexOf("}")
							tmpInputString = Mid(tmpInputString, 1, tmp_EndofRecord)
							tmpInputString = "id:" & tmpInputString
						End If
						' With quotes removed, fields read as key:value, so each field below is
						' the text from its key up to the next comma. For example,
						' id:42,published:... gives id:42.
						tmpInputString = tmpInputString.Replace("""", "")
						Dim tmpCDRData_id As String = ""
						Dim tmpCDRData_published As String = ""
						Dim tmpCDRData_ownerId As String = ""
						Dim tmpCDRData_ownerName As String = ""
						tmpCDRData_id = keep_from_start_to_marker(Mid(tmpInputString, tmpInputString.IndexOf("id") + 1), ",")
						' The field keeps its "published:" prefix in the output line. Only the
						' date copy below has it removed.
						tmpCDRData_published = keep_from_start_to_marker(Mid(tmpInputString, tmpInputString.IndexOf("published") + 1), ",")

						Try
							Dim dtDate As String = ""
							dtDate = tmpCDRData_published.Replace("published:", "")
							' Keeps the first 19 characters, which is the length of the
							' yyyy-MM-ddTHH:mm:ss pattern. A value that does not parse leaves the
							' resume point unchanged.
							dtDate = Mid(dtDate, 1, 19)
							gblLastCollectedValue_Routine13 = Date.ParseExact(dtDate, "yyyy-MM-ddTHH:mm:ss", Nothing)
						Catch ex As Exception
						End Try


						tmpCDRData_ownerId = keep_from_start_to_marker(Mid(tmpInputString, tmpInputString.IndexOf("ownerId") + 1), ",")
						tmpCDRData_ownerName = keep_from_start_to_marker(Mid(tmpInputString, tmpInputString.IndexOf("ownerName") + 1), ",")

						Dim tmpSplitCallDetails As String = ""
						' Starts just past the phoneCallView key and the characters that follow
						' it. The next line drops the record's final character, leaving the list
						' of leg objects.
						tmpSplitCallDetails = Mid(tmpInputString, tmpInputString.IndexOf("phoneCallView") + 16)
						tmpSplitCallDetails = Mid(tmpSplitCallDetails, 1, tmpSplitCallDetails.Length - 1)
						' Each "},{" boundary separates one endpoint leg. Braces left at the ends
						' are stripped in the loop below.
						Dim tmpSplit As String() = Split(tmpSplitCallDetails, "},{")
						Dim cnt As Integer
						For cnt = 0 To UBound(tmpSplit)
							tmpSplit(cnt) = Trim(tmpSplit(cnt))
							tmpSplit(cnt) = tmpSplit(cnt).Replace("{", "")
							tmpSplit(cnt) = tmpSplit(cnt).Replace("}", "")
							tmpNewRecord = ""
							' Every line shares the record id, published time, owner id and owner
							' name, followed by this leg's own fields. The tag added in front
							' depends on the leg's position: index 0 is the originator.
							tmpNewRecord = tmpCDRData_id & "," & tmpCDRData_published & "," & tmpCDRData_ownerId & "," & tmpCDRData_ownerName & "," & tmpSplit(cnt)
							Dim tmpStopAddingDetail As Boolean = False

							' The six flow/disposition tests are independent. A leg that matches
							' none is still saved, with no letter/status prefix.
							If tmpSplit(cnt).Contains("flow:8") And tmpSplit(cnt).Contains("disposition:0") Then
								'EXT>PSTN - END-ANSWERED (2 recs) 
								If cnt = 0 Then
									'Call Originator - EXT>PSTN - END-ANSWERED=(IN)coming
									tmpNewRecord = "I,ANSWERED," & tmpNewRecord
								Else
									'Call Other Endpoint - EXT>PSTN - END-ANSWERED=(OUT)going
									tmpNewRecord = "S,ANSWERED," & tmpNewRecord
								End If
							End If
							' Unanswered flow:8 legs get tag U whatever their position.
							If tmpSplit(cnt).Contains("flow:8") And Not tmpSplit(cnt).Contains("disposition:0") Then
								'EXT>PSTN - NO ANSWER
								tmpNewRecord = "U,UNANSWERED," & tmpNewRecord
							End If

							If tmpSplit(cnt).Contains("flow:4") And tmpSplit(cnt).Contains("disposition:0") Then
								'PSTN(or_EXT)>EXT(alerted_but_not_acknowledged,should_be_many_of_these_recs) - END-ANSWERED (2 recs) 
								If cnt = 0 Then
									'Call Originator - PSTN>EXT - END-ANSWERED=(OUT)going ! as for this rec EXT is taking the call
									tmpNewRecord = "O,ANSWERED," & tmpNewRecord
								Else
									'Call Other Endpoint - PSTN>EXT - END-ANSWERED=(IN)coming ! as for this rec EXT is taking the call
									tmpNewRecord = "T,ANSWERED," & tmpNewRecord
								End If
							End If
							' Unanswered flow:4 legs get tag A whatever their position.
							If tmpSplit(cnt).Contains("flow:4") And Not tmpSplit(cnt).Contains("disposition:0") Then
								'PSTN(or_EXT)>EXT(alerted_but_not_acknowledged,should_be_many_of_these_recs) - NO ANSWER
								tmpNewRecord = "A,UNANSWERED," & tmpNewRecord
							End If

							If tmpSplit(cnt).Contains("flow:2") And tmpSplit(cnt).Contains("disposition:0") Then
								'EXT>EXT - END-ANSWERED (2 recs) 
								If cnt = 0 Then
									'Call Originator - EXT>EXT - END-ANSWERED
									tmpNewRecord = "E,ANSWERED," & tmpNewRecord
								Else
									'Call Other Endpoint - EXT>EXT - END-ANSWERED - Not recorded
									tmpStopAddingDetail = True
								End If
							End If
							If tmpSplit(cnt).Contains("flow:2") And Not tmpSplit(cnt).Contains("disposition:0") Then
								'EXT(alerted_but_not_acknowledged,should_be_many_of_these_recs)>EXT - NO ANSWER
								If cnt = 0 Then
									'Call Originator - EXT>EXT - NO ANSWER
									tmpNewRecord = "C,UNANSWERED," & tmpNewRecord
								Else
									'Call Other Endpoint - EXT>EXT - NO ANSWER - Not recorded
									tmpStopAddingDetail = True
								End If
							End If

							' Legs flagged above, which are the non-originator legs of flow:2
							' calls, are not saved. They are appended with a timestamp to
							' UnusedData.txt, a path relative to the working directory rather than
							' the startup folder.
							If tmpStopAddingDetail = False Then
								Dim tmpInCDR_R13 As Boolean = False
                            ' The duplicate test is a linear scan comparing whole lines, so a leg
                            ' seen in an earlier run is skipped as long as its line is still in
                            ' the list.
                            For Each tmpDupRec In Checklist_Working_R13
                                If tmpDupRec.CompleteRec = tmpNewRecord Then
                                    tmpInCDR_R13 = True
                                    Exit For
                                End If

                            Next
                            If tmpInCDR_R13 = False Then
                                WriteToDebug("R13 Saving Rec=" & tmpNewRecord, "NORMAL")
									Dim c As New DuplicateChecking
									' DateAdded is only used to order entries for trimming, so the
									' GMT correction just shifts every entry by the same amount.
									c.DateAdded = Now.AddHours(gbl_GMTCorrection)
									c.CompleteRec = tmpNewRecord
									Checklist_Working_R13.Add(c)
									' The line is appended in ASCII to the same temp file that
									' Routine14's records go to.
									My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_DatabaseCDR.tmp", tmpNewRecord & vbCrLf, True, Encoding.ASCII)

									' Trims after each addition, so the list never grows more than
									' one past the limit during parsing.
									CheckR13_Buffer()
								Else
									WriteToDebug("R13 (010b) Already Got Rec=" & tmpNewRecord, "NORMAL")
								End If
							Else
								My.Computer.FileSystem.WriteAllText("UnusedData.txt", Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & "->" & tmpNewRecord & vbCrLf & vbCrLf, True)
							End If

						Next
					End If
					' Clears the buffer once a record is handled or found too short. The character
					' appended next starts the following record.
					tmpInputString = ""
				End If
			End If
			tmpInputString = tmpInputString & DataFromPbx.Chars(tmpCounter)
		Next


	End Sub
	Private Sub CheckR13_Buffer()
		' At the limit, the list is sorted oldest first and five entries are removed. Any
		' exception is swallowed, for example when there are fewer than five entries to remove.
		If Checklist_Working_R13.Count >= gbl_MaxBuffer_Large Then
			Try
				Checklist_Working_R13.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
				Checklist_Working_R13.RemoveAt(0)
				Checklist_Working_R13.RemoveAt(0)
				Checklist_Working_R13.RemoveAt(0)
				Checklist_Working_R13.RemoveAt(0)
				Checklist_Working_R13.RemoveAt(0)
			Catch ex As Exception
			End Try
		End If
    End Sub

    ''' <summary>
    ''' Token from the VOIP NOW server, then the call history published after the resume point.
    ''' </summary>
    Private Sub Routine13()
        WriteToDebug("*******  Begin Routine 13 ********", "NORMAL")
        ' GetRoutine13_Token returns "PROB" as its failure marker, so any other value, including
        ' an empty one, is used as the token.
        Dim tmpAccessToken_holder As String = GetRoutine13_Token()
        If tmpAccessToken_holder <> "PROB" Then
            ' The resume time goes out with no time zone, in the same pattern the parser reads
            ' back from published.
            Dim tmpConnectStr As String = "https://" & gbl_IPAddr & "/uapi/phoneCalls/@me/@all/@history?startDate=" & gblLastCollectedValue_Routine13.ToString("yyyy-MM-ddTHH:mm:ss")
            WriteToDebug("R13_2 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")
            Dim tmpClient As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(New Uri(tmpConnectStr))
            ' Both timeouts are in milliseconds: 300000 is five minutes.
            tmpClient.Timeout = 300000
            tmpClient.ReadWriteTimeout = 300000
            tmpClient.Method = "GET"
            tmpClient.Headers.Add("Authorization", "Bearer " & tmpAccessToken_holder)
            Try
                Dim tmpRespose As System.Net.WebResponse = tmpClient.GetResponse
                Dim tmpReader As New System.IO.StreamReader(tmpRespose.GetResponseStream, System.Text.Encoding.Default)
                ' The whole body is read into memory before parsing, since the parser needs the
                ' full text to find the last "]".
                Dim tmpRtnString As String = tmpReader.ReadToEnd()
                tmpReader.Close()
                tmpRespose.Close()
                ' The parser writes a record when a character follows the next record's "id": key,
                ' so one more key and a character take the place of the list's closing bracket.
                ProcessDataForRountine_13(Mid(tmpRtnString, 1, tmpRtnString.LastIndexOf("]")) & ",{""id"":""")
            Catch ex As Exception
                ' On an HTTP error status the response is attached to the WebException and is
                ' closed here, so its connection is released.
                TryCast(ex, System.Net.WebException)?.Response?.Close()
                WriteToDebug("R13_2 - PROB=" & ex.Message, "NORMAL")
            End Try
        Else
            UpdateStatus("Routine 13 - token problem", True)
        End If
        ' Trims and saves even when the token or request failed, so the list and the unchanged
        ' resume time are written back on every run.
        CheckR13_Buffer()
        Save_TempData(Checklist_Working_R13, gblLastCollectedValue_Routine13.ToString("yyyy-MM-dd HH:mm:ss"))
        WriteToDebug("---------- End Routine 13 ---------", "NORMAL")
    End Sub
    ''' <summary>
    ''' Client-credentials request to the phone server's token endpoint. It returns the access
    ''' token, or "PROB" when the request or response handling throws.
    ''' </summary>
    Private Function GetRoutine13_Token() As String
        Dim tmpToken As String = "PROB"
        Dim tmpClient As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(New Uri("https://" & gbl_IPAddr & "/oauth/token.php"))
        tmpClient.Timeout = 300000
        tmpClient.ReadWriteTimeout = 300000
        tmpClient.Method = "POST"
        tmpClient.ContentType = "application/x-www-form-urlencoded"
        Try
            ' The secret is form-encoded, as it may hold "+", "&" or "=".
            Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes("client_id=" & gbl_clientID & "&client_secret=" & System.Net.WebUtility.UrlEncode(gbl_Password) & "&grant_type=client_credentials")
            Using tmpRequestStream As System.IO.Stream = tmpClient.GetRequestStream()
                tmpRequestStream.Write(bytes, 0, bytes.Length)
            End Using
            Dim tmpRespose As System.Net.WebResponse = tmpClient.GetResponse
            Dim tmpReader As New System.IO.StreamReader(tmpRespose.GetResponseStream, System.Text.Encoding.Default)
            ' With quotes and braces removed, the body reads as key:value pairs separated by
            ' commas, the form FindTextInCDR_R12 expects.
            Dim tmpRtnString As String = tmpReader.ReadToEnd().Replace("""", "").Replace("{", "").Replace("}", "")
            tmpReader.Close()
            tmpRespose.Close()
            ' Drops the first 13 characters, the length of "access_token:". If the key is missing,
            ' FindTextInCDR_R12 returns just "access_token:" and the result is an empty string,
            ' not "PROB".
            tmpToken = Mid(FindTextInCDR_R12("access_token", tmpRtnString), 14)
        Catch ex As Exception
            TryCast(ex, System.Net.WebException)?.Response?.Close()
            WriteToDebug("R13_1 - PROB=" & ex.Message, "NORMAL")
            tmpToken = "PROB"
        End Try
        Return tmpToken
    End Function
	''' <summary>
	''' The text before the first Marker, or all of it when there is none.
	''' </summary>
	Private Function keep_from_start_to_marker(ByVal Text As String, ByVal Marker As String) As String
		' For example, Text "id:42,published:x" with Marker "," gives "id:42".
		Dim tmpIndex As Integer = Text.IndexOf(Marker)
		If tmpIndex < 0 Then Return Text
		Return Text.Substring(0, tmpIndex)
	End Function

#End Region

#Region "Routine14=============================================================="

    ''' <summary>
    ''' Runs the Graph steps in a fixed order. The user list must be rebuilt first, because the
    ''' call-record parser looks up each caller's extension in the USERS files it writes.
    ''' </summary>
    Private Sub Routine14()
		WriteToDebug("*******  Begin Routine 14 (Starting) ********", "NORMAL")

		' Both folders are created up front, since the user-list parser writes into them without
		' checking.
		If Not My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\USER_LIST\") Then My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "\USER_LIST\")
		If Not My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\USERS\") Then My.Computer.FileSystem.CreateDirectory(Application.StartupPath & "\USERS\")

		Try
			WriteToDebug("R14 (001) Offset Not used", "NORMAL")

			Try
				Dim tmpAccessToken_holder As String = ""

				'------ Get Token
				tmpAccessToken_holder = GetRoutine14_Token()
				If tmpAccessToken_holder <> "PROB" Then


					'------Create User List (from 365)
					'----Clean Up Files Before updating
					Try
						' Both list files are deleted before each rebuild, because the parser
						' appends to them. Without this, every run would add another copy of every
						' user.
						My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\USER_LIST\Bad_User_List.txt")
					Catch ex As Exception
					End Try
					Try
						My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\USER_LIST\Good_User_List.txt")
					Catch ex As Exception
					End Try


					GetRoutine14_UsersList(tmpAccessToken_holder)

					'--- Get Data - PSTN Filter
					GetRoutine14_DataPSTN(tmpAccessToken_holder)
					'--- Get Data - Direct 
					GetRoutine14_DataDirect(tmpAccessToken_holder)

					' Moves the window start to now only after all three steps return. Their own
					' failures are logged inside them and do not prevent this.
					gblLastCollectedValue_Routine14 = Now
				Else
					WriteToDebug("Routine 14 - token blank/problem detected " & tmpAccessToken_holder, "NORMAL")
				End If
			Catch ex As Exception
				WriteToDebug("Routine 14 (E01) - Got Exception MSG: " & ex.Message, "NORMAL")
				WriteToDebug("Routine 14 (E02) - Got Exception INNER: " & ex.InnerException.Message, "NORMAL")
				WriteToDebug("Routine 14 (E03) - Got Exception INNER INNER: " & ex.InnerException.InnerException.Message, "NORMAL")
			End Try
		Catch ex As Exception
			WriteToDebug("Routine 14 (E04) - Got Exception: " & ex.Message, "NORMAL")
		End Try
		WriteToDebug("Saving Temp Data", "NORMAL")
		CheckR14_Buffer()

		WriteToDebug("R14_MAIN Saving tmp data", "NORMAL")
		' Saves Checklist_Working_R11, the list ProcessDataForRountine_14PSTN fills, with
		' Routine14's resume time.
		Save_TempData(Checklist_Working_R11, gblLastCollectedValue_Routine14.ToString("yyyy-MM-dd HH:mm:ss"))

		WriteToDebug("Done Saving", "NORMAL")
		WriteToDebug("---------- End Routine 14 (099) ---------", "NORMAL")
	End Sub
	''' <summary>
	''' Requests a Microsoft Graph token by client credentials. On success it returns the token
	''' string, and on any exception while reading the response it returns "PROB".
	''' </summary>
	Private Function GetRoutine14_Token() As String
		Dim tmpToken As String = ""

		Dim tmpConnectStr As String = ""
		' gbl_Username fills the tenant segment of the sign-in URL.
		tmpConnectStr = "https://login.microsoftonline.com/" & gbl_Username & "/oauth2/v2.0/token"

		WriteToDebug("R14_1 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")
		Dim tmpClient As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(New Uri(tmpConnectStr))
		tmpClient.Timeout = 300000
		tmpClient.ReadWriteTimeout = 300000
		tmpClient.Method = "POST"
		WriteToDebug("R14_1 (001b) - Client Set Up", "NORMAL")

		tmpClient.ContentType = "application/x-www-form-urlencoded"
		WriteToDebug("R14_1 (001d) - Headers Added", "NORMAL")

		Dim tmpPostData As String = ""
		' Client credentials grant. The .default scope asks for the application permissions
		' granted to gbl_clientID. The secret is form-encoded, as it may hold "+", "&" or "=".
		tmpPostData = "client_id=" & gbl_clientID & "&scope=https://graph.microsoft.com/.default&client_secret=" & System.Net.WebUtility.UrlEncode(gbl_Password) & "&grant_type=client_credentials"
		Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(tmpPostData)
		Using tmpRequestStream As System.IO.Stream = tmpClient.GetRequestStream()
			tmpRequestStream.Write(bytes, 0, bytes.Length)
		End Using

		WriteToDebug("R14_1 (002)- Setup HTTP Request", "NORMAL")
		' When gbl_MustUseCertAuth is "YES", this request's callback accepts the server
		' certificate only when SslPolicyErrors is None.
		If gbl_MustUseCertAuth = "YES" Then
			WriteToDebug("R14_1(002a) - Cert On", "NORMAL")
			tmpClient.ServerCertificateValidationCallback = Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None
			WriteToDebug("R14_1(002b) - Cert Done", "NORMAL")
		Else
			WriteToDebug("R14_1(002c) - No Cert", "NORMAL")
		End If

		Try
			Dim tmpRespose As System.Net.WebResponse = tmpClient.GetResponse
			Dim tmpStream As System.IO.Stream = tmpRespose.GetResponseStream
			Dim tmpReader As System.IO.StreamReader = New System.IO.StreamReader(tmpStream, System.Text.Encoding.Default)
			Dim tmpRtnString As String = tmpReader.ReadToEnd()
			tmpRtnString = tmpRtnString.Replace("""", "")
			tmpRtnString = tmpRtnString.Replace("{", "")
			tmpRtnString = tmpRtnString.Replace("}", "")
			tmpRtnString = tmpRtnString.Trim
			Dim tmpSplit As String()
			' After quotes and braces are stripped, the body is split into key:value fields by
			' comma.
			tmpSplit = Split(tmpRtnString, ",")
			WriteToDebug("R14_1 (003)- Getting Token", "NORMAL")
			' Takes the fourth field and drops its first 13 characters, the length of
			' "access_token:". This relies on the field order of the token response.
			tmpToken = Mid(tmpSplit(3), 14)


			tmpReader.Close()
			tmpReader = Nothing
			tmpStream.Close()
			tmpStream = Nothing
			tmpRespose.Close()
			tmpRespose = Nothing

			WriteToDebug("R14_1 (004)- Done Evalulating", "NORMAL")
		Catch ex As Exception
			TryCast(ex, System.Net.WebException)?.Response?.Close()
			WriteToDebug("R14_1 (004)- PROB=" & ex.Message, "NORMAL")

			tmpToken = "PROB"
		End Try

		Return tmpToken
	End Function
	''' <summary>
	''' Get the user list
	''' </summary>
	''' <param name="TokenID"></param>
	Private Sub GetRoutine14_UsersList(ByVal TokenID As String)
		' Pages through the Graph users endpoint. Each page's text goes to
		' ProcessUserListForRountine_14, and the loop follows the page's nextLink until a page has
		' none or a request throws.
		Dim tmpDone As Boolean = False
		Dim tmpCounter As Integer = 1

		Dim tmpConnectStr As String = ""
		Dim tmpConnectStr_NextLink As String = ""

		'---> Need to loop to this process in case more than one call is needed to download all recs.

		While tmpDone = False
			' tmpCounter counts pages: the first request uses the fixed users URL, and later ones
			' use the link taken from the page before.
			If tmpCounter > 1 Then
				tmpConnectStr = tmpConnectStr_NextLink
			Else
				tmpConnectStr = "https://graph.microsoft.com/beta/users"
			End If

			Try
				Dim tmpClient As System.Net.HttpWebRequest = System.Net.WebRequest.Create(New Uri(tmpConnectStr))
				tmpClient.ContentType = "application/x-www-form-urlencoded"
				tmpClient.Headers.Add("Authorization", "Bearer " & TokenID)

				Dim tmpRespose As System.Net.WebResponse = tmpClient.GetResponse
				Dim tmpStream As System.IO.Stream = tmpRespose.GetResponseStream
				Dim tmpReader As System.IO.StreamReader = New System.IO.StreamReader(tmpStream, System.Text.Encoding.Default)
				Dim tmpRtnString As String = tmpReader.ReadToEnd()
				WriteToDebug("R14_2(002d) - GOT DATA", "NORMAL")
				tmpReader.Close()
				tmpReader = Nothing
				tmpStream.Close()
				tmpStream = Nothing
				tmpRespose.Close()
				tmpRespose = Nothing

				' A page is processed before its link is taken, so no page's users are lost
				' whether or not another page follows.
				If tmpRtnString.Contains("odata.nextLink") Then

					ProcessUserListForRountine_14(tmpRtnString)

					Dim tmpLink As String = ""
					tmpLink = tmpRtnString.IndexOf("nextLink")
					' The link starts 12 characters past the 0-based index of nextLink, which
					' skips the key's eight letters, its closing quote, the colon and the value's
					' opening quote.
					tmpConnectStr_NextLink = Mid(tmpRtnString, tmpLink + 12, tmpRtnString.IndexOf("""value""") - 90)
					tmpCounter = tmpCounter + 1
					tmpConnectStr = tmpConnectStr_NextLink
				ElseIf tmpRtnString.Contains("odata.nextLink") = False Then
					' The final page is processed in the same way. The log text that follows is
					' written on every last page, including ones that had users.
					ProcessUserListForRountine_14(tmpRtnString)
					tmpDone = True
					WriteToDebug("R14_2 (05)- No Valid Data", "NORMAL")
				End If
			Catch ex As Exception
				TryCast(ex, System.Net.WebException)?.Response?.Close()
				WriteToDebug("R14_2(002b) - PROB=" & ex.Message, "NORMAL")
				' A failed request ends the list rather than asking for the same page again.
				tmpDone = True

			End Try
		End While
		WriteToDebug("End Routine 14_2(000)", "NORMAL")
	End Sub
	''' <summary>
	''' Splits one users page into objects by counting braces. For each user it writes a USERS file
	''' holding the extension and appends a line to the good or bad user list. The extension is the
	''' text between the first two occurrences of MAN in the object.
	''' </summary>
	Private Sub ProcessUserListForRountine_14(ByVal DataFromPbx As String)

		'-Find "value" if any records found, read records

		'--- Need to find "value" that has values with { } in it
		Dim tmpFinD_Value As String
		tmpFinD_Value = DataFromPbx
		' IndexOf is 0-based and Mid is 1-based, so the text kept starts one character before the
		' first "value" found from index 2 on.
		tmpFinD_Value = Mid(tmpFinD_Value, DataFromPbx.IndexOf("value", 2))
		'----
		Dim tmpCharCapture As String = ""
		Dim tmpStringCapture As String = ""
		Dim tmpBracketCounter As Integer = 0
		Dim tmpStartPos As Integer = 0

		Dim tmpCounter As Integer
		' tmpCharCapture gathers every character since the last object ended. An object is
		' complete when the brace count returns to zero after an opening brace has been seen.
		For tmpCounter = 0 To tmpFinD_Value.Length - 1
			tmpCharCapture = tmpCharCapture & tmpFinD_Value.Chars(tmpCounter)
			If tmpFinD_Value.Chars(tmpCounter) = "{" Then
				If tmpStartPos = 0 Then
					tmpStartPos = tmpCounter
					tmpStringCapture = ""
				End If
				tmpBracketCounter = tmpBracketCounter + 1
			End If
			If tmpFinD_Value.Chars(tmpCounter) = "}" Then
				tmpBracketCounter = tmpBracketCounter - 1
			End If
			If tmpBracketCounter = 0 And tmpStartPos <> 0 Then

				Dim tmpid_Start As String = ""
				Dim tmpID_UserName As String = ""
				Dim tmpdisplayName_Start As Integer
				Dim tmpdisplayName_Name As String = ""
				Dim tmpdepartment_Start As Integer
				Dim tmpdepartment_Name As String = ""
				Dim tmpemployeeID_Start As String = ""
				Dim tmpemployeeID_EmplID As String = ""

				' Takes the id value after the quoted "id" key. Quotes and braces are stripped and
				' the text is cut at the next comma.
				tmpid_Start = tmpCharCapture.IndexOf("""id""")
				tmpID_UserName = Mid(tmpCharCapture, tmpid_Start + 6)
				tmpID_UserName = tmpID_UserName.Replace("}", "")
				tmpID_UserName = tmpID_UserName.Replace("""", "")
				tmpID_UserName = Mid(tmpID_UserName, 1, tmpID_UserName.IndexOf(","))

				Dim tmp_pos_one As Integer = -1
				Dim tmp_pos_two As Integer = -1
				Dim tmp_Extension As String = ""
				' The extension is taken from between the first two occurrences of MAN anywhere in
				' the object. For example, in text containing MAN123MAN, pos_two is pos_one + 6,
				' and Mid starts 3 characters after pos_one for a length of 3, giving 123.
				tmp_pos_one = tmpCharCapture.IndexOf("MAN")
				tmp_pos_two = tmpCharCapture.IndexOf("MAN", tmp_pos_one + 1)

				If tmp_pos_one > 1 And tmp_pos_two > 1 Then
					tmp_Extension = Mid(tmpCharCapture, tmp_pos_one + 4, (tmp_pos_two - tmp_pos_one - 3))
				Else
					' 9999 marks a user with no extension. It routes the user to the bad list and
					' is also written as that user's extension file.
					tmp_Extension = "9999"
				End If

				If tmpID_UserName <> "" Then


					Dim tmpUserExtensionRec As String = ""
					tmpUserExtensionRec = tmpID_UserName
					tmpUserExtensionRec = tmpUserExtensionRec.Replace("""", "")
					' Hyphens become spaces in the file name. ProcessDataForRountine_14PSTN
					' applies the same change to userId, so the two names match when it looks up
					' the extension.
					tmpUserExtensionRec = tmpUserExtensionRec.Replace("-", " ")
					tmpUserExtensionRec = tmpUserExtensionRec.Replace("}", "")

					' Overwrites the file, so each user's file holds only the latest extension.
					My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\USERS\" & tmpUserExtensionRec & ".txt", tmp_Extension, False)


					Dim arrCheckDupString1 As String() = tmpCharCapture.Split(",")
					Dim cnt As Integer
					tmpdisplayName_Name = ""
					' Takes the first comma-separated field mentioning displayName and cuts it at
					' the colon position measured before quotes were removed. For example,
					' "displayName":"Ann" has its colon at index 13; after the quotes are gone,
					' Mid from 13 gives Ann.
					If tmpCharCapture.IndexOf("displayName") >= 1 Then
						For cnt = 0 To arrCheckDupString1.Length - 1
							If arrCheckDupString1(cnt).ToString().Contains("displayName") Then
								tmpdisplayName_Name = arrCheckDupString1(cnt)
								Exit For
							End If
						Next

						tmpdisplayName_Start = tmpdisplayName_Name.IndexOf(":")
						tmpdisplayName_Name = tmpdisplayName_Name.Replace("""", "")
						tmpdisplayName_Name = Mid(tmpdisplayName_Name, tmpdisplayName_Start)
					Else
						tmpdisplayName_Name = "UNKNOWN"
					End If

					Dim arrCheckDupString2 As String() = tmpCharCapture.Split(",")

					tmpdepartment_Name = ""
					' Department uses the same first-matching-field and colon-offset method as
					' displayName, and "UNKNOWN" when the key is absent.
					If tmpCharCapture.IndexOf("department") >= 1 Then
						For cnt = 0 To arrCheckDupString2.Length - 1
							If arrCheckDupString2(cnt).ToString().Contains("department") Then
								tmpdepartment_Name = arrCheckDupString2(cnt)
								Exit For
							End If
						Next

						tmpdepartment_Start = tmpdepartment_Name.IndexOf(":")
						tmpdepartment_Name = tmpdepartment_Name.Replace("""", "")
						tmpdepartment_Name = Mid(tmpdepartment_Name, tmpdepartment_Start)
					Else
						tmpdepartment_Name = "UNKNOWN"
					End If

					Dim tmpEndPos_EmplID As Integer = -1
					Dim tmpEmplID As String = ""

					' If this file exists in the working directory, its trimmed text names the
					' field to use as the employee ID instead of employeeId. If the file exists
					' but is empty, the ID stays blank.
					If My.Computer.FileSystem.FileExists("SpecificDranoliaField.txt") Then
						Dim tmpCheckwhatToLookAt As String = ""

						tmpCheckwhatToLookAt = My.Computer.FileSystem.ReadAllText("SpecificDranoliaField.txt").Trim
						If tmpCheckwhatToLookAt <> "" Then
							If tmpCharCapture.IndexOf(tmpCheckwhatToLookAt) >= 1 Then

								tmpEndPos_EmplID = -1
								tmpEndPos_EmplID = tmpCharCapture.IndexOf(",", tmpCharCapture.IndexOf(tmpCheckwhatToLookAt) + 1)
								Dim tmptmpCheckwhatToLookAtLEN As Integer = 0
								tmptmpCheckwhatToLookAtLEN = tmpCheckwhatToLookAt.Length
								' Same arithmetic as the employeeId branch below, with the
								' configured name's length in place of ten. A JSON null comes out
								' as NULL in any case and is replaced by a marker.
								tmpemployeeID_EmplID = Mid(tmpCharCapture, tmpCharCapture.IndexOf(tmpCheckwhatToLookAt) + tmptmpCheckwhatToLookAtLEN + 3, tmpEndPos_EmplID - tmpCharCapture.IndexOf(tmpCheckwhatToLookAt) - tmptmpCheckwhatToLookAtLEN - 2)

								If tmpemployeeID_EmplID.ToUpper = "NULL" Then
									tmpemployeeID_EmplID = "UNKNOWN EMPLOYEEID 1"
								End If
							Else
								tmpemployeeID_EmplID = "UNKNOWN EMPLOYEEID 2"

							End If
						End If
					Else


						If tmpCharCapture.IndexOf("employeeId") >= 1 Then

							tmpEndPos_EmplID = -1
							tmpEndPos_EmplID = tmpCharCapture.IndexOf(",", tmpCharCapture.IndexOf("employeeId") + 1)

							' For "employeeId":"E7", the start lands on the value's opening quote
							' and the length runs to the comma, giving "E7" with its quotes. For a
							' null value it gives null.
							tmpemployeeID_EmplID = Mid(tmpCharCapture, tmpCharCapture.IndexOf("employeeId") + 13, tmpEndPos_EmplID - tmpCharCapture.IndexOf("employeeId") - 12)
						Else
							tmpemployeeID_EmplID = "UNKNOWN EMPLOYEEID"
						End If


					End If
					' Bad-list lines end with an extra comma that good-list lines lack. Department
					' is padded to 30 with Chr(0), while the name and ID are padded with spaces.
					If tmp_Extension = "9999" Then
						My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\USER_LIST\Bad_User_List.txt", tmpID_UserName.ToString() & "," & tmpdisplayName_Name.ToString().PadRight(30, " ") & "," & tmpemployeeID_EmplID.PadRight(15, " ") & "," & tmp_Extension.ToString() & "," & tmpdepartment_Name.ToString().PadRight(30, Chr(0)) & "," & vbCrLf, True)
					Else
						My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\USER_LIST\Good_User_List.txt", tmpID_UserName.ToString() & "," & tmpdisplayName_Name.ToString().PadRight(30, " ") & "," & tmpemployeeID_EmplID.PadRight(15, " ") & "," & tmp_Extension.ToString() & "," & tmpdepartment_Name.ToString().PadRight(30, Chr(0)) & vbCrLf, True)
					End If

				End If

				' Resets for the next object. Text between objects, such as the separating comma,
				' becomes the start of the next capture.
				tmpCharCapture = ""
				tmpStartPos = 0
			Else

				tmpStringCapture = tmpStringCapture & tmpFinD_Value.Chars(tmpCounter)

			End If



		Next

	End Sub
	''' <summary>
	''' Fetches PSTN call records for the date window, page by page. Each page with data goes to
	''' ProcessDataForRountine_14PSTN, and the loop ends on an empty page, a page with no next link,
	''' or any exception.
	''' </summary>
	Private Sub GetRoutine14_DataPSTN(ByVal TokenID As String)

		Dim tmpDone As Boolean = False

		Dim tmpConnectStr As String = ""
		Dim tmpConnectStr_NextLink As String = ""

		'---> Need to loop to this process in case more than one call is needed to download all recs.

		While tmpDone = False
			' Dates only, so the window covers whole days, from the day before the last collection
			' through today. Later pages use the @odata.nextLink of the page before.
			tmpConnectStr = "https://graph.microsoft.com/beta/communications/callRecords/getPstnCalls(fromDateTime=" & gblLastCollectedValue_Routine14.AddDays(-1).ToString("yyyy-MM-dd") & ",toDateTime=" & Now.ToString("yyyy-MM-dd") & ")?$skip=0"
			' After the first page, the saved next link replaces the date-window URL entirely.
			If tmpConnectStr_NextLink <> "" Then tmpConnectStr = tmpConnectStr_NextLink
			WriteToDebug("R14_3 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")

			Dim tmpClient As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(New Uri(tmpConnectStr))
			tmpClient.Timeout = 300000
			tmpClient.ReadWriteTimeout = 300000
			tmpClient.Method = "GET"
			WriteToDebug("R14_3 (001b) - Client Set Up", "NORMAL")

			tmpClient.ContentType = "application/x-www-form-urlencoded"
			tmpClient.Headers.Add("Authorization", "Bearer " & TokenID)
			WriteToDebug("R14_3 (001d) - Headers Added", "NORMAL")

			WriteToDebug("R14_3 (002)- Setup HTTP Request", "NORMAL")
			If gbl_MustUseCertAuth = "YES" Then
				WriteToDebug("R14_3(002a) - Cert On", "NORMAL")
				tmpClient.ServerCertificateValidationCallback = Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None
				WriteToDebug("R14_3(002b) - Cert Done", "NORMAL")
			Else
				WriteToDebug("R14_3(002c) - No Cert", "NORMAL")
			End If

			Try
				Dim tmpRespose As System.Net.WebResponse = tmpClient.GetResponse
				Dim tmpStream As System.IO.Stream = tmpRespose.GetResponseStream
				Dim tmpReader As System.IO.StreamReader = New System.IO.StreamReader(tmpStream, System.Text.Encoding.Default)
				Dim tmpRtnString As String = tmpReader.ReadToEnd()
				tmpReader.Close()
				tmpReader = Nothing
				tmpStream.Close()
				tmpStream = Nothing
				tmpRespose.Close()
				tmpRespose = Nothing


				Dim CheckForEmptySetString As String = "[]"
				' The body counts as empty when it contains "[]" anywhere. A page with data that
				' names a next page (@odata.nextLink) is followed by it; any other ends the loop.
				If tmpRtnString.Contains(CheckForEmptySetString) = False Then
					WriteToDebug("R11_3 - Got Some Data", "NORMAL")
					ProcessDataForRountine_14PSTN(tmpRtnString)

					WriteToDebug("R14_3 - Done Breaking up data", "NORMAL")
					tmpDone = Not tmpRtnString.Contains("odata.nextLink")
					' The link starts 18 characters past the 0-based index of odata.nextLink, past
					' the key's 14 characters, its closing quote, the colon and the opening quote,
					' and it runs to the next quote.
					If Not tmpDone Then tmpConnectStr_NextLink = keep_from_start_to_marker(Mid(tmpRtnString, tmpRtnString.IndexOf("odata.nextLink") + 18), """")
				Else
					tmpDone = True
					WriteToDebug("R14_3 - Empty Data set", "NORMAL")
				End If

				WriteToDebug("R14_3 (004)- Done Evalulating", "NORMAL")
			Catch ex As Exception
				TryCast(ex, System.Net.WebException)?.Response?.Close()
				' A failed request ends the loop rather than sending it again.
				WriteToDebug("R14_3 - PROB=" & ex.Message, "NORMAL")
				tmpDone = True
			End Try
		End While

		WriteToDebug("End Routine 14_3", "NORMAL")

	End Sub
	''' <summary>
	''' Same paging loop as GetRoutine14_DataPSTN, but against the direct-routing call records
	''' function.
	''' </summary>
	Private Sub GetRoutine14_DataDirect(ByVal TokenID As String)

		Dim tmpDone As Boolean = False

		Dim tmpConnectStr As String = ""
		Dim tmpConnectStr_NextLink As String = ""

		'---> Need to loop to this process in case more than one call is needed to download all recs.

		While tmpDone = False
			' Dates only, so the window covers whole days, from the day before the last collection
			' through today. Later pages use the @odata.nextLink of the page before.
			tmpConnectStr = "https://graph.microsoft.com/beta/communications/callRecords/getDirectRoutingCalls(fromDateTime=" & gblLastCollectedValue_Routine14.AddDays(-1).ToString("yyyy-MM-dd") & ",toDateTime=" & Now.ToString("yyyy-MM-dd") & ")?$skip=0"
			If tmpConnectStr_NextLink <> "" Then tmpConnectStr = tmpConnectStr_NextLink
			WriteToDebug("R14_4 (001a)- tmpConnectStr=" & tmpConnectStr, "NORMAL")

			Dim tmpClient As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(New Uri(tmpConnectStr))
			tmpClient.Timeout = 300000
			tmpClient.ReadWriteTimeout = 300000
			tmpClient.Method = "GET"
			WriteToDebug("R14_4 (001b) - Client Set Up", "NORMAL")

			tmpClient.ContentType = "application/x-www-form-urlencoded"
			tmpClient.Headers.Add("Authorization", "Bearer " & TokenID)
			WriteToDebug("R14_4 (001d) - Headers Added", "NORMAL")

			WriteToDebug("R14_4 (002)- Setup HTTP Request", "NORMAL")
			If gbl_MustUseCertAuth = "YES" Then
				WriteToDebug("R14_4(002a) - Cert On", "NORMAL")
				tmpClient.ServerCertificateValidationCallback = Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None
				WriteToDebug("R14_4(002b) - Cert Done", "NORMAL")
			Else
				WriteToDebug("R14_4(002c) - No Cert", "NORMAL")
			End If

			Try
				Dim tmpRespose As System.Net.WebResponse = tmpClient.GetResponse
				Dim tmpStream As System.IO.Stream = tmpRespose.GetResponseStream
				Dim tmpReader As System.IO.StreamReader = New System.IO.StreamReader(tmpStream, System.Text.Encoding.Default)
				Dim tmpRtnString As String = tmpReader.ReadToEnd()
				tmpReader.Close()
				tmpReader = Nothing
				tmpStream.Close()
				tmpStream = Nothing
				tmpRespose.Close()
				tmpRespose = Nothing


				Dim CheckForEmptySetString As String = "[]"
				' The body counts as empty when it contains "[]" anywhere. A page with data that
				' names a next page (@odata.nextLink) is followed by it; any other ends the loop.
				If tmpRtnString.Contains(CheckForEmptySetString) = False Then
					WriteToDebug("R11_4 - Got Some Data", "NORMAL")
					' Direct-routing pages go through the same parser as PSTN pages, so their
					' lines also start with PSTN.
					ProcessDataForRountine_14PSTN(tmpRtnString)

					WriteToDebug("R14_4 - Done Breaking up data", "NORMAL")
					tmpDone = Not tmpRtnString.Contains("odata.nextLink")
					If Not tmpDone Then tmpConnectStr_NextLink = keep_from_start_to_marker(Mid(tmpRtnString, tmpRtnString.IndexOf("odata.nextLink") + 18), """")
				Else
					tmpDone = True
					WriteToDebug("R14_4 - Empty Data set", "NORMAL")
				End If

				WriteToDebug("R14_4 (004)- Done Evalulating", "NORMAL")
			Catch ex As Exception
				TryCast(ex, System.Net.WebException)?.Response?.Close()
				' A failed request ends the loop rather than sending it again.
				WriteToDebug("R14_4 - PROB=" & ex.Message, "NORMAL")
				tmpDone = True
			End Try
		End While

		WriteToDebug("End Routine 14_4", "NORMAL")

	End Sub
	''' <summary>
	''' The "Key:value" text of Record up to the next comma; Key & ":" when the key is not there.
	''' </summary>
	Private Function FindTextInCDR_R12(ByVal Key As String, ByVal Record As String) As String
		' For example, Key "duration" in "id:1,duration:42,x" gives "duration:42". The first match
		' wins, so a key that also ends a longer key name matches wherever it occurs first.
		Dim tmpIndex As Integer = Record.IndexOf(Key & ":")
		If tmpIndex < 0 Then Return Key & ":"
		Return keep_from_start_to_marker(Record.Substring(tmpIndex), ",")
	End Function
	''' <summary>
	''' As CheckR13_Buffer: at 30000 entries the five oldest go.
	''' </summary>
	Private Sub CheckR14_Buffer()
		If Checklist_Working_R11.Count >= gbl_MaxBuffer_Large Then
			Try
				Checklist_Working_R11.Sort(Function(x, y) x.DateAdded.CompareTo(y.DateAdded))
				' RemoveRange throws when fewer than five entries exist. The exception is
				' swallowed and the list is left untrimmed.
				Checklist_Working_R11.RemoveRange(0, 5)
			Catch ex As Exception
			End Try
		End If
	End Sub
	''' <summary>
	''' Splits a page of call records into objects by counting braces. Each record of 30 characters
	''' or more becomes one CSV line, with the caller's extension looked up from the USERS files.
	''' Lines not already in Checklist_Working_R11 are appended to the shared CDR temp file.
	''' </summary>
	Private Sub ProcessDataForRountine_14PSTN(ByVal DataFromPbx As String)

		'---->Response holds a "value" array of PSTN call records (id, startDateTime, callType, duration,
		'     calleeNumber, callerNumber, userDisplayName, userPrincipalName, userId, connectionCost)
		Dim tmpFullString As String = ""
		tmpFullString = DataFromPbx
		' Adding 0 still moves the start back one character, because IndexOf is 0-based and Mid is
		' 1-based, so the text kept begins just before ":[".
		tmpFullString = Mid(tmpFullString, tmpFullString.IndexOf(":[") + 0)
		' Quotes are removed before splitting, so fields read as key:value, which is the form
		' FindTextInCDR_R12 searches for.
		tmpFullString = tmpFullString.Replace("""", "")

		Dim tmpBracketCounter As Integer = 0
		Dim tmpNewrec As String = ""
		Dim tmpCounter As Integer
		For tmpCounter = 0 To tmpFullString.Length - 1
			tmpNewrec = tmpNewrec & tmpFullString.Chars(tmpCounter)
			If tmpFullString.Chars(tmpCounter) = "{" Then
				tmpBracketCounter = tmpBracketCounter + 1
			End If
			If tmpFullString.Chars(tmpCounter) = "}" Then

				tmpBracketCounter = tmpBracketCounter - 1
			End If
			' Outside any object the count is zero at every character, so stray text is cleared
			' here. The length checks drop such fragments before they are treated as records.
			If tmpBracketCounter = 0 Then
				If tmpNewrec.Length > 10 Then
					If tmpNewrec.Length >= 30 Then
						WriteToDebug("R14_3 (008a) Valid Call" & tmpCounter.ToString() & ":" & tmpNewrec, "NORMAL")
						'-strip out the single record
						Dim tmpPosOfSearchString As String = ""
						Dim tmpUsername As String = ""

						Dim tmpNewrecBrk As String
						' Adding 8 to the 0-based index gives the 1-based position just past
						' "userId:". The next 36 characters are taken, which is the length of a
						' hyphenated GUID string.
						tmpPosOfSearchString = tmpNewrec.IndexOf("userId:") + 8
						tmpUsername = Mid(tmpNewrec, tmpPosOfSearchString, 36)
						tmpUsername = tmpUsername.Replace("-", " ")

						'---> look for username
						Dim tmpExtension As String = ""
						' The extension comes from the file GetRoutine14_UsersList wrote for this
						' user. It is read as written, so it may be 9999.
						If Not My.Computer.FileSystem.FileExists(Application.StartupPath & "\USERS\" & tmpUsername & ".txt") Then
							tmpNewrecBrk = "PSTN,Ext not found,"
						Else
							tmpExtension = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\USERS\" & tmpUsername & ".txt")
							tmpNewrecBrk = "PSTN," & tmpExtension & ","
						End If
						' Fields keep their key names, and a missing key still fills its slot as
						' "key:", so every line has the same number of columns.
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("callType", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("startDateTime", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("duration", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("calleeNumber", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("callerNumber", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("id", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("userPrincipalName", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("userDisplayName", tmpNewrec) & ","
						tmpNewrecBrk = tmpNewrecBrk & FindTextInCDR_R12("successfulCall", tmpNewrec) & ","

						tmpNewrecBrk = tmpNewrecBrk & tmpUsername & ","

						tmpNewrec = tmpNewrecBrk

						'---> check for duplicate rec
						Dim tmpInCDR_R11 As Boolean = False

						If tmpInCDR_R11 = False Then
							Dim tmpInCDR As Boolean = False
							'==========Find Out if there is an identical rec already saved
							WriteToDebug("R11_3 (...) START Comparison ...", "NORMAL")

                        ' Whole-line comparison against every saved line, as in routine 13. The
                        ' list is only trimmed once, at the end of Routine14.
                        For Each tmpDupRec In Checklist_Working_R11
                            If tmpDupRec.CompleteRec = tmpNewrec Then
                                WriteToDebug("R11_3 (009c) ################ Found the little Line #################", "NORMAL")
                                tmpInCDR = True
                                Exit For
                            End If

                        Next

                        WriteToDebug("R11_3 (...) ... FINISH Comparison", "NORMAL")
                        If tmpInCDR = False Then
								WriteToDebug("R11_3 (010a) Saving Rec=" & gblLastCollectedValue_Routine14.ToString() & ":" & tmpNewrec, "NORMAL")

								Dim c As New DuplicateChecking
								' DateAdded orders entries for CheckR14_Buffer, which removes the
								' five earliest.
								c.DateAdded = Now.AddHours(gbl_GMTCorrection)
								c.CompleteRec = tmpNewrec
								Checklist_Working_R11.Add(c)
								' Appended in ASCII to the same temp file that routine 13 writes
								' to.
								My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_DatabaseCDR.tmp", tmpNewrec & vbCrLf, True, Encoding.ASCII)
							Else
								WriteToDebug("R11_3 (010b) Already Got Rec=" & gblLastCollectedValue_Routine14.ToString() & ":" & tmpNewrec, "NORMAL")
							End If
							WriteToDebug("R11_3 (011b)Next Rec" & vbCrLf, "NORMAL")
						Else
							WriteToDebug("R11_3 (008b) NOT Valid Call " & tmpCounter.ToString() & ":" & tmpNewrec, "NORMAL")
						End If
					End If
				End If
				tmpNewrec = ""

			End If
		Next

	End Sub
#End Region

End Class
