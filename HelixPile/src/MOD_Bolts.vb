''' <summary>
''' Models a steel bolt or threaded bar as a record of geometry (diameter, head size, area) plus
''' material strengths and an integer ASTM type code, and computes its capacities under ASD, LRFD
''' interaction and EN1993 rules. The type code picks tabulated stresses in ksi; a code of zero
''' falls back to formulas on the bolt's own Fy or Fu. The LRFD methods convert inputs into the base
''' unit set at index 0 of UnitConvert when the project uses another system, compute in ksi, then
''' convert results back. Calculation steps are appended as report rows to a MyXML_Result as they
''' are computed. Shared helpers fill a bolt list with default catalogue entries, and paired methods
''' write and read bolts as XML elements.
''' </summary>
Module MOD_Bolts
    ''' <summary>
    ''' Bolt carries only value fields plus a String, and its capacity methods read those fields
    ''' without changing them; only ModifyUnits and ReadFromXML mutate the instance.
    ''' </summary>
    Public Class Bolt
        Public Name As String = "New Bolt"
        Public Diam As Double = 1.0  'Nominal Diam of threaded portion of bolt
        Public HeadDiam As Double = 1.5  'Diam of head
        Public HeadThick As Double = 0.5  'Thick of head
        ''' <summary>
        ''' Net tensile area used directly in every force calculation; the default catalogue sets it
        ''' to the gross area pi/4 x Diam^2, scaled to project units.
        ''' </summary>
        Public Ast As Double
        Public Fy As Double    'Ystress
        Public Fu As Double    'Ultimate Strength
        ''' <summary>
        ''' Holds one of the type constants below; any value outside 0..7 matches no Select Case
        ''' branch, so the strength functions that assign by function name return 0 for it.
        ''' </summary>
        Public ASTM_Type As Integer
        ''' <summary>
        ''' Zero selects the material-based formulas (0.6 Fy, 0.4 Fu, 0.6 Fu or Fu itself) instead
        ''' of tabulated stresses, and is also the boundary tested by FTensionBoltULT.
        ''' </summary>
        Public Const Type_NotDefined = 0
        Public Const Type_A325X As Integer = 1
        Public Const Type_A490X As Integer = 2
        Public Const Type_A325N As Integer = 3
        Public Const Type_A490N As Integer = 4
        Public Const Type_Grade60 As Integer = 5
        Public Const TYPE_A307 As Integer = 6 'Grade A
        Public Const TYPE_A449 As Integer = 7
        ''' <summary>
        ''' Field-by-field copy; all fields are Double, Integer or an immutable String, so changing
        ''' the clone never affects the source bolt.
        ''' </summary>
        Public Function Clone() As Bolt
            Return New Bolt With {.Name = Name,
                              .Diam = Diam,
                              .HeadDiam = HeadDiam,
                              .HeadThick = HeadThick,
                              .Ast = Ast,
                              .Fy = Fy,
                              .Fu = Fu,
                              .ASTM_Type = ASTM_Type}
        End Function
        ''' <summary>
        ''' Tension force ultimate strength will be given by
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FTensionBoltULT(ByRef MyXMLR As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            ' Strength reduction factor applied to the LRFD tension stress; 0.75 for every coded
            ' type except Grade60, which uses 0.9.
            Dim ftu As Double = 3 / 4
            Dim Ftension As Double
            Dim Cconv As Double

            ' Coded bolts use the tabulated LRFD stress with zero shear; type 0 (or a negative
            ' code) uses 0.75 x A x Fu with the project conversion factors instead.
            If ASTM_Type > 0 Then
                If ASTM_Type = Type_Grade60 Then
                    ftu = 0.9
                End If
                ' FTensionBoltLRFD returns stress in project units, so the stress is first taken
                ' back to base ksi and the area to base units, giving a force in kips. Example:
                ' A325N, 1 in bolt, Ast = 0.7854: sqrt(90^2 - 0) = 90 ksi, x 0.75 = 67.5 ksi, x
                ' 0.7854 = 53.01 kips. With UnitSystem = 1 all ratios are
                ' UnitConvert(0)/UnitConvert(0) = 1.
                Ftension = FTensionBoltLRFD(ASTM_Type, 0, ftu, MyXMLR, MyI) * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc * Ast * UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
                ' The report line shows the base-unit force before it is converted, which is why
                ' its unit label is fixed as kips.
                MyXMLR.Add_SimpleEqual("Design bolt tension F", "t.bolts", "A x ft = " & Math.Round(Ftension, 2), "kips")
                ' Force ratio from the base unit set to the project's, so the returned value and
                ' the second report line are in MyI.UnitF.
                Cconv = UnitConvert(0).F / UnitConvert(MyI.UnitSystem - 1).F
                Ftension *= Cconv
                MyXMLR.Add_SimpleEqual("Design bolt tension F", "t.bolts", Math.Round(Ftension, MyI.RoundF), MyI.UnitF)
            Else
                ' This branch does no UnitSystem test; it relies on the project factors ConvAE and
                ' ConvE to bring area and stress together.
                Ftension = Ast * MyI.ConvAE * Fu * 0.75 * MyI.ConvE
                MyXMLR.Add_SimpleEqual("Design bolt tension F", "t.bolts", "0.75 x A x fu = " & Math.Round(Ftension, MyI.RoundF), MyI.UnitF)
            End If

            Return Ftension
        End Function
        ''' <summary>
        ''' Devuelve una descripcion de texto del TIPO ASTM DEL PERNO
        ''' </summary>
        ''' <param name="ASTM1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Return_ASTM_DES(ByRef ASTM1 As Integer)
            ' Codes with no matching case, including Type_NotDefined, give an empty string; the
            ' text is used as the prefix of default catalogue names.
            Dim M As String = ""
            Select Case ASTM1
                Case Type_A325N
                    M = "A325N"
                Case Type_A325X
                    M = "A325X"
                Case Type_A490N
                    M = "A490N"
                Case Type_A490X
                    M = "A490X"
                Case Type_Grade60
                    M = "Fy= 60ksi"
                Case TYPE_A307
                    M = "A307"
                Case TYPE_A449
                    M = "A449"
            End Select
            Return M
        End Function
        ''' <summary>
        ''' Calculate Tension stress under ASD method
        ''' </summary>
        ''' <param name="MyShearStress">Indicate the SHEAR STRESS before tension is to be applied</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FTensionBoltASD(ByVal MyType As Integer, ByVal MyShearStress As Double) As Double
            ' Each case evaluates the elliptical interaction sqrt(F^2 - k x fv^2) in ksi and
            ' clamps it to 0 when shear is too large for a real root. Example, A325X with fv = 20
            ' ksi: 44^2 - 2.15 x 400 = 1936 - 860 = 1076, sqrt = 32.80 ksi. No unit conversion is
            ' done here, so MyShearStress must be in ksi.
            Select Case MyType
                Case Type_NotDefined
                    ' Uses 0.6 Fy as the base tension stress, so Fy must be set on the bolt and be
                    ' in the same units as MyShearStress.
                    FTensionBoltASD = Math.Pow(0.6 * Fy, 2) - 2.15 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
                Case Type_A325X
                    FTensionBoltASD = Math.Pow(44, 2) - 2.15 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
                Case Type_A490X
                    FTensionBoltASD = Math.Pow(54, 2) - 1.82 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
                Case Type_A325N
                    FTensionBoltASD = Math.Pow(44, 2) - 4.39 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
                Case Type_A490N
                    FTensionBoltASD = Math.Pow(54, 2) - 3.75 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
                ' Grade60 and A307 share the same 39.6 ksi base stress and thread-included
                ' coefficient.
                Case Type_Grade60, TYPE_A307
                    FTensionBoltASD = Math.Pow(39.6, 2) - 4.39 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
                Case TYPE_A449
                    FTensionBoltASD = Math.Pow(59.400000000000006, 2) - 4.39 * Math.Pow(MyShearStress, 2)
                    If FTensionBoltASD >= 0 Then
                        FTensionBoltASD = Math.Pow(FTensionBoltASD, 1 / 2)
                    Else
                        FTensionBoltASD = 0
                    End If
            End Select
        End Function
        ''' <summary>
        ''' calculate shear force ASD
        ''' </summary>
        ''' <param name="MyType">Delivered for table lockup MyType=1 A325X-TYPE, MyType=2 A490X, MyType=0 is any value</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FShearBoltASD(ByVal MyType As Double) As Double
            ' MyType is a Double compared against Integer constants, so only exact whole values
            ' 0..7 match; anything else leaves the result at 0.
            Select Case MyType
                Case Type_NotDefined
                    'Consider the bolt in shear only Table 6.1 (NDS), 
                    FShearBoltASD = Fu * 0.4
                Case Type_A325X
                    'Threads are excluded in shear plane
                    FShearBoltASD = 30   'ksi
                Case Type_A490X
                    'Threads are excluded in shear plane
                    FShearBoltASD = 40 'ksi
                Case Type_A325N
                    FShearBoltASD = 21   'ksi
                Case Type_A490N
                    FShearBoltASD = 28   'ksi
                Case Type_Grade60
                    FShearBoltASD = 24   'ksi
                Case TYPE_A307
                    FShearBoltASD = 18   'ksi
                Case TYPE_A449
                    FShearBoltASD = 36
            End Select
        End Function
        ''' <summary>
        ''' Calculate tension allowable AISC360
        ''' </summary>
        ''' <param name="MyType">MyType=0 for thread in the shear plane</param>
        ''' <param name="MyShearStressB">Defined the maximum SHEAR STRESS to be taken into consideration</param>
        ''' <param name="MyFreduction"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FTensionBoltLRFD(ByVal MyType As Integer, ByVal MyShearStressB As Double, ByVal MyFreduction As Double, ByRef MyXMLR As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim Mystr As String
            ' Local copies are converted so the bolt's own Fu and the caller's shear stress are
            ' left unchanged.
            Dim tmyfu As Double = Fu
            Dim myShearStress As Double = MyShearStressB
            ' Project stresses are taken into base units so that the ksi constants in every case
            ' apply; systems 0 and 1 are left unconverted.
            If MyI.UnitSystem > 1 Then
                myShearStress *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                tmyfu *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If

            ' Each case computes sqrt(Fnt^2 - k x fv^2) in ksi and clamps to 0. Example, A490N
            ' with fv = 30 ksi: 113^2 - 3.54 x 900 = 12769 - 3186 = 9583, sqrt = 97.89 ksi.
            ' Unmatched codes leave the value at 0 and still reach the summary row below.
            Select Case MyType
                Case Type_NotDefined
                    ' Type 0 uses the bolt's converted Fu as the base stress with the 3.54
                    ' coefficient and adds no report row inside the case.
                    FTensionBoltLRFD = Math.Pow(tmyfu, 2) - 3.54 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                    Else
                        FTensionBoltLRFD = 0
                    End If
                Case Type_A325X
                    'Threads are excluded in shear plane
                    MyXMLR.Add_SimpleText("Bolts are A325X (threads excluded in shear plane), with area A= " & Math.Round(Ast, MyI.RoundA) & MyI.UnitA)

                    FTensionBoltLRFD = Math.Pow(90, 2) - 2.25 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        ' Appends a pre-built report row in the report's own element markup (text,
                        ' subscript and exponent items); the rounded stress is labelled ksi
                        ' because it is still in base units here.
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.bolts'/><x v='= (90'/><e v='2'/><x v='- 2.25 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        ' A negative radicand means the shear alone uses up the capacity, so the
                        ' reported and returned tension stress is zero.
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
                    'Threads are excluded in shear plane
                Case Type_A490X
                    MyXMLR.Add_SimpleText("Bolts are A490X (threads excluded in shear plane), with area A= " & Math.Round(Ast, MyI.RoundA) & MyI.UnitA)

                    FTensionBoltLRFD = Math.Pow(113, 2) - 2.27 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.bolts'/><x v='= (113'/><e v='2'/><x v='- 2.27 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
                Case Type_A325N
                    'Threads are included in shear plane
                    MyXMLR.Add_SimpleText("Bolts are A325N (threads included in shear plane), with area A= " & Math.Round(Ast, MyI.RoundA) & MyI.UnitA)

                    FTensionBoltLRFD = Math.Pow(90, 2) - 3.25 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.bolts'/><x v='= (90'/><e v='2'/><x v='- 3.25 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
                Case Type_A490N
                    'Threads are included in shear plane
                    MyXMLR.Add_SimpleText("Bolts are A490N (threads included in shear plane), with area A= " & Math.Round(Ast, MyI.RoundA) & MyI.UnitA)

                    FTensionBoltLRFD = Math.Pow(113, 2) - 3.54 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.bolts'/><x v='= (113'/><e v='2'/><x v='- 3.54 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
                ' Grade60 and A307 add no descriptive line, and their rows use a separate
                ' subscript label, 't.studs'.
                Case Type_Grade60
                    'Threads are included in shear plane

                    FTensionBoltLRFD = Math.Pow(60, 2) - 3.54 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.studs'/><x v='= (60'/><e v='2'/><x v='- 3.54 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
                Case TYPE_A307
                    'Threads are included in shear plane

                    FTensionBoltLRFD = Math.Pow(60, 2) - 3.54 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.studs'/><x v='= (60'/><e v='2'/><x v='- 3.54 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
                Case TYPE_A449
                    'Threads are included in shear plane

                    FTensionBoltLRFD = Math.Pow(90, 2) - 3.54 * Math.Pow(myShearStress, 2)
                    If FTensionBoltLRFD >= 0 Then
                        FTensionBoltLRFD = Math.Pow(FTensionBoltLRFD, 1 / 2)
                        MyXMLR.MyRow.Add("<row><c><x v='Design tension f'/><s v='t.studs'/><x v='= (90'/><e v='2'/><x v='- 3.54 " & GREEK_Sigma & "'/><s v='shear'/><e v='2'/><x v=')'/><e v='2'/><x v='= " & Math.Round(FTensionBoltLRFD, 2) & "ksi'/></c></row>")
                    Else
                        FTensionBoltLRFD = 0
                        MyXMLR.Add_SimpleEqual("Shear stress exceeds permissible values, tension strength f", "t", 0, "ksi")
                    End If
            End Select

            ' The summary row shows factor x stress in ksi before the result is converted back to
            ' project units.
            Mystr = Math.Round(MyFreduction, 3) & " x " & Math.Round(FTensionBoltLRFD, 2) & "ksi = " & Math.Round(FTensionBoltLRFD * MyFreduction, 2)
            MyXMLR.Add_SimpleEqual("f", "t", Mystr, " ksi")
            If MyI.UnitSystem > 1 Then
                ' Reverses the conversion at the top, so callers receive a project-unit stress
                ' already multiplied by MyFreduction.
                FTensionBoltLRFD *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            Return FTensionBoltLRFD * MyFreduction
        End Function
        ''' <summary>
        ''' calculate shear force AISC360 
        ''' </summary>
        ''' <param name="MyType">Delivered for table lockup MyType=1 A325X-TYPE, MyType=2 A490X, MyType=0 is any value</param>
        ''' <param name="MyFreduction"></param>
        ''' <returns></returns>
        ''' <remarks>NOTE, Tu BOLT STRENGTH IS OBTAINED AS Tu=Sum[fu*sin(teta)/n]</remarks>
        Public Function FShearBoltLRFD(ByVal MyType As Double, ByVal MyFreduction As Double) As Double
            ' This overload has no Type_NotDefined case, so type 0 returns 0 whatever Fu is, and
            ' the ksi constants are returned without unit conversion.
            Select Case MyType
                Case Type_A325X
                    'Threads are excluded in shear plane
                    FShearBoltLRFD = 60   'ksi
                Case Type_A490X
                    'Threads are excluded in shear plane
                    FShearBoltLRFD = 75 'ksi
                Case Type_A325N
                    FShearBoltLRFD = 48   'ksi
                Case Type_A490N
                    FShearBoltLRFD = 60   'ksi
                Case Type_Grade60
                    FShearBoltLRFD = 36   'ksi
                Case TYPE_A307
                    FShearBoltLRFD = 18   'ksi
                Case TYPE_A449
                    FShearBoltLRFD = 54  'ksi
            End Select

            ' Multiplying by the reduction factor also covers the unmatched case, which stays 0.
            ' Example: A325N with 0.75 gives 48 x 0.75 = 36 ksi.
            FShearBoltLRFD *= MyFreduction
        End Function
        ''' <summary>
        ''' calculate shear force AISC360 
        ''' </summary>
        ''' <param name="MyType">Delivered for table lockup MyType=1 A325X-TYPE, MyType=2 A490X, MyType=0 is any value</param>
        ''' <param name="MyFreduction"></param>
        ''' <returns></returns>
        ''' <remarks>NOTE, Tu BOLT STRENGTH IS OBTAINED AS Tu=Sum[fu*sin(teta)/n]</remarks>
        Public Function FShearBoltLRFD(ByVal MyType As Double, ByVal MyFreduction As Double, ByRef MyI As ProjectInformation) As Double
            ' Cconv converts the tabulated base ksi value into project stress units; it stays 1
            ' for type 0 because 0.6 Fu is already in the bolt's own units.
            Dim Cconv As Double = 1.0
            Select Case MyType
                Case Type_NotDefined
                    FShearBoltLRFD = 0.6 * Fu   'MyFU es asumido a los valores de las tablas publicadas 1401/USA
                Case Type_A325X
                    'Threads are excluded in shear plane
                    FShearBoltLRFD = 60   'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
                Case Type_A490X
                    'Threads are excluded in shear plane
                    FShearBoltLRFD = 75 'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
                Case Type_A325N
                    FShearBoltLRFD = 48   'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
                Case Type_A490N
                    FShearBoltLRFD = 60   'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
                Case Type_Grade60
                    FShearBoltLRFD = 36   'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
                Case TYPE_A307
                    FShearBoltLRFD = 18   'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
                Case TYPE_A449
                    FShearBoltLRFD = 54 'ksi
                    If MyI.UnitSystem > 1 Then
                        Cconv = UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
                    End If
            End Select

            ' Example with UnitSystem = 1 and factor 0.75: A490X gives 75 x 0.75 x 1 = 56.25 ksi.
            Return FShearBoltLRFD * MyFreduction * Cconv
        End Function
        ''' <summary>
        ''' Incorporate most commercial bolts to disc existing bolts in system
        ''' </summary>
        ''' <param name="B"></param>
        ''' <remarks></remarks>
        Public Shared Sub SetDefaultAllAstmBolts(ByRef B As List(Of Bolt), ByRef MyI As ProjectInformation)
            ' Entries are appended in this order: 7 Grade60 rebar-sized bars, then 8 sizes each of
            ' A325N, A490N and A307, 31 in all; existing entries are kept and duplicates are not
            ' checked.
            SetDefaultUSbarSize(B, Bolt.Type_Grade60, MyI)
            SetDefaultASTMbolts(B, Bolt.Type_A325N, MyI)
            SetDefaultASTMbolts(B, Bolt.Type_A490N, MyI)
            SetDefaultASTMbolts(B, Bolt.TYPE_A307, MyI)
        End Sub
        ''' <summary>
        ''' Incorporate most commercial bolts to disc existing bolts in system
        ''' </summary>
        ''' <param name="B"></param>
        ''' <remarks></remarks>
        Public Shared Sub SetDefaultASTMbolts(ByRef B As List(Of Bolt), ByRef ASTM_TYPE1 As Integer, MyI As ProjectInformation)
            ' Factors from inches and square inches to project units; both stay 1 for unit systems
            ' 0 and 1.
            Dim cconvd As Double = 1.0
            Dim cconva As Double = 1.0
            If MyI.UnitSystem > 1 Then
                cconvd = UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                cconva = UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
            End If

            ' Eight sizes, from 0.625 in at i = 0 to 1.5 in at i = 7, in 1/8 in steps.
            For i = 0 To 7
                Dim Bx As New MOD_Bolts.Bolt
                'Regular Bolt definition
                Bx.Diam = 0.625 + 0.125 * i 'Nominal Diam of threaded portion of bolt
                Bx.HeadDiam = Bx.Diam + 0.5 'Diam of head
                Bx.HeadThick = 1.0  'Thick of head
                ' Gross area from the nominal inch diameter, e.g. 0.75 in gives pi/4 x 0.5625 =
                ' 0.4418 in^2.
                Bx.Ast = Math.PI / 4 * Bx.Diam ^ 2
                ' Fy and Fu stay at their zero defaults; for these coded types the strength
                ' methods use tabulated stresses instead.
                Bx.ASTM_Type = ASTM_TYPE1
                ' The name is built before conversion, so it always shows the inch diameter, e.g.
                ' "A325N-0.75in".
                Bx.Name = Bx.Return_ASTM_DES(ASTM_TYPE1) & "-" & Bx.Diam & "in"

                ' Geometry and area are converted only after naming, so stored values are in
                ' project units.
                Bx.Diam *= cconvd
                Bx.HeadDiam *= cconvd
                Bx.HeadThick *= cconvd
                Bx.Ast *= cconva

                B.Add(Bx)
            Next
        End Sub
        ''' <summary>
        ''' Incorporate most commercial bolts to disc existing bolts in system
        ''' </summary>
        ''' <param name="B"></param>
        ''' <remarks></remarks>
        Public Shared Sub SetDefaultUSbarSize(ByRef B As List(Of Bolt), ByRef ASTM_TYPE1 As Integer, MyI As ProjectInformation)
            Dim crebar As Rebar

            Dim ccon As Double = 1.0
            Dim xcon As Double = 1.0
            If MyI.UnitSystem > 1 Then
                ' Same inch-to-project factors as in SetDefaultASTMbolts; here they are applied
                ' only to the head dimensions.
                ccon = UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                xcon = UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
            End If

            ' Starts at -1 and is incremented before use, so it runs 0..6 in step with the seven
            ' entries of SarrayUSa.
            Dim MyDiam As Integer = -1
            Dim SarrayUSa() As String = {"#3", "#4", "#6", "#7", "#8", "#9", "#10"}
            For i = 0 To 6
                Dim Bx As New MOD_Bolts.Bolt
                MyDiam += 1
                ' The bar designation is looked up in the project rebar table; diameter and area
                ' are then taken from that record as they are.
                crebar = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), SarrayUSa(MyDiam))
                Bx.Name = crebar.Name & "/Diam.= " & Math.Round(crebar.D, 3) & MyI.UnitD
                Bx.Diam = crebar.D
                ' Head diameter is bar diameter plus 0.5 in and head thickness is 1 in, both
                ' converted with ccon and rounded to 3 decimals.
                Bx.HeadDiam = Bx.Diam + Math.Round((1 / 2) * ccon, 3)   'Diam of head
                Bx.HeadThick = Math.Round(1 * ccon, 3)  'Thick of head
                Bx.Ast = crebar.Ast
                Bx.ASTM_Type = ASTM_TYPE1
                B.Add(Bx)
            Next
        End Sub
        ''' <summary>
        ''' Writes a list of bolts to disc in XML format
        ''' </summary>
        ''' <param name="w"></param>
        ''' <param name="ID"></param>
        ''' <remarks></remarks>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of Bolt), ByRef ID As String, Optional ByRef GENNAME As String = "SteelBoltList")
            ' Writes one wrapper element with an ID attribute and one child per bolt; the default
            ' wrapper name is "SteelBoltList".
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Gives the bolts sequential IDs 0, 1, 2 in list order, which WriteToXML takes as its
            ' string ID.
            Dim cont As Integer = -1
            For Each L1 As Bolt In L
                cont += 1
                ' The child element name is fixed as "SteelBolt", which is the only name
                ' ReadXMLlist accepts.
                L1.WriteToXML(w, cont, "SteelBolt")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Read from disc a list of bolts in XML format
        ''' </summary>
        ''' <param name="wn"></param>
        ''' <remarks></remarks>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of Bolt))
            ' wn should be the child nodes of the list element; nodes with other names are
            ' skipped, and bolts are appended to L without clearing it.
            For Each xmlNod As Xml.XmlNode In wn
                Select Case xmlNod.LocalName
                    Case "SteelBolt"
                        Dim xmlN As New MOD_Bolts.Bolt
                        xmlN.ReadFromXML(xmlNod)
                        L.Add(xmlN)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Write to disc one single bolts in XML format
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="GENNAME"></param>
        ''' <remarks></remarks>
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "SteelBolt")
            ' Writes each field as a child element; numbers are turned into text by VB's implicit
            ' conversion, which ReadFromXML reverses with the same conversion.
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)
            x.WriteElementString("Diam", Diam)
            x.WriteElementString("HeadDiam", HeadDiam)
            x.WriteElementString("HeadThick", HeadThick)
            x.WriteElementString("Ast", Ast)
            x.WriteElementString("Fy", Fy)
            x.WriteElementString("Fu", Fu)
            x.WriteElementString("ASTM_Type", ASTM_Type)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' READ from disc one single bolt in XML format
        ''' </summary>
        ''' <param name="x1"></param>
        ''' <remarks></remarks>
        Public Sub ReadFromXML(ByRef x1 As Xml.XmlNode)
            ' Element order does not matter and unknown elements are ignored; any field whose
            ' element is missing keeps its current value, i.e. the defaults on a new Bolt.
            For Each xmlNod As Xml.XmlNode In x1.ChildNodes
                Select Case xmlNod.LocalName
                    Case "Name"
                        Name = xmlNod.InnerText
                    Case "Diam"
                        Diam = xmlNod.InnerText
                    Case "HeadDiam"
                        HeadDiam = xmlNod.InnerText
                    Case "HeadThick"
                        HeadThick = xmlNod.InnerText
                    Case "Ast"
                        Ast = xmlNod.InnerText
                    Case "Fy"
                        Fy = xmlNod.InnerText
                    Case "Fu"
                        Fu = xmlNod.InnerText
                    Case "ASTM_Type"
                        ASTM_Type = xmlNod.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Convert units system
        ''' </summary>
        ''' <param name="u"></param>
        ''' <remarks></remarks>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)
            ' Scales the stored values in place, so each call applies the factors again; callers
            ' must invoke it once per change of unit system.
            Ast *= u.A
            Diam *= u.D
            HeadDiam *= u.D
            HeadThick *= u.D
            Fy *= u.fc
            Fu *= u.fc
            ' Geometry and area keep one decimal more than the target's reporting precision, e.g.
            ' rD = 2 rounds Diam to 3 places, while strengths use rfc as is.
            If DoRound Then
                Ast = Math.Round(Ast, u.rA + 1)
                Diam = Math.Round(Diam, u.rD + 1)
                HeadDiam = Math.Round(HeadDiam, u.rD + 1)
                HeadThick = Math.Round(HeadThick, u.rD + 1)
                Fy = Math.Round(Fy, u.rfc)
                Fu = Math.Round(Fu, u.rfc)
            End If
        End Sub
        ''' <summary>
        ''' Tension resistance 0.63 fu A / gammaM2, also added to the report. Example with ConvFY =
        ''' 1: Fu = 800, Ast = 245, gammaM2 = 1.25 gives 0.63 x 800 x 245 / 1.25 = 98784.
        ''' </summary>
        Public Function BS_EN1993_Ftrd(ByRef MyI As ProjectInformation, ByRef SC As Steel_Code, ByRef MyXML As MyXML_Result) As Double
            BS_EN1993_Ftrd = 0.63 * Fu * Ast * MyI.ConvFY / SC.GammaM2
            MyXML.Add_FractionTwoByOne("F", "trd", "0.63 f", "u", "", "A", "st.bolt", "", GREEK_GAMMA, "m2", "", Math.Round(BS_EN1993_Ftrd, MyI.RoundF + 1), MyI.UnitFy & " per EN1993")
        End Function
        ''' <summary>
        ''' Shear resistance uses the same form with factor 0.6; the example values give 0.6 x 800 x
        ''' 245 / 1.25 = 94080.
        ''' </summary>
        Public Function BS_EN1993_Fvrd(ByRef MyI As ProjectInformation, ByRef SC As Steel_Code, ByRef MyXML As MyXML_Result) As Double
            BS_EN1993_Fvrd = 0.6 * Fu * Ast * MyI.ConvFY / SC.GammaM2
            MyXML.Add_FractionTwoByOne("F", "vrd", "0.6 f", "u", "", "A", "st.bolt", "", GREEK_GAMMA, "m2", "", Math.Round(BS_EN1993_Fvrd, MyI.RoundF + 1), MyI.UnitFy & " per EN1993")
        End Function
        ''' <summary>
        ''' Check bolt in tension AND SHEAR ACCORDING TO EN1993
        ''' </summary>
        ''' <param name="ForceT">Applied Tension Load</param>
        ''' <param name="ForceV">Applied Shear Load</param>
        ''' <param name="ForceAllowT">Allowable Tension force after combined loading</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BS_EN1993_Check(ByRef MyI As ProjectInformation, ByRef SC As Steel_Code, ByRef ForceT As Double, ByRef ForceV As Double, ByRef ForceAllowT As Double, ByRef MyXML As MyXML_Result) As Double
            Dim InitStressRatio As Double = 0
            Dim StTenR As Double
            Dim StShaR As Double
            Dim StCombR As Double
            Dim StMaxR As Double

            ' Both resistances are computed, and written to the report, before any ratio, so the
            ' report shows them first.
            Dim StFTrd As Double = BS_EN1993_Ftrd(MyI, SC, MyXML)
            Dim StFVrd As Double = BS_EN1993_Fvrd(MyI, SC, MyXML)

            ' A negative tension force leaves the tension ratio at 0 and is reported as no
            ' tension.
            If ForceT >= 0 Then
                InitStressRatio = ForceT / StFTrd
                MyXML.Add_FractionSimple("rat", "bolt.t", "", "F", "tension.ULS", "", "", "F", "trd", "", "", Math.Round(InitStressRatio, 3), " initial stress check for tension")
            Else
                MyXML.Add_SimpleEqual("rat", "bolt.t", "0", " no tension")
            End If
            ' Uses the signed forces, so a negative ForceT lowers the combined ratio. Example:
            ' ForceV = 30, FVrd = 94.08, ForceT = 50, FTrd = 98.78: 0.319 + 50 / 138.29 = 0.319 +
            ' 0.362 = 0.681.
            StCombR = ForceV / StFVrd + ForceT / (1.4 * StFTrd)
            MyXML.Add_OneParameterMergeTwoParameterFraction("rat", "comb", "rat.bolt.t/1.4", "", "+", "F", "shear.ULS", "F", "vrd", Math.Round(StCombR, 3), " combined tension-shear stress check")

            ' Despite its name, StTenR holds the shear-only ratio, using the absolute shear force.
            StTenR = Math.Abs(ForceV) / StFVrd
            MyXML.Add_FractionSimple("rat", "bolt.v", "", "F", "shear.ULS", "", "", "F", "vrd", "", "", Math.Round(StTenR, 3), " shear only stress check")
            ' StShaR holds the larger of the combined and pure-tension ratios.
            StShaR = Math.Max(StCombR, InitStressRatio)
            MyXML.Add_TwoParameterMaxComma("rat", "bolt.max1", "rat", "comb", "rat", "bolt.t", Math.Round(StShaR, 3), " max bolt stress check")
            ' When the pure-tension ratio governs, the full tension resistance is the allowable
            ' tension passed back through ForceAllowT.
            If InitStressRatio >= StCombR Then
                ForceAllowT = StFTrd
                MyXML.Add_SimpleEqual("F", "bolt.cap.T", Math.Round(ForceAllowT, MyI.RoundF + 1), MyI.UnitF & " tension check controls")
            Else
                '1.4 x F*trd* (1.0 - f*v.bolt/FR)  
                ForceAllowT = (1.0 - StTenR) * 1.4 * StFTrd
                ' A shear-only ratio above 1 would make the allowable negative, so it is floored
                ' at 0. Example continued: tension ratio 0.506 < 0.681, so allowable = (1 - 0.319)
                ' x 138.29 = 94.2.
                ForceAllowT = Math.Max(ForceAllowT, 0)
                MyXML.Add_ThreeParameterMerge("F", "bolt.cap.T", "F", "trd", "", "", "1.4 (", "1", "", "", "-", "rat", "v.bolt", "", ")", Math.Round(ForceAllowT, MyI.RoundF + 1), MyI.UnitF & " from combined check")
            End If
            StMaxR = Math.Max(StShaR, StTenR)
            MyXML.Add_TwoParameterMaxComma("rat", "bolt.max", "rat", "bolt.max1", "rat", "bolt.v", Math.Round(StMaxR, 3), " max bolt stress check")
            ' The returned ratio is StMaxR, the largest of the combined, tension and shear-only
            ' ratios, as written to the report.
            Return StMaxR
        End Function
    End Class
End Module
