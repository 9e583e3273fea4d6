' Reads one SlopeSearch record out of a text buffer, starting at a given index and returning the
' index just past the last field it consumed, so a caller can keep parsing the same buffer. Fields
' are separated by DIVS and grouped into rows ended by vbCrLf. Each later group is read only when
' the file version MyVer is at least that group's threshold; older files get fixed defaults
' instead, so the order of reads here must match the order in which the record was written. Values
' are assigned as strings and converted implicitly to each field's type.
Imports DxfLib

Imports HelixPile.MOD_HpileMain
Imports System.Windows.Forms
Imports HelixPile.ModMain
Imports DeepEx
Imports ZedGraph
Imports DeepExLinkCsharp
Imports ETABSv1
Imports System.Numerics
Imports DxfLib.netDxf.Entities
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_SlopeStabl

    ''' <summary>
    ''' Parses fields in a fixed order into s, using a local cursor i that starts at nST, and
    ''' returns i. The ByRef parameters e, nST, MyVer, DIVS and MyI are only read here; nST itself
    ''' is not moved.
    ''' </summary>
    Function String_ToSlopeSearch(ByRef s As SlopeSearch, ByRef e As String, ByRef nST As Integer, ByRef MyVer As Double, ByRef DIVS As String, ByRef MyI As ProjectInformation) As Integer
        Dim n As Integer
        Dim Q As String
        ' n is the last valid index of e and is passed to GetTextToChar as the upper bound of each
        ' scan.
        n = e.Length - 1
        Dim i As Integer = nST

        ' Each read takes the text from i up to the next DIVS, stores it, then skips the text plus
        ' one character for the separator, so the cursor logic assumes DIVS is a single character.
        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.A_act = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.A_pas = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.DX = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.IncludeAct = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.IncludePas = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.nIter = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.nMIN = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.nR = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.nX = Q : i = i + Q.Length + 1
        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.nY = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.R_FinType = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.R_StartType = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Rf_EL = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Rf_StrP = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Rs_FromBot = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Rs_FromSub = Q : i = i + Q.Length + 1

        ' Whatever SUP_Type the file holds, records from version 8.15 or earlier are forced to
        ' type 2.
        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.SUP_Type = Q : i = i + Q.Length + 1 : If MyVer <= 8.15 Then s.SUP_Type = 2

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.TOL = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Type = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.UseWallShear = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.UseWallVult = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.VER_Ndiv = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.VER_Type = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.xL = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.xR = Q : i = i + Q.Length + 1

        Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.yB = Q : i = i + Q.Length + 1

        ' The last field of a row ends at vbCrLf, so the cursor skips two characters instead of
        ' one.
        Q = "" : Q = GetTextToChar(e, i, n, vbCrLf, True) : s.yT = Q : i = i + Q.Length + 2


        ' For records up to 8.186 in a unit system numbered 2 or higher, a grid step DX of 5 or
        ' more is reset to 1. For example, DX = 10 becomes 1, while DX = 4 is kept.
        If MyVer <= 8.186 Then
            If MyI.UnitSystem >= 2 Then
                If s.DX >= 5 Then : s.DX = 1 : End If
            End If
        End If

        '3D settings added 12 2017
        If MyVer >= 4 Then
            ' This block is gated at version 4, so it is read for every record version from 4
            ' upward and forms its own vbCrLf-terminated row.
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.L3D_Type = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.L3D_Ymin = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, vbCrLf, True) : s.L3D_Yplus = Q : i = i + Q.Length + 2
        End If

        ' This flag is not stored in s. It is only used further down, together with isLine, to
        ' derive CenterSearchMethod for records older than 12.7.
        Dim UseCircleCenterGridSearch As Boolean
        If MyVer >= 8.155 Then
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Rotation = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : UseCircleCenterGridSearch = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.UseSingleRadius = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.Option_IncreaseBaseShearDueToTiebacks = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, vbCrLf, True) : s.rSingle = Q : i = i + Q.Length + 2
        Else
            ' Defaults for pre-8.155 records: no rotation, no grid search, and a single radius of
            ' 40 that is not used.
            s.Rotation = 0
            UseCircleCenterGridSearch = False
            s.UseSingleRadius = False
            s.rSingle = 40
            s.Option_IncreaseBaseShearDueToTiebacks = False
        End If

        If MyVer >= 8.156 Then
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.MP_FSinitial = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.MP_LamdaZero = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, DIVS, True) : s.MP_mEXP = Q : i = i + Q.Length + 1
            Q = "" : Q = GetTextToChar(e, i, n, vbCrLf, True) : s.MP_vEXP = Q : i = i + Q.Length + 2

        Else
            ' Defaults for the MP_ parameters when the record predates 8.156.
            s.MP_FSinitial = 1
            s.MP_LamdaZero = 0
            s.MP_mEXP = 1
            s.MP_vEXP = 1
        End If

        'added A.917
        Dim isLine As Boolean
        Dim iEnd As Integer

        If MyVer >= 8.166 Then
            ' From this block on, fields are cut with IndexOf and Substring instead of
            ' GetTextToChar. If a separator is missing, IndexOf returns -1, the Substring length
            ' becomes negative, and the call throws.
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : isLine = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.UseExactRadius = Q : i = i + Q.Length + 1
            ' UseRadiiPoints closes a row. Xc, Yc, DXX and DZZ form the next row, and the radius
            ' range with its two points forms a third.
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.UseRadiiPoints = Q : i = i + Q.Length + 2
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Xc = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Yc = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.DXX = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.DZZ = Q : i = i + Q.Length + 2


            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.R_Start = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.R_Fin = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.RPstart.X = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.RPstart.Y = Q : i = i + Q.Length + 1

            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.RPfinish.X = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.RPfinish.Y = Q : i = i + Q.Length + 2
        Else
            ' Without the 8.166 fields, isLine is False, so the derived CenterSearchMethod for
            ' such records can only be 3 or 2.
            isLine = False
            s.UseExactRadius = False
            s.UseRadiiPoints = False
            s.Xc = 0
            s.Yc = 20
            s.R_Start = 10
            s.R_Fin = 20
            s.DXX = 10
            s.DZZ = 10

            s.RPstart.X = 0
            s.RPstart.Y = -10
            s.RPfinish.X = 0
            s.RPfinish.Y = -20
        End If

        If MyVer >= 8.173 Then
            ' Tension crack settings form one row of four fields, the last one ending at vbCrLf.
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.UseTensionCrack = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Crack_FillWithWater = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Crack_Auto = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.Crack_Depth = Q : i = i + Q.Length + 2

        Else

            ' Older records get no tension crack, but water filling of the crack is on by default.
            s.UseTensionCrack = False
            s.Crack_FillWithWater = True
            s.Crack_Auto = False
            s.Crack_Depth = 0

        End If

        If MyVer >= 8.174 Then
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.UseBlockAnalysis = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.BL_Ndiv = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.BL_PT1.X = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.BL_PT1.Y = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.BL_PT2.X = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.BL_PT2.Y = Q : i = i + Q.Length + 2

        Else

            ' Default block analysis line runs horizontally at Y = -10, from X = -20 to X = 20,
            ' with one division.
            s.UseBlockAnalysis = False
            s.BL_Ndiv = 1
            s.BL_PT1.X = -20
            s.BL_PT2.X = 20
            s.BL_PT1.Y = -10
            s.BL_PT2.Y = -10

        End If

        'Sweep friction angle
        If MyVer >= 8.175 Then
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Sweep_Act = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Sweep_Pas = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Sweep_ActUse = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Sweep_PasUse = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(DIVS, i) : Q = e.Substring(i, iEnd - i) : s.Sweep_ActN = Q : i = i + Q.Length + 1
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.Sweep_PasN = Q : i = i + Q.Length + 2
        Else
            ' Sweep defaults for records before 8.175: both sweeps are off, with a step of 5 and a
            ' count of 5.
            s.Sweep_Act = 5
            s.Sweep_Pas = 5
            s.Sweep_ActUse = False
            s.Sweep_PasUse = False
            s.Sweep_ActN = 5
            s.Sweep_PasN = 5
        End If


        If MyVer >= 8.176 Then
            iEnd = e.IndexOf(vbCrLf, i) : Q = e.Substring(i, iEnd - i) : s.UseUserSurface = Q : i = i + Q.Length + 2
        Else
            s.UseUserSurface = False
        End If

        If MyVer >= 8.184 Then
            ' A single-field row read with GetTextToChar, so the cursor advances by two past the
            ' vbCrLf.
            Q = "" : Q = GetTextToChar(e, i, n, vbCrLf, True) : s.SoilNails_UseQskinTests = Q : i = i + Q.Length + 2
        Else
            s.SoilNails_UseQskinTests = False
        End If

        If MyVer >= 9.043 Then
            ' Here the cursor i is never advanced explicitly. Each successive read therefore
            ' depends on GetTextToCharNew moving i past the field and its delimiter.
            s.SoilNails_CalculateMobilizationFromIteration = GetTextToCharNew(e, i, DIVS)
            s.SoilNails_MobilizationInteractionFactor = GetTextToCharNew(e, i, DIVS)
            ' The third soil nail value is read without a delimiter argument, so the function's
            ' own default decides where it ends.
            s.SoilsNails_MinMobilizationFactor = GetTextToCharNew(e, i)
        Else
            s.SoilNails_CalculateMobilizationFromIteration = False
            s.SoilNails_MobilizationInteractionFactor = 0
            s.SoilsNails_MinMobilizationFactor = 50
        End If
        If MyVer >= 10.008 Then
            s.IncludeWallPulloutResistance = GetTextToCharNew(e, i, vbCrLf)
        Else
            s.IncludeWallPulloutResistance = False
        End If

        If MyVer >= 11.002 Then
            ' This flag closes its own row before the AUTO_ search settings start on the next row.
            ' That row ends with ExamineForceTol.
            s.MP_ApplyForceCorrectionsForNails = GetTextToCharNew(e, i, vbCrLf)
            s.AUTO_Use = GetTextToCharNew(e, i, DIVS)
            s.AUTO_DXi = GetTextToCharNew(e, i, DIVS)
            s.AUTO_DYi = GetTextToCharNew(e, i, DIVS)

            s.AUTO_nP = GetTextToCharNew(e, i, DIVS)
            s.AUTO_XLmin = GetTextToCharNew(e, i, DIVS)
            s.AUTO_XLmax = GetTextToCharNew(e, i, DIVS)
            s.AUTO_XRmin = GetTextToCharNew(e, i, DIVS)

            s.AUTO_XRmax = GetTextToCharNew(e, i, DIVS)
            s.AUTO_MaxIter = GetTextToCharNew(e, i, DIVS)
            s.ForceTolerance = GetTextToCharNew(e, i, DIVS)
            s.ExamineForceTol = GetTextToCharNew(e, i, vbCrLf)


        Else
            ' Default automatic search window: left X from -100 to -50, right X from 50 to 100,
            ' with 5 points and at most 500 iterations.
            s.AUTO_Use = False
            s.AUTO_DXi = 1
            s.AUTO_DYi = 1
            s.AUTO_nP = 5
            s.AUTO_XLmin = -100
            s.AUTO_XLmax = -50
            s.AUTO_XRmin = 50
            s.AUTO_XRmax = 100
            s.AUTO_MaxIter = 500
            s.ForceTolerance = 10
            s.ExamineForceTol = True
        End If


        If MyVer >= 12.7 Then
            ' From 12.7 the method is stored directly. Older records map the grid flag and isLine
            ' to a code instead: grid with line gives 1, grid without line gives 3, line without
            ' grid gives 0, and neither gives 2. A pre-8.155 record therefore always ends up with
            ' 2.
            s.CenterSearchMethod = GetTextToCharNew(e, i, vbCrLf)
        Else
            If UseCircleCenterGridSearch Then
                If isLine Then
                    s.CenterSearchMethod = 1
                Else
                    s.CenterSearchMethod = 3
                End If
            Else
                If isLine Then
                    s.CenterSearchMethod = 0
                Else
                    s.CenterSearchMethod = 2
                End If
            End If

        End If

        If MyVer >= 12.71 Then
            s.UseFactorForTiebackShear = GetTextToCharNew(e, i, DIVS)
            s.FactorTiebackShear = GetTextToCharNew(e, i, vbCrLf)
        Else
            s.UseFactorForTiebackShear = False
            ' Without the 12.71 fields, the tieback shear factor is off and its value defaults to
            ' 0.5.
            s.FactorTiebackShear = 0.5
        End If

        ' Here the default is assigned first and overwritten only when the version carries the
        ' field, with the same effect as the Else branches above.
        s.IgnoreTiebackNormalAtWall = False
        If MyVer >= 12.85 Then
            s.IgnoreTiebackNormalAtWall = GetTextToCharNew(e, i, vbCrLf)
        End If

        s.UseAvailableNailShearMethod = False
        If MyVer >= 12.92 Then
            s.UseAvailableNailShearMethod = GetTextToCharNew(e, i, vbCrLf)
        End If


        ' Defaults for records before 20.27: negative angles are limited, with a limit of 185, and
        ' ultimate wall shear is not forced.
        s.LimitNegativeAngle = True
        s.NegAngLim = 185
        s.ForceUltimateWallShear = False
        If MyVer >= 20.27 Then
            s.ForceUltimateWallShear = GetTextToCharNew(e, i, DIVS)
            s.LimitNegativeAngle = GetTextToCharNew(e, i, DIVS)
            s.NegAngLim = GetTextToCharNew(e, i, vbCrLf)
        End If

        ' The returned index points just after the last delimiter consumed, where the caller's
        ' next record or section begins.
        Return i

    End Function
End Module
