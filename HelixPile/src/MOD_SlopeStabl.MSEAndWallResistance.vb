' Works out how much a support, MSE reinforcement, a retaining wall or a soil-nail facing resists
' a trial slip surface. It adds these to SlidingSurface as moments about the slip centre SLP, or
' as forces placed straight onto slices. MSE_ReinfLEapproachMobLE turns one support into a force
' per unit width, Fallowed, and gives back its moment. MresistWalls adds up M_FX_resist_Wall over
' the active walls, and each call also passes the wall's shear force back through the ByRef
' FXresistWall. FZ_resist_Wall and PlaceWallFZcomponentsOnSlices split a wall's axial tension
' capacity between the slices on either side of the slice that meets the wall. Several routines
' add to slice fields with +=, so repeated calls on the same surface keep adding to them.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design.AxImporter
Imports DeepEx
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraRichEdit.Model
Imports Elegant.Ui
Imports GeometryLibNet
Imports GeometryLibNet.Geometry
Imports HelixPile.MODstatnamic
Imports HelixPile.MOD_SegmentManager
Imports HelixPile.MOD_StaticReport
Imports HelixPile.MOD_Supports
Imports MathNet.Numerics

Partial Module MOD_SlopeStabl


    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Gives the resisting moment of support SP at stage MyN about SLP, using force per unit
        ''' width (capacity divided by the spacing SP.S). It returns 0 in these cases: the support
        ''' is inactive, SL.SUP_Type is 3, a batter position test rejects the support, or the type
        ''' is 6, 7 or anything not handled. In the tieback option that writes forces onto slice ITB
        ''' (FX_Tieback), the moment stays 0 because the slice now carries that contribution. The
        ''' ByRef helper outputs are collected in the "(Out)" locals below.
        ''' </summary>
        Function MSE_ReinfLEapproachMobLE(ByRef SP As Support,
                                          ByRef S As SlidingSurface,
                                          ByRef SL As SlopeSearch,
                                          ByRef MyN As Integer,
                                          ByRef MyB As Boring,
                                          ByRef SLP As SlopePoint,
                                          ByRef DR_Side As Integer,
                                          ByRef R As Double,
                                          ByRef MyU As Integer,
                                          ByRef MySoils As List(Of Soil),
                                          ByRef tempUserCode As General_SoilCode,
                                          ByRef DS As DesignSection,
                                          ByRef UseCustomLineMode As Boolean,
                                          ByRef UseSlopeCodeB As Boolean,
                                          ByRef P3 As Project3D_Deep,
                                          Optional ByVal IncludeSoilReinf As Boolean = True) As Double


            ' Collects the moment that is returned. It stays 0 unless the last block runs.
            Dim MA As Double = 0.0
            ' The "(Out)" locals are filled through ByRef arguments of EFF_Tieback or
            ' CAP_MSE_Reinforcement_Tension, and then passed on to later helpers. ITB is used as
            ' an index into S.Slices.
            Dim Str As Double '(Out)
            Dim ITB As Integer '(Out)
            Dim ITBnormal As Integer
            Dim Hstress As Double '(Out)
            Dim Pw As Double '(Out)
            Dim Ptotal As Double '(Out)
            Dim ANS_sLayerBase As Integer '(Out)
            Dim DevelopedLength As Double '(Out)
            Dim ReinfOut As Double '(Out)
            ' Only the tieback branch sets this. For every other type it stays 0, so adding it
            ' near the end changes nothing.
            Dim MresistWalls_Tiebacks As Double
            Dim AA As Double
            ' EFF_Tieback or CAP_MSE_Reinforcement_Tension may set this to True, which sends a
            ' tieback down the bond-breaker branch instead of the slip-base branch.
            Dim InErthPressB As Boolean = False
            If SP.IsActive(MyN) = False Then
                Return 0.0
            End If


            ' SUP_Type 3 skips every support calculation, so the function returns the starting 0.
            If SL.SUP_Type <> 3 Then

                Dim MovingSUPsgn As Double = 0.0
                Dim Fallowed As Double = 0.0

                ' AA is the last slice index, kept in a Double and used as an array index.
                AA = S.Slices.GetUpperBound(0)

                ' These are the horizontal limits of the sliding mass: the left edge of the first
                ' slice and the right edge of the last. The batter tests below check the support's
                ' X against them.
                Dim xcenLeftSupport As Double = S.Slices(0).Xs1
                Dim xcenRightSupport As Double = S.Slices(AA).Xs2

                ' Sign applied to the horizontal force component in the moment. At the end it is
                ' multiplied again by -DR_Side.
                Dim SupOppositeFriction As Double = 0.0

                ' Set only when tieback forces are added straight to slice ITB. Then the moment
                ' block at the end is skipped.
                Dim FX_Tieback As Boolean = False

                Select Case SP.Type
                    Case 0 'TIEBACK
                        MovingSUPsgn = EFF_Tieback(MyN, SP, S, MyB, P3.Tiebacks, Ptotal, Str, DR_Side, MyU, MySoils, tempUserCode, DS, Hstress, Pw, ITB, InErthPressB, UseCustomLineMode, UseSlopeCodeB, P3)
                        SupOppositeFriction = 1.0
                        If MovingSUPsgn > 0 Then
                            MovingSUPsgn = MovingSUPsgn
                        End If


                        ' Case 0 caps |Fx| at Ptotal, case 1 caps PallSTR at Ptotal, and case 2
                        ' caps PultSTR at Str, all divided by the spacing. Example: Fx = -120,
                        ' Ptotal = 100, S = 2 gives min(120, 100) / 2 = 50. Any other SUP_Type
                        ' leaves Fallowed at 0.
                        Select Case SL.SUP_Type
                            Case 0 'PsupX <<< -----------------------
                                Fallowed = Math.Min(Math.Abs(SP.Fx(MyN)), Ptotal) / SP.S
                            Case 1 'PsupX SERVICE
                                Fallowed = Math.Min(SP.PallSTR(MyN), Ptotal) / SP.S
                            Case 2 'PsupX STRENGTH
                                Fallowed = Math.Min(SP.PultSTR(MyN), Str) / SP.S
                        End Select

                        ' Zero or negative capacity adds nothing, so MresistWalls_Tiebacks stays
                        ' 0.
                        If Fallowed > 0 Then

                            ' Ordinary tieback whose force acts at slice ITB of the slip base.
                            If (InErthPressB = False) Then
                                ' regular tiebacks:
                                Dim Xdir2 As Double = Math.PI - S.Slices(ITB).an
                                ' Default path: turn the tieback into a shear moment. The other
                                ' path spreads the tieback force into the slice's shear, normal
                                ' and X/Y force fields.
                                If SL.Option_IncreaseBaseShearDueToTiebacks = False Then ' this is the default
                                    ' Degrees to radians, for example 15° gives 0.2618.
                                    Dim Angle As Double = (SP.Angle * Math.PI / 180.0)
                                    MresistWalls_Tiebacks = Moment_ForceShearAtSlice(Fallowed, Angle, Hstress, Pw, SLP.X, SLP.Y, Xdir2, S.Slices(ITB).FR)
                                    ' The factor is capped at 1, so it can only reduce the moment.
                                    ' A factor of 0.6 keeps 60 percent, and 1.3 acts as 1.0.
                                    If SL.UseFactorForTiebackShear Then
                                        MresistWalls_Tiebacks *= Math.Min(SL.FactorTiebackShear, 1.0)
                                    End If
                                Else
                                    ' Unlike the default path, this factor is not capped at 1.
                                    Dim FACT As Double = 1.0
                                    If SL.UseFactorForTiebackShear = True Then FACT = SL.FactorTiebackShear
                                    Dim FSHEAR As Double = FACT * Fallowed
                                    Dim Angle As Double = (SP.Angle * Math.PI / 180.0)
                                    S.Slices(ITB).tBtiebacks += ForceShearAtSlice_DueToF(FSHEAR, Angle, Hstress, Pw, SLP.X, SLP.Y, Xdir2, S.Slices(ITB).FR)


                                    ' Normal and tangential parts are taken relative to the slice
                                    ' direction anDIR, which is already in radians. The tangential
                                    ' part uses Abs, so it never reduces TpTiebacks. Example: 15°
                                    ' with anDIR = 0.5236 gives sin(0.7854) = 0.707, so Fallowed
                                    ' 50 adds about 35.4 to each field.
                                    S.Slices(ITB).nTiebacks += Fallowed * Math.Sin((SP.Angle * Math.PI / 180.0) + S.Slices(ITB).anDIR)
                                    S.Slices(ITB).TpTiebacks += Fallowed * Math.Abs(Math.Cos((SP.Angle * Math.PI / 180.0) + S.Slices(ITB).anDIR))


                                    ' Global components of the same force. Fallowed 50 at 15° adds
                                    ' 48.3 to FsupX and 12.9 to FsupY.
                                    S.Slices(ITB).FsupX += Fallowed * Math.Cos((SP.Angle * Math.PI / 180.0))
                                    S.Slices(ITB).FsupY += Fallowed * Math.Sin((SP.Angle * Math.PI / 180.0))
                                    ' Marks that the slice now carries this tieback, so MA stays 0
                                    ' for it.
                                    FX_Tieback = True

                                    ' ITBnormal is passed ByRef and is then overwritten with the
                                    ' helper's result converted to an integer.
                                    If SL.IgnoreTiebackNormalAtWall = False Then
                                        ITBnormal = CInt(Me.PverticalTiebackSupportAtPointOfApplication(MyN, SP, S, ITBnormal, DS, ITB))
                                    End If
                                End If
                            Else
                                'bond breaker grout inside wall
                                If (ITB = 0) Then
                                    ' Bond breaker inside the wall: the soil at (Hstress, Pw)
                                    ' supplies the FR for the shear. ITB = 0 uses the direction
                                    ' 0.5π, and ITB > 0 uses 1.5π. A negative ITB leaves the term
                                    ' at 0.
                                    Dim uas As Boolean = UseSoilMassParameters(Hstress, Pw)
                                    Dim MATRECLEFT As Soil
                                    MATRECLEFT = SoilAt_XYZ_DS(MyN, Hstress, Pw, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, uas, P3.Slabs, P3, 0.0)
                                    ' Only soil with FR above 0 produces a moment.
                                    If MATRECLEFT.FR > 0 Then
                                        Dim Angle As Double = (SP.Angle * Math.PI / 180.0)
                                        'bond breaker grout inside wall
                                        MresistWalls_Tiebacks = Moment_ForceShearAtSlice(Fallowed, Angle, Hstress, Pw, SLP.X, SLP.Y, 0.5 * Math.PI, MATRECLEFT.FR)
                                    End If
                                ElseIf ITB > 0 Then


                                    Dim uas As Boolean = UseSoilMassParameters(Hstress, Pw)

                                    Dim MATRECLEFT As Soil
                                    MATRECLEFT = SoilAt_XYZ_DS(MyN, Hstress, Pw, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, uas, P3.Slabs, P3, 0.0)
                                    If MATRECLEFT.FR > 0 Then
                                        Dim Angle As Double = (SP.Angle * Math.PI / 180.0)
                                        'bond breaker grout inside wall
                                        MresistWalls_Tiebacks = Moment_ForceShearAtSlice(Fallowed, Angle, Hstress, Pw, SLP.X, SLP.Y,
                                                                                      1.5 * Math.PI, MATRECLEFT.FR)
                                    End If
                                End If
                            End If

                        End If

                        ' Abs makes the tieback term always add to the resistance, whatever sign
                        ' the helper returned.
                        MresistWalls_Tiebacks = Math.Abs(MresistWalls_Tiebacks)
                'Case 1 : < BATTER Case 1 >
                    Case 1
                        ' Batter case 1. SP.X − Lfree·cos(angle) is the horizontal position at the
                        ' end of the free length. When cos < 0 that point lies to the right of
                        ' SP.X.
                        If System.Math.Cos(SP.Angle * Math.PI / 180) < 0 Then
                            If SP.X < xcenLeftSupport Then
                                Return 0.0
                            End If

                            If SP.X > xcenRightSupport Then
                                Return 0.0
                            End If

                            ' Here SP.X is already inside the span, so the support counts only if
                            ' the free-length end passes beyond the right edge. Example: angle
                            ' 120°, Lfree 4, X 10 puts the end at 12. With a right edge at 15 this
                            ' returns 0; with a right edge at 11 it continues.
                            If SP.X >= xcenLeftSupport And
                            SP.X - SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) <= xcenRightSupport Then
                                Return 0.0
                            End If

                        Else
                            ' When cos ≥ 0, a head right of the span is rejected. Because of that
                            ' test, the next test can only hold when SP.X equals the right edge
                            ' exactly.
                            If SP.X > xcenRightSupport Then
                                Return 0.0
                            End If

                            If SP.X >= xcenRightSupport And
                            SP.X - SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) >= xcenLeftSupport Then
                                Return 0.0
                            End If

                            If SP.X < xcenLeftSupport Then
                                Return 0.0
                            End If

                        End If
                        ' Batter case 1 always uses the opposite sign (-1) for the horizontal
                        ' component.
                        MovingSUPsgn = 1
                        SupOppositeFriction = -1.0

                        ' Batter capacities are only divided by spacing, with no tieback cap.
                        ' Unlike the tieback, Fx keeps its sign here.
                        Select Case SL.SUP_Type
                            Case 0 'PsupX 
                                Fallowed = SP.Fx(MyN) / SP.S
                            Case 1 'PsupX SERVICE
                                Fallowed = SP.PallSTR(MyN) / SP.S
                            Case 2 'PsupX STRENGTH
                                Fallowed = SP.PultSTR(MyN) / SP.S
                        End Select

                'Case 2 : < BATTER PILE Case 2 >
                    Case 2
                        ' Batter pile case 2 needs the head inside the slip span. The sign then
                        ' depends on which way the pile leans: +1 when cos < 0 and -1 otherwise.
                        If SP.X < xcenLeftSupport Then
                            Return 0.0
                        End If

                        If SP.X > xcenRightSupport Then
                            Return 0.0
                        End If

                        If System.Math.Cos(SP.Angle * Math.PI / 180) < 0 Then
                            If SP.X >= xcenLeftSupport And
                            SP.X - SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) <= xcenRightSupport Then
                                Return 0.0
                            End If
                            SupOppositeFriction = 1.0
                        Else
                            If SP.X >= xcenRightSupport And
                            SP.X - SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) >= xcenLeftSupport Then
                                Return 0.0
                            End If
                            SupOppositeFriction = -1.0
                        End If

                        MovingSUPsgn = 1
                        Select Case SL.SUP_Type
                            Case 0 'PsupX  MOvement
                                Fallowed = SP.Fx(MyN) / SP.S
                            Case 1 'PsupX SERVICE
                                Fallowed = SP.PallSTR(MyN) / SP.S
                            Case 2 'PsupX STRENGTH
                                Fallowed = SP.PultSTR(MyN) / SP.S
                        End Select

                'Case 3 : < BATTER Case 3 >    NEGLECT  SIMILARLY TO BATTER CASE # 1
                    Case 3
                        ' Case 3 repeats the case 1 free-length tests. When cos < 0 it does not
                        ' reject a head to the right of the span, and when cos ≥ 0 it does not
                        ' reject one to the left.
                        If System.Math.Cos(SP.Angle * Math.PI / 180) < 0 Then
                            If SP.X < xcenLeftSupport Then
                                Return 0.0
                            End If

                            If SP.X >= xcenLeftSupport And
                            SP.X - SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) <= xcenRightSupport Then
                                Return 0.0
                            End If
                        Else
                            If SP.X > xcenRightSupport Then
                                Return 0.0
                            End If

                            If SP.X >= xcenRightSupport And
                            SP.X - SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) >= xcenLeftSupport Then
                                Return 0.0
                            End If
                        End If

                        SupOppositeFriction = -1.0
                        MovingSUPsgn = 1
                        Select Case SL.SUP_Type

                            Case 0 'PsupX  MOvement
                                Fallowed = SP.Fx(MyN) / SP.S
                            Case 1 'PsupX SERVICE
                                Fallowed = SP.PallSTR(MyN) / SP.S
                            Case 2 'PsupX STRENGTH
                                Fallowed = SP.PultSTR(MyN) / SP.S
                        End Select
                'Case 4 : < BATTER Case 4 >
                    Case 4
                        ' Cases 4 and 5 need only the head inside the span. They always use Fx
                        ' divided by spacing, whatever SUP_Type is.
                        If SP.X < xcenLeftSupport Then
                            Return 0.0
                        End If

                        If SP.X > xcenRightSupport Then
                            Return 0.0
                        End If
                        MovingSUPsgn = 1
                        SupOppositeFriction = 1.0
                        Fallowed = MovingSUPsgn * SP.Fx(MyN) / SP.S
                'Case 5 : < BATTER Case 5 >
                    Case 5
                        If SP.X < xcenLeftSupport Then
                            Return 0.0
                        End If

                        If SP.X > xcenRightSupport Then
                            Return 0.0
                        End If
                        SupOppositeFriction = 1.0
                        MovingSUPsgn = 1
                        Fallowed = MovingSUPsgn * SP.Fx(MyN) / SP.S

                    ' Types 6 and 7 leave Fallowed at 0, so their moment is 0.
                    Case 7 'SHEAR CLLAR
                    Case 6

                    Case 8, 9, 10
                        ' When IncludeSoilReinf is False, reinforcement types 8–10 leave Fallowed
                        ' at 0.
                        If IncludeSoilReinf = True Then

                            Dim Angle As Double = (SP.Angle * Math.PI / 180.0)
                            SupOppositeFriction = 1.0
                            ' QsoilReinf is the reinforcement tension capacity from the helper.
                            ' The helper also fills ITB, InErthPressB, Hstress and the other
                            ' outputs.
                            Dim QsoilReinf As Double = CAP_MSE_Reinforcement_Tension(MyN, SP, S, MyB,
                                                                                     DevelopedLength, ReinfOut,
                                                                                     DR_Side, MySoils, tempUserCode,
                                                                                     DS, Hstress, Pw, ITB, InErthPressB,
                                                                                     ANS_sLayerBase)

                            ' A negative ITB leaves Fallowed at 0.
                            If ITB < 0 Then
                            ElseIf ITB >= 0 Then
                                ' Case 0 uses Fx uncapped. Case 1 takes the smaller of PallSTR and
                                ' QsoilReinf / FS_GEO; for example PallSTR 40, Q 90, FS 1.5 gives
                                ' min(40, 60) = 40. Case 2 takes the smaller of PultSTR and Q.
                                Select Case SL.SUP_Type
                                    Case 0 'PsupX
                                        Fallowed = SP.Fx(MyN)
                                        Dim Frm As Double = QsoilReinf / SP.SoilReinfResults(MyN).sFu(0)
                                    Case 1 'PsupX SERVICE
                                        Fallowed = SP.PallSTR(MyN)
                                        Fallowed = Math.Min(Fallowed, QsoilReinf / SP.FS_GEO(MyN))
                                    Case 2 'PsupX STRENGTH
                                        Fallowed = SP.PultSTR(MyN)
                                        Fallowed = Math.Min(Fallowed, QsoilReinf)
                                End Select
                                ' The same spacing division as the other types, applied after the
                                ' cap.
                                Fallowed /= SP.S
                            End If
                        End If
                    ' Any other type leaves Fallowed at 0, and the moment is 0.
                    Case Else
                End Select

                '*******************************************************************
                'FREE FLOATING  TIEBACK LINE LOAD
                '*******************************************************************
                If FX_Tieback = False Then
                    ' A moment is taken only when the support's elevation is within R of the
                    ' centre height. The horizontal part is vertical lever × sign × Fallowed·cos,
                    ' and the vertical part is horizontal lever × Fallowed·sin, subtracted.
                    ' Example: SLP (10, 20), SP X 4 and Z 12, angle 0°, Fallowed 30, sign -1,
                    ' DR_Side 1 gives 8 × 1 × 30 = 240.
                    If System.Math.Abs(SLP.Y - SP.Z) <= R Then
                        SupOppositeFriction = SupOppositeFriction * -DR_Side
                        MA = (SLP.Y - SP.Z) * SupOppositeFriction * Fallowed * Math.Cos(SP.Angle * Math.PI / 180.0) _
                     + -(SLP.X - SP.X) * Fallowed * Math.Sin(SP.Angle * Math.PI / 180)
                    End If

                    ' Adds the tieback term even when the R test fails.
                    MA += MresistWalls_Tiebacks
                End If

            End If

            Return MA
        End Function

        ''' <summary>
        ''' Adds M_FX_resist_Wall over wall indices 0 through GetNumberOfWalls inclusive, counting
        ''' only walls whose base is active at stage MyN. Water factors of 1.0 and the net-water
        ''' method are fixed here. Each call resets and rewrites FXresistWall, so afterwards it
        ''' holds the last active wall's force.
        ''' </summary>
        Function MresistWalls(ByRef MyN As Integer,
                              ByVal DR_SIde As Integer,
                              ByRef SL As SlopeSearch,
                              ByRef S As SlidingSurface,
                              ByRef SLP As SlopePoint,
                              ByRef R As Double,
                              ByRef DS As DesignSection,
                              ByRef FXresistWall As Double,
                              ByRef tempUserCode As General_SoilCode,
                              ByRef MyB As Boring,
                              ByRef MySoils As List(Of Soil),
                              ByRef UseSlopeCodeB As Boolean,
                              ByRef MyScratch As ScratchWriter,
                              ByRef OptRecordScratch As Boolean,
                              ByRef WallSections() As Wall,
                              ByRef P3 As Project3D_Deep) As Double

            Dim ANswer As Double = 0

            For i As Integer = 0 To DS.GetNumberOfWalls
                If DS.Staging(i).S(MyN).BaseWallIsActive = True Then
                    ANswer = ANswer +
                        M_FX_resist_Wall(MyN, DR_SIde, SL, S,
                                     DS.Staging(i).Wres,
                                     SLP, R, DS.Staging(i).S(MyN),
                                     DS, 1.0, 1.0, True, FXresistWall, i, tempUserCode, MyB, MySoils, UseSlopeCodeB, MyScratch, OptRecordScratch, WallSections, P3)
                End If
            Next
            Return ANswer
        End Function
        ''' <summary>
        ''' RETURNS Force moment arm AND SHEAR FORCE
        ''' </summary>
        ''' <returns>Moment arm</returns>
        Function M_FX_resist_Wall(ByRef MyN As Integer,
                                  ByVal DR_SIde As Integer,
                                  ByRef SL As SlopeSearch,
                                  ByRef S As SlidingSurface,
                                  ByRef MyW As WallResults,
                                  ByRef SLP As SlopePoint,
                                  ByRef R As Double,
                                  ByRef ST As Stage,
                                  ByRef DS As DesignSection,
                                  ByRef WaterFDR As Double,
                                  ByRef WaterFRES As Double,
                                  ByRef UseNetWaterForceMethodB As Boolean,
                                  ByRef FXresistWall As Double,
                                  ByRef Windex As Integer,
                                  ByRef tempUserCodeT As General_SoilCode,
                                  ByRef MyB As Boring,
                                  ByRef MySoils As List(Of Soil),
                                  ByRef UseSlopeCodeB As Boolean, ByRef MyScratch As ScratchWriter,
                                  ByRef OptRecordScratch As Boolean,
                                  ByRef WallSections() As Wall,
                                  ByRef P3 As Project3D_Deep) As Double

            ' Reset first, so a wall that the slip does not cross reports 0 force.
            FXresistWall = 0.0

            Dim Ans As Double = 0.0
            Dim R_Ywall As Double
            Dim i As Integer
            Dim i1 As Integer
            Dim CanDoWallEquilibium As Boolean = False
            Dim UseResultF As Boolean = False
            Dim SliceN As Integer

            Dim WallR_X As Double

            ' Looks for the first slice tagged with this wall index. If there is none, the routine
            ' returns 0.
            i = S.Slices.GetUpperBound(0)

            i1 = 0

            While i1 <= i
                If S.Slices(i1).WallIndex = Windex Then
                    CanDoWallEquilibium = True
                    Exit While
                End If
                i1 = i1 + 1
            End While

            If CanDoWallEquilibium Then
                ' Active top and bottom elevations of this wall at stage MyN.
                Dim WTOEl As Double = DS.Staging(Windex).S(MyN).WallTopActive
                Dim WBotEl As Double = DS.Staging(Windex).S(MyN).WallBottomActive

                ' The slice's Zs1 is compared with wall elevations, so it is used as the elevation
                ' where the slip meets the wall. Only values within [bottom, top] go on.
                WallR_X = S.Slices(i1).Zs1
                If WallR_X > WTOEl Then
                ElseIf WallR_X < WBotEl Then
                Else
                    ' Maps that elevation to a wall result node. A negative result means nothing
                    ' is added.
                    SliceN = Find_iAtEL(MyW, WallR_X)
                    If SliceN >= 0 Then

                        ' DR_SIde = 1 takes the left ultimate shear. Any other value, including 0
                        ' and -1, takes the right.
                        If DR_SIde = 1 Then
                            R_Ywall = MyW.RES.VultL(SliceN, MyN)
                        Else
                            R_Ywall = MyW.RES.VultR(SliceN, MyN)
                        End If

                        Dim DesrelUltHOriz_Str As Double
                        ' This variable is reused: first it holds the lowest restraint elevation,
                        ' starting from the top node EL(0), and later a wall shear force.
                        Dim DesrelUltHOriz_Str_Zmin As Double = MyW.RES.EL(0)

                        ' With UseWallShear, the shear capacity is kept, scaled only when
                        ' UseWallVult is on. Without it, UseResultF makes the computed transfer
                        ' force replace the capacity cap further down.
                        If SL.UseWallShear Then
                            DesrelUltHOriz_Str = 1.0
                            If SL.UseWallVult Then
                                Dim MyWall As Wall = DS.GetWallSection(Windex, P3)
                                DesrelUltHOriz_Str = FS_WallCapacity_Used(MyWall, DS, MyN, tempUserCodeT) 'SOIL RESISTANCE
                            End If
                        Else
                            DesrelUltHOriz_Str = 1.0 'Mobilize only SOIL RESISTANCE  on Slip Surface,but include Wall
                            'Shear AS an Unknown
                            UseResultF = True
                        End If
                        R_Ywall *= DesrelUltHOriz_Str
                        ' Reused from here on to mean that an active support attached to this wall
                        ' restrains it.
                        CanDoWallEquilibium = False
                        '
                        'DETERMINE OBSTRUCTION TO WALL ROTATION BY OTHER SUPPORTS

                        If DS.Supports.Count > 0 Then
                            ' With no right wall, supports match on WallIndex only. With a right
                            ' wall, either end index can match. In both cases the lowest Z is
                            ' kept.
                            If DS.UseRightWall = False Then
                                For p As Integer = 0 To DS.Supports.Count - 1
                                    If DS.Supports(p).WallIndex = Windex Then
                                        If DS.Supports(p).IsActive(MyN) Then
                                            DesrelUltHOriz_Str_Zmin = Math.Min(DS.Supports(p).Z, DesrelUltHOriz_Str_Zmin)
                                            CanDoWallEquilibium = True
                                        End If
                                    End If
                                Next
                            Else
                                For p As Integer = 0 To DS.Supports.Count - 1
                                    If DS.Supports(p).WallIndex = Windex Or DS.Supports(p).WallIndexEnd = Windex Then
                                        If DS.Supports(p).IsActive(MyN) Then
                                            DesrelUltHOriz_Str_Zmin = Math.Min(DS.Supports(p).Z, DesrelUltHOriz_Str_Zmin)
                                            CanDoWallEquilibium = True
                                        End If
                                    End If
                                Next
                            End If

                        End If

                        ' If a restraining support exists and the slip node is at or above the
                        ' lowest support, or ForceUltimateWallShear is set, the full shear
                        ' capacity is used. Otherwise the force is built from the wall pressures
                        ' down to the transfer depth.
                        If CanDoWallEquilibium AndAlso MyW.RES.EL(SliceN) >= DesrelUltHOriz_Str_Zmin Then
                            DesrelUltHOriz_Str_Zmin = R_Ywall
                        Else
                            If SL.ForceUltimateWallShear Then
                                DesrelUltHOriz_Str_Zmin = R_Ywall
                            Else

                                DesrelUltHOriz_Str_Zmin = 0.0
                                ' VB array bounds are inclusive, so these hold the nodes 0..Nd.
                                Dim FWall(MyW.Nd) As Double
                                Dim FwaterOnWall(MyW.Nd) As Double
                                Dim WallTransferDepth As Double  'AT EL OF GREATEST WATER SHEAR FORCE
                                Dim iWallTransfer As Integer = MyW.Nd
                                ' When springs are calculated for stage MyN, integration runs to
                                ' the last node Nd. Otherwise it stops at the node of the depth
                                ' that WallTranferLength returns.
                                If DS.UseSprings And DS.Staging(0).S(MyN).SpringIsCalculated Then
                                    iWallTransfer = MyW.Nd
                                Else
                                    WallTransferDepth = WallTranferLength(MyN, DS, Windex, WallR_X, MyB, MySoils,
                                                                        tempUserCodeT, UseSlopeCodeB, MyScratch,
                                                                        OptRecordScratch, WallSections, P3)

                                    iWallTransfer = Find_iAtEL(MyW, WallTransferDepth)
                                End If

                                If DS.UseSprings And DS.Staging(0).S(MyN).SpringIsCalculated Then
                                    Dim MultForSprings As Double = 1.0
                                    ' In the spring case the pressures are scaled by the toe's
                                    ' mobilized FS for this stage.
                                    MultForSprings = DS.Staging(Windex).S(MyN).ToeFS_Mob

                                    ' Fills FWall and FwaterOnWall for nodes SliceN through
                                    ' iWallTransfer. If iWallTransfer is below SliceN, no node is
                                    ' filled and the force stays 0.
                                    For i = SliceN To iWallTransfer
                                        Place_TotalWAtIwithFSres(MyN, MyW, i, FWall(i),
                                                            FwaterOnWall(i), MyW.RES.EL(MyW.RES.iExc(MyN)),
                                                            DR_SIde, WaterFDR, WaterFRES, UseNetWaterForceMethodB,
                                                            MultForSprings)
                                    Next
                                Else
                                    For i = SliceN To iWallTransfer
                                        Place_TotalWAtI(MyN, MyW, i, FWall(i),
                                                            FwaterOnWall(i), MyW.RES.EL(MyW.RES.iExc(MyN)),
                                                            DR_SIde, WaterFDR, WaterFRES, UseNetWaterForceMethodB)
                                    Next
                                End If


                                ' Trapezoid sum over each step: the water value at node i and the
                                ' wall value at node i+1, averaged and multiplied by the elevation
                                ' drop. Example: 10 and 14 over EL 5→4 add 12.
                                For i = SliceN To iWallTransfer - 1
                                    DesrelUltHOriz_Str_Zmin = DesrelUltHOriz_Str_Zmin + (0.5 * (FwaterOnWall(i) +
                                                          FWall(i + 1)) *
                                        (MyW.RES.EL(i) - MyW.RES.EL(i + 1)))
                                Next
                                DesrelUltHOriz_Str_Zmin = DesrelUltHOriz_Str_Zmin
                                ' Both branches take Abs, so the built force is never negative.
                                If DR_SIde <= 0 Then
                                    DesrelUltHOriz_Str_Zmin = Math.Abs(DesrelUltHOriz_Str_Zmin)
                                Else
                                    DesrelUltHOriz_Str_Zmin = Math.Abs(DesrelUltHOriz_Str_Zmin)
                                End If


                            End If
                        End If

                        '**************************************
                        'MOBILIZED
                        '***************************************
                        'MOMENT AT T c
                        If UseResultF = False Then
                            R_Ywall = Math.Min(R_Ywall, DesrelUltHOriz_Str_Zmin)
                            R_Ywall /= MyW.S
                        Else 'mobilize mobile shear
                            ' Here the built force alone sets the shear, per unit of spacing.
                            R_Ywall = DesrelUltHOriz_Str_Zmin / MyW.S
                        End If

                        ' Moment = force × height of SLP above the slip-wall intersection. For
                        ' example 25 × (20 − 12) = 200.
                        Ans = R_Ywall * (SLP.Y - WallR_X)
                        'WALL FORCE STORED FOR DISPLAY

                        FXresistWall = R_Ywall
                    End If
                End If


            End If

            Return Ans


        End Function

        ''' <summary>
        ''' Gives the factor applied to the wall's ultimate shear. It starts at 1, the stage FS
        ''' replaces it if set, and the user-code F_Wall replaces that if set, so the user code
        ''' wins. In this routine only an unreinforced concrete wall with steel code 0 changes the
        ''' factor after that.
        ''' </summary>
        Function FS_WallCapacity_Used(ByRef MyW As Wall,
                                  ByRef DS As DesignSection,
                                  ByRef MyN As Integer,
                                  ByRef tempUserCodeT As General_SoilCode) As Double

            Dim iStage As Integer = MyN

            FS_WallCapacity_Used = 1.0

            FS_WallCapacity_Used = 1.0

            ' Stage settings are read from Staging(0) for every wall, whatever MyW is.
            If DS.Staging(0).S(iStage).UseWallFS Then
                FS_WallCapacity_Used = DS.Staging(0).S(iStage).FS_STR_Wall
            End If

            If tempUserCodeT.S(0).UseWallFS Then
                FS_WallCapacity_Used = tempUserCodeT.S(0).F_Wall
            End If

            ' Concrete walls under a code with UseCaver, or steel walls under a code with
            ' UsesSteelWorld, keep the factor from the settings above.
            If WallUsesRConcrete(MyW, False, Nothing, DS.ProjectInfo, 0) Then
                If ConcreteCodes(DS.ConcCodeIndex).UseCaver = True Then
                    Exit Function
                End If
            Else
                Dim SW As New MOD_SteelWorld.SteelWorld
                If SW.WallUsesSteel(MyW, Nothing, Nothing) Then
                    If SteelCodes(DS.MySteelCode).UsesSteelWorld = True Then
                        Exit Function
                    End If
                End If
            End If

            ' The WallType cases below assign FS_WallCapacity_Used only in the
            ' unreinforced-concrete branch. The steel branches and types 5, 6 and 7 leave it as
            ' set above.
            Select Case MyW.WallType
                Case 0, 2, 3 'concrete wall
                    If MyW.UseReinforcement = False Then
                        Select Case DS.MySteelCode
                            Case 1, 2, 3, 4, 5
                            Case 0
                                ' Ratio of code 1's Rv to the current code's Rv. Because
                                ' MySteelCode is 0 here, that is SteelCodes(1).Rv /
                                ' SteelCodes(0).Rv.
                                FS_WallCapacity_Used = SteelCodes(1).Rv / SteelCodes(DS.MySteelCode).Rv
                        End Select
                        Exit Function
                    ElseIf MyW.UsePlainConcrete Then
                        Exit Function
                    Else

                    End If
                Case 1
                    'STEEEL WALL
                    Select Case DS.MySteelCode
                        Case 1, 2, 3, 4, 5
                        Case 0
                            Dim F1 As Double = SteelCodes(1).Rv / SteelCodes(DS.MySteelCode).Rv
                    End Select

                Case 5
                    Select Case DS.MySteelCode
                        Case 0
                        Case 1, 2, 3, 4, 5
                            Exit Function
                        Case Else
                            Exit Function
                    End Select
                    Dim F1 As Double = SteelCodes(1).Rv / SteelCodes(DS.MySteelCode).Rv
                Case 6


                Case 7


            End Select
        End Function

        ''' <summary>
        ''' RETURNs F vertical resist
        ''' </summary>
        ''' <remarks>cURRENTLY ADDS AXIAL ONLY FOR WALLS AT 1 FACE ONLY NOT BOTH</remarks>
        Function FZ_resist_Wall(ByRef MyN As Integer,
                                ByRef S As SlidingSurface,
                                ByRef MyW As WallResults,
                                ByRef DS As DesignSection,
                                ByRef Windex As Integer,
                                ByRef tempUserCodeT As General_SoilCode,
                                ByRef iSlice As Integer) As Double

            ' Set to -1 first, so the caller sees -1 when the wall is inactive or no slice is
            ' tagged with Windex. Otherwise it gets the tagged slice index.
            iSlice = -1
            If DS.BaseWallIsActive(Windex, MyN) = False Then Return 0.0

            Dim Ans As Double = 0.0
            Dim i As Integer
            Dim i1 As Integer
            Dim CanDoWallEquilibium As Boolean = False
            i = S.Slices.GetUpperBound(0)
            i1 = 0

            ' The first slice tagged with the wall index becomes iSlice. It does not matter
            ' whether its elevation later falls within the wall.
            While i1 <= i
                If S.Slices(i1).WallIndex = Windex Then
                    iSlice = i1
                    CanDoWallEquilibium = True
                    Exit While
                End If
                i1 = i1 + 1
            End While

            If CanDoWallEquilibium Then
                Dim WTOEl As Double
                Dim WBotEl As Double
                ' Only wall indices 0 and 1 load elevations. For other indices both stay 0, so
                ' only a slip elevation of exactly 0 passes the range test.
                Select Case Windex
                    Case 0

                        WTOEl = DS.Staging(0).S(MyN).WallTopActive
                        WBotEl = DS.Staging(0).S(MyN).WallBottomActive
                    Case 1

                        WTOEl = DS.Staging(1).S(MyN).WallTopActive
                        WBotEl = DS.Staging(1).S(MyN).WallBottomActive
                End Select

                Dim SliceN As Integer

                Dim WallRes_X As Double = S.Slices(i1).Zs1
                If WallRes_X > WTOEl Then
                ElseIf WallRes_X < WBotEl Then
                Else
                    SliceN = Find_iAtEL(MyW, WallRes_X)
                    If SliceN >= 0 Then
                        ' Geotechnical tension capacity at the matched node for this stage, per
                        ' unit of wall spacing.
                        Ans = MyW.PaxialCapTensionGEO(SliceN, MyN) / MyW.S
                    End If
                End If
            End If
            Return Ans
        End Function


        ''' <summary>
        ''' For each active wall, splits FZ_resist_Wall's vertical force in two halves and adds one
        ''' to the slice before the wall slice and one to the slice after it. The wall slice itself
        ''' gets nothing. Example: 40 adds 20 to each neighbour. A wall slice that is first, last or
        ''' -1 adds nothing, since it needs a slice on both sides. Because the forces are added with
        ''' +=, calling this twice on the same surface doubles them.
        ''' </summary>
        Sub PlaceWallFZcomponentsOnSlices(ByRef MyN As Integer,
                                          ByRef S As SlidingSurface,
                                          ByRef DS As DesignSection,
                                          ByRef tempUserCodeT As General_SoilCode)

            Dim atempFact As Double
            Dim SliceN As Integer

            For w As Integer = 0 To DS.GetNumberOfWalls
                If DS.BaseWallIsActive(w, MyN) Then
                    SliceN = -1
                    atempFact = FZ_resist_Wall(MyN, S, DS.Staging(w).Wres, DS, w, tempUserCodeT, SliceN)
                    If SliceN > 0 And SliceN < S.Slices.GetUpperBound(0) Then
                        S.Slices(SliceN - 1).FsupY += (atempFact / 2.0)
                        S.Slices(SliceN + 1).FsupY += (atempFact / 2.0)
                    End If

                End If
            Next


        End Sub


        ''' <returns>sum of moments</returns>
        Function Mresist_SoilNailFacigns(ByRef DS As DesignSection,
                                         ByRef MyN As Integer,
                                         ByRef SLP As SlopePoint, ByRef tempUserCode As General_SoilCode) As Double


            ' No facings means 0, without reaching the division below.
            If DS.SoilNailFacings.Count = 0 Then Return 0.0
            Dim sum As Double
            ' An exception from any facing ends the loop. Only the moments already summed are
            ' kept, and the error is not passed on.
            Try
                For i As Integer = 0 To DS.SoilNailFacings.Count - 1
                    sum += DS.SoilNailFacings(i).Mbishop_ResShear(Me, MyN, SLP)
                Next

            Catch ex As Exception

            End Try

            ' Divides by the user code's resistance factor. For example a sum of 300 with F_RES
            ' 1.5 gives 200. An F_RES of 0 gives an infinite or NaN result.
            sum /= tempUserCode.S(0).F_RES
            Return sum
        End Function


        ''' <summary>
        ''' Convenience overload that makes a black slice pen two units wide and a black shear pen
        ''' at default width. It hands both to the full overload and disposes them once that call
        ''' returns.
        ''' </summary>
        Public Sub Draw_SlipSlices(ByRef g As System.Drawing.Graphics,
                                           ByRef S As SlidingSurface,
                                           ByRef MyG As GraphSetting,
                                           ByVal Xo As Double,
                                           ByVal Yo As Double,
                                           ByRef DrawArrowsB As Boolean,
                                           ByRef ShowNormalB As Boolean,
                                           ByRef ShowWaterB As Boolean,
                                           ByRef ShowShearB As Boolean,
                                           ByRef ShowOnlySelectedB As Boolean,
                                           ByRef ShowValB As Boolean)
            Dim rPen As New System.Drawing.Pen(Drawing.Color.Black)
            Dim ShearPen As New System.Drawing.Pen(Drawing.Color.Black)
            rPen.Width = 2
            Draw_SlipSlices(g, S, MyG, Xo, Yo, DrawArrowsB, ShowNormalB, ShowWaterB, ShowShearB, ShowOnlySelectedB, ShowValB,
                            rPen, ShearPen)
            rPen.Dispose()
            ShearPen.Dispose()
        End Sub


    End Class


End Module
