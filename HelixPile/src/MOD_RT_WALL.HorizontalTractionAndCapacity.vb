Imports HelixPile.ModMain

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Spreads the horizontal surcharge resultant over the faces of an RT_Wall as a triangle. The
    ''' load is zero at elevation Z, where the dip line from the surcharge edge meets the wall, and
    ''' grows linearly up to the surcharge elevation Za. Loads are added into R.RL(..).qx for stage
    ''' MyN.
    ''' </summary>
    Public Sub RT_Wall_PlaceHorizontalTractionSurchargeTriangleApproach(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyST As Stage, ByRef SUR As Surcharge, ByRef DR_side As Integer, ByRef thetaDipRad As Double, ByRef MyW As WallInstance)

        '''' INTENTION: SPREAD THE LOAD FROM THE SURFACE ON THE RETAINING WALL SURFACE

        '''SET THE ASSUMPTIONS,  x, y, x)p and y=p are used to setup the retaining wall direction vector
        '''' TOP AND BOTTOM CHECKS ARE MADE ASSUMING THAT WE WILL NOT PLACE TRACTION LOADS BEHIND ANYTHING WITHIN THE WALL LIMITS

        Dim i As Integer

        Dim X, Z, Xa, Za As Double

        Dim tantheta, Elsurf, Zsurf As Double
        Dim Xp, Yp As Double
        Dim XreturnEL As Double
        Dim Xint As Integer = -1
        Dim SURFAT As Double
        Dim ISURFAT As Integer
        Dim TR, Qx, QxB As Double
        Dim ib As Integer
        Dim iR As Integer
        Dim jp As Integer


        '''' TOP of RETAINING WALL is "Yp"
        If DR_side <= 0 Then '''BACKFILL
            ' The backfill side starts from SUR.x(0) with a negative slope, and the front side
            ' starts from SUR.x(1) with a positive slope. Together with the different theta values
            ' below, this makes the line descend toward the wall from either side.
            tantheta = -Math.Tan(thetaDipRad)
            Xa = SUR.x(0)
            Xp = R.RL(0).xp(0)
            XreturnEL = SUR.x(1)
            Za = SUR.z(0, MyN)
            Yp = R.RL(0).yp(0)
            ' A surcharge at or below the first face's starting point cannot reach the wall, so no
            ' load is placed.
            If Za <= Yp Then GoTo Zeroload

            SURFAT = MyST.GetSurfaceELleft
        Else ''FRONT FILL
            Xa = SUR.x(1)
            XreturnEL = SUR.x(0)
            tantheta = +Math.Tan(thetaDipRad)
            Za = SUR.z(1, MyN)

            ' Searches from the last region down for the first one not flagged IsAtBot(0). Its
            ' last node is the reference point, and iR remembers it as the start for the loading
            ' loop. If no region qualifies, Xp, Yp and iR keep zero.
            For jp = R.RL.GetUpperBound(0) To 1 Step -1
                If (R.RL(jp).IsAtBot Is Nothing) Then Continue For
                If R.RL(jp).IsAtBot(0) = False Then
                    Dim np = R.RL(jp).xp.GetUpperBound(0)
                    Xp = R.RL(jp).xp(np)
                    Yp = R.RL(jp).yp(np)
                    iR = jp
                    Exit For
                End If
            Next
            If Za <= Yp Then GoTo Zeroload
            SURFAT = MyST.GetSurfaceELright()
        End If


        ' This is the elevation where the dip line reaches x = Xp. For example, with Za = 10, Xp -
        ' Xa = 3 and a 45° dip on the backfill side (tantheta = -1), Z = 10 - 3 = 7.
        Z = (Za + (Xp - Xa) * tantheta)
        Xint = -1


        ' The line passes above the reference point, so its real landing elevation is found by
        ' intersecting a ray from (Xp, Za) with each region. Each region is taken as the single
        ' chord from its first node to its last node.
        If Z > Yp Then ''FIND THE INTERSECTION WITH A SURFACE
            ''''''THE FIRST STEP IS TO FIND THE INTERSECTION ELEVATION
            Dim INTP As New NODE With {.X = Xp, .Y = Za}

            Dim theta As Double
            If DR_side <= 0 Then
                theta = 2 * Math.PI - thetaDipRad
                For ireg = 0 To R.RL.GetUpperBound(0)
                    If R.RL(ireg).xp Is Nothing Then
                        Continue For
                    Else

                        ' A region starting at the wall top, compared to 4 decimals to absorb
                        ' rounding, ends the whole placement with no load applied.
                        If Math.Round(R.RL(ireg).yp(0), 4) = Math.Round(MyW.Top, 4) Then Exit Sub
                        Dim NSEGm1 As Integer = R.RL(ireg).xp.GetUpperBound(0)
                        Dim SP1 As New NODE With {.X = R.RL(ireg).xp(0), .Y = R.RL(ireg).yp(0)}
                        Dim SP2 As New NODE With {.X = R.RL(ireg).xp(NSEGm1), .Y = R.RL(ireg).yp(NSEGm1)}
                        Dim INts As New NODE
                        If VectorLineSegmentIntersect(INTP, theta, SP1, SP2, INts, Not thetaDipRad = 0) Then
                            Xint = ireg
                            Z = INts.Y
                            Exit For
                        End If
                    End If
                Next

            Else
                theta = Math.PI + thetaDipRad
                For ireg = iR To 1 Step -1
                    If R.RL(ireg).xp Is Nothing Then
                        Continue For
                    Else
                        Dim NSEGm1 = R.RL(ireg).xp.GetUpperBound(0)
                        ''Stop at the bottom
                        If Math.Round(R.RL(ireg).yp(NSEGm1), 4) = Math.Round(MyW.Top, 4) And Math.Round(R.RL(ireg).xp(NSEGm1), 4) = Math.Round(MyW.X, 4) Then Exit Sub
                        Dim SP1 As New NODE With {.X = R.RL(ireg).xp(0), .Y = R.RL(ireg).yp(0)}
                        Dim SP2 As New NODE With {.X = R.RL(ireg).xp(NSEGm1), .Y = R.RL(ireg).yp(NSEGm1)}
                        Dim INts As New NODE
                        If VectorLineSegmentIntersect(INTP, theta, SP1, SP2, INts, Not thetaDipRad = 0) Then
                            Xint = ireg
                            Z = INts.Y
                            Exit For
                        End If
                    End If
                Next

            End If


        Else ''THE END POINT IS AT THE TOP OF THE RETAINING WALL
            ' Xint >= 0 means a landing elevation is known. It stays -1 only when no intersection
            ' is found, and then nothing is loaded.
            Xint = 0

        End If


        If Xint >= 0 Then
            '''Find the elevation to start loading the soil.
            Za = Math.Min(SURFAT, Za)

            ' A zero point at or above the reference elevation leaves no height to spread over.
            ' This also keeps deltaEL from being zero or negative there.
            If Z >= Yp Then Exit Sub

            Dim GMSUM As Double = 1.0

            ''''''''FIND THE TRIANGULAR LOAD
            ''''''''''IDENTIFY THE GAMMA H VALUE
            ''''''''''AT THE SURFACE
            Dim gammaXHzsurf As Double = GMSUM * (SUR.Qx(0, MyN) + SUR.Qx(1, MyN)) * Math.Abs(SUR.x(0) - SUR.x(1))

            '''''' Find the tributary area for redistributing the load down
            QxB = gammaXHzsurf / (Za - Z)


            Dim deltaEL = Za - Z
            If DR_side <= 0 Then ''Load on the entire back face
                For iR = 0 To R.RL.GetUpperBound(0)
                    If R.RL(iR).xp Is Nothing Then
                        Continue For
                    Else
                        If Math.Round(R.RL(iR).yp(0), 4) = Math.Round(MyW.Top, 4) Then Exit Sub
                        Dim jnum = R.RL(iR).np
                        ' Faces whose two ends share an elevation are horizontal and carry no
                        ' horizontal traction.
                        If R.RL(iR).yp(0) <> R.RL(iR).yp(jnum) Then

                            '''not counting the horizontal faces
                            If R.RL(iR).yDir(0) <= NODE.vDir.Down Then
                                For ib = 0 To jnum
                                    ' Reaching a node at or above Za ends the whole placement, not
                                    ' just this face.
                                    If R.RL(iR).yp(ib) >= Za Then Exit Sub
                                    TR = QxB * (R.RL(iR).yp(ib) - Z) / deltaEL

                                    ' Loads are added rather than assigned, so several surcharges
                                    ' in stage MyN superpose.
                                    R.RL(iR).qx(ib, MyN) += TR
                                Next
                            End If

                        End If
                    End If
                Next
            Else ''APPLY THE SURCHARGE TO THE INBOARD SIDE OF THE WALLL
                ' Walks down from the region found in the search above, stopping at the region
                ' that ends at the wall top.
                For iR = iR To 0 Step -1

                    If R.RL(iR).xp Is Nothing Then
                        Continue For
                    Else
                        Dim jnum = R.RL(iR).np
                        If (Math.Round(R.RL(iR).yp(jnum), 4) = Math.Round(MyW.Top, 4)) Then Exit For
                        If R.RL(iR).yp(0) <> R.RL(iR).yp(jnum) Then

                            '''not counting the horizontal faces
                            If R.RL(iR).yDir(0) <= NODE.vDir.Down Then
                                For ib = 0 To jnum
                                    If R.RL(iR).yp(ib) >= Za Then Exit Sub
                                    TR = QxB * (R.RL(iR).yp(ib) - Z) / deltaEL

                                    R.RL(iR).qx(ib, MyN) += TR
                                Next
                            End If

                        End If

                    End If
                Next
            End If
        End If


