''' <summary>
''' Holds the program's material records and the routines that create, convert, compare, copy and
''' save them. Each material is a StructuralMaterial value whose Ft, Fut, Fta and TH arrays run in
''' parallel. The built-in default sets are entered in the units of UnitConvert(0) and converted
''' through ModMain.DetermineUnitConvertor when the unit system index MyU is 2 or more. Materials
''' are saved as divider-separated text (Material_ToString and String_ToMaterial) or in two XML
''' layouts, and can be loaded from semicolon- or tab-separated database files under
''' ModMain.ParentDirectory. Concrete records get strain-curve parameters from
''' PassAllConcretePropertiesToMaterial, which Concrete_SigmaC then reads. The nested MaterialChange
''' class keeps per-stage replacements of E and the index bookkeeping needed when stages or
''' materials are removed.
''' </summary>
Module MOD_Materials
    ''' <summary>
    ''' One material of any family; Type decides which fields IsSameMaterial compares. Because this
    ''' is a value type, assigning it copies the scalars, but both copies keep referring to the same
    ''' four arrays until a routine ReDims them. Copy_Material and CopyMaterialArray give the copy
    ''' its own arrays.
    ''' </summary>
    Public Structure StructuralMaterial
        Dim Name As String
        Dim Type As Integer '0=Steel 1=Concrete 2=Rebarsteel 3=User 4=Timber
        Dim Index As Integer
        ''' <summary>
        ''' Compressive strength. For concrete it drives E, Fv and the strain parameters, and
        ''' IsSameMaterial compares it only for Type 1.
        ''' </summary>
        Dim Fc As Double
        ''' <summary>
        ''' The concrete defaults and the pre-8.08 text parsing write 10 here. It is compared for
        ''' concrete in IsSameMaterial and read from the last column of the concrete database.
        ''' </summary>
        Dim FcTP As Double
        Dim Fb As Double
        ''' <summary>
        ''' Fut, Ft, Fta and TH are parallel: entry i of each belongs together. The unit, copy and
        ''' text routines index all four up to Ft's upper bound, so Fut, Fta and TH must be at least
        ''' as long as Ft.
        ''' </summary>
        Dim Fut() As Double 'tensile strength
        Dim Ft() As Double 'yield stress
        Dim Fta() As Double 'allowable stress
        Dim TH() As Double 'thickness range of each value
        ''' <summary>
        ''' Shear value: 0.6 × Ft(0) for the standard steels and ConcreteFv(Fc) for the concrete
        ''' defaults.
        ''' </summary>
        Dim Fv As Double
        Dim E As Double
        ''' <summary>
        ''' Read from the steel database as the field after E. The default builders leave it at 0.
        ''' </summary>
        Dim EG As Double
        Dim v As Double 'poisson ratio
        Dim g As Double 'unit weight
        Dim kTemp As Double 'linear temperature coefficient
        ''' <summary>
        ''' Scaled by ModifyUnits_STRMaterial but not by Material_ModifyUnits; otherwise only copied
        ''' and serialized.
        ''' </summary>
        Dim fckcube As Double
        ''' <summary>
        ''' ec2, ec3, eru and nEXP are filled from Fc by PassAllConcretePropertiesToMaterial and are
        ''' read by the Concrete_SigmaC overload that takes a material.
        ''' </summary>
        Dim ec2 As Double 'concrete eurocode
        Dim ec3 As Double 'concrete eurocode
        ''' <summary>
        ''' The rebar defaults, every text parse, and any XML read that leaves it at 0 set this to
        ''' 0.0675.
        ''' </summary>
        Dim eru As Double 'concrete eurocode
        Dim ey As Double
        Dim nEXP As Double 'concrete eurocode
    End Structure
    ''' <summary>
    ''' Set by SetUS_SteelBeamMaterials to ParentDirectory + "stlw\"; it is Nothing until that
    ''' routine runs.
    ''' </summary>
    Public SteelWorldDir As String

#Region "DEFAULTS"
    ''' <summary>
    ''' Rebuilds all five material lists of the project from the built-in tables, each converted to
    ''' unit system MyU. Then it derives the concrete strain parameters.
    ''' </summary>
    Public Sub SetDefaultMaterials(ByRef MyU As Integer, ByRef P3 As Project3D_Deep)
        DefaultSteelMaterials(P3.Steel, MyU)
        DefaultConcreteMaterials(P3.Concrete, MyU)
        DefaultRebarMaterials(P3.RebarSteel, MyU)
        DefaultUserMaterials(P3.UserMat, MyU)
        DefaultTimberMaterials(P3.Timber, MyU)
        ' Must run last because it reads the already converted Fc of each concrete. It takes the
        ' unit system from P3.GeneralInfo, not from MyU.
        PassAllConcreteMaterialParameters(P3.Concrete, P3.GeneralInfo)
    End Sub

