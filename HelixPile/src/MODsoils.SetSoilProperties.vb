' Turns a text command that begins with "set soil" into assignments on a Soil object, and finds a
' Soil in a list by tag or by name. SetSoilProperties scans the command twice with one regex. The
' first pass looks for a known-soil index, and a positive index fills every catalogue parameter,
' the name and the description. The second pass applies each ".key = value" pair on top of that,
' so explicit values override catalogue ones. The lookup functions scan the list in order and
' return the first match, or Nothing or -1 when none is found.
Imports System.Collections.Generic
Imports System.Text
Imports System.Windows.Forms
Imports HelixPile.MOD_KnownSoils


Partial Module MODsoils

    Partial Public Class Soil


        ' Gamma

        ' Per iterazioni Fem

        ' Roccia


        ''''''''''''''''''''''''''''''
        ' PER PARATIE FEM


        ' PER PARATIE FEM MULTISTRATO

        ' PER PARATIE EQLIBRIO LIMITE

        ' Classificazione Suolo

        ' PER RockType = 0 ==> permette di copiare i benefici del vecchio (terzaghi) di default che sta in "D"
        ' IN PARTICOLARE: per MODELLO "IN ROCCIA" e PER I CALCOLI "LINER"


        ' GSI --> Hoek - Brown 2013

        Public Shared Function SetSoilProperties(ByRef soil As MODsoils.Soil, command As String) As Boolean
            ' The prefix test ignores case. When it fails, the function returns False before
            ' touching soil, so a caller can treat the command as not meant for this function.
            If Not command.ToLower.StartsWith("set soil") Then
                Return False
            End If

            ' 解析所有可能的参数
            Dim paramRegex As New System.Text.RegularExpressions.Regex("\.(\w+)\s*=\s*([\w\.\-]+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Each match needs a leading dot, a word key, "=" and a value made of letters, digits,
            ' underscores, dots or hyphens. For example, "set soil .c=5 .name=Clay" gives the
            ' pairs (c, 5) and (name, Clay); any character outside that set ends the value.
            Dim matches = paramRegex.Matches(command)

            ' 先检查是否有knowsoiltype参数
            Dim knowSoilTypeIndex As Integer = -1
            ' The first pass stops at the first "knowsoiltype" or "knownsoil" key whose value
            ' parses as a number. This parse uses the current culture, while the second pass uses
            ' the invariant culture.
            For Each match As System.Text.RegularExpressions.Match In matches
                Dim paramName = match.Groups(1).Value.Trim
                Dim paramValue As Double

                If Double.TryParse(match.Groups(2).Value.Trim, paramValue) AndAlso
           (paramName.ToLower = "knowsoiltype" OrElse paramName.ToLower = "knownsoil") Then
                    ' CInt rounds to the nearest integer and sends halves to the even number, so
                    ' 2.5 becomes 2 and 3.5 becomes 4.
                    knowSoilTypeIndex = CInt(paramValue)
                    Exit For
                End If
            Next

            ' 如果有有效的knowsoiltype，先应用它
            If knowSoilTypeIndex > 0 Then
                ' Only a positive index is applied. A value of 0 leaves the soil untouched here,
                ' but it still blocks the string keys in the second pass, because that pass
                ' requires an index below zero.
                soil.SetParametersFromKnownSoil(Project3D.GeneralInfo, knowSoilTypeIndex)
                ' Name and Description both get the catalogue's preferred name. Any "name" or
                ' "description" key is then ignored, because string keys are skipped once an index
                ' of zero or more has been read.
                soil.Name = KnownSoil.ReturnPrefferedName(knowSoilTypeIndex)
                soil.Description = KnownSoil.ReturnPrefferedName(knowSoilTypeIndex)

            End If

            ' 遍历所有参数并设置属性值
            For Each match As System.Text.RegularExpressions.Match In matches
                ' The second pass visits every pair again, including the known-soil key itself.
                ' That key has no case below, so it falls to Case Else and prints a warning.
                Dim paramName = match.Groups(1).Value.Trim
                Dim paramValueString = match.Groups(2).Value.Trim
                Dim paramValue As Double

                ' 尝试解析参数值
                If Double.TryParse(paramValueString, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, paramValue) Then
                    ' 处理数值参数
                    Select Case paramName.ToLower
                        ' Integer-typed fields go through CInt, so 1.6 is stored as 2.
                        Case "soiltype" : soil.SoilType = CInt(paramValue)
                        Case "rockstrengthmodel" : soil.RockStrengthModel = CInt(paramValue)
                            'region "Generic "
                        Case "fr" : soil.FR = paramValue
                        Case "fru" : soil.FRu = paramValue
                        Case "yangle" : soil.yAngle = paramValue
                        Case "c" : soil.c = paramValue
                        Case "su" : soil.Su = paramValue
                        Case "gt" : soil.gt = paramValue
                        Case "gd" : soil.gd = paramValue
                        Case "e" : soil.E = paramValue
                        Case "eu" : soil.Eu = paramValue
                        Case "m" : soil.m = paramValue
                        Case "v" : soil.v = paramValue
                        Case "vur" : soil.vur = paramValue
                        Case "pref" : soil.Pref = paramValue
                            'region "OED "
                        Case "eoed" : soil.Eoed = paramValue
                        Case "cv" : soil.Cv = paramValue
                        Case "ch" : soil.Ch = paramValue
                            'region "Consolidation "
                        Case "cc" : soil.Cc = paramValue
                        Case "cr" : soil.Cr = paramValue
                        Case "e0" : soil.e0 = paramValue
                            'region "LINEAR "
                        Case "kx" : soil.Kx = paramValue
                        Case "kz" : soil.Kz = paramValue
                            'region "ROCK "
                        Case "gsi" : soil.GSI = paramValue
                        Case "dhb" : soil.Dhb = paramValue
                        Case "sci" : soil.sci = paramValue
                        Case "mi" : soil.mi = paramValue
                        Case "m_hb" : soil.m_HB = paramValue
                        Case "s_hb" : soil.s_HB = paramValue

                        Case "rocktype" : soil.RockType = CInt(paramValue)
                        Case "rockexacttype" : soil.RockExactType = CInt(paramValue)
                        Case "rockquality" : soil.RockQuality = CInt(paramValue)
                        Case "rockqu" : soil.RockQu = paramValue
                        Case "rqd" : soil.RQD = paramValue
                        ' Any nonzero number sets the flag to True, and 0 sets it to False.
                        Case "rock_jointsopen" : soil.Rock_JointsOpen = paramValue <> 0
                        Case "rockjoint_thickness" : soil.RockJoint_Thickness = paramValue
                        Case "rockjoint_spacing" : soil.RockJoint_Spacing = paramValue
                        Case "ratioerock_side" : soil.RatioErock_Side = paramValue

                            'region "Stdev "
                        Case "std_fr" : soil.STD_Fr = paramValue
                        Case "std_c" : soil.STD_c = paramValue
                        Case "std_su" : soil.STD_Su = paramValue
                        Case "std_e" : soil.STD_E = paramValue
                        Case "std_me" : soil.STD_mE = paramValue
                        Case "std_k" : soil.STD_K = paramValue
                        Case "std_rur" : soil.STD_Rur = paramValue
                            'region "Multi-Layer "
                        Case "bond" : soil.Bond = paramValue
                            'region "PR "
                        Case "useparatieresistance" : soil.UseParatieResistance = paramValue <> 0
                            'region "Classification "
                        Case "n60" : soil.N60 = paramValue
                        Case "d50" : soil.D50 = paramValue
                        Case "dr" : soil.DR = paramValue
                        Case "sveff" : soil.SVeff = paramValue
                        Case "svtot" : soil.SVtot = paramValue
                        Case "piindex" : soil.PIindex = paramValue
                        Case "frcv" : soil.FRcv = paramValue
                        Case "frpeak" : soil.FRpeak = paramValue
                        Case "ocr" : soil.OCR = paramValue
                        Case "pl" : soil.PL = paramValue
                            'region "EXPLICIT Nails Data "
                        Case "ks_nails" : soil.Ks_Nails = paramValue
                        Case "bondnails" : soil.BondNails = paramValue
                        Case "qbearingult" : soil.qBearingULT = paramValue
                            'region "FEM Models "
                        Case "py_model" : soil.PYmodel = CInt(paramValue)
                        Case "percentfines" : soil.PercentFines = paramValue
                        Case "wellgradedpercent" : soil.WellGradedPercent = paramValue
                        Case Else
                            ' An unknown numeric key only prints to the console and does not
                            ' change the return value.
                            System.Console.WriteLine($"Warning: Unrecognized numeric parameter '{paramName}', skipping...")
                    End Select
                ElseIf knowSoilTypeIndex < 0 Then
                    Select Case paramName.ToLower
                        ' Only values that fail the numeric parse reach this branch. A name such
                        ' as "123" parses as a number, lands in the numeric Select and is reported
                        ' as unrecognized instead of being stored.
                        Case "name" : soil.Name = paramValueString
                        Case "description" : soil.Description = paramValueString
                        Case Else
                            System.Console.WriteLine($"Warning: Unrecognized string parameter '{paramName}', skipping...")
                    End Select
                End If
            Next

            ' True means the command was handled, even when some keys were skipped or were not
            ' recognized.
            Return True
        End Function

        ''' <summary>
        ''' The comparison is exact and case-sensitive, unlike ReturnSoilIndexFromTag. A missing
        ''' list or an empty tag returns Nothing before any scanning.
        ''' </summary>
        Public Shared Overloads Function ReturnFromTag(ByRef L As List(Of Soil), ByRef TAG_TO_MATCH As String) As Soil

            If L Is Nothing Then Return Nothing
            If TAG_TO_MATCH = "" Then Return Nothing
            For Each tmp In L
                If tmp.TAG = TAG_TO_MATCH Then
                    Return tmp
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' The match ignores case and skips soils with an empty name, so an empty search name never
        ''' matches. A list of Nothing is not checked here.
        ''' </summary>
        Public Shared Overloads Function ReturnSoilIndexFromName(ByRef L As List(Of Soil), ByRef NAME_TO_MATCH As String) As Integer
            For i As Integer = 0 To L.Count - 1
                If L(i).Name <> "" AndAlso L(i).Name.ToLower = NAME_TO_MATCH.ToLower Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Works like ReturnSoilIndexFromName but compares TAG without regard to case. It returns
        ''' the first matching index, or -1 when there is none.
        ''' </summary>
        Public Shared Overloads Function ReturnSoilIndexFromTag(ByRef L As List(Of Soil), ByRef TAG_TO_MATCH As String) As Integer
            For i As Integer = 0 To L.Count - 1
                If L(i).TAG <> "" AndAlso L(i).TAG.ToLower = TAG_TO_MATCH.ToLower Then
                    Return i
                End If
            Next
            Return -1
        End Function
    End Class


End Module
