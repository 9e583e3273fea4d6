Imports HelixPile.MOD_3D_Project

Partial Module MOD_Struts3D
Partial Class Strut3DD



    Public Shared Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef STR3D As List(Of Strut3DD),
                                                      ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep)
        'The summary table is always zero or multiples of 2 if first optionisChecked then there are two rows for the header
        'if zero then just zero
        Dim L0 As Integer = 0
        ' A null list leaves S as it was passed in.
        If STR3D Is Nothing Then Exit Sub
        If OptShowAll = True Then
            If OptHeaderB = True Then L0 = 2 'First two rows are header
            Dim N0 As Integer = STR3D.Count - 1

            ReDim S(6, N0 + L0)
            If OptHeaderB = True Then
                Dim I0 As Integer = 0
                S(0, I0) = "Strut" : S(1, I0) = "Length" : S(2, I0) = "Moment" : S(3, I0) = "Axial force" : S(4, I0) = "RAT" : S(5, I0) = "Weight" : S(6, I0) = "Section"
                I0 = 1
                S(0, I0) = "Name" : S(1, I0) = "(" + P3.GeneralInfo.UnitL + ")" : S(2, I0) = "(" + P3.GeneralInfo.UnitM + ")" : S(3, I0) = "(" + P3.GeneralInfo.UnitF + ")" : S(4, I0) = "-" : S(5, I0) = "(" + P3.GeneralInfo.UnitF + ")" : S(6, I0) = "Name"
            End If
            Dim D1 As Double
            For ITEM As Integer = 0 To N0
                Dim I As Integer = ITEM + L0
                S(0, I) = STR3D(ITEM).Name
                S(1, I) = Math.Round(STR3D(ITEM).MySupport.Lfree, 3)
                ' Moment and axial force show the largest value over all stages, not the value at
                ' one stage.
                D1 = Array_FindMax(STR3D(ITEM).MySupport.M)
                S(2, I) = Math.Round(D1, P3.GeneralInfo.RoundM)
                D1 = Array_FindMax(STR3D(ITEM).MySupport.Fx)
                S(3, I) = Math.Round(D1, P3.GeneralInfo.RoundF)
                S(4, I) = Math.Round(STR3D(ITEM).MySupport.StressCheckMax, 3)
                S(5, I) = Math.Round(STR3D(ITEM).Return_Weight_ForceUnits(P3), P3.GeneralInfo.RoundF + 2)
                S(6, I) = STR3D(ITEM).ReturnDescription(P3)
            Next ITEM
        Else
            Dim MyCt As Integer = -1
            Dim TOL As Double = 0.5
            For I0 = 0 To STR3D.Count - 1 'GENERATE COUNT
                Dim CanADD As Boolean = False
                If STR3D(I0).UseWaleN1 = True Then
                    ' The count pass and the fill pass below must use the same test against
                    ' Zlowest, within 0.5, on either waler connection. Otherwise the rows would
                    ' not match the ReDim size.
                    If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(I0).WL1_Index).Z, Zlowest, TOL) = True Then
                        CanADD = True
                    End If
                End If
                If STR3D(I0).UseWaleN2 = True Then
                    If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(I0).WL2_Index).Z, Zlowest, TOL) = True Then
                        CanADD = True
                    End If
                End If
                If CanADD = True Then MyCt += 1
            Next
            If OptHeaderB = True Then L0 = 2
            ' The table is laid out as S(column, row) with 7 columns. Example: 3 matching struts
            ' plus a header gives rows 0 to 4. With no matches and no header, MyCt stays -1 and
            ' the table has no rows.
            ReDim S(6, MyCt + L0)
            Dim Q1 As Integer = -1
            If OptHeaderB = True Then
                Dim I0 As Integer = 0
                ' Q1 starts at the last header row, so the first data row lands at index 2.
                ' Without a header it starts at -1 and data begins at row 0.
                Q1 = 1
                S(0, I0) = "Strut" : S(1, I0) = "Length" : S(2, I0) = "Moment" : S(3, I0) = "Axial force" : S(4, I0) = "RAT" : S(5, I0) = "Weight" : S(6, I0) = "Section"
                I0 = 1
                S(0, I0) = "Name" : S(1, I0) = "(" + P3.GeneralInfo.UnitL + ")" : S(2, I0) = "(" + P3.GeneralInfo.UnitM + ")" : S(3, I0) = "(" + P3.GeneralInfo.UnitF + ")" : S(4, I0) = "-" : S(5, I0) = "(" + P3.GeneralInfo.UnitF + ")" : S(6, I0) = "Name"
            End If
            Dim D1 As Double
            For ITEM As Integer = 0 To STR3D.Count - 1
                Dim Canadd As Boolean = False
                If STR3D(ITEM).UseWaleN1 = True Then
                    If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(ITEM).WL1_Index).Z, Zlowest, TOL) = True Then
                        Canadd = True
                    End If
                End If
                If STR3D(ITEM).UseWaleN2 = True Then
                    If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(ITEM).WL2_Index).Z, Zlowest, TOL) = True Then
                        Canadd = True
                    End If
                End If
                If Canadd = True Then
                    Q1 += 1
                    S(0, Q1) = STR3D(ITEM).Name
                    S(1, Q1) = Math.Round(STR3D(ITEM).MySupport.Lfree, 3)
                    D1 = Array_FindMax(STR3D(ITEM).MySupport.M)
                    S(2, Q1) = Math.Round(D1, P3.GeneralInfo.RoundM)
                    D1 = Array_FindMax(STR3D(ITEM).MySupport.Fx)
                    S(3, Q1) = Math.Round(D1, P3.GeneralInfo.RoundF)
                    S(4, Q1) = Math.Round(STR3D(ITEM).MySupport.StressCheckMax, 3)
                    S(5, Q1) = Math.Round(STR3D(ITEM).Return_Weight_ForceUnits(P3), P3.GeneralInfo.RoundF + 2)
                    S(6, Q1) = STR3D(ITEM).ReturnDescription(P3)
                End If
            Next ITEM

        End If

    End Sub
    Public Shared Sub GenerateHYDstrutLengths(ByRef S(,) As String, ByRef STR3D As List(Of Strut3DD), ByRef P3 As Project3D_Deep)

        'Type (mechanical or hydraulic) 
        'SectionName
        'BaseL
        'CL1
        '..
        'JL
        'CL2
        ''
        'ML
        Dim N0 As Integer = STR3D.Count - 1
        ' The table has 4 columns, and rows 0 and 1 are always headers.
        ReDim S(3, N0 + 2)
        S(0, 0) = "Strut" : S(0, 1) = "Name"

        S(1, 0) = "Type" : S(1, 1) = " "

        S(2, 0) = "Section" : S(2, 1) = "Name"

        S(3, 0) = "Segment lengths" : S(3, 1) = "(" + P3.GeneralInfo.UnitL + ")"

        For ITEM As Integer = 0 To N0
            Dim I As Integer = ITEM + 2
            S(0, I) = STR3D(ITEM).Name
            If STR3D(ITEM).StrutSectionType = 2 Then
                S(1, I) = "Timber"
            ElseIf STR3D(ITEM).StrutSectionType <> 0 Then
                ' JackType 0 is labelled Hydraulic and any other value Mechanical. Only types
                ' other than 0 and 2 read P3.HydraulicStruts.
                If P3.HydraulicStruts(STR3D(ITEM).SP_Index).JackType = 0 Then S(1, I) = "Hydraulic" Else S(1, I) = "Mechanical"
            Else
                S(1, I) = "Steel"
            End If
            If STR3D(ITEM).StrutSectionType = 2 Then
                S(2, I) = STR3D(ITEM).ReturnDescription(P3)
                S(3, I) = Math.Round(STR3D(ITEM).MySupport.Lfree, 3)
            ElseIf STR3D(ITEM).StrutSectionType <> 0 Then
                S(2, I) = P3.HydraulicStruts(STR3D(ITEM).SP_Index).Name
                S(3, I) = "L= " + CStr(Math.Round(STR3D(ITEM).MySupport.Lfree, 3)) + P3.GeneralInfo.UnitL
                ' The per-component breakdown is appended only when the strut has more than one
                ' component.
                If STR3D(ITEM).HYDcomponents.Count > 1 Then
                    Dim TSTR As String = STR3D(ITEM).GenHYDcomponentsLengthString(P3.GeneralInfo)
                    S(3, I) = S(3, I) + " " + TSTR
                End If
            Else
                S(2, I) = P3.Struts(STR3D(ITEM).SP_Index).name
                S(3, I) = Math.Round(STR3D(ITEM).MySupport.Lfree, 3)
            End If
        Next ITEM

    End Sub
    Public Function GenHYDcomponentsLengthString(ByRef MyI As ProjectInformation) As String
        Dim STR As String
        If HYDcomponents.Count > 1 Then
            For G = 0 To HYDcomponents.Count - 1
                ' Component types other than 0, 1 and 3 add nothing. Each entry ends with ", ", so
                ' the string carries a trailing separator.
                Select Case HYDcomponents(G).Type
                    Case 0
                        STR = STR + "M: " + CStr(Math.Round(HYDcomponents(G).Length, 3)) + MyI.UnitL + ", "
                    Case 3
                        STR = STR + "T: " + CStr(Math.Round(HYDcomponents(G).Length, 3)) + MyI.UnitL + ", "
                    Case 1
                        STR = STR + ", JACK: " + CStr(Math.Round(HYDcomponents(G).Length, 3)) + MyI.UnitL + ", "
                End Select
            Next
        Else
            STR = "N/A"
        End If
        Return STR
    End Function
    Public Shared Sub Explode_All(ByRef W As List(Of Strut3DD), ByRef WS As List(Of Strut), ByRef P3 As Project3D_Deep)
        'preforms run to check all UNIQUE TO SAME strut level, do one rime per project - this will EXPLODE or SEPARATE all stuts that have 
        'different elevation into separate sections
        'empty list references are allowed for now
        'first get list of data to be checked for uniqueness
        If W Is Nothing Then Exit Sub
        If W.Count - 1 >= 0 Then
            Dim IsUnique(W.Count - 1) As Boolean
            ' The scan restarts from index 0 after every split, because splitting reassigns
            ' SP_Index values and changes which entries are duplicates. The loop only exits once a
            ' full pass finds no shared SP_Index.
            Do
                For I = 0 To W.Count - 1
                    IsUnique(I) = W(I).IsUnique(W, I)
                    If IsUnique(I) = False AndAlso W(I).StrutSectionType = 0 Then ExlodeSameStrutList(I, W, WS) : GoTo TAG_JumpHere
                Next
                Exit Do
