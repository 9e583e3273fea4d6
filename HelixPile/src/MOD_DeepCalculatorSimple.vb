' Sets stage-dependent resistance values on the spring entries of a WallResults object and sends
' strip surcharges on to the per-surcharge routine Calculate_StripSurcharge. Resist_Ko scales the
' So value of each active entry on one side. Resist_KoKp places each active entry between its So
' and Sp values. For footings, CalculateStripSurchargesOnFootingSideWalls chooses, for each
' side-wall result, the surcharges lying on the side its axis faces and passes that list to the
' list overload of Calculate_StripSurcharges. The other overload forwards every surcharge of the
' design section with a wall index and wall instance. All arrays are indexed by the stage number
' MyN.
Option Strict Off
Option Explicit On
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_StripSurcharges
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODsoils
Imports HelixPile.MOD_ScratchWriter
Imports MathNet.Numerics.LinearAlgebra
Imports HelixPile.MOD_OpenGL_Vector3
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Fills R(MyN) for every entry 0 to Nd on one side: MySide -1 uses SpLI and SpLJ, and 1
        ''' uses SpRI and SpRJ. Any other MySide value leaves R unchanged. Both spring arrays must
        ''' have at least Nd+1 entries.
        ''' </summary>
        Public Shared Sub Resist_Ko(ByVal MyN As Integer,
                                    ByRef MyW As MOD_WallResults.WallResults,
                                    ByVal MyMult As Double,
                                    ByVal MySide As Integer)


            Dim I As Integer
            If MySide = -1 Then
                For I = 0 To MyW.Nd()
                    ' With a Boolean IsActive, -True becomes 1 and -False becomes 0, so inactive
                    ' entries get R = 0. For example, So = 12, MyMult = 1.5 and active gives R =
                    ' 18. Abs keeps R non-negative even when So or MyMult is negative.
                    MyW.SpLI(I).R(MyN) = System.Math.Abs(MyW.SpLI(I).So(MyN) * CDbl(-MyW.SpLI(I).IsActive(MyN)) * MyMult)
                    MyW.SpLJ(I).R(MyN) = System.Math.Abs(MyW.SpLJ(I).So(MyN) * CDbl(-MyW.SpLJ(I).IsActive(MyN)) * MyMult)
                Next
                ' This runs after the loop, so it overwrites the value the loop just wrote at
                ' index Nd. The last SpLJ entry always ends with zero resistance.
                MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
            End If


            If MySide = 1 Then
                For I = 0 To MyW.Nd()
                    ' Mirrors the left-side loop for the right-side arrays, with the same active
                    ' factor and the same Abs.
                    MyW.SpRI(I).R(MyN) = System.Math.Abs(MyW.SpRI(I).So(MyN) * CDbl(-MyW.SpRI(I).IsActive(MyN)) * MyMult)
                    MyW.SpRJ(I).R(MyN) = System.Math.Abs(MyW.SpRJ(I).So(MyN) * CDbl(-MyW.SpRJ(I).IsActive(MyN)) * MyMult)
                Next
                MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
            End If

        End Sub

        ''' <summary>
        ''' Like Resist_Ko, but R is interpolated linearly from So toward Sp by RAT_KpKo and no
        ''' multiplier is applied. A ratio of 0 gives So, a ratio of 1 gives Sp, and values outside
        ''' 0 to 1 extrapolate. RAT_KpKo is passed ByRef but is only read here.
        ''' </summary>
        Public Shared Sub Resist_KoKp(ByVal MyN As Integer,
                                       ByRef MyW As MOD_WallResults.WallResults,
                                      ByVal MySide As Integer,
                                      ByRef RAT_KpKo As Double)

            Dim A As Integer


            If MySide = -1 Then
                For A = 0 To MyW.Nd()
                    ' Example: So = 10, Sp = 40, RAT_KpKo = 0.25 gives 10 + 0.25 × 30 = 17.5.
                    ' Inactive entries get 0, and Abs removes the sign.
                    MyW.SpLI(A).R(MyN) = System.Math.Abs((MyW.SpLI(A).So(MyN) + RAT_KpKo * (MyW.SpLI(A).Sp(MyN) - MyW.SpLI(A).So(MyN))) * CDbl(-MyW.SpLI(A).IsActive(MyN)))
                    MyW.SpLJ(A).R(MyN) = Math.Abs((MyW.SpLJ(A).So(MyN) + RAT_KpKo * (MyW.SpLJ(A).Sp(MyN) - MyW.SpLJ(A).So(MyN))) * CDbl(-MyW.SpLJ(A).IsActive(MyN)))

                Next
                ' The last SpLJ entry is forced to zero after the loop, the same as in Resist_Ko.
                MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#

            End If

            If MySide = 1 Then
                For A = 0 To MyW.Nd()
                    MyW.SpRI(A).R(MyN) = Math.Abs((MyW.SpRI(A).So(MyN) + RAT_KpKo * (MyW.SpRI(A).Sp(MyN) - MyW.SpRI(A).So(MyN))) * CDbl(-MyW.SpRI(A).IsActive(MyN)))
                    MyW.SpRJ(A).R(MyN) = System.Math.Abs((MyW.SpRJ(A).So(MyN) + RAT_KpKo * (MyW.SpRJ(A).Sp(MyN) - MyW.SpRJ(A).So(MyN))) * CDbl(-MyW.SpRJ(A).IsActive(MyN)))
                Next
                ' Right-side counterpart of the final zeroing above.
                MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
            End If
        End Sub
