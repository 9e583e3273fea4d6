' Computes a compressive strength pc for a steel member from a slenderness Lamda and a yield
' strength Fy, using one of four families of sixth-degree polynomial curves (A to D), each holding
' one polynomial per tabulated steel grade. The public function converts Fy into MPa and finds the
' grades around it in a fixed 15-entry table. It then evaluates the chosen family at those grades,
' interpolates linearly between them, and converts the result back to the project's units. Four
' private helpers, one per family, pick a polynomial by exact grade value and cap the result at
' that grade. The only outside state read is MyI.UnitSystem and the ModMain.UnitConvert table, and
' the helpers must be handed values taken from the grade table.
Imports System.Data.SqlTypes
Imports System.Reflection
Imports System.Runtime.ConstrainedExecution
Imports System.Windows
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DeepEx
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports MathNet.Numerics
Imports DeepEx.Global.VerySimpleRainFlow.Counting
Imports System.ComponentModel.Design
Imports System.Windows.Forms.VisualStyles
Imports DeepEx.GlobalOptimization
Imports System.Drawing.Drawing2D
Imports System.Net.NetworkInformation
Imports System.Runtime.CompilerServices
Imports System.Security.Policy
Imports Microsoft.Office.Interop
Imports DevExpress.Data.Filtering.Helpers
Imports System.Runtime.Remoting.Messaging
Imports DeepEx.Global.UltiDeepestFill.DeepestFill
Imports netDxf
Imports HelixPile.ModDXF
Imports netDxf.Tables
Imports netDxf.Entities
Imports Dimension = netDxf.Entities.Dimension
Imports Triangle.Enums
Imports GeometryLibNet
Imports DeepEx.Utility
Imports TopoMarkMapProjections
Imports Newtonsoft.Json

Partial Friend Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

