' Builds a retaining wall's stack of segmental blocks and reports on it. AutoGenBlockListPeiraeus
' fills Blocks from one template block: a coped first pair, then pairs of taller blocks whose base
' width follows a straight line toward Btop. GenerateFromBlockNumberAndAbove matches the outline
' of the full stack against that of the blocks from iBlock upward. It then hands the matching
' vertex indices to GenerateFromStartEndPoint, which copies that stretch of x, y and RL and closes
' it with a new base line. The remaining methods tabulate block inputs and per-stage results, test
' points, assign rebar and map flow pressures, all reading the shared Blocks, x, y and RL state.
Imports HelixPile.MOD_Concrete

Partial Module MOD_RT_WALL

    Partial Public Class RT_Wall

        ''' <summary>
        ''' The summary tables index this array by block and then RES by stage, so it needs at least
        ''' as many elements as Blocks.
        ''' </summary>
        Public MyBlockResults() As BlockStageGroupResults ' has as many elements as blocks


        ''' <summary>
        ''' Blocks is cleared before the null check, so a Nothing template leaves an empty list. The
        ''' shared H is rewritten at the end to the built stack height.
        ''' </summary>
        Public Sub AutoGenBlockListPeiraeus(ByRef blck1B As HelixPile.SegmentalBlock, ByRef MyI As ProjectInformation, ByRef Btop As Double)
            Blocks.Clear()

            If blck1B Is Nothing Then
                Exit Sub ' No block geometry input
            End If


            '**************************** FIRST BLOCK (REULTS IN REINFORCED CONCRETE ONLY!)
            Dim bl As SegmentalBlock ' First block geometry is retrieved from the main Block object
            bl = blck1B.Clone
            bl.CopeTopR.HasCope = True
            ' Cope height is half the block height, scaled by ConvLD and rounded to RoundDX
            ' places; its width is 1.5 times that. For example h = 0.6 with ConvLD = 1 gives h1 =
            ' 0.3 and b1 = 0.45.
            bl.CopeTopR.h1 = Math.Round(bl.h * 1 / 2 * MyI.ConvLD, MyI.RoundDX)
            bl.CopeTopR.b1 = bl.CopeTopR.h1 * 1.5

            Blocks.Add(bl.Clone)


            '**************************** SECOND BLOCK (RESULTS IN MONOLITHIC CONCRETE BEHIND THE WALL):
            Dim bl2 As New SegmentalBlock
            ' The second block turns the first block's top-right cope into a bottom-left cope of
            ' the same size, so the two nest, and is offset by the cope width.
            bl2 = bl.Clone
            bl2.CopeTopR.HasCope = False
            bl2.CopeBottomL.HasCope = True
            bl2.CopeBottomL.b1 = bl.CopeTopR.b1
            bl2.CopeBottomL.h1 = bl.CopeTopR.h1

            bl2.Offset = bl.CopeTopR.b1

            Blocks.Add(bl2.Clone)

            '********************** MORE BLOCKS:
            Dim ELstart As Double = bl.h * 2.0
            bl2.CopeBottomR.HasCope = False
            ' Each later pair is 1.1 times taller than the one before, capped at 1.5 block
            ' heights. For h = 0.6 the heights run 0.66, 0.726, 0.7986, then stay at 0.9.
            Dim HS As Double = bl.h * 1.5 ' Std. Block STACK WIDTH AND HEIGHT 
            Dim HSincrement As Double = 1.1

            ' The base width is narrowed by half the offset plus the cope width, and Offset is
            ' then recomputed as the width change so later blocks step by that difference.
            bl2.b = bl.b + (-bl2.Offset / 2 - bl2.CopeBottomL.b1) * MyI.ConvDX
            bl2.Btop = bl2.b

            bl2.Offset = Math.Round(((bl2.b - bl.b)) * MyI.ConvLD, MyI.RoundDX + 1)

            Dim bLB As Double = bl2.b
            Dim Z_LB As Double = bl.h * 2.0
            ' BSLOPE is the base-width change per unit elevation, taken as (Btop - bLB) / Z_UB. It
            ' stays 0 when Z_UB is 0, so every block then keeps bLB.
            Dim Z_UB As Double = H - bl.h * 2
            Dim BSLOPE As Double
            If Z_UB <> 0 Then
                BSLOPE = (Btop - bLB) / (Z_UB)
            End If


            bl2.CopeBottomR.HasCope = False
            bl2.CopeBottomL.HasCope = False

            ' Blocks go in as equal-height pairs, the second with Offset 0, until the elevation
            ' reaches H. After each pair the width is re-read from the line: with bLB = 1, BSLOPE
            ' = 0.25 and ELstart = 3.32, b = 1 + 0.25 * 1.32 = 1.33.
            Do While ELstart < H

                bl2.h *= HSincrement
                bl2.h = Math.Round(Math.Min(bl2.h, HS), 4)


                Blocks.Add(bl2.Clone)
                ELstart += bl2.h
                bl2.Offset = 0
                If ELstart < H Then
                    Blocks.Add(bl2.Clone)
                    ELstart += bl2.h
                End If

                Dim OLDbase As Double = bl2.b
                bl2.b = Math.Round(bLB + BSLOPE * (ELstart - Z_LB), 3)
                bl2.Btop = bl2.b
                ' Offset carries the width change to the next block, so each pair's first block
                ' steps out or in from the one below.
                bl2.Offset = Math.Round(((bl2.b - OLDbase)) * MyI.ConvLD, MyI.RoundDX + 1)


            Loop

            '******************************************
            ' === ENSURE ACCURATE HEIGHT, REMOVELAST BLOCK===
            '*****************************************

            Dim PrevH As Double
            ' H is reset to the actual stack height. If the stack overshoots, the last block is
            ' trimmed: target 6 with a sum of 6.4 shortens it by 0.4. If it undershoots, H keeps
            ' the smaller sum.
            PrevH = H
            H = 0
            For Each bll In Blocks
                H += bll.h
            Next
            Dim LASTblock As Integer = Blocks.Count - 1
            If H > PrevH Then

                Blocks(LASTblock).h += (PrevH - H)
                H = PrevH
            End If

            '*********
            Dim EndB As Double = Blocks(LASTblock).b

            ' Visits the last block and, when at least four blocks exist, the one below it, never
            ' going below index 2. A visited block whose width equals the last block's width is
            ' widened by half the first cope width; b1 = 0.5 with ConvDX = 1 adds 0.25.
            For J As Integer = LASTblock To Math.Max(LASTblock - 1, 2) Step -1
                If Blocks(J).b = EndB Then
                    Blocks(J).b += Math.Round(bl.CopeTopR.b1 / 2 * MyI.ConvDX, 2)
                    Blocks(J).Btop = Blocks(J).b
                End If
            Next

        End Sub


        ''' <summary>
        ''' Bottom elevation is W.Top minus the stack height, and the left x is shifted by the
        ''' summed offsets. Both the full and partial outlines are built the same way and anchored
        ''' at W.Top, so their shared vertices coincide.
        ''' </summary>
        Public Function GenerateFromBlockNumberAndAbove(ByRef iBlock As Integer, ByRef MyI As ProjectInformation, ByRef MyN As Integer, ByRef W As HelixPile.WallInstance, ByRef nST As Integer) As RT_Wall
            Dim NewW As New RT_Wall
            Dim L As New List(Of Dpoint)
            Dim EL, XL As Double
            EL = W.Top - BlockHeight(Blocks)
            XL = W.X + BlockWallReturnXoffset(MyI, Blocks)

            L = SegmentalBlock.AssemblePointsFromStack(Blocks, XL, EL, 0, MyI, W.Top)
            PointListRemoveSequentialDuplicates(L)

            Dim Bl As New List(Of SegmentalBlock)
            Dim PyBlock As New List(Of Dpoint)
            For I = iBlock To Blocks.Count - 1
                Bl.Add(Blocks(I).Clone)
            Next

            EL = W.Top - BlockHeight(Bl)
            XL = W.X + BlockWallReturnXoffset(MyI, Bl)
            PyBlock = SegmentalBlock.AssemblePointsFromStack(Bl, XL, EL, 0, MyI, W.Top)
            PointListRemoveSequentialDuplicates(PyBlock)
            Dim LstI, LstJ As Integer


            'FIRST: detect at which FULL block it starts:
            For I = 0 To L.Count - 1
                ' Matching is to three decimals. If nothing matches, LstI stays 0; the same holds
                ' for LstJ.
                If PointsMatch(L(I), PyBlock(0), 3) Then
                    LstI = I
                    Exit For
                End If
            Next

            ' The partial outline's second-to-last point marks where its copied stretch ends.
            ' These indices into L are then used as indices into this wall's x, y and RL, so both
            ' lists must share point order.
            Dim ilast As Integer = PyBlock.Count - 2

            For J = 0 To L.Count - 1
                If PointsMatch(PyBlock(ilast), L(J), 3) Then
                    LstJ = J
                    Exit For
                End If
            Next

            ' The chosen block's PHI, in radians, becomes the base friction, and its ShearKeyCap
            ' becomes the base resistance of the new wall.
            Dim BaseAngle As Double = RAD(Blocks(iBlock).PHI)
            NewW = Me.GenerateFromStartEndPoint(LstI, LstJ, BaseAngle, Blocks(iBlock).ShearKeyCap, MyN, nST)

            '***********
            If iBlock > 0 Then
                ' Drops the first iBlock entries from NewW.Blocks, leaving the blocks from iBlock
                ' upward.
                For JR = 0 To iBlock - 1
                    NewW.Blocks.RemoveAt(0)
                Next
            End If

            Return NewW
        End Function

        ''' <summary>
        ''' Adds into the implicit return variable, so an empty list gives 0.
        ''' </summary>
        Public Function BlockHeight(ByRef L As List(Of SegmentalBlock)) As Double
            For Each b1 In L
                BlockHeight += b1.h
            Next
        End Function
        Public Function Return_RightSideXminBlocks() As Double
            If Blocks.Count = 0 Then Return 0

            ' The minimum RightSideXmin over all blocks, or 0 when the list is empty.
            Dim dx As Double = Blocks(0).RightSideXmin
            If Blocks.Count > 1 Then
                For J As Integer = 1 To Blocks.Count - 1
                    dx = Math.Min(dx, Blocks(J).RightSideXmin)
                Next
            End If
            Return dx
        End Function
        Public Function BlockWallReturnXoffset(ByRef MyI As ProjectInformation, ByRef L As List(Of SegmentalBlock)) As Double
            ' The offsets of the second and later blocks, scaled by ConvDX, are summed; the first
            ' block's offset is ignored, and zero or one block gives 0.
            If L.Count <= 1 Then Return 0
            Dim Xs As Double
            For I = 1 To L.Count - 1
                Xs += L(I).Offset * MyI.ConvDX
            Next
            Return Xs
        End Function

        ''' <summary>
        ''' Points i1 to i2 become vertices 0 to nP, and vertex nP + 1 repeats vertex 0 to close the
        ''' polygon. Lines i1 to i2 - 1 become RL(0) to RL(nP - 1), and RL(nP) is a new base line
        ''' from the last copied vertex back to the first. For example i1 = 3 and i2 = 7 give nP =
        ''' 4, five copied points and four copied lines.
        ''' </summary>
        Public Function GenerateFromStartEndPoint(ByRef i1 As Integer, ByRef i2 As Integer, ByRef FRbase As Double, ByRef FRES_BASE As Double, ByRef MyN As Integer, ByRef nST1 As Integer) As RT_Wall
            Dim NewW As New RT_Wall

            Copy_RT_Wall(Me, NewW)


            '************ FIRST, SET RT_lINE GEOMETRY ************


            Dim nP As Integer = i2 - i1
            Dim nP2 As Integer = nP + 1
            ReDim NewW.x(nP2), NewW.y(nP2)
            ReDim NewW.RL(nP)


            Dim Nz As Integer = 0
            For I = i1 To i2
                NewW.x(Nz) = x(I)
                NewW.y(Nz) = y(I)
                Nz += 1
            Next I
            NewW.x(nP2) = NewW.x(0)
            NewW.y(nP2) = NewW.y(0)

            Nz = 0
            For I = i1 To i2 - 1
                ' Lines without points are left unfilled in the new wall, but Nz still advances so
                ' later lines keep their positions.
                If RL(I).xp IsNot Nothing Then
                    NewW.RL(Nz).np = RL(I).xp.GetUpperBound(0)
                    Redim_RT_Line(NewW.RL(Nz), RL(I).up.GetUpperBound(1), False)
                    Copy_RT_LineBasic(RL(I), NewW.RL(Nz))
                    Copy_RT_LineResults(RL(I), NewW.RL(Nz))
                End If
                Nz += 1
            Next I

            ' The base is split into segments of about 0.25 length units using Int. A length of
            ' 2.1 gives np = 8.
            Dim Deta As Double = 1 / 4
            Dim Dist As Double = Math.Sqrt((NewW.x(nP2) - NewW.x(nP2 - 1)) ^ 2 + (NewW.y(nP2) - NewW.y(nP2 - 1)) ^ 2)
            NewW.B = Dist
            NewW.RL(nP).np = Int(Dist / Deta)

            Dim Pi1, Pi2 As New Dpoint
            Pi1.X = NewW.x(nP2 - 1)
            Pi1.Y = NewW.y(nP2 - 1)
            Pi2.X = NewW.x(nP2)
            Pi2.Y = NewW.y(nP2)
            ' The base points run from the last copied vertex to the first, with xDir 0 and yDir
            ' -1. IsAtBot is then set to -1 and IsKey to 0 across every point.
            RTlineSetPoints(NewW.RL(nP), Pi1, Pi2, 0, -1)
            Redim_RT_Line(NewW.RL(nP), nST1, False)

            Redim_RT_Wall_Param(NewW, MyResults.FSrot.GetUpperBound(0), False)
            ArraySetVal(NewW.RL(nP).IsAtBot, -1)
            ArraySetVal(NewW.RL(nP).IsKey, 0)
            ArraySetVal(NewW.RL(nP).fri, FRbase)
            ArraySetVal(NewW.RL(nP).frj, FRbase)
            Dim RES_E As Double
            ' The shear key capacity is spread over the base length, so a capacity of 10 on a base
            ' of 2 gives 5 at each end.
            RES_E = FRES_BASE / Dist
            ArraySetVal(NewW.RL(nP).ci, RES_E)
            ArraySetVal(NewW.RL(nP).cj, RES_E)

            ' Xl is vertex 0, where RL(0) starts, and El is the base's first x, where RL(nP - 1)
            ' ends. Base uWave and up values are interpolated by x between those two ends for
            ' stage MyN.
            Dim Xl, El As Double
            Xl = NewW.x(0)
            El = NewW.RL(nP).xp(0)

            Dim U1i, U2i, U1j, U2j As Double
            U1i = NewW.RL(0).uWave(0, MyN)
            U2i = NewW.RL(nP - 1).uWave(NewW.RL(nP - 1).np, MyN)
            U1j = NewW.RL(0).up(0, MyN)
            U2j = NewW.RL(nP - 1).up(NewW.RL(nP - 1).np, MyN)
            For I = 0 To NewW.RL(nP).np
                NewW.RL(nP).uWave(I, MyN) = Find_VALinBetweenX(NewW.RL(nP).xp(I), Xl, U1i, El, U2i)
                NewW.RL(nP).up(I, MyN) = Find_VALinBetweenX(NewW.RL(nP).xp(I), Xl, U1j, El, U2j)
            Next

            Return NewW
        End Function

        Public Sub Copy_RT_LineBasic(ByRef r1 As RT_Line, ByRef r2 As RT_Line)
            r2.np = r1.np

            ' Geometry, direction, contact flags and strength arrays are copied; np is set first
            ' so it matches the copied point arrays.
            Array_Copy(r1.xp, r2.xp)
            Array_Copy(r1.yp, r2.yp)
            Array_Copy(r1.an, r2.an)

            Array_Copy(r1.xDir, r2.xDir, -1)
            Array_Copy(r1.yDir, r2.yDir, -1)
            Array_Copy(r1.IsAtBot, r2.IsAtBot, -1)
            Array_Copy(r1.IsKey, r2.IsKey, -1)

            Array_Copy(r1.EurI, r2.EurI)
            Array_Copy(r1.EurJ, r2.EurJ)

            Array_Copy(r1.ci, r2.ci)
            Array_Copy(r1.cj, r2.cj)

            Array_Copy(r1.fri, r2.fri)
            Array_Copy(r1.frj, r2.frj)

        End Sub
        Public Sub Copy_RT_LineResults(ByRef r1 As RT_Line, ByRef r2 As RT_Line)
            ' Stress, pressure and load arrays are copied, so the copied line keeps the results
            ' computed for the original wall.
            Array_Copy(r1.sy, r2.sy)
            Array_Copy(r1.sxi, r2.sxi)
            Array_Copy(r1.sxj, r2.sxj)
            Array_Copy(r1.st, r2.st)
            Array_Copy(r1.sve, r2.sve)
            Array_Copy(r1.svt, r2.svt)
            Array_Copy(r1.up, r2.up)
            Array_Copy(r1.uWave, r2.uWave)
            Array_Copy(r1.EQx, r2.EQx)
            Array_Copy(r1.EQy, r2.EQy)
            Array_Copy(r1.QLx, r2.QLx)
            Array_Copy(r1.QLy, r2.QLy)
            Array_Copy(r1.qx, r2.qx)
            Array_Copy(r1.qy, r2.qy)

        End Sub
        Private Sub RTlineSetPoints(ByRef RL As RT_Line, ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByVal xDIR As Integer, ByVal yDIR As Integer)
            ' Places np + 1 evenly spaced points from P1 to P2 and resets angle, direction and
            ' flag arrays to that size. The angle is 0, IsKey and IsAtBot are False, and every
            ' point gets the same direction flags.
            Dim Dist As Double = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
            ReDim RL.yp(RL.np)
            ReDim RL.xp(RL.np)
            Dim i As Integer

            With RL

                ReDim .an(RL.np), .xDir(RL.np), .yDir(RL.np), .IsAtBot(RL.np), _
                      .IsKey(RL.np), .EurI(RL.np), .EurJ(RL.np)
                Dim an As Double = 0
                Dim Dx As Double = (P2.X - P1.X) / RL.np
                Dim Dy As Double = (P2.Y - P1.Y) / RL.np
                For i = 0 To RL.yp.GetUpperBound(0)
                    .xp(i) = P1.X + Dx * i
                    .yp(i) = P1.Y + Dy * i
                    .an(i) = an
                    .xDir(i) = xDIR
                    .yDir(i) = yDIR
                    .IsKey(i) = False
                    .IsAtBot(i) = False
                Next i

            End With
        End Sub


        Public Function GenerateBlockSummaryTableStage(ByRef MyN As Integer, ByRef MyI As ProjectInformation) As String(,)

            Dim BlockNo As Integer = Blocks.Count - 1

            ' There are five columns and Blocks.Count + 2 rows: two header rows, then one row per
            ' block, top block first. Numbers are stored by implicit conversion to String.
            Dim output(4, BlockNo + 2) As String
            'Write TABLE

            Dim A As Integer = 0 ' first row
            output(0, A) = "Block"
            output(1, A) = "FS"
            output(2, A) = "FS"
            output(3, A) = "q.left"
            output(4, A) = "q.right"


            A += 1 ' Second row
            output(0, A) = "Number"
            output(1, A) = "Rot"
            output(2, A) = "Pass."
            output(3, A) = "(" & MyI.UnitS & ")"
            output(4, A) = "(" & MyI.UnitS & ")"
            For I = BlockNo To 0 Step -1
                A += 1
                output(0, A) = I + 1
                ' Values are read only for stage MyN.
                output(1, A) = Math.Round(MyBlockResults(I).RES(MyN).FSrot, 3)
                output(2, A) = Math.Round(MyBlockResults(I).RES(MyN).FSslide, 3)

                output(3, A) = Math.Round(MyBlockResults(I).RES(MyN).q_L, MyI.RoundF + 1)
                output(4, A) = Math.Round(MyBlockResults(I).RES(MyN).q_R, MyI.RoundF + 1)
            Next
            Return output
        End Function
        Public Function GenerateBlockSummaryTableAllStages(ByRef STL As StageHolder, ByRef MyI As ProjectInformation) As String(,)

            Dim BlockNo As Integer = Blocks.Count - 1

            Dim output(4, BlockNo + 2) As String
            'Write TABLE

            Dim A As Integer = 0 ' first row
            output(0, A) = "Block"
            output(1, A) = "FS"
            output(2, A) = "FS"
            output(3, A) = "q.left"
            output(4, A) = "q.right"


            A += 1 ' Second row
            output(0, A) = "Number"
            output(1, A) = "Rotation"
            output(2, A) = "Sliding"
            output(3, A) = "(" & MyI.UnitS & ")"
            output(4, A) = "(" & MyI.UnitS & ")"

            ' Only stages with an active base wall count. The stage with the lowest FSrot supplies
            ' FSrot, q_L and q_R, while FSslide is the minimum over active stages and may come
            ' from another stage. The 1000.1 start means a block with no active stage, or with
            ' FSrot that never drops below it, shows N/A.
            For I = BlockNo To 0 Step -1
                A += 1
                output(0, A) = I + 1
                Dim iWorst As Integer = -1
                Dim FSworstRot As Double = 1000.1
                Dim FSworstsl As Double = 1000.1
                For J = 0 To STL.S.Count - 1
                    If STL.S(J).BaseWallIsActive = True Then
                        If MyBlockResults(I).RES(J).FSrot < FSworstRot Then
                            iWorst = J
                            FSworstRot = MyBlockResults(I).RES(J).FSrot
                        End If
                        FSworstsl = Math.Min(MyBlockResults(I).RES(J).FSslide, FSworstsl)
                    End If
                Next

                If iWorst >= 0 Then
                    output(1, A) = Math.Round(FSworstRot, 3)
                    output(2, A) = Math.Round(FSworstsl, 3)

                    output(3, A) = Math.Round(MyBlockResults(I).RES(iWorst).q_L, MyI.RoundF + 1)
                    output(4, A) = Math.Round(MyBlockResults(I).RES(iWorst).q_R, MyI.RoundF + 1)
                Else
                    output(1, A) = "N/A"
                    output(2, A) = "N/A"
                    output(3, A) = "N/A"
                    output(4, A) = "N/A"
                End If

            Next
            Return output
        End Function


        Public Function GenerateBlockInputTable(ByRef MyI As ProjectInformation) As String(,)

            Dim BlockNo As Integer = Blocks.Count - 1

            '######### TABLE
            Dim A As Integer = 0
            ' There are eight columns with the same row layout as the summary tables, top block
            ' first.
            Dim output(7, BlockNo + 2) As String
            output(0, A) = "Block"
            output(1, A) = "H"
            output(2, A) = "B"
            output(3, A) = "Offset"
            output(4, A) = "Slant"
            output(5, A) = GREEK_GAMMA
            output(6, A) = GREEK_PHI
            output(7, A) = "Key Strength"

            A += 1
            output(0, A) = "Number"
            output(1, A) = "(" & MyI.UnitL & ")"
            output(2, A) = "(" & MyI.UnitL & ")"
            output(3, A) = "(" & MyI.UnitD & ")"
            output(4, A) = "(" & MyI.UnitD & ")"
            output(5, A) = "(" & MyI.UnitgMat & ")"
            output(6, A) = "(deg)"
            output(7, A) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
            '************* BLOCK TABLE
            For I = BlockNo To 0 Step -1
                A += 1
                output(0, A) = I + 1
                output(1, A) = Math.Round(Blocks(I).h, 3)
                output(2, A) = Math.Round(Blocks(I).b, 3)

                output(3, A) = Math.Round(Blocks(I).Offset, MyI.RoundDX)
                ' The Slant column shows OffsetTop, rounded like Offset.
                output(4, A) = Math.Round(Blocks(I).OffsetTop, MyI.RoundDX)

                output(5, A) = Math.Round(Blocks(I).gamma, MyI.RoundF + 1)
                output(6, A) = Math.Round(Blocks(I).PHI, 3)
                output(7, A) = Math.Round(Blocks(I).ShearKeyCap, MyI.RoundF + 1)

            Next
            Return output
        End Function
        Public Function WnetAtXBlockWall(ByRef xTemp As Double, ByRef yTemp As Double) As Double
            ' Adds each block's WnetBlock at the point into the implicit return value, giving 0
            ' with no blocks.
            For Each blk In Blocks
                WnetAtXBlockWall += blk.WnetBlock(xTemp, yTemp)
            Next
        End Function

        Public Function PointIsWithin(ByRef x1 As Double, ByRef y1 As Double) As Boolean

            Dim xLeft, xRight As Double

            ' The x limits are found at elevation y1 first. When x1 falls within them, the result
            ' of the vertical-limit search at x1 is returned.
            If Find_RT_Xlimits_AtEL(Me, y1, xLeft, xRight) = True Then
                If x1 >= xLeft And x1 <= xRight Then
                    Dim y_up, y_dw As Double
                    Return Find_RT_Ylimits_AtX(Me, x1, y_up, y_dw)
                End If
            End If
            Return False
        End Function
        Public Sub SetAllReinforcement(ByRef R As Rebar, ByRef nBars As Integer)
            ' Does nothing when there are no rebar sets. Otherwise every set gets the same bar and
            ' count, with area equal to the bar area times the count.
            If RebarSets Is Nothing Then
                Exit Sub
            End If
            If RebarSets.Count = 0 Then
                Exit Sub
            End If
            For I = 0 To RebarSets.Count - 1
                RebarSets(I).R = R
                RebarSets(I).N = nBars
                RebarSets(I).Ast = R.Ast * nBars
            Next
        End Sub
        Public Sub SetAllReinforcementAndSelectBar(ByRef MyI As ProjectInformation)
            ' 0.95 is the minimum bar area for unit systems up to MetricIS; systems ranked above
            ' it use ConvLD * 0.07.
            Dim Amin As Double = 0.95
            If MyI.UnitSystem > UnitsSystem.MetricIS Then
                Amin = MyI.ConvLD * 0.07
            End If


            ' The first bar in Rebars order whose area reaches Amin is chosen, falling back to
            ' Rebars(6). Every set then gets two such bars.
            Dim R1 As Rebar = Rebars(6)
            For I = 0 To Rebars.GetUpperBound(0)
                If Rebars(I).Ast >= Amin Then
                    R1 = Rebars(I)
                    Exit For
                End If
            Next
            SetAllReinforcement(R1, 2)

        End Sub
        Public Function ReturnTopLeftWallPT(ByRef Winst As WallInstance) As Integer
            Dim rad As Double = 0
            If Winst.WallIsInclined = True Then
                rad = HelixPile.Mod_Math.RAD(Winst.BetaWall)
            End If
            For I = 0 To y.GetUpperBound(0)
                ' Finds the first vertex lying on the wall top line through (X, Top), sloped by
                ' BetaWall when the wall is inclined. Comparison is to four decimals, and 1 is
                ' returned when no vertex matches.
                If Math.Round(Winst.Top + (x(I) - Winst.X) * Math.Tan(rad), 4) = Math.Round(y(I), 4) Then
                    Return I
                End If
            Next
            Return 1
        End Function
        Public Function FindRTPointFromLeft(ByRef EL As Double) As Integer
            ' Returns the first vertex in index order whose y is at or above EL, or -1 if none is.
            For J As Integer = 0 To y.GetUpperBound(0)
                If EL <= y(J) Then Return J
            Next

            Return -1

        End Function
        Public Sub SetFlowPressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef DS As DesignSection)
            Dim Nd As Integer = MyW.GetNd
            Dim LeftPress As Double
            For J As Integer = Nd To 0 Step -1
                If MyW.uFlowL(J, MyN) <> 0 Then
                    LeftPress = MyW.uFlowL(J, MyN)
                    Exit For
                End If
            Next
            Dim RightPress As Double
            For J As Integer = Nd To 0 Step -1
                If MyW.uFlowR(J, MyN) <> 0 Then
                    RightPress = MyW.uFlowR(J, MyN)
                    Exit For
                End If
            Next

            Dim xLeft As Double = x(0)

            Dim xCoast As Double = B / 2

            ' Only lines whose end points differ in y, and that are not flagged at the bottom, are
            ' updated. Lines facing +x take the left flow profile at each point's elevation; the
            ' others take the right one. Lines with equal end y, such as the base, are left
            ' untouched.
            For Each RLine In RL
                If RLine.xp IsNot Nothing Then
                    Dim nP1 As Integer = RLine.uFlow.GetUpperBound(0)
                    Dim ydash As Double = RLine.xp(0)
                    Dim yDash_d As Double = RLine.xp(nP1)

                    If RLine.yp(0) <> RLine.yp(nP1) Then
                        If RLine.IsAtBot(0) <> True Then
                            If RLine.xDir(0) > 0 Then
                                For J = 0 To nP1
                                    RLine.uFlow(J, MyN) = MyW.FindValAtEL(MyN, MyW.uFlowL, RLine.yp(J))
                                Next

                            Else
                                For J = 0 To nP1
                                    RLine.uFlow(J, MyN) = MyW.FindValAtEL(MyN, MyW.uFlowR, RLine.yp(J))
                                Next
                            End If
                        End If
                    End If
                End If

            Next

        End Sub

    End Class

End Module
