' Saves and restores one waler support's settings as delimited text, and works out the loads it
' passes to its Support for one construction stage. ToString and FromString must handle the fields
' in the same order, and the list helpers wrap the records in a header line, an index count and an
' end-marker line. For an active stage, CalculateSupportLoadsAndMoments first calls SetDimensions
' to get the length, width and radius, some of which come from the DesignSection geometry. It then
' converts the support reaction into an axial force and adds the span bending and eccentricity
' moments. It writes unfactored and factored results into the Support's per-stage arrays, and
' CalculateCapacity later passes the support to a steel, concrete or hydraulic capacity routine.
Imports System.Collections.Generic
Imports System.Math

Partial Module MOD_WaleBeams

    Partial Public Class WaleSupport



        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim str As String
            ' A blank Name is saved back into the object as a single space, so the first field of
            ' the record is never empty.
            If Name = "" Then Name = " "

            ' Writes two lines: Name and Type on the first, and the other eleven fields, split by
            ' DIVS, on the second.
            str = str & Name & DIVS & Type & vbCrLf
            str = str & B & DIVS & BendingType & DIVS & eccMin & DIVS & eccPercent & DIVS
            str = str & L & DIVS & Lv & DIVS & R & DIVS & RadiusType & DIVS
            str = str & SectionIndex & DIVS & StiffModifyConc & DIVS & StiffModifySteel & vbCrLf
            ' Files at version 19.05 or later get a third line holding the hydraulic flag, and
            ' FromString checks the same threshold.
            If MyVER >= 19.05 Then str = str & UseHydraulicWalers & vbCrLf

            Return str
        End Function
        Public Sub FromString(ByRef e1 As String, ByRef D As String, ByRef MyVer As Double, ByRef nST As Integer)

            ' nST is the shared read position, passed ByRef to each GetTextToCharNew call, so the
            ' reads must follow ToString's field order exactly. Each text piece is converted
            ' implicitly to the field's type.
            Name = GetTextToCharNew(e1, nST, D)
            Type = GetTextToCharNew(e1, nST, vbCrLf)
            B = GetTextToCharNew(e1, nST, D)

            BendingType = GetTextToCharNew(e1, nST, D)
            eccMin = GetTextToCharNew(e1, nST, D)
            eccPercent = GetTextToCharNew(e1, nST, D)

            L = GetTextToCharNew(e1, nST, D)
            Lv = GetTextToCharNew(e1, nST, D)
            R = GetTextToCharNew(e1, nST, D)
            RadiusType = GetTextToCharNew(e1, nST, D)

            SectionIndex = GetTextToCharNew(e1, nST, D)
            StiffModifyConc = GetTextToCharNew(e1, nST, D)
            StiffModifySteel = GetTextToCharNew(e1, nST, vbCrLf)
            ' MyVer must be the version the text was written with, or the hydraulic line is either
            ' skipped or read from the next record.
            If MyVer >= 19.05 Then UseHydraulicWalers = GetTextToCharNew(e1, nST, vbCrLf)

        End Sub
        Public Function WaleSupportsToString(ByRef W As List(Of WaleSupport), ByRef D As String, ByRef MyVER As Double) As String
            Dim i As Integer
            Dim N As Integer

            Dim TextTMP As String

            WaleSupportsToString = "*START WALE SUPPORT DATA" & vbCrLf

            ' The stored number is the last index, not the count: three supports write 2 and an
            ' empty list writes -1, which the reader's 0 To N loop expects.
            N = W.Count - 1

            WaleSupportsToString = WaleSupportsToString & N & vbCrLf
            If N >= 0 Then
                For i = 0 To N
                    TextTMP = W(i).ToString(D, MyVER)
                    WaleSupportsToString = WaleSupportsToString & TextTMP
                Next i
            End If
            WaleSupportsToString = WaleSupportsToString & "* END WALER SUPPORT DATA" & vbCrLf
        End Function
        Public Sub WaleSupportsFromString(ByRef W As List(Of WaleSupport), ByRef e1 As String, ByRef nST As Integer, ByRef MyVER As Double, ByRef D As String)
            Dim SQ As Integer
            Dim N As Integer

            ' Skips the "*START WALE SUPPORT DATA" header line.
            GetTextToCharNew(e1, nST, vbCrLf)
            N = GetTextToCharNew(e1, nST, vbCrLf)

            W.Clear()
            ' A stored -1 leaves the list empty after the Clear.
            If N >= 0 Then
                For SQ = 0 To N
                    W.Add(New WaleSupport)
                    W(SQ).FromString(e1, D, MyVER, nST)
                Next
            End If
            ' Skips the end-marker line, so nST is left at the next block.
            GetTextToCharNew(e1, nST, vbCrLf)
        End Sub

        Public Function WaleSupportEffectiveWidth(ByRef WLS As List(Of WaleSection), ByRef MyI As ProjectInformation) As Double
            ' Section type 0 takes the beam depth and type 1 takes the concrete height. Any other
            ' type gives 0 before the unit conversion.
            Select Case WLS(SectionIndex).Type
                Case 0 : WaleSupportEffectiveWidth = WLS(SectionIndex).BM.D
                Case 1 : WaleSupportEffectiveWidth = WLS(SectionIndex).SL.H
            End Select
            WaleSupportEffectiveWidth = WaleSupportEffectiveWidth * MyI.ConvDX
        End Function
        Public Function DetermineLengthForCircularWaler(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SP As Support, ByRef MyR As Double) As Double
            Dim MyLL As Double

            ' RadiusType 1 uses the stored length as given. Any value other than 0 or 1 returns 0.
            If Me.RadiusType = 1 Then
                DetermineLengthForCircularWaler = Me.L
            ElseIf Me.RadiusType = 0 Then

                MyLL = Me.L
                ' Caps the chord at πR/6, then rounds the number of chords in a full circle to a
                ' whole number so all segments are equal. For R=10 and L=6 the cap is 5.236 and
                ' the angle is 0.5298 rad, which gives 11.86 and rounds to 12 chords. The angle
                ' becomes 0.5236 and the chord is 2·10·sin(0.2618) = 5.176.
                MyLL = Min(MyLL, (PI * MyR / 6))
                Dim angleA As Double
                angleA = 2 * Asin(0.5 * MyLL / MyR)
                Dim n As Integer
                n = CInt(2 * PI / angleA)
                'enforce equal angles
                angleA = PI * 2 / n
                DetermineLengthForCircularWaler = 2 * MyR * Sin(angleA / 2)

            End If
        End Function
        Public Function DetermineAutoWidthForBoxWaler(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SP As Support) As Double
            ' Starts from the stored width, and only ShapeType 1 sections replace it with a
            ' derived value.
            DetermineAutoWidthForBoxWaler = Me.B
            Dim tmpBL, tmpBR, tmpX As Double
            If DS.ShapeType = 1 Then
                ' The DR_Side sign picks which side to measure from: ≤0 measures from SP.X to the
                ' project's right limit, and >0 measures from the first left-surface point to
                ' SP.X.
                If DS.Staging(0).S(MyN).DR_Side <= 0 Then
                    tmpBR = DS.ProjectInfo.Right - SP.X
                Else
                    tmpBR = SP.X - DS.Staging(0).S(0).SurfaceL(0).X
                End If
                ' Stage 1 supplies the second wall's side, so tmpBL stays 0 when there are no
                ' walls.
                If DS.GetNumberOfWalls > 0 Then
                    If DS.Staging(1).S(MyN).DR_Side <= 0 Then
                        tmpBL = DS.ProjectInfo.Right - SP.X
                    Else
                        tmpBL = SP.X - DS.Staging(0).S(0).SurfaceL(0).X
                    End If
                    'Walls
                    If DS.Staging(0).S(MyN).DR_Side < 0 And DS.Staging(1).S(MyN).DR_Side > 0 Then
                        ' When the two walls face opposite ways, the width is the gap between
                        ' Staging(1)'s wall and stage 0's right surface. This value is kept only
                        ' when WallIndex is neither 0 nor 1.
                        tmpX = DS.Staging(1).MyWall.X - DS.Staging(0).S(MyN).SurfaceR(0).X
                        DetermineAutoWidthForBoxWaler = Abs(tmpX)

                    End If
                End If
                ' WallIndex -1 and any value other than 0 or 1 leave the earlier result unchanged.
                Select Case SP.WallIndex
                    Case -1
                    Case 0 : DetermineAutoWidthForBoxWaler = tmpBR
                    Case 1 : DetermineAutoWidthForBoxWaler = tmpBL
                End Select
            End If
        End Function
        Public Function DetermineAutoEffectiveRadiusCircularWaler(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SP As Support) As Double
            Dim tempRL, tempRR As Double

            ' Uses the same side-distance rule as DetermineAutoWidthForBoxWaler to give a default
            ' radius for each wall.
            If DS.Staging(0).S(MyN).DR_Side <= 0 Then
                tempRR = DS.ProjectInfo.Right - SP.X
            Else
                tempRR = SP.X - DS.Staging(0).S(0).SurfaceL(0).X
            End If

            If DS.GetNumberOfWalls > 0 Then

                If DS.Staging(1).S(MyN).DR_Side <= 0 Then
                    tempRL = DS.ProjectInfo.Right - SP.X
                Else
                    tempRL = SP.X - DS.Staging(0).S(0).SurfaceL(0).X
                End If

                'Walls
                If DS.Staging(0).S(MyN).DR_Side < 0 And DS.Staging(1).S(MyN).DR_Side > 0 Then
                    'rad from current wall
                    Dim Xmid As Double
                    ' For opposing walls, the radius is measured from the midpoint between the two
                    ' walls. With the wall at 20, the surface at 0 and SP.X at 2, Xmid is 10 and
                    ' the radius is 8.
                    Xmid = (DS.Staging(1).MyWall.X + DS.Staging(0).S(MyN).SurfaceR(0).X) / 2
                    Select Case SP.WallIndex
                        Case 0
                            tempRR = Abs(Xmid - SP.X)
                        Case 1
                            'rad from new wall
                            tempRL = Abs(SP.X - Xmid)
                    End Select

                End If
                ' Covers the reverse orientation and uses the same midpoint rule.
                If DS.Staging(0).S(MyN).DR_Side > 0 And DS.Staging(1).S(MyN).DR_Side < 0 Then
                    'rad from current wall
                    Dim Xmid As Double
                    Xmid = (DS.Staging(1).MyWall.X + DS.Staging(0).S(MyN).SurfaceR(0).X) / 2
                    Select Case SP.WallIndex
                        Case 0
                            tempRR = Abs(Xmid - SP.X)
                        Case 1
                            'rad from new wall
                            tempRL = Abs(SP.X - Xmid)
                    End Select
                End If
            End If

            ' WallIndex -1 or any other value returns 0.
            Select Case SP.WallIndex
                Case -1
                Case 0 : DetermineAutoEffectiveRadiusCircularWaler = tempRR
                Case 1 : DetermineAutoEffectiveRadiusCircularWaler = tempRL
            End Select
        End Function

        Public Function CalculateAxialForce(ByRef SP As Support, ByRef MyN As Integer,
                                            ByRef MyB As Double, ByRef MyL As Double, ByRef MyR As Double) As Double
            'MyB - assume walers calculated per meter length ->utilize proper length later

            Select Case Me.Type
                Case 0 ' rectangular
                    ' Open-box waler: half of the per-length reaction acting over width MyB.
                    CalculateAxialForce = MyB * SP.Fx(MyN) / 2
                Case 1
                    'Determine Multiple walers
                    Dim tmpL As Double
                    Dim tmpR As Double
                    tmpR = MyR
                    ' This cap is 2πR/6 (60° of arc), which is twice the πR/6 cap in
                    ' DetermineLengthForCircularWaler. The chords are then made equal in the same
                    ' way.
                    tmpL = Min(MyL, (PI * MyR * 2 / 6)) 'Use a maximum of 60 deg on each side of line that is normal to applied Reaction force
                    Dim tmpAngStp As Double
                    tmpAngStp = 2 * Asin(tmpL / 2 / tmpR)

                    Dim n As Integer
                    n = CInt(2 * PI / tmpAngStp)
                    tmpAngStp = 2 * PI / n

                    Dim tmpLengthOfChord As Double
                    ' Despite its name, this is the load on one chord: chord length times Fx.
                    tmpLengthOfChord = 2 * tmpR * Sin(tmpAngStp / 2) * SP.Fx(MyN)

                    'determine the internal forces along the circular waler
                    Dim AT As Double
                    CalculateAxialForce = SP.Fx(MyN) * MyR
                    CalculateAxialForce = 0
                    ' Adds |sin| at n+1 points from 0 to 2π, with both end points adding zero, and
                    ' divides by 4. For n=6 the sines add to 3.464, so the force is 0.866 × chord
                    ' load.
                    For jj = 0 To n
                        AT = tmpAngStp * jj

                        CalculateAxialForce = CalculateAxialForce + Abs(Sin(AT)) * tmpLengthOfChord
                    Next
                    CalculateAxialForce = CalculateAxialForce / 4

                Case 2 ' open circular - MyL=0

                    ' Open circular waler: radius times the reaction. Any type other than 0–2
                    ' returns 0.
                    CalculateAxialForce = MyR * 2 * SP.Fx(MyN) / 2
            End Select
        End Function
        Public Sub SetDimensions(ByRef MyL As Double, ByRef MyB As Double, ByRef MyR As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef SP As Support)
            ' Every output is first reset to the stored values, so any values the caller passes in
            ' are replaced.
            MyL = Me.L
            MyB = Me.B
            MyR = Me.R

            Select Case Type ' this wale
                Case 0
                    If DS.ShapeType = 1 Then
                        MyL = DS.ExcavationLength
                        MyB = DetermineAutoWidthForBoxWaler(DS, MyN, SP)
                    End If
                Case 1
                    If RadiusType = 0 Then
                        MyR = DetermineAutoEffectiveRadiusCircularWaler(DS, MyN, SP)
                    End If
                    ' The length is found after the radius because the equal-chord length depends
                    ' on it.
                    MyL = DetermineLengthForCircularWaler(DS, MyN, SP, MyR)
                Case 2
                    If RadiusType = 0 Then
                        MyR = DetermineAutoEffectiveRadiusCircularWaler(DS, MyN, SP)
                    End If
                    ' An open circular waler carries no span, so its span moments and shears come
                    ' out zero.
                    MyL = 0
            End Select
        End Sub
        Public Sub CalculateSupportLoadsAndMoments(ByRef SP As Support, ByRef MyN As Integer, ByRef WLS As List(Of WaleSection), ByRef FS As Double, ByRef DS As DesignSection)

            Dim MYLOC As Double
            Dim MMCX As Double
            Dim V1 As Double
            Dim V2 As Double
            Dim tmpMx As Double


            ' Inactive stages leave every result array for MyN unchanged.
            If SP.IsActive(MyN) Then
                Dim MyAxialForce As Double
                Dim MyL As Double = Me.L
                Dim MyB As Double = Me.B
                Dim MyR As Double = Me.R
                If MyL > 2 * PI * MyR / 6 Then MyL = 2 * PI * MyR / 6
                ' The dimensions must be set before the axial force, because CalculateAxialForce
                ' reads MyB, MyL and MyR.
                SetDimensions(MyL, MyB, MyR, MyN, DS, SP)

                MyAxialForce = CalculateAxialForce(SP, MyN, MyB, MyL, MyR)


                Select Case Type
                    Case Is <> 2

                        ' BendingType 0 is simply supported and 1 is fixed-ended. For Fx=10 and
                        ' L=3, case 0 gives a midspan moment of 11.25 and end shears of ±15. Case
                        ' 1 gives end moments of -7.5 and a midspan moment of 3.75.
                        Select Case BendingType
                            Case 0
                                tmpMx = 0
                                MMCX = SP.Fx(MyN) * MyL ^ 2 / 8
                                V1 = SP.Fx(MyN) * MyL / 2
                                V2 = -V1
                            Case 1
                                tmpMx = -SP.Fx(MyN) * MyL ^ 2 / 12
                                MMCX = SP.Fx(MyN) * MyL ^ 2 / 24
                                V1 = SP.Fx(MyN) * MyL / 2
                                V2 = -V1
                        End Select
                        Dim tempMMCX As Double = FindEccentricityMomentsXX(MyAxialForce, WLS, DS.ProjectInfo)

                        ' The eccentricity moment is added in magnitude, so it always increases
                        ' the midspan moment's magnitude. In the fixed case it also makes the end
                        ' moments more negative.
                        Select Case Me.BendingType
                            Case 0
                                If MMCX >= 0 Then
                                    MMCX = MMCX + Math.Abs(tempMMCX)
                                Else
                                    MMCX = MMCX - Math.Abs(tempMMCX)
                                End If
                            Case 1
                                If MMCX >= 0 Then
                                    tmpMx = tmpMx - Math.Abs(tempMMCX)
                                    MMCX = MMCX + Math.Abs(tempMMCX)
                                Else
                                    tmpMx = tmpMx + Math.Abs(tempMMCX)
                                    MMCX = MMCX - Math.Abs(tempMMCX)
                                End If
                        End Select

                    Case 2

                        Dim angR As Double
                        Dim ecc As Double
                        Dim tempMMCX As Double

                        ' The eccentricity is the sagitta of an arc of length Lv. For R=10 and
                        ' Lv=4 the half-angle is 0.2 rad and ecc = 10·(1−cos 0.2) ≈ 0.199.
                        angR = (Me.Lv * 0.5) / MyR
                        ecc = (1 - Math.Cos(angR)) * MyR
                        tempMMCX = Abs(MyAxialForce * ecc)
                        MMCX = MMCX + tempMMCX

                End Select



                ' The left and right end moments are equal, and the factored values scale each
                ' result by FS.
                SP.ML(MyN) = tmpMx
                SP.MR(MyN) = tmpMx
                SP.M(MyN) = MMCX
                SP.MLfactored(MyN) = tmpMx * FS
                SP.MRfactored(MyN) = tmpMx * FS
                SP.M(MyN) = MMCX
                SP.MCFactored(MyN) = MMCX * FS

                SP.VL(MyN) = V1
                SP.VR(MyN) = V2

                SP.VLfactored(MyN) = V1 * FS
                SP.VRfactored(MyN) = V2 * FS

                ' Rnormal is created only when it is missing, and is sized to match IsActive.
                If SP.Rnormal Is Nothing Then ReDim SP.Rnormal(SP.IsActive.GetUpperBound(0))
                SP.Rnormal(MyN) = MyAxialForce
            End If

        End Sub
        Public Function FindEccentricityMomentsXX(ByRef Ptemp As Double, ByRef WLS As List(Of WaleSection), ByRef MyI As ProjectInformation) As Double

            Select Case WLS(Me.SectionIndex).Type
                Case 0
                    ' The eccentricity is a percentage of the section depth, beam D or concrete H.
                    FindEccentricityMomentsXX = WLS(Me.SectionIndex).BM.D * Me.eccPercent / 100
                Case 1
                    FindEccentricityMomentsXX = WLS(Me.SectionIndex).SL.H * Me.eccPercent / 100

            End Select
            ' eccMin is compared before the unit conversion, so it is in the same units as the
            ' section depth. With a depth of 400, 10% and eccMin 25, the result is 40.
            FindEccentricityMomentsXX = Max(FindEccentricityMomentsXX, Me.eccMin)

            'Convert eccentricity into correct units
            FindEccentricityMomentsXX = FindEccentricityMomentsXX * MyI.ConvDX
            ' Find Additional Moment due to eccentricity
            FindEccentricityMomentsXX = FindEccentricityMomentsXX * Ptemp

        End Function

        Public Sub CalculateCapacity(ByRef MySP As Support, ByRef WS As List(Of WaleSection), ByRef MyN As Integer, ByRef iDS1 As Integer, ByRef iSP As Integer, ByRef MySC As Steel_Code, ByRef MyC As ConcreteCode,
                            ByRef MCONC() As StructuralMaterial, ByRef MSTL() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef FS_STR As Double, ByRef HydraulicWalers As List(Of HydraulicWale))

            Dim MyDesc As String
            Dim LCN As String
            ' Builds the load-case label, for example "1SP2N3" for design section 1, support 2 and
            ' stage 3.
            LCN = iDS1 & "SP" & iSP & "N" & MyN
            Dim Is_UB4UP_Channel As Boolean
            Dim SEC_TYPE As String

            If UseHydraulicWalers = False Then
                If WS(SectionIndex).Type = 0 Then
                    ' The flag is set only for a steel channel made of multiple beams with exactly
                    ' two beams.
                    If WS(SectionIndex).IsChannel And WS(SectionIndex).UseMultipleBeams Then
                        If WS(SectionIndex).nBeams = 2 Then Is_UB4UP_Channel = True
                    End If
                End If
                If WS(SectionIndex).Type = 0 Then
                    ' Steel and concrete sections go to their own capacity routines, and any other
                    ' section type computes nothing.
                    CalculateSteelCap(MySP, MyN, WS(SectionIndex), SEC_TYPE, MySC, MSTL, MyI, FS_STR, MyDesc, LCN, Is_UB4UP_Channel, MSTL, DS)
                ElseIf WS(SectionIndex).Type = 1 Then
                    CalculateConcreteCap(MySP, MyN, WS(SectionIndex), SEC_TYPE, MyC, MCONC, MREB, MyI, FS_STR, DS, MyDesc, LCN)
                End If
            Else
                'Hydraulic walers
                CalculateSteelCapHydraulicWaler(MySP, MyN, HydraulicWalers(SectionIndex), SEC_TYPE, MySC, MSTL, MyI, FS_STR, MyDesc, LCN, Is_UB4UP_Channel)
            End If

        End Sub
    End Class

End Module
