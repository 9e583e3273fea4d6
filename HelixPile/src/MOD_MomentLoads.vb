''' <summary>
''' Keeps moment loads applied to walls, with one active flag, moment value and favorable flag per
''' construction stage in three parallel arrays whose upper bounds every stage method keeps equal.
''' Loads are created with AddMomentLoad, their stages are edited through AddStage, InsertStage,
''' DeleteStage and SetState, and they are drawn on a Graphics surface scaled from model
''' coordinates. Load factors come from a SoilCodeCase, chosen by the permanent and favorable flags,
''' and FindMoment feeds Return_ParatieString to write an echo plus a "load step" command line. The
''' loads persist either as delimited text (ToString/FromString, same field order) or as XML
''' (WriteToXML/ReadXML and their list wrappers).
''' </summary>
Module MOD_MomentLoads

    Public Class MomentLoad
        Public name As String 'Name or ID 
        ''' <summary>
        ''' One flag per stage, indexed the same as M and IsFavorable; an inactive stage is drawn
        ''' grey with no label and contributes zero moment in FindMoment.
        ''' </summary>
        Public IsActive() As Boolean  'Is the load active: False = no he is ON not working load
        Public X As Double    'position - X
        Public Z As Double    'position - Z
        ''' <summary>
        ''' Moment value per stage; a positive or zero value tilts the drawn leader upward, a
        ''' negative one downward.
        ''' </summary>
        Public M() As Double 'the value of the load: is it active / how it acts
        Public WallIndex As Integer ' index of the wall
        Public IsPerm As Boolean    'is it permanent load- then the eurocode factor is applied else the provisory factor is applied 
        Public IsFavorable() As Boolean 'is the load favorable or unfavorable ?
        ''' <summary>
        ''' Not used in any calculation here; it is only copied and written to or read from XML.
        ''' </summary>
        Public Type As Integer = 1
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
        ''' <summary>
        ''' The arrays get upper bound nST, but only stages iST..nST are set to active, unfavorable
        ''' and M = 1; entries below iST keep the defaults False and 0. X is put at the wall's
        ''' centre line, e.g. wall X = 2 and section width 0.6 give X = 2.3.
        ''' </summary>
        Public Sub New(ByVal MyName As String, ByVal iST As Integer, ByVal nST As Integer, ByRef Windex As Integer, ByRef MyZ As Double, ByRef MyW As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ReDim M(nST)
            ReDim IsFavorable(nST)
            ReDim IsActive(nST)
            For t As Integer = iST To nST
                IsActive(t) = True
                IsFavorable(t) = False
                M(t) = 1
            Next
            Me.Z = MyZ
            Me.X = MyW.X + P3.WallSections(MyW.MyWallIndex).W / 2
            Me.WallIndex = Windex
            Me.IsPerm = False
            Me.name = MyName
        End Sub
        ''' <summary>
        ''' Empty constructor, used by Copy and ReadXMLlist, which fill the fields themselves
        ''' afterwards.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Appends one stage and seeds it from the last stage, so a load active with M = 5 in stage
        ''' 3 starts the new stage 4 active with M = 5.
        ''' </summary>
        Public Sub AddStage()
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            Dim nOLD As Integer = nST
            nST += 1
            'adds a new stage at the end of the list of stages
            ReDim Preserve Me.IsActive(nST)
            ReDim Preserve Me.M(nST)
            ReDim Preserve Me.IsFavorable(nST)
            Me.IsActive(nST) = Me.IsActive(nOLD)
            Me.IsFavorable(nST) = Me.IsFavorable(nOLD)
            Me.M(nST) = Me.M(nOLD)
        End Sub
        ''' <summary>
        ''' A load with a single stage (upper bound 0) is left unchanged, so every load keeps at
        ''' least one stage; any error while removing is swallowed.
        ''' </summary>
        Public Sub DeleteStage(ByVal iST As Integer)
            'deletes the Stage with the index iST
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            If nST <= 0 Then
                'no deletion executed
            Else
                Try
                    Array_RemoveItem(Me.IsActive, iST)
                    Array_RemoveItem(Me.IsFavorable, iST)
                    Array_RemoveItem(Me.M, iST)

                Catch ex As Exception

                End Try

            End If
        End Sub
        ''' <summary>
        ''' Passes the current values of stage iST as the item to insert at iST in all three arrays,
        ''' so the new stage starts as a duplicate of stage iST; iST must be a valid index or
        ''' reading the value throws.
        ''' </summary>
        Public Sub InsertStage(ByVal iST As Integer)
            'insert a new stage here in position iST and put the last stage in the end of the list
            Array_InsertPoint(Me.IsActive, Me.IsActive(iST), iST)
            Array_InsertPoint(Me.IsFavorable, Me.IsFavorable(iST), iST)
            Array_InsertPoint(Me.M, Me.M(iST), iST)
        End Sub
        ''' <summary>
        ''' Sets only the active flag over stages i1..i2, or over all stages when AllB is True; both
        ''' bounds are clamped to the last stage, so with 4 stages (upper bound 3), i1 = 2 and i2 =
        ''' 7 set stages 2 and 3, and i1 &gt; i2 sets nothing.
        ''' </summary>
        Public Sub SetState(ByRef AllB As Boolean, ByVal i1 As Integer, ByVal i2 As Integer, ByRef tempAct As Boolean)
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            If AllB = True Then
                i1 = 0
                i2 = nST
            End If

            For i As Integer = Math.Min(i1, nST) To Math.Min(i2, nST)
                Me.IsActive(i) = tempAct
            Next i
        End Sub
        ''' <summary>
        ''' Same range rules as the other overload, but also writes the moment value and favorable
        ''' flag to every stage in the range.
        ''' </summary>
        Public Sub SetState(ByRef AllB As Boolean, ByVal i1 As Integer, ByVal i2 As Integer, ByRef tempAct As Boolean, ByRef M1 As Double, ByRef IsFavB As Boolean)
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            If AllB = True Then
                i1 = 0
                i2 = nST
            End If

            For i As Integer = Math.Min(i1, nST) To Math.Min(i2, nST)
                Me.IsActive(i) = tempAct
                Me.M(i) = M1
                Me.IsFavorable(i) = IsFavB
            Next i
        End Sub
        ''' <summary>
        ''' Reads the label and active state from P but the leader direction from Me.M, so callers
        ''' pass the same load as both; DrawAll does this.
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, ByRef P As MOD_MomentLoads.MomentLoad, ByRef MyN As Integer, ByRef SCLX As Double, ByRef SCLY As Double, ByRef Xo As Double, ByRef Zo As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCLP As Double, ByRef MyF As System.Drawing.Font)
            'draws the moment load acting in a wall
            Dim col As System.Drawing.Color = Color.Red
            Dim xG As Double
            Dim zG As Double
            Dim X1 As Single
            Dim Z1 As Single
            Dim TEXT As String = ""
            Dim p1 As New System.Drawing.Pen(System.Drawing.Color.Red)
            Dim DSS As MODgraphs.DataSeriesSettings
            Dim pBrush As New System.Drawing.SolidBrush(System.Drawing.Color.White)
            DSS.AutoLine = False
            DSS.MarkStyle = 1
            DSS.MyPen = New System.Drawing.Pen(System.Drawing.Color.DarkGray)
            DSS.MyPen.Width = 2
            DSS.UseBackColor = True
            DSS.BackColor = System.Drawing.Color.White
            DSS.ForeColor = System.Drawing.Color.DarkGray
            ' Model to screen: X grows right from MyI.Left and Z is flipped from MyI.Top, e.g. Xo
            ' = 50, SCLX = 10, X = 4, Left = 1 give xG = 80; Zo = 20, Top = 0, Z = -5, SCLY = 10
            ' give zG = 70.
            xG = Xo + SCLX * (P.X - MyI.Left)
            zG = Zo + (MyI.Top - P.Z) * SCLY
            TEXT = CStr(Math.Round(P.M(MyN), 3)) & " " & MyI.UnitM & "/" & MyI.UnitL
            If P.IsActive(MyN) = False Then
                col = System.Drawing.Color.LightGray
                p1.Color = System.Drawing.Color.LightGray
                TEXT = " "
            Else
                col = System.Drawing.Color.Red
                p1.Color = System.Drawing.Color.Red
                DSS.ForeColor = System.Drawing.Color.Red
            End If

            Dim xG1 As Integer = CInt(xG)
            Dim zG1 As Integer = CInt(zG)
            ' Offsets by 3 so the 6-pixel circle is centred on the load point.
            X1 = CSng(xG - 3)
            Z1 = CSng(zG - 3)

            g.FillEllipse(pBrush, X1, Z1, 6, 6)
            g.DrawEllipse(p1, X1, Z1, 6, 6)

            ' Short horizontal tick of 20 pixels to the right of the point, in the same colour as
            ' the circle.
            g.DrawLine(p1, xG1, zG1, xG1 + 20, zG1)

            If Me.M(MyN) >= 0 Then


                Call DrawLeaderAngle(g, xG, zG, 0, -Math.PI / 4, 2, 10, 2 * 10, TEXT, col, MyF)
            Else
                Call DrawLeaderAngle(g, xG, zG, 0, Math.PI / 4, 2, 10, 2 * 10, TEXT, col, MyF)
            End If
            ' The pens and brush created above are disposed here; the Graphics object belongs to
            ' the caller.
            p1.Dispose()
            pBrush.Dispose()
            DSS.MyPen.Dispose()
        End Sub
        ''' <summary>
        ''' Replaces M2 with a new instance and copies the three stage arrays element by element
        ''' plus name, wall index, IsPerm, Z and Type; X is not copied.
        ''' </summary>
        Public Sub Copy(ByRef M2 As MOD_MomentLoads.MomentLoad)
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            Dim i As Integer
            M2 = New MOD_MomentLoads.MomentLoad
            ReDim M2.IsActive(nST)
            ReDim M2.IsFavorable(nST)
            ReDim M2.M(nST)
            For i = 0 To nST
                M2.IsActive(i) = Me.IsActive(i)
                M2.IsFavorable(i) = Me.IsFavorable(i)
                M2.M(i) = Me.M(i)
            Next i
            M2.name = Me.name
            M2.WallIndex = Me.WallIndex
            M2.IsPerm = Me.IsPerm
            M2.Z = Me.Z
            M2.Type = Me.Type
        End Sub
        ''' <summary>
        ''' Clears M2 and fills it with independent copies of each load in M1, in the same order.
        ''' </summary>
        Public Shared Sub Copy(ByRef M1 As List(Of MOD_MomentLoads.MomentLoad), ByRef M2 As List(Of MOD_MomentLoads.MomentLoad))
            Dim U As MOD_MomentLoads.MomentLoad
            M2.Clear()
            For Each U1 As MOD_MomentLoads.MomentLoad In M1
                U = New MOD_MomentLoads.MomentLoad
                U1.Copy(U)
                M2.Add(U)
            Next
        End Sub
        ''' <summary>
        ''' The default name uses the count before adding, since &amp; binds looser than +: with two
        ''' loads already in the list the new one is "New Moment2".
        ''' </summary>
        Public Shared Sub AddMomentLoad(ByRef ML As List(Of MOD_MomentLoads.MomentLoad), ByVal iST As Integer, ByRef Windex As Integer, ByRef MyZ As Double, ByRef MyW As MOD_WallResults.WallInstance, ByVal nST As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'adds a new moment load to the collection of moment loads
            Dim nMe As Integer = ML.Count - 1
            ML.Add(New MomentLoad("New Moment" & nMe + 1, iST, nST, Windex, MyZ, MyW, P3))

        End Sub
        ''' <summary>
        ''' An out-of-range index is swallowed and the list stays as it was.
        ''' </summary>
        Public Shared Sub DeleteMomentLoad(ByRef ML As List(Of MomentLoad), ByVal Index As Integer)
            'deletes a moment load from the collection of moment loads
            Try
                ML.RemoveAt(Index)
            Catch ex As Exception

            End Try
        End Sub
        Public Function ToString(ByVal DIV As String, ByVal MyVER As Double) As String
            'makes a string with all the information of the moment load 

            Dim tempStr As String
            Dim nST, i As Integer
            ' Also writes the replacement name back into the load.
            If Me.name = "" Then Me.name = " " & vbNewLine
            Try
                nST = Me.IsActive.GetUpperBound(0)
            Catch ex As Exception
                ' Arrays never sized (Nothing) are written as upper bound -1 with no stage lines.
                nST = -1
            End Try

            tempStr = Me.name & DIV & nST & vbNewLine 'Int 0
            tempStr = tempStr & Me.Z & DIV & Me.X & DIV & Me.WallIndex & DIV & Me.IsPerm & vbNewLine
            If nST >= 0 Then
                For i = 0 To nST
                    tempStr = tempStr & Me.IsActive(i) & DIV & Me.M(i) & DIV & Me.IsFavorable(i) & vbNewLine
                Next i
            End If

            Return tempStr
        End Function
        ''' <summary>
        ''' Parses the layout written by ToString starting at cursor n and leaves n just past the
        ''' last line read. The cursor steps by field length + 1 after DIV and + 2 after vbNewLine,
        ''' so DIV must be one character and lines must end in CR LF.
        ''' </summary>
        Public Sub FromString(ByRef ML As MOD_MomentLoads.MomentLoad, ByRef e As String, ByRef n As Integer, ByRef DIV As String, ByRef MyVER As Double, ByRef nST As Integer)
            'reads the information from the text form
            Dim tempStr As String = ""
            Dim At As Integer
            Dim elem As Integer
            Dim i As Integer
            elem = e.IndexOf(DIV, n)
            tempStr = e.Substring(n, elem - n)
            ML.name = tempStr
            n += tempStr.Length + 1
            elem = e.IndexOf(vbNewLine, n)
            tempStr = e.Substring(n, elem - n)
            ' At is the stage upper bound stored in the text; -1 means no stage lines follow.
            At = CInt(tempStr)
            n += tempStr.Length + 2

            elem = e.IndexOf(DIV, n)
            tempStr = e.Substring(n, elem - n)
            ML.Z = CDbl(tempStr)
            n += tempStr.Length + 1
            elem = e.IndexOf(DIV, n)
            tempStr = e.Substring(n, elem - n)
            ML.X = CDbl(tempStr)
            n += tempStr.Length + 1
            elem = e.IndexOf(DIV, n)
            tempStr = e.Substring(n, elem - n)
            ML.WallIndex = CInt(tempStr)
            n += tempStr.Length + 1
            elem = e.IndexOf(vbNewLine, n)
            tempStr = e.Substring(n, elem - n)
            ML.IsPerm = CBool(tempStr)
            n += tempStr.Length + 2

            If At >= 0 Then
                ReDim ML.M(At)
                ReDim ML.IsActive(At)
                ReDim ML.IsFavorable(At)
                For i = 0 To At
                    elem = e.IndexOf(DIV, n)
                    tempStr = e.Substring(n, elem - n)
                    ML.IsActive(i) = CBool(tempStr)
                    n += tempStr.Length + 1
                    elem = e.IndexOf(DIV, n)
                    tempStr = e.Substring(n, elem - n)
                    ML.M(i) = CDbl(tempStr)
                    n += tempStr.Length + 1
                    elem = e.IndexOf(vbNewLine, n)
                    tempStr = e.Substring(n, elem - n)
                    ML.IsFavorable(i) = CBool(tempStr)
                    n += tempStr.Length + 2
                Next i
            Else
                ' With no stored stages the arrays are sized from the caller's nST and left at
                ' default values.
                ReDim ML.M(nST)
                ReDim ML.IsActive(nST)
                ReDim ML.IsFavorable(nST)
            End If

        End Sub
        ''' <summary>
        ''' Any exception while drawing stops the remaining loads from being drawn and is swallowed.
        ''' </summary>
        Public Sub DrawAll(ByRef g As System.Drawing.Graphics, ByRef P As List(Of MOD_MomentLoads.MomentLoad), ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Double, ByRef Zo As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCLP As Double, ByRef MyF As System.Drawing.Font)
            Try
                For t As Integer = 0 To P.Count - 1
                    P(t).Draw(g, P(t), MyN, MyG.ScaleX, MyG.ScaleY, Xo, Zo, MyI, SCLP, MyF)
                Next t
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Returns the factored moment for stage MyN and writes an echo text to tempEcho. For an
        ''' inactive stage it returns 0 and leaves tempEcho unchanged. Example: M = 10 and factor
        ''' 1.35 give 13.5; with the global multiplier on and F_DriveEarth = 1.35 the factor becomes
        ''' 1 and the result is 10.
        ''' </summary>
        Public Function FindMoment(ByRef MyN As Integer, ByRef tempCase As MOD_SoilCodes.SoilCodeCase, ByRef tempEcho As String, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim TEMPSTR As String
            Dim MyLF As Double = 1.0#
            Dim Myforce As Double
            If Me.IsActive(MyN) = True Then
                Myforce = Me.M(MyN)
                ' IsPerm = False selects the F_LV factors and IsPerm = True the F_LP factors;
                ' ReturnLoadFactor makes the same choice.
                If Me.IsPerm = False Then
                    TEMPSTR = "* Moment Load " & Me.name & " M= " & Me.M(MyN) & " " & MyI.UnitM & "/" & MyI.UnitL & " is permanent "
                    If Me.IsFavorable(MyN) = True Then
                        TEMPSTR = TEMPSTR & " favorable "
                        MyLF = tempCase.F_LVfavor
                    Else
                        TEMPSTR = TEMPSTR & " unfavorable "
                        MyLF = tempCase.F_LV

                    End If

                Else
                    TEMPSTR = "* Moment Load " & Me.name & " M= " & Me.M(MyN) & " " & MyI.UnitM & "/" & MyI.UnitL & " is temporary "
                    If Me.IsFavorable(MyN) = True Then
                        TEMPSTR = TEMPSTR & " favorable "
                        MyLF = tempCase.F_LPfavor
                    Else
                        TEMPSTR = TEMPSTR & " unfavorable "
                        MyLF = tempCase.F_LP

                    End If
                End If
                TEMPSTR = TEMPSTR & ", load factor= " & CStr(MyLF) & vbNewLine
                ' Dividing by F_DriveEarth keeps the moment in a scale where the global multiplier
                ' is applied later as a whole.
                If tempCase.UseGlobalMultiplierInParatie = True Then
                    TEMPSTR = TEMPSTR & "* moment load standardized by " & CStr(tempCase.F_DriveEarth) & vbNewLine
                    MyLF = MyLF / tempCase.F_DriveEarth
                End If
                tempEcho = TEMPSTR
                Myforce = Myforce * MyLF
            End If
            Return Myforce
        End Function
        ''' <summary>
        ''' Same factor choice as FindMoment, but the active flag is not checked and the division by
        ''' F_DriveEarth depends on the UseStandardFactor argument instead of the case setting.
        ''' </summary>
        Public Function ReturnLoadFactor(ByRef MyN As Integer, ByRef tempCase As MOD_SoilCodes.SoilCodeCase, ByVal UseStandardFactor As Boolean)
            Dim MyLF As Double = 1.0#

            If Me.IsPerm = False Then
                If Me.IsFavorable(MyN) = True Then
                    MyLF = tempCase.F_LVfavor
                Else
                    MyLF = tempCase.F_LV

                End If

            Else
                If Me.IsFavorable(MyN) = True Then
                    MyLF = tempCase.F_LPfavor
                Else
                    MyLF = tempCase.F_LP
                End If
            End If

            If UseStandardFactor = True Then
                MyLF = MyLF / tempCase.F_DriveEarth
            End If


            Return MyLF
        End Function
        ''' <summary>
        ''' Builds the echo text from FindMoment followed by one command line giving the wall name
        ''' from WEnames at WallIndex, the depth Z, the literal 2 and the factored moment.
        ''' </summary>
        Public Function Return_ParatieString(ByRef MyN As Integer, ByRef WEnames() As String, ByRef tempCase As MOD_SoilCodes.SoilCodeCase, ByRef MyI As MODprojectInfo.ProjectInformation) As String
            Dim TEMPSTR As String
            If Me.IsActive(MyN) = True Then

                Dim TEMP1 As Double = FindMoment(MyN, tempCase, TEMPSTR, MyI)
                Dim tempstr1 As String = "load step " & WEnames(Me.WallIndex) & " " & Me.Z & " 2 " & TEMP1 & vbNewLine
                TEMPSTR = TEMPSTR & tempstr1
            End If
            ' For an inactive stage TEMPSTR stays Nothing, which VB compares as equal to "", so no
            ' Return runs and the function yields Nothing.
            If TEMPSTR <> "" Then Return TEMPSTR
        End Function
        ''' <summary>
        ''' Shifts the position only; the stage values are left unchanged.
        ''' </summary>
        Public Sub Move(ByVal DX As Double, ByVal DZ As Double)
            'moves an instance of momentload of Type (kind Of force) from the collection of lines
            Me.X += DX
            Me.Z += DZ
        End Sub
        ''' <summary>
        ''' Scales positions by the length factor U.L and every stage moment by U.F; when DoRound is
        ''' set, positions are rounded to U.rL digits and moments to U.rM digits.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Dim i As Integer
            Me.X *= U.L
            Me.Z *= U.L
            For i = 0 To M.GetUpperBound(0)
                Me.M(i) *= U.F
            Next i
            If DoRound = True Then
                Me.X = Math.Round(Me.X, U.rL)
                Me.Z = Math.Round(Me.Z, U.rL)
                For i = 0 To M.GetUpperBound(0)
                    Me.M(i) = Math.Round(Me.M(i), U.rM)
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Recomputes X from the staged wall at WallIndex as its centre line and, for an inclined
        ''' wall, adds (Top - Z) * tan(BetaWall in degrees): Top = 0, Z = -4 and BetaWall = 5 add
        ''' about 0.35. Errors such as a bad WallIndex are swallowed and X keeps its last value.
        ''' </summary>
        Public Sub ExamineXposition(ByRef DS As MOD_DesignSection.DesignSection)
            Try
                Me.X = DS.Staging(Me.WallIndex).MyWall.X + DS.Staging(Me.WallIndex).MyWall.W / 2
                If DS.Staging(Me.WallIndex).MyWall.WallIsInclined = True Then
                    Me.X += (DS.Staging(Me.WallIndex).MyWall.Top - Me.Z) * Math.Tan(DS.Staging(Me.WallIndex).MyWall.BetaWall * Math.PI / 180)
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' The element names written here are the ones ReadXML matches on; DetectPath is not
        ''' written.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("MomentLoad")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("name", Me.name)
            w.WriteElementString("X", Me.X)
            Call WriteBooleanArrayToXM(w, "IsActive", Me.IsActive, "all")
            w.WriteElementString("Z", Me.Z)
            Call WriteDoubleArrayToXM(w, "M", Me.M, "all")
            w.WriteElementString("Type", Me.Type)
            w.WriteElementString("WallIndex", Me.WallIndex)
            w.WriteElementString("IsPerm", Me.IsPerm)
            Call WriteBooleanArrayToXM(w, "IsFavorable", Me.IsFavorable, "all")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Wraps the loads in a GENNAME element and gives each child a 0-based ID in list order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of MomentLoad), ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            For Each MyItem As MomentLoad In L
                i += 1
                MyItem.WriteToXML(w, CStr(i))
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child elements by name, so their order does not matter and unknown elements are
        ''' ignored; fields with no element keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "name"
                        Me.name = node.InnerText
                    Case "X"
                        Me.X = CDbl(node.InnerText)
                    Case "IsActive"
                        Call ReadBooleanArrayFromXML(node, Me.IsActive)
                    Case "Z"
                        Me.Z = CDbl(node.InnerText)
                    Case "M"
                        Call ReadDoubleArrayFromXML(node, Me.M)
                    Case "WallIndex"
                        Me.WallIndex = CInt(node.InnerText)
                    Case "IsPerm"
                        Me.IsPerm = CBool(node.InnerText)
                    Case "IsFavorable"
                        Call ReadBooleanArrayFromXML(node, Me.IsFavorable)
                    Case "Type"
                        Me.Type = CInt(node.InnerText)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Clears L first, then adds one new load for each MomentLoad child node and skips other
        ''' nodes.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of MomentLoad))
            Dim MyItem As MomentLoad
            L.Clear()
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "MomentLoad"
                        MyItem = New MomentLoad
                        MyItem.ReadXML(node.ChildNodes)
                        L.Add(MyItem)
                End Select
            Next
        End Sub
    End Class


End Module
