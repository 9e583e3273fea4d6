Option Strict Off
Option Explicit On

Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StripSurcharges
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_LineLoads
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_SoilSpringDeepEX
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_Walls
Imports HelixPile.Mod_Math
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

Partial Module MOD_DeepCalculator

    Partial Class DeepCalculatorSimple


        Public Shared Sub Calculate_WallSurcharges(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MySt As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyScratch As ScratchWriter)
            ' With no surcharges, QpresI and QpresJ are left untouched.
            If DS.Surcharges.Count = 0 Then Exit Sub
            Dim i As Integer
            Dim MyM As Double
            Dim MyLF As Double = 1.0#

            Dim indexL As Integer
            Dim indexR As Integer
            Dim c1 As Integer
            Dim c2 As Integer
            Dim tempINT As Integer
            Dim Such As String
            Dim T2 As String = vbTab & vbTab
            For i = 0 To DS.Surcharges.Count - 1
                MyLF = 1.0#

                'Then Calculate the surcharge effect on the wall "INSERTION of pointloads inside the systemerror"
                If DS.Surcharges(i).IsOnWall = True And DS.Surcharges(i).IsActive(MyN) Then
                    ' Only surcharges placed on this wall and active in stage MyN are applied
                    ' here.
                    If DS.Surcharges(i).WallIndex = Windex Then
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText(" ")
                            MyXML.Add_SimpleText("Examine  surcharge " & i & ": " & DS.Surcharges(i).Name & " applied directly on wall" & DS.Staging(Windex).MyWall.Name)
                            MyXML.Add_SimpleEqual("X", "1", System.Math.Round(DS.Surcharges(i).X(0), 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("X", "2", System.Math.Round(DS.Surcharges(i).X(1), 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("El.", "1", System.Math.Round(DS.Surcharges(i).Z(0, MyN), 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("El.", "2", System.Math.Round(DS.Surcharges(i).Z(1, MyN), 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("q", "x.1", System.Math.Round(DS.Surcharges(i).Qx(0, MyN), 3), DS.ProjectInfo.UnitS & " (unfactored horizontal surcharge on 1st point)")
                            MyXML.Add_SimpleEqual("q", "x.2", System.Math.Round(DS.Surcharges(i).Qx(1, MyN), 3), DS.ProjectInfo.UnitL & " (unfactored horizontal surcharge on 2nd point)")

                        End If

                        ' Such is cleared so that each surcharge's load-factor text is appended to
                        ' EchoString only once.
                        Such = ""
                        MyLF = LoadFactor_StripSurcharge(MyN, DS.Surcharges(i), i, DS, MySt, TempUserCode, SoilCase1, Such, DR_Side, UseStandardFactorB, StandardFactor, T2, OptRecordXML, MyXML)
                        EchoString = EchoString & Such
                        'CALCULATE FOR ELEVATION of surcharge to check intervals
                        indexL = Find_iAtEL(MyW, DS.Surcharges(i).Z(0, MyN))
                        indexR = Find_iAtEL(MyW, DS.Surcharges(i).Z(1, MyN))
                        If IsNothing(MyScratch) = False Then MyScratch.WriteMSG(T2 & Such)
                        If IsNothing(MyScratch) = False Then MyScratch.WriteMSG(T2 & "Load Factor: LF= " & MyLF)
                        ' Factored values are recorded only when the factor differs from 1.
                        If MyLF <> 1.0# Then
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleEqual("q", "u.x.1", System.Math.Round(DS.Surcharges(i).Qx(0, MyN) * MyLF, 3), DS.ProjectInfo.UnitS & " (factored horizontal surcharge on 1st point)")
                                MyXML.Add_SimpleEqual("q", "u.x.2", System.Math.Round(DS.Surcharges(i).Qx(1, MyN) * MyLF, 3), DS.ProjectInfo.UnitL & " (factored horizontal surcharge on 2nd point)")

                            End If
                        End If
                        If indexL = -1 Or indexR = -1 Then Continue For
                        ' c1 is the point with the higher or equal elevation, and c2 is the other
                        ' one.
                        If DS.Surcharges(i).Z(0, MyN) >= DS.Surcharges(i).Z(1, MyN) Then
                            c1 = 0
                            c2 = 1
                        Else
                            c1 = 1
                            c2 = 0
                        End If
                        ' If both points fall on the same node, the span would be zero and the
                        ' slope below would divide by zero. Moving indexR one node on makes the
                        ' load cover at least one element, and the swap keeps indexL as the
                        ' smaller index for the loop.
                        If indexL = indexR Then indexR = indexL + 1
                        If indexL > indexR Then tempINT = indexL : indexL = indexR : indexR = tempINT
                        ' Slope of the linear pressure per unit elevation. Example: Qx(c1)=10,
                        ' Qx(c2)=20, EL(indexL)=0 and EL(indexR)=-4 give MyM=2.5, and a node at
                        ' EL=-2 then receives 10+2.5*2=15 before the load factor.
                        MyM = (DS.Surcharges(i).Qx(c2, MyN) - DS.Surcharges(i).Qx(c1, MyN)) / (MyW.RES.EL(indexL) - MyW.RES.EL(indexR))
                        If IsNothing(MyScratch) = False Then MyScratch.WriteMSG(T2 & "Pressure slope for load " & tempINT & ": Mq" & tempINT & "= " & MyM & vbCrLf)
                        For tempINT = indexL To indexR
                            ' This gives Qx(c1) at indexL and Qx(c2) at indexR, so the pressure
                            ' varies linearly between the two points. The results are added to
                            ' QpresI and QpresJ, which must already hold earlier loads or zeros.
                            MyW.QpresI(tempINT, MyN) = MyW.QpresI(tempINT, MyN) + MyLF * (DS.Surcharges(i).Qx(c1, MyN) + MyM * (MyW.RES.EL(indexL) - MyW.RES.EL(tempINT)))
                            MyW.QpresJ(tempINT, MyN) = MyW.QpresJ(tempINT, MyN) + MyLF * (DS.Surcharges(i).Qx(c1, MyN) + MyM * (MyW.RES.EL(indexL) - MyW.RES.EL(tempINT)))
                        Next
                        ' After the loop, this surcharge's contribution is taken back out of
                        ' QpresI at indexL and QpresJ at indexR. Its net effect there is zero, so
                        ' the load acts only on the elements between the two nodes.
                        MyW.QpresI(indexL, MyN) = MyW.QpresI(indexL, MyN) - DS.Surcharges(i).Qx(c1, MyN) * MyLF
                        MyW.QpresJ(indexR, MyN) = MyW.QpresJ(indexR, MyN) - DS.Surcharges(i).Qx(c2, MyN) * MyLF
                    End If

                End If
            Next

        End Sub
        Public Shared Sub Surcharge_WallIndexes(ByRef S As List(Of Surcharge), ByRef DS As DesignSection, UseRwall As Boolean)
            If S.Count = 0 Then Exit Sub
            Dim i As Integer
            Dim NW As Integer = DS.GetNumberOfWalls
            ' Any exception ends the assignment without an error, and surcharges not yet reached
            ' keep their previous values.
            Try
                If NW = 0 Then 'no walls exist:
                    For i = 0 To S.Count - 1
                        ' With no walls, every surcharge goes to wall 0.
                        S(i).WallIndex = 0
                        S(i).WallIndexList = New List(Of Integer)
                        S(i).WallIndexList.Add(0)
                    Next
                ElseIf NW > 0 Then

                    For i = 0 To S.Count - 1
                        ' On-wall surcharges keep their existing index and list.
                        If Not S(i).IsOnWall Then
                            S(i).WallIndexList = New List(Of Integer)
                            Dim tempListL As List(Of Integer) = DS.ListOfWallsAtX(S(i).X(0), 0)
                            Dim tempListR As List(Of Integer) = DS.ListOfWallsAtX(S(i).X(1), 0)
                            Dim FlagB As Boolean = True
                            ' Walls are assigned only when both ends of the surcharge see the same
                            ' walls in the same order. Otherwise WallIndexList stays empty.
                            If tempListL.Count = tempListR.Count And tempListL.Count > 0 Then
                                For k As Integer = 0 To tempListL.Count - 1
                                    If tempListL(k) <> tempListR(k) Then FlagB = False
                                Next
                            Else
                                FlagB = False
                            End If
                            If FlagB Then
                                S(i).WallIndexList.AddRange(tempListL)
                                ' With a single wall, a two-entry list sets WallIndex to -1, and
                                ' any other list sets it to the first entry. With more walls,
                                ' WallIndex is left as it was.
                                If DS.GetNumberOfWalls = 1 Then
                                    If S(i).WallIndexList.Count = 2 Then
                                        S(i).WallIndex = -1
                                    Else
                                        S(i).WallIndex = S(i).WallIndexList(0)
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If

            Catch ex As Exception

            End Try

        End Sub
        Public Shared Sub LineLoad_WallIndexes(ByRef S As List(Of LineLoad), ByRef DS As DesignSection, UseRwall As Boolean)
            If S.Count = 0 Then Exit Sub
            Dim i As Integer
            Dim NW As Integer = DS.GetNumberOfWalls
            ' Any exception ends the assignment without an error, leaving the remaining loads as
            ' they were.
            Try
                If NW = 0 Then 'no walls exist:
                    For i = 0 To S.Count - 1
                        S(i).WallIndex = 0
                    Next
                ElseIf NW = 1 And UseRwall Then
                    For i = 0 To S.Count - 1
                        If Not S(i).IsOnWall Then
                            ' Loads at or left of the first wall's X go to 0, loads between the
                            ' two walls go to -1, and loads at or right of the second wall's right
                            ' face go to 1. A load inside either wall's width keeps its index, and
                            ' other wall counts leave every index unchanged.
                            If S(i).X <= DS.Staging(0).MyWall.X Then
                                S(i).WallIndex = 0
                            ElseIf S(i).X > DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W And S(i).X <= DS.Staging(1).MyWall.X Then
                                S(i).WallIndex = -1
                            ElseIf S(i).X >= DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W And S(i).X >= DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W Then
                                S(i).WallIndex = 1
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub
        Public Shared Sub StripSurcharges_ApplyFromVerticalStressAndKa(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef IsTwoWay As Boolean, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef OptUseElasticityToSV As Boolean, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef OptDistApproach As Integer, ByRef P3 As Project3D_Deep)
            'Apply to Q from a line load: the Surcharge S1 on the wall W:

            If OptDistApproach = 5 Then StripSurcharge_CiriaSP95_1993_MEthod(MyN, MyW, DS, ST, S1, tempUserCode, MySoils, MyLF, P3) : Exit Sub

            Dim OptNoIntegration As Boolean

            If OptUseElasticityToSV = False Then
                If IsTwoWay Then
                    'and store it in MyW.SVout:
                    'IMPORTANT ARRAYS MW.SVL() and MW.SVR() on the nodes of EL and HI and M are then allocated inside the SUB StripSurcharges_ApplyToVerticalStress
                    'THEY ARE LOCAL VARIABLES!
                    StripSurcharges_ApplyFromVerticalStressAndKaTwoWay(S1, MyW, ST, DS, MyN, THETAdegV, MyLF)

                Else
                    OptNoIntegration = False
                    ' With approach 7 the stresses below the excavation level are removed on both
                    ' sides.
                    If OptDistApproach = 7 Then OptNoIntegration = True
                    StripSurcharge_ApplyFromVerticalStressAndKaOneDirection(S1, MyW, ST, DS, MyN, THETAdegV, MyLF, OptConsiderSoilPHI, tempUserCode, OptNoIntegration, P3)
                End If
            Else
                StripSurcharge_ElasticToVerticalThenKa(S1, MyN, MyW, ST, MyLF, DS, MyB, MySoils, tempUserCode, P3)
            End If


        End Sub
        Public Shared Sub StripSurcharges_ApplyFromVerticalStressAndKaTwoWay(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double)
            'this could be done with a modified call of the  subroutine StripSurcharges_ApplyToVerticalStress 

            'then with a call of the subroutine SurchargeApplyLateralFromVertical

            Dim B1 As Double
            Dim B2 As Double
            Dim UpperIndex As Integer
            'Allocate the returned arrays for the Overburden stress:
            UpperIndex = MyW.RES.EL.GetUpperBound(0)
            Dim SL(UpperIndex) As Double
            Dim SR(UpperIndex) As Double
            Dim QD(UpperIndex) As Double
            Dim QPR(UpperIndex) As Double

            B1 = ST.SurfaceL(0).X
            B2 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
            Dim THETAradV As Double
            ' The dispersion angle is measured from the horizontal. THETAdegV=60 gives 30 degrees,
            ' about 0.5236 rad, and THETAdegV=90 gives 0.
            THETAradV = (90 - THETAdegV) * (PI / 180)

            'first sigma_v:
            StripSurcharge_ApplyToVerticalStress(S1, MyW, ST, DS, MyN, B1, B2, SL, SR, THETAradV, MyLF)
            Array_Copy(SL, QD, -1)
            Array_Copy(SR, QPR, -1)
            Dim i As Integer
            ' Only the first node where SL turns from zero to non-zero is cleared, and it is
            ' cleared in QD only.
            For i = 1 To UpperIndex
                If SL(i) <> 0 And SL(i - 1) = 0 Then
                    'close the excavation side:
                    QD(i) = 0 : Exit For
                End If
            Next
            ' Only the last non-zero node before the trailing zeros is cleared, and it is cleared
            ' in SL only. The two copies therefore differ only at the edges of the loaded band,
            ' while SR and QPR pass on untouched.
            For i = UpperIndex To 1 Step -1
                If SL(i) = 0 And SL(i - 1) <> 0 Then
                    'close the excavation side:
                    SL(i - 1) = 0 : Exit For
                End If
            Next
            SurchargeApplyLateralFromVertical(MyW, MyN, ST, QD, SL, QPR, SR)

        End Sub

        Public Shared Sub StripSurcharge_ApplyFromVerticalStressAndKaOneDirection(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, OptIgnoreBelowExc As Boolean, ByRef P3 As Project3D_Deep)

            '1. Calculate arrays of vertical pressure:
            'arrays of vertical pressure on all points of the wall elevations from the surcharge:

            Dim UpperIndex As Integer = MyW.RES.EL.GetUpperBound(0)
            Dim SVL(UpperIndex) As Double
            Dim SVR(UpperIndex) As Double
            Dim SVL2(UpperIndex) As Double
            Dim SVR2(UpperIndex) As Double
            Dim L1 As Double
            Dim L2 As Double
            Dim THETAradV As Double
            L1 = ST.SurfaceL(0).X
            L2 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
            THETAradV = (90 - THETAdegV) * (PI / 180) 'SLOPE OF VertDists
            'Store the results in arrays:
            Dim Xs As Double = MyW.RES.x
            StripSurcharge_ApplyToVerticalOneDirection(S1, MyN, Xs, ST, DS, L1, L2, THETAradV, MyW.RES.EL, SVL, SVR, SVL2, SVR2, MyLF, OptConsiderSoilPHI, tempUserCode, P3)

            'Remove from excavation side the pressures below the excavation level:
            Dim k, I2, I1 As Integer

            If OptIgnoreBelowExc = True Then ':is not good because when one side is not excavated also the FI and QPRI must be considered below
                ' Nodes from the excavation node down to MyW.Nd() are cleared in all four arrays.
                ' A negative I2 clears nothing.
                I2 = Find_iExc(MyW, ST)
                If I2 >= 0 Then
                    For I1 = I2 To MyW.Nd()
                        SVL(I1) = 0
                        SVR(I1) = 0
                        SVL2(I1) = 0
                        SVR2(I1) = 0
                    Next
                End If
            End If

            'Calculates the stress including the earth pressure coefficients (if the relevant flags are activated including the influence in soil springs Fr)
            Surcharge_ApplySVE_toQ(MyW, MyN, ST, SVR, SVL, SVR2, SVL2, 0, UpperIndex)

        End Sub
        Public Shared Function SurchargeOnSpringFromKaSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef ST As Stage) As Double
            Dim delta = 0.0#
            If S.IsActive(MyN) = True And SV1 <> 0 Then
                Dim Ka As Double
                'The sign of QPR and QPL is that of being plotted as a thrust
                'Retrieve Delta according to Effective Passive Wall Friction Option:
                delta = ST.Return_ActiveWallFrictionDeltaRAD(S.Fr(MyN))
                ' A non-zero wall friction uses Coulomb Ka for a vertical wall (PI/2) with level
                ' backfill (0); zero friction uses Rankine. Example: Rankine Ka for a 30 degree
                ' friction angle is 1/3, so SV1=30 gives 10.
                If delta <> 0 Then Ka = Coulomb_Ka(S.Fr(MyN), PI / 2, 0, delta, True, True) Else Ka = Rankine_Ka(S.Fr(MyN), True)
                Return Ka * SV1
            End If
            ' An inactive spring or a zero SV1 returns delta, which is still zero on this path.
            Return delta
        End Function
        Public Shared Function SurchargeOnSpringFromKaSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As MOD_WallResults.WallInstance) As Double
            Dim delta = 0.0#
            If S.IsActive(MyN) = True And SV1 <> 0 Then
                Dim Ka As Double
                'The sign of QPR and QPL is that of being plotted as a thrust
                'Retrieve Delta according to Effective Passive Wall Friction Option:
                delta = Return_ActiveWallFrictionDeltaRAD(MyW, S.Fr(MyN))
                If delta <> 0 Then Ka = Coulomb_Ka(S.Fr(MyN), PI / 2, 0, delta, True, True) Else Ka = Rankine_Ka(S.Fr(MyN), True)
                Return Ka * SV1
            End If
            Return delta
        End Function
        Public Shared Function SurchargeOnSpringFromKoSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallResults) As Double
            Dim delta = 0.0#
            If S.IsActive(MyN) = True And SV1 <> 0 Then
                Return S.Ko(MyN) * SV1
            End If
            Return delta
        End Function
        Public Shared Function SurchargeOnSpringFromKoSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As MOD_WallResults.WallInstance) As Double
            Dim delta = 0.0#
            If S.IsActive(MyN) = True And SV1 <> 0 Then
                Return S.Ko(MyN) * SV1
            End If
            Return delta
        End Function
        Public Shared Function SurchargeOnSpringFromKaKoSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallResults, ByRef ST As Stage) As Double
            Dim QKa = SurchargeOnSpringFromKaSV(S, MyN, SV1, ST)
            Dim QKo = SurchargeOnSpringFromKoSV(S, MyN, SV1, MyW)
            ' This is a linear blend where a ratio of 0 gives the Ka value and 1 gives the Ko
            ' value. Example: QKa=10, QKo=15 and Drive_KaKoRat=0.4 give 12.
            Return QKa + (QKo - QKa) * ST.Drive_KaKoRat
        End Function

        Public Shared Function SurchargeOnSpringFromKaKoSV(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As MOD_WallResults.WallInstance, ByRef ST As Stage) As Double
            Dim QKa = SurchargeOnSpringFromKaSV(S, MyN, SV1, MyW)
            Dim QKo = SurchargeOnSpringFromKoSV(S, MyN, SV1, MyW)
            Return QKa + (QKo - QKa) * ST.Drive_KaKoRat
        End Function

        Public Shared Sub StripSurcharges_ApplyToVerticalStress(ByRef S1() As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef tempECHO As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySpaceS As String)
            'on all nodes of the interface in the current displacement solution (SVL()  and SVR())
            'with direction (THETArad)
            'B1 is the X of the Left Endwall considered by the Load Dispersion Algorithm: Typically is min(ST.SurfaceL.x)
            'B2 is the X of the  Right Endwall considered by the Load Dispersion Algorithm:  Typically is max(ST.SurfaceL.x)
            'THETArad is a user defined counterclock rotation [Radiants] with negative values suffering rotations toward the wall, that is, the (2D) direction of the dispersed load surcharge q
            Dim B1 As Double
            Dim B2 As Double
            ' The dispersion limits are taken from the X of the first and last stage surface
            ' points.
            B1 = ST.SurfaceL(0).X
            B2 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X

            StripSurcharges_ApplyToVerticalStresses(S1, MyW, ST, DS, MyN, SVL, SVR, THETArad, B1, B2, TempUserCode, SoilCase1, tempECHO, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)

        End Sub

        Public Shared Sub StripSurcharges_ApplyToVerticalStresses(ByRef S1() As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double, ByRef XlimLglobal As Double, ByRef XlimRglobal As Double, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef tempECHO As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySpaceS As String)
            'on all nodes of the interface in the current displacement solution (SVL()  and SVR())
            'with direction (THETArad)
            'the length considered for load dispersion can be reduced applying two local limits, XlimL and XlimR.

            If S1 Is Nothing Then Exit Sub
            ' A missing or empty surcharge array adds nothing to SVL or SVR.
            If S1.GetUpperBound(0) < 0 Then Exit Sub

            Dim i As Integer
            Dim MyLF As Double
            Dim UpperIn As Integer
            Dim UpperIn1 As Integer
            Dim UpperIn2 As Integer

            UpperIn1 = SVL.GetUpperBound(0)
            UpperIn2 = SVR.GetUpperBound(0)
            UpperIn = MyW.RES.EL.GetUpperBound(0)
            ' ReDim without Preserve replaces a mismatched caller array with a zeroed one. A
            ' correctly sized array keeps its contents, and the stresses below are added onto
            ' them.
            If UpperIn1 <> UpperIn Then ReDim SVL(UpperIn)
            If UpperIn2 <> UpperIn Then ReDim SVR(UpperIn)

            For i = 0 To S1.GetUpperBound(0)
                If S1(i).IsActive(MyN) Then
                    ' Load factors are computed here with XML recording off, so only tempECHO
                    ' collects the steps.
                    MyLF = LoadFactor_StripSurcharge(MyN, S1(i), i, DS, ST, TempUserCode, SoilCase1, tempECHO, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS, False, Nothing)
                    StripSurcharge_ApplyToVerticalStress(S1(i), MyW, ST, DS, MyN, XlimLglobal, XlimRglobal, SVL, SVR, THETArad, MyLF)
                End If
            Next

        End Sub


        Public Shared Sub StripSurcharge_ApplyToVerticalStress(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef XlimLglobal As Double, ByRef XlimRglobal As Double, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double, ByRef MyLF As Double)
            'on all nodes of the interface in the current displacement solution (SVL()  and SVR())
            'of a surcharge associated to the wall (not stored in the wall struct) but to the DS container
            'with direction (THETArad)
            'XlimLglobal is the X of the Left Endwall considered by the Load Dispersion Algorithm
            'XlimRglobal is the X of the  Right Endwall considered by the Load Dispersion Algorithm
            'THETArad is a user defined counterclock rotation [Radiants] with negative values suffering rotations toward the wall, that is, the (2D) direction of the dispersed load surcharge q

            Dim XlimL As Double, XlimR As Double, tempSV As Double
            Dim tempTHETA As Double = THETArad
            XlimL = XlimLglobal
            XlimR = XlimRglobal
            ' The comparison is made at 4 decimals, so a surcharge ending within rounding of the
            ' wall counts as left of it. A surcharge that crosses the wall line goes to the right
            ' side as a whole.
            If Round(S1.X(1), 4) <= Round(MyW.RES.x, 4) Then
                ' A surcharge lying wholly left of the global left limit adds nothing. Otherwise
                ' the dispersion range is clamped at the wall and widened to the surcharge start
                ' when that lies beyond XlimLglobal.
                If Not S1.X(1) < XlimLglobal Then
                    XlimR = MyW.RES.x
                    XlimL = Min(XlimL, S1.X(0))
                    For i As Integer = 0 To MyW.RES.EL.GetUpperBound(0)
                        ' Only nodes with an active left spring in stage MyN receive stress; the
                        ' others keep their value.
                        If MyW.SpLJ(i).IsActive(MyN) Then
                            tempSV = DistributeSurchargeAtXZ(S1, MyN, MyW.RES.x, MyW.RES.EL(i), ST, DS, XlimL, XlimR, tempTHETA, MyLF)
                            SVL(i) = SVL(i) + tempSV
                        End If
                    Next i
                End If
            Else
                ' This mirrors the left case, using the right springs and the right limit.
                If Not S1.X(0) > XlimRglobal Then
                    XlimL = MyW.RES.x
                    XlimR = Max(XlimR, S1.X(1))
                    For i As Integer = 0 To MyW.RES.EL.GetUpperBound(0)
                        If MyW.SpRJ(i).IsActive(MyN) Then
                            tempSV = DistributeSurchargeAtXZ(S1, MyN, MyW.x, MyW.RES.EL(i), ST, DS, XlimL, XlimR, tempTHETA, MyLF)
                            SVR(i) = SVR(i) + tempSV
                        End If
                    Next i
                End If
            End If

        End Sub

        Public Shared Function DistributeSurchargeAtXZ(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef Z As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double, ByRef LF As Double) As Double
            'This va determinato l'effetto del sovraccarico agente con direzione thetarag
            'sulll'elemento coposto dall'elevazione Z
            'ampliando la Base del sovraccarico

            Dim tempSV As Double = 0.0#
            ' A zero load factor returns zero without running the dispersion.
            If LF = 0 Then Return tempSV
            If S1.IsActive(MyN) Then
                ' On-wall surcharges return zero here, because their horizontal values are applied
                ' directly in Calculate_WallSurcharges.
                If S1.IsOnWall = False Then
                    tempSV = DistributeVerticalSurchageAtXZspecial(S1, MyN, x, Z, THETArad, xLimL, xLimR)
                    tempSV *= LF
                End If
            End If
            Return tempSV

        End Function


        Public Shared Function StageSurfacePointsAreHorizontal(ByRef S() As Dpoint, ByRef xL As Double, ByRef xR As Double, ByRef z As Double) As Boolean
            Dim tempB As Boolean = True
            For i As Integer = 0 To S.GetUpperBound(0)
                ' The bounds are inclusive and elevations are compared at 4 decimals. With no
                ' points in range the result is True.
                If PointIsWithin(S(i).X, xL, xR) Then
                    If Round(S(i).Y, 4) <> Round(z, 4) Then tempB = False
                End If
            Next
            Return tempB
        End Function
        Public Shared Function PointIsWithin(ByVal x As Double, ByRef xL As Double, ByRef xR As Double) As Boolean
            Dim tempB As Boolean = True
            ' If xL is greater than xR, no x falls within the range.
            If x < xL Or x > xR Then tempB = False
            Return tempB
        End Function
        Public Shared Function DistributeVerticalSurchargeAtXZ(ByRef q As Double, ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double) As Double
            'This va determinato l'effetto del sovraccarico q agente con direzione thetarag
            'sulll'elemento coposto dall'elevazione Z
            'ampliando la Base del sovraccarico

            Dim tempSV As Double = 0.0#

            If Abs(xL - xR) <> 0 Then
                Dim tempD As Double
                'Pressure is considered distributed over the effective length at the elevation
                tempD = EffectiveLengthAtElevationRestricted(xL, xR, Zb, x, Z, xLimL, xLimR, THETArad)
                ' The strip's total load, q times its width, is spread over the effective length
                ' at depth. Example: q=20 over a 2 m width spread over 5 m gives 8. A zero width
                ' or a zero effective length gives 0.
                If tempD <> 0 Then tempSV = q * Math.Abs(xR - xL) / tempD
            End If
            Return tempSV

        End Function
        Public Shared Function DistributeVerticalSurchageAtXZspecial(ByRef S As Surcharge, ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef THETArad As Double, ByRef XlimL As Double, ByRef XlimR As Double) As Double
            'ONLY THE LENGTH L OF THE S IS CONSIDERED: 
            'the influence here depends on the orientation of the lateral walls and cannot
            'be established a priori.
            Dim x1 As Double
            Dim LL As Double
            Dim tempSV As Double = 0
            If Abs(S.X(1) - S.X(0)) <> 0 Then
                LL = EffectiveBaseLengthAtElevation(S, MyN, X, Z, THETArad, XlimL, XlimR, True, x1)
                ':is a special formulation that uses the length L and not that of the tributary area.
                If LL <> 0 Then
                    ' The intensity is interpolated between Qz(0) and Qz(1) using x1 from
                    ' EffectiveBaseLengthAtElevation, then scaled by width over LL. Example: Qz
                    ' values of 10 and 30 with x1=0.5, width 4 and LL 8 give 20*4/8=10. The width
                    ' is signed, so X(1) below X(0) gives a negative value.
                    tempSV = (x1 * (S.Qz(1, MyN) - S.Qz(0, MyN)) + S.Qz(0, MyN)) * (S.X(1) - S.X(0)) / LL
                End If
            End If
            Return tempSV

        End Function

    End Class

End Module
