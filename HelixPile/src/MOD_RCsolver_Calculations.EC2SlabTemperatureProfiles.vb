' Five functions build depth–temperature tables for the slab classes R180, R120, R90, R60 and R30,
' and one shared function returns the stress-block factor alpha1 for a concrete strength. Each
' table function reads only UnitSystem and ConvDX from the ProjectInformation it receives and
' turns them into one depth factor, xm. It multiplies every tabulated depth by xm and leaves the
' temperatures unchanged. The tables share no state, so they can be called in any order and any
' number of times. The alpha1 function first passes Fc through Return_FcFromMPA, then clamps a
' linear term between 0.72 and 0.85.
Imports Clipper2Lib
Imports HelixPile.Calculations_ThermalAndMass
Imports HelixPile.DrawLib
Imports HelixPile.MathLib
Imports HelixPile.MathLib.Maths
Imports HelixPile.MODgraphs
Imports HelixPile.MODmain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODRCSteelLib
Imports HelixPile.MODzedGraph
Imports ZedGraph
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver


        ''' <summary>
        ''' Builds a fresh list on every call, so callers own it and may change it freely. X runs
        ''' from 0 to 100 mm of depth, scaled by xm. Y is the temperature at that depth and is never
        ''' scaled. The hottest point (1077.993) is at X = 0, so X = 0 is the heated face. Keep the
        ''' points in ascending X order when editing.
        ''' </summary>
        Function EC2_TemperatureProfileSlab_R180(ByRef MyI As ProjectInformation) As List(Of Dpoint)
            ' The list is filled by a straight run of Add calls in ascending depth, and nothing in
            ' this function sorts it afterwards. A point inserted out of order would therefore
            ' reach callers as an unsorted curve. The R180 table holds 52 points, counting the
            ' face and the 100 mm end.
            Dim Temperatures As New List(Of Dpoint)
            'mm
            Dim xm As Double = 0.01
            ' The fixed factor 0.03937007874015748 equals 1/25.4, so for UnitSystem 1 the 100 mm
            ' end point becomes 3.937. Any other UnitSystem uses 0.01 times ConvDX, so the same
            ' end point becomes 1.0 times ConvDX. ConvDX is ignored when UnitSystem is 1.
            If MyI.UnitSystem = 1 Then xm = 0.03937007874015748 Else xm *= MyI.ConvDX

            ' The surface point is written as a literal 0.0 rather than 0.0 * xm. Either way it is
            ' zero in every unit system.
            Temperatures.Add(New Dpoint() With {.X = 0.0, .Y = 1077.993})
            ' Each depth is written in millimetres and multiplied by xm, so the list stores depths
            ' in project units. First segment: (1077.993 − 1056.913) / 1.832 ≈ 11.5 per mm, the
            ' gentlest opening slope of the five tables.
            Temperatures.Add(New Dpoint() With {.X = 1.832 * xm, .Y = 1056.913})
            Temperatures.Add(New Dpoint() With {.X = 3.299 * xm, .Y = 1032.63})
            Temperatures.Add(New Dpoint() With {.X = 4.956 * xm, .Y = 1008.007})
            Temperatures.Add(New Dpoint() With {.X = 6.139 * xm, .Y = 989.759})
            ' Depth steps in this table are irregular, from about 1.18 mm (4.956 to 6.139) to
            ' about 3.2 mm (76.99 to 80.188). A point's index therefore cannot be computed from
            ' its depth; the list has to be searched by X.
            Temperatures.Add(New Dpoint() With {.X = 7.541 * xm, .Y = 965.936})
            Temperatures.Add(New Dpoint() With {.X = 9.067 * xm, .Y = 945.531})
            Temperatures.Add(New Dpoint() With {.X = 10.578 * xm, .Y = 922.766})
            Temperatures.Add(New Dpoint() With {.X = 11.99 * xm, .Y = 904.361})
            Temperatures.Add(New Dpoint() With {.X = 13.482 * xm, .Y = 882.959})
            Temperatures.Add(New Dpoint() With {.X = 15.161 * xm, .Y = 858.11})
            Temperatures.Add(New Dpoint() With {.X = 17.018 * xm, .Y = 833.478})
            Temperatures.Add(New Dpoint() With {.X = 18.768 * xm, .Y = 809.457})
            Temperatures.Add(New Dpoint() With {.X = 20.294 * xm, .Y = 791.34})
            Temperatures.Add(New Dpoint() With {.X = 22.071 * xm, .Y = 769.923})
            Temperatures.Add(New Dpoint() With {.X = 24.22 * xm, .Y = 744.173})
            Temperatures.Add(New Dpoint() With {.X = 26.19 * xm, .Y = 722.168})
            Temperatures.Add(New Dpoint() With {.X = 27.95 * xm, .Y = 704.469})
            Temperatures.Add(New Dpoint() With {.X = 29.663 * xm, .Y = 681.698})
            Temperatures.Add(New Dpoint() With {.X = 31.783 * xm, .Y = 661.43})
            Temperatures.Add(New Dpoint() With {.X = 33.957 * xm, .Y = 638.703})
            Temperatures.Add(New Dpoint() With {.X = 35.916 * xm, .Y = 619.592})
            Temperatures.Add(New Dpoint() With {.X = 38.33 * xm, .Y = 594.294})
            ' At about 40 mm the curve is still near 579. Half the face value, 1077.993 / 2 ≈ 539,
            ' is crossed only between 43.277 mm (551.746) and 45.021 mm (535.712).
            Temperatures.Add(New Dpoint() With {.X = 40.081 * xm, .Y = 579.246})
            Temperatures.Add(New Dpoint() With {.X = 41.965 * xm, .Y = 562.392})
            Temperatures.Add(New Dpoint() With {.X = 43.277 * xm, .Y = 551.746})
            Temperatures.Add(New Dpoint() With {.X = 45.021 * xm, .Y = 535.712})
            Temperatures.Add(New Dpoint() With {.X = 46.893 * xm, .Y = 520.067})
            Temperatures.Add(New Dpoint() With {.X = 48.782 * xm, .Y = 505.038})
            Temperatures.Add(New Dpoint() With {.X = 50.981 * xm, .Y = 487.208})
            Temperatures.Add(New Dpoint() With {.X = 53.138 * xm, .Y = 469.36})
            ' From 53.138 to 56.142 the drop is 24.239 over 3.004 mm, about 8.1 per mm. The next
            ' step loses 15.569 over 2.861 mm, about 5.4 per mm, so the slope changes noticeably
            ' from one segment to the next.
            Temperatures.Add(New Dpoint() With {.X = 56.142 * xm, .Y = 445.121})
            Temperatures.Add(New Dpoint() With {.X = 59.003 * xm, .Y = 429.552})
            Temperatures.Add(New Dpoint() With {.X = 61.473 * xm, .Y = 414.049})
            Temperatures.Add(New Dpoint() With {.X = 63.991 * xm, .Y = 398.605})
            ' Depth 65.521 also appears in the R120 and R30 tables, which allows a direct
            ' comparison at equal depth: 388.772 here, 291.132 for R120 and 66.604 for R30. In
            ' UnitSystem 1 this X becomes 65.521 / 25.4 ≈ 2.5796.
            Temperatures.Add(New Dpoint() With {.X = 65.521 * xm, .Y = 388.772})
            Temperatures.Add(New Dpoint() With {.X = 67.248 * xm, .Y = 379.432})
            Temperatures.Add(New Dpoint() With {.X = 69.136 * xm, .Y = 366.637})
            Temperatures.Add(New Dpoint() With {.X = 71.03 * xm, .Y = 355.915})
            Temperatures.Add(New Dpoint() With {.X = 72.493 * xm, .Y = 348.113})
            Temperatures.Add(New Dpoint() With {.X = 74.784 * xm, .Y = 335.766})
            ' 76.99 is a second depth shared with R120 and R30. It gives 323.836 here, against
            ' 234.863 and 48.758 in those tables.
            Temperatures.Add(New Dpoint() With {.X = 76.99 * xm, .Y = 323.836})
            Temperatures.Add(New Dpoint() With {.X = 80.188 * xm, .Y = 306.175})
            Temperatures.Add(New Dpoint() With {.X = 83.232 * xm, .Y = 293.08})
            Temperatures.Add(New Dpoint() With {.X = 85.627 * xm, .Y = 283.49})
            Temperatures.Add(New Dpoint() With {.X = 88.129 * xm, .Y = 272.723})
            Temperatures.Add(New Dpoint() With {.X = 90.414 * xm, .Y = 264.515})
            Temperatures.Add(New Dpoint() With {.X = 92.446 * xm, .Y = 257.263})
            Temperatures.Add(New Dpoint() With {.X = 93.897 * xm, .Y = 250.631})
            Temperatures.Add(New Dpoint() With {.X = 96.256 * xm, .Y = 240.452})
            ' The last gap before the end point is 100 − 98.631 = 1.369 mm, the shortest final
            ' step of the five tables.
            Temperatures.Add(New Dpoint() With {.X = 98.631 * xm, .Y = 231.822})
            ' At the 100 mm end point this class gives 226.885. The shorter classes end lower:
            ' 149.644 (R120), 107.636 (R90), 68.042 (R60) and 31.185 (R30).
            Temperatures.Add(New Dpoint() With {.X = 100.0 * xm, .Y = 226.885})
            ' Depths come back already multiplied by xm, so a caller that scales X again would
            ' scale it twice.
            Return Temperatures
        End Function
        ''' <summary>
        ''' Same layout and scaling as R180: ascending X from 0 to 100 mm times xm, and unscaled Y.
        ''' The heated face starts at 1009.159, which is lower than R180's 1077.993 at the same
        ''' depth.
        ''' </summary>
        Function EC2_TemperatureProfileSlab_R120(ByRef MyI As ProjectInformation) As List(Of Dpoint)
            ' R120 holds 53 points. Its depths do not line up with R180's: the second point is at
            ' 2.025 mm here but 1.832 mm there. Entries at the same index in two tables therefore
            ' generally sit at different depths.
            Dim Temperatures As New List(Of Dpoint)
            'mm
            Dim xm As Double = 0.01
            ' The scaling must match the other classes. If it differed, curves for different
            ' durations would no longer share one depth axis.
            If MyI.UnitSystem = 1 Then xm = 0.03937007874015748 Else xm *= MyI.ConvDX

            ' Face segment: (1009.159 − 982.14) / 2.025 ≈ 13.3 per mm.
            Temperatures.Add(New Dpoint() With {.X = 0.0, .Y = 1009.159})
            ' From 2.025 to 9.532 mm the points are about 1.251 mm apart (2.025 + 1.251 = 3.276).
            ' From 10.887 to 18.186 mm they are about 1.46 mm apart. Nothing in this function
            ' depends on that even spacing, so editing one point only changes the curve locally.
            Temperatures.Add(New Dpoint() With {.X = 2.025 * xm, .Y = 982.14})
            Temperatures.Add(New Dpoint() With {.X = 3.276 * xm, .Y = 958.451})
            Temperatures.Add(New Dpoint() With {.X = 4.527 * xm, .Y = 936.584})
            Temperatures.Add(New Dpoint() With {.X = 5.778 * xm, .Y = 913.715})
            Temperatures.Add(New Dpoint() With {.X = 7.03 * xm, .Y = 892.015})
            Temperatures.Add(New Dpoint() With {.X = 8.281 * xm, .Y = 869.814})
            Temperatures.Add(New Dpoint() With {.X = 9.532 * xm, .Y = 847.78})
            Temperatures.Add(New Dpoint() With {.X = 10.887 * xm, .Y = 825.555})
            Temperatures.Add(New Dpoint() With {.X = 12.347 * xm, .Y = 804.094})
            Temperatures.Add(New Dpoint() With {.X = 13.807 * xm, .Y = 782.06})
            Temperatures.Add(New Dpoint() With {.X = 15.266 * xm, .Y = 760.312})
            Temperatures.Add(New Dpoint() With {.X = 16.726 * xm, .Y = 737.991})
            Temperatures.Add(New Dpoint() With {.X = 18.186 * xm, .Y = 714.655})
            Temperatures.Add(New Dpoint() With {.X = 19.383 * xm, .Y = 697.624})
            Temperatures.Add(New Dpoint() With {.X = 20.704 * xm, .Y = 682.95})
            Temperatures.Add(New Dpoint() With {.X = 22.356 * xm, .Y = 661.492})
            Temperatures.Add(New Dpoint() With {.X = 24.233 * xm, .Y = 639.458})
            Temperatures.Add(New Dpoint() With {.X = 26.11 * xm, .Y = 616.645})
            Temperatures.Add(New Dpoint() With {.X = 27.882 * xm, .Y = 596.058})
            Temperatures.Add(New Dpoint() With {.X = 29.535 * xm, .Y = 575.137})
            Temperatures.Add(New Dpoint() With {.X = 31.397 * xm, .Y = 555.996})
            Temperatures.Add(New Dpoint() With {.X = 33.304 * xm, .Y = 537.067})
            Temperatures.Add(New Dpoint() With {.X = 35.26 * xm, .Y = 518.175})
            ' Half the face value, 1009.159 / 2 ≈ 504.6, is crossed between 35.26 mm (518.175) and
            ' 37.459 mm (495.038), about 8 mm shallower than in R180.
            Temperatures.Add(New Dpoint() With {.X = 37.459 * xm, .Y = 495.038})
            Temperatures.Add(New Dpoint() With {.X = 39.873 * xm, .Y = 472.139})
            ' From 42.166 to 49.048 mm the step is 2.294 mm: 42.166 + 2.294 = 44.46, and 44.46 +
            ' 2.294 = 46.754. The same step returns from 88.459 mm onward.
            Temperatures.Add(New Dpoint() With {.X = 42.166 * xm, .Y = 452.837})
            Temperatures.Add(New Dpoint() With {.X = 44.46 * xm, .Y = 434.262})
            Temperatures.Add(New Dpoint() With {.X = 46.754 * xm, .Y = 416.053})
            Temperatures.Add(New Dpoint() With {.X = 49.048 * xm, .Y = 397.804})
            Temperatures.Add(New Dpoint() With {.X = 51.138 * xm, .Y = 381.916})
            Temperatures.Add(New Dpoint() With {.X = 52.924 * xm, .Y = 367.81})
            Temperatures.Add(New Dpoint() With {.X = 54.904 * xm, .Y = 355.018})
            Temperatures.Add(New Dpoint() With {.X = 56.871 * xm, .Y = 343.878})
            Temperatures.Add(New Dpoint() With {.X = 58.64 * xm, .Y = 332.196})
            Temperatures.Add(New Dpoint() With {.X = 60.934 * xm, .Y = 317.81})
            Temperatures.Add(New Dpoint() With {.X = 63.348 * xm, .Y = 303.97})
            ' At this depth, shared with R180 and R30, the value 291.132 lies between R180's
            ' 388.772 and R30's 66.604. This fits the longer classes being hotter at equal depth.
            Temperatures.Add(New Dpoint() With {.X = 65.521 * xm, .Y = 291.132})
            Temperatures.Add(New Dpoint() With {.X = 67.815 * xm, .Y = 278.385})
            Temperatures.Add(New Dpoint() With {.X = 70.229 * xm, .Y = 265.638})
            Temperatures.Add(New Dpoint() With {.X = 72.403 * xm, .Y = 255.441})
            Temperatures.Add(New Dpoint() With {.X = 74.817 * xm, .Y = 245.425})
            Temperatures.Add(New Dpoint() With {.X = 76.99 * xm, .Y = 234.863})
            Temperatures.Add(New Dpoint() With {.X = 79.284 * xm, .Y = 224.029})
            Temperatures.Add(New Dpoint() With {.X = 81.578 * xm, .Y = 214.559})
            Temperatures.Add(New Dpoint() With {.X = 83.992 * xm, .Y = 205.181})
            Temperatures.Add(New Dpoint() With {.X = 86.166 * xm, .Y = 195.969})
            Temperatures.Add(New Dpoint() With {.X = 88.459 * xm, .Y = 187.472})
            Temperatures.Add(New Dpoint() With {.X = 90.753 * xm, .Y = 178.595})
            Temperatures.Add(New Dpoint() With {.X = 93.047 * xm, .Y = 171.038})
            Temperatures.Add(New Dpoint() With {.X = 95.341 * xm, .Y = 163.845})
            Temperatures.Add(New Dpoint() With {.X = 97.635 * xm, .Y = 156.743})
            ' The final step is 100 − 97.635 = 2.365 mm, slightly longer than the 2.294 mm steps
            ' just before it.
            Temperatures.Add(New Dpoint() With {.X = 100.0 * xm, .Y = 149.644})
            ' Every Add above runs unconditionally, so the returned list is never empty and always
            ' starts at X = 0.
            Return Temperatures
        End Function
        ''' <summary>
        ''' Same layout and scaling as the other classes. Temperatures fall from 957.317 at the face
        ''' to 107.636 at 100 mm.
        ''' </summary>
        Function EC2_TemperatureProfileSlab_R90(ByRef MyI As ProjectInformation) As List(Of Dpoint)
            ' R90 holds 53 points, the same count as R120 but at different depths: its second
            ' point is at 1.921 mm against 2.025 mm there.
            Dim Temperatures As New List(Of Dpoint)
            'mm
            Dim xm As Double = 0.01
            ' Example: for UnitSystem 1, the 50.508 mm point becomes 50.508 / 25.4 ≈ 1.9885.
            ' Otherwise it becomes 0.50508 times ConvDX.
            If MyI.UnitSystem = 1 Then xm = 0.03937007874015748 Else xm *= MyI.ConvDX

            ' Face segment: (957.317 − 930.975) / 1.921 ≈ 13.7 per mm.
            Temperatures.Add(New Dpoint() With {.X = 0.0, .Y = 957.317})
            Temperatures.Add(New Dpoint() With {.X = 1.921 * xm, .Y = 930.975})
            Temperatures.Add(New Dpoint() With {.X = 3.188 * xm, .Y = 907.539})
            Temperatures.Add(New Dpoint() With {.X = 4.319 * xm, .Y = 884.003})
            Temperatures.Add(New Dpoint() With {.X = 5.466 * xm, .Y = 862.269})
            Temperatures.Add(New Dpoint() With {.X = 6.733 * xm, .Y = 839.434})
            Temperatures.Add(New Dpoint() With {.X = 7.984 * xm, .Y = 814.929})
            Temperatures.Add(New Dpoint() With {.X = 8.918 * xm, .Y = 796.177})
            Temperatures.Add(New Dpoint() With {.X = 10.382 * xm, .Y = 771.615})
            Temperatures.Add(New Dpoint() With {.X = 11.617 * xm, .Y = 750.463})
            Temperatures.Add(New Dpoint() With {.X = 12.973 * xm, .Y = 728.405})
            Temperatures.Add(New Dpoint() With {.X = 14.432 * xm, .Y = 705.513})
            Temperatures.Add(New Dpoint() With {.X = 15.788 * xm, .Y = 684.728})
            Temperatures.Add(New Dpoint() With {.X = 17.039 * xm, .Y = 664.163})
            Temperatures.Add(New Dpoint() With {.X = 18.394 * xm, .Y = 642.272})
            Temperatures.Add(New Dpoint() With {.X = 19.854 * xm, .Y = 619.623})
            Temperatures.Add(New Dpoint() With {.X = 21.388 * xm, .Y = 600.843})
            Temperatures.Add(New Dpoint() With {.X = 23.191 * xm, .Y = 579.365})
            Temperatures.Add(New Dpoint() With {.X = 25.067 * xm, .Y = 556.33})
            Temperatures.Add(New Dpoint() With {.X = 26.944 * xm, .Y = 534.63})
            Temperatures.Add(New Dpoint() With {.X = 28.941 * xm, .Y = 509.992})
            Temperatures.Add(New Dpoint() With {.X = 30.682 * xm, .Y = 490.495})
            ' The step from 30.682 to 33.288 mm is 2.606 mm, wider than its neighbours, and the
            ' temperature drops 25.669 across it.
            Temperatures.Add(New Dpoint() With {.X = 33.288 * xm, .Y = 464.826})
            Temperatures.Add(New Dpoint() With {.X = 35.598 * xm, .Y = 441.018})
            Temperatures.Add(New Dpoint() With {.X = 37.579 * xm, .Y = 421.344})
            Temperatures.Add(New Dpoint() With {.X = 39.664 * xm, .Y = 400.702})
            Temperatures.Add(New Dpoint() With {.X = 41.374 * xm, .Y = 387.217})
            Temperatures.Add(New Dpoint() With {.X = 43.626 * xm, .Y = 369.526})
            ' From 43.626 mm onward the depth step stays near 2.294 mm (45.92, 48.214, 50.508).
            ' The exceptions are two steps of about 2.19 mm, into 54.991 and into 57.18.
            Temperatures.Add(New Dpoint() With {.X = 45.92 * xm, .Y = 352.591})
            Temperatures.Add(New Dpoint() With {.X = 48.214 * xm, .Y = 335.565})
            Temperatures.Add(New Dpoint() With {.X = 50.508 * xm, .Y = 318.72})
            Temperatures.Add(New Dpoint() With {.X = 52.801 * xm, .Y = 303.697})
            Temperatures.Add(New Dpoint() With {.X = 54.991 * xm, .Y = 290.381})
            Temperatures.Add(New Dpoint() With {.X = 57.18 * xm, .Y = 278.086})
            Temperatures.Add(New Dpoint() With {.X = 59.474 * xm, .Y = 262.299})
            Temperatures.Add(New Dpoint() With {.X = 61.768 * xm, .Y = 249.34})
            Temperatures.Add(New Dpoint() With {.X = 64.062 * xm, .Y = 236.047})
            Temperatures.Add(New Dpoint() With {.X = 66.356 * xm, .Y = 222.754})
            Temperatures.Add(New Dpoint() With {.X = 68.649 * xm, .Y = 209.825})
            Temperatures.Add(New Dpoint() With {.X = 70.943 * xm, .Y = 199.367})
            Temperatures.Add(New Dpoint() With {.X = 73.237 * xm, .Y = 189.976})
            Temperatures.Add(New Dpoint() With {.X = 75.531 * xm, .Y = 180.871})
            Temperatures.Add(New Dpoint() With {.X = 77.825 * xm, .Y = 171.948})
            Temperatures.Add(New Dpoint() With {.X = 80.118 * xm, .Y = 163.025})
            Temperatures.Add(New Dpoint() With {.X = 82.412 * xm, .Y = 155.195})
            Temperatures.Add(New Dpoint() With {.X = 84.706 * xm, .Y = 147.183})
            Temperatures.Add(New Dpoint() With {.X = 87.0 * xm, .Y = 140.172})
            Temperatures.Add(New Dpoint() With {.X = 89.294 * xm, .Y = 132.797})
            Temperatures.Add(New Dpoint() With {.X = 91.587 * xm, .Y = 127.061})
            Temperatures.Add(New Dpoint() With {.X = 93.881 * xm, .Y = 122.053})
            Temperatures.Add(New Dpoint() With {.X = 96.175 * xm, .Y = 116.499})
            ' The last step is only 100 − 98.469 = 1.531 mm. The end point therefore sits closer
            ' to its neighbour than the regular 2.294 mm spacing would place it.
            Temperatures.Add(New Dpoint() With {.X = 98.469 * xm, .Y = 110.307})
            Temperatures.Add(New Dpoint() With {.X = 100.0 * xm, .Y = 107.636})
            Return Temperatures
        End Function
        ''' <summary>
        ''' Same layout and scaling as the other classes. Temperatures fall from 884.16 at the face
        ''' to 68.042 at 100 mm.
        ''' </summary>
        Function EC2_TemperatureProfileSlab_R60(ByRef MyI As ProjectInformation) As List(Of Dpoint)
            ' R60 holds 54 points.
            Dim Temperatures As New List(Of Dpoint)
            'mm
            Dim xm As Double = 0.01
            ' The rule is the same as in the other tables. For example, the point at 51.217 mm
            ' becomes 51.217 / 25.4 ≈ 2.0164 in UnitSystem 1, or 0.51217 × ConvDX otherwise.
            If MyI.UnitSystem = 1 Then xm = 0.03937007874015748 Else xm *= MyI.ConvDX

            ' Unlike the other tables, this first X is written as 0.0 * xm. The result is still
            ' zero, so it matches the others.
            Temperatures.Add(New Dpoint() With {.X = 0.0 * xm, .Y = 884.16})
            ' Face segment: (884.16 − 858.263) / 1.712 ≈ 15.1 per mm. That is steeper than R180 (≈
            ' 11.5), R120 (≈ 13.3) and R90 (≈ 13.7).
            Temperatures.Add(New Dpoint() With {.X = 1.712 * xm, .Y = 858.263})
            Temperatures.Add(New Dpoint() With {.X = 2.875 * xm, .Y = 834.627})
            Temperatures.Add(New Dpoint() With {.X = 4.158 * xm, .Y = 804.987})
            Temperatures.Add(New Dpoint() With {.X = 5.466 * xm, .Y = 777.138})
            ' From 5.466 to 8.594 mm the steps are about 1.042 mm. The next point, 9.396, breaks
            ' that run with a step of 0.802 mm.
            Temperatures.Add(New Dpoint() With {.X = 6.508 * xm, .Y = 754.703})
            Temperatures.Add(New Dpoint() With {.X = 7.551 * xm, .Y = 732.469})
            Temperatures.Add(New Dpoint() With {.X = 8.594 * xm, .Y = 710.034})
            Temperatures.Add(New Dpoint() With {.X = 9.396 * xm, .Y = 691.477})
            Temperatures.Add(New Dpoint() With {.X = 10.679 * xm, .Y = 669.171})
            Temperatures.Add(New Dpoint() With {.X = 12.139 * xm, .Y = 645.849})
            Temperatures.Add(New Dpoint() With {.X = 13.494 * xm, .Y = 623.767})
            Temperatures.Add(New Dpoint() With {.X = 14.849 * xm, .Y = 601.495})
            Temperatures.Add(New Dpoint() With {.X = 16.309 * xm, .Y = 577.601})
            Temperatures.Add(New Dpoint() With {.X = 17.665 * xm, .Y = 555.161})
            Temperatures.Add(New Dpoint() With {.X = 19.02 * xm, .Y = 533.39})
            Temperatures.Add(New Dpoint() With {.X = 20.406 * xm, .Y = 512.345})
            Temperatures.Add(New Dpoint() With {.X = 21.742 * xm, .Y = 494.043})
            Temperatures.Add(New Dpoint() With {.X = 22.982 * xm, .Y = 480.546})
            Temperatures.Add(New Dpoint() With {.X = 24.859 * xm, .Y = 457.622})
            Temperatures.Add(New Dpoint() With {.X = 26.735 * xm, .Y = 434.252})
            Temperatures.Add(New Dpoint() With {.X = 28.508 * xm, .Y = 412.379})
            Temperatures.Add(New Dpoint() With {.X = 29.667 * xm, .Y = 397.752})
            Temperatures.Add(New Dpoint() With {.X = 31.115 * xm, .Y = 383.73})
            ' From 31.115 mm the step grows to about 2.294 mm: 33.408, 35.702, 37.996.
            Temperatures.Add(New Dpoint() With {.X = 33.408 * xm, .Y = 361.878})
            Temperatures.Add(New Dpoint() With {.X = 35.702 * xm, .Y = 341.392})
            Temperatures.Add(New Dpoint() With {.X = 37.996 * xm, .Y = 320.086})
            Temperatures.Add(New Dpoint() With {.X = 40.17 * xm, .Y = 299.6})
            Temperatures.Add(New Dpoint() With {.X = 42.274 * xm, .Y = 285.897})
            Temperatures.Add(New Dpoint() With {.X = 44.491 * xm, .Y = 270.713})
            Temperatures.Add(New Dpoint() With {.X = 46.963 * xm, .Y = 252.891})
            Temperatures.Add(New Dpoint() With {.X = 49.256 * xm, .Y = 237.231})
            Temperatures.Add(New Dpoint() With {.X = 51.217 * xm, .Y = 222.981})
            Temperatures.Add(New Dpoint() With {.X = 53.427 * xm, .Y = 212.556})
            Temperatures.Add(New Dpoint() With {.X = 55.721 * xm, .Y = 201.221})
            Temperatures.Add(New Dpoint() With {.X = 58.015 * xm, .Y = 188.943})
            Temperatures.Add(New Dpoint() With {.X = 60.291 * xm, .Y = 177.146})
            Temperatures.Add(New Dpoint() With {.X = 62.602 * xm, .Y = 165.848})
            Temperatures.Add(New Dpoint() With {.X = 64.896 * xm, .Y = 154.467})
            Temperatures.Add(New Dpoint() With {.X = 67.19 * xm, .Y = 143.541})
            Temperatures.Add(New Dpoint() With {.X = 69.484 * xm, .Y = 133.161})
            ' Deep in the slab the slope is much flatter. From 71.777 to 74.071 mm the drop is
            ' 6.191 over 2.294 mm, about 2.7 per mm, against about 15 per mm at the face.
            Temperatures.Add(New Dpoint() With {.X = 71.777 * xm, .Y = 125.968})
            Temperatures.Add(New Dpoint() With {.X = 74.071 * xm, .Y = 119.777})
            Temperatures.Add(New Dpoint() With {.X = 76.365 * xm, .Y = 113.676})
            Temperatures.Add(New Dpoint() With {.X = 78.659 * xm, .Y = 108.366})
            Temperatures.Add(New Dpoint() With {.X = 80.953 * xm, .Y = 101.84})
            Temperatures.Add(New Dpoint() With {.X = 83.366 * xm, .Y = 96.103})
            Temperatures.Add(New Dpoint() With {.X = 85.54 * xm, .Y = 91.005})
            Temperatures.Add(New Dpoint() With {.X = 87.834 * xm, .Y = 85.815})
            Temperatures.Add(New Dpoint() With {.X = 90.128 * xm, .Y = 80.625})
            Temperatures.Add(New Dpoint() With {.X = 92.421 * xm, .Y = 77.347})
            Temperatures.Add(New Dpoint() With {.X = 94.715 * xm, .Y = 74.343})
            Temperatures.Add(New Dpoint() With {.X = 97.37 * xm, .Y = 71.247})
            ' The end point sits 100 − 97.37 = 2.63 mm past its neighbour, the widest final step
            ' among the five tables.
            Temperatures.Add(New Dpoint() With {.X = 100.0 * xm, .Y = 68.042})
            Return Temperatures
        End Function
        ''' <summary>
        ''' Same layout and scaling as the other classes. Temperatures fall from 736.441 at the face
        ''' to 31.185 at 100 mm. This is the only table where two neighbouring points share a
        ''' temperature, so Y is non-increasing here rather than strictly decreasing.
        ''' </summary>
        Function EC2_TemperatureProfileSlab_R30(ByRef MyI As ProjectInformation) As List(Of Dpoint)
            ' R30 holds 56 points, the most of the five tables. Its first step, 1.307 mm, is the
            ' shortest opening step.
            Dim Temperatures As New List(Of Dpoint)
            'mm
            Dim xm As Double = 0.01
            ' This table starts directly after the scaling line, with no blank line between. The
            ' scaling rule is the same as in the other classes.
            If MyI.UnitSystem = 1 Then xm = 0.03937007874015748 Else xm *= MyI.ConvDX
            ' Face segment: (736.441 − 713.539) / 1.307 ≈ 17.5 per mm, the steepest opening slope
            ' of the five tables.
            Temperatures.Add(New Dpoint() With {.X = 0.0, .Y = 736.441})
            Temperatures.Add(New Dpoint() With {.X = 1.307 * xm, .Y = 713.539})
            Temperatures.Add(New Dpoint() With {.X = 2.338 * xm, .Y = 688.401})
            Temperatures.Add(New Dpoint() With {.X = 3.38 * xm, .Y = 661.158})
            Temperatures.Add(New Dpoint() With {.X = 4.423 * xm, .Y = 635.92})
            Temperatures.Add(New Dpoint() With {.X = 5.361 * xm, .Y = 613.084})
            Temperatures.Add(New Dpoint() With {.X = 6.196 * xm, .Y = 592.803})
            Temperatures.Add(New Dpoint() With {.X = 7.134 * xm, .Y = 569.016})
            Temperatures.Add(New Dpoint() With {.X = 8.177 * xm, .Y = 543.377})
            Temperatures.Add(New Dpoint() With {.X = 9.182 * xm, .Y = 521.142})
            Temperatures.Add(New Dpoint() With {.X = 10.158 * xm, .Y = 497.294})
            Temperatures.Add(New Dpoint() With {.X = 11.513 * xm, .Y = 475.443})
            Temperatures.Add(New Dpoint() With {.X = 12.973 * xm, .Y = 452.407})
            Temperatures.Add(New Dpoint() With {.X = 14.432 * xm, .Y = 429.086})
            Temperatures.Add(New Dpoint() With {.X = 15.892 * xm, .Y = 405.478})
            Temperatures.Add(New Dpoint() With {.X = 17.247 * xm, .Y = 385.065})
            Temperatures.Add(New Dpoint() With {.X = 18.603 * xm, .Y = 361.982})
            Temperatures.Add(New Dpoint() With {.X = 20.271 * xm, .Y = 338.549})
            Temperatures.Add(New Dpoint() With {.X = 22.148 * xm, .Y = 316.737})
            Temperatures.Add(New Dpoint() With {.X = 24.025 * xm, .Y = 296.428})
            Temperatures.Add(New Dpoint() With {.X = 25.901 * xm, .Y = 275.296})
            Temperatures.Add(New Dpoint() With {.X = 28.091 * xm, .Y = 251.425})
            ' By about 30 mm the temperature is already below a third of the face value: 228.246
            ' at 30.28 mm, while 736.441 / 3 ≈ 245.5.
            Temperatures.Add(New Dpoint() With {.X = 30.28 * xm, .Y = 228.246})
            Temperatures.Add(New Dpoint() With {.X = 32.808 * xm, .Y = 209.465})
            Temperatures.Add(New Dpoint() With {.X = 35.702 * xm, .Y = 188.655})
            Temperatures.Add(New Dpoint() With {.X = 37.996 * xm, .Y = 172.312})
            Temperatures.Add(New Dpoint() With {.X = 40.29 * xm, .Y = 157.198})
            Temperatures.Add(New Dpoint() With {.X = 42.584 * xm, .Y = 144.724})
            Temperatures.Add(New Dpoint() With {.X = 44.877 * xm, .Y = 133.798})
            Temperatures.Add(New Dpoint() With {.X = 47.171 * xm, .Y = 122.599})
            Temperatures.Add(New Dpoint() With {.X = 49.517 * xm, .Y = 111.476})
            Temperatures.Add(New Dpoint() With {.X = 51.759 * xm, .Y = 104.451})
            Temperatures.Add(New Dpoint() With {.X = 54.053 * xm, .Y = 96.468})
            Temperatures.Add(New Dpoint() With {.X = 56.346 * xm, .Y = 89.184})
            Temperatures.Add(New Dpoint() With {.X = 58.64 * xm, .Y = 81.809})
            Temperatures.Add(New Dpoint() With {.X = 60.864 * xm, .Y = 76.157})
            Temperatures.Add(New Dpoint() With {.X = 63.228 * xm, .Y = 71.156})
            ' Around here each step of about 2.3 mm loses roughly 4.55. For example, 71.156 −
            ' 66.604 = 4.552 and 66.604 − 62.051 = 4.553.
            Temperatures.Add(New Dpoint() With {.X = 65.521 * xm, .Y = 66.604})
            Temperatures.Add(New Dpoint() With {.X = 67.815 * xm, .Y = 62.051})
            Temperatures.Add(New Dpoint() With {.X = 70.109 * xm, .Y = 57.551})
            Temperatures.Add(New Dpoint() With {.X = 72.403 * xm, .Y = 55.131})
            Temperatures.Add(New Dpoint() With {.X = 74.697 * xm, .Y = 51.671})
            Temperatures.Add(New Dpoint() With {.X = 76.99 * xm, .Y = 48.758})
            Temperatures.Add(New Dpoint() With {.X = 79.284 * xm, .Y = 45.48})
            Temperatures.Add(New Dpoint() With {.X = 81.578 * xm, .Y = 42.931})
            Temperatures.Add(New Dpoint() With {.X = 83.872 * xm, .Y = 40.654})
            Temperatures.Add(New Dpoint() With {.X = 86.166 * xm, .Y = 38.651})
            Temperatures.Add(New Dpoint() With {.X = 88.459 * xm, .Y = 36.83})
            Temperatures.Add(New Dpoint() With {.X = 90.701 * xm, .Y = 34.509})
            ' Between 90.701 and 93.047 mm the curve drops only 0.592 (34.509 to 33.917), about
            ' 0.25 per mm, against about 17.5 per mm at the face.
            Temperatures.Add(New Dpoint() With {.X = 93.047 * xm, .Y = 33.917})
            ' This point and the next (97.635) both hold 32.187. The curve is therefore flat over
            ' that stretch, and code that searches by temperature will find two depths for that
            ' value.
            Temperatures.Add(New Dpoint() With {.X = 95.341 * xm, .Y = 32.187})
            Temperatures.Add(New Dpoint() With {.X = 97.635 * xm, .Y = 32.187})
            ' After the flat pair, the last 2.365 mm lose 1.002, from 32.187 down to 31.185.
            Temperatures.Add(New Dpoint() With {.X = 100.0 * xm, .Y = 31.185})
            ' Like the other tables, these X values are already in project units, and the Y values
            ' are the tabulated temperatures unchanged.
            Return Temperatures
        End Function
        ''' <summary>
        ''' AUTRALIAN AS3600-2018, ab.5 Concrete, 5.1.3.2. Average Stress Pag.80
        ''' Rectangular Stress-Block
        ''' </summary>
        ''' <param name="Fc">Concrete’s strength in Mpa</param>
        ''' <param name="MyI">Project Information</param>
        ''' <returns>Alpha1</returns>
        Public Shared Function AS3600_2018_ReturnAlpha1(ByRef Fc As Double, ByRef MyI As ProjectInformation) As Double
            ' Fc goes through Return_FcFromMPA before the clamp below. The clamp therefore uses
            ' whatever Fc holds once that call returns. Fc is passed ByRef, so moving the call
            ' after the formula would change the result, and could change what the caller's
            ' variable holds.
            Return_FcFromMPA(Fc, MyI)
            ' The linear term 1 - 0.003·Fc is limited to the range 0.72 to 0.85, so the result
            ' never leaves that range. Examples: Fc = 40 gives 0.88, capped to 0.85. Fc = 50 gives
            ' exactly 0.85. Fc = 65 gives 0.805. Fc = 100 gives 0.70, raised to 0.72. The lower
            ' limit takes over above Fc ≈ 93.33. Zero or negative Fc gives a term of 1 or more,
            ' which is capped to 0.85.
            Return Math.Min(Math.Max(1 - 0.003 * Fc, 0.72), 0.85)
        End Function
    End Class

End Module
