' Manages one pile support's construction-stage arrays (IsActive, IsPrestressed, Prestress), which
' are resized together so that index F means the same stage in all three. It also copies a whole
' support into another, places helical plates along the inclined shaft, factors the pile self
' weight for design, and fills per-stage summary tables. Plate placement runs in a fixed order:
' pick the anchor definition by Index, raise Lfix to that anchor's minimum, size MyPlates with
' GeneratePlatePositioned, then set each plate's coordinates. Summary tables put one parameter in
' each row and one stage in each column from column 3 on.
Imports System
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Linq
Imports DevExpress.Utils.Extensions

Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms

Partial Module MOD_Helical
    Partial Public Class Helical_Pile


        ''' <summary>
        ''' Copies SP1's geometry, construction settings and stage data into SP2, creating SP2 when
        ''' it is Nothing. An empty SP1.Name is replaced by a single space on the source as well.
        ''' Each Li entry in SP2 is a new Lsection whose fields are copied, and fins are copied
        ''' through PileFinArrangement.CloneList.
        ''' </summary>
        Sub CopySupport(ByRef SP1 As Helical_Pile, ByRef SP2 As Helical_Pile, ByRef CheckMinN As Boolean, CopyStageStatus As Boolean)
            If SP2 Is Nothing Then SP2 = New Helical_Pile
            If SP1.Name = "" Then SP1.Name = " "
            SP2.Name = SP1.Name
            SP2.Angle = SP1.Angle
            SP2.AnglePlan = SP1.AnglePlan
            SP2.AllowTension = SP1.AllowTension
            SP2.EA = SP1.EA
            SP2.EI = SP1.EI
            SP2.IncludeShaftFriction = SP1.IncludeShaftFriction
            SP2.ShaftIsGrouted = SP1.ShaftIsGrouted
            SP2.ShaftGroutDiameter = SP1.ShaftGroutDiameter
            SP2.ShaftGroutLimitLength = SP1.ShaftGroutLimitLength
            SP2.ShaftGrout_Offset = SP1.ShaftGrout_Offset

            SP2.Index = SP1.Index
            SP2.GeneralType = SP1.GeneralType

            SP2.Li.Clear()

            Dim F As Integer
            For F = 1 To SP1.Li.Count
                SP2.Li.Add(New Lsection(3, 0))
                SP2.Li(F - 1).Li = SP1.Li(F - 1).Li
                SP2.Li(F - 1).Lf = SP1.Li(F - 1).Lf
                SP2.Li(F - 1).dL = SP1.Li(F - 1).dL
                SP2.Li(F - 1).NonHelicalIndex = SP1.Li(F - 1).NonHelicalIndex
                SP2.Li(F - 1).IsTampered = SP1.Li(F - 1).IsTampered
                SP2.Li(F - 1).PreviousSection = SP1.Li(F - 1).PreviousSection
            Next F

            SP2.Index = SP1.Index
            SP2.IsPile = SP1.IsPile
            SP2.IsPermanent = SP1.IsPermanent
            SP2.Lfix = SP1.Lfix
            SP2.Lfree = SP1.Lfree
            SP2.LuH = SP1.LuH
            SP2.LuV = SP1.LuV
            SP2.Lexternal = SP1.Lexternal
            SP2.LrcONLY = SP1.LrcONLY

            SP2.S = SP1.S
            SP2.Type = SP1.Type

            SP2.PileInstallMethod = SP1.PileInstallMethod
            SP2.PrecastTypeDriven = SP1.PrecastTypeDriven
            SP2.PileTypeDD = SP1.PileTypeDD
            SP2.UseCustomUnbraced = SP1.UseCustomUnbraced
            SP2.UnbracedMainShaftDoNotUse = SP1.UnbracedMainShaftDoNotUse
            SP2.kUnbraced = SP1.kUnbraced
            SP2.X = SP1.X
            SP2.Z = SP1.Z
            SP2.Y = SP1.Y
            SP2.Rfix = SP1.Rfix

            SP2.UseProtection = SP1.UseProtection
            SP2.ProtectionType = SP1.ProtectionType
            SP2.Tgalvanize = SP1.Tgalvanize

            Dim nOLD As Integer, nNEW As Integer


            ' If SP1.IsActive is Nothing, GetUpperBound throws and the outer Catch skips all stage
            ' copying. nNEW is SP1's stage bound, or with CheckMinN the larger of SP1's and SP2's.
            ' If SP2 has no stage array yet, the inner Catch leaves nNEW at nOLD. Example: SP1
            ' bound 3, SP2 bound 5, CheckMinN True gives nNEW 5; stages 0 to 3 are overwritten and
            ' stages 4 and 5 keep SP2's IsActive and Prestress values.
            Try
                nOLD = SP1.IsActive.GetUpperBound(0)
                nNEW = nOLD
                Try
                    If CheckMinN Then
                        nNEW = Max(SP2.IsActive.GetUpperBound(0), nOLD)
                    End If
                Catch ex As Exception
                End Try


                ReDim Preserve SP2.IsActive(nNEW)
                ' IsPrestressed is reallocated without Preserve, so every entry starts False
                ' unless CopyStageStatus copies it from SP1.
                ReDim SP2.IsPrestressed(nNEW)
                ReDim Preserve SP2.Prestress(nNEW)
                ' Gives SP1's three arrays the same bound, so the copy loop below can read all of
                ' them up to nOLD.
                ReDim Preserve SP1.IsActive(nOLD), SP1.IsPrestressed(nOLD), SP1.Prestress(nOLD)

                If CopyStageStatus Then
                    For F = 0 To nOLD
                        SP2.IsActive(F) = SP1.IsActive(F)
                        SP2.IsPrestressed(F) = SP1.IsPrestressed(F)
                        SP2.Prestress(F) = SP1.Prestress(F)
                    Next F
                End If
            Catch ex As Exception
            End Try

            SP2.PileInstallMethod = SP1.PileInstallMethod
            SP2.PrecastTypeDriven = SP1.PrecastTypeDriven
            SP2.PileDriveConditions = SP1.PileDriveConditions
            SP2.PileTipPlugCondition = SP1.PileTipPlugCondition

            SP2.UseBelledCaisson = SP1.UseBelledCaisson
            SP2.BelledDiam = SP1.BelledDiam
            SP2.BelledHeight = SP1.BelledHeight
            SP2.BelledTbase = SP1.BelledTbase


            SP2.IsNotRedundant = SP1.IsNotRedundant
            SP2.BottomCleanOutMethod = SP1.BottomCleanOutMethod
            SP2.ConcretePlacementMethod = SP1.ConcretePlacementMethod
            SP2.ConstructionCodeMethod = SP1.ConstructionCodeMethod
            SP2.DeepFoundationTypeCode = SP1.DeepFoundationTypeCode
            SP2.DisplacementLocation = SP1.DisplacementLocation
            SP2.DriveSequenceCode = SP1.DriveSequenceCode
            SP2.DriveSequence2Code = SP1.DriveSequence2Code
            SP2.PileTipTreatment = SP1.PileTipTreatment


            SP2.MyFins = PileFinArrangement.CloneList(SP1.MyFins)
        End Sub

        ''' <summary>
        ''' Grows the stage arrays to bound MyN. The new stage takes its active flag from stage
        ''' MyN-1 (stage 0 when MyN is 0) and starts without prestress. Example: MyN 4 sets
        ''' IsActive(4) = IsActive(3).
        ''' </summary>
        Sub AddStage(MyN As Integer)
            Dim SNEW As Integer = Max(0, MyN - 1)
            ReDim Preserve IsActive(MyN), IsPrestressed(MyN), Prestress(MyN)
            IsActive(MyN) = IsActive(SNEW)
            IsPrestressed(MyN) = False
            Prestress(MyN) = 0
        End Sub
        ''' <summary>
        ''' Removes stage MyN, where nST is the current upper bound. Later entries shift down by
        ''' one, then the arrays are cut to nST-1. Example: MyN 1, nST 3 moves stages 2 and 3 into
        ''' slots 1 and 2 and leaves bounds 0 to 2. When MyN is not below nST, only the last entry
        ''' is dropped.
        ''' </summary>
        Sub DeleteStage(MyN As Integer, nST As Integer)
            Dim c As Integer, sN As Integer
            If MyN < nST Then
                For c = MyN To nST - 1
                    sN = c + 1
                    Prestress(c) = Prestress(sN)
                    IsPrestressed(c) = IsPrestressed(sN)
                    IsActive(c) = IsActive(sN)
                Next
                sN = nST - 1
                ReDim Preserve IsActive(sN), IsPrestressed(sN), Prestress(sN)
            Else
                sN = nST - 1
                ReDim Preserve IsActive(sN), IsPrestressed(sN), Prestress(sN)
            End If

        End Sub
        Sub CopyStage(MyN1 As Integer, MyN2 As Integer) 'copy the properties for stage n to m
            ' An index out of range skips that assignment without raising an error, so a bad stage
            ' number leaves the arrays unchanged.
            On Error Resume Next
            Dim m As Integer, n As Integer
            n = MyN1 : m = MyN2
            IsActive(m) = IsActive(n)
            IsPrestressed(m) = IsPrestressed(n)
            Prestress(m) = Prestress(n)
        End Sub
        ''' <summary>
        ''' Index is clamped to the last entry of HEL, so a support whose Index is past the end uses
        ''' the last anchor definition.
        ''' </summary>
        Sub GeneratePlatePositions(OptIncludeExternalRC As Boolean, ByRef HEL() As Helical_Anchor)

            Dim T As Integer = Index

            T = Min(T, HEL.GetUpperBound(0))


            Dim LM As Double = HEL(T).Return_MinFixedLength()
            ' Lfix never drops below the anchor's minimum fixed length. Plates are placed relative
            ' to Lfix + Lfree, so this must happen before placement.
            Lfix = Max(Lfix, LM)


            GeneratePlatePositioned(HEL(T), OptIncludeExternalRC)
            ' Only GeneralType 1 gets plate positions. For any other type, GeneratePlatePositioned
            ' has just set MyPlates to Nothing.
            If GeneralType = 1 Then
                GeneratePlatePositions(HEL(T), OptIncludeExternalRC)
            End If
        End Sub
        ''' <summary>
        ''' Angle is converted to radians for the slope along the pile axis. tCos projects the
        ''' horizontal part of that axis through the plan angle AnglePlan, so X moves by Cos(m)*tCos
        ''' per unit length and Z moves by Sin(m).
        ''' </summary>
        Sub GeneratePlatePositions(ByRef H As Helical_Anchor, OptIncludeExternalRC As Boolean)
            Dim m As Double = Angle * PI / 180

            Dim Xk As Double
            Dim Zk As Double
            Dim Xo As Double
            Dim ZO As Double
            Dim ds As Double
            Dim tCos As Double = Cos(RAD(AnglePlan))
            ' With individually defined plates, the plate count comes from the anchor's plate list
            ' rather than the stored Nhelix.
            If H.UseDifferentPlates Then H.Nhelix = H.myPlates.Count
            If MyPlates Is Nothing Then
                GeneratePlatePositioned(H, OptIncludeExternalRC)
            End If

            Dim addCount As Integer = 0
            ' One extra slot is needed for the virtual plate when external RC is both requested
            ' and present.
            If (OptIncludeExternalRC And H.HasExternalRC) Then addCount = 1

            ' Reallocates MyPlates whenever its upper bound differs from Nhelix + addCount.
            ' Reallocation discards any earlier plate objects.
            If MyPlates.GetUpperBound(0) <> H.Nhelix + addCount Then
                GeneratePlatePositioned(H, OptIncludeExternalRC)
            End If

            'the center of the cylinder

            Xo = X - (Lfix + Lfree) * Cos(m) * tCos
            ZO = Z - (Lfix + Lfree) * Sin(m)

            'first plate
            Dim iH As Integer

            ' The first plate sits InitialOffset along the axis from that start point.
            Xk = Xo + H.InitialOffset * Cos(m) * tCos
            Zk = ZO + H.InitialOffset * Sin(m)
            ds = H.MyPlates(0).S

            Dim ih0 As Integer
            For iH = 1 To H.Nhelix
                If iH < 1 Then GoTo nxt

                ' Individually defined plates are placed by adding up spacings: each plate after
                ' the first moves forward by its own S. Shape comes from the anchor, and size
                ' comes from the matching definition.
                If H.UseDifferentPlates Then
                    ih0 = iH - 1

                    MyPlates(ih0).Shape = H.PlateShape
                    ds = H.MyPlates(ih0).S

                    If iH > 1 Then Xk += ds * Cos(m) * tCos
                    If iH > 1 Then Zk += ds * Sin(m)

                    MyPlates(iH - 1).D = H.MyPlates(ih0).Dh
                    MyPlates(iH - 1).Pitch = H.MyPlates(ih0).Pitch
                    MyPlates(iH - 1).T = H.MyPlates(ih0).Th
                    MyPlates(iH - 1).B = H.MyPlates(ih0).B
                    MyPlates(iH - 1).Bext = H.MyPlates(ih0).Bext
                Else
                    MyPlates(iH - 1).Shape = H.PlateShape
                    ' Uniform plates are placed directly at InitialOffset + ds*(iH-1), with ds
                    ' taken from the first definition. Example: offset 0.5, ds 1 and Angle 90 give
                    ' ZO+0.5, ZO+1.5 and ZO+2.5.
                    Xk = Xo + (ds * (iH - 1) + H.InitialOffset) * Cos(m) * tCos
                    Zk = ZO + (ds * (iH - 1) + H.InitialOffset) * Sin(m)

                    MyPlates(iH - 1).D = H.MyPlates(0).Dh
                    MyPlates(iH - 1).Pitch = H.MyPlates(0).Pitch
                    MyPlates(iH - 1).T = H.MyPlates(0).Th
                    ' ih0 is never assigned in this branch and stays 0, so B and Bext also come
                    ' from the first plate definition.
                    MyPlates(iH - 1).B = H.MyPlates(ih0).B
                    MyPlates(iH - 1).Bext = H.MyPlates(ih0).Bext
                End If
