''' <summary>
''' Keeps the program's cloud licence state in one shared DXremoteCheck instance. GetLicense sends
''' the stored user name, password, activation code and product code through a cloud service
''' wrapper, decrypts the pipe-separated reply, and records the timestamp, order date, network flag,
''' days left and which named modules are enabled. Because GetLicense sends whatever UserName, Pass
''' and actCode hold, these must be loaded first (for example by ReadFromFile) or set directly.
''' Credentials are kept encrypted, one per line, in a text file under GeneralDirectory, and a
''' second file holds rows of three comma-joined values. Every file routine uses file number 181 and
''' closes it before opening.
''' </summary>
Module MOD_DeepEXcloud

    ''' <summary>
    ''' Written by the DXremoteCheck constructor from GetFlowToken(10), so each new DXremoteCheck
    ''' overwrites it.
    ''' </summary>
    Public tempRESDX As String



    ''' <summary>
    ''' One licensable feature, whose Name is matched exactly against the comma-separated module
    ''' list in the licence reply.
    ''' </summary>
    Class ModuleCondition

        Public Name As String
        Public IsActive As Boolean

        Function IsActiveText() As String
            If IsActive Then Return GetFlowToken(8) Else Return GetFlowToken(9)
        End Function

    End Class

    ''' <summary>
    ''' Creating this instance runs the constructor, which sets tempRESDX and fills Modules.
    ''' </summary>
    Public DXremote As New DXremoteCheck

    Class DXremoteCheck
        ''' <summary>
        ''' Shared across instances; file names are appended to it directly, so it must end with a
        ''' path separator.
        ''' </summary>
        Public Shared GeneralDirectory As String
        Public Fname As String = "Remote.TXT"
        Public Fname24 As String = "Remote24.TXT"
        Public LicenseMode As Integer = LicenseMode_DeepEXcloud
        Public Const LicenseMode_PCguard As Integer = 0
        Public Const LicenseMode_USB As Integer = 1
        Public Const LicenseMode_NetworkUSB As Integer = 2
        Public Const LicenseMode_DeepEXcloud As Integer = 3
        Public CheckAtIntervals As Boolean
        ''' <summary>
        ''' 600 seconds, that is ten minutes.
        ''' </summary>
        Public IntervalSeconds As Integer = 600
        Public dcloud As New DeepExCloud.CloudServiceWrapper
        Public UserName As String
        Public Pass As String
        Public actCode As String
        Public OrderDate As Date
        Public TimeStamp As Date
        Public ProductCodeToMatch As String

        ''' <summary>
        ''' Reply fields by position: 0 status, 1 timestamp, 2 order date or an error message, 3
        ''' product code, 4 module list, 5 network flag, 6 days left, 7 AI chat value.
        ''' </summary>
        Function GetLicense() As Boolean
            Dim rets = dcloud.Connect(UserName, Pass, actCode, ProductCodeToMatch)
            rets = dcloud.aes.DecryptString(rets)
            Dim spl = rets.Split("|")
            '
            If rets.Contains("AIchat") Then
                MOD_AI_Chat_Client.Locked = False
            Else
                MOD_AI_Chat_Client.Locked = True
            End If
            ' A reply with fewer than eight fields raises here, and the fallback value is passed
            ' instead.
            Try
                MOD_AI_Chat_Client.Retrieve(spl(7))
            Catch ex As Exception
                MOD_AI_Chat_Client.Retrieve("<AI_CHAT_KEY>")
            End Try
            '
            If DirectCast(spl(0), String).ToUpper = "OK" Then
                ' DateTime.TryParse stores Date.MinValue when the text does not parse.
                DateTime.TryParse(spl(1), TimeStamp)
                DateTime.TryParse(spl(2), OrderDate)
                ModMain.TimeDX = TimeStamp
                Dim PRODCODE = spl(3)
                ' On a mismatch the dates are already updated, but the module flags are left as
                ' they were.
                If PRODCODE <> ProductCodeToMatch Then
                    Return False
                End If
                Dim mN = spl.GetUpperBound(0)
                ' Missing or non-numeric fields keep earlier values; if field 5 converts and field
                ' 6 fails, only IsNetWork changes.
                Try
                    IsNetWork = spl(5) '0=standAlone; 1 = Network
                    DaysLeft = spl(6)
                Catch ex As Exception

                End Try
                ' This read is outside any Try, so a reply with fewer than five fields raises out
                ' of GetLicense.
                Dim ENABLEDMODULES = spl(4)
                Dim ems = ENABLEDMODULES.Split(",")
                Dim emsS As New List(Of String)
                If ems IsNot Nothing Then
                    For I = 0 To ems.Length - 1
                        emsS.Add(ems(I))
                    Next
                End If
                ' Clearing all flags first means a module enabled by an earlier call ends inactive
                ' unless listed again; for example, "FEM,PileGroups" activates only indices 5 and
                ' 3, and an empty field matches nothing.
                DeactAll()
                For Each md In Modules
                    If emsS.Contains(md.Name) Then md.IsActive = True
                Next
                Return True
            Else
                ' Field 2 carries the error text; if it is absent, no message box is shown.
                Try
                    MsgBox(spl(2), MsgBoxStyle.OkOnly, MyProgName + ": License Error")
                Catch ex As Exception

                End Try
                Return False
            End If

        End Function
        Public IsNetWork As Integer
        Public DaysLeft As Integer
        Public Sub DeactAll()
            For Each md In Modules
                md.IsActive = False
            Next
        End Sub
        Public DaysWarning As Integer = 30
        Public SkipInitialSetting As Boolean = False
        Public Modules As New List(Of ModuleCondition)

        Sub New()
            tempRESDX = GetFlowToken(10)
            SetMods()
        End Sub

        ''' <summary>
        ''' Filled by ReadFromFile24; each inner list holds zero to three values.
        ''' </summary>
        Public EncrList As New List(Of List(Of String))
        Sub SaveToFile24(ByRef EncryptList As List(Of List(Of String)))
            Dim MyFile As String = GeneralDirectory + Fname24
            SaveToFile24(MyFile, EncryptList)
        End Sub
        ''' <summary>
        ''' Each row is written as one encrypted line: the three values joined by commas when all
        ''' are non-empty, otherwise an encrypted single space. A row with fewer than three items
        ''' raises, leaving the lines written so far.
        ''' </summary>
        Sub SaveToFile24(ByRef MyFile As String, ByRef EncryptList As List(Of List(Of String)))
            Try
                ' Closing first frees file number 181 if another routine left it open.
                FileClose(181)
            Catch ex As Exception
            End Try
            Try
                FileOpen(181, MyFile, OpenMode.Output)
                For I = 0 To EncryptList.Count - 1
                    If EncryptList(I)(0) <> "" And EncryptList(I)(1) <> "" And EncryptList(I)(2) <> "" Then
                        ' WriteLine surrounds the text with quote characters, which the readers
                        ' strip.
                        WriteLine(181, dcloud.aes.EncryptToString(EncryptList(I)(0) + "," + EncryptList(I)(1) + "," + EncryptList(I)(2)))
                    Else
                        WriteLine(181, dcloud.aes.EncryptToString(" "))
                    End If
                Next
                FileClose(181)
            Catch ex As Exception
                FileClose(181)
            End Try

        End Sub
        Sub SaveToFile()
            Dim MyFile As String = GeneralDirectory + Fname
            SaveToFile(MyFile)
        End Sub
        ''' <summary>
        ''' Writes exactly three lines in fixed order, user name, password, activation code, with an
        ''' encrypted space standing for an empty value.
        ''' </summary>
        Sub SaveToFile(ByRef MyFile As String)
            Try
                FileClose(181)
            Catch ex As Exception
            End Try
            Try
                FileOpen(181, MyFile, OpenMode.Output)
                If UserName <> "" Then
                    WriteLine(181, dcloud.aes.EncryptToString(UserName))
                Else
                    WriteLine(181, dcloud.aes.EncryptToString(" "))
                End If
                If Pass <> "" Then
                    WriteLine(181, dcloud.aes.EncryptToString(Pass))
                Else
                    WriteLine(181, dcloud.aes.EncryptToString(" "))
                End If
                If actCode <> "" Then
                    WriteLine(181, dcloud.aes.EncryptToString(actCode))
                Else
                    WriteLine(181, dcloud.aes.EncryptToString(" "))
                End If
                FileClose(181)
            Catch ex As Exception
                FileClose(181)
            End Try
        End Sub
        Sub ReadFromFile24()
            ' Reads only when the file named by Fname exists in GeneralDirectory.
            If My.Computer.FileSystem.FileExists(GeneralDirectory + DXremote.Fname) Then
                Dim MyFile As String = GeneralDirectory + Fname24
                ReadFromFile24(MyFile)
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds EncrList from scratch. Empty and single-space values are dropped, so a
        ''' placeholder row becomes an empty list. Reading stops when LineInput raises at end of
        ''' file or a line has fewer than three comma fields; the Catch closes the file, and
        ''' EncrList keeps the rows already read.
        ''' </summary>
        Sub ReadFromFile24(ByRef MyFile As String)
            Try
                FileClose(181)
            Catch ex As Exception
            End Try
            Try
                EncrList.Clear()
                FileOpen(181, MyFile, OpenMode.Input)
                Dim MyLine As String = ""
                Do
                    MyLine = LineInput(181)
                    '
                    MyLine = MyLine.Replace(DirectCast(ChrW(34), Char), "")
                    Dim thisline As String = ""
                    If MyLine <> " " Then
                        thisline = dcloud.aes.DecryptString(MyLine)
                    End If
                    Dim spl = Split(thisline, ",")
                    Dim thisListS As New List(Of String)
                    If spl(0) <> "" And spl(0) <> " " Then
                        thisListS.Add(spl(0))
                    End If
                    '
                    If spl(1) <> "" And spl(1) <> " " Then
                        thisListS.Add(spl(1))
                    End If
                    '
                    If spl(2) <> "" And spl(2) <> " " Then
                        thisListS.Add(spl(2))
                    End If
                    '
                    EncrList.Add(thisListS)
                    '
                Loop Until MyLine Is Nothing
                FileClose(181)
            Catch ex As Exception
                FileClose(181)
            End Try
        End Sub
        Sub ReadFromFile()
            If My.Computer.FileSystem.FileExists(GeneralDirectory + DXremote.Fname) Then
                Dim MyFile As String = GeneralDirectory + Fname
                ReadFromFile(MyFile)
            End If
        End Sub
        ''' <summary>
        ''' Expects three lines in SaveToFile order; a shorter file raises, which leaves the fields
        ''' not yet assigned unchanged.
        ''' </summary>
        Sub ReadFromFile(ByRef MyFile As String)
            Try
                FileClose(181)
            Catch ex As Exception
            End Try
            Try
                FileOpen(181, MyFile, OpenMode.Input)
                Dim MyLine1 As String = LineInput(181)
                Dim MyLine2 As String = LineInput(181)
                Dim MyLine3 As String = LineInput(181)
                '
                MyLine1 = MyLine1.Replace(DirectCast(ChrW(34), Char), "")
                If MyLine1 <> " " Then
                    UserName = dcloud.aes.DecryptString(MyLine1)
                End If
                '
                MyLine2 = MyLine2.Replace(DirectCast(ChrW(34), Char), "")
                If MyLine2 <> " " Then
                    Pass = dcloud.aes.DecryptString(MyLine2)
                End If
                '
                MyLine3 = MyLine3.Replace(DirectCast(ChrW(34), Char), "")
                If MyLine3 <> " " Then
                    actCode = dcloud.aes.DecryptString(MyLine3)
                End If
                '
                FileClose(181)
            Catch ex As Exception
                FileClose(181)
            End Try
        End Sub


        ''' <summary>
        ''' An index past the end gives False rather than an error; indices follow SetMods order, so
        ''' 0 is Helicals and 6 is PileCapDesign.
        ''' </summary>
        Function ModuleIsActive(ByRef Indx As Integer) As Boolean
            If Indx > Modules.Count - 1 Then
                Return False
            Else
                Return Modules(Indx).IsActive
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the module list with every flag false; the order of the Add calls defines the
        ''' indices used by ModuleIsActive.
        ''' </summary>
        Sub SetMods()
            ' GetLicense compares reply field 3 with this value.
            ProductCodeToMatch = "Helix26"

            Modules.Clear()
            '
            Dim l As New List(Of String)
            l.Add("Helicals")
            l.Add("Lateral")
            l.Add("DaldaDex")
            l.Add("PileGroups")
            l.Add("PileRafts")
            l.Add("FEM")
            l.Add("PileCapDesign")
            '
            For Each itm In l
                Modules.Add(New ModuleCondition With {.Name = itm})
            Next
        End Sub

    End Class

End Module
