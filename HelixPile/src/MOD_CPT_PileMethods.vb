''' <summary>
''' Defines catalogues of CPT-based pile capacity rules and evaluates them. Each CPT_PileMethod
''' holds a name, the pile and soil type codes it covers, a tip or side flag and its relations in
''' CapMethods, each relation being a CPT_Equation_Parameters. The Set...From_ subs fill the
''' instance they run on, while the Set...Methods_ subs create new instances, fill each one and
''' append them to the list passed in. The two IsApplicable functions test a pile or soil code
''' against an entry. ReturnVal converts a CPT reading to the relation's unit system, evaluates a
''' point table through Find_VALatX or the expression alpha*(x-x1)^m+b with optional bounds, and
''' scales the result back. Setup subs append to lists rather than replacing them, so each should
''' run once on a new instance.
''' </summary>
Module MOD_CPT_PileMethods
    ''' <summary>
    ''' Range pair held in FinesLimits; members declared with Dim inside a Structure are Public, so
    ''' MinVal and MaxVal can be read by any caller.
    ''' </summary>
    Public Structure SoilFinesLimits
        Dim MinVal As Double
        Dim MaxVal As Double
    End Structure
    ''' <summary>
    ''' One relation from a CPT reading x to a result, given either as a point table (IsDefinedPTS)
    ''' or as the closed form in ReturnValEquation; ReturnVal is the entry point and also handles
    ''' unit conversion.
    ''' </summary>
    Public Class CPT_Equation_Parameters
        ''' <summary>
        ''' Codes for the CPT reading the relation takes as input, matching the IsRelatedTo_
        ''' constants of CPT_PileMethod; every setup in this module adds 0.
        ''' </summary>
        Public IsRelatedTo As New List(Of Integer)
        ''' <summary>
        ''' A 1-based unit system code that must be at least 1, because ReturnVal indexes
        ''' UnitConvert with UnitSystem - 1.
        ''' </summary>
        Public UnitSystem As Integer
        ''' <summary>
        ''' Slope of the closed form alpha * (x - x1) ^ m + b; with x1, m and b left at their
        ''' defaults the relation is simply alpha * x.
        ''' </summary>
        Public alpha As Double 'equation parameters
        Public x1 As Double 'equation parameters
        ''' <summary>
        ''' Defaults to 1, and x1 and b default to 0, so a setup that only assigns alpha evaluates
        ''' to a straight line through the origin.
        ''' </summary>
        Public m As Double = 1 'equation parameters

        Public b As Double 'equation parameters

        ''' <summary>
        ''' Chooses the branch in ReturnVal: True reads xVal and yVal through ReturnValPath, and
        ''' False uses alpha, x1, m, b and the optional bounds.
        ''' </summary>
        Public IsDefinedPTS As Boolean 'flag to say that is defined by data points
        ''' <summary>
        ''' xVal and yVal are paired by index, and ReturnValPath treats xVal(0) as the smallest and
        ''' the last element as the largest x; elements that are never assigned stay 0.
        ''' </summary>
        Public xVal() As Double 'vector containing the x values 
        Public yVal() As Double 'vector containing the y values 

        ''' <summary>
        ''' Optional bounds that only ReturnValEquation applies; point tables ignore them.
        ''' </summary>
        Public HasMax As Boolean
        Public ValMax As Double
        Public HasMin As Boolean
        Public ValMin As Double

        ''' <summary>
        ''' Evaluates the relation for a CPT value given in the project's unit system. When the two
        ''' systems differ, x is multiplied by f, the ratio of the two UnitConvert(...).S factors,
        ''' the relation is evaluated, and the result is divided by f, so input and output scale by
        ''' the same factor. Example: with f = 2, an input of 100 is evaluated at 200, and a result
        ''' of 80 comes back as 40. Xunconverted is ByRef but is only read, because the work is done
        ''' on the copy myVal.
        ''' </summary>
        Public Function ReturnVal(ByRef Xunconverted As Double, ByRef MyI As ProjectInformation) As Double
            Dim f As Double = 1.0
            Dim myVal As Double = Xunconverted
            ' f stays 1.0 when the systems match, which also lets the back-conversion at the end
            ' be skipped.
            If MyI.UnitSystem <> Me.UnitSystem Then 'the author of this function has designed the xVal and yVal vector based on one unit, however we assume here that the unit specified in mypileinfo
                'is different, so I need to multiply by a coefficient
                f = UnitConvert(MyI.UnitSystem - 1).S / UnitConvert(Me.UnitSystem - 1).S
                myVal = myVal * f 'converted to same Unit as the function designe
            End If
            ' A point table takes priority; when IsDefinedPTS is True, alpha, x1, m, b and the
            ' bounds are not read.
            If Me.IsDefinedPTS Then
                ReturnVal = Me.ReturnValPath(myVal)
            Else
                ReturnVal = Me.ReturnValEquation(myVal)
            End If
            ' Scaling back gives the result the unit of the input, and any constant part is scaled
            ' as well; with f = 2, for example, a ValMax of 150 reached inside the equation comes
            ' back as 75.
            If f <> 1.0 Then 'and I convert back accordingly
                ReturnVal = ReturnVal * (1.0 / f)
            End If
        End Function

        ''' <summary>
        ''' function to return the coefficientw
        ''' </summary>
        Public Function ReturnValEquation(ByRef x As Double) As Double
            ' With the defaults x1 = 0 and m = 1 this is alpha * x + b. Example using the FHWA
            ' GEC8 baseline side setup (alpha 0.01, b 0.8, max 4.4): x = 200 gives 2.8, and x =
            ' 400 gives 4.8, which the bound cuts to 4.4. For x below x1 with a non-integer m, the
            ' power gives NaN, and Math.Min and Math.Max pass NaN through.
            ReturnValEquation = alpha * (x - x1) ^ m + b
            ' The upper bound is applied before the lower one, so if ValMin were above ValMax the
            ' result would be ValMin.
            If Me.HasMax Then
                ReturnValEquation = Math.Min(ReturnValEquation, Me.ValMax)
            End If
            If Me.HasMin Then
                ReturnValEquation = Math.Max(ReturnValEquation, Me.ValMin)
            End If
        End Function
        ''' <summary>
        ''' function to return the constant values from a pts function
        ''' </summary>

        Public Function ReturnValPath(ByRef x As Double) As Double
            'preparing the i/O values since I pass by reference
            Dim FoundIdx As Integer = 0
            ' The function's own return variable is passed by reference along with the tables, x
            ' and FoundIdx, so the lookup can write its result directly into it; the Boolean it
            ' returns decides whether the end clamps below are tried.
            If Not Find_VALatX(xVal, yVal, x, ReturnValPath, FoundIdx) Then 'only assign if not found
                'Code below kept because smehow this case is not granted by the function above
                If x < Me.xVal(0) Then
                    ' Below the first point the first y is held; in every table here xVal(0) is 0,
                    ' so only a negative reading reaches this branch.
                    ReturnValPath = yVal(0)
                ElseIf x > Me.xVal(xVal.GetUpperBound(0)) Then
                    ' Above the last point the last y is held, so a reading of 50000 on an LCPC
                    ' table that ends at 40000 returns the value stored at 40000. If the lookup
                    ' fails for an x inside the table, neither branch runs and the result is
                    ' whatever the lookup left in it.
                    ReturnValPath = yVal(yVal.GetUpperBound(0))
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' A named capacity rule: the pile and soil codes it covers, whether it gives tip values (IsTip
    ''' True) or side values, and its relations in CapMethods; every setup sub here adds exactly one
    ''' relation. The Set...Methods_ subs never read or change Me and only build new instances for
    ''' the list they receive.
    ''' </summary>
    Public Class CPT_PileMethod
        Public Name As String
        ''' <summary>
        ''' Holds raw integers taken from both PileGeneralTypes and PileSubTypes, so
        ''' IsApplicableToPileType matches by numeric value only; an empty list means every pile
        ''' type.
        ''' </summary>
        Public PileType As New List(Of Integer)
        Public CapMethods As New List(Of CPT_Equation_Parameters)
        ''' <summary>
        ''' Soil codes from SoilSubTypes; an empty list means every soil, which is the case for
        ''' several setups below, such as NEN 6743, the DD pile ranges and the LCPC Clays, SILT and
        ''' CHALK GroupIIA side rules.
        ''' </summary>
        Public SoilTypes As New List(Of Integer)
        Public FinesLimits As New List(Of SoilFinesLimits)
        ''' <summary>
        ''' Codes for the CPT reading that a relation takes, stored in
        ''' CPT_Equation_Parameters.IsRelatedTo; the setups here write the literal 0 instead of
        ''' using IsRelatedTo_qc.
        ''' </summary>
        Public Const IsRelatedTo_qc = 0
        Public Const IsRelatedTo_qt = 1
        Public Const IsRelatedTo_fs = 2
        ''' <summary>
        ''' False by default, so side setups that never assign it are treated as side rules.
        ''' </summary>
        Public IsTip As Boolean
        ''' <summary>
        ''' Builds the seven LPCL side rules, three clay-silt curves followed by four sand-gravel
        ''' curves, each on a new instance, and appends them to L in that order; calling it twice
        ''' appends duplicates.
        ''' </summary>
        Public Sub SetSideMethods_LPCL(ByRef L As List(Of CPT_PileMethod))
            Dim M As New CPT_PileMethod
            M.SetSideFrom_LPCL_ClaySilts_Curve1()
            L.Add(M)
            Dim m2 As New CPT_PileMethod
            m2.SetSideFrom_LPCL_ClaySilts_Curve2()
            L.Add(m2)
            Dim m3 As New CPT_PileMethod
            m3.SetSideFrom_LPCL_ClaySilts_Curve3()
            L.Add(m3)
            Dim m4 As New CPT_PileMethod
            m4.SetSideFrom_LPCL_SandGravel_Curve1()
            L.Add(m4)
            Dim m5 As New CPT_PileMethod
            m5.SetSideFrom_LPCL_SandGravel_Curve2()
            L.Add(m5)
            Dim m6 As New CPT_PileMethod
            m6.SetSideFrom_LPCL_SandGravel_Curve3()
            L.Add(m6)
            Dim m7 As New CPT_PileMethod
            m7.SetSideFrom_LPCL_SandGravel_Curve4()
            L.Add(m7)
        End Sub
        ''' <summary>
        ''' Clay-silt curve 1 is a point table in GC units that maps qc to a side value. Index 0 of
        ''' the arrays is never assigned, so the table starts at (0, 0) and rises to the first
        ''' listed point at 250.
        ''' </summary>
        Public Sub SetSideFrom_LPCL_ClaySilts_Curve1()
            Me.Name = "LPC Method for Clay-silts, Graph 1"
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC
            ' ReDim with an upper bound of 11 gives indices 0 to 11; the values below are filled
            ' from index 1 onward.
            ReDim M2.xVal(11), M2.yVal(10) 'ReDim
            M2.xVal(1) = 250
            M2.xVal(2) = 500
            M2.xVal(3) = 1000
            M2.xVal(4) = 1500
            M2.xVal(5) = 2000
            M2.xVal(6) = 3000
            M2.xVal(7) = 4000
            M2.xVal(8) = 5000
            M2.xVal(9) = 6000
            M2.xVal(10) = 7000
            M2.xVal(11) = 8000

            M2.yVal(1) = 13
            M2.yVal(2) = 21
            M2.yVal(3) = 34.7
            M2.yVal(4) = 36.7
            M2.yVal(5) = 38
            M2.yVal(6) = 38.8
            M2.yVal(7) = 40
            M2.yVal(8) = 40.5
            M2.yVal(9) = 41.5
            M2.yVal(10) = 41.8
            CapMethods.Add(M2)
        End Sub
        ''' <summary>
        ''' Uses the same qc points and soil codes as curve 1; only the Name and the y values
        ''' differ, and they are higher here.
        ''' </summary>
        Public Sub SetSideFrom_LPCL_ClaySilts_Curve2()
            Me.Name = "LPC Method for Clay-silts, Graph 2"
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC
            ReDim M2.xVal(11), M2.yVal(11) 'ReDim
            M2.xVal(1) = 250
            M2.xVal(2) = 500
            M2.xVal(3) = 1000
            M2.xVal(4) = 1500
            M2.xVal(5) = 2000
            M2.xVal(6) = 3000
            M2.xVal(7) = 4000
            M2.xVal(8) = 5000
            M2.xVal(9) = 6000
            M2.xVal(10) = 7000
            M2.xVal(11) = 8000

            M2.yVal(1) = 21
            M2.yVal(2) = 39.5
            M2.yVal(3) = 61
            M2.yVal(4) = 73
            M2.yVal(5) = 80
            M2.yVal(6) = 84.8
            M2.yVal(7) = 86.5
            M2.yVal(8) = 88.8
            M2.yVal(9) = 91
            M2.yVal(10) = 84
            M2.yVal(11) = 96
            CapMethods.Add(M2)
        End Sub
        ''' <summary>
        ''' Third clay-silt curve on the same qc points, with the highest values of the three,
        ''' ending at 130.
        ''' </summary>
        Public Sub SetSideFrom_LPCL_ClaySilts_Curve3()
            Me.Name = "LPC Method for Clay-silts, Graph 3"
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC
            ReDim M2.xVal(11), M2.yVal(11) 'ReDim
            M2.xVal(1) = 250
            M2.xVal(2) = 500
            M2.xVal(3) = 1000
            M2.xVal(4) = 1500
            M2.xVal(5) = 2000
            M2.xVal(6) = 3000
            M2.xVal(7) = 4000
            M2.xVal(8) = 5000
            M2.xVal(9) = 6000
            M2.xVal(10) = 7000
            M2.xVal(11) = 8000

            M2.yVal(1) = 28.5
            M2.yVal(2) = 53.5
            M2.yVal(3) = 80
            M2.yVal(4) = 95
            M2.yVal(5) = 105
            M2.yVal(6) = 114.8
            M2.yVal(7) = 120
            M2.yVal(8) = 123
            M2.yVal(9) = 125
            M2.yVal(10) = 128
            M2.yVal(11) = 130
            CapMethods.Add(M2)
        End Sub
        ''' <summary>
        ''' The sand-gravel curves share an x column that reaches 40000, five times the clay-silt
        ''' range, and apply to the SP and GP soil codes; index 0 again stays (0, 0).
        ''' </summary>
        Public Sub SetSideFrom_LPCL_SandGravel_Curve1()
            Me.Name = "LPC Method for Sands-Gravels, Graph 1"
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC

            ReDim M2.xVal(11), M2.yVal(11) 'ReDim
            M2.xVal(1) = 1250
            M2.xVal(2) = 2500
            M2.xVal(3) = 5000
            M2.xVal(4) = 7500
            M2.xVal(5) = 10000
            M2.xVal(6) = 15000
            M2.xVal(7) = 20000
            M2.xVal(8) = 25000
            M2.xVal(9) = 30000
            M2.xVal(10) = 35000
            M2.xVal(11) = 40000

            M2.yVal(1) = 15
            M2.yVal(2) = 23
            M2.yVal(3) = 31
            M2.yVal(4) = 36
            M2.yVal(5) = 37.5
            M2.yVal(6) = 38
            M2.yVal(7) = 38.7
            M2.yVal(8) = 39
            M2.yVal(9) = 40
            M2.yVal(10) = 40
            M2.yVal(11) = 40
            CapMethods.Add(M2)
        End Sub
        ''' <summary>
        ''' Second sand-gravel curve on the same x column, rising to 96 at 40000.
        ''' </summary>
        Public Sub SetSideFrom_LPCL_SandGravel_Curve2()
            Me.Name = "LPC Method for Sands-Gravels, Graph 2"
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC
            ReDim M2.xVal(11), M2.yVal(11) 'ReDim
            M2.xVal(1) = 1250
            M2.xVal(2) = 2500
            M2.xVal(3) = 5000
            M2.xVal(4) = 7500
            M2.xVal(5) = 10000
            M2.xVal(6) = 15000
            M2.xVal(7) = 20000
            M2.xVal(8) = 25000
            M2.xVal(9) = 30000
            M2.xVal(10) = 35000
            M2.xVal(11) = 40000

            M2.yVal(1) = 23
            M2.yVal(2) = 43
            M2.yVal(3) = 65
            M2.yVal(4) = 76.5
            M2.yVal(5) = 82.5
            M2.yVal(6) = 92
            M2.yVal(7) = 93.2
            M2.yVal(8) = 94
            M2.yVal(9) = 94.5
            M2.yVal(10) = 95
            M2.yVal(11) = 96
            CapMethods.Add(M2)
        End Sub
        ''' <summary>
        ''' Third sand-gravel curve, ending at 135.
        ''' </summary>
        Public Sub SetSideFrom_LPCL_SandGravel_Curve3()
            Me.Name = "LPC Method for Sands-Gravels, Graph 3"
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC
            ReDim M2.xVal(11), M2.yVal(11) 'ReDim
            M2.xVal(1) = 1250
            M2.xVal(2) = 2500
            M2.xVal(3) = 5000
            M2.xVal(4) = 7500
            M2.xVal(5) = 10000
            M2.xVal(6) = 15000
            M2.xVal(7) = 20000
            M2.xVal(8) = 25000
            M2.xVal(9) = 30000
            M2.xVal(10) = 35000
            M2.xVal(11) = 40000

            M2.yVal(1) = 28.8
            M2.yVal(2) = 54
            M2.yVal(3) = 85
            M2.yVal(4) = 104
            M2.yVal(5) = 114
            M2.yVal(6) = 124.5
            M2.yVal(7) = 128
            M2.yVal(8) = 130
            M2.yVal(9) = 131.5
            M2.yVal(10) = 133
            M2.yVal(11) = 135
            CapMethods.Add(M2)
        End Sub
        ''' <summary>
        ''' Curve 4 matches curve 3 for the first three points, then rises higher and ends at 158
        ''' instead of 135.
        ''' </summary>
        Public Sub SetSideFrom_LPCL_SandGravel_Curve4()
            Me.Name = "LPC Method for Sands-Gravels, Graph 4"
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M2 As New CPT_Equation_Parameters
            M2.IsRelatedTo.Add(0) 'related to qc
            M2.IsDefinedPTS = True
            M2.UnitSystem = UnitInd.GC
            ReDim M2.xVal(11), M2.yVal(11) 'ReDim
            M2.xVal(1) = 1250
            M2.xVal(2) = 2500
            M2.xVal(3) = 5000
            M2.xVal(4) = 7500
            M2.xVal(5) = 10000
            M2.xVal(6) = 15000
            M2.xVal(7) = 20000
            M2.xVal(8) = 25000
            M2.xVal(9) = 30000
            M2.xVal(10) = 35000
            M2.xVal(11) = 40000

            M2.yVal(1) = 28.8
            M2.yVal(2) = 54
            M2.yVal(3) = 85
            M2.yVal(4) = 109
            M2.yVal(5) = 123
            M2.yVal(6) = 140.5
            M2.yVal(7) = 148
            M2.yVal(8) = 152.5
            M2.yVal(9) = 154
            M2.yVal(10) = 156
            M2.yVal(11) = 158
            CapMethods.Add(M2)
        End Sub
        'tip functions
        Public Sub SetTipMethods_LPCL(ByRef L As List(Of CPT_PileMethod))
            ' Appends the two LPC tip rules, silts-clays first and sands-gravels second, each
            ' built on a new instance.
            Dim M As New CPT_PileMethod
            M.SetTipFrom_LPC_Silts_Clays()
            L.Add(M)


            Dim M2 As New CPT_PileMethod
            M2.SetTipFrom_LPC_SandsGravels()
            L.Add(M2)

        End Sub
        ''' <summary>
        ''' Tip rule alpha * qc with alpha 0.375 in GTS units, so qc = 100 gives 37.5; adding
        ''' PileGeneralTypes.All makes IsApplicableToPileType accept any pile type.
        ''' </summary>
        Public Sub SetTipFrom_LPC_SandsGravels()
            Me.Name = "LPC method"
            Me.PileType.Add(PileGeneralTypes.All)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.375
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Same form as the sands-gravels tip rule but with alpha 0.6, so qc = 100 gives 60.
        ''' </summary>
        Public Sub SetTipFrom_LPC_Silts_Clays()
            Me.Name = "LPC method"
            Me.PileType.Add(PileGeneralTypes.All)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0)
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.6
            CapMethods.Add(M)
        End Sub

        'sides instance functions


        Public Sub SetSideMethods_FHWA_GEC8(ByRef L As List(Of CPT_PileMethod))
            ' Four side rules: the two FHWA GEC8 bounds, then the Bustamante and NEN 6743 setups,
            ' appended in that order.
            Dim M As New CPT_PileMethod
            M.SetSideFrom_FHWA_GEC8_Baseline()
            L.Add(M)

            Dim M2 As New CPT_PileMethod
            M2.SetSideFrom_FHWA_GEC8_Limit()
            L.Add(M2)
            Dim M3 As New CPT_PileMethod
            M3.SetSideFrom_Bustamante()
            L.Add(M3)
            Dim M4 As New CPT_PileMethod
            M4.SetSideFrom_NEN_6743()
            L.Add(M4)
        End Sub
        ''' <summary>
        ''' Six tip rules: the two FHWA GEC8 setups, Bustamante, then the low, average and high DD
        ''' pile ranges.
        ''' </summary>
        Public Sub SetTipMethods_FHWA_GEC8(ByRef L As List(Of CPT_PileMethod))
            Dim M As New CPT_PileMethod
            M.SetTipFrom_FHWA_GEC8_Baseline()
            L.Add(M)


            Dim M2 As New CPT_PileMethod
            M2.SetTipFrom_FHWA_GEC8_UpperLimit()
            L.Add(M2)

            Dim M3 As New CPT_PileMethod
            M3.SetTipFromBustamante()
            L.Add(M3)

            Dim M4 As New CPT_PileMethod
            M4.SetTipFrom_DDpilesLow()
            L.Add(M4)

            Dim M5 As New CPT_PileMethod
            M5.SetTipFrom_DDpilesAverage()
            L.Add(M5)

            Dim M6 As New CPT_PileMethod
            M6.SetTipFrom_DDpilesHigh()
            L.Add(M6)

        End Sub
        ''' <summary>
        ''' DD pile low range is 0.4 * qc in GTS with no bound; the average and high setups add 14
        ''' and 28 to the same line, so at qc = 100 the three give 40, 54 and 68.
        ''' </summary>
        Public Sub SetTipFrom_DDpilesLow()
            Me.Name = "DD Piles - low range"
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.4
            CapMethods.Add(M)
        End Sub
        Public Sub SetTipFrom_DDpilesAverage()
            Me.Name = "DD Piles - average range"
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.4
            M.b = 14.0
            CapMethods.Add(M)
        End Sub
        Public Sub SetTipFrom_DDpilesHigh()
            Me.Name = "DD Piles - high range"
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.4
            M.b = 28.0
            CapMethods.Add(M)
        End Sub

        ''' <summary>
        ''' Side rule 0.01 * qc + 0.8 capped at 4.4; the cap is reached once qc exceeds 360.
        ''' </summary>
        Public Sub SetSideFrom_FHWA_GEC8_Baseline()
            'till 4.39 ksf
            Me.Name = "FHWA GEC8, Baseline dirty rounded, uniform"
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.IsTip = False
            Dim M As New CPT_Equation_Parameters
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.01
            M.b = 0.8
            M.HasMax = True
            M.ValMax = 4.4
            CapMethods.Add(M)

        End Sub

        ''' <summary>
        ''' Same slope as the baseline but without the 0.8 offset, and with a lower cap of 3.4,
        ''' reached at qc = 340.
        ''' </summary>
        Public Sub SetSideFrom_FHWA_GEC8_Limit()

            Me.Name = "FHWA GEC8, Upper Limit- clean, angular, well graded"
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.IsTip = False
            Dim M As New CPT_Equation_Parameters
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.01
            M.HasMax = True
            M.ValMax = 3.4
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Tip rule 0.4 * qc capped at 150, so the cap applies above qc = 375.
        ''' </summary>
        Public Sub SetTipFrom_FHWA_GEC8_Baseline()
            Me.Name = "FHWA GEC8, Baseline dirty rounded, uniform"
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.IsTip = True

            Dim M As New CPT_Equation_Parameters
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.4
            M.HasMax = True
            M.ValMax = 150.0
            CapMethods.Add(M)

        End Sub
        ''' <summary>
        ''' 0.4 * qc + 28 capped at 178, which is also reached at qc = 375, so above that point it
        ''' stays 28 above the baseline's 150.
        ''' </summary>
        Public Sub SetTipFrom_FHWA_GEC8_UpperLimit()
            Me.Name = "FHWA GEC8, upper limit, angular, well graded"
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS
            M.alpha = 0.4
            M.b = 28.0
            M.HasMax = True
            M.ValMax = 178.0
            CapMethods.Add(M)
        End Sub

        ''' <summary>
        ''' Point table in GC; index 0 stays (0, 0), and the pair 3500 and 3501 makes a
        ''' near-vertical step from 75 to 100.
        ''' </summary>
        Public Sub SetSideFrom_Bustamante()

            Me.Name = "Bustamante 1993 - Screw piles, sand and gravel"
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(6), M.yVal(6) 'ReDim
            M.xVal(1) = 1000
            M.xVal(2) = 3500
            M.xVal(3) = 3501
            M.xVal(4) = 8000
            M.xVal(5) = 12000
            M.xVal(6) = 19150
            M.yVal(1) = 15
            M.yVal(2) = 75
            M.yVal(3) = 100
            M.yVal(4) = 135
            M.yVal(5) = 150
            M.yVal(6) = 185

            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Tip counterpart to the table above, 0.6 * qc in GTS; IsDefinedPTS is set False
        ''' explicitly, which is also its default.
        ''' </summary>
        Public Sub SetTipFromBustamante()
            Me.Name = "Bustamante 1993 - Screw piles, sand and gravel"
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = False
            M.UnitSystem = UnitInd.GTS

            M.alpha = 0.6

            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Side rule 0.009 * qc capped at 3.12, reached near qc = 346.7; no soil codes are added,
        ''' so IsApplicableToSoilType accepts any soil.
        ''' </summary>
        Public Sub SetSideFrom_NEN_6743()
            'see also dutch code NEN6743
            Me.Name = "FHWA-GEC8, Dutch code NEN 6743"
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.IsTip = False
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GTS

            M.alpha = 0.009
            M.HasMax = True
            M.ValMax = 3.12
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Linear 0.12 * qc + 100 in GC units with IsTip left False, so qc = 1000 gives 220; both a
        ''' general and a sub pile type code go into the same list.
        ''' </summary>
        Public Sub SetTipFrom_DIN_4014()
            Me.Name = "German DIN 4014"
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.IsTip = False
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GC
            M.alpha = 0.12
            M.b = 100.0
            CapMethods.Add(M)
        End Sub

        ''' <summary>
        ''' Applies if PileType is empty or contains PileGeneralTypes.All; otherwise MyPileType,
        ''' passed as Object, must convert to PileGeneralTypes and is matched by value. Because
        ''' PileSubTypes codes share the list, a stored subtype matches any argument with the same
        ''' integer.
        ''' </summary>
        Public Function IsApplicableToPileType(ByRef MyPileType As Object) As Boolean
            If Me.PileType.Count = 0 Then 'note the default setup by default applies to all
                IsApplicableToPileType = True
            ElseIf Me.PileType.Contains(PileGeneralTypes.All) Then
                IsApplicableToPileType = True
            Else
                IsApplicableToPileType = Me.PileType.Contains(CType(MyPileType, PileGeneralTypes))
            End If
        End Function
        ''' <summary>
        ''' An empty SoilTypes accepts every soil; otherwise MySoilType must convert to SoilSubTypes
        ''' and is looked up by value in the list.
        ''' </summary>
        Public Function IsApplicableToSoilType(ByRef MySoilType As Object) As Boolean

            If Me.SoilTypes.Count = 0 Then
                'Note that this methods are applicable to all soils
                IsApplicableToSoilType = True
            Else
                IsApplicableToSoilType = Me.SoilTypes.Contains(CType(MySoilType, SoilSubTypes))
            End If
        End Function

        ''' <summary>
        ''' Eight LCPC 1982 tip rules: clays, silt, sand-gravel and chalk for group I (driven and
        ''' continuous piles), then the same four for group II (auger, displacement CFA,
        ''' displacement screw and bored).
        ''' </summary>
        Public Sub SetTipMethods_LCPC_1982(ByRef L As List(Of CPT_PileMethod))
            Dim M As New CPT_PileMethod
            M.SetTipFrom_LCPC_Clays_GroupI()
            L.Add(M)

            Dim M2 As New CPT_PileMethod
            M2.SetTipFrom_LCPC_Silt_GroupI()
            L.Add(M2)

            Dim M3 As New CPT_PileMethod
            M3.SetTipFrom_LCPC_SandGravel_GroupI()
            L.Add(M3)

            Dim M4 As New CPT_PileMethod
            M4.SetTipFrom_LCPC_Chalk_GroupI()
            L.Add(M4)

            Dim M5 As New CPT_PileMethod
            M5.SetTipFrom_LCPC_Clays_GroupII()
            L.Add(M5)

            Dim M6 As New CPT_PileMethod
            M6.SetTipFrom_LCPC_Silt_GroupII()
            L.Add(M6)

            Dim M7 As New CPT_PileMethod
            M7.SetTipFrom_LCPC_SandGravel_GroupII()
            L.Add(M7)

            Dim M8 As New CPT_PileMethod
            M8.SetTipFrom_LCPC_Chalk_GroupII()
            L.Add(M8)


        End Sub

        ''' <summary>
        ''' The table holds a ratio for each qc band, and the loop below turns each ratio into a
        ''' value by multiplying it by its x. The close pairs 999/1000 and 5000/5001 make the ratio
        ''' change almost as a step.
        ''' </summary>
        Public Sub SetTipFrom_LCPC_Clays_GroupI()
            Me.Name = "LCPC method clays"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) ' related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5)
            ReDim M.yVal(5)
            M.xVal(0) = 0
            M.yVal(0) = 0.4
            M.xVal(1) = 999
            M.yVal(1) = 0.4
            M.xVal(2) = 1000
            M.yVal(2) = 0.35
            M.xVal(3) = 5000
            M.yVal(3) = 0.35
            M.xVal(4) = 5001
            M.yVal(4) = 0.45
            M.xVal(5) = 40000
            M.yVal(5) = 0.45
            ' Runs once over every index, since yVal.Count is the array length. Worked points:
            ' (999, 0.4) becomes 399.6, (1000, 0.35) becomes 350, (5000, 0.35) becomes 1750 and
            ' (5001, 0.45) becomes 2250.45. Running the loop a second time would multiply the
            ' values again.
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub
        Public Sub SetTipFrom_LCPC_Clays_GroupII()
            Me.Name = "LCPC method clays"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.PileType.Add(PileSubTypes.DisplacementCFA)
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) ' related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5)
            ReDim M.yVal(5)
            M.xVal(0) = 0
            M.yVal(0) = 0.5
            M.xVal(1) = 999
            M.yVal(1) = 0.5
            M.xVal(2) = 1000
            M.yVal(2) = 0.45
            M.xVal(3) = 5000
            M.yVal(3) = 0.45
            M.xVal(4) = 5001
            M.yVal(4) = 0.55
            M.xVal(5) = 40000
            M.yVal(5) = 0.55
            ' After this loop, (5000, 0.45) becomes 2250 and (5001, 0.55) becomes 2750.55.
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub
        Public Sub SetTipFrom_LCPC_Silt_GroupI()
            Me.Name = "LCPC method silts"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Continuous)

            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) ' related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3)
            ReDim M.yVal(3)
            M.xVal(0) = 0
            M.yVal(0) = 0.4
            M.xVal(1) = 5000
            M.yVal(1) = 0.4
            M.xVal(2) = 5001
            M.yVal(2) = 0.45
            M.xVal(3) = 40000
            M.yVal(3) = 0.45
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Group II silts use ratios 0.5 then 0.55, so 5000 maps to 2500 and 40000 maps to 22000.
        ''' </summary>
        Public Sub SetTipFrom_LCPC_Silt_GroupII()
            Me.Name = "LCPC method silts II"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.PileType.Add(PileSubTypes.DisplacementCFA)
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.PileType.Add(PileGeneralTypes.Bored)

            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) ' related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3)
            ReDim M.yVal(3)
            M.xVal(0) = 0
            M.yVal(0) = 0.5
            M.xVal(1) = 5000
            M.yVal(1) = 0.5
            M.xVal(2) = 5001
            M.yVal(2) = 0.55
            M.xVal(3) = 40000
            M.yVal(3) = 0.55
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' The ratio is 0.4 up to 12000 and drops to 0.3 from 12001, so after the loop the value
        ''' falls from 4800 at 12000 to 3600.3 at 12001.
        ''' </summary>
        Public Sub SetTipFrom_LCPC_SandGravel_GroupI()
            Me.Name = "LCPC method sand gravel"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(4)
            ReDim M.yVal(4)
            M.xVal(0) = 0
            M.yVal(0) = 0.4
            M.xVal(1) = 5000
            M.yVal(1) = 0.4
            M.xVal(2) = 12000
            M.yVal(2) = 0.4
            M.xVal(3) = 12001
            M.yVal(3) = 0.3
            M.xVal(4) = 40000
            M.yVal(4) = 0.3
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Group II sand-gravel uses 0.5 up to 12000 (6000 after the loop), then 0.4 (4800.4 at
        ''' 12001).
        ''' </summary>
        Public Sub SetTipFrom_LCPC_SandGravel_GroupII()
            Me.Name = "LCPC method sand gravel II"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.PileType.Add(PileSubTypes.DisplacementCFA)
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(4)
            ReDim M.yVal(4)
            M.xVal(0) = 0
            M.yVal(0) = 0.5
            M.xVal(1) = 5000
            M.yVal(1) = 0.5
            M.xVal(2) = 12000
            M.yVal(2) = 0.5
            M.xVal(3) = 12001
            M.yVal(3) = 0.4
            M.xVal(4) = 40000
            M.yVal(4) = 0.4
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub
        Public Sub SetTipFrom_LCPC_Chalk_GroupI()
            Me.Name = "LCPC method Chalk"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St2_CH)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GC
            M.alpha = 0.2
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Chalk group II is a table with ratio 0.3 up to 5000 (1500 after the loop) and 0.4 from
        ''' 5001 (2000.4).
        ''' </summary>
        Public Sub SetTipFrom_LCPC_Chalk_GroupII()
            Me.Name = "LCPC method Chalk"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.PileType.Add(PileSubTypes.DisplacementCFA)
            Me.PileType.Add(PileSubTypes.DisplacementScrewPile)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St2_CH)
            Me.IsTip = True
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GC
            M.IsDefinedPTS = True
            ReDim M.xVal(3)
            ReDim M.yVal(3)
            M.xVal(0) = 0
            M.yVal(0) = 0.3
            M.xVal(1) = 5000
            M.yVal(1) = 0.3
            M.xVal(2) = 5001
            M.yVal(2) = 0.4
            M.xVal(3) = 40000
            M.yVal(3) = 0.4
            For ii = 0 To M.yVal.Count - 1
                M.yVal(ii) *= M.xVal(ii)
            Next
            CapMethods.Add(M)
        End Sub

        Public Sub SetSideMethods_LCPC_1982(ByRef L As List(Of CPT_PileMethod))
            Dim M As New CPT_PileMethod
            M.SetSideFrom_LCPC_Clays_GroupIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_Clays_GroupIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_Clays_GroupIIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_Clays_GroupIIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SILT_GroupIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SILT_GroupIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SILT_GroupIIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SILT_GroupIIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SandGravel_GroupIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SandGravel_GroupIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SandGravel_GroupIIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_SandGravel_GroupIIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_CHALK_GroupIA()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_CHALK_GroupIB()
            L.Add(M)
            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_CHALK_GroupIIA()
            L.Add(M)

            M = New CPT_PileMethod
            M.SetSideFrom_LCPC_CHALK_GroupIIB()
            L.Add(M)

        End Sub
        ''' <summary>
        ''' Unlike the LCPC tip tables, these y values are stored directly as side values rather
        ''' than ratios, and no multiplying loop follows. For example, 125 at qc = 5000 equals 5000
        ''' / 40, and 667 at 40000 equals 40000 / 60.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_Clays_GroupIA()
            Me.Name = "LCPC method clays"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0)  'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 999
            M.xVal(2) = 1000
            M.xVal(3) = 5000
            M.xVal(4) = 5001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0      'm coupling 0.1 m
            M.yVal(1) = 0.03333 * 1000
            M.yVal(2) = 0.025 * 1000
            M.yVal(3) = 0.125 * 1000
            M.yVal(4) = 83.33
            M.yVal(5) = 0.667 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Group IB is for continuous piles only, with lower values than IA, for example 62.5 at
        ''' 5000 instead of 125.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_Clays_GroupIB()
            Me.Name = "LCPC method clays"
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0)  'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 999
            M.xVal(2) = 1000
            M.xVal(3) = 5000
            M.xVal(4) = 5001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.01111 * 1000
            M.yVal(2) = 0.0125 * 1000
            M.yVal(3) = 0.0625 * 1000
            M.yVal(4) = 0.0417 * 1000
            M.yVal(5) = 0.333 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Group IIA adds an auger pile code but no soil code, so it matches every soil; its values
        ''' equal IA's except at 999, where it has 11.11 instead of 33.33.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_Clays_GroupIIA()
            Me.Name = "LCPC method clays"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) ' related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 999
            M.xVal(2) = 1000
            M.xVal(3) = 5000
            M.xVal(4) = 5001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.01111 * 1000
            M.yVal(2) = 0.025 * 1000
            M.yVal(3) = 0.125 * 1000
            M.yVal(4) = 83.33
            M.yVal(5) = 0.667 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' IIB has the same values as IB except 33.3 at 999, and it shares the Auger code with IIA,
        ''' so both rules pass the pile type check for auger piles.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_Clays_GroupIIB()
            Me.Name = "LCPC method clays"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.SoilTypes.Add(SoilSubTypes.St1_SM)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 999
            M.xVal(2) = 1000
            M.xVal(3) = 5000
            M.xVal(4) = 5001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.0333 * 1000
            M.yVal(2) = 0.0125 * 1000
            M.yVal(3) = 0.0625 * 1000
            M.yVal(4) = 0.0417 * 1000
            M.yVal(5) = 0.333 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Silt IA is a closed form, qc / 60 in GC, so qc = 6000 gives 100.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SILT_GroupIA()
            Me.Name = "LCPC method Silt"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GC
            M.alpha = 1 / 60
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Silt IB is a table in GC with a step from 33.33 at 5000 to 41.67 at 5001, ending at 333
        ''' at 40000.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SILT_GroupIB()
            Me.Name = "LCPC method Silt"
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3), M.yVal(3)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 33.33
            M.yVal(2) = 41.67
            M.yVal(3) = 0.333 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Same qc / 60 as IA but for auger piles, and with no soil code, so it matches every soil.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SILT_GroupIIA()
            Me.Name = "LCPC method SILT"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GC
            M.alpha = 1 / 60
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' qc / 120, half of IIA, so qc = 6000 gives 50.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SILT_GroupIIB()
            Me.Name = "LCPC method SILT"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.SoilTypes.Add(SoilSubTypes.St2_CL)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.UnitSystem = UnitInd.GC
            M.alpha = 1 / 120
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Sand-gravel IA has values in GC with steps at 5000/5001 (83.33 down to 50) and at
        ''' 12000/12001 (120 down to 80), ending at 267 for 40000.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SandGravel_GroupIA()
            Me.Name = "LCPC method sand-gravel"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 12000
            M.xVal(4) = 12001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.08333 * 1000
            M.yVal(2) = 0.05 * 1000
            M.yVal(3) = 0.12 * 1000
            M.yVal(4) = 0.08 * 1000
            M.yVal(5) = 0.267 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' IB for continuous piles uses 33.33, 25, 60, 40 and 133 at the same x points as IA.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SandGravel_GroupIB()
            Me.Name = "LCPC method Sand-Gravel"
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 12000
            M.xVal(4) = 12001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.03333 * 1000
            M.yVal(2) = 0.025 * 1000
            M.yVal(3) = 0.06 * 1000
            M.yVal(4) = 0.04 * 1000
            M.yVal(5) = 133
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' IIA for auger piles has exactly the same x and y values as IA.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SandGravel_GroupIIA()
            Me.Name = "LCPC method Sand-Gravel"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 12000
            M.xVal(4) = 12001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.08333 * 1000
            M.yVal(2) = 0.05 * 1000
            M.yVal(3) = 0.12 * 1000
            M.yVal(4) = 0.08 * 1000
            M.yVal(5) = 0.267 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' IIB uses 41.7, 25, 60, 60 and 200; the 12000 and 12001 points share one value, so there
        ''' is no step there.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_SandGravel_GroupIIB()
            Me.Name = "LCPC method Sand-Gravel"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.SoilTypes.Add(SoilSubTypes.St1_SP)
            Me.SoilTypes.Add(SoilSubTypes.St1_GP)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(5), M.yVal(5)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 12000
            M.xVal(4) = 12001
            M.xVal(5) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.0417 * 1000
            M.yVal(2) = 0.025 * 1000
            M.yVal(3) = 0.06 * 1000
            M.yVal(4) = 0.06 * 1000
            M.yVal(5) = 0.2 * 1000
            CapMethods.Add(M)

        End Sub
        ''' <summary>
        ''' Soft chalk IA is a table in GC rising to 666.7 at 40000, with a step from 50 at 5000 to
        ''' 83.33 at 5001.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_CHALK_GroupIA()
            'this curve is for soft chalk and should be avoided it prudence
            Me.Name = "LCPC method soft chalk"
            Me.PileType.Add(PileGeneralTypes.Driven)
            Me.PileType.Add(PileGeneralTypes.Bored)
            Me.SoilTypes.Add(SoilSubTypes.St2_CH)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'relationship to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3), M.yVal(3)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.05 * 1000
            M.yVal(2) = 0.08333 * 1000
            M.yVal(3) = 0.6667 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Chalk IB for continuous piles uses 41.67 at 5000, 62.5 at 5001 and 500 at 40000.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_CHALK_GroupIB()
            Me.Name = "LCPC method chalk"
            Me.PileType.Add(PileGeneralTypes.Continuous)
            Me.SoilTypes.Add(SoilSubTypes.St2_CH)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) ' related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3), M.yVal(3)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 41.67
            M.yVal(2) = 0.0625 * 1000
            M.yVal(3) = 0.5 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' Chalk IIA for auger piles matches IA except at the last point, 667 instead of 666.7, and
        ''' adds no soil code.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_CHALK_GroupIIA()
            Me.Name = "LCPC method chalk"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3), M.yVal(3)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.05 * 1000
            M.yVal(2) = 83.33
            M.yVal(3) = 0.667 * 1000
            CapMethods.Add(M)
        End Sub
        ''' <summary>
        ''' IIB uses 41.67, 62.5 and 500, the same values as IB, but for auger piles.
        ''' </summary>
        Public Sub SetSideFrom_LCPC_CHALK_GroupIIB()
            Me.Name = "LCPC method chalk"
            Me.PileType.Add(PileGeneralTypes.Auger)
            Me.SoilTypes.Add(SoilSubTypes.St2_CH)
            Dim M As New CPT_Equation_Parameters
            M.IsRelatedTo = New List(Of Integer)
            M.IsRelatedTo.Add(0) 'related to qc
            M.IsDefinedPTS = True
            M.UnitSystem = UnitInd.GC
            ReDim M.xVal(3), M.yVal(3)
            M.xVal(0) = 0
            M.xVal(1) = 5000
            M.xVal(2) = 5001
            M.xVal(3) = 40000
            M.yVal(0) = 0.0
            M.yVal(1) = 0.04167 * 1000
            M.yVal(2) = 0.0625 * 1000
            M.yVal(3) = 0.5 * 1000
            CapMethods.Add(M)

        End Sub
    End Class

End Module