#Region "NEW STRIP SURCHARGES 08/2023"

        ''' <summary>
        ''' Does nothing unless the footing is active at stage MyN and the design section has
        ''' surcharges. Each side wall's results receive only the surcharges on their facing side.
        ''' Field surcharges are ignored, XML and scratch output are off, and the rigidity equations
        ''' are off.
        ''' </summary>
        Public Shared Sub CalculateStripSurchargesOnFootingSideWalls(ByRef MyN As Integer,
                           ByRef F As Footing,
                                                        ByRef DS As DesignSection,
                                                        ByRef MySoils As List(Of Soil),
                                                        ByRef P3 As Project3D_Deep, ByRef UserSoilCase1 As Integer,
                                                        ByRef TempUserCode As General_SoilCode, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double)

            '09/2023
            '---NEW STRIP SURCHARGES.

            Dim EchoString As String = Nothing
            If F.IsActive(MyN) = True Then
                If DS.Surcharges.Count = 0 Then Exit Sub

                Dim X() As Double = Nothing, Y() As Double = Nothing
                F.GenerateCoordinatePath(X, Y)
                Dim aMAX As Integer = X.GetUpperBound(0)
                ' Grows X and Y by one slot and copies the first vertex into it, so the coordinate
                ' path ends where it starts.
                ReDim Preserve X(aMAX + 1), Y(aMAX + 1)

                X(aMAX + 1) = X(0)
                Y(aMAX + 1) = Y(0)

                ' The X component of the footing's driving direction at this stage is converted to
                ' an integer and passed on as DR_Side for every surcharge on every side wall.
                Dim J0 As Integer = CInt(GetFootingDrivingDirectionsXY(F, MyN).X)

                For Each PW As PerimeterWall In F.SideWalls

                    Dim xAxisRad As Double
                    ' The axis angle comes from the wall's first result when one exists. Otherwise
                    ' it is the N1-to-N2 angle turned back by a quarter turn.
                    If PW.RES.Count > 0 Then
                        xAxisRad = PW.RES(0).RES.xAxisRAD
                    Else
                        xAxisRad = Mod_Math.FindAnglefromX(PW.N1, PW.N2)
                        xAxisRad += -Math.PI / 2
                    End If

                    '09/2023
                    '---NEW STRIP SURCHARGES.
                    For Each W As WallResults In PW.RES
                        Dim L As New List(Of Surcharge)
                        ' Walls whose axis cosine is below 0.25 in magnitude are skipped. Since
                        ' the angle is fixed per wall, each of that wall's results is skipped too.
                        ' For example, an axis at 80 degrees has a cosine of about 0.17, so it is
                        ' skipped, while 60 degrees gives 0.5 and is kept.
                        If Math.Abs(Math.Cos(xAxisRad)) < 1 / 4 Then
                            'is nearly horizontal side wall
                            Continue For
                        Else
                            ' A positive cosine (for example axis 0, cosine 1) keeps active
                            ' surcharges whose X1 lies left of the wall result's x. A negative
                            ' cosine (for example axis π) keeps those whose X2 lies to its right.
                            ' A surcharge that spans W.x can qualify on either side.
                            If Math.Cos(xAxisRad) > 0 Then
                                For Each sur As Surcharge In DS.Surcharges
                                    If sur.IsActive(MyN) = True AndAlso sur.X1 < W.x Then
                                        L.Add(sur)
                                    End If
                                Next
                            Else
                                For Each sur As Surcharge In DS.Surcharges
                                    If sur.IsActive(MyN) = True AndAlso sur.X2 > W.x Then
                                        L.Add(sur)
                                    End If
                                Next
                            End If
                        End If

                        ' Results with no qualifying surcharge are skipped before the boring
                        ' lookup and the calculation.
                        If L.Count <= 0 Then Continue For
                        Dim TempMyXML As New MyXML_Result
                        ' The boring is taken at the wall result's x for this stage. A new
                        ' MyXML_Result is created for each result, so nothing recorded in it is
                        ' kept after the call.
                        Dim B As Boring = DS.BoringAtX(W.x, MyN, MySoils)
                        ' Flags passed here: AddFieldSurchargesAsVertical False,
                        ' IgnoreFieldSurcharges True, UseRigidityEquations False, OptRecordXML
                        ' False, and no ScratchWriter.
                        Calculate_StripSurcharges(MyN, W, DS.Stages(MyN), DS, TempUserCode, UserSoilCase1, EchoString, J0, UseStandardFactorB, StandardFactor, False, True, False, False, TempMyXML, DS.OptUseDistributionSurchargeApproachLEM, B, MySoils, Nothing, P3, L)

                    Next
                Next
            End If


        End Sub


        ''' <summary>
        ''' Calculates the pressures of the given strip surcharges on the wall
        ''' </summary>
        Public Shared Sub Calculate_StripSurcharges(ByVal MyN As Integer,
                                                    ByRef MyW As WallResults,
                                                    ByRef MyST As MOD_StageClass.Stage,
                                                    ByRef DS As DesignSection,
                                                    ByRef TempUserCode As General_SoilCode,
                                                    ByRef SoilCase1 As Integer,
                                                    ByRef EchoString As String, ByRef DR_Side As Integer,
                                                    ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                                    ByVal AddFieldSurchargesAsVerticalToWallB As Boolean,
                                                    ByVal IgnoreFieldSurcargesB As Boolean,
                                                    ByRef UseRigidityEquationsB As Boolean,
                                                    ByRef OptRecordXML As Boolean,
                                                    ByRef MyXML As MyXML_Result,
                                                    ByRef OptUseDistributionApproach As Integer,
                                                    ByRef MyB As Boring,
                                                    ByRef MySoils As List(Of Soil),
                                                    ByRef MyScratch As ScratchWriter,
                                                    ByRef P3 As Project3D_Deep,
                                                    ByRef L As List(Of Surcharge))

            '---NEW STRIP SURCHARGES.

            If L.Count = 0 Then Exit Sub
            Dim Confined_El As Double = Math.Max(CType(MyST.mElasticLoads, Double), 0.0#)


            ' The callee gets a local copy of the rigidity flag, so anything it writes to that
            ' argument never reaches the caller's UseRigidityEquationsB.
            Dim TempOptUseRigidityEquationsB As Boolean = UseRigidityEquationsB

            Dim J As Integer

            ' Each surcharge in L is computed one at a time, in list order. Its position J in L,
            ' not its position in DS.Surcharges, is passed as the surcharge index.
            For J = 0 To L.Count - 1

                Calculate_StripSurcharge(MyN, MyW, MyST, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, AddFieldSurchargesAsVerticalToWallB, IgnoreFieldSurcargesB, TempOptUseRigidityEquationsB, OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, L(J), J, MyST.mElasticLoads, MyScratch, P3)

            Next

        End Sub
        ''' <summary>
        ''' Overload used for a specific wall index and wall instance. It does not filter by
        ''' IsActive or by position and hands every surcharge of the design section to
        ''' Calculate_StripSurcharge. It exits early when the section has none.
        ''' </summary>
        Public Shared Sub Calculate_StripSurcharges(ByVal MyN As Integer,
                                                    ByRef MyW As WallResults,
                                                    ByRef MyST As MOD_StageClass.Stage,
                                                    ByVal Windex As Integer,
                                                    ByRef DS As DesignSection,
                                                    ByRef TempUserCode As General_SoilCode,
                                                    ByRef SoilCase1 As Integer,
                                                    ByRef EchoString As String,
                                                    ByRef DR_Side As Integer,
                                                    ByRef UseStandardFactorB As Boolean,
                                                    ByRef StandardFactor As Double,
                                                    ByVal AddFieldSurchargesAsVerticalToWallB As Boolean,
                                                    ByVal IgnoreFieldSurcargesB As Boolean,
                                                    ByRef UseRigidityEquationsB As Boolean,
                                                    ByRef OptRecordXML As Boolean,
                                                    ByRef MyXml As MyXML_Result,
                                                    ByRef OptUseDistributionApproach As Integer,
                                                    ByRef MyB As Boring,
                                                    ByRef MySoils As List(Of Soil),
                                                    ByRef MyWinst As WallInstance,
                                                    ByRef MyScratch As ScratchWriter,
                                                    ByRef P3 As Project3D_Deep)




            'Calculates the strip surcharge that act on the DesignSection (not on a surchargewall).

            '--- NEW STRIP SURCHARGES.
            If DS.Surcharges.Count = 0 Then Exit Sub
            Dim Confined_El As Double = Math.Max(CType(MyST.mElasticLoads, Double), 0.0#)


            Dim TempOptUseRigidityEquationsB As Boolean = UseRigidityEquationsB

            Dim J As Integer

            ' Here J is the surcharge's position in DS.Surcharges, and it is passed with Windex
            ' and MyWinst for each call. As in the list overload, stage elastic loads go straight
            ' from MyST.mElasticLoads.
            For J = 0 To DS.Surcharges.Count - 1

                Calculate_StripSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, AddFieldSurchargesAsVerticalToWallB, IgnoreFieldSurcargesB, TempOptUseRigidityEquationsB, OptRecordXML, MyXml, OptUseDistributionApproach, MyB, MySoils, MyWinst, DS.Surcharges(J), J, MyST.mElasticLoads, MyScratch, P3)


            Next

        End Sub
#End Region

    End Class
End Module
