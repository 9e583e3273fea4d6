' Computes the shear-design quantities of a reinforced concrete member and writes each step in two
' forms: as text appended to the ByRef TempS string and, mostly only when Version_Show_Equations
' is set, as formula rows in MyXML. The parameters form a chain. CRd,c, k, ρl and σcp feed VRd,c1,
' Vmin feeds VRd,c2, and the larger of the two becomes VRd,c. Is_Shear_reinf_needed then compares
' that capacity with a design shear from Return_VE1 or Return_VE2, while z, ν1, VRd,max and Asw
' support the check with stirrups. Circle_Reinforced sections replace bw·d by r·r·π, taking r =
' H/2. Unit handling scales values by the ratio of UnitConvert entry UnitSystem-1 to entry 1 and
' by MyI conversion factors.
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

#Region "MEMBER FUNCTIONS SHEAR"

        ''' <summary>
        ''' Returns 0.18/γc and appends the step to TempS; MyI is unused. For example, gc = 1.5
        ''' gives 0.12, and gc = 0 gives infinity rather than an error because the division is in
        ''' Double.
        ''' </summary>
        Public Function Return_CRDC(ByRef gc As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim CRDC As Double

            CRDC = 0.18 / gc
            TempS = TempS & "CRd,c = 0.18 γc = " & CRDC & vbCrLf
            If Version_Show_Equations = True Then
                ' The XML row shows the value rounded to 3 decimals, but the full-precision CRDC
                ' is what gets returned.
                MyXML.Add_TwoParameterFraction("C", "Rd,c", "0.18", "", GREEK_GAMMA, "c", Math.Round(CRDC, 3), " ")
            End If

            Return CRDC

        End Function

        ''' <summary>
        ''' Same as Return_CRDC but with 0.15 in the numerator, so gc = 1.5 gives 0.1; this is the
        ''' variant the name ties to footings.
        ''' </summary>
        Public Function Return_CRDC_footings(ByRef gc As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim CRDC As Double

            CRDC = 0.15 / gc
            TempS = TempS & "CRd,c = 0.15 γc = " & CRDC & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.Add_TwoParameterFraction("C", "Rd,c", "0.15", "", GREEK_GAMMA, "c", Math.Round(CRDC, 3), " ")
            End If

            Return CRDC

        End Function

        Public Function Return_k_shear_beams(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            ' The depth comes from Return_D and is rescaled so that the constant 200 in the
            ' formula applies. The XML row labels this depth d(mm).
            Dim dd As Double = Return_D(MyCE)
            dd *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(1).D
            ' The unit ratio and this factor of 10 together bring the depth to the scale the 200
            ' expects. For example, a scaled dd of 400 gives k = 1 + √0.5 ≈ 1.707.
            dd *= 10
            Dim k As Double = 1 + Math.Sqrt(200 / dd)
            ' The cap binds whenever dd ≤ 200. For example, dd = 50 would give 3 but returns 2.
            k = Math.Min(k, 2) '<2.0
            TempS = TempS & "k=1+√(200/d) = " & Math.Round(k, 3) & " " & MyI.UnitMM & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='k = 1 + '/></c><f v='1'><n><x v='200'/></n><d><x v='d(mm)'/></d></f><c><x v=' = " & Math.Round(k, 3) & "'/></c></row>")
            End If

            Return k

        End Function

        Public Function return_SCP(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef N As Double) As Double

            ' dd is used only on the rectangular branch; circular sections use only the radius.
            Dim dd As Double = Return_D(MyCE)
            Dim TW As Double
            ' For circles TW holds the radius H/2, so the area below is πr²; other section types
            ' use the web width Tw.
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then TW = MyCE.H / 2 Else TW = MyCE.Tw

            Dim SCP As Double
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then
                ' σcp is the axial force divided by ConvE, over the gross area scaled by ConvAE. N
                ' arrives as a magnitude from Return_AxialLoad_N, so σcp is never negative there.
                SCP = N / MyI.ConvE / (TW * TW * Math.PI * MyI.ConvAE)  'us
                TempS = TempS & "Scp = N/Ac = N/(r*r*π)= " & Math.Round(SCP, 3) & " " & MyI.UnitE & vbCrLf
                If Version_Show_Equations = True Then
                    Dim mys As String = "<row><c><x v='S'/><s v='cp'/><x v=' = '/></c><f v='0'><n><x v='N'/></n><d><x v='A'/><s v='c'/></d></f>"
                    mys = mys & "<c><x v=' = '/></c><f v='0'><n><x v='N'/></n><d><x v='r · r · π'/></d></f><c><x v=' = " & Math.Round(SCP, 3) & MyI.UnitE & "'/></c></row>"
                    MyXML.MyRow.Add(mys)
                End If
            Else
                ' Rectangular case: the area is bw·d rather than the full gross section. For
                ' example, with both conversion factors equal to 1, N = 100, bw = 0.3 and d = 0.5
                ' give σcp ≈ 666.667.
                SCP = N / MyI.ConvE / (TW * dd * MyI.ConvAE)  'us
                TempS = TempS & "Scp = N/Ac = N/(bw*d)= " & Math.Round(SCP, 3) & " " & MyI.UnitE & vbCrLf
                If Version_Show_Equations = True Then
                    Dim mys As String = "<row><c><x v='S'/><s v='cp'/><x v=' = '/></c><f v='0'><n><x v='N'/></n><d><x v='A'/><s v='c'/></d></f>"
                    mys = mys & "<c><x v=' = '/></c><f v='0'><n><x v='N'/></n><d><x v='b'/><s v='w'/><x v=' · d'/></d></f><c><x v=' = " & Math.Round(SCP, 3) & MyI.UnitE & "'/></c></row>"
                    MyXML.MyRow.Add(mys)
                End If
            End If
            Return SCP

        End Function

        ''' <summary>
        ''' Returns the area of the first top or bottom bar layer as bar count times single-bar
        ''' area; only layer index 0 is read, so further layers do not add to the result.
        ''' </summary>
        Public Function Return_As_placed(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef ReturnTOP As Boolean) As Double

            Dim NetL As Integer
            Dim NetLR As Double

            Select Case ReturnTOP
                Case True
                    NetL = MyCE.RStop(0).N
                    NetLR = MyCE.RStop(0).R.Ast
                Case False
                    NetL = MyCE.RSbot(0).N
                    NetLR = MyCE.RSbot(0).R.Ast
            End Select

            ' Example: 4 bars of area 3.14 return 12.56. An empty layer list would throw on index
            ' 0 before reaching this line.
            Return NetL * NetLR

        End Function

        ''' <summary>
        ''' Computes the longitudinal ratio ρl from the first layer of the chosen face, capped at
        ''' 0.02, for use in Return_VRD1.
        ''' </summary>
        Public Function Return_pl(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double

            '6.2.2 re Mode Code Concrete Stuctures Volume One, pg 131
            Dim W As Double = Return_D(MyCE)
            Dim TW As Double
            ' As in return_SCP, circles use the radius H/2 as TW so that the denominator becomes
            ' r·r·π.
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then TW = MyCE.H / 2 Else TW = MyCE.Tw
            Dim AsTop As Double = Return_As_placed(MyCE, IsTopReinforcement)  'area of the reinforcement extending a distance ≥ d+lbd beyond the section considered (see Figure 6.3).
            Dim pl As Double
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then
                pl = AsTop / (TW * TW * Math.PI) 'US UNITS
                ' The cap is applied before logging, so the report shows the capped ratio rather
                ' than the raw one.
                pl = Math.Min(pl, 0.02)
                TempS = TempS & "Pl = Asl/(r*r*π)= " & Math.Round(pl, 3) & vbCrLf
                If Version_Show_Equations = True Then
                    Dim myt As String = "<row><c><x v='P'/><s v='l'/><x v=' = '/></c><f v='0'><n><x v='Asl'/></n><d><x v='r · r · π'/></d></f><c><x v=' = " & Math.Round(pl, 3) & "'/></c></row>"
                    MyXML.MyRow.Add(myt)
                End If
            Else
                ' Example: As = 1.2, bw = 10 and d = 20 give 0.006, which stays below the 0.02
                ' cap.
                pl = AsTop / (TW * W) 'US UNITS
                pl = Math.Min(pl, 0.02)
                TempS = TempS & "Pl = Asl/(bw*d)= " & Math.Round(pl, 3) & vbCrLf
                If Version_Show_Equations = True Then
                    Dim myt As String = "<row><c><x v='P'/><s v='l'/><x v=' = '/></c><f v='0'><n><x v='Asl'/></n><d><x v='b'/><s v='w'/><x v=' · d'/></d></f><c><x v=' = " & Math.Round(pl, 3) & "'/></c></row>"
                    MyXML.MyRow.Add(myt)
                End If
            End If
            Return pl

        End Function

        ''' <summary>
        ''' Gives the axial force magnitude for a member. Beams always read Load_Max(0). Columns
        ''' read Load_Max(0) or Load_Max(1) depending on Section_Index, and any other index or
        ''' element type leaves 0.
        ''' </summary>
        Public Function Return_AxialLoad_N(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_Index As Integer) As Double

            Dim tempN As Double
            Select Case MyCE.Type
                Case Concrete_Element_Type.BEAM
                    tempN = Math.Abs(MyCE.Load_Max(0).N)
                Case Concrete_Element_Type.COLUMN
                    If Section_Index = 0 Then
                        tempN = Math.Abs(MyCE.Load_Max(0).N)
                    ElseIf Section_Index = 1 Then
                        tempN = Math.Abs(MyCE.Load_Max(1).N)
                    End If
            End Select
            Return tempN

        End Function

        ''' <summary>
        ''' Computes the shear resistance without stirrups from the CRd,c, k, ρl and σcp values
        ''' produced above. For circles, Bw is expected to be the radius, because it is squared and
        ''' multiplied by π.
        ''' </summary>
        Public Function Return_VRD1(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef CRDC As Double, ByRef k As Double, ByRef pl As Double, ByRef SCP As Double, ByRef D As Double, ByVal Bw As Double, ByRef fck As Double, ByRef k1 As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim fckU As Double
            ' fckU converts fck into the unit the constants are written for. The cube root is
            ' taken in that unit and the result is divided by fckU to return to the project's
            ' stress unit.
            fckU = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Dim fckUl As Double = fck * fckU
            Dim VRD1 As Double
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then
                ' Only the concrete term is divided back by fckU; k1·σcp is added in project
                ' units, and ConvFY then scales the stress into the force unit.
                VRD1 = (CRDC * k * System.Math.Pow(100 * pl * fckUl, (1 / 3)) / fckU + k1 * SCP) * MyI.ConvFY * Bw * Bw * Math.PI
                TempS = TempS & "VRd,c1 = [CRd,ck(100ρl fck)^(1/3) + k1σcp] r r π = " & Math.Round(VRD1, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations = True Then
                    Dim mys As String = "<row><c><x v='V'/><s v='Rd,c1'/><x v=' = [ Crd, ck (100 · ρl · fck.MPa)'/><e v='1/3'/><x v=' + k1σcp ] · r " & _
                        " · r · π = " & Math.Round(VRD1, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(mys)
                End If
            Else
                ' Example with fckU = 1 and ConvFY = 1: CRd,c = 0.12, k = 1.707, ρl = 0.006 and
                ' fck = 30 give 0.12·1.707·(18)^(1/3) ≈ 0.537. With k1·σcp = 0 this is then
                ' multiplied by bw·d.
                VRD1 = (CRDC * k * System.Math.Pow(100 * pl * fckUl, (1 / 3)) / fckU + k1 * SCP) * MyI.ConvFY * Bw * D
                TempS = TempS & "VRd,c1 = [CRd,ck(100ρl fck)^(1/3) + k1σcp] bw d = " & Math.Round(VRD1, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations = True Then
                    Dim mys As String = "<row><c><x v='V'/><s v='Rd,c1'/><x v=' = [ Crd, ck (100 · ρl · fck.MPa)'/><e v='1/3'/><x v=' + k1σcp ] · bw " & _
                        " · d = " & Math.Round(VRD1, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(mys)
                End If
            End If

            Return VRD1

        End Function

        ''' <summary>
        ''' Computes the lower-bound shear stress from k and fck. The value is returned in project
        ''' stress units even though the formula is evaluated in the unit fckU converts to.
        ''' </summary>
        Public Function Return_Vmin(ByRef k As Double, ByRef fck As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim fckU As Double, Vmin As Double
            fckU = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Dim fckUl As Double = fck * fckU
            ' Example in the converted unit: k = 2 and fck = 25 give 0.035·2.828·5 ≈ 0.495.
            Vmin = 0.035 * System.Math.Pow(k, 1.5) * System.Math.Pow(fckUl, 0.5)
            ' This is the inverse of the fckU ratio, so Vmin returns to the project's stress unit.
            Vmin *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc 'convert to US UNITS
            TempS = TempS & "Vmin = 0.035 * k ^ (1.5) * fck ^ 0.5 = " & Math.Round(Vmin, 3) & " " & MyI.UnitFy & vbCrLf
            If Version_Show_Equations = True Then
                Dim mys As String = "<row><c><x v='V'/><s v='min'/><x v=' = 0.035 · k'/><e v='1.5'/><x v=' · fck(MPa)'/><e v='0.5'/><x v=' = " & Math.Round(Vmin, 3) & MyI.UnitFy & "'/></c></row>"
                MyXML.MyRow.Add(mys)
            End If
            Return Vmin

        End Function

        Public Function Return_VRD2(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef k As Double, ByRef fck As Double, ByRef SCP As Double, ByRef d As Double, ByRef bw As Double, ByRef k1 As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            ' Vmin is computed here rather than passed in, so calling this function also writes
            ' the Vmin step to TempS and the XML before the VRD2 step.
            Dim Vmin As Double = Return_Vmin(k, fck, TempS, MyI, MyXML)
            Dim VRD2 As Double
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then
                ' Circle branch: bw is squared and multiplied by π, so callers pass the radius
                ' here as in Return_VRD1, and d is ignored.
                VRD2 = (Vmin + k1 * SCP) * bw * bw * Math.PI * MyI.ConvFY
                TempS = TempS & "VRD2 = (Vmin + k1 * Scp) * r * r * π = " & Math.Round(VRD2, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations = True Then
                    Dim mys As String = "<row><c><x v='V'/><s v='RD2'/><x v=' = (V'/><s v='min'/><x v=' + k'/><s v='1'/><x v=' · S'/><s v='cp'/><x v=') · r · r · π = " & Math.Round(VRD2, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(mys)
                End If
            Else
                VRD2 = (Vmin + k1 * SCP) * bw * d * MyI.ConvFY
                TempS = TempS & "VRD2 = (Vmin + k1 * Scp) * bw * d = " & Math.Round(VRD2, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations = True Then
                    Dim mys As String = "<row><c><x v='V'/><s v='RD2'/><x v=' = (V'/><s v='min'/><x v=' + k'/><s v='1'/><x v=' · S'/><s v='cp'/><x v=') · b'/><s v='w'/><x v=' · d = " & Math.Round(VRD2, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(mys)
                End If
            End If
            Return VRD2

        End Function

        ''' <summary>
        ''' The design shear capacity without stirrups is the larger of the two resistances. For
        ''' example, VRD1 = 80 and VRD2 = 95 give 95.
        ''' </summary>
        Public Function Return_VRDC(ByRef VRD1 As Double, ByRef VRD2 As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim RDC As Double = Math.Max(VRD1, VRD2)
            TempS = TempS & "Design value of shear strength without transverse reinforcement:" & vbCrLf
            TempS = TempS & "VRDC = Max(VRD1, VRD2) = " & Math.Round(RDC, 3) & " " & MyI.UnitF & vbCrLf
            If Version_Show_Equations = True Then
                ' The caption row and the value row are both added only when equations are shown,
                ' while TempS always receives both lines.
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6126) & "'/></c></row>")
                Dim mys As String = "<row><c><x v='V'/><s v='RDC'/><x v=' = Max(VRD1, VRD2) = " & Math.Round(RDC, 3) & " KN'/></c></row>"
                MyXML.MyRow.Add(mys)
            End If
            Return RDC

        End Function

        ''' <summary>
        ''' Returns a design shear for an element. Beams read Vyy of Load_Min at the section index,
        ''' with sign kept, for indices 0 to 2; other indices leave 0. Columns ignore Section_index
        ''' and always use Load_Max(1).
        ''' </summary>
        Public Function Return_VE2(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer) As Double

            Dim VE As Double

            Select Case MyCE.Type
                Case Concrete_Element_Type.BEAM
                    Select Case Section_index
                        Case 0
                            VE = MyCE.Load_Min(0).Vyy
                        Case 1
                            VE = MyCE.Load_Min(1).Vyy
                        Case 2
                            VE = MyCE.Load_Min(2).Vyy
                    End Select
                Case Concrete_Element_Type.COLUMN
                    ' For non-circular columns the design value is the larger component magnitude.
                    ' For example, Vxx = 3 and Vyy = -4 give 4.
                    VE = Math.Max(Math.Abs(MyCE.Load_Max(1).Vxx), Math.Abs(MyCE.Load_Max(1).Vyy))
                    If MyCE.Sections(0).Type = Structural_Sections_Type.Circle_Reinforced Then
                        ' Circular columns replace that value with the vector resultant, so the
                        ' same 3 and -4 give 5, since a round section has no preferred axis.
                        VE = Math.Sqrt(System.Math.Pow(MyCE.Load_Max(1).Vxx, 2) + System.Math.Pow(MyCE.Load_Max(1).Vyy, 2))
                    End If
            End Select
            Return VE

        End Function

        ''' <summary>
        ''' Like Return_VE2, but beams take the magnitude of Load_Max Vyy and only at sections 0 and
        ''' 2, so any other index gives 0.
        ''' </summary>
        Public Function Return_VE1(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer) As Double

            Dim VE As Double

            Select Case MyCE.Type
                Case Concrete_Element_Type.BEAM
                    Select Case Section_index
                        Case 0
                            VE = Math.Abs(MyCE.Load_Max(0).Vyy)
                        Case 2
                            VE = Math.Abs(MyCE.Load_Max(2).Vyy)
                    End Select
                Case Concrete_Element_Type.COLUMN
                    ' This is the larger of the component magnitudes.
                    VE = Math.Max(Math.Abs(MyCE.Load_Max(1).Vxx), Math.Abs(MyCE.Load_Max(1).Vyy))
            End Select
            Return VE

        End Function

        ''' <summary>
        ''' Sets myVal to True exactly when |Vdeveloped| &gt; Vcapacity; the two branches differ
        ''' only in the text they report. With Is_Req set, the XML rows are written even when
        ''' Version_Show_Equations is off.
        ''' </summary>
        Public Sub Is_Shear_reinf_needed(ByRef Vdeveloped As Double, ByRef Vcapacity As Double, ByRef TempS As String, ByRef myVal As Boolean, ByRef Is_Req As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result)

            ' Only the sign of Vdeveloped is dropped; Vcapacity is compared as given. For example,
            ' -120 against 100 sets myVal to True.
            If Is_Req = True Then
                If Math.Abs(Vdeveloped) > Vcapacity Then
                    myVal = True
                    TempS = TempS & "Shear reinforcement is needed" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6127) & "'/></c></row>")
                Else
                    myVal = False
                    TempS = TempS & "Shear reinforcement is not needed" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6128) & "'/></c></row>")
                    ' When the capacity suffices, the report still states that minimum shear
                    ' reinforcement will be placed.
                    TempS = TempS & "The minimum shear reinforcement will be placed" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6129) & "'/></c></row>")
                End If
            Else
                If Math.Abs(Vdeveloped) > Vcapacity Then
                    myVal = True
                    TempS = TempS & "Check satisfied" & vbCrLf
                    If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6130) & "'/></c></row>")
                Else
                    myVal = False
                    TempS = TempS & "Check not satisfied" & vbCrLf
                    If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6131) & "'/></c></row>")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Element overload: resolves d for the given section index through Return_D(MyCE,
        ''' Section_index), then applies the same z = 0.9d as the section overload below.
        ''' </summary>
        Public Function Return_Z(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim myD As Double = Return_D(MyCE, Section_index)
            ' Example: d = 0.5 gives z = 0.45.
            Dim Z As Double = 0.9 * myD
            TempS = TempS & "Lever arm of internal forces:" & vbCrLf
            TempS = TempS & "z = 0.9 * d = " & Math.Round(Z, 3) & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6132) & "'/></c></row>")
                ' The XML row always prints the unit m, whereas the TempS line uses MyI.UnitD.
                MyXML.MyRow.Add("<row><c><x v='z = 0.9 · d = " & Math.Round(Z, 3) & " m'/></c></row>")
            End If
            Return Z

        End Function

        ''' <summary>
        ''' Section overload with the same output as the element version; it reads d from
        ''' Return_D(MyCE) without a section index.
        ''' </summary>
        Public Function Return_Z(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim myD As Double = Return_D(MyCE)
            Dim Z As Double = 0.9 * myD
            TempS = TempS & "Lever arm of internal forces:" & vbCrLf
            TempS = TempS & "z = 0.9 * d = " & Math.Round(Z, 3) & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6132) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='z = 0.9 · d = " & Math.Round(Z, 3) & " m'/></c></row>")
            End If
            Return Z

        End Function

        ''' <summary>
        ''' Returns the strength reduction factor ν1, chosen by the concrete code index in CC.
        ''' Unlike the other steps, it writes nothing to TempS, and its XML rows are added
        ''' regardless of Version_Show_Equations.
        ''' </summary>
        Public Function Return_V1(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef CC As MOD_ConcreteCode.ConcreteCode) As Double

            Dim V1 As Double, V2 As Double
            ' FC is fck converted with the same UnitConvert ratio used elsewhere, so the constants
            ' 250, 500 and 200 apply to it.
            Dim FC As Double = MyCE.Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6133) & "'/></c></row>")
            Select Case CC.Index
                Case ConcreteCode_Indexes.RO_CR22 'Romania NP 112-2004
                    ' Example: FC = 30 gives 0.6·(1 - 0.12) = 0.528.
                    V1 = 0.6 * (1 - FC / 250)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.6 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Math.Round(V1, 3) & "'/></c></row>")
                Case ConcreteCode_Indexes.RO_CR6 'Romania CR 0-2012
                    V1 = 0.7 * (1 - FC / 250)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.7 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Math.Round(V1, 3) & "'/></c></row>")
                Case ConcreteCode_Indexes.EC_2 'Euro Code 2 (EN 1992-12004)
                    ' The row is written before the cap, so the report can show V2 above 1 while
                    ' the capped value is the one used.
                    V2 = 1.1 - FC / 500
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='2'/><x v=' = 1.1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='500'/></d></f><c><x v=') = " & Math.Round(V2, 3) & "'/></c></row>")
                    V2 = Math.Min(V2, 1.0)
                    ' Example: FC = 30 gives V2 = 1.04, capped to 1.0, so V1 = 0.75; FC = 80 gives
                    ' V2 = 0.94 and V1 = 0.705.
                    V1 = 0.75 * V2
                    MyXML.Add_TwoParameterMultiply("V", "1", "0.75", "", "V", "2", Math.Round(V1, 3), " (V2 smaller equal than 1)")
                Case ConcreteCode_Indexes.FR_NF_EN_1992_1_1 'French Nrma NF EN 1992-1-1 
                    V1 = 0.7 * (1 - FC / 200)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.7 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='200'/></d></f><c><x v=') = " & Math.Round(V1, 3) & "'/></c></row>")
                Case ConcreteCode_Indexes.SINGAPUR 'singapoure bs8110
                    ' Uses the same expression as RO_CR22. The extra rows only document the
                    ' stirrup angle assumption and do not change V1.
                    V1 = 0.6 * (1 - FC / 250)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.6 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Math.Round(V1, 3) & "'/></c></row>")
                    MyXML.Add_SimpleText("Alpha is 90 degrees for normal stirrups in program")
                    MyXML.Add_TwoParameterMultiply("v", "1", "v", "1", "(1-0.5cos(a))", "", Math.Round(V1, 3), " per singapore code")
                Case Else
                    ' Default rule: FC = 30 gives a flat 0.6, while FC = 80 gives 0.6·(1 - 0.32) =
                    ' 0.408.
                    If FC <= 60 Then
                        V1 = 0.6
                        MyXML.Add_SimpleEqual("V", "1", Math.Round(V1, 3), " since fck smaller or equal to 60 MPa")
                    Else
                        V1 = 0.6 * (1 - FC / 250)
                        MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.6 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Math.Round(V1, 3) & "'/></c></row>")
                    End If
            End Select
            Return V1

        End Function

        ''' <summary>
        ''' Computes the crushing limit of the concrete struts from the angles stored on the
        ''' section, in degrees. Vertical stirrups (Alpha = 90) use the simpler expression, and any
        ''' other angle uses the general one.
        ''' </summary>
        Public Function Return_VRDmax(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef bw As Double, ByRef z As Double, ByRef Fcd As Double, ByRef V1 As Double, ByRef acw As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim theta As Double = MyCE.Theta
            Dim alpha As Double = MyCE.Alpha
            ' Math.Tan works in radians, so both angles are converted first. A theta of 0 or 90
            ' would make the cotangent or tangent infinite.
            Dim radTheta As Double = theta * Math.PI / 180
            Dim radAlpha As Double = alpha * Math.PI / 180
            Dim VRdmax As Double
            If MyCE.Alpha = 90 Then
                ' Example: θ = 45 makes cotθ + tanθ = 2, so the result is half of
                ' acw·bw·z·ν1·fcd·ConvFY.
                VRdmax = acw * bw * z * V1 * Fcd * MyI.ConvFY / (1 / Math.Tan(radTheta) + Math.Tan(radTheta))
                TempS = TempS & "VRd,max =acw*bw*z*ν1*fcd/(cotθ+tanθ)=" & Math.Round(VRdmax, 3) & " " & MyI.UnitF & vbCrLf
            Else
                ' With α = 90 this expression equals the one above, since cotα = 0 and 1 + cot²θ =
                ' (cotθ + tanθ)·cotθ. Example: θ = α = 45 gives (1 + 1)/(1 + 1) = 1.
                VRdmax = acw * bw * z * V1 * Fcd * MyI.ConvFY * ((1 / Math.Tan(radTheta) + 1 / Math.Tan(radAlpha)) / (1 + 1 / (Math.Tan(radTheta) ^ 2)))
                TempS = TempS & "VRd,max =acw*bw*z*ν1*fcd(cotθ+cotα)/(1+(cotθ)^2)=" & Math.Round(VRdmax, 3) & " " & MyI.UnitF & vbCrLf
            End If
            Dim VrdmaxR As Double = Math.Round(VRdmax, 3)
            If Version_Show_Equations = True Then
                Dim mys As String
                If MyCE.Alpha = 90 Then
                    mys = "<row><c><x v='V'/><s v='Rd,max'/><x v=' = a'/><s v='cw'/><x v=' · b'/><s v='w'/><x v=' · z · v'/><s v='1'/><x v=' · f'/><s v='cd'/></c>"
                    mys = mys & "<f v='0'><n><x v='1'/></n><d><x v='cotθ+tanθ'/></d></f>"
                    mys = mys & "<c><x v=' = " & VrdmaxR & " KN'/></c></row>"
                Else
                    mys = "<row><c><x v='V'/><s v='Rd,max'/><x v=' = a'/><s v='cw'/><x v=' · b'/><s v='w'/><x v=' · z · v'/><s v='1'/><x v=' · f'/><s v='cd'/></c>"
                    mys = mys & "<f v='0'><n><x v='cotθ + cotα'/></n><d><x v='1 + cotθ'/><e v='2'/></d></f>"
                    mys = mys & "<c><x v=' = " & VrdmaxR & " KN'/></c></row>"
                End If
                MyXML.MyRow.Add(mys)
                ' The angles are logged to 2 decimals after the formula row, only in the XML
                ' output.
                MyXML.Add_SimpleEqual(GREEK_ALPHA, "", Math.Round(alpha, 2), " deg")
                MyXML.Add_SimpleEqual(GREEK_THETA, "", Math.Round(theta, 2), " deg")
            End If
            Return VRdmax

        End Function

        ''' <summary>
        ''' Returns the total stirrup area in one cross-section as the number of legs times the area
        ''' of one stirrup bar. For example, 4 legs of 0.5 give 2.0.
        ''' </summary>
        Public Function Return_Asw(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim N As Integer = MyCE.N_stirrup_legs
            Dim A As Double = MyCE.Rv.Ast
            ' Circular sections ignore N_stirrup_legs and always count 2 legs, since a hoop
            ' crosses the section twice.
            If MyCE.Type = Structural_Sections_Type.Circle_Reinforced Then N = 2
            Dim Asw As Double = N * A
            TempS = TempS & "Area of stirrup " & MyCE.Rv.Name & vbCrLf
            TempS = TempS & "Asw= " & Math.Round(Asw, 3) & " " & MyI.UnitA & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6134) & MyCE.Rv.Name & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='SW'/><x v=' = " & Math.Round(Asw, 3) & " " & MyI.UnitA & "'/></c></row>")
            End If
            Return Asw

        End Function

#End Region

    End Class

End Module
