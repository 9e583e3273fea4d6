' Sizes the waler section of the most critical support from its stage results.
' OptimizeWalerSupport gets the critical design section and support indices, then hands that
' support to OptimizeSupport. OptimizeSupport uses ReturnCriticalStage to pick the governing stage
' and its factor. It then either resizes a steel beam or optimizes a concrete section's
' reinforcement, writing a new steel beam back into the WaleSection only when the solver succeeds.
' ModifyUnits rescales this support's eccentricity and length fields for a unit change.
Option Strict Off
Option Explicit On

Imports HelixPile.ModMain
Imports HelixPile.MOD_1D_SubSoilProfile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Drawing
Imports HelixPile.MOD_2D_SubSoilProfile
Imports DeepEx2
Imports HelixPile.ResourcesHelper
Imports HelixPile.CommServ
Imports HelixPile.MOD_Materials



Partial Module MOD_WaleBeams

    Partial Public Class WaleSupport

        '#######################################################
        Public Function OptimizeWalerSupport(ByRef DS() As MOD_DesignSection.DesignSection, ByRef nDES As Integer,
                                                 ByRef iSP As Integer,
                                                 ByRef P3 As Project3D_Deep) As Boolean
            ' With errors resumed, a failing call does not stop later statements; the result is
            ' True only if no error number remains at the end.
            On Error Resume Next
            Dim nDesCRIT As Integer
            Dim ispCRIT As Integer
            ' nDesCRIT and ispCRIT are passed by reference here and then choose the design section
            ' and support that are optimized.
            Call WaleSupports(0).IdentifyCriticalWalerSupport(DS, nDES, iSP, nDesCRIT, ispCRIT)
            ' The waler section and the steel code come from the support given by nDES and iSP,
            ' not from the critical one.
            Dim WalerIndex = WaleSupports(DS(nDES).Supports(iSP).Index).SectionIndex
            ' OptAskToContinueB is False here, so the concrete path shows no message boxes.
            Call OptimizeSupport(DS(nDesCRIT).Supports(ispCRIT), iSP, P3.WaleSections(WalerIndex), DS(nDesCRIT), False, nDesCRIT, SteelCodes(DS(nDES).SteelCodeIndex), P3)
            OptimizeWalerSupport = (Err.Number = 0)

        End Function
        Public Sub OptimizeSupport(ByRef SP As Support,
                                   ByRef n As Integer, ByRef WS As WaleSection,
                                              ByRef DS As DesignSection, ByRef OptAskToContinueB As Boolean,
                                              ByRef nDES As Integer, ByRef MyC As Steel_Code, ByRef P3 As Project3D_Deep)

            Dim i As Integer
            Dim MSG As String
            Dim Ok As Boolean

            Dim BL As BeamLoad
            'Store load data to call the solver
            Dim fsCRIT As Double
            Dim BeamName As String

            ' i is the governing stage, and fsCRIT receives that stage's FS_ULT to scale loads
            ' below.
            i = ReturnCriticalStage(SP, fsCRIT)
            BL.Mx = SP.M(i)
            BL.P = SP.Rnormal(i)

            Select Case WS.Type
                Case WallSectionTypes.Steel_beam
                    'Begin Design of a Steel Waler Beam Section
                    With WS
                        Dim SB As SteelBeam = .BM
                        Dim BC As Beam_Check
                        ' Lengths are floored at 0.5, so a span of 0.2 reaches the beam check as
                        ' 0.5 and a zero span never does.
                        BC.Lb = Math.Max(WaleSupports(SP.Index).L, 0.5)
                        BC.Ly = Math.Max(WaleSupports(SP.Index).Lv, 0.5)
                        BC.Lx = Math.Max(WaleSupports(SP.Index).L, 0.5)
                        BC.Kx = 1 : BC.Ky = 1 : BC.Ltotal = Math.Max(WaleSupports(SP.Index).L, 0.5)
                        BC.Cb = 1
                        BC.IncludeWeight = True
                        BC.AnA = 90 'Steel Beam's W axes should Not necessarily be vertical
                        BC.SteelCode = CStr(DS.SteelCodeIndex)
                        BC.SteelIndex = WS.SteelMatIndex
                        'Account for multiple beams
                        If .UseMultipleBeams And .nBeams > 1 Then
                            ' Loads are shared evenly, so Mx = 120 with three beams gives 40 per
                            ' beam; one beam or the flag off leaves them whole.
                            BL.Mx *= 1 / .nBeams
                            BL.P *= 1 / .nBeams
                        End If

                        Select Case SB.Type
                            Case SteelBeam.Types.Beam
                                ' The elevation is rounded to three decimals with the length unit
                                ' appended, and MSG goes to the steel solver.
                                MSG = "Optimize waler beam at El. " & Math.Round(SP.Z, 3) & DS.ProjectInfo.UnitL
                                '#########################################
                                BL.P *= fsCRIT
                                BL.Mx *= fsCRIT
                                ' Before this call both the axial load and Mx are scaled by
                                ' fsCRIT. On failure the sub exits without
                                ' assigning WS.BM or WS.Name.
                                If Optimize_Steel_Beam(SB, BL, BC, BeamName, MyC, DS.DEEP_RED.STR_KeepSame, DS.DEEP_RED.STR_KeepSame, DS.DEEP_RED.STR_Dplus,
                                                    DS.DEEP_RED.STR_Dminus, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS.SizeStandard, WS.SteelMatIndex, 1, 0, MSG, P3.Steel, Nothing, -1, False) = False Then
                                    'beam design failed - use old beam
                                    Exit Sub
                                Else
                                    'Show FINAL Values
                                    WS.BM = SB

                                    ' The section name follows the designation of the chosen beam.
                                    WS.Name = SB.DES
                                End If
                        End Select
                    End With
                    'End design of Steel Beam Section
                Case WallSectionTypes.RC_section
                    ' Any exception in the concrete path is caught, so the sub returns normally;
                    ' its text is shown only when OptAskToContinueB is set.
                    Try
                        Dim i0 As Integer
                        Dim Csolver As New RCsolver
                        Call Csolver.PassConcreteCodeSettings(ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex)
                        'code to select concrete section properties
                        With WS.SL
                            'Load only critical ML, Mcrit, Tcrit
                            Dim BL2(4) As BeamLoad
                            ' One factor of 1 per load case leaves each case in BL2 as built, with
                            ' any fsCRIT scaling applied inside it.
                            Dim F2(BL2.GetUpperBound(0)) As Double
                            For i0 = 0 To F2.GetUpperBound(0)
                                F2(i0) = 1
                            Next
                            ' The five cases cover ML and M unfactored, ML factored, axial
                            ' factored, and both factored; with fsCRIT = 1.5, M = 100 and P = 40,
                            ' the last gives 150 and 60.
                            BL2(0).Mx = SP.ML(i)
                            BL2(0).P = SP.Rnormal(i)
                            BL2(1).Mx = SP.M(i)
                            BL2(1).P = SP.Rnormal(i)
                            BL2(2).Mx = SP.ML(i) * fsCRIT
                            BL2(2).P = SP.Rnormal(i)
                            BL2(3).Mx = SP.M(i)
                            BL2(3).P = SP.Rnormal(i) * fsCRIT
                            BL2(4).Mx = SP.M(i) * fsCRIT
                            BL2(4).P = SP.Rnormal(i) * fsCRIT
                            'Try to automatically increase the number of stirrup_legs
                            WS.SL.N_stirrup_legs = 2
                            ' Legs become at least 2 or Int(Bf / Sv), whichever is larger: Bf =
                            ' 60, Sv = 20 gives 3, while Bf = 50 gives Int(2.5) = 2.
                            WS.SL.N_stirrup_legs = Math.Max(WS.SL.N_stirrup_legs, Int(WS.SL.Bf / WS.SL.Sv))

                            ' L here is this class's own length field, not the waler support's
                            ' length used in the steel path.
                            Ok = Csolver.OptimizeConcreteSection(
                                WS.SL, False,
                                ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex, False,
                                DS.ProjectInfo, L, False, F2, BL2,
                                DS.DEEP_RED.SLB_MinBar.D,
                                DS.DEEP_RED.SLB_MaxBar.D,
                                P3.RebarSteel, P3.Concrete,
                                MSG,
                                DS.SizeStandard,
                                True, True,
                                WS.SL.N_stirrup_legs, -1, -1, False)

                            ' On failure MSG is replaced by a fixed warning; on success the
                            ' solver's MSG is kept after a header line.
                            If Ok = False Then
                                MSG = "Solver failed to optimize concrete waler section for support " & CStr(n) & vbCrLf
                                MSG = MSG & "Try changing support data manually" & vbCrLf
                                If OptAskToContinueB Then Call MsgBox(MSG, vbOKOnly, MyProgName & ": WARNING")
                            Else
                                MSG = "Solver optimized concrete waler section for support " & CStr(n) & vbCrLf & MSG
                                If OptAskToContinueB Then Call MsgBox(MSG, vbOKOnly, MyProgName & ": Slab Section Optimization")

                            End If
                        End With
                    Catch ex As Exception
                        If OptAskToContinueB Then Call MsgBox(ex.ToString, vbOKOnly, MyProgName & ": CONCRETE REDESIGN ERROR")
                    End Try
            End Select
        End Sub
        ''' <summary>
        ''' Among active stages, the one with the largest StressCheck wins, and the first of equal
        ''' values is kept. FSmin starts at 0, so stages with StressCheck of 0 or below never win.
        ''' If none qualifies, stage 0 is returned and FScrit stays 1.
        ''' </summary>
        Public Function ReturnCriticalStage(ByRef SP As Support, ByRef FScrit As Double) As Integer
            Dim n As Integer
            Dim FSmin As Double
            FScrit = 1

            For n = 0 To SP.IsActive.GetUpperBound(0)
                If SP.IsActive(n) Then
                    If SP.StressCheck(n) > FSmin Then
                        ReturnCriticalStage = n
                        FSmin = SP.StressCheck(n)
                        FScrit = SP.FS_ULT(n)
                    End If
                End If
            Next n
        End Function

        ''' <summary>
        ''' eccMin scales by the U.D factor, and L, B and Lv by the U.L factor. With DoRound they
        ''' are rounded to the rD and rL digit counts after scaling.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            eccMin *= U.D
            L *= U.L

            B *= U.L
            Lv *= U.L
            If DoRound Then
                eccMin = Math.Round(eccMin, U.rD)
                L = Math.Round(L, U.rL)

                B = Math.Round(B, U.rL)
                Lv = Math.Round(Lv, U.rL)
            End If
        End Sub
    End Class
End Module
