' Builds text blocks for the job input file of an external nonlinear wall-analysis engine, and
' holds the module-wide settings and run state for that engine. The wall, soil and layer writers
' each return a string that the caller appends to the job file. The two soil writers pick the
' driving side of a wall in one of three ways: from the user setting through the driving-side
' function, from a forced value, or by comparing ground surfaces and water levels stage by stage.
' They return that side through a ByRef argument so later blocks can reuse it. A separate routine
' computes stepped-wall impact stresses for every stage, and another deletes one job's working
' files from the temporary folder.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Partial Module MOD_NL
    'The user has the option to specify the folder of Paratie (legacy), so
    'that Paratie is not always assumed to be installed in the C: drive.

    'Current DeepEX (April 1, 2020) is expecting Paratie6 version in the location below:
    Public PARATIE_FileLocation As String = "C:\Program Files\CeAS\Paratie6.2\wgen.exe"
    ''' <summary>
    ''' Points to the same install folder as the executable path above, kept with a trailing
    ''' separator.
    ''' </summary>
    Public PARATIE_FOLDER_LEG As String = "C:\Program Files\CeAS\Paratie6.2\"

    ''' <summary>
    ''' Fills per-stage arrays that describe how one of the section's two walls loads the other at a
    ''' stepped wall. Staging(0) and Staging(1) must both exist. For each stage, the impact factor
    ''' decides which wall imposes stresses, and the matching stress routine fills that stage's
    ''' entries. Stages with a zero factor keep indices of -1, UseIB False and zero outputs.
    ''' </summary>
    Public Sub CalculateImpactStressesForPARATIE(ByRef DS As DesignSection,
                                                 ByRef ImpactWindex1 As Integer(),
                                                 ByRef Ztop As Double(),
                                                 ByRef Zbot As Double(),
                                                 ByRef Pbot As Double(),
                                                 ByRef UseIB As Boolean(),
                                                 ByRef LoadWindex1 As Integer(),
                                                 ByRef qBase As Double(),
                                                 ByRef xBase As Double(),
                                                 ByRef ImpactF As Double(),
                                                 ByRef tempECHO As String,
                                                 ByRef MySpaceS As String)
        Dim Ns As Integer = DS.GetNumberOfStages
        ' ReDim(Ns) gives indices 0..Ns, which is Ns+1 slots, matching the loop's 0 To
        ' GetNumberOfStages. For example, Ns=3 gives 4 entries.
        ReDim ImpactWindex1(Ns)
        ReDim LoadWindex1(Ns)
        ReDim Ztop(Ns)
        ReDim Zbot(Ns)
        ReDim Pbot(Ns)
        ReDim UseIB(Ns)
        ReDim qBase(Ns)
        ReDim xBase(Ns)
        ReDim ImpactF(Ns)
        Dim IsImpactWall As Boolean
        Dim myImpactWallS As String
        Dim MyXMLres As New MyXML_Result

        For i = 0 To DS.GetNumberOfStages
            ' -1 in both index arrays marks a stage with no wall-to-wall interaction.
            ImpactWindex1(i) = -1
            LoadWindex1(i) = -1
            ImpactF(i) = 0.0#
            ' Reset on every stage so the previous stage's flag and text do not carry into this
            ' stage's checks.
            IsImpactWall = True
            myImpactWallS = ""
            ImpactF(i) = DeepCalculatorSimple.SteppedWalls_ImpactFactor(i, DS.Staging(0).MyWall, DS.Staging(1).MyWall, DS.Staging(0).S(i), DS.Staging(1).S(i), IsImpactWall, myImpactWallS, MySpaceS & vbTab, True, MyXMLres, DS.ProjectInfo)
            ' Wall 0 is the impacting wall (index 0) and wall 1 the loaded wall (index 1). Only
            ' this branch writes the stepped-wall note into the echo text.
            If IsImpactWall = True And ImpactF(i) > 0 Then
                tempECHO = tempECHO & vbNewLine & MySpaceS & "* Stage " & CStr(i) & ", stepped wall conditions encountered." & vbNewLine
                tempECHO = tempECHO & myImpactWallS
                ImpactWindex1(i) = 0
                LoadWindex1(i) = 1
                ' The loaded wall's springs are flagged for recalculation. The impacting wall's
                ' excavation index is refreshed before its stresses are transferred.
                DS.Staging(1).S(i).SpringIsCalculated = False
                DS.Staging(0).Wres.RES.iExc(i) = Find_iExc(DS.Staging(0).Wres, DS.Staging(0).S(i))
                DeepCalculatorSimple.SetImpactStresses_MyWToW2(i, DS.Staging(0).Wres, DS.Staging(1).Wres, DS.Staging(0).S(i), -1, ImpactF(i), Ztop(i), Zbot(i), Pbot(i), qBase(i), xBase(i), DS.Staging(0).MyWall, DS.Staging(1).S(i))
                UseIB(i) = True
            End If
            ' Mirror case: wall 1 impacts and wall 0 is loaded, so every wall and stage argument
            ' is swapped relative to the branch above.
            If IsImpactWall = False And ImpactF(i) > 0 Then
                DS.Staging(0).S(i).SpringIsCalculated = False
                ImpactWindex1(i) = 1
                LoadWindex1(i) = 0
                DS.Staging(1).Wres.RES.iExc(i) = Find_iExc(DS.Staging(1).Wres, DS.Staging(1).S(i))
                DeepCalculatorSimple.SetImpactStresses_MyWToW2(i, DS.Staging(1).Wres, DS.Staging(0).Wres, DS.Staging(1).S(i), -1, ImpactF(i), Ztop(i), Zbot(i), Pbot(i), qBase(i), xBase(i), DS.Staging(1).MyWall, DS.Staging(0).S(i))
                UseIB(i) = True
            End If
        Next

    End Sub

    Public PARATIE_FOLDER_NLP As String

    Public PARATIE_FOLDER_DX As String

    Public PARATIE_TemporaryDirectory As String

    ''' <summary>
    ''' Deletes every file the engine produces for one job name. The folder string is concatenated
    ''' directly with the name, so it must already end with a path separator.
    ''' </summary>
    Public Sub PAR_DeleteAnalysisFiles(ByVal ParatieTempFDIR As String, ByRef MyJobName As String, Optional ByVal DeleteRESXML As Boolean = True)
        ' Each deletion has its own empty handler, so a missing or locked file does not stop the
        ' remaining deletions.
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".d")
        Catch ex As Exception
        End Try
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".D51")
        Catch ex As Exception
        End Try
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".INP")
        Catch ex As Exception
        End Try
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".OUT")
        Catch ex As Exception
        End Try
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".DTB")
        Catch ex As Exception
        End Try
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".JOU")
        Catch ex As Exception
        End Try
        Try
            My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".XYE")
        Catch ex As Exception
        End Try
        ' The results XML is kept when the caller passes False, for example when results still
        ' have to be read after cleanup.
        If DeleteRESXML = True Then
            Try
                My.Computer.FileSystem.DeleteFile(ParatieTempFDIR & MyJobName & ".results.xml")
            Catch ex As Exception
            End Try
        End If
    End Sub
    Public UseFullFileRead As Boolean

    Public PARATIE_DES As String = "parDS"

    Public AskSimplifiedAgainB As Boolean = True

    Public HaveAskedSimplifiedB As Boolean = False


    'This variable is to override the default to show the Paratie panel in the debug version.
    'Used to simulate the release version in the Debug version.
    'Debug will show all panels for developer.
    Public HideParatiePanel As Boolean = False
    ''' <summary>
    ''' Shared run state, readable by any caller of the module. The section index starts at -1,
    ''' outside any stage or section index.
    ''' </summary>
    Public NLengineIsRunning As Boolean = False
    Public NLdesignSectionRunning As Integer = -1
    Public NL_ENGINE_PREFERENCE As Integer = 0
    Public Show_SpringFiles As Boolean = False

    ''' <summary>
    ''' Returns -1 for the left side or 1 for the right side when the user has chosen the driving
    ''' side. In every other case, including wall indices other than 0 or 1 and problem types
    ''' outside 0..3, DR_Side is returned unchanged.
    ''' </summary>
    Public Function PARATIE_DrivingSide(ByRef nWindex As Integer, ByRef DS As DesignSection, ByVal DR_Side As Integer) As Integer

        'RETURN DR_Side if nothing has been found.
        'RETURN -1 for left side, 1 for right side.

        Dim R As Integer = DR_Side

        ' Lookup by wall index and problem type. Wall 0: types 0 and 3 give -1, types 1 and 2 give
        ' 1. Wall 1: types 0 and 2 give 1, types 1 and 3 give -1. Example: nWindex=1 with
        ' ProblemType=2 returns 1.
        If DS.UserDrivingSide = True Then
            Select Case nWindex
                Case 0
                    Select Case DS.ProblemType
                        Case 0
                            R = -1
                        Case 1
                            R = 1
                        Case 2
                            R = 1
                        Case 3
                            R = -1
                        Case Else
                        'Nothing to do. Problem type is not defined.
                    End Select
                Case 1
                    Select Case DS.ProblemType
                        Case 0
                            R = 1
                        Case 1
                            R = -1
                        Case 2
                            R = 1
                        Case 3
                            R = -1
                        Case Else
                        'Nothing to do. Problem type is not defined.
                    End Select
                Case Else
                    'Nothing happens. N=2 not defined.
            End Select
        End If

        Return R

    End Function


    ''' <summary>
    ''' Builds one "wall name x bottom top side" line. The side written is the negated DR_Side, and
    ''' DR_Side=0 falls back to 1. Example: DR_Side=-1 writes 1.
    ''' </summary>
    Public Function PAR_ADD_WALLgeneral(ByRef MyW As WallInstance, ByRef nW As Integer, ByVal Wname As String, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef XwallAxisym As Double) As String
        Dim R_Number As String = ""
        Dim MyTopW, MyBotW As Double
        Dim TopE, BotE As Double
        Dim NoSoil As Boolean = False
        Dim DrivingSide As Integer = 1
        If DR_Side <> 0 Then
            DrivingSide = -DR_Side
        End If
        MyTopW = MyW.Top
        MyBotW = MyW.Top - MyW.L
        ' The extent is widened to cover the section's wall elements only when both elevation
        ' lookups succeed. If either one throws, the bare wall top and top minus length are used.
        Try
            Dim nWE As Integer = DS.WallElements.Count - 1
            TopE = DS.WallElements(0).WallElementsTopEL(MyW, DS.WallElements, nW)
            TopE = Math.Max(MyTopW, TopE)
            BotE = DS.WallElements(0).WallElementsBotEL(MyW, DS.WallElements, nW)

            ' The flag is set True only after both element lookups have returned.
            NoSoil = True
        Catch ex As Exception
            TopE = MyTopW
            NoSoil = False
        End Try
        If NoSoil = True Then
            MyTopW = Math.Max(MyTopW, TopE)
            MyBotW = Math.Min(MyBotW, BotE)
        End If
        ' The x position is rounded to 2 decimals, or to 1 when UnitSystem=1. Axisymmetric shapes
        ' use the supplied radius at 3 decimals instead. Top and bottom elevations are written
        ' unrounded.
        Dim roundCONST As Integer = 2
        If DS.ProjectInfo.UnitSystem = 1 Then roundCONST = 1

        If DS.ShapeType <> FoundationShape.Axisymmetric Then
            R_Number &= "wall " & Wname & " " & Math.Round(MyW.X, roundCONST) & " " & MyBotW & " " & MyTopW & " " & DrivingSide & vbNewLine
        Else
            roundCONST = 3
            R_Number &= "wall " & Wname & " " & Math.Round(XwallAxisym, roundCONST) & " " & MyBotW & " " & MyTopW & " " & DrivingSide & vbNewLine
        End If
        Return R_Number
    End Function

    ''' <summary>
    ''' Computes the same widened top and bottom as the wall-line writer above, but for the wall at
    ''' Staging(nW), and returns them through ByRef arguments. The two routines must stay in step so
    ''' the soil and wall extents agree.
    ''' </summary>
    Public Sub PAR_RET_WALLgeneral(ByRef nW As Integer, ByRef DS As DesignSection, ByRef MyWallTop As Double, ByRef MyWallBot As Double)
        Dim MyTopW, MyBotW As Double
        Dim TopE, BotE As Double
        Dim NoSoil As Boolean = False
        MyTopW = DS.Staging(nW).MyWall.Top
        MyBotW = DS.Staging(nW).MyWall.Top - DS.Staging(nW).MyWall.L

        Try
            Dim nWE As Integer = DS.WallElements.Count - 1
            TopE = DS.WallElements(0).WallElementsTopEL(DS.Staging(nW).MyWall, DS.WallElements, nW)
            TopE = Math.Max(MyTopW, TopE)
            BotE = DS.WallElements(0).WallElementsBotEL(DS.Staging(nW).MyWall, DS.WallElements, nW)
            NoSoil = True
        Catch ex As Exception
            TopE = MyTopW
            NoSoil = False
        End Try
        If NoSoil = True Then
            MyTopW = Math.Max(MyTopW, TopE)
            MyBotW = Math.Min(MyBotW, BotE)
        End If
        MyWallTop = MyTopW
        MyWallBot = MyBotW

    End Sub

    ''' <summary>
    ''' Writes the left and right soil lines for one wall and returns the chosen driving side in
    ''' DR_SideParatie: -1 for left, 1 for right. The final load codes depend only on tempBoolean,
    ''' which is True when the left side drives.
    ''' </summary>
    Public Function PAR_ADD_SOILgeneral(ByRef ST As List(Of Stage),
                                         ByRef MyBottom As Double,
                                         ByRef MyTop As Double,
                                         ByVal Wname As String,
                                         ByRef nW As Integer,
                                         ByVal snL As String,
                                         ByVal snR As String,
                                         ByRef DR_SideParatie As Integer, Optional ByRef DS As DesignSection = Nothing, Optional ByRef ForceDR_Side As Boolean = False) As String
        Dim R_Number As String = ""

        Dim tempBoolean As Boolean
        Dim I, LastElem, MyElem As Integer
        Dim timpL, timpR As Double
        Dim LoadCount As Integer
        Dim DrivingSide As Integer = 0
        Dim SideFound As Boolean = False
        LastElem = ST.Count - 1

        ' A user-chosen side comes from the driving-side function. A forced side reuses the
        ' incoming DR_SideParatie. Either way a negative value means the left side drives.
        If DS IsNot Nothing AndAlso DS.UserDrivingSide = True Then
            DrivingSide = PARATIE_DrivingSide(nW, DS, DR_SideParatie)
            DR_SideParatie = DrivingSide
            If DrivingSide < 0 Then
                tempBoolean = True
            Else
                tempBoolean = False
            End If
        ElseIf ForceDR_Side = True Then
            DrivingSide = DR_SideParatie
            If DrivingSide < 0 Then
                tempBoolean = True
            Else
                tempBoolean = False
            End If
        Else
            'If you simply tell Paratie about surcharge on the soil
            'to the left of the wall or on the soil to the right
            'of the wall, then Paratie will assume that the surcharge
            'is on the left if NOT the right.

            For I = 0 To ST.Count - 1 'Stop when you find the first case statement assuming no transition

                ' The left surface is taken from the last node of SurfaceL and the right from the
                ' first node of SurfaceR, that is, the two nodes nearest the wall.
                MyElem = ST(I).SurfaceL.GetUpperBound(0)
                timpL = ST(I).SurfaceL(MyElem).Y 'Note: MyElem is the Node of the surface level.
                timpR = ST(I).SurfaceR(0).Y
                ' On a level stage that is not the last, the higher of the water level Z and Zexc
                ' marks the driving side. It counts only if it sits above the active wall bottom;
                ' otherwise the scan moves on. This branch reads DS.Water, so callers that reach
                ' it must pass DS.
                If timpL = timpR And I < LastElem Then
                    If DS.Water(nW, I).Z > DS.Water(nW, I).Zexc Then
                        If DS.Water(nW, I).Z <= ST(I).WallBottomActive Then
                            'Go to next soil layer
                        Else
                            tempBoolean = True
                            SideFound = True
                            Exit For
                        End If
                    ElseIf DS.Water(nW, I).Z < DS.Water(nW, I).Zexc Then
                        If DS.Water(nW, I).Zexc <= ST(I).WallBottomActive Then
                            'Go to next soil layer
                        Else
                            tempBoolean = False
                            SideFound = True
                            Exit For
                        End If
                    End If
                End If

                ' A level last stage ends the scan undecided, except when there is only one stage.
                ' That single level stage is marked found with tempBoolean still False, so the
                ' right side drives.
                If timpL = timpR And I = LastElem Then
                    LastElem = ST.Count - 1
                    If LastElem <= 0 Then
                        SideFound = True
                        Exit For
                    End If
                    Exit For
                ElseIf timpL > timpR Then
                    tempBoolean = True
                    SideFound = True
                    Exit For
                ElseIf timpL < timpR Then
                    tempBoolean = False
                    SideFound = True
                    Exit For
                End If
            Next

            ' Fallback when no stage decided. The last stage is re-read, and a level surface there
            ' makes the left side drive. So several level stages with no deciding water difference
            ' give left.
            If SideFound = False Then
                MyElem = ST(LastElem).SurfaceL.GetUpperBound(0)
                timpL = ST(LastElem).SurfaceL(MyElem).Y
                timpR = ST(LastElem).SurfaceR(0).Y
                If timpL = timpR Then
                    tempBoolean = True
                ElseIf timpL > timpR Then
                    'CASE 1: SURFACE L > SURFACE R
                    tempBoolean = True
                ElseIf timpL < timpR Then
                    'CASE 2: SURFACE L < SURFACE R
                    tempBoolean = False
                End If
            End If
        End If

        MyElem = ST(0).SurfaceL.GetUpperBound(0)
        timpL = ST(0).SurfaceL(MyElem).Y

        ' Left-driving gives the left soil load code 1 and the right soil code 2, with
        ' DR_SideParatie=-1. Otherwise the codes are swapped and DR_SideParatie=1. Example: a
        ' single stage with the left surface at 10 and the right at 4 writes "... 1 0" and "... 2
        ' 180".
        If tempBoolean = True Then
            LoadCount = 1 'leftside is IX
            DR_SideParatie = -1
        Else
            LoadCount = 2
            DR_SideParatie = 1
        End If
        R_Number = "soil " & snL & " " & Wname & " " & MyBottom & " " & MyTop & " " & LoadCount & " 0" & vbNewLine
        If tempBoolean = True Then 'leftside is IX
            LoadCount = 2
        Else
            LoadCount = 1
        End If
        R_Number = R_Number & "soil " & snR & " " & Wname & " " & MyBottom & " " & MyTop & " " & LoadCount & " 180" & vbNewLine
        Return R_Number

    End Function


    ''' <summary>
    ''' Variant of the soil writer above. Water levels come from each stage's own Water, with no
    ''' wall-bottom check. When the last stage is level, the side is taken from the other wall's
    ''' stages in STL.
    ''' </summary>
    Public Function PAR_ADD_SOILgeneral(ByRef ST As List(Of Stage),
                                         ByRef MyBottom As Double,
                                         ByRef MyTop As Double,
                                         ByVal Wname As String,
                                         ByRef nW As Integer,
                                         ByVal snL As String,
                                         ByVal snR As String,
                                         ByRef STL As List(Of Stage),
                                         ByRef GWT As GroundWater, ByRef DR_SideParatie As Integer, Optional ByRef DS As DesignSection = Nothing, Optional ByRef ForceDR_Side As Boolean = False) As String
        'ALTERNATE VERSION OF THE FUNCTION. WHERE THE SOIL ELEMENT IS TAKEN FROM ANOTHER WALL

        Dim R_Number As String = ""

        Dim tempBoolean As Boolean
        Dim I, LastElem, MyElem As Integer
        Dim timpL, timpR As Double
        Dim LoadCount As Integer
        Dim StageBooleanDriving As Integer = 0
        Dim TempBoolean2 As Boolean
        Dim SideFound As Boolean = False

        Dim timpLOther, timpROther As Double
        If DS IsNot Nothing AndAlso DS.UserDrivingSide = True Then
            StageBooleanDriving = PARATIE_DrivingSide(nW, DS, DR_SideParatie)
            DR_SideParatie = StageBooleanDriving

            If StageBooleanDriving < 0 Then
                tempBoolean = True
            Else
                tempBoolean = False
            End If
        ElseIf ForceDR_Side = True Then
            StageBooleanDriving = DR_SideParatie
            If StageBooleanDriving < 0 Then
                tempBoolean = True
            Else
                tempBoolean = False
            End If
        Else

            'FIND THE DRIVING SIDE FROM ANY OF THE TWO STAGES
            LastElem = ST.Count - 1
            For I = 0 To ST.Count - 1 'Stop when you find the first case statement assuming no transition
                MyElem = ST(I).SurfaceL.GetUpperBound(0)
                timpL = ST(I).SurfaceL(MyElem).Y   'Note: MyElem is the Node of the surface level.
                timpR = ST(I).SurfaceR(0).Y
                If timpL = timpR And I < LastElem Then
                    ' On a level stage that is not the last, any difference between Z and Zexc
                    ' decides at once. A higher Z means left-driving and a higher Zexc means
                    ' right-driving.
                    If ST(I).Water.Z > ST(I).Water.Zexc Then
                        tempBoolean = True
                        SideFound = True
                        Exit For
                    ElseIf ST(I).Water.Z < ST(I).Water.Zexc Then
                        tempBoolean = False
                        SideFound = True
                        Exit For
                    End If
                End If
                If timpL = timpR And I = LastElem Then
                    LastElem = ST.Count - 1
                    If LastElem <= 0 Then
                        SideFound = True
                        Exit For
                    End If
                    Exit For
                ElseIf timpL > timpR Then
                    tempBoolean = True
                    SideFound = True
                    Exit For
                ElseIf timpL < timpR Then
                    tempBoolean = False
                    SideFound = True
                    Exit For
                End If
            Next

            If SideFound = False Then
                MyElem = ST(LastElem).SurfaceL.GetUpperBound(0)
                timpL = ST(LastElem).SurfaceL(MyElem).Y
                timpR = ST(LastElem).SurfaceR(0).Y

                ' The scan over STL stops at the first sloped stage and keeps its side. The index
                ' test inside it compares against this wall's stage count, not STL's.
                If timpL = timpR Then 'In case the first stage is only level, loop through the other wall's stages
                    For I = 0 To STL.Count - 1 'Stop when you find the first case statement assuming no transition
                        MyElem = STL(I).SurfaceL.GetUpperBound(0)
                        timpLOther = STL(I).SurfaceL(MyElem).Y   'Note: MyElem is the Node of the surface level.
                        timpROther = STL(I).SurfaceR(0).Y

                        If timpLOther = timpROther And I = LastElem Then
                            LastElem = ST.Count - 1
                            If LastElem <= 0 Then Exit For
                            Exit For
                        ElseIf timpLOther > timpROther Then
                            TempBoolean2 = True
                            Exit For
                        ElseIf timpLOther < timpROther Then
                            TempBoolean2 = False
                            Exit For
                        End If
                    Next


                    ' When no stage of the other wall is sloped, TempBoolean2 keeps its default
                    ' False, so the right side drives.
                    If TempBoolean2 = True Then
                        tempBoolean = True
                    Else
                        tempBoolean = False

                    End If
                ElseIf timpL > timpR Then
                    'CASE 1: SURFACE L > SURFACE R
                    tempBoolean = True
                ElseIf timpL < timpR Then
                    'CASE 2: SURFACE L < SURFACE R
                    tempBoolean = False
                End If
            End If

        End If

        MyElem = ST(0).SurfaceL.GetUpperBound(0)
        timpL = ST(0).SurfaceL(MyElem).Y

        ' The load code mapping matches the first version: left-driving gives codes 1 and 2. Here
        ' DR_SideParatie is set in the second block instead, with -1 for left and 1 for right.
        If tempBoolean = True Then
            LoadCount = 1
        Else
            LoadCount = 2
        End If
        R_Number = "soil " & snL & " " & Wname & " " & MyBottom & " " & MyTop & " " & LoadCount & " 0" & vbNewLine
        If tempBoolean = True Then
            LoadCount = 2
            DR_SideParatie = -1
        Else
            LoadCount = 1
            DR_SideParatie = 1

        End If
        R_Number = R_Number & "soil " & snR & " " & Wname & " " & MyBottom & " " & MyTop & " " & LoadCount & " 180" & vbNewLine

        Return R_Number

    End Function

    ''' <summary>
    ''' Writes one boring as a series of layer blocks. Each block has a header, an Ldata line with
    ''' prefix plus layer number and top elevation, then unit weights, strength, at-rest, elastic
    ''' and permeability lines, closed by Endl. LSi collects the soil type index of each layer.
    ''' </summary>
    Public Function PAR_ADD_LAYERS(ByRef B As Boring, ByRef GW As Double, ByRef SL As List(Of Soil), ByRef TOPlim As Double, ByRef BOTLim As Double, ByVal PREFIX As String, ByRef LSi As Integer(), ByVal MyU As Integer,
                                    ByRef tempCase0 As SoilCodeCase, ByRef useCase0 As Boolean,
                                    ByRef MyI As ProjectInformation,
                                    ByRef ReadjustKoBasedOnFR As Boolean, ByRef OptionIncludeWname As Boolean, ByRef Wname As String, ByRef ST0 As Stage, ByRef MyWi As WallInstance, ByRef DS As DesignSection, ByRef SUPROFS As List(Of SuProfile)) As String
        'Write the high-level part of the job file dealing with soil profile and its properties
        Dim R_Number As String = ""

        Dim tEL1 As Double = B.MyLayers(1).EL

        Dim MyTemp As String = ""
        Dim Llens As Integer = B.Nlayers
        Dim tempEl As Double
        Dim I As Integer
        Dim TTi As Integer

        'Bring in conversions constants
        Dim GammaConversion As Double = 1
        ' Unit weights are divided by GammaConversion. MyU=1 divides by 1000, MyU=2 leaves values
        ' as they are, and any other value multiplies by ConvG. Example: MyU=1 with gd=18000
        ' writes 18. Permeability is never scaled.
        Dim PermeabilityConversion As Double = 1
        If MyU = 1 Then
            GammaConversion = 1000
            PermeabilityConversion = 1
        ElseIf MyU = 2 Then
            GammaConversion = 1
            PermeabilityConversion = 1
        Else
            GammaConversion = 1 / MyI.ConvG
            PermeabilityConversion = 1
        End If

        Dim MySpace As String
        MySpace = "       "
        R_Number = R_Number & "* BORING " & B.Name & vbNewLine
        ' Boring layers are 1-based. Only the first layer's top is raised to at least TOPlim;
        ' later layers keep their own elevations.
        For I = 1 To B.Nlayers
            If I = 1 Then
                tempEl = Math.Max(TOPlim, B.MyLayers(1).EL)
            Else
                tempEl = B.MyLayers(I).EL
            End If

            TTi = B.MyLayers(I).LayerIndx
            R_Number = R_Number & MySpace & "*DATA FOR LAYER: " & I & ", SOIL TYPE= " & TTi & ", " & SL(TTi).Name & vbNewLine
            If OptionIncludeWname = False Then
                R_Number = R_Number & MySpace & MySpace & "Ldata " & PREFIX & I & " " & tempEl & vbNewLine
            Else
                R_Number = R_Number & MySpace & MySpace & "Ldata " & PREFIX & I & " " & tempEl & " " & Wname & vbNewLine
            End If
            ' LSi grows by one per layer, so after the loop it holds Nlayers entries, 0-based,
            ' with entry I-1 belonging to layer I.
            ReDim Preserve LSi(I - 1)
            LSi(I - 1) = TTi

            ' The three weight values are the dry weight, the total weight minus GW, and GW
            ' itself, each converted.
            R_Number = R_Number & MySpace & MySpace & MySpace & "weight " & SL(TTi).gd / GammaConversion & " " & (SL(TTi).gt - GW) / GammaConversion & " " & GW / GammaConversion & vbNewLine
            R_Number = R_Number & MySpace & MySpace & MySpace & PAR_ADD_SOILstrength(SL(TTi), MyU, tempCase0, useCase0, MyI, ST0, MyWi, B, DS, I, SUPROFS)

            Dim TempFr As Double
            Dim TempPhi As Double
            Dim TempKoNC As Double

            ' With a friction factor other than 1, KoNC is rebuilt from the factored angle: FRmod
            ' = atan(tan(FR)/F_Fr) and KoNC = 1 - sin(FRmod). Example: FR=30 and F_Fr=1.25 give
            ' FRmod≈24.79 degrees and KoNC≈0.5807. The comment lines written into the job file
            ' record that derivation.
            If ReadjustKoBasedOnFR = True And (Not tempCase0.F_Fr = 1.0#) Then 'User wants KoNC calculated specifically from FR
                TempPhi = SL(TTi).FR
                TempFr = TempPhi * Math.PI / 180
                TempFr = Math.Atan(Math.Tan(TempFr) / tempCase0.F_Fr)
                TempPhi = TempFr * 180 / Math.PI
                TempKoNC = Math.Round(1 - Math.Sin(TempFr), 4)
                R_Number = R_Number & MySpace & MySpace & MySpace & "* User has selected to recalculate KoNC when the soil friction angle is modified, such as in Eurocode approach" & vbNewLine
                R_Number = R_Number & MySpace & MySpace & MySpace & "* KoNC will be recalculated based on new FRmod = ATAN(tan(" & Math.Round(SL(TTi).FR, 3) & " deg)/" & Math.Round(tempCase0.F_Fr, 3) & ") = " & Math.Round(TempPhi, 3) & "deg" & vbNewLine
                R_Number = R_Number & MySpace & MySpace & MySpace & "* KoNC = (1-Sin(FRmod)) = (1 - sin(" & Math.Round(TempPhi, 3) & ") = " & Math.Round(TempKoNC, 4) & vbNewLine
                R_Number = R_Number & MySpace & MySpace & MySpace & "atrest " & Math.Round(TempKoNC, 5) & " " & SL(TTi).nOCR & "  " & B.MyLayers(I).OCR & vbNewLine
            Else
                ' Without the readjustment, the stored KoNC is written at 6 decimals, followed by
                ' nOCR and the layer's OCR.
                R_Number = R_Number & MySpace & MySpace & MySpace & "atrest " & Math.Round(SL(TTi).KoNC, 6) & " " & SL(TTi).nOCR & "  " & B.MyLayers(I).OCR & vbNewLine
            End If

            ' The elastic line comes back complete with its own line ending, so it is only
            ' indented here before being appended.
            MyTemp = PAR_ADD_SOILelastic(SL(TTi))
            R_Number = R_Number & MySpace & MySpace & MySpace & MyTemp
            R_Number = R_Number & MySpace & MySpace & MySpace & "permeabil " & SL(TTi).Kz / PermeabilityConversion & vbNewLine
            R_Number = R_Number & MySpace & MySpace & "Endl" & vbNewLine
            R_Number = R_Number & vbNewLine
        Next

        Return R_Number

    End Function

End Module