TAG_JumpHere:
            Loop
        End If
    End Sub
    Private Function IsUnique(ByRef W As List(Of Strut3DD), ByRef MyIndx As Integer) As Boolean
        Dim J1 As Integer
        IsUnique = True
        For J1 = 0 To W.Count - 1
            If J1 <> MyIndx Then
                If W(J1).SP_Index = Me.SP_Index AndAlso W(J1).StrutSectionType = Me.StrutSectionType Then IsUnique = False : Exit For
            End If
        Next J1
    End Function

    Private Shared Sub ExlodeSameStrutList(ByRef MyIndx As Integer, ByRef W As List(Of Strut3DD), ByRef WS As List(Of Strut))
        'SAME STRUT DEFINED HERE AS SAME SECTION IN WALE
        'called only in case same strut is defined at different elevation and therefore should be split into several entries
        Dim J1 As Integer
        Dim Q1 As Integer
        Dim LST() As Integer

        Dim iStrut As Integer = W(MyIndx).SP_Index
        ReturnSameStrutIndex(iStrut, W, LST, 0)
        If LST Is Nothing Then Exit Sub
        Q1 = WS.Count - 1
        For J1 = 0 To LST.GetUpperBound(0)
            ' The entry at MyIndx keeps the original section, and every other matching entry gets
            ' its own new copy. Example: WS holds 4 entries, LST = {1, 5} and MyIndx = 1. Then
            ' W(5) moves to SP_Index 4, and WS(4) is named "S4".
            If LST(J1) <> MyIndx Then 'not needed really
                Q1 += 1
                WS.Add(New Strut)
                WS(Q1) = WS(iStrut)
                WS(Q1).name = "S" + CStr(Q1)
                W(LST(J1)).SP_Index = Q1
            End If
        Next J1
    End Sub

    Private Shared Sub ReturnSameStrutIndex(ByRef iStrut As Integer, ByRef W As List(Of Strut3DD), ByRef LST() As Integer, ByRef IsHYD As Integer)
        ' Same strut defined here as tied to the same waler-section in 3D and has same 2D definition
        LST = Nothing
        Dim Q As Integer = -1
        For J1 = 0 To W.Count - 1
            ' A match needs both the same SP_Index and the same StrutSectionType. LST stays
            ' Nothing when nothing matches.
            If W(J1).SP_Index = iStrut And W(J1).StrutSectionType = IsHYD Then Q += 1 : ReDim Preserve LST(Q) : LST(Q) = J1
        Next J1
    End Sub

    Public Shared Function ReturnIndexesAttachedToWaler(ByRef W As List(Of Strut3DD), ByRef WLTAG As String, Optional TYPE_TO_MATCH As Integer = 0) As List(Of Integer)
        'returns all 3D strut levels for strut component connected to same waler section in waleset
        'CAN BE MULTIPLE SO RETURNED AS LIST BUT IN PRACTICE THAT IS RARE
        Dim L As New List(Of Integer)
        For I = 0 To W.Count - 1
            ' Only the first waler connection (WL1_TAG) is matched. A strut linked through its
            ' second connection alone is not returned.
            If W(I).UseWaleN1 = True AndAlso W(I).GENERALTYPE = TYPE_TO_MATCH AndAlso W(I).WL1_TAG = WLTAG Then L.Add(I)
        Next
        Return L
    End Function
    Public Shared Function ReturnIndexesAttachedToWalerForStage(ByRef W As List(Of Strut3DD), ByRef WLTAG As String, ByRef MyN As Integer,
                                                                Optional TYPE_TO_MATCH As Integer = 0) As List(Of Integer)

        'returns all 3D strut levels for strut component connected to same waler section in waleset that are active

        Dim L As New List(Of Integer)
        For I = 0 To W.Count - 1
            If W(I).ReturnIsActive(MyN) = True Then
                If W(I).UseWaleN1 = True AndAlso W(I).GENERALTYPE = TYPE_TO_MATCH AndAlso W(I).WL1_TAG = WLTAG Then L.Add(I)
            End If
        Next
        Return L
    End Function

    Public Shared Sub OptimizeAllStruts(ByRef S3 As List(Of Strut3DD), ByRef SEC() As Strut, ByRef MyR As DEEP_Redesign, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        'only optimise unique strut--> the ones in the list
        Try
            Dim UB As Integer = S3.Count - 1
            If UB < 0 Then Exit Sub
            Dim DONT_DO(UB) As Boolean
            Dim RESULT As Boolean
            Dim SEMILST(UB, UB) As Boolean 'Allows first search for matches only one time and also makes sure that "None of the same struts are optimized first"
            Dim LST() As Integer = Nothing

            For I = 0 To UB
                LST = Nothing
                ReturnSameStrutIndex(S3(I).SP_Index, S3, LST, S3(I).StrutSectionType)
                For J = 0 To LST.GetUpperBound(0)
                    Dim MyV As Integer = LST(J)
                    SEMILST(I, MyV) = True
                Next
            Next


            For I = 0 To UB
                For J = 0 To UB
                    ' DONT_DO makes each group that shares SP_Index and type go through
                    ' optimization only once. Type 1 is never optimized.
                    If DONT_DO(J) = False And S3(J).StrutSectionType <> 1 Then
                        RESULT = S3(J).OptimizeStruts3D(S3, SEC, J, DS, P3)
                        DONT_DO(J) = True
                        ' SP_Index is read again after optimizing, since a timber or type 2 result
                        ' can move the group to a new section index.
                        ReturnSameStrutIndex(S3(J).SP_Index, S3, LST, S3(J).StrutSectionType)

                        For IJK = 0 To LST.GetUpperBound(0)
                            DONT_DO(LST(IJK)) = True

                        Next
                    End If
                Next
            Next
        Catch ex As Exception
            ' The error is shown and not rethrown. Groups already optimized keep their new
            ' sections.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName + ":  Error in optimization")
        End Try
    End Sub

    Public Function OptimizeStruts3D(ByRef S3 As List(Of Strut3DD), ByRef MySTRS() As Strut, ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
        'FOR STEEL IT WILL COLLECT THE DESIGN VLAUES FROM FIRST SECTION IN P3 for now
        'we must separate S***R stuts->optimized AGAIN since there is connection issue its useless!!! 
        'If yes then we must configure checking ALL struts INCLUDING and NOT JUST YOURSELF!!!
        'AND BOTTOM LINE BOTH S3 AMND STRUTS are already passed so we just need one sigle index 
        If S3(MyIndex).StrutSectionType = 1 Then Exit Function
        Dim biggestStrutIndex As Integer
        Dim RESULT As Boolean
        Dim MySameLST() As Integer = Nothing

        ReturnSameStrutIndex(S3(MyIndex).SP_Index, S3, MySameLST, S3(MyIndex).StrutSectionType)
        ' Only the group member with the highest StressCheckMax is designed. Its result reaches
        ' the others through the shared SP_Index. When every ratio is 0 or below, the first member
        ' of LST is used.
        biggestStrutIndex = ReturnCriticalStrut3D(S3, MySameLST)
        S3(biggestStrutIndex).ReturnCriticalStage()

        ' The steel code and size standard always come from DesignSections(0), whatever DS is
        ' passed in.
        Dim I_SteelCode_BEAMS As Integer = P3.DesignSections(0).SteelCodeIndex
        Dim I_SizeStandard_BEAMS As Integer = P3.DesignSections(0).SizeStandard
        RESULT = S3(biggestStrutIndex).OptimizeStrut3D(MySTRS, Nothing, SteelCodes(I_SteelCode_BEAMS), P3.DesignSections(0).DEEP_RED, I_SizeStandard_BEAMS, DS, P3)


        If RESULT = True Then
            Dim DUM = S3(MyIndex).StrutSectionType
            ' For type 2, optimization can move the critical strut to a new section index. The
            ' other group members are re-pointed to it so they stay on one section.
            If DUM = 2 Then
                If MySameLST Is Nothing = False Then
                    For I = 0 To MySameLST.GetUpperBound(0)
                        S3(MySameLST(I)).SP_Index = S3(biggestStrutIndex).SP_Index

                    Next
                End If
            End If

        End If
        Return RESULT
    End Function
    Public Function OptimizeStrut3D(ByRef MySTRS() As Strut, ByRef MyResult As String, ByRef MyC As Steel_Code, ByRef RED_P As DEEP_Redesign,
                                     ByRef MySizeStandard As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
        'SAFETY FACTOR  USING MULTIPLYING LOADS TO HYD STRUT AXIAL LOADS WITH FACTOR!!! FOR NOW!!
        'only one value is returned (THE STRUT IS ALREADY LINKED BACK!!! SO WE DONT NEED MORE THAN ONE!!!)
        'fS is factor of saftey !!!! NEW !!!!
        Dim RESULT As Boolean

        Dim MyN As Integer = ReturnCriticalStage()
        Dim MyFS As Double = 1
        MyFS = Return_STR_SafetyFactor(MyN, DS, MyC)
        ' Type 1 falls through both cases, so hydraulic struts return False without any resizing.
        Select Case StrutSectionType
            Case 0 'Steel

                RESULT = OptimizeStrut3D(MyN, MySTRS, MyResult, MyC, RED_P.STR_KeepSame, RED_P.STR_KeepSame, RED_P.STR_Dplus, RED_P.STR_Dminus,
                    RED_P.STR_DPmin, RED_P.STR_DPmax, RED_P.STR_DPs, RED_P.STR_Tpmin, RED_P.STR_Tpmax, RED_P.STR_TP_DT, MySizeStandard, MyFS, P3)


            Case 2 'TIMBER WOODEN
                Dim DUMMY As Boolean = OptimizeStrut3DTimber(MyN, P3.TimberStrutSections(SP_Index), MyResult, TimberCodes(DS.TimberCodeIndex), MyFS, P3)
                If DUMMY = True Then RESULT = True

        End Select


        Return RESULT
    End Function
    Public Function OptimizeStrut3D(ByRef MyN As Integer, ByRef MySTRS() As Strut, ByRef MyResult As String, ByRef MyC As Steel_Code, ByVal keepSameDepth As Boolean,
                                      ByVal KeepWithinLimits As Boolean, ByRef Dplus As Double, ByRef Dminus As Double, ByRef Dmin As Double, ByRef Dmax As Double, ByRef DR As Double, ByRef Tmin As Double, ByRef Tmax As Double, ByRef DT As Double, ByRef MySizeStandard As Integer,
                                      ByRef MyFS As Double, ByRef P3 As Project3D_Deep) As Boolean
        'NOTES FOR MODIFICATION OF STRUT OPTIMIZATION
        ' : we need array of angles and xSlope array since beam is not supported
        'MyN = stage to optimize for
        'Array for strut axial load --> used from Me.MySupport
        'array of X(beam raking angle, in case of Strut on Slope function should return failure
        'Array of Y angles  in case of strut as beam (vertical, steel wall retaining is out piles in beam function are free on top)

        'however this function only gets single values for beam load and it calculates beams onyl so critical load should be calculated ahead of time here!!!
        '==================================================================================================================================
        '   FS array (if strut is in compression from Mysupport SO IT IS USED SIMULTANEOUSLLY WITH SUM FROM BEAM LOAD --> LOOK BELOW
        'LOAD must be calculated for given stage FOR given strut!!! (not from support--> THERE WE HAVE ADDITIONAL LIVE LOAD SO FAR we kep that OUT!!!
        'inclusin of the live load in the support class may be a mistake!!csince idf=l we have both support and separate load
        Dim MyS As New Beam_Check
        Dim I3 As Integer = SP_Index
        MyS.AnA = 0
        MyS.AnB = 0
        MyS.Cb = 1
        MyS.CmX = 1
        MyS.CmY = 1
        MyS.Kx = 1
        MyS.Ky = 1
        MyS.Lb = Me.MySupport.Lfree
        MyS.Lx = Me.MySupport.Lfree
        MyS.Ly = MyS.Lx
        MyS.Ltotal = MyS.Lx
        MyS.UseAngleA = True 'means beam in compression (strut) - will be ingored by function only needed if we have distributed load in beam
        MyS.AnB = MySTRS(I3).BM.Rotation 'variu bvalues pf Y changeb based on direction-->WE MUST ADD THIS OR BASE VALUE HERE FOR 
        MyS.IncludeWeight = True
        If Me.MySupport.UseCustomUnbraced = True Then
            ' With custom unbraced lengths, a 90 degree rotation swaps the vertical and horizontal
            ' lengths between Lx and Ly. Any other rotation uses the same mapping as 0. Lb is
            ' always the smaller of the two.
            If MySTRS(I3).BM.Rotation = 0 Then
                MyS.Lx = Me.MySupport.LuV
                MyS.Ly = Me.MySupport.LuH
                MyS.Lb = Math.Min(Me.MySupport.LuV, Me.MySupport.LuH)

            ElseIf MySTRS(I3).BM.Rotation = 90 Then
                MyS.Lx = Me.MySupport.LuH
                MyS.Ly = Me.MySupport.LuV
                MyS.Lb = Math.Min(Me.MySupport.LuV, Me.MySupport.LuH)
            Else

                MyS.Lx = Me.MySupport.LuV
                MyS.Ly = Me.MySupport.LuH
                MyS.Lb = Math.Min(Me.MySupport.LuV, Me.MySupport.LuH)
            End If
        End If
        Dim CanOpt As Boolean
        Dim MyBeam As SteelBeam
        Pass_Strut_To_Beam(MySTRS(I3), MyBeam)
        ' This overrides the AnB set from the rotation above. Types 0 and 3 use 90 minus the
        ' rotation, and all other types use 0.
        If MySTRS(I3).BM.Type = 0 Or MySTRS(I3).BM.Type = 3 Then 'for other types
            MyS.AnB = 90 - MySTRS(I3).BM.Rotation
        Else 'for WideFlange just for the moment--> we need internal lin values for breams that are WF PROBABLY make a slot in the type?????
            MyS.AnB = 0
        End If
        Dim AX As Double = Me.MySupport.Fx(MyN) 'THIS IS THE GOVERNING FORCE!!!
        Dim MyBL As New BeamLoad
        MyBL.Mx = 0 'not on strut
        MyBL.P = AX
        Dim MatIndex As Integer = MySTRS(SP_Index).SteelMatIndex
        Dim StrutNAME As String = "Optimize strut " + Me.Name + " with length L= " + CStr(Math.Round(MyS.Ltotal, 3)) + P3.GeneralInfo.UnitL
        'SAFETY FACTOR EXTERNAL:
        If MyFS <> 1 Then
            ' The safety factor scales the axial load before design. Example: Fx = 200 at the
            ' critical stage with MyFS = 1.5 gives P = 300.
            MyBL.P *= MyFS
        End If
        'RUN OPTIMIZATION (TYPE must be correctly assigned---> moved out of here
        If MyBeam.Type = 0 And System.Math.Abs(AX) > 0 Then

            CanOpt = Optimize_Steel_Beam(MyBeam, MyBL, MyS, MyResult, MyC, keepSameDepth, KeepWithinLimits, Dplus, Dminus, P3.GeneralInfo.UnitSystem, P3.GeneralInfo, MySizeStandard, MatIndex,
                                                 1, 0, StrutNAME, P3.Steel, Nothing, P3.DesignSections(0).DEEP_RED.STR_KLR_MAX, False)
            ' On success the strut takes the beam's designation as its name and section. Every
            ' strut pointing at this SP_Index sees the change.
            If CanOpt = True Then
                Pass_Beam_To_Strut(MyBeam, MySTRS(I3))
                MySTRS(I3).name = MyBeam.DES
                MySTRS(I3).BM.Section = MyBeam.DES
            End If
        End If
        If MyBeam.Type = 1 And System.Math.Abs(AX) > 0 Then
            CanOpt = Optimize_Steel_Pipe(MyBeam, MyBL, MyS, MyResult, MyC, keepSameDepth, KeepWithinLimits, Dmax, Dmin, DR, Tmin, Tmax, DT, P3.GeneralInfo.UnitSystem, P3.GeneralInfo, MatIndex,
                                                 1, 0, StrutNAME, P3.Steel, P3.DesignSections(0).DEEP_RED.STR_KLR_MAX, False)
            If CanOpt = True Then
                Pass_Beam_To_Strut(MyBeam, MySTRS(I3))
                MySTRS(I3).name = MyBeam.DES
                MySTRS(I3).BM.Section = MyBeam.DES
            End If
        End If

        Return CanOpt
    End Function

    Public Function OptimizeStrut3DTimber(ByRef MyN As Integer, ByRef WLS As TimberSection,
                                          ByRef MyResult As String, ByRef MyC As TimberDesignCode,
                                          ByRef MyFS As Double, ByRef P3 As Project3D_Deep) As Boolean

        Dim MyS As New Beam_Check
        Dim I3 As Integer = SP_Index
        Dim MyNewTimberStrutSectionIndex As Integer = -1
        MyS.AnA = 0
        MyS.AnB = 0
        MyS.Cb = 1
        MyS.CmX = 1
        MyS.CmY = 1
        MyS.Kx = 1
        MyS.Ky = 1
        MyS.Lb = Me.MySupport.Lfree
        MyS.Lx = Me.MySupport.Lfree
        MyS.Ly = MyS.Lx
        MyS.Ltotal = MyS.Lx
        MyS.UseAngleA = True
        MyS.IncludeWeight = True

        ' Unlike steel, timber maps LuV to Lx and LuH to Ly whatever the rotation.
        If Me.MySupport.UseCustomUnbraced = True Then
            MyS.Lx = Me.MySupport.LuV
            MyS.Ly = Me.MySupport.LuH
            MyS.Lb = Math.Min(Me.MySupport.LuV, Me.MySupport.LuH)
        End If
        Dim AX As Double = Me.MySupport.Fx(MyN)

        Dim MyBL As New BeamLoad
        MyBL.Mx = 0 'not on strut
        MyBL.P = AX
        'TIMBER: ADD BM FROM INTERNAL WEIGHT
        DL_Moments(MyS, WLS.GetWeight(P3.Timber, P3.GeneralInfo), MyBL.MxDL, MyBL.MyDL) 'REQUIRES TIMBER SECTION

        Dim StrutNAME As String = "Optimize strut " + Me.Name + " at El. " + CStr(Math.Round(Me.ReturnMyElevation(P3.NODES, P3.WaleSegments, P3.Struts3D), 3)) + P3.GeneralInfo.UnitL
        Dim Deadload As New TimberPileSTRdesign
        MyNewTimberStrutSectionIndex = Deadload.Optimize(P3.TimberStrutSections, WLS, MyBL, MyS, P3.GeneralInfo,
                                                         MyC, MyFS, "Timber strut optimization from existing sections",
                                                         True, True, True, P3.Timber)

        ' SP_Index changes only for a non-negative section index. Any other result leaves the current
        ' timber section in place.
        If MyNewTimberStrutSectionIndex >= 0 Then
            SP_Index = MyNewTimberStrutSectionIndex
        End If
        Return MyNewTimberStrutSectionIndex >= 0
    End Function
    'PROCEDURE
    'Calculates the active stage that produces the laregst axial load
    Public Function ReturnCriticalStage() As Integer
        ReturnCriticalStage = 0
        Dim TL As Double
        ' The loop bounds come from IsActive, so StressCheck must hold at least that many stages.
        ' The comparison is strict, so on ties the earliest stage wins. If every ratio is 0 or
        ' below, stage 0 is returned.
        For J = 0 To Me.IsActive.GetUpperBound(0)
            If Me.MySupport.StressCheck(J) > TL Then TL = Me.MySupport.StressCheck(J) : ReturnCriticalStage = J
        Next 'J

    End Function
    Public Function ReturnCriticalStrut3D(ByRef S3 As List(Of Strut3DD)) As Integer
        Dim ret As Integer = -1
        Dim rat As Double
        If S3 Is Nothing = False Then
            For I = 0 To S3.Count - 1
                ' This returns -1 when the list is empty or no strut has a positive
                ' StressCheckMax.
                If S3(I).MySupport.StressCheckMax > rat Then
                    ret = I
                    rat = S3(I).MySupport.StressCheckMax
                End If
            Next
        End If
        Return ret
    End Function
    Public Function ReturnCriticalStrut3D(ByRef S3 As List(Of Strut3DD), ByRef LST() As Integer) As Integer
        Dim ret As Integer = LST(0)
        Dim rat As Double
        For I As Integer = 0 To LST.GetUpperBound(0)
            If S3(LST(I)).MySupport.StressCheckMax > rat Then
                rat = S3(LST(I)).MySupport.StressCheckMax
                ret = LST(I)
            End If
        Next
        Return ret
    End Function

End Class 'Strut3DD

End Module 'MOD_Struts3D