Zeroload:
    End Sub


    ''' <summary>
    ''' This is the same triangular spreading as above, but for a regular wall. It uses MyW.X as the
    ''' wall line and the results nodes of Wres instead of region faces.
    ''' </summary>
    Public Sub RT_Wall_PlaceHorizontalTractionSurchargeTriangleApproachOnRegularWall(ByRef MyN As Integer, ByRef MyST As Stage, ByRef SUR As Surcharge, ByRef DR_side As Integer, ByRef thetaDipRad As Double, ByRef MyW As WallInstance, ByRef Wres As WallResults)

        '''' INTENTION: SPREAD THE LOAD FROM THE SURFACE ON THE RETAINING WALL SURFACE

        '''SET THE ASSUMPTIONS,  x, y, x)p and y=p are used to setup the retaining wall direction vector
        '''' TOP AND BOTTOM CHECKS ARE MADE ASSUMING THAT WE WILL NOT PLACE TRACTION LOADS BEHIND ANYTHING WITHIN THE WALL LIMITS

        Dim X, Z, Xa, Za As Double

        Dim tantheta, Elsurf, Zsurf As Double
        Dim Xp, Yp As Double
        Dim XreturnEL As Double
        Dim Xint As Integer = -1
        Dim SURFAT As Double
        Dim ISURFAT As Integer
        Dim TR, Qx, QxB As Double
        Dim ib As Integer
        Dim iR As Integer
        Dim jp As Integer


        If DR_side <= 0 Then '''BACKFILL
            tantheta = -Math.Tan(thetaDipRad)
            Xa = SUR.x(0)
            Xp = MyW.X
            XreturnEL = SUR.x(1)
            Za = SUR.z(0, MyN)
            Zsurf = MyST.WallBottomActive
            If Za <= Zsurf Then GoTo Zeroload
            SURFAT = MyST.GetSurfaceELleft
        Else ''FRONT FILL
            Xa = SUR.x(1)
            XreturnEL = SUR.x(0)
            tantheta = +Math.Tan(thetaDipRad)
            Za = SUR.z(1, MyN)
            Zsurf = MyST.WallBottomActive
            If Za <= Zsurf Then GoTo Zeroload
            SURFAT = MyST.GetSurfaceELright()
        End If


        Z = (Za + (Xp - Xa) * tantheta)
        ' The order matters here. Z uses the surcharge elevation, while the triangle top is
        ' clamped to the ground surface.
        Za = Math.Min(SURFAT, Za)


        '''' REGULAR WALL PROCEDURE DOES NOT NEED AN ADJUSTMENT FOR SLOPE, THE TRIBUTARY AREA IS CALCULATED USING THE NODAL COORDINATES
        '''''REFER TO ZERO LOAD AT THE END OF THE PROCEDURE
        If Z >= Zsurf Then Exit Sub

        ''' ' '''' IF THERE IS PLENTY OF AREA ABOVE Z, THEN NO TRACTION LOAD I.E. SET ZERO LOAD

        Dim GMSUM As Double = 1.0

        ''''''''FIND THE TRIANGULAR LOAD
        ''''''''''IDENTIFY THE GAMMA H VALUE
        ''''''''''AT THE SURFACE
        Dim gammaXHzsurf As Double = GMSUM * (SUR.Qx(0, MyN) + SUR.Qx(1, MyN)) * Math.Abs(SUR.x(0) - SUR.x(1))

        '''''' Find the tributary area for redistributing the load down
        QxB = gammaXHzsurf / (Za - Z)


        Dim deltaEL = Za - Z
        If DR_side <= 0 Then ''Load on the entire back face
            For iresult = 0 To Wres.GetNd()
                If Wres.RES.EL(iresult) <= Za Then
                    TR = QxB * (Wres.RES.EL(iresult) - Z) / deltaEL
                    ' Each element end receives load only if its spring is active in this stage.
                    If Wres.SpLI(iresult).IsActive(MyN) Then Wres.QpresI(iresult, MyN) += TR
                    If Wres.SpLJ(iresult).IsActive(MyN) Then Wres.QpresJ(iresult, MyN) += TR
                End If
            Next

        Else ''APPLY THE SURCHARGE TO THE INBOARD SIDE OF THE WALLL
            For iresult = 0 To Wres.GetNd()
                If Wres.RES.EL(iresult) <= Za Then
                    TR = QxB * (Wres.RES.EL(iresult) - Z) / deltaEL
                    ' Front-side traction is applied with the opposite sign to backfill traction.
                    If Wres.SpRI(iresult).IsActive(MyN) Then Wres.QpresI(iresult, MyN) += -TR
                    If Wres.SpRJ(iresult).IsActive(MyN) Then Wres.QpresJ(iresult, MyN) += -TR
                End If
            Next

        End If