#Region "Standards Work for Steel Beams"
#Region "BS 5950-1:2000"
        ''' <summary>
        ''' Returns pc in project units for a Lamda that is passed through without any unit
        ''' conversion and an Fy given in project units. Curve 0 and 1 both select family A, 2
        ''' selects B, 3 selects C and 4 selects D. Any other Curve value matches no Case, so pc
        ''' keeps its default of 0 and the function returns 0. All four parameters are ByRef, but
        ''' none of them is written here, so the caller's variables keep their values.
        ''' </summary>
        Public Function BS5950_Return_pc(ByRef Lamda As Double, ByRef Fy As Double, ByRef Curve As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Grade table in MPa. Despite its name it drives the lookup for all four families, and
            ' its entries must equal the Case labels in every helper exactly.
            Dim GradeFy_CurveA() As Double

            ' Family values at the lower and upper grades of the bracket. Only the pair for the
            ' selected family is ever filled.
            Dim pA1, pA2 As Double
            Dim pB1, pB2 As Double
            Dim pC1, pC2 As Double
            Dim pD1, pD2 As Double

            ' Indexes of the two grades that bracket Fy_Max. They are equal in both clamped
            ' branches, where no interpolation takes place.
            Dim StartIdx, EndIdx As Integer
            Dim pc As Double
            ' Fy expressed in MPa, the unit of the grade table and of every polynomial. The
            ' caller's Fy is not changed.
            Dim Fy_Max As Double
            Dim Idx_Max As Integer

            ' Starts as a plain copy, so in SI (UnitSystem 2) it is used with no scaling at all.
            Fy_Max = Fy
            ' The curve fits are in MPa, and UnitSystem 2 is SI. For other systems Fy is rescaled
            ' to MPa by the ratio of the project's entry (index UnitSystem - 1, MPa per project
            ' unit) to the SI entry (index 1), so UnitConvert is indexed one below UnitSystem. Fy
            ' itself stays in project units.
            If MyI.UnitSystem <> 2 Then ''chuẩn là SI: Mpa
                ' If r stands for UnitConvert(UnitSystem - 1).fc / UnitConvert(1).fc, then Fy_Max
                ' = Fy * r here and the result is later multiplied by 1 / r, so the curves only
                ' ever see MPa.
                Fy_Max *= ModMain.UnitConvert(MyI.UnitSystem - 1).fc / ModMain.UnitConvert(1).fc
            End If

            ' Fifteen grades in ascending order. Both the end tests and the interpolation rely on
            ' this order. A grade added here needs a matching Case in all four helpers, because a
            ' helper given an unmatched grade just returns that grade.
            GradeFy_CurveA = {235, 245, 255, 265, 275, 315, 325, 335, 345, 355, 400, 410, 430, 440, 460}

            ' Index 14, the 460 MPa entry.
            Idx_Max = GradeFy_CurveA.GetUpperBound(0)
            ' There are three regimes. At or below 235 the lowest curve is used, at or above 460
            ' the highest curve is used, and in between the two neighbouring grade curves are
            ' interpolated. Values exactly equal to 235 or 460 fall into the clamped branches, so
            ' they never reach the search.
            If Fy_Max <= GradeFy_CurveA(0) Then
                StartIdx = 0
                EndIdx = 0
                ' Maps Curve to a family the same way as the other two branches do. All three
                ' Select blocks must be kept in step when a family is added or renumbered.
                Select Case Curve
                    Case 0, 1
                        ' The helper caps its value at 235, the table grade, not at Fy_Max. For an
                        ' Fy_Max below 235 the returned pc can therefore be larger than Fy_Max.
                        pc = BS5950_Return_pc_from_Lamda_Curve_A(GradeFy_CurveA(StartIdx), Lamda)
                    Case 2
                        pc = BS5950_Return_pc_from_Lamda_Curve_B(GradeFy_CurveA(StartIdx), Lamda)
                    Case 3
                        pc = BS5950_Return_pc_from_Lamda_Curve_C(GradeFy_CurveA(StartIdx), Lamda)
                    Case 4
                        pc = BS5950_Return_pc_from_Lamda_Curve_D(GradeFy_CurveA(StartIdx), Lamda)
                End Select
                ' The curve value is in MPa and is converted to project units only by the block
                ' below. Below the lowest grade there is no interpolation; the 235
                ' MPa curve is used as it stands.
                BS5950_Return_pc = pc
            ElseIf Fy_Max >= GradeFy_CurveA(Idx_Max) Then
                ' Above the top grade the 460 MPa curve is used as it stands, with no
                ' extrapolation. Because of the helper's cap, pc from this branch is never more
                ' than 460 MPa, however large Fy_Max is.
                StartIdx = Idx_Max
                EndIdx = Idx_Max
                Select Case Curve
                    Case 0, 1
                        pc = BS5950_Return_pc_from_Lamda_Curve_A(GradeFy_CurveA(StartIdx), Lamda)
                    Case 2
                        pc = BS5950_Return_pc_from_Lamda_Curve_B(GradeFy_CurveA(StartIdx), Lamda)
                    Case 3
                        pc = BS5950_Return_pc_from_Lamda_Curve_C(GradeFy_CurveA(StartIdx), Lamda)
                    Case 4
                        pc = BS5950_Return_pc_from_Lamda_Curve_D(GradeFy_CurveA(StartIdx), Lamda)
                End Select
                ' Still in MPa at this point. The unit conversion after End If applies to all
                ' three branches alike.
                BS5950_Return_pc = pc
            Else
                ' The lines below treat StartIdx as the lower grade of the bracket and StartIdx +
                ' 1 as the upper one. The two tests above have already excluded values at or
                ' beyond either end of the table.
                StartIdx = Find_StartPointInX(GradeFy_CurveA, Fy_Max)
                ' The upper grade is always the next table entry, so each interpolation spans one
                ' gap of the table, for example 275 to 315 or 355 to 400.
                EndIdx = StartIdx + 1
                Select Case Curve
                    Case 0, 1
                        pA1 = BS5950_Return_pc_from_Lamda_Curve_A(GradeFy_CurveA(StartIdx), Lamda)
                        pA2 = BS5950_Return_pc_from_Lamda_Curve_A(GradeFy_CurveA(EndIdx), Lamda)
                        ' Linear interpolation in grade at a fixed Lamda. With 275 and 315 as the
                        ' bracket and Fy_Max = 295, the weight is (295 - 275) / (315 - 275) = 0.5,
                        ' so pc = pA1 + 0.5 * (pA2 - pA1), the midpoint of the two curve values.
                        ' The divisor is the gap between distinct table entries, so it is never
                        ' zero.
                        pc = pA1 + (Fy_Max - GradeFy_CurveA(StartIdx)) * (pA2 - pA1) / (GradeFy_CurveA(EndIdx) - GradeFy_CurveA(StartIdx))
                    ' Same interpolation as for family A, run on the two family B polynomials.
                    Case 2
                        pB1 = BS5950_Return_pc_from_Lamda_Curve_B(GradeFy_CurveA(StartIdx), Lamda)
                        pB2 = BS5950_Return_pc_from_Lamda_Curve_B(GradeFy_CurveA(EndIdx), Lamda)
                        pc = pB1 + (Fy_Max - GradeFy_CurveA(StartIdx)) * (pB2 - pB1) / (GradeFy_CurveA(EndIdx) - GradeFy_CurveA(StartIdx))
                    ' Same scheme again, on family C.
                    Case 3
                        pC1 = BS5950_Return_pc_from_Lamda_Curve_C(GradeFy_CurveA(StartIdx), Lamda)
                        pC2 = BS5950_Return_pc_from_Lamda_Curve_C(GradeFy_CurveA(EndIdx), Lamda)
                        pc = pC1 + (Fy_Max - GradeFy_CurveA(StartIdx)) * (pC2 - pC1) / (GradeFy_CurveA(EndIdx) - GradeFy_CurveA(StartIdx))
                    ' Same scheme again, on family D.
                    Case 4
                        pD1 = BS5950_Return_pc_from_Lamda_Curve_D(GradeFy_CurveA(StartIdx), Lamda)
                        pD2 = BS5950_Return_pc_from_Lamda_Curve_D(GradeFy_CurveA(EndIdx), Lamda)
                        pc = pD1 + (Fy_Max - GradeFy_CurveA(StartIdx)) * (pD2 - pD1) / (GradeFy_CurveA(EndIdx) - GradeFy_CurveA(StartIdx))
                End Select
                ' Each end value is at most its own grade, and the weight lies between 0 and 1. So
                ' the interpolated pc is at most the same weighted mix of the two grades, which is
                ' Fy_Max itself.
                BS5950_Return_pc = pc
            End If
            ' Uses the reciprocal of the factor applied to Fy at the top, so pc comes back in the
            ' same unit the caller gave Fy in.
            If MyI.UnitSystem <> 2 Then ''chuẩn là SI: Mpa
                BS5950_Return_pc *= ModMain.UnitConvert(1).fc / ModMain.UnitConvert(MyI.UnitSystem - 1).fc
            End If
        End Function
        ''' <summary>
        ''' Family A holds one sixth-degree polynomial in Lamda per table grade, and the one whose
        ''' grade equals FyMPA is evaluated. The Case labels compare Doubles for exact equality.
        ''' This matches because the only caller passes entries read straight from GradeFy_CurveA,
        ''' never a computed value.
        ''' </summary>
        Private Function BS5950_Return_pc_from_Lamda_Curve_A(ByRef FyMPA As Double, ByRef Lamda As Double) As Double

            ' Fallback when no Case matches: the grade itself. The final Math.Min leaves it
            ' unchanged, so an off-table FyMPA gives pc = FyMPA at every Lamda.
            BS5950_Return_pc_from_Lamda_Curve_A = FyMPA
            ' Local copies of the ByRef arguments. Only these are read by the Select and the
            ' polynomials.
            Dim Lamda_ As Double = Lamda
            Dim FyMPA_ As Double = FyMPA

            Select Case FyMPA_
                Case 235
                    ' At Lamda = 0 only the constant term remains, 212.78. That is below 235, so
                    ' it passes the final cap unchanged.
                    BS5950_Return_pc_from_Lamda_Curve_A = 0.00000000000149 * Lamda_ ^ 6 - 0.000000000845004 * Lamda_ ^ 5 - 0.000000154112742 * Lamda_ ^ 4 + 0.000189390549481 * Lamda_ ^ 3 - 0.039861862545888 * Lamda_ ^ 2 + 1.65948640154862 * Lamda_ + 212.780676941009
                Case 245
                    BS5950_Return_pc_from_Lamda_Curve_A = 0.000000000000943 * Lamda_ ^ 6 - 0.00000000014305 * Lamda_ ^ 5 - 0.000000504882461 * Lamda_ ^ 4 + 0.00027408284153 * Lamda_ ^ 3 - 0.049587442417614 * Lamda_ ^ 2 + 2.05054273798095 * Lamda_ + 217.951598746591
                Case 255
                    BS5950_Return_pc_from_Lamda_Curve_A = 0.000000000000357 * Lamda_ ^ 6 + 0.000000000587478 * Lamda_ ^ 5 - 0.000000859246196 * Lamda_ ^ 4 + 0.000357222065738 * Lamda_ ^ 3 - 0.058851097331733 * Lamda_ ^ 2 + 2.40360193003362 * Lamda_ + 223.742059468079
                Case 265
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000000179 * Lamda_ ^ 6 + 0.000000001268774 * Lamda_ ^ 5 - 0.000001195782965 * Lamda_ ^ 4 + 0.000437328000471 * Lamda_ ^ 3 - 0.067850628765058 * Lamda_ ^ 2 + 2.74410663006277 * Lamda_ + 229.769893881609
                Case 275
                    ' Every case has the same six-power form, so changing a grade's curve means
                    ' replacing only its coefficients, not the structure.
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.00000000000224 * Lamda_ ^ 6 + 0.000000003859921 * Lamda_ ^ 5 - 0.000002454451429 * Lamda_ ^ 4 + 0.000730736538845 * Lamda_ ^ 3 - 0.100563374812733 * Lamda_ ^ 2 + 4.18438935644549 * Lamda_ + 220.067936549719
                Case 315
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000005333 * Lamda_ ^ 6 + 0.000000007329277 * Lamda_ ^ 5 - 0.000003953090009 * Lamda_ ^ 4 + 0.001041599084139 * Lamda_ ^ 3 - 0.131048793427299 * Lamda_ ^ 2 + 5.11978895123262 * Lamda_ + 251.465670844046
                Case 325
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000004824 * Lamda_ ^ 6 + 0.000000006899919 * Lamda_ ^ 5 - 0.000003847373461 * Lamda_ ^ 4 + 0.001039121270561 * Lamda_ ^ 3 - 0.132512780092803 * Lamda_ ^ 2 + 5.14267591564972 * Lamda_ + 261.754923571778
                Case 335
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000005833 * Lamda_ ^ 6 + 0.000000008085463 * Lamda_ ^ 5 - 0.00000438545757 * Lamda_ ^ 4 + 0.001156002882359 * Lamda_ ^ 3 - 0.144424403916195 * Lamda_ ^ 2 + 5.55351782255401 * Lamda_ + 267.579054982276
                Case 345
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000006786 * Lamda_ ^ 6 + 0.000000009207568 * Lamda_ ^ 5 - 0.000004895341669 * Lamda_ ^ 4 + 0.001266735463449 * Lamda_ ^ 3 - 0.155665417995787 * Lamda_ ^ 2 + 5.93278912014178 * Lamda_ + 273.68644224396
                Case 355
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000007969 * Lamda_ ^ 6 + 0.000000010583122 * Lamda_ ^ 5 - 0.000005512287747 * Lamda_ ^ 4 + 0.001399217415428 * Lamda_ ^ 3 - 0.169080238505251 * Lamda_ ^ 2 + 6.40951153727944 * Lamda_ + 278.253730904737
                Case 400
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.00000000001272 * Lamda_ ^ 6 + 0.000000016122497 * Lamda_ ^ 5 - 0.000008000902001 * Lamda_ ^ 4 + 0.001932357258219 * Lamda_ ^ 3 - 0.222307988672225 * Lamda_ ^ 2 + 8.17154082331384 * Lamda_ + 305.134455849621
                Case 410
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000013829 * Lamda_ ^ 6 + 0.000000017393019 * Lamda_ ^ 5 - 0.000008559443878 * Lamda_ ^ 4 + 0.002048717130381 * Lamda_ ^ 3 - 0.233457602086277 * Lamda_ ^ 2 + 8.50370668758396 * Lamda_ + 312.408919904973
                Case 430
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000015999 * Lamda_ ^ 6 + 0.000000019877118 * Lamda_ ^ 5 - 0.000009650865164 * Lamda_ ^ 4 + 0.002275902051851 * Lamda_ ^ 3 - 0.255173526279848 * Lamda_ ^ 2 + 9.14268456423248 * Lamda_ + 326.826051948096
                Case 440
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000017077 * Lamda_ ^ 6 + 0.000000021108819 * Lamda_ ^ 5 - 0.00001018957173 * Lamda_ ^ 4 + 0.002387149335213 * Lamda_ ^ 3 - 0.265638453689097 * Lamda_ ^ 2 + 9.43328984550886 * Lamda_ + 334.611125391585
                Case 460
                    BS5950_Return_pc_from_Lamda_Curve_A = -0.000000000019462 * Lamda_ ^ 6 + 0.00000002382299 * Lamda_ ^ 5 - 0.000011373255289 * Lamda_ ^ 4 + 0.002631376791402 * Lamda_ ^ 3 - 0.288768417006269 * Lamda_ ^ 2 + 10.1157839309684 * Lamda_ + 348.463881782713
            End Select
            ' Caps pc at the grade, so no polynomial can return more than FyMPA. There is no lower
            ' bound, so any value the polynomial gives below the grade is returned as is.
            BS5950_Return_pc_from_Lamda_Curve_A = Math.Min(FyMPA, BS5950_Return_pc_from_Lamda_Curve_A)
        End Function
        ''' <summary>
        ''' Family B, built exactly like family A: polynomials chosen by exact grade and capped at
        ''' that grade.
        ''' </summary>
        Private Function BS5950_Return_pc_from_Lamda_Curve_B(ByRef FyMPA As Double, ByRef Lamda As Double) As Double

            ' Same fallback as family A: with an unmatched grade, the grade itself is returned.
            BS5950_Return_pc_from_Lamda_Curve_B = FyMPA
            Dim Lamda_ As Double = Lamda
            Dim FyMPA_ As Double = FyMPA

            ' Case labels must stay identical to the entries of GradeFy_CurveA, or the fallback
            ' silently takes over.
            Select Case FyMPA_
                Case 235
                    ' At Lamda = 0 this gives 223.40, below the 235 cap, so the polynomial sets pc
                    ' there.
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000000742 * Lamda_ ^ 6 + 0.000000001461577 * Lamda_ ^ 5 - 0.000001012459063 * Lamda_ ^ 4 + 0.000319049549864 * Lamda_ ^ 3 - 0.044238780283461 * Lamda_ ^ 2 + 1.1793181200743 * Lamda_ + 223.401922934227
                Case 245
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000001107 * Lamda_ ^ 6 + 0.000000001929376 * Lamda_ ^ 5 - 0.000001245148939 * Lamda_ ^ 4 + 0.000374738688954 * Lamda_ ^ 3 - 0.050467262655553 * Lamda_ ^ 2 + 1.39255984610263 * Lamda_ + 230.761514352947
                Case 255
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000001592 * Lamda_ ^ 6 + 0.000000002509054 * Lamda_ ^ 5 - 0.000001515380086 * Lamda_ ^ 4 + 0.00043555895027 * Lamda_ ^ 3 - 0.056863535887846 * Lamda_ ^ 2 + 1.59007193576873 * Lamda_ + 238.662510446901
                Case 265
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000002063 * Lamda_ ^ 6 + 0.000000003085266 * Lamda_ ^ 5 - 0.000001789064063 * Lamda_ ^ 4 + 0.000497999240681 * Lamda_ ^ 3 - 0.063464945434927 * Lamda_ ^ 2 + 1.79121427952637 * Lamda_ + 246.772700638054
                Case 275
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000002526 * Lamda_ ^ 6 + 0.000000003655587 * Lamda_ ^ 5 - 0.000002061247919 * Lamda_ ^ 4 + 0.000560212038256 * Lamda_ ^ 3 - 0.070050992194242 * Lamda_ ^ 2 + 1.99794687543272 * Lamda_ + 254.319557717883
                Case 315
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000004818 * Lamda_ ^ 6 + 0.000000006431245 * Lamda_ ^ 5 - 0.000003361654613 * Lamda_ ^ 4 + 0.000851616993377 * Lamda_ ^ 3 - 0.100314032902775 * Lamda_ ^ 2 + 2.94949312143567 * Lamda_ + 283.819749826001
                Case 325
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000007573 * Lamda_ ^ 6 + 0.000000009652562 * Lamda_ ^ 5 - 0.000004831056313 * Lamda_ ^ 4 + 0.001180279193372 * Lamda_ ^ 3 - 0.137184300183933 * Lamda_ ^ 2 + 4.78826511434067 * Lamda_ + 259.143310189388
                Case 335
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.00000000000735 * Lamda_ ^ 6 + 0.000000009377539 * Lamda_ ^ 5 - 0.000004691825465 * Lamda_ ^ 4 + 0.001142254484288 * Lamda_ ^ 3 - 0.131048328998176 * Lamda_ ^ 2 + 4.21420741545351 * Lamda_ + 283.685389529886
                Case 345
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000006937 * Lamda_ ^ 6 + 0.000000008901785 * Lamda_ ^ 5 - 0.000004471308566 * Lamda_ ^ 4 + 0.001088715020195 * Lamda_ ^ 3 - 0.123571428208695 * Lamda_ ^ 2 + 3.60631515346674 * Lamda_ + 307.667365895677
                Case 355
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000007733 * Lamda_ ^ 6 + 0.000000009826726 * Lamda_ ^ 5 - 0.000004885167891 * Lamda_ ^ 4 + 0.001176698629648 * Lamda_ ^ 3 - 0.132128042628892 * Lamda_ ^ 2 + 3.84416981170043 * Lamda_ + 315.817859326774
                Case 400
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000011611 * Lamda_ ^ 6 + 0.000000014503791 * Lamda_ ^ 5 - 0.000007058013437 * Lamda_ ^ 4 + 0.001656668724287 * Lamda_ ^ 3 - 0.181107143154091 * Lamda_ ^ 2 + 5.45691295960966 * Lamda_ + 342.200373699496
                Case 410
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000012098 * Lamda_ ^ 6 + 0.000000014861748 * Lamda_ ^ 5 - 0.000007114279603 * Lamda_ ^ 4 + 0.001643388224511 * Lamda_ ^ 3 - 0.176498052655472 * Lamda_ ^ 2 + 5.01326738434017 * Lamda_ + 360.363746193545
                Case 430
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000013639 * Lamda_ ^ 6 + 0.000000016624136 * Lamda_ ^ 5 - 0.000007885559282 * Lamda_ ^ 4 + 0.001802119872901 * Lamda_ ^ 3 - 0.191097454300209 * Lamda_ ^ 2 + 5.34313314290414 * Lamda_ + 377.874572867933
                Case 440
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000014542 * Lamda_ ^ 6 + 0.000000017650111 * Lamda_ ^ 5 - 0.000008331347555 * Lamda_ ^ 4 + 0.001893162539883 * Lamda_ ^ 3 - 0.19945328630626 * Lamda_ ^ 2 + 5.5465074006776 * Lamda_ + 386.321241469459
                Case 460
                    BS5950_Return_pc_from_Lamda_Curve_B = -0.000000000016226 * Lamda_ ^ 6 + 0.000000019556525 * Lamda_ ^ 5 - 0.000009154904513 * Lamda_ ^ 4 + 0.002059829816165 * Lamda_ ^ 3 - 0.214434903305701 * Lamda_ ^ 2 + 5.86845589366987 * Lamda_ + 404.100576526816
            End Select
            ' Same cap as family A, applied per grade before the caller interpolates.
            BS5950_Return_pc_from_Lamda_Curve_B = Math.Min(FyMPA, BS5950_Return_pc_from_Lamda_Curve_B)
        End Function
        ''' <summary>
        ''' Family C follows the same pattern as families A and B, with its own coefficients for
        ''' each grade.
        ''' </summary>
        Private Function BS5950_Return_pc_from_Lamda_Curve_C(ByRef FyMPA As Double, ByRef Lamda As Double) As Double

            ' With an unmatched grade, the grade itself is returned.
            BS5950_Return_pc_from_Lamda_Curve_C = FyMPA
            Dim Lamda_ As Double = Lamda
            Dim FyMPA_ As Double = FyMPA

            Select Case FyMPA_
                Case 235
                    ' At Lamda = 0 this gives 238.58, above 235, so the Math.Min at the end
                    ' returns 235. For small Lamda the cap, not the polynomial, sets pc.
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000001864 * Lamda_ ^ 6 + 0.00000000251083 * Lamda_ ^ 5 - 0.000001323839574 * Lamda_ ^ 4 + 0.000335391170037 * Lamda_ ^ 3 - 0.03744427067147 * Lamda_ ^ 2 + 0.250823828721819 * Lamda_ + 238.582888205645
                Case 245
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000002048 * Lamda_ ^ 6 + 0.000000002758458 * Lamda_ ^ 5 - 0.00000145202539 * Lamda_ ^ 4 + 0.000366736662879 * Lamda_ ^ 3 - 0.040829700581135 * Lamda_ ^ 2 + 0.318842959293944 * Lamda_ + 247.615261552232
                Case 255
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000002327 * Lamda_ ^ 6 + 0.000000003098561 * Lamda_ ^ 5 - 0.000001611462898 * Lamda_ ^ 4 + 0.000401750210477 * Lamda_ ^ 3 - 0.04411834628609 * Lamda_ ^ 2 + 0.347757750406558 * Lamda_ + 258.066983732212
                Case 265
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000002738 * Lamda_ ^ 6 + 0.000000003582882 * Lamda_ ^ 5 - 0.000001832652064 * Lamda_ ^ 4 + 0.000450048333683 * Lamda_ ^ 3 - 0.048916001705548 * Lamda_ ^ 2 + 0.459144107841371 * Lamda_ + 266.821341556138
                Case 275
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000003216 * Lamda_ ^ 6 + 0.00000000413092 * Lamda_ ^ 5 - 0.000002075055164 * Lamda_ ^ 4 + 0.000501002629021 * Lamda_ ^ 3 - 0.05371876083874 * Lamda_ ^ 2 + 0.550619280767455 * Lamda_ + 276.296214972213
                Case 315
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.00000000000492 * Lamda_ ^ 6 + 0.000000006151322 * Lamda_ ^ 5 - 0.000002996941253 * Lamda_ ^ 4 + 0.000699873884339 * Lamda_ ^ 3 - 0.072835414721931 * Lamda_ ^ 2 + 0.932298770306273 * Lamda_ + 312.753978911044
                Case 325
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000005217 * Lamda_ ^ 6 + 0.00000000650441 * Lamda_ ^ 5 - 0.000003158285048 * Lamda_ ^ 4 + 0.000734240576117 * Lamda_ ^ 3 - 0.07589512400591 * Lamda_ ^ 2 + 0.939766689595145 * Lamda_ + 323.142190357331
                Case 335
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000005806 * Lamda_ ^ 6 + 0.000000007178374 * Lamda_ ^ 5 - 0.000003454302977 * Lamda_ ^ 4 + 0.000795611403461 * Lamda_ ^ 3 - 0.081586498710911 * Lamda_ ^ 2 + 1.05905589887628 * Lamda_ + 332.045732168072
                Case 345
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000006126 * Lamda_ ^ 6 + 0.000000007566452 * Lamda_ ^ 5 - 0.000003634139794 * Lamda_ ^ 4 + 0.000834313170473 * Lamda_ ^ 3 - 0.085070934145117 * Lamda_ ^ 2 + 1.07721881518905 * Lamda_ + 342.567991474505
                Case 355
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000006581 * Lamda_ ^ 6 + 0.000000008101213 * Lamda_ ^ 5 - 0.000003874685049 * Lamda_ ^ 4 + 0.000884986741891 * Lamda_ ^ 3 - 0.089718877334108 * Lamda_ ^ 2 + 1.1481653776482 * Lamda_ + 352.1621820512
                Case 400
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000009091 * Lamda_ ^ 6 + 0.000000010960657 * Lamda_ ^ 5 - 0.000005118658578 * Lamda_ ^ 4 + 0.001137727607494 * Lamda_ ^ 3 - 0.11200503049095 * Lamda_ ^ 2 + 1.46756334642184 * Lamda_ + 395.329948030055
                Case 410
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000009606 * Lamda_ ^ 6 + 0.000000011541868 * Lamda_ ^ 5 - 0.000005368355499 * Lamda_ ^ 4 + 0.001187396275836 * Lamda_ ^ 3 - 0.116151556720648 * Lamda_ ^ 2 + 1.4925508474924 * Lamda_ + 405.64766014361
                Case 430
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000010718 * Lamda_ ^ 6 + 0.000000012814549 * Lamda_ ^ 5 - 0.0000059227119 * Lamda_ ^ 4 + 0.001299463317567 * Lamda_ ^ 3 - 0.125828055319477 * Lamda_ ^ 2 + 1.60561043862256 * Lamda_ + 425.283521279974
                Case 440
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.000000000011324 * Lamda_ ^ 6 + 0.000000013496233 * Lamda_ ^ 5 - 0.000006214993769 * Lamda_ ^ 4 + 0.001357718801282 * Lamda_ ^ 3 - 0.13081611898124 * Lamda_ ^ 2 + 1.66783874591386 * Lamda_ + 434.842912507505
                Case 460
                    BS5950_Return_pc_from_Lamda_Curve_C = -0.00000000001247 * Lamda_ ^ 6 + 0.000000014789722 * Lamda_ ^ 5 - 0.000006769651232 * Lamda_ ^ 4 + 0.001467649752517 * Lamda_ ^ 3 - 0.139987897272906 * Lamda_ ^ 2 + 1.74241858993045 * Lamda_ + 454.974600501923
            End Select
            ' The cap matters in practice for this family, as the Lamda = 0 case of the 235 curve
            ' shows.
            BS5950_Return_pc_from_Lamda_Curve_C = Math.Min(FyMPA, BS5950_Return_pc_from_Lamda_Curve_C)
        End Function
        ''' <summary>
        ''' Family D follows the same pattern, with a negative linear coefficient in every grade's
        ''' polynomial.
        ''' </summary>
        Private Function BS5950_Return_pc_from_Lamda_Curve_D(ByRef FyMPA As Double, ByRef Lamda As Double) As Double

            ' With an unmatched grade, the grade itself is returned.
            BS5950_Return_pc_from_Lamda_Curve_D = FyMPA
            Dim Lamda_ As Double = Lamda
            Dim FyMPA_ As Double = FyMPA

            Select Case FyMPA_
                Case 235
                    ' At Lamda = 0 this gives 256.83, which the final cap lowers to 235.
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000001835 * Lamda_ ^ 6 + 0.000000002285976 * Lamda_ ^ 5 - 0.000001099584026 * Lamda_ ^ 4 + 0.000246029015235 * Lamda_ ^ 3 - 0.020937504928449 * Lamda_ ^ 2 - 1.02571644492465 * Lamda_ + 256.832569571272
                Case 245
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000002261 * Lamda_ ^ 6 + 0.000000002770642 * Lamda_ ^ 5 - 0.000001310673429 * Lamda_ ^ 4 + 0.000289111943201 * Lamda_ ^ 3 - 0.024767492034558 * Lamda_ ^ 2 - 0.977770270065875 * Lamda_ + 266.357264490025
                Case 255
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000002257 * Lamda_ ^ 6 + 0.000000002788108 * Lamda_ ^ 5 - 0.000001328887855 * Lamda_ ^ 4 + 0.000294604003118 * Lamda_ ^ 3 - 0.025085348723004 * Lamda_ ^ 2 - 1.07211805120613 * Lamda_ + 277.644441291589
                Case 265
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000002834 * Lamda_ ^ 6 + 0.000000003605928 * Lamda_ ^ 5 - 0.000001766918133 * Lamda_ ^ 4 + 0.000404438916531 * Lamda_ ^ 3 - 0.037711037219876 * Lamda_ ^ 2 - 0.572980501441104 * Lamda_ + 280.346692959252
                Case 275
                    ' At Lamda = 0 this gives 298.91, which the cap reduces to 275.
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000002904 * Lamda_ ^ 6 + 0.000000003515718 * Lamda_ ^ 5 - 0.000001641120857 * Lamda_ ^ 4 + 0.000356620048872 * Lamda_ ^ 3 - 0.030089688462525 * Lamda_ ^ 2 - 1.11338790808419 * Lamda_ + 298.91355095141
                Case 315
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000003869 * Lamda_ ^ 6 + 0.000000004646487 * Lamda_ ^ 5 - 0.000002143552368 * Lamda_ ^ 4 + 0.000458344609509 * Lamda_ ^ 3 - 0.037991944913894 * Lamda_ ^ 2 - 1.28893399010706 * Lamda_ + 342.045716976913
                Case 325
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000004071 * Lamda_ ^ 6 + 0.000000004880588 * Lamda_ ^ 5 - 0.000002247402603 * Lamda_ ^ 4 + 0.000479447646623 * Lamda_ ^ 3 - 0.039590354358885 * Lamda_ ^ 2 - 1.34626447071963 * Lamda_ + 352.932393454206
                Case 335
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000004479 * Lamda_ ^ 6 + 0.000000005548659 * Lamda_ ^ 5 - 0.000002638370424 * Lamda_ ^ 4 + 0.000582780901305 * Lamda_ ^ 3 - 0.051762590378277 * Lamda_ ^ 2 - 0.871959093698191 * Lamda_ + 355.91106696717
                Case 345
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000004543 * Lamda_ ^ 6 + 0.000000005432977 * Lamda_ ^ 5 - 0.000002490256214 * Lamda_ ^ 4 + 0.000527178449011 * Lamda_ ^ 3 - 0.042916731979918 * Lamda_ ^ 2 - 1.48992134437022 * Lamda_ + 375.566018113691
                Case 355
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000004915 * Lamda_ ^ 6 + 0.000000005855304 * Lamda_ ^ 5 - 0.000002673239855 * Lamda_ ^ 4 + 0.000563780768989 * Lamda_ ^ 3 - 0.045904383065573 * Lamda_ ^ 2 - 1.49962996771182 * Lamda_ + 385.878635100993
                Case 400
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000006613 * Lamda_ ^ 6 + 0.000000007753918 * Lamda_ ^ 5 - 0.000003475845527 * Lamda_ ^ 4 + 0.000718304757435 * Lamda_ ^ 3 - 0.057507800570422 * Lamda_ ^ 2 - 1.66339748886408 * Lamda_ + 433.487321812467
                Case 410
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000006879 * Lamda_ ^ 6 + 0.000000008053554 * Lamda_ ^ 5 - 0.000003602252774 * Lamda_ ^ 4 + 0.000741803501607 * Lamda_ ^ 3 - 0.058927511606825 * Lamda_ ^ 2 - 1.75916116725594 * Lamda_ + 445.075985456561
                Case 430
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000007636 * Lamda_ ^ 6 + 0.00000000889945 * Lamda_ ^ 5 - 0.000003958199617 * Lamda_ ^ 4 + 0.00080947131863 * Lamda_ ^ 3 - 0.063829241189162 * Lamda_ ^ 2 - 1.8512702350857 * Lamda_ + 466.22475694243
                Case 440
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000007961 * Lamda_ ^ 6 + 0.000000009265815 * Lamda_ ^ 5 - 0.000004112611346 * Lamda_ ^ 4 + 0.000838272408808 * Lamda_ ^ 3 - 0.065670465976029 * Lamda_ ^ 2 - 1.93796400175684 * Lamda_ + 477.757783331423
                Case 460
                    BS5950_Return_pc_from_Lamda_Curve_D = -0.000000000008775 * Lamda_ ^ 6 + 0.000000010176815 * Lamda_ ^ 5 - 0.00000449747466 * Lamda_ ^ 4 + 0.000912031926993 * Lamda_ ^ 3 - 0.071157196052975 * Lamda_ ^ 2 - 2.00978641259149 * Lamda_ + 498.518117999975
            End Select
            ' Final cap at the grade. The caller's interpolation keeps the result at or below
            ' Fy_Max only because every helper applies this cap.
            BS5950_Return_pc_from_Lamda_Curve_D = Math.Min(FyMPA, BS5950_Return_pc_from_Lamda_Curve_D)
        End Function
#End Region

#End Region


    End Class

End Module
