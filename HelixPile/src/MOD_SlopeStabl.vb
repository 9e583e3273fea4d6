' Holds the center-search settings for circular slope stability and the helpers that read, copy
' and save a SlopeSearch record. The integer center-search mode decides two things: whether one
' center point or a rectangle of centers is searched, and whether the center is taken as absolute
' coordinates or as an offset from the first stage's wall. SlopeReturnUseSingleCenterRad and
' SlopeReturnUseExactCoord answer those two questions, and SlopeCenterAdjustCenter turns the mode
' into the actual center (Xc, Zc). CopySlopeSearch and WriteSlopeSearchToXML each go through the
' SlopeSearch fields one by one, so a new field has to be added to both of them.
Option Explicit On

Imports MODELER
Imports HELPFUNC
Imports CODE_AASHTO_LRFD
Imports CODE_GEO5

Imports System.Xml
Imports System.Numerics
Imports Clipper2Lib

Imports HelixPile.CODE_AASHTO_LRFD_2020
Imports HelixPile.HOEK_BROWN
Imports System.Security.Cryptography

Partial Module MOD_SlopeStabl


    ''' <summary>
    ''' The six center-search modes are stored in SlopeSearch.CenterSearchMethod and written to XML
    ''' as plain integers, so changing these values would change how saved files are read back. The
    ''' Rect modes search a grid of centers, and the SinglePT modes use one center.
    ''' </summary>
    Public Const CenterSearch_RectExactCoord As Integer = 0
    Public Const CenterSearch_SinglePT_ExactCoord As Integer = 1
    Public Const CenterSearch_Rect_RelativeToWall As Integer = 2
    Public Const CenterSearch_SinglePT_RelativeToWall As Integer = 3
    Public Const CenterSearch_SinglePT_LowestSupportLeft As Integer = 4
    Public Const CenterSearch_SinglePT_LowestSupportRight As Integer = 5


    ''' <summary>
    ''' Module-level flag that starts as True. Being a module field, it keeps its value for the life
    ''' of the program rather than per call.
    ''' </summary>
    Public ExamineForWeakLayersOnClick As Boolean = True

    ''' <summary>
    ''' Module-level list that is created once when the module loads and shared by every caller.
    ''' Anything that adds to it has to clear it itself, because nothing here resets it.
    ''' </summary>
    Public MyGlobalSlideSets As New System.Collections.Generic.List(Of AutoSlopeSlidingSurfaceSet)


    ''' <summary>
    ''' Maps a center-search mode to True when a single center point is used and False when a
    ''' rectangular grid is searched. The second parameter does not affect the result. A mode value
    ''' outside 0 to 5 matches no Case and returns False, the Boolean default.
    ''' </summary>
    Public Function SlopeReturnUseSingleCenterRad(ByRef CenterSearchMethod As Integer, ByRef UseSingleCentr As Boolean) As Boolean


        Select Case CenterSearchMethod
            Case CenterSearch_RectExactCoord
                Return False

            Case CenterSearch_SinglePT_ExactCoord
                Return True

            Case CenterSearch_Rect_RelativeToWall
                Return False

            Case CenterSearch_SinglePT_RelativeToWall
                Return True

            Case CenterSearch_SinglePT_LowestSupportLeft
                Return True

            Case CenterSearch_SinglePT_LowestSupportRight
                Return True

        End Select

    End Function


    ''' <summary>
    ''' Maps a center-search mode to True when the center is read directly from SlopeSearch.Xc/Yc
    ''' and False when it is an offset from the wall. This matches the branches of
    ''' SlopeCenterAdjustCenter: every mode that returns True here reads tempSLope.Xc and
    ''' tempSLope.Yc there. An unknown mode returns False.
    ''' </summary>
    Public Function SlopeReturnUseExactCoord(ByRef CenterSearchMethod As Integer, ByRef UseSingleCentr As Boolean) As Boolean


        Select Case CenterSearchMethod
            Case CenterSearch_RectExactCoord
                Return True

            Case CenterSearch_SinglePT_ExactCoord
                Return True

            Case CenterSearch_Rect_RelativeToWall
                Return False

            Case CenterSearch_SinglePT_RelativeToWall
                Return False

            Case CenterSearch_SinglePT_LowestSupportLeft
                Return True

            Case CenterSearch_SinglePT_LowestSupportRight
                Return True

        End Select

    End Function

    ''' <summary>
    ''' Adjusts center (or just center point of circle segment for circle stability)
    ''' </summary>
    Public Sub SlopeCenterAdjustCenter(ByRef CenterSearchMethod As Integer, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempSLope As SlopeSearch, ByRef Xc As Double, ByRef Zc As Double)


        Select Case CenterSearchMethod

            Case CenterSearch_RectExactCoord
                Xc = tempSLope.Xc
                Zc = tempSLope.Yc
            Case CenterSearch_SinglePT_ExactCoord
                Xc = tempSLope.Xc
                Zc = tempSLope.Yc
            ' Relative-to-wall modes take the first stage's wall as the origin: the horizontal
            ' offset xL is added to the wall X, and yT is added to the wall top. For example, a
            ' wall at X = 10 with top 5, and xL = 3, yT = 2, gives Xc = 13 and Zc = 7. Only
            ' Staging(0) is used, so the center does not follow a wall that moves in later stages.
            Case CenterSearch_Rect_RelativeToWall
                'take into account wall position if necessary
                Xc = DS.Staging(0).MyWall.X + tempSLope.xL
                Zc = DS.Staging(0).MyWall.Top + tempSLope.yT

            Case CenterSearch_SinglePT_RelativeToWall
                'take into account wall position if necessary
                Xc = DS.Staging(0).MyWall.X + tempSLope.xL
                Zc = DS.Staging(0).MyWall.Top + tempSLope.yT

            ' The lowest-support modes use the stored Xc/Yc just as the exact-coordinate modes do.
            ' Any other mode value leaves the caller's Xc and Zc as they were, because neither
            ' ByRef argument is assigned.
            Case CenterSearch_SinglePT_LowestSupportLeft
                Xc = tempSLope.Xc
                Zc = tempSLope.Yc

            Case CenterSearch_SinglePT_LowestSupportRight
                Xc = tempSLope.Xc
                Zc = tempSLope.Yc

        End Select

    End Sub

    ''' <summary>
    ''' Copies the search settings from S1 into S2 one field at a time. S2 must already exist,
    ''' because its fields are set and nothing is created. The order of assignments here differs
    ''' from the XML order, so when adding a field, check both lists.
    ''' </summary>
    Public Sub CopySlopeSearch(ByRef S1 As SlopeSearch, ByRef S2 As SlopeSearch, ByRef OptionCopyCodeCase As Boolean)
        S2.Type = S1.Type
        S2.nIter = S1.nIter
        S2.TOL = S1.TOL
        S2.xL = S1.xL
        S2.xR = S1.xR
        S2.nX = S1.nX
        S2.yT = S1.yT
        S2.yB = S1.yB
        S2.nY = S1.nY
        S2.Rotation = S1.Rotation
        S2.Xc = S1.Xc
        S2.Yc = S1.Yc
        S2.DXX = S1.DXX
        S2.DZZ = S1.DZZ
        S2.CenterSearchMethod = S1.CenterSearchMethod
        S2.UseUserSurface = S1.UseUserSurface
        S2.UseExactRadius = S1.UseExactRadius
        S2.R_StartType = S1.R_StartType
        S2.Rs_FromBot = S1.Rs_FromBot
        S2.Rs_FromSub = S1.Rs_FromSub
        S2.R_Start = S1.R_Start
        S2.R_FinType = S1.R_FinType
        S2.Rf_StrP = S1.Rf_StrP
        S2.Rf_EL = S1.Rf_EL
        S2.R_Fin = S1.R_Fin
        S2.nR = S1.nR
        S2.UseRadiiPoints = S1.UseRadiiPoints
        ' The radius points are copied through their X and Y components, while the block points
        ' BL_PT1 and BL_PT2 further down are assigned whole.
        S2.RPstart.X = S1.RPstart.X
        S2.RPstart.Y = S1.RPstart.Y
        S2.RPfinish.X = S1.RPfinish.X
        S2.RPfinish.Y = S1.RPfinish.Y
        S2.IncludeAct = S1.IncludeAct
        S2.IncludePas = S1.IncludePas
        S2.A_act = S1.A_act
        S2.A_pas = S1.A_pas
        S2.Sweep_Act = S1.Sweep_Act
        S2.Sweep_Pas = S1.Sweep_Pas
        S2.Sweep_ActUse = S1.Sweep_ActUse
        S2.Sweep_PasUse = S1.Sweep_PasUse
        S2.Sweep_ActN = S1.Sweep_ActN
        S2.Sweep_PasN = S1.Sweep_PasN
        S2.VER_Type = S1.VER_Type
        S2.VER_Ndiv = S1.VER_Ndiv
        S2.SUP_Type = S1.SUP_Type
        S2.UseWallShear = S1.UseWallShear
        S2.UseWallVult = S1.UseWallVult
        S2.DX = S1.DX
        S2.nMIN = S1.nMIN
        S2.L3D_Type = S1.L3D_Type
        S2.L3D_Ymin = S1.L3D_Ymin
        S2.L3D_Yplus = S1.L3D_Yplus
        S2.CenterSearchMethod = S1.CenterSearchMethod
        S2.UseSingleRadius = S1.UseSingleRadius
        S2.rSingle = S1.rSingle
        S2.Option_IncreaseBaseShearDueToTiebacks = S1.Option_IncreaseBaseShearDueToTiebacks
        S2.MP_mEXP = S1.MP_mEXP
        S2.MP_vEXP = S1.MP_vEXP
        S2.MP_FSinitial = S1.MP_FSinitial
        S2.MP_LamdaZero = S1.MP_LamdaZero
        S2.MP_ApplyForceCorrectionsForNails = S1.MP_ApplyForceCorrectionsForNails
        S2.UseTensionCrack = S1.UseTensionCrack
        S2.Crack_FillWithWater = S1.Crack_FillWithWater
        S2.Crack_Depth = S1.Crack_Depth
        S2.Crack_Auto = S1.Crack_Auto
        S2.UseBlockAnalysis = S1.UseBlockAnalysis
        S2.BL_PT1 = S1.BL_PT1
        S2.BL_PT2 = S1.BL_PT2
        S2.BL_Ndiv = S1.BL_Ndiv
        ' When OptionCopyCodeCase is False, S2 keeps its own UseCustomSoilCode, SoilCode_Index and
        ' SoilCode_Case, so settings can be copied between records without overwriting the code
        ' case chosen for the target.
        If OptionCopyCodeCase Then
            S2.UseCustomSoilCode = S1.UseCustomSoilCode
            S2.SoilCode_Index = S1.SoilCode_Index
            S2.SoilCode_Case = S1.SoilCode_Case
        End If
        S2.SoilNails_CalculateMobilizationFromIteration = S1.SoilNails_CalculateMobilizationFromIteration
        S2.SoilNails_MobilizationInteractionFactor = S1.SoilNails_MobilizationInteractionFactor
        S2.SoilsNails_MinMobilizationFactor = S1.SoilsNails_MinMobilizationFactor
        S2.AUTO_Use = S1.AUTO_Use
        S2.AUTO_DXi = S1.AUTO_DXi
        S2.AUTO_DYi = S1.AUTO_DYi
        S2.AUTO_nP = S1.AUTO_nP
        S2.AUTO_XLmin = S1.AUTO_XLmin
        S2.AUTO_XLmax = S1.AUTO_XLmax
        S2.AUTO_XRmin = S1.AUTO_XRmin
        S2.AUTO_XRmax = S1.AUTO_XRmax
        S2.AUTO_MaxIter = S1.AUTO_MaxIter
        S2.AUTO_MultiThread = S1.AUTO_MultiThread
        S2.AUTO_MultiSurface = S1.AUTO_MultiSurface
        S2.ForceTolerance = S1.ForceTolerance
        S2.ExamineForceTol = S1.ExamineForceTol
        S2.AutoSearchAlgorithm = S1.AutoSearchAlgorithm
        S2.UseFactorForTiebackShear = S1.UseFactorForTiebackShear
        S2.FactorTiebackShear = S1.FactorTiebackShear
        S2.IgnoreTiebackNormalAtWall = S1.IgnoreTiebackNormalAtWall
        S2.UseAvailableNailShearMethod = S1.UseAvailableNailShearMethod
        S2.LimitNegativeAngle = S1.LimitNegativeAngle
        S2.NegAngLim = S1.NegAngLim
        S2.ForceUltimateWallShear = S1.ForceUltimateWallShear
        S2.UseWavePressures = S1.UseWavePressures
        S2.UseWavePressuresOnSurface = S1.UseWavePressuresOnSurface
        S2.WaveSurfaceAdjustmentFactor = S1.WaveSurfaceAdjustmentFactor
        S2.DrivingSideMode = S1.DrivingSideMode
        S2.UseRu = S1.UseRu
        S2.Ru = S1.Ru
        S2.HoekBrownMode = S1.HoekBrownMode
        ' LimitAngleSmall, PosAngLim, AngleConstraintsEnabled, MinAngle, MaxAngle and
        ' UseSoftLayerExploration are saved by WriteSlopeSearchToXML and are copied here too.
        S2.LimitAngleSmall = S1.LimitAngleSmall
        S2.PosAngLim = S1.PosAngLim
        S2.AngleConstraintsEnabled = S1.AngleConstraintsEnabled
        S2.MinAngle = S1.MinAngle
        S2.MaxAngle = S1.MaxAngle
        S2.UseSoftLayerExploration = S1.UseSoftLayerExploration
        S2.SOILREINF_TYPE = S1.SOILREINF_TYPE
    End Sub

    ''' <summary>
    ''' Writes one element named GENNAME with an ID attribute, and one child element for each
    ''' SlopeSearch setting. The writer must be at a position where an element may start. The
    ''' closing WriteEndElement at the end balances the WriteStartElement here, so the caller's
    ''' enclosing element is left open.
    ''' </summary>
    Public Sub WriteSlopeSearchToXML(ByRef w As XmlWriter, ByRef S As SlopeSearch, ByRef GENNAME As String, ByRef ID As String)

        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)

        ' Numeric, Boolean and integer fields are passed to WriteElementString, which takes
        ' strings, so each value goes through Visual Basic's implicit conversion to String.
        ' Booleans come out as True or False text.
        w.WriteElementString("Type", S.Type)
        w.WriteElementString("nIter", S.nIter)
        w.WriteElementString("TOL", S.TOL)
        w.WriteElementString("xL", S.xL)
        w.WriteElementString("xR", S.xR)
        w.WriteElementString("nX", S.nX)
        w.WriteElementString("yT", S.yT)
        w.WriteElementString("yB", S.yB)
        w.WriteElementString("nY", S.nY)
        w.WriteElementString("Rotation", S.Rotation)
        w.WriteElementString("Xc", S.Xc)
        w.WriteElementString("Yc", S.Yc)
        w.WriteElementString("DXX", S.DXX)
        w.WriteElementString("DZZ", S.DZZ)
        w.WriteElementString("CenterSearchMethod", S.CenterSearchMethod)
        w.WriteElementString("UseUserSurface", S.UseUserSurface)
        w.WriteElementString("UseExactRadius", S.UseExactRadius)
        w.WriteElementString("R_StartType", S.R_StartType)
        w.WriteElementString("Rs_FromBot", S.Rs_FromBot)
        w.WriteElementString("Rs_FromSub", S.Rs_FromSub)
        w.WriteElementString("R_Start", S.R_Start)
        w.WriteElementString("R_FinType", S.R_FinType)
        w.WriteElementString("Rf_StrP", S.Rf_StrP)
        w.WriteElementString("Rf_EL", S.Rf_EL)
        w.WriteElementString("R_Fin", S.R_Fin)
        w.WriteElementString("nR", S.nR)
        w.WriteElementString("UseRadiiPoints", S.UseRadiiPoints)
        ' The points are handed to WriteDpointToXML with a wrapper name and an inner tag: "pt" for
        ' both radius points, and "pt1"/"pt2" for the block points. Any reader has to expect these
        ' same tags.
        WriteDpointToXML(w, S.RPstart, "RPstart", "pt")
        WriteDpointToXML(w, S.RPfinish, "RPfinish", "pt")
        w.WriteElementString("IncludeAct", S.IncludeAct)
        w.WriteElementString("IncludePas", S.IncludePas)
        w.WriteElementString("A_act", S.A_act)
        w.WriteElementString("A_pas", S.A_pas)
        w.WriteElementString("Sweep_Act", S.Sweep_Act)
        w.WriteElementString("Sweep_Pas", S.Sweep_Pas)
        w.WriteElementString("Sweep_ActUse", S.Sweep_ActUse)
        w.WriteElementString("Sweep_PasUse", S.Sweep_PasUse)
        w.WriteElementString("Sweep_ActN", S.Sweep_ActN)
        w.WriteElementString("Sweep_PasN", S.Sweep_PasN)
        w.WriteElementString("VER_Type", S.VER_Type)
        w.WriteElementString("VER_Ndiv", S.VER_Ndiv)
        w.WriteElementString("SUP_Type", S.SUP_Type)
        w.WriteElementString("UseWallShear", S.UseWallShear)
        w.WriteElementString("UseWallVult", S.UseWallVult)
        w.WriteElementString("DX", S.DX)
        w.WriteElementString("nMIN", S.nMIN)
        w.WriteElementString("L3D_Type", S.L3D_Type)
        w.WriteElementString("L3D_Ymin", S.L3D_Ymin)
        w.WriteElementString("L3D_Yplus", S.L3D_Yplus)
        w.WriteElementString("CenterSearchMethod", S.CenterSearchMethod)
        w.WriteElementString("UseSingleRadius", S.UseSingleRadius)
        w.WriteElementString("rSingle", S.rSingle)
        w.WriteElementString("Option_IncreaseBaseShearDueToTiebacks", S.Option_IncreaseBaseShearDueToTiebacks)
        w.WriteElementString("MP_mEXP", S.MP_mEXP)
        w.WriteElementString("MP_vEXP", S.MP_vEXP)
        w.WriteElementString("MP_FSinitial", S.MP_FSinitial)
        w.WriteElementString("MP_LamdaZero", S.MP_LamdaZero)
        w.WriteElementString("MP_ApplyForceCorrectionsForNails", S.MP_ApplyForceCorrectionsForNails)
        w.WriteElementString("UseTensionCrack", S.UseTensionCrack)
        w.WriteElementString("Crack_FillWithWater", S.Crack_FillWithWater)
        w.WriteElementString("Crack_Depth", S.Crack_Depth)
        w.WriteElementString("Crack_Auto", S.Crack_Auto)
        w.WriteElementString("UseBlockAnalysis", S.UseBlockAnalysis)
        WriteDpointToXML(w, S.BL_PT1, "BL_PT1", "pt1")
        WriteDpointToXML(w, S.BL_PT2, "BL_PT2", "pt2")

        w.WriteElementString("BL_Ndiv", S.BL_Ndiv)
        ' The soil code settings are always written here, even though CopySlopeSearch can skip
        ' them, so a saved file always holds the record's own code case.
        w.WriteElementString("UseCustomSoilCode", S.UseCustomSoilCode)
        w.WriteElementString("SoilCode_Index", S.SoilCode_Index)
        w.WriteElementString("SoilCode_Case", S.SoilCode_Case)

        w.WriteElementString("SoilNails_CalculateMobilizationFromIteration", S.SoilNails_CalculateMobilizationFromIteration)
        w.WriteElementString("SoilNails_MobilizationInteractionFactor", S.SoilNails_MobilizationInteractionFactor)
        w.WriteElementString("SoilsNails_MinMobilizationFactor", S.SoilsNails_MinMobilizationFactor)

        w.WriteElementString("AUTO_Use", S.AUTO_Use)
        w.WriteElementString("AUTO_DXi", S.AUTO_DXi)
        w.WriteElementString("AUTO_DYi", S.AUTO_DYi)
        w.WriteElementString("AUTO_nP", S.AUTO_nP)
        w.WriteElementString("AUTO_XLmin", S.AUTO_XLmin)
        w.WriteElementString("AUTO_XLmax", S.AUTO_XLmax)
        w.WriteElementString("AUTO_XRmin", S.AUTO_XRmin)
        w.WriteElementString("AUTO_XRmax", S.AUTO_XRmax)
        w.WriteElementString("AUTO_MaxIter", S.AUTO_MaxIter)
        w.WriteElementString("AUTO_MultiSurface", S.AUTO_MultiSurface)
        w.WriteElementString("AUTO_MultiThread", S.AUTO_MultiThread)
        w.WriteElementString("ForceTolerance", S.ForceTolerance)
        w.WriteElementString("ExamineForceTol", S.ExamineForceTol)
        w.WriteElementString("UseFactorForTiebackShear", S.UseFactorForTiebackShear)
        w.WriteElementString("FactorTiebackShear", S.FactorTiebackShear)
        w.WriteElementString("IgnoreTiebackNormalAtWall", S.IgnoreTiebackNormalAtWall)
        w.WriteElementString("UseAvailableNailShearMethod", S.UseAvailableNailShearMethod)

        w.WriteElementString("LimitNegativeAngle", S.LimitNegativeAngle)
        w.WriteElementString("NegAngLim", S.NegAngLim)
        w.WriteElementString("ForceUltimateWallShear", S.ForceUltimateWallShear)
        w.WriteElementString("UseWavePressures", S.UseWavePressures)
        w.WriteElementString("UseRu", S.UseRu)
        w.WriteElementString("Ru", S.Ru)
        w.WriteElementString("LimitAngleSmall", S.LimitAngleSmall)
        w.WriteElementString("PosAngLim", S.PosAngLim)
        ' The element for HoekBrownMode is written under the name "HoekBrownModel", and code that
        ' reads it back has to use that name.
        w.WriteElementString("HoekBrownModel", S.HoekBrownMode)
        w.WriteElementString("SOILREINF_TYPE", S.SOILREINF_TYPE)

        w.WriteElementString("AngleConstraintsEnabled", S.AngleConstraintsEnabled)
        w.WriteElementString("MinAngle", S.MinAngle)
        w.WriteElementString("MaxAngle", S.MaxAngle)

        ' AutoSearchAlgorithm and the wave and driving-side settings are written after the angle
        ' constraints, not next to the AUTO_ fields they sit beside in the copy routine. Element
        ' order matters only to a reader that expects a fixed order.
        w.WriteElementString("AutoSearchAlgorithm", S.AutoSearchAlgorithm)
        w.WriteElementString("UseSoftLayerExploration", S.UseSoftLayerExploration)

        w.WriteElementString("UseWavePressuresOnSurface", S.UseWavePressuresOnSurface)
        w.WriteElementString("WaveSurfaceAdjustmentFactor", S.WaveSurfaceAdjustmentFactor)

        w.WriteElementString("DrivingSideMode", S.DrivingSideMode)

        ' Closes the GENNAME element opened at the start of this routine. Every child written
        ' above falls inside it.
        w.WriteEndElement()

    End Sub

End Module