Zeroload:
    End Sub

    ''' <summary>
    ''' Fills MultR and MultL with the moment capacity at every elevation of the wall results for
    ''' stage MyN.
    ''' </summary>
    Public Sub Mcapacity_RetainingWall(ByRef MyW As WallBeamResults, ByRef MyP() As Double, ByVal MyN As Integer, ByRef MyU As Integer, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef MyWsec As MOD_Walls.Wall)


        '''' IF THIS IS A CONCRETE RETAINING WALL, CHECK THE SHRINKAGE, EXPANSION REINFORCEMENT

        If MyN = 0 Then

            ' Shrinkage steel is computed once, at stage 0. Any error there is swallowed so the
            ' capacities are still filled in.
            Try
                ShrinkageAsMin_RT_Wal(R, MyWsec.Fc, MyWsec.FyRebar, MyU, DS.ConcCodeIndex, DS.ProjectInfo)
            Catch ex As Exception

            End Try

        End If


        '''Using the slabs, find the capacity in negative and positive moment.
        Dim RTslab As New ConcreteSection(0)
        '''INITIALIZE THE SLAB
        SlabResetReinforcementLayers(RTslab, 0, 0)


        Dim i As Integer

        ' With user points, both capacities are set to zero.
        If R.useUserPTS Then
            For i = 0 To MyW.Nd

                MyW.MultR(i, MyN) = 0
                MyW.MultL(i, MyN) = 0
            Next i
        Else
            For i = 0 To MyW.Nd

                RT_Wall_GetSlabAtZ(R, MyW.EL(i), RTslab, DS.ProjectInfo.UnitSystem, MyWsec.Fc, MyWsec.FyRebar, MyWsec.Econc, MyWsec.Esteel, DS.ProjectInfo)
                ''''' NEXT ADD A WAY TO INFLUENCE THE MOMENT CAPACITY

                If DS.Staging(0).S(MyN).UseWallAxial = False Then
                    ' Without axial load, Mn_Conc_Rect is called with False for the right face and
                    ' True for the left face. With axial load, Mu_RectConc takes the flags the
                    ' other way round and uses MyP(i).
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(RTslab, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(RTslab, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(RTslab, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(RTslab, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                End If

                If DS.Staging(0).S(MyN).UseWallAxial = True Then
                    MyW.MultR(i, MyN) = Mu_RectConc(RTslab, MyP(i), True, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)
                    MyW.MultL(i, MyN) = Mu_RectConc(RTslab, MyP(i), False, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)
                End If
            Next
            ' This pass repeats the one above. With axial load on, MultR and MultL from that pass
            ' are kept wherever Diaphragm(0) is defined.
            For i = 0 To MyW.Nd

                RT_Wall_GetSlabAtZ(R, MyW.EL(i), RTslab, DS.ProjectInfo.UnitSystem, MyWsec.Fc, MyWsec.FyRebar, MyWsec.Econc, MyWsec.Esteel, DS.ProjectInfo)
                ''''' NEXT ADD A WAY TO INFLUENCE THE MOMENT CAPACITY

                If DS.Staging(0).S(MyN).UseWallAxial = False Then
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(RTslab, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(RTslab, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(RTslab, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(RTslab, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                End If


                If DS.Staging(0).S(MyN).UseWallAxial = True Then
                    If MyWsec.Diaphragm(0).Type = SlabType.NotDefined Then

                        MyW.MultR(i, MyN) = Mu_RectConc(RTslab, MyP(i), True, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)
                    End If
                    If MyWsec.Diaphragm(0).Type = SlabType.NotDefined Then

                        MyW.MultL(i, MyN) = Mu_RectConc(RTslab, MyP(i), False, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)
                    End If
                End If

            Next i
        End If
    End Sub
    ''''' find the slab at the A
    Public Sub RT_Wall_GetSlabAtZ(ByRef R As RT_Wall, ByRef Z As Double, ByRef MySL As ConcreteSection, ByRef MyU As Integer, ByRef Fc As Double, ByRef Fy As Double, ByRef Econc As Double, ByRef Esteel As Double, ByRef MyI As ProjectInformation, Optional ByRef iSETLEFT As Integer = -1, Optional ByRef iSETRIGHT As Integer = -1)


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''FIND THE POSITIVE AND NEGATIVE REINFORCEMENT
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''' That procedure has some assumptions, A. first is 12 inches is the dimension widt

        ''''' find the slab at Z
        ''' All three dimensions and ASreinf are the one that will be used for calculations. The plan is to find the section properties
        Dim A As Double
        Dim B As Double
        Dim C As Double



        Dim T As Double
        Dim T2 As Double
        Dim Stemp As Double
        Dim Refht As Double
        ' This is the strip width per unit wall length: 12 in unit systems below 2, otherwise
        ' MyI.ConvLD.
        Dim DF As Double = 12.0
        If MyU >= 2 Then DF = MyI.ConvLD


        Dim iRef As Integer = R.x.GetUpperBound(0)
        ''SO USING THE REGIONS WE NEED TO IDENTIFY A REFERENCE HEIGHT
        Dim Zref As Double = Z
        Dim ZBOT As Double = R.y(0)
        Dim ZTOP As Double = R.y(0)
        Dim IBOT As Integer
        For i = 0 To iRef
            ZTOP = Math.Max(ZTOP, R.y(i))
            ZBOT = Math.Min(ZBOT, R.y(i))
        Next

        Refht = Math.Max(R.y(0) + R.Th, R.y(0) + R.Tt)

        ' The cut elevation is held a hair above the base or toe thickness and below the top. This
        ' keeps it off the corner vertices, where the face limits would be ambiguous.
        Zref = Math.Max(Z, Refht + 0.0000000001)

        Zref = Math.Min(Zref, ZTOP - 0.0000000001)
        Dim x1 As Double = 0
        Dim x2 As Double = 0

        '''''THIS IS REQUIRED TO FIND THE +M AT THE ELEVATION. IF M(+) IS BETWEEN BOTTOM AND TOP THEN IT PICKS UP THE SECTION.
        Call Find_RT_Xlimits_AtEL(R, Zref, x1, x2)
        Dim danix1 As Double = 1.0
        Dim SlopeS As Double = 0
        Dim Tolx As Double = 0.1
        Dim Scut As Double

        ' This is the section depth at the cut. For example, x1 = 0, x2 = 1.5 and DF = 12 give B =
        ' 18.
        B = (x2 - x1) * DF


        danix1 = DF

        Dim iL, iR As Integer

        ' Walks the edges i to i+1, so R.y needs at least RebarSets.Count + 1 points. Only
        ' non-horizontal edges spanning Zref are tested.
        For i = 0 To R.RebarSets.Count - 1
            If R.y(i) <> R.y(i + 1) Then
                If Zref > Math.Max(R.y(i), R.y(i + 1)) Or Zref < Math.Min(R.y(i), R.y(i + 1)) Then
                    Continue For
                End If
            Else
                Continue For
            End If
            If R.x(i) = R.x(i + 1) Then
                Scut = R.x(i)
            Else
                SlopeS = (R.y(i + 1) - R.y(i)) / (R.x(i + 1) - R.x(i))
                Scut = R.x(i) + (Zref - R.y(i)) / SlopeS
            End If
            ' An edge crossing within Tolx of x1 supplies the left-face steel, and one near x2
            ' supplies the right-face steel. If neither matches, iL or IR stays 0.
            If Scut <= (x1 + Tolx) And Scut >= (x1 - Tolx) Then
                R.REB_C(i)
                iL = i
                A = Math.Abs(R.RL(i).an(0))


                If R.y(i) = R.y(i + 1) Then A = 0
            ElseIf Scut <= (x2 + Tolx) And Scut >= (x2 - Tolx) Then
                R.REB_C(i)
                IR = i
                C = Math.Abs(R.RL(i).an(0))
                If R.y(i) = R.y(i + 1) Then C = 0
            End If

        Next

        If R.REB_Use(iL) Then
            iSETLEFT = iL
            MySL.RStop(0).N = danix1 / R.REB_S(iL)
            ' This is the number of bars in the strip times bar area, reduced by the edge angle.
            ' For example, a width of 12 at spacing 6 gives N = 2, and a 0.31 bar on a vertical
            ' edge gives Ast = 0.62.
            MySL.RStop(0).Ast = R.REB_Ast(iL) * MySL.RStop(0).N * Math.Abs(Math.Sin(A))
            MySL.RStop(0).R = R.REB(iL)
            MySL.RStop(0).C = R.REB_C(iL)
        Else
            iSETLEFT = -1
            MySL.RStop(0).Ast = 0
        End If

        If R.REB_Use(IR) Then
            iSETRIGHT = IR
            MySL.RSbot(0).N = danix1 / R.REB_S(IR)
            MySL.RSbot(0).Ast = R.REB_Ast(IR) * MySL.RSbot(0).N * Math.Abs(Math.Sin(C))
            MySL.RSbot(0).R = R.REB(IR)
            MySL.RSbot(0).C = R.REB_C(IR)
        Else
            MySL.RSbot(0).Ast = 0
            iSETRIGHT = 0
        End If

        MySL.Bf = danix1
        MySL.Tw = danix1
        MySL.H = B
        MySL.Type = ConcreteSectionType.RectConc
        MySL.IsSpiral = False
        MySL.E = Econc
        MySL.Fc = Fc
        MySL.Fy = Fy
        MySL.A = danix1 * B
        MySL.Name = "TEMP_RTWALL"
        MySL.W = 0
        MySL.Tf = B
        MySL.Tw = B

    End Sub

    Public Sub Vcapacity_RetainingWall(ByRef MyW As WallBeamResults, ByRef MyP() As Double, ByVal MyN As Integer, ByRef MyU As Integer, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef CC As ConcreteCode, ByRef P3 As Project3D_Deep)


        Dim RTslab As New ConcreteSection(0)


        Dim i As Integer
        Dim DFv As Double = 1.0
        Dim DFm As Double = 1.0
        Dim DFp As Double = 1.0
        Dim Vcap As Double
        Dim Mu As Double
        Dim Pu As Double
        Dim VU As Double
        Dim Vcapacity As Double = CC.Fv
        Dim IUnit As UnitConversion
        If MyU >= 2 Then
            IUnit = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))

        End If
        ' At each elevation the section is rebuilt and CC.Fv times the concrete shear capacity is
        ' stored for both faces.
        For i = 0 To MyW.Nd

            RT_Wall_GetSlabAtZ(R, MyW.EL(i), RTslab, DS.ProjectInfo.UnitSystem, P3.Concrete(R.ConcMatIndex).Fc, P3.RebarSteel(R.ConcSteelIndex).Fb, P3.Concrete(R.ConcMatIndex).E, P3.RebarSteel(R.ConcSteelIndex).E, P3.GeneralInfo)
            ''''' NEXT ADD A WAY TO INFLUENCE THE MOMENT CAPACITY


            If MyU >= 2 Then
                ' In unit systems 2 and up, the section and the forces are converted before the
                ' capacity call.
                RTslab.ModifyUnits(IUnit, False)
                DFv = 1.0 / IUnit.F
                DFp = IUnit.F
                DFm = IUnit.M
            End If


            Dim VI As Double = Math.Max(Math.Abs(MyW.VI(i, MyN)), Math.Abs(MyW.VJ(i, MyN)))

            If VI > 0 Then
                Dim PI As Double = Math.Abs(MyW.VI(i, MyN)) / VI
                Dim PJ As Double = Math.Abs(MyW.VJ(i, MyN)) / VI
                If PI = 1 Then
                    VU = MyW.VI(i, MyN)
                Else
                    VU = MyW.VJ(i, MyN)
                End If

            Else
                VU = 0
            End If
            Dim A = DFv * Vcapacity
            Dim B As Double = 0
            Dim C As Double = 0
            Dim Mw = DFm * MyW.M(i, MyN)
            Dim T = DFp * VU
            Dim P = DFp * MyW.P(i, MyN)
            Vcap = A * Vconc_Cap_Rect(RTslab, B, C, Mw, T, P, DS.Staging(0).S(MyN).UseWallAxial, False)
            ''''Place the results
            MyW.VultL(i, MyN) = Vcap
            MyW.VultR(i, MyN) = Vcap
        Next i
    End Sub

    Public Sub ShrinkageAsMin_RT_Wal(ByRef R As RT_Wall, ByRef Fc As Double, ByRef Fy As Double, ByRef MyU As Integer, ByRef Icode As Integer, ByRef MyI As ProjectInformation)


        Dim j As Integer


        Dim i As Integer

        '''''''' TWO METHODS OF CALCULATING THE MINIMUM REBAR
        '''''''''  L/200/B WHERE L HT//400/B WHERE L IS Height
        '''''''' THE OTHER IS WITH SHRINKAGE
        '''' Find the concrete section area and multiply by the shrinkage. then find the total number of bars 


        Dim ASshrinkage As Double
        Dim DF As Double = 12.0
        If MyU >= 2 Then DF = MyI.ConvLD
        Dim Abars As Double
        Dim ASdesign As Double
        Dim Arebar As Double
        Dim Sshrink As Double
        '''First find the section area

        Dim ConArea As Double = Mod_Math.Region_Area(R.x, R.y, True) * DF ^ 2
        Dim Shrinkage As Double ''L/A
        Shrinkage = ShrinkageReinforcementRatio(Icode, Fy, Fc, MyU, Sshrink, R.UseGFRP, Project3D.GFRP_Materials(R.GFRPmatIndex), R.REB_Shrink, MyI)
        ASshrinkage = ConArea * Shrinkage
        ' The bar count is the perimeter of the used faces over the shrinkage spacing, rounded by
        ' CInt. Sshrink is set only through the call above.
        Dim NBars As Integer = CInt(Mod_Math.Region_Perimeter(R.x, R.y, True, R.REB_Use()) * DF / Sshrink)

        ' The minimum is the larger of the spaced-bar area and the ratio-based area.
        ASdesign = Math.Max(R.REB_Shrink.Ast * NBars, ASshrinkage)

        R.AsShrinkageMin = ASdesign

        Dim ireb, jp As Integer
        ' Counts the shrinkage bar positions over all rebar sets in use. ireb starts from 0.
        For i = 0 To R.RebarSets.Count - 1
            If R.REB_Use(i) Then
                jp = R.REB_ShrX(i).X.GetUpperBound(0) + 1
                ireb += jp
            End If
        Next


        R.REB_ShrinkAS = R.REB_Shrink.Ast * ireb

        R.nRshrink = ireb
    End Sub
End Module
