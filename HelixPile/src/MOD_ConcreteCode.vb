Option Strict Off
Option Explicit On

''' <summary>
''' Concrete design codes: one ConcreteCode per entry of MOD_Concrete.ConcreteCodes. The slot of a
''' code is its Index, which follows the Code_* constants of MOD_RCsolver_Calculations (0 = ACI 318,
''' 1-22 = EC2/EC8 and their national annexes, 23 = AS3600-2009, ... 31 = EC2 Singapore).
''' </summary>
Module MOD_ConcreteCode

    ''' <summary>Values of ConcreteCode.GeneralType.</summary>
    Public Enum GeneralConcreteCodeEnum
        EC = 0
        ACI = 1
        AS2009 = 2
        [AS] = 3
        CSA = 4
        [IS] = 5
        NZS = 6
    End Enum

    Public Class ConcreteCode
        Public Enum enumGeneralCodeType
            EC2 = 0
            ACI = 1
            AS3600_2009 = 2
            AS3600 = 3
            CSA = 4
            IS456 = 5
        End Enum
        Public Enum enumDesignCode
            EC2 = 0
            ACI = 1
            AS3600_2009 = 2
            AS3600_2018 = 3
            CSA = 4
            IS456 = 5
        End Enum
        Public Enum SteelConcreteComponent
            Concrete = 0
            RebSteel = 1
            StructuralSteel = 2
        End Enum

        Public Name As String = ""
        Public Index As Integer
        Public GeneralType As Integer
        ''' <summary>Partial safety factors (EC2 style codes) and the fcd = kt·acc·fck/γc factors.</summary>
        Public UsesGamma As Boolean
        Public gConc As Double = 1.0, gSteel As Double = 1.0
        Public acc As Double = 1.0, accBending As Double = 1.0, kt As Double = 1.0
        ''' <summary>Strength reduction factors (phi codes): axial tied/spiral, bending, shear, tension-controlled, plain concrete.</summary>
        Public Fa As Double = 1.0, FaSpriral As Double = 1.0, Fb As Double = 1.0, Fv As Double = 1.0, Ft As Double = 1.0, Fc_Plain As Double = 1.0
        ''' <summary>Limit tensile steel strain in per mille (0 = no code limit).</summary>
        Public eTension As Double
        Public cot_th As Double = 2.5
        ''' <summary>EC2 7.3 crack control: σs ≤ FIS_Allow·fyk, k1..k4 and kt long/short term.</summary>
        Public FIS_Allow As Double = 0.8
        Public Crack_K1 As Double = 0.8, Crack_K2 As Double = 0.5, Crack_K3 As Double = 3.4, Crack_K4 As Double = 0.425
        Public Crack_KTL As Double = 0.4, Crack_KTS As Double = 0.6
        Public FS_Dead As Double = 1.0, FS_Live As Double = 1.0
        Public IsAllowable As Boolean
        Public HasRelevantOppositeCode As Boolean
        Public RelevantCodeIndex As Integer
        Public UseCaver As Boolean
        Public UseDeepShearCodes As Boolean

        Public ReadOnly Property IsEC2 As Boolean
            Get
                Return GeneralType = GeneralConcreteCodeEnum.EC
            End Get
        End Property
        Public ReadOnly Property IsACI As Boolean
            Get
                Return GeneralType = GeneralConcreteCodeEnum.ACI
            End Get
        End Property
        Public ReadOnly Property IsAS3600 As Boolean
            Get
                Return GeneralType = GeneralConcreteCodeEnum.AS2009
            End Get
        End Property
        Public ReadOnly Property IsAS3600_2018 As Boolean
            Get
                Return GeneralType = GeneralConcreteCodeEnum.AS
            End Get
        End Property
        Public ReadOnly Property IsCSA As Boolean
            Get
                Return GeneralType = GeneralConcreteCodeEnum.CSA
            End Get
        End Property
        Public ReadOnly Property IsIS456 As Boolean
            Get
                Return GeneralType = GeneralConcreteCodeEnum.IS
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal MyIndex As Integer, ByVal MyName As String, ByVal MyGeneralType As Integer)
            Index = MyIndex : Name = MyName : GeneralType = MyGeneralType
            Select Case MyGeneralType
                Case GeneralConcreteCodeEnum.EC, GeneralConcreteCodeEnum.IS
                    UsesGamma = True : gConc = 1.5 : gSteel = 1.15 : eTension = 10
                    FS_Dead = 1.35 : FS_Live = 1.5
                Case GeneralConcreteCodeEnum.ACI ' ACI 318 21.2: tied 0.65, spiral 0.75, tension-controlled 0.9, shear 0.75, plain 0.6
                    acc = 0.85 : accBending = 0.85
                    Fa = 0.65 : FaSpriral = 0.75 : Fb = 0.9 : Ft = 0.9 : Fv = 0.75 : Fc_Plain = 0.6
                    FS_Dead = 1.2 : FS_Live = 1.6
                Case GeneralConcreteCodeEnum.AS2009 ' AS3600-2009 Table 2.2.2
                    acc = 0.85 : accBending = 0.85
                    Fa = 0.6 : FaSpriral = 0.6 : Fb = 0.8 : Ft = 0.8 : Fv = 0.7 : Fc_Plain = 0.6
                    FS_Dead = 1.2 : FS_Live = 1.5
                Case GeneralConcreteCodeEnum.AS ' AS3600-2018 Table 2.2.2
                    acc = 0.85 : accBending = 0.85
                    Fa = 0.65 : FaSpriral = 0.65 : Fb = 0.85 : Ft = 0.85 : Fv = 0.75 : Fc_Plain = 0.6
                    FS_Dead = 1.2 : FS_Live = 1.5
                Case GeneralConcreteCodeEnum.CSA ' A23.3-19: φc = 0.65, φs = 0.85, α1 ≈ 0.81
                    acc = 0.81 : accBending = 0.81
                    Fa = 0.65 : FaSpriral = 0.65 : Fb = 0.85 : Ft = 0.85 : Fv = 0.65 : Fc_Plain = 0.65
                    FS_Dead = 1.25 : FS_Live = 1.5
            End Select
        End Sub

        ''' <summary>
        ''' Design strengths of concrete (FEc) and steel (FEs): fck·acc/γc and fyk/γs for partial
        ''' factor codes, φ·α·f'c and φ·fy for strength reduction codes (α = 1 for AS3600-2018,
        ''' whose caller applies α1 itself).
        ''' </summary>
        Public Sub ReturnDesignFyFc(ByVal Fc As Double, ByRef FEc As Double, ByVal Fy As Double, ByRef FEs As Double, ByVal IsSpiral As Boolean,
                                    ByVal SteelType As SteelConcreteComponent, Optional ByVal As3600_2018 As Boolean = False)
            If UsesGamma Then
                FEc = kt * acc * Fc / gConc
                FEs = Fy / If(SteelType = SteelConcreteComponent.StructuralSteel, 1.0, gSteel)
            Else
                Dim phi As Double = If(IsSpiral, FaSpriral, Fa)
                FEc = phi * If(As3600_2018, 1.0, acc) * Fc
                FEs = phi * Fy
            End If
        End Sub

        ''' <summary>GB 50010 4.2.3: γs = 1.10 up to 400 MPa bars, 1.15 above.</summary>
        Public Function Return_gammaSteel(ByVal Fy As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim FyMPa As Double = If(MyI.UnitSystem = 1, Fy * 6.894757, Fy)
            If FyMPa > 400.0 Then Return 1.15
            Return 1.1
        End Function

        ''' <summary>High-seismic detailing applies when the section asks for it and the stage is seismic.</summary>
        Public Function ExamineIfHighSeismicApplies(ByRef DS As MOD_DesignSection.DesignSection, ByVal S As Object) As Boolean
            If Not DS.ExamineHighSeismicReinfRequire Then Return False
            Return S.EQ_Use = True AndAlso (S.EQ_ax <> 0 Or S.EQ_ay <> 0)
        End Function

        ''' <summary>
        ''' Maximum shear reinforcement spacing: ACI/AREMA d/2 (d/4 seismic), CSA 0.7dv, AS3600
        ''' 0.5D, EC2/IS456 0.75d. Slabs without stirrups meet it by definition.
        ''' </summary>
        Public Sub ExamineSlabShearSpacing(ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByVal ExamineSeismicB As Boolean,
                                           ByVal SlabB As Boolean, ByRef MyBMbase As Concrete_Check, ByRef CC As ConcreteCode)
            Dim cover As Double = 0
            If SL.RSbot IsNot Nothing AndAlso SL.RSbot.Length > 0 Then cover = SL.RSbot(0).C
            Dim d As Double = SL.H - cover
            Dim Smax As Double
            Select Case GeneralType
                Case GeneralConcreteCodeEnum.ACI : Smax = If(ExamineSeismicB, d / 4, d / 2)
                Case GeneralConcreteCodeEnum.CSA : Smax = 0.7 * 0.9 * d
                Case GeneralConcreteCodeEnum.AS, GeneralConcreteCodeEnum.AS2009 : Smax = 0.5 * SL.H
                Case Else : Smax = 0.75 * d
            End Select
            MyBMbase.Shear_MaxSpaceV = Smax
            MyBMbase.Shear_MeetsSpacing = (SL.Sv <= 0 And SlabB) OrElse (SL.Sv > 0 AndAlso SL.Sv <= Smax)
        End Sub

        ''' <summary>
        ''' Crack width of the slab for every load, by the code's rectangular-section routine, checked
        ''' against the long or short term allowance; the widest crack goes to MyBMbase.
        ''' </summary>
        Public Sub ExamineCrackWidthsSlab(ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyLoads() As BeamLoad, ByRef MyBMbase As Concrete_Check,
                                          ByRef MyBM() As Concrete_Check, ByRef CC As ConcreteCode, ByVal IsCircularB As Boolean, ByRef MyResults As String,
                                          ByRef MyI As MODprojectInfo.ProjectInformation, ByVal UseLongTerm As Boolean, ByVal AllowLong As Double,
                                          ByVal AllowShort As Double, ByRef MREB() As StructuralMaterial)
            If IsCircularB Then Return
            Dim RS As New MOD_RCsolver_Calculations.RCsolver
            Dim MyConc As StructuralMaterial = MOD_3D_Project.Project3D.Concrete(SL.ConcMatIndex)
            Dim Allow As Double = If(UseLongTerm, AllowLong, AllowShort)
            MyBMbase.Crack_Checked = True : MyBMbase.Crack_Good = True : MyBMbase.Crack_Width = 0
            For i As Integer = 0 To MyLoads.GetUpperBound(0)
                Dim cw As Double = RS.RectSectionSimpleCrackWidth(Me, SL, MyConc, MREB(SL.RebarMatIndex), MyI, MyLoads(i).P, MyLoads(i).Mx, UseLongTerm)
                Dim good As Boolean = Allow <= 0 OrElse cw <= Allow
                If i <= MyBM.GetUpperBound(0) Then
                    MyBM(i).Crack_Checked = True : MyBM(i).Crack_Width = cw : MyBM(i).Crack_Good = good : MyBM(i).Crack_IsTop = MyLoads(i).Mx < 0
                End If
                If cw > MyBMbase.Crack_Width Then MyBMbase.Crack_Width = cw : MyBMbase.Crack_IsTop = MyLoads(i).Mx < 0
                MyBMbase.Crack_Good = MyBMbase.Crack_Good And good
                MyResults += "  Load " & (i + 1) & ": w = " & Math.Round(cw, 4) & " (allowed " & Math.Round(Allow, 4) & ")" & If(good, "  OK", "  NG") & vbNewLine
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Fills the concrete code table, slot = Code_* constant of MOD_RCsolver_Calculations, in the
    ''' same way Set_SteelDesign_Codes fills SteelCodes.
    ''' </summary>
    Public Sub Set_ConcreteDesign_Codes(ByRef MyC() As ConcreteCode)
        Const EC As Integer = GeneralConcreteCodeEnum.EC
        Dim N() As String = {"ACI 318-11", "Eurocode 2 (EN 1992-1-1:2004)", "EC2 German NA", "EC2 Cyprus NA", "EC2 French NA", "EC2 Austrian NA",
            "EC2 Italian NA", "EC2 Netherlands NA", "EC2 Czech NA", "EC2 Belgium NA", "EC2 Slovakian NA", "EC2 Danish NA", "EC2 Finnish NA",
            "EC2 Swedish NA", "EC8 Greek NA", "EC8 Italian NA", "EC8 Austrian NA", "EC8 Bulgarian NA", "EC8 Cyprus NA", "EC8 Slovenian NA",
            "EC8 French NA", "EC2 Greek NA", "EC2 UK NA", "AS 3600-2009", "GB 50010-2010", "ACI 318-19", "AS 3600-2018", "AREMA 2015",
            "IS 456-2000", "CSA A23.3-19", "AREMA 2021 (ASD)", "EC2 Singapore NA"}
        Dim T() As Integer = {1, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, EC, 2, EC, 1, 3, 1, 5, 4, 1, EC}
        ReDim MyC(N.Length - 1)
        For i As Integer = 0 To N.Length - 1
            MyC(i) = New ConcreteCode(i, N(i), T(i))
        Next
        ' National annexes with αcc = 0.85 (DE, IT, BE, FI, UK, SG); Germany allows cotθ up to 3.0.
        For Each i As Integer In {RCsolver.Code_EC2_German, RCsolver.Code_EC2_Italian, RCsolver.Code_EC2_Belgium, RCsolver.Code_EC2_Finish,
                                  RCsolver.Code_EC8_Italian, RCsolver.Code_EC2_UK, RCsolver.Code_EC2_SINGAPORE}
            MyC(i).acc = 0.85 : MyC(i).accBending = 0.85
        Next
        MyC(RCsolver.Code_EC2_German).cot_th = 3.0
        ' GB 50010: γc = 1.4 (γs by bar grade, Return_gammaSteel), εsu = 0.01, loads 1.2 G + 1.4 Q.
        With MyC(RCsolver.Code_CN) : .gConc = 1.4 : .gSteel = 1.1 : .FS_Dead = 1.2 : .FS_Live = 1.4 : End With
        ' IS 456: 0.67 fck / γm, loads 1.5 (D + L).
        With MyC(RCsolver.Code_IS456_2000) : .acc = 0.67 : .accBending = 0.67 : .FS_Dead = 1.5 : End With
        ' AREMA 2015 load factor design: φ flexure 0.9, shear 0.85, tied 0.7; 1.4 D + 2.33 (L + I).
        With MyC(RCsolver.Code_AREMA_2015) : .Fa = 0.7 : .Fv = 0.85 : .FS_Dead = 1.4 : .FS_Live = 2.33 : End With
        ' AREMA 2021 allowable stress design: 0.4 f'c in compression and flexure, service loads.
        With MyC(RCsolver.CODE_AREMA_2021)
            .IsAllowable = True : .acc = 1.0 : .accBending = 1.0
            .Fa = 0.4 : .FaSpriral = 0.4 : .Fb = 0.4 : .Ft = 0.4 : .Fv = 0.4 : .FS_Dead = 1.0 : .FS_Live = 1.0
        End With
    End Sub

End Module