nxt:
                MyPlates(iH - 1).X = Xk
                MyPlates(iH - 1).Z = Zk
            Next
            'Offsets the RC level from the plate

            If H.HasExternalRC And OptIncludeExternalRC Then
                iH = H.Nhelix + 1
                MyPlates(iH - 1).Shape = 0
                Xk = X - Lexternal * Cos(m) * tCos
                Zk = Z - Lexternal * Sin(m)
                MyPlates(iH - 1).D = H.RC.H
                MyPlates(iH - 1).Pitch = 0
                MyPlates(iH - 1).T = 0.001
                MyPlates(iH - 1).B = H.RC.H
                MyPlates(iH - 1).Bext = H.RC.H
                MyPlates(iH - 1).X = Xk
                MyPlates(iH - 1).Z = Zk
                MyPlates(iH - 1).IsVirtualPlate = True
            End If
        End Sub
        ''' <summary>
        ''' Allocates MyPlates with one new HelicPlatePositioned per helix, plus one when external
        ''' RC is requested and present. Non-helical general types get Nothing. Coordinates are
        ''' filled in later by GeneratePlatePositions.
        ''' </summary>
        Sub GeneratePlatePositioned(ByRef HP As Helical_Anchor, OptIncludeExternalRC As Boolean)
            Dim nST As Integer
            Dim N As Integer
            N = HP.Nhelix - 1

            If IsActive Is Nothing Then
                nST = 1
            Else
                nST = IsActive.GetUpperBound(0)
            End If

            If GeneralType = 1 Then
                If OptIncludeExternalRC Then If HP.HasExternalRC Then N += 1
                ReDim MyPlates(N)
                For F As Integer = 0 To N
                    MyPlates(F) = New HelicPlatePositioned
                Next F
            Else
                MyPlates = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Moves only the head coordinates. Plate positions already in MyPlates stay where they are
        ''' until they are regenerated.
        ''' </summary>
        Sub Move(DX As Double, DZ As Double)
            X += DX
            Z += DZ
        End Sub
        ''' <summary>
        ''' Builds a temporary soil code from the design section's user code for stage MyN, then
        ''' passes it to the overload below.
        ''' </summary>
        Function Return_DesignPileWeight(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef LOADTYPE As Integer, ByRef MyXL As MyXML_Result, ByRef FS_SHAFT As Double)
            Dim TCODE As New General_SoilCode
            TCODE.ResetCases(0)
            Dim iUSER As Integer = DS.Return_UserCodeIndex()


            DS.Return_TempUserCode(MyN, iUSER, TCODE)

            Return Return_DesignPileWeight(MyN, DS, LOADTYPE, MyXL, FS_SHAFT, TCODE)
        End Function


        ''' <summary>
        ''' Both factors default to FS_SHAFT. When the stage uses a soil code, case 0 supplies F_LP
        ''' (unfavourable) and F_LPfavor (favourable). AASHTO definitions replace these with the
        ''' dead-load maximum and minimum. Compression (LOADTYPE &gt;= 0) uses the larger factor and
        ''' tension uses the smaller. Example: weight 10, ValMax 1.25, ValMin 0.9 give 12.5 for
        ''' compression and 9 for tension.
        ''' </summary>
        Function Return_DesignPileWeight(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef LOADTYPE As Integer, ByRef MyXL As MyXML_Result, ByRef FS_SHAFT As Double, ByRef tempUserCode As General_SoilCode) As Double
            Dim APILE As Double = Me.PileWeight
            Dim FS As Double = FS_SHAFT
            Dim F_LP As Double = FS_SHAFT
            If DS.Stages(MyN).SoilCode_Use Or DS.Stages(MyN).UseMultipleCodes Then

                FS = tempUserCode.S(0).F_LP
                F_LP = tempUserCode.S(0).F_LPfavor
                If tempUserCode.HasAASHTOdefs Then
                    FS = tempUserCode.S(0).FS_DeadLoad.ValMax
                    F_LP = tempUserCode.S(0).FS_DeadLoad.ValMin
                End If
            End If

            ' Records the unfactored weight in the XML result before it is scaled, so the report
            ' shows both the input and the factored value.
            MyXL.Add_SimpleEqual("PILE", "WEIGHT", Round(Me.PileWeight, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)

            If LOADTYPE >= 0 Then
                APILE *= FS
                MyXL.Add_TwoParameterMultiply("F", "PILE.WEIGHT.DES.COMP", "PILE", "WEIGHT", "FS", "DL.COMP", Round(APILE, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
            Else
                APILE *= F_LP
                MyXL.Add_TwoParameterMultiply("F", "PILE.WEIGHT.DES.TENS", "PILE", "WEIGHT", "FS", "DL.TENSION", Round(APILE, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
            End If
            Return APILE

        End Function

        ''' <summary>
        ''' Maps PileInstallMethod to the codes 0, 1 or 2 used here. Method 2 gives 0, method 4
        ''' gives 2, and methods 1, 3, 5, 6 and -1 give 1. Any other value keeps the default of 1.
        ''' </summary>
        Function ReturnAASHTOpileType() As Integer
            Dim rr As Integer = 1
            Select Case PileInstallMethod
                Case 2
                    rr = 0
                Case 1, 3, 5, 6
                    rr = 1
                Case -1
                    rr = 1
                Case 4
                    rr = 2
            End Select
            Return rr
        End Function


        Function PileSurfaceIntersect(ByRef MyN As Integer, ByRef DS As DesignSection) As System.Drawing.Point
            Dim M As Double
            Dim PT As New System.Drawing.Point
            'ROUTINE to projecect the higher end of pile to the surface
            If Round(Cos(Angle * PI / 180), 3) = 0 Then
                PT.X = X
                PT.Y = Y_SurfaceGeneral(MyN, PT.X, DS)
            Else
                M = Tan(Angle * PI / 180)
                Find_Line_StageIntersection(True, X, Z, M, DS.Stages(MyN), PT.X, PT.Y)
            End If
            Return PT

        End Function

        Sub GenerateSummaryTableAllStages(ByRef S As String(,), ByRef DS As DesignSection, ByRef iH As Integer)
            If DS.PileSupports(iH).IsHelical Then
                GenerateSummaryTableAllStagesHEL(S, DS, iH)
            Else
                GenerateSummaryTableAllStagesNH(S, DS, iH)
            End If

        End Sub
        ''' <summary>
        ''' Row 0 holds stage names, and columns 0 to 2 hold the label parts. Stage F goes in column
        ''' F+3. Four settlement rows (10 to 13) are added only when some stage has a positive
        ''' PYcriteria PallGEO.
        ''' </summary>
        Sub GenerateSummaryTableAllStagesHEL(ByRef S As String(,), ByRef DS As DesignSection, ByRef iH As Integer)

            Dim nSTG As Integer = IsActive.GetUpperBound(0)
            Dim nX As Integer
            Dim rOws As Integer

            Dim WithLateral As Boolean
            Dim uX As Integer

            If Not DS.PileSupports(iH).MyRes.PYcriteria Is Nothing Then
                ' The lateral check loops over this support's MyPile stage bound. The table
                ' columns use this object's own IsActive bound.
                uX = DS.PileSupports(iH).MyPile.IsActive.GetUpperBound(0)
                For nX = 0 To uX
                    If DS.PileSupports(iH).MyRes.PYcriteria(nX).PallGEO > 0 Then
                        WithLateral = True
                        rOws = 4
                        Exit For
                    End If
                Next nX
            End If

            ReDim S(9 + rOws, nSTG + 3)

            S(0, 0) = "Parameter"
            S(0, 1) = "  "
            S(0, 2) = "Stage"
            nX = 1 : S(nX, 0) = "Factored" : S(nX, 1) = "Load" : S(nX, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
            nX = 2 : S(nX, 0) = "Factored" : S(nX, 1) = "Load" : S(nX, 2) = "Tension (" & GeneralInfo().UnitF & ")"
            nX = 3 : S(nX, 0) = "Capacity" : S(nX, 1) = "GEO." : S(nX, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
            nX = 4 : S(nX, 0) = "Capacity" : S(nX, 1) = "GEO." : S(nX, 2) = "Tension (" & GeneralInfo().UnitF & ")"
            nX = 5 : S(nX, 0) = "Capacity" : S(nX, 1) = "Struct." : S(nX, 2) = "(" & GeneralInfo().UnitF & ")"

            nX = 6 : S(nX, 0) = "Comp." : S(nX, 1) = "Cylinder" : S(nX, 2) = "(" & GeneralInfo().UnitF & ")"
            nX = 7 : S(nX, 0) = "Comp." : S(nX, 1) = "Plate" : S(nX, 2) = "(" & GeneralInfo().UnitF & ")"
            nX = 8 : S(nX, 0) = "Tension" : S(nX, 1) = "Cylinder" : S(nX, 2) = "(" & GeneralInfo().UnitF & ")"
            nX = 9 : S(nX, 0) = "Tension" : S(nX, 1) = "Plate" : S(nX, 2) = "(" & GeneralInfo().UnitF & ")"


            If WithLateral Then
                nX = 10 : S(nX, 0) = "Settlement based" : S(nX, 1) = "GEO.Ult" : S(nX, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                nX = 11 : S(nX, 0) = "Settlement at" : S(nX, 1) = "GEO.ult y" : S(nX, 2) = "(" & GeneralInfo().UnitD & ")"
                nX = 12 : S(nX, 0) = "Settlement based" : S(nX, 1) = "GEO.Des" : S(nX, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                nX = 13 : S(nX, 0) = "Settlement at" : S(nX, 1) = "GEO.Des y" : S(nX, 2) = "(" & GeneralInfo().UnitD & ")"
            End If


            For F As Integer = 0 To nSTG
                Dim k As Integer = F + 3
                S(0, k) = DS.Stages(F).Name
                ' Compression shows only the positive part of the load. Tension shows the size of
                ' the negative part. Example: TotalLoadZtension of -12.3 shows 12.3, and a
                ' positive value shows 0.
                nX = 1 : S(nX, k) = Round(Max(DS.PileSupports(iH).MyLoads.TotalLoadZcomp(F), 0), Project3D.GeneralInfo.RoundF)
                nX = 2 : S(nX, k) = Round(Abs(Min(DS.PileSupports(iH).MyLoads.TotalLoadZtension(F), 0)), Project3D.GeneralInfo.RoundF)

                nX = 3 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PallGEO(F), Project3D.GeneralInfo.RoundF)
                nX = 4 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PallGEOtension(F), Project3D.GeneralInfo.RoundF)
                nX = 5 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PallSTR(F), Project3D.GeneralInfo.RoundF)

                nX = 6 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.FXcylinderMethod(F), Project3D.GeneralInfo.RoundF)

                nX = 7 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.FXindividualPlate(F), Project3D.GeneralInfo.RoundF)

                nX = 8 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.FXcylinderMethod_Tension(F), Project3D.GeneralInfo.RoundF)

                nX = 9 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.FXindividualPlateTension(F), Project3D.GeneralInfo.RoundF)


                If WithLateral Then
                    ' Settlement cells are filled only for stages with a positive PultGEO. Other
                    ' stages leave those cells unset.
                    If DS.PileSupports(iH).MyRes.PYcriteria(F).PultGEO > 0 Then
                        nX = 10 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PYcriteria(F).PultGEO, Project3D.GeneralInfo.RoundF)
                        nX = 11 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PYcriteria(F).yUltGEO, Project3D.GeneralInfo.RoundDX)
                        nX = 12 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PYcriteria(F).PallGEO, Project3D.GeneralInfo.RoundF)
                        nX = 13 : S(nX, k) = Round(DS.PileSupports(iH).MyRes.PYcriteria(F).yALLGEO, Project3D.GeneralInfo.RoundDX)
                    End If
                End If
            Next F
        End Sub


        ''' <summary>
        ''' Sends helical supports to the helical ultimate table and all other supports to the
        ''' non-helical ultimate table, as the summary version above does.
        ''' </summary>
        Sub GenerateSummaryTableAllStagesUltimate(ByRef S As String(,), ByRef DS As DesignSection, ByRef iH As Integer)
            If DS.PileSupports(iH).IsHelical Then
                GenerateSummaryTableAllStagesHELUltimate(S, DS, iH)
            Else
                GenerateSummaryTableAllStagesNHUltimate(S, DS, iH)
            End If

        End Sub

    End Class
End Module
