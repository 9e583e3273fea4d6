' Builds one manufacturer's catalogue of helical pile models in memory. Each model becomes a
' Helical_Anchor appended to the caller's array, carrying shaft section properties, steel
' strengths, capacity and torque figures, and a MyPlates array of Helical_Plate objects. The
' entries fall into five shaft groups: Dp 3.0 with Tp 0.125 and 0.25, Dp 4.5 with Tp 0.25 and
' 0.31, and Dp 5.5 with Tp 0.3. Within a group only the name, Nhelix, the flag and the plate list
' change. Every entry runs the same sequence: grow H, fill the anchor, size MyPlates, then fill
' each plate, with iTotal and the shared locals i, nPla, D1 and A1 carried from entry to entry.
' After the last entry, one converter from UnitConvert(0) to the caller's system is applied to
' every appended model through ModifyUnits.
Imports System.Math
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports System.Drawing.Drawing2D
Imports DeepEx2
Imports GMap.NET

Partial Module MOD_Helical
    ''' <summary>
    ''' Appends this catalogue's pile models after whatever H already holds, then converts only the
    ''' appended models from UnitConvert(0) into system MyU. H is ByRef because ReDim Preserve
    ''' replaces the array, and a ByVal caller would never see the new entries. MyU is read but
    ''' never assigned. Every value below is written in the system at index 0, so MyU = 1 leaves
    ''' them exactly as written.
    ''' </summary>
    Sub Import_Magnum(ByRef H() As Helical_Anchor, ByRef MyU As Integer)


        'Memorize Index
        Dim iTotal As Integer = -1
        ' If H is Nothing, iTotal stays -1, and after the increment the first model lands in slot
        ' 0. A zero-length array has upper bound -1 and also starts at slot 0. Otherwise the first
        ' slot is one past the current last entry.
        If H IsNot Nothing Then iTotal = H.GetUpperBound(0)
        ' After this increment iTotal is the first free slot in H. If H already holds four models,
        ' its upper bound is 3, so iTotal becomes 4 and the catalogue starts at H(4). If H is
        ' Nothing, iTotal goes from −1 to 0, and the ReDim Preserve below creates a one-slot array
        ' where there was none.
        iTotal = iTotal + 1
        ' i has two roles in turn. While models are being filled it is the slot index inside
        ' MyPlates. In the conversion loop at the end it is the model index in H. Each plate
        ' section sets it back to 0 before its first plate, so whatever index the previous model
        ' left behind never decides where the next model's first plate goes.
        Dim i As Integer

        ' iStart holds the index of the first appended model. The conversion loop starts here so
        ' that entries already in H before this call are not passed through ModifyUnits by this
        ' Sub.
        Dim iStart As Integer = iTotal

        'Redim preserve
        ReDim Preserve H(iTotal)
        ' Every model repeats the same pattern: grow H by one slot, create the anchor, fill it,
        ' then advance iTotal. Each slot needs its own New Helical_Anchor, otherwise several slots
        ' would share one object and the last entry's values.
        H(iTotal) = New Helical_Anchor


        ' The part of the name after the shaft prefix lists each plate's Dh in MyPlates order.
        ' Here the name ends 12D, giving one plate with Dh 12. A name ending 8D10D gives Dh 8 in
        ' slot 0 and Dh 10 in slot 1. Keep plate order and name in step when editing.
        H(iTotal).Name = "MH313BR12D"
        ' MAN, WEB and TEL hold identical text in every entry below. No shared constant feeds
        ' them, so changing one of these labels means editing it in each entry in turn.
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        ' Dp, Tp, A, I, Sxx, Zxx, r, J, Ty and Tplastic are identical in every entry that shares
        ' this shaft. A change to one shaft value must be repeated in all of them.
        H(iTotal).Dp = 3.0#
        ' Tp reaches A, I, Zxx and r only through the inner size Dp − 2·Tp, here 3.0 − 0.25 =
        ' 2.75. Every section value that follows was worked out by hand from that figure. Nothing
        ' in this Sub derives them from Dp and Tp, so a change to Tp leaves them stale until they
        ' are edited too.
        H(iTotal).Tp = 0.125
        ' A matches π/4·(Dp² − (Dp − 2·Tp)²), here π/4 × (9 − 7.5625) ≈ 1.13.
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        ' Sxx equals I/(Dp/2): 1.17 / 1.5 = 0.78.
        H(iTotal).Sxx = 0.78
        ' Zxx matches (Dp³ − (Dp − 2·Tp)³)/6, here (27 − 20.80)/6 ≈ 1.03.
        H(iTotal).Zxx = 1.03
        ' r is about √(I/A): √(1.17/1.13) ≈ 1.02.
        H(iTotal).r = 1.02
        ' J is exactly 2·I (2 × 1.17 = 2.34), a relation every shaft in this Sub keeps. The Ty and
        ' Tplastic figures are built on this J value.
        H(iTotal).J = 2.34
        ' Ty is not computed anywhere. It satisfies Ty = Fy·J/(Dp/2)/12, here 65 × 2.34 / 1.5 / 12
        ' = 8.45. If Fy, J or Dp is changed, Ty and Tplastic must be recomputed by hand in every
        ' entry of the series.
        H(iTotal).Ty = 8.45
        ' Tplastic follows the same formula with Fu in place of Fy: 80 × 2.34 / 1.5 / 12 = 10.4.
        H(iTotal).Tplastic = 10.4
        ' Nhelix is the plate count the name implies: 1 here, 2 for a name with two Dh groups, 3
        ' for three, and 5 for the uniform entries. It feeds nPla further down, so it must be
        ' assigned before MyPlates is sized.
        H(iTotal).Nhelix = 1
        ' Fy, Fu and E take the same three values in every model, whatever the shaft.
        H(iTotal).Fy = 65.0#
        ' Fu is the strength behind Tplastic, and Fy the one behind Ty. A change to either has to
        ' be carried into the matching torque value by hand, in every entry of the shaft.
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        ' Qshaft matches kT × TorqueRating, rounded, on every shaft in this Sub: 8 × 5.5 = 44
        ' here, then 8 × 12.5 = 100, 5.7 × 22 = 125.4 → 126, 5.7 × 28 = 159.6 → 160, and 4.7 × 53
        ' = 249.1 → 250. Keep the three fields in step when one of them changes, because nothing
        ' recomputes the product.
        H(iTotal).Qshaft = 44.0#
        ' For this shaft QuT equals kT × TorqueRating (8 × 5.5 = 44). The larger shafts do not
        ' keep that product, so it is no rule to rely on when editing QuT.
        H(iTotal).QuT = 44.0#
        ' kT depends only on Dp in this catalogue. Both Dp 3.0 shafts use 8.0 even though their Tp
        ' differ.
        H(iTotal).kT = 8.0#
        ' TorqueRating rises with each shaft group in the order they appear: 5.5 here, then 12.5,
        ' 22.0, 28.0 and 53.0.
        H(iTotal).TorqueRating = 5.5
        ' nPla is the upper bound of MyPlates. It is Nhelix − 1 when every plate is listed, and 0
        ' when one plate stands for all of them.
        Dim nPla As Integer = H(iTotal).Nhelix - 1
        ' With Nhelix 1 the flag makes no difference to the size. nPla is already 0 from Nhelix −
        ' 1, and the test below would only set it to 0 again.
        H(iTotal).UseDifferentPlates = False
        ' UseDifferentPlates has to be assigned before this test, because the test decides whether
        ' MyPlates gets one slot or Nhelix slots. If the assignment moves below the test, the size
        ' comes from the flag's previous value.
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ' The anchor was created just above, so after this line MyPlates has exactly nPla + 1
        ' slots. Each slot is filled below.
        ReDim Preserve H(iTotal).MyPlates(nPla)
        ' i starts at 0 for the only plate of this entry. Entries with more plates step it to 1
        ' and 2 by explicit assignments, not by a loop, so the count of plate blocks must match
        ' Nhelix.
        i = 0
        ' D1 and A1 are shared by every plate of every entry. Each plate assigns both before it is
        ' created. If one of those assignments is removed, the plate silently takes the previous
        ' plate's value.
        Dim D1 As Double = 12.0
        ' A1 is declared beside D1 so that the two travel as a pair. Each plate block sets D1,
        ' then A1, then creates the plate and copies both in. For this entry, D1 12 and A1 0.49
        ' end up as Dh 12 and AhelixEffective 0.49 in MyPlates(0).
        Dim A1 As Double = 0.49
        ' Each slot gets its own Helical_Plate. Reusing one object across slots would make every
        ' slot show the last plate's values.
        H(iTotal).MyPlates(i) = New Helical_Plate
        ' S, Th and Pitch are the same for every plate that shares this shaft. S and Th change
        ' with the shaft size; Pitch is 3.0 throughout.
        H(iTotal).MyPlates(i).S = 2.125
        ' Dh and AhelixEffective both come from the D1 and A1 pair set above. That way a plate's
        ' diameter and its area are edited together, in one place, rather than in two separate
        ' literals.
        H(iTotal).MyPlates(i).Dh = D1
        ' Th 0.375 and S 2.125 belong to the Dp 3.0 shafts. The Dp 4.5 shafts use 0.625 and 2.625,
        ' and Dp 5.5 uses 0.875 and 3.125. A plate block copied between shaft sizes must take both
        ' values from its new shaft.
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        ' QsAll is half of Qs in every plate: 50 of 100 here, 63 of 126, 80 of 160 and 125 of 250
        ' with the larger shafts.
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        ' The D-suffixed plates on this shaft use one A1 per diameter: Dh 8 → 0.21, 10 → 0.35, 12
        ' → 0.49, 14 → 0.67.
        H(iTotal).MyPlates(i).AhelixEffective = A1
        ' Advancing here makes iTotal the index of the next model. Starting from an empty H, the
        ' first model sits in slot 0 and iTotal becomes 1. The next ReDim Preserve then raises the
        ' upper bound to 1 for the second model. Only the final entry skips this step.
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        ' From here the block repeats the first entry's layout. Only the name, Nhelix, the flag
        ' and the plate list change; the shaft lines are copies of the Tp 0.125 values above.
        H(iTotal) = New Helical_Anchor


        ' Second entry on the Tp 0.125 shaft. Apart from its name, it differs from the first only
        ' in Nhelix 2, UseDifferentPlates True and its two plates.
        H(iTotal).Name = "MH313BR8D10D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        ' Every shaft line from Dp to TorqueRating repeats the first entry verbatim. Nhelix is the
        ' only shaft-level field in this block that takes a new value.
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        ' nPla is recomputed for this entry rather than reused. The first entry left it at 0,
        ' which would give this two-plate model a single slot and make the i = 1 plate below go
        ' past the array's upper bound.
        nPla = H(iTotal).Nhelix - 1
        ' UseDifferentPlates True keeps nPla at Nhelix − 1 = 1, so both slots below must be
        ' filled. If Nhelix and the number of filled slots disagree, the last slot stays unfilled.
        H(iTotal).UseDifferentPlates = True
        ' The test is false for this entry, so nPla keeps the value 1 from Nhelix − 1.
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        ' Plates are filled in the order the name lists them: Dh 8 first, then Dh 10.
        D1 = 8.0
        ' Both plates here share S, Th, Pitch, Qs and QsAll. Only Dh and AhelixEffective change
        ' from slot 0 to slot 1.
        A1 = 0.21
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        ' i must move to the next slot before the plate is created. Otherwise the new plate
        ' overwrites slot 0 and slot 1 stays unfilled.
        i = 1
        ' Second plate: Dh 10 with A1 0.35. Slot 0 keeps Dh 8 and A1 0.21, because its fields were
        ' assigned before D1 and A1 were overwritten here.
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        ' iTotal now points one past MH313BR8D10D. The next block grows H for MH313BR10D12D.
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Same two-plate layout as the previous entry, one size up: Dh 10 and 12, so A1 becomes
        ' 0.35 and then 0.49.
        H(iTotal).Name = "MH313BR10D12D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = True
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        ' Slot 0 holds the smaller plate, Dh 10. Every multi-plate name in this Sub lists its
        ' diameters in non-decreasing order, and the slots follow the name, so MyPlates is also
        ' ordered by Dh.
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 12.0
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' First three-plate model on this shaft. It combines the Dh 8 plate of MH313BR8D10D with
        ' the Dh 10 and 12 plates of MH313BR10D12D, using the same A1 value for each diameter.
        H(iTotal).Name = "MH313BR8D10D12D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        ' nPla = 3 − 1 = 2 here. With the flag set True on the next line, the test leaves it at 2.
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = True
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ' Nhelix 3 gives slots 0 to 2. Indexes 0, 1 and 2 are assigned below, in name order 8, 10,
        ' 12.
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 8.0
        A1 = 0.21
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        ' i = 2 is the highest index a three-plate array accepts. A fourth plate here would need
        ' Nhelix 4 first; otherwise the assignment would run past MyPlates' upper bound and raise
        ' an error that this Sub does not catch.
        i = 2
        D1 = 12.0
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Adds the Dh 14 plate, with A1 0.67, to the three-plate series. It is the largest
        ' D-suffixed plate on the Dp 3.0 shafts.
        H(iTotal).Name = "MH313BR10D12D14D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = True
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 12.0
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' S-suffixed plates carry a larger A1 than the D-suffixed plate of the same Dh, for
        ' example 12 → 0.786 against 0.49. Swapping the suffix therefore changes AhelixEffective,
        ' not just the name.
        H(iTotal).Name = "MH313BR10S12S14S"
        ' Every plate in this entry uses an S-suffixed A1. The Dh list matches MH313BR10D12D14D,
        ' but each plate has a larger area: 0.528, 0.786 and 1.087 instead of 0.35, 0.49 and 0.67.
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = True
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 10.0
        ' Dh 10 with the S suffix is 0.528 wherever it appears in this Sub, on both Dp 3.0 shafts.
        A1 = 0.528
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 12.0
        ' For Dh 12, 14, 16, 20 and 24, the S-suffixed A1 matches π·(Dh/2)²/144. For example, 12
        ' gives π × 36 / 144 ≈ 0.785, stored as 0.786.
        A1 = 0.786
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 14.0
        ' Dh 14 with the S suffix is 1.087 in this entry and in MH325BR10S12S14S, but 1.07 in
        ' every other S-suffixed Dh 14 plate. When adding a plate, copy the value from the entry
        ' you mean to match.
        A1 = 1.087
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' The last two plates share Dh 14 and A1 1.07, yet each still gets its own Helical_Plate
        ' object in its own slot.
        H(iTotal).Name = "MH313BR12S14S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        ' Nhelix 3 counts the repeated 14S as its own plate. A name that repeats a diameter still
        ' needs one slot, and one plate block, per listed plate.
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = True
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 12.0
        A1 = 0.786
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        ' 1.07 is π × 49 / 144 ≈ 1.069, rounded: the S-suffixed area for Dh 14.
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        ' D1 and A1 are assigned again even though they hold the same values as the previous
        ' plate, so this plate does not depend on the one above it.
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Uniform five-plate entry. Compare the flag and array size below with the entries above:
        ' Nhelix is 5, but only one plate object is built.
        H(iTotal).Name = "MH313BR12S12S12S12S12S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        nPla = H(iTotal).Nhelix - 1
        ' With UseDifferentPlates False, only MyPlates(0) is created while Nhelix stays 5.
        ' MyPlates.Length and Nhelix therefore differ for these entries. The name lists five equal
        ' plates of this Dh.
        H(iTotal).UseDifferentPlates = False
        ' This is the branch that fires. The flag was just set False, so nPla drops from 4 to 0.
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ' MyPlates(0) is the only slot. Reading MyPlates(1) to MyPlates(4) on this model would go
        ' past the upper bound, even though Nhelix is 5.
        ReDim Preserve H(iTotal).MyPlates(nPla)
        ' The lone plate in slot 0 stands for all five plates the name lists. Nothing in this Sub
        ' copies or multiplies it five times.
        i = 0
        D1 = 12.0
        A1 = 0.786
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Same uniform pattern as the previous entry, with Dh 14 and A1 1.07 in the single slot.
        H(iTotal).Name = "MH313BR14S14S14S14S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.125
        H(iTotal).A = 1.13
        H(iTotal).I = 1.17
        H(iTotal).Sxx = 0.78
        H(iTotal).Zxx = 1.03
        H(iTotal).r = 1.02
        H(iTotal).J = 2.34
        H(iTotal).Ty = 8.45
        H(iTotal).Tplastic = 10.4
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 44.0#
        H(iTotal).QuT = 44.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 5.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' New shaft with Tp 0.25. Ty = 65 × 4.12 / 1.5 / 12 ≈ 14.8778, which is why the stored
        ' value carries a repeating decimal. A = π/4 × (9 − 6.25) ≈ 2.16, and Sxx = 2.06 / 1.5 ≈
        ' 1.37.
        H(iTotal).Name = "MH325BR12D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        ' Tp doubles from 0.125 to 0.25, which makes the inner size Dp − 2·Tp = 2.5. A, I, Sxx,
        ' Zxx, r, J, Ty and Tplastic all change with it, while Dp, Fy, Fu, E and kT stay as on the
        ' first shaft.
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        ' Zxx agrees with (27 − 15.625)/6 ≈ 1.90.
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        ' Tplastic = 80 × 4.12 / 1.5 / 12 ≈ 18.3111.
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 1
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        ' From this shaft on, QuT is not equal to Qshaft (110 against 100), so the two fields
        ' cannot be merged.
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        ' TorqueRating 12.5 is more than double the 5.5 of the thinner shaft with the same Dp.
        ' Together with kT 8.0 it gives the Qshaft of 100 above.
        H(iTotal).TorqueRating = 12.5
        ' In this form the array is sized straight from Nhelix, with no Preserve and before the
        ' flag is set. For a fresh anchor with UseDifferentPlates True, it gives the same Nhelix
        ' slots as the nPla form. If this form is copied to a uniform-plate entry, the array gets
        ' Nhelix slots but only slot 0 is filled.
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        ' The plates on this shaft repeat the first shaft's S 2.125, Th 0.375, Qs 100, QsAll 50
        ' and A1 values. MH313 and MH325 entries with the same name suffix therefore differ only
        ' in their shaft fields.
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        ' From this shaft on, each plate's Qs equals the shaft's Qshaft. The first shaft instead
        ' has Qs 100 against Qshaft 44.
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Two-plate counterpart of MH313BR8D10D on the thicker shaft. Its MyPlates array comes
        ' from the direct ReDim, which gives the same two slots as the nPla form would.
        H(iTotal).Name = "MH325BR8D10D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        ' Without Preserve this line allocates a fresh array of Nhelix slots, here 2, and drops
        ' whatever MyPlates held before.
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        ' The flag is set after the array already exists, so in this form it no longer affects the
        ' size of MyPlates. Its value is only stored on the anchor.
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 8.0
        A1 = 0.21
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH325BR10D12D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 12.0
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Three plates, so the direct ReDim gives slots 0 to 2, which match the i = 0, 1 and 2
        ' assignments below.
        H(iTotal).Name = "MH325BR8D10D12D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 8.0
        A1 = 0.21
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 12.0
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Thicker-shaft counterpart of MH313BR10D12D14D, with the same Dh 10, 12 and 14 plates and
        ' A1 values of 0.35, 0.49 and 0.67.
        H(iTotal).Name = "MH325BR10D12D14D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 10.0
        A1 = 0.35
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 12.0
        A1 = 0.49
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' S-suffixed counterpart of the entry above. It uses the same 0.528, 0.786 and 1.087 areas
        ' as MH313BR10S12S14S.
        H(iTotal).Name = "MH325BR10S12S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 10.0
        A1 = 0.528
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 12.0
        A1 = 0.786
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 14.0
        A1 = 1.087
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor

        ' Two Dh 14 plates follow the Dh 12 plate. Both get A1 1.07 and each has its own slot and
        ' its own plate object.
        H(iTotal).Name = "MH325BR12S14S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        ' This entry still uses the direct ReDim, so it gets three slots from Nhelix 3 without
        ' consulting the flag set on the next line.
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        A1 = 0.786
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH325BR12S12S12S12S12S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ' This entry goes back to the nPla form, so MyPlates gets one slot for the five equal Dh
        ' 12 plates.
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 12.0
        A1 = 0.786
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH325BR14S14S14S14S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 3.0#
        H(iTotal).Tp = 0.25
        H(iTotal).A = 2.16
        H(iTotal).I = 2.06
        H(iTotal).Sxx = 1.37
        H(iTotal).Zxx = 1.9
        H(iTotal).r = 0.98
        H(iTotal).J = 4.12
        H(iTotal).Ty = 14.8777777777778
        H(iTotal).Tplastic = 18.3111111111111
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 100.0#
        H(iTotal).QuT = 110.0#
        H(iTotal).kT = 8.0#
        H(iTotal).TorqueRating = 12.5
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.375
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 100.0#
        H(iTotal).MyPlates(i).QsAll = 50.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Shaft with Dp 4.5, so Dp/2 = 2.25. Ty = 65 × 15.12 / 2.25 / 12 = 36.4, and J = 2 × 7.56
        ' = 15.12. kT drops to 5.7 for this size and to 4.7 for Dp 5.5.
        H(iTotal).Name = "MH425B14D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        ' Tp 0.25 on this Dp gives an inner size of 4.5 − 0.5 = 4.0.
        H(iTotal).Tp = 0.25
        ' A agrees with π/4 × (20.25 − 16) ≈ 3.34.
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        ' Sxx = 7.56 / 2.25 = 3.36.
        H(iTotal).Sxx = 3.36
        ' Zxx agrees with (91.125 − 64)/6 ≈ 4.52.
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        ' Tplastic = 80 × 15.12 / 2.25 / 12 = 44.8.
        H(iTotal).Tplastic = 44.8
        ' Single-plate entry on the new shaft. With Nhelix 1, the nPla form gives one slot
        ' whatever the flag says.
        H(iTotal).Nhelix = 1
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        ' QuT 192 against Qshaft 126 is a much wider gap than the 110 against 100 of the Dp 3.0,
        ' Tp 0.25 shaft. No fixed ratio links the two fields, so each must be entered on its own.
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        ' Dh 14 with the D suffix keeps A1 0.67 on this shaft, the same as on Dp 3.0. Dh 12 is the
        ' size that changes, to 0.5, further down.
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        ' Plates on this shaft use S 2.625 and Th 0.625, and Qs matches this shaft's Qshaft of
        ' 126.
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Reuses the Dh 14 plate from MH425B14D and puts a Dh 12 plate ahead of it in slot 0.
        H(iTotal).Name = "MH425B12D14D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        ' On this shaft the two-plate and three-plate entries use the direct ReDim, while the
        ' single-plate and five-plate entries use the nPla form. Both give the slot count each
        ' entry fills.
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        ' Dh 12 with the D suffix carries A1 0.5 on this shaft, against 0.49 on the Dp 3.0 shafts.
        ' Copy A1 from an entry with the same Dp, not just the same Dh.
        A1 = 0.5
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Adds the first Dh 16 plate in the catalogue, with the D-suffixed A1 of 0.88.
        H(iTotal).Name = "MH425B14D16D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 14.0
        A1 = 0.670000000000001
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 16.0
        ' 0.88 is the D-suffixed area for Dh 16. The S-suffixed Dh 16 plates use 1.396 instead.
        A1 = 0.88
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH425B12D14D16D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        A1 = 0.5
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 16.0
        A1 = 0.88
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' S-suffixed version of MH425B12D14D16D: the same diameters, with areas 0.784, 1.07 and
        ' 1.396 in place of 0.5, 0.67 and 0.88.
        H(iTotal).Name = "MH425B12S14S16S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        ' Dh 12 with the S suffix carries 0.784 here, against 0.786 on the Dp 3.0 shafts.
        A1 = 0.784
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 16.0
        ' 1.396 is π × 64 / 144 ≈ 1.396 for Dh 16.
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Two Dh 16 plates fill slots 1 and 2. Each has its own Helical_Plate and the same 1.396
        ' area.
        H(iTotal).Name = "MH425B14S16S16S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH425B14S14S14S14S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH425B16S16S16S16S16S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.25
        H(iTotal).A = 3.34
        H(iTotal).I = 7.56
        H(iTotal).Sxx = 3.36
        H(iTotal).Zxx = 4.52
        H(iTotal).r = 1.51
        H(iTotal).J = 15.12
        H(iTotal).Ty = 36.4
        H(iTotal).Tplastic = 44.8
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 126.0#
        H(iTotal).QuT = 192.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 22.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 126.0#
        H(iTotal).MyPlates(i).QsAll = 63.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Tp 0.31 on Dp 4.5. A = π/4 × (20.25 − 3.88²) ≈ 4.08, and Ty = 65 × 18 / 2.25 / 12 ≈
        ' 43.333. The plates repeat the Dp 4.5, Tp 0.25 set, with Qs 160 and QsAll 80.
        H(iTotal).Name = "MH431B14D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        ' Tp 0.31 gives an inner size of 4.5 − 0.62 = 3.88.
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        ' Sxx = 9.0 / 2.25 = 4.0.
        H(iTotal).Sxx = 4.0
        ' Zxx agrees with (91.125 − 58.41)/6 ≈ 5.45.
        H(iTotal).Zxx = 5.45
        ' r ≈ √(9.0 / 4.08) ≈ 1.49.
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        ' Tplastic = 80 × 18 / 2.25 / 12 ≈ 53.333.
        H(iTotal).Tplastic = 53.3333333333333
        ' Like MH425B14D, this single-plate entry uses the nPla form and the same Dh 14, A1 0.67
        ' plate. Only the plate's Qs and QsAll are raised.
        H(iTotal).Nhelix = 1
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        ' Qshaft 160 is 5.7 × 28 = 159.6, rounded. kT stays 5.7 because Dp has not changed.
        H(iTotal).Qshaft = 160.0#
        ' QuT 244 against Qshaft 160. As on the other shafts, the two are kept as separate
        ' figures.
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B12D14D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        ' The D-suffixed Dh 12 value of 0.5 carries over from the Tp 0.25 shaft with the same Dp.
        A1 = 0.5
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B14D16D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 16.0
        A1 = 0.88
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B12D14D16D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        A1 = 0.5
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 0.67
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 16.0
        A1 = 0.88
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B12S14S16S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 12.0
        A1 = 0.784
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B14S16S16S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B14S14S14S14S14S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 14.0
        A1 = 1.07
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH431B16S16S16S16S16S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 4.5
        H(iTotal).Tp = 0.31
        H(iTotal).A = 4.08
        H(iTotal).I = 9.0
        H(iTotal).Sxx = 4.0
        H(iTotal).Zxx = 5.45
        H(iTotal).r = 1.49
        H(iTotal).J = 18.0
        H(iTotal).Ty = 43.3333333333333
        H(iTotal).Tplastic = 53.3333333333333
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 160.0#
        H(iTotal).QuT = 244.0#
        H(iTotal).kT = 5.7
        H(iTotal).TorqueRating = 28.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 16.0
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 2.625
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.625
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 160.0#
        H(iTotal).MyPlates(i).QsAll = 80.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Shaft with Dp 5.5, so Dp/2 = 2.75. Ty = 65 × 33.24 / 2.75 / 12 ≈ 65.4727, and A = π/4 ×
        ' (30.25 − 24.01) ≈ 4.90.
        H(iTotal).Name = "MH530B20D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        ' Sxx = 16.62 / 2.75 ≈ 6.04.
        H(iTotal).Sxx = 6.04
        ' Zxx agrees with (166.375 − 117.65)/6 ≈ 8.12.
        H(iTotal).Zxx = 8.12
        ' r ≈ √(16.62 / 4.9) ≈ 1.84.
        H(iTotal).r = 1.84
        ' J = 2 × 16.62 = 33.24.
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        ' Tplastic = 80 × 33.24 / 2.75 / 12 ≈ 80.5818.
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 1
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        ' Qshaft 250 is 4.7 × 53 = 249.1, rounded.
        H(iTotal).Qshaft = 250.0#
        ' QuT 546 is more than twice Qshaft on this shaft. That ratio is the widest in the
        ' catalogue, so it cannot be copied from a smaller shaft.
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        ' The Dp 5.5 entries use only Dh 16, 20 and 24 plates. Dh 20 and 24 appear nowhere on the
        ' smaller shafts.
        D1 = 20.0
        A1 = 1.37
        H(iTotal).MyPlates(i) = New Helical_Plate
        ' Plates on this shaft use S 3.125 and Th 0.875. Qs is 250 and QsAll 125.
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH530B16D20D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        ' Two slots from Nhelix 2: Dh 16 goes in slot 0 and Dh 20 in slot 1.
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 16.0
        ' The D-suffixed Dh 16 plate keeps A1 0.88, the same value it has on the Dp 4.5 shafts.
        A1 = 0.88
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 20.0
        A1 = 1.37
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH530B20D24D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 2
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 20.0
        A1 = 1.37
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 24.0
        ' 1.98 is the D-suffixed area for Dh 24. The S-suffixed Dh 24 plates further down use
        ' 3.142.
        A1 = 1.98
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH530B16D20D24D"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 16.0
        A1 = 0.88
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 20.0
        A1 = 1.37
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 24.0
        A1 = 1.98
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' S-suffixed version of MH530B16D20D24D: areas 1.396, 2.182 and 3.142 replace 0.88, 1.37
        ' and 1.98.
        H(iTotal).Name = "MH530B16S20S24S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 16.0
        ' Dh 16 with the S suffix keeps the π·(Dh/2)²/144 value of 1.396 here as well.
        A1 = 1.396
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 20.0
        ' 2.182 is π × 100 / 144 ≈ 2.182 for Dh 20.
        A1 = 2.182
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 24.0
        ' Dh 24 gives π × 144 / 144 ≈ 3.142.
        A1 = 3.142
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' Two Dh 24 plates follow the Dh 20 plate, each in its own slot with A1 3.142.
        H(iTotal).Name = "MH530B20S24S24S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 3
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        ReDim H(iTotal).MyPlates(H(iTotal).Nhelix - 1)
        H(iTotal).UseDifferentPlates = True
        i = 0
        D1 = 20.0
        A1 = 2.182
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 1
        D1 = 24.0
        A1 = 3.142
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        i = 2
        D1 = 24.0
        A1 = 3.142
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        H(iTotal).Name = "MH530B20S20S20S20S20S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 20.0
        A1 = 2.182
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        iTotal = iTotal + 1


        'Redim preserve
        ReDim Preserve H(iTotal)
        H(iTotal) = New Helical_Anchor


        ' This is the last entry. iTotal is not advanced after it, and the loop below finds the
        ' end through H.GetUpperBound(0), so a new entry appended here must follow the same
        ' grow-and-fill steps.
        H(iTotal).Name = "MH530B24S24S24S24S24S"
        H(iTotal).MAN = "MAGNUM"
        H(iTotal).WEB = "www.magnumpiering.com"
        H(iTotal).TEL = "800-822-7437"
        H(iTotal).Dp = 5.5
        H(iTotal).Tp = 0.3
        H(iTotal).A = 4.9
        H(iTotal).I = 16.62
        H(iTotal).Sxx = 6.04
        H(iTotal).Zxx = 8.12
        H(iTotal).r = 1.84
        H(iTotal).J = 33.24
        H(iTotal).Ty = 65.4727272727273
        H(iTotal).Tplastic = 80.5818181818182
        H(iTotal).Nhelix = 5
        H(iTotal).Fy = 65.0#
        H(iTotal).Fu = 80.0#
        H(iTotal).E = 29000.0#
        H(iTotal).Qshaft = 250.0#
        H(iTotal).QuT = 546.0#
        H(iTotal).kT = 4.7
        H(iTotal).TorqueRating = 53.0
        nPla = H(iTotal).Nhelix - 1
        H(iTotal).UseDifferentPlates = False
        If H(iTotal).UseDifferentPlates = False Then nPla = 0
        ReDim Preserve H(iTotal).MyPlates(nPla)
        i = 0
        D1 = 24.0
        ' 3.142 for the single Dh 24 plate, the same S-suffixed area used in MH530B16S20S24S and
        ' MH530B20S24S24S.
        A1 = 3.142
        H(iTotal).MyPlates(i) = New Helical_Plate
        H(iTotal).MyPlates(i).S = 3.125
        H(iTotal).MyPlates(i).Dh = D1
        H(iTotal).MyPlates(i).Th = 0.875
        H(iTotal).MyPlates(i).Pitch = 3.0#
        H(iTotal).MyPlates(i).Qs = 250.0#
        H(iTotal).MyPlates(i).QsAll = 125.0#
        H(iTotal).MyPlates(i).AhelixEffective = A1
        ' The error trap is set only here, so it covers just the unit conversion. An error while
        ' filling the catalogue above still reaches the caller. An error in DetermineUnitConvertor
        ' or ModifyUnits jumps to L0 and the Sub returns normally. The new entries are then
        ' converted only up to the one that failed, and the rest keep the values written below.
        On Error GoTo L0
        ' MyU is 1-based, so UnitConvert(MyU - 1) is the target system. MyU = 1 means the target
        ' is the source, and nothing is converted. A MyU of 0 or below, or past the last
        ' UnitConvert index, fails in the indexing and goes to L0 with every new entry left as
        ' written.
        If MyU <> 1 Then
            ' One converter is built and reused for all appended models.
            Dim VK As UnitConversion = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))
            ' i is reused here as the model index; plate filling is finished by this point. The
            ' range covers only the models added by this call.
            For i = iStart To H.GetUpperBound(0)
                ' ModifyUnits runs on each appended model with the shared converter VK. If it
                ' raises an error at some index k, the loop stops there. Models iStart to k − 1
                ' have been converted, and the models after k keep the values written above.
                H(i).ModifyUnits(VK, True)
            Next
        End If
' Reached both after normal completion and from the error trap. The caller gets no sign of which
' of the two happened.
L0:
    End Sub

End Module
