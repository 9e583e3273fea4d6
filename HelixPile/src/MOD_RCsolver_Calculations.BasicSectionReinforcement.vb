' Computes the normalized quantities and reinforcement limits for reinforced concrete column
' design. These are the normalized axial force v, the normalized moments, a moment reduction
' multiplier, the mechanical reinforcement ratio omega (read from chart bitmaps or passed through
' a dialog), the required, minimum and maximum steel areas, a bar count and the axial resistance.
' Most functions follow one pattern: compute a value from the section dimensions and design
' strengths, append a plain-text line to the ByRef tempS log, and, when an equation flag is set,
' add XML rows built around lstr strings to MyXML.MyRow. The outputs line up as later inputs: v,
' mmy and mmz are what the omega lookups take, omega feeds the required area, and Nrd feeds the
' Ned/Nrd ratio and then the coefficient a. Unit factors from MyI (ConvFY, ConvLD) scale stresses
' and moments, but only some functions apply them.
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

#Region "Basic Section and Reinforcement Calculations "

        ''' <summary>
        ''' Combines two moment components into their resultant magnitude, for example MedX = 3 and
        ''' MedY = 4 give 5. No unit factor is applied, so the result keeps the units of the inputs.
        ''' </summary>
        Public Function Return_Comp_Moment(ByRef MedX As Double, ByRef MedY As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim MEd As Double
            Dim mystr As String

            '1)m =sqrt(Med,y^2 + Med,z^2)
            MEd = Math.Sqrt(MedX ^ 2 + MedY ^ 2)

            ' Reads the global Version_Show_Equations rather than a parameter. The moment is
            ' rounded to 3 decimals only for display, and the unrounded value is returned.
            If Version_Show_Equations Then
                mystr = "<row><c><x v='" & lstr(6333) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
                mystr = "<row><c><x v=' M = (Mx'/><e v='2'/><x v=' + My'/><e v='2'/><x v=')'/><e v='0.5'/><x v=' = " & Math.Round(MEd, 3) & " " & MyI.UnitM & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
            End If

            Return MEd

        End Function

        ''' <summary>
        ''' Normalized axial force v = Ned / (Ac · fcd · ConvFY). The circular branch takes Ac as h
        ''' · h · π, so h acts as the radius there. Example for a rectangle: b = 0.3, h = 0.5, fcd =
        ''' 20, ConvFY = 1000 and Ned = 1500 give 1500 / 3000 = 0.5. A zero dimension or fcd gives
        ''' an infinite or NaN Double rather than an exception.
        ''' </summary>
        Public Function Return_v_col(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef Ned As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String,
                                     ByRef Show_Equations As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim v As Double
            '1)v = Ned / (b * h * fcd)
            If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                v = Ned / (h * h * Math.PI * fcd * MyI.ConvFY)
            Else
                v = Ned / (b * h * fcd * MyI.ConvFY)
            End If
            ' The text log is appended on every call, whatever the equation flag says. Only the
            ' XML rows are conditional.
            tempS = tempS & "Normalized axial force:" & vbNewLine
            tempS = tempS & "v = Ned / (b * h * fcd)= " & Math.Round(v, 3) & vbNewLine

            ' Unlike most functions here, this one takes the display flag as the Show_Equations
            ' argument instead of reading Version_Show_Equations.
            If Show_Equations = True Then
                Dim mystr As String = "<row><c><x v='" & lstr(6200) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)

                If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                    ' The circular row swaps the denominator label to r · r · π so that it matches
                    ' the branch taken above.
                    mystr = "<row><c><x v=' v = '/></c><f v='0'><n><x v='N'/><s v='ED'/></n><d><x v='r · r · π · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(v, 3) & "'/></c></row>"
                Else
                    mystr = "<row><c><x v=' v = '/></c><f v='0'><n><x v='N'/><s v='ED'/></n><d><x v='b · h · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(v, 3) & "'/></c></row>"
                End If

                MyXML.MyRow.Add(mystr)
            End If
            Return v

        End Function

        ''' <summary>
        ''' Normalized moment for a circular section: |MedY · ConvLD| / (2π · h³ · fcd · ConvFY).
        ''' Abs makes the sign of the moment irrelevant. Example: h = 0.3, fcd = 20, ConvFY = 1000
        ''' and MedY · ConvLD = 100 give 100 / 3392.9 ≈ 0.0295.
        ''' </summary>
        Public Function Return_mm_circ_col(ByRef MedY As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim mm As Double

            mm = Math.Abs(MedY * MyI.ConvLD) / (2 * Math.PI * (h ^ 3) * fcd * MyI.ConvFY)
            tempS = tempS & "Normalized bending moment my:" & vbNewLine
            tempS = tempS & "my = ΜEd,y / (r^2 * d * PI* fcd)= " & Math.Round(mm, 3) & vbNewLine
            If Version_Show_Equations Then
                Dim mystr As String
                mystr = "<row><c><x v='" & lstr(6201) & "m:'/></c></row>"
                MyXML.MyRow.Add(mystr)
                mystr = "<row><c><x v=' m = '/></c><f v='0'><n><x v='M'/><s v='Ed'/></n><d><x v='2· π ·r'/><e v='3'/><x v=' · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(mm, 3) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
            End If
            Return mm
        End Function

        ''' <summary>
        ''' Normalized moment about y. The circular branch uses the same 2π·h³ denominator as
        ''' Return_mm_circ_col, and the rectangular branch divides by b² · h. Example: b = 0.3, h =
        ''' 0.5, fcd = 20, ConvFY = 1000 and a converted moment of 90 give 90 / 900 = 0.1.
        ''' </summary>
        Public Function Return_mmy_col(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef MedY As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String,
                                       ByRef Show_Equations As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim mmy As Double
            If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                mmy = Math.Abs(MedY * MyI.ConvLD) / (2 * Math.PI * (h ^ 3) * fcd * MyI.ConvFY)
                tempS = tempS & "Normalized bending moment my:" & vbNewLine
                tempS = tempS & "my = ΜEd,y / (r^2 * d * PI* fcd)= " & Math.Round(mmy, 3) & vbNewLine
            Else
                'Rectangular and Square Sections
                mmy = Math.Abs(MedY * MyI.ConvLD) / ((b ^ 2) * h * fcd * MyI.ConvFY)
                tempS = tempS & "Normalized bending moment my:" & vbNewLine
                tempS = tempS & "my = ΜEd,y / (b^2 * h * fcd)= " & Math.Round(mmy, 3) & vbNewLine
                ' XML rows are produced only in the rectangular branch. A circular section only
                ' gets the tempS text.
                If Show_Equations Then
                    Dim mystr As String
                    mystr = "<row><c><x v='" & lstr(6201) & "my:'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                    mystr = "<row><c><x v=' m'/><s v='y'/><x v=' = '/></c><f v='0'><n><x v='M'/><s v='Ed,y'/></n><d><x v='b'/><e v='2'/><x v=' · h · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(mmy, 3) & "'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                End If
            End If
            Return mmy
        End Function

        ''' <summary>
        ''' Normalized moment about z. The rectangular branch divides by b · h², so the depths swap
        ''' roles compared with mmy. With the same numbers as mmy (90 over 0.3 × 0.25 × 20000 =
        ''' 1500), the result is 0.06, smaller because the deeper side now resists.
        ''' </summary>
        Public Function Return_mmz_col(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef MedZ As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String,
                                       ByRef Show_Equations As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim mmz As Double
            If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                mmz = Math.Abs(MedZ * MyI.ConvLD) / (2 * Math.PI * (h ^ 3) * fcd * MyI.ConvFY)
                tempS = tempS & "Normalized bending moment mz:" & vbNewLine
                tempS = tempS & "mz = ΜEd,z / (d * r^2 * π * fcd)= " & Math.Round(mmz, 3) & vbNewLine
            Else
                mmz = Math.Abs(MedZ * MyI.ConvLD) / (b * (h ^ 2) * fcd * MyI.ConvFY)
                tempS = tempS & "Normalized bending moment mz:" & vbNewLine
                tempS = tempS & "mz = ΜEd,z / (b * h^2 * fcd)= " & Math.Round(mmz, 3) & vbNewLine
                If Show_Equations Then
                    Dim mystr As String
                    mystr = "<row><c><x v='" & lstr(6201) & "mz:'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                    mystr = "<row><c><x v=' m'/><s v='z'/><x v=' = '/></c><f v='0'><n><x v='M'/><s v='Ed,z'/></n><d><x v='h'/><e v='2'/><x v=' · b · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(mmz, 3) & "'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                End If
            End If

            Return mmz

        End Function

        ''' <summary>
        ''' Returns the multiplier alpha, which defaults to 1. The table is used only when
        ''' MyCode.acc equals 1; any other value returns 1 unchanged.
        ''' </summary>
        Public Function Return_reduction_multiplier(ByRef omega As Double, ByRef v As Double, ByRef MyCode As MOD_ConcreteCode.ConcreteCode) As Double
            'As reduction on the high moment to account for the presence of a concomitant axial force
            Dim alpha As Double = 1
            If MyCode.acc = 1 Then
                ' Select Case takes the first matching case in order, so shared bounds such as v =
                ' 0.1 or v = 0.25 fall into the earlier range. A v between -0.07 and just below
                ' 0.07 matches no case, so alpha stays 1.
                Select Case v
                    Case Is < -0.07
                        If omega < 0.4 Then
                            alpha = 0.94
                        Else
                            alpha = 1
                        End If
                    Case 0.07 To 0.1
                        If omega < 0.2 Then
                            alpha = 0.94
                        Else
                            alpha = 1
                        End If
                    Case 0.1 To 0.15
                        alpha = 1
                    Case 0.15 To 0.25
                        If omega < 0.5 Then
                            alpha = 0.94
                        Else
                            alpha = 1
                        End If
                    Case 0.25 To 0.35
                        If omega < 0.9 Then
                            alpha = 0.94
                        Else
                            alpha = 1
                        End If
                    Case 0.35 To 0.45
                        If omega < 0.4 Then
                            alpha = 0.89
                        Else
                            alpha = 0.94
                        End If
                    ' Example: v = 0.5 with omega = 0.2 fails the 0.1 test and passes the 0.3
                    ' test, giving alpha = 0.84.
                    Case 0.45 To 0.55
                        If omega < 0.1 Then
                            alpha = 0.79
                        Else
                            If omega < 0.3 Then
                                alpha = 0.84
                            Else
                                If omega < 0.6 Then
                                    alpha = 0.89
                                Else
                                    alpha = 0.94
                                End If
                            End If
                        End If
                    ' The highest axial band gives the strongest reduction. For example, omega =
                    ' 0.1 gives 0.75, and alpha rises in steps to 0.94 once omega reaches 0.8.
                    Case Is > 0.55
                        If omega < 0.2 Then
                            alpha = 0.75
                        Else
                            If omega < 0.3 Then
                                alpha = 0.79
                            Else
                                If omega < 0.4 Then
                                    alpha = 0.84
                                Else
                                    If omega < 0.8 Then
                                        alpha = 0.89
                                    Else
                                        alpha = 0.94
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If
            Return alpha
        End Function

        ''' <summary>
        ''' Passes a local Omega to the FRM_Omega constructor together with v, mmy, mmz and D_H.
        ''' Whatever Omega holds after construction is logged unrounded and returned. MyCE is not
        ''' read here.
        ''' </summary>
        Public Function Return_Omega_User(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer,
                                          ByRef mmy As Double, ByRef mmz As Double, ByRef v As Double, ByRef D_H As Double, ByRef tempS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim Omega As Double
            Dim Dialog As New FRM_Omega(False, Section_index, 0, Omega, v, mmy, mmz, D_H)
            tempS = tempS & "Mechanical reinforcement ratio:" & vbNewLine
            tempS = tempS & "Omega = " & Omega & vbNewLine
            If Version_Show_Equations Then
                Dim mystr As String = "<row><c><x v='" & lstr(6202) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
                ' The omega value is concatenated straight after the lstr text, with no rounding
                ' or unit.
                mystr = "<row><c><x v='" & lstr(6206) & Omega & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
            End If
            Return Omega
        End Function

        ''' <summary>
        ''' Required steel area As = omega · Ac · fcd / fyd. Because fcd / fyd is a ratio, the area
        ''' comes out in the units of b · h and no ConvFY is needed. Red_Factor multiplies only the
        ''' circular branch. Example: omega = 0.3, b = 0.3, h = 0.5, fcd = 20 and fyd = 435 give 0.9
        ''' / 435 ≈ 0.00207.
        ''' </summary>
        Public Function Return_As_Rot_Req(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef omega As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef fyd As Double, ByRef tempS As String,
                                            ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Red_Factor As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim As_rot As Double

            If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                As_rot = Red_Factor * omega * h * h * Math.PI * fcd / fyd
                tempS = tempS & "Area of calculated required reinforcement:" & vbNewLine
                tempS = tempS & "As_rot_req = omega * r  * r  * π * fcd / fyd = " & Math.Round(As_rot, 2) & " " & MyI.UnitA & vbNewLine
            Else
                As_rot = omega * b * h * fcd / fyd
                tempS = tempS & "Area of calculated required reinforcement:" & vbNewLine
                tempS = tempS & "As_rot_req = omega * b  * h  * fcd / fyd = " & Math.Round(As_rot, 2) & " " & MyI.UnitA & vbNewLine
            End If
            If Version_Show_Equations Then
                Dim mystr As String
                mystr = "<row><c><x v='" & lstr(6203) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
                ' The circular row rounds to 3 decimals and the rectangular row rounds to 2, while
                ' tempS uses 2 for both.
                If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                    mystr = "<row><c><x v='A'/><s v='s,rot,req'/><x v=' = omega · r  · r · π · '/></c>"
                    mystr = mystr & "<f v='0'><n><x v='f'/><s v='cd'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & Math.Round(As_rot, 3) & " " & MyI.UnitA & "'/></c></row>"
                Else
                    mystr = "<row><c><x v='A'/><s v='s,rot,req'/><x v=' = omega · b  · h  · '/></c>"
                    mystr = mystr & "<f v='0'><n><x v='f'/><s v='cd'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & Math.Round(As_rot, 2) & " " & MyI.UnitA & "'/></c></row>"
                End If
                MyXML.MyRow.Add(mystr)
            End If
            Return As_rot
        End Function

        ''' <summary>
        ''' Minimum column steel. The EC2 branch takes the larger of 0.1 · Ned / (fyd · ConvFY) and
        ''' 0.002 · Ac. Example: Ned = 1500, fyd = 435, ConvFY = 1000, b = 0.3 and h = 0.5 give
        ''' 0.000345 against 0.0003, so the axial term governs.
        ''' </summary>
        Public Function Return_As_col_min(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef b As Double, ByRef h As Double, ByRef fyd As Double, ByRef Ned As Double, ByRef tempS As String,
                                          ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyC As MOD_ConcreteCode.ConcreteCode) As Double
            Dim As_min As Double
            Dim As_min1 As Double
            If MyC.IsEC2() Then
                'The minimum area of reinforcement
                'As,min >= Max{ 0.10 NEd / fyd 0.002 Ac 
                As_min1 = 0.1 * Ned / (fyd * MyI.ConvFY)
                ' As in the other circular branches, Ac is taken as h · h · π.
                If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                    As_min = 0.002 * h * h * Math.PI
                Else
                    As_min = 0.002 * b * h
                End If
                As_min = Math.Max(As_min1, As_min)
                tempS = tempS & "The minimum area of reinforcement is As_min = Max(0.1 * Ned / fyd, 0.002 * Ac) = " & Math.Round(As_min, 3) & " " & MyI.UnitA & vbNewLine
                If Version_Show_Equations = True Then
                    Dim mystr As String = "<row><c><x v='" & lstr(6204) & "'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                    mystr = "<row><c><x v='A'/><s v='s,min'/><x v=' = Max( 0.1 · '/></c>"
                    mystr = mystr & "<f v='0'><n><x v='N'/><s v='ED'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=', 0.002 · A'/><s v='c'/><x v=' ) = " & Math.Round(As_min, 3) & " " & MyI.UnitA & "'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                End If
                Return As_min
            ElseIf MyC.IsACI() Then
                Return ACI_Column_MinimumReinforcement(MyCE, MyXML, MyI)
            End If
        End Function

        ''' <summary>
        ''' The minimum area under this rule is a flat 1% of Ac. The section type is read through
        ''' MyCE.Sections(Section_index) rather than from a section argument. Example: b = 0.3 and h
        ''' = 0.5 give 0.0015.
        ''' </summary>
        Public Function Return_As_col_min_EC8(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef Ned As Double, ByRef tempS As String,
                                              ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim As_min As Double
            'As,min =  0.01 * Ac
            If MyCE.Sections(Section_index).Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                As_min = 0.01 * h * h * Math.PI
            Else
                As_min = 0.01 * b * h
            End If
            tempS = tempS & "The minimum area of reinforcement is As_min =  0.01 * Ac = " & Math.Round(As_min, 3) & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations Then
                Dim mystr As String
                mystr = "<row><c><x v='" & lstr(6204) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
                mystr = "<row><c><x v='A'/><s v='s,min'/><x v=' = 0.01 · A'/><s v='c'/><x v=' = " & Math.Round(As_min, 2) & " " & MyI.UnitA & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
            End If
            Return As_min
        End Function

        ''' <summary>
        ''' Maximum column steel is 4% of Ac for EC2, for example 0.04 × 0.15 = 0.006. Because the
        ''' test uses Else rather than ElseIf, every non-EC2 code is sent to the ACI routine, so
        ''' this function always returns a computed value.
        ''' </summary>
        Public Function Return_As_col_max(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef b As Double, ByRef h As Double, ByRef tempS As String,
                                          ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyC As MOD_ConcreteCode.ConcreteCode) As Double
            Dim As_max As Double
            If MyC.IsEC2() Then
                'As,max = 0,04Ac = 0,04bh         (EC2 9.5.2(3))
                If MyCE.Type = MOD_GLOBALCONSTANTS.SectionType.Circular Then
                    As_max = 0.04 * h * h * Math.PI
                Else
                    As_max = 0.04 * b * h
                End If
                tempS = tempS & "The maximum area of reinforcement is As_max = 0.04 * Ac = " & Math.Round(As_max, 3) & " " & MyI.UnitA & vbNewLine
                If Version_Show_Equations Then
                    Dim mystr As String
                    mystr = "<row><c><x v='" & lstr(6205) & "'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                    mystr = "<row><c><x v='A'/><s v='s,max'/><x v=' = 0.04 · A'/><s v='c'/><x v=' = " & Math.Round(As_max, 2) & " " & MyI.UnitA & "'/></c></row>"
                    MyXML.MyRow.Add(mystr)
                End If
                Return As_max
            Else
                Return ACI_Column_MaximumReinforcement(MyCE, MyXML, MyI)
            End If
        End Function

        ''' <summary>
        ''' Reads omega from a design chart bitmap whose axes are calibrated by a matching XML file.
        ''' It returns True when a value is found and writes it to the ByRef Omega; tempS receives
        ''' either the value or an exceed message.
        ''' </summary>
        Public Function Return_Graph_Omega(ByRef Myce As MOD_ConcreteSections.ConcreteSection, ByRef Reinf_Type As Integer, ByRef mmy As Double, ByRef mmz As Double, ByRef v As Double, ByRef D_H As Double, ByRef Omega As Double, ByRef tempS As String) As Boolean
            'References:
            'http://www.ijens.org/141301-6453%20IJCEE-IJENS.pdf
            'http://www.ijens.org/121301-1818%20IJCEE-IJENS.pdf
            'http://www.ijens.org/Vol_10_I_02/101602-0202%20IJCEE-IJENS.pdf
            'http://www.ijens.org/121301-1818%20IJCEE-IJENS.pdf

            Dim ReadValue As New PixelValuePick
            Dim StListDir As String = ParentDirectory & "Diagrams"
            Dim filesource As String
            Dim XMLSource As String
            Dim MyImage As System.Drawing.Image
            Dim MyPV(7) As PixelValuePick

            Dim I As Integer
            Dim mmy1 As Double
            Dim mmz1 As Double
            Dim Found As Boolean
            mmy1 = mmy
            mmz1 = mmz
            ' The larger normalized moment always goes to mmy1 and the smaller to mmz1, so the
            ' lookup does not depend on which axis carries the bigger moment. For example, mmy =
            ' 0.1 and mmz = 0.25 give mmy1 = 0.25 and mmz1 = 0.1.
            mmy1 = Math.Max(mmy, mmz)
            mmz1 = Math.Min(mmy, mmz)

            ' All eight PixelValuePick slots are instantiated before ReadXML fills them from the
            ' chosen settings file.
            For I = 0 To 7
                MyPV(I) = New PixelValuePick
            Next I
            Dim CircularSection As Boolean = False
            ' For circular sections the chart is chosen by steel grade only. Fy rounded to a whole
            ' number up to 400 selects the S400 files, and anything above selects S500, so Fy =
            ' 420 picks S500.
            If Myce.Type = SectionType.Circular Then
                StListDir = StListDir & "\Circular\"
                If Math.Round(Myce.Fy, 0) <= 400 Then
                    filesource = StListDir & "Col_S400.BMP"
                    XMLSource = StListDir & "Circular_S400.XML"
                Else
                    filesource = StListDir & "Col_S500.BMP"
                    XMLSource = StListDir & "Circular_S500.XML"
                End If
                CircularSection = True
            Else
                ' For rectangular sections D_H picks the chart family. Below 0.075 uses the 005
                ' charts, 0.075 to 0.125 inclusive uses 010, and above 0.125 uses 015. Reinf_Type
                ' 0 selects the four-edge folder and 1 selects continuous reinforcement.
                Select Case D_H
                    Case Is < 0.075
                        Select Case Reinf_Type
                            Case 0
                                StListDir = StListDir & "\Reinforcement_at_4_edges\"
                                filesource = StListDir & "Point_Reinf_d_h_005.BMP"
                                XMLSource = StListDir & "GraphSettings_05.XML"
                            Case 1
                                StListDir = StListDir & "\Continuous_Reinforcement\"
                                filesource = StListDir & "Cont_Reinf_d_h_005.BMP"
                                XMLSource = StListDir & "GraphSettings_05.XML"
                        End Select
                    Case 0.075 To 0.125
                        Select Case Reinf_Type
                            Case 0
                                StListDir = StListDir & "\Reinforcement_at_4_edges\"
                                filesource = StListDir & "Point_Reinf_d_h_010.BMP"
                                XMLSource = StListDir & "GraphSettings_10.XML"
                            Case 1
                                StListDir = StListDir & "\Continuous_Reinforcement\"
                                filesource = StListDir & "Cont_Reinf_d_h_010.BMP"
                                XMLSource = StListDir & "GraphSettings_10.XML"
                        End Select
                    Case Is > 0.125
                        Select Case Reinf_Type
                            Case 0
                                StListDir = StListDir & "\Reinforcement_at_4_edges\"
                                filesource = StListDir & "Point_Reinf_d_h_015.BMP"
                                XMLSource = StListDir & "GraphSettings_15.XML"
                            Case 1
                                StListDir = StListDir & "\Continuous_Reinforcement\"
                                filesource = StListDir & "Cont_Reinf_d_h_015.BMP"
                                XMLSource = StListDir & "GraphSettings_15.XML"
                        End Select
                End Select
            End If
            ' The calibration must be loaded into MyPV before the lookup, because
            ' ReturnValueFromSectorVal reads the same array.
            ReadValue.ReadXML(XMLSource, MyPV)
            ' Image.FromFile keeps the bitmap file open until the Dispose call below.
            MyImage = System.Drawing.Image.FromFile(filesource)
            If CircularSection = False Then
                ' Rectangular lookups pass v together with both ordered moments.
                Found = ReadValue.ReturnValueFromSectorVal(MyImage, v, mmy1, mmz1, MyPV, TempECHO, Omega)
            Else
                Dim p As Double
                p = Math.Sqrt(mmy1 ^ 2 + mmz1 ^ 2)
                ' Circular lookups pass 0, the resultant moment p and then v, so the chart is read
                ' with a combined moment instead of two separate ones. For example, mmy1 = 0.4 and
                ' mmz1 = 0.3 give p = 0.5.
                Found = ReadValue.ReturnValueFromSectorVal(MyImage, 0, p, v, MyPV, TempECHO, Omega)
            End If
            ' The image is released before the result is examined, so the file is not held open
            ' between calls.
            MyImage.Dispose()
            ' The return value is set by assigning to the function name, and Omega has already
            ' been written by the lookup call.
            If Found Then
                tempS = tempS & "Omega = " & Math.Round(Omega, 4) & vbNewLine
                Return_Graph_Omega = True
            Else
                tempS = tempS & "Value exceeds omega tables - need to increase section dimensions or material quality" & vbNewLine
                Return_Graph_Omega = False
            End If


        End Function

        ''' <summary>
        ''' Bar area and name come from the first entry of the section's RStop list. The count is
        ''' As_req / As_bar rounded up, with a floor of 4, and it is also stored on the section as
        ''' NbarsColumnRequired. Example: 1800 / 314.16 ≈ 5.73 gives 6 bars, and a requirement of
        ''' 300 still gives 4.
        ''' </summary>
        Public Sub Calc_of_placed_bars_Columns(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer, ByRef N_bars As Integer, ByRef As_bar As Double, ByRef Reinf_name As String, ByRef As_req As Double)
            Dim temp As Double

            As_bar = MyCE.Sections(Section_index).RStop(0).R.Ast
            Reinf_name = MyCE.Sections(Section_index).RStop(0).R.Name
            temp = As_req / As_bar
            ' Int floors the quotient, so an exact multiple such as 1256.64 / 314.16 = 4 keeps 4
            ' instead of rounding up to 5.
            If Int(temp) = temp Then
                N_bars = Int(temp)
            Else
                N_bars = Int(temp) + 1
            End If
            If N_bars < 4 Then N_bars = 4
            MyCE.Sections(Section_index).NbarsColumnRequired = N_bars
        End Sub

        ''' <summary>
        ''' Axial resistance Nrd = (b · h · fcd + As_prov · fyd) · ConvFY, which uses the
        ''' rectangular area b · h. Example: b = 0.3, h = 0.5, fcd = 20, As_prov = 0.002, fyd = 435
        ''' and ConvFY = 1000 give 3000 + 870 = 3870.
        ''' </summary>
        Public Function Return_Nrd(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef fyd As Double, ByRef As_prov As Double, ByRef tempS As String,
                                   ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim Nrd As Double

            Nrd = b * h * fcd * MyI.ConvFY + As_prov * fyd * MyI.ConvFY

            tempS = tempS & "Design strength to axial force:" & vbNewLine
            tempS = tempS & "N'/><s v='s,rot,req'/><x v=' = Ac*fcd + As*fyd = " & Math.Round(Nrd, 3) & " " & MyI.UnitF & vbNewLine
            If Version_Show_Equations Then
                Dim mystr As String
                mystr = "<row><c><x v='" & lstr(6208) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
                mystr = "<row><c><x v='N'/><s v='RD'/><x v=' = A'/><s v='c'/><x v=' · f'/><s v='scd'/><x v=' + A'/><s v='s'/><x v=' · f'/><s v='yd'/><x v=' = " & Math.Round(Nrd, 3) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
            End If
            Return Nrd
        End Function

        ''' <summary>
        ''' Plain ratio with no logging, even though TempS is passed in. Nrd = 0 gives an infinite
        ''' or NaN Double.
        ''' </summary>
        Public Function Return_Ned_Nrd(ByRef Ned As Double, ByRef Nrd As Double, ByRef TempS As String) As Double

            Return Ned / Nrd

        End Function

        ''' <summary>
        ''' Coefficient a = 0.9159 · e^(0.7567 · Ned/Nrd), which grows steadily with the ratio. A
        ''' ratio of 0 gives 0.9159, 0.5 gives about 1.337, and 1 gives about 1.952.
        ''' </summary>
        Public Function Return_a_column_calc(ByRef Ned_Nrd As Double, ByRef TempS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim a As Double
            a = 0.9159 * Math.Exp(0.7567 * Ned_Nrd)
            TempS = TempS & "Coefficient depending on the ratio N,ED/N,RD:" & vbNewLine
            TempS = TempS & "a= " & Math.Round(a, 3) & vbNewLine
            If Version_Show_Equations Then
                Dim mystr As String
                ' The heading joins two lstr strings around the literal N,ED/N,RD label, and the
                ' value row below shows a rounded to 3 decimals.
                mystr = "<row><c><x v='" & lstr(6209) & "N,ED/N,RD" & lstr(6222) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
                mystr = "<row><c><x v='a = " & Math.Round(a, 3) & "'/></c></row>"
                MyXML.MyRow.Add(mystr)
            End If
            Return a
        End Function
#End Region

    End Class

End Module
