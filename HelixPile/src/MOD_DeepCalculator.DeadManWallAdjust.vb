' Adjusts toe stability results for a design section with a right wall, where some active supports
' start on one wall index and end on another. DeadManWallAdjust first gathers those spanning
' supports, then calls SteppedWalls_ImpactFactor, and the value of plug after that call selects
' either the stage 0 (left) or stage 1 (right) adjustment. On the chosen side it rewrites the
' support forces, places line loads, optionally adds base resistance, recomputes the toe driving
' total, and stores one ratio in every toe FS field of that stage. SoilChangeIsApplicableToWindex
' maps a soil change's AppliedWall code to wall index 0 or 1.
Imports System.Math
Imports DEVEXP = DevExpress.XtraEditors
Imports MTRX = Word.Table
Imports PRG = HelixPile.MOD_ProgramSet
Imports XML = HelixPile.MOD_XmlResults

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Returns early with results unchanged in any of these cases: no active support spans two
    ''' walls, the wall-side surface points of the relevant stage sit at different elevations, or
    ''' the first spanning support lies above that elevation. Any exception inside the main block is
    ''' caught and discarded, so values written before it stay in place.
    ''' </summary>
    Sub DeadManWallAdjust(ByRef MyN As Integer,
                          ByRef DS As DesignSection,
                          ByVal OptionAdjustMomentsB As Boolean,
                          ByRef MyB As Boring,
                          ByRef TempUserCode As General_SoilCode,
                          ByRef SoilCase1 As Integer,
                          ByRef UseStandardFactorB As Boolean,
                          ByRef StandardFactor As Double,
                          ByRef EchoString As String,
                          ByRef UseParatieResultsB As Boolean,
                          ByRef MySpaceS As String,
                          ByRef OptRecordXML As Boolean,
                          ByRef MySoils As List(Of Soil),
                          ByRef P3 As Project3D_Deep)



        '----Jan 28,2019: consider stepped walls -----
        '1-determine relevant left/right walls
        '2-leave active FS unchanged
        '3-find base FS for relevant side by adding Pp and reduced props
        '4-reduce toe RESIST by Pp 
        '5-calc FS_passive = Total FS_res/FS_active(unchanged)
        Dim UC As Double = 1
        ' SR holds the sign applied to Fx and is recomputed from UC and the support Type for each
        ' support that is rewritten.
        Dim SR As Double = 1
        Dim jj, rr, dz As Integer
        Dim plug As Boolean
        Dim NEWQ() As Double

        Dim ReqToe, Q1, Q2, ToeFSpas, PP As Double
        Dim SupportY1, SupportY2, WallY1, WallY2 As Double
        Dim UseCheckToe As Boolean


        With DS
            ' Computed once from stage 0 and the first soil code entry, then reused by both the
            ' left and right toe calls.
            Dim UseNetWaterB As Boolean = UseNetWaterMethod(.Staging(0).S(MyN), TempUserCode.S(0))
            ' An UndrainedAnalysis value of 3 turns on the toe check flag passed to
            ' FS_Toe_MULTI_PAS_TOTAL on either side.
            If .Staging(0).S(MyN).UndrainedAnalysis = 3 Then UseCheckToe = True
            If .UseRightWall Then
                Try
                    '----------------------------------
                    '------- Left--------------------
                    '----------------------------------
                    '1-determine relevant left walls
                    Dim Y0L() As Integer
                    ' dz ends as the last index of Y0L, so -1 means no support qualified. Y0L
                    ' keeps supports in list order, and Y0L(0) is the one later used for the
                    ' elevation test and the Paratie branch.
                    dz = -1
                    For jj = 0 To .Supports.Count - 1
                        If .Supports(jj).IsActive(MyN) And
                           .Supports(jj).WallIndex >= 0 And
                            .Supports(jj).WallIndexEnd >= 0 Then
                            If .Supports(jj).WallIndex <> .Supports(jj).WallIndexEnd Then
                                dz += 1
                                ReDim Preserve Y0L(dz)
                                Y0L(dz) = jj
                            End If
                        End If
                    Next jj
                    If dz < 0 Then Exit Sub

                    ' Y of the last left-surface point and the first right-surface point of stage
                    ' 0. The left adjustment only proceeds when the two are equal.
                    WallY1 = .Staging(0).S(MyN).SurfaceL(.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
                    WallY2 = .Staging(0).S(MyN).SurfaceR(0).Y

                    ' Same two points for stage 1. The right adjustment uses them for its exit
                    ' test and for load placement.
                    SupportY1 = .Staging(1).S(MyN).SurfaceL(.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).Y
                    SupportY2 = .Staging(1).S(MyN).SurfaceR(0).Y
                    ' plug is preset to True before the impact factor call. Its value afterwards
                    ' decides which side is adjusted.
                    plug = True
                    Dim MyXML As New XML.MyXML_Result
                    DeepCalculatorSimple.SteppedWalls_ImpactFactor(MyN, .Staging(0).MyWall, .Staging(1).MyWall, .Staging(0).S(MyN), .Staging(1).S(MyN), plug,
                                                 EchoString, MySpaceS, OptRecordXML, MyXML, .ProjectInfo)
                    If plug Then
                        If OptRecordXML Then
                            ' On this side the rows from the impact factor call go into the stage
                            ' 1 record, while the right side adds them to the stage 0 record.
                            .Staging(1).S(MyN).MyXML.MyRow.AddRange(MyXML.MyRow)
                        End If

                        '-------- impact toe FS
                        If WallY1 <> WallY2 Then Exit Sub
                        ' Y0L(0) is only the first spanning support in list order, so the loop
                        ' below still tests each support's Z on its own.
                        If Not (.Supports(Y0L(0)).Z <= WallY1) Then Exit Sub
                        'This geometry can't have active RES>active MOB>Toe
                        If Not UseParatieResultsB Then
                            'DM WALL ONLY-TOE FSpas ADJUST
                            For jj = 0 To dz
                                ' Only supports that start on wall 0 at or below the wall
                                ' elevation are rewritten. Other spanning supports keep their
                                ' forces but still enter the Q1 sum below.
                                If .Supports(Y0L(jj)).Z <= WallY1 Then
                                    If .Supports(Y0L(jj)).WallIndex = 0 Then
                                        ' Net effect with UC = 1: FxST becomes -FxEND, and Fx
                                        ' becomes +FxEND for Type 0 and -FxEND otherwise. For
                                        ' example, FxEND = 10 gives FxST = -10 and, for Type 0, Fx
                                        ' = 10.
                                        .Supports(Y0L(jj)).FxST(MyN) = .Supports(Y0L(jj)).FxEND(MyN)
                                        .Supports(Y0L(jj)).Fx(MyN) = .Supports(Y0L(jj)).FxEND(MyN)
                                        .Supports(Y0L(jj)).FxST(MyN) *= -UC
                                        SR = UC
                                        If .Supports(Y0L(jj)).Type = 0 Then SR = -UC
                                        .Supports(Y0L(jj)).Fx(MyN) *= -SR

                                    End If
                                End If
                            Next jj

                            ' ToeFSrot is set to 100 here and is overwritten by the recomputed
                            ' ratio below unless an exception occurs first.
                            .Staging(0).S(MyN).ToeFSrot = 100
                            .Staging(0).S(MyN).Use_FS_PAS = True
                            ' NEWQ gets one slot per stage 0 resistance element. Place_LineLoadQ
                            ' fills it, and it is copied into row MyN of Wres.QL before the toe
                            ' call.
                            ReDim NEWQ(.Staging(0).Wres.RES.EL.GetUpperBound(0))
                            Place_LineLoadQ(MyN, NEWQ,
                          .Staging(0).Wres, .Staging(0).S(MyN), .Water(0, MyN), MyB,
                          WallY1, -1, 0, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

                            Array_TransferSingleRowToDoubleArray(NEWQ, .Staging(0).Wres.QL, MyN)

                            ' PP is only assigned here, so it stays 0 when base resistance is not
                            ' used.
                            If .Staging(0).S(MyN).UseBaseResistanceInToeFS Then
                                Dim BR As New ToeBaseResistanceCalculator
                                PP = BR.BaseResistance(MyN, .Staging(0).S(MyN), .Staging(0).Wres, DS, MyB, 0,
                                                                 MySoils, TempUserCode,
                                                                 .Staging(0).S(MyN).MyXML, True, .Staging(0).MyWall, P3)
                            End If

                            'NOTE: TOE FS IS PARTIAL WITHOUT ANY SUPPORTS INCLUDED FOR DEADMAN BECAUSE SELECTED 
                            '      SUPPORT IS CONSIDERED A WALL LINE SUPPORT.
                            '      IMPACT NEED  TO BE REFLECTED IN FSact
                            ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, .Staging(0).Wres, .Staging(0).S(MyN), -1, Y0L(dz), NEWQ, WallY1, 0, ReqToe, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterB,
                                         .Staging(0).S(MyN).ToeFSpas_Fdr, .Staging(0).S(MyN).ToeFSpas_Fres, EchoString, MySpaceS, .Staging(0).S(MyN).UseWallAxial, .Staging(1).S(MyN).MyXML, UseCheckToe, PP, .Staging(0).MyWall, .ProjectInfo)

                            ' The return value of FS_Toe_MULTI_PAS_TOTAL is replaced by the ratio
                            ' below. The driving value in ToeFSpas_Fdr is corrected by each
                            ' spanning support's FxST, scaled by wall spacing over support
                            ' spacing. For example, Fdr 50, wall S 2, FxST -10 and support S 4
                            ' give Q1 = 50 + 5 = 55.
                            Q1 = .Staging(0).S(MyN).ToeFSpas_Fdr
                            For jj = 0 To dz
                                Q1 -= .Staging(0).MyWall.S * .Supports(Y0L(jj)).FxST(MyN) / .Supports(Y0L(jj)).S
                            Next
                            Q2 = .Staging(0).S(MyN).ToeFSpas_Fres
                        Else
                            ' With Paratie results the support forces are not rewritten. Only the
                            ' first spanning support's Fx, scaled by wall spacing over support
                            ' spacing, is added to the theoretical active value, and the mobilized
                            ' resisting value becomes the numerator.
                            Q1 = .Staging(0).S(MyN).FS_Active_Theory + .Staging(0).MyWall.S * .Supports(Y0L(0)).Fx(MyN) / .Supports(Y0L(0)).S
                            Q2 = .Staging(0).S(MyN).ToeFSmob_Fres
                        End If
                        ' Q1 = 0 yields 0 instead of dividing. For example, Q2 = 110 over Q1 = 55
                        ' gives 2, and that single value fills every toe FS field of stage 0.
                        If Q1 <> 0 Then ToeFSpas = Q2 / Q1 Else ToeFSpas = 0
                        .Staging(0).S(MyN).ToeFSpas_Fdr = Q1
                        .Staging(0).S(MyN).ToeFSpas = ToeFSpas
                        .Staging(0).S(MyN).ToeFSrot = ToeFSpas
                        .Staging(0).S(MyN).ToeFSembed = ToeFSpas
                        .Staging(0).S(MyN).ToeFS = ToeFSpas
                        ' In the Paratie branch ReqToe is never assigned, so 0 is stored.
                        .Staging(0).S(MyN).ReqToe = ReqToe

                    Else

                        '----------------------------------
                        '------- Right-------------------
                        '----------------------------------
                        '1-determine relevant RIGHT walls
                        '2-change impact sign only
                        If OptRecordXML Then
                            .Staging(0).S(MyN).MyXML.MyRow.AddRange(MyXML.MyRow)
                        End If
                        ' The right side tests against stage 1 elevations, not the stage 0 wall
                        ' points.
                        If SupportY1 <> SupportY2 Then Exit Sub
                        If Not (.Supports(Y0L(0)).Z <= SupportY1) Then Exit Sub

                        If Not UseParatieResultsB Then

                            For rr = 0 To dz
                                ' Only supports running from wall 0 to wall 1 at or below the
                                ' stage 1 elevation are rewritten.
                                If .Supports(Y0L(rr)).Z <= SupportY1 _
                              And .Supports(Y0L(rr)).WallIndex = 0 _
                            And .Supports(Y0L(rr)).WallIndexEnd = 1 Then
                                    ' With UC = -1: FxEND becomes -FxST, and Fx becomes -FxST for
                                    ' Type 0 and FxST otherwise. For example, FxST = 8 gives FxEND
                                    ' = -8 and, for Type 0, Fx = -8.
                                    UC = -1
                                    SR = UC
                                    If .Supports(Y0L(rr)).Type <> 0 Then SR = -UC
                                    .Supports(Y0L(rr)).FxEND(MyN) = UC * .Supports(Y0L(rr)).FxST(MyN)
                                    .Supports(Y0L(rr)).Fx(MyN) = SR * .Supports(Y0L(rr)).FxST(MyN)
                                End If
                            Next

                            .Staging(1).S(MyN).ToeFSrot = 100
                            .Staging(1).S(MyN).Use_FS_PAS = True
                            ReDim NEWQ(.Staging(0).Wres.RES.EL.GetUpperBound(0))
                            ' NEWQ ends up sized to the stage 1 resistance elements, matching the
                            ' stage 1 Wres it is placed into.
                            ReDim NEWQ(.Staging(1).Wres.RES.EL.GetUpperBound(0))
                            Place_LineLoadQ(MyN, NEWQ,
                                            .Staging(1).Wres, .Staging(1).S(MyN), .Water(1, MyN), MyB,
                                            SupportY1, 1, 1, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

                            Array_TransferSingleRowToDoubleArray(NEWQ, .Staging(1).Wres.QL, MyN)
                            ' Whether base resistance is added is read from the stage 0 settings,
                            ' although the calculation itself uses stage 1 data.
                            If .Staging(0).S(MyN).UseBaseResistanceInToeFS Then
                                Dim BR As New ToeBaseResistanceCalculator
                                PP = BR.BaseResistance(MyN, .Staging(1).S(MyN), .Staging(1).Wres, DS, MyB, 1,
                                                                  MySoils, TempUserCode,
                                                                 .Staging(0).S(MyN).MyXML, True, .Staging(1).MyWall, P3)

                            End If

                            ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, .Staging(1).Wres, .Staging(1).S(MyN), 1, Y0L(dz), NEWQ, SupportY1, 0, ReqToe, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterB,
                                                   .Staging(1).S(MyN).ToeFSpas_Fdr, .Staging(1).S(MyN).ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, .Staging(1).S(MyN).MyXML, UseCheckToe, PP, .Staging(1).MyWall, .ProjectInfo)

                            Q1 = .Staging(1).S(MyN).ToeFSpas_Fdr
                            ' Here each spanning support's FxEND, scaled by wall spacing over
                            ' support spacing, is added to the driving total, where the left side
                            ' subtracts FxST.
                            For z = 0 To dz
                                Q1 += .Staging(1).MyWall.S * .Supports(Y0L(z)).FxEND(MyN) / .Supports(Y0L(z)).S
                            Next
                            Q2 = .Staging(1).S(MyN).ToeFSpas_Fres
                        Else
                            Q1 = .Staging(1).S(MyN).FS_Active_Theory + .Staging(1).MyWall.S * .Supports(Y0L(0)).Fx(MyN) / .Supports(Y0L(0)).S
                            Q2 = .Staging(1).S(MyN).ToeFSmob_Fres
                        End If

                        ' Same guarded ratio as on the left side, written into the stage 1 toe
                        ' fields.
                        If Q1 <> 0 Then ToeFSpas = Q2 / Q1 Else ToeFSpas = 0

                        .Staging(1).S(MyN).ToeFSpas_Fdr = Q1
                        .Staging(1).S(MyN).ToeFSpas = ToeFSpas
                        .Staging(1).S(MyN).ToeFSrot = ToeFSpas
                        .Staging(1).S(MyN).ToeFSembed = ToeFSpas
                        .Staging(1).S(MyN).ToeFS = ToeFSpas
                        .Staging(1).S(MyN).ReqToe = ReqToe
                    End If
                Catch ex As Exception

                End Try

            End If 'USerightWall
        End With

    End Sub
    ''' <summary>
    ''' AppliedWall 1 applies only to wall index 0, and 2 only to wall index 1. Any other value
    ''' applies to every wall.
    ''' </summary>
    Public Function SoilChangeIsApplicableToWindex(ByRef Windex As Integer, ByRef SL As SOIL_CHANGE) As Boolean

        Select Case SL.AppliedWall
            Case Is = 1
                If Windex = 0 Then
                    Return True
                Else
                    Return False
                End If
            Case Is = 2
                If Windex = 1 Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return True
        End Select

    End Function


End Module
