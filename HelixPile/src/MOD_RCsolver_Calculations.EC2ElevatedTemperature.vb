' Supplies the temperature-dependent reduction data for Eurocode 2 fire checks of reinforced
' concrete and reads values from it. Each table builder creates a new list of Dpoint values on
' every call and scales its X values (and in two cases its Y values) by a factor chosen from
' MyI.UnitSystem and MyI.ConvDX. The lookup methods clamp the input, pick one table, or a pair of
' tables bracketing the fire duration Tmin, and read them through Find_VALatX. For a pair, they
' pass both readings with the band ends to Find_VALinBetweenX. Concrete strength ratios go through
' a class chosen from the strength returned by Return_FcMPA, and the steel strength ratio uses
' closed-form linear segments.
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

#Region "EC2_elevated Temperature Cases"

#Region "Slabs"
        ''' <summary>
        ''' Builds a new nine-point list on each call, with X rising from about 50.68 to 300 before
        ''' scaling. Unlike the Kc tables, both coordinates are multiplied by the same MyConv.
        ''' </summary>
        Public Function EC2_SlabsReduceT60(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            ' MyConv starts at 0.01. Unit system 1 replaces it with 0.03937007874015748. Any other
            ' unit system multiplies it by MyI.ConvDX, so with ConvDX = 1 a raw 300 becomes 3.
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            ' Each Y is scaled like its X. With ConvDX = 1, the first point becomes (0.5068,
            ' 0.0990). In unit system 1 it becomes about (1.995, 0.390).
            Out.Add(New MODgraphs.Dpoint With {.X = 50.68363280844949 * MyConv, .Y = 9.904869124683373 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 72.12629801353933 * MyConv, .Y = 14.175952123483484 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 89.67514479979852 * MyConv, .Y = 17.174041210541134 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 100.60112284651962 * MyConv, .Y = 18.353889226302456 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 118.17218955071326 * MyConv, .Y = 19.076658716873794 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 150.59238301213207 * MyConv, .Y = 19.248848267587064 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 199.80950123690872 * MyConv, .Y = 19.415942050454035 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 249.8096493696949 * MyConv, .Y = 19.400773253144123 * MyConv})
            ' The last raw X of 300 ends the table at 300 × 0.03937 ≈ 11.81 in unit system 1, or
            ' at 3 × ConvDX otherwise.
            Out.Add(New MODgraphs.Dpoint With {.X = 300 * MyConv, .Y = 19.385604455834226 * MyConv})

            Return Out
        End Function
        ''' <summary>
        ''' Built the same way as EC2_SlabsReduceT60, with eight points over the same raw X span of
        ''' about 50 to 300, and both X and Y scaled by MyConv.
        ''' </summary>
        Public Function EC2_SlabsReduceT30(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            ' The raw Y values here run from about 8.54 to 13.47. They are not strictly
            ' increasing: the 199.88 point is slightly lower than the 151.06 point.
            Out.Add(New MODgraphs.Dpoint With {.X = 50.30633860192276 * MyConv, .Y = 8.53979587302058 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 65.91449775578829 * MyConv, .Y = 10.26429851719081 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 85.43514005954941 * MyConv, .Y = 11.350526612055049 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 110.82139629964297 * MyConv, .Y = 11.797887626468366 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 151.055001703527 * MyConv, .Y = 11.876694268742497 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 199.88327136445105 * MyConv, .Y = 11.861880990119545 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 249.87719792021562 * MyConv, .Y = 12.483801679825788 * MyConv})
            Out.Add(New MODgraphs.Dpoint With {.X = 300 * MyConv, .Y = 13.46977350496985 * MyConv})

            Return Out
        End Function
#End Region

#Region "Fc_theta"
        ''' <summary>
        ''' Returns the concrete strength ratio at Tcelcius. The strength band chooses the curve:
        ''' the normal-concrete curve up to 54, Class1 above 54 up to 60, Class2 above 60 up to 80,
        ''' and Class3 above 80.
        ''' </summary>
        Public Function EC2_FcTHETA_FckRatio(ByRef Tcelcius As Double, ByRef Fck As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Out As Double
            ' Fck is first passed with MyI through Return_FcMPA, and every band test below uses
            ' that returned value rather than Fck itself.
            Dim Fcm As Double = Return_FcMPA(Fck, MyI)

            ' Fcm of 54 exactly still takes the normal-concrete curve. A value such as 54.5 moves
            ' to Class1.
            If Fcm <= 54 Then
                Out = EC2_FireConcrete_FckNormalConcrete(Tcelcius, MyI)
            Else
                ' Worked case: Fcm = 70 fails the first test and the 54–60 test, then meets 60 <
                ' 70 ≤ 80, so EC2_FcTHETA_FckRatio_Class2 is used.
                If Fcm > 54 And Fcm <= 60 Then
                    Out = EC2_FcTHETA_FckRatio_Class1(Tcelcius)
                ElseIf Fcm > 60 And Fcm <= 80 Then
                    Out = EC2_FcTHETA_FckRatio_Class2(Tcelcius)
                Else
                    ' Everything above 80 lands here. So does a NaN Fcm, because every comparison
                    ' with NaN is False and only this Else remains.
                    Out = EC2_FcTHETA_FckRatio_Class3(Tcelcius)
                End If
            End If

            Return Out
        End Function
        ''' <summary>
        ''' Builds a fresh table of temperature in °C against ratio, from 1.0 at 0 down to 0.0 at
        ''' 1200. The ratio is then read at Tcelcius.
        ''' </summary>
        Public Function EC2_FcTHETA_FckRatio_Class1(ByRef Tcelcius As Double) As Double
            Dim Out As Double = 0
            Dim mylist As New List(Of MODgraphs.Dpoint)

            mylist.Add(New MODgraphs.Dpoint With {.X = 0, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 50, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 20, .Y = 1.0})

            mylist.Add(New MODgraphs.Dpoint With {.X = 100, .Y = 0.9})
            mylist.Add(New MODgraphs.Dpoint With {.X = 250, .Y = 0.9})

            mylist.Add(New MODgraphs.Dpoint With {.X = 300, .Y = 0.85})
            mylist.Add(New MODgraphs.Dpoint With {.X = 400, .Y = 0.75})

            mylist.Add(New MODgraphs.Dpoint With {.X = 800, .Y = 0.15})
            mylist.Add(New MODgraphs.Dpoint With {.X = 900, .Y = 0.08})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1000, .Y = 0.04})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1100, .Y = 0.01})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1200, .Y = 0.0})

            ' Out starts at 0. When Find_VALatX reports success, Out is returned; on failure the
            ' method returns 0 explicitly, so a failed lookup always yields a zero ratio.
            If Find_VALatX(mylist, Tcelcius, Out, 0) Then
                Return Out
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Six-point curve: 1.0 up to 20 °C, 0.75 from 50 to 400 °C, then 0.15 at 800 °C and 0.0 at
        ''' 1200 °C. A failed lookup returns 0.
        ''' </summary>
        Public Function EC2_FcTHETA_FckRatio_Class2(ByRef Tcelcius As Double) As Double
            Dim Out As Double = 0
            Dim mylist As New List(Of MODgraphs.Dpoint)

            mylist.Add(New MODgraphs.Dpoint With {.X = 0, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 20, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 50, .Y = 0.75})

            mylist.Add(New MODgraphs.Dpoint With {.X = 400, .Y = 0.75})
            mylist.Add(New MODgraphs.Dpoint With {.X = 800, .Y = 0.15})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1200, .Y = 0.0})

            If Find_VALatX(mylist, Tcelcius, Out, 0) Then
                Return Out
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Fourteen-point curve that falls faster in the 100–600 °C range than Class1, for example
        ''' 0.45 at 400 °C against Class1's 0.75. It shares Class1's values from 800 °C up to 1200
        ''' °C, and a failed lookup returns 0.
        ''' </summary>
        Public Function EC2_FcTHETA_FckRatio_Class3(ByRef Tcelcius As Double) As Double
            Dim Out As Double = 0
            Dim mylist As New List(Of MODgraphs.Dpoint)

            mylist.Add(New MODgraphs.Dpoint With {.X = 0, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 50, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 20, .Y = 1.0})
            mylist.Add(New MODgraphs.Dpoint With {.X = 100, .Y = 0.75})
            mylist.Add(New MODgraphs.Dpoint With {.X = 200, .Y = 0.7})

            mylist.Add(New MODgraphs.Dpoint With {.X = 300, .Y = 0.65})
            mylist.Add(New MODgraphs.Dpoint With {.X = 400, .Y = 0.45})
            mylist.Add(New MODgraphs.Dpoint With {.X = 500, .Y = 0.3})
            mylist.Add(New MODgraphs.Dpoint With {.X = 600, .Y = 0.25})

            mylist.Add(New MODgraphs.Dpoint With {.X = 800, .Y = 0.15})
            mylist.Add(New MODgraphs.Dpoint With {.X = 900, .Y = 0.08})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1000, .Y = 0.04})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1100, .Y = 0.01})
            mylist.Add(New MODgraphs.Dpoint With {.X = 1200, .Y = 0.0})

            If Find_VALatX(mylist, Tcelcius, Out, 0) Then
                Return Out
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns the Kc factor for a slab depth Hslab and fire duration Tmin. A Tmin of 30 or
        ''' less reads only the T30 table, 240 or more reads only the T240 table, and durations in
        ''' between read the two tables whose durations bracket Tmin.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc(ByRef Tmin As Double, ByRef Hslab As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Out As Double = 0
            Dim HmaxOut As Double
            If MyI.UnitSystem = 1 Then
                HmaxOut = 300 * 0.03937007874015748
            Else
                HmaxOut = 0.3 * MyI.ConvLD
            End If

            ' The slab thickness is capped before the lookup: 11.81 in unit system 1, 0.3 × ConvLD
            ' otherwise. Thicker slabs are read at the cap.
            Dim Hmax As Double = Math.Min(HmaxOut, Hslab)
            Dim L1, L2 As New List(Of MODgraphs.Dpoint)
            Dim A1 As Double
            Dim X1 As Double
            Dim X2 As Double
            Dim Y1 As Double
            Dim Y2 As Double

            ' Tmin of 240 or more reads T240 alone, without interpolation, so 300 and 240 give the
            ' same Kc.
            If Tmin >= 240 Then
                L1 = EC2_FireConcreteAdjust_Kc_T240(MyI)
                If Find_VALatX(L1, Hmax, A1, 0) Then
                    Return A1
                Else
                    ' T240's last X is 214.3 × MyConv, below the depth cap. A deeper slab, for
                    ' example 11 in unit system 1 against a last X of about 8.44, gets the last Y
                    ' of 1.0. Any other failed lookup returns 0.
                    Return If(Hmax > L1(L1.Count - 1).X, L1(L1.Count - 1).Y, 0)
                End If
            ElseIf Tmin <= 30 Then
                ' Tmin of 30 exactly is caught by this branch, so the band test for 30 ≤ Tmin < 60
                ' below only ever sees values above 30.
                L1 = EC2_FireConcreteAdjust_Kc_T30(MyI)
                If Find_VALatX(L1, Hmax, A1, 0) Then
                    Return A1
                Else
                    ' Here a failed lookup returns 0, with no end-of-table fallback, unlike the
                    ' Tmin ≥ 240 branch.
                    Return 0
                End If
            Else
                ' The bands are half-open, upper bound excluded, so for 30 < Tmin < 240 exactly
                ' one line assigns. L1 and X1 are always the longer duration and L2 and X2 the
                ' shorter. Example: Tmin = 100 gives X1 = 120 with the T120 table, and X2 = 90
                ' with the T90 table.
                If Tmin < 240 And Tmin >= 180 Then X1 = 240 : X2 = 180 : L1 = EC2_FireConcreteAdjust_Kc_T240(MyI) : L2 = EC2_FireConcreteAdjust_Kc_T180(MyI)
                If Tmin < 180 And Tmin >= 120 Then X1 = 180 : X2 = 120 : L1 = EC2_FireConcreteAdjust_Kc_T180(MyI) : L2 = EC2_FireConcreteAdjust_Kc_T120(MyI)
                If Tmin < 120 And Tmin >= 90 Then X1 = 120 : X2 = 90 : L1 = EC2_FireConcreteAdjust_Kc_T120(MyI) : L2 = EC2_FireConcreteAdjust_Kc_T90(MyI)
                If Tmin < 90 And Tmin >= 60 Then X1 = 90 : X2 = 60 : L1 = EC2_FireConcreteAdjust_Kc_T90(MyI) : L2 = EC2_FireConcreteAdjust_Kc_T60(MyI)
                If Tmin < 60 And Tmin >= 30 Then X1 = 60 : X2 = 30 : L1 = EC2_FireConcreteAdjust_Kc_T60(MyI) : L2 = EC2_FireConcreteAdjust_Kc_T30(MyI)

                ' A depth past the end of L1 reads its last value; any other failed lookup passes
                ' on whatever Y1 or Y2 then holds. A NaN Tmin matches no band, which
                ' leaves L1 and L2 as the empty lists from the Dim and X1 = X2 = 0.
                If Not Find_VALatX(L1, Hmax, Y1, 0) AndAlso L1.Count > 0 AndAlso Hmax > L1(L1.Count - 1).X Then Y1 = L1(L1.Count - 1).Y
                ' The Boolean result for L2 is ignored and no end-of-table fallback is applied to
                ' it. Y2 keeps whatever Find_VALatX leaves in it.
                Find_VALatX(L2, Hmax, Y2, 0)
                ' Both readings are combined at Tmin with their durations. For Tmin = 100, Y1
                ' comes from the 120 curve and Y2 from the 90 curve.
                Out = Find_VALinBetweenX(Tmin, X1, Y1, X2, Y2)
                Return Out
            End If
        End Function

        ''' <summary>
        ''' Only X is scaled by MyConv; the Y values are the Kc factors themselves. X rises in every
        ''' row and Y never falls, from about 0.029 to 1.0.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc_T240(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            Out.Add(New MODgraphs.Dpoint With {.X = 48.38709677419353 * MyConv, .Y = 0.029438822447102275})
            Out.Add(New MODgraphs.Dpoint With {.X = 58.064516129032235 * MyConv, .Y = 0.09383624655013789})
            Out.Add(New MODgraphs.Dpoint With {.X = 69.95967741935482 * MyConv, .Y = 0.19411223551057966})
            Out.Add(New MODgraphs.Dpoint With {.X = 80.84677419354836 * MyConv, .Y = 0.29254829806807736})
            Out.Add(New MODgraphs.Dpoint With {.X = 99.79838709677415 * MyConv, .Y = 0.4903403863845447})
            Out.Add(New MODgraphs.Dpoint With {.X = 119.758064516129 * MyConv, .Y = 0.6908923643054279})
            Out.Add(New MODgraphs.Dpoint With {.X = 130.44354838709677 * MyConv, .Y = 0.7957681692732291})
            Out.Add(New MODgraphs.Dpoint With {.X = 137.09677419354836 * MyConv, .Y = 0.8371665133394666})
            Out.Add(New MODgraphs.Dpoint With {.X = 147.9838709677419 * MyConv, .Y = 0.8831646734130636})
            Out.Add(New MODgraphs.Dpoint With {.X = 165.92741935483866 * MyConv, .Y = 0.9264029438822448})
            Out.Add(New MODgraphs.Dpoint With {.X = 186.89516129032256 * MyConv, .Y = 0.9632014719411224})
            ' This is the only Kc table that stops short of a raw X of 300. Depths beyond 214.3 ×
            ' MyConv rely on the last-point fallback in EC2_FireConcreteAdjust_Kc.
            Out.Add(New MODgraphs.Dpoint With {.X = 214.3145161290322 * MyConv, .Y = 1.0})

            Return Out
        End Function
        ''' <summary>
        ''' Thirteen points with Y climbing from about 0.134 to 1.0. The final raw X of
        ''' 299.99999999999994 brings the table's end to the depth cap in unit system 1, about
        ''' 11.81.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc_T180(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            Out.Add(New MODgraphs.Dpoint With {.X = 48.79032258064516 * MyConv, .Y = 0.13431462741490363})
            Out.Add(New MODgraphs.Dpoint With {.X = 68.14516129032256 * MyConv, .Y = 0.32750689972401104})
            Out.Add(New MODgraphs.Dpoint With {.X = 83.66935483870967 * MyConv, .Y = 0.4903403863845447})
            Out.Add(New MODgraphs.Dpoint With {.X = 94.5564516129032 * MyConv, .Y = 0.5952161913523459})

            Out.Add(New MODgraphs.Dpoint With {.X = 110.2822580645161 * MyConv, .Y = 0.7626494940202392})
            Out.Add(New MODgraphs.Dpoint With {.X = 116.53225806451613 * MyConv, .Y = 0.796688132474701})
            Out.Add(New MODgraphs.Dpoint With {.X = 123.79032258064512 * MyConv, .Y = 0.8537258509659614})
            Out.Add(New MODgraphs.Dpoint With {.X = 130.84677419354836 * MyConv, .Y = 0.8886844526218951})

            Out.Add(New MODgraphs.Dpoint With {.X = 141.73387096774192 * MyConv, .Y = 0.9273229070837167})
            Out.Add(New MODgraphs.Dpoint With {.X = 149.19354838709674 * MyConv, .Y = 0.9448022079116836})
            Out.Add(New MODgraphs.Dpoint With {.X = 158.26612903225802 * MyConv, .Y = 0.9650413983440662})
            Out.Add(New MODgraphs.Dpoint With {.X = 184.07258064516122 * MyConv, .Y = 0.9972401103955842})

            ' With ConvDX = 1 this point sits at X ≈ 3. In unit system 1 it sits at about 11.81,
            ' the same as the cap applied to Hslab.
            Out.Add(New MODgraphs.Dpoint With {.X = 299.99999999999994 * MyConv, .Y = 1.0})

            Return Out
        End Function
        ''' <summary>
        ''' Same layout as the T180 table. At equal depth the factor is higher, for example about
        ''' 0.298 against 0.134 at the first point, and it reaches 1.0 at a raw X of 299.8.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc_T120(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            Out.Add(New MODgraphs.Dpoint With {.X = 48.18548387096772 * MyConv, .Y = 0.298068077276909})
            Out.Add(New MODgraphs.Dpoint With {.X = 53.02419354838708 * MyConv, .Y = 0.34130634774609026})
            Out.Add(New MODgraphs.Dpoint With {.X = 57.86290322580644 * MyConv, .Y = 0.39466421343146274})
            Out.Add(New MODgraphs.Dpoint With {.X = 66.3306451612903 * MyConv, .Y = 0.49310027598896056})
            Out.Add(New MODgraphs.Dpoint With {.X = 74.79838709677418 * MyConv, .Y = 0.594296228150874})
            Out.Add(New MODgraphs.Dpoint With {.X = 84.4758064516129 * MyConv, .Y = 0.6908923643054279})
            Out.Add(New MODgraphs.Dpoint With {.X = 94.75806451612902 * MyConv, .Y = 0.7957681692732291})
            Out.Add(New MODgraphs.Dpoint With {.X = 113.3064516129032 * MyConv, .Y = 0.9061637534498621})
            Out.Add(New MODgraphs.Dpoint With {.X = 128.22580645161287 * MyConv, .Y = 0.953081876724931})
            Out.Add(New MODgraphs.Dpoint With {.X = 141.73387096774192 * MyConv, .Y = 0.9806807727690893})
            Out.Add(New MODgraphs.Dpoint With {.X = 156.45161290322577 * MyConv, .Y = 0.9981600735970562})
            Out.Add(New MODgraphs.Dpoint With {.X = 299.79838709677415 * MyConv, .Y = 1.0})

            Return Out
        End Function
        ''' <summary>
        ''' Ten points with Y from about 0.421 up to 1.0 at a raw X of 300. X is scaled by MyConv
        ''' and Y is left as given.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc_T90(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            Out.Add(New MODgraphs.Dpoint With {.X = 48.38709677419353 * MyConv, .Y = 0.42134314627414915})
            Out.Add(New MODgraphs.Dpoint With {.X = 62.49999999999998 * MyConv, .Y = 0.5970561177552899})
            Out.Add(New MODgraphs.Dpoint With {.X = 70.96774193548384 * MyConv, .Y = 0.6954921803127876})
            Out.Add(New MODgraphs.Dpoint With {.X = 80.84677419354836 * MyConv, .Y = 0.7976080956761731})
            Out.Add(New MODgraphs.Dpoint With {.X = 86.29032258064515 * MyConv, .Y = 0.8463661453541859})
            Out.Add(New MODgraphs.Dpoint With {.X = 92.74193548387098 * MyConv, .Y = 0.8896044158233671})
            Out.Add(New MODgraphs.Dpoint With {.X = 109.67741935483866 * MyConv, .Y = 0.9484820607175714})
            Out.Add(New MODgraphs.Dpoint With {.X = 122.17741935483869 * MyConv, .Y = 0.9797608095676174})
            Out.Add(New MODgraphs.Dpoint With {.X = 137.29838709677418 * MyConv, .Y = 0.9972401103955842})
            Out.Add(New MODgraphs.Dpoint With {.X = 300 * MyConv, .Y = 1.0})

            Return Out
        End Function
        ''' <summary>
        ''' Y reaches 1.0 at a raw X of 115.5 and is repeated at 300, so every depth from there to
        ''' the table end reads 1.0.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc_T60(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            Out.Add(New MODgraphs.Dpoint With {.X = 48.58870967741934 * MyConv, .Y = 0.6384544618215272})
            Out.Add(New MODgraphs.Dpoint With {.X = 66.73387096774192 * MyConv, .Y = 0.7985280588776449})
            Out.Add(New MODgraphs.Dpoint With {.X = 75.8064516129032 * MyConv, .Y = 0.8721251149954002})
            Out.Add(New MODgraphs.Dpoint With {.X = 81.65322580645159 * MyConv, .Y = 0.908003679852806})
            Out.Add(New MODgraphs.Dpoint With {.X = 89.31451612903226 * MyConv, .Y = 0.9457221711131555})
            Out.Add(New MODgraphs.Dpoint With {.X = 93.75 * MyConv, .Y = 0.9586016559337627})
            Out.Add(New MODgraphs.Dpoint With {.X = 105.04032258064515 * MyConv, .Y = 0.9935602575896965})
            Out.Add(New MODgraphs.Dpoint With {.X = 115.52419354838707 * MyConv, .Y = 1.0})
            Out.Add(New MODgraphs.Dpoint With {.X = 300 * MyConv, .Y = 1.0})

            Return Out
        End Function
        ''' <summary>
        ''' The shortest-duration table, with Y already 1.0 from a raw X of 87.7 to 300. It is the
        ''' L2 for 30 &lt; Tmin &lt; 60 and the sole table for Tmin ≤ 30.
        ''' </summary>
        Public Function EC2_FireConcreteAdjust_Kc_T30(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            Out.Add(New MODgraphs.Dpoint With {.X = 48.38709677419353 * MyConv, .Y = 0.8739650413983442})
            Out.Add(New MODgraphs.Dpoint With {.X = 59.072580645161274 * MyConv, .Y = 0.9254829806807728})
            Out.Add(New MODgraphs.Dpoint With {.X = 68.74999999999997 * MyConv, .Y = 0.9586016559337627})
            Out.Add(New MODgraphs.Dpoint With {.X = 81.04838709677418 * MyConv, .Y = 0.9944802207911684})
            Out.Add(New MODgraphs.Dpoint With {.X = 87.7016129032258 * MyConv, .Y = 1.0})
            Out.Add(New MODgraphs.Dpoint With {.X = 300 * MyConv, .Y = 1.0})

            Return Out
        End Function

        ''' <summary>
        ''' With no As clause the result type is Object. Callers such as EC2_FcTHETA_FckRatio
        ''' convert it when they assign it to a Double. Temperatures at or below 100 °C return 1,
        ''' and temperatures at or above 1200 °C return 0, without building the table.
        ''' </summary>
        Public Function EC2_FireConcrete_FckNormalConcrete(ByRef Tcelcius As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim Out As Double
            Dim Mylist As List(Of MODgraphs.Dpoint)

            ' Both ends are answered before the lookup, so the table is only consulted strictly
            ' between 100 and 1200 °C, where it has points at both ends.
            If Tcelcius <= 100 Then
                Return 1
            ElseIf Tcelcius >= 1200 Then
                Return 0
            Else
                Mylist = New List(Of MODgraphs.Dpoint)
                Mylist.Add(New MODgraphs.Dpoint With {.X = 100, .Y = 1.0})
                Mylist.Add(New MODgraphs.Dpoint With {.X = 200, .Y = 0.95})
                Mylist.Add(New MODgraphs.Dpoint With {.X = 400, .Y = 0.75})
                Mylist.Add(New MODgraphs.Dpoint With {.X = 800, .Y = 0.15})
                Mylist.Add(New MODgraphs.Dpoint With {.X = 900, .Y = 0.075})
                Mylist.Add(New MODgraphs.Dpoint With {.X = 1100, .Y = 0.025})
                Mylist.Add(New MODgraphs.Dpoint With {.X = 1200, .Y = 0.0})

                ' The success flag is not checked here. Out, never initialised beyond the Double
                ' default of 0, is returned as Find_VALatX leaves it.
                Find_VALatX(Mylist, Tcelcius, Out, 0)
                Return Out
            End If

        End Function

#End Region

        ''' <summary>
        ''' Reinforcement strength ratio from straight-line segments over Tcelcius. It is 1.0 up to
        ''' 350 °C and 0.0 from 1200 °C, with segments between. A NaN input fails every test and
        ''' falls to the final formula, which then returns NaN.
        ''' </summary>
        Public Function EC2_SteelStrengthAtTemperatureRatio(ByRef Tcelcius As Double) As Double

            If Tcelcius <= 350 Then
                Return 1.0
            ElseIf Tcelcius >= 1200 Then
                Return 0.0
            ElseIf Tcelcius > 350 And Tcelcius <= 500 Then
                ' Falls by 0.4 over 350–500 °C. Example: 425 °C gives 1.0 − 0.4 × 75 / 150 = 0.8,
                ' and 500 °C gives 0.6.
                Return 1.0 - 0.4 * (Tcelcius - 350) / (500 - 350)
            ElseIf Tcelcius > 500 And Tcelcius < 700 Then
                ' Covers temperatures just above 500 and below 700 °C, starting from 0.61.
                ' Example: 600 °C gives 0.61 − 0.5 × 100 / 200 = 0.36.
                Return 0.61 - 0.5 * (Tcelcius - 500) / (700 - 500)
            Else
                ' Reached for 700 up to but not including 1200 °C. Example: 950 °C gives 0.1 − 0.1
                ' × 250 / 500 = 0.05, and 700 °C gives 0.1.
                Return 0.1 - 0.1 * (Tcelcius - 700) / (1200 - 700)
            End If
        End Function
        ''' <summary>
        ''' Returns a slab temperature in °C at depth xDX for fire duration Tmin. It uses the same
        ''' duration bands as EC2_FireConcreteAdjust_Kc, but reads temperature-profile tables
        ''' instead of Kc tables.
        ''' </summary>
        Public Function EC2_TemperatureProfileSlabCelcius(ByRef Tmin As Double, ByRef xDX As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Out As Double = 0
            Dim xMax As Double = xDX
            Dim xMaxLimiter As Double

            If MyI.UnitSystem = 1 Then
                xMaxLimiter = 3.937007874015748
            Else
                xMaxLimiter = 0.1 * MyI.ConvLD
            End If

            ' Depths are capped at 3.937007874015748 in unit system 1, or 0.1 × ConvLD otherwise.
            ' In unit system 1 the cap equals the R240 table's last X, 100 × 0.03937.
            xMax = Math.Min(xMax, xMaxLimiter)

            Dim L1, L2 As New List(Of MODgraphs.Dpoint)
            Dim A1 As Double
            Dim X1 As Double
            Dim X2 As Double
            Dim Y1 As Double
            Dim Y2 As Double

            ' Tmin of 240 or more reads only R240. A failed lookup there returns 100, while the
            ' Tmin ≤ 30 branch returns 0 on failure.
            If Tmin >= 240 Then
                L1 = EC2_TemperatureProfileSlab_R240(MyI)
                If Find_VALatX(L1, xMax, A1, 0) Then
                    Return A1
                Else
                    ' Unlike the Kc method, this fallback does not use the table's last point. It
                    ' returns the fixed value 100.
                    Return 100
                End If
            ElseIf Tmin <= 30 Then
                L1 = EC2_TemperatureProfileSlab_R30(MyI)
                If Find_VALatX(L1, xMax, A1, 0) Then
                    Return A1
                Else
                    Return 0
                End If
            Else
                ' Half-open bands as in EC2_FireConcreteAdjust_Kc: the longer duration goes to X1
                ' and L1, the shorter to X2 and L2. Example: Tmin = 75 gives X1 = 90 with R90, and
                ' X2 = 60 with R60.
                If Tmin < 240 And Tmin >= 180 Then X1 = 240 : X2 = 180 : L1 = EC2_TemperatureProfileSlab_R240(MyI) : L2 = EC2_TemperatureProfileSlab_R180(MyI)
                If Tmin < 180 And Tmin >= 120 Then X1 = 180 : X2 = 120 : L1 = EC2_TemperatureProfileSlab_R180(MyI) : L2 = EC2_TemperatureProfileSlab_R120(MyI)
                If Tmin < 120 And Tmin >= 90 Then X1 = 120 : X2 = 90 : L1 = EC2_TemperatureProfileSlab_R120(MyI) : L2 = EC2_TemperatureProfileSlab_R90(MyI)
                If Tmin < 90 And Tmin >= 60 Then X1 = 90 : X2 = 60 : L1 = EC2_TemperatureProfileSlab_R90(MyI) : L2 = EC2_TemperatureProfileSlab_R60(MyI)
                If Tmin < 60 And Tmin >= 30 Then X1 = 60 : X2 = 30 : L1 = EC2_TemperatureProfileSlab_R60(MyI) : L2 = EC2_TemperatureProfileSlab_R30(MyI)

                ' Neither lookup's Boolean result is checked, and there is no end-of-table
                ' fallback. Y1 and Y2 hold whatever Find_VALatX leaves in them.
                Find_VALatX(L1, xMax, Y1, 0)
                Find_VALatX(L2, xMax, Y2, 0)
                ' The two profile temperatures at depth xMax are combined at Tmin using the band
                ' ends X1 and X2.
                Out = Find_VALinBetweenX(Tmin, X1, Y1, X2, Y2)
                Return Out
            End If
        End Function
        ''' <summary>
        ''' Temperature in °C against depth for the 240 case. X rises from 0 to 100 × MyConv and
        ''' temperature falls steadily, from 1129.251 at the surface to 297.778 at the deepest
        ''' point.
        ''' </summary>
        Public Function EC2_TemperatureProfileSlab_R240(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim Out As New List(Of MODgraphs.Dpoint)
            Dim MyConv As Double = 0.01

            If MyI.UnitSystem = 1 Then
                MyConv = 0.03937007874015748
            Else
                MyConv *= MyI.ConvDX
            End If

            ' The surface point has X = 0 and needs no scaling. Its 1129.251 is the highest value
            ' in the table.
            Out.Add(New MODgraphs.Dpoint With {.X = 0, .Y = 1129.251})
            Out.Add(New MODgraphs.Dpoint With {.X = 2.394 * MyConv, .Y = 1101.754})
            Out.Add(New MODgraphs.Dpoint With {.X = 4.319 * MyConv, .Y = 1071.793})
            Out.Add(New MODgraphs.Dpoint With {.X = 5.987 * MyConv, .Y = 1047.38})
            Out.Add(New MODgraphs.Dpoint With {.X = 7.447 * MyConv, .Y = 1025.722})
            Out.Add(New MODgraphs.Dpoint With {.X = 8.798 * MyConv, .Y = 1006.304})
            Out.Add(New MODgraphs.Dpoint With {.X = 9.734 * MyConv, .Y = 993.67})
            Out.Add(New MODgraphs.Dpoint With {.X = 11.549 * MyConv, .Y = 969.718})
            Out.Add(New MODgraphs.Dpoint With {.X = 13.077 * MyConv, .Y = 949.855})
            Out.Add(New MODgraphs.Dpoint With {.X = 14.745 * MyConv, .Y = 928.572})
            Out.Add(New MODgraphs.Dpoint With {.X = 16.518 * MyConv, .Y = 905.692})
            Out.Add(New MODgraphs.Dpoint With {.X = 18.162 * MyConv, .Y = 883.738})
            Out.Add(New MODgraphs.Dpoint With {.X = 19.854 * MyConv, .Y = 863.805})
            Out.Add(New MODgraphs.Dpoint With {.X = 21.731 * MyConv, .Y = 841.993})
            Out.Add(New MODgraphs.Dpoint With {.X = 23.754 * MyConv, .Y = 820.182})
            Out.Add(New MODgraphs.Dpoint With {.X = 25.573 * MyConv, .Y = 800.219})
            Out.Add(New MODgraphs.Dpoint With {.X = 27.502 * MyConv, .Y = 778.706})
            Out.Add(New MODgraphs.Dpoint With {.X = 29.013 * MyConv, .Y = 762.114})
            Out.Add(New MODgraphs.Dpoint With {.X = 31.235 * MyConv, .Y = 739.461})
            Out.Add(New MODgraphs.Dpoint With {.X = 33.56 * MyConv, .Y = 718.581})
            Out.Add(New MODgraphs.Dpoint With {.X = 35.702 * MyConv, .Y = 697.487})
            Out.Add(New MODgraphs.Dpoint With {.X = 37.879 * MyConv, .Y = 678.034})
            Out.Add(New MODgraphs.Dpoint With {.X = 39.907 * MyConv, .Y = 657.82})
            Out.Add(New MODgraphs.Dpoint With {.X = 41.927 * MyConv, .Y = 639.5})
            Out.Add(New MODgraphs.Dpoint With {.X = 43.642 * MyConv, .Y = 624.902})
            Out.Add(New MODgraphs.Dpoint With {.X = 45.92 * MyConv, .Y = 605.828})
            Out.Add(New MODgraphs.Dpoint With {.X = 48.111 * MyConv, .Y = 588.454})
            Out.Add(New MODgraphs.Dpoint With {.X = 50.375 * MyConv, .Y = 568.409})
            Out.Add(New MODgraphs.Dpoint With {.X = 52.688 * MyConv, .Y = 551.006})
            Out.Add(New MODgraphs.Dpoint With {.X = 54.887 * MyConv, .Y = 536.329})
            Out.Add(New MODgraphs.Dpoint With {.X = 57.18 * MyConv, .Y = 520.305})
            Out.Add(New MODgraphs.Dpoint With {.X = 59.594 * MyConv, .Y = 503.081})
            Out.Add(New MODgraphs.Dpoint With {.X = 61.747 * MyConv, .Y = 489.055})
            Out.Add(New MODgraphs.Dpoint With {.X = 64.218 * MyConv, .Y = 471.741})
            Out.Add(New MODgraphs.Dpoint With {.X = 66.356 * MyConv, .Y = 458.026})
            Out.Add(New MODgraphs.Dpoint With {.X = 68.649 * MyConv, .Y = 442.912})
            Out.Add(New MODgraphs.Dpoint With {.X = 70.943 * MyConv, .Y = 428.799})
            Out.Add(New MODgraphs.Dpoint With {.X = 73.237 * MyConv, .Y = 416.872})
            Out.Add(New MODgraphs.Dpoint With {.X = 75.771 * MyConv, .Y = 403.579})
            Out.Add(New MODgraphs.Dpoint With {.X = 77.584 * MyConv, .Y = 393.29})
            Out.Add(New MODgraphs.Dpoint With {.X = 80.272 * MyConv, .Y = 380.22})
            Out.Add(New MODgraphs.Dpoint With {.X = 82.412 * MyConv, .Y = 368.069})
            Out.Add(New MODgraphs.Dpoint With {.X = 84.706 * MyConv, .Y = 357.781})
            Out.Add(New MODgraphs.Dpoint With {.X = 87 * MyConv, .Y = 347.674})
            Out.Add(New MODgraphs.Dpoint With {.X = 89.294 * MyConv, .Y = 337.659})
            Out.Add(New MODgraphs.Dpoint With {.X = 91.587 * MyConv, .Y = 328.645})
            Out.Add(New MODgraphs.Dpoint With {.X = 93.881 * MyConv, .Y = 319.587})
            Out.Add(New MODgraphs.Dpoint With {.X = 96.175 * MyConv, .Y = 310.968})
            Out.Add(New MODgraphs.Dpoint With {.X = 98.228 * MyConv, .Y = 304.032})
            ' The last depth is 100 × MyConv: about 3.937 in unit system 1, which matches the
            ' caller's cap, or ConvDX otherwise.
            Out.Add(New MODgraphs.Dpoint With {.X = 100 * MyConv, .Y = 297.778})

            Return Out
        End Function

#End Region

    End Class

End Module
