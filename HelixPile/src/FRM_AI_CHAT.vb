Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Public Class FRM_AI_CHAT
    ''' <summary>
    ''' Defaults only. SentInitial replaces both from the forecasting settings before any soils are
    ''' calibrated.
    ''' </summary>
    Private LimitSoilStrengths As Boolean = False
    Private SuTolerance As Double = 0.5
    ' Main class for handling AI chat interactions, including message history,
    ' UI layout, and soil generation for geotechnical forecasting.
    ' Chat history holds all messages; loads/saves from JSON file for persistence.
    Private chatHistory As New List(Of MOD_AI_Chat_Client.GPT_Message)

    ' File for storing chat history locally in JSON format.
    Private historyFile As String = "history.json"

    ' Directory for the history file.
    Private HistoryDirectory As String = ""
    Private Icons As New List(Of PictureBox)
    ' Global instructions string, set externally.
    Public instructions As String
    ''' <summary>
    ''' Set once any assistant reply has been processed.
    ''' </summary>
    Public goteninfo As Boolean = False
    ' Controller instance for API communication; handles threading, messaging, and state.
    Public controller As New MOD_AI_Chat_Client

    ' Tooltip for displaying message send/receive timestamps on hover.
    Public MessageTooltip As New ToolTip

    ' Timestamp (initially Now) to track the last received message time, preventing duplicate processing.
    Public ReicievedMessageTime As DateTime = Date.Now

    ''' <summary>
    ''' Search cursor into txtChat.Text used while placing icons; see DisplayPictures.
    ''' </summary>
    Private iconindex As Integer

    ''' <summary>
    ''' Shared by both recommendation captions and by the user line shown in SendMessageWallSelect.
    ''' </summary>
    Private WallRecomendationText As String = "Wall and Support recommendation from project data"

    ' Constructor: Initializes the form components, loads chat history from JSON file and starts the initial soil request.
    Public Sub New()
        InitializeComponent()
        If MOD_AI_Chat_Client.Locked Then
            lockAICHAT()
        End If
        createtooltips()
        ' Loaded before checkforvisibilitybuttons so the Clear button reflects the restored
        ' history.
        LoadChatHistory()
        checkforvisibilitybuttons()
        If VersionRelease Then
            BTN_Develop_Save_Train.Visible = True
        Else
            BTN_Develop_Save_Train.Visible = True
        End If
        BTN_WallRecomendation.Text = WallRecomendationText
        BTN_WallRecomendation2.Text = WallRecomendationText
        SelectCHat()
        ' Runs last: it blocks until the chat dialog is closed, so anything placed after it runs
        ' only then.
        SentInitial()
    End Sub

    ''' <summary>
    ''' Shows the form with the loading panel while the settings dialog is open. Because this runs
    ''' from New, the constructor does not return until the modal chat closes.
    ''' </summary>
    Public Sub SentInitial()
        LoadingPanel.Visible = True
        Me.Show()

        Dim SLNew As New SoilParametersGeneration

        Dim shownFrm As New FRM_ForeCastingSettings(SLNew)
        If shownFrm.GetVals Then
            LimitSoilStrengths = SLNew.ControlSuWithinToleranceValues
            SuTolerance = SLNew.ToleranceForSuGoodData
            Dim Message = SLNew.CreateMessage
            If Message <> "" Then
                ' With an empty user message, SendMessage only recreates the controller thread and
                ' switches the layout; nothing is appended or sent.
                If Message.ToLower = "no location data" Then
                    SendMessage("", Message, True)
                Else
                    ' FoundProjects is shown as an assistant line after the request. A request
                    ' over 2000 characters is displayed as a fixed sentence while the full text is
                    ' still sent.
                    SendMessage(Message, SLNew.FoundProjects, True)
                End If
                ' ShowDialog cannot open a form that is already visible, so the Show above must be
                ' undone first. Under Mono the settings dialog, ending by hiding, leaves this form
                ' disabled, and ShowDialog refuses a disabled form; the idle handler
                ' (FRM_Main.EnableFormsNoDialogCovers) may not have run yet.
                Me.Hide()
                Me.Enabled = True
                Me.ShowDialog()
            Else
                Me.Hide()
                Exit Sub
            End If
        Else
            Me.Hide()
            Exit Sub
        End If
    End Sub



    Private Function GetCalibratedSoilsToCurrentUnitSystem(ByRef SLNew As List(Of Soil), ByRef UnitSystemFromChange As Integer, Optional UnitSystemTochange As Integer = 2) As List(Of Soil)
        ' With equal unit systems, the same list is returned rather than a copy.
        If UnitSystemFromChange = UnitSystemTochange Then
            GetCalibratedSoilsToCurrentUnitSystem = SLNew
        Else

            Dim myConvertor As UnitConversion = DetermineUnitConvertor(UnitSystemFromChange, UnitSystemTochange)

            Dim SL As New List(Of Soil)
            Soil.CopyArray(SLNew, SL, True, True)

            ' Element 0 is copied unchanged; only elements from index 1 are converted.
            For i = 1 To SL.Count - 1
                ModifyUnits_Soil(SL(i), myConvertor, False)
            Next

            GetCalibratedSoilsToCurrentUnitSystem = SL

        End If
    End Function
    Private Function GetCalibratedSoilToCurrentUnitSystem(ByRef SLNew As Soil, ByRef UnitSystemFromChange As Integer, Optional UnitSystemTochange As Integer = 2) As Soil
        If UnitSystemFromChange = UnitSystemTochange Then
            GetCalibratedSoilToCurrentUnitSystem = SLNew
        Else

            Dim myConvertor As UnitConversion = DetermineUnitConvertor(UnitSystemFromChange, UnitSystemTochange)

            ' Converts a clone; with equal systems the instance passed in is returned as is.
            Dim SL As Soil = SLNew.Clone(False, False)

            ModifyUnits_Soil(SL, myConvertor, False)

            GetCalibratedSoilToCurrentUnitSystem = SL

        End If
    End Function

    Private Sub lockAICHAT()

        RichTextBox1.Enabled = False
        BTN_First_Send.Enabled = False
        btnSend.Enabled = False
        txtInput.Enabled = False
        btnChatClear.Enabled = False

        Label3.Text = "You are missing on some great stuff :(. Contact our team to get this module"
        Button1.Visible = True

    End Sub
    Private Sub createtooltips()
        ' Set tooltips:
        ' Tooltip for the send button.
        Dim tooltipsend As New ToolTip() With {.ToolTipTitle = "Send Message"}
        tooltipsend.SetToolTip(BTN_First_Send, "Processes the provided input message and retrieves a response from the AI Assistant.")
        tooltipsend.SetToolTip(btnSend, "Processes the provided input message and retrieves a response from the AI Assistant.")
        ' Tooltip for clearing the conversation.
        Dim tooltipClear As New ToolTip() With {.ToolTipTitle = "Clear Conversation"}
        tooltipClear.SetToolTip(btnChatClear, "Removes all previously stored messages with the AI Assistant.")

        ' Tooltip to show message send/receive time; dynamic title.
        MessageTooltip.ToolTipTitle = "Message Sent at"
    End Sub


    Private Sub FRM_AI_CHAT_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Form resize event: Re-layout UI elements (chat display, buttons, pictures) to fit new dimensions.
        DisplayChatHistory()  ' Refresh chat flow and icon positions.
        showpictures()  ' Reposition user/AI icons in flow panels.
    End Sub

    Private Sub FRM_AI_CHAT_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Form load event: sets the window style.
        Me.TopMost = False
        Me.Opacity = 0.9
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

    End Sub

    ' LoadChatHistory: Loads chat history from JSON file if exists; deserializes to list, sets layout and displays.
    Private Sub LoadChatHistory()
        Dim HistoryFolder As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + "AI\"
        ' History is read only when the controller reports opened. The saved list must have
        ' content in its first message for the chat layout to be restored.
        If MOD_AI_Chat_Client.opened Then
            If System.IO.File.Exists(HistoryFolder + Me.historyFile) Then
                Dim json As String = File.ReadAllText(HistoryFolder + Me.historyFile)
                If json <> "" Then
                    chatHistory = JsonSerializer.Deserialize(Of List(Of MOD_AI_Chat_Client.GPT_Message))(json)
                    If chatHistory.Count > 0 Then
                        If chatHistory(0).Content IsNot Nothing Then
                            ChangeLayout()
                            controller.UseReseptionist = 2
                            DisplayChatHistory()
                            showpictures()
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ' SaveChatHistory: Serializes chat history to JSON and writes to file.
    Private Sub SaveChatHistory()
        Dim HistoryFolder As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + "AI\"
        Dim json As String = JsonSerializer.Serialize(chatHistory, New JsonSerializerOptions With {.WriteIndented = True})
        ' Rewrites the whole history on every call, in the AI folder made on first use.
        My.Computer.FileSystem.CreateDirectory(HistoryFolder)
        File.WriteAllText(HistoryFolder + Me.historyFile, json)
    End Sub

    ' SendMessage: Handles user input, appends to history, triggers API call, awaits response, and updates UI.
    ' Param: usermessage - User-provided text to send to AI.
    ' Param: AddedMessage - Optional pre-response text (e.g., for context/extra). Used in location data flows.
    ' Param: Refreshthread - If True, recreates API controller thread before sending.
    Private Sub SendMessage(ByVal usermessage As String, Optional ByVal AddedMessage As String = "", Optional ByVal Refreshthread As Boolean = False)

        If Refreshthread Then
            controller.CreateThreadController()
        End If

        ' Compared ignoring case. This branch sends the phrase itself as the query text with an
        ' empty message, shows a fixed request line, and ignores AddedMessage.
        If usermessage.ToLower = "no location data" Then
            ' Special flow for location/soils: Show specific question, send, wait for response (with loading animation), then show full response.
            controller.MessageAbort = False
            ChangeLayout()
            If usermessage <> "" Then
                Dim GPT As New MOD_AI_Chat_Client.GPT_Message With {
                    .Role = "user",
                    .Content = "",
                    .Timestamp = DateTime.Now
                }
                AppendMessage("user", "Could you please assist me in defining the appropriate soil materials for my project?", DateTime.Now)
                DisplayChatHistory()
                showpictures()
                checkforvisibilitybuttons()
                Refresh()
                txtInput.Clear()  ' Clear input after history update.
                controller.SendMessage_Query(GPT, usermessage)
                ' With no connection, polling is skipped, but the request line already appended
                ' stays in history and on disk.
                If controller.CouldNotConnect Then Exit Sub

                getmessage()  ' Wait for and display loaded response (animates dots).
                DisplayChatHistory()
                showpictures()
                Refresh()
            End If
        Else
            ' Generic flow: wait for the response; a directly returned message is handled separately.
            controller.MessageAbort = False
            ChangeLayout()
            If usermessage <> "" Then
                Dim GPT As New MOD_AI_Chat_Client.GPT_Message With {
                    .Role = "user",
                    .Content = usermessage,
                    .Timestamp = DateTime.Now
                }
                If usermessage.Length > 2000 Then
                    AppendMessage("assistant", "Could you please assist me in defining the appropriate soil materials for my project?", DateTime.Now)
                Else
                    AppendMessage("user", usermessage, DateTime.Now)
                End If
                If AddedMessage <> "" Then
                    AppendMessage("assistant", AddedMessage, DateTime.Now)
                End If
                DisplayChatHistory()
                showpictures()
                checkforvisibilitybuttons()
                Refresh()
                txtInput.Clear()
                controller.SendMessage_Query(GPT, "")
                ' A non-empty messagereturned means the controller answered without polling. It is
                ' handled like a polled reply, then cleared so the next send does not reuse it.
                If controller.CouldNotConnect = False And controller.messagereturned = "" Then

                    getmessage()  ' Process response and display.
                    DisplayChatHistory()
                    showpictures()
                    Refresh()

                ElseIf controller.messagereturned <> "" Then
                    ' Handle a directly returned message.
                    AssistandAppendMessage("assistant", controller.messagereturned, DateTime.Now)
                    controller.messagereturned = ""
                End If
            End If

        End If

    End Sub

    ' GetConfirm: Special send for confirmation flows (e.g., location confirm). Adds static append response.
    ' Param: usermessage - Confirmation input from user.
    Private Sub GetConfirm(ByVal usermessage As String)

        ' The thank-you line is appended even when usermessage is empty.
        AppendMessage("assistant", "Thank you! your location data have been updated!", DateTime.Now)
        controller.MessageAbort = False
        If usermessage <> "" Then
            Dim GPT As New MOD_AI_Chat_Client.GPT_Message With {
                        .Role = "user",
                        .Content = usermessage,
                        .Timestamp = DateTime.Now
                    }
            DisplayChatHistory()
            showpictures()
            checkforvisibilitybuttons()
            Refresh()
            txtInput.Clear()
            controller.SendMessage_Query(GPT, "")
            If controller.CouldNotConnect = False Then
                getmessage()
                DisplayChatHistory()
                showpictures()
                Refresh()
            End If

        End If
    End Sub

    ' SendMessageWallSelect: Special flow for wall selection: Loads assistant layout first, sends user message with custom display.
    ' Param: usermessage - Message to send post-layout.
    Private Sub SendMessageWallSelect(ByVal usermessage As String)

        controller.MessageAbort = False
        ChangeLayout()
        If usermessage <> "" Then
            Dim GPT As New MOD_AI_Chat_Client.GPT_Message With {
                                .Role = "user",
                                .Content = usermessage,
                                .Timestamp = DateTime.Now
                            }
            ' The button caption is displayed while usermessage is what gets sent.
            AppendMessage("user", WallRecomendationText, DateTime.Now)  ' Custom append for selection display.
            DisplayChatHistory()
            showpictures()
            checkforvisibilitybuttons()
            Refresh()
            txtInput.Clear()
            controller.SendMessage_Query(GPT, "")
            If controller.CouldNotConnect = False Then

                getmessage()
                DisplayChatHistory()
                showpictures()
                Refresh()
            End If

        End If

    End Sub

    ' getSoils: Retrieves list of soils for the current design section's boring from project data.
    ' Param: p3 (ByRef) - Project3D_Deep instance; uses current DesignSection index.
    ' Returns: List of Soil objects matching the section layers.
    Private Function getSoils(ByRef p3 As MOD_3D_Project.Project3D_Deep) As List(Of MODsoils.Soil)

        Dim DS = p3.DesignSections(ModMain.nDesignSection)
        Dim Bo = p3.Borings(DS.BoringIndex)
        Dim soils As New List(Of MODsoils.Soil)
        ' One entry per boring layer, in layer order. A soil shared by two layers appears twice.
        For j = 0 To Bo.MyLayers.Count - 1
            soils.Add(p3.Soils(Bo.MyLayers(j).LayerIndx))
        Next

        getSoils = soils

    End Function

    ' SetSoils: Updates project soils from provided list, preserving tags and applying to section layers.
    ' Param: p3 (ByRef) - Project3D_Deep instance; modifies soils and tags.
    ' Param: soils (ByRef) - List of updated Soil objects to apply.
    Private Sub SetSoils(ByRef p3 As MOD_3D_Project.Project3D_Deep, ByRef soils As List(Of MODsoils.Soil))

        Dim DS = p3.DesignSections(ModMain.nDesignSection)
        Dim Bo = p3.Borings(DS.BoringIndex)
        ' Needs soils to hold at least one entry per layer, in getSoils order. When layers share a
        ' soil index, the last write wins.
        For j = 0 To Bo.MyLayers.Count - 1
            Dim tag As String = p3.Soils(Bo.MyLayers(j).LayerIndx).TAG
            p3.Soils(Bo.MyLayers(j).LayerIndx) = soils(j)
            p3.Soils(Bo.MyLayers(j).LayerIndx).TAG = tag
        Next

    End Sub

    ' AssistandAppendMessage: Processes AI response JSON to extract soil matches, calibrate with project data, and update UI/history.
    ' Param: role - Message role (e.g., "assistant").
    ' Param: message - Raw AI response string (JSON soil data).
    ' Param: dateTimeInput - Timestamp for the message.
    ' The method handles soil parsing, calibration, UI updates, and error fallbacks.

    Private Sub AssistandAppendMessage(ByVal role As String, ByVal message As String, ByVal dateTimeInput As Date)
        goteninfo = True

        ' Initialize variables to track success or failure in processing
        Dim SucesfullymatchedSoilIntoProject As Boolean = False
        Dim AIresponse As String = ""
        Dim Aimatches As New List(Of String)

        ' Main Try block for processing the response and soil calibration
        Try
            ' Clean up the response by trimming and removing JSON code markers, if necessary
            Dim cleanedOutput As String = message.Trim()

            ' Remove starting "```json" if it exists
            If cleanedOutput.StartsWith("```json") Then
                ' "```json" is 7 characters. Only the leading fence and the trailing fence are
                ' removed. ReadSoils gets the raw message, which its regex tolerates.
                cleanedOutput = cleanedOutput.Substring(7)
            End If

            ' Remove trailing "```" if it exists
            If cleanedOutput.EndsWith("```") Then
                cleanedOutput = cleanedOutput.Substring(0, cleanedOutput.Length - 3)
            End If

            ' Try to parse the cleaned JSON string using JObject (no schema validation)
            Try
                Dim jsonObject As JObject = JObject.Parse(cleanedOutput)

                ' Attempt to extract AI response text; handle errors
                Try
                    AIresponse = jsonObject("Text").ToString
                Catch ex As Exception
                    ' Ignore if no response text is found in the JSON
                End Try
            Catch ex As Exception
                ' Handle cases of malformed or unparseable JSON silently
            End Try

            ' Try reading the soils from the message string
            Try
                ' Parse and read the soils from the input string
                Dim SoilsGPT As List(Of SoilParametersGeneration.Soil_GPT_Out) = ReadSoils(message)
                Dim newSoils As List(Of MODsoils.Soil) = New List(Of MODsoils.Soil)
                ' newSoils are clones of these, so calibration edits stay off the project until
                ' SetSoils runs.
                Dim currentsoils As List(Of Soil) = getSoils(Project3D)

                Dim ProjectUsed As New List(Of String)

                ' Replace project indexes with the project name and location
                Try
                    For Each soilGPT In SoilsGPT
                        If soilGPT.ProjectUsed > -1 Then
                            ' ProjectUsed arrives as an index into
                            ' FRM_SoilProfilesCheck.SoilProfilesReturn and is replaced by
                            ' "Name(Country,City)". The Try wraps the whole loop, so the first
                            ' failing lookup leaves that entry and all later ones as plain
                            ' indexes.
                            soilGPT.ProjectUsed = FRM_SoilProfilesCheck.SoilProfilesReturn.Item(soilGPT.ProjectUsed).Name + "(" + FRM_SoilProfilesCheck.SoilProfilesReturn.Item(soilGPT.ProjectUsed).Country + "," + FRM_SoilProfilesCheck.SoilProfilesReturn.Item(soilGPT.ProjectUsed).City + ")"
                        End If
                    Next
                Catch ex As Exception
                    ' Silently handle any errors during profile processing

                End Try

                ' Add current soils from the model to the list of new soils
                For Each s In currentsoils
                    newSoils.Add(s.Clone(False, False))
                Next

                ' If soil matches are successfully found, update the soils in the model
                If newSoils.Count = SoilsGPT.Count + 1 And SoilsGPT.Count > 0 Then

                    ' Process each soil match and update the model's soils accordingly
                    For i = 0 To newSoils.Count - 2
                        Dim MessageSoil As String = ""
                        Dim projetUsed As String = ""
                        Try
                            If SoilsGPT(i).Note IsNot Nothing Then
                                MessageSoil = Convert.ToString(SoilsGPT(i).Note)
                            End If
                        Catch ex As Exception
                            ' Handle errors silently, no error message needed for now
                        End Try

                        ' If the soil match is found and no issues with calibration, calibrate the soil
                        If SoilsGPT(i).FoundSoilMatch = True And
                     MessageSoil.ToUpper.Contains("COULD NOT FIND") = False Then

                            ' Update the new soils and apply unit conversions
                            newSoils(i + 1) = GetCalibratedSoilToCurrentUnitSystem(newSoils(i + 1), Project3D.GeneralInfo.UnitSystem)

                            ' Attempt to parse and adjust soil strength parameters based on fitness ratios
                            Dim fitness As Double
                            ' FittedSoilRatio is parsed with the current culture, unlike the
                            ' strength fields below. The adjustment rewrites SoilTrain_out in
                            ' place, so it must run before those fields are parsed into the soil.
                            If Double.TryParse(SoilsGPT(i).FittedSoilRatio, fitness) Then
                                AdjustSoilStrengthsForFittnessLogic(SoilsGPT(i).SoilTrain_out, fitness)
                            End If

                            ' Parse soil strength parameters from the AI response
                            Double.TryParse(SoilsGPT(i).SoilTrain_out.E_soil, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(i + 1).E)
                            ' Double.TryParse sets its result to 0 when parsing fails, and VB
                            ' writes that back to the ByRef property. A missing or unparseable
                            ' field therefore sets the parameter to 0 rather than keeping the
                            ' model value. NumberStyles.Any with the invariant culture accepts ","
                            ' as a thousands separator, so "1,5" is read as 15.
                            Double.TryParse(SoilsGPT(i).SoilTrain_out.SU, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(i + 1).Su)
                            Double.TryParse(SoilsGPT(i).SoilTrain_out.Phi, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(i + 1).FR)
                            Double.TryParse(SoilsGPT(i).SoilTrain_out.Cohesion, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(i + 1).c)
                            Double.TryParse(SoilsGPT(i).SoilTrain_out.Ko, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(i + 1).KoNC)
                            Double.TryParse(SoilsGPT(i).SoilTrain_out.GammaTot, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(i + 1).gt)

                            ' Update the message to reflect successful soil matching
                            MessageSoil = "Match Found"

                            ' Include project-specific information if available
                            If SoilsGPT(i).ProjectUsed <> "-1" And SoilsGPT(i).ProjectUsed <> "" Then
                                projetUsed = "- Calibrated using the project: " + SoilsGPT(i).ProjectUsed + "-"
                            End If
                            ' Convert the soil back to the project unit system
                            newSoils(i + 1) = GetCalibratedSoilToCurrentUnitSystem(newSoils(i + 1), 2, Project3D.GeneralInfo.UnitSystem)
                        End If

                        ' Add the result of the soil match to the list of AI matches
                        If MessageSoil = "" Then
                            Aimatches.Add("Match found " + " ( " + newSoils(i + 1).GetSoilTypeDescription(newSoils(i + 1).SoilType) + ", " + newSoils(i + 1).Description + " ) " + projetUsed)
                        Else
                            Aimatches.Add(MessageSoil + " ( " + newSoils(i + 1).GetSoilTypeDescription(newSoils(i + 1).SoilType) + ", " + newSoils(i + 1).Description + " ) " + projetUsed)
                        End If
                    Next

                    ' Check if all soils have matched and update the model accordingly
                ElseIf SoilsGPT.Count = newSoils.Count Then
                    For k = 0 To newSoils.Count - 1
                        Dim MessageSoil As String = ""
                        Dim projetUsed As String = ""
                        Try
                            If SoilsGPT(k).Note IsNot Nothing Then
                                MessageSoil = Convert.ToString(SoilsGPT(k).Note)
                            End If
                        Catch ex As Exception
                            ' Handle errors silently, no error message needed for now
                        End Try

                        ' If the soil match is found and no issues with calibration, calibrate the soil
                        If SoilsGPT(k).FoundSoilMatch = True And
                        MessageSoil.ToUpper.Contains("COULD NOT FIND") = False Then

                            ' Update the new soils and apply unit conversions
                            newSoils(k) = GetCalibratedSoilToCurrentUnitSystem(newSoils(k), Project3D.GeneralInfo.UnitSystem)

                            ' Attempt to parse and adjust soil strength parameters based on fitness ratios
                            Dim fitness As Double
                            If Double.TryParse(SoilsGPT(k).FittedSoilRatio, fitness) Then
                                AdjustSoilStrengthsForFittnessLogic(SoilsGPT(k).SoilTrain_out, fitness)
                            End If

                            ' Parse soil strength parameters from the AI response
                            Double.TryParse(SoilsGPT(k).SoilTrain_out.E_soil, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).E)
                            Double.TryParse(SoilsGPT(k).SoilTrain_out.SU, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).Su)
                            Double.TryParse(SoilsGPT(k).SoilTrain_out.Phi, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).FR)
                            Double.TryParse(SoilsGPT(k).SoilTrain_out.Cohesion, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).c)
                            Double.TryParse(SoilsGPT(k).SoilTrain_out.Ko, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).KoNC)
                            Double.TryParse(SoilsGPT(k).SoilTrain_out.GammaTot, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).gt)

                            ' Include project-specific information if available
                            If SoilsGPT(k).ProjectUsed <> "-1" And SoilsGPT(k).ProjectUsed <> "" Then
                                projetUsed = "- Calibrated using the project: " + SoilsGPT(k).ProjectUsed + "-"
                            End If
                            ' Update the message to reflect successful soil matching

                            MessageSoil = "Match Found"
                            ' Convert the soil back to the project unit system
                            newSoils(k) = GetCalibratedSoilToCurrentUnitSystem(newSoils(k), 2, Project3D.GeneralInfo.UnitSystem)

                        End If

                        ' Add the result of the soil match to the list of AI matches
                        If MessageSoil = "" Then
                            Aimatches.Add("Match found " + " ( " + newSoils(k).GetSoilTypeDescription(newSoils(k).SoilType) + ", " + newSoils(k).Description + " ) " + projetUsed)
                        Else
                            Aimatches.Add(MessageSoil + " ( " + newSoils(k).GetSoilTypeDescription(newSoils(k).SoilType) + ", " + newSoils(k).Description + " ) " + projetUsed)
                        End If
                    Next
                    ' If fewer soils were returned, match them by type, description and name
                ElseIf newSoils.Count > SoilsGPT.Count And SoilsGPT.Count > 0 Then
                    ' Every model/AI pair is tested. A model soil that matches several AI entries
                    ' is calibrated once per match, so the last match wins, and Aimatches gets one
                    ' line per matching pair. A pair whose Type, Description or Name is Nothing
                    ' throws in ToLower and is skipped by the Catch.
                    For k = 0 To newSoils.Count - 1
                        For kk = 0 To SoilsGPT.Count - 1
                            Try
                                Dim soilGPTtype As String = SoilsGPT.Item(kk).Type
                                Dim soilGPTDescription As String = SoilsGPT.Item(kk).Description
                                Dim soilgptName As String = SoilsGPT.Item(kk).Name

                                Dim soilType As String = newSoils.Item(k).GetSoilTypeDescription(newSoils.Item(k).SoilType)
                                Dim soilDescription As String = newSoils.Item(k).Description
                                Dim soilName As String = newSoils.Item(k).Name

                                ' All three fields are compared ignoring case. The AI type is
                                ' compared against the text from GetSoilTypeDescription, not
                                ' against the numeric SoilType.
                                If soilGPTtype.ToLower = soilType.ToLower And soilGPTDescription.ToLower = soilDescription.ToLower And soilName.ToLower = soilgptName.ToLower Then
                                    Dim MessageSoil As String = ""
                                    Dim projetUsed As String = ""
                                    Try
                                        If SoilsGPT(kk).Note IsNot Nothing Then
                                            MessageSoil = Convert.ToString(SoilsGPT(kk).Note)
                                        End If
                                    Catch ex As Exception
                                        ' Handle errors silently, no error message needed for now
                                    End Try

                                    ' If the soil match is found and no issues with calibration, calibrate the soil
                                    If SoilsGPT(kk).FoundSoilMatch = True And
                        MessageSoil.ToUpper.Contains("COULD NOT FIND") = False Then

                                        ' Update the new soils and apply unit conversions
                                        newSoils(k) = GetCalibratedSoilToCurrentUnitSystem(newSoils(k), Project3D.GeneralInfo.UnitSystem)

                                        ' Attempt to parse and adjust soil strength parameters based on fitness ratios
                                        Dim fitness As Double
                                        If Double.TryParse(SoilsGPT(kk).FittedSoilRatio, fitness) Then
                                            AdjustSoilStrengthsForFittnessLogic(SoilsGPT(kk).SoilTrain_out, fitness)
                                        End If

                                        ' Parse soil strength parameters from the AI response
                                        Double.TryParse(SoilsGPT(kk).SoilTrain_out.E_soil, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).E)
                                        Double.TryParse(SoilsGPT(kk).SoilTrain_out.SU, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).Su)
                                        Double.TryParse(SoilsGPT(kk).SoilTrain_out.Phi, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).FR)
                                        Double.TryParse(SoilsGPT(kk).SoilTrain_out.Cohesion, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).c)
                                        Double.TryParse(SoilsGPT(kk).SoilTrain_out.Ko, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).KoNC)
                                        Double.TryParse(SoilsGPT(kk).SoilTrain_out.GammaTot, NumberStyles.Any, CultureInfo.InvariantCulture, newSoils(k).gt)

                                        ' Include project-specific information if available
                                        If SoilsGPT(kk).ProjectUsed <> "-1" And SoilsGPT(kk).ProjectUsed <> "" Then
                                            projetUsed = "- Calibrated using the project: " + SoilsGPT(kk).ProjectUsed + "-"
                                        End If
                                        ' Update the message to reflect successful soil matching

                                        MessageSoil = "Match Found"
                                        ' Convert the soil back to the project unit system
                                        newSoils(k) = GetCalibratedSoilToCurrentUnitSystem(newSoils(k), 2, Project3D.GeneralInfo.UnitSystem)

                                    End If

                                    ' Add the result of the soil match to the list of AI matches
                                    If MessageSoil = "" Then
                                        Aimatches.Add("Match found " + " ( " + soilGPTtype + ", " + soilGPTDescription + " ) " + projetUsed)
                                    Else
                                        Aimatches.Add(MessageSoil + " ( " + soilGPTtype + ", " + soilGPTDescription + " ) " + projetUsed)
                                    End If
                                End If
                            Catch ex As Exception
                                ' Handle errors silently, no error message needed for now
                            End Try

                        Next
                    Next
                    ' SoilsGPT is passed ByRef and may be replaced by a list reordered to follow
                    ' the model soils. That reordered list is the one handed to
                    ' FRM_SoilComparison. The Boolean result is not used.
                    recalculateAIinput(SoilsGPT, newSoils)
                Else
                    ' If there is a mismatch between soils, fall back to the standard message
                    AIresponse = "There was a problem while selecting the soil data please try again."
                End If

                ' Finalize the AI response message with the matched soils
                If SoilsGPT.Count > 0 Then
                    AIresponse = "Based on the provided soil profiles, an AI analysis has been conducted using our database. The following matches have been identified along with their corresponding notes: " + vbNewLine + vbNewLine

                    ' Append all soil matches to the response message
                    For Each matchText In Aimatches
                        AIresponse = AIresponse + vbNewLine + vbNewLine + matchText
                    Next

                    ' Flag to indicate successful soil matching
                    SucesfullymatchedSoilIntoProject = True

                    ' Store the message in chat history
                    Dim GPT As New MOD_AI_Chat_Client.GPT_Message With {
                    .Role = role,
                    .Content = AIresponse,
                    .Timestamp = dateTimeInput
                }
                    ' In VB, comparing a String with Nothing through <> treats Nothing as "". An
                    ' empty role or message therefore fails this test and nothing is stored.
                    If role <> Nothing And message <> Nothing Then
                        ' Add the message to the chat history
                        chatHistory.Add(GPT)

                        ' Save and display the chat history
                        SaveChatHistory()
                        DisplayChatHistory()
                        showpictures()
                    End If

                    ' Limit the dry unit weight to the total unit weight
                    For k = 1 To newSoils.Count - 1
                        ' Caps the dry unit weight at the total unit weight after calibration.
                        ' Element 0 is skipped, as in the one-extra-soil pairing.
                        newSoils(k).gd = Math.Min(newSoils(k).gd, newSoils(k).gt)
                    Next
                    If LimitSoilStrengths Then
                        ' Su limits are checked against the model values in currentsoils, using
                        ' the tolerance read from the forecasting settings.
                        Soil.LimitSuforOriginalValues(currentsoils, newSoils, SuTolerance)
                    End If

                    ' Compare old and new soils; if selected, assign updated soils to the project
                    Dim shownFRM As New FRM_SoilComparison(currentsoils, newSoils, SoilsGPT)
                    If shownFRM.GetVals = True Then
                        ' The list written back is currentsoils, the list given to the comparison
                        ' form, not newSoils. SetSoils keeps each project soil's TAG.
                        SetSoils(Project3D, currentsoils)
                        Me.Hide()
                    End If
                Else
                    ' If no valid soils, set the AI response message to the original message
                    AIresponse = message
                End If

            Catch ex As Exception
                ' Handle any errors in soil reading gracefully, no message needed for now
            End Try

        Catch ex As Exception
            ' If there is a general error in processing, fall back to original message
            AIresponse = message
        End Try

        ' Fallback: Add the message to chat history if no soil match was found
        If SucesfullymatchedSoilIntoProject = False Then
            ' If no soil match found, store the response message in chat history
            Dim GPT2 As New MOD_AI_Chat_Client.GPT_Message With {
                .Role = role,
                .Content = AIresponse,
                .Timestamp = dateTimeInput
            }
            If role <> Nothing And message <> Nothing Then
                chatHistory.Add(GPT2)
                SaveChatHistory()
                DisplayChatHistory()
                showpictures()
            End If
            ClearCreateNewDesignSectionLEM(Aimatches)
            ' When Aimatches has entries, this leaves the chat display empty; chatHistory itself
            ' is unchanged.
            For Each Mes In Aimatches
                txtChat.Clear()
                showpictures()

            Next
        End If


    End Sub

    ' recalculateAIinput: Reorders the AI soils to follow the model soils when recalibration is needed.
    Private Function recalculateAIinput(ByRef soilsJson As List(Of SoilParametersGeneration.Soil_GPT_Out), ByRef MySoils As List(Of MODsoils.Soil)) As Boolean
        ' Rebuilds the AI list in model order, starting at model soil 1, and takes the first AI
        ' entry that matches each model soil. It rebuilds only when the AI list is shorter than
        ' the model soils after element 0. The same AI entry can be picked for several model
        ' soils.
        Dim newlist As New List(Of SoilParametersGeneration.Soil_GPT_Out)

        If MySoils.Count - 1 > soilsJson.Count Then
            For k = 1 To MySoils.Count - 1
                For kk = 0 To soilsJson.Count - 1
                    Dim soilGPTtype As String = soilsJson.Item(kk).Type
                    Dim soilGPTDescription As String = soilsJson.Item(kk).Description
                    Dim soilgptName As String = soilsJson.Item(kk).Name

                    Dim soilType As String = MySoils.Item(k).GetSoilTypeDescription(MySoils.Item(k).SoilType)
                    Dim soilDescription As String = MySoils.Item(k).Description
                    Dim soilName As String = MySoils.Item(k).Name

                    If soilGPTtype.ToLower = soilType.ToLower And soilGPTDescription.ToLower = soilDescription.ToLower And soilName.ToLower = soilgptName.ToLower Then

                        newlist.Add(soilsJson.Item(kk))
                        Exit For
                    End If
                Next
            Next

        End If
        ' True only when every model soil after element 0 found an AI entry. If no rebuild was
        ' attempted, newlist is empty, so this holds only for a model with a single soil.
        If newlist.Count = MySoils.Count - 1 Then
            soilsJson = newlist
            recalculateAIinput = True

        Else
            recalculateAIinput = False
        End If
    End Function


    ' Scales the strength parameters when the fitness ratio falls outside the accepted range (0.9-1.08).
    Public Sub AdjustSoilStrengthsForFittnessLogic(ByRef s As SoilParametersGeneration.SoilVariables, ByRef fitness As Double)

        ' 1 / fitness is computed before the range check. A fitness of 0 gives Infinity here, but
        ' the check below keeps it from being used.
        Dim strengthFactor As Double = 1 / fitness

        ' Fitness in [0.9, 1.08], or at most 0, leaves the strengths unchanged. Fitness 1.2 scales
        ' them by 1/1.2 ≈ 0.833.
        If Not (fitness >= 0.9 And fitness <= 1.08) AndAlso Not fitness <= 0 Then
            ' Below 0.8 the inverse is reduced further. For fitness 0.6: 1/0.6 = 1.667, times (1 -
            ' 0.05 × 0.2 / 0.8) = 0.9875, which gives about 1.646. Fitness 0.85 gets only the
            ' plain inverse, 1.176.
            If fitness < 0.8 Then
                strengthFactor = strengthFactor * (1 - 0.05 * (0.8 - fitness) / 0.8)
            End If
            s.AdjustStrengthParameters(strengthFactor)
        End If

    End Sub

    Public Function ReadSoils(input As String) As List(Of SoilParametersGeneration.Soil_GPT_Out)
        ' Greedy match from the first "[" to the last "]". Code fences and prose around the array
        ' are skipped, but a "]" in text after the array is included, and the parse then fails.
        Dim jsonPattern As String = "\[[\s\S]*\]" ' Matches JSON array pattern
        Dim jsonMatch As Match = Regex.Match(input, jsonPattern)
        Dim SoilsMatched As New List(Of SoilParametersGeneration.Soil_GPT_Out)()

        Try
            ' Check if a match is found
            If jsonMatch.Success Then
                Try
                    ' Parse JSON array using JArray
                    Dim jsonArray As JArray = JArray.Parse(jsonMatch.Value)
                    ' Convert the JArray to a List of Soil_GPT_Out objects
                    SoilsMatched = jsonArray.ToObject(Of List(Of SoilParametersGeneration.Soil_GPT_Out))()

                    ' Print the parsed objects
                    For Each jsonObject As JObject In jsonArray
                        ' Each element must be an object with "id" and "name", or this throws into
                        ' the Catch below. SoilsMatched is already filled by then, so the parsed
                        ' list is still returned.
                        Console.WriteLine("ID: " & jsonObject("id").ToString() & ", Name: " & jsonObject("name").ToString())
                    Next
                Catch ex As Exception
                    ' Handle JSON parsing errors
                    Console.WriteLine("Error parsing JSON array: " & ex.Message)
                End Try
            Else
                ' No JSON array found
                Console.WriteLine("No JSON array found in input string.")
            End If
        Catch ex As Exception
            ' Handle any exceptions that occur during the process
        End Try
        ' Never Nothing: empty when no array is found or parsing fails.
        Return SoilsMatched
    End Function

    ' AppendMessage: Adds a single message to history, saves, and redisplays (used for generic appends).
    ' Param: role - Message role.
    ' Param: message - Content text.
    ' Param: datesent - Timestamp.
    Private Sub AppendMessage(ByVal role As String, ByVal message As String, ByVal datesent As Date)
        Dim GPT As New MOD_AI_Chat_Client.GPT_Message With {
                    .Role = role,
                    .Content = message.Replace("â€", "'"),  ' Fix character encoding.
                    .Timestamp = datesent
                }
        If role <> Nothing And message <> Nothing Then
            chatHistory.Add(GPT)
            SaveChatHistory()
            DisplayChatHistory()
            showpictures()
        End If

    End Sub

    ' DisplayChatHistory: Clears UI, iterates history, displays pictures, sets scroll positions and bars.
    ' Full refresh of chat display; called after history changes or resize.
    Private Sub DisplayChatHistory()
        txtChat.Clear()  ' Reset RichTextBox.
        Icons.Clear()  ' Clear icon list.
        For Each GPT In chatHistory
            DisplayMessage(GPT)  ' Individual message rendering.

        Next
        showpictures()  ' Position icons after rendering.   
        txtChat.SelectionStart = txtChat.Text.Length
        txtChat.ScrollToCaret()
        SelectCHat()  ' Clear selection.
        setscrollbar()  ' Update scrollbar.
        VScrollBar1.Value = VScrollBar1.Maximum  ' Auto-scroll to bottom.
        Refresh()

    End Sub

    ' showpictures: Clears icon panels, iterates history to add/position user/AI icons based on text indexes.
    Private Sub showpictures()
        Panel2.Controls.Clear()  ' Clear left panel (AI icons).
        Panel10.Controls.Clear()  ' Clear right panel (user icons).
        ' Reset so the occurrence search starts again from the top of the text.
        iconindex = 0
        For Each GPT In chatHistory
            DisplayPictures(GPT)

        Next
    End Sub

    ' DisplayPictures: For each message, find text index and place icon accordingly.
    ' Param: msg - Message to process for icon placement.
    Private Sub DisplayPictures(ByVal msg As MOD_AI_Chat_Client.GPT_Message)

        Select Case msg.Role
            Case "user"
        End Select
        ' Uses the same filter as DisplayMessage: system messages and empty content are skipped in
        ' both, which keeps text and icons in step.
        If msg.Content <> "" And msg.Role <> "system" Then

            Dim newText As String = msg.Content + vbNewLine + vbNewLine + vbNewLine + vbNewLine + vbNewLine
            ' Icons are placed by searching the rendered text for the message content. The first
            ' hit at or after iconindex is used, so identical messages map to successive
            ' occurrences. If the content is not found, newIndex stays 0 and the icon goes to the
            ' top.
            Dim newIndexes As List(Of Integer) = GetIndexes(txtChat.Text, msg.Content)
            Dim newIndex As Integer = 0
            For k = 0 To newIndexes.Count - 1
                If newIndexes(k) >= iconindex Then
                    newIndex = newIndexes(k)
                    Exit For
                End If
            Next
            ' Moves the search cursor past this hit, so the next message with the same text finds
            ' its own occurrence.
            iconindex = newIndex + 1

            ' Positions are relative to the visible area. Messages scrolled above the top get a
            ' negative Y and receive no icon.
            Dim PositionNew As Point = txtChat.GetPositionFromCharIndex(newIndex)

            If msg.Role = "user" Then ' then show the user 


                If PositionNew.Y >= 0 Then

                    Dim NewIcon As New PictureBox

                    NewIcon.BackgroundImage = IconUser.BackgroundImage
                    NewIcon.Size = IconUser.Size
                    NewIcon.Anchor = IconUser.Anchor
                    NewIcon.BackgroundImageLayout = IconUser.BackgroundImageLayout
                    NewIcon.Margin = IconUser.Margin

                    NewIcon.Location = New Point(IconUser.Location.X, PositionNew.Y)
                    NewIcon.Visible = True

                    Icons.Add(NewIcon)
                    MessageTooltip.SetToolTip(Icons.Item(Icons.Count - 1), msg.Timestamp.ToString)
                    Panel10.Controls.Add(Icons.Item(Icons.Count - 1))

                End If
            Else
                If PositionNew.Y >= 0 Then

                    Dim NewIcon As New PictureBox

                    NewIcon.BackgroundImage = IconAI.BackgroundImage
                    NewIcon.Size = IconAI.Size
                    NewIcon.Anchor = IconAI.Anchor
                    NewIcon.BackgroundImageLayout = IconAI.BackgroundImageLayout
                    NewIcon.Margin = IconAI.Margin
                    NewIcon.Visible = True
                    NewIcon.Location = New Point(IconAI.Location.X, PositionNew.Y)

                    Icons.Add(NewIcon)
                    MessageTooltip.SetToolTip(Icons.Item(Icons.Count - 1), msg.Timestamp.ToString)
                    Panel2.Controls.Add(Icons.Item(Icons.Count - 1))

                End If

            End If

        End If


    End Sub
    Private Function GetIndexes(ByVal SearchWithinThis As String, ByVal SearchForThis As String) As List(Of Integer)
        GetIndexes = New List(Of Integer)
        ' The search resumes at LastIndex + 1, so overlapping hits are counted: "aa" in "aaa"
        ' gives 0 and 1. SearchForThis must be non-empty.
        Dim LastIndex As Integer = SearchWithinThis.IndexOf(SearchForThis)
        While LastIndex <> -1
            GetIndexes.Add(LastIndex)
            LastIndex = SearchWithinThis.IndexOf(SearchForThis, LastIndex + 1)
        End While
    End Function

    ' DisplayMessage: Appends single message to RichTextBox with selection and alignment.
    ' Param: msg - Message to render.
    Private Sub DisplayMessage(msg As MOD_AI_Chat_Client.GPT_Message)
        Select Case msg.Role

            Case "user"
        End Select
        If msg.Content <> "" And msg.Role <> "system" Then
            ' Five line breaks separate messages. DisplayPictures locates messages by their
            ' content alone.
            Dim newText As String = msg.Content + vbNewLine + vbNewLine + vbNewLine + vbNewLine + vbNewLine
            ' For an empty box this is -1, so the whole text is selected instead. Otherwise the
            ' selection runs from the last existing character to the new end, and only that range
            ' gets the role's alignment.
            Dim prevCount As Integer = (txtChat.Text.Count) - 1
            txtChat.AppendText(newText)
            Dim newCount As Integer = (txtChat.Text.Count) - 1


            ' Select the newly appended text.
            If prevCount > 0 Then
                txtChat.Select(prevCount, newCount - prevCount)
            Else
                txtChat.SelectAll()
            End If
            If msg.Role = "user" Then ' then show the user on the right
                txtChat.SelectionAlignment = HorizontalAlignment.Right
            Else ' show on the left for all other responces
                txtChat.SelectionAlignment = HorizontalAlignment.Left
            End If

        End If
        SelectCHat() ' Clear selection.

    End Sub

    ' TxtInput_KeyDown: Handles Enter key (send) with input trim; toggles placeholder text color.
    ' Events: sender - TextBox; e - KeyEventArgs.
    Private Sub TxtInput_KeyDown(sender As Object, e As KeyEventArgs) Handles txtInput.KeyDown
        ' Shift+Enter still inserts a line break.
        If e.KeyCode = Keys.Enter AndAlso Not e.Shift Then
            SendMessage(txtInput.Text.Trim)  ' Send trimmed input.
            e.SuppressKeyPress = True  ' Prevent newline.
        End If
        If txtInput.Text = "Message DeepEX assistant" Then
            txtInput.ForeColor = Color.DimGray
        Else
            txtInput.ForeColor = Color.Black
        End If
    End Sub

    ' TxtInput_Keyup: Updates button visibility on key release.
    ' Events: sender - TextBox; e - KeyEventArgs.
    Private Sub TxtInput_Keyup(sender As Object, e As KeyEventArgs) Handles txtInput.KeyUp
        checkforvisibilitybuttons()
    End Sub

    ' txtChat_Scroll: Redisplays pictures on scroll to reposition icons.
    ' Events: sender - RichTextBox; e - EventArgs.
    Private Sub txtChat_Scroll(sender As Object, e As EventArgs) Handles txtChat.VScroll
        showpictures()
    End Sub

    ' txtInput_Click: Clears placeholder text on initial click.
    ' Events: sender - TextBox; e - EventArgs.
    Private Sub txtInput_Click(sender As Object, e As EventArgs) Handles txtInput.Click
        If txtInput.Text = "Write Message ..." Then
            txtInput.Text = ""
        End If
    End Sub

    ' checkforvisibilitybuttons: Shows/hides Send and Clear buttons based on input/history state.
    Private Sub checkforvisibilitybuttons()

        ' The placeholder counts as empty input.
        If txtInput.Text = "Write Message ..." Or txtInput.Text = "" Then
            btnSend.Visible = False
        Else
            btnSend.Visible = True
        End If

        If chatHistory.Count > 0 Then
            btnChatClear.Visible = True
        Else
            btnChatClear.Visible = False
        End If

    End Sub

    ' btnSend_Click_1: Sends trimmed input on button click, hides Send button.
    ' Events: sender - Button; e - EventArgs.
    Private Sub btnSend_Click_1(sender As Object, e As EventArgs) Handles btnSend.Click
        SendMessage(txtInput.Text.Trim)
        btnSend.Visible = False
    End Sub

    ' btnChatClear_Click_1: Clears history, messages, saves, resets layout elements, and updates visibility.
    ' Events: sender - Button; e - EventArgs.
    Private Sub btnChatClear_Click_1(sender As Object, e As EventArgs) Handles btnChatClear.Click

        chatHistory.Clear()
        controller.CLEARMessages()
        DisplayChatHistory()
        showpictures()
        ' Clearing writes an empty list, so the next load does not switch to the chat layout.
        SaveChatHistory()
        btnChatClear.Visible = False
        VScrollBar1.Visible = False

    End Sub

    ' VScrollBar1_Scroll: Updates RichTextBox selection start based on scroll value for synced scrolling.
    ' Events: sender - VScrollBar; e - ScrollEventArgs.
    Private Sub VScrollBar1_Scroll(sender As Object, e As ScrollEventArgs) Handles VScrollBar1.Scroll
        Dim ScrollPosition As Integer = VScrollBar1.Value
        ' Example: 4000 characters, Maximum 100, Value 25 gives 3999 × 25 / 100 = 999.75, stored
        ' as 1000. Maximum must be above 0.
        Dim startchar As Integer = ((txtChat.Text.Count - 1) * VScrollBar1.Value) / VScrollBar1.Maximum
        txtChat.SelectionStart = startchar
        txtChat.ScrollToCaret()
        SelectCHat()
        Refresh()
    End Sub

    ' setscrollbar: Shows/hides and sets maximum value for manual scrollbar based on text length.
    Private Sub setscrollbar()

        If Panel11.Visible = False Then ' if not new chat
            VScrollBar1.Visible = True

            ' About 40 characters per scroll step: 3999 characters gives 4000 / 40 = 100. Fewer
            ' than 20 characters gives 0.
            VScrollBar1.Maximum = (txtChat.Text.Length + 1) / 40
        End If


    End Sub

    ' txtChat_MouseWheel: Handles mouse wheel scroll, adjusts manual VScrollBar value and syncs RichTextBox.
    ' Events: sender - RichTextBox; e - MouseEventArgs (for wheel delta).
    Private Sub txtChat_MouseWheel(sender As Object, e As MouseEventArgs) Handles txtChat.MouseWheel
        If VScrollBar1.Value > 0 And e.Delta > 0 Then
            ' One wheel notch is 120, so it moves 120 / 30 = 4 steps, never less than 1.
            If VScrollBar1.Value - Math.Max((e.Delta / 30), 1) > 0 Then
                VScrollBar1.Value -= Math.Max((e.Delta / 30), 1)
            Else
                VScrollBar1.Value = 0
            End If
            Dim ScrollPosition As Integer = VScrollBar1.Value
            Dim startchar As Integer = ((txtChat.Text.Count - 1) * VScrollBar1.Value) / VScrollBar1.Maximum
            ' Negative for empty text, where (0 - 1) × Value is below zero.
            If startchar >= 0 Then
                txtChat.SelectionStart = startchar

                txtChat.ScrollToCaret()
                SelectCHat()
                Refresh()
            End If
        ElseIf VScrollBar1.Value < VScrollBar1.Maximum And e.Delta < 0 Then
            If VScrollBar1.Value + Math.Max(Math.Abs((e.Delta / 30)), 1) < VScrollBar1.Maximum Then
                VScrollBar1.Value += Math.Max(Math.Abs((e.Delta / 30)), 1)
            Else
                VScrollBar1.Value = VScrollBar1.Maximum

            End If
            Dim ScrollPosition As Integer = VScrollBar1.Value
            Dim startchar As Integer = ((txtChat.Text.Count - 1) * VScrollBar1.Value) / VScrollBar1.Maximum
            If startchar >= 0 Then
                txtChat.SelectionStart = startchar
                txtChat.ScrollToCaret()
                SelectCHat()
                Refresh()
            End If
        End If
    End Sub

    ' getmessage: Animates loading dots until new message detected; displays it when received.
    Private Sub getmessage()
        Dim ff As Integer = txtInput.Font.Size
        ' The clone is restored at the end, after the input box was switched to the large bold
        ' font for the dots.
        Dim newfont As Font = txtInput.Font.Clone
        txtInput.Font = New Drawing.Font(newfont.FontFamily, 30, FontStyle.Bold)  ' Enlarge font for dots.
        txtInput.Text = ""
        Dim continuewhile As Boolean = True
        Dim k As Integer = 0
        ' Poll for new message (abort flag or new timestamp).
        While continuewhile And k < 20
            k = k + 1

            For i = 0 To 6
                If controller.MessageAbort = True Then
                    controller.MessageAbort = False
                    AssistandAppendMessage("assistant", "Generating a new soil profile. This may take a few seconds...", DateTime.Now)
                    Exit For
                End If
                Dim latest = controller.get_messages
                If latest IsNot Nothing Then

                    ' Date.Compare returns nonzero whenever the timestamps differ, and VB treats
                    ' nonzero as True. An earlier timestamp therefore counts as a new message too.
                    If Date.Compare(ReicievedMessageTime, latest.Timestamp) Then
                        AssistandAppendMessage(latest.Role, latest.Content, latest.Timestamp)
                        ' Remembered so the same controller message is not processed again on the
                        ' next poll or the next send.
                        ReicievedMessageTime = latest.Timestamp
                        continuewhile = False
                        Exit For
                    End If
                End If

                txtInput.Text = ""
                For j = 0 To i
                    txtInput.Text &= "."
                Next
                txtInput.Text &= (vbNewLine + vbNewLine + vbNewLine + vbNewLine + vbNewLine + vbNewLine + vbNewLine + vbNewLine)

                txtInput.SelectionStart = txtChat.Text.Length
                ' Repaints synchronously before the UI thread sleeps; without it the dots would
                ' not appear while polling.
                Refresh()
                Threading.Thread.Sleep(250)

            Next
        End While
        ' Reset input and font.
        txtInput.Text = ""
        txtInput.Font = newfont
        SelectCHat()
        Refresh()
    End Sub

    ' SelectCHat: Clears and selects input text box for focus.
    Private Sub SelectCHat()
        ' This also empties txtInput. Every history redraw, resize, or click in the chat therefore
        ' discards a partly typed message.
        txtInput.Text = ""
        txtInput.SelectionStart = 0
        txtInput.Select()
    End Sub

    ' txtChat_TextChanged: On a click in the chat display, returns focus to the input box.
    ' Events: sender - RichTextBox; e - EventArgs.
    Private Sub txtChat_TextChanged(sender As Object, e As EventArgs) Handles txtChat.Click
        SelectCHat()  ' Clear selection.
    End Sub

    ' ChangeLayout: Toggles UI visibility and styles for chat mode (hides welcome and loading, shows input/chat panels).
    Private Sub ChangeLayout()
        Panel5.Visible = True  ' Show send input.
        Panel11.Visible = False  ' Hide welcome.
        txtInput.Visible = True
        Panel2.BackColor = Color.White
        Panel10.BackColor = Color.White
        LoadingPanel.Visible = False
    End Sub

    ' ChangeLayout2: Same as ChangeLayout but leaves the loading panel as it is.
    Private Sub ChangeLayout2()

        Panel5.Visible = True  ' Show send input.
        Panel11.Visible = False  ' Hide welcome.
        txtInput.Visible = True
        Panel2.BackColor = Color.White
        Panel10.BackColor = Color.White

    End Sub

    ' Button1_Click: Sends trimmed RichTextBox input from welcome screen.
    ' Events: sender - Button; e - EventArgs.
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BTN_First_Send.Click
        SendMessage(RichTextBox1.Text.Trim)
    End Sub

    ' RichTextBox1_KeyDOWN: Handles Enter key send for welcome input.
    ' Events: sender - RichTextBox; e - KeyEventArgs.
    Private Sub RichTextBox1_KeyDOWN(sender As Object, e As KeyEventArgs) Handles RichTextBox1.KeyDown
        ' KeyDown fires before the key's character is inserted. The first keystroke clears the
        ' placeholder, and the check below still sees the empty box, so the send button appears
        ' from the second key.
        If RichTextBox1.Text = "Message DeepEX assistant" Then
            RichTextBox1.Text = ""
        End If
        If RichTextBox1.Text <> "" And RichTextBox1.Text <> "Message DeepEX assistant" Then
            BTN_First_Send.Visible = True
        End If
        If e.KeyCode = Keys.Enter AndAlso Not e.Shift Then
            SendMessage(RichTextBox1.Text.Trim)
            e.SuppressKeyPress = True
        End If
        If RichTextBox1.Text = "Message DeepEX assistant" Then
            RichTextBox1.ForeColor = Color.DimGray
        Else
            RichTextBox1.ForeColor = Color.Black
        End If
    End Sub

    ' richclick: Clears placeholder in welcome RichTextBox on click.
    ' Events: sender - RichTextBox; e - EventArgs.
    Private Sub richclick(sender As Object, e As EventArgs) Handles RichTextBox1.Click
        If RichTextBox1.Text = "Message DeepEX assistant" Then
            RichTextBox1.Text = ""
        End If
    End Sub

    ' Button1_Click_1: Opens the vendor website in browser.
    ' Events: sender - Button; e - EventArgs.
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        System.Diagnostics.Process.Start("https://www.vendor.example/")
    End Sub

    ' Preprocesses each message in a list by trimming trailing periods and specific substrings, to not create duplicate design sections
    Private Sub ClearCreateNewDesignSectionLEM(ByRef v As List(Of String))
        If v Is Nothing OrElse v.Count = 0 Then Exit Sub
        Dim foundWithText As Boolean = False
        Dim extractedText As String = ""

        ' 1. Search messages starting with "Create new linked design section" and containing "with"
        For i As Integer = 0 To v.Count - 1
            ' Trailing periods are removed only from entries up to the first match, because the
            ' loop exits there.
            If v(i).EndsWith(".") Then v(i) = v(i).TrimEnd("."c)

            ' Any "with" passes this test. TrimWithText needs a lowercase " with " with spaces;
            ' otherwise the entry is kept whole and extractedText is empty.
            If v(i).ToLower.StartsWith("create new linked design section") AndAlso v(i).ToLower.Contains("with") Then
                v(i) = TrimWithText(v(i), extractedText)
                foundWithText = True
                Exit For
            End If
        Next

        ' 2. If not found in the above, search for a message starting exactly with "with ."
        If Not foundWithText Then
            Dim indexToRemove As Integer = -1 ' Track index of message to remove
            For i As Integer = 0 To v.Count - 1
                If v(i).ToLower.StartsWith("with .") Then
                    v(i) = TrimWithText(v(i), extractedText)
                    indexToRemove = i
                    foundWithText = True
                    Exit For
                End If
            Next

            ' Remove "with ." message if found
            If indexToRemove >= 0 Then v.RemoveAt(indexToRemove)
        End If

        ' 3. If still not found, do nothing.
        If Not foundWithText Then Exit Sub

        ' 4. Find a message containing "create" and "zalrerel", "circular" or "deadman" to append to.
        Dim targetIndex As Integer = -1
        ' The first entry naming "create" plus one of the three keywords, ignoring case, receives
        ' the extracted text.
        For i As Integer = 0 To v.Count - 1
            If v(i).ToLower.Contains("create") AndAlso (v(i).ToLower.Contains("zalrerel") _
                Or v(i).ToLower.Contains("circular") Or v(i).ToLower.Contains("deadman")) Then
                targetIndex = i
                Exit For

            End If
        Next

        ' 5. Append the extracted text to the target message if found.
        If targetIndex >= 0 Then
            ' Insert the extracted text after " with" in the target message.
            If v(targetIndex).ToLower.Contains(" with .") Then
                v(targetIndex) = v(targetIndex) + " " + extractedText
            Else
                ' Example: "Create deadman" with extracted "anchors" becomes "Create deadman with
                ' anchors".
                v(targetIndex) = v(targetIndex) + " with " + extractedText
            End If

        End If

    End Sub

    ' Trims text after " with" in input string and extracts remaining text (e.g., "section data") 
    ' to append into another message. Returns trimmed input if no "with" found.
    Private Function TrimWithText(inputString As String, ByRef extractedText As String) As String
        ' Find the index of " with".
        Dim withIndex As Integer = inputString.IndexOf(" with ")

        ' Splits at the first case-sensitive " with ". "Create new linked design section with
        ' anchors" returns "Create new linked design section" and extracts "anchors".
        If withIndex <> -1 Then
            ' Trim everything starting from " with", keeping the part before it.
            Dim trimmedString As String = inputString.Substring(0, withIndex).Trim()

            ' Extract the text after " with" (e.g., "section data").
            extractedText = inputString.Substring(withIndex + " with ".Length).Trim()
            Return trimmedString ' Return the trimmed string.
        Else
            ' If " with" isn't found, return the original string and set extractedText to empty.
            extractedText = ""
            Return inputString
        End If
    End Function
    Private Sub BTN_Develop_Save_Train_Click(sender As Object, e As EventArgs) Handles BTN_Develop_Save_Train.Click
        controller.SaveConvertationInstance()
    End Sub
End Class
