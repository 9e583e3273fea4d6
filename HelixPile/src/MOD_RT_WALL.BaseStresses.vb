' Computes the soil reaction under the base of a retaining-type wall, and repeats the wall
' stability check for each block boundary of a wall. Calc_RT_Wall_AllBlocks crops the wall at each
' block and analyses the crop through Calc_RT_Wall_Factors, using a separate copy of the stage. It
' stores the outcome in that block's result slot and folds the lowest toe safety factors back into
' the caller's stage. Calc_RT_Wall_BaseStresses turns the vertical resultant and net moment into a
' trapezoidal or triangular base pressure and writes it into the stress arrays of the wall's base
' lines for analysis step MyN. It hands the contact-zone ends, the minimum pressure and the peak
' pressure back to its caller. Report text is written only when the scratch writer or XML report
' object is present.
Option Strict Off
Option Explicit On
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODsoils
Imports HelixPile.MOD_StageClass
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Repeats the wall analysis for each sub-wall that starts at block k and runs upward, for k
    ''' from 1 to the last block. Nothing runs when R has one block or none. Apart from report text,
    ''' this method changes ST itself only by lowering its toe safety factors.
    ''' </summary>
    Public Sub Calc_RT_Wall_AllBlocks(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef DR_Side As Integer, ByRef Windex As Integer, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef ImpactWindex As Integer, ByRef Wres As WallResults, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim i As Integer
        Dim RCrop As RT_Wall
        Dim Xmin As Double
        Dim k As Integer
        Dim MyStCp As Stage
        Dim HoldSup As List(Of MOD_Supports.Support)

        ' Block 0 is never used as a cut; the first crop begins at block index 1.
        For k = 1 To R.Blocks.Count - 1 'begin where the real problem begins in the wall. The block that starts with the first MOD_no block is the feed in from the retained height

            RCrop = New RT_Wall
            ' The crop holds block k and every block above it; the New RT_Wall created just before
            ' is replaced at once by the returned wall.
            RCrop = R.GenerateFromBlockNumberAndAbove(k, DS.ProjectInfo, MyN, MyW, DS.GetNumberOfStages)

            ' Lowest y of the cropped wall, used both as the elevation reported for the block and
            ' as the floor below which supports are dropped.
            Xmin = Array_FindMin(RCrop.y)
            MyStCp = New Stage
            ' Each block run gets its own Stage filled from ST, so factors computed for one crop
            ' are not carried into the next crop through the stage object.
            ST.Copy(MyStCp, True, True, True, True)
            HoldSup = New List(Of MOD_Supports.Support)
            If DS.Supports.Count > 0 Then
                For i = 0 To DS.Supports.Count - 1
                    ' Only supports more than 0.01 above the crop's lowest point are kept. With
                    ' Xmin = 10.00, a support at Z = 10.005 is left out while one at 10.02 is
                    ' passed on, so supports sitting at the cut level do not act on the cropped
                    ' wall.
                    If DS.Supports(i).Z > Xmin + 1 / 100 Then HoldSup.Add(DS.Supports(i))
                Next i
            End If
            If ST.MyXML IsNot Nothing Then
                ' k is zero-based, so the report numbers the block as k + 1.
                ST.MyXML.Add_SimpleText("Calculate wall stability above block " & k + 1 & " with lowest El. " & Math.Round(Xmin, 3))
            End If

            ' The crop's lowest elevation, the filtered support list and the block index k go in
            ' with the crop. Narration goes to ST.MyXML, so every block appears in the parent
            ' stage's report.
            Calc_RT_Wall_Factors(MyN, RCrop, MyW, Xwall, Ywall, MyStCp, GWT, MyB, MyU, MySoils, DS, DR_Side, Windex, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, CC, UseCustomLineMode, ImpactWindex, Wres, True, MyScratch, True, Xmin, P3, HoldSup, True, k, ST.MyXML)
            ' Hands the block run's stage and crop to the result slot for block k at step MyN.
            R.MyBlockResults(k).PassFromStage(MyStCp, RCrop, MyN)

            ' ST keeps the lowest passive and rotational toe factors found across itself and all
            ' crops checked so far; 2.1 in ST and 1.6 in a crop leave 1.6.
            ST.ToeFSpas = Math.Min(ST.ToeFSpas, MyStCp.ToeFSpas)
            ST.ToeFSrot = Math.Min(ST.ToeFSrot, MyStCp.ToeFSrot)
            ' The embedment factor is reset on each pass to the smaller of the two running minima,
            ' not compared with its own earlier value.
            ST.ToeFSembed = Math.Min(ST.ToeFSpas, ST.ToeFSrot)
        Next k
    End Sub



    ''' <summary>
    ''' Builds the base contact pressure from Nres, the net moment Mres - Mdr and the base width
    ''' LBASE, then spreads it along the wall's base lines. Nres must be nonzero, since it divides.
    ''' On return, Xmin and Xmax hold the ends of the loaded zone and MyQmin holds the smaller end
    ''' pressure. The function value is the larger end pressure, and Subscript is appended to the q
    ''' labels in the XML report.
    ''' </summary>
    Function Calc_RT_Wall_BaseStresses(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef Mdr As Double, ByRef Mres As Double, ByRef Nres As Double, ByRef Xres As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef Xmin As Double, ByRef Xmax As Double, ByRef MyQmin As Double, ByRef LBASE As Double, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, Optional Subscript As String = "") As Double
        'Xmin and Xmax are the location stress minimum and maximum stress points
        Dim s As Double
        ' Abutments and retaining walls spread the loads over their width s into the page; every
        ' other wall type uses s = 1.
        If R.GeneralType = enumGeneralWallType.Abutment Or R.GeneralType = enumGeneralWallType.RetainingWall Then s = R.AbutmentWidth Else s = 1

        Dim LBDisp As Double
        Dim eXX As Double
        Dim Qmax As Double
        Dim Qmin As Double
        Dim XTtemp As Double
        Dim QLeft As Double
        Dim QRight As Double
        Dim XLeft As Double
        Dim XRight As Double
        Dim BlockCopy As Integer
        Dim Linecopy As Integer
        Dim PointCopy As Integer
        Dim NP1 As Integer


        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    G. Calculation of the load under the base of the wall")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The base point coordinates of the stress are: Xmin = " & Xmin & " and Xmax = " & Xmax)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Loads are distributed over s= " & Math.Round(s, 3) & MyI.UnitL & " into the page.")
        ' B is taken from LBASE as given, not recomputed from Xmax - Xmin.
        LBDisp = LBASE
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    B = Xmax - Xmin = " & LBDisp)

        If MyXML IsNot Nothing Then
            MyXML.Add_SimpleText("G. Calculation of base stresses under wall")
            MyXML.Add_SimpleText("The base point coordinates of the stress are: Xmin = " & Math.Round(Xmin, 3) & " and Xmax = " & Math.Round(Xmax, 3))
            MyXML.Add_SimpleText("Loads are distributed over s= " & Math.Round(s, 3) & MyI.UnitL & " into the page.")
        End If

        ' The loaded zone starts as the full base; only the triangular branches narrow it.
        XRight = Xmax
        XLeft = Xmin
        ' (Mres - Mdr)/Nres is the lever arm of the resultant, and eXX is its offset from
        ' mid-base. Example: B = 3, Nres = 100 and Mres - Mdr = 120 give a lever arm of 1.2 and
        ' eXX = 1.5 - 1.2 = 0.3.
        eXX = LBDisp / 2 - (Mres - Mdr) / Nres
        If MyXML IsNot Nothing Then MyXML.Add_OneParameterMergeTwoParameterFraction("e", "xx", "0.5 B", "", "-", "Mres-Mdr", "", "N", "res", Math.Round(eXX, 3), MyI.UnitL & "  reaction eccentricity")

        'possibility of zero moment at front foot and zero sigma at front toe is possible.
        If eXX < -LBDisp / 6 Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Eccentricity from wall centroid X is smaller than -B/6 due to large resisting forces. Set to -B/6 to permit computations, eXX.init = " & Math.Round(eXX, 3))
            If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Eccentricity from wall centroid X is smaller than -B/6 due to large resisting forces. Set to -B/6 to permit computations, eXX.init = " & Math.Round(eXX, 3))
            ' Clamping at -B/6 puts a large negative offset at the edge of the trapezoid case,
            ' where the formula's Qmax end falls to exactly zero; B = 3 caps eXX at -0.5.
            eXX = -LBDisp / 6
        End If

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Eccentricity from wall centroid X: eXX = B / 2 - (Mres - Mdr) / Nres = " & Math.Round(eXX, 3))


        'determine the soil pressure distribution at the base of the SHEETPILE wall
        If DR_Side <= 0 Then
            ' When DR_Side is zero or negative, Qmax is placed at the right end; the mirrored
            ' block further down places it at the left end.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Left side is driving so right side base stress is greatest")


            'determine the soil pressure distribution at the base of the SHEETPILE wall
            If eXX <= LBDisp / 6 And eXX >= -LBDisp / 6 Then 'the reaction is a trapezoidal shape
                ' Inside the middle third (|eXX| <= B/6) the whole base is in contact. In the
                ' example, with s = 1 and B/6 = 0.5, Qmax = (100/3)(1 + 0.6) = 53.33 and Qmin =
                ' (100/3)(0.4) = 13.33; their mean times B gives back 100.
                Qmax = (Nres / LBDisp) * (1 + 6 * eXX / LBDisp) / s
                Qmin = (Nres / LBDisp) * (1 - 6 * eXX / LBDisp) / s
                ' Qmax goes to the right end here because the left side drives.
                QLeft = Qmin
                QRight = Qmax
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a trapezoidal distributed load. The base point coordinates are: Xleft = " & XLeft & " and Xright = " & XRight)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(Qmax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(Qmin, 3))

                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleText("Base reaction is a trapezoidal distributed load. The base point coordinates are: Xleft = " & Math.Round(XLeft, 3) & " and Xright = " & Math.Round(XRight, 3))
                    MyXML.Add_SimpleEqual("q", "max" & Subscript, "(Nres / B)(1 + 6 eXX / B)/ S = " & Math.Round(Qmax, MyI.RoundF + 2), MyI.UnitS & " right side")
                    MyXML.Add_SimpleEqual("q", "min" & Subscript, "(Nres / B) (1 - 6 eXX / B)/S  = " & Math.Round(Qmin, MyI.RoundF + 2), MyI.UnitS & " left side")
                End If


            ElseIf eXX > LBDisp / 6 Then
                ' Beyond B/6 only a triangle of contact remains. Example: B = 3, Nres = 100 and
                ' Mres - Mdr = 60 give eXX = 0.9, so Qmax = 400 / (3 x 1.2) = 111.11, and the
                ' pressure falls to zero at the other end.
                Qmax = (4 * Nres / (3 * (LBDisp - 2 * eXX))) / s
                Qmin = 0
                ' The contact length is 2 Nres / Qmax before dividing by s. Since Qmax already
                ' carries 1/s, the two cancel and the length does not depend on s. In the example
                ' it is 200 / 111.11 = 1.8, three times the 0.6 lever arm, and the triangle 0.5 x
                ' 111.11 x 1.8 carries the full 100.
                XTtemp = (2 * Nres / Qmax) / s
                XRight = Xmax
                ' The triangle is anchored at the right edge and reaches leftward, so XLeft moves
                ' inside the base.
                XLeft = XRight - XTtemp
                QLeft = Qmin
                QRight = Qmax
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & XLeft & " and Xright = " & XRight)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(Qmax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & Qmin)

                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleText("Base reaction is a triangular distributed load. The base point coordinates are: Xleft = " & Math.Round(XLeft, 3) & " and Xright = " & Math.Round(XRight, 3))
                    MyXML.Add_SimpleEqual("q", "max" & Subscript, "(4 Nres / (3 (B - 2  eXX)))/S = " & Math.Round(Qmax, MyI.RoundF + 2), MyI.UnitS & " right side")
                    MyXML.Add_SimpleEqual("q", "min" & Subscript, "0  = " & Math.Round(Qmin, MyI.RoundF + 2), MyI.UnitS & " left side")
                End If



            Else
                ' |eXX| lets the triangle formula take a negative offset, with the peak put on the
                ' left end.
                Qmax = (4 * Nres / (3 * (LBDisp - 2 * Math.Abs(eXX)))) / s
                Qmin = 0
                XLeft = Xmin
                XTtemp = Nres / (2 * Qmax) / s
                XRight = XLeft + XTtemp
                QLeft = Qmax
                QRight = Qmin

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & XLeft & " and Xright = " & XRight)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * Abs(eXX))))/S = " & Math.Round(Qmax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & Qmin)

                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleText("Base reaction is a triangular distributed load. The base point coordinates are: Xleft = " & Math.Round(XLeft, 3) & " and Xright = " & Math.Round(XRight, 3))
                    MyXML.Add_SimpleEqual("q", "max" & Subscript, "(4 Nres / (3 (B - 2  |eXX|)))/S = " & Math.Round(Qmax, MyI.RoundF + 2), MyI.UnitS & " left side")
                    MyXML.Add_SimpleEqual("q", "min" & Subscript, "0  = " & Math.Round(Qmin, MyI.RoundF + 2), MyI.UnitS & " right side")
                End If

            End If

        Else

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Right side is driving so left side base stress is greatest")


            'determine the soil pressure distribution at the base of the SHEETPILE wall
            If eXX <= LBDisp / 6 And eXX >= -LBDisp / 6 Then
                'the reaction is a trapezoidal shape
                'Q max = P'/B*(1+6*eX/B) (EM1110-2-2502)
                Qmax = (Nres / LBDisp) * (1 + 6 * eXX / LBDisp) / s
                'Q min = P'/B*(1-6*eX/B) (EM1110-2-2502)
                Qmin = (Nres / LBDisp) * (1 - 6 * eXX / LBDisp) / s
                ' The right side drives, so the larger pressure goes to the left end; in the
                ' trapezoid example QLeft = 53.33 and QRight = 13.33.
                QLeft = Qmax
                QRight = Qmin

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a trapezoidal distributed load. The base point coordinates are: Xleft = " & XLeft & " and Xright = " & XRight)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(Qmax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(Qmin, 3))

                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleText("Base reaction is a trapezoidal distributed load. The base point coordinates are: Xleft = " & Math.Round(XLeft, 3) & " and Xright = " & Math.Round(XRight, 3))
                    MyXML.Add_SimpleEqual("q", "max" & Subscript, "(Nres / B)(1 + 6 eXX / B)/ S = " & Math.Round(Qmax, MyI.RoundF + 2), MyI.UnitS & " left side")
                    MyXML.Add_SimpleEqual("q", "min" & Subscript, "(Nres / B) (1 - 6 eXX / B)/S  = " & Math.Round(Qmin, MyI.RoundF + 2), MyI.UnitS & " right side")
                End If

            ElseIf eXX > LBDisp / 6 Then
                'the reaction is a triangular shape
                'Q max = 4*P'/(3*(B-2*eX)) (EM1110-2-2502)
                Qmax = (4 * Nres / (3 * (LBDisp - 2 * eXX))) / s
                'Q min = 0
                Qmin = 0
                'the leng dist is from Xmin (left side) to width of pressure zero to zero
                XLeft = Xmin
                ' The contact length is measured rightward from Xmin; the example's 1.8 gives
                ' XRight = Xmin + 1.8.
                XTtemp = (2 * Nres / Qmax) / s
                XRight = XLeft + XTtemp
                QLeft = Qmax
                QRight = Qmin

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & XLeft & " and Xright = " & XRight)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(Qmax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & Qmin)

                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleText("Base reaction is a triangular distributed load. The base point coordinates are: Xleft = " & Math.Round(XLeft, 3) & " and Xright = " & Math.Round(XRight, 3))
                    MyXML.Add_SimpleEqual("q", "max" & Subscript, "(4 Nres / (3 (B - 2  eXX)))/S = " & Math.Round(Qmax, MyI.RoundF + 2), MyI.UnitS & " left side")
                    MyXML.Add_SimpleEqual("q", "min" & Subscript, "0  = " & Math.Round(Qmin, MyI.RoundF + 2), MyI.UnitS & " right side")
                End If


            Else
                'the reaction is a triangular shape

                ' this is the mirror image of the center loaded model located at XRight in the condition where the sheetpile toe is driving and the large positive moment causes a very very large negative eccentricity

                'Q max = 4*P'/(3*(B-2*eX)) (EM1110-2-2502)
                Qmax = (4 * Nres / (3 * (LBDisp - 2 * Math.Abs(eXX)))) / s
                'Q min = 0
                Qmin = 0
                'the length dist is from the the right side (Xmax) to a location of zero load at the wall toe
                XRight = Xmax
                ' The peak sits at Xmax and the zero point lies 2 Nres / Qmax (before dividing by
                ' s) to its left.
                XTtemp = 2 * Nres / Qmax / s
                XLeft = Xmax - XTtemp
                QRight = Qmax
                QLeft = Qmin

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & XLeft & " and Xright = " & XRight)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(Qmax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & Qmin)

                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleText("Base reaction is a triangular distributed load. The base point coordinates are: Xleft = " & Math.Round(XLeft, 3) & " and Xright = " & Math.Round(XRight, 3))
                    MyXML.Add_SimpleEqual("q", "max" & Subscript, "(4 Nres / (3 (B - 2  |eXX|)))/S = " & Math.Round(Qmax, MyI.RoundF + 2), MyI.UnitS & " right side")
                    MyXML.Add_SimpleEqual("q", "min" & Subscript, "0  = " & Math.Round(Qmin, MyI.RoundF + 2), MyI.UnitS & " left side")
                End If

            End If

        End If

        '13. Distribute the reaction over the next line
        'this portion of the program addresses distributing the reaction over the next line
        NP1 = R.RL.GetUpperBound(0)
        ' Writes the pressure into each base line's per-point stress arrays at column MyN. The
        ' three loops differ only in how the line's inclination enters st and sy.
        If R.useUserPTS Then
            ' Any exception inside is swallowed: lines already processed stay written, the rest
            ' are left untouched, and the function still returns the peak pressure.
            Try
                For Linecopy = 0 To NP1

                    If R.RL(Linecopy).xp IsNot Nothing Then
                        ' Only lines flagged at their first point as at the bottom or as key
                        ' receive base pressure; other lines keep whatever stresses they already
                        ' held.
                        If R.RL(Linecopy).IsAtBot IsNot Nothing AndAlso (R.RL(Linecopy).IsAtBot(0) Or R.RL(Linecopy).IsKey(0)) Then 'second argument if for the base of the wall as a straight line. IF IT IS NOT AT BASE, THEN SKIP THIS LINE
                            PointCopy = R.RL(Linecopy).xp.GetUpperBound(0)
                            ' Lines whose first and last x are equal, that is vertical lines,
                            ' receive no base pressure.
                            If R.RL(Linecopy).xp(0) <> R.RL(Linecopy).xp(PointCopy) Then

                                ' Angle of the chord from the last point to the first; only the
                                ' magnitude of its cosine is used, so the direction of travel
                                ' along the line does not change the result.
                                Dim Rot As Double = Mod_Math.FindAnglefromX(R.RL(Linecopy).xp(PointCopy), R.RL(Linecopy).yp(PointCopy), R.RL(Linecopy).xp(0), R.RL(Linecopy).yp(0))
                                ' A level line gives CosRot = 1; a line inclined at 30 degrees
                                ' gives 0.866, which raises the divided stress by about 15
                                ' percent.
                                Dim CosRot As Double = Math.Abs(Math.Cos(Rot))

                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The current RT wall line " & Linecopy & " at base is inclined at " & Math.Round(Rot * 180 / Math.PI, 3) & " deg")
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Base stresses adjusted by cos of above angle.")

                                For BlockCopy = 0 To PointCopy
                                    ' Points outside XLeft..XRight are set to zero, so in the
                                    ' triangular cases the stress stops where contact is lost.
                                    If R.RL(Linecopy).xp(BlockCopy) >= XLeft And R.RL(Linecopy).xp(BlockCopy) <= XRight Then
                                        ' Reads the pressure at this point's x from the end values
                                        ' (XLeft, QLeft) and (XRight, QRight) of the distribution.
                                        XTtemp = Mod_Math.Find_VALinBetweenX(R.RL(Linecopy).xp(BlockCopy), XLeft, QLeft, XRight, QRight)
                                        ' With user points, st carries the value divided by CosRot
                                        ' and sy carries the plain value.
                                        R.RL(Linecopy).st(BlockCopy, MyN) = XTtemp / CosRot
                                        R.RL(Linecopy).sy(BlockCopy, MyN) = XTtemp
                                    Else
                                        R.RL(Linecopy).sy(BlockCopy, MyN) = 0
                                        R.RL(Linecopy).st(BlockCopy, MyN) = 0
                                    End If
                                Next BlockCopy
                            End If
                        End If
                    End If
                Next Linecopy
            Catch ex As Exception

            End Try
        Else
            Try
                ' For cantilever walls the division by CosRot goes to sy, while st keeps the plain
                ' value.
                If R.Type = enumWallType.CantileverWall Then
                    For Linecopy = 0 To NP1
                        If R.RL(Linecopy).xp IsNot Nothing Then
                            If R.RL(Linecopy).IsAtBot IsNot Nothing AndAlso (R.RL(Linecopy).IsAtBot(0) Or R.RL(Linecopy).IsKey(0)) Then 'second argument if for the base of the wall as a straight line. IF IT IS NOT AT BASE, THEN SKIP THIS LINE
                                PointCopy = R.RL(Linecopy).xp.GetUpperBound(0)
                                If R.RL(Linecopy).xp(0) <> R.RL(Linecopy).xp(PointCopy) Then
                                    Dim CosRot As Double = Math.Abs(Math.Cos(Mod_Math.FindAnglefromX(R.RL(Linecopy).xp(PointCopy), R.RL(Linecopy).yp(PointCopy), R.RL(Linecopy).xp(0), R.RL(Linecopy).yp(0))))
                                    For BlockCopy = 0 To PointCopy
                                        If R.RL(Linecopy).xp(BlockCopy) >= XLeft And R.RL(Linecopy).xp(BlockCopy) <= XRight Then
                                            XTtemp = Mod_Math.Find_VALinBetweenX(R.RL(Linecopy).xp(BlockCopy), XLeft, QLeft, XRight, QRight)
                                            R.RL(Linecopy).st(BlockCopy, MyN) = XTtemp
                                            R.RL(Linecopy).sy(BlockCopy, MyN) = XTtemp / CosRot
                                        Else
                                            R.RL(Linecopy).sy(BlockCopy, MyN) = 0
                                            R.RL(Linecopy).st(BlockCopy, MyN) = 0
                                        End If
                                    Next BlockCopy
                                End If
                            End If
                        End If
                    Next Linecopy
                Else
                    ' Other wall types ignore the inclination and store the same pressure in both
                    ' sy and st.
                    For Linecopy = 0 To NP1
                        If R.RL(Linecopy).xp IsNot Nothing Then
                            If R.RL(Linecopy).IsAtBot IsNot Nothing AndAlso (R.RL(Linecopy).IsAtBot(0) Or R.RL(Linecopy).IsKey(0)) Then 'second argument if for the base of the wall as a straight line. IF IT IS NOT AT BASE, THEN SKIP THIS LINE
                                PointCopy = R.RL(Linecopy).xp.GetUpperBound(0)
                                If R.RL(Linecopy).xp(0) <> R.RL(Linecopy).xp(PointCopy) Then
                                    For BlockCopy = 0 To PointCopy
                                        If R.RL(Linecopy).xp(BlockCopy) >= XLeft And R.RL(Linecopy).xp(BlockCopy) <= XRight Then
                                            XTtemp = Mod_Math.Find_VALinBetweenX(R.RL(Linecopy).xp(BlockCopy), XLeft, QLeft, XRight, QRight)
                                            R.RL(Linecopy).sy(BlockCopy, MyN) = XTtemp
                                            R.RL(Linecopy).st(BlockCopy, MyN) = XTtemp
                                        Else
                                            R.RL(Linecopy).sy(BlockCopy, MyN) = 0
                                            R.RL(Linecopy).st(BlockCopy, MyN) = 0
                                        End If
                                    Next BlockCopy
                                End If
                            End If
                        End If
                    Next Linecopy
                End If
            Catch ex As Exception

            End Try

        End If

        'prepare for merge
        Xmin = XLeft
        ' The caller receives the loaded zone's ends through Xmin and Xmax: the unchanged base
        ' ends for the trapezoid cases, the narrowed zone for the triangular ones.
        Xmax = XRight
        ' MyQmin gets the lower end pressure, which is 0 whenever the contact is triangular.
        MyQmin = Qmin

        ' The larger end pressure is returned whichever side holds it, for example 53.33 in the
        ' trapezoid example.
        Return Math.Max(QLeft, QRight)

    End Function


End Module
