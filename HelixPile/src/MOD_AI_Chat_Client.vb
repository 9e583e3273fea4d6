' Manages a chat session with OpenAI assistants over HTTP, keeping one server-side conversation
' thread whose id is saved to disk between runs. A query flows through SendMessage_Query.
' SelectAssistant picks an assistant, possibly by asking a chat-completions "receptionist" to
' choose one from a numbered list. CreateMessage then posts the text to the thread and
' RunThreadWithAssistant starts a run. Replies are collected later by get_messages, which
' re-downloads the thread, keeps the newest message and handles the &SWITCH& marker by re-running
' selection. If posting to the thread keeps failing, SendMessage_NoThread sends the text through
' the Responses endpoint instead; the bearer token, chosen assistant and session flags are fields
' shared by these steps.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.Json
Imports Newtonsoft.Json.Linq

Public Class MOD_AI_Chat_Client


    ''' <summary>
    ''' Prompt head for the receptionist. CreateAssistantQuery appends one " n: name" line per
    ''' assistant after this text, and SendToReceptionist uses the integer the model replies with as
    ''' an index into Assistants.
    ''' </summary>
    Public GPT_Receptionist_instructions As String = "
        You will respond to the users message with just an integer corresponding to the assistant that is more suitable to use. If you are not 100% sure of the right assistant then the default response should be the integer corresponding to ""Assistant for DeepEX model generation"".

        The integers corresponding to the assistant are:


 "
    ''' <summary>
    ''' The three values are 0, 1 and 2 in declaration order, the same numbers UseReseptionist
    ''' holds: 0 means no assistant is chosen yet, 1 means a single matching assistant was taken
    ''' directly, and 2 means the receptionist chose among several.
    ''' </summary>
    Public Enum ReceptionistState
        Unselected
        Selected_No_Receptionist
        Selected_With_Receptionist
    End Enum

    ''' <summary>
    ''' One chat entry as parsed from a thread or built locally; Timestamp is what SelectResponse
    ''' compares to find the newest entry.
    ''' </summary>
    Public Class GPT_Message
        Public Property Role As String
        Public Property Content As String
        Public Property Timestamp As DateTime
    End Class


    ''' <summary>
    ''' Shared across all instances, so the assistant chosen by one client is the one every instance
    ''' runs threads with and falls back to.
    ''' </summary>
    Private Shared Deep_Assistant As OpenAI_Assistant
    ''' <summary>
    ''' Set once any thread message has been parsed successfully; nothing in this class sets it back
    ''' to False.
    ''' </summary>
    Public Shared opened As Boolean = False
    ''' <summary>
    ''' True after a reply carried &amp;SWITCH&amp;; while set, CreateMessage and
    ''' SendMessage_NoThread append an instruction telling the model not to return the marker again.
    ''' </summary>
    Private DontSwitch As Boolean = False
    ''' <summary>
    ''' Only assigned by the CreateMessage fallback, holding the text returned by
    ''' SendMessage_NoThread.
    ''' </summary>
    Public messagereturned As String = ""
    ''' <summary>
    ''' Rebuilt from the server on every GetResopnses call, so it mirrors the thread rather than
    ''' accumulating locally.
    ''' </summary>
    Private GPT_chat_History As New List(Of GPT_Message)
    ''' <summary>
    ''' Empty means no thread yet; load_threadID and CreateThread fill it, and save_threadID
    ''' persists it.
    ''' </summary>
    Private UserThreadID As String = ""
    Public QueryInstructions As String = ""
    ''' <summary>
    ''' 0, 1 or 2 as described on ReceptionistState; SelectAssistant only redoes selection when this
    ''' is 0.
    ''' </summary>
    Public UseReseptionist As Integer = 0
    ''' <summary>
    ''' Last question sent, kept so get_messages can resend it after a &amp;SWITCH&amp; reply.
    ''' </summary>
    Public OpenAi_question As New GPT_Message
    ''' <summary>
    ''' Both flags are only ever set to True in this class; nothing here resets them.
    ''' </summary>
    Public CouldNotConnect As Boolean = False
    Public MessageAbort As Boolean = False
    ''' <summary>
    ''' Substring an assistant's name must contain to be listed when no explicit filter is given; it
    ''' is also stripped from names shown to the receptionist.
    ''' </summary>
    Public selection As String = "DaldaDex_Dev"
    Public Shared Locked As Boolean = False
    ''' <summary>
    ''' Filtered assistant list. Positions matter, because the receptionist's numeric reply indexes
    ''' this list directly.
    ''' </summary>
    Private Assistants As New List(Of PickAssistant)
    ''' <summary>
    ''' Bearer token used in every request header. It starts as a fixed prefix, and Retrieve or
    ''' RetrieveKeyLocally append the rest, so the token is complete only after one of them runs.
    ''' </summary>
    Private Shared Sk_Agent As String = "sk-proj-"


    ''' <summary>
    ''' Appends to the shared token, so calling it twice appends twice.
    ''' </summary>
    Public Shared Sub Retrieve(agent As String)
        Sk_Agent = Sk_Agent + agent
    End Sub
    ''' <summary>
    ''' Adds to a caller-supplied list; SendToReceptionist uses this to build a throwaway prompt
    ''' without touching GPT_chat_History.
    ''' </summary>
    Private Sub AppendMessage(MessageList As List(Of GPT_Message), MSG_role As String, MSG_content As String, MSG_date As DateTime)
        Dim Messege As New GPT_Message
        Messege.Role = MSG_role
        Messege.Content = MSG_content
        Messege.Timestamp = MSG_date
        MessageList.Add(Messege)
    End Sub
    ''' <summary>
    ''' Adds to the instance history; GetResopnses calls this for each message parsed from the
    ''' thread.
    ''' </summary>
    Private Sub AppendMessage(MSG_role As String, MSG_content As String, MSG_date As DateTime)
        Dim Messege As New GPT_Message
        Messege.Role = MSG_role
        Messege.Content = MSG_content
        Messege.Timestamp = MSG_date
        GPT_chat_History.Add(Messege)
    End Sub
    ''' <summary>
    ''' Builds a message but only runs assistant selection with it; nothing is posted to the thread
    ''' here.
    ''' </summary>
    Public Sub Send_User_Message(MSG_role As String, MSG_content As String, MSG_date As DateTime)

        Dim Messege As New GPT_Message
        Messege.Role = MSG_role
        Messege.Content = MSG_content
        Messege.Timestamp = MSG_date
        SelectAssistant(Messege)

    End Sub


    Public Sub SendMessage_Query(ByRef UserMessage As GPT_Message, Optional AssistantString As String = "")

        Try

            ' The key file is only consulted when VersionRelease is false.
            If Not VersionRelease Then RetrieveKeyLocally()

            OpenAi_question = UserMessage

            ' An explicit assistant string replaces the selection filter when assistants are
            ' listed.
            If AssistantString = "" Then SelectAssistant(UserMessage) Else SelectAssistant(UserMessage, AssistantString)
            ' SelectAssistant may have replaced the thread, so UserThreadID is read only after it
            ' returns. The message goes to the current thread before the run starts, so the run
            ' sees it.
            CreateMessage(UserThreadID, UserMessage)
            ' If no assistant was ever retrieved, Deep_Assistant is Nothing here and the exception
            ' lands in the catch below, setting CouldNotConnect.
            RunThreadWithAssistant(UserThreadID, Deep_Assistant.ID)
        Catch ex As Exception
            MsgBox("Could not connect to DeepEX Assistant. Please make sure you have a stable internet connection. If a stable connection exists then restart the application.")
            CouldNotConnect = True
        End Try

    End Sub

    Public Sub resetClient()

        ' Cleared first because CreateAssistantQuery only appends.
        QueryInstructions = ""
        RetrieveAssistants()
        ' With several matches the receptionist prompt is prepared, but no message is sent to it
        ' here; that happens on the next SelectAssistant call only if UseReseptionist is 0 again.
        ' With one or zero matches the first entry is used directly.
        If Assistants.Count > 1 Then
            UseReseptionist = 2
            QueryInstructions += GPT_Receptionist_instructions
            CreateAssistantQuery(Assistants)
        Else
            RetrieveAssistant(Assistants(0).ID)
            UseReseptionist = 1
        End If
        ' Always ends with a fresh thread, deleting the previous one if an id is known.
        CreateThreadController()
    End Sub

    ''' <summary>
    ''' Meant to be called repeatedly after a query. It returns Nothing while the newest thread
    ''' entry is still the user's own message, which is the case until the run posts a reply, and it
    ''' also returns Nothing on any failure, including an empty thread.
    ''' </summary>
    Public Function get_messages() As GPT_Message
        Dim OutputMesage As GPT_Message

        Try
            GetResopnses(UserThreadID)
            OutputMesage = SelectResponse()
            ' Content is cut at the first such character, so "Hi thereãxyz" becomes "Hi there".
            If OutputMesage.Content.Contains("ã") Then OutputMesage.Content = OutputMesage.Content.Substring(0, OutputMesage.Content.IndexOf("ã"))
            If OutputMesage.Role = "user" Then Return Nothing
            ' A reply containing &SWITCH& resets selection (UseReseptionist 0) so the next query
            ' re-picks an assistant, and sets DontSwitch so the model is told not to repeat the
            ' marker.
            If OutputMesage.Content.Contains("&SWITCH&") Then
                DontSwitch = True
                UseReseptionist = 0
                OutputMesage.Content = OutputMesage.Content.Replace("&SWITCH&", "")
                ' After the marker is removed, the reply is shown only if it is over 20 characters
                ' and contains no "{". For example, "&SWITCH&Please ask the drawing helper" (29
                ' left) is returned, while a bare "&SWITCH&" (0 left) resends the saved question
                ' and returns Nothing.
                If OutputMesage.Content.Length > 20 And Not OutputMesage.Content.Contains("{") Then Return OutputMesage Else SendMessage_Query(OpenAi_question) : Return Nothing
            Else
                ' A normal reply clears the flag, so later messages no longer carry the extra
                ' instruction.
                DontSwitch = False
                Return OutputMesage
            End If
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    Public Sub CreateThreadController()
        ' The old thread is deleted before a new one is made. If deletion throws anything other
        ' than the WebException DeleteThread handles itself, a thread is still created.
        If UserThreadID <> "" Then
            Try
                DeleteThread(UserThreadID)
                CreateThread()
            Catch
                CreateThread()
            End Try
        Else
            CreateThread()
        End If
    End Sub

    Private Function SelectResponse() As GPT_Message

        Dim Select_Response As New GPT_Message
        ' Indexing item 0 throws on an empty history; get_messages catches that and returns
        ' Nothing.
        Dim Last_Response As DateTime = GPT_chat_History(0).Timestamp
        Dim Last_index As Integer = 0

        For index = 0 To GPT_chat_History.Count - 1

            ' Strict less-than, so on equal timestamps the earlier index wins. With times 10, 12,
            ' 12 the result is index 1.
            If Last_Response < GPT_chat_History(index).Timestamp Then

                Last_index = index
                Last_Response = GPT_chat_History(index).Timestamp

            End If

        Next

        Return GPT_chat_History(Last_index)


    End Function

    Private Sub GetResopnses(ByRef ThreadId As String)
        ' With no thread id the history is left as it was.
        If ThreadId <> "" Then
            Dim allmessages As JArray

            ' Cleared before the download, so a failed parse leaves the history empty rather than
            ' stale.
            GPT_chat_History.Clear()

            ' listmessages returns "" on a web error, and parsing "" throws, which propagates to
            ' get_messages.
            allmessages = JObject.Parse(listmessages(UserThreadID))("data")

            Dim AllMessageListed As New List(Of GPT_Message)

            For Each messageData As JObject In allmessages
                Try

                    ' Only the first content block's text is read. Messages whose content has a
                    ' different shape throw here and are skipped by the empty catch.
                    Dim content As String = messageData("content")(0)("text")("value").ToString()
                    Dim role As String = messageData("role").ToString()
                    Dim createdAt As String = messageData("created_at").ToString()

                    ' created_at arrives as Unix seconds in string form and is converted
                    ' implicitly to the Double parameter.
                    Dim ResponseDateTime As DateTime = UnixTimestampToDate(createdAt)

                    AppendMessage(role, content, ResponseDateTime)

                    ' Set for every parsed message, so it becomes True as soon as one succeeds.
                    opened = True

                Catch

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Example: a value of 60 gives one minute past the epoch, returned in the machine's local time
    ''' zone so it compares consistently with other local timestamps.
    ''' </summary>
    Function UnixTimestampToDate(unixTimestamp As Double) As DateTime
        ' Unix timestamp starts from January 1, 1970, 00:00:00 UTC
        Dim epochStart As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

        ' Add the timestamp (in seconds) to the epoch start time
        Dim [date] As DateTime = epochStart.AddSeconds(unixTimestamp)

        ' Return the DateTime in local time
        Return [date].ToLocalTime()
    End Function

    Public Sub CLEARMessages()
        ' Resetting to 0 makes the next SelectAssistant call list assistants again and create a
        ' new thread.
        UseReseptionist = 0
        GPT_chat_History.Clear()
    End Sub
    Private Sub CreateThread()

        Dim url As String = "https://api.openai.com/v1/threads"
        ' The thread is created with an empty body, so it starts with no messages.
        Dim payload As String = ""
        Dim postData As Byte() = Encoding.UTF8.GetBytes(payload)

        Using client As WebClient = New WebClient()
            Try
                client.Headers(HttpRequestHeader.Authorization) = "Bearer " & Sk_Agent
                ' Thread, message and run calls all send this beta header; the Responses and
                ' chat-completions calls do not.
                client.Headers.Add("OpenAI-Beta", "assistants=v2")
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                Dim responseString As String = client.UploadString(url, "POST", payload)
                ' Deserialize the response and capture the thread ID
                Dim responseObject As Dictionary(Of String, Object) = JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(responseString)
                ' Any failure, including a missing id, leaves UserThreadID unchanged and is
                ' swallowed.
                If responseObject.ContainsKey("id") Then

                    UserThreadID = responseObject("id").ToString()
                    ' Persisted immediately so a restart reuses this thread via load_threadID.
                    save_threadID()
                End If
            Catch
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Returns the thread JSON body, or "" when the body is empty or the request fails; error
    ''' details go only to the console.
    ''' </summary>
    Private Function RetrieveThread(ByRef ThreadId As String) As String
        ' Retrieving the thread

        Dim getThreadUrl As String = $"https://api.openai.com/v1/threads/{ThreadId}"

        Try
            Using client As WebClient = New WebClient()
                client.Headers(HttpRequestHeader.Authorization) = $"Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("OpenAI-Beta", "assistants=v2")

                Dim responseString As String = client.DownloadString(getThreadUrl)
                If responseString <> "" Then
                    Return responseString
                End If
            End Using
        Catch ex As WebException
            ' Handle error response
            If ex.Response IsNot Nothing Then
                Using reader As New StreamReader(ex.Response.GetResponseStream())
                    Dim errorDetails As String = reader.ReadToEnd()
                    Console.WriteLine("Error: " & errorDetails)
                End Using
            Else
                Console.WriteLine("WebException occurred: " & ex.Message)
            End If
        End Try
        Return ""
    End Function

    Private Sub UpdateThread(ByRef ThreadId As String, ByRef MessageToSend As GPT_Message)

        Dim modifyThreadUrl As String = $"https://api.openai.com/v1/threads/{ThreadId}"

        Dim modifyPayload As String = "{
            ""role"": """ & MessageToSend.Role & """,
            ""content"": """ & MessageToSend.Content & """
        }"
        Try
            Using client As WebClient = New WebClient()
                client.Headers(HttpRequestHeader.Authorization) = $"Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("OpenAI-Beta", "assistants=v2")

                Dim modifyResponseString As String = client.DownloadString(modifyThreadUrl)
                If modifyResponseString <> "" Then
                End If
            End Using
        Catch ex As WebException
            ' Handle error response
            If ex.Response IsNot Nothing Then
                Using reader As New StreamReader(ex.Response.GetResponseStream())
                    Dim errorDetails As String = reader.ReadToEnd()
                    Console.WriteLine("Error: " & errorDetails)
                End Using
            Else
                Console.WriteLine("WebException occurred: " & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends DELETE and returns True only when the response text contains "true". Web errors are
    ''' logged to the console and yield False.
    ''' </summary>
    Private Function DeleteThread(ByRef ThreadId As String) As Boolean

        ' Define the URL for the thread you want to delete
        Dim url As String = $"https://api.openai.com/v1/threads/{ThreadId}"

        ' Create a WebRequest object
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)

        ' Set the method to DELETE
        request.Method = "DELETE"

        ' Add the necessary headers
        request.Headers.Add("Authorization", "Bearer " & Sk_Agent)
        request.Headers.Add("OpenAI-Beta", "assistants=v2")
        request.ContentType = "application/json"

        ' Get the response
        Try
            Using response As Stream = CType(request.GetResponse(), HttpWebResponse).GetResponseStream()
                Using reader As New StreamReader(response)
                    Dim responseString As String = reader.ReadToEnd()
                    ' Any other success body falls through to the final False.
                    If responseString.Contains("true") Then Return True Else Console.WriteLine("Thread deleted successfully: " & responseString)
                End Using
            End Using
        Catch ex As WebException
            ' Handle any errors
            If ex.Response IsNot Nothing Then
                Using errorResponse As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                    Using reader As New StreamReader(errorResponse.GetResponseStream())
                        Dim errorString As String = reader.ReadToEnd()
                        Console.WriteLine("Failed to delete thread: " & errorString)
                    End Using
                End Using
            Else
                Console.WriteLine("Request error: " & ex.Message)
            End If
        End Try

        Return False

    End Function

    ' Definitions for SendMessage method
    Private Sub CreateMessage(ByRef threadId As String, ByRef MessageToSend As GPT_Message, Optional TimesMessageSent As Integer = 0)
        ' Sends one message to the thread. On failure it retries itself and finally falls back to
        ' the Responses endpoint.
        Dim sendMessageUrl As String = $"https://api.openai.com/v1/threads/{threadId}/messages"

        ' Escape special characters in the message content, including newline characters

        Dim specialinstruction As String = ""

        ' The extra instruction is appended inside the content string after a space.
        If DontSwitch Then specialinstruction = "(Don't Return &SWITCH&)"

        ' The JSON is built by hand, so quotes become \" and line breaks are rewritten. A line
        ' feed first becomes space, two backslashes, n, space. The later "\n" replacement and the
        ' removal of backslash-space then leave two spaces, two backslashes, n and two spaces,
        ' which a JSON reader sees as a literal backslash followed by n. For example, say "hi"
        ' becomes say \"hi\".
        Dim ReducedMessageContent As String = MessageToSend.Content.Replace(vbLf, " \\n ").Replace(vbCr, "").Replace(vbCrLf, "").Replace("\r", " ").Replace("\n", " \\n ").Replace("""", "\""").Replace("\ ", " ")

        ' Role is inserted without escaping, so only plain role names such as user keep this
        ' payload valid.
        Dim sendMessagePayload As String = "{ 
            ""role"": """ & MessageToSend.Role & """,
            ""content"": """ & ReducedMessageContent & " " & specialinstruction & """
        }"
        Dim postData As Byte() = Encoding.UTF8.GetBytes(sendMessagePayload)
        Using client As WebClient = New WebClient()
            Try
                client.Headers(HttpRequestHeader.Authorization) = "Bearer " & Sk_Agent
                client.Headers.Add("OpenAI-Beta", "assistants=v2")
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                ' Deserializing only checks that the reply is JSON; a non-JSON reply throws and
                ' counts as a failed attempt.
                Dim responseString As String = client.UploadString(sendMessageUrl, "POST", sendMessagePayload)
                ' Deserialize the response to validate it's JSON and handle it accordingly
                JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(responseString)

            Catch ex As Exception
                ' Attempts are counted from 0. Counts 0 to 4 each sleep 200 ms and retry, so up to
                ' six thread posts are made in total.
                If TimesMessageSent < 5 Then
                    System.Threading.Thread.Sleep(200)
                    CreateMessage(threadId, MessageToSend, TimesMessageSent + 1)
                ElseIf TimesMessageSent > 4 Then
                    ' The fallback starts its counter at 20. There a WebException stops
                    ' immediately, since 20 < 20 is false, while other exceptions still retry
                    ' until the count reaches 30.
                    messagereturned = SendMessage_NoThread(Deep_Assistant, ReducedMessageContent, 20)
                End If
            End Try
        End Using

    End Sub


    ''' <summary>
    ''' Turns the stored format text into the object placed under text.format. "JSON_Object" matches
    ''' case-insensitively, and null, blank or unknown values become the text type.
    ''' </summary>
    Private Function BuildTextFormatJson(responseFormat As String) As String
        ' Expected minimal forms:
        ' - "json_object"
        ' - "text"
        ' - "{...}" raw JSON already (advanced)
        Dim rf As String = If(responseFormat, "").Trim()

        ' If they stored raw JSON, pass it through safely (validate by parsing)
        If rf.StartsWith("{") Then
            ' Raw JSON that fails to parse drops to the Select below, where text starting with "{"
            ' matches no case and becomes the text type.
            Dim normalized As String = NormalizeRawJsonOrEmpty(rf)
            If normalized <> "" Then Return normalized
            ' Fall back if invalid
        End If

        Select Case rf.ToLowerInvariant()
            Case "json_object"
                Return "{""type"":""json_object""}"
            Case "text", ""
                Return "{""type"":""text""}"
            Case Else
                ' Unknown token -> safest default
                Return "{""type"":""text""}"
        End Select
    End Function

    ''' <summary>
    ''' Returns the trimmed JSON if it parses as any JSON value, or "" if it is blank or invalid.
    ''' For example, " [] " becomes "[]".
    ''' </summary>
    Private Function NormalizeRawJsonOrEmpty(raw As String) As String
        If String.IsNullOrWhiteSpace(raw) Then Return ""
        Try
            ' The document is disposed on leaving the Using, but GetRawText has already copied the
            ' text into a string.
            Using doc = System.Text.Json.JsonDocument.Parse(raw.Trim())
                Return doc.RootElement.GetRawText()
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The status code is written only when the response is an HttpWebResponse, so the caller's
    ''' starting value (-1 in SendMessage_NoThread) remains otherwise. The body falls back to the
    ''' exception message when there is no response or it cannot be read.
    ''' </summary>
    Private Function ReadWebExceptionBody(ex As WebException, ByRef statusCode As Integer) As String
        Try
            Dim resp = TryCast(ex.Response, HttpWebResponse)
            ' The status code is captured before the body is read, so it is still reported if
            ' reading the body fails.
            If resp IsNot Nothing Then statusCode = CInt(resp.StatusCode)

            If ex.Response Is Nothing Then Return ex.Message

            Using r As New IO.StreamReader(ex.Response.GetResponseStream())
                Return r.ReadToEnd()
            End Using
        Catch
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Collects the text of every output_text block in assistant message items and returns "" when
    ''' there is no output property.
    ''' </summary>
    Private Function GetResponseOutputText(jsonResponse As String) As String
        ' Responses API -> output_text is NOT always present.
        ' The actual message content is in output[] where type="message", role="assistant"
        ' -> content[] blocks with type="output_text" + text.
        Using doc = System.Text.Json.JsonDocument.Parse(jsonResponse)
            Dim sb = New System.Text.StringBuilder()
            Dim outputEl As System.Text.Json.JsonElement
            If Not doc.RootElement.TryGetProperty("output", outputEl) Then Return ""

            For Each item In outputEl.EnumerateArray()
                Dim t As String = ""
                Dim role As String = ""

                If item.TryGetProperty("type", Nothing) Then t = item.GetProperty("type").GetString()
                If item.TryGetProperty("role", Nothing) Then role = item.GetProperty("role").GetString()

                ' Only assistant-authored message items count; other items are skipped.
                If t = "message" AndAlso role = "assistant" Then
                    Dim contentEl As System.Text.Json.JsonElement
                    If item.TryGetProperty("content", contentEl) Then
                        For Each c In contentEl.EnumerateArray()
                            If c.TryGetProperty("type", Nothing) Then
                                Dim ct = c.GetProperty("type").GetString()
                                If ct = "output_text" Then
                                    Dim textEl As System.Text.Json.JsonElement
                                    If c.TryGetProperty("text", textEl) Then
                                        ' Blocks are joined with a line break, so blocks "A" and
                                        ' "B" give "A", a newline, then "B".
                                        If sb.Length > 0 Then sb.AppendLine()
                                        sb.Append(c.GetProperty("text").GetString())
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Return sb.ToString()
        End Using

    End Function
    ''' <summary>
    ''' Single-shot request without a thread, using the given assistant's settings. It returns the
    ''' reply text, or "" after showing a message box and setting MessageAbort.
    ''' </summary>
    Private Function SendMessage_NoThread(assistant As OpenAI_Assistant,
                                      userText As String,
                                      Optional TimesMessageSent As Integer = 0) As String


        ' Each field is added as a ready-made "name":value fragment and joined at the end. Strings
        ' pass through JsonSerializer.Serialize so quotes and line breaks are escaped correctly.
        Dim url As String = "https://api.openai.com/v1/responses"

        ' Optional special instruction
        Dim specialinstruction As String = ""
        If DontSwitch Then specialinstruction = "(Don't Return &SWITCH&)"

        ' Responses API expects a string `input` or input items.
        ' We keep it simple and safe: 1 user string.
        Dim inputPayload As String = (userText & " " & specialinstruction).Trim()

        ' response_format -> text.format in Responses.
        Dim textFormatJson As String = BuildTextFormatJson(assistant.response_format) ' "json_object" | "text"

        ' Raw JSON stored on the assistant (arrays/objects)
        Dim toolsJson As String = NormalizeRawJsonOrEmpty(assistant.tools) ' expects array JSON: [] / [...]
        ' Normalized, but only metadata and tools are placed into the payload below.
        Dim toolResourcesJson As String = NormalizeRawJsonOrEmpty(assistant.Tools_Resorses) ' object JSON: {}
        Dim metadataJson As String = NormalizeRawJsonOrEmpty(assistant.metadata) ' object JSON: {}

        ' Convert numbers to invariant strings
        Dim temperatureStr As String = assistant.Temperature.ToString(Globalization.CultureInfo.InvariantCulture)
        ' Invariant culture keeps the decimal point, so 0.7 is written 0.7 even where the local
        ' culture uses a comma.
        Dim topPStr As String = assistant.top_p.ToString(Globalization.CultureInfo.InvariantCulture)

        Dim parts = New List(Of String)()

        ' Required: model
        parts.Add("""model"":" & JsonSerializer.Serialize(assistant.Model))

        ' Instructions string
        If Not String.IsNullOrWhiteSpace(assistant.instructions) Then
            parts.Add("""instructions"":" & JsonSerializer.Serialize(assistant.instructions))
        End If

        ' These are supported by Responses
        parts.Add("""temperature"":" & temperatureStr)
        parts.Add("""top_p"":" & topPStr)

        ' text.format supports {type="json_object"}, {type="json_schema", ...}, or "text".
        parts.Add("""text"":{""format"":" & textFormatJson & "}")

        ' Optional: metadata
        If metadataJson <> "" Then
            ' Only non-empty, valid JSON is added; invalid stored metadata is silently omitted.
            parts.Add("""metadata"":" & metadataJson)
        End If

        ' Optional: tools
        If toolsJson <> "" Then
            parts.Add("""tools"":" & toolsJson)
        End If

        ' Input as a single user message
        Dim inputArrayJson As String =
            "[" &
            "{""role"":""user"",""content"":[" &
            "{""type"":""input_text"",""text"":" & JsonSerializer.Serialize(inputPayload) & "}" &
            "]}" &
            "]"
        ' The input field carries the whole prompt as a single user message, so no earlier turns
        ' from the thread are included.
        parts.Add("""input"":" & inputArrayJson)

        ' Example result:
        ' {"model":...,"temperature":1,"top_p":1,"text":{"format":{"type":"text"}},"input":[...]}.
        Dim sendMessagePayload As String = "{" & String.Join(",", parts) & "}"

        Using client As WebClient = New WebClient()
            Try
                ' Sets UTF-8 so non-ASCII text in the body and the reply survives the round trip.
                client.Encoding = Encoding.UTF8
                client.Headers(HttpRequestHeader.Authorization) = "Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                Dim responseString As String = client.UploadString(url, "POST", sendMessagePayload)
                ' A reply with no assistant output_text yields "" without counting as a failure.
                Return GetResponseOutputText(responseString)

            Catch ex As WebException
                Dim code As Integer = -1
                Dim body As String = ReadWebExceptionBody(ex, code)

                ' These statuses mean the request or key is rejected, so retrying would not help
                ' and the call stops at once.
                If code = 400 OrElse code = 401 OrElse code = 403 Then
                    MsgBox("OpenAI error " & code & vbCrLf & body)
                    MessageAbort = True
                    Return ""
                End If

                ' Other HTTP failures retry every 200 ms, recursing with a higher count until it
                ' reaches 20.
                If TimesMessageSent < 20 Then
                    System.Threading.Thread.Sleep(200)
                    Return SendMessage_NoThread(assistant, userText, TimesMessageSent + 1)
                Else
                    MsgBox("Could not connect with the AI servers. " & vbCrLf & body)
                    MessageAbort = True
                    Return ""
                End If

            Catch ex As Exception
                ' Non-web failures, such as a reply that does not parse, get a higher retry
                ' ceiling of 30.
                If TimesMessageSent < 30 Then
                    System.Threading.Thread.Sleep(200)
                    Return SendMessage_NoThread(assistant, userText, TimesMessageSent + 1)
                End If
                MsgBox("Unexpected error: " & ex.Message)
                MessageAbort = True
                Return ""
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns the raw message list JSON for the thread, or "" on a web error.
    ''' </summary>
    Private Function listmessages(ByRef threadId) As String

        Dim result As String = ""
        ' The thread id is concatenated into the URL as given; an empty id produces a path with an
        ' empty segment.
        Dim listMessagesUrl As String = "https://api.openai.com/v1/threads/" & threadId & "/messages"
        Try
            Using client As WebClient = New WebClient()

                client.Headers(HttpRequestHeader.Authorization) = $"Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("OpenAI-Beta", "assistants=v2")

                result = client.DownloadString(listMessagesUrl)

            End Using
        Catch ex As WebException

        End Try

        Return result

    End Function
    ''' <summary>
    ''' Same as listmessages, but requests oldest-first and at most 90 messages, so the training
    ''' export keeps conversation order and covers only the first 90 messages.
    ''' </summary>
    Private Function Add_Conv_To_Train_listmessages(ByRef threadId) As String

        Dim result As String = ""
        ' The query string sets order and page size.
        Dim listMessagesUrl As String = "https://api.openai.com/v1/threads/" & threadId & "/messages?order=asc&limit=90"
        Try
            Using client As WebClient = New WebClient()

                client.Headers(HttpRequestHeader.Authorization) = $"Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("OpenAI-Beta", "assistants=v2")

                result = client.DownloadString(listMessagesUrl)

            End Using
        Catch ex As WebException

        End Try
        Return result
    End Function

    ' Definitions for RunThread method
    Private Sub RunThreadWithAssistant(ByRef threadId As String, ByRef AssistantID As String)
        ' Starts an asynchronous run of the assistant on the thread. The reply appears later as a
        ' new thread message, which get_messages polls for.
        Dim runThreadUrl As String = $"https://api.openai.com/v1/threads/{threadId}/runs"
        Dim runPayload As String = "{
            ""assistant_id"": """ & AssistantID & """
        }"

        Dim postData As Byte() = Encoding.UTF8.GetBytes(runPayload)

        Using client As WebClient = New WebClient()
            Try
                client.Headers(HttpRequestHeader.Authorization) = $"Bearer " & Sk_Agent
                client.Headers.Add("OpenAI-Beta", "assistants=v2")
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                ' The run object in the response is parsed but its status is not checked, and any
                ' failure is swallowed.
                Dim responseString As String = client.UploadString(runThreadUrl, "POST", runPayload)
                ' Deserialize the response
                Dim responseObject As Dictionary(Of String, Object) = JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(responseString)
            Catch ex As Exception
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Runs only while UseReseptionist is 0, so once an assistant is chosen, later queries skip
    ''' straight to posting.
    ''' </summary>
    Public Sub SelectAssistant(ByRef messageInput As GPT_Message, Optional AssistantString As String = "")
        ' Restores the saved thread id on first use.
        If UserThreadID = "" Then load_threadID()

        If UseReseptionist = 0 Then
            QueryInstructions = ""
            RetrieveAssistants(AssistantString)
            ' A non-empty AssistantString narrows the listed assistants, so the receptionist only
            ' chooses among matches for it.
            If Assistants.Count > 1 Then
                UseReseptionist = 2
                QueryInstructions += GPT_Receptionist_instructions
                CreateAssistantQuery(Assistants, AssistantString)
                ' Runs before CreateThreadController, so the chosen assistant is set before the
                ' new thread is made.
                SendToReceptionist(QueryInstructions, messageInput)
            Else
                ' Throws if no assistant matched; in SendMessage_Query that is caught and reported
                ' as a connection failure.
                RetrieveAssistant(Assistants(0).ID)
                UseReseptionist = 1
            End If
            ' Every fresh selection starts a new thread, so a conversation never continues across
            ' a switch of assistant.
            CreateThreadController()
        End If


    End Sub


    ''' <summary>
    ''' Name and id of one listed assistant; description holds the assistant's name.
    ''' </summary>
    Public Class PickAssistant
        Public description As String
        Public ID As String

        Public Sub New()

        End Sub

        Public Sub New(AssistantID As String, Assistant_name As String)
            ID = AssistantID
            description = Assistant_name
        End Sub
    End Class

    ''' <summary>
    ''' Appends the numbered list to QueryInstructions. Callers reset it and add the receptionist
    ''' prompt first, so the list always follows that text.
    ''' </summary>
    Private Sub CreateAssistantQuery(ByRef PickAssistants As List(Of PickAssistant), Optional querystring As String = "")
        For assistant_n = 0 To PickAssistants.Count - 1
            If querystring <> "" Then
                ' The number written is the position in the full list, the same index
                ' SendToReceptionist uses to look up the reply. Skipped entries leave gaps, such
                ' as 0 and 2. The selection text is removed, so "DaldaDex_Dev Helper" is listed as
                ' " 0:  Helper".
                If PickAssistants(assistant_n).description.Contains(querystring) Then QueryInstructions += " " & assistant_n & ": " & PickAssistants(assistant_n).description.Replace(selection, "") & vbNewLine
            Else
                ' Entries are filtered by the selection substring when no query string is given.
                If PickAssistants(assistant_n).description.Contains(selection) Then QueryInstructions += " " & assistant_n & ": " & PickAssistants(assistant_n).description.Replace(selection, "") & vbNewLine
            End If
        Next

    End Sub

    ''' <summary>
    ''' Asks a chat-completions model which assistant fits the message and makes that assistant
    ''' current via RetrieveAssistant.
    ''' </summary>
    Private Sub SendToReceptionist(ByRef Instructions As String, ByRef messageInput As GPT_Message)
        Dim url As String = "https://api.openai.com/v1/chat/completions"

        Dim messages As New List(Of GPT_Message)

        ' The prompt is only system instructions plus the latest user text; earlier conversation
        ' is not sent.
        AppendMessage(messages, "system", Instructions, Date.Now)
        AppendMessage(messages, "user", messageInput.Content, Date.Now)

        Dim ConversationMessages As New List(Of Object)
        For Each Messag As GPT_Message In messages
            ConversationMessages.Add(New With {.role = Messag.Role, .content = Messag.Content})
        Next

        Dim payload As String = JsonSerializer.Serialize(New With {.model = "gpt-4o-mini", .messages = ConversationMessages})

        Using client As WebClient = New WebClient()
            Try
                ' Set the headers including your API key
                client.Headers(HttpRequestHeader.Authorization) = "Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                ' Send the POST request
                Dim responseString As String = client.UploadString(url, "POST", payload)

                ' Deserialize the response
                Dim responseObject As Dictionary(Of String, Object) = JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(responseString)

                ' Extract the assistant's response
                If responseObject.ContainsKey("choices") Then
                    ' The choices entry is re-serialized and parsed with System.Text.Json to reach
                    ' message.content.
                    Dim responseContent = JsonDocument.Parse(responseObject("choices")(0).ToString()).RootElement
                    Dim MessageContent As String = responseContent.GetProperty("message").GetProperty("content").ToString

                    Try
                        ' The reply text is used directly as the list index, so a reply of "1"
                        ' selects Assistants(1). Text that is not a number in range throws and is
                        ' ignored, leaving the previous Deep_Assistant in place.
                        RetrieveAssistant(Assistants(MessageContent).ID)
                    Catch

                    End Try

                End If

            Catch ex As Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Lists assistants and keeps those whose name contains the filter, which is the given string
    ''' or else the selection field.
    ''' </summary>
    Public Sub RetrieveAssistants(Optional assistantstring As String = "")

        Dim url As String = "https://api.openai.com/v1/assistants"

        Try
            Using client As WebClient = New WebClient()
                ' Set the headers including your API key
                client.Headers(HttpRequestHeader.Authorization) = "Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("OpenAI-Beta", "assistants=v2")

                ' Send the GET request
                Dim response As String = client.DownloadString(url)

                ' Parse the response JSON and store assistants
                Dim responseObj As JObject = JObject.Parse(response)
                ' The list is replaced only after the download and parse succeed, so a web error
                ' leaves the previous contents intact.
                Dim assistantsData As JArray = responseObj("data")

                ' Clear the previous list
                Assistants.Clear()

                ' Add the new assistants to the list

                For Each assistant As JObject In assistantsData

                    If assistantstring = "" Then

                        ' Contains is case-sensitive, so the filter must match the name's casing.
                        If assistant("name").ToString().Contains(selection) Then Assistants.Add(New PickAssistant(assistant("id").ToString(), assistant("name").ToString()))

                    Else

                        If assistant("name").ToString().Contains(assistantstring) Then Assistants.Add(New PickAssistant(assistant("id").ToString(), assistant("name").ToString()))

                    End If

                Next

            End Using
        Catch ex As WebException

        End Try

    End Sub

    ''' <summary>
    ''' Loads one assistant's settings into the shared Deep_Assistant. Any failure, including a
    ''' missing JSON field, leaves the previous assistant unchanged.
    ''' </summary>
    Private Sub RetrieveAssistant(ByRef Assistand_id As String)

        Dim url As String = "https://api.openai.com/v1/assistants/" & Assistand_id
        Dim myJsonString As String = ""
        Try
            Using client As WebClient = New WebClient()
                ' Set the headers including your API key
                client.Headers(HttpRequestHeader.Authorization) = "Bearer " & Sk_Agent
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("OpenAI-Beta", "assistants=v2")

                ' Send the GET request
                myJsonString = client.DownloadString(url)

                ' Parse the response JSON and store the assistant

                Try
                    ' A field that is absent gives Nothing, and calling ToString on it throws into
                    ' the inner catch.
                    Dim jsonObject As JObject = JObject.Parse(myJsonString)

                    ' The last argument is False, so the constructor does not copy the model name.
                    Deep_Assistant = New OpenAI_Assistant(jsonObject("id").ToString(), jsonObject("name").ToString(), jsonObject("model").ToString(), jsonObject("instructions").ToString(), jsonObject("tools").ToString(), jsonObject("top_p").ToString(), jsonObject("temperature").ToString(), jsonObject("reasoning_effort").ToString(), jsonObject("tool_resources").ToString(), jsonObject("metadata").ToString(), jsonObject("response_format").ToString(), False)

                Catch ex As Exception
                End Try

            End Using

        Catch ex As WebException

        End Try

    End Sub

    ''' <summary>
    ''' Settings of an assistant, shaped for building a Responses request in SendMessage_NoThread.
    ''' </summary>
    Public Class OpenAI_Assistant

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The string settings are converted to Double implicitly, and any conversion error is
        ''' swallowed.
        ''' </summary>
        Public Sub New(AssistantID As String, Assistant_name As String, Assistant_model As String, Assistant_Instrtuctions As String, Assistant_tools As String, Assistant_top_p As String, Assistant_temperature As String, Assistant_reasoning_effort As String, Assistant_tool_resources As String, Assistant_metadata As String, Assistant_response_format As String, Optional selectassistanmodel As Boolean = False)
            Try
                ' With the flag False, Model keeps its field initializer value instead of the
                ' assistant's own model.
                If selectassistanmodel Then Model = Assistant_model
                instructions = Assistant_Instrtuctions
                ID = AssistantID
                Name = Assistant_name
                ' If top_p or temperature cannot be converted, the catch skips every later
                ' assignment. Temperature, response_format, Tools_Resorses and metadata are then
                ' left at their defaults.
                top_p = Assistant_top_p
                Temperature = Assistant_temperature
                response_format = Assistant_response_format
                Tools_Resorses = Assistant_tool_resources
                metadata = Assistant_metadata

            Catch ex As Exception

            End Try

        End Sub

        Public Name As String
        Public ID As String
        Public instructions As String
        Public Model As String = "gpt-5.2"
        Public top_p As Double
        Public Temperature As Double
        Public response_format As String
        Public tools As String
        Public Tools_Resorses As String
        Public metadata As String

    End Class

    ''' <summary>
    ''' Writes the thread id to Keys/Saved_Key.txt under the temporary AI folder, replacing any
    ''' earlier content.
    ''' </summary>
    Private Sub save_threadID()

        Dim documentspath As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + "AI\"
        Dim textsaved As String = ""

        Dim SaveTextFile = documentspath & "Keys/Saved_Key.txt"

        ' Only the part after the first underscore is saved. For example, "thread_abc123" is
        ' stored as "abc123", and load_threadID adds "thread_" back.
        Dim ID_data = UserThreadID.Split("_")

        ' An id with no underscore writes an empty line, which load_threadID then ignores.
        If ID_data.Length > 1 Then textsaved = ID_data(1)

        If Not Directory.Exists(documentspath) Then My.Computer.FileSystem.CreateDirectory(documentspath)

        If Not Directory.Exists(documentspath & "Keys") Then My.Computer.FileSystem.CreateDirectory(documentspath & "Keys")

        ' Either branch leaves the file holding exactly one line: the saved suffix.
        If Not File.Exists(SaveTextFile) Then File.Create(SaveTextFile).Close() : Dim MyWriter As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveTextFile, True) : MyWriter.WriteLine(textsaved) : MyWriter.Close() Else File.WriteAllText(SaveTextFile, "") : Dim MyWriter As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SaveTextFile, True) : MyWriter.WriteLine(textsaved) : MyWriter.Close()

    End Sub
    ''' <summary>
    ''' Rebuilds UserThreadID from the saved file, creating the folders and an empty file if they
    ''' are missing.
    ''' </summary>
    Private Sub load_threadID()

        Dim documentspath As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + "AI\"

        Dim SaveTextFile = documentspath & "Keys/Saved_Key.txt"

        If Not Directory.Exists(documentspath) Then My.Computer.FileSystem.CreateDirectory(documentspath)

        If Not Directory.Exists(documentspath & "Keys") Then My.Computer.FileSystem.CreateDirectory(documentspath & "Keys")

        ' A new empty file means there is no thread, so UserThreadID stays "".
        If Not File.Exists(SaveTextFile) Then File.Create(SaveTextFile).Close() : UserThreadID = "" : Exit Sub

        For Each line As String In System.IO.File.ReadAllLines(SaveTextFile)

            ' Every non-empty line overwrites the id, so the last one wins.
            If line <> "" Then UserThreadID = "thread_" & line

        Next

    End Sub

    ''' <summary>
    ''' Completes the token from Keys/SK_Key.txt, but only while it is still the bare prefix, so a
    ''' token set by Retrieve is never extended here.
    ''' </summary>
    Private Sub RetrieveKeyLocally()
        Dim documentspath As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + "AI\"

        If Sk_Agent = "sk-proj-" Then

            Dim GetKeyTextFile = documentspath & "Keys/SK_Key.txt"

            ' A missing file is created empty and the token stays incomplete.
            If Not File.Exists(GetKeyTextFile) Then File.Create(GetKeyTextFile).Close() : Exit Sub

            For Each line As String In System.IO.File.ReadAllLines(GetKeyTextFile)

                ' Non-empty lines are appended in order with no separator.
                If line <> "" Then Sk_Agent += line

            Next

        End If

    End Sub
    ''' <summary>
    ''' Exports the current thread as one {"messages":[...]} line: the assistant's instructions as
    ''' the system entry, followed by the thread messages oldest-first. The line is appended to
    ''' GPT_Train.json and also written to a per-thread file.
    ''' </summary>
    Public Sub SaveConvertationInstance()
        Dim documentspath As String = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory & "AI\"

        ' The thread id and token are restored from disk when missing, so this works without a
        ' query in this session.
        If UserThreadID = "" Then load_threadID()
        If Sk_Agent = "sk-proj-" Then RetrieveKeyLocally()

        ' The output JSON is assembled by hand as a string.
        Dim outputInstruction As String = "{" & """messages""" & ": ["
        Dim roles As New List(Of String)
        Dim contents As New List(Of String)
        Dim creationtime As New List(Of Integer)

        Dim savefilename = documentspath & "Keys/GPT_Train.json"

        Dim data = Add_Conv_To_Train_listmessages(UserThreadID)

        ' Parsing "" after a failed download throws out of this method, since there is no
        ' surrounding handler.
        Dim alllmessages = JObject.Parse(data)("data")

        Dim AssistantId = ""

        For Each messageData As JObject In alllmessages
            Try


                ' The last message carrying a non-empty assistant_id decides which assistant is
                ' fetched if none is loaded.
                If messageData("assistant_id") IsNot Nothing Then If messageData("assistant_id").ToString() <> "" Then AssistantId = messageData("assistant_id").ToString()

                roles.Add(messageData("role").ToString())
                contents.Add(messageData("content")(0)("text")("value").ToString())
                creationtime.Add(CInt(messageData("created_at").ToString()))
            Catch

            End Try
        Next

        ' Only a null check uses this local; the instructions below are read from the shared
        ' field.
        Dim AssistantOpenAI As OpenAI_Assistant = Deep_Assistant

        ' RetrieveAssistant sets the shared field, which the next line reads.
        If AssistantOpenAI Is Nothing Then RetrieveAssistant(AssistantId)

        ' A line feed becomes backslash-n and a carriage return is dropped, so "a", CR LF, "b" is
        ' written as a\nb inside the JSON string. Quotes become \".
        outputInstruction += "{""role" & """:""system"", """ & "content" & """:""" & Deep_Assistant.instructions.Replace(vbLf, "\n").Replace(vbCr, "").Replace("""", "\""").Replace(vbCrLf, "\n") & """" & "}"

        ' Roles and contents were filled together, so index jj refers to the same message in both
        ' lists.
        For jj = 0 To contents.Count - 1
            outputInstruction += ",{""role" & Chr(34) & ":" & Chr(34) & roles(jj) & Chr(34) & ", " & Chr(34) & "content" & Chr(34) & ":" & Chr(34) & contents.Item(jj).Replace(vbLf, "\n").Replace(vbCr, "").Replace(vbCrLf, "\n").Replace("""", "\""") & Chr(34) & "}"
        Next
        ' Closes the messages array and the object, giving one complete JSON value per export.
        outputInstruction += "]" & "}"

        ' Files are written only when the download returned data.
        If data <> "" Then

            Dim ReducedMessageContent As String = data.Replace(vbLf, " \\n ").Replace(vbCr, "").Replace(vbCrLf, " \\n ")

            If Not Directory.Exists(documentspath) Then My.Computer.FileSystem.CreateDirectory(documentspath)
            If Not Directory.Exists(documentspath & "Keys") Then My.Computer.FileSystem.CreateDirectory(documentspath & "Keys")

            ' Appends, so GPT_Train.json grows by one line per export, one conversation per line.
            If Not File.Exists(savefilename) Then File.Create(savefilename).Close() : Dim MyWriter As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(savefilename, True) : MyWriter.WriteLine(outputInstruction) : MyWriter.Close() Else Dim MyWriter As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(savefilename, True) : MyWriter.WriteLine(outputInstruction) : MyWriter.Close()

            ' The thread id becomes part of the file name.
            Dim thread_data_file = documentspath & "Keys/GPT_Train_" & UserThreadID & ".json"

            ' This file is overwritten, so it always holds only the latest export of this thread.
            If Not File.Exists(thread_data_file) Then File.Create(thread_data_file).Close() : Dim MyWriter As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(thread_data_file, True) : MyWriter.WriteLine(outputInstruction) : MyWriter.Close() Else File.WriteAllText(thread_data_file, outputInstruction)

        End If

    End Sub

End Class
