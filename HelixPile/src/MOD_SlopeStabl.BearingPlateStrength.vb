' Gives the BearingPlate class its persistence, default size catalogs and strength checks. Plates
' are loaded from XML nodes through ReadXML or from a delimited text record through FromString,
' which must read fields in the same order and under the same version limits that ToString writes.
' SetDefault and SetDefaultUSplates fill plate lists with sizes given in one unit system and
' rescale them through UnitConvert or ModifyUnits. The strength side computes plate bending
' capacity from the section modulus, the moment from a uniform reaction, and concrete punching
' capacity. The EC7 punching branch chains Return_T_RD, Return_Slab_Pl, Return_K and
' Calculate_VRD1 through Calculate_Slab_VRD1, and each calculation writes its steps as text into a
' ByRef echo string.
Imports HelixPile.ModMain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Materials
Partial Module MOD_SlopeStabl


    Partial Public Class BearingPlate

        ''' <summary>
        ''' Each child element sets the field with the same local name; unknown elements are ignored
        ''' and missing ones leave the current value. InnerText is a string, so numeric and Boolean
        ''' fields rely on implicit conversion, and a text that cannot convert throws at the
        ''' assignment.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each wNode As Xml.XmlNode In wn
                Select Case wNode.LocalName

                    Case "Name"
                        Name = wNode.InnerText
                    Case "IsConcrete"
                        IsConcrete = wNode.InnerText
                    Case "t1"
                        t1 = wNode.InnerText
                    Case "B"
                        B = wNode.InnerText
                    Case "Btop"
                        Btop = wNode.InnerText
                    Case "HasOpening"
                        HasOpening = wNode.InnerText
                    Case "Dopen"
                        Dopen = wNode.InnerText
                    Case "SteelMatIndex"
                        SteelMatIndex = wNode.InnerText
                    Case "ConcMatIndex"
                        ConcMatIndex = wNode.InnerText
                    Case "Sxx"
                        Sxx = wNode.InnerText
                    Case "TAG"
                        TAG = wNode.InnerText
                    Case "ShapeType"
                        ShapeType = wNode.InnerText
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Replaces the contents of P with 18 square plates: three widths (outer loop) times six
        ''' thicknesses (inner loop). With MyU = 1 the widths are 8, 10, 12 and the thicknesses run
        ''' from 0.5 to 1.75 in steps of 0.25. Otherwise the widths are 25, 30, 35 and the
        ''' thicknesses run from 1 to 3.5 in steps of 0.5. Me is not used.
        ''' </summary>
        Public Sub SetDefault(ByRef P As List(Of BearingPlate), ByRef MyU As Integer, ByVal OptSetTags As Boolean)
            Dim Imat As Integer
            Dim jt As Integer
            Dim KAT As Integer
            Dim val0 As Double
            Dim vAL1 As Double
            Dim vAL2 As Double
            Dim vALt1 As Double
            Dim vALt2 As Double
            Dim UC As Double
            P.Clear()
            UC = 1.0#
            If MyU = 1 Then
                val0 = 8.0#
                vAL1 = 2.0#
                vAL2 = 1.0#
                vALt1 = 0.5
                vALt2 = 0.25
            Else
                val0 = 25.0#
                vAL1 = 5.0#
                vAL2 = 2.0#
                vALt1 = 1
                vALt2 = 0.5
                ' For unit systems above 2, the second set of base sizes is rescaled by the length
                ' ratio between UnitConvert(1) and the target system's entry.
                If MyU > 2 Then
                    UC = UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx
                    val0 *= UC
                    vAL1 *= UC
                    vAL2 *= UC
                    vALt1 *= UC
                    vALt2 *= UC
                End If
            End If
            ' KAT starts at -1 and is incremented before use, so it equals the index of the plate
            ' just added (Imat * 6 + jt). This holds only because P was cleared above.
            KAT = -1
            Imat = 0
            Do
                jt = 0
                Do
                    KAT += 1
                    ' The Add creates slot KAT, and the next line replaces that placeholder with
                    ' the plate built with OptSetTags, so the list ends with one entry per size.
                    P.Add(New BearingPlate(False))
                    P(KAT) = New BearingPlate(OptSetTags)
                    P(KAT).B = val0 + Imat * vAL1
                    P(KAT).Btop = P(KAT).B
                    P(KAT).ShapeType = 0
                    P(KAT).t1 = vALt1 + jt * vALt2
                    ' The name repeats the width because Btop equals B. For example, width 10 and
                    ' thickness 0.75 give "PL10x10x0.75".
                    P(KAT).Name = "PL" & P(KAT).B & "x" & P(KAT).B & "x" & P(KAT).t1
                    jt += 1
                Loop Until jt > 5
                Imat += 1
            Loop Until Imat > 2
        End Sub


        ''' <summary>
        ''' Scales the four length fields of BP (not Me) by U.Dx, then optionally rounds them to
        ''' U.rDx decimals. Sxx is left unchanged, so it keeps the old units until
        ''' BendingStrengthPlate recomputes it.
        ''' </summary>
        Public Sub ModifyUnits(ByRef BP As BearingPlate, ByRef U As UnitConversion, ByVal DoRound As Boolean)
            BP.t1 *= U.Dx
            BP.B *= U.Dx
            BP.Btop *= U.Dx
            BP.Dopen *= U.Dx
            If DoRound Then
                BP.t1 = Math.Round(BP.t1, U.rDx)
                BP.B = Math.Round(BP.B, U.rDx)
                BP.Btop = Math.Round(BP.Btop, U.rDx)
                BP.Dopen = Math.Round(BP.Dopen, U.rDx)
            End If
        End Sub

        ''' <summary>
        ''' Writes the text record that FromString reads back. The first line is the name. The
        ''' second holds IsConcrete, t1, B, Btop, SteelMatIndex and ConcMatIndex joined by DIVS.
        ''' HasOpening and TAG follow from version 18.16, and ShapeType from 18.17. Any change to
        ''' the field order or version limits must be mirrored in FromString.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim RetStr As String
            ' An empty name is stored as a single space so the first line of the record is not
            ' blank; this changes the Name field itself.
            If Name = "" Then
                Name = " "
            End If
            RetStr += Name & vbNewLine
            RetStr += IsConcrete & DIVS & t1 & DIVS & B & DIVS & Btop & DIVS & SteelMatIndex & DIVS & ConcMatIndex & vbNewLine
            If MyVER >= 18.16 Then
                RetStr += HasOpening & DIVS & TAG & vbNewLine
            End If
            If MyVER >= 18.17 Then
                RetStr += ShapeType & vbNewLine
            End If
            Return RetStr
        End Function
        ''' <summary>
        ''' Reads the record written by ToString, with n acting as a cursor through E that advances
        ''' across calls. The calls without DIVS match exactly the fields that ToString ends with
        ''' vbNewLine.
        ''' </summary>
        Public Sub FromString(ByRef E As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            Name = GetTextToCharNew(E, n)

            IsConcrete = GetTextToCharNew(E, n, DIVS)
            t1 = GetTextToCharNew(E, n, DIVS)
            B = GetTextToCharNew(E, n, DIVS)
            Btop = GetTextToCharNew(E, n, DIVS)
            SteelMatIndex = GetTextToCharNew(E, n, DIVS)

            ConcMatIndex = GetTextToCharNew(E, n)
            If MyVER >= 18.16 Then
                HasOpening = GetTextToCharNew(E, n, DIVS)
                TAG = GetTextToCharNew(E, n)
            Else
                ' Records older than 18.16 carry no tag, so a new one is generated from the next
                ' free plate index in Project3D.
                TAG = cl_HololensExporterDeep.DeepExLinkUtils.GetBearingPlateTag(Project3D.GetNextAvailableBearingPlateIndex())
            End If
            If MyVER >= 18.17 Then
                ShapeType = GetTextToCharNew(E, n)
            Else
                ' Records older than 18.17 default to ShapeType 0.
                ShapeType = 0
            End If

        End Sub


        ''' <summary>
        ''' Returns the punching capacity of the concrete under the plate and writes the steps to
        ''' tempECHO, which is reset here, not appended. The critical perimeter comes back through
        ''' PERcalc and the loaded area on soil through APcalc. dtoBase is the plate-to-edge
        ''' distance dp: it is divided by ConvDX before being added to B and multiplied by ConvLD
        ''' where areas are formed. A ConcCodeIndex of 0 or 1 selects the ACI branch; anything
        ''' higher selects the EC7 branch.
        ''' </summary>
        Public Function PunchingStrengthConcrete(ByRef SL As ConcreteSection, ByRef dtoBase As Double,
        ByRef DS As DesignSection, ByRef PERcalc As Double,
        ByRef APcalc As Double, ByRef tempECHO As String, ByRef tempSpace As String, ByRef Concrete() As StructuralMaterial) As Double

            Dim TT As Double
            Dim t1 As Double
            Dim b1 As Double
            Dim phiVcap As Double
            Dim UNI As Integer
            UNI = DS.ProjectInfo.UnitSystem
            tempECHO = tempSpace & "* Base plate punching capacity calculations" & vbNewLine
            tempECHO &= tempSpace & "* Base width b= " & Math.Round(Me.B, DS.ProjectInfo.RoundDX) & DS.ProjectInfo.UnitD & ", distance from plate to facing edge dp = " & Math.Round((dtoBase / DS.ProjectInfo.ConvDX), DS.ProjectInfo.RoundDX) & DS.ProjectInfo.UnitD & vbNewLine
            If DS.ConcCodeIndex <= 1 Then
                tempECHO &= tempSpace & "* Punching capacity calculations with ACI approach." & vbNewLine
                ' Perimeter of a square of side B + dp. For example, B = 10 and dp = 6 with all
                ' conversion factors 1 give 4 x 16 = 64.
                b1 = (Me.B + dtoBase / DS.ProjectInfo.ConvDX) * 4
                tempECHO &= tempSpace & tempSpace & "Punching perimeter PER= b x dp x 4 = " & Math.Round(b1, DS.ProjectInfo.RoundDX) & DS.ProjectInfo.UnitD & vbNewLine
                PERcalc = b1
                'Bearing area of pressure on soil
                APcalc = Math.Pow(Me.B + dtoBase * DS.ProjectInfo.ConvLD, 2)
                tempECHO &= tempSpace & tempSpace & "Punching bearing area on soil APcalc= (PER  x dp)^2 = " & Math.Round(APcalc, DS.ProjectInfo.RoundA) & DS.ProjectInfo.UnitA & vbNewLine

                ' The shear area is the perimeter times the depth dp: 64 x 6 = 384 in the example.
                t1 = b1 * dtoBase * DS.ProjectInfo.ConvLD
                tempECHO &= tempSpace & tempSpace & "Punching area A1= PER  x dp = " & Math.Round(t1, DS.ProjectInfo.RoundA) & DS.ProjectInfo.UnitA & vbNewLine
                ' Area, strength and force are moved into UnitConvert(0) units for the empirical
                ' formula. When UnitSystem is 1, the index UNI - 1 is 0 and every one of these
                ' ratios is 1.
                t1 = t1 * (UnitConvert(UNI - 1).Dx / UnitConvert(0).Dx) ^ 2
                b1 *= UnitConvert(UNI - 1).Dx / UnitConvert(0).Dx
                TT = Concrete(SL.ConcMatIndex).Fc * UnitConvert(UNI - 1).fc / UnitConvert(0).fc
                ' Fc is scaled by 1000 so the square root is taken of the value the echo calls
                ' psi: 4 becomes 4000, whose root is about 63.2.
                TT *= 1000.0#
                ' In the example, 4 x 63.2 x 384 is about 97,150, and the 0.001 factor gives about
                ' 97.2. The result is then converted back to project force units and multiplied by
                ' the code factor Fv.
                phiVcap = 4 * Math.Sqrt(TT) * t1
                phiVcap *= 0.001
                'change back to kips
                phiVcap *= UnitConvert(0).F / UnitConvert(UNI - 1).F
                phiVcap *= ConcreteCodes(0).Fv
                tempECHO &= tempSpace & tempSpace & "Vcap.punch = phiV x 4 (Fc(in psi))^0.5 x APcalc = " & Math.Round(phiVcap, DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitF & vbNewLine
            Else
                tempECHO &= tempSpace & "* Punching capacity calculations with EC7 approach." & vbNewLine
                ' The constant is 3 x PI, so the perimeter is the plate outline plus quarter
                ' circles of radius 1.5 dp at the corners. For example, B = 10 and dp = 4 give 40
                ' + 37.7 = 77.7.
                b1 = (4.0# * Me.B + 9.42477796076938 * dtoBase / DS.ProjectInfo.ConvDX)
                tempECHO &= tempSpace & tempSpace & "Punching perimeter PER= 4 b + 3 x PI x dp = " & Math.Round(b1, DS.ProjectInfo.RoundDX) & DS.ProjectInfo.UnitD & vbNewLine
                ' The loaded area uses a smaller spread of 0.75 dp: the square, four side strips
                ' 0.75 dp wide, and one full circle of radius 0.75 dp covering the corners.
                APcalc = Math.Pow(Me.B, 2) + 0.75 * dtoBase * DS.ProjectInfo.ConvLD * Me.B * 4.0# + Math.PI * Math.Pow((0.75 * dtoBase * DS.ProjectInfo.ConvLD), 2)
                tempECHO &= tempSpace & tempSpace & "Punching bearing area on soil APcalc=  B^2 + 0.75 x dp x B * 4 + PI(0.75 x dp)^2 = " & Math.Round(APcalc, DS.ProjectInfo.RoundA) & DS.ProjectInfo.UnitA & vbNewLine
                Dim D As Double
                D = dtoBase / DS.ProjectInfo.ConvDX
                PERcalc = b1
                ' IsTop = True makes the reinforcement ratio come from the top bars. D is dp in
                ' the same units as the perimeter b1.
                phiVcap = Calculate_Slab_VRD1(SL, D, b1, DS.ProjectInfo, True, tempECHO, tempSpace)
            End If
            Return phiVcap
        End Function

        ''' <summary>
        ''' Bending capacity of the plate net of its central opening, with PHI taken from the
        ''' allowable or the ultimate steel code chosen on DS. The section modulus is recomputed and
        ''' stored in the Sxx field on each call, overwriting any value read from XML.
        ''' </summary>
        Public Function BendingStrengthPlate(ByRef DS As DesignSection, ByRef UseAllow As Boolean, ByRef tempECHO As String, ByRef Steel() As StructuralMaterial) As Double
            Dim PHI As Double
            Dim MPLATE As Double
            PHI = 1.0#
            If UseAllow Then
                PHI = SteelCodes(DS.MySupportSteelCodeALL).Ra
            Else
                PHI = SteelCodes(DS.MySupportSteelCodeULT).Ra
            End If
            ' For example, B = 10, Dopen = 2 and t1 = 1 give Sxx = 8 x 1 / 6 = 1.333; with Dopen =
            ' 0 the full width counts.
            Sxx = (B - Dopen) * t1 ^ 2 / 6.0#

            tempECHO = vbTab & "* Head plate bending strength calculations, " & "design strength factor for steel PHI= " & Math.Round(PHI, 3) & vbNewLine
            tempECHO &= vbTab & "* Elastic section modulus for plate (Wel.xx) or " & "Sxx = (Bplate-Dopen) x thick^2/6 = " & Math.Round(Sxx, 6) & " " & DS.ProjectInfo.UnitD & "3" & vbNewLine
            ' Ft(0) of the plate's steel is the value shown as Fy in the echo, and the three
            ' factors bring the product into the project's moment units. SteelMatIndex must be a
            ' valid index into Steel.
            MPLATE = PHI * Sxx * Steel(SteelMatIndex).Ft(0) * DS.ProjectInfo.ConvAE * DS.ProjectInfo.ConvE * DS.MyInfo.ConvDX
            tempECHO &= vbTab & "* Head plate bending strength calculations, Mcap.plate = PHI x Sxx.plate x Fy = " & Math.Round(PHI, 3) & " x " & Math.Round(Sxx, 6) & " x " & Math.Round(Steel(SteelMatIndex).Ft(0), 3) & " = " & Math.Round(MPLATE, 4) & vbNewLine
            Return MPLATE
        End Function
        ''' <summary>
        ''' Turns a reaction R into a cantilever moment on the plate, spreading R uniformly over the
        ''' square B x B. With ConvDX = 1, R = 100 and B = 10 give pu = 1, and Dopen = 2 then gives
        ''' 1 x 10 x 8 x 8 / 2 = 320. B = 0 yields Infinity or NaN rather than an exception.
        ''' </summary>
        Public Function PlateBendingFromR(ByRef R As Double, ByRef MyI As ProjectInformation, ByRef tempECHO As String) As Double
            Dim PBU As Double 'uniform cap pressure
            Dim Mbase As Double
            PBU = R / (Me.B * MyI.ConvDX) ^ 2
            Mbase = PBU * (Me.B * MyI.ConvDX) * (Me.B - Me.Dopen) * (Me.B - Me.Dopen) / 2.0#
            ' Two of the three lengths in the moment were used unconverted, so ConvDX squared is
            ' applied here.
            Mbase *= MyI.ConvDX ^ 2
            ' The echo ends without vbNewLine, so the next appended text continues on the same
            ' line.
            tempECHO = vbTab & "* Uniform pressure on head plate pu= R/Bplate^2 = " & Math.Round(R, 3) & "/" & Math.Round(Me.B, 3) & "^2= " & Math.Round(PBU, 4) & vbNewLine
            tempECHO &= vbTab & "* M= pu x Bplate x (Bplate-Dopen)^2/2  = " & Math.Round(PBU, 4) & " x " & Math.Round(Me.B, 3) & " x (" & Math.Round(Me.B, 3) & " - " & Math.Round(Me.Dopen, 3) & ")= " & Math.Round(Mbase, 4)
            Return Mbase
        End Function

        ''' <summary>
        ''' Returns the design shear strength TRD for the concrete strength Fc. Fc is converted into
        ''' UnitConvert(1) stress units, looked up in the table and converted back. Each Case passes
        ''' its bracketing table points to Find_VALinBetweenX: Fc = 22 uses (20, 0.26) and (25,
        ''' 0.3), and values below 12 use (0, 0) and (12, 0.18).
        ''' </summary>
        Public Function Return_T_RD(ByRef Fc As Double, ByRef MyI As ProjectInformation) As Double
            '[N/mm2]
            Dim FcmpaLOCAL As Double
            Dim allInMpa As Double
            FcmpaLOCAL = Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            ' Adjacent ranges share their end points and Select Case takes the first match, so 16
            ' is handled by 12 To 16. Values above 50 match no Case, and the function then returns
            ' 0.
            Select Case FcmpaLOCAL
                Case Is < 12
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 0, 0, 12, 0.18)
                Case 12 To 16
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 12, 0.18, 16, 0.22)
                Case 16 To 20
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 16, 0.22, 20, 0.26)
                Case 20 To 25
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 20, 0.26, 25, 0.3)
                Case 25 To 30
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 25, 0.3, 30, 0.34)
                Case 30 To 35
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 30, 0.34, 35, 0.37)
                Case 35 To 40
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 35, 0.37, 40, 0.41)
                Case 40 To 45
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 40, 0.41, 45, 0.44)
                Case 45 To 50
                    allInMpa = Find_VALinBetweenX(FcmpaLOCAL, 45, 0.44, 50, 0.48)
            End Select
            allInMpa = allInMpa * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            Return allInMpa
        End Function

        ''' <summary>
        ''' The size factor k is 1.6 minus the depth converted to UnitConvert(1) length units and
        ''' divided by 100, with a floor of 1. A converted depth of 30 gives 1.6 - 0.3 = 1.3, while
        ''' 80 gives 0.8, which is raised to 1.
        ''' </summary>
        Public Function Return_K(ByRef d As Double, ByRef MyI As ProjectInformation) As Double
            Dim TT As Double
            Dim alLinmEtER As Double
            alLinmEtER = d * UnitConvert(MyI.UnitSystem - 1).Dx / UnitConvert(1).Dx '[mm]
            alLinmEtER = alLinmEtER / 100 ' turn to m
            TT = 1.6 - alLinmEtER
            If TT < 1 Then
                TT = 1
            End If
            Return TT
        End Function

        ''' <summary>
        ''' Reinforcement ratio. A = 0 gives Infinity or NaN, since Double division does not throw.
        ''' </summary>
        Public Function Return_Pl_X_Y(ByRef Asl As Double, ByRef A As Double) As Double
            Return Asl / A
        End Function

        ''' <summary>
        ''' Geometric mean of the ratios in the two directions; for example, 0.004 and 0.009 give
        ''' 0.006.
        ''' </summary>
        Public Function Return_Pl(ByRef Pl1 As Double, ByRef Pl2 As Double) As Double
            Return Math.Sqrt(Pl1 * Pl2)
        End Function

        ''' <summary>
        ''' First punching resistance: TRD x K x (1.2 + 40 Pl) per unit of shear area, times d x
        ''' Per. TRD = 0.3, K = 1.3 and Pl = 0.005 give 0.3 x 1.3 x 1.4 = 0.546 before d and Per are
        ''' applied. ConvAE x ConvE bring the result to project force units, and the formula text
        ''' goes to tempS for the caller to append.
        ''' </summary>
        Public Function Calculate_VRD1(ByRef TRD As Double, ByRef K As Double, ByRef Pl As Double, ByRef d As Double, ByRef Per As Double, ByRef MyI As ProjectInformation, ByRef tempS As String) As Double
            Dim VRD As Double

            VRD = TRD * K * (1.2 + 40 * Pl) * d * Per
            VRD *= MyI.ConvAE * MyI.ConvE
            tempS = "VRD1 = TRD x K x (1.2 + 40 x Pl) x d x PER = " & Math.Round(VRD, MyI.RoundF) & MyI.UnitF
            Return VRD
        End Function

        ''' <summary>
        ''' The upper limit is taken as 1.6 times VRd1.
        ''' </summary>
        Function Calculate_VRD2(ByRef VRd1 As Double) As Double
            Return 1.6 * VRd1
        End Function

        ''' <summary>
        ''' Adds the shear reinforcement term SAsw x fyd x sin(Angle), spread over the perimeter, to
        ''' VRd1. Angle is in degrees, so 90 gives sin = 1 and the full steel force. Per must be
        ''' non-zero.
        ''' </summary>
        Public Function Calculate_VRD3(ByRef VRd1 As Double, ByRef fyd As Double, ByRef SAsw As Double, ByRef Angle As Double, ByRef Per As Double) As Double
            Dim VRd3 As Double
            Dim AngleRad As Double
            AngleRad = Angle * Math.PI / 180.0#
            VRd3 = VRd1 + SAsw * fyd * Math.Sin(AngleRad) / Per
            Return VRd3
        End Function

        ''' <summary>
        ''' Sums bar area times bar count over the top (IsTop) or bottom reinforcement rows and
        ''' divides by SL.A. Asl1 and Asl2 add the same rows, so Pl1 equals Pl2 and the geometric
        ''' mean returns that same ratio: 4 bars of 0.2 over A = 100 give 0.008. An empty row array
        ''' has upper bound -1, so the loop is skipped and the ratio is 0.
        ''' </summary>
        Public Function Return_Slab_Pl(ByRef SL As ConcreteSection, ByVal IsTop As Boolean) As Double
            Dim Pl1 As Double
            Dim Pl2 As Double
            Dim PlR As Double
            Dim Asl1 As Double
            Dim Asl2 As Double
            Dim i As Integer
            Dim A As Double
            Asl1 = 0.0#
            Asl2 = 0.0#
            A = SL.A
            If IsTop Then
                For i = 0 To SL.RStop.GetUpperBound(0)
                    Asl1 += SL.RStop(i).R.Ast * SL.RStop(i).N
                    Asl2 += SL.RStop(i).R.Ast * SL.RStop(i).N
                Next i
                Pl1 = Return_Pl_X_Y(Asl1, A)
                Pl2 = Return_Pl_X_Y(Asl2, A)
                PlR = Return_Pl(Pl1, Pl2)
            Else
                For i = 0 To SL.RSbot.GetUpperBound(0)
                    Asl1 += SL.RSbot(i).R.Ast * SL.RSbot(i).N
                    Asl2 += SL.RSbot(i).R.Ast * SL.RSbot(i).N
                Next i
                Pl1 = Return_Pl_X_Y(Asl1, A)
                Pl2 = Return_Pl_X_Y(Asl2, A)
                PlR = Return_Pl(Pl1, Pl2)
            End If
            Return PlR
        End Function

        ''' <summary>
        ''' Chains the EC7 helpers: TRD from SL.Fc, the ratio from the chosen reinforcement face,
        ''' the size factor from D, then VRD1 over the perimeter Per. Fc comes from the section, not
        ''' from a material array. The function has no As clause, so the Double is returned as
        ''' Object.
        ''' </summary>
        Function Calculate_Slab_VRD1(ByRef SL As ConcreteSection, ByRef D As Double, ByRef Per As Double, ByRef MyI As ProjectInformation, ByRef IsTop As Boolean, ByRef tempECHO As String, ByRef tempSpace As String)
            Dim VRD1 As Double
            Dim TRD As Double
            Dim K As Double
            Dim PlR As Double
            Dim Fc As Double
            Fc = SL.Fc
            TRD = Return_T_RD(Fc, MyI)
            PlR = Return_Slab_Pl(SL, IsTop)
            K = Return_K(D, MyI)
            tempECHO &= tempSpace & tempSpace & "Fc = " & Math.Round(Fc, MyI.RoundF) & MyI.UnitFy & ", TRD (from tables) = " & Math.Round(TRD, MyI.RoundF + 2) & MyI.UnitFy & ", k= " & Math.Round(K, 4) & vbNewLine
            Dim tempSMore As String
            VRD1 = Calculate_VRD1(TRD, K, PlR, D, Per, MyI, tempSMore)
            tempECHO &= tempSpace & tempSpace & tempSMore & vbNewLine
            Return VRD1
        End Function

        ''' <summary>
        ''' Returns the first plate whose TAG matches TagToMatch ignoring case, or Nothing for an
        ''' empty list or no match. The index version below uses the same matching but returns -1,
        ''' so the two must be changed together.
        ''' </summary>
        Public Shared Function ReturnPlateBasedOnTag(ByRef BP As List(Of BearingPlate), ByVal TagToMatch As String) As BearingPlate
            Dim JI As Integer
            If BP.Count = 0 Then
                Return Nothing
            End If
            For JI = 0 To BP.Count - 1
                If BP(JI).TAG.ToUpper = TagToMatch.ToUpper Then
                    Return BP(JI)
                End If
            Next
            Return Nothing
        End Function
        Public Shared Function ReturnPlateBasedIndexOnTag(ByRef BP As List(Of BearingPlate), ByVal TagToMatch As String) As Integer
            Dim JI As Integer
            If BP.Count = 0 Then
                Return -1
            End If
            For JI = 0 To BP.Count - 1
                If BP(JI).TAG.ToUpper = TagToMatch.ToUpper Then
                    Return JI
                End If
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Appends to B, without clearing it, plates whose sizes are given in unit system 1.
        ''' AddPlateRangeRect adds a first set from thicknesses 0.5 to 1.25 and widths 6 to 16.
        ''' AddPlateRange adds a second set from thicknesses 0.75 to 2 and widths and lengths 18 to
        ''' 48. Building in Ups first means the unit conversion touches only the new plates.
        ''' </summary>
        Public Shared Sub SetDefaultUSplates(ByRef B As List(Of BearingPlate), ByRef MyI As ProjectInformation)
            Dim dtB As List(Of Double) = New List(Of Double)
            Dim dtL As List(Of Double) = New List(Of Double)
            Dim dtt1 As List(Of Double) = New List(Of Double)
            Dim Ups As List(Of BearingPlate) = New List(Of BearingPlate)
            dtt1.Add(0.5)
            dtt1.Add(0.75)
            dtt1.Add(1.0)
            dtt1.Add(1.25)
            dtB.Add(6)
            dtB.Add(8)
            dtB.Add(10)
            dtB.Add(12)
            dtB.Add(14)
            dtB.Add(16)
            AddPlateRangeRect(Ups, dtt1, dtB)
            ' dtt1 and dtB are cleared and refilled so the same lists feed the second range.
            dtt1.Clear()
            dtt1.Add(0.75)
            dtt1.Add(1.0)
            dtt1.Add(1.25)
            dtt1.Add(1.5)
            dtt1.Add(2)
            dtB.Clear()
            dtB.Add(18)
            dtB.Add(24)
            dtB.Add(30)
            dtB.Add(36)
            dtB.Add(42)
            dtB.Add(48)
            dtL.Clear()

            dtL.Add(18)
            dtL.Add(24)
            dtL.Add(30)
            dtL.Add(36)
            dtL.Add(42)
            dtL.Add(48)


            AddPlateRange(Ups, dtt1, dtB, dtL)
            ' For other project unit systems, a converter from system 1 to the project's system is
            ' built, and each new plate's lengths are scaled and rounded through ModifyUnits.
            If MyI.UnitSystem <> 1 Then
                Dim MyU As Integer = 1
                Dim MyUConv As UnitConversion = DetermineUnitConvertor(MyU, MyI.UnitSystem)
                For Each Bp As BearingPlate In Ups
                    Bp.ModifyUnits(Bp, MyUConv, True)
                Next
            End If
            B.AddRange(Ups)
        End Sub

    End Class
End Module
