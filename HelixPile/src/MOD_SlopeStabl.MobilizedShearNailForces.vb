' Turns the supports and soil nails of a design section into per-unit forces on the slices of a
' sliding surface for stage MyN, and totals the nail shear each slice mobilizes. For each active
' support or nail a capacity or tension is chosen, scaled by a mobilization factor where one
' applies, and divided by its spacing S. The result goes either to
' Force_GenerateNormalNailForcesToSlices at the slice that holds the anchor point, or to
' Force_GenerateMomentsForcesToSlices at a computed point X, Z. The mobilized-shear path needs its
' calls in order: MP_ResetMobShearResults zeroes Nnails, FrNail and tBnails on every slice, then
' the placement methods run, and MP_MobShearCalculate combines the fields last. The nail methods
' share state across calls through S.NailForces, NailXint, NailZint and NailIint, the NailT and
' NailTC arrays, DR_Side, and each nail's FxMAX, T and intersection arrays.
Imports HelixPile.MODsoils
Imports System.Xml.Serialization
Imports DeepEx
Imports HelixPile.MOD_SoilCodes
Imports System.Text.Json.Serialization

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface
        ''' <summary>
        ''' Places active supports onto slices, with the force chosen by SL.SUP_Type: 0 reads Fx, 1
        ''' reads Pall and 2 reads Pult. Value 3 places nothing. The support Type decides whether
        ''' the force goes on the anchor slice or the right-wall end slice, and whether a
        ''' mobilization factor or MSE capacity limits it.
        ''' </summary>
        Public Sub MP_PlaceSupportFxFyMXY_MobilizedShear(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef SL As SlopeSearch, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim X As Double
            Dim Z As Double
            Dim tempA As Double
            Dim tempB As Double
            Dim tempFlag As Integer
            Dim tempIndx As Integer
            ' With an empty Supports list the method returns without touching any slice.
            If DS.Supports.Count <> 0 Then
                ' Starts at 1 and changes only when EFF_Tieback or the MSE branch assigns it, so a
                ' value set for one support stays until the next assignment.
                Dim MOB_FACTOR As Double = 1
                Select Case SL.SUP_Type
                    Case 3
                    'DO NOTHING
                    Case Else
                        ' Any exception ends the whole loop with no report, and forces already
                        ' sent to slices stay applied.
                        Try


                            Dim i As Integer
                            For i = 0 To DS.Supports.Count - 1
                                ' Only supports flagged active for stage MyN contribute, so a
                                ' support added in a later stage has no effect on earlier stage
                                ' surfaces.
                                If DS.Supports(i).IsActive(MyN) = True Then
                                    Dim Indx As Integer = -1
                                    Dim Indx2 As Integer = -1
                                    Dim Indx3 As Integer = -1
                                    ' Finds the slice at the support's wall index near its X, Z
                                    ' head. A negative result means the surface misses the anchor
                                    ' slice, and the support is skipped whatever its Type.
                                    Indx = ReturnSliceAtWallIndex(S.Slices, DS.Supports(i).WallIndex, True, DS, DS.Supports(i).X, DS.Supports(i).Z)
                                    If Indx >= 0 Then
                                        Select Case DS.Supports(i).Type
                                            Case 0
                                                ' A right-wall end index is looked up only when the
                                                ' section uses a right wall and the support has an
                                                ' end index. If one is found, the force goes to that
                                                ' end slice instead of the anchor slice.
                                                If DS.UseRightWall = True And DS.Supports(i).WallIndexEnd >= 0 Then
                                                    Indx2 = ReturnSliceAtWallIndex(S.Slices, DS.Supports(i).WallIndexEnd, False, DS, DS.Supports(i).X, DS.Supports(i).Z)
                                                End If
                                                ' Converts degrees to radians, and the force angle
                                                ' points the opposite way. For example, 15° gives
                                                ' 0.2618 rad and a force angle of 0.2618 + π =
                                                ' 3.4034 rad.
                                                Dim theAng As Double = DS.Supports(i).Angle * Math.PI / 180
                                                Dim theAngFORCE As Double = theAng + Math.PI
                                                Dim NewFORCE As Double

                                                Select Case SL.SUP_Type
                                                    Case 0
                                                        NewFORCE = DS.Supports(i).Fx(MyN)
                                                    Case 1
                                                        NewFORCE = DS.Supports(i).Pall(MyN)
                                                    Case 2
                                                        NewFORCE = DS.Supports(i).Pult(MyN)
                                                End Select

                                                ' Makes the force negative and divides it by the
                                                ' spacing S to get a per-unit value. For example,
                                                ' Pall 100 with S = 2 gives -50.
                                                NewFORCE = -NewFORCE / DS.Supports(i).S

                                                If Indx2 < 0 Then

                                                    ' EFF_Tieback returns the mobilization factor and,
                                                    ' through ByRef, also sets X, Z, Indx3 and tempFlag.
                                                    ' Indx3 must come back non-negative for the support
                                                    ' to be placed.
                                                    MOB_FACTOR = EFF_Tieback(MyN, DS.Supports(i), S, MyB, P3.Tiebacks, tempA, tempB, DR_Side, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, X, Z, Indx3, tempFlag, UseCustomLineMode, UseSlopeCodeB, P3)
                                                    ' The factor is rounded to three decimals before the
                                                    ' test, so 1.0004 still passes as 1.0, while 1.0006
                                                    ' rounds to 1.001 and the support is not placed.
                                                    If Indx3 >= 0 And Math.Round(MOB_FACTOR, 3) <= 1.0 Then

                                                        Select Case SL.SUP_Type
                                                            Case 0
                                                                ' The raw force is read again because NewFORCE was
                                                                ' already negated and divided above, and the factor
                                                                ' must scale the unscaled value.
                                                                NewFORCE = DS.Supports(i).Fx(MyN)
                                                            Case 1
                                                                NewFORCE = DS.Supports(i).Pall(MyN)
                                                            Case 2
                                                                NewFORCE = DS.Supports(i).Pult(MyN)
                                                        End Select

                                                        ' For example, Pall 100, factor 0.6 and S = 2 give
                                                        ' -100 × 0.6 / 2 = -30, applied at the reversed
                                                        ' angle.
                                                        NewFORCE = -NewFORCE * MOB_FACTOR / DS.Supports(i).S
                                                        theAngFORCE = theAng + Math.PI
                                                        S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, theAngFORCE, DR_Side)
                                                    End If
                                                Else

                                                    ' Steps back from the head along the support angle
                                                    ' by the free length Lfree. For example, head X =
                                                    ' 10, angle 0 and Lfree 5 give X = 5 and Z
                                                    ' unchanged. This point is where the moment force
                                                    ' acts on the end slice.
                                                    X = DS.Supports(i).X - Math.Cos(theAng) * DS.Supports(i).Lfree
                                                    Z = DS.Supports(i).Z - Math.Sin(theAng) * DS.Supports(i).Lfree
                                                    ' This is the only call in the file that passes True
                                                    ' as the last argument; the other moment-force calls
                                                    ' pass False.
                                                    S.Slices(Indx2).Force_GenerateMomentsForcesToSlices(NewFORCE, X, Z, theAngFORCE, DR_Side, True)
                                                End If
                                            ' For these Types the force is the scaled capacity
                                            ' applied at theAng itself, not the reversed angle. It
                                            ' is placed only when no right-wall end slice is
                                            ' found, and no mobilization factor is applied.
                                            Case 1, 3

                                                Dim theAng As Double = DS.Supports(i).Angle * Math.PI / 180
                                                Dim theAngFORCE As Double = theAng + Math.PI
                                                Dim NewFORCE As Double
                                                Select Case SL.SUP_Type
                                                    Case 0
                                                        NewFORCE = DS.Supports(i).Fx(MyN)
                                                    Case 1
                                                        NewFORCE = DS.Supports(i).Pall(MyN)
                                                    Case 2
                                                        NewFORCE = DS.Supports(i).Pult(MyN)
                                                End Select

                                                NewFORCE = -NewFORCE / DS.Supports(i).S

                                                ' Indx2 is reset here so that only this branch's
                                                ' lookup decides whether the anchor slice receives
                                                ' the force.
                                                Indx2 = -1

                                                If DS.UseRightWall = True And DS.Supports(i).WallIndexEnd >= 0 Then
                                                    Indx2 = ReturnSliceAtWallIndex(S.Slices, DS.Supports(i).WallIndexEnd, False, DS, DS.Supports(i).X, DS.Supports(i).Z)
                                                End If

                                                If Indx2 < 0 Then
                                                    S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, theAng, DR_Side)
                                                End If
                                            Case 2
                                                'Soil Nail

                                                Dim theAng As Double = DS.Supports(i).Angle * Math.PI / 180
                                                Dim theAngFORCE As Double = theAng + Math.PI
                                                Dim NewFORCE As Double

                                                Select Case SL.SUP_Type
                                                    Case 0
                                                        NewFORCE = DS.Supports(i).Fx(MyN)
                                                    Case 1
                                                        NewFORCE = DS.Supports(i).Pall(MyN)
                                                    Case 2
                                                        NewFORCE = DS.Supports(i).Pult(MyN)
                                                End Select

                                                NewFORCE = -NewFORCE / DS.Supports(i).S


                                                ' The point at the end of the free length is
                                                ' computed the same way as in the right-wall branch.
                                                ' For example, X = 8, angle 90° and Lfree 3 give Z
                                                ' lowered by 3 with X unchanged.
                                                X = DS.Supports(i).X - Math.Cos(theAng) * DS.Supports(i).Lfree
                                                Z = DS.Supports(i).Z - Math.Sin(theAng) * DS.Supports(i).Lfree

                                                ' The lookup uses this instance's Slices, not
                                                ' S.Slices. The force is placed on the anchor slice
                                                ' only when that point lies in no slice of this
                                                ' instance.
                                                Indx2 = ReturnSliceIndexAtPoint(Slices, X, Z)

                                                If Indx2 < 0 Then
                                                    S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, theAng, DR_Side) 'Align with slice moment arm direction
                                                End If
                                            ' For this Type the force is always Fx divided by S,
                                            ' whatever SUP_Type is. It is neither negated nor
                                            ' reversed, so it acts along the support angle.
                                            Case 4
                                                Dim NewFORCE As Double = DS.Supports(i).Fx(MyN) / DS.Supports(i).S
                                                S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, DS.Supports(i).Angle * Math.PI / 180, DR_Side)
                                            ' Same handling as the previous Type: positive Fx over
                                            ' S along the support angle.
                                            Case 5
                                                Dim NewFORCE As Double = DS.Supports(i).Fx(MyN) / DS.Supports(i).S
                                                S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, DS.Supports(i).Angle * Math.PI / 180, DR_Side)
                                            ' These Types are limited by MSE reinforcement
                                            ' capacity. tempT is the tension found by
                                            ' CAP_MSE_Reinforcement_Tension, and the face
                                            ' connection strengths cap what can develop behind the
                                            ' surface.
                                            Case 8, 9, 10
                                                Dim theAng As Double = DS.Supports(i).Angle * Math.PI / 180
                                                Dim theAngFORCE As Double = theAng + Math.PI
                                                Dim NewFORCE As Double
                                                Select Case SL.SUP_Type
                                                    Case 0
                                                        NewFORCE = DS.Supports(i).Fx(MyN)
                                                    Case 1
                                                        NewFORCE = DS.Supports(i).Pall(MyN)
                                                    Case 2
                                                        NewFORCE = DS.Supports(i).Pult(MyN)
                                                End Select

                                                NewFORCE = -NewFORCE / DS.Supports(i).S

                                                ' Through ByRef this call also sets X, Z, Indx3 and
                                                ' tempIndx. Indx3 is used below as an index into
                                                ' sFu.
                                                Dim tempT As Double = CAP_MSE_Reinforcement_Tension(MyN, DS.Supports(i), S, MyB, tempA, tempB, DR_Side, MySoils, tempUserCode, DS, X, Z, Indx3, tempFlag, tempIndx)
                                                Dim tensFace As Double = DS.Supports(i).ReturnMSEfaceConnectionStrength(MyN)
                                                Dim tempTULT As Double = DS.Supports(i).ReturnMSEfaceConnectionStrengthULT(MyN)

                                                ' Nothing is placed unless the reinforcement is
                                                ' intersected (Indx3 ≥ 0) and has a positive
                                                ' tension.
                                                If Indx3 >= 0 And tempT > 0 Then
                                                    Select Case SL.SUP_Type
                                                        Case 0
                                                            NewFORCE = DS.Supports(i).Fx(MyN)
                                                            ' MOB_FACTOR becomes the ratio of available tension
                                                            ' to sFu(0), but the placed force for this case is
                                                            ' Fx, capped only by the face term.
                                                            MOB_FACTOR = tempT / DS.Supports(i).SoilReinfResults(MyN).sFu(0)
                                                            If tensFace > 0 Then
                                                                ' The cap is the face strength plus the drop in sFu
                                                                ' from index 0 to Indx3. For example, tensFace 20,
                                                                ' sFu(0) 50 and sFu(Indx3) 30 give a cap of 40, so
                                                                ' Fx 55 becomes 40.
                                                                NewFORCE = Math.Min(tensFace + (DS.Supports(i).SoilReinfResults(MyN).sFu(0) - DS.Supports(i).SoilReinfResults(MyN).sFu(Indx3)), NewFORCE)
                                                            End If
                                                        Case 1
                                                            NewFORCE = DS.Supports(i).PallSTR(MyN)
                                                            ' The allowable structural value is also capped by
                                                            ' the geotechnical tension divided by FS_GEO. For
                                                            ' example, PallSTR 60, tempT 90 and FS_GEO 1.5 give
                                                            ' min(60, 60) = 60.
                                                            NewFORCE = Math.Min(NewFORCE, tempT / DS.Supports(i).FS_GEO(MyN))
                                                            If tensFace > 0 Then
                                                                NewFORCE = Math.Min(tensFace + (DS.Supports(i).SoilReinfResults(MyN).sFu(0) - DS.Supports(i).SoilReinfResults(MyN).sFu(Indx3)), NewFORCE)
                                                            End If
                                                        Case 2
                                                            NewFORCE = DS.Supports(i).PultSTR(MyN)
                                                            ' For ultimate values, tempT caps PultSTR directly,
                                                            ' and the ultimate face strength caps it when
                                                            ' positive.
                                                            NewFORCE = Math.Min(NewFORCE, tempT)
                                                            If tempTULT > 0 Then
                                                                NewFORCE = Math.Min(tempTULT + (DS.Supports(i).SoilReinfResults(MyN).sFu(0) - DS.Supports(i).SoilReinfResults(MyN).sFu(Indx3)), NewFORCE)
                                                            End If

                                                    End Select

                                                    ' The capped force is negated, divided by S and
                                                    ' applied at the reversed angle, the same as the
                                                    ' EFF_Tieback branch.
                                                    NewFORCE = -NewFORCE / DS.Supports(i).S
                                                    theAngFORCE = theAng + Math.PI
                                                    S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, theAngFORCE, DR_Side)
                                                End If

                                        End Select
                                    End If

                                End If
                            Next
                        Catch ex As Exception
                        End Try
                End Select
            End If
        End Sub
        ''' <summary>
        ''' Applies the tension of each active soil nail, and optionally its shear, as moment forces
        ''' at the nail's intersection X, Z. Before spacing, tension and shear are scaled by
        ''' MOB_FACTOR. IsActiveB turns the tension sign with Flip. NailsAreInteresectedB comes back
        ''' True only if at least one nail has positive scaled tension.
        ''' </summary>
        Public Sub SoilNail_AddForcesToSlidingMass(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef SL As SlopeSearch, ByRef MOB_FACTOR As Double, ByRef NailsAreInteresectedB As Boolean, ByRef IsActiveB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            NailsAreInteresectedB = False
            Dim X As Double
            Dim Z As Double
            Dim tempA As Double
            Dim tempB As Double
            Dim Flip As Integer
            ' Flip is -1 when IsActiveB is True and 1 otherwise; it multiplies only the tension,
            ' not the shear.
            If IsActiveB = True Then
                Flip = -1
            Else
                Flip = 1
            End If
            ' Count - 1 ≥ 0 is the same test as a non-empty SoilNails list.
            If DS.SoilNails.Count - 1 >= 0 Then
                Try
                    For i = 0 To DS.SoilNails.Count - 1
                        If DS.SoilNails(i).IsActive(MyN) = True Then
                            Dim Indx As Integer
                            Dim Indx2 As Integer = -1
                            Dim Indx3 As Integer


                            ' Through ByRef this sets the intersection X, Z, the slice index Indx
                            ' and the shear index Indx2. Indx is used unchecked below, so the
                            ' tension must be positive only when Indx is valid.
                            Dim tempT As Double = DS.SoilNails(i).CAP_SoilNail_Tension(MyN, DS.SoilNails(i), S, MyB, P3.Tiebacks, tempA, tempB, DR_Side, DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS, X, Z, Indx, Indx3, Indx2)
                            ' With MOB_FACTOR 0 every tension becomes 0, no nail is placed and
                            ' NailsAreInteresectedB stays False.
                            tempT = tempT * MOB_FACTOR

                            If tempT > 0 Then
                                NailsAreInteresectedB = True
                                Dim NewFORCE As Double
                                Dim theAng As Double
                                NewFORCE = tempT * Flip
                                ' For example, tension 40 with MOB_FACTOR 0.5, IsActiveB True and
                                ' S = 1.5 gives 40 × 0.5 × -1 / 1.5 = -13.33.
                                NewFORCE = NewFORCE / DS.SoilNails(i).S

                                theAng = DS.SoilNails(i).Angle * Math.PI / 180
                                S.Slices(Indx).Force_GenerateMomentsForcesToSlices(NewFORCE, X, Z, theAng, DR_Side, False)


                                If Indx2 >= 0 And DS.SoilNails(i).IncludeShear = True Then


                                    ' The shear capacity is computed from the signed per-unit
                                    ' tension NewFORCE, and fills NailTC for nail i.
                                    Dim Ti As Double = DS.SoilNails(i).CAP_SoilNail_GEO_Shear(MyN, DS.SoilNails(i), NewFORCE, P3.Tiebacks, DR_Side, MySoils, tempUserCode, DS.MyInfo, X, Z, Indx2, 0.0#, True, True, NailTC, i)
                                    Ti = Ti * MOB_FACTOR
                                    NailT(i) = Ti
                                    ' T keeps the largest shear seen for this shear index and
                                    ' stage over all surfaces examined, so a smaller later value
                                    ' does not overwrite it.
                                    DS.SoilNails(i).T(Indx2, MyN) = Math.Max(Ti, DS.SoilNails(i).T(Indx2, MyN))
                                    If Ti > 0 Then

                                        Ti = Ti / DS.SoilNails(i).S
                                        ' The shear acts perpendicular to the nail, turned a
                                        ' quarter turn toward DR_Side. For example, a 15° nail
                                        ' with DR_Side 1 gives 0.2618 + 1.5708 = 1.8326 rad.
                                        Dim BThetaSHDRside As Double = theAng + (DR_Side * (Math.PI) / 2)
                                        S.Slices(Indx).Force_GenerateMomentsForcesToSlices(Ti, X, Z, BThetaSHDRside, DR_Side, False)
                                    End If

                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End Sub
        ''' <summary>
        ''' Applies soil nail tension and shear as moment forces, with no sign flip. It also records
        ''' each nail's latest tension and intersection on S, and its running maxima on the nail. It
        ''' expects S.NailForces, NailXint, NailZint, NailIint and NailT to already hold one entry
        ''' per nail.
        ''' </summary>
        Public Sub MP_PlaceSoilNailFxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef SL As SlopeSearch, ByRef MOB_FACTOR As Double, ByRef NailsAreInteresectedB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            NailsAreInteresectedB = False
            Dim X As Double
            Dim Z As Double
            Dim tempA As Double
            Dim tempB As Double
            If DS.SoilNails.Count <> 0 Then
                Select Case SL.SUP_Type
                    Case 3
                        ' With SUP_Type 3 no nail forces are placed, and NailsAreInteresectedB
                        ' stays False.
                        Exit Sub
                End Select
                Try
                    For i = 0 To DS.SoilNails.Count - 1

                        If DS.SoilNails(i).XintShearMAX Is Nothing Then
                            ' ReDim takes an upper bound, so each array gets GetNumberOfStages + 1
                            ' entries and can be indexed by stage. All three arrays are sized only
                            ' when XintShearMAX is Nothing.
                            ReDim DS.SoilNails(i).XintShearMAX(DS.GetNumberOfStages)
                            ReDim DS.SoilNails(i).ZintShearMAX(DS.GetNumberOfStages)
                            ReDim DS.SoilNails(i).IintShearMAX(DS.GetNumberOfStages)
                        End If

                        If DS.SoilNails(i).IsActive(MyN) = True Then
                            Dim Indx As Integer
                            Dim Indx2 As Integer = -1
                            Dim Indx3 As Integer
                            Dim tempT As Double = DS.SoilNails(i).CAP_SoilNail_Tension(MyN, DS.SoilNails(i), S, MyB, P3.Tiebacks, tempA, tempB, DR_Side, DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS, X, Z, Indx, Indx3, Indx2)
                            tempT = tempT * MOB_FACTOR

                            ' The tension and intersection are written even when the tension is 0,
                            ' so each surface overwrites the previous surface's values for every
                            ' active nail.
                            S.NailForces(i) = tempT
                            S.NailXint(i) = X
                            S.NailZint(i) = Z
                            S.NailIint(i) = Indx2

                            ' FxMAX keeps the largest tension of this stage across every surface
                            ' tried.
                            DS.SoilNails(i).FxMAX(MyN) = Math.Max(tempT, DS.SoilNails(i).FxMAX(MyN))
                            If tempT > 0 Then
                                NailsAreInteresectedB = True
                                ' The location is recorded when this surface's tension equals the
                                ' maximum. A tie with an earlier surface therefore moves the
                                ' stored location to the current one.
                                If DS.SoilNails(i).FxMAX(MyN) = tempT Then
                                    DS.SoilNails(i).XintShearMAX(MyN) = X
                                    DS.SoilNails(i).ZintShearMAX(MyN) = Z
                                    DS.SoilNails(i).IintShearMAX(MyN) = Indx2
                                End If
                                DS.SoilNails(i).DRside(MyN) = DR_Side

                                Dim NewFORCE As Double
                                Dim theAng As Double
                                NewFORCE = tempT
                                NewFORCE = NewFORCE / DS.SoilNails(i).S

                                theAng = DS.SoilNails(i).Angle * Math.PI / 180
                                ' Tension acts along the nail angle at the intersection, with
                                ' False as the last argument.
                                S.Slices(Indx).Force_GenerateMomentsForcesToSlices(NewFORCE, X, Z, theAng, DR_Side, False)


                                If Indx2 >= 0 And DS.SoilNails(i).IncludeShear = True Then


                                    ' This shear handling matches SoilNail_AddForcesToSlidingMass:
                                    ' capacity from the per-unit tension, scaled by MOB_FACTOR,
                                    ' stored in NailT and folded into the T maximum.
                                    Dim Ti As Double = DS.SoilNails(i).CAP_SoilNail_GEO_Shear(MyN, DS.SoilNails(i), NewFORCE, P3.Tiebacks, DR_Side, MySoils, tempUserCode, DS.MyInfo, X, Z, Indx2, 0.0#, True, True, NailTC, i)
                                    Ti = Ti * MOB_FACTOR
                                    NailT(i) = Ti
                                    DS.SoilNails(i).T(Indx2, MyN) = Math.Max(Ti, DS.SoilNails(i).T(Indx2, MyN))
                                    If Ti > 0 Then

                                        Ti = Ti / DS.SoilNails(i).S
                                        Dim BThetaSHDRside As Double = theAng + (DR_Side * (Math.PI) / 2)
                                        S.Slices(Indx).Force_GenerateMomentsForcesToSlices(Ti, X, Z, BThetaSHDRside, DR_Side, False)
                                    End If

                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End Sub
        ''' <summary>
        ''' A mobilized-shear variant of the nail placement. The tension goes to the anchor slice as
        ''' a normal nail force, and the per-unit shear is added to FrNail instead of being applied
        ''' as a force. MP_MobShearCalculate combines them later, after MP_ResetMobShearResults has
        ''' cleared them.
        ''' </summary>
        Public Sub MP_PlaceSoilNailFxFyMXY_MobilizedShear(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef SL As SlopeSearch, ByRef MOB_FACTOR As Double, ByRef NailsAreInteresectedB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            NailsAreInteresectedB = False
            Dim X As Double
            Dim Z As Double
            Dim tempA As Double
            Dim tempB As Double
            If DS.SoilNails.Count <> 0 Then
                Select Case SL.SUP_Type
                    Case 3
                        Exit Sub
                End Select
                Try
                    Dim Mcnt As Integer = DS.SoilNails.Count - 1
                    ' The S arrays are sized to one entry per nail only when they are Nothing. If
                    ' the nail count grows after the first call, they keep their earlier size.
                    If S.NailForces Is Nothing Then
                        ReDim Preserve S.NailForces(Mcnt)
                        ReDim Preserve S.NailXint(Mcnt)
                        ReDim Preserve S.NailZint(Mcnt)
                        ReDim Preserve S.NailIint(Mcnt)
                    End If
                    If NailT Is Nothing Then
                        ReDim Preserve NailT(Mcnt)
                        ' NailTC gets five rows (0 to 4) per nail. Both arrays here are sized only
                        ' when NailT is Nothing.
                        ReDim Preserve NailTC(4, Mcnt)
                    End If
                    For i = 0 To DS.SoilNails.Count - 1
                        If DS.SoilNails(i).XintShearMAX Is Nothing Then
                            ReDim DS.SoilNails(i).XintShearMAX(DS.GetNumberOfStages)
                            ReDim DS.SoilNails(i).ZintShearMAX(DS.GetNumberOfStages)
                            ReDim DS.SoilNails(i).IintShearMAX(DS.GetNumberOfStages)
                        End If

                        If DS.SoilNails(i).IsActive(MyN) = True Then
                            Dim Indx As Integer
                            Dim Indx2 As Integer = -1
                            Dim Indx3 As Integer
                            Dim tempT As Double = DS.SoilNails(i).CAP_SoilNail_Tension(MyN, DS.SoilNails(i), S, MyB, P3.Tiebacks, tempA, tempB, DR_Side, DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS, X, Z, Indx, Indx3, Indx2)
                            tempT = tempT * MOB_FACTOR

                            S.NailForces(i) = tempT
                            S.NailXint(i) = X
                            S.NailZint(i) = Z
                            S.NailIint(i) = Indx2

                            DS.SoilNails(i).FxMAX(MyN) = Math.Max(tempT, DS.SoilNails(i).FxMAX(MyN))
                            If tempT > 0 Then
                                NailsAreInteresectedB = True
                                If DS.SoilNails(i).FxMAX(MyN) = tempT Then
                                    DS.SoilNails(i).XintShearMAX(MyN) = X
                                    DS.SoilNails(i).ZintShearMAX(MyN) = Z
                                    DS.SoilNails(i).IintShearMAX(MyN) = Indx2
                                End If
                                DS.SoilNails(i).DRside(MyN) = DR_Side

                                Dim NewFORCE As Double
                                Dim theAng As Double
                                NewFORCE = tempT
                                NewFORCE = NewFORCE / DS.SoilNails(i).S

                                theAng = DS.SoilNails(i).Angle * Math.PI / 180
                                ' Unlike MP_PlaceSoilNailFxFyMXY, the tension goes through the
                                ' normal-force routine at the nail angle, not at the point X, Z.
                                S.Slices(Indx).Force_GenerateNormalNailForcesToSlices(NewFORCE, theAng, DR_Side)


                                If Indx2 >= 0 And DS.SoilNails(i).IncludeShear = True Then


                                    Dim Ti As Double = DS.SoilNails(i).CAP_SoilNail_GEO_Shear(MyN, DS.SoilNails(i), NewFORCE, P3.Tiebacks, DR_Side, MySoils, tempUserCode, DS.MyInfo, X, Z, Indx2, 0.0#, True, True, NailTC, i)
                                    Ti = Ti * MOB_FACTOR
                                    NailT(i) = Ti
                                    DS.SoilNails(i).T(Indx2, MyN) = Math.Max(Ti, DS.SoilNails(i).T(Indx2, MyN))
                                    If Ti > 0 Then
                                        Ti = Ti / DS.SoilNails(i).S
                                        Dim BThetaSHDRside As Double = theAng + (DR_Side * (Math.PI) / 2)
                                        ' FrNail adds up across every nail crossing this slice.
                                        ' This is why MP_ResetMobShearResults must run before each
                                        ' surface's placement, or values would carry over.
                                        S.Slices(Indx).FrNail += Ti
                                    End If
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End Sub
        ''' <summary>
        ''' Clears the three mobilized-shear fields on every slice. It must run before the
        ''' mobilized-shear placement methods, since FrNail is only ever added to there.
        ''' </summary>
        Public Sub MP_ResetMobShearResults(ByRef S As SlidingSurface)
            For i = 0 To S.Slices.GetUpperBound(0)
                S.Slices(i).Nnails = 0.0#
                S.Slices(i).FrNail = 0.0#
                S.Slices(i).tBnails = 0.0#
            Next
        End Sub
        ''' <summary>
        ''' Computes each slice's mobilized nail resistance as the shear sum plus the normal nail
        ''' force times tan(FR), with FR in radians as Math.Tan requires. For example, FrNail 5,
        ''' Nnails 10 and FR 0.5236 rad give 5 + 5.77 = 10.77.
        ''' </summary>
        Public Sub MP_MobShearCalculate(ByRef S As SlidingSurface)
            Try
                For i = 0 To S.Slices.GetUpperBound(0)
                    S.Slices(i).tBnails = S.Slices(i).FrNail + (S.Slices(i).Nnails * Math.Tan(S.Slices(i).FR))
                    ' A negative result is clipped to 0 only on slices intersected by a wall. A -3
                    ' on any other slice stays -3.
                    If S.Slices(i).tBnails < 0.0# AndAlso S.Slices(i).WallIntersected = True Then S.Slices(i).tBnails = 0.0#
                Next
            Catch ex As Exception

            End Try
        End Sub
    End Class
End Module
