' Defines the Strut record and the routines built around it. These cover closed-form pipe section
' properties, an elastic force and displacement update for a strut capped at two force limits, and
' flange-based radius and inertia estimates for I-shapes. They also cover saving struts to XML and
' to a delimited text layout, printing a section table, and redesigning strut sections. Saving
' comes in matched pairs, WriteStrutToXML/ReadStrutXML and StrutToString/StringToStrut, which must
' change together. Redesign_StrutSupports picks the most stressed support of a group and hands it
' to Redesign_StrutSupport. That routine finds the governing design section and stage, sizes a new
' section via Pass_Strut_To_Beam and Pass_Beam_To_Strut, then rechecks every related support with
' the result.
Imports HelixPile.ModMain
Imports HelixPile.MOD_TimberSections
Imports HelixPile.MOD_TimberDesign
Imports System.Drawing.Printing
Imports System.Math
Imports System.Xml
Module MOD_Struts
    ''' <summary>
    ''' Holds one strut section: its shape in BM plus bracing geometry, force limits, optional
    ''' concrete fill data and display colour. Every field is public and is copied by hand in Clone,
    ''' WriteStrutToXML/ReadStrutXML and StrutToString/StringToStrut. A new field must be added to
    ''' each of those, or it resets on copy or is lost on save.
    ''' </summary>
    Public Class Strut
        Public name As String
        Public IsDoubleMember As Boolean 'ABOVE WATER
        ''' <summary>
        ''' StringToStrut defaults this to 0.5 for strings older than the 10.001 layout, or to 2
        ''' when the project unit system is 1.
        ''' </summary>
        Public Lb As Double  'm
        ''' <summary>
        ''' Strings older than 10.001 default this to the larger of Lb and twice the flange width
        ''' scaled by ConvDX, rounded to 3 decimals.
        ''' </summary>
        Public Hspace As Double  'm
        Public FlangeIsBraced As Boolean
        ''' <summary>
        ''' The New initializer means a fresh Strut already owns a beam, which ReadStrutXML and
        ''' StringToStrut rely on when they write straight into S.BM.
        ''' </summary>
        Public BM As New SteelBeam
        ''' <summary>
        ''' Saved as its ARGB integer; strings older than 12.12 load it as LightGray.
        ''' </summary>
        Public MyColor As Drawing.Color
        ''' <summary>
        ''' SetDefaultStruts fills this as 0.9 · Fy · A · ConvE · ConvAE.
        ''' </summary>
        Public Fmax As Double
        ''' <summary>
        ''' SetDefaultStruts sets this to 0.66 of Fmax.
        ''' </summary>
        Public Fall As Double
        Public FillWithConcrete As Boolean
        Public FcConc As Double
        Public Econc As Double
        ''' <summary>
        ''' Redesign_StrutSupport passes this to the steel optimizers as the material to size with.
        ''' </summary>
        Public SteelMatIndex As Integer
        Public ConcMatIndex As Integer
        ''' <summary>
        ''' Strings older than 8.115 carry no value for this and load it as True.
        ''' </summary>
        Public ModelAsElastic As Boolean

        ''' <summary>
        ''' Builds a new list holding one Clone per element, in the same order. An empty input gives
        ''' an empty list, and a Nothing input makes For Each throw.
        ''' </summary>
        Public Shared Function CloneList(ByRef S1 As List(Of Strut)) As List(Of Strut)
            CloneList = New List(Of Strut)
            For Each ST As Strut In S1
                CloneList.Add(ST.Clone)
            Next
            Return CloneList
        End Function
        ''' <summary>
        ''' Copies array of struts (S1) on input in an output array (S2)
        ''' </summary>
        ''' <param name="S1">Input array of strut objects</param>
        ''' <param name="S2">Output array of strut objects</param>
        ''' <remarks></remarks>
        Public Shared Sub StrutArrayCopy(ByRef S1() As Strut, ByRef S2() As Strut)
            Dim j As Integer
            Dim n As Integer
            ' GetUpperBound is the last index, so ReDim S2(n) makes n+1 slots. For a zero-length
            ' S1 it is -1, which gives an empty S2 and no loop passes.
            n = S1.GetUpperBound(0)
            ReDim S2(n)
            For j = 0 To n
                S2(j) = New Strut()
                ' Each slot ends up holding a Strut produced by Clone, not the same object as in
                ' S1.
                S2(j) = S1(j).Clone
            Next
        End Sub
        ''' <summary>
        ''' Copies list of struts (S1) on input in an output list (S2)
        ''' </summary>
        ''' <param name="S1">Input list of strut objects</param>
        ''' <param name="S2">Output list of strut objects</param>
        ''' <remarks></remarks>
        Public Shared Sub StrutArrayCopy(ByRef S1 As List(Of Strut), ByRef S2 As List(Of Strut))
            ' S2 is ByRef, so the caller's variable is replaced by a fresh list rather than having
            ' items appended to it.
            S2 = New List(Of Strut)
            S2 = CloneList(S1)
        End Sub
        ''' <summary>
        ''' Copies each field one by one into a new Strut. This list must match the class's field
        ''' list, or a field silently falls back to its default on copy.
        ''' </summary>
        Public Function Clone() As Strut
            Clone = New Strut
            With Clone
                .name = name
                .IsDoubleMember = IsDoubleMember
                .Lb = Lb
                .Hspace = Hspace
                .FlangeIsBraced = FlangeIsBraced
                .BM = New SteelBeam
                .BM = Me.BM
                .MyColor = MyColor
                .Fmax = Fmax
                .Fall = Fall
                .FillWithConcrete = FillWithConcrete
                .FcConc = FcConc
                .Econc = Econc
                .SteelMatIndex = SteelMatIndex
                .ConcMatIndex = ConcMatIndex
                .ModelAsElastic = ModelAsElastic
            End With
        End Function
    End Class


    ''' <summary>
    ''' Gets the thickness of a pipe cross-section from its area and outer diameter
    ''' </summary>
    ''' <param name="Dexternal">Outer diameter</param>
    ''' <param name="A">Cross sectional area</param>
    ''' <returns></returns>
    ''' <remarks>Assume that the pipe diameter is that of the external diameter.  
    ''' The solution is based on: D - tp = External Diameter, 
    ''' A = cross sectional area, Thickness = (D-Sqrt(D^2-4A/PI))/2</remarks>
    Function GetPipeThickness(ByRef Dexternal As Double, ByRef A As Double) As Double
        Dim d2 As Double
        Dim THICK1 As Double
        Dim THICK2 As Double
        ' From A = π/4·(D² − d²) with inner diameter d = D − 2t, it follows that d² = D² − 4A/π. A
        ' negative value means A exceeds the solid disk πD²/4.
        d2 = Dexternal ^ 2 - 4 * A / PI
        If d2 < 0 Then
            Throw New Exception("No real solution for pipe thickness")
        End If
        ' The two roots of the quadratic in t are (D ± d)/2. The minus root is the wall thickness;
        ' the plus root is larger than D/2.
        THICK1 = (Dexternal + Sqrt(d2)) / 2
        THICK2 = (Dexternal - Sqrt(d2)) / 2
        ' Example: D = 10 and A = 9π ≈ 28.274 give d2 = 64, THICK2 = 1 and THICK1 = 9, so 1 is
        ' returned. With A = 0, THICK2 is 0, so the plus root D is returned instead.
        If THICK2 > 0 Then
            Return THICK2
        ElseIf THICK1 > 0 Then
            Return THICK1
        Else
            Throw New Exception("No positive solution for pipe thickness")
        End If
    End Function
    ''' <summary>
    ''' Gets the moment of inertia of a pipe cross-section
    ''' </summary>
    ''' <param name="MyOD">Outer diameter</param>
    ''' <param name="MyT">Thickness</param>
    ''' <param name="roundD">Rounding digits</param>
    ''' <returns></returns>
    ''' <remarks> I = PI (D^4 - (D-2tp)^4)/64</remarks>
    Function PipeI(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer) As Double
        ' A negative thickness is clamped to 0, which makes the inertia 0.
        MyT = Math.Max(MyT, 0)
        ' Example: D = 10 and t = 1 give π/64·(10000 − 4096) = 92.25π ≈ 289.81, before rounding to
        ' roundD digits.
        PipeI = Round(PI / 64 * (MyOD ^ 4 - (MyOD - 2 * MyT) ^ 4), roundD)
    End Function
    Function PipeI(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer, ByRef MyXML As MyXML_Result, ByRef subDES As String, ByRef MyIN As ProjectInformation) As Double
        MyT = Math.Max(MyT, 0)
        ' Also appends a report line to MyXML showing the formula, with the value rounded to
        ' MyIN.RoundIX in MyIN.UnitI. The returned value uses roundD instead, so report and result
        ' can differ in precision.
        Dim ROUND_PIPE As Double = PI / 64 * (MyOD ^ 4 - (MyOD - 2 * MyT) ^ 4)
        MyXML.Add_SimpleEqual("I", subDES, GREEK_PI & "(D^4-(D - 2 tp)^4)/64 =" & Round(ROUND_PIPE, MyIN.RoundIX), MyIN.UnitI)
        PipeI = Round(ROUND_PIPE, roundD)
    End Function
    ''' <summary>
    ''' Gets the area of a pipe cross-section
    ''' </summary>
    ''' <param name="MyOD">Outer diameter</param>
    ''' <param name="MyT">Thickness</param>
    ''' <param name="roundD">Rounding digits</param>
    ''' <returns></returns>
    ''' <remarks>A = PI (D^2 - (D-2tp)^2)/4</remarks>
    Function PipeA(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer) As Double
        MyT = Math.Max(MyT, 0)
        ' Example: D = 10 and t = 1 give π/4·(100 − 64) = 9π ≈ 28.27.
        PipeA = Round(PI / 4 * (MyOD ^ 2 - (MyOD - 2 * MyT) ^ 2), roundD)
    End Function

    Function PipeA(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer, ByRef MyXML As MyXML_Result, ByRef subDES As String, ByRef MyIN As ProjectInformation) As Double
        MyT = Math.Max(MyT, 0)
        ' Logs the area rounded with MyIN.RoundA and unit MyIN.UnitA, while the return is rounded
        ' to roundD.
        Dim ROUND_PIPE As Double = PI / 4 * (MyOD ^ 2 - (MyOD - 2 * MyT) ^ 2)
        MyXML.Add_SimpleEqual("A", subDES, GREEK_PI & "(D^2-(D - 2 tp)^2)/4 =" & Round(ROUND_PIPE, MyIN.RoundA), MyIN.UnitA)
        PipeA = Round(ROUND_PIPE, roundD)
    End Function
    ''' <summary>
    ''' Gets the modulus of section of a pipe cross-section
    ''' </summary>
    ''' <param name="MyOD">Outer diameter</param>
    ''' <param name="MyT">Thickness</param>
    ''' <param name="roundD">Rounding digits</param>
    ''' <returns></returns>
    ''' <remarks>Sxx = I/(D/2)</remarks>
    Function PipeSxx(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer) As Double
        Dim I1 As Double
        Dim A As Double
        MyT = Math.Max(MyT, 0)
        ' The inertia is recomputed here rather than taken from PipeI, so it is unrounded before
        ' the division.
        I1 = PI / 64 * (MyOD ^ 4 - (MyOD - 2 * MyT) ^ 4)
        Try
            ' Example: D = 10 and t = 1 give 289.81/5 ≈ 57.96. Double division does not raise on D
            ' = 0; it yields NaN from 0/0, which Round passes through.
            A = I1 / (MyOD / 2)
        Catch ex As Exception
            A = 0
        End Try
        PipeSxx = Round(A, roundD)
    End Function

    Function PipeSxx(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer, ByRef MyXML As MyXML_Result,
                     ByRef subDES As String, ByRef MyIN As ProjectInformation) As Double
        Dim I1 As Double
        Dim A As Double
        MyT = Math.Max(MyT, 0)
        I1 = PI / 64 * (MyOD ^ 4 - (MyOD - 2 * MyT) ^ 4)
        Try
            A = I1 / (MyOD / 2)
            ' The logged form π(D^4 − (D − 2tp)^4)/(32 D) equals I/(D/2): dividing π/64·(…) by D/2
            ' doubles the factor to π/32 and divides by D.
            MyXML.Add_SimpleEqual("Sxx", subDES, GREEK_PI & "(D^4-(D - 2 tp)^4)/(32 D) =" & Round(A, MyIN.RoundSX), MyIN.UnitSxx)
        Catch ex As Exception
            A = 0
        End Try
        PipeSxx = Round(A, roundD)
    End Function
    ''' <summary>
    ''' Gets the torsional modulus of section of a pipe cross-section
    ''' </summary>
    ''' <param name="MyOD">Outer diameter</param>
    ''' <param name="MyT">Thickness</param>
    ''' <param name="roundD">Rounding digits</param>
    ''' <returns></returns>
    ''' <remarks>Sxx = ((D^3-(D-2tp)^3)/6 (Giampa et al.)</remarks>
    Function PipeZ(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer) As Double 'cm^3
        MyT = Math.Max(MyT, 0)
        Dim A As Double
        Try
            ' (D^3 − (D − 2t)^3)/6 is the standard plastic modulus of a hollow circle. Example: D
            ' = 10 and t = 1 give (1000 − 512)/6 ≈ 81.33.
            A = (MyOD ^ 3 - (MyOD - 2 * MyT) ^ 3) / 6
        Catch ex As Exception
            A = 0
        End Try
        ' Rounded to one more digit than roundD asks for, as PipeJ also does.
        PipeZ = Round(A, roundD + 1)
    End Function

    Function PipeZ(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer, ByRef MyXML As MyXML_Result, ByRef subDES As String, ByRef MyIN As ProjectInformation) As Double 'cm^3
        MyT = Math.Max(MyT, 0)
        Dim A As Double
        Try
            A = (MyOD ^ 3 - (MyOD - 2 * MyT) ^ 3) / 6
            ' Logged with the section-modulus rounding and unit, RoundSX and UnitSxx.
            MyXML.Add_SimpleEqual("I", subDES, "(D^3 - (D - 2 tp)^3)/6 =" & Round(A, MyIN.RoundSX), MyIN.UnitSxx)
        Catch ex As Exception
            A = 0
        End Try
        PipeZ = Round(A, roundD + 1)
    End Function
    ''' <summary>
    ''' Gets the polar moment of inertia of a pipe cross-section
    ''' </summary>
    ''' <param name="MyOD">Outer diameter</param>
    ''' <param name="MyT">Thickness</param>
    ''' <param name="roundD">Rounding digits</param>
    ''' <returns></returns>
    ''' <remarks>J=PI (D^4 - (D-2tp)^4)/32</remarks>
    Function PipeJ(ByVal MyOD As Double, ByVal MyT As Double, ByVal roundD As Integer) As Double 'cm^4
        MyT = Math.Max(MyT, 0)
        Dim A As Double
        Try
            ' This is twice the PipeI value for the same D and t. Example: D = 10 and t = 1 give
            ' 184.5π ≈ 579.62.
            A = PI * (MyOD ^ 4 - (MyOD - 2 * MyT) ^ 4) / 32
        Catch ex As Exception
            A = 0
        End Try
        PipeJ = Round(A, roundD + 1)
    End Function

    ''' <summary>
    ''' Moves the strut force from a known state (force Fo at position dx0) to a new position dx. It
    ''' uses the axial stiffness k = ConvE·E·A·ConvAE/(L·ConvLD) and caps the result between FmaxT
    ''' below and FmaxC above. When a cap is hit, dPlastic is overwritten with the movement beyond
    ''' the elastic travel to that cap, and later calls subtract it from their movement. Strut_Dx
    ''' inverts the elastic branch.
    ''' </summary>
    Function Strut_R(ByVal MyN As Integer, ByRef MyST As Strut, ByVal dx As Double, ByVal dx0 As Double, ByVal Fo As Double,
                     ByVal L As Double, ByVal FmaxC As Double, ByVal FmaxT As Double, ByRef dPlastic As Double, ByRef MyI As ProjectInformation) As Double
        Dim Fo1 As Double
        Dim DeltaULTMAXC As Double
        Dim DeltaULTMAXT As Double
        Dim MyDelta As Double
        Dim ConvLD As Double = MyI.ConvLD
        Dim ConvE As Double = MyI.ConvE
        Dim ConvAE As Double = MyI.ConvAE

        'Preliminaries
        'Assumed that the ground is moving
        'Compute the force in the strut based on previous location, gf and last brace move
        Try
            ' Elastic travel from Fo to each cap is (Fmax − Fo)/k, with the same unit factors as
            ' the force update below.
            DeltaULTMAXC = ConvLD * L * (FmaxC - Fo) / (ConvE * MyST.BM.E * MyST.BM.A * ConvAE)
            DeltaULTMAXT = ConvLD * L * (FmaxT - Fo) / (ConvE * MyST.BM.E * MyST.BM.A * ConvAE)
            ' Only movement not already taken up plastically changes the force.
            MyDelta = dx - dx0 - dPlastic
            Fo1 = Fo + ConvE * MyST.BM.E * MyST.BM.A * ConvAE * MyDelta / (L * ConvLD)
            ' Example with k = 1000 per unit movement, Fo = 0, FmaxC = 50, dx − dx0 = 0.08 and
            ' dPlastic = 0: Fo1 = 80 exceeds the cap, so dPlastic becomes 0.08 − 0.05 = 0.03 and
            ' 50 is returned.
            If Fo1 > FmaxC Then
                dPlastic = MyDelta - DeltaULTMAXC
                Fo1 = FmaxC
            ElseIf Fo1 < FmaxT Then
                dPlastic = MyDelta - DeltaULTMAXT
                Fo1 = FmaxT
            End If
            ' If anything in the Try throws, the empty Catch lets the function end without a
            ' Return, so it yields 0.
            Return Fo1
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Inverts Strut_R: returns the position at which the strut carries force MyR, dPlastic + dx0 +
    ''' (MyR − Fo)/k, without capping. With positive E, A and L, the position exceeds EPSmaxC
    ''' exactly when MyR exceeds FmaxC, and falls below EPSmaxT exactly when MyR is below FmaxT. The
    ''' matching flag is then set.
    ''' </summary>
    Function Strut_Dx(ByVal MyN As Integer, ByRef MyST As Strut, ByVal MyR As Double, ByVal dx0 As Double,
                      ByVal Fo As Double, ByVal L As Double, ByVal FmaxC As Double, ByVal FmaxT As Double,
                      ByRef dPlastic As Double, ByRef HasYieldedC As Boolean, ByRef HasYieldedT As Boolean, ByRef MyI As ProjectInformation) As Double


        'Compute the force in the strut based on previous location, gf and last brace move
        Dim EPSmaxC As Double
        Dim EPSmaxT As Double
        'Compute strut movement (MyDX is the total movement of the ground)
        Dim ConvLD As Double = MyI.ConvLD
        Dim ConvE As Double = MyI.ConvE
        Dim ConvAE As Double = MyI.ConvAE
        Try

            ' These are the positions at which the force would reach each cap, measured from the
            ' same origin as the result.
            EPSmaxC = dPlastic + dx0 + ConvLD * L * (FmaxC - Fo) / (ConvE * MyST.BM.E * MyST.BM.A * ConvAE)
            EPSmaxT = dPlastic + dx0 + ConvLD * L * (FmaxT - Fo) / (ConvE * MyST.BM.E * MyST.BM.A * ConvAE)
            ' Example: k = 1000, Fo = 0, dx0 = 0.01, dPlastic = 0 and MyR = 30 give 0.04. With
            ' FmaxC = 50, EPSmaxC is 0.06, so neither flag changes.
            Strut_Dx = dPlastic + dx0 + (MyR - Fo) * L * ConvLD / (ConvE * MyST.BM.E * MyST.BM.A * ConvAE)
            ' The flags are only ever set to True here, so the caller must clear them before a
            ' fresh check. On an exception the result is 0 and the flags stay as passed.
            If Strut_Dx > EPSmaxC Then
                HasYieldedC = True
            ElseIf Strut_Dx < EPSmaxT Then
                HasYieldedT = True
            End If


        Catch ex As Exception
        End Try
    End Function

    Function Radius_Gyration(ByVal I As Double, ByVal A As Double) As Double
        Radius_Gyration = 0
        Try
            Radius_Gyration = (I / A) ^ 0.5
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Estimates the weak-axis radius of gyration of one flange plus a strip of web, plus an added
    ''' term. Treating T·tw as the web area, A/2 − T·tw/3 leaves one flange plus T·tw/6 of web, one
    ''' third of the compression half. Iyy/2 − T·tw³/36 reduces the half web's own weak-axis inertia
    ''' T·tw³/24 to T·tw³/72, that of the kept strip. k takes no part in the result.
    ''' </summary>
    Function rT_Beam(ByVal Iyy As Double, ByVal A As Double, ByVal tw As Double, ByVal T As Double, ByVal D As Double, ByVal k As Double) As Double
        Dim h1 As Double
        Dim t1 As Double
        Dim rt1 As Double
        h1 = (Iyy / 2 - (D * tw ^ 3) / 36) / (A / 2 - D * tw / 3)
        rt1 = Sqrt(h1) 'flanges + web
        h1 = (Iyy / 2 - (T * tw ^ 3) / 36) / (A / 2 - T * tw / 3)
        ' The returned radius is the T-based value plus 0.0455·sqrt(Iyy/A)/3.5885.
        t1 = Sqrt(h1) + 0.0455 * (Sqrt(Iyy / A) / 3.5885) 'flanges
        rT_Beam = t1 'conservative
    End Function

    ''' <summary>
    ''' Recomputes the rT_Beam radius t1 and turns it back into an inertia: t1² times the same
    ''' partial area A/2 − T·tw/3. It then divides by Bf. Iyc_Beam returns that inertia without the
    ''' division.
    ''' </summary>
    Function Sxc_Beam(ByVal Iyy As Double, ByVal A As Double, ByVal tw As Double, ByVal T As Double, ByVal D As Double, ByVal k As Double, ByVal Bf As Double) As Double
        Dim h1 As Double
        Dim t1 As Double
        Dim Ix1 As Double
        Dim rt1 As Double
        h1 = (Iyy / 2 - (D * tw ^ 3) / 36) / (A / 2 - D * tw / 3)
        rt1 = Sqrt(h1) 'flanges + web
        h1 = (Iyy / 2 - (T * tw ^ 3) / 36) / (A / 2 - T * tw / 3)
        t1 = Sqrt(h1) + 0.0455 * (Sqrt(Iyy / A) / 3.5885) 'flanges
        Ix1 = t1 ^ 2 * (A / 2 - T * tw / 3)
        Sxc_Beam = Ix1 / Bf
    End Function

    ''' <summary>
    ''' Returns t1² · (A/2 − T·tw/3). Because t1 includes the added term, this exceeds Iyy/2 −
    ''' T·tw³/36, the inertia of the kept flange-and-web strip, whenever Iyy/A is positive.
    ''' </summary>
    Function Iyc_Beam(ByVal Iyy As Double, ByVal A As Double, ByVal tw As Double, ByVal T As Double, ByVal D As Double, ByVal k As Double, ByVal Bf As Double) As Double
        Dim h1 As Double
        Dim t1 As Double
        Dim Ix1 As Double
        Dim rt1 As Double
        h1 = (Iyy / 2 - (D * tw ^ 3) / 36) / (A / 2 - D * tw / 3)
        rt1 = Sqrt(h1) 'flanges + web
        h1 = (Iyy / 2 - (T * tw ^ 3) / 36) / (A / 2 - T * tw / 3)
        t1 = Sqrt(h1) + 0.0455 * (Sqrt(Iyy / A) / 3.5885) 'flanges
        Iyc_Beam = (t1) ^ 2 * (A / 2 - T * tw / 3)
    End Function

    ''' <summary>
    ''' Turns an area A and a unit weight g into weight per length, A·g divided by an area
    ''' conversion. The divisor is 144 (square inches per square foot) for unit system 1 and ConvLD²
    ''' for 2 and above. Any MyU below 1 leaves the factor 0 and returns 0. Example: A = 10, g =
    ''' 490, MyU = 1 give 4900/144 ≈ 34.03. No return type is declared, so the result is typed
    ''' Object.
    ''' </summary>
    Function Calc_AreaLineLoad(ByRef g As Double, ByRef A As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation)
        Dim MyF As Double
        Dim UU As Double
        Select Case MyU
            Case 1
                MyF = 144
                UU = 1 / MyF
            Case Is >= 2
                MyF = MyI.ConvLD ^ 2
                UU = 1 / MyF
        End Select
        Return A * g * UU
    End Function
    ''' <summary>
    ''' Exports an array of strut variables to an XML writer object
    ''' </summary>
    ''' <param name="x">XML Writer object</param>
    ''' <param name="C">Array of struts</param>
    ''' <param name="GENNAME">Root name of struts</param>
    ''' <remarks></remarks>
    Sub WriteStrutArrayToXML(ByRef x As XmlWriter, ByRef C() As MOD_Struts.Strut, ByRef GENNAME As String)
        Dim n As Integer
        Dim j As String
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("id", "array")
        ' Number carries the upper bound, not the count: −1 for Nothing or an empty array, 1 for
        ' two struts. ReadStrutArrayXML ReDims to that bound, so both sides must keep this
        ' meaning.
        n = -1
        If Not C Is Nothing Then
            n = C.GetUpperBound(0)
        End If
        x.WriteElementString("Number", n)

        If n >= 0 Then
            ' Each strut becomes a StrutSection element whose ID is its array index. The reader
            ' ignores that ID and fills slots in document order.
            For i = 0 To n
                j = i
                MOD_Struts.WriteStrutToXML(x, C(i), j, "StrutSection")
                i = j
            Next
        End If

        x.WriteEndElement() 'GENNAME
    End Sub
    ''' <summary>
    ''' Export variables defining a strut object to an XML writer object
    ''' </summary>
    ''' <param name="w">XML writer object</param>
    ''' <param name="S">Strut</param>
    ''' <param name="ID">id to export strut</param>
    ''' <param name="GENNAME">Root name of strut</param>
    ''' <remarks></remarks>
    Sub WriteStrutToXML(ByRef w As XmlWriter, ByRef S As MOD_Struts.Strut, ByRef ID As String, Optional ByRef GENNAME As String = "StrutSection")
        ' Values become text by implicit conversion in the current culture, so booleans come out
        ' as True/False and doubles in the culture's number format. ReadStrutXML converts them
        ' back the same implicit way.
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", S.name)
        w.WriteElementString("IsDoubleMember", S.IsDoubleMember)
        w.WriteElementString("Lb", S.Lb)
        w.WriteElementString("Hspace", S.Hspace)
        w.WriteElementString("FlangeIsBraced", S.FlangeIsBraced)
        ' The beam goes into its own BM element through the steel beam writer. ReadStrutXML hands
        ' that whole node back to the matching beam reader.
        MOD_SteelBeams.WriteSteelBeamToXML(S.BM, w, "BM", "BM")
        ' Colour is stored as its ARGB integer so that Color.FromArgb can restore it.
        w.WriteElementString("MyColor", S.MyColor.ToArgb)
        w.WriteElementString("Fmax", S.Fmax)
        w.WriteElementString("Fall", S.Fall)
        w.WriteElementString("FillWithConcrete", S.FillWithConcrete)
        w.WriteElementString("FcConc", S.FcConc)
        w.WriteElementString("Econc", S.Econc)
        w.WriteElementString("SteelMatIndex", S.SteelMatIndex)
        w.WriteElementString("ConcMatIndex", S.ConcMatIndex)
        w.WriteElementString("ModelAsElastic", S.ModelAsElastic)
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Reads an array of struts from an XML node list
    ''' </summary>
    ''' <param name="x">XML node list</param>
    ''' <param name="C">Array of struts</param>
    ''' <remarks></remarks>
    Sub ReadStrutArrayXML(ByRef x As XmlNodeList, ByRef C() As MOD_Struts.Strut)
        Dim xChild As XmlNode
        Dim nStrut As Integer = -1 'number of struts
        Dim iStrut As Integer = -1 'counter of struts
        ' C is cleared first, so a list without a Number element, or with Number −1, returns
        ' Nothing. Number must come before any StrutSection, because the array is only allocated
        ' when Number is read.
        C = Nothing
        For Each xChild In x
            Select Case xChild.LocalName
                Case "Number"
                    nStrut = xChild.InnerText
                    If nStrut >= 0 Then
                        ReDim C(nStrut)
                    End If
                Case "StrutSection"
                    ' Struts fill slots 0, 1, 2 … in document order, and there must be at most
                    ' Number + 1 of them.
                    iStrut += 1
                    C(iStrut) = New MOD_Struts.Strut
                    MOD_Struts.ReadStrutXML(xChild.ChildNodes, C(iStrut))
            End Select
        Next xChild
    End Sub
    ''' <summary>
    ''' Reads variables defining a strut based on an xml node list
    ''' </summary>
    ''' <param name="wn">XML node list</param>
    ''' <param name="S">Strut</param>
    ''' <remarks></remarks>
    Sub ReadStrutXML(ByRef wn As XmlNodeList, ByRef S As MOD_Struts.Strut)
        Dim chTitle As XmlNode

        ' Elements are matched by name, so their order does not matter. Unknown names are ignored,
        ' and missing ones leave the field as it was. Text is converted implicitly to each field's
        ' type, so a malformed number or boolean throws.
        For Each chTitle In wn
            Select Case chTitle.LocalName
                Case "Name"
                    S.name = chTitle.InnerText
                Case "IsDoubleMember"
                    S.IsDoubleMember = chTitle.InnerText
                Case "Lb"
                    S.Lb = chTitle.InnerText
                Case "Hspace"
                    S.Hspace = chTitle.InnerText
                Case "FlangeIsBraced"
                    S.FlangeIsBraced = chTitle.InnerText
                Case "BM"
                    ' Reads into the existing S.BM, relying on a New Strut already holding a beam.
                    MOD_SteelBeams.ReadSteelBeamFromXML(S.BM, chTitle)
                Case "MyColor"
                    S.MyColor = System.Drawing.Color.FromArgb(chTitle.InnerText)
                Case "Fmax"
                    S.Fmax = chTitle.InnerText
                Case "Fall"
                    S.Fall = chTitle.InnerText
                Case "FillWithConcrete"
                    S.FillWithConcrete = chTitle.InnerText
                Case "FcConc"
                    S.FcConc = chTitle.InnerText
                Case "Econc"
                    S.Econc = chTitle.InnerText
                Case "SteelMatIndex"
                    S.SteelMatIndex = chTitle.InnerText
                Case "ConcMatIndex"
                    S.ConcMatIndex = chTitle.InnerText
                Case "ModelAsElastic"
                    S.ModelAsElastic = chTitle.InnerText
            End Select
        Next chTitle
    End Sub
    ''' <summary>
    ''' Export struct variables of struts to a character string
    ''' </summary>
    ''' <param name="e">Character string containing struct variables (called by reference)</param>
    ''' <param name="S">Strut</param>
    ''' <param name="DIVS">Character used to separate variables</param>
    ''' <param name="MyVER">Version number</param>
    ''' <remarks></remarks>
    Sub StrutToString(ByRef e As String, ByRef S As MOD_Struts.Strut, ByRef DIVS As String, ByRef MyVER As Double)
        'Export strut variables to a string. This part has to be consitent with the 
        'StringToStrut part within MOD_Struts.vb
        Dim Flat As Boolean = True
        Dim ISPipe As Boolean = False
        ' The pipe flag comes from BM.Type = 1 and sits in the slot StringToStrut reads as ishape.
        ' It only affects strings older than 10.001.
        If S.BM.Type = 1 Then ISPipe = True
        ' A blank name or section is replaced by a single space on the passed strut itself, so
        ' each of the first two lines has at least one character.
        If S.name = "" Then S.name = " "
        If S.BM.Section = "" Then S.BM.Section = " "
        If S.BM.DES = " " Then S.BM.DES = " "
        ' Layout, one item per line ending in vbNewLine: name; section; 28 DIVS-separated beam
        ' values; ConcMatIndex DIVS SteelMatIndex; ModelAsElastic. From 10.001 it adds
        ' IsDoubleMember, FlangeIsBraced, Hspace and Lb, then BM.Type; from 12.12 it adds the ARGB
        ' colour.
        e = e & S.name & vbNewLine
        e = e & S.BM.Section & vbNewLine

        e = e & S.BM.A & DIVS & S.BM.bf & DIVS & S.BM.Cw & DIVS & S.BM.D & DIVS & S.BM.E & DIVS & S.BM.Fy & DIVS
        ' Flat is always True here; StringToStrut reads this slot into tempflat.
        e = e & Flat & DIVS & S.BM.IsComposite & DIVS & ISPipe & DIVS & S.BM.IsCustom & DIVS
        e = e & S.BM.IsFlat & DIVS & S.BM.Ixx & DIVS & S.BM.Iyy & DIVS & S.BM.J & DIVS & S.BM.k & DIVS & S.BM.Rotation & DIVS
        e = e & S.BM.rT & DIVS & S.BM.rX & DIVS & S.BM.rY & DIVS
        e = e & S.BM.Sxx & DIVS & S.BM.Syy & DIVS & S.BM.T & DIVS & S.BM.tf & DIVS & S.BM.tP & DIVS & S.BM.tw & DIVS & S.BM.W & DIVS
        e = e & S.BM.Zxx & DIVS & S.BM.Zyy & vbNewLine

        e = e & S.ConcMatIndex & DIVS & S.SteelMatIndex & vbNewLine
        e = e & S.ModelAsElastic & vbNewLine

        ' These version gates must match the 10.001 and 12.12 gates in StringToStrut, which reads
        ' the extra lines only above the same thresholds.
        If MyVER >= 10.001 Then
            e = e & S.IsDoubleMember & DIVS & S.FlangeIsBraced & DIVS & S.Hspace & DIVS & S.Lb & vbNewLine
            e = e & S.BM.Type & vbNewLine
        End If

        If MyVER >= 12.12 Then
            e = e & S.MyColor.ToArgb & vbNewLine
        End If
    End Sub
    ''' <summary>
    ''' Imports struts variables that are stored in a character string. <c>nST</c> is the index of the
    ''' first character to read in the string. <c>S</c> is the strut read based on the properties
    ''' stored in <c>e</c>
    ''' </summary>
    ''' <param name="e">Character string with strut properties</param>
    ''' <param name="nST">Initial index in string e</param>
    ''' <param name="S">Strut</param>
    ''' <param name="DIVS">Character used to separate variables</param>
    ''' <param name="MyVER">Version number</param>
    ''' <returns>Final index in string e after reading the strut</returns>
    ''' <remarks></remarks>
    Function StringToStrut(ByRef e As String, ByVal nST As Integer, ByRef S As MOD_Struts.Strut, ByRef DIVS As String, ByRef MyVER As Double) As Integer
        'Read strut variables from a string. This part has to be consitent with the 
        'StrutToString part within the MOD_Struts.vb
        Dim m As String
        Dim ishape As Boolean
        Dim ISPipe As Boolean

        Dim tempflat As Boolean
        Dim Flat As Integer
        Dim Endline As Integer

        ' Flat is a running character index into e. After each value it advances by the value's
        ' text length plus the separator: +1 for DIVS, so DIVS must be one character, and +2 for
        ' vbNewLine (CR LF).
        Endline = e.Length - 1
        Flat = nST

        ' Example: e = "S1" & vbNewLine & "W8" & vbNewLine & "1.5;…" read from nST = 0, with DIVS
        ' = ";". Flat reaches 4 after the name, 8 after the section, and 12 after A = 1.5.
        S.name = GetTextToChar(e, Flat, Endline, vbNewLine, True)
        m = S.name.ToString
        Flat = Flat + m.Length + 2

        S.BM.Section = GetTextToChar(e, Flat, Endline, vbNewLine, True)
        m = S.BM.Section.ToString
        Flat = Flat + m.Length + 2

        ' For values read straight into a field, the advance measures the field converted back to
        ' text (for example S.BM.A.ToString). This relies on that text having the same length as
        ' the stored text in e.
        S.BM.A = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.A.ToString
        Flat = Flat + m.Length + 1

        S.BM.bf = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.bf.ToString
        Flat = Flat + m.Length + 1

        S.BM.Cw = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Cw.ToString
        Flat = Flat + m.Length + 1

        S.BM.D = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.D.ToString
        Flat = Flat + m.Length + 1

        S.BM.E = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.E.ToString
        Flat = Flat + m.Length + 1

        S.BM.Fy = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Fy.ToString
        Flat = Flat + m.Length + 1

        ' The seventh slot holds the always-True Flat flag; it is read into tempflat so the index
        ' moves past it.
        tempflat = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = tempflat.ToString
        Flat = Flat + m.Length + 1

        S.BM.IsComposite = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.IsComposite.ToString
        Flat = Flat + m.Length + 1

        ' The ninth slot holds the pipe flag, which sets BM.Type to 1 for strings older than
        ' 10.001.
        ishape = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = ishape.ToString
        Flat = Flat + m.Length + 1

        S.BM.IsCustom = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.IsCustom.ToString
        Flat = Flat + m.Length + 1

        S.BM.IsFlat = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.IsFlat.ToString
        Flat = Flat + m.Length + 1

        S.BM.Ixx = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Ixx.ToString
        Flat = Flat + m.Length + 1

        S.BM.Iyy = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Iyy.ToString
        Flat = Flat + m.Length + 1

        S.BM.J = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.J.ToString
        Flat = Flat + m.Length + 1

        S.BM.k = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.k.ToString
        Flat = Flat + m.Length + 1

        S.BM.Rotation = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Rotation.ToString
        Flat = Flat + m.Length + 1

        S.BM.rT = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.rT.ToString
        Flat = Flat + m.Length + 1

        S.BM.rX = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.rX.ToString
        Flat = Flat + m.Length + 1

        S.BM.rY = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.rY.ToString
        Flat = Flat + m.Length + 1

        S.BM.Sxx = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Sxx.ToString
        Flat = Flat + m.Length + 1

        m = GetTextToChar(e, Flat, Endline, DIVS, True)
        ' Syy passes through m first; the advance still uses the re-converted value, as for the
        ' other beam fields.
        S.BM.Syy = m
        m = S.BM.Syy.ToString
        Flat = Flat + m.Length + 1

        S.BM.T = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.T.ToString
        Flat = Flat + m.Length + 1

        S.BM.tf = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.tf.ToString
        Flat = Flat + m.Length + 1

        S.BM.tP = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.tP.ToString
        Flat = Flat + m.Length + 1

        S.BM.tw = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.tw.ToString
        Flat = Flat + m.Length + 1

        S.BM.W = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.W.ToString
        Flat = Flat + m.Length + 1

        S.BM.Zxx = GetTextToChar(e, Flat, Endline, DIVS, True)
        m = S.BM.Zxx.ToString
        Flat = Flat + m.Length + 1

        ' Zyy closes the beam line, so it is read up to vbNewLine and the index moves by 2.
        S.BM.Zyy = GetTextToChar(e, Flat, Endline, vbNewLine, True)
        m = S.BM.Zyy.ToString
        Flat = Flat + m.Length + 2

        ' From here on the advance uses the raw text m, so these fields step by exactly what was
        ' stored. Strings older than 8.08 skip this line and leave the material indices as they
        ' were on S.
        If MyVER >= 8.08 Then
            m = GetTextToChar(e, Flat, Endline, DIVS, True)
            S.ConcMatIndex = m
            Flat = Flat + m.Length + 1
            m = GetTextToChar(e, Flat, Endline, vbNewLine, True)
            S.SteelMatIndex = m
            Flat = Flat + m.Length + 2
        End If
        ' Below 8.115 there is no line for this flag, and it defaults to True.
        If MyVER >= 8.115 Then
            m = GetTextToChar(e, Flat, Endline, vbNewLine, True)
            S.ModelAsElastic = m
            Flat = Flat + m.Length + 2
        Else
            S.ModelAsElastic = True
        End If

        ' Colour defaults to LightGray and is overwritten only for 12.12 and later.
        S.MyColor = Drawing.Color.LightGray
        If MyVER >= 10.001 Then
            m = GetTextToChar(e, Flat, Endline, DIVS, True)
            S.IsDoubleMember = m
            Flat = Flat + m.Length + 1

            m = GetTextToChar(e, Flat, Endline, DIVS, True)
            S.FlangeIsBraced = m
            Flat = Flat + m.Length + 1

            m = GetTextToChar(e, Flat, Endline, DIVS, True)
            S.Hspace = m
            Flat = Flat + m.Length + 1

            m = GetTextToChar(e, Flat, Endline, vbNewLine, True)
            S.Lb = m
            Flat = Flat + m.Length + 2

            'NEW LINE ADDED FROM EARLY RELEAES 8.X TO KEEP STRUT SECTIONS (12/12/2011)
            m = GetTextToChar(e, Flat, Endline, vbNewLine, True)
            S.BM.Type = m
            Flat = Flat + m.Length + 2
        Else
            ' Strings older than 10.001 have neither the bracing line nor the type line, so
            ' defaults are filled in. Example with GeneralInfo.UnitSystem 2, bf = 20 and ConvDX =
            ' 0.01: Lb is 0.5, and Hspace = max(0.5, 2·20·0.01 = 0.4) = 0.5.
            S.BM.Type = 0
            S.Lb = 0.5
            S.IsDoubleMember = False
            S.FlangeIsBraced = False
            If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Then S.Lb = 2
            S.Hspace = S.Lb
            S.Hspace = Math.Max(S.Hspace, 2 * S.BM.bf * MOD_3D_Project.GeneralInfo.ConvDX)
            S.Hspace = Math.Round(S.Hspace, 3)
            ' A section read as type 0 becomes a pipe when the stored pipe flag was True.
            If ishape = True Then S.BM.Type = 1
        End If

        If MyVER >= 12.12 Then
            ' The colour is the last item. An opaque colour's ARGB integer is negative because
            ' alpha 255 sets the sign bit, and FromArgb accepts that.
            Dim MyCol As Integer = GetTextToCharNew(e, Flat, vbNewLine)
            S.MyColor = System.Drawing.Color.FromArgb(MyCol)
        End If
        ' Returns the index reached, so the caller can carry on reading from there.
        Return Flat
    End Function
    ''' <summary>
    ''' Prints strut data in a table format. <c>S</c> is the strut array to be printed. <c>MyHDX</c> 
    ''' and <c>MyHDY</c> are the initial coordinates of the printing area. <c>ev</c> is the printing event object
    ''' and <c>MyTITL</c> is the title to be printed. <c>MyI</c> is the projectInformation object.
    ''' </summary>
    ''' <param name="S">Array of strut objects</param>
    ''' <param name="MyHDX">Initial X coordinate of the table</param>
    ''' <param name="MyHDY">Initial Y coordinate of the table</param>
    ''' <param name="ev">Printing event object</param>
    ''' <param name="MyTITL">Title</param>
    ''' <param name="MyI">ProjectInformation object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PrintStrutData(ByRef S() As Strut, ByVal MyHDX As Integer, ByVal MyHDY As Integer, ByRef ev As PrintPageEventArgs, ByVal MyTITL As String, ByRef MyI As ProjectInformation) As Integer
        Dim MyFontSizeTables As Integer = 14
        Dim ffont As New Drawing.Font("Arial", MyFontSizeTables, Drawing.FontStyle.Bold)
        Dim ppen As Drawing.Pen = New System.Drawing.Pen(Drawing.Color.Black)
        Dim pbrush As Drawing.SolidBrush = New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim A(,) As String
        Dim x As Integer
        Dim y As Integer
        Dim CX As Single
        Dim CY As Single
        Dim TableWidth As Single
        Dim TableHeight As Single
        Dim MyRowHeight As Single
        Dim MYHW As Single
        Dim i As Integer
        Dim j As Integer
        Dim text As String

        ' A is indexed (column, row). Columns 1–18 are the fields, row 0 holds titles, row 1
        ' units, and strut k sits in row k + 2; column index 0 holds no text.
        j = S.GetUpperBound(0)
        ReDim Preserve A(18, 0 To j + 2) 'as multiline is included
        Dim ColumnWidth(18) As Integer

        A(1, 0) = "Name"
        A(2, 0) = "Section"
        A(3, 0) = "W"
        A(4, 0) = "A"
        A(5, 0) = "D"
        A(6, 0) = "tw or tP"
        A(7, 0) = "bf"
        A(8, 0) = "tf"
        A(9, 0) = "k"
        A(10, 0) = "Ixx"
        A(11, 0) = "Sxx"
        A(12, 0) = "rX"
        A(13, 0) = "Iyy"
        A(14, 0) = "Syy"
        A(15, 0) = "rY"
        A(16, 0) = "rT"
        A(17, 0) = "Cw"
        A(18, 0) = "fy"
        ' Only unit systems 1 and 2 fill the unit row. The drawing loop reads .Length of every
        ' cell, so every cell must be filled.
        Select Case MyI.UnitSystem
            Case 1
                A(1, 1) = ""
                A(2, 1) = ""
                A(3, 1) = "(plf)"
                A(4, 1) = "(in^2)"
                A(5, 1) = "(in)"
                A(6, 1) = "(in)"
                A(7, 1) = "(in)"
                A(8, 1) = "(in)"
                A(9, 1) = "(in)"
                A(10, 1) = "(in^4)"
                A(11, 1) = "(in^3)"
                A(12, 1) = "(in)"
                A(13, 1) = "(in^4)"
                A(14, 1) = "(in^3)"
                A(15, 1) = "(in)"
                A(16, 1) = "(in)"
                A(17, 1) = "(in^6)"
                A(18, 1) = "(ksi)"
            Case 2
                A(1, 1) = ""
                A(2, 1) = ""
                A(3, 1) = "(kN/m)"
                A(4, 1) = "(cm2)"
                A(5, 1) = "(cm)"
                A(6, 1) = "(cm)"
                A(7, 1) = "(cm)"
                A(8, 1) = "(cm)"
                A(9, 1) = "(cm)"
                A(10, 1) = "(cm4)"
                A(11, 1) = "(cm3)"
                A(12, 1) = "(cm)"
                A(13, 1) = "(cm4)"
                A(14, 1) = "(cm3)"
                A(15, 1) = "(cm)"
                A(16, 1) = "(cm)"
                A(17, 1) = "(cm6)"
                A(18, 1) = "(MPa)"
        End Select
        For i = 2 To j + 2
            ' Type 0 and custom sections fill I-shape columns. A type 1 section then overwrites
            ' the row with pipe values, putting tP in the thickness column and blanks for flange
            ' values, k and Cw, so a custom pipe prints as a pipe.
            If S(i - 2).BM.Type = 0 Or S(i - 2).BM.IsCustom Then
                A(1, i) = S(i - 2).name
                A(2, i) = S(i - 2).BM.Section
                A(3, i) = Math.Round(S(i - 2).BM.W, 1) 'lb/in
                A(4, i) = Math.Round(S(i - 2).BM.A, 2)
                A(5, i) = Math.Round(S(i - 2).BM.D, 1)
                A(6, i) = Math.Round(S(i - 2).BM.tw, 3)
                A(7, i) = Math.Round(S(i - 2).BM.bf, 3)
                A(8, i) = Math.Round(S(i - 2).BM.tf, 3)
                A(9, i) = Math.Round(S(i - 2).BM.k, 3)
                A(10, i) = Math.Round(S(i - 2).BM.Ixx, 0)
                A(11, i) = Math.Round(S(i - 2).BM.Sxx, 1)
                A(12, i) = Math.Round(S(i - 2).BM.rX, 2)
                A(13, i) = Math.Round(S(i - 2).BM.Iyy, 0)
                A(14, i) = Math.Round(S(i - 2).BM.Syy, 1)
                A(15, i) = Math.Round(S(i - 2).BM.rY, 2)
                A(16, i) = Math.Round(S(i - 2).BM.rT, 2)
                A(17, i) = Math.Round(S(i - 2).BM.Cw, 1) 'in^6
                A(18, i) = Math.Round(S(i - 2).BM.Fy, 1)
            End If
            If S(i - 2).BM.Type = 1 Then
                A(1, i) = S(i - 2).name
                A(2, i) = S(i - 2).BM.Section
                A(3, i) = Math.Round(S(i - 2).BM.W, 1) 'lb/in
                A(4, i) = Math.Round(S(i - 2).BM.A, 2)
                A(5, i) = Math.Round(S(i - 2).BM.D, 1)
                A(6, i) = Math.Round(S(i - 2).BM.tP, 3)
                A(7, i) = " "
                A(8, i) = " "
                A(9, i) = " "
                A(10, i) = Math.Round(S(i - 2).BM.Ixx, 0)
                A(11, i) = Math.Round(S(i - 2).BM.Sxx, 1)
                A(12, i) = Math.Round(S(i - 2).BM.rX, 2)
                A(13, i) = Math.Round(S(i - 2).BM.Iyy, 0)
                A(14, i) = Math.Round(S(i - 2).BM.Syy, 1)
                A(15, i) = Math.Round(S(i - 2).BM.rY, 2)
                A(16, i) = Math.Round(S(i - 2).BM.rT, 2)
                A(17, i) = " "
                A(18, i) = Math.Round(S(i - 2).BM.Fy, 1)
            End If
        Next

        ' Widths are in drawing units; after the overrides below, the 18 columns total 720.
        ColumnWidth(1) = 80
        For i = 2 To 16
            ColumnWidth(i) = 40
        Next
        ColumnWidth(2) = 60
        ColumnWidth(3) = 30
        ColumnWidth(5) = 30
        ColumnWidth(12) = 30
        ColumnWidth(14) = 40
        ColumnWidth(15) = 30
        ColumnWidth(17) = 40
        ColumnWidth(16) = 30
        ColumnWidth(18) = 30
        'Write first line that contains the table number

        ffont.Dispose()
        ffont = New System.Drawing.Font("Times New Roman", 12, Drawing.FontStyle.Underline)
        text = MyTITL
        ev.Graphics.DrawString(text, ffont, pbrush, MyHDX, MyHDY)
        MyHDY = MyHDY + 25

        ' Column left edges accumulate: y starts at MyHDX and adds the previous column's width.
        ' ColumnWidth(0) = 0 puts column 1 at MyHDX.
        CX = MyHDX
        y = MyHDX
        ColumnWidth(0) = 0
        For i = 1 To 18 'column number
            TableWidth = ColumnWidth(i)
            MyRowHeight = 40
            y = y + ColumnWidth(i - 1)
            CX = y
            CY = MyHDY
            ev.Graphics.DrawRectangle(ppen, CX, CY, TableWidth, MyRowHeight)
            'Write Title
            ffont.Dispose()
            ffont = New System.Drawing.Font("Times New Roman", 8, Drawing.FontStyle.Italic)
            ' Centring is approximate: half the column width, minus 2.5 units per character for
            ' titles and units and 3 per character for data.
            x = CX + (TableWidth / 2) - (A(i, 0).Length * 2.5)
            ev.Graphics.DrawString(A(i, 0), ffont, pbrush, x, MyHDY + 10)

            'Write unit
            ffont.Dispose()
            ffont = New System.Drawing.Font("Times New Roman", 8, Drawing.FontStyle.Regular)
            x = CX + (TableWidth / 2) - (A(i, 1).Length * 2.5)
            ev.Graphics.DrawString(A(i, 1), ffont, pbrush, x, MyHDY + 25)

            'Write results from the table
            CY = CY + MyRowHeight
            ' Each column draws its 40-unit header and then one 20-unit row per strut, so CY ends
            ' at the same bottom for every column.
            For j = 2 To S.GetUpperBound(0) + 2 'row number
                MyRowHeight = 20
                ev.Graphics.DrawRectangle(ppen, CX, CY, TableWidth, MyRowHeight)
                x = CX + (TableWidth / 2) - (A(i, j).Length * 3)
                ev.Graphics.DrawString(A(i, j), ffont, pbrush, x, CY + 5)
                CY = CY + MyRowHeight
            Next
        Next
        ffont.Dispose()
        ppen.Dispose()
        pbrush.Dispose()
        ' Returns the table's bottom edge. Example: MyHDY = 100 with two struts puts the title at
        ' 100, the header from 125 to 165 and the rows to 205, so 205 is returned.
        j = CY
        Return j
    End Function
    ''' <summary>
    ''' Copies the section properties of a strut to a steel beam
    ''' </summary>
    ''' <param name="STR">Strut</param>
    ''' <param name="SB">Steel beam</param>
    ''' <remarks></remarks>
    Sub Pass_Strut_To_Beam(ByRef STR As Strut, ByRef SB As SteelBeam)
        ' The beam's DES and Section both receive the strut's section name. IsComposite and
        ' Rotation are not copied, so the beam keeps whatever it had.
        SB.Section = STR.BM.Section
        SB.DES = STR.BM.Section
        SB.A = STR.BM.A
        SB.bf = STR.BM.bf
        SB.Cw = STR.BM.Cw
        SB.D = STR.BM.D
        SB.E = STR.BM.E
        SB.Fy = STR.BM.Fy
        SB.Type = STR.BM.Type
        SB.IsCustom = STR.BM.IsCustom
        SB.IsFlat = STR.BM.IsFlat
        SB.Ixx = STR.BM.Ixx
        SB.Iyy = STR.BM.Iyy
        SB.J = STR.BM.J
        SB.k = STR.BM.k
        SB.rT = STR.BM.rT
        SB.rX = STR.BM.rX
        SB.rY = STR.BM.rY
        SB.Section = STR.BM.Section
        SB.Sxx = STR.BM.Sxx
        SB.Syy = STR.BM.Syy
        SB.T = STR.BM.T
        SB.tf = STR.BM.tf
        SB.tP = STR.BM.tP
        SB.tw = STR.BM.tw
        SB.W = STR.BM.W
        SB.Zxx = STR.BM.Zxx
        SB.Zyy = STR.BM.Zyy
    End Sub
    ''' <summary>
    ''' Copies the section properties of a steel beam to a strut
    ''' </summary>
    ''' <param name="STR">Steel beam</param>
    ''' <param name="SB">Strut</param>
    ''' <remarks></remarks>
    Sub Pass_Beam_To_Strut(ByRef STR As SteelBeam, ByRef SB As Strut)
        ' Section is first taken from the beam's DES and then overwritten by its Section at the
        ' end, so the strut keeps the beam's Section. Redesign_StrutSupport afterwards sets it to
        ' DES explicitly. Rotation and IsComposite stay as they were on the strut.
        SB.BM.Section = STR.DES
        SB.BM.A = STR.A
        SB.BM.bf = STR.bf
        SB.BM.Cw = STR.Cw
        SB.BM.D = STR.D
        SB.BM.E = STR.E
        SB.BM.Fy = STR.Fy
        SB.BM.Type = STR.Type
        SB.BM.IsCustom = STR.IsCustom
        SB.BM.IsFlat = STR.IsFlat
        SB.BM.Ixx = STR.Ixx
        SB.BM.Iyy = STR.Iyy
        SB.BM.J = STR.J
        SB.BM.k = STR.k
        SB.BM.rT = STR.rT
        SB.BM.rX = STR.rX
        SB.BM.rY = STR.rY
        SB.BM.Section = STR.Section
        SB.BM.Sxx = STR.Sxx
        SB.BM.Syy = STR.Syy
        SB.BM.T = STR.T
        SB.BM.tf = STR.tf
        SB.BM.tP = STR.tP
        SB.BM.tw = STR.tw
        SB.BM.W = STR.W
        SB.BM.Zxx = STR.Zxx
        SB.BM.Zyy = STR.Zyy
    End Sub
    ''' <summary>
    ''' Sets two default pipe struts
    ''' </summary>
    ''' <param name="MyI">ProjectInformation object</param>
    ''' <param name="S">Array of struts</param>
    ''' <remarks></remarks>
    Sub SetDefaultStruts(ByRef MyI As ProjectInformation, ByRef S() As Strut)
        ' ReDim Preserve keeps existing struts 0 and 1, drops any beyond them, and creates the
        ' array if S is Nothing. Both entries are then overwritten as pipes.
        ReDim Preserve S(1)
        For i As Integer = 0 To 1
            If S(i) Is Nothing Then S(i) = New Strut
            S(i).name = "Strut " & i
            S(i).BM.Type = 1
            S(i).BM.IsCustom = False
            S(i).BM.IsComposite = False
            S(i).MyColor = Drawing.Color.LightGray
            S(i).BM.Rotation = 0
            S(i).BM.E = MOD_3D_Project.Steel(0).E
            S(i).BM.IsFlat = True
            ' Strut 0 gets D = 30 and tP = 0.5, strut 1 gets D = 36 and tP = 0.75, and they are
            ' named PP30x0.5 and PP36x0.75.
            S(i).BM.D = 30 + 6 * i
            S(i).BM.tP = 0.5 + 0.25 * i
            ' For strut 0, before rounding with the project's GeneralInfo digits: A = π/4·(900 −
            ' 841) ≈ 46.34, I = π/64·(810000 − 707281) ≈ 5042.2, Sxx = I/15 ≈ 336.1 and rX =
            ' sqrt(5042.2/46.34) ≈ 10.43.
            S(i).BM.Sxx = PipeSxx(S(i).BM.D, S(i).BM.tP, MOD_3D_Project.Project3D.GeneralInfo.RoundSX)
            S(i).BM.Syy = S(i).BM.Sxx
            S(i).BM.A = PipeA(S(i).BM.D, S(i).BM.tP, MOD_3D_Project.Project3D.GeneralInfo.RoundA)
            S(i).BM.Ixx = PipeI(S(i).BM.D, S(i).BM.tP, MOD_3D_Project.Project3D.GeneralInfo.RoundIX)
            S(i).BM.Iyy = PipeI(S(i).BM.D, S(i).BM.tP, MOD_3D_Project.Project3D.GeneralInfo.RoundIX)
            S(i).BM.bf = 1
            S(i).BM.tf = 1
            S(i).BM.tw = 1
            S(i).BM.T = 1
            S(i).BM.k = 1
            S(i).BM.J = 1
            S(i).BM.rX = Sqrt(S(i).BM.Ixx / S(i).BM.A)
            S(i).BM.rY = S(i).BM.rX
            ' Weight per length is area divided by ConvAE, times the unit weight of steel material
            ' 0. Fmax and Fall follow from material 0's first Ft value as Fy.
            S(i).BM.W = S(i).BM.A / MyI.ConvAE * MOD_3D_Project.Steel(0).g
            S(i).BM.Fy = MOD_3D_Project.Steel(0).Ft(0)
            S(i).Fmax = 0.9 * S(i).BM.Fy * S(i).BM.A * MyI.ConvE * MyI.ConvAE
            S(i).Fall = 0.66 * S(i).Fmax
            S(i).BM.Section = "PP" & S(i).BM.D & "x" & S(i).BM.tP
            S(i).SteelMatIndex = 0
            S(i).ConcMatIndex = 0
        Next
    End Sub
    ''' <summary>
    ''' Exports a strut with version number and unit system to a character string
    ''' </summary>
    ''' <param name="S">Strut</param>
    ''' <param name="MyVER">Version number</param>
    ''' <param name="MyI">ProjectInformation object</param>
    ''' <param name="DIVS">Character used to separate variables</param>
    ''' <returns>Character string containing the strut</returns>
    ''' <remarks></remarks>
    Function StrutToDatabase(ByRef S As Strut, ByRef MyVER As Double, ByRef MyI As ProjectInformation, ByRef DIVS As String) As String
        Dim e As String
        ' The first line carries the version and unit system separated by DIVS; e starts as
        ' Nothing, which & treats as an empty string. The strut lines follow in the StrutToString
        ' layout for the same MyVER.
        e = e & MyVER & DIVS & MyI.UnitSystem & vbNewLine
        StrutToString(e, S, DIVS, MyVER)
        Return e
    End Function
    ''' <summary>
    ''' Re-design a strut support based on a design stage (iSP). This Sub is called when checking capacities
    ''' after the execution of the code itself.
    ''' </summary>
    ''' <param name="nSP">Index of the support. Optimization is carried out with respect to a support 
    ''' of similar name and type (i.e., using the highest load in other stages)</param>
    ''' <param name="MySP">Collection of support objects</param>
    ''' <param name="MySTRS">Collection of strut objects</param>
    ''' <param name="MyResult">Final output result to be returned to the string matrix of EXCEL</param>
    ''' <param name="MyC">Steel code to be used for optimization of strut sections</param>
    ''' <param name="keepSameDepth">If TRUE, the original depth of sections is kept constant</param>
    ''' <param name="KeepWithinLimits">If TRUE, the optimization is limited to user-defined values</param>
    ''' <param name="Dplus"></param>
    ''' <param name="Dminus"></param>
    ''' <param name="Dmin">Minimum depth (D) of pile cap</param>
    ''' <param name="Dmax">Maximum depth (D) of pile cap</param>
    ''' <param name="DR">Minimum depth (D) ratio for optimization (based on initial size)</param>
    ''' <param name="Tmin">Minimum thickness (t) of pile cap</param>
    ''' <param name="Tmax">Maximum thickness  (t)</param>
    ''' <param name="DT">Minimum thickness (t) ratio for optimization (based on initial size)</param>
    ''' <param name="MyI">Project Information object</param>
    ''' <param name="DS">Array of design sections that are used for the optimization</param>
    ''' <param name="DSindex">Index of design section object (optional)</param>
    ''' <param name="P3">Project object that contains schemes, design sections and libraries</param>
    ''' <param name="AutomaticallySelect">Automatically selects the most appropriate section for xml export</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Redesign_StrutSupports(ByVal nSP As Integer, ByRef MySP As List(Of Support), ByRef MySTRS As List(Of Strut),
                                    ByRef MyResult As String,
                               ByRef MyC As Steel_Code, ByVal keepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean,
                               ByRef Dplus As Double, ByRef Dminus As Double, ByRef Dmin As Double, ByRef Dmax As Double, ByRef DR As Double,
                               ByRef Tmin As Double, ByRef Tmax As Double, ByRef DT As Double, ByVal MyI As ProjectInformation,
                               ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep,
                               ByVal AutomaticallySelect As Boolean) As Boolean


        Dim j As Integer
        Dim nJ As Integer
        Dim jo As Integer
        Dim i As Integer
        Dim stageGroup() As Integer
        Dim ig As Integer
        Dim MySRT As Support
        Dim MyWL As Double = 0
        Dim iSP As Integer = nSP
        Dim Optimized As Boolean
        Optimized = False
        Dim Ahere As New Beam_Check
        Dim Qhere As New BeamLoad
        Dim MyString As String = ""
        Dim oWL As Double

        ' Groups the supports that share this support's Index and StrutSectionType, among Types 1
        ' and 2 only. stageGroup holds their positions in MySP and nJ is its upper bound. If
        ' MySP(nSP) itself is not Type 1 or 2, nJ stays −1, neither branch below runs, and False
        ' is returned.
        ig = MySP(nSP).Index
        nJ = -1
        Dim FS_ACC As Double
        For j = 0 To MySP.Count - 1
            If MySP(j).Type = 1 Or MySP(j).Type = 2 Then
                If MySP(j).StrutSectionType = MySP(nSP).StrutSectionType Then
                    If MySP(j).Index = ig Then
                        nJ = nJ + 1
                        ReDim Preserve stageGroup(nJ)
                        stageGroup(nJ) = j
                    End If
                End If
            End If
        Next
        ' Scans every stage of every group member for the largest StressCheck in an active stage,
        ' using MySP(0)'s IsActive length as the stage count. iSP starts at nSP and changes only
        ' for a value above 0.
        Dim MyMaxIndex As Integer = MySP(0).IsActive.GetUpperBound(0)
        For i = 0 To MyMaxIndex
            For j = 0 To nJ
                jo = stageGroup(j)
                If MySP(jo).IsActive(i) = True Then
                    If MySP(jo).StressCheck(i) > MyWL Then
                        iSP = jo
                        MyWL = MySP(jo).StressCheck(i)
                    End If
                End If
            Next
        Next
        FS_ACC = 1
        ' A group of one is just nSP itself, which is redesigned directly.
        If nJ = 0 Then
            Optimized = Redesign_StrutSupport(MySP(nSP), MySTRS,
                                    MyResult,
                               MyC, keepSameDepth, KeepWithinLimits, Dplus, Dminus,
                                Dmin, Dmax, DR, Tmin, Tmax, DT, MyI.UnitSystem, DS, nSP, DSindex, FS_ACC, P3, AutomaticallySelect)
        End If
        ' With several members only the most stressed one is redesigned. The others index the same
        ' strut, so they are rechecked below with the new section.
        If nJ > 0 Then
            'only re-design the critical support
            Optimized = Redesign_StrutSupport(MySP(iSP), MySTRS,
                                    MyResult,
                               MyC, keepSameDepth, KeepWithinLimits, Dplus, Dminus,
                                Dmin, Dmax, DR, Tmin, Tmax, DT, MyI.UnitSystem, DS, iSP, DSindex, FS_ACC, P3, AutomaticallySelect)

            If Optimized = True Then
                For j = 0 To MySP(0).IsActive.GetUpperBound(0)
                    jo = j
                    For i = 0 To nJ
                        ig = stageGroup(i)
                        ' The redesigned support is skipped; the others are rechecked only in
                        ' stages where they are active.
                        If MySP(ig).IsActive(jo) = True And ig <> iSP Then
                            Select Case MySP(ig).Type
                                Case 1
                                    Ahere.IncludeWeight = True
                                    Try
                                        ' Type 1 takes the strut from MySTRS and passes the
                                        ' support's secondary P-y flag. Type 2 takes it from
                                        ' P3.Struts and passes False.
                                        Check_Steel_Strut(jo, Ahere, Qhere, MySP(ig),
                                                        MySTRS(MySP(ig).Index),
                                                        SteelCodes(DS(DSindex).MySupportSteelCodeULT), True, True,
                                                            MyString, MyI.UnitSystem, ig,
                                                            MyI, False, DS(DSindex),
                                                        MySP(ig).MyXML(jo), MySP(ig).IncludeSecondaryPY, FS_ACC)
                                        ' Pult and PultSTR take the ultimate-code capacity. When
                                        ' the allowable code differs, a second check with factor 1
                                        ' runs and its Pa goes to Pall; otherwise Pall repeats the
                                        ' ultimate value.
                                        MySP(ig).ResultsExist(jo) = True
                                        MySP(ig).Pult(jo) = Ahere.Pa
                                        MySP(ig).PultSTR(jo) = Ahere.Pa

                                        If DS(DSindex).MySupportSteelCodeULT <> DS(DSindex).MySupportSteelCodeALL Then
                                            Check_Steel_Strut(jo, Ahere, Qhere, MySP(ig),
                                                        MySTRS(MySP(ig).Index),
                                                        SteelCodes(DS(DSindex).MySupportSteelCodeALL), True, True,
                                                            MyString, MyI.UnitSystem, ig,
                                                            MyI, True, DS(DSindex),
                                                        MySP(ig).MyXML(jo), MySP(ig).IncludeSecondaryPY, 1)
                                            MySP(ig).ResultsExist(jo) = True
                                        End If
                                        MySP(ig).Pall(jo) = Ahere.Pa
                                        MySP(ig).PallSTR(jo) = Ahere.Pa
                                        ' StressCheck is kept to 3 decimals. If either check
                                        ' throws, values already stored for that stage stay and
                                        ' the rest are left unchanged.
                                        MySP(ig).StressCheck(jo) = Round(Ahere.StressCheck, 3)

                                    Catch ex As Exception
                                    End Try
                                Case 2
                                    Ahere.IncludeWeight = True
                                    Ahere.AnA = MySP(ig).Angle
                                    Try
                                        Check_Steel_Strut(jo, Ahere, Qhere, MySP(ig),
                                                        P3.Struts(MySP(ig).Index),
                                                        SteelCodes(DS(DSindex).MySupportSteelCodeULT), True, True,
                                                            MyString, MyI.UnitSystem, ig,
                                                            MyI, False, DS(DSindex),
                                                        MySP(ig).MyXML(jo), False, FS_ACC)
                                        MySP(ig).ResultsExist(jo) = True
                                        MySP(ig).Pult(jo) = Ahere.Pa
                                        MySP(ig).PultSTR(jo) = Ahere.Pa

                                        If DS(DSindex).MySupportSteelCodeULT <> DS(DSindex).MySupportSteelCodeALL Then
                                            Check_Steel_Strut(jo, Ahere, Qhere, MySP(ig),
                                                        P3.Struts(MySP(ig).Index),
                                                        SteelCodes(DS(DSindex).MySupportSteelCodeALL), True, True,
                                                            MyString, MyI.UnitSystem, ig, MyI, True, DS(DSindex),
                                                        MySP(ig).MyXML(jo), False, 1)
                                            MySP(ig).ResultsExist(jo) = True
                                        End If
                                        MySP(ig).Pall(jo) = Ahere.Pa
                                        MySP(ig).PallSTR(jo) = Ahere.Pa
                                        MySP(ig).StressCheck(jo) = Round(Ahere.StressCheck, 3)
                                    Catch ex As Exception
                                    End Try
                            End Select
                        End If
                    Next
                Next
            End If
        End If
        Return Optimized
    End Function
    ''' <summary>
    ''' Strut support redesign stage
    ''' </summary>
    ''' <param name="MyS">Support</param>
    ''' <param name="MySTRS">List of strut objects</param>
    ''' <param name="MyResult">Result to be transferred as a string</param>
    ''' <param name="MyC">Steel code to be used for optimization</param>
    ''' <param name="keepSameDepth">If True, shape depth is kept unchanged</param>
    ''' <param name="KeepWithinLimits">If True, optimization is performed within user-defined values</param>
    ''' <param name="Dplus">Oversized depth</param>
    ''' <param name="Dminus">Undersized depth</param>
    ''' <param name="Dmin">Minimum depth</param>
    ''' <param name="Dmax">Maximum depth</param>
    ''' <param name="DR">Tolernace limit in depth for optimization</param>
    ''' <param name="Tmin">Minimum thickness of wall</param>
    ''' <param name="Tmax">Maximum thickness of wall</param>
    ''' <param name="DT">Tolerance limit in thickness for optimization</param>
    ''' <param name="MyU">Unit system (1:English, 2:Metric)</param>
    ''' <param name="DS">Array of Design section objects</param>
    ''' <param name="iSP">Index of current support type</param>
    ''' <param name="DS_Index">Index of current design section</param>
    ''' <param name="MyFS_Accidental"></param>
    ''' <param name="P3">Project object that contains schemes, design sections and libraries</param>
    ''' <param name="AutomaticallySelect">Valid in AUTOPILE-PT version only!</param>
    ''' <returns>True if the strut section was optimized</returns>
    ''' <remarks></remarks>
    Function Redesign_StrutSupport(ByRef MyS As Support, ByRef MySTRS As List(Of Strut),
                                    ByRef MyResult As String,
                               ByRef MyC As Steel_Code, ByVal keepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean,
                               ByRef Dplus As Double, ByRef Dminus As Double, ByRef Dmin As Double, ByRef Dmax As Double, ByRef DR As Double,
                               ByRef Tmin As Double, ByRef Tmax As Double, ByRef DT As Double, ByRef MyU As Integer,
                               ByRef DS() As DesignSection, ByRef iSP As Integer, ByRef DS_Index As Integer, ByRef MyFS_Accidental As Double, ByRef P3 As Project3D_Deep,
                               ByVal AutomaticallySelect As Boolean)
        Dim MyI As Integer
        Dim MyS0 As Integer
        Dim j As Integer
        Dim i As Integer
        Dim nST As Integer
        Dim Ahere As New Beam_Check
        Dim Qhere As New BeamLoad
        Dim Optimized As Boolean
        Optimized = False
        MyS0 = MyS.Index
        Dim MyFXs As Double = 0
        Dim MyWL As Double = 0
        Dim iST As Integer = -1
        Dim jST As Integer = -1
        Dim kST As Integer = -1
        Dim FS_ACC As Double = 1

        ' First pass over every calculated design section, looking for supports with the same
        ' Index and Type as MyS. For stages active on MyS it keeps the largest Fx in MyFXs, which
        ' never drops below its start of 0. For the highest StressCheck above 0 it records the
        ' design section kST, the support position jST, the stage iST and that stage's FS_ULT.
        Dim MyMaxIndexDS As Integer = 0
        Try
            MyMaxIndexDS = DS.GetUpperBound(0)
            For i = 0 To MyMaxIndexDS
                'Loops to all design sections
                If DS(i).IsCalculated = True Then
                    Try
                        nST = DS(i).GetNumberOfStages
                        j = 0
                        While j <= DS(i).Supports.Count - 1
                            If DS(i).Supports(j).Index = MyS.Index And DS(i).Supports(j).Type = MyS.Type Then
                                'jst=index of the support in ds(i)
                                'iST=index of the most critical stage (jst)
                                For MyI = 0 To nST
                                    ' Finds the max ULTIMATE load in all design sections
                                    If MyS.IsActive(MyI) Then
                                        MyFXs = Math.Max(MyFXs, DS(i).Supports(j).Fx(MyI))
                                        If DS(i).Supports(j).StressCheck(MyI) > MyWL Then
                                            jST = j
                                            kST = i
                                            iST = MyI
                                            MyWL = DS(i).Supports(j).StressCheck(MyI)
                                            FS_ACC = DS(i).Supports(j).FS_ULT(MyI)
                                        End If
                                    End If
                                Next
                            End If
                            j = j + 1
                        End While
                    Catch ex As Exception
                    End Try
                End If
                'End of loops to all design sections
            Next i
        Catch ex As Exception

        End Try

        Dim ACCString As String
        Dim MyString As String

        ' Nothing is redesigned when no matching stage had a positive stress check, and the
        ' function then returns False.
        If jST >= 0 Then
            ' Service codes use no accidental factor.
            If MyC.IsService Then
                FS_ACC = 1
            End If
            Try

                Dim ResHere As New MyXML_Result
                ' The check starts from the governing stage's axial load, with moment and
                ' effective-length factors of 1. Every length is Lfree unless custom unbraced
                ' lengths apply; the seismic flag comes from that stage.
                Qhere.P = DS(kST).Supports(jST).Fx(iST) 'Compressive loads exported as negative from gSTRUDL
                Ahere.AnA = 0
                Ahere.AnB = 0
                Ahere.Cb = 1
                Ahere.CmX = 1
                Ahere.CmY = 1
                Ahere.Kx = 1
                Ahere.Ky = 1
                Ahere.Lb = MyS.Lfree
                Ahere.Lx = MyS.Lfree
                Ahere.Ly = MyS.Lfree
                Ahere.Ltotal = MyS.Lfree
                Ahere.IsEQK = DS(kST).IsSeismic(iST)
                Ahere.IncludeWeight = True

                Select Case MyS.StrutSectionType
                    Case 0
                        Ahere.UseAngleA = True
                        Ahere.AnB = MySTRS(MyS.Index).BM.Rotation
                        ' Steel with custom lengths: rotation 90 gives Lx = LuH and Ly = LuV,
                        ' while rotation 0 and any other value give Lx = LuV and Ly = LuH. Timber
                        ' always uses Lx = LuV. Lb is the shorter of the two in every case.
                        If MyS.UseCustomUnbraced Then
                            If MySTRS(MyS0).BM.Rotation = 0 Then
                                Ahere.Lx = MyS.LuV
                                Ahere.Ly = MyS.LuH
                                Ahere.Lb = min(MyS.LuV, MyS.LuH)
                            ElseIf MySTRS(MyS0).BM.Rotation = 90 Then
                                Ahere.Lx = MyS.LuH
                                Ahere.Ly = MyS.LuV
                                Ahere.Lb = min(MyS.LuV, MyS.LuH)
                            Else
                                Ahere.Lx = MyS.LuV
                                Ahere.Ly = MyS.LuH
                                Ahere.Lb = min(MyS.LuV, MyS.LuH)
                            End If
                        End If
                    Case 2
                        If MyS.UseCustomUnbraced Then
                            Ahere.Lx = MyS.LuV
                            Ahere.Ly = MyS.LuH
                            Ahere.Lb = min(MyS.LuV, MyS.LuH)
                        End If
                End Select

                'Add settlement moment to the support
                Dim MyS0true As Double
                Dim MyMoment As Double
                ' When secondary P-y effects are included, the centre settlement of the steel or
                ' timber section times ConvDX times the axial load gives moment Mx. Example:
                ' settlement 0.5, ConvDX 0.01 and P = −200 give |−1| = 1.
                If DS(kST).Supports(jST).IncludeSecondaryPY = True Then
                    Select Case DS(kST).Supports(jST).StrutSectionType
                        Case 0
                            MyS0true = StrutCenterSettlement(Ahere.Lx, MySTRS(MyS.Index), ResHere, P3.GeneralInfo)
                        Case 2
                            MyS0true = StrutCenterSettlementTimber(Ahere.Lx, P3.TimberStrutSections(MyS.Index), ResHere, P3.GeneralInfo, P3.Timber)

                    End Select
                    MyMoment = Math.Abs(MyS0true * P3.GeneralInfo.ConvDX * Qhere.P)
                    Qhere.Mx = MyMoment
                End If

                Dim xmlHere As New MyXML_Result
                Dim FS_ACC2 As Double = 1
                Ahere.Overstress = 1
                ' When the stage uses a soil code or several codes, the temporary user code
                ' supplies F_LV as FS_ACC2 and sets the check's overstress. Otherwise both stay 1.
                ' FS_ACC2 then feeds the accidental load, the timber optimization and the ultimate
                ' recheck.
                If DS(kST).Staging(0).S(iST).SoilCode_Use Or DS(kST).Staging(0).S(iST).UseMultipleCodes Then
                    Dim TempUserCode As New General_SoilCode
                    Reset_SoilCode(TempUserCode)
                    DS(kST).Return_TempUserCode(iST, DS(kST).Staging(0).S(iST).SoilCode_Index, TempUserCode)
                    FS_ACC2 = TempUserCode.S(0).F_LV
                    DS(kST).SetBeamCheckOverstress(TempUserCode.S(0), Ahere)
                End If
                Add_AccidentalLoadFromSupport(Qhere, Ahere, DS(kST).Supports(jST), iST, xmlHere, FS_ACC2, P3.GeneralInfo)

                ACCString = "Optimize strut at El. " & Math.Round(MyS.Z, 3) & P3.GeneralInfo.UnitL
                Dim MyOptSupIndex As Integer = -1
                Select Case MyS.StrutSectionType
                    Case 0
                        Dim MyBeam As New SteelBeam
                        Pass_Strut_To_Beam(MySTRS(MyS0), MyBeam)
                        Dim iMAT As Integer
                        iMAT = MySTRS(MyS0).SteelMatIndex
                        Dim FYld As Double
                        ' The steel optimizers run only when MyFXs is nonzero, that is, when some
                        ' active stage had positive Fx. The load is scaled by FS_ACC before
                        ' sizing. The beam optimizer gets Dplus and Dminus; the pipe optimizer
                        ' gets the depth and thickness limits.
                        If MyBeam.Type = 0 And Math.Abs(MyFXs) > 0 Then
                            Qhere.P = Qhere.P * FS_ACC
                            Optimized = Optimize_Steel_Beam(MyBeam, Qhere, Ahere, MyResult, MyC, keepSameDepth, KeepWithinLimits, Dplus, Dminus, MyU,
                                            DS(DS_Index).ProjectInfo, DS(DS_Index).SizeStandard, iMAT, 1.0, 0, ACCString, P3.Steel,
                                            Nothing, P3.DesignSections(0).DEEP_RED.STR_KLR_MAX, AutomaticallySelect)
                            ' On success the new beam is copied back into the shared strut, whose
                            ' name and section become the beam's DES, so every support indexing
                            ' MyS0 sees the new section.
                            If Optimized Then
                                Pass_Beam_To_Strut(MyBeam, MySTRS(MyS0))
                                MySTRS(MyS0).name = MyBeam.DES
                                MySTRS(MyS0).BM.Section = MyBeam.DES
                            End If
                        End If

                        If MyBeam.Type = 1 And Math.Abs(MyFXs) > 0 Then
                            'Beam is a pipe
                            Qhere.P = Qhere.P * FS_ACC
                            Optimized = Optimize_Steel_Pipe(MyBeam, Qhere, Ahere, MyResult, MyC, keepSameDepth, KeepWithinLimits,
                                            Dmax, Dmin, DR, Tmin, Tmax, DT, MyU, DS(DS_Index).ProjectInfo, iMAT, 1.0, 0, ACCString, P3.Steel, P3.DesignSections(0).DEEP_RED.STR_KLR_MAX, AutomaticallySelect)
                            If Optimized Then
                                Pass_Beam_To_Strut(MyBeam, MySTRS(MyS0))
                                MySTRS(MyS0).name = MyBeam.DES
                                MySTRS(MyS0).BM.Section = MyBeam.DES
                            End If
                        End If
                    Case 2
                        Dim MyPC2 As New TimberPileSTRdesign
                        ' Timber sizing chooses among P3.TimberStrutSections and returns an index;
                        ' only a non-negative index counts as success.
                        MyOptSupIndex = MyPC2.Optimize(P3.TimberStrutSections, P3.TimberStrutSections(MyS.Index), Qhere, Ahere, P3.GeneralInfo,
                                                        MOD_TimberDesign.TimberCodes(DS(DS_Index).TimberCodeIndex), FS_ACC2,
                                                        "Timber strut optimization from existing sections",
                                                        True, True, True, P3.Timber)

                        If MyOptSupIndex >= 0 Then Optimized = True
                End Select
                ' Second pass after a successful redesign, over every matching support in every
                ' calculated design section. Steel supports are rechecked for the stages active on
                ' MyS; timber supports are pointed at the new section.
                If Optimized = True Then
                    For i = 0 To DS.GetUpperBound(0)
                        'Loops to all design sections
                        nST = DS(i).GetNumberOfStages
                        If DS(i).IsCalculated = True Then
                            Try
                                j = 0
                                While j <= DS(i).Supports.Count - 1
                                    If DS(i).Supports(j).Type = MyS.Type And DS(i).Supports(j).Index = MyS.Index Then
                                        Select Case DS(i).Supports(j).StrutSectionType
                                            Case 0
                                                For MyI = 0 To nST
                                                    Try
                                                        'To avoid error when isactive=false
                                                        If MyS.IsActive(MyI) Then
                                                            ' The ultimate check uses FS_ACC2. A separate
                                                            ' allowable check with factor 1.0 runs only when
                                                            ' DS_Index's ultimate and allowable steel codes
                                                            ' differ; otherwise Pall takes the ultimate Pa.
                                                            Check_Steel_Strut(MyI, Ahere, Qhere, DS(i).Supports(j),
                                                                                  MySTRS(DS(i).Supports(j).Index),
                                                                                  SteelCodes(DS(i).MySupportSteelCodeULT), True, True,
                                                                                  MyString, MyU, j, DS(i).ProjectInfo, False,
                                                                                  DS(i), DS(i).Supports(j).MyXML(MyI), DS(i).Supports(j).IncludeSecondaryPY,
                                                                                  FS_ACC2)

                                                            DS(i).Supports(j).ResultsExist(MyI) = True
                                                            DS(i).Supports(j).Pult(MyI) = Ahere.Pa
                                                            DS(i).Supports(j).PultSTR(MyI) = Ahere.Pa
                                                            If DS(DS_Index).MySupportSteelCodeULT <> DS(DS_Index).MySupportSteelCodeALL Then
                                                                Check_Steel_Strut(MyI, Ahere, Qhere, DS(i).Supports(j),
                                                                                      MySTRS(DS(i).Supports(j).Index),
                                                                                      SteelCodes(DS(i).MySupportSteelCodeALL), True, True,
                                                                                      MyString, MyU, j, DS(i).ProjectInfo, True,
                                                                                      DS(i), DS(i).Supports(j).MyXML(MyI), DS(i).Supports(j).IncludeSecondaryPY,
                                                                                      1.0)
                                                                DS(i).Supports(j).ResultsExist(MyI) = True
                                                            End If
                                                            DS(i).Supports(j).Pall(MyI) = Ahere.Pa
                                                            DS(i).Supports(j).PallSTR(MyI) = Ahere.Pa
                                                            DS(i).Supports(j).StressCheck(MyI) = Math.Round(Ahere.StressCheck, 3)
                                                        End If

                                                    Catch ex As Exception
                                                    End Try
                                                Next

                                            Case 2
                                                ' Timber supports are not rechecked here; their
                                                ' Index moves to the section that Optimize chose.
                                                DS(i).Supports(j).Index = MyOptSupIndex
                                        End Select
                                    End If
                                    j = j + 1
                                End While
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
        ' Exceptions in either pass are swallowed. False can therefore also mean a failure before
        ' or during sizing, and True a redesign whose recheck stopped partway.
        Return Optimized
    End Function


End Module
