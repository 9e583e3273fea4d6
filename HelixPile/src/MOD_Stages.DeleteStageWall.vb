' Removes one stage from a wall's stored results and shrinks every per-stage array by one slot. It
' works in two passes: a shift that copies stage i+1 into stage i for each later stage, element
' and spring entry, then a truncation with ReDim Preserve that drops the highest stage slot. All
' 2-D arrays are indexed (element, stage), with the element bound taken from RES.EL. The four
' spring sets hold the stage index inside each element's entry instead. The shift must run before
' the truncation, because shrinking first would discard the later stages that still have to be
' moved down.
Partial Module MOD_Stages

    ''' <summary>
    ''' Deletes stage MyN from MyW. The code reads stage nST as a copy source and then truncates to
    ''' nST - 1, so it treats nST as the highest stage index in use. After the call, the highest
    ''' index is nST - 1. ByRef lets the caller's variable hold the resized arrays whether
    ''' WallResults is a structure or a class.
    ''' </summary>
    Public Sub Del_Stage_Wall(ByRef MyW As WallResults, MyN As Integer, nST As Integer)
        ' Without an element array there is no element bound, so nothing is shifted or resized and
        ' MyW is left as it was.
        If MyW.RES.EL Is Nothing = False Then
            Dim i As Integer
            Dim j As Integer
            ' nel is the highest element index. It is the first upper bound kept for every 2-D
            ' array and the upper bound for the four spring arrays.
            Dim nel As Integer = MyW.RES.EL.GetUpperBound(0)
            ' When MyN equals nST, the shift is skipped and only the truncation below runs, which
            ' drops index nST, the deleted stage itself. The shift is also skipped when MyN is
            ' greater than nST, and the truncation still drops index nST.
            If MyN < nST Then

                ' Worked example: nST = 3, MyN = 1. Pass i = 1 copies stage 2 into 1, and pass i =
                ' 2 copies stage 3 into 2. Slot 3 then duplicates slot 2 and is cut by the ReDims
                ' below, leaving old stages 0, 2, 3 at indices 0, 1, 2. Ascending order matters:
                ' each source id is read on one pass before it is overwritten on the next.
                For i = MyN To nST - 1
                    Dim id As Integer = i + 1
                    ' Nothing in the shift resizes EL, so this yields the same nel on every pass.
                    nel = MyW.RES.EL.GetUpperBound(0)

                    ' Each Try wraps one group of copies. An exception from any assignment, such
                    ' as an array not allocated or shorter than id, skips only the rest of that
                    ' group for this stage, and the following groups still run. The exception is
                    ' discarded without being reported.
                    Try
                        MyW.RES.iExc(i) = MyW.RES.iExc(id)
                        MyW.RES.iSUR(i) = MyW.RES.iSUR(id)
                    Catch ex As Exception

                    End Try
                    ' Bearing capacities are 1-D per-stage arrays, so they are moved once per
                    ' stage rather than once per element.
                    Try
                        MyW.PaxialBearingCap(i) = MyW.PaxialBearingCap(id)
                        MyW.PaxialBearingCap_DES(i) = MyW.PaxialBearingCap_DES(id)
                    Catch ex As Exception

                    End Try

                    ' Every 2-D array below is indexed (element, stage), so this loop moves column
                    ' id into column i one element row at a time.
                    For j = 0 To nel
                        Try
                            ' EI has a Try of its own, so an exception here does not stop the
                            ' pressure, wave and shear arrays that follow from being shifted.
                            MyW.EI(j, i) = MyW.EI(j, id)
                        Catch ex As Exception

                        End Try
                        ' These paired I/J and L/R arrays share one Try. If one assignment throws,
                        ' every later assignment in the group keeps its old stage-i value for this
                        ' element.
                        Try

                            MyW.TpresI(j, i) = MyW.TpresI(j, id)
                            MyW.TpresJ(j, i) = MyW.TpresJ(j, id)

                            MyW.WpresL(j, i) = MyW.WpresL(j, id)
                            MyW.WpresR(j, i) = MyW.WpresR(j, id)

                            MyW.uWaveL(j, i) = MyW.uWaveL(j, id)
                            MyW.uWaveR(j, i) = MyW.uWaveR(j, id)

                            MyW.QpresI(j, i) = MyW.QpresI(j, id)
                            MyW.QpresJ(j, i) = MyW.QpresJ(j, id)

                            MyW.SvL(j, i) = MyW.SvL(j, id)
                            MyW.SvR(j, i) = MyW.SvR(j, id)
                            MyW.SvTL(j, i) = MyW.SvTL(j, id)
                            MyW.SvTR(j, i) = MyW.SvTR(j, id)

                            MyW.HTL(j, i) = MyW.HTL(j, id)
                            MyW.HTR(j, i) = MyW.HTR(j, id)

                            MyW.RES.MultL(j, i) = MyW.RES.MultL(j, id)
                            MyW.RES.MultR(j, i) = MyW.RES.MultR(j, id)
                            MyW.RES.VultL(j, i) = MyW.RES.VultL(j, id)
                            MyW.RES.VultR(j, i) = MyW.RES.VultR(j, id)
                        Catch ex As Exception

                        End Try
                        ' Forces, moments and the dx, dz and an values share a group separate from
                        ' the VYI, VYJ and MYY results below. An exception in one group leaves the
                        ' other's copies unaffected.
                        Try
                            MyW.RES.P(j, i) = MyW.RES.P(j, id)

                            MyW.RES.VI(j, i) = MyW.RES.VI(j, id)
                            MyW.RES.VJ(j, i) = MyW.RES.VJ(j, id)

                            MyW.RES.M(j, i) = MyW.RES.M(j, id)

                            MyW.dx(j, i) = MyW.dx(j, id)
                            MyW.dz(j, i) = MyW.dz(j, id)
                            MyW.an(j, i) = MyW.an(j, id)
                        Catch ex As Exception

                        End Try
                        ' Kept apart from the group above, so a failure here does not prevent the
                        ' geotechnical capacity copy that follows.
                        Try
                            MyW.RES.VYI(j, i) = MyW.RES.VYI(j, id)
                            MyW.RES.VYJ(j, i) = MyW.RES.VYJ(j, id)
                            MyW.RES.MYY(j, i) = MyW.RES.MYY(j, id)
                        Catch ex As Exception

                        End Try
                        ' The four axial capacity arrays use the same (element, stage) layout, so
                        ' they shift exactly like the result arrays above.
                        Try
                            MyW.PaxialCapCompressionGEO(j, i) = MyW.PaxialCapCompressionGEO(j, id)
                            MyW.PaxialCapCompressionGEO_DES(j, i) = MyW.PaxialCapCompressionGEO_DES(j, id)
                            MyW.PaxialCapTensionGEO(j, i) = MyW.PaxialCapTensionGEO(j, id)
                            MyW.PaxialCapTensionGEO_DES(j, i) = MyW.PaxialCapTensionGEO_DES(j, id)
                        Catch ex As Exception

                        End Try
                    Next

                    ' A second pass over the elements handles the four spring sets SpLI, SpLJ,
                    ' SpRI and SpRJ. Each is an array indexed by element whose members are
                    ' per-stage arrays, so the stage index sits inside, as in SpLI(j).b(i).
                    For j = 0 To nel
                        Try
                            ' All four spring sets share this one Try. An exception from any
                            ' SpLI(j) member therefore also skips the SpLJ, SpRI and SpRJ copies
                            ' for this element and stage.
                            MyW.SpLI(j).b(i) = MyW.SpLI(j).b(id)
                            MyW.SpLI(j).bA(i) = MyW.SpLI(j).bA(id)
                            MyW.SpLI(j).bP(i) = MyW.SpLI(j).bP(id)

                            MyW.SpLI(j).IsActive(i) = MyW.SpLI(j).IsActive(id)
                            MyW.SpLI(j).IsSubmerged(i) = MyW.SpLI(j).IsSubmerged(id)

                            MyW.SpLI(j).R(i) = MyW.SpLI(j).R(id)
                            MyW.SpLI(j).Rmin(i) = MyW.SpLI(j).Rmin(id)
                            MyW.SpLI(j).R0(i) = MyW.SpLI(j).R0(id)
                            MyW.SpLI(j).Rmax(i) = MyW.SpLI(j).Rmax(id)
                            MyW.SpLI(j).Sa(i) = MyW.SpLI(j).Sa(id)
                            MyW.SpLI(j).So(i) = MyW.SpLI(j).So(id)
                            MyW.SpLI(j).Sp(i) = MyW.SpLI(j).Sp(id)
                            MyW.SpLI(j).Sv(i) = MyW.SpLI(j).Sv(id)

                            MyW.SpLI(j).x(i) = MyW.SpLI(j).x(id)
                            MyW.SpLI(j).x0(i) = MyW.SpLI(j).x0(id)
                            MyW.SpLI(j).xMin(i) = MyW.SpLI(j).xMin(id)
                            MyW.SpLI(j).xMax(i) = MyW.SpLI(j).xMax(id)
                            MyW.SpLI(j).OCR(i) = MyW.SpLI(j).OCR(id)

                            MyW.SpLJ(j).b(i) = MyW.SpLJ(j).b(id)
                            MyW.SpLJ(j).bA(i) = MyW.SpLJ(j).bA(id)
                            MyW.SpLJ(j).bP(i) = MyW.SpLJ(j).bP(id)

                            MyW.SpLJ(j).IsActive(i) = MyW.SpLJ(j).IsActive(id)
                            MyW.SpLJ(j).IsSubmerged(i) = MyW.SpLJ(j).IsSubmerged(id)

                            MyW.SpLJ(j).R(i) = MyW.SpLJ(j).R(id)
                            MyW.SpLJ(j).Rmin(i) = MyW.SpLJ(j).Rmin(id)
                            MyW.SpLJ(j).R0(i) = MyW.SpLJ(j).R0(id)
                            MyW.SpLJ(j).Rmax(i) = MyW.SpLJ(j).Rmax(id)
                            MyW.SpLJ(j).Sa(i) = MyW.SpLJ(j).Sa(id)
                            MyW.SpLJ(j).So(i) = MyW.SpLJ(j).So(id)
                            MyW.SpLJ(j).Sp(i) = MyW.SpLJ(j).Sp(id)
                            MyW.SpLJ(j).Sv(i) = MyW.SpLJ(j).Sv(id)

                            MyW.SpLJ(j).x(i) = MyW.SpLJ(j).x(id)
                            MyW.SpLJ(j).x0(i) = MyW.SpLJ(j).x0(id)
                            MyW.SpLJ(j).xMin(i) = MyW.SpLJ(j).xMin(id)
                            MyW.SpLJ(j).xMax(i) = MyW.SpLJ(j).xMax(id)
                            MyW.SpLJ(j).OCR(i) = MyW.SpLJ(j).OCR(id)

                            MyW.SpRI(j).b(i) = MyW.SpRI(j).b(id)
                            MyW.SpRI(j).bA(i) = MyW.SpRI(j).bA(id)
                            MyW.SpRI(j).bP(i) = MyW.SpRI(j).bP(id)

                            MyW.SpRI(j).IsActive(i) = MyW.SpRI(j).IsActive(id)
                            MyW.SpRI(j).IsSubmerged(i) = MyW.SpRI(j).IsSubmerged(id)

                            MyW.SpRI(j).R(i) = MyW.SpRI(j).R(id)
                            MyW.SpRI(j).Rmin(i) = MyW.SpRI(j).Rmin(id)
                            MyW.SpRI(j).R0(i) = MyW.SpRI(j).R0(id)
                            MyW.SpRI(j).Rmax(i) = MyW.SpRI(j).Rmax(id)
                            MyW.SpRI(j).Sa(i) = MyW.SpRI(j).Sa(id)
                            MyW.SpRI(j).So(i) = MyW.SpRI(j).So(id)
                            MyW.SpRI(j).Sp(i) = MyW.SpRI(j).Sp(id)
                            MyW.SpRI(j).Sv(i) = MyW.SpRI(j).Sv(id)

                            MyW.SpRI(j).x(i) = MyW.SpRI(j).x(id)
                            MyW.SpRI(j).x0(i) = MyW.SpRI(j).x0(id)
                            MyW.SpRI(j).xMin(i) = MyW.SpRI(j).xMin(id)
                            MyW.SpRI(j).xMax(i) = MyW.SpRI(j).xMax(id)
                            MyW.SpRI(j).OCR(i) = MyW.SpRI(j).OCR(id)

                            MyW.SpRJ(j).b(i) = MyW.SpRJ(j).b(id)
                            MyW.SpRJ(j).bA(i) = MyW.SpRJ(j).bA(id)
                            MyW.SpRJ(j).bP(i) = MyW.SpRJ(j).bP(id)

                            MyW.SpRJ(j).IsActive(i) = MyW.SpRJ(j).IsActive(id)
                            MyW.SpRJ(j).IsSubmerged(i) = MyW.SpRJ(j).IsSubmerged(id)

                            MyW.SpRJ(j).R(i) = MyW.SpRJ(j).R(id)
                            MyW.SpRJ(j).Rmin(i) = MyW.SpRJ(j).Rmin(id)
                            MyW.SpRJ(j).R0(i) = MyW.SpRJ(j).R0(id)
                            MyW.SpRJ(j).Rmax(i) = MyW.SpRJ(j).Rmax(id)
                            MyW.SpRJ(j).Sa(i) = MyW.SpRJ(j).Sa(id)
                            MyW.SpRJ(j).So(i) = MyW.SpRJ(j).So(id)
                            MyW.SpRJ(j).Sp(i) = MyW.SpRJ(j).Sp(id)
                            MyW.SpRJ(j).Sv(i) = MyW.SpRJ(j).Sv(id)

                            MyW.SpRJ(j).x(i) = MyW.SpRJ(j).x(id)
                            MyW.SpRJ(j).x0(i) = MyW.SpRJ(j).x0(id)
                            MyW.SpRJ(j).xMin(i) = MyW.SpRJ(j).xMin(id)
                            MyW.SpRJ(j).xMax(i) = MyW.SpRJ(j).xMax(id)
                            MyW.SpRJ(j).OCR(i) = MyW.SpRJ(j).OCR(id)
                        Catch ex As Exception

                        End Try
                        ' The SaNoFriction and tf members have their own Try. They are shifted
                        ' even when the larger spring group above stopped early, and an exception
                        ' here does not undo the copies above.
                        Try
                            MyW.SpLI(j).SaNoFriction(i) = MyW.SpLI(j).SaNoFriction(id)
                            MyW.SpLI(j).tf(i) = MyW.SpLI(j).tf(id)
                            MyW.SpLI(j).tfDES(i) = MyW.SpLI(j).tfDES(id)
                            MyW.SpLI(j).tfTension(i) = MyW.SpLI(j).tfTension(id)
                            MyW.SpLI(j).tfTensionDES(i) = MyW.SpLI(j).tfTensionDES(id)

                            MyW.SpLJ(j).SaNoFriction(i) = MyW.SpLJ(j).SaNoFriction(id)
                            MyW.SpLJ(j).tf(i) = MyW.SpLJ(j).tf(id)
                            MyW.SpLJ(j).tfDES(i) = MyW.SpLJ(j).tfDES(id)
                            MyW.SpLJ(j).tfTension(i) = MyW.SpLJ(j).tfTension(id)
                            MyW.SpLJ(j).tfTensionDES(i) = MyW.SpLJ(j).tfTensionDES(id)

                            MyW.SpRI(j).SaNoFriction(i) = MyW.SpRI(j).SaNoFriction(id)
                            MyW.SpRI(j).tf(i) = MyW.SpRI(j).tf(id)
                            MyW.SpRI(j).tfDES(i) = MyW.SpRI(j).tfDES(id)
                            MyW.SpRI(j).tfTension(i) = MyW.SpRI(j).tfTension(id)
                            MyW.SpRI(j).tfTensionDES(i) = MyW.SpRI(j).tfTensionDES(id)

                            MyW.SpRJ(j).SaNoFriction(i) = MyW.SpRJ(j).SaNoFriction(id)
                            MyW.SpRJ(j).tf(i) = MyW.SpRJ(j).tf(id)
                            MyW.SpRJ(j).tfDES(i) = MyW.SpRJ(j).tfDES(id)
                            MyW.SpRJ(j).tfTension(i) = MyW.SpRJ(j).tfTension(id)
                            MyW.SpRJ(j).tfTensionDES(i) = MyW.SpRJ(j).tfTensionDES(id)
                        Catch ex As Exception

                        End Try

                    Next

                Next

            End If
            ' i is reused as the new highest stage index, so every stage dimension below ends at
            ' nST - 1. For example, nST = 3 leaves stages 0 to 2.
            i = nST - 1
            ' A single Try covers all the resizes. The first exception skips every ReDim after it,
            ' so arrays resized before the failure end with nST - 1 as their top stage index while
            ' the rest keep nST.
            Try

                ' ReDim Preserve keeps the values at indices 0 to i and discards index nST. After
                ' the shift, that slot held either a copy of stage nST - 1 or, when MyN was nST,
                ' the deleted stage.
                ReDim Preserve MyW.RES.iExc(i)
                ReDim Preserve MyW.RES.iSUR(i)
                ' ReDim Preserve may change only the last dimension of a 2-D array. Each array
                ' must therefore already have nel as its first upper bound, or the statement
                ' throws and control jumps to the Catch.
                ReDim Preserve MyW.EI(nel, i)

                ReDim Preserve MyW.TpresI(nel, i)
                ReDim Preserve MyW.TpresJ(nel, i)

                ReDim Preserve MyW.WpresL(nel, i)
                ReDim Preserve MyW.WpresR(nel, i)

                ReDim Preserve MyW.QpresI(nel, i)
                ReDim Preserve MyW.QpresJ(nel, i)

                ReDim Preserve MyW.ArchPressI(nel, i)
                ReDim Preserve MyW.ArchPressJ(nel, i)

                ReDim Preserve MyW.SvL(nel, i)
                ReDim Preserve MyW.SvR(nel, i)
                ReDim Preserve MyW.SvTL(nel, i)
                ReDim Preserve MyW.SvTR(nel, i)

                ReDim Preserve MyW.HTL(nel, i)
                ReDim Preserve MyW.HTR(nel, i)

                ReDim Preserve MyW.RES.MultL(nel, i)
                ReDim Preserve MyW.RES.MultR(nel, i)
                ' The spring arrays are resized to nel, giving one entry per element to match the
                ' bound used by the loops. Existing entries are preserved, so their per-stage
                ' members are still available to truncate below.
                ReDim Preserve MyW.SpLI(nel)
                ReDim Preserve MyW.SpLJ(nel)
                ReDim Preserve MyW.SpRI(nel)
                ReDim Preserve MyW.SpRJ(nel)

                ' Each spring entry's per-stage members are truncated to the same stage bound i as
                ' the 2-D arrays, one element at a time.
                For j = 0 To nel
                    ' The members are cut one by one. If any element's entry throws, the elements
                    ' after it keep their longer stage arrays.
                    ReDim Preserve MyW.SpLI(j).b(i)
                    ReDim Preserve MyW.SpLI(j).bA(i)
                    ReDim Preserve MyW.SpLI(j).bP(i)
                    ReDim Preserve MyW.SpLI(j).IsActive(i)
                    ReDim Preserve MyW.SpLI(j).IsSubmerged(i)
                    ReDim Preserve MyW.SpLI(j).R(i)
                    ReDim Preserve MyW.SpLI(j).Rmin(i)
                    ReDim Preserve MyW.SpLI(j).R0(i)
                    ReDim Preserve MyW.SpLI(j).Rmax(i)
                    ReDim Preserve MyW.SpLI(j).Sa(i)
                    ReDim Preserve MyW.SpLI(j).SaNoFriction(i)
                    ReDim Preserve MyW.SpLI(j).So(i)
                    ReDim Preserve MyW.SpLI(j).Sht(i)
                    ReDim Preserve MyW.SpLI(j).tf(i)
                    ReDim Preserve MyW.SpLI(j).tfDES(i)
                    ReDim Preserve MyW.SpLI(j).tfTension(i)
                    ReDim Preserve MyW.SpLI(j).tfTensionDES(i)
                    ReDim Preserve MyW.SpLI(j).Sp(i)
                    ReDim Preserve MyW.SpLI(j).Sv(i)
                    ReDim Preserve MyW.SpLI(j).x(i)
                    ReDim Preserve MyW.SpLI(j).x0(i)
                    ReDim Preserve MyW.SpLI(j).xMin(i)
                    ReDim Preserve MyW.SpLI(j).xMax(i)
                    ReDim Preserve MyW.SpLI(j).OCR(i)

                    ReDim Preserve MyW.SpLJ(j).b(i)
                    ReDim Preserve MyW.SpLJ(j).bA(i)
                    ReDim Preserve MyW.SpLJ(j).bP(i)
                    ReDim Preserve MyW.SpLJ(j).IsActive(i)
                    ReDim Preserve MyW.SpLJ(j).IsSubmerged(i)
                    ReDim Preserve MyW.SpLJ(j).R(i)
                    ReDim Preserve MyW.SpLJ(j).Rmin(i)
                    ReDim Preserve MyW.SpLJ(j).R0(i)
                    ReDim Preserve MyW.SpLJ(j).Rmax(i)
                    ReDim Preserve MyW.SpLJ(j).Sa(i)
                    ReDim Preserve MyW.SpLJ(j).SaNoFriction(i)
                    ReDim Preserve MyW.SpLJ(j).Sht(i)
                    ReDim Preserve MyW.SpLJ(j).So(i)
                    ReDim Preserve MyW.SpLJ(j).tf(i)
                    ReDim Preserve MyW.SpLJ(j).tfDES(i)
                    ReDim Preserve MyW.SpLJ(j).tfTension(i)
                    ReDim Preserve MyW.SpLJ(j).tfTensionDES(i)
                    ReDim Preserve MyW.SpLJ(j).Sp(i)
                    ReDim Preserve MyW.SpLJ(j).Sv(i)
                    ReDim Preserve MyW.SpLJ(j).x(i)
                    ReDim Preserve MyW.SpLJ(j).x0(i)
                    ReDim Preserve MyW.SpLJ(j).xMin(i)
                    ReDim Preserve MyW.SpLJ(j).xMax(i)
                    ReDim Preserve MyW.SpLJ(j).OCR(i)
                    ReDim Preserve MyW.SpRI(j).b(i)
                    ReDim Preserve MyW.SpRI(j).bA(i)
                    ReDim Preserve MyW.SpRI(j).bP(i)
                    ReDim Preserve MyW.SpRI(j).IsActive(i)
                    ReDim Preserve MyW.SpRI(j).IsSubmerged(i)
                    ReDim Preserve MyW.SpRI(j).R(i)
                    ReDim Preserve MyW.SpRI(j).Rmin(i)
                    ReDim Preserve MyW.SpRI(j).R0(i)
                    ReDim Preserve MyW.SpRI(j).Rmax(i)
                    ReDim Preserve MyW.SpRI(j).Sa(i)
                    ReDim Preserve MyW.SpRI(j).SaNoFriction(i)
                    ReDim Preserve MyW.SpRI(j).So(i)
                    ReDim Preserve MyW.SpRI(j).Sht(i)
                    ReDim Preserve MyW.SpRI(j).tf(i)
                    ReDim Preserve MyW.SpRI(j).tfDES(i)
                    ReDim Preserve MyW.SpRI(j).tfTension(i)
                    ReDim Preserve MyW.SpRI(j).tfTensionDES(i)
                    ReDim Preserve MyW.SpRI(j).Sp(i)
                    ReDim Preserve MyW.SpRI(j).Sv(i)
                    ReDim Preserve MyW.SpRI(j).x(i)
                    ReDim Preserve MyW.SpRI(j).x0(i)
                    ReDim Preserve MyW.SpRI(j).xMin(i)
                    ReDim Preserve MyW.SpRI(j).xMax(i)
                    ReDim Preserve MyW.SpRI(j).OCR(i)
                    ReDim Preserve MyW.SpRJ(j).b(i)
                    ReDim Preserve MyW.SpRJ(j).bA(i)
                    ReDim Preserve MyW.SpRJ(j).bP(i)
                    ReDim Preserve MyW.SpRJ(j).IsActive(i)
                    ReDim Preserve MyW.SpRJ(j).IsSubmerged(i)
                    ReDim Preserve MyW.SpRJ(j).R(i)
                    ReDim Preserve MyW.SpRJ(j).Rmin(i)
                    ReDim Preserve MyW.SpRJ(j).R0(i)
                    ReDim Preserve MyW.SpRJ(j).Rmax(i)
                    ReDim Preserve MyW.SpRJ(j).Sa(i)
                    ReDim Preserve MyW.SpRJ(j).SaNoFriction(i)
                    ReDim Preserve MyW.SpRJ(j).So(i)
                    ReDim Preserve MyW.SpRJ(j).Sht(i)
                    ReDim Preserve MyW.SpRJ(j).tf(i)
                    ReDim Preserve MyW.SpRJ(j).tfDES(i)
                    ReDim Preserve MyW.SpRJ(j).tfTension(i)
                    ReDim Preserve MyW.SpRJ(j).tfTensionDES(i)
                    ReDim Preserve MyW.SpRJ(j).Sp(i)
                    ReDim Preserve MyW.SpRJ(j).Sv(i)
                    ReDim Preserve MyW.SpRJ(j).x(i)
                    ReDim Preserve MyW.SpRJ(j).x0(i)
                    ReDim Preserve MyW.SpRJ(j).xMin(i)
                    ReDim Preserve MyW.SpRJ(j).xMax(i)
                    ReDim Preserve MyW.SpRJ(j).OCR(i)
                Next
                ' Every remaining resize is an independent array, so their order among themselves
                ' does not matter. They only need to come after the shift has moved the data down.
                ReDim Preserve MyW.RES.P(nel, i)

                ReDim Preserve MyW.PaxialCapCompressionGEO(nel, i)
                ReDim Preserve MyW.PaxialCapCompressionGEO_DES(nel, i)
                ReDim Preserve MyW.PaxialCapTensionGEO(nel, i)
                ReDim Preserve MyW.PaxialCapTensionGEO_DES(nel, i)

                ' The bearing capacities are 1-D per-stage arrays, so only the stage bound is
                ' given.
                ReDim Preserve MyW.PaxialBearingCap(i)
                ReDim Preserve MyW.PaxialBearingCap_DES(i)

                ' The shear arrays keep their (element, stage) layout: nel stays fixed and the
                ' stage dimension shrinks to i.
                ReDim Preserve MyW.RES.VI(nel, i)
                ReDim Preserve MyW.RES.VJ(nel, i)
                ReDim Preserve MyW.RES.VYI(nel, i)
                ReDim Preserve MyW.RES.VYJ(nel, i)


                ReDim Preserve MyW.RES.M(nel, i)
                ReDim Preserve MyW.RES.MYY(nel, i)


                ReDim Preserve MyW.dx(nel, i)
                ReDim Preserve MyW.dz(nel, i)
                ReDim Preserve MyW.an(nel, i)

                ' The wave and ultimate shear arrays are resized last. They are reached only if
                ' every earlier ReDim in this Try succeeded.
                ReDim Preserve MyW.uWaveL(nel, i)
                ReDim Preserve MyW.uWaveR(nel, i)
                ReDim Preserve MyW.RES.VultL(nel, i)
                ReDim Preserve MyW.RES.VultR(nel, i)


            Catch ex As Exception

            End Try

        End If
    End Sub

End Module
