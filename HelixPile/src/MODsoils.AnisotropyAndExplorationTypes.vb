Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Office.Interop
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports DeepEx
Partial Module MODsoils

    Partial Public Class Soil

        ''' <summary>
        ''' Returns "&lt;consistency&gt; &lt;composition&gt;", with consistency taken from PHI and
        ''' composition from C. PHI bands end below their bound and C bands end at their bound. For
        ''' example, PHI 28.5 and C 120 give "medium to medium stiff slightly sandy silt". PHI 22
        ''' already falls in "very soft to soft".
        ''' </summary>
        Public Shared Function ReturnStandardSiltDescriptionFromFrictionAngle(ByRef FrictionAngle As Double, ByRef EffectiveCohesion As Double, ByRef MyU As Integer) As String
            Dim PHI As Double = FrictionAngle
            Dim C As Double = EffectiveCohesion
            ' All cohesion thresholds below are in unit system 1, so C is converted from MyU
            ' first. C and PHI are local copies, so the caller's ByRef arguments are never
            ' changed.
            If MyU <> 1 Then C *= DetermineUnitConvertorCohesion(MyU, 1)
            Dim d1 As String, d2 As String
            d1 = ""
            'From Table 3.14 (Brinkgreve et al., 2006 - http://www.dianafea.com/manuals/d944/Validation/2D/0A%20Validation%20Manual.pdf)
            If PHI < 22 Then
                d1 = "very soft"
            ElseIf PHI < 24 Then
                d1 = "very soft to soft"
            ElseIf PHI < 25 Then
                d1 = "soft"
            ElseIf PHI < 26 Then
                d1 = "soft to medium"
            ElseIf PHI < 27 Then
                d1 = "medium"
            ElseIf PHI < 28 Then
                d1 = "medium"
            ElseIf PHI < 29 Then
                d1 = "medium to medium stiff"
            ElseIf PHI < 30 Then
                d1 = "medium stiff"
            ElseIf PHI < 31 Then
                d1 = "medium stiff to stiff"
            ElseIf PHI < 32 Then
                d1 = "stiff"
            ElseIf PHI < 33 Then
                d1 = "stiff"
            ElseIf PHI < 34 Then
                d1 = "stiff to very stiff"
            ElseIf PHI < 35 Then
                d1 = "very stiff"
            ElseIf PHI < 36 Then
                d1 = "very stiff to hard"
            Else
                d1 = "hard"
            End If
            d2 = ""
            'From Brinkgreve et al. table
            If C <= 0 Then
                d2 = "silt"
            ElseIf C <= 50 Then
                d2 = "silt"
            ElseIf C <= 100 Then
                d2 = "silt with trace sand"
            ElseIf C <= 200 Then
                d2 = "slightly sandy silt"
            ElseIf C <= 350 Then
                d2 = "sandy silt"
            ElseIf C <= 500 Then
                d2 = "very sandy silt"
            ElseIf C <= 750 Then
                d2 = "clayey silt"
            ElseIf C <= 1000 Then
                d2 = "very clayey silt"
            ElseIf C <= 1500 Then
                d2 = "silty clay"
            ElseIf C <= 2500 Then
                d2 = "cemented silt"
            Else
                d2 = "strongly cemented silt"
            End If
            ' Both chains always assign, so neither part is ever empty. A NaN input fails every
            ' comparison and falls to the last branch, "hard" or "strongly cemented silt".
            Return d1 & " " & d2
        End Function

        ''' <summary>
        ''' Same layout as the silt version with gravel bands. PHI 39 with C 0 gives "medium dense
        ''' to dense gravel". Values of 50 and above give "extremely dense".
        ''' </summary>
        Public Shared Function ReturnStandardGravelDescriptionFromFrictionAngle(ByRef FrictionAngle As Double, ByRef EffectiveCohesion As Double, ByRef MyU As Integer) As String
            Dim PHI As Double = FrictionAngle
            Dim C As Double = EffectiveCohesion
            If MyU <> 1 Then C *= DetermineUnitConvertorCohesion(MyU, 1)
            Dim d1 As String, d2 As String
            d1 = ""
            'From Table 3.117 (Brinkgreve et al., 2006 - http://www.dianafea.com/manuals/d944/Validation/2D/0A%20Validation%20Manual.pdf)
            If PHI < 30 Then
                d1 = "extremely loose"
            ElseIf PHI < 32 Then
                d1 = "very loose"
            ElseIf PHI < 33 Then
                d1 = "very loose to loose"
            ElseIf PHI < 34 Then
                d1 = "loose"
            ElseIf PHI < 35 Then
                d1 = "loose to medium dense"
            ElseIf PHI < 36 Then
                d1 = "medium dense"
            ElseIf PHI < 38 Then
                d1 = "medium dense"
            ElseIf PHI < 40 Then
                d1 = "medium dense to dense"
            ElseIf PHI < 42 Then
                d1 = "dense"
            ElseIf PHI < 44 Then
                d1 = "dense to very dense"
            ElseIf PHI < 45 Then
                d1 = "dense to very dense"
            ElseIf PHI < 47 Then
                d1 = "very dense"
            ElseIf PHI < 50 Then
                d1 = "very dense"
            Else
                d1 = "extremely dense"
            End If
            d2 = ""
            'From Brinkgreve et al. table
            If C <= 0 Then
                d2 = "gravel"
            ElseIf C <= 50 Then
                d2 = "gravel"
            ElseIf C <= 100 Then
                d2 = "gravel with trace sand"
            ElseIf C <= 200 Then
                d2 = "sandy gravel"
            ElseIf C <= 350 Then
                d2 = "very sandy gravel"
            ElseIf C <= 500 Then
                d2 = "silty gravel"
            ElseIf C <= 750 Then
                d2 = "very silty gravel"
            ElseIf C <= 1000 Then
                d2 = "clayey gravel"
            ElseIf C <= 1500 Then
                d2 = "very clayey gravel"
            ElseIf C <= 2500 Then
                d2 = "cemented gravel"
            Else
                d2 = "strongly cemented gravel"
            End If
            Return d1 & " " & d2
        End Function

    End Class

    Public Class DataBaseSoil

        Public City As String
        Public Country As String
        Public State As String 'Two digit string for the State. Italy: RM for Latium/Rome
        Public Zip As String
        Public MyDate As String
        Public Coordinate As Dpoint
        Public SampleDepth As Double
        Public UnitSystem As Integer
        Public MySoil As New Soil(False)
        Public Sub New()
            City = "New city"
            Country = "New country"
            State = " "
            Zip = 1
            Coordinate.X = 0.0
            Coordinate.Y = 0.0
            SampleDepth = 1
            MyDate = Today.ToString
            ' Construction reads Project3D.Soils(1), so the project soils must be loaded before a
            ' DataBaseSoil is created. The Soil built by the field initializer is replaced here.
            MySoil = Project3D.Soils(1)
        End Sub
        Public Function ToString(ByRef MyVER As String, ByRef D As String) As String
            ' Field order is City, Country, State, Zip, X, Y, SampleDepth, MyDate, UnitSystem,
            ' then a line break, then the soil text. Any reader depends on this order. No field
            ' may contain D. Numbers and the date are formatted with the current culture.
            Dim RES As String = City & D & Country & D & State & D & Zip & D & Coordinate.X & D & Coordinate.Y & D & SampleDepth & D & MyDate & D & UnitSystem & vbCrLf
            SoilToString(RES, MySoil, D, MyVER)
            Return RES
        End Function
    End Class

    '26.05.04 - Patch#3: added support for soil strength anisotropy
    ''' <summary>
    ''' Soil strength anisotropy structure, working in a manner quite similar to "spatial region".
    ''' It models the variation of soil strength (Su, c, phi) with respect to the pile axis orientation,
    ''' since the direora (theta) is defined as the angle between the +x axis of the soil and the 
    ''' orientation of the pile.
    ''' 
    ''' Anisotropy may be modeled even when the pile axis is moving. For example, a circular 
    ''' loading test using a lateral pile will generate variations in the soil strength angle (theta).
    ''' </summary>
    Public Class StrengthAnisotropyLayer

        ''' <summary>
        ''' This is an angle expressed in degree that defines the start of application of this 
        ''' strength parameters. Based on the current value defined for theta (soil angle), which 
        ''' in turn depends on the pile direction, the soil parameters are dynamically modified.
        ''' Si veda GetValueForTheta di SoilAnisotropy
        ''' </summary>
        Public AngleMin, AngleMax, Su, c, FR As Double
        ''' <summary>
        ''' Defaults to True, so a layer also matches the opposite pile direction unless the XML or
        ''' the caller clears it.
        ''' </summary>
        Public AppliesToPlus180 As Boolean = True

        Public Sub New()
        End Sub

        ''' <summary>
        ''' AppliesToPlus180 is not set here and stays True.
        ''' </summary>
        Public Sub New(minAngle As Double, maxAngle As Double, undrainedStrength As Double, cohesion As Double, friction As Double)
            AngleMin = minAngle
            AngleMax = maxAngle
            Su = undrainedStrength
            c = cohesion
            FR = friction
        End Sub

        ''' <summary>
        ''' Writes a wrapper element with ID "List" and one child per layer, with IDs 0 to n-1 in
        ''' list order. An empty list still writes the wrapper, and reading it back gives an empty
        ''' list.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef S As List(Of StrengthAnisotropyLayer))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim ID As Integer = -1
            For Each M As StrengthAnisotropyLayer In S
                ID += 1
                M.WriteToXML(w, ID)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Doubles become text with the current culture here, and ReadXML parses them the same way.
        ''' A file must be read under a culture with the same decimal separator it was written with.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "StrengthAnisotropyLayer")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("AngleMin", AngleMin)
            w.WriteElementString("AngleMax", AngleMax)
            w.WriteElementString("c", c)
            w.WriteElementString("FR", FR)
            w.WriteElementString("Su", Su)
            ' Written as "True" or "False", which CBool in ReadXML reads back.
            w.WriteElementString("AppliesToPlus180", AppliesToPlus180)
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' w is the child list of the wrapper element. S is replaced by a new list even when no
        ''' layer is found. Nodes with other names, such as comments or whitespace, are skipped. The
        ''' ID attribute is not read, so layer order follows document order.
        ''' </summary>
        Public Shared Sub REadXMLlist(ByRef w As Xml.XmlNodeList, ByRef S As List(Of StrengthAnisotropyLayer))
            S = New List(Of StrengthAnisotropyLayer)
            For Each ND2 As Xml.XmlNode In w
                Dim NOMEN As String = ND2.LocalName
                If Not NOMEN = "StrengthAnisotropyLayer" Then Continue For
                Dim NS As New StrengthAnisotropyLayer
                NS.ReadXML(ND2.ChildNodes)
                S.Add(NS)
            Next
        End Sub
        ''' <summary>
        ''' Unknown element names are ignored. Missing elements leave the current values, which are
        ''' 0 and AppliesToPlus180 True for a new layer. Non-numeric text in a numeric element
        ''' throws InvalidCastException.
        ''' </summary>
        Public Sub ReadXML(ByRef x As Xml.XmlNodeList)
            For Each NDx As Xml.XmlNode In x
                Dim NOMEN As String = NDx.LocalName
                Select Case NOMEN
                    Case "AngleMin"
                        AngleMin = NDx.InnerText
                    Case "AngleMax"
                        AngleMax = NDx.InnerText
                    Case "c"
                        c = NDx.InnerText
                    Case "FR"
                        FR = NDx.InnerText
                    Case "Su"
                        Su = NDx.InnerText
                    Case "AppliesToPlus180"
                        AppliesToPlus180 = CBool(NDx.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' A shallow copy is enough because every field is a Double or a Boolean, so the clone
        ''' shares no state with the source.
        ''' </summary>
        Public Function Clone() As StrengthAnisotropyLayer
            Return CType(Me.MemberwiseClone(), StrengthAnisotropyLayer)
        End Function
        Public Shared Function CloneList(ByRef L As List(Of StrengthAnisotropyLayer)) As List(Of StrengthAnisotropyLayer)
            ' Nothing gives Nothing, not an empty list, so callers can still tell "no anisotropy"
            ' apart from "zero layers".
            If L Is Nothing Then Return Nothing
            Dim LS As New List(Of StrengthAnisotropyLayer)
            For Each MyR As StrengthAnisotropyLayer In L
                LS.Add(MyR.Clone)
            Next
            Return LS
        End Function

        ''' <summary>
        ''' Returns True if the specified theta angle falls within the layer's angle range.
        ''' </summary>
        ''' <param name="theta">The soil angle in degrees</param>
        ''' <returns>True if theta is within [AngleMin, AngleMax], False otherwise</returns>
        Public Function AppliesToAngle(theta As Double) As Boolean
            ' Normalize theta to 0-360 range
            Dim normalizedTheta As Double = theta Mod 360
            ' VB Mod keeps the sign of the dividend, so -30 Mod 360 is -30 and the shift gives
            ' 330. Theta 720 becomes 0. Both ends of the range are inclusive. A range with
            ' AngleMin greater than AngleMax never matches, so a sector that crosses 0 needs two
            ' layers, such as 350 to 360 and 0 to 10.
            If normalizedTheta < 0 Then normalizedTheta += 360
            If normalizedTheta >= AngleMin AndAlso normalizedTheta <= AngleMax Then
                Return True
            End If
            ' The reverse direction is checked too. With theta 200 and a layer from 0 to 45, pp is
            ' 380 and ppm is 20, so the layer applies. Setting AppliesToPlus180 to False limits
            ' the match to the stated sector.
            If AppliesToPlus180 Then
                Dim pp As Double = normalizedTheta + 180
                Dim ppm As Double = pp Mod 360
                If ppm >= AngleMin AndAlso ppm <= AngleMax Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only c and Su are scaled. Angles and FR are in degrees and do not depend on units. Each
        ''' call multiplies again, so call it once per unit change.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)
            c *= u.c
            Su *= u.c
            If DoRound Then
                c = Math.Round(c, u.rc)
                Su = Math.Round(Su, u.rc)
            End If
        End Sub

        ''' <summary>
        ''' The first index is the column and the second is the row. Row 0 holds headers and row k
        ''' holds layer k-1. Columns 0 to 4 are always there, and column 5 exists only when
        ''' SOIL_TYPE is 1.
        ''' </summary>
        Public Shared Function GenerateAnisotropyTable(ByRef L As List(Of StrengthAnisotropyLayer), ByRef SOIL_TYPE As Integer, ByRef MyI As ProjectInformation) As String(,)
            Dim nCols As Integer = 4
            If SOIL_TYPE = 1 Then nCols = 5
            Dim MR(nCols, L.Count + 1) As String
            Dim I As Integer = 0
            MR(0, I) = GREEK_ALPHA & ".min (deg)"
            MR(1, I) = GREEK_ALPHA & ".max (deg)"
            MR(2, I) = "+180deg"
            MR(3, I) = "c (" & MyI.UnitC & ")"
            MR(4, I) = GREEK_PHI & " (deg)"
            If SOIL_TYPE = 1 Then MR(5, I) = "Su (" & MyI.UnitC & ")"
            For Each MYL As StrengthAnisotropyLayer In L
                I += 1
                MR(0, I) = Math.Round(MYL.AngleMin, 3)
                MR(1, I) = Math.Round(MYL.AngleMax, 3)
                MR(2, I) = MYL.AppliesToPlus180.ToString
                ' Strength values are rounded to the project's RoundF decimals, while angles are
                ' always rounded to 3 decimals.
                MR(3, I) = Math.Round(MYL.c, MyI.RoundF)
                MR(4, I) = Math.Round(MYL.FR, 3)
                If SOIL_TYPE = 1 Then MR(5, I) = Math.Round(MYL.Su, MyI.RoundF)
            Next
            Return MR
        End Function

    End Class

    ''' <summary>
    ''' Defines numeric constants that represent the various types of soil explorations
    ''' commonly used in geotechnical investigations. These constants correspond to 
    ''' standard exploration test categories and serve as identifiers in soil data 
    ''' processing, comparison, or classification operations.
    ''' </summary>
    Public Class ExplorationType

        ''' <summary>
        ''' Represents an undefined or unspecified exploration type condition.
        ''' This constant is typically used when the exploration type has not been
        ''' explicitly identified or defined.
        ''' </summary>
        Public Const Type_NotDefined As Integer = 0

        ''' <summary>
        ''' Represents a borehole drilling investigation for subsurface soil and rock sampling.
        ''' Involves drilling a shaft to obtain undisturbed samples at various depths for laboratory testing.
        ''' </summary>
        Public Const Type_Boring As Integer = 1

        ''' <summary>
        ''' Represents a Cone Penetration Test (CPT) exploration.
        ''' This test involves pushing a cone into the ground and recording the resistance.
        ''' </summary>
        Public Const Type_CPT As Integer = 2

        ''' <summary>
        ''' Represents a Dilatometer Test (DMT) exploration.
        ''' Measures soil properties by inserting a flat blade into the ground.
        ''' </summary>
        Public Const Type_DMT As Integer = 3

        ''' <summary>
        ''' Represents a Field Vane Shear Test (FV) exploration.
        ''' Used to measure the undrained shear strength of soft soils.
        ''' </summary>
        Public Const Type_FV As Integer = 4

        ''' <summary>
        ''' Represents a Pressuremeter Test (PMT) exploration.
        ''' Measures soil stiffness and bearing capacity by pressurizing a probe in a borehole.
        ''' </summary>
        Public Const Type_PMT As Integer = 5

        ''' <summary>
        ''' Represents a Step Blade Vane Test (SBV) exploration.
        ''' A variation of the vane shear test with stepped paddles, used to evaluate shear strength.
        ''' </summary>
        Public Const Type_SBV As Integer = 6

        ''' <summary>
        ''' Gets the three-letter code for an exploration type ID
        ''' </summary>
        ''' <param name="typeID">The exploration type ID</param>
        ''' <returns>The three-letter code</returns>
        Public Shared Function GetExplorationTypeCode(typeID As Integer) As String
            ' Unknown IDs give an empty string, so callers cannot tell them apart from a missing
            ' code without checking for "".
            Select Case typeID
                Case Type_NotDefined : Return "NONE"
                Case Type_Boring : Return "BOR"
                Case Type_CPT : Return "CPT"
                Case Type_DMT : Return "DMT"
                Case Type_FV : Return "FV"
                Case Type_PMT : Return "PMT"
                Case Type_SBV : Return "SBV"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Gets a descriptive name for an exploration type ID
        ''' </summary>
        ''' <param name="typeID">The exploration type ID</param>
        ''' <returns>The descriptive name</returns>
        Public Shared Function GetExplorationTypeDescription(typeID As Integer) As String
            Select Case typeID
                Case Type_NotDefined : Return "Not Defined"
                Case Type_Boring : Return "Boring"
                Case Type_CPT : Return "Cone Penetrometer"
                Case Type_DMT : Return "Dilatometer"
                Case Type_FV : Return "Field Vane Shear"
                Case Type_PMT : Return "Pressuremeter"
                Case Type_SBV : Return "Step Blade Vane"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Converts a string code to an exploration type ID
        ''' </summary>
        ''' <param name="code">The exploration type code</param>
        ''' <returns>The exploration type ID, or -1 if the code is not valid</returns>
        Public Shared Function GetExplorationTypeFromCode(code As String) As Integer
            ' Matching ignores case and surrounding spaces, so " cpt " gives 2. A Nothing code
            ' throws when Trim is called. -1 marks an unknown code and is distinct from 0,
            ' Type_NotDefined.
            Select Case code.Trim().ToUpper()
                Case "NONE" : Return Type_NotDefined
                Case "BOR" : Return Type_Boring
                Case "CPT" : Return Type_CPT
                Case "DMT" : Return Type_DMT
                Case "FV" : Return Type_FV
                Case "PMT" : Return Type_PMT
                Case "SBV" : Return Type_SBV
                Case Else : Return -1 ' Invalid code
            End Select
        End Function

        ''' <summary>
        ''' Determines if a given string code is a valid exploration type code
        ''' </summary>
        ''' <param name="code">The code to check</param>
        ''' <returns>True if valid, False otherwise</returns>
        Public Shared Function IsValidExplorationTypeCode(code As String) As Boolean
            Return GetExplorationTypeFromCode(code) <> -1
        End Function

        ''' <summary>
        ''' Returns a list of all valid exploration type codes
        ''' </summary>
        ''' <returns>List of exploration type codes</returns>
        Public Shared Function GetAllExplorationTypeCodes() As List(Of String)
            ' This list must match the Select cases in GetExplorationTypeFromCode. When a type is
            ' added, update both.
            Return New List(Of String) From {"NONE", "BOR", "CPT", "DMT", "FV", "PMT", "SBV"}
        End Function

        ''' <summary>
        ''' Returns a dictionary mapping ID to descriptive names for all exploration types
        ''' </summary>
        ''' <returns>Dictionary mapping IDs to descriptions</returns>
        Public Shared Function GetAllExplorationTypes() As Dictionary(Of Integer, String)
            Dim result As New Dictionary(Of Integer, String)

            ' The loop assumes IDs run without gaps from 0 to Type_SBV (6). A new type needs this
            ' bound raised here and in the table and search loops.
            For i As Integer = 0 To 6
                result.Add(i, GetExplorationTypeDescription(i))
            Next

            Return result
        End Function

        ''' <summary>
        ''' Gets a DataTable containing all exploration types
        ''' </summary>
        ''' <returns>DataTable with columns: TypeID, Code, Description</returns>
        Public Shared Function GetExplorationTypesAsDataTable() As DataTable
            Dim dt As New DataTable()
            dt.Columns.Add("TypeID", GetType(Integer))
            dt.Columns.Add("Code", GetType(String))
            dt.Columns.Add("Description", GetType(String))

            For i As Integer = 0 To 6
                dt.Rows.Add(i, GetExplorationTypeCode(i), GetExplorationTypeDescription(i))
            Next

            Return dt
        End Function

        ''' <summary>
        ''' Gets detailed information about an exploration type
        ''' </summary>
        ''' <param name="typeID">The exploration type ID</param>
        ''' <returns>A formatted string with type information</returns>
        Public Shared Function GetExplorationTypeInfo(typeID As Integer) As String
            ' An unknown ID gives " - ". ID 2 gives "CPT - Cone Penetrometer".
            Return String.Format("{0} - {1}",
                         GetExplorationTypeCode(typeID),
                         GetExplorationTypeDescription(typeID))
        End Function

        ''' <summary>
        ''' Finds IDs for exploration types that match part of a description
        ''' </summary>
        ''' <param name="partialDesc">Part of the description to search for</param>
        ''' <returns>List of matching type IDs and descriptions</returns>
        Public Shared Function FindExplorationTypesByDescription(partialDesc As String) As List(Of KeyValuePair(Of Integer, String))
            Dim result As New List(Of KeyValuePair(Of Integer, String))
            ' An empty or blank search string matches all seven types, because every string
            ' contains "". A Nothing search string throws.
            Dim search As String = partialDesc.Trim().ToLower()

            For i As Integer = 0 To 6
                Dim desc As String = GetExplorationTypeDescription(i)
                If desc.ToLower().Contains(search) Then
                    result.Add(New KeyValuePair(Of Integer, String)(i, desc))
                End If
            Next

            Return result
        End Function

    End Class

    Partial Public Class USCSCodeUtility
        ''' <summary>High plasticity clay (liquid limit ≥ 50).</summary>
        Public Const USCS_Code_CH As Integer = 1

        ''' <summary>High plasticity clay to elastic silt transitional zone.</summary>
        Public Const USCS_Code_CH_MH As Integer = 2

        ''' <summary>Low plasticity clay (liquid limit &lt; 50).</summary>
        Public Const USCS_Code_CL As Integer = 3

        ''' <summary>Low to high plasticity clay transitional zone.</summary>
        Public Const USCS_Code_CL_CH As Integer = 4

        ''' <summary>Low plasticity clay to silt transitional zone.</summary>
        Public Const USCS_Code_CL_ML As Integer = 5

        ''' <summary>Low plasticity organic clay (liquid limit &lt; 50).</summary>
        Public Const USCS_Code_CL_OL As Integer = 6

        ''' <summary>Clayey gravel (gravel ≥ 50%, fines ≥ 12%, fines contain clay).</summary>
        Public Const USCS_Code_GC As Integer = 7

        ''' <summary>Silty gravel (gravel ≥ 50%, fines ≥ 12%, fines contain silt).</summary>
        Public Const USCS_Code_GM As Integer = 8

        ''' <summary>Poorly graded gravel (Cc &lt; 1 or Cu &lt; 4).</summary>
        Public Const USCS_Code_GP As Integer = 9

        ''' <summary>Poorly graded gravel to clayey gravel transitional zone.</summary>
        Public Const USCS_Code_GP_GC As Integer = 10

        ''' <summary>Poorly graded gravel to silty gravel transitional zone.</summary>
        Public Const USCS_Code_GP_GM As Integer = 11

        ''' <summary>Well graded gravel (Cc = 1-3 and Cu ≥ 4).</summary>
        Public Const USCS_Code_GW As Integer = 12

        ''' <summary>Well graded gravel to clayey gravel transitional zone.</summary>
        Public Const USCS_Code_GW_GC As Integer = 13

        ''' <summary>Well graded gravel to silty gravel transitional zone.</summary>
        Public Const USCS_Code_GW_GM As Integer = 14

        ''' <summary>High plasticity inorganic silt (liquid limit ≥ 50).</summary>
        Public Const USCS_Code_MH As Integer = 15

        ''' <summary>Low plasticity inorganic silt (liquid limit &lt; 50).</summary>
        Public Const USCS_Code_ML As Integer = 16

        ''' <summary>Not available for classification.</summary>
        Public Const USCS_Code_NA As Integer = 17

        ''' <summary>High plasticity organic clay or silt (liquid limit ≥ 50).</summary>
        Public Const USCS_Code_OH As Integer = 18

        ''' <summary>Low plasticity organic silt or clay (liquid limit &lt; 50).</summary>
        Public Const USCS_Code_OL As Integer = 19

        ''' <summary>Low to high plasticity organic silt or clay transitional zone.</summary>
        Public Const USCS_Code_OL_OH As Integer = 20

        ''' <summary>Highly organic soil (peat) - predominantly decayed organic matter.</summary>
        Public Const USCS_Code_PT As Integer = 21

        ''' <summary>Rock material (not soil).</summary>
        Public Const USCS_Code_ROCK As Integer = 22

        ''' <summary>Clayey sand (sand ≥ 50%, fines ≥ 12%, fines contain clay).</summary>
        Public Const USCS_Code_SC As Integer = 23

        ''' <summary>Silty sand (sand ≥ 50%, fines ≥ 12%, fines contain silt).</summary>
        Public Const USCS_Code_SM As Integer = 24

        ''' <summary>Silty sand to silt transitional zone (sand ≥ 50%, fines ≥ 12%).</summary>
        Public Const USCS_Code_SM_ML As Integer = 25

        ''' <summary>Poorly graded sand (Cc &lt; 1 or Cu &lt; 6 for sands).</summary>
        Public Const USCS_Code_SP As Integer = 26

        ''' <summary>Poorly graded sand to clayey sand transitional zone.</summary>
        Public Const USCS_Code_SP_SC As Integer = 27

        ''' <summary>Poorly graded sand to silty sand transitional zone.</summary>
        Public Const USCS_Code_SP_SM As Integer = 28

        ''' <summary>Well graded sand (Cc = 1-3 and Cu ≥ 6).</summary>
        Public Const USCS_Code_SW As Integer = 29

        ''' <summary>Well graded sand to clayey sand transitional zone.</summary>
        Public Const USCS_Code_SW_SC As Integer = 30

        ''' <summary>Well graded sand to silty sand transitional zone.</summary>
        Public Const USCS_Code_SW_SM As Integer = 31

        ''' <summary>Unable to determine classification from available data.</summary>
        Public Const USCS_Code_UNKNOWN As Integer = 32

        ''' <summary>Classification has not been performed or is pending.</summary>
        Public Const USCS_Code_NOT_DEFINED As Integer = 0

    End Class

End Module