#End Region
#Region "Unit Conversions"
    ''' <summary>
    ''' Converts every material in place with Material_ModifyUnits. A Nothing array, or a failure in
    ''' any entry, ends the loop silently: earlier entries stay converted and the rest are
    ''' untouched.
    ''' </summary>
    Sub ModifyUnits_Materials(ByRef M() As StructuralMaterial, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        Try
            For i = 0 To M.GetUpperBound(0)
                Material_ModifyUnits(M(i), U, DoRound)
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region "STEEL"
    ''' <summary>
    ''' Unit conversion used for database records. It differs from Material_ModifyUnits in four
    ''' ways: it also scales fckcube, it leaves Fta unscaled, it scales g by U.F / U.L^3 instead of
    ''' U.S / U.L, and it rounds TH with rfc.
    ''' </summary>
    Sub ModifyUnits_STRMaterial(ByRef M As StructuralMaterial, ByRef U As UnitConversion, ByRef DoROund As Boolean)
        M.E *= U.E
        M.Fc *= U.fc
        M.fckcube *= U.fc
        ' A record without arrays gets single-entry arrays, with Ft(0) seeded from Fb before Fb is
        ' scaled. Both values are then converted by the same factor.
        If M.Ft Is Nothing Then
            ReDim M.Ft(0)
            ReDim M.Fut(0)
            ReDim M.Fta(0)
            ReDim M.TH(0)
            M.Ft(0) = M.Fb
        End If
        M.Fb *= U.fc
        Dim i, nx As Integer
        ' Fut and TH are indexed with Ft's upper bound, so they must be at least as long as Ft.
        nx = M.Ft.GetUpperBound(0)
        For i = 0 To nx
            M.Ft(i) *= U.fc
            M.Fut(i) *= U.fc
            M.TH(i) *= U.Dx
        Next
        M.Fv *= U.fc
        M.g *= U.F / (U.L ^ 3)
        If DoROund = True Then
            M.E = Math.Round(M.E, U.rE)
            M.Fb = Math.Round(M.Fb, U.rfc)
            M.Fc = Math.Round(M.Fc, U.rfc)
            For i = 0 To nx
                M.Ft(i) = Math.Round(M.Ft(i), U.rfc)
                M.Fut(i) = Math.Round(M.Fut(i), U.rfc)
                M.TH(i) = Math.Round(M.TH(i), U.rfc)
            Next
            M.Fv = Math.Round(M.Fv, U.rfc)
            M.g = Math.Round(M.g, U.rg)
        End If
    End Sub

    ''' <summary>
    ''' Fills only the families that are Nothing or empty, leaving populated lists as they are.
    ''' Unlike SetDefaultMaterials, it does not touch user materials and does not recompute the
    ''' concrete strain parameters.
    ''' </summary>
    Sub ResetDefaultMaterialsIfRequired(ByRef MyU As Integer, ByRef P3 As Project3D_Deep)

        Dim DefaultConcreteRequired As Boolean
        If P3.Concrete Is Nothing Then DefaultConcreteRequired = True
        ' An upper bound of -1 means a zero-length array, which is treated the same as Nothing.
        If P3.Concrete IsNot Nothing AndAlso P3.Concrete.GetUpperBound(0) < 0 Then DefaultConcreteRequired = True
        If DefaultConcreteRequired = True Then DefaultConcreteMaterials(P3.Concrete, MyU)

        Dim DefaultRebarRequired As Boolean
        If P3.RebarSteel Is Nothing Then DefaultRebarRequired = True
        If P3.RebarSteel IsNot Nothing AndAlso P3.RebarSteel.GetUpperBound(0) < 0 Then DefaultRebarRequired = True
        If DefaultRebarRequired = True Then DefaultRebarMaterials(P3.RebarSteel, MyU)

        Dim DefaultSteelRequired As Boolean
        If P3.Steel Is Nothing Then DefaultSteelRequired = True
        If P3.Steel IsNot Nothing AndAlso P3.Steel.GetUpperBound(0) < 0 Then DefaultSteelRequired = True
        If DefaultSteelRequired = True Then DefaultSteelMaterials(P3.Steel, MyU)

        Dim DefaultTimberRequired As Boolean
        If P3.Timber Is Nothing Then DefaultTimberRequired = True
        If P3.Timber IsNot Nothing AndAlso P3.Timber.GetUpperBound(0) < 0 Then DefaultTimberRequired = True
        If DefaultTimberRequired = True Then DefaultTimberMaterials(P3.Timber, MyU)
    End Sub
    ''' <summary>
    ''' Two steels: Fc, Fb and Ft(0) equal the grade number, Fut(0) holds the tensile value and
    ''' TH(0) is 0.
    ''' </summary>
    Sub DefaultSteelMaterials(ByRef MyST() As StructuralMaterial, ByRef MyU As Integer)
        ReDim MyST(1)
        Dim i As Integer
        ' Each array must exist before any element is set, so every entry gets single-element
        ' arrays first.
        For i = 0 To 1
            ReDim MyST(i).Ft(0)
            ReDim MyST(i).Fut(0)
            ReDim MyST(i).TH(0)
            ReDim MyST(i).Fta(0)
        Next
        MyST(0).Name = "A-36"
        MyST(0).Type = 0 'Steel
        MyST(0).Index = 0
        MyST(0).Fc = 36
        MyST(0).Fb = 36
        MyST(0).Ft(0) = 36
        ' Fta(0) is 0 here, while StandardUsSteelMaterials and ResetMat use -1.
        MyST(0).Fta(0) = 0
        MyST(0).Fv = 21
        MyST(0).Fut(0) = 58
        MyST(0).TH(0) = 0
        MyST(0).g = 0.49
        MyST(0).E = 29000
        MyST(0).v = 0.15 'POISSON RATIO
        MyST(0).kTemp = 0.1

        MyST(1).Name = "A-50"
        MyST(1).Type = 0
        MyST(1).Index = 1
        MyST(1).Fc = 50
        MyST(1).Fb = 50
        MyST(1).Ft(0) = 50
        MyST(1).Fta(0) = 0
        MyST(1).Fv = 36
        MyST(1).g = 0.49
        MyST(1).E = 29000
        MyST(1).v = 0.3
        MyST(1).kTemp = 0.1

        MyST(1).Fut(0) = 68
        MyST(1).TH(0) = 0
        Try
            ' For MyU >= 2, a converter from UnitConvert(0) to UnitConvert(MyU - 1) is built and
            ' applied with rounding; MyU = 1 keeps the values as written. A conversion error
            ' leaves the list partly converted and is swallowed.
            If MyU >= 2 Then
                Dim U As ModMain.UnitConversion
                U = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))
                For i = 0 To MyST.GetUpperBound(0)
                    Material_ModifyUnits(MyST(i), U, True) 'CONVERT FROM KSI 
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Overwrites Poisson's ratio with one fixed value per family: 0.28 for steel, 0.15 for
    ''' concrete and 0.2 for user materials. A Nothing array is skipped and an empty array runs no
    ''' iterations.
    ''' </summary>
    Sub ResetPoissonRatios(ByRef MST() As StructuralMaterial, ByRef MC() As StructuralMaterial, ByRef MU() As StructuralMaterial)
        If MST IsNot Nothing Then
            For i As Integer = 0 To MST.GetUpperBound(0)
                MST(i).v = 0.28
            Next
        End If

        If MC IsNot Nothing Then
            For i As Integer = 0 To MC.GetUpperBound(0)
                MC(i).v = 0.15
            Next
        End If

        If MU IsNot Nothing Then
            For i As Integer = 0 To MU.GetUpperBound(0)
                MU(i).v = 0.2
            Next
        End If

    End Sub
    ''' <summary>
    ''' Builds thirteen steel grades. The first loop gives every entry common defaults (36, Fta(0) =
    ''' -1, Index 0). Each grade then overrides Name, Fb, Ft(0) and Fut(0), and Fv is recomputed at
    ''' the end.
    ''' </summary>
    Sub StandardUsSteelMaterials(ByRef MyST() As StructuralMaterial, ByRef MyU As Integer)
        ReDim MyST(12)
        Dim i As Integer
        For i = 0 To 12
            ReDim MyST(i).TH(0)
            ReDim MyST(i).Fut(0)
            ReDim MyST(i).Ft(0)
            ReDim MyST(i).Fta(0)
            MyST(i).Type = 0 'STEEL
            MyST(i).Index = 0
            MyST(i).Fc = 0
            MyST(i).Fb = 36
            MyST(i).Ft(0) = 36
            ' Provisional value, 0.6 × 36 rounded to 21.6. The loop after the grade table replaces
            ' it.
            MyST(i).Fv = Math.Round((0.6 * MyST(i).Ft(0)), 2)
            MyST(i).g = 0.49
            MyST(i).E = 29000
            MyST(i).v = 0.15 'POISSON RATIO
            MyST(i).kTemp = 0.00000645
            MyST(i).TH(0) = 0
            MyST(i).Fta(0) = -1

        Next
        Dim j As Integer
        j = 0
        MyST(j).Name = "A36"
        MyST(j).Fb = 36
        ' Ft(0) mirrors Fb for every grade, so the yield value has to be edited only on the Fb
        ' line.
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 58
        j = 1
        MyST(j).Name = "A529"
        MyST(j).Fb = 42
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 60
        j = 2
        MyST(j).Name = "A441/42"
        MyST(j).Fb = 42
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 63
        j = 3
        MyST(j).Name = "A441/46"
        MyST(j).Fb = 46
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 67
        j = 4
        MyST(j).Name = "A441/50"
        MyST(j).Fb = 50
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 70
        j = 5
        MyST(j).Name = "A572/42"
        MyST(j).Fb = 42
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 60
        j = 6
        MyST(j).Name = "A572/50"
        MyST(j).Fb = 50
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 65
        j = 7
        MyST(j).Name = "A572/60"
        MyST(j).Fb = 60
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 75
        j = 8
        MyST(j).Name = "A572/65"
        MyST(j).Fb = 65
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 80
        j = 9
        MyST(j).Name = "A242/42"
        MyST(j).Fb = 42
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 63
        j = 10
        MyST(j).Name = "A242/46"
        MyST(j).Fb = 46
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 67
        j = 11
        MyST(j).Name = "A242/50"
        MyST(j).Fb = 50
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 70
        j = 12
        MyST(j).Name = "A588/50"
        MyST(j).Fb = 50
        MyST(j).Ft(0) = MyST(j).Fb
        MyST(j).Fut(0) = 70

        ' Fv is recomputed from each grade's own Ft(0) without rounding. For example, A572/50
        ' gives 0.6 × 50 = 30 and A441/46 gives about 27.6.
        For j = 0 To 12
            MyST(j).Fv = MyST(j).Ft(0) * 0.6
        Next
        Try
            ' Same conversion step as the other default builders; the source units are those of
            ' UnitConvert(0).
            If MyU >= 2 Then
                Dim U As ModMain.UnitConversion
                U = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))
                For i = 0 To MyST.GetUpperBound(0)
                    Material_ModifyUnits(MyST(i), U, True) 'CONVERT FROM KSI 
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Looks up a tensile strength Fu for the yield stress S.Ft(0) in a step table: Fu is the table
    ''' value at the first yield entry that is not below Ft. Only Ft(0) is read, so
    ''' thickness-dependent entries are ignored. MyU = 1 uses an eleven-step table and any other MyU
    ''' a three-step one. In the last branch, Ft is first rescaled so that the three-step table
    ''' applies, and the result is scaled back.
    ''' </summary>
    Function SteelMaterial_FindFU(ByRef S As StructuralMaterial, ByRef MyU As Integer) As Double
        'TABLE 2-2B AISC SPECIFICATIONS
        Dim FT As Double
        Dim FY As Double, FU As Double
        Dim MyProd() As Double, MyUltm() As Double, CF As Double
        If MyU = 1 Then 'KSI
            FT = S.Ft(0)
            ReDim MyProd(10)
            ReDim MyUltm(10)
            MyProd(0) = 36
            MyProd(1) = 40
            MyProd(2) = 42
            MyProd(3) = 46
            MyProd(4) = 50
            MyProd(5) = 55
            MyProd(6) = 60
            MyProd(7) = 65
            MyProd(8) = 70
            MyProd(9) = 90
            MyProd(10) = 100
            MyUltm(0) = 58
            MyUltm(1) = 58
            MyUltm(2) = 58
            MyUltm(3) = 58
            MyUltm(4) = 64
            MyUltm(5) = 64
            MyUltm(6) = 76
            MyUltm(7) = 76
            MyUltm(8) = 88
            MyUltm(9) = 106
            MyUltm(10) = 118
            FT = S.Ft(0)
        ElseIf MyU = 2 Then 'N/mm2
            FT = S.Ft(0)
            ReDim MyProd(2)
            ReDim MyUltm(2)
            MyUltm(0) = 360
            MyUltm(1) = 430
            MyUltm(2) = 510
            MyProd(0) = 240
            MyProd(1) = 300
            MyProd(2) = 360
        Else
            ' CF is the ratio of the system-2 stress factor to the MyU factor. FT is Ft multiplied
            ' by that ratio, and at the end Fu is multiplied by 1/CF, rounded to three decimals.
            ' CF is set only in this branch.
            CF = ModMain.UnitConvert(1).fc / ModMain.UnitConvert(MyU - 1).fc
            FT = S.Ft(0) * ModMain.UnitConvert(1).fc / ModMain.UnitConvert(MyU - 1).fc
            ReDim MyProd(2)
            ReDim MyUltm(2)
            MyUltm(0) = 360
            MyUltm(1) = 430
            MyUltm(2) = 510
            MyProd(0) = 240
            MyProd(1) = 300
            MyProd(2) = 360
        End If
        Dim j, n, i As Integer
        n = MyProd.GetUpperBound(0)
        ' At or below the first yield entry the first Fu applies. Worked values for MyU = 1: Ft =
        ' 36 gives 58; Ft = 45 falls in (42, 46] and gives 58; Ft = 52 falls in (50, 55] and gives
        ' 64.
        If FT <= MyProd(0) Then
            FU = MyUltm(0)
        ElseIf FT >= MyProd(n) Then
            FU = MyUltm(n)
            If FU < FT Then FU = (FT * MyUltm(n)) / MyProd(n)
        Else
            For j = 0 To n - 1
                If FT > MyProd(j) And FT <= MyProd(j + 1) Then
                    FU = MyUltm(j + 1)
                    Exit For
                End If
            Next
        End If
        If MyU > 2 Then FU = FU * Math.Round((1 / CF), 3)
        Return FU
    End Function

    ''' <summary>
    ''' A single placeholder user material with zero strengths and weight, E = 1 and v = 0.15. MyU
    ''' is not used, so no unit conversion is applied.
    ''' </summary>
    Sub DefaultUserMaterials(ByRef MyST() As StructuralMaterial, ByRef MyU As Integer)
        ReDim MyST(0)

        ReDim MyST(0).Ft(0)
        ReDim MyST(0).Fut(0)
        ReDim MyST(0).TH(0)
        ReDim MyST(0).Fta(0)


        MyST(0).Name = "User mat 0"
        MyST(0).Type = 3
        MyST(0).Index = 0
        MyST(0).Fc = 0
        MyST(0).Fb = 0
        MyST(0).Ft(0) = 0
        MyST(0).Fv = 0
        MyST(0).g = 0
        MyST(0).E = 1
        MyST(0).v = 0.15 'POISSON RATIO
        MyST(0).kTemp = 0

    End Sub

    ''' <summary>
    ''' Gives one material the same placeholder values as the user default, but with the caller's
    ''' Type. The four arrays are recreated with one zero entry each. Name, EG, FcTP, fckcube and
    ''' the strain fields keep their old values.
    ''' </summary>
    Sub ResetStructuralMaterial(ByRef MyST As StructuralMaterial, ByRef MyTyp As Integer)
        ReDim MyST.Ft(0)
        ReDim MyST.Fut(0)
        ReDim MyST.TH(0)
        ReDim MyST.Fta(0)


        MyST.Type = MyTyp
        MyST.Index = 0
        MyST.Fc = 0
        MyST.Fb = 0
        MyST.Ft(0) = 0
        MyST.Fv = 0
        MyST.g = 0
        MyST.E = 1
        MyST.v = 0.15 'POISSON RATIO
        MyST.kTemp = 0
    End Sub
#End Region


#Region "CONCRETE"

    ''' <summary>
    ''' Three concrete mixes, with Fc of 3, 4 and 5. Fb and Ft(0) are 0.1 × Fc, Fv comes from
    ''' ConcreteFv and E from ConcreteE; for example, Fc = 3 gives E = 3122.02 and Fv ≈ 0.0548. The
    ''' strain parameters are not set here but by PassAllConcreteMaterialParameters.
    ''' </summary>
    Public Sub DefaultConcreteMaterials(ByRef MyST() As StructuralMaterial, ByRef MyU As Integer)
        ReDim MyST(2)
        Dim i As Integer
        For i = 0 To 2
            ReDim MyST(i).Fut(0)
            ReDim MyST(i).Ft(0)
            ReDim MyST(i).TH(0)
            ReDim MyST(i).Fta(0)
        Next
        MyST(0).Name = "3 ksi Concrete"
        MyST(0).Type = 1 'CONCRETE
        MyST(0).Index = 0
        MyST(0).Fc = 3
        MyST(0).FcTP = 10
        MyST(0).Fb = 0.3
        MyST(0).Ft(0) = 0.3
        MyST(0).Fv = ConcreteFv(3)
        MyST(0).g = 0.15
        MyST(0).E = Math.Round(ConcreteE(3), 2)
        MyST(0).v = 0.15 'POISSON RATIO
        MyST(0).kTemp = 0.1


        MyST(1).Name = "4 ksi Conrete"
        MyST(1).Type = 1 'CONCRETE
        MyST(1).Index = 1
        MyST(1).Fc = 4
        MyST(1).Fb = 0.4
        MyST(1).Ft(0) = 0.4
        MyST(1).Fv = ConcreteFv(4)
        MyST(1).g = 0.15
        MyST(1).E = Math.Round(ConcreteE(4), 2)
        MyST(1).v = 0.15 'POISSON RATIO
        MyST(1).kTemp = 0.1
        MyST(1).FcTP = 10

        MyST(2).Name = "5 ksi Conrete"
        MyST(2).Type = 1 'CONCRETE
        MyST(2).Index = 2
        MyST(2).Fc = 5
        MyST(2).Fb = 0.5
        MyST(2).Ft(0) = 0.5
        MyST(2).Fv = ConcreteFv(5)
        MyST(2).g = 0.15
        MyST(2).E = Math.Round(ConcreteE(5), 2)
        MyST(2).v = 0.15 'POISSON RATIO
        MyST(2).FcTP = 10

        ' Values are converted from UnitConvert(0) units only when MyU >= 2, and conversion errors
        ' are swallowed.
        Try
            If MyU >= 2 Then
                Dim U As ModMain.UnitConversion
                U = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))
                For i = 0 To MyST.GetUpperBound(0)
                    Material_ModifyUnits(MyST(i), U, True) 'CONVERT FROM KSI 
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns 57000 × √(1000·fc) / 1000, rounded to two decimals. Example: fc = 4 gives √4000 ≈
    ''' 63.246; × 57000 ≈ 3,604,996.5; / 1000 → 3605.00.
    ''' </summary>
    Function ConcreteE(ByVal MyFc As Double) As Double
        Return Math.Round(57000 * Math.Pow(MyFc * 1000, 0.5) / (1000), 2)
    End Function
    ''' <summary>
    ''' Returns √(1000·fc) / 1000 without rounding: fc = 4 gives 63.246 / 1000 ≈ 0.0632.
    ''' </summary>
    Function ConcreteFv(ByVal MyFc As Double) As Double
        Return Math.Pow(MyFc * 1000, 0.5) / 1000
    End Function

#End Region
#Region "REBAR"
    ''' <summary>
    ''' Five reinforcement grades in which Fc, Fb, Ft(0) and Fv all equal the grade value, with E =
    ''' 29000 and g = 0.49.
    ''' </summary>
    Public Sub DefaultRebarMaterials(ByRef MyST() As StructuralMaterial, ByRef MyU As Integer)
        ReDim MyST(4)
        Dim i As Integer
        For i = 0 To 4
            ReDim MyST(i).Ft(0)
            ReDim MyST(i).Fut(0)
            ReDim MyST(i).TH(0)
            ReDim MyST(i).Fta(0)
        Next


        MyST(0).Name = "Grade 60"
        MyST(0).Type = 2  'REBAR STEEL
        MyST(0).Index = 0
        MyST(0).Fc = 60
        MyST(0).Fb = 60
        MyST(0).Ft(0) = 60
        MyST(0).Fv = 60
        MyST(0).g = 0.49
        MyST(0).E = 29000
        MyST(0).v = 0.15 'POISSON RATIO
        MyST(0).kTemp = 0.1

        MyST(1).Name = "Grade 75"
        MyST(1).Type = 2  'REBAR STEEL
        MyST(1).Index = 1
        MyST(1).Fc = 75
        MyST(1).Fb = 75
        MyST(1).Ft(0) = 75
        MyST(1).Fv = 75
        MyST(1).g = 0.49
        MyST(1).E = 29000
        MyST(1).v = 0.15 'POISSON RATIO
        MyST(1).kTemp = 0.1

        MyST(2).Name = "Grade 80"
        MyST(2).Type = 2 'REBAR STEEL
        MyST(2).Index = 1
        MyST(2).Fc = 80
        MyST(2).Fb = 80
        MyST(2).Ft(0) = 80
        MyST(2).Fv = 80
        MyST(2).g = 0.49
        MyST(2).E = 29000
        MyST(2).v = 0.15 'POISSON RATIO
        MyST(2).kTemp = 0.1

        MyST(3).Name = "Grade 150"
        MyST(3).Type = 2 'REBAR STEEL
        MyST(3).Index = 1
        MyST(3).Fc = 150
        MyST(3).Fb = 150
        MyST(3).Ft(0) = 150
        MyST(3).Fv = 150
        MyST(3).g = 0.49
        MyST(3).E = 29000
        MyST(3).v = 0.15 'POISSON RATIO
        MyST(3).kTemp = 0.1

        MyST(4).Name = "Strands 270 ksi"
        MyST(4).Type = 2 'REBAR STEEL
        MyST(4).Index = 1
        MyST(4).Fc = 270
        MyST(4).Fb = 270
        MyST(4).Ft(0) = 270
        MyST(4).Fv = 270
        MyST(4).g = 0.49
        MyST(4).E = 29000
        MyST(4).v = 0.15 'POISSON RATIO
        MyST(4).kTemp = 0.1


        ' Unlike the other default builders, this conversion has no Try around it, so a failure
        ' here reaches the caller.
        If MyU >= 2 Then
            Dim U As ModMain.UnitConversion
            U = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))
            For i = 0 To MyST.GetUpperBound(0)
                Material_ModifyUnits(MyST(i), U, True) 'CONVERT FROM KSI 
            Next
        End If

        ' Every rebar entry gets eru = 0.0675. Material_ModifyUnits does not touch eru, so running
        ' this before or after the conversion gives the same result.
        For i = 0 To MyST.GetUpperBound(0)
            MyST(i).eru = 0.0675
        Next


    End Sub

#End Region
#Region "STANDARD MATERIAL ROUTINES"
    ''' <summary>
    ''' Serialises one material as text fields joined by DIVS. For MyVer &lt;= 8.082 it writes the
    ''' old single-line layout, which holds only Ft(0) and Fut(0). Newer versions write a header
    ''' line carrying nx (Ft's upper bound), followed by nx + 1 lines of Ft, Fut, TH and Fta.
    ''' String_ToMaterial reads both layouts with the same version switch, so field order must
    ''' change in both routines together.
    ''' </summary>
    Function Material_ToString(ByRef M As StructuralMaterial, ByRef DIVS As String, ByRef MyVer As Double) As String
        Dim a As String, nx As Integer, i As Integer
        a = M.Name
        ' An empty name is written as a single space, so the first DIVS-delimited field always has
        ' content.
        If a = "" Then a = " "
        If MyVer <= 8.082 Then
            Material_ToString &= a & DIVS & M.E & DIVS & M.Fb & DIVS & M.Fc & DIVS & M.Ft(0) & DIVS & M.Fv & DIVS
            Material_ToString &= M.g & DIVS & M.Index & DIVS & M.kTemp & DIVS & M.Type & DIVS & M.v & DIVS & M.FcTP & DIVS & M.Fut(0) & vbCrLf
        Else
            ' Because M is ByRef, these repairs resize the caller's arrays. A missing Ft makes all
            ' four arrays single-entry, and a TH or Fta whose length differs from Ft is resized to
            ' match, keeping existing values.
            Try : nx = M.Ft.GetUpperBound(0)
            Catch ex As Exception : nx = 0
                ReDim Preserve M.Ft(nx), M.Fut(nx), M.TH(nx), M.Fta(nx)
            End Try
            Try : i = M.TH.GetUpperBound(0)
                If i <> nx Then Throw New Exception
            Catch ex As Exception
                i = nx
                ReDim Preserve M.TH(i)
            End Try
            Try : i = M.Fta.GetUpperBound(0)
                If i <> nx Then Throw New Exception
            Catch ex As Exception
                i = nx
                ReDim Preserve M.Fta(i)
            End Try
            Material_ToString &= a & DIVS & nx & DIVS & M.E & DIVS & M.Fb & DIVS & M.Fc & DIVS & M.Fv & DIVS
            Material_ToString &= M.g & DIVS & M.Index & DIVS & M.kTemp & DIVS & M.Type & DIVS & M.v & DIVS & M.FcTP & vbCrLf
            For i = 0 To nx
                Material_ToString &= M.Ft(i) & DIVS & M.Fut(i) & DIVS & M.TH(i) & DIVS & M.Fta(i) & vbCrLf
            Next
        End If
    End Function
    ''' <summary>
    ''' Parses one material written by Material_ToString, starting at index n of e and leaving n
    ''' just past the material's last line ending. A field is read up to the next DIVS (n advances
    ''' by its length + 1) or up to vbCrLf at a line end (length + 2), so DIVS must be a single
    ''' character. A missing delimiter makes Substring throw, and there is no handler here.
    ''' </summary>
    Sub String_ToMaterial(ByRef M As StructuralMaterial, ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
        Dim a As String, NxD As Integer
        Dim i As Integer
        Dim nx, nb As Integer
        Dim NL As Integer
        nb = e.IndexOf(DIVS, n)
        a = e.Substring(n, nb - n)
        If a = "" Then a = " "
        M.Name = a
        n = n + a.Length + 1
        ' Neither text layout stores eru, so every parse resets it to 0.0675.
        M.eru = 0.0675
        ' Old layout. Files from 8.08 up to 8.082 also carry v, FcTP and Fut(0). Earlier files end
        ' the line after v, and FcTP = 10 and Fut(0) = 0 are filled in. Every old file gets Fta(0)
        ' = -1.
        If MyVER <= 8.082 Then
            ReDim M.Ft(0), M.TH(0), M.Fut(0), M.Fta(0)
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.E = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Fb = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Fc = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Ft(0) = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Fv = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.g = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Index = CInt(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.kTemp = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Type = CInt(a)
            n = n + a.Length + 1
            If MyVER >= 8.08 Then
                nb = e.IndexOf(DIVS, n)
                a = e.Substring(n, nb - n)
                M.v = CDbl(a)
                n = n + a.Length + 1
                nb = e.IndexOf(DIVS, n)
                a = e.Substring(n, nb - n)
                M.FcTP = CDbl(a)
                n = n + a.Length + 1
                nb = e.IndexOf(vbCrLf, n)
                a = e.Substring(n, nb - n)
                M.Fut(0) = CDbl(a)
                n = n + a.Length + 2
            Else
                nb = e.IndexOf(vbCrLf, n)
                a = e.Substring(n, nb - n)
                M.v = CDbl(a)
                n = n + a.Length + 2
                M.FcTP = 10
                M.Fut(0) = 0
            End If
            M.Fta(0) = -1
        Else
            'INTRO WITH NX
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            NL = CInt(a)
            n = n + a.Length + 1
            ' NL is the upper bound written by Material_ToString. A negative NL leaves
            ' single-entry arrays, which are filled from Fb after the header line, with TH(0) =
            ' 999.9.
            If NL >= 0 Then
                ReDim M.Fut(NL), M.TH(NL), M.Ft(NL), M.Fta(NL)
            Else
                ReDim M.Fut(0), M.TH(0), M.Ft(0), M.Fta(0)
            End If
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.E = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Fb = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Fc = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Fv = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.g = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Index = CInt(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.kTemp = CDbl(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.Type = CInt(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            M.v = CDbl(a)
            n = n + a.Length + 1
            ' FcTP ends the header line, so the pointer skips the two characters of vbCrLf.
            nb = e.IndexOf(vbCrLf, n)
            a = e.Substring(n, nb - n)
            M.FcTP = CDbl(a)
            n = n + a.Length + 2
            If NL >= 0 Then
                ' Each entry occupies one line of Ft, Fut, TH and Fta, with Fta closing the line.
                For i = 0 To NL
                    nb = e.IndexOf(DIVS, n)
                    a = e.Substring(n, nb - n)
                    M.Ft(i) = CDbl(a)
                    n = n + a.Length + 1
                    nb = e.IndexOf(DIVS, n)
                    a = e.Substring(n, nb - n)
                    M.Fut(i) = CDbl(a)
                    n = n + a.Length + 1
                    nb = e.IndexOf(DIVS, n)
                    a = e.Substring(n, nb - n)
                    M.TH(i) = CDbl(a)
                    n = n + a.Length + 1
                    nb = e.IndexOf(vbCrLf, n)
                    a = e.Substring(n, nb - n)
                    M.Fta(i) = CDbl(a)
                    n = n + a.Length + 2
                Next
            Else
                M.Ft(0) = M.Fb : M.Fut(0) = M.Fb : M.TH(0) = 999.9 : M.Fta(0) = M.Fb
            End If
        End If

    End Sub

    ''' <summary>
    ''' Scales the stress fields by U.fc, E by U.E, the TH entries by U.Dx and g by U.S / U.L, then
    ''' optionally rounds using U's digit counts. Fut, Fta and TH are indexed with Ft's upper bound,
    ''' so all four must be at least that long. Poisson's ratio, kTemp, fckcube and the strain
    ''' fields are left as they are.
    ''' </summary>
    Sub Material_ModifyUnits(ByRef S As StructuralMaterial, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        S.Fc *= U.fc
        S.Fb *= U.fc
        If S.Ft Is Nothing Then
            ReDim S.Ft(0)
            ReDim S.Fut(0)
            ReDim S.Fta(0)
            ReDim S.TH(0)
        End If
        Dim i, nx As Integer
        nx = S.Ft.GetUpperBound(0)
        For i = 0 To nx
            S.Fut(i) *= U.fc
            S.Ft(i) *= U.fc
            S.Fta(i) *= U.fc
            S.TH(i) *= U.Dx
        Next
        S.Fv *= U.fc
        S.E *= U.E
        S.g *= U.S / U.L
        ' TH is rounded with rDx and g with rS, matching the factors they were scaled by.
        If DoRound = True Then
            S.Fc = Math.Round(S.Fc, U.rfc)
            S.Fb = Math.Round(S.Fb, U.rfc)
            For i = 0 To nx
                S.Fut(i) = Math.Round(S.Fut(i), U.rfc)
                S.Ft(i) = Math.Round(S.Ft(i), U.rfc)
                S.Fta(i) = Math.Round(S.Fta(i), U.rfc)
                S.TH(i) = Math.Round(S.TH(i), U.rDx)
            Next
            S.Fv = Math.Round(S.Fv, U.rfc)
            S.E = Math.Round(S.E, U.rE)
            S.g = Math.Round(S.g, U.rS)
        End If
    End Sub
    ''' <summary>
    ''' Two materials match only when Type is equal and the family's key values agree after rounding
    ''' to three decimals. Steel compares Ft(0), E, g and, when CheckFU is set, Fut(0). Concrete
    ''' compares Fc, E, g and FcTP; rebar compares Ft(0), E and optionally Fut(0); timber compares E
    ''' alone. Type 3 and any other code have no case, so such pairs return False. Example: Ft(0)
    ''' values of 36.0004 and 36.0001 both round to 36.0 and count as equal.
    ''' </summary>
    Function IsSameMaterial(ByRef M1 As StructuralMaterial, ByRef M2 As StructuralMaterial, ByRef CheckFU As Boolean) As Boolean
        IsSameMaterial = False
        If M1.Type <> M2.Type Then Exit Function
        Select Case M1.Type
            Case 0 'STEEL
                If Math.Round(M1.Ft(0), 3) <> Math.Round(M2.Ft(0), 3) Then Exit Function
                If CheckFU Then
                    If Math.Round(M1.Fut(0), 3) <> Math.Round(M2.Fut(0), 3) Then Exit Function
                End If
                If Math.Round(M1.E, 3) <> Math.Round(M2.E, 3) Then Exit Function
                If Math.Round(M1.g, 3) <> Math.Round(M2.g, 3) Then Exit Function
                IsSameMaterial = True
            Case 1 'CONCRETE
                If Math.Round(M1.Fc, 3) <> Math.Round(M2.Fc, 3) Then Exit Function
                If Math.Round(M1.E, 3) <> Math.Round(M2.E, 3) Then Exit Function
                If Math.Round(M1.g, 3) <> Math.Round(M2.g, 3) Then Exit Function
                If Math.Round(M1.FcTP, 3) <> Math.Round(M2.FcTP, 3) Then Exit Function
                IsSameMaterial = True
            Case 2 'REBAR
                If Math.Round(M1.Ft(0), 3) <> Math.Round(M2.Ft(0), 3) Then Exit Function
                If CheckFU Then
                    If Math.Round(M1.Fut(0), 3) <> Math.Round(M2.Fut(0), 3) Then Exit Function
                End If
                If Math.Round(M1.E, 3) <> Math.Round(M2.E, 3) Then Exit Function
                IsSameMaterial = True
            Case 4 'TIMBER
                If Math.Round(M1.E, 3) = Math.Round(M2.E, 3) Then IsSameMaterial = True
        End Select

    End Function
    ''' <summary>
    ''' Blanks a material to Name "NO NAME", Type 0, all values zero and single-entry arrays with
    ''' Fta(0) = -1. E becomes 0 here, whereas ResetStructuralMaterial and the user default set it
    ''' to 1. The strain fields, fckcube and ey are not reset.
    ''' </summary>
    Sub ResetMat(ByRef MyST As StructuralMaterial)
        MyST.Name = "NO NAME"
        ReDim MyST.Ft(0)
        ReDim MyST.Fut(0)
        ReDim MyST.TH(0)
        ReDim MyST.Fta(0)
        MyST.Type = 0
        MyST.Index = 0
        MyST.Fc = 0
        MyST.Fb = 0
        MyST.Ft(0) = 0
        MyST.Fut(0) = 0
        MyST.Fv = 0
        MyST.g = 0
        MyST.E = 0
        MyST.EG = 0
        MyST.v = 0
        MyST.kTemp = 0
        MyST.FcTP = 0
        MyST.TH(0) = 0
        MyST.Fta(0) = -1
    End Sub
    ''' <summary>
    ''' Refills a list control's items with the material names in array order. L is late-bound, so
    ''' any object whose Items collection offers Clear and Add works. Errors, including a Nothing
    ''' array, stop the filling silently and leave the list partly or fully empty.
    ''' </summary>
    Sub UpdateMaterialList(ByRef L As Object, ByRef M() As StructuralMaterial)
        Try : L.Items.Clear() : Catch ex As Exception : End Try
        Dim i As Integer
        Try
            For i = 0 To M.GetUpperBound(0)
                L.Items.add(M(i).Name)

            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' MatType 0 to 3 select M1 to M4; any other value leaves the control unchanged.
    ''' </summary>
    Sub UpdateMaterialListFrom4Types(ByRef sender As Object, ByVal MatType As Integer, ByRef M1() As StructuralMaterial, ByRef M2() As StructuralMaterial, ByRef M3() As StructuralMaterial, ByRef M4() As StructuralMaterial)
        Try
            Select Case MatType
                Case 0 : UpdateMaterialList(sender, M1)
                Case 1 : UpdateMaterialList(sender, M2)
                Case 2 : UpdateMaterialList(sender, M3)
                Case 3 : UpdateMaterialList(sender, M4)
            End Select

        Catch ex As Exception : End Try
    End Sub
    ''' <summary>
    ''' Removes entry n by shifting later entries down one place with Copy_Material, then dropping
    ''' the last slot. The shift runs only for 0 &lt;= n &lt; upper bound; for any other n nothing
    ''' moves, so the last entry is the one removed. Deleting from a single-entry array sets M to
    ''' Nothing. Example: with upper bound 3 and n = 1, entries 2 and 3 are copied into 1 and 2, and
    ''' the array shrinks to upper bound 2.
    ''' </summary>
    Sub Delete_Material(ByRef M() As StructuralMaterial, ByRef n As Integer)
        Try
            Dim i, n2 As Integer
            n2 = M.GetUpperBound(0)
            If n < n2 And n >= 0 Then
                For i = n To n2 - 1
                    Copy_Material(M(i + 1), M(i))
                Next
            End If
            If n2 - 1 >= 0 Then
                ReDim Preserve M(n2 - 1)
            Else
                M = Nothing
            End If
        Catch ex As Exception : End Try
    End Sub
    ''' <summary>
    ''' Returns a new array whose elements have their own Ft, Fut, TH and Fta arrays, so editing the
    ''' copy leaves M's arrays unchanged. Nothing in gives Nothing out, and an empty array gives an
    ''' empty array.
    ''' </summary>
    Function CopyMaterialArray(ByRef M() As StructuralMaterial) As StructuralMaterial()
        If M Is Nothing Then Return Nothing
        Dim ML As New List(Of StructuralMaterial)
        Dim i As Integer
        For i = 0 To M.GetUpperBound(0)
            Dim MS As New StructuralMaterial
            Copy_Material(M(i), MS)
            ML.Add(MS)
        Next
        Return ML.ToArray
    End Function
    ''' <summary>
    ''' Copies every field of M1 into M2. M2's four arrays are resized with ReDim Preserve to the
    ''' length of M1's Ft, then overwritten element by element, so afterwards they are separate from
    ''' M1's. If M1 has no Ft, both sides get single-entry arrays; since M1 is ByVal, that repair
    ''' does not reach the caller's material.
    ''' </summary>
    Sub Copy_Material(M1 As StructuralMaterial, ByRef M2 As StructuralMaterial)
        Dim i, nx As Integer
        Try : nx = M1.Ft.GetUpperBound(0)
            ReDim Preserve M2.Ft(nx), M2.Fut(nx), M2.TH(nx), M2.Fta(nx)
        Catch ex As Exception
            ReDim Preserve M1.Ft(0), M1.Fut(0), M1.TH(0), M1.Fta(0)
            ReDim Preserve M2.Ft(0), M2.TH(0), M2.Fut(0), M2.Fta(0)
        End Try
        M2.Name = M1.Name
        M2.Type = M1.Type
        M2.Index = M1.Index
        M2.Fc = M1.Fc
        M2.FcTP = M1.FcTP
        M2.Fb = M1.Fb
        M2.Fv = M1.Fv
        M2.E = M1.E
        M2.EG = M1.EG
        M2.v = M1.v
        M2.g = M1.g
        M2.kTemp = M1.kTemp
        M2.fckcube = M1.fckcube
        M2.ec2 = M1.ec2
        M2.ec3 = M1.ec3
        M2.eru = M1.eru
        M2.ey = M1.ey
        M2.nEXP = M1.nEXP
        ' M1's Fut, TH and Fta are read up to Ft's upper bound, so they must be at least as long
        ' as Ft.
        For i = 0 To nx
            M2.Ft(i) = M1.Ft(i)
            M2.Fut(i) = M1.Fut(i)
            M2.TH(i) = M1.TH(i)
            M2.Fta(i) = M1.Fta(i)
        Next
    End Sub

#End Region
#Region "STANDARD MATERIAL DATABACE"
    ''' <summary>
    ''' Loads the steel named Name from a semicolon-separated file into M and returns True when it
    ''' is found. The first three lines are skipped. Each following line holds name, E, EG, v, kTemp
    ''' and g, then repeating groups of TH, Fut, Ft and Fta, one group per thickness entry. On a
    ''' missing file or no match, M is unchanged and False is returned; a parse error in the
    ''' matching line propagates after the file is closed.
    ''' </summary>
    Public Function Material_fromSteelWDatabase(ByRef Name As String, ByRef DataBaseFile As String, ByRef M As StructuralMaterial, ByRef MyU As Integer) As Boolean
        'reads the database file into the string array CRMS
        'and processes the record whose name matches
        Material_fromSteelWDatabase = False
        Dim t As String, nx As Integer, l As String
        Dim CRMS() As String
        Dim nxx As Integer, l0 As Integer, myline As String
        Dim i As Integer, j As Integer
        ' File number 15 is closed first in case an earlier read left it open.
        Try : FileClose(15) : Catch ex As Exception : End Try
        Try : FileOpen(15, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        Try
        nx = -1
        Do While Not EOF(15)
            l = LineInput(15)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            CRMS(nx) = l
            t = t + l + vbCrLf
        Loop

        i = 0
        i = CRMS.GetUpperBound(0) - 3
        nxx = -1
        For j = 3 To CRMS.GetUpperBound(0)
            ' Each line is made to end in ";" followed by vbCrLf. Every field, including the last,
            ' is then closed by a semicolon, and the group loop can stop when its index reaches
            ' the line end.
            myline = CRMS(j).Substring(CRMS(j).Length - 1, 1)
            If myline = ";" Then
                CRMS(j) = CRMS(j) + vbCrLf
            Else
                CRMS(j) = CRMS(j) + ";" + vbCrLf
            End If
            i = CRMS(j).IndexOf(";") 'find name
            myline = CRMS(j).Substring(0, i)
            ' Names match case-insensitively, and M.Name takes the file's spelling.
            If myline.ToUpper = Name.ToUpper Then
                M.Name = myline
                i = i + 1
                l0 = CRMS(j).IndexOf(";", i)
                myline = CRMS(j).Substring(i, l0 - i)
                M.E = CDbl(myline)
                i = l0 + 1
                l0 = CRMS(j).IndexOf(";", i)
                myline = CRMS(j).Substring(i, l0 - i)
                M.EG = CDbl(myline)
                i = l0 + 1
                l0 = CRMS(j).IndexOf(";", i)
                myline = CRMS(j).Substring(i, l0 - i)
                M.v = CDbl(myline)
                i = l0 + 1
                l0 = CRMS(j).IndexOf(";", i)
                myline = CRMS(j).Substring(i, l0 - i)
                M.kTemp = CDbl(myline)
                i = l0 + 1
                l0 = CRMS(j).IndexOf(";", i)
                myline = CRMS(j).Substring(i, l0 - i)
                M.g = CDbl(myline) 'specific weight
                ' The stored value is multiplied by 9.806 and rounded to one decimal before any
                ' unit conversion.
                M.g *= 9.806
                M.g = Math.Round(M.g, 1)
                i = l0 + 1
                ' Makes one pass per group of four values and stops once i has moved past the last
                ' ";" to the vbCrLf position. Example: a line with two groups yields TH, Fut, Ft
                ' and Fta arrays with upper bound 1. TH is scaled by 0.1 as it is read.
                Do
                    nxx = nxx + 1
                    ReDim Preserve M.TH(nxx), M.Fut(nxx), M.Ft(nxx), M.Fta(nxx)
                    l0 = CRMS(j).IndexOf(";", i)
                    myline = CRMS(j).Substring(i, l0 - i)
                    M.TH(nxx) = CDbl(myline)
                    M.TH(nxx) *= 0.1
                    i = l0 + 1
                    l0 = CRMS(j).IndexOf(";", i)
                    myline = CRMS(j).Substring(i, l0 - i)
                    M.Fut(nxx) = CDbl(myline) 'FU
                    i = l0 + 1
                    l0 = CRMS(j).IndexOf(";", i)
                    myline = CRMS(j).Substring(i, l0 - i)
                    M.Ft(nxx) = CDbl(myline) 'FY
                    i = l0 + 1
                    l0 = CRMS(j).IndexOf(";", i)
                    myline = CRMS(j).Substring(i, l0 - i)
                    M.Fta(nxx) = CDbl(myline)
                    i = l0 + 1
                Loop Until CRMS(j).IndexOf(vbCrLf) <= i
                ' Exit For stops at the first match, so a duplicate name later in the file is
                ' never read.
                Material_fromSteelWDatabase = True
                Exit For
            End If 'mat-name=name
        Next
        Finally
            ' Runs whether parsing succeeded or threw, so handle 15 is freed before any exception
            ' leaves the function.
            Try : FileClose(15) : Catch ex As Exception : End Try
        End Try
CloseFile:
        If Material_fromSteelWDatabase = True Then

            ' The file's values are treated as being in the units of UnitConvert(1). For any MyU
            ' other than 2 they are converted from there, with rounding.
            If MyU <> 2 Then
                Dim U As UnitConversion
                U = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(1), ModMain.UnitConvert(MyU - 1))
                Material_ModifyUnits(M, U, True)
            End If

        End If
    End Function
    ''' <summary>
    ''' Collects the first ";"-separated field of every line from the fourth onward, using the same
    ''' file layout as Material_fromSteelWDatabase. Line j goes to Names(j - 3).
    ''' </summary>
    Public Function Material_ReadNamesfromSteelWDatabase(ByRef Names() As String, ByRef DataBaseFile As String) As Boolean
        'reads the database file into the string array CRMS
        'and collects the material names
        Material_ReadNamesfromSteelWDatabase = False
        Dim t As String, nx As Integer, l As String
        Dim CRMS() As String
        Dim myline As String
        Dim i As Integer, j As Integer
        Try : FileClose(15) : Catch ex As Exception : End Try
        Try : FileOpen(15, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        Try
        nx = -1
        Do While Not EOF(15)
            l = LineInput(15)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            CRMS(nx) = l
            t = t + l + vbCrLf
        Loop

        i = 0
        ' Names gets one slot per line after the three skipped ones; a file of exactly three lines
        ' gives a zero-length array.
        i = CRMS.GetUpperBound(0) - 3
        ReDim Names(i)
        For j = 3 To CRMS.GetUpperBound(0)
            CRMS(j) = CRMS(j) + vbCrLf
            i = CRMS(j).IndexOf(";") 'find name
            myline = CRMS(j).Substring(0, i)
            Names(j - 3) = myline
        Next
        Finally
            Try : FileClose(15) : Catch ex As Exception : End Try
        End Try
CloseFile:
    End Function
    ''' <summary>
    ''' Five timber grades. Fc, Fb, Ft(0), Fta(0), Fut(0) and Fv are entered as base numbers,
    ''' multiplied by fixed factors in the loop below and rounded to two decimals. They are then
    ''' converted from UnitConvert(0) units when MyU &gt;= 2.
    ''' </summary>
    Sub DefaultTimberMaterials(ByRef MyST() As StructuralMaterial, ByRef MyU As Integer) 'values from EUROCODE recommendations
        ReDim MyST(4)
        Dim i As Integer
        For i = 0 To MyST.GetUpperBound(0)
            ReDim MyST(i).Ft(0)
            ReDim MyST(i).Fut(0)
            ReDim MyST(i).TH(0)
            ReDim MyST(i).Fta(0)
        Next
        MyST(0).Name = "Construction Timber"
        MyST(0).Type = 4 'CONSTRUCTION TIMBER
        MyST(0).Index = 0
        MyST(0).Fc = 1.2
        MyST(0).Fb = 1.6
        MyST(0).Ft(0) = 1.4
        MyST(0).Fta(0) = 1.4
        MyST(0).Fv = 0.8
        MyST(0).Fut(0) = 1.6
        MyST(0).TH(0) = 0

        MyST(0).g = 0.05
        MyST(0).E = 1000
        MyST(0).v = 0.15 'POISSON RATIO
        MyST(0).kTemp = 0.1
        MyST(1).Name = "Regular grade"
        MyST(1).Type = 4
        MyST(1).Index = 1
        MyST(1).Fc = 0.8
        MyST(1).Fb = 1
        MyST(1).Ft(0) = 1
        MyST(1).Fta(0) = 1
        MyST(1).Fv = 0.6
        MyST(1).g = 0.05
        MyST(1).E = 800
        MyST(1).v = 0.15
        MyST(1).kTemp = 0.1
        MyST(1).Fut(0) = 1
        MyST(1).TH(0) = 0

        i = 2
        MyST(i).Name = "Pacific Coast Douglas-Fir"
        MyST(i).Type = 4
        MyST(i).Index = 1
        MyST(i).Fc = 1.25
        MyST(i).Fb = 2.45
        MyST(i).Ft(0) = 2.0
        MyST(i).Fta(0) = 2.0
        MyST(i).Fv = 0.115
        MyST(i).g = 0.05
        MyST(i).E = 1250
        MyST(i).v = 0.15
        MyST(i).kTemp = 0.1
        MyST(i).Fut(0) = 2
        MyST(i).TH(0) = 0

        i = 3
        MyST(i).Name = "Red Pine"
        MyST(i).Type = 4
        MyST(i).Index = 1
        MyST(i).Fc = 1.1
        MyST(i).Fb = 2.45
        MyST(i).Ft(0) = 2.0
        MyST(i).Fta(0) = 2.0
        MyST(i).Fv = 0.085
        MyST(i).g = 0.05
        MyST(i).E = 1280
        MyST(i).v = 0.15
        MyST(i).kTemp = 0.1
        MyST(i).Fut(0) = 2
        MyST(i).TH(0) = 0

        i = 4
        MyST(i).Name = "Southern Pine"
        MyST(i).Type = 4
        MyST(i).Index = 1
        MyST(i).Fc = 1.2
        MyST(i).Fb = 2.4
        MyST(i).Ft(0) = 2.0
        MyST(i).Fta(0) = 2.0
        MyST(i).Fv = 0.11
        MyST(i).g = 0.05
        MyST(i).E = 1500
        MyST(i).v = 0.15
        MyST(i).kTemp = 0.1
        MyST(i).Fut(0) = 2
        MyST(i).TH(0) = 0

        ' Fc is multiplied by 2.77; Fb, Ft, Fta and Fut by 2.94; Fv by 3.33. Example for
        ' Construction Timber: Fc 1.2 × 2.77 = 3.324 → 3.32, Fb 1.6 × 2.94 = 4.704 → 4.7, Fv 0.8 ×
        ' 3.33 = 2.664 → 2.66.
        For i = 0 To 4
            MyST(i).Fc = Math.Round(MyST(i).Fc * 2.77, 2)
            MyST(i).Fb = Math.Round(MyST(i).Fb * 2.94, 2)
            MyST(i).Ft(0) = Math.Round(MyST(i).Ft(0) * 2.94, 2)
            MyST(i).Fta(0) = Math.Round(MyST(i).Fta(0) * 2.94, 2)
            MyST(i).Fut(0) = Math.Round(MyST(i).Fut(0) * 2.94, 2)
            MyST(i).Fv = Math.Round(MyST(i).Fv * 3.33, 2)

        Next
        Try
            If MyU >= 2 Then
                Dim U As ModMain.UnitConversion
                U = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))
                For i = 0 To MyST.GetUpperBound(0)
                    Material_ModifyUnits(MyST(i), U, True) 'CONVERT FROM KSI 
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Fills the combo box with the concrete names from ConcreteMaterialData.txt. The first line is
    ''' a header; every other line is tab-separated, with the name first and a standard code second.
    ''' Standard = 0 lists every record; otherwise only records whose code equals Standard are
    ''' listed. A missing file returns before Clear, leaving the list as it was.
    ''' </summary>
    Public Function ConcreteMaterials_ReadDataBaseList(ByRef L As System.Windows.Forms.ComboBox, ByRef Standard As Integer) As Boolean
        Dim DataBaseFile As String
        DataBaseFile = ModMain.ParentDirectory + "TXTdata\Materials\ConcreteMaterialData.txt"

        Dim CRMS() As String
        Dim myline As String, TITLE As String
        Dim nx As Integer, nT As Integer
        Dim i As Integer, j As Integer
        Dim l0 As Integer, l1 As Integer
        Dim Yr As Integer
        Try : FileClose(119) : Catch ex As Exception : End Try
        Try : FileOpen(119, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        nx = -1
        Do While Not EOF(119)
            myline = LineInput(119)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            CRMS(nx) = myline
            TITLE = TITLE + myline + vbCrLf
        Loop
        nT = 0
        Try : L.Items.Clear() : Catch ex As Exception : End Try
        Try
            ' Starts at 1 to skip the header; nx is the last line index.
            For i = 1 To nx
                ' nT is the first tab, l1 the start of the code column and l0 the second tab. A
                ' line without two tabs, or with a non-integer code, makes Substring or CInt fail
                ' and is skipped by the inner Catch.
                Try : nT = CRMS(i).IndexOf(vbTab)
                    l1 = nT + 1
                    myline = CRMS(i).Substring(0, nT)
                    l0 = CRMS(i).IndexOf(vbTab, l1)
                    Yr = CInt(CRMS(i).Substring(l1, l0 - l1))
                    If Standard = 0 Then
                        L.Items.Add(myline)
                    ElseIf Standard = Yr Then
                        L.Items.Add(myline)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
CloseFile:
        Try : FileClose(119) : Catch ex As Exception : End Try
    End Function
    ''' <summary>
    ''' Applies the same filtering as the combo-box version but returns the names in L, which grows
    ''' by one element per accepted record. L is set to Nothing first, so it stays Nothing when no
    ''' record matches. When the file cannot be opened, L is not touched.
    ''' </summary>
    Public Function ConcreteMaterials_ReadDataBaseList(ByRef L() As String, ByRef Standard As Integer) As Boolean
        Dim DataBaseFile As String
        DataBaseFile = ModMain.ParentDirectory + "TXTdata\Materials\ConcreteMaterialData.txt"

        Dim CRMS() As String
        Dim myline As String, TITLE As String
        Dim nx As Integer, nT As Integer
        Dim i As Integer, j As Integer
        Dim l0 As Integer, l1 As Integer
        Dim Yr As Integer
        Try : FileClose(119) : Catch ex As Exception : End Try
        Try : FileOpen(119, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        nx = -1
        Do While Not EOF(119)
            myline = LineInput(119)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            CRMS(nx) = myline
            TITLE = TITLE + myline + vbCrLf
        Loop
        nT = 0
        Try : L = Nothing : Catch ex As Exception : End Try
        Dim nT2 As Integer
        nT2 = -1
        Try
            For i = 1 To nx
                Try : nT = CRMS(i).IndexOf(vbTab)
                    l1 = nT + 1
                    myline = CRMS(i).Substring(0, nT)
                    l0 = CRMS(i).IndexOf(vbTab, l1)
                    Yr = CInt(CRMS(i).Substring(l1, l0 - l1))
                    If Standard = 0 Then
                        nT2 = nT2 + 1
                        ReDim Preserve L(nT2)
                        L(nT2) = myline

                    ElseIf Standard = Yr Then
                        nT2 = nT2 + 1
                        ReDim Preserve L(nT2)
                        L(nT2) = myline

                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
CloseFile:
        Try : FileClose(119) : Catch ex As Exception : End Try
    End Function

    ''' <summary>
    ''' Finds the record named DES, matched case-insensitively with the same Standard filter as the
    ''' list readers. It loads name, Fc, E, unit weight and FcTP into M, converting from the
    ''' record's own unit system (third column) to MyI.UnitSystem through ModifyUnits_STRMaterial.
    ''' Returns True only when a record was taken; the strain parameters are not set here.
    ''' </summary>
    Public Function ConcreteMaterials_GetFromDataBase(ByRef DES As String, ByRef Standard As Integer, ByRef MyI As ProjectInformation, ByRef M As StructuralMaterial) As Boolean
        ConcreteMaterials_GetFromDataBase = False
        Dim DataBaseFile As String
        DataBaseFile = ModMain.ParentDirectory + "TXTdata\Materials\ConcreteMaterialData.txt"
        Dim TITLE As String

        Dim CRMS() As String
        Dim myline As String, FsType As String
        Dim nx As Integer
        Dim i, nT As Integer
        Dim j, l0 As Integer
        Dim Yr, Yr2 As Integer
        Dim F1, F2, F3, F4 As Double
        Try : FileClose(119) : Catch ex As Exception : End Try
        Try : FileOpen(119, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        nx = -1
        Do While Not EOF(119)
            myline = LineInput(119)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            ' The stored lines keep a trailing vbCrLf, which TakeRecord uses to find the end of
            ' the last column.
            CRMS(nx) = myline + vbCrLf
            TITLE = TITLE + myline + vbCrLf
        Loop
        nT = 0
        Try
            For i = 1 To nx
                Try
                    nT = CRMS(i).IndexOf(vbTab)
                    j = nT + 1
                    FsType = CRMS(i).Substring(0, nT) 'name
                    l0 = CRMS(i).IndexOf(vbTab, j)
                    Yr = CInt(CRMS(i).Substring(j, l0 - j))
                    If Standard = 0 Then
                        ' The jump leaves the loop with i still pointing at the matching line,
                        ' which TakeRecord parses again from the start.
                        If FsType.ToUpper = DES.ToUpper Then GoTo TakeRecord
                    ElseIf Standard = Yr Then
                        If FsType.ToUpper = DES.ToUpper Then GoTo TakeRecord
                    End If
                Catch ex As Exception
                End Try
            Next
            ' Reached only when no line matched, so the function returns False.
            GoTo CloseFile
TakeRecord:
            nT = CRMS(i).IndexOf(vbTab, 0)
            j = nT + 1
            FsType = CRMS(i).Substring(0, nT) 'name
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            Yr = CInt(myline) 'standard
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            Yr2 = CInt(myline) 'unit system of the record
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            F1 = CDbl(myline) 'Fc
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            F2 = CDbl(myline) 'E
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            F3 = CDbl(myline) 'unit weight
            j = j + (myline.Length + 1)
            ' FcTP is the last tab-separated column, read between the final tab and the last
            ' character of the stored line. Any columns between unit weight and FcTP are skipped.
            l0 = CRMS(i).Length - 1
            j = CRMS(i).LastIndexOf(vbTab)
            myline = CRMS(i).Substring(j, l0 - j)
            F4 = CDbl(myline) 'FcTP
            Dim U As ModMain.UnitConversion
            ' UnitConvert is indexed by unit system minus one, the same mapping used for MyU
            ' elsewhere.
            U = DetermineUnitConvertor(UnitConvert(Yr2 - 1), UnitConvert(MyI.UnitSystem - 1))
            M.Name = FsType
            M.Fc = F1
            M.FcTP = F4
            M.g = F3
            M.E = F2
            ' If M has no Ft, it first gets single-entry arrays with Ft(0) taken from M's existing
            ' Fb.
            ModifyUnits_STRMaterial(M, U, True)
            ConcreteMaterials_GetFromDataBase = True
        Catch ex As Exception
        End Try
CloseFile:
        Try : FileClose(119) : Catch ex As Exception : End Try
    End Function

#End Region
#Region "REBAR MATERIAL DATABACE" 'as concrete

    ''' <summary>
    ''' Rebar counterpart of the combo-box list reader. It reads ReinforcementMaterialData.txt with
    ''' the same header skip, column layout and Standard filter.
    ''' </summary>
    Public Function ReinforcementMaterials_ReadDataBaseList(ByRef L As Windows.Forms.ComboBox, ByRef Standard As Integer) As Boolean
        Dim DataBaseFile As String
        DataBaseFile = ModMain.ParentDirectory + "TXTdata\Materials\ReinforcementMaterialData.txt"

        Dim CRMS() As String
        Dim myline As String, TITLE As String
        Dim nx As Integer, nT As Integer
        Dim i As Integer, j As Integer
        Dim l0 As Integer, l1 As Integer
        Dim Yr As Integer
        Try : FileClose(119) : Catch ex As Exception : End Try
        Try : FileOpen(119, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        nx = -1
        Do While Not EOF(119)
            myline = LineInput(119)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            CRMS(nx) = myline
            TITLE = TITLE + myline + vbCrLf
        Loop
        nT = 0
        Try : L.Items.Clear() : Catch ex As Exception : End Try
        Try
            For i = 1 To nx
                Try : nT = CRMS(i).IndexOf(vbTab)
                    l1 = nT + 1
                    myline = CRMS(i).Substring(0, nT)
                    l0 = CRMS(i).IndexOf(vbTab, l1)
                    Yr = CInt(CRMS(i).Substring(l1, l0 - l1))
                    If Standard = 0 Then
                        L.Items.Add(myline)
                    ElseIf Standard = Yr Then
                        L.Items.Add(myline)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
CloseFile:
        Try : FileClose(119) : Catch ex As Exception : End Try
    End Function

    ''' <summary>
    ''' Rebar counterpart of ConcreteMaterials_GetFromDataBase. The columns after name, standard and
    ''' unit system are yield stress, E and, last, unit weight. The yield stress goes to both Ft(0)
    ''' and Fb. Fut and TH must already hold at least one entry for the conversion to succeed;
    ''' otherwise the exception is caught and False is returned.
    ''' </summary>
    Public Function ReinforcementMaterials_GetFromDataBase(ByRef DES As String, ByRef Standard As Integer, ByRef MyI As ProjectInformation, ByRef M As StructuralMaterial) As Boolean
        ReinforcementMaterials_GetFromDataBase = False
        Dim DataBaseFile As String
        DataBaseFile = ModMain.ParentDirectory + "TXTdata\Materials\ReinforcementMaterialData.txt"
        Dim TITLE As String

        Dim CRMS() As String
        Dim myline As String, FsType As String
        Dim nx As Integer
        Dim i, nT As Integer
        Dim j, l0 As Integer
        Dim Yr, Yr2 As Integer
        Dim F1, F2, F3 As Double
        Try : FileClose(119) : Catch ex As Exception : End Try
        Try : FileOpen(119, DataBaseFile, OpenMode.Input)
        Catch : GoTo CloseFile
        End Try
        nx = -1
        Do While Not EOF(119)
            myline = LineInput(119)
            nx = nx + 1
            ReDim Preserve CRMS(nx)
            CRMS(nx) = myline + vbCrLf
            TITLE = TITLE + myline + vbCrLf
        Loop
        nT = 0
        Try
            For i = 1 To nx
                Try
                    nT = CRMS(i).IndexOf(vbTab)
                    j = nT + 1 'First = Name
                    FsType = CRMS(i).Substring(0, nT) 'name
                    l0 = CRMS(i).IndexOf(vbTab, j)
                    Yr = CInt(CRMS(i).Substring(j, l0 - j))
                    If Standard = 0 Then
                        If FsType.ToUpper = DES.ToUpper Then GoTo TakeRecord
                    ElseIf Standard = Yr Then
                        If FsType.ToUpper = DES.ToUpper Then GoTo TakeRecord
                    End If
                Catch ex As Exception
                End Try
            Next
            GoTo CloseFile
TakeRecord:
            nT = CRMS(i).IndexOf(vbTab, 0)
            j = nT + 1
            FsType = CRMS(i).Substring(0, nT) 'name
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            Yr = CInt(myline) 'standard
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            Yr2 = CInt(myline) 'unit system of the record
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            F1 = CDbl(myline) 'yield stress
            j = j + (myline.Length + 1)
            l0 = CRMS(i).IndexOf(vbTab, j)
            myline = CRMS(i).Substring(j, l0 - j)
            F2 = CDbl(myline) 'E
            j = j + (myline.Length + 1)
            ' Unit weight is the last column, taken from the final tab as in the concrete reader.
            l0 = CRMS(i).Length - 1
            j = CRMS(i).LastIndexOf(vbTab)
            myline = CRMS(i).Substring(j, l0 - j)
            F3 = CDbl(myline) 'unit weight
            Dim U As ModMain.UnitConversion
            U = DetermineUnitConvertor(UnitConvert(Yr2 - 1), UnitConvert(MyI.UnitSystem - 1))
            M.Name = FsType
            ' ReDim clears Ft to a single zero entry, dropping any thickness-dependent values M
            ' carried.
            ReDim M.Ft(0)
            M.Ft(0) = F1
            M.Fb = F1
            M.g = F3
            M.E = F2
            ModifyUnits_STRMaterial(M, U, True)
            ReinforcementMaterials_GetFromDataBase = True
        Catch ex As Exception
        End Try
CloseFile:
        Try : FileClose(119) : Catch ex As Exception : End Try
    End Function

#End Region
    ''' <summary>
    ''' Derives strain parameters for each concrete from its own Fc. C must not be Nothing, because
    ''' GetUpperBound runs without a handler.
    ''' </summary>
    Public Sub PassAllConcreteMaterialParameters(ByRef C() As StructuralMaterial, ByRef MyI As ProjectInformation)
        For i = 0 To C.GetUpperBound(0)
            PassAllConcretePropertiesToMaterial(C(i), C(i).Fc, MyI)
        Next
    End Sub
    ''' <summary>
    ''' Overload that passes |ec| and the material's ec3, ec2, eru and Fc into the full form. The
    ''' absolute value is computed into a temporary, so the ByRef parameter leaves the caller's ec
    ''' unchanged.
    ''' </summary>
    Function Concrete_SigmaC(ByRef ec As Double, ByVal EQ_TYPE As Integer, ByRef C As StructuralMaterial, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef eCmax As Double) As Double
        Return Concrete_SigmaC(CDbl(Math.Abs(ec)), EQ_TYPE, C.ec3, C.ec2, C.eru, C.Fc, C.nEXP, Beta1, alpha1, eCmax)
    End Function
    ''' <summary>
    ''' Concrete stress for strain ec under the curve chosen by EQ_TYPE; any EQ_TYPE other than 0 or
    ''' 2 returns 0.
    ''' </summary>
    Function Concrete_SigmaC(ByRef ec As Double, ByVal EQ_TYPE As Integer, ByRef ec3 As Double, ByRef ec2 As Double, ByRef ecu As Double, ByRef Fcd As Double, ByRef nEXP As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef ecMax As Double) As Double
        Select Case EQ_TYPE
            Case 0 'eurocode parabola-rectangle: Fcd*(1-(1-ec/ec2)^nEXP)
                ' Parabola up to ec2, constant Fcd beyond it. Example: ec2 = 0.002, nEXP = 2 and
                ' ec = 0.001 give Fcd × (1 - 0.5²) = 0.75 Fcd.
                If ec <= ec2 Then
                    Concrete_SigmaC = Fcd * (1 - (1 - ec / ec2) ^ nEXP)
                Else
                    Concrete_SigmaC = Fcd
                End If
            Case 2 'rectangular stress block
                Dim ecutt As Double
                ' Strains below (1 - Beta1) × ec2 carry no stress; Beta1 = 0.85 and ec2 = 0.002
                ' give a cutoff of 0.0003. Above it, the stress is alpha1 × Fcd times -ecMax /
                ' 0.003 clamped to [0, 1]. So ecMax = -0.0015 gives half of alpha1 × Fcd, and any
                ' positive ecMax gives 0.
                ecutt = (1 - Beta1) * ec2
                If ec < ecutt Then
                    Concrete_SigmaC = 0
                Else
                    Concrete_SigmaC = alpha1 * Fcd * Math.Max(Math.Min(-ecMax / 0.003, 1), 0)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Returns 0.002 below fck 50, otherwise (2 + 0.085 (fck - 50)^0.53) / 1000. For fck = 70:
    ''' 20^0.53 ≈ 4.89, giving (2 + 0.416) / 1000 ≈ 0.00242.
    ''' </summary>
    Function EC_ConcreteYield_ec2(ByRef fck As Double) As Double
        If fck >= 50 Then
            EC_ConcreteYield_ec2 = 2 + 0.085 * (fck - 50) ^ 0.53
            EC_ConcreteYield_ec2 /= 1000
        Else
            EC_ConcreteYield_ec2 = 0.002
        End If
    End Function
    ''' <summary>
    ''' Returns 0.00175 below fck 50, otherwise (1.75 + 0.55 (fck - 50) / 40) / 1000. For fck = 70:
    ''' (1.75 + 0.275) / 1000 = 0.002025.
    ''' </summary>
    Function EC_ConcreteYield_ec3(ByRef fck As Double) As Double
        If fck >= 50 Then
            EC_ConcreteYield_ec3 = 1.75 + 0.55 * ((fck - 50) / 40)
            EC_ConcreteYield_ec3 /= 1000
        Else
            EC_ConcreteYield_ec3 = 0.00175
        End If
    End Function
    ''' <summary>
    ''' At fck 70 this gives (2.6 + 35*0.2^4)/1000 = 0.002656. Below fck 50 the fixed value 0.0035
    ''' is returned.
    ''' </summary>
    Function EC_ConcreteRupture_ec3u(ByRef fck As Double) As Double
        ' At exactly fck = 50 the formula gives (2.6 + 35 × 0.4^4) / 1000 = 0.003496, just under
        ' the 0.0035 used below 50.
        If fck >= 50 Then
            EC_ConcreteRupture_ec3u = 2.6 + 35 * ((90 - fck) / 100) ^ 4
            EC_ConcreteRupture_ec3u /= 1000
        Else
            EC_ConcreteRupture_ec3u = 0.0035
        End If
    End Function
    ''' <summary>
    ''' Returns 2 below fck 50, otherwise 1.4 + 23.4 ((90 - fck) / 100)^4. For fck = 70: 1.4 + 23.4
    ''' × 0.0016 ≈ 1.437.
    ''' </summary>
    Function EC_ConcreteRupture_exponenet(ByRef fck As Double) As Double
        If fck >= 50 Then
            EC_ConcreteRupture_exponenet = 1.4 + 23.4 * ((90 - fck) / 100) ^ 4
        Else
            EC_ConcreteRupture_exponenet = 2
        End If
    End Function
    ''' <summary>
    ''' Fills ec2, ec3, nEXP and eru of C from myFck. For any unit system other than 2, the strength
    ''' is first multiplied by UnitConvert(system - 1).fc / UnitConvert(1).fc, and the fck-50 tests
    ''' apply to that rescaled value. C.Fc itself is not changed, because the rescaling works on the
    ''' copy myFck2.
    ''' </summary>
    Sub PassAllConcretePropertiesToMaterial(ByRef C As StructuralMaterial, ByRef myFck As Double, ByRef MyI As ProjectInformation)
        Dim myFck2 As Double
        myFck2 = myFck
        If MyI.UnitSystem <> 2 Then myFck2 *= ModMain.UnitConvert(MyI.UnitSystem - 1).fc / ModMain.UnitConvert(1).fc
        C.ec2 = EC_ConcreteYield_ec2(myFck2)
        C.ec3 = EC_ConcreteYield_ec3(myFck2)
        C.nEXP = EC_ConcreteRupture_exponenet(myFck2)
        C.eru = EC_ConcreteRupture_ec3u(myFck2)

    End Sub
    ''' <summary>
    ''' Writes one material as an element named GENNAME with attribute id. Each array is written as
    ''' N_of_ plus its name, holding the upper bound (-1 when Nothing), followed by one element per
    ''' entry named with the array name and index, such as Fut0, Fut1. ReadStructuralMaterialXML
    ''' reads this layout back.
    ''' </summary>
    Public Sub WriteStructuralMaterialToXML(ByRef MyM As StructuralMaterial, ByRef x As Xml.XmlWriter, ByRef id As String, Optional GENNAME As String = "Structural_Material")

        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("id", id)
        x.WriteElementString("Name", MyM.Name)
        x.WriteElementString("Type", MyM.Type)
        x.WriteElementString("Index", MyM.Index)
        x.WriteElementString("Fc", MyM.Fc)
        x.WriteElementString("FcTP", MyM.FcTP)
        x.WriteElementString("Fb", MyM.Fb)
        Dim i, n2 As Integer
        ' The N_of_ elements hold upper bounds, not counts, so a single entry is written as 0.
        If MyM.Fut Is Nothing Then n2 = -1 Else n2 = MyM.Fut.GetUpperBound(0)
        x.WriteElementString("N_of_Fut", n2)
        If n2 >= 0 Then
            For i = 0 To n2
                x.WriteElementString("Fut" & i.ToString, MyM.Fut(i))

            Next
        End If
        If MyM.Ft Is Nothing Then n2 = -1 Else n2 = MyM.Ft.GetUpperBound(0)
        x.WriteElementString("N_of_Ft", n2)
        If n2 >= 0 Then
            For i = 0 To n2
                x.WriteElementString("Ft" & i.ToString, MyM.Ft(i))

            Next
        End If

        If MyM.Fta Is Nothing Then n2 = -1 Else n2 = MyM.Fta.GetUpperBound(0)
        x.WriteElementString("N_of_Fta", n2)
        If n2 >= 0 Then
            For i = 0 To n2
                x.WriteElementString("Fta" & i.ToString, MyM.Fta(i))

            Next
        End If
        If MyM.TH Is Nothing Then n2 = -1 Else n2 = MyM.TH.GetUpperBound(0)
        x.WriteElementString("N_of_TH", n2)
        If n2 >= 0 Then
            For i = 0 To n2
                x.WriteElementString("TH" & i.ToString, MyM.TH(i))

            Next
        End If
        x.WriteElementString("Fv", MyM.Fv)
        x.WriteElementString("E", MyM.E)
        x.WriteElementString("EG", MyM.EG)
        x.WriteElementString("v", MyM.v)
        x.WriteElementString("g", MyM.g)
        x.WriteElementString("kTemp", MyM.kTemp)
        x.WriteElementString("fckcube", MyM.fckcube)
        x.WriteElementString("ec2", MyM.ec2)
        x.WriteElementString("ec3", MyM.ec3)
        x.WriteElementString("eru", MyM.eru)
        x.WriteElementString("ey", MyM.ey)
        x.WriteElementString("nEXP", MyM.nEXP)
        x.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Reads the N_of_ layout. A first pass takes the scalar fields and array counts. Each array is
    ''' then recreated from its count and filled by scanning all children for the indexed element
    ''' names. On Error Resume Next skips any field that fails to convert, leaving its prior value.
    ''' A missing count stays 0, which creates a single-entry array.
    ''' </summary>
    Public Sub ReadStructuralMaterialXML(ByRef MyM As StructuralMaterial, ByRef xL As Xml.XmlNode)
        On Error Resume Next
        Dim xN As Xml.XmlNode, n_Fut As Integer, n_Ft As Integer, Fta As Integer, TH As Integer
        Dim i As Integer
        For Each xN In xL.ChildNodes
            Select Case xN.LocalName
                Case "Name" : MyM.Name = xN.InnerText
                Case "Type" : MyM.Type = CInt(xN.InnerText)
                Case "Index" : MyM.Index = CInt(xN.InnerText)
                Case "Fc" : MyM.Fc = CDbl(xN.InnerText)
                Case "FcTP" : MyM.FcTP = CDbl(xN.InnerText)
                Case "Fb" : MyM.Fb = CDbl(xN.InnerText)
                Case "N_of_Fut" : n_Fut = CInt(xN.InnerText)
                Case "N_of_Ft" : n_Ft = CInt(xN.InnerText)
                Case "N_of_Fta" : Fta = CInt(xN.InnerText)
                Case "N_of_TH" : TH = CInt(xN.InnerText)
                Case "Fv" : MyM.Fv = CDbl(xN.InnerText)
                Case "E" : MyM.E = CDbl(xN.InnerText)
                Case "EG" : MyM.EG = CDbl(xN.InnerText)
                Case "v" : MyM.v = CDbl(xN.InnerText)
                Case "g" : MyM.g = CDbl(xN.InnerText)
                Case "kTemp" : MyM.kTemp = CDbl(xN.InnerText)
                Case "fckcube" : MyM.fckcube = CDbl(xN.InnerText)
                Case "ec2" : MyM.ec2 = CDbl(xN.InnerText)
                Case "ec3" : MyM.ec3 = CDbl(xN.InnerText)
                Case "eru" : MyM.eru = CDbl(xN.InnerText)
                Case "ey" : MyM.ey = CDbl(xN.InnerText)
                Case "nEXP" : MyM.nEXP = CDbl(xN.InnerText)
            End Select
        Next
        ' A count of -1 leaves the existing array untouched rather than clearing it.
        If n_Fut >= 0 Then
            ReDim MyM.Fut(n_Fut)
            For i = 0 To n_Fut
                For Each xN In xL.ChildNodes
                    Select Case xN.LocalName
                        Case "Fut" & i.ToString : MyM.Fut(i) = CDbl(xN.InnerText)
                    End Select
                Next
            Next
        End If
        If n_Ft >= 0 Then
            ReDim MyM.Ft(n_Ft)
            For i = 0 To n_Ft
                For Each xN In xL.ChildNodes
                    Select Case xN.LocalName
                        Case "Ft" & i.ToString : MyM.Ft(i) = CDbl(xN.InnerText)
                    End Select
                Next
            Next
        End If
        If Fta >= 0 Then
            ReDim MyM.Fta(Fta)
            For i = 0 To Fta
                For Each xN In xL.ChildNodes
                    Select Case xN.LocalName
                        Case "Fta" & i.ToString : MyM.Fta(i) = CDbl(xN.InnerText)
                    End Select
                Next
            Next
        End If
        If TH >= 0 Then
            ReDim MyM.TH(TH)
            For i = 0 To TH
                For Each xN In xL.ChildNodes
                    Select Case xN.LocalName
                        Case "TH" & i.ToString : MyM.TH(i) = CDbl(xN.InnerText)
                    End Select
                Next
            Next
        End If
        ' An eru of 0, including one left by a missing element, becomes 0.0675.
        If MyM.eru = 0 Then MyM.eru = 0.0675


    End Sub
    ''' <summary>
    ''' Writes the project's concrete and rebar lists as two group elements. Each group has its
    ''' upper bound (-1 when Nothing) followed by one Structural_Material per entry, whose id is the
    ''' index. The upper bounds come from Project3D.Concrete and Project3D.RebarSteel.
    ''' </summary>
    Public Sub WriteStructuralMaterialsToXML(ByRef x As Xml.XmlWriter, ByRef id As String)
        x.WriteStartElement("Concrete_Materials")
        x.WriteAttributeString("id", "All")
        Dim i, nx As Integer
        If Project3D.Concrete Is Nothing Then nx = -1 Else nx = Project3D.Concrete.GetUpperBound(0)
        x.WriteElementString("Number_of_Concrete_Materials", nx)
        If nx >= 0 Then
            For i = 0 To nx
                Dim M As StructuralMaterial
                M = Concrete(i)
                WriteStructuralMaterialToXML(M, x, i, "Structural_Material")
            Next
        End If
        x.WriteEndElement()
        x.WriteStartElement("RebarSteel_Materials")
        x.WriteAttributeString("id", "All")
        If Project3D.RebarSteel Is Nothing Then nx = -1 Else nx = Project3D.RebarSteel.GetUpperBound(0)
        x.WriteElementString("Number_of_RebarSteel_Materials", nx)
        If nx >= 0 Then
            For i = 0 To nx
                Dim M As StructuralMaterial
                M = RebarSteel(i)
                WriteStructuralMaterialToXML(M, x, i, "Structural_Material")
            Next
        End If


        x.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Reads one group written by WriteStructuralMaterialsToXML into SC. The count element sizes
    ''' SC, then the Structural_Material children fill it in document order; their id attributes are
    ''' ignored. Under On Error Resume Next, a material that appears before the count, or beyond it,
    ''' is skipped.
    ''' </summary>
    Public Sub ReadStructuralMaterialsXML(ByRef xL As Xml.XmlNode, ByRef SC() As StructuralMaterial)
        On Error Resume Next
        SC = Nothing
        Dim xN As Xml.XmlNode, N As Integer, nxC As Integer
        nxC = -1
        For Each xN In xL.ChildNodes
            Select Case xN.LocalName
                Case "Number_of_Concrete_Materials" : N = CInt(xN.InnerText)
                    ' Either count element sizes SC the same way, so this routine reads a concrete
                    ' group or a rebar group.
                    ReDim SC(N)
                Case "Number_of_RebarSteel_Materials" : N = CInt(xN.InnerText)
                    ReDim SC(N)
                Case "Structural_Material"
                    nxC = nxC + 1
                    SC(nxC) = New StructuralMaterial
                    ReadStructuralMaterialXML(SC(nxC), xN)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Loads the US steel and concrete sets from the database files. Any exception is shown in a
    ''' message box, and any step not yet done is skipped.
    ''' </summary>
    Public Sub SetUSmaterials(ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MSTL() As StructuralMaterial)
        Try
            SetUS_SteelBeamMaterials(MSTL)

            SetUS_ConcreteMaterials(MCONC)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "DeepEX: Error setting up USA materials")
        End Try
    End Sub
    ''' <summary>
    ''' Sets SteelWorldDir and loads A36 and A50 from materlib.CSV into the first two entries of
    ''' MSTL, in the project's unit system. An entry whose name is not found keeps its previous
    ''' contents.
    ''' </summary>
    Public Sub SetUS_SteelBeamMaterials(ByRef MSTL() As StructuralMaterial)
        SteelWorldDir = ModMain.ParentDirectory + "stlw\"
        Dim DATAFILE As String
        DATAFILE = SteelWorldDir + "materlib.CSV"
        ' ReDim Preserve keeps entries 0 and 1 and drops any beyond them.
        ReDim Preserve MSTL(1)
        Dim s As String
        s = "A36"
        Material_fromSteelWDatabase(s, DATAFILE, MSTL(0), Project3D.GeneralInfo.UnitSystem)
        s = "A50"
        Material_fromSteelWDatabase(s, DATAFILE, MSTL(1), Project3D.GeneralInfo.UnitSystem)
    End Sub

    ''' <summary>
    ''' Loads every concrete listed under standard code 2, in file order, into MCONC, which is sized
    ''' to match.
    ''' </summary>
    Public Sub SetUS_ConcreteMaterials(ByRef MCONC() As StructuralMaterial)
        Dim MNAME() As String
        ConcreteMaterials_ReadDataBaseList(MNAME, 2) 'ACI
        Dim ni As Integer = MNAME.GetUpperBound(0)
        ReDim Preserve MCONC(ni)
        Dim i As Integer
        For i = 0 To ni
            ConcreteMaterials_GetFromDataBase(MNAME(i), 2, Project3D.GeneralInfo, MCONC(i))
        Next
    End Sub
    ''' <summary>
    ''' Newer XML layout: a GENNAME element with a Number child holding the upper bound (-1 for
    ''' Nothing), then one StructuralMaterial element per entry whose ID is its index.
    ''' </summary>
    Public Sub MaterialsToXML(ByRef X As Xml.XmlWriter, ByRef M() As StructuralMaterial, ByRef GENNAME As String)
        X.WriteStartElement(GENNAME)
        X.WriteAttributeString("ID", GENNAME)
        Dim i, nm As Integer
        nm = -1
        If M IsNot Nothing Then
            nm = M.GetUpperBound(0)
            X.WriteElementString("Number", CStr(nm))
            For i = 0 To nm
                MaterialToXML(X, M(i), i)
            Next
        Else
            X.WriteElementString("Number", CStr(nm))
        End If
        X.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Rebuilds M from the MaterialsToXML layout. Number must come before the materials, because M
    ''' is Nothing until it is read. Each StructuralMaterial lands at the slot named by its ID
    ''' attribute, so the materials may appear in any order.
    ''' </summary>
    Public Sub MaterialsFromXML(ByRef XL As Xml.XmlNode, ByRef M() As StructuralMaterial)
        Dim i As Integer
        M = Nothing
        For Each Nx As Xml.XmlNode In XL.ChildNodes
            Select Case Nx.LocalName
                ' Number is an upper bound; -1 from an empty list makes M a zero-length array.
                Case "Number" : Dim nxxx = CInt(Nx.InnerText) : ReDim M(nxxx)
                Case "StructuralMaterial" : i = CInt(Nx.Attributes("ID").InnerText) : MaterialFromXML(Nx, M(i))
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Writes one material with its scalars as child elements and the four arrays as Point
    ''' elements, each carrying Ft, Fta, Fut and TH for one index. Because M is ByRef, Ft is created
    ''' if missing and TH is resized to Ft's length before writing. Fta and Fut are read over the
    ''' same index range.
    ''' </summary>
    Public Sub MaterialToXML(ByRef x As Xml.XmlWriter, ByRef M As StructuralMaterial, ByRef ID As String)

        x.WriteStartElement("StructuralMaterial")
        x.WriteAttributeString("ID", ID)
        Dim i, j, n2 As Integer
        Try
            n2 = M.Ft.GetUpperBound(0)
        Catch ex As Exception
            n2 = 0
            ReDim Preserve M.Ft(n2), M.Fut(n2), M.TH(n2), M.Fta(n2)
        End Try
        Try
            j = M.TH.GetUpperBound(0)
            If j <> n2 Then Throw New Exception
        Catch ex As Exception
            j = n2
            ReDim Preserve M.TH(j)
        End Try

        x.WriteElementString("Name", M.Name)
        x.WriteElementString("Type", M.Type)
        x.WriteElementString("Index", M.Index)
        x.WriteElementString("Fc", M.Fc)
        x.WriteElementString("FcTP", M.FcTP)
        x.WriteElementString("Fb", M.Fb)
        x.WriteElementString("Fv", M.Fv)
        x.WriteElementString("E", M.E)
        x.WriteElementString("EG", M.EG)
        x.WriteElementString("v", M.v)
        x.WriteElementString("g", M.g)
        x.WriteElementString("kTemp", M.kTemp)
        x.WriteElementString("fckcube", M.fckcube)
        x.WriteElementString("ec2", M.ec2)
        x.WriteElementString("ec3", M.ec3)
        x.WriteElementString("eru", M.eru)
        x.WriteElementString("ey", M.ey)
        x.WriteElementString("nEXP", M.nEXP)
        ' As with N_of_ in the other layout, Points is the upper bound, so a single point is
        ' written as 0.
        x.WriteElementString("Points", n2)

        For i = 0 To n2
            x.WriteStartElement("Point")
            x.WriteAttributeString("ID", i)
            x.WriteElementString("Ft", M.Ft(i))
            x.WriteElementString("Fta", M.Fta(i))
            x.WriteElementString("Fut", M.Fut(i))
            x.WriteElementString("TH", M.TH(i))
            x.WriteEndElement()
        Next

        x.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Reads the MaterialToXML layout into M. A Point that arrives before Points gets single-entry
    ''' arrays, so ID 0 can still be stored. Each Point writes its values at the index given by its
    ''' ID attribute, and an ID outside the sized range throws to the caller.
    ''' </summary>
    Public Sub MaterialFromXML(ByRef xL As Xml.XmlNode, ByRef M As StructuralMaterial)
        Dim i As Integer, j As Integer, n0 As Integer
        Dim jhx As Integer
        n0 = -1
        For Each Xn As Xml.XmlNode In xL.ChildNodes
            Select Case Xn.LocalName
                Case "Name"
                    M.Name = Xn.InnerText
                Case "Type"
                    M.Type = CInt(Xn.InnerText)
                Case "Index"
                    M.Index = CInt(Xn.InnerText)
                Case "Fc"
                    M.Fc = CDbl(Xn.InnerText)
                Case "FcTP"
                    M.FcTP = CDbl(Xn.InnerText)
                Case "Fb"
                    M.Fb = CDbl(Xn.InnerText)
                Case "Fv"
                    M.Fv = CDbl(Xn.InnerText)
                Case "E"
                    M.E = CDbl(Xn.InnerText)
                Case "EG"
                    M.EG = CDbl(Xn.InnerText)
                Case "v"
                    M.v = CDbl(Xn.InnerText)
                Case "g"
                    M.g = CDbl(Xn.InnerText)
                Case "kTemp"
                    M.kTemp = CDbl(Xn.InnerText)
                Case "fckcube"
                    M.fckcube = CDbl(Xn.InnerText)
                Case "ec2"
                    M.ec2 = CDbl(Xn.InnerText)
                Case "ec3"
                    M.ec3 = CDbl(Xn.InnerText)
                Case "eru"
                    M.eru = CDbl(Xn.InnerText)
                Case "ey"
                    M.ey = CDbl(Xn.InnerText)
                Case "nEXP"
                    M.nEXP = CDbl(Xn.InnerText)
                Case "Points"
                    n0 = CInt(Xn.InnerText)
                    ' Sizes all four arrays from the upper bound, discarding their previous
                    ' contents.
                    ReDim M.Ft(n0), M.Fut(n0), M.TH(n0), M.Fta(n0)
                Case "Point"
                    jhx = CInt(Xn.Attributes("ID").InnerText)
                    If n0 < 0 Then
                        n0 = 0
                        ReDim Preserve M.Ft(n0), M.Fut(n0), M.TH(n0), M.Fta(n0)
                    End If
                    For Each Yn As Xml.XmlNode In Xn.ChildNodes
                        Select Case Yn.LocalName
                            Case "Ft" : M.Ft(jhx) = CDbl(Yn.InnerText)
                            Case "Fta" : M.Fta(jhx) = CDbl(Yn.InnerText)
                            Case "Fut" : M.Fut(jhx) = CDbl(Yn.InnerText)
                            Case "TH" : M.TH(jhx) = CDbl(Yn.InnerText)

                        End Select
                    Next

            End Select
        Next

    End Sub

    ''' <summary>
    ''' One replacement of E for the material (MatType, MatIndex), taking effect from stage ActStage
    ''' onward. MaterialE resolves the E for a stage from an array of these. The helpers keep such
    ''' an array consistent when stages are deleted, materials are renumbered or duplicates occur.
    ''' Most helpers take the array as a parameter and work on it rather than on the instance they
    ''' are called on.
    ''' </summary>
    Class MaterialChange
        'defined at every stage where the material stiffness changes
        Public ID As String
        Public ActStage As Integer
        Public MatType As Integer
        Public MatIndex As Integer
        Public Enew As Double
        Sub New(ByVal MyID As String, ByVal MyN As Integer, ByVal TypeMat As Integer, ByVal IndexMat As Integer, ByVal Evalue As Double)
            ID = MyID
            ActStage = MyN
            MatType = TypeMat
            MatIndex = IndexMat
            Enew = Evalue
        End Sub
        ''' <summary>
        ''' Same as the constructor, but takes an integer ID and stores its text.
        ''' </summary>
        Sub SetValues(ByVal MyID As Integer, ByVal MyN As Integer, ByVal TypeMat As Integer, ByVal IndexMat As Integer, ByVal Evalue As Double)
            ID = MyID.ToString
            ActStage = MyN
            MatType = TypeMat
            MatIndex = IndexMat
            Enew = Evalue
        End Sub
        ''' <summary>
        ''' Copies into an existing instance, so M2 must not be Nothing.
        ''' </summary>
        Sub CopyTo(ByRef M2 As MaterialChange)
            M2.ID = ID
            M2.ActStage = ActStage
            M2.MatIndex = MatIndex
            M2.MatType = MatType
            M2.Enew = Enew
        End Sub


        ''' <summary>
        ''' Adjusts this change for the deletion of stage MyN. It returns True when the change
        ''' belongs to that stage, but does not remove the change itself, and it moves later stages
        ''' down by one. Example: deleting stage 3 turns ActStage 5 into 4, flags ActStage 3 and
        ''' leaves 2 alone. MyN is Object, so the comparisons are late-bound.
        ''' </summary>
        Function DeleteStage(ByVal MyN As Object) As Boolean
            DeleteStage = False
            Try
                If MyN = ActStage Then DeleteStage = True 'we delete this stage
                If MyN < ActStage Then ActStage = ActStage - 1
            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Removes element Ndel from M by copying each later element one place down and shrinking
        ''' the array. The copying goes through CopyTo into the existing objects, so the object at
        ''' index i afterwards carries the values that were at i + 1. Ndel beyond the upper bound
        ''' changes nothing, and removing the only element sets M to Nothing. Example: A, B, C with
        ''' Ndel = 0 become B, C.
        ''' </summary>
        Function DeleteChange(ByRef M() As MaterialChange, ByVal Ndel As Integer)
            Try
                Dim i, nm As Integer
                nm = M.GetUpperBound(0)
                If Ndel < nm Then
                    For i = Ndel To nm - 1
                        M(i + 1).CopyTo(M(i))
                    Next
                    ' After the shift, the last slot holds a duplicate, so that slot is the one
                    ' dropped.
                    Ndel = nm
                End If
                If Ndel = nm And nm > 0 Then
                    ReDim Preserve M(Ndel - 1)
                ElseIf Ndel = 0 And nm = 0 Then
                    M = Nothing

                End If 'else nothing (no change as deleted stage did not match anything)

            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' Renumbers MatIndex after the material lists are rebuilt. Each index array lists, for
        ''' every new position j, the old index now sitting there, and a change pointing at old
        ''' index k moves to the j where the array holds k. Example: MSindex = {2, 0} turns a steel
        ''' change on index 0 into index 1 and deletes one on index 1. Changes whose MatType is
        ''' outside 0 to 3 are deleted too.
        ''' </summary>
        Sub PassMaterialChanges_ToMaterialChanges(ByRef M() As MaterialChange, ByRef MSindex() As Integer, ByRef MCindex() As Integer, ByRef MRindex() As Integer, ByRef MUindex() As Integer)
            'every change in M() is fitted to the arrays used in the input
            'if this fails then the record is deleted
            Try
                Dim i, j, nm, i0 As Integer
StartOver:
                nm = M.GetUpperBound(0)
                For i = i0 To nm
                    ' MatType 0 to 3 are looked up in MSindex, MCindex, MRindex and MUindex, in
                    ' that order.
                    Select Case M(i).MatType
                        Case 0
                            For j = 0 To MSindex.GetUpperBound(0)
                                If MSindex(j) = M(i).MatIndex Then
                                    M(i).MatIndex = j
                                    GoTo NextChange
                                End If
                            Next
                        Case 1
                            For j = 0 To MCindex.GetUpperBound(0)
                                If MCindex(j) = M(i).MatIndex Then
                                    M(i).MatIndex = j
                                    GoTo NextChange
                                End If
                            Next
                        Case 2
                            For j = 0 To MRindex.GetUpperBound(0)
                                If MRindex(j) = M(i).MatIndex Then
                                    M(i).MatIndex = j
                                    GoTo NextChange
                                End If
                            Next
                        Case 3
                            For j = 0 To MUindex.GetUpperBound(0)
                                If MUindex(j) = M(i).MatIndex Then
                                    M(i).MatIndex = j
                                    GoTo NextChange
                                End If
                            Next
                    End Select
                    'if not assigned then delete
                    M(0).DeleteChange(M, i)
                    ' After a deletion the next element has moved into slot i, so the scan
                    ' restarts at i rather than at 0, with nm refreshed. If the deletion leaves M
                    ' as Nothing, the next GetUpperBound throws and the Catch ends the pass.
                    i0 = i
                    GoTo StartOver
NextChange:
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Deletes every change whose ActStage is above Nmax, restarting from the first element
        ''' after each deletion because the elements shift. When the last change goes, M becomes
        ''' Nothing and the Catch ends the scan.
        ''' </summary>
        Sub ExamineMaxStage(ByRef Nmax As Integer, ByRef M() As MaterialChange)
            Try
                Dim i, nm As Integer
StartOver:
                nm = M.GetUpperBound(0)
                For i = 0 To nm
                    If M(i).ActStage > Nmax Then
                        DeleteChange(M, i)
                        GoTo StartOver
                    End If
                Next
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' For changes sharing MatType, MatIndex and ActStage, the earlier one in the array is
        ''' deleted and the later one kept; the scan restarts until no such pair remains. Example:
        ''' (type 0, index 0, stage 2, E 10) followed by (type 0, index 0, stage 2, E 20) leaves
        ''' only E 20.
        ''' </summary>
        Sub RemoveRedundant(ByRef M() As MaterialChange) 'for multiple definitions of one thing at one stage
            Try
                Dim i, nm, j As Integer
StartOver:
                nm = M.GetUpperBound(0)
                ' Zero or one change cannot hold a duplicate. A Nothing array makes GetUpperBound
                ' throw, and the Catch ends the call.
                If nm <= 0 Then Exit Sub
                For i = 0 To nm - 1
                    For j = i + 1 To nm
                        If M(i).MatType = M(j).MatType AndAlso M(i).MatIndex = M(j).MatIndex AndAlso M(i).ActStage = M(j).ActStage Then
                            Try
                                M(i).DeleteChange(M, i)
                                GoTo StartOver
                            Catch ex As Exception
                                GoTo StartOver
                            End Try
                        End If
                    Next
                Next

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Writes the five fields on one line joined by DIVS and ending in vbCrLf. An empty ID is
        ''' stored as one space, which also changes this instance's ID.
        ''' </summary>
        Overloads Function ToString(ByVal DIVS As String) As String
            If ID = "" Then ID = " "
            ToString &= ID & DIVS & ActStage & DIVS & MatType & DIVS & MatIndex & DIVS & Enew & vbCrLf
            Return ToString
        End Function
        ''' <summary>
        ''' Reads the ToString layout from index n of e and leaves n after the line ending. As in
        ''' the material parser, DIVS must be one character, and a missing delimiter makes Substring
        ''' throw.
        ''' </summary>
        Overloads Sub FromString(ByVal e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef DIVS As String)
            Dim nb As Integer, a As String
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            ID = a
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            ActStage = CInt(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            MatType = CInt(a)
            n = n + a.Length + 1
            nb = e.IndexOf(DIVS, n)
            a = e.Substring(n, nb - n)
            MatIndex = CInt(a)
            n = n + a.Length + 1
            nb = e.IndexOf(vbCrLf, n)
            a = e.Substring(n, nb - n)
            Enew = CDbl(a)
            n = n + a.Length + 2
        End Sub

        ''' <summary>
        ''' Only E depends on units; stage, type and index are plain counts.
        ''' </summary>
        Sub ModifyMyUnits(ByRef Utemp As UnitConversion, ByVal DoRound As Boolean)
            Enew *= Utemp.E
            If DoRound = True Then
                Enew = Math.Round(Enew, Utemp.rE)
            End If

        End Sub
        ''' <summary>
        ''' Returns the E in effect for material (MatT, MatN) at stage MyN. The result is Ebase
        ''' unless a change for that material has ActStage &lt;= MyN; then the Enew of the highest
        ''' such stage wins, with ties going to the later element. jxp holds the stage of the last
        ''' accepted change, so a lower stage later in the array cannot override a higher one.
        ''' Example: Ebase 30000 with changes at stage 2 (20000) and stage 5 (15000) gives 30000 for
        ''' MyN = 1, 20000 for 4 and 15000 for 6. A Nothing or empty M returns Ebase.
        ''' </summary>
        Function MaterialE(ByRef MyN As Integer, ByRef Ebase As Double, ByRef MatT As Integer, ByRef MatN As Integer, ByVal M() As MaterialChange)
            Dim j As Integer, jxp As Integer = -1
            Try
                MaterialE = Ebase
                For j = 0 To M.GetUpperBound(0)
                    If MatT = M(j).MatType And MatN = M(j).MatIndex AndAlso (M(j).ActStage >= jxp And M(j).ActStage <= MyN) Then
                        MaterialE = M(j).Enew : jxp = M(j).ActStage
                    End If
                Next
            Catch ex As Exception

            End Try
        End Function
    End Class

End Module
