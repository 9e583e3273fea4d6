' Builds a catalogue of default helical anchors by filling a caller-supplied array with eighteen
' records, each a shaft with one helix plate, then applying shared defaults and an optional unit
' conversion. The first four records carry literal section properties and torque values. The other
' fourteen compute area, inertia, section moduli, radius of gyration and torsion constant from
' diameter and wall thickness. From the sixth record on, torque strengths are derived from
' TorqueRating and kT. After every record exists, a closing loop overwrites axial capacities and
' sets helix count, pitch, offset and modulus. Unit conversion runs last, on values that are all
' still in the unit set of UnitConvert(0).
Partial Module MOD_Helical

    ''' <summary>
    ''' H is ByRef because the ReDim below replaces the caller's array outright. MyU is a 1-based
    ''' selector into UnitConvert, and a value of 1 leaves every number in the base units it is
    ''' written in.
    ''' </summary>
    Public Sub SetDefault_HelicalAnchors(ByRef H() As Helical_Anchor, MyU As Integer)

        ' ReDim without Preserve discards whatever the caller passed in. All eighteen slots, 0
        ' through 17, are filled below because the closing loops read H(i) fields directly.
        ReDim H(17)
        Dim i As Integer
        i = 0
        ' In entries 0 to 3, A, I, Sxx, Zxx, r, J, Ty and Tplastic are typed-in values, so editing
        ' Dp or Tp here does not update them the way it does in the computed entries further down.
        H(i) = New Helical_Anchor
        H(i).Name = "Shaft 2-3/8 x 12 inch helix"
        H(i).MAN = "RAM JACK"
        H(i).WEB = "www.ramjack.com"
        H(i).TEL = "Not specified"
        H(i).Dp = 2.375
        H(i).Tp = 0.19
        H(i).A = 1.304
        H(i).Fy = 60
        H(i).Fu = 80
        H(i).I = 0.784
        H(i).Sxx = 0.66
        H(i).Zxx = 0.909
        H(i).r = 0.755
        H(i).J = 1.568
        H(i).Ty = 4.13
        H(i).Tplastic = 4.47
        ' For any index the closing loop reaches, this literal is replaced by A × Fy. For this
        ' entry that is 1.304 × 60 = 78.24.
        H(i).Qshaft = 43.5
        ' A one-element plate array matches the Nhelix = 1 that the closing loop assigns. The
        ' element is created with New before any of its fields are set.
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.375
        H(i).MyPlates(0).AhelixEffective = 0.755
        H(i).MyPlates(0).Qs = 87.0
        ' QsAll is half of Qs in every entry: 87 / 43.5 here, 128 / 64 in entries 1 and 4 to 17,
        ' 161 / 80.5 in entry 2 and 189 / 94.5 in entry 3.
        H(i).MyPlates(0).QsAll = 43.5
        ' S scales with helix diameter: 3 × 12 / 12 = 3, and a 14 inch plate would give 3 × 14 /
        ' 12 = 3.5.
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12
        ' In entries 0 to 3, kT and TorqueRating are stored alongside Ty but are not used to
        ' compute it.
        H(i).kT = 10
        H(i).TorqueRating = 4.0

        i = 1
        H(i) = New Helical_Anchor
        H(i).Name = "Shaft 2-7/8 x 12 inch helix"
        H(i).MAN = "RAM JACK"
        H(i).WEB = "www.ramjack.com"
        H(i).TEL = "Not specified"
        H(i).Dp = 2.875
        H(i).Tp = 0.217
        H(i).A = 1.812
        H(i).Fy = 60
        H(i).Fu = 80
        H(i).I = 1.611
        H(i).Sxx = 1.121
        H(i).Zxx = 1.536
        H(i).r = 0.923
        H(i).J = 3.222
        H(i).Ty = 7.8
        H(i).Tplastic = 8.5
        H(i).Qshaft = 43.5
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12
        H(i).kT = 9
        H(i).TorqueRating = 4.0

        i = 2
        H(i) = New Helical_Anchor
        H(i).Name = "Shaft 3-1/2 x 12 inch helix"
        H(i).MAN = "RAM JACK"
        H(i).WEB = "www.ramjack.com"
        H(i).TEL = "Not specified"
        H(i).Dp = 3.5
        H(i).Tp = 0.254
        H(i).A = 2.59
        H(i).Fy = 60
        H(i).Fu = 80
        H(i).I = 3.432
        H(i).Sxx = 1.961
        H(i).Zxx = 2.682
        H(i).r = 1.151
        H(i).J = 6.865
        H(i).Ty = 12.1
        H(i).Tplastic = 13
        H(i).Qshaft = 43.5
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.719
        H(i).MyPlates(0).Qs = 161.0
        H(i).MyPlates(0).QsAll = 80.5
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12
        H(i).kT = 8
        ' TorqueRating rises to 12 here, while Ty and Tplastic stay the literal 12.1 and 13 set
        ' above.
        H(i).TorqueRating = 12.0

        i = 3
        H(i) = New Helical_Anchor
        H(i).Name = "Shaft 4-1/2 x 12 inch helix"
        H(i).MAN = "RAM JACK"
        H(i).WEB = "www.ramjack.com"
        H(i).TEL = "Not specified"
        H(i).Dp = 4.5
        H(i).Tp = 0.438
        H(i).A = 5.589
        H(i).Fy = 60
        H(i).Fu = 80
        H(i).I = 11.66
        H(i).Sxx = 5.183
        H(i).Zxx = 7.255
        H(i).r = 1.445
        H(i).J = 23.32
        H(i).Ty = 23
        H(i).Tplastic = 25.2
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        ' Here Qshaft is set after the plate array is created, but it is an independent field, so
        ' this order has no effect.
        H(i).Qshaft = 43.5
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.675
        H(i).MyPlates(0).Qs = 189.0
        H(i).MyPlates(0).QsAll = 94.5
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12
        H(i).kT = 8
        H(i).TorqueRating = 21.0


        ' From this entry on, section properties are computed from Dp and Tp instead of being
        ' typed in. Dp and Tp must therefore be set before the property lines that read them.
        i = 4
        H(i) = New Helical_Anchor
        H(i).Name = "MH313-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"

        H(i).Dp = 3
        H(i).Tp = 0.125
        ' A is the area of an annulus, π/4 × (Dp² − (Dp − 2Tp)²). With Dp = 3 and Tp = 0.125 the
        ' inner diameter is 2.75, so A = 0.7854 × (9 − 7.5625) ≈ 1.129.
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)

        H(i).kT = 8.0

        H(i).Fy = 65
        H(i).Fu = 80
        ' The rounding digits come from Project3D.GeneralInfo at call time. The stored catalogue
        ' values therefore depend on the project's rounding settings, which must already be in
        ' place when this runs.
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        ' Ty is a fixed 32 in this entry. TorqueRating is assigned further down and does not feed
        ' into it, unlike the entries that follow.
        H(i).Ty = 32
        ' Tplastic scales Ty by the literal 80/65, not by the Fu and Fy fields, so changing Fy or
        ' Fu leaves it unchanged. Here 32 × 80 / 65 = 39.38, rounded to 39.4.
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)

        ' The closing loop replaces this with A × Fy ≈ 1.129 × 65 ≈ 73.4 when index 4 falls within
        ' its range.
        H(i).Qshaft = 70.0 'Kips
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12
        ' 3"centers . S is from the edge of the plat and center of gravity of the adjacent coil 

        H(i).TorqueRating = 4.0

        ' Entries 5 to 17 share one template. A is computed right after Qshaft, and Ty comes from
        ' TorqueRating × kT. Each entry with an R suffix repeats the geometry of the entry before
        ' it and differs only in TorqueRating and the torque values derived from it.
        i = 5
        H(i) = New Helical_Anchor
        H(i).Name = "MH313R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"

        H(i).Dp = 3
        H(i).Tp = 0.125
        H(i).Qshaft = 70 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)

        H(i).kT = 8
        ' TorqueRating and kT must both be assigned before the Ty line below reads them.
        H(i).TorqueRating = 6.0 'kips-ft
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        ' Ty = Round(TorqueRating × kT, 0), so 6 × 8 = 48. Math.Round with no mode rounds exact
        ' halves to the even neighbour.
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        ' 48 × 80 / 65 = 59.08, stored as 59.1.
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12


        i = 6
        H(i) = New Helical_Anchor
        H(i).Name = "MH325-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 3
        ' The thicker wall raises the area: 0.7854 × (9 − 2.5²) = 0.7854 × 2.75 ≈ 2.16.
        H(i).Tp = 0.25
        ' When reached by the closing loop this becomes about 2.16 × 65 ≈ 140.4.
        H(i).Qshaft = 136 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 8
        ' 8.7 × 8 = 69.6 gives Ty = 70, and Tplastic = 70 × 80 / 65 = 86.15, stored as 86.2.
        H(i).TorqueRating = 8.7
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 7
        H(i) = New Helical_Anchor
        H(i).Name = "MH325R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 3
        H(i).Tp = 0.25
        H(i).Qshaft = 136 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 8
        ' 12.7 × 8 = 101.6 gives Ty = 102, the only field that differs from the previous entry.
        H(i).TorqueRating = 12.7
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 8
        H(i) = New Helical_Anchor
        H(i).Name = "MH425-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 4
        ' With Dp = 4 and Tp = 0.25, A = 0.7854 × (16 − 12.25) ≈ 2.945.
        H(i).Tp = 0.25
        H(i).Qshaft = 210 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        ' kT drops to 5.7 for the 4 inch shafts. 24 × 5.7 = 136.8 gives Ty = 137, and 137 × 80 /
        ' 65 = 168.6 for Tplastic.
        H(i).kT = 5.7
        H(i).TorqueRating = 24
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 9
        H(i) = New Helical_Anchor
        H(i).Name = "MH425R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 4
        H(i).Tp = 0.25
        H(i).Qshaft = 210 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 5.7
        ' 28 × 5.7 = 159.6, so Ty = 160.
        H(i).TorqueRating = 28 '(kips-ft)
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 10
        H(i) = New Helical_Anchor
        H(i).Name = "MH431-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 4
        ' Tp = 0.31 leaves an inner diameter of 3.38, so A = 0.7854 × (16 − 11.4244) ≈ 3.594.
        H(i).Tp = 0.31
        H(i).Qshaft = 262 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 5.7
        ' 29 × 5.7 = 165.3, so Ty = 165.
        H(i).TorqueRating = 29
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 11
        H(i) = New Helical_Anchor
        H(i).Name = "MH431R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 4
        H(i).Tp = 0.31
        H(i).Qshaft = 262 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 5.7
        ' 34 × 5.7 = 193.8, so Ty = 194.
        H(i).TorqueRating = 34
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 12
        H(i) = New Helical_Anchor
        H(i).Name = "MH625-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 5.72
        H(i).Tp = 0.25
        H(i).Qshaft = 272 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        ' kT drops to 4.6 for the 5.72 diameter shafts. 40 × 4.6 evaluates in floating point to
        ' just under 184, and Round still gives 184.
        H(i).kT = 4.6
        H(i).TorqueRating = 40
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 13
        H(i) = New Helical_Anchor
        H(i).Name = "MH625R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 5.72
        H(i).Tp = 0.25
        H(i).Qshaft = 272 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 4.6
        ' 45 × 4.6 = 207 for Ty.
        H(i).TorqueRating = 45
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 14
        H(i) = New Helical_Anchor
        H(i).Name = "MH637-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 5.72
        H(i).Tp = 0.37
        H(i).Qshaft = 392 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 4.6
        ' 58 × 4.6 = 266.8, so Ty = 267.
        H(i).TorqueRating = 58
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 15
        H(i) = New Helical_Anchor
        H(i).Name = "MH637R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 5.72
        H(i).Tp = 0.37
        H(i).Qshaft = 392 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 4.6
        ' 65 × 4.6 = 299 for Ty.
        H(i).TorqueRating = 65
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 16
        H(i) = New Helical_Anchor
        H(i).Name = "MH646-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 5.72
        H(i).Tp = 0.46
        H(i).Qshaft = 506 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 4.6
        ' 74 × 4.6 = 340.4, so Ty = 340.
        H(i).TorqueRating = 74
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12

        i = 17
        H(i) = New Helical_Anchor
        H(i).Name = "MH646R-Galvanized"
        H(i).MAN = "Magnum piering"
        H(i).WEB = "www.magnumpiering.com"
        H(i).TEL = "1-800-822-7437"
        H(i).Dp = 5.72
        H(i).Tp = 0.46
        H(i).Qshaft = 506 'Kips
        'Phi Compression &tension
        H(i).A = Math.PI / 4 * (H(i).Dp ^ 2 - (H(i).Dp - 2 * H(i).Tp) ^ 2)
        H(i).kT = 4.6
        ' 83 × 4.6 = 381.8 gives Ty = 382, and Tplastic = 382 × 80 / 65 = 470.15, stored as 470.2.
        H(i).TorqueRating = 83  ' kip-ft
        H(i).Fy = 65
        H(i).Fu = 80
        H(i).I = PipeI(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundDX)
        H(i).Sxx = PipeSxx(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).Zxx = PipeZ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundSX)
        H(i).r = Math.Round(Math.Sqrt(H(i).I / H(i).A), Project3D.GeneralInfo.RoundA)
        H(i).J = PipeJ(H(i).Dp, H(i).Tp, Project3D.GeneralInfo.RoundIX)
        H(i).Ty = Math.Round(H(i).TorqueRating * H(i).kT, 0)
        H(i).Tplastic = Math.Round(H(i).Ty * 80 / 65, 1)
        ReDim H(i).MyPlates(0)
        H(i).MyPlates(0) = New Helical_Plate
        H(i).UseDifferentPlates = False
        H(i).MyPlates(0).Dh = 12
        H(i).MyPlates(0).Th = 0.5
        H(i).MyPlates(0).AhelixEffective = 0.74
        H(i).MyPlates(0).Qs = 128
        H(i).MyPlates(0).QsAll = 64
        H(i).MyPlates(0).S = 3 * H(i).MyPlates(0).Dh / 12


        ' The loop bound is taken from Project3D.HelicalAnchors, not from H. When that array is
        ' Nothing, l = 4, so only entries 0 to 4 receive the values below. Entries 5 to 17 then
        ' keep their per-entry Qshaft and get no QuT, Nhelix, Pitch, InitialOffset or E here.
        Dim l As Integer
        If Project3D.HelicalAnchors IsNot Nothing Then
            l = Project3D.HelicalAnchors.GetUpperBound(0)
        Else
            l = 4
        End If
        For i = 0 To l
            ' QuT = A × Fu. For entry 4 that is about 1.129 × 80 ≈ 90.3, and for entry 0 it is
            ' 1.304 × 80 = 104.32.
            H(i).QuT = H(i).A * H(i).Fu
            ' This replaces every Qshaft literal set above for the indices covered. For entry 0 it
            ' gives 1.304 × 60 = 78.24 in place of 43.5.
            H(i).Qshaft = H(i).A * H(i).Fy
            ' Nhelix = 1 matches the one-element MyPlates array each entry was given.
            H(i).Nhelix = 1
            ' Only plate 0 gets a pitch, which is the only plate that exists. 3# is a Double
            ' literal.
            H(i).MyPlates(0).Pitch = 3#
            H(i).InitialOffset = 0.5
            ' The same E goes to every covered entry in base units, so it is scaled along with
            ' everything else by the conversion below.
            H(i).E = 29000

        Next i

        ' MyU = 1 skips conversion. Otherwise the converter maps from UnitConvert(0) to
        ' UnitConvert(MyU − 1), so MyU = 2 selects UnitConvert(1).
        If MyU <> 1 Then
            Dim myC As UnitConversion = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))

            ' The bound comes from HelicalAnchors rather than from H. The block runs after every
            ' assignment above, so each converted entry holds its final base-unit values when
            ' ModifyUnits is applied to it once.
            For i = 0 To HelicalAnchors.GetUpperBound(0)
                H(i).ModifyUnits(myC, True)
            Next
        End If
    End Sub

End Module
