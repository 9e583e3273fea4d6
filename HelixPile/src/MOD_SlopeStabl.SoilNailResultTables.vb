' Builds the soil-nail result tables and places nails on the ground or facing line for the
' slope-stability part of the design section. Both table builders fill a string array with labels
' in column 0, units in column 1 and one column per nail from column 2. Each nail row is read at a
' single stage index: the all-stages builder picks the stage with the lowest calculated FSrot, and
' the one-stage builder takes the stage from its caller. PassResultsToGrid copies such an array
' into a DataGridView. The reposition methods intersect a nail's line with a polyline, move the
' head onto it, and set the plate angle from the segment that was hit before recomputing the plate
' point.
Imports System.Math
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SlopeStabl.SlidingSurface
Imports Clipper2Lib
Imports MathNet.Numerics
Imports GeometryLibNet

Partial Module MOD_SlopeStabl


    Partial Public Class SoilNail





        ''' <summary>
        ''' Rebuilds S from scratch for the critical stage, meaning the one with the lowest
        ''' rotational factor of safety. Every nail's row is then read at that one stage index.
        ''' </summary>
        Public Sub GenerateResultTableAllStages(ByRef S(,) As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection)

            ' Holds the last nail index, which sizes the array. When there are no nails it is 0,
            ' so the array still has column 2 for the placeholder row.
            Dim numbNailEl As Integer = -1

            ' Any exception ends the fill quietly. S keeps whatever rows were already written.
            Try

                Dim iST As Integer
                Dim iNT As Integer
                Dim iIm As Integer


                Dim NumberOfActiveNails As Boolean
                If DS.SoilNails.Count = 0 Then
                    numbNailEl = 0
                    NumberOfActiveNails = False
                Else
                    numbNailEl = DS.SoilNails.Count - 1
                    NumberOfActiveNails = True
                End If

                ' Only stages with SlopeStabIsCalculated set are candidates, and a candidate must
                ' have FSrot below the running minimum. For example, stages with FSrot 1.8, 1.3
                ' and 1.5 give iKM100 = 1. If no stage qualifies, iKM100 stays -1, and the table
                ' falls back to the placeholder row.
                Dim iKM100 As Integer = -1
                Dim SSMin As Double = 1000.111
                Dim ST As Integer

                ST = DS.GetNumberOfStages()

                iST = 0
                ' The loop includes ST, so the value returned by GetNumberOfStages is used as the
                ' last stage index.
                Do While iST <= ST
                    If DS.Staging(0).S(iST).SlopeStabIsCalculated Then
                        If DS.Staging(0).S(iST).SLPcrit.FSrot < SSMin Then
                            iKM100 = iST
                            SSMin = DS.Staging(0).S(iST).SLPcrit.FSrot
                        End If
                    End If
                    iST = iST + 1
                Loop

                ' The layout has rows 0–18, one per quantity, and columns 0 to count+1. For
                ' example, three nails give columns 0–4, with nail iNT in column iNT+2.
                ReDim S(18, numbNailEl + 2)
                ' When LangNumber is 1 the row labels are Italian, otherwise they are English. The
                ' units and values below are the same in both cases.
                If LangNumber = 1 Then
                    S(0, 0) = " "
                    S(1, 0) = "Trazione"
                    S(2, 0) = "Trazione massima"
                    ' This stage name is looked up in DS.Stages, whereas the one-stage builder
                    ' reads names from DS.Staging(0).S.
                    If iKM100 >= 0 Then
                        S(2, 0) = S(2, 0) + ", stage " + DS.Stages(iKM100).Name

                    End If
                    S(3, 0) = "Capacità STR"
                    S(4, 0) = "Capacità di progetto GEO"
                    S(5, 0) = "Taglio critico GEO"
                    S(6, 0) = "Capacità a taglio"

                    S(7, 0) = "Taglio C2"
                    S(8, 0) = "Taglio C3"
                    S(9, 0) = "Taglio C4"
                    S(10, 0) = "Taglio C4 LE"

                    S(11, 0) = "Modulo ks"
                    S(12, 0) = "Pressione laterale"
                    S(13, 0) = "Pressione laterale ultima"
                    S(14, 0) = "Lunghezza  lo"
                    S(15, 0) = "IxxCalc"
                    S(16, 0) = "SxxCalc"
                    S(17, 0) = "Perdita di spessore"
                    S(18, 0) = "% perdita STR"


                    iIm = 1
                    S(0, iIm) = "Nome del chiodo /Units"
                Else
                    S(0, 0) = " "
                    S(1, 0) = "Tension"
                    S(2, 0) = "Tension max"
                    If iKM100 >= 0 Then
                        S(2, 0) = S(2, 0) + ", stage " + DS.Stages(iKM100).Name

                    End If
                    S(3, 0) = "Tension capacity STR"
                    S(4, 0) = "Design Tension cap GEO"
                    S(5, 0) = "Crit. shear GEO"
                    S(6, 0) = "Shear cap STR"

                    S(7, 0) = "Shear C2"
                    S(8, 0) = "Shear C3"
                    S(9, 0) = "Shear C4"
                    S(10, 0) = "Shear C4 LE"

                    S(11, 0) = "Modulus ks"
                    S(12, 0) = "Lateral pressure Po"
                    S(13, 0) = "Ult. lateral pressure Pu"
                    S(14, 0) = "Length lo"
                    S(15, 0) = "IxxCalc"
                    S(16, 0) = "SxxCalc"
                    S(17, 0) = "Thickness loss"
                    S(18, 0) = "% STR loss"

                    iIm = 1
                    S(0, iIm) = "Nail name /Units"
                End If
                ' Column 1 holds the unit for each row. Forces, pressures, lengths, inertia,
                ' modulus and thickness each use their own unit string from the project info.
                S(1, iIm) = MyI.UnitF
                S(2, iIm) = MyI.UnitF
                S(3, iIm) = MyI.UnitF
                S(4, iIm) = MyI.UnitF
                S(5, iIm) = MyI.UnitF
                S(6, iIm) = MyI.UnitF

                S(7, iIm) = MyI.UnitF
                S(8, iIm) = MyI.UnitF
                S(9, iIm) = MyI.UnitF
                S(10, iIm) = MyI.UnitF

                S(11, iIm) = MyI.UnitS
                S(12, iIm) = MyI.UnitS
                S(13, iIm) = MyI.UnitS

                S(14, iIm) = MyI.UnitL
                S(15, iIm) = MyI.UnitI
                S(16, iIm) = MyI.UnitSxx
                S(17, iIm) = MyI.UnitD
                S(18, iIm) = "%"

                ' This runs when there are no nails or no stage has been analysed. It writes one
                ' dash-filled column 2 and returns before any per-nail lookups.
                If NumberOfActiveNails = False Or iKM100 < 0 Then
                    iIm = 2
                    S(0, iIm) = "No nails "
                    S(1, iIm) = "or no slope anal."
                    S(2, iIm) = "-"
                    S(3, iIm) = "-"
                    S(4, iIm) = "-"
                    S(5, iIm) = "-"
                    S(6, iIm) = "-"

                    S(7, iIm) = "-"
                    S(8, iIm) = "-"
                    S(9, iIm) = "-"
                    S(10, iIm) = "-"

                    S(11, iIm) = "-"
                    S(12, iIm) = "-"
                    S(13, iIm) = "-"
                    S(14, iIm) = "-"
                    S(15, iIm) = "-"
                    S(16, iIm) = "-"
                    S(17, iIm) = "-"
                    S(18, iIm) = "-"

                    Exit Sub
                End If

                If numbNailEl >= 0 Then
                    ' Every column is read at the critical stage found above, not at each nail's
                    ' own worst stage.
                    iST = iKM100
                    For iNT = 0 To DS.SoilNails.Count - 1
                        iIm = iNT + 2

                        ' The label is the zero-based list index followed by the nail's name.
                        S(0, iIm) = CStr(iNT) + ": " + DS.SoilNails(iNT).Name


                        ' A nail that is inactive at this stage gets "Not active" and dashes
                        ' instead of numbers.
                        If DS.SoilNails(iNT).IsActive(iST) Then
                            Dim IcK As Integer
                            ' IcK is a row index into the two-dimensional kS, pu and Lo arrays.
                            ' CInt rounds IintShear to the nearest integer, and -1 marks that
                            ' shear is off.
                            If DS.SoilNails(iNT).IncludeShear Then
                                IcK = CInt(DS.SoilNails(iNT).IintShear(iST))
                            Else
                                IcK = -1
                            End If

                            ' Math.Round returns a Double, which VB converts implicitly to a
                            ' string, so the number is formatted with the current culture.
                            S(1, iIm) = Math.Round(DS.SoilNails(iNT).Fx(iST), MyI.RoundF)
                            S(2, iIm) = Math.Round(DS.SoilNails(iNT).FxMAX(iST), MyI.RoundF)
                            S(3, iIm) = Math.Round(DS.SoilNails(iNT).PultSTR(iST), MyI.RoundF)
                            S(4, iIm) = Math.Round(DS.SoilNails(iNT).PallGEO(iST), MyI.RoundF)
                            S(5, iIm) = Math.Round(DS.SoilNails(iNT).Tshear(iST), MyI.RoundF)
                            S(6, iIm) = Math.Round(DS.SoilNails(iNT).PultSTRV(iST), MyI.RoundF)
                            If DS.SoilNails(iNT).IncludeShear Then

                                S(7, iIm) = Math.Round(DS.SoilNails(iNT).Tc(1, iST), MyI.RoundF)
                                S(8, iIm) = Math.Round(DS.SoilNails(iNT).Tc(2, iST), MyI.RoundF)
                                S(9, iIm) = Math.Round(DS.SoilNails(iNT).Tc(3, iST), MyI.RoundF)
                                ' The comparison uses the rounded tension. For example, with Fx =
                                ' -0.004 and RoundF = 2 the value rounds to zero, which passes, so
                                ' C4 LE is still shown.
                                If Math.Round(DS.SoilNails(iNT).Fx(iST), MyI.RoundF) >= 0 Then
                                    S(10, iIm) = Math.Round(DS.SoilNails(iNT).Tc(4, iST), MyI.RoundF)
                                Else
                                    S(10, iIm) = "N/A"
                                End If
                            Else
                                S(7, iIm) = "Not included"
                                S(8, iIm) = "Not included"
                                S(9, iIm) = "Not included"
                                S(10, iIm) = "Not included"
                            End If

                            ' Rows 11–14 appear only when shear is included. Po is read from Pult
                            ' at this stage without IcK, but it is hidden together with the
                            ' IcK-indexed values.
                            If IcK >= 0 Then
                                S(11, iIm) = Math.Round(DS.SoilNails(iNT).kS(IcK, iST), MyI.RoundF)
                                S(12, iIm) = Math.Round(DS.SoilNails(iNT).Pult(iST), MyI.RoundF)
                                S(13, iIm) = Math.Round(DS.SoilNails(iNT).pu(IcK, iST), MyI.RoundF)
                                ' Lo always uses 3 decimals instead of the project's force
                                ' rounding.
                                S(14, iIm) = Math.Round(DS.SoilNails(iNT).Lo(IcK, iST), 3)
                            Else
                                S(11, iIm) = "N/A"
                                S(12, iIm) = "N/A"
                                S(13, iIm) = "N/A"
                                S(14, iIm) = "N/A"

                            End If
                            S(15, iIm) = Math.Round(DS.SoilNails(iNT).IxxCalc(iST), MyI.RoundIX)
                            S(16, iIm) = Math.Round(DS.SoilNails(iNT).SxxCalc(iST), MyI.RoundIX)
                            ' Thickness loss and percent loss are shown only when capacity loss
                            ' applies at this stage. The percentage is always rounded to 2
                            ' decimals.
                            If DS.SoilNails(iNT).UseCapacityLoss(iST) Then
                                S(17, iIm) = Math.Round(DS.SoilNails(iNT).Tcorroded(iST), MyI.RoundDX)
                                S(18, iIm) = Math.Round(DS.SoilNails(iNT).CapLoss(iST), 2)
                            Else
                                S(17, iIm) = "N/A"
                                S(18, iIm) = "N/A"

                            End If

                        Else
                            S(1, iIm) = "Not active"
                            S(2, iIm) = "-"
                            S(3, iIm) = "-"
                            S(4, iIm) = "-"
                            S(5, iIm) = "-"
                            S(6, iIm) = "-"

                            S(7, iIm) = "-"
                            S(8, iIm) = "-"
                            S(9, iIm) = "-"
                            S(10, iIm) = "-"


                            S(11, iIm) = "-"
                            S(12, iIm) = "-"
                            S(13, iIm) = "-"
                            S(14, iIm) = "-"
                            S(15, iIm) = "-"
                            S(16, iIm) = "-"
                            S(17, iIm) = "-"
                            S(18, iIm) = "-"
                        End If


                    Next
                End If
            Catch ex As Exception

            End Try


        End Sub


        ''' <summary>
        ''' Fills the same layout as the all-stages builder, but at the stage iST given by the
        ''' caller and always in English. UseShortDescribeB switches to abbreviated row labels.
        ''' </summary>
        Public Sub GenerateResultTableOneStageAllNails(ByRef S(,) As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef iST As Integer, ByRef UseShortDescribeB As Boolean)

            Dim numbNailEl As Integer = -1

            Try

                Dim iNT As Integer
                Dim iIm As Integer

                Dim NumberOfActiveNails As Boolean
                If DS.SoilNails.Count = 0 Then
                    numbNailEl = 0
                    NumberOfActiveNails = False
                Else
                    numbNailEl = DS.SoilNails.Count - 1
                    NumberOfActiveNails = True
                End If


                ' The sizing is the same as in the all-stages builder, so a caller can read either
                ' table with the same indices.
                ReDim S(18, numbNailEl + 2)

                ' The short labels keep the same row order, so values land in the same rows
                ' whichever labels are chosen.
                If UseShortDescribeB = False Then
                    S(0, 0) = " "
                    S(1, 0) = "Tension"
                    S(2, 0) = "Tension max"
                    ' A negative iST skips the stage suffix here and also triggers the placeholder
                    ' branch below.
                    If iST >= 0 Then
                        S(2, 0) = S(2, 0) + ", stage " + DS.Staging(0).S(iST).Name

                    End If
                    S(3, 0) = "Tension capacity STR"
                    S(4, 0) = "Design Tension cap GEO"
                    S(5, 0) = "Crit. shear GEO"
                    S(6, 0) = "Shear cap STR"

                    S(7, 0) = "Shear C2"
                    S(8, 0) = "Shear C3"
                    S(9, 0) = "Shear C4"
                    S(10, 0) = "Shear C4 LE"

                    S(11, 0) = "Modulus ks"
                    S(12, 0) = "Lateral pressure Po"
                    S(13, 0) = "Ult. lateral pressure Pu"
                    S(14, 0) = "Length lo"
                    S(15, 0) = "IxxCalc"
                    S(16, 0) = "SxxCalc"
                    S(17, 0) = "Thickness loss"
                    S(18, 0) = "% STR loss"
                Else

                    S(0, 0) = " "
                    S(1, 0) = "F"
                    S(2, 0) = "Fmax"
                    S(3, 0) = "CAP STR"
                    S(4, 0) = "CAP GEO"
                    S(5, 0) = "Tcap GEO"

                    S(6, 0) = "TC1 STR"
                    S(7, 0) = "TC2"
                    S(8, 0) = "TC3"
                    S(9, 0) = "TC4"
                    S(10, 0) = "TC4 C4 LE"

                    S(11, 0) = "ks"
                    S(12, 0) = "Po"
                    S(13, 0) = "Pu"
                    S(14, 0) = "lo"
                    S(15, 0) = "IxxCalc"
                    S(16, 0) = "SxxCalc"
                    S(17, 0) = "t. loss"
                    S(18, 0) = "% STR loss"

                End If

                    iIm = 1
                S(0, iIm) = "Nail name /Units"
                ' In short mode the header cell is overwritten after the long text has been set.
                If UseShortDescribeB = True Then S(0, iIm) = "Nail/Units"


                S(1, iIm) = MyI.UnitF
                S(2, iIm) = MyI.UnitF
                S(3, iIm) = MyI.UnitF
                S(4, iIm) = MyI.UnitF
                S(5, iIm) = MyI.UnitF
                S(6, iIm) = MyI.UnitF

                S(7, iIm) = MyI.UnitF
                S(8, iIm) = MyI.UnitF
                S(9, iIm) = MyI.UnitF
                S(10, iIm) = MyI.UnitF

                S(11, iIm) = MyI.UnitS
                S(12, iIm) = MyI.UnitS
                S(13, iIm) = MyI.UnitS

                S(14, iIm) = MyI.UnitL
                S(15, iIm) = MyI.UnitI
                S(16, iIm) = MyI.UnitSxx
                S(17, iIm) = MyI.UnitD
                S(18, iIm) = "%"

                ' This placeholder logic is the same as in the all-stages builder, with the
                ' caller's iST in place of the computed critical stage.
                If NumberOfActiveNails = False Or iST < 0 Then
                    iIm = 2
                    S(0, iIm) = "No nails "
                    S(1, iIm) = "or no slope anal."
                    S(2, iIm) = "-"
                    S(3, iIm) = "-"
                    S(4, iIm) = "-"
                    S(5, iIm) = "-"
                    S(6, iIm) = "-"

                    S(7, iIm) = "-"
                    S(8, iIm) = "-"
                    S(9, iIm) = "-"
                    S(10, iIm) = "-"

                    S(11, iIm) = "-"
                    S(12, iIm) = "-"
                    S(13, iIm) = "-"
                    S(14, iIm) = "-"
                    S(15, iIm) = "-"
                    S(16, iIm) = "-"
                    S(17, iIm) = "-"
                    S(18, iIm) = "-"

                    Exit Sub
                End If

                If numbNailEl >= 0 Then

                    For iNT = 0 To DS.SoilNails.Count - 1
                        iIm = iNT + 2

                        S(0, iIm) = CStr(iNT) + ": " + DS.SoilNails(iNT).Name


                        ' From here on each nail row follows the same rules as in the all-stages
                        ' builder, using iST unchanged.
                        If DS.SoilNails(iNT).IsActive(iST) Then
                            Dim IcK As Integer
                            If DS.SoilNails(iNT).IncludeShear Then
                                IcK = CInt(DS.SoilNails(iNT).IintShear(iST))
                            Else
                                IcK = -1
                            End If

                            S(1, iIm) = Math.Round(DS.SoilNails(iNT).Fx(iST), MyI.RoundF)
                            S(2, iIm) = Math.Round(DS.SoilNails(iNT).FxMAX(iST), MyI.RoundF)
                            S(3, iIm) = Math.Round(DS.SoilNails(iNT).PultSTR(iST), MyI.RoundF)
                            S(4, iIm) = Math.Round(DS.SoilNails(iNT).PallGEO(iST), MyI.RoundF)
                            S(5, iIm) = Math.Round(DS.SoilNails(iNT).Tshear(iST), MyI.RoundF)
                            S(6, iIm) = Math.Round(DS.SoilNails(iNT).PultSTRV(iST), MyI.RoundF)
                            If DS.SoilNails(iNT).IncludeShear Then

                                S(7, iIm) = Math.Round(DS.SoilNails(iNT).Tc(1, iST), MyI.RoundF)
                                S(8, iIm) = Math.Round(DS.SoilNails(iNT).Tc(2, iST), MyI.RoundF)
                                S(9, iIm) = Math.Round(DS.SoilNails(iNT).Tc(3, iST), MyI.RoundF)
                                ' The C4 LE value is shown only when the rounded tension is not
                                ' negative.
                                If Math.Round(DS.SoilNails(iNT).Fx(iST), MyI.RoundF) >= 0 Then
                                    S(10, iIm) = Math.Round(DS.SoilNails(iNT).Tc(4, iST), MyI.RoundF)
                                Else
                                    S(10, iIm) = "N/A"
                                End If
                            Else
                                S(7, iIm) = "Not included"
                                S(8, iIm) = "Not included"
                                S(9, iIm) = "Not included"
                                S(10, iIm) = "Not included"
                            End If

                            If IcK >= 0 Then
                                S(11, iIm) = Math.Round(DS.SoilNails(iNT).kS(IcK, iST), MyI.RoundF)
                                S(12, iIm) = Math.Round(DS.SoilNails(iNT).Pult(iST), MyI.RoundF)
                                S(13, iIm) = Math.Round(DS.SoilNails(iNT).pu(IcK, iST), MyI.RoundF)
                                S(14, iIm) = Math.Round(DS.SoilNails(iNT).Lo(IcK, iST), 3)
                            Else
                                S(11, iIm) = "N/A"
                                S(12, iIm) = "N/A"
                                S(13, iIm) = "N/A"
                                S(14, iIm) = "N/A"

                            End If
                            S(15, iIm) = Math.Round(DS.SoilNails(iNT).IxxCalc(iST), MyI.RoundIX)
                            S(16, iIm) = Math.Round(DS.SoilNails(iNT).SxxCalc(iST), MyI.RoundIX)
                            If DS.SoilNails(iNT).UseCapacityLoss(iST) Then
                                S(17, iIm) = Math.Round(DS.SoilNails(iNT).Tcorroded(iST), MyI.RoundDX)
                                S(18, iIm) = Math.Round(DS.SoilNails(iNT).CapLoss(iST), 2)
                            Else
                                S(17, iIm) = "N/A"
                                S(18, iIm) = "N/A"

                            End If

                        Else
                            S(1, iIm) = "Not active"
                            S(2, iIm) = "-"
                            S(3, iIm) = "-"
                            S(4, iIm) = "-"
                            S(5, iIm) = "-"
                            S(6, iIm) = "-"

                            S(7, iIm) = "-"
                            S(8, iIm) = "-"
                            S(9, iIm) = "-"
                            S(10, iIm) = "-"


                            S(11, iIm) = "-"
                            S(12, iIm) = "-"
                            S(13, iIm) = "-"
                            S(14, iIm) = "-"
                            S(15, iIm) = "-"
                            S(16, iIm) = "-"
                            S(17, iIm) = "-"
                            S(18, iIm) = "-"
                        End If


                    Next
                End If
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Fills D from the array produced by GenerateResultTable. Array row 0 supplies the column
        ''' headers and array column 0 supplies the row header text. The cell in array row r, column
        ''' c goes to grid row r-1, column c-1.
        ''' </summary>
        Public Sub PassResultsToGrid(ByRef D As DataGridView, OptionIncludeOnlyActiveB As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection)

            ' The row headers are wide while rows are being added and are narrowed to 80 once
            ' filling is done.
            D.RowHeadersWidth = 220
            Dim StepA(,) As String = Nothing
            Try
                ' If generation throws, StepA stays Nothing. The second Try then fails on
                ' GetUpperBound and the grid gets no rows.
                Call GenerateResultTable(StepA, OptionIncludeOnlyActiveB, MyI, DS)
            Catch ex As Exception

            End Try

            Try
                Dim nr, nc, ir, ic As Integer

                nr = StepA.GetUpperBound(0)
                nc = StepA.GetUpperBound(1)

                ' Columns are indexed from ic-1, which assumes D starts with no columns. Any
                ' existing columns would receive these width and sort settings instead.
                For ic = 1 To nc


                    ' Column names are COL1, COL2 and so on, and each header text comes from array
                    ' row 0.
                    D.Columns.Add("COL" & CStr(ic), StepA(0, ic))

                    D.Columns(ic - 1).Width = 50
                    D.Columns(ic - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                ' One buffer of nc values is reused for every row. Rows.Add takes the values from
                ' the buffer when each row is created.
                Dim StepRR(nc - 1) As String

                For ir = 1 To nr
                    For ic = 1 To nc
                        StepRR(ic - 1) = StepA(ir, ic)
                    Next
                    D.Rows.Add(StepRR)
                    ' Row ir-1 is the row just added, which relies on D having no rows before the
                    ' loop.
                    D.Rows(ir - 1).HeaderCell.Value = StepA(ir, 0)
                Next
            Catch ex As Exception

            End Try

            ' The grid is set read-only in shape, so users cannot add, delete or reorder.
            D.RowHeadersWidth = 80
            D.AllowUserToAddRows = False
            D.AllowUserToDeleteRows = False
            D.AllowUserToOrderColumns = False

        End Sub

        ''' <summary>
        ''' Builds the ground profile once for section MyN and moves every nail in NL onto it. This
        ''' path calls the ground overload directly, so facing connections are not checked here.
        ''' </summary>
        Public Sub RepositionNails(ByRef NL As List(Of SoilNail), ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ExtendDim As Double, ByRef p3 As Project3D_Deep)

            If NL.Count = 0 Then Exit Sub
            Dim Xground() As Double
            Dim Zground() As Double
            ' The ground arrays are filled by reference and shared by all the nails in the loop.
            Call SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
            Dim I As Integer
            For I = 0 To NL.Count - 1
                Call RepositionNail(NL(I), Xground, Zground, ExtendDim, DS, p3)
            Next

        End Sub
        ''' <summary>
        ''' Repositions one nail. A nail that is connected to an existing facing is placed on that
        ''' facing, and any other nail is placed on the ground line.
        ''' </summary>
        Public Sub RepositionNail(ByRef NL As SoilNail, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ExtendDim As Double, ByRef p3 As Project3D_Deep)

            Dim Xground() As Double
            Dim Zground() As Double
            ' The ground arrays are built before the facing check, so they are computed even when
            ' the facing path is taken.
            Call SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)

            ' Facing placement requires the facing list, the ConnectToFacing flag and a
            ' non-negative FacingIndex. If any of these is missing, the nail falls through to
            ' ground placement.
            If DS.SoilNailFacings IsNot Nothing Then
                If NL.ConnectToFacing And NL.FacingIndex >= 0 Then
                    Call RepositionNailOnFacing(NL, DS.SoilNailFacings(NL.FacingIndex), ExtendDim, DS, p3)
                    Exit Sub
                End If
            End If
            Call RepositionNail(NL, Xground, Zground, ExtendDim, DS, p3)
        End Sub

        ''' <summary>
        ''' Intersects the nail's line through its current head (X, Z) with the ground polyline. The
        ''' head is moved to the hit point and pushed ExtendDim along the nail direction, and the
        ''' plate angle is taken from the hit segment.
        ''' </summary>
        Public Sub RepositionNail(ByRef NL As SoilNail, ByRef Xground() As Double, ByRef Zground() As Double, ByRef ExtendDim As Double, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Dim i1, j1 As Integer
            ' Angle is in degrees, while the trigonometric functions need radians.
            Dim RadAngle As Double = NL.Angle * PI / 180
            Dim Xf, Yzero As Double
            Dim occurs As Boolean = True
            i1 = -1
            j1 = -1
            Dim m As Double
            m = Math.Tan(RadAngle)

            ' occurs is passed as False when the nail direction has a negative horizontal
            ' component. For example, Angle 120° gives cos < 0, and 15° keeps it True.
            If Math.Cos(RadAngle) < 0 Then
                occurs = False
            End If
            ' If no intersection is found, the nail is left exactly as it was, including its plate
            ' angle and plate point.
            If Find_Line_SurfaceIntersection(NL.X, NL.Z, m, Xf, Yzero, Xground, Zground, occurs, i1, j1) Then
                ' For example, Angle 15° and ExtendDim 0.2 move the head 0.2·cos15° ≈ 0.193 in X
                ' and 0.2·sin15° ≈ 0.052 in Z beyond the hit point.
                NL.X = Xf + ExtendDim * Math.Cos(RadAngle)
                NL.Z = Yzero + ExtendDim * Math.Sin(RadAngle)


                ' i1 and j1 are the indices of the hit segment's end points. If either is
                ' negative, AnglePlate keeps its old value.
                If i1 >= 0 And j1 >= 0 Then
                    Dim NewAngle As Double
                    ' FindAnglefromX returns radians, which are converted to degrees and rounded
                    ' to 2 decimals.
                    NewAngle = FindAnglefromX(Xground(i1), Zground(i1), Xground(j1), Zground(j1))
                    NewAngle = NewAngle * 180 / PI
                    NL.AnglePlate = Math.Round(NewAngle, 2)
                End If
                ' DeterminePlatePosition is called on NL, so NL's plate point follows its new head.
                Call NL.DeterminePlatePosition(DS, P3)

            End If
        End Sub


        ''' <summary>
        ''' Places a nail on a facing polyline instead of the ground. After moving the head it
        ''' recomputes the end of the free length (X1, Z1) and the end of the fixed length (X2, Z2)
        ''' back along the nail.
        ''' </summary>
        Public Sub RepositionNailOnFacing(ByRef NL As SoilNail, ByRef MyFC As SoilNailFacing, ByRef ExtendDim As Double, ByRef DS As DesignSection, ByRef p3 As Project3D_Deep)

            Dim i1, j1 As Integer
            Dim RadAngle As Double = NL.Angle * PI / 180
            Dim Xf, Yzero As Double

            ' nPoints is an upper bound, so each copy array holds nPoints+1 points, including the
            ' last vertex.
            Dim nPoints As Integer = MyFC.L.PT.GetUpperBound(0)
            Dim Xfacing(nPoints) As Double
            Dim Yfacing(nPoints) As Double
            For i1 = 0 To nPoints
                Xfacing(i1) = MyFC.L.PT(i1).X
                Yfacing(i1) = MyFC.L.PT(i1).Y
            Next

            i1 = -1
            j1 = -1
            Dim m As Double
            m = Math.Tan(RadAngle)
            ' The slope passed to the search is 0, or PI when the facing's ReferenceRight flag is
            ' set.
            m = 0
            If MyFC.ReferenceRight Then
                m = PI
            End If

            ' The search always runs with occurs = True, whatever the nail angle.
            If Find_Line_SurfaceIntersection(NL.X, NL.Z, m, Xf, Yzero, Xfacing, Yfacing, True, i1, j1) Then
                NL.X = Xf + ExtendDim * Math.Cos(RadAngle)
                NL.Z = Yzero + ExtendDim * Math.Sin(RadAngle)
                ' Points X1/Z1 and X2/Z2 are measured from the new head, backwards along the nail.
                ' For example, with Angle 0°, head X = 10, Lfree = 3 and Lfix = 5, X1 = 7 and X2 =
                ' 2.
                NL.X1 = NL.X - NL.Lfree * Math.Cos(NL.Angle * PI / 180)
                NL.Z1 = NL.Z - NL.Lfree * Math.Sin(NL.Angle * PI / 180)
                NL.X2 = NL.X - (NL.Lfree + NL.Lfix) * Math.Cos(NL.Angle * PI / 180)
                NL.Z2 = NL.Z - (NL.Lfree + NL.Lfix) * Math.Sin(NL.Angle * PI / 180)


                ' The plate angle follows the hit facing segment, converted to degrees and rounded
                ' to 2 decimals.
                If i1 >= 0 And j1 >= 0 Then
                    Dim NewAngle As Double
                    NewAngle = FindAnglefromX(Xfacing(i1), Yfacing(i1), Xfacing(j1), Yfacing(j1))
                    NewAngle = NewAngle * 180 / PI
                    NL.AnglePlate = Math.Round(NewAngle, 2)
                End If
                Call DeterminePlatePosition(DS, p3)
            End If


        End Sub

        ''' <summary>
        ''' Sets the plate connection point for this nail. It starts at the head and is shifted only
        ''' for a facing-connected nail when PlatePositionOption is 0.
        ''' </summary>
        Public Sub DeterminePlatePosition(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            ' The reset to the head comes first, so every early exit still leaves a consistent
            ' point.
            Me.PlateConnectPosition.X = Me.X
            Me.PlateConnectPosition.Y = Me.Z
            ' A nail that is not connected, or has no valid facing index, keeps the head as its
            ' plate point.
            If Not Me.ConnectToFacing Or Me.FacingIndex < 0 Then Exit Sub
            If DS.SoilNailFacings Is Nothing Then Exit Sub

            Dim C As Double

            Dim i3 As Integer = DS.SoilNailFacings(Me.FacingIndex).SlabIndex

            ' C is the slab height minus the first bottom-reinforcement C value, scaled by ConvDX,
            ' for the slab referenced by the facing. For example, H 0.30, C 0.05 and ConvDX 1 give
            ' an offset of 0.25.
            C = (P3.Slabs(i3).H - P3.Slabs(i3).RSbot(0).C) * P3.GeneralInfo.ConvDX
            ' Option 0 moves the point C along the nail direction, so Angle 0° gives X + 0.25 in
            ' the example above. Options 1 and 2 keep the head position.
            Select Case Me.PlatePositionOption
                Case 0
                    Me.PlateConnectPosition.X = Me.X + C * Cos(Me.Angle * PI / 180)
                    Me.PlateConnectPosition.Y = Me.Z + C * Sin(Me.Angle * PI / 180)

                Case 1

                Case 2

            End Select

        End Sub
        ''' <summary>
        ''' Appends copies of the nails in NL to SL and names them after their position. An empty SL
        ''' is handled differently: it gets one default nail and CopyList is called with NL and SL.
        ''' </summary>
        Public Shared Sub AddNailGroup(ByRef SL As List(Of SoilNail), ByRef NL As List(Of SoilNail), ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim I As Integer
            Dim Nnail, SP, Facing As Integer
            Dim Lfree, Lfix, AnglePlate, Angle As Double
            Dim NewNail As SoilNail

            ' The seed nail is built with zero lengths and angles of 1, and the method returns
            ' here without appending anything from NL.
            If SL.Count = 0 Then

                Nnail = 0
                SP = 0
                Lfree = 0
                Lfix = 0
                AnglePlate = 1
                Angle = 1
                Facing = 0
                SL.Add(New SoilNail(Nnail, SP, Lfree, Lfix, AnglePlate, Angle, Facing, MyI.UnitSystem))
                Call CopyList(NL, SL)
                Exit Sub
            End If
            I = SL.Count - 1

            ' An empty NL leaves SL unchanged.
            If NL.Count = 0 Then Exit Sub

            For Each MyN In NL
                I = I + 1
                Facing = 0
                SP = 0
                Angle = 0
                AnglePlate = 0
                Lfix = 0
                Lfree = 0
                Nnail = 0

                ' A blank nail is constructed and handed to MyN.Copy before it is renamed and
                ' added.
                NewNail = New SoilNail(Facing, SP, Angle, AnglePlate, Lfix, Lfree, Nnail, MyI.UnitSystem)
                MyN.Copy(NewNail)
                ' The name depends only on the list position, so it can repeat a name already used
                ' by an existing nail.
                NewNail.Name = "N" + CStr(I + 1)
                SL.Add(NewNail)

            Next


        End Sub
    End Class


End Module
