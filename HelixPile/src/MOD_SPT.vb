' Holds standard penetration test (SPT) boring records and the settings that turn their blow
' counts into soil parameters and bearing pressures. Each SPT_Record keeps an array of SPT_Point
' values that every lookup treats as sorted by increasing Z. All per-depth values come from the
' nearest-point rule in GetSPTatDepth and its RQD/REC twins, and the Low* scans, bearing search,
' friction, strength, elasticity, OCR and averaging routines are built on that rule.
' SPT_Bearing_Analysis supplies the per-soil-type multipliers and caps that GetLowBearingPressure
' reads, plus a table of hammer codes. Both classes persist through paired WriteToXML/ReadFromXML
' methods whose element names must match, and SPT_AverageProfiler folds the records used by design
' sections into per-soil minimum, maximum and mean counts.
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Module members are shared project-wide, so the types below are reached without qualification by
''' other code in the project.
''' </summary>
Module MOD_SPT


    ''' <summary>
    ''' One module-wide instance. Nothing here creates it, so it stays Nothing until some caller
    ''' assigns one.
    ''' </summary>
    Public SPT_Analysis_Settings As SPT_Bearing_Analysis
    ''' <summary>
    ''' Settings for turning SPT counts into bearing pressure. The global Lamda multiplies the
    ''' per-soil-type factor and the N value, and Qmax/UseQmax cap the result per soil type. The
    ''' six-slot arrays are indexed directly by Soil.SoilType, so soil types outside 0 to 5 would
    ''' fail when GetLowBearingPressure indexes them.
    ''' </summary>
    Public Class SPT_Bearing_Analysis
        ''' <summary>
        ''' Lamda = SPT correllation for bearing capacity (AASHTO)
        ''' </summary>
        Public Lamda As Double = 0.13
        ''' <summary>
        ''' Per-soil-type factors for indices 0 to 5, filled by the constructor. Of the three
        ''' tables, GetLowBearingPressure reads only Lamda_Ave, while all three are written to and
        ''' read from XML.
        ''' </summary>
        Public Lamda_Ave(5) As Double
        Public Lamda_Low(5) As Double
        Public Lamda_High(5) As Double
        ''' <summary>
        ''' When UseQmax(t) is True, a bearing pressure computed for soil type t is lowered to
        ''' Qmax(t) if it exceeds it. Both default to False/0 until set by the user or by
        ''' ReadFromXML.
        ''' </summary>
        Public UseQmax(5) As Boolean
        Public Qmax(5) As Double


        ' Constants for hammer types
        Public Const HAMMER_TYPE_AUTOMATIC As String = "AH"
        Public Const HAMMER_TYPE_DONUT As String = "DH"
        Public Const HAMMER_TYPE_NONE As String = "NONE"
        Public Const HAMMER_TYPE_SAFETY As String = "SH"
        Public Const HAMMER_TYPE_UNKNOWN As String = "UNK"

        ''' <summary>
        ''' Wraps the hammer code to description table. The string keys are the HAMMER_TYPE_*
        ''' constants above, so any new code must be added both as a constant and as an entry here.
        ''' </summary>
        Public Class HammerTypeParameters
            ' Dictionary to store hammer types and their descriptions
            ' Key: hammer type code (e.g., AH, DH)
            ' Value: descriptive name
            Public Shared ReadOnly Property HammerTypes As Dictionary(Of String, String)
                Get
                    ' A fresh dictionary is built on every read of the property, so callers cannot
                    ' alter the table. Each helper below pays for one build per access, and
                    ' GetHammerTypeDescription builds it twice (once for ContainsKey, once for the
                    ' indexer).
                    Return New Dictionary(Of String, String) From {
                {HAMMER_TYPE_AUTOMATIC, "Automatic Hammer"},
                {HAMMER_TYPE_DONUT, "Donut Hammer (Rope And Cathead)"},
                {HAMMER_TYPE_NONE, "No Hammer"},
                {HAMMER_TYPE_SAFETY, "Safety Hammer (Rope And Cathead)"},
                {HAMMER_TYPE_UNKNOWN, "Unknown"}
            }
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Sets Lamda from the project's unit system, then fills the average/low/high factor tables
        ''' for soil types 0 to 5. UseQmax and Qmax are left at False/0. MyI is only read.
        ''' </summary>
        Public Sub New(ByRef MyI As ProjectInformation)
            Lamda = 0.13
            ' Unit system 2 uses 6.2 directly. Higher systems rescale 6.2 by the ratio
            ' UnitConvert(1).S / UnitConvert(UnitSystem-1).S. Any other value keeps 0.13.
            If MyI.UnitSystem = 2 Then Lamda = 6.2
            If MyI.UnitSystem > 2 Then Lamda = 6.2 * UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
            Dim II As Integer = 0
            ' Indices 0, 2 and 3 share 12/9/14, index 1 uses 10/8/13, and 4 and 5 share 13/10/15.
            Lamda_Ave(II) = 12
            Lamda_Low(II) = 9
            Lamda_High(II) = 14
            II = 1
            Lamda_Ave(II) = 10
            Lamda_Low(II) = 8
            Lamda_High(II) = 13
            II = 2
            Lamda_Ave(II) = 12
            Lamda_Low(II) = 9
            Lamda_High(II) = 14
            II = 3
            Lamda_Ave(II) = 12
            Lamda_Low(II) = 9
            Lamda_High(II) = 14
            II = 4
            Lamda_Ave(II) = 13
            Lamda_Low(II) = 10
            Lamda_High(II) = 15
            II = 5
            Lamda_Ave(II) = 13
            Lamda_Low(II) = 10
            Lamda_High(II) = 15
        End Sub

        ''' <summary>
        ''' Rescales the unit-dependent values in place by U.S: Lamda and every Qmax entry. The
        ''' Lamda_* tables are left alone, so calling this twice scales twice. The caller must apply
        ''' it exactly once per unit change.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion)
            Lamda *= U.S
            If Qmax IsNot Nothing AndAlso Qmax.Count > 0 Then
                For I As Integer = 0 To Qmax.GetUpperBound(0)
                    Qmax(I) *= U.S
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes one SPT_Bearing_Analysis element. Each table value becomes a child whose name
        ''' carries the index as a suffix, for example Lamda_Ave3 or UseQmax0. Doubles and Booleans
        ''' are turned into text by VB's implicit conversion, which ReadFromXML reverses with CType,
        ''' so both sides follow the same culture rules.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SPT_Bearing_Analysis")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Lamda", Lamda)
            Dim II As Integer = 0
            For II = 0 To Lamda_Ave.GetUpperBound(0)
                w.WriteElementString("Lamda_Ave" & II, Lamda_Ave(II))
                w.WriteElementString("Lamda_Low" & II, Lamda_Low(II))
                w.WriteElementString("Lamda_High" & II, Lamda_High(II))
                w.WriteElementString("UseQmax" & II, UseQmax(II))
                w.WriteElementString("Qmax" & II, Qmax(II))
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Restores the settings from the child elements of XL, in any order. The array index is
        ''' parsed from the digits after each prefix, so it must be 0 to 5 or the array write
        ''' throws. Elements that are absent keep the values set by the constructor.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)
            For Each xxL As Xml.XmlNode In XL.ChildNodes
                If xxL.LocalName = "Lamda" Then
                    Lamda = CType(xxL.InnerText, Double)
                End If

                If xxL.LocalName.StartsWith("Lamda_Ave") Then
                    ' Strips the nine characters of "Lamda_Ave". For example, "Lamda_Ave4" leaves
                    ' "4", which becomes index 4. Lamda_Low below uses the same length, and
                    ' Lamda_High strips ten.
                    Dim II As Integer = CType(xxL.LocalName.Remove(0, 9), Integer)
                    Lamda_Ave(II) = CType(xxL.InnerText, Double)
                End If

                If xxL.LocalName.StartsWith("Lamda_Low") Then
                    Dim II As Integer = CType(xxL.LocalName.Remove(0, 9), Integer)
                    Lamda_Low(II) = CType(xxL.InnerText, Double)
                End If

                If xxL.LocalName.StartsWith("Lamda_High") Then
                    Dim II As Integer = CType(xxL.LocalName.Remove(0, 10), Integer)
                    Lamda_High(II) = CType(xxL.InnerText, Double)
                End If

                If xxL.LocalName.StartsWith("UseQmax") Then
                    Dim II As Integer = CType(xxL.LocalName.Remove(0, 7), Integer)
                    UseQmax(II) = CType(xxL.InnerText, Boolean)
                End If

                ' StartsWith("Qmax") does not catch UseQmax elements, since those begin with
                ' "Use", so the two prefixes never collide.
                If xxL.LocalName.StartsWith("Qmax") Then
                    Dim II As Integer = CType(xxL.LocalName.Remove(0, 4), Integer)
                    Qmax(II) = CType(xxL.InnerText, Double)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the description for a known code and an empty string for any other code. A
        ''' Nothing code makes the dictionary lookup throw rather than return empty.
        ''' </summary>
        Public Function GetHammerTypeDescription(hammerTypeCode As String) As String
            If HammerTypeParameters.HammerTypes.ContainsKey(hammerTypeCode) Then
                Return HammerTypeParameters.HammerTypes(hammerTypeCode)
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' The code and description lists are built from separate dictionary instances, so pairing
        ''' them by position relies on each build enumerating in the same order.
        ''' </summary>
        Public Function GetHammerTypeCodes() As List(Of String)
            Return New List(Of String)(HammerTypeParameters.HammerTypes.Keys)
        End Function

        Public Function GetHammerTypeDescriptions() As List(Of String)
            Return New List(Of String)(HammerTypeParameters.HammerTypes.Values)
        End Function

        Public Function IsValidHammerTypeCode(hammerTypeCode As String) As Boolean
            Return HammerTypeParameters.HammerTypes.ContainsKey(hammerTypeCode)
        End Function

        ''' <summary>
        ''' Builds a two-column Code/Description table with one row per dictionary entry, for
        ''' binding to list controls.
        ''' </summary>
        Public Function GetHammerTypesAsDataTable() As DataTable
            Dim dataTable As New DataTable()
            dataTable.Columns.Add("Code", GetType(String))
            dataTable.Columns.Add("Description", GetType(String))

            For Each kvp As KeyValuePair(Of String, String) In HammerTypeParameters.HammerTypes
                dataTable.Rows.Add(kvp.Key, kvp.Value)
            Next

            Return dataTable
        End Function

        ''' <summary>
        ''' Case-insensitive substring search over descriptions, done by lower-casing both sides. An
        ''' empty search string matches every entry, and a Nothing one throws.
        ''' </summary>
        Public Function FindHammerTypeByDescription(partialDescription As String) As List(Of KeyValuePair(Of String, String))
            Dim results As New List(Of KeyValuePair(Of String, String))()

            For Each kvp As KeyValuePair(Of String, String) In HammerTypeParameters.HammerTypes
                If kvp.Value.ToLower().Contains(partialDescription.ToLower()) Then
                    results.Add(kvp)
                End If
            Next

            Return results
        End Function

    End Class


    ''' <summary>
    ''' One boring's SPT log: header data plus the DP point array. Most methods index DP directly
    ''' and assume it holds at least one point. The constructor guarantees this, but
    ''' ImportFromTabFile and CopyTo can leave DP as Nothing.
    ''' </summary>
    Public Class SPT_Record
        Public Name As String
        Public MyDate As Date
        Public MyOperator, MyCompany As String
        Public WaterEL As Double
        ''' <summary>
        ''' estimation of hammer and rod effects. ASTM STANDARD 4633 Practice D 4633 - 96
        ''' </summary>
        Public nEfficiency As Double
        Public TopEL As Double
        ''' <summary>
        ''' Points are treated as ordered by increasing Z by the depth lookups. SPT_Point is a
        ''' structure, so fields can be set through DP(i) directly and copies made by assignment are
        ''' independent.
        ''' </summary>
        Public DP() As SPT_Point
        Public IsTexasCone As Boolean
        ''' <summary>
        ''' An integer code exported by CreateJSONDictionary. It is not one of the string
        ''' HAMMER_TYPE_* codes.
        ''' </summary>
        Public HammerType As Integer = 0 ' Default value (can be set to 0, 1, etc.)

        ''' <summary>
        ''' Starts with a single point at Z=1 with SPT and REC of 0, so the depth lookups work on a
        ''' new record. The efficiency defaults to 70 and the elevation to 0.
        ''' </summary>
        Public Sub New()
            MyDate = Today
            MyOperator = ""
            ReDim DP(0)
            DP(0).Z = 1
            DP(0).SPT = 0
            DP(0).REC = 0
            nEfficiency = 70
            TopEL = 0
        End Sub

        ''' <summary>
        ''' Copies every field except HammerType into S2, creating S2 when it is Nothing. The ByRef
        ''' lets the new object reach the caller. Points are copied field by field into a new array,
        ''' so the two records share no point storage. On Error Resume Next means a failure skips
        ''' that statement and copying continues.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As SPT_Record)
            On Error Resume Next
            If S2 Is Nothing Then S2 = New SPT_Record
            S2.Name = Name
            S2.MyDate = MyDate
            S2.MyOperator = MyOperator
            S2.MyCompany = MyCompany
            S2.WaterEL = WaterEL
            S2.nEfficiency = nEfficiency
            S2.TopEL = TopEL
            S2.IsTexasCone = IsTexasCone
            ' Clears the target first, so a source with no points leaves S2.DP as Nothing instead
            ' of keeping stale points.
            S2.DP = Nothing
            Dim MyUp As Integer = -1
            If DP IsNot Nothing Then
                MyUp = DP.GetUpperBound(0)
                ReDim S2.DP(MyUp)
                For II As Integer = 0 To MyUp
                    S2.DP(II).Z = DP(II).Z
                    S2.DP(II).SPT = DP(II).SPT
                    S2.DP(II).SPT1 = DP(II).SPT1
                    S2.DP(II).SPT2 = DP(II).SPT2
                    S2.DP(II).SPT3 = DP(II).SPT3
                    S2.DP(II).RQD = DP(II).RQD
                    S2.DP(II).REC = DP(II).REC
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes the header fields, then a Points element and a PointData block with one SPT_Point
        ''' element per point, each carrying its index in an ID attribute. WaterEL and HammerType
        ''' are not written. ReadFromXML relies on Points coming before PointData, which this order
        ''' ensures.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SPT_Record")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' The date is stored as an OLE Automation number of the date part only, so any time of
            ' day is dropped. ReadFromXML rebuilds it with Date.FromOADate.
            w.WriteElementString("MyDate", CType(MyDate.Date.ToOADate, String))
            w.WriteElementString("MyOperator", MyOperator)
            w.WriteElementString("MyCompany", MyCompany)
            w.WriteElementString("nEfficiency", nEfficiency)
            w.WriteElementString("TopEL", TopEL)
            w.WriteElementString("IsTexasCone", IsTexasCone)
            Dim N = -1
            If DP IsNot Nothing Then N = DP.GetUpperBound(0)
            ' Stores the upper bound, not the count. For example, three points write 2, and a
            ' record with no points writes -1 and skips PointData.
            w.WriteElementString("Points", N)
            If N >= 0 Then
                w.WriteStartElement("PointData")
                w.WriteAttributeString("ID", N)
                Dim II As Integer = 0
                For II = 0 To N
                    w.WriteStartElement("SPT_Point")
                    w.WriteAttributeString("ID", II)
                    w.WriteElementString("Z", DP(II).Z)
                    w.WriteElementString("SPT", DP(II).SPT)
                    w.WriteElementString("SPT1", DP(II).SPT1)
                    w.WriteElementString("SPT2", DP(II).SPT2)
                    w.WriteElementString("SPT3", DP(II).SPT3)
                    w.WriteElementString("RQD", DP(II).RQD)
                    w.WriteElementString("REC", DP(II).REC)
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds the record from its XML element. Header fields may come in any order, but
        ''' Points must precede PointData, because PointData writes into the DP array that Points
        ''' allocated. Each point's index comes from its ID attribute, not from its position.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)
            Dim nPoints As Integer, PointID As Integer
            For Each xxL As Xml.XmlNode In XL.ChildNodes
                Select Case xxL.LocalName
                    Case Is = "Name"
                        Name = xxL.InnerText

                    Case Is = "MyDate"
                        Dim ddat As Double = CType(xxL.InnerText, Double)
                        MyDate = Date.FromOADate(ddat)

                    Case Is = "MyOperator"
                        MyOperator = xxL.InnerText

                    Case Is = "MyCompany"
                        MyCompany = xxL.InnerText

                    Case Is = "nEfficiency"
                        nEfficiency = CType(xxL.InnerText, Double)

                    Case Is = "TopEL"
                        TopEL = CType(xxL.InnerText, Double)

                    Case Is = "IsTexasCone"
                        IsTexasCone = xxL.InnerText

                    Case Is = "Points"
                        nPoints = CType(xxL.InnerText, Integer)
                        If nPoints >= 0 Then
                            ' A negative count (-1 for an empty record) leaves DP as it was,
                            ' usually the single default point from the constructor.
                            ReDim DP(nPoints)
                        End If

                    Case Is = "PointData"
                        For Each xPL As Xml.XmlNode In xxL
                            ' The ID attribute selects the slot. IDs above the upper bound given
                            ' by Points make the array write throw.
                            PointID = CType(xPL.Attributes("ID").InnerText, Integer)
                            Select Case xPL.LocalName
                                Case Is = "SPT_Point"
                                    For Each xP As Xml.XmlNode In xPL.ChildNodes
                                        Select Case xP.LocalName
                                            ' Reading Z also sets REC to 100, so files without a
                                            ' REC element get full recovery. When a REC element is
                                            ' present, it follows Z in written files and overrides
                                            ' this default.
                                            Case Is = "Z" : DP(PointID).Z = CType(xP.InnerText, Double) : DP(PointID).REC = 100

                                            Case Is = "SPT" : DP(PointID).SPT = CType(xP.InnerText, Double)

                                            Case Is = "SPT1" : DP(PointID).SPT1 = CType(xP.InnerText, Integer)

                                            Case Is = "SPT2" : DP(PointID).SPT2 = CType(xP.InnerText, Integer)

                                            Case Is = "SPT3" : DP(PointID).SPT3 = CType(xP.InnerText, Integer)

                                            Case Is = "RQD" : DP(PointID).RQD = CType(xP.InnerText, Double)

                                            Case Is = "REC" : DP(PointID).REC = CType(xP.InnerText, Double)
                                        End Select
                                    Next
                            End Select
                        Next
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Inserts a point at index iIns by growing DP by one and shifting points iIns onward up
        ''' one slot. Only Z is then overwritten, so the new point keeps the other values of the
        ''' point it displaced. For example, Z = {1, 2, 3} with iIns=1 and VALins=1.5 gives {1, 1.5,
        ''' 2, 3}, with the SPT of the old point 1 in both slots 1 and 2. A negative iIns does
        ''' nothing, and any exception is swallowed.
        ''' </summary>
        Sub InsertPoint(ByRef iIns As Integer, ByRef VALins As Double)
            Try
                Dim MyUp As Integer = DP.GetUpperBound(0), II As Integer

                If iIns >= 0 Then
                    MyUp += 1
                    ReDim Preserve DP(MyUp)

                    For II = MyUp To iIns + 1 Step -1
                        DP(II).Z = DP(II - 1).Z
                        DP(II).SPT = DP(II - 1).SPT
                        DP(II).SPT1 = DP(II - 1).SPT1
                        DP(II).SPT2 = DP(II - 1).SPT2
                        DP(II).SPT3 = DP(II - 1).SPT3
                        DP(II).RQD = DP(II - 1).RQD
                        DP(II).REC = DP(II - 1).REC
                    Next

                    DP(iIns).Z = VALins
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Appends one point after the last, creating DP when it is Nothing. SPT1 to SPT3 and REC
        ''' stay 0. No sorting is done, so callers must add points in increasing depth for the
        ''' lookups to behave.
        ''' </summary>
        Sub AddPoint(ByRef MyDepth As Double, ByRef nVAL As Integer, ByRef RQD_VAL As Double)
            Dim nDepth As Integer = -1

            If DP IsNot Nothing Then nDepth = DP.GetUpperBound(0)
            nDepth += 1
            ReDim Preserve DP(nDepth)
            DP(nDepth).Z = MyDepth
            DP(nDepth).SPT = nVAL
            DP(nDepth).RQD = RQD_VAL

        End Sub

        ''' <summary>
        ''' Scales TopEL, WaterEL and every point's Z by U.L. When DoRound is set, Z is rounded to
        ''' three decimals and the elevations to U.rL digits. Rounding happens after scaling, so a
        ''' value like 3.2808 becomes 3.281.
        ''' </summary>
        Public Sub ConvertUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            TopEL *= U.L
            WaterEL *= U.L

            If DP IsNot Nothing Then
                For II As Integer = 0 To DP.GetUpperBound(0)
                    DP(II).Z *= U.L
                Next
                If DoRound Then
                    For I As Integer = 0 To DP.GetUpperBound(0)
                        DP(I).Z = Math.Round(DP(I).Z, 3)
                    Next
                End If
            End If
            If DoRound Then
                TopEL = Math.Round(TopEL, U.rL)
                WaterEL = Math.Round(WaterEL, U.rL)
            End If
        End Sub

        ''' <summary>
        ''' Step lookup, no interpolation. Above the first point, the first value is returned; at or
        ''' below the last point, the last value. Between two points, the value of the nearer one is
        ''' returned, and exactly at the midpoint the smaller of the two. For example, with points
        ''' Z=2 SPT=10 and Z=4 SPT=20: D=2.9 gives 10, D=3.1 gives 20, and D=3 gives 10.
        ''' </summary>
        Public Function GetSPTatDepth(ByRef D As Double) As Double
            Dim N As Integer = DP.GetUpperBound(0)
            If D >= DP(N).Z Then Return DP(N).SPT
            If D < DP(0).Z Then Return DP(0).SPT
            ' A single point has already been handled by the two bound checks, since D is either
            ' at or below it or above it. This line only guards the loop for that case.
            If N = 0 Then Return DP(0).SPT
            For I As Integer = 0 To DP.GetUpperBound(0) - 1
                ' The intervals share their end points. A D equal to an interior Z matches the
                ' earlier interval first, lies at its upper end beyond the midpoint, and so
                ' returns that point's own value.
                If D >= DP(I).Z And D <= DP(I + 1).Z Then
                    Dim Dmid As Double = (DP(I).Z + DP(I + 1).Z) * 0.5

                    If D < Dmid Then Return DP(I).SPT
                    If D > Dmid Then Return DP(I + 1).SPT
                    If D = Dmid Then Return Math.Min(DP(I + 1).SPT, DP(I).SPT)

                End If
            Next
        End Function

        ''' <summary>
        ''' Same nearest-point rule as GetSPTatDepth applied to RQD, including the smaller-value
        ''' choice at an exact midpoint.
        ''' </summary>
        Public Function GetRQDatDepth(ByRef D As Double) As Double
            Dim N As Integer = DP.GetUpperBound(0)
            If D >= DP(N).Z Then Return DP(N).RQD
            If D < DP(0).Z Then Return DP(0).RQD
            If N = 0 Then Return DP(0).RQD
            For I As Integer = 0 To DP.GetUpperBound(0) - 1
                If D >= DP(I).Z And D <= DP(I + 1).Z Then
                    Dim Dmid As Double = (DP(I).Z + DP(I + 1).Z) * 0.5

                    If D < Dmid Then Return DP(I).RQD
                    If D > Dmid Then Return DP(I + 1).RQD
                    If D = Dmid Then Return Math.Min(DP(I + 1).RQD, DP(I).RQD)

                End If
            Next

        End Function
        ''' <summary>
        ''' Same nearest-point rule applied to REC. REC defaults to 100 for points read from XML and
        ''' to 0 for points made by the constructor, AddPoint or the tab importer.
        ''' </summary>
        Public Function GetRECatDepth(ByRef D As Double) As Double
            Dim N As Integer = DP.GetUpperBound(0)
            If D >= DP(N).Z Then Return DP(N).REC
            If D < DP(0).Z Then Return DP(0).REC
            If N = 0 Then Return DP(0).REC
            For I As Integer = 0 To DP.GetUpperBound(0) - 1
                If D >= DP(I).Z And D <= DP(I + 1).Z Then
                    Dim Dmid As Double = (DP(I).Z + DP(I + 1).Z) * 0.5

                    If D < Dmid Then Return DP(I).REC
                    If D > Dmid Then Return DP(I + 1).REC
                    If D = Dmid Then Return Math.Min(DP(I + 1).REC, DP(I).REC)

                End If
            Next

        End Function


        ''' <summary>
        ''' Samples Steps+1 evenly spaced depths from D to D+Dplus inclusive and returns
        ''' Array_FindMin of the sampled SPT values. For example, D=10, Dplus=2, Steps=4 samples 10,
        ''' 10.5, 11, 11.5 and 12. More steps catch thinner weak points between records.
        ''' </summary>
        Public Function GetLowSPT(ByRef D As Double, ByRef Dplus As Double, ByRef Steps As Integer) As Double

            Dim nT As Integer = Steps
            Dim StepSPT(nT) As Double, Dval(nT) As Double
            Dim MySTEP As Double = Dplus / Steps

            For I = 0 To nT
                Dval(I) = D + I * MySTEP
                StepSPT(I) = GetSPTatDepth(Dval(I))
            Next

            Return Array_FindMin(StepSPT)
        End Function

        ''' <summary>
        ''' Same sampling as GetLowSPT applied to RQD.
        ''' </summary>
        Public Function GetLowRQD(ByRef D As Double, ByRef Dplus As Double, ByRef Steps As Integer) As Double

            Dim nT As Integer = Steps
            Dim StepRQD(nT) As Double, Dval(nT) As Double
            Dim MySTEP As Double = Dplus / Steps

            For I = 0 To nT
                Dval(I) = D + I * MySTEP
                StepRQD(I) = GetRQDatDepth(Dval(I))
            Next

            Return Array_FindMin(StepRQD)
        End Function
        ''' <summary>
        ''' Same sampling as GetLowSPT applied to REC.
        ''' </summary>
        Public Function GetLowREC(ByRef D As Double, ByRef Dplus As Double, ByRef Steps As Integer) As Double

            Dim nT As Integer = Steps
            Dim StepREC(nT) As Double, Dval(nT) As Double
            Dim MySTEP As Double = Dplus / Steps

            For I = 0 To nT
                Dval(I) = D + I * MySTEP
                StepREC(I) = GetRECatDepth(Dval(I))
            Next

            Return Array_FindMin(StepREC)
        End Function


        ''' <summary>
        ''' searches for bearing pressure at steps below D, and return the lowest bearing pressure. Use for weak layers below the pile tip.
        ''' </summary>
        Public Function GetLowBearingPressure(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef ST As Stage,
                                              ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                              ByRef tempUserCode As General_SoilCode, ByRef SPA As SPT_Bearing_Analysis,
                                              ByRef EL As Double, ByRef X As Double,
                                              ByVal Steps As Double, ByVal Dplus As Double, ByRef UseCustomLineMode As Boolean,
                                              ByRef OptConsiderSressChanges As Boolean, ByRef EsoilAve As Double, ByRef GsoilAve As Double,
                                              ByRef MyNSPT As Double, ByRef MyXL As MyXML_Result, ByRef PILETYPE As Integer, ByRef rEURave As Double, ByRef P3 As Project3D_Deep) As Double

            ' Steps is a Double here and is rounded to an integer for the array size, while the
            ' spacing uses the unrounded value. The loop walks nT+1 levels downward. At each level
            ' it reads N at depth Dval(I) and the soil at elevation EL - I·MySTEP, computes q =
            ' Lamda_Ave(soil type)·N·Lamda, applies the optional cap and the pile-type-6 override,
            ' and accumulates stiffness and rEur. The averages are returned through EsoilAve,
            ' GsoilAve and rEURave. MyNSPT receives the N of the lowest q.
            Dim nT As Integer = Steps
            Dim StepSPT(nT) As Double, Dval(nT) As Double, stepLamda(nT) As Double, stepQB_ksf(nT) As Double
            Dim MySTEP As Double = Dplus / Steps
            Dim WtableOfficialEL As Double = MyB.EL(1) - EL
            Dim MySoil As New Soil(False) 'dummy soil
            'sett constant water up to layer 1 in z
            Dim WtableREAL As Double = Water_EL(MyN, X, DS1, 0)
            Dim ctWater As Double = Water_U(MyN, DS1.Stages(MyN).Water, X, EL, DS1.ProjectInfo.UnitSystem, DS1.ProjectInfo, DS1)
            Dim MySig3Ave As Double, EsoilSum As Double, GsoilSum As Double
            Dim MySVEINITIAL_MOD As Double = SVE(MyN, X, EL, WtableREAL, ctWater, MyB, False, DS1.ProjectInfo.UnitSystem,
                                                 MySoils, DS1, True, UseCustomLineMode, tempUserCode, False, P3)

            ' A large starting value so the first step always sets MyNSPT. MyNSPT stays -1 only if
            ' no step gives q below this limit.
            Dim MinQva_Limit As Double = 1000000000.0
            Dim FSAAS As New FHWA_CFA_Methods
            MyNSPT = -1
            For I As Integer = 0 To nT
                Dval(I) = WtableOfficialEL + I * MySTEP
                StepSPT(I) = GetSPTatDepth(Dval(I))
                ' Soil is sampled at the same step spacing as the depths. Its SoilType picks the
                ' factor and the cap, so SoilAt_XYZ must return a type from 0 to 5.
                Dim SLD As Soil = SoilAt_XYZ(MyN, X, EL - I * MySTEP, ST, MyB, MySoils, tempUserCode, False, DS1, UseCustomLineMode, False, False)
                MySig3Ave += SLD.rEur
                ' With the option on, pore pressure and SVE are recomputed at each lower level
                ' (not at level 0, already done above), so the stiffness below reflects the deeper
                ' stress.
                If OptConsiderSressChanges And I > 0 Then
                    'add extra load from lower point
                    ctWater = Water_U(MyN, DS1.Stages(MyN).Water, X, EL - I * MySTEP, DS1.ProjectInfo.UnitSystem, DS1.ProjectInfo, DS1)
                    'get one more points for complete equation, i.e. Seff
                    MySVEINITIAL_MOD = SVE(MyN, X, EL - I * MySTEP, WtableREAL, ctWater, MyB, True, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, tempUserCode, False, P3)
                End If
                Dim Ele As Double = SoilModel_ReturnE(SLD, MySVEINITIAL_MOD, False)
                Dim Gel As Double
                ' When the stage asks for SPT-based stiffness, E is taken instead from the design
                ' section's SPT record at depth yo, the surface height minus EL, floored at 0.
                ' This depth does not move with I, so every step gets the same yo.
                If ST.HelicalSettings.Soil_EstimateE_FromSPT Then
                    Dim yo = Y_SurfaceGeneral(0, X, DS1)
                    yo -= EL
                    yo = Math.Max(yo, 0)
                    Ele = P3.SPT_Records(DS1.SPTindex).SetElasticityAtElevation(yo, SLD, MySVEINITIAL_MOD, tempUserCode)
                End If
                ' Shear modulus from isotropic elasticity, G = E / (2(1+v)). For example, E=3000
                ' and v=0.3 give 1153.8.
                Gel = Ele / (2 * (1 + SLD.v))
                EsoilSum += Ele : GsoilSum += Gel
                ' For example, soil type 0 (factor 12) with N=20 and Lamda=0.13 gives q =
                ' 12·20·0.13 = 31.2. The three factors and q are logged to MyXL, rounded.
                stepLamda(I) = SPA.Lamda_Ave(SLD.SoilType)
                stepQB_ksf(I) = stepLamda(I) * StepSPT(I) * SPA.Lamda
                MyXL.Add_ThreeParameterMultiply("q", "depth." & Math.Round(Dval(I), 3), GREEK_Lamda, "soil", "N", "SPT", GREEK_Lamda, "",
                               Math.Round(stepLamda(I), 3), Math.Round(StepSPT(I), 3), Math.Round(SPA.Lamda, 4), Math.Round(stepQB_ksf(I), 3), Project3D.GeneralInfo.UnitS)

                ' The user cap is applied before the pile-type-6 override below, so that override
                ' can give a q above Qmax.
                If SPA.UseQmax(SLD.SoilType) AndAlso SPA.Qmax(SLD.SoilType) < stepQB_ksf(I) Then
                    MyXL.Add_SimpleEqual("q", "depth.SOIL", Math.Round(SPA.Qmax(SLD.SoilType), 3), Project3D.GeneralInfo.UnitS & " limited by user settings")
                    stepQB_ksf(I) = SPA.Qmax(SLD.SoilType)
                End If

                ' Pile type 6 on soil types 0 or 2, when both PercentFines and WellGradedPercent
                ' are set (non-negative), replaces the lambda formula with the FHWA drilled
                ' displacement pile correlation for the sampled N.
                If PILETYPE = 6 AndAlso (SLD.SoilType = 0 Or SLD.SoilType = 2) AndAlso SLD.PercentFines >= 0 And SLD.WellGradedPercent >= 0 Then
                    stepQB_ksf(I) = FSAAS.FHWA_DDpiles_Qbearing_N60_SandsSilts(StepSPT(I), Project3D.GeneralInfo, SLD)
                    MyXL.Add_SimpleEqual("q", "depth", Math.Round(stepQB_ksf(I), 3), Project3D.GeneralInfo.UnitS & " set according to FHWA GEC8 - Drilled-in-disp. piles")
                End If

                ' A strict less-than keeps the first level that reaches the minimum, so MyNSPT is
                ' the N at the shallowest lowest q.
                If stepQB_ksf(I) < MinQva_Limit Then
                    MinQva_Limit = stepQB_ksf(I)
                    MyNSPT = StepSPT(I)
                End If
            Next
            ' All three averages divide by the number of levels, nT+1, including level 0.
            EsoilAve = EsoilSum / (1 + nT)
            GsoilAve = GsoilSum / (1 + nT)
            rEURave = MySig3Ave / (1 + nT)

            Return Array_FindMin(stepQB_ksf)
        End Function
        ''' <summary>
        ''' Largest SPT over all points. Starting from 0, it never returns a negative value, and
        ''' with all counts at or below zero it returns 0. It throws when DP is Nothing.
        ''' </summary>
        Public Function MaxSPT() As Double
            Dim MyM As Double
            For I As Integer = 0 To DP.GetUpperBound(0)
                MyM = Math.Max(MyM, DP(I).SPT)
            Next
            Return MyM
        End Function

        Public Function MaxRQD() As Double
            Dim MyM As Double
            For I As Integer = 0 To DP.GetUpperBound(0)
                MyM = Math.Max(MyM, DP(I).RQD)
            Next
            Return MyM
        End Function

        ''' <summary>
        ''' Draws the SPT profile beside the section drawing. It builds a private GraphSetting for a
        ''' 0 to next-ten axis, places it left of the first pile support, draws the axis, then plots
        ''' N against Ymax - Z with the caller's vertical scale. Any error jumps to L0 and drawing
        ''' stops silently.
        ''' </summary>
        Public Sub DrawSPTgraph(ByRef g As System.Drawing.Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Drawing.Font, ByRef MyFont As Drawing.Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer)
            On Error GoTo L0

            Dim MySPT As Integer = MaxSPT()
            ' The axis end is the next multiple of 10 above the maximum. For example, 23 gives
            ' Int(2.3)·10+10 = 30, and 30 gives 40. Because MySPT is an Integer, MaxSPT is rounded
            ' first, so 23.6 becomes 24 and still gives 30.
            MySPT = Int(MySPT / 10.0#) * 10.0# + 10
            Dim tGS As New GraphSetting
            tGS.Xmax = MySPT
            tGS.Xmin = 0
            tGS.MajorGridX = 10
            tGS.MinorGridX = 5
            tGS.XaxisPen = New Pen(Color.Black)
            tGS.XaxisPen.Width = 1
            tGS.UseAutoScale = False
            tGS.MajorGridPenX = New System.Drawing.Pen(Color.DarkGray)
            tGS.MajorGridPenX.Width = 1
            tGS.MajorGridPenY = New System.Drawing.Pen(Color.LightGray)
            tGS.MajorGridPenY.Width = 1
            tGS.MinorGridPenX = New System.Drawing.Pen(Color.LightGray)
            tGS.MinorGridPenX.Width = 1
            tGS.MinorGridPenY = New System.Drawing.Pen(Color.DarkGray)
            tGS.MinorGridPenY.Width = 1
            tGS.LegendLocate = 3
            tGS.ShowLegend = True
            tGS.TickSizeX = 8
            tGS.TickSizeY = 10
            tGS.UseMajorGridX = True
            tGS.UseMajorGridY = True

            tGS.UseMajorTickX = True
            tGS.UseMajorTickY = True
            tGS.UseMinorGridX = False
            tGS.UseMinorGridY = False
            tGS.UseMinorTickX = True
            tGS.UseMinorTickY = False
            tGS.ReverseY = True
            If MyInfo.UnitSystem = 1 Then tGS.Xtitle = "SPT N/ft" Else tGS.Xtitle = "SPT N/30cm"
            tGS.ScaleY = SCLy
            tGS.UseAutoScale = False

            tGS.ReverseX = False
            tGS.Ymax = MyGS.Ymax
            tGS.Ymin = MyGS.Ymin
            tGS.CustomLocateZeroX = True

            ' The x position is 100 px right of the project's left edge in screen terms. The width
            ' is a quarter of the pixel span from that edge to the first pile support minus 100,
            ' but at least 70 px.
            Dim Xleft As Integer = Xo + ((DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX) + 100
            MyWidth = Math.Max(70, 0.25 * ((DS.PileSupports(0).X - DS.ProjectInfo.Left) * MyGS.ScaleX - 100))
            Dim Ytop As Integer = Yo + (MyInfo.Top - Ymax) * SCLy

            tGS.CustomLocation.X = Xleft
            tGS.CustomLocation.Y = Ytop
            ' Pixels per blow count. For example, a width of 70 over a 0 to 30 axis gives about
            ' 2.33 px per unit.
            tGS.ScaleX = MyWidth / (tGS.Xmax - tGS.Xmin)
            DrawXAxis(g, Xleft, Ytop - 40 - AddYtittle, tGS, MyFontTitle, MyFont)
            ' MyWidth is ByRef, so the caller gets 100 back, not the width used for scaling.
            MyWidth = 100

            Dim nT As Integer = DP.GetUpperBound(0)
            Dim tempSPT(nT) As Double, tempY(nT) As Double
            For I As Integer = 0 To nT
                ' Converts Z to a plotting elevation. With ReverseY set, larger Z is drawn lower.
                tempY(I) = Ymax - DP(I).Z
                tempSPT(I) = DP(I).SPT
            Next

            Draw_NewSingleArrayGraph(g, tempSPT, tempY, 1, tGS, DrawResultsSettings(35), tGS.ScaleX, Xleft, Xo, Yo, False, "", 0, Brushes.LightBlue, False, tGS, 2, MyFont)

            Exit Sub
L0:
        End Sub
        ''' <summary>
        ''' Variant for layouts placed at a given pixel column Xpixel. The width comes from the
        ''' first staging wall's X instead of a pile support, and the plot uses settings slot 41.
        ''' Unlike the first overload, MyWidth is returned as the computed width, not reset to 100.
        ''' </summary>
        Public Sub DrawSPTgraph(ByRef g As System.Drawing.Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Drawing.Font, ByRef MyFont As Drawing.Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer, ByRef Xpixel As Integer)
            On Error GoTo L0

            Dim MySPT As Integer = MaxSPT()
            MySPT = Int(MySPT / 10.0#) * 10.0# + 10
            Dim tGS As New GraphSetting
            tGS.Xmax = MySPT
            tGS.Xmin = 0
            tGS.MajorGridX = 10
            tGS.MinorGridX = 5
            tGS.XaxisPen = New Pen(Color.Black)
            tGS.XaxisPen.Width = 1
            tGS.UseAutoScale = False
            tGS.MajorGridPenX = New System.Drawing.Pen(Color.DarkGray)
            tGS.MajorGridPenX.Width = 1
            tGS.MajorGridPenY = New System.Drawing.Pen(Color.LightGray)
            tGS.MajorGridPenY.Width = 1
            tGS.MinorGridPenX = New System.Drawing.Pen(Color.LightGray)
            tGS.MinorGridPenX.Width = 1
            tGS.MinorGridPenY = New System.Drawing.Pen(Color.DarkGray)
            tGS.MinorGridPenY.Width = 1
            tGS.LegendLocate = 3
            tGS.ShowLegend = True
            tGS.TickSizeX = 8
            tGS.TickSizeY = 10
            tGS.UseMajorGridX = True
            tGS.UseMajorGridY = True

            tGS.UseMajorTickX = True
            tGS.UseMajorTickY = True
            tGS.UseMinorGridX = False
            tGS.UseMinorGridY = False
            tGS.UseMinorTickX = True
            tGS.UseMinorTickY = False
            tGS.ReverseY = True
            If MyInfo.UnitSystem = 1 Then tGS.Xtitle = "SPT N/ft" Else tGS.Xtitle = "SPT N/30cm"
            tGS.ScaleY = SCLy
            tGS.UseAutoScale = False

            tGS.ReverseX = False
            tGS.Ymax = MyGS.Ymax
            tGS.Ymin = MyGS.Ymin
            tGS.CustomLocateZeroX = True
            Dim Xleft As Integer = Xpixel
            MyWidth = Math.Max(70, 0.25 * ((DS.Staging(0).MyWall.X - DS.ProjectInfo.Left) * MyGS.ScaleX - 100))
            Dim Ytop As Integer = Yo + (MyInfo.Top - Ymax) * SCLy

            tGS.CustomLocation.X = Xleft
            tGS.CustomLocation.Y = Ytop
            tGS.ScaleX = MyWidth / (tGS.Xmax - tGS.Xmin)
            DrawXAxis(g, Xleft, Ytop - 40 - AddYtittle, tGS, MyFontTitle, MyFont)

            Dim nT As Integer = DP.GetUpperBound(0)
            Dim tempSPT(nT) As Double, tempY(nT) As Double
            For I As Integer = 0 To nT
                tempY(I) = Ymax - DP(I).Z
                tempSPT(I) = DP(I).SPT
            Next

            Draw_NewSingleArrayGraph(g, tempSPT, tempY, 1, tGS, DrawResultsSettings(41), tGS.ScaleX, Xleft, Xo, Yo, False, "", 0, Brushes.LightBlue, False, tGS, 2, MyFont)

            Exit Sub
L0:
        End Sub

        ''' <summary>
        ''' Variant where the caller fixes both the column Xpixel and the width MyWidth. No design
        ''' section is needed, and the axis scale is MyWidth over the 0 to next-ten range.
        ''' </summary>
        Public Sub DrawSPTgraphCustom(ByRef g As System.Drawing.Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Drawing.Font, ByRef MyFont As Drawing.Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef AddYtittle As Integer, ByRef Xpixel As Integer)
            On Error GoTo L0

            Dim MySPT As Integer = MaxSPT()
            MySPT = Int(MySPT / 10.0#) * 10.0# + 10
            Dim tGS As New GraphSetting
            tGS.Xmax = MySPT
            tGS.Xmin = 0
            tGS.MajorGridX = 10
            tGS.MinorGridX = 5
            tGS.XaxisPen = New Pen(Color.Black)
            tGS.XaxisPen.Width = 1
            tGS.UseAutoScale = False
            tGS.MajorGridPenX = New System.Drawing.Pen(Color.DarkGray)
            tGS.MajorGridPenX.Width = 1
            tGS.MajorGridPenY = New System.Drawing.Pen(Color.LightGray)
            tGS.MajorGridPenY.Width = 1
            tGS.MinorGridPenX = New System.Drawing.Pen(Color.LightGray)
            tGS.MinorGridPenX.Width = 1
            tGS.MinorGridPenY = New System.Drawing.Pen(Color.DarkGray)
            tGS.MinorGridPenY.Width = 1
            tGS.LegendLocate = 3
            tGS.ShowLegend = True
            tGS.TickSizeX = 8
            tGS.TickSizeY = 10
            tGS.UseMajorGridX = True
            tGS.UseMajorGridY = True

            tGS.UseMajorTickX = True
            tGS.UseMajorTickY = True
            tGS.UseMinorGridX = False
            tGS.UseMinorGridY = False
            tGS.UseMinorTickX = True
            tGS.UseMinorTickY = False
            tGS.ReverseY = True
            If MyInfo.UnitSystem = 1 Then tGS.Xtitle = "SPT N/ft" Else tGS.Xtitle = "SPT N/30cm"
            tGS.ScaleY = SCLy
            tGS.UseAutoScale = False

            tGS.ReverseX = False
            tGS.Ymax = MyGS.Ymax
            tGS.Ymin = MyGS.Ymin
            tGS.CustomLocateZeroX = True
            Dim Xleft As Integer = Xpixel
            Dim Ytop As Integer = Yo + (MyInfo.Top - Ymax) * SCLy

            tGS.CustomLocation.X = Xleft
            tGS.CustomLocation.Y = Ytop
            tGS.ScaleX = MyWidth / (tGS.Xmax - tGS.Xmin)
            DrawXAxis(g, Xleft, Ytop - 40 - AddYtittle, tGS, MyFontTitle, MyFont)

            Dim nT As Integer = DP.GetUpperBound(0)
            Dim tempSPT(nT) As Double, tempY(nT) As Double
            For I As Integer = 0 To nT
                tempY(I) = Ymax - DP(I).Z
                tempSPT(I) = DP(I).SPT
            Next

            Draw_NewSingleArrayGraph(g, tempSPT, tempY, 1, tGS, DrawResultsSettings(41), tGS.ScaleX, Xleft, Xo, Yo, False, "", 0, Brushes.LightBlue, False, tGS, 2, MyFont)

            Exit Sub
L0:
        End Sub

        ''' <summary>
        ''' Same layout as the first DrawSPTgraph, but plots RQD on a fixed axis with major grid
        ''' every 25. The axis title sits 80 px above the top instead of 40.
        ''' </summary>
        Public Sub DrawRQDgraph(ByRef g As System.Drawing.Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Drawing.Font, ByRef MyFont As Drawing.Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer)
            On Error GoTo L0

            Dim MySPT As Integer = 100
            ' With the start value fixed at 100, this always gives an axis from 0 to 110.
            MySPT = Int(MySPT / 10.0#) * 10.0# + 10
            Dim tGS As New GraphSetting
            tGS.Xmax = MySPT
            tGS.Xmin = 0
            tGS.MajorGridX = 25
            tGS.MinorGridX = 5
            tGS.XaxisPen = New Pen(Color.Black)
            tGS.XaxisPen.Width = 1
            tGS.UseAutoScale = False
            tGS.MajorGridPenX = New System.Drawing.Pen(Color.DarkGray)
            tGS.MajorGridPenX.Width = 1
            tGS.MajorGridPenY = New System.Drawing.Pen(Color.LightGray)
            tGS.MajorGridPenY.Width = 1
            tGS.MinorGridPenX = New System.Drawing.Pen(Color.LightGray)
            tGS.MinorGridPenX.Width = 1
            tGS.MinorGridPenY = New System.Drawing.Pen(Color.DarkGray)
            tGS.MinorGridPenY.Width = 1
            tGS.LegendLocate = 3
            tGS.ShowLegend = True
            tGS.TickSizeX = 8
            tGS.TickSizeY = 10
            tGS.UseMajorGridX = True
            tGS.UseMajorGridY = True

            tGS.UseMajorTickX = True
            tGS.UseMajorTickY = True
            tGS.UseMinorGridX = False
            tGS.UseMinorGridY = False
            tGS.UseMinorTickX = True
            tGS.UseMinorTickY = False
            tGS.ReverseY = True
            tGS.Xtitle = "RQD (%)"
            tGS.ScaleY = SCLy
            tGS.UseAutoScale = False

            tGS.ReverseX = False
            tGS.Ymax = MyGS.Ymax
            tGS.Ymin = MyGS.Ymin
            tGS.CustomLocateZeroX = True
            Dim Xleft As Integer = Xo + ((DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX) + 100
            MyWidth = Math.Max(70, 0.25 * ((DS.PileSupports(0).X - DS.ProjectInfo.Left) * MyGS.ScaleX - 100))
            Dim Ytop As Integer = Yo + (MyInfo.Top - Ymax) * SCLy

            tGS.CustomLocation.X = Xleft
            tGS.CustomLocation.Y = Ytop
            tGS.ScaleX = MyWidth / (tGS.Xmax - tGS.Xmin)
            DrawXAxis(g, Xleft, Ytop - 80 - AddYtittle, tGS, MyFontTitle, MyFont)
            MyWidth = 100

            Dim nT As Integer = DP.GetUpperBound(0)
            Dim tempSPT() As Double, tempY() As Double
            Dim tempTP As Integer
            ' Only points with RQD above zero are plotted. The arrays are grown one slot at a time
            ' from index 1, so slot 0 keeps its default values.
            For I As Integer = 0 To nT
                If DP(I).RQD > 0 Then
                    tempTP += 1
                    ReDim Preserve tempSPT(tempTP), tempY(tempTP)
                    tempY(tempTP) = Ymax - DP(I).Z
                    tempSPT(tempTP) = DP(I).RQD
                End If
            Next

            Draw_NewSingleArrayGraph(g, tempSPT, tempY, 1, tGS, DrawResultsSettings(43), tGS.ScaleX, Xleft, Xo, Yo, False, "", 0, Brushes.LightBlue, False, tGS, 2, MyFont)

            Exit Sub
L0:
        End Sub

        ''' <summary>
        ''' Appends records from a tab-separated text file. The first line gives one record name per
        ''' column after the first. Every later line gives a depth in column 0 and one SPT per
        ''' record column. A "-" cell skips that record at that depth. New records go after the
        ''' existing SPR entries and start with no points. A read or conversion error jumps to L123,
        ''' which closes the file, and records parsed so far are kept.
        ''' </summary>
        Sub ImportFromTabFile(ByRef nFile As Integer, ByRef FName As String, ByRef SPR() As SPT_Record)

            Dim ReadString() As String, TSP, nV As Integer, II As Integer = -1, NT As Integer = -1
            FileClose(nFile)
            On Error GoTo L123
            FileOpen(nFile, FName, OpenMode.Input)
            If SPR IsNot Nothing Then NT = SPR.GetUpperBound(0)
            Do While Not EOF(nFile)
                ReadString = LineInput(nFile).Split(vbTab)
                If II = -1 Then
                    TSP = ReadString.Count - 1
                    ReDim Preserve SPR(TSP + NT)
                    For I = 1 To TSP
                        nV = I + NT
                        SPR(nV) = New SPT_Record
                        SPR(nV).Name = ReadString(I)
                        SPR(nV).nEfficiency = 70
                        SPR(nV).MyDate = Today
                        SPR(nV).DP = Nothing
                    Next
                Else
                    For I = 1 To TSP
                        nV = I + NT
                        If ReadString(I) <> "-" Then
                            Dim PP As Integer = -1
                            If SPR(nV).DP IsNot Nothing Then PP = SPR(nV).DP.GetUpperBound(0)
                            PP += 1
                            ReDim Preserve SPR(nV).DP(PP)
                            SPR(nV).DP(PP).Z = ReadString(0)
                            SPR(nV).DP(PP).SPT = ReadString(I)
                        End If
                    Next
                End If
                II += 1
            Loop
L123:       FileClose(nFile)

        End Sub

        ''' <summary>
        ''' Removes entry iDEL by copying each later record's contents one slot down with CopyTo,
        ''' then shrinking the array. The objects in the earlier slots are reused, not swapped. A
        ''' one-element array becomes Nothing whatever iDEL is.
        ''' </summary>
        Public Sub DeleteRecord(ByRef S() As SPT_Record, ByRef iDEL As Integer)
            If S IsNot Nothing Then
                Dim nUp As Integer = S.GetUpperBound(0)
                If nUp = 0 Then
                    S = Nothing
                    Exit Sub
                End If
                For II As Integer = iDEL To nUp - 1
                    S(II + 1).CopyTo(S(II))
                Next
                ReDim Preserve S(nUp - 1)
            End If

        End Sub

        ''' <summary>
        ''' Returns friction based in SPT, and S3v - given type of calculation from EQ_TYPE
        ''' units in ksi and radians
        ''' </summary>
        Public Function SetFrictionAtElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double,
                                               ByRef tempUserCode As General_SoilCode,
                                               ByRef EQ_TYPE1 As Integer, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, ByRef N60 As Double,
                                               ByRef NsptUsed As Double, ByRef N60_NoDepthCorr As Double, Optional ByRef AnalysisMethodTYP As Integer = 0) As Double
            ' Returns the soil's own FR unless the record has points. Otherwise it reads N at the
            ' depth, raises it to at least 0.1 so the correlations never get zero, reports it
            ' through N60 and NsptUsed, and delegates to SetFrictionAtElevationSPT with this
            ' record's efficiency.
            Dim FR As Double = MySL.FR
            If DP.Count <> 0 Then
                Dim nSPT As Double = GetSPTatDepth(MyDepth1)
                nSPT = Math.Max(nSPT, 0.1)
                N60 = nSPT
                NsptUsed = nSPT
                FR = SetFrictionAtElevationSPT(MyDepth1, MySL, MySVE, tempUserCode, EQ_TYPE1,
                                               IsRad, MyI, MyXL, N60, nSPT, N60_NoDepthCorr, AnalysisMethodTYP, nEfficiency)
            End If

            Return FR
        End Function

        ''' <summary>
        ''' Chooses a friction correlation from EQ_TYPE1 for an SPT value nn1. IsRad selects radians
        ''' or degrees for the result. Soil types 1 and 5 skip the correlations. The others need
        ''' MySVE &gt; 0, and otherwise keep MySL.FR. A mudstone table and the user factor F_Fr are
        ''' applied after the correlation. N60 is set to nn1 and N60_NoDepthCorr to the
        ''' efficiency-adjusted count.
        ''' </summary>
        Public Shared Function SetFrictionAtElevationSPT(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode, ByRef EQ_TYPE1 As Integer, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, ByRef N60 As Double, ByRef nn1 As Double, ByRef N60_NoDepthCorr As Double, ByRef AnalysisMethodTYP As Integer, Optional ByRef nEfficiency As Double = 70) As Double
            Dim FR As Double = MySL.FR

            N60 = nn1

            Dim EQ_TYPE_SET As Integer = EQ_TYPE1
            ' Analysis method 7 on soil type 4 with c = 0 switches the type to 7. No case below
            ' handles 7, so such layers keep MySL.FR before the later adjustments.
            If AnalysisMethodTYP = 7 AndAlso MySL.SoilType = 4 And MySL.c = 0 AndAlso EQ_TYPE_SET > 0 Then
                EQ_TYPE_SET = 7 ' FHWA GEC
            End If

            ' Rescales the count to the 60 efficiency basis. For example, nn1=20 at 70 gives
            ' 20·70/60 = 23.33.
            N60_NoDepthCorr = nn1 * nEfficiency / 60

            ' Soil types 1 and 5 get only the mudstone table in the Else branch, so their friction
            ' is otherwise the soil's own FR.
            If MySL.SoilType <> 1 And MySL.SoilType <> 5 Then
                MyXL.Add_SimpleEqual("N", "SPT", Math.Round(nn1, 3), " at depth " & Math.Round(MyDepth1, 3) & GeneralInfo().UnitL)

                If MySVE > 0 Then
                    'select the method of computation
                    Dim N60_LW As Double, NS_KSF As Double
                    Select Case EQ_TYPE_SET
                        Case Is = 1 ' FHWA

                            ' The 100 base is rescaled by the same unit ratio the bearing Lamda
                            ' uses, except in unit system 2. Case 3 below passes the unscaled 100.
                            Dim FT_ft As Double = 100
                            If MyI.UnitSystem <> 2 Then FT_ft *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S

                            NS_KSF = Soil_EST_N60_LiaoWhitman(nn1, MySVE, nEfficiency, Project3D.GeneralInfo.UnitSystem, FT_ft, MyXL)
                            FR = EstimateFrictionFromSPT(NS_KSF, MySVE, Project3D.GeneralInfo, IsRad)

                        Case Is = 2
                            FR = EstimateFrictionFromSPT_Ftc(nn1, MySVE, Project3D.GeneralInfo, IsRad, MyXL)

                        Case Is = 3 ' kullhawy and chen clays - 2007
                            Dim FT_ft As Double = 100
                            N60_LW = Soil_EST_N60_LiaoWhitman(nn1, MySVE, nEfficiency, Project3D.GeneralInfo.UnitSystem, FT_ft, MyXL)

                            FR = EstimateFrictionFromSPT_KullhawyChen_2007(N60_LW, IsRad, MyXL)

                        Case Is = 4
                            Dim fr1 As Double
                            fr1 = Soil_EST_FR_Sand_Nspt(nn1)
                            'assume this is for clean sand
                            If MySL.SoilType = 2 Then fr1 *= 0.85
                            'change degrees to radians
                            If IsRad Then fr1 *= (Math.PI / 180)

                            FR = fr1

                        Case Is = 5
                            Dim Fr1 As Double = Soil_EST_FR_Sand_Nspt(nn1)
                            'assume this is for clean sand
                            If MySL.SoilType = 2 Then Fr1 *= 0.85
                            'change degrees to radians
                            If IsRad Then Fr1 *= (Math.PI / 180)

                            Dim FT_ft As Double = 100
                            N60_LW = Soil_EST_N60_LiaoWhitman(nn1, MySVE, nEfficiency, Project3D.GeneralInfo.UnitSystem, FT_ft, MyXL)
                            Dim fr2 As Double = EstimateFrictionFromSPT_KullhawyChen_2007(N60_LW, IsRad, MyXL)

                            ' Blends the two estimates from the smaller one toward the larger by
                            ' 40% of their gap. For example, fr1=30 and fr2=34 give 30 + 0.4·4 =
                            ' 31.6.
                            Dim lamda As Double = 0.4
                            FR = Math.Min(fr2, Fr1) + lamda * Math.Abs(fr2 - Fr1)
                        Case Is = 6
                            ' This case uses the efficiency-corrected count with no depth
                            ' correction. Its last argument is Not IsRad, the inverse of how the
                            ' other cases pass the flag.
                            FR = Estimate_IGM_FrictionAngle_FHWA_1999(N60_NoDepthCorr, MySVE, Project3D.GeneralInfo, Not IsRad)
                    End Select

                    ' Layers of types 4 or 5 named or described as mudstone take friction from a
                    ' fixed N to angle table through Find_VALatX, in degrees, converted by RAD
                    ' when radians are wanted. Type 5 never reaches this branch, so here it acts
                    ' on type 4 only.
                    If (MySL.SoilType = 4 Or MySL.SoilType = 5) AndAlso (MySL.Name.ToLower.Contains("mudstone") Or MySL.Description.ToLower.Contains("mudstone")) Then
                        Dim SPT() As Double = {0, 50, 100, 150, 10000}
                        Dim PHIEFF() As Double = {15, 17.5, 22, 25, 25}
                        Dim OPT As Double
                        If Find_VALatX(SPT, PHIEFF, nn1, OPT, 0) Then
                            FR = OPT
                            If IsRad Then FR = RAD(FR)
                        End If
                    End If
                    ' A user factor other than 1 (and above 0) reduces friction on the tangent, FR
                    ' = atan(tan FR / F_Fr), converting to and from radians as needed. For
                    ' example, 30° with F_Fr=1.2 gives atan(0.577/1.2) ≈ 25.7°.
                    If tempUserCode.S(0).F_Fr <> 1 And tempUserCode.S(0).F_Fr > 0 Then
                        Dim ToRad As Double = FR, FRRR As Double = 1
                        If Not IsRad Then ToRad = FR * Math.PI / 180 : FRRR = 180 / Math.PI
                        FR = Math.Atan(Math.Tan(ToRad) / tempUserCode.S(0).F_Fr) * FRRR
                    End If
                End If

            Else
                ' For type 5 mudstone the table lookup runs regardless of MySVE, unlike the
                ' granular branch.
                If MySL.SoilType = 5 AndAlso (MySL.Name.ToLower.Contains("mudstone") Or MySL.Description.ToLower.Contains("mudstone")) Then
                    Dim SPT() As Double = {0, 50, 100, 150, 10000}
                    Dim PHIEFF() As Double = {15, 17.5, 22, 25, 25}
                    Dim OPT As Double
                    If Find_VALatX(SPT, PHIEFF, nn1, OPT, 0) Then
                        FR = OPT
                        If IsRad Then FR = RAD(FR)
                    End If
                End If

            End If


            Return FR
        End Function

        ''' <summary>
        ''' For type 4 or 5 layers named or described as mudstone, derives a strength value from the
        ''' SPT count and writes it into the soil. It sets c, RockQu at twice that, and Bond, and
        ''' returns c through c1. Other layers leave both MySL and c1 unchanged.
        ''' </summary>
        Public Shared Sub SetEffectiveCohesionMudstonesEtc(ByRef MySL As Soil, ByRef nn1 As Integer, ByRef MyI As ProjectInformation, ByRef tempuserCode As General_SoilCode, ByRef c1 As Double)
            Dim C1x As Double = c1

            If (MySL.SoilType = 4 Or MySL.SoilType = 5) AndAlso (MySL.Name.ToLower.Contains("mudstone") Or MySL.Description.ToLower.Contains("mudstone")) Then
                ' 6/3 is floating-point division, so this is 2·N. For example, N=30 gives 60 in
                ' unit system 2, converted for other systems and divided by a user F_C other than
                ' 1.
                C1x = nn1 * 6 / 3
                If MyI.UnitSystem <> 2 Then C1x *= DetermineUnitConvertorCohesion(2, MyI.UnitSystem)
                If tempuserCode.S(0).F_C <> 1 Then C1x *= (1 / tempuserCode.S(0).F_C)

                MySL.c = C1x
                MySL.RockQu = C1x * 2
                MySL.Bond = C1x
                ' In unit system 1 only, the bond is additionally multiplied by 1000/144.
                If MyI.UnitSystem = 1 Then MySL.Bond *= (1000.0 / 144.0)

                c1 = MySL.c
            End If
        End Sub

        ''' <summary>
        ''' gets UNDRAINED STRENGHT IN (US) in UNITS OF DESIGN PROJECT. Returns (SU) in units of KSF.
        ''' </summary>
        ''' <param name="MyDepth1">Depth below ground for analysis</param>
        ''' <param name="MySL">soil layer at depth</param>
        ''' <param name="MySVE">effective overburden soil presure, S3v, bearing on his equation</param>
        ''' <param name="MyXL">Results will be tabulated in MyXL as generated by this function</param>
        ''' <param name="MyI">Project settings for units</param>
        Public Function SetUndrainedStrengthAtElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil,
                                                        ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode,
                                                        ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Only soil type 1 gets a value. Any other type returns 0. The SPT value used is the
            ' nearest-point count at the depth, and the user factor F_Su divides the correlation
            ' when it is not 1, with both values logged.
            Dim nSPT As Double = GetSPTatDepth(MyDepth1)
            Dim SU As Double

            If MySL.SoilType = 1 Then
                MyXL.Add_SimpleEqual("Calculated N", "SPT", Math.Round(nSPT, 3), " at depth " & Math.Round(MyDepth1, 3) & MyI.UnitL)

                'this is based on: 
                'Soil Undrained Shear Strength from Conventional Penetration Tests (National Cooperative Highway Research Program (NCHRP) Report 925

                With MyI
                    SU = Soil_EST_Su_Nspt_KSF(nSPT, .UnitSystem, MyXL)
                End With
                ' For example, a base of 2.0 with F_Su = 1.25 gives 1.6.
                If tempUserCode.S(0).F_Su <> 1 Then
                    Dim xSu As Double = SU
                    SU = SU / tempUserCode.S(0).F_Su
                    MyXL.Add_TwoParameterFractionExtended("S", "u.des", "S", "u.Base", "",
                          "FS", "SU", "", Math.Round(SU, 3), MyI.UnitS, Math.Round(xSu, 3), 0, 0, Math.Round(tempUserCode.S(0).F_Su, 3))
                End If
            End If


            Return SU

        End Function

        ''' <summary>
        ''' gets elasticity of soil in UNITS OF DESIGN PROJECT. Returns (E or Ehso) values in units of KSI.
        ''' </summary>
        ''' <param name="MyDepth1">Depth below ground for analysis</param>
        ''' <param name="MySL">soil layer at depth</param>
        ''' <param name="MySVE">effective overburden soil presure, S3v, bearing on his equation</param>
        ''' <param name="tempUserCode">User code calibration constants, typically 100%</param>
        Public Function SetElasticityAtElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode) As Double
            ' Nearest-point N at the depth, passed to the shared correlation, which selects by
            ' soil type.
            Dim N As Double = GetSPTatDepth(MyDepth1)

            Return SetElasticityAtElevationSPTvalue(N, MySL, MySVE, tempUserCode)

        End Function
        ''' <summary>
        ''' Starts from the soil's own E and replaces it by a correlation chosen by soil type. Unit
        ''' systems come from Project3D.GeneralInfo, not from an argument. Type 5 keeps MySL.E
        ''' unless the layer is mudstone or RockExactType is 3, and types outside 0 to 5 always keep
        ''' it.
        ''' </summary>
        Public Shared Function SetElasticityAtElevationSPTvalue(ByRef nn1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode) As Double
            SetElasticityAtElevationSPTvalue = MySL.E
            Dim Ele1, Ele2 As Double
            Select Case MySL.SoilType
                ' Uses the smaller of the two sand correlations, so the estimate stays on the
                ' lower side.
                Case Is = 0 ' sands
                    Ele1 = Soil_EST_E_RandolphNSPT(nn1, 0.35, Project3D.GeneralInfo.UnitSystem)
                    Ele2 = Soil_EST_E_DApollonia1970(nn1, Project3D.GeneralInfo.UnitSystem)
                    SetElasticityAtElevationSPTvalue = Math.Min(Ele1, Ele2)

                Case Is = 3 ' gravelly sands
                    SetElasticityAtElevationSPTvalue = Soil_EST_E_BowlesSandGravel2(nn1, Project3D.GeneralInfo.UnitSystem)

                Case Is = 2 'SILT

                    SetElasticityAtElevationSPTvalue = Soil_EST_E_BowlesSiltySand(nn1, Project3D.GeneralInfo.UnitSystem)
                    'if soilsil  is between fines, then interpolate
                    If MySL.PercentFines > 0 And MySL.PercentFines < 100 Then
                        Dim ELE_Fines As Double = Soil_EST_E_RandolphNSPT(nn1, 0.35, Project3D.GeneralInfo.UnitSystem)
                        Dim ELE_nofines As Double = Soil_EST_E_DApollonia1970(nn1, Project3D.GeneralInfo.UnitSystem)
                        ' With fines strictly between 0 and 100 percent, the result is weighted
                        ' between the silty-sand value and the Randolph value. For example, 30%
                        ' fines gives 0.3·silty-sand E + 0.7·Randolph E. At 0 or 100 the
                        ' silty-sand value stands alone.
                        SetElasticityAtElevationSPTvalue = SetElasticityAtElevationSPTvalue * (MySL.PercentFines / 100) + ELE_Fines * (1 - MySL.PercentFines / 100)
                    End If

                Case Is = 4 ' sandy gravel
                    SetElasticityAtElevationSPTvalue = Soil_EST_E_BowlesSandGravel1(nn1, Project3D.GeneralInfo.UnitSystem)
                    'added correlation for these layers where mudstone is picked for very stiff sands
                    If MySL.Name.ToLower.Contains("mudstone") Or MySL.Description.ToLower.Contains("mudstone") Then
                        SetElasticityAtElevationSPTvalue = Soil_EST_E_Mudstone(nn1, Project3D.GeneralInfo.UnitSystem)
                    End If
                Case Is = 1 ' clay
                    SetElasticityAtElevationSPTvalue = Soil_EST_E_RandolphNSPT(nn1, 0.4, Project3D.GeneralInfo.UnitSystem)

                Case Is = 5 'mudstone - bedrock
                    ' Type 5 is the only type that also accepts RockExactType 3 as a mudstone
                    ' marker.
                    If MySL.Name.ToLower.Contains("mudstone") Or MySL.RockExactType = 3 Or MySL.Description.ToLower.Contains("mudstone") Then
                        SetElasticityAtElevationSPTvalue = Soil_EST_E_Mudstone(nn1, Project3D.GeneralInfo.UnitSystem)
                    End If

            End Select


        End Function

        ''' <summary>
        ''' Type-only version of the same correlations, without the fines blend or the mudstone
        ''' overrides. Types 5 and unknown types return 0, the function's default value, and MyI is
        ''' not read.
        ''' </summary>
        Public Function SetElasticityFromSPT(ByRef MySoilType As Integer, ByRef Nvalue As Double, ByRef MyI As ProjectInformation) As Double
            Dim nn1 As Double = Nvalue, Ele1, Ele2 As Double
            Select Case MySoilType
                Case Is = 0 ' sands
                    Ele1 = Soil_EST_E_RandolphNSPT(nn1, 0.35, Project3D.GeneralInfo.UnitSystem)
                    Ele2 = Soil_EST_E_DApollonia1970(nn1, Project3D.GeneralInfo.UnitSystem)
                    SetElasticityFromSPT = Math.Min(Ele1, Ele2)

                Case Is = 3 ' gravelly sands
                    SetElasticityFromSPT = Soil_EST_E_BowlesSandGravel2(nn1, Project3D.GeneralInfo.UnitSystem)

                Case Is = 2 'SILT
                    SetElasticityFromSPT = Soil_EST_E_BowlesSiltySand(nn1, Project3D.GeneralInfo.UnitSystem)

                Case Is = 4 ' sandy gravel
                    SetElasticityFromSPT = Soil_EST_E_BowlesSandGravel1(nn1, Project3D.GeneralInfo.UnitSystem)

                Case Is = 1 ' clay
                    SetElasticityFromSPT = Soil_EST_E_RandolphNSPT(nn1, 0.4, Project3D.GeneralInfo.UnitSystem)

                Case Is = 5 'mudstone - bedrock
            End Select

        End Function

        ''' <summary>
        ''' Fills the lateral-analysis input for the layer's type. Types 0, 2, 3 and 4 get kReese
        ''' from the friction angle FR, type 1 gets e50 from Su, and type 5 is left unchanged. FR
        ''' and Su must already be set on MySL.
        ''' </summary>
        Public Sub SetLateralAnalysisParametersAtElevation(ByRef MySL As Soil, ByRef MyU As Integer)

            Select Case MySL.SoilType
                Case Is = 0 'Sand
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case Is = 3 'gravelly sands
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case Is = 2 'sILT
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case Is = 4 'gravel
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case Is = 1 'clay
                    MySL.e50 = Estimate_e50_FromSu(MySL.Su, MyU)
                Case Is = 5 'mudstone
            End Select
        End Sub

        ''' <summary>
        ''' Same shift-and-shrink removal as DeleteRecord. The caller must pass an index within the
        ''' array, and a one-element array becomes Nothing.
        ''' </summary>
        Public Sub RemoveAt(ByRef iDEL As Integer, ByRef T() As SPT_Record)
            Dim II As Integer

            If T IsNot Nothing Then
                Dim MyUp As Integer = T.GetUpperBound(0)
                If MyUp = 0 Then
                    T = Nothing : Exit Sub
                End If
                'its assumed that iDEL is good
                For II = iDEL To MyUp - 1
                    T(II + 1).CopyTo(T(II))
                Next
                ReDim Preserve T(MyUp - 1)
            End If

        End Sub

        ''' <summary>
        ''' estimates OCR ratio based on SPT blow count as per AGS mayne and first 2007 paper
        ''' </summary>
        Public Function SetOCRatElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByVal MySVEinitial As Double,
                                          ByRef N60 As Double, ByRef MySVEcurrent As Double, ByRef MyI As ProjectInformation) As Double
            ' N60 first takes the nearest-point count, is passed to the OCR estimate, then is
            ' replaced by the SPT_N1_60 result, so on return it holds the corrected value, not the
            ' raw one.
            Dim nSPT As Double = GetSPTatDepth(MyDepth1)
            N60 = nSPT
            'condition MySVEinitial to remove silly things in unit changing and something being close to zero if we represent it in metric
            Dim taoTHRES As Double = 7.5 ' in kpa
            ' The stress floor depends on unit system. Above 1, 7.5 is scaled by 0.3048 to 2.286
            ' before multiplying by gd and ConvG.
            If GeneralInfo().UnitSystem > 1 Then
                taoTHRES *= 0.3048
            End If
            Dim TempMySVE As Double = MySVEinitial
            ' MySVEinitial is ByVal, so raising it to the floor stays local. TempMySVE keeps the
            ' unfloored value for the ratio below.
            MySVEinitial = Math.Max(MySVEinitial, MySL.gd * GeneralInfo().ConvG * taoTHRES)

            SetOCRatElevation = Estimate_OCR_FrictionalSoils_Mayne_SPT(N60, MySL, MySVEinitial, MyI)

            N60 = SPT_N1_60(MySL, N60, MySVEinitial, MyI)
            ' When the current stress differs from the initial and both are positive, OCR is
            ' scaled by initial/current. For example, OCR 4 with 100 initial and 200 current gives
            ' 2.
            If MySVEcurrent <> TempMySVE AndAlso MySVEcurrent > 0 And TempMySVE > 0 Then
                SetOCRatElevation *= TempMySVE / MySVEcurrent

            End If
            ' The result is never below 1, whatever the stress ratio gives.
            SetOCRatElevation = Math.Max(SetOCRatElevation, 1)

        End Function
        ''' <summary>
        ''' returns the average SPT detected between two levels. used for pullouts. Wil ignore glitches of -1 or sholter layers - in case of -1 layers then it
        ''' will return -1
        ''' </summary>
        Public Function GetAverageSPTfrom_EL1_To_EL2(ByRef MyB As Boring, ByRef EL1 As Double, ByRef EL2 As Double) As Double
            ' Samples six levels evenly from EL1 to EL2 inclusive. Each level is turned into a
            ' depth below the top of layer 1, and negative counts are dropped. For example,
            ' EL1=100 and EL2=90 sample 100, 98, 96, 94, 92 and 90. The mean of what remains is
            ' returned, or -1 when every sample was negative.
            Dim ELtop As Double = MyB.MyLayers(1).EL, nSPT As Double
            Dim MyNpass As Integer = 5, ELpass As Double
            Dim MyNspt As New List(Of Double)
            Dim MyTotal As Double
            For II As Integer = 0 To MyNpass
                ELpass = EL1 + (EL2 - EL1) * II / MyNpass
                nSPT = GetSPTatDepth(ELtop - ELpass)
                If nSPT >= 0 Then MyNspt.Add(nSPT)
            Next
            If MyNspt.Count = 0 Then
                Return -1
            Else
                For II As Integer = 0 To MyNspt.Count - 1
                    MyTotal += MyNspt(II)
                Next
                MyTotal /= MyNspt.Count
                Return MyTotal
            End If


        End Function

        ''' <summary>
        ''' Finds a record by name, ignoring case. An exact match wins at once. Otherwise, when
        ''' LookForBroadMatch is set, names that start with NameToMatch are candidates: one
        ''' candidate is returned as is, and among several the one with the most points wins, the
        ''' first on ties. Returns -1 when nothing matches or the list is empty.
        ''' </summary>
        Public Shared Function ReturnIndexFromName(ByRef B As List(Of SPT_Record), ByRef NameToMatch As String, Optional LookForBroadMatch As Boolean = True) As Integer
            If B.Count = 0 Then Return -1
            For I = 0 To B.Count - 1
                If B(I).Name.ToLower = NameToMatch.ToLower Then Return I
            Next

            'HERE IF NOTHING THEN LOOK FOR A BROADER MATCH
            If LookForBroadMatch Then
                Dim MyAlternates As New List(Of Integer)
                For I = 0 To B.Count - 1
                    If B(I).Name.ToLower.StartsWith(NameToMatch.ToLower) Then MyAlternates.Add(I)
                Next
                If MyAlternates.Count > 0 Then
                    If MyAlternates.Count = 1 Then Return MyAlternates(0)
                    Dim MyIndex As Double = MyAlternates(0)
                    For I = 1 To MyAlternates.Count - 1
                        ' MyIndex is a Double used as a list index, so each comparison converts it
                        ' back to an integer. Only a strictly larger count replaces the current
                        ' choice.
                        If B(MyAlternates(I)).DP.Count > B(MyIndex).DP.Count Then MyIndex = MyAlternates(I)
                    Next
                    Return MyIndex
                End If
            End If

            Return -1

        End Function
        ''' <summary>
        ''' Flattens the record into nested dictionaries for a JSON serializer. Each point becomes
        ''' its own dictionary in a list under "DP", and an empty list is stored when DP is Nothing.
        ''' Any exception is turned into a one-key dictionary carrying the message instead of being
        ''' thrown.
        ''' </summary>
        Public Function CreateJSONDictionary() As Dictionary(Of String, Object)
            Try
                Dim jsonDic As New Dictionary(Of String, Object)

                ' Basic properties
                jsonDic.Add("Name", Name)
                ' A fixed yyyy-MM-dd format drops the time and keeps the date text independent of
                ' culture, unlike the OADate number used for XML.
                jsonDic.Add("MyDate", MyDate.ToString("yyyy-MM-dd"))
                jsonDic.Add("MyOperator", MyOperator)
                jsonDic.Add("MyCompany", MyCompany)
                jsonDic.Add("WaterEL", WaterEL)
                jsonDic.Add("nEfficiency", nEfficiency)
                jsonDic.Add("TopEL", TopEL)
                jsonDic.Add("IsTexasCone", IsTexasCone)
                jsonDic.Add("HammerType", HammerType)

                ' SPT data points
                Dim dpArray As New List(Of Dictionary(Of String, Object))
                If DP IsNot Nothing Then
                    For Each pt In DP
                        Dim dpDict As New Dictionary(Of String, Object)
                        dpDict.Add("Z", pt.Z)
                        dpDict.Add("SPT", pt.SPT)
                        dpDict.Add("SPT1", pt.SPT1)
                        dpDict.Add("SPT2", pt.SPT2)
                        dpDict.Add("SPT3", pt.SPT3)
                        dpDict.Add("RQD", pt.RQD)
                        dpDict.Add("REC", pt.REC)
                        dpArray.Add(dpDict)
                    Next
                End If
                jsonDic.Add("DP", dpArray)

                Return jsonDic
            Catch ex As Exception
                Return New Dictionary(Of String, Object) From {
                    {"Error", "Error generating JSON dictionary: " & ex.Message}
                }
            End Try
        End Function

        ''' <summary>
        ''' Plasticity index estimate from the SPT count. It is 15 for N of 30 or more and 50 below
        ''' 2, linear in between, so it is continuous at both ends. For example, N=16 gives 15 +
        ''' 35·14/28 = 32.5.
        ''' </summary>
        Public Function PlasticityIndexClaySPT(ByRef nSPT As Double) As Double
            Dim FUT As Double = 15
            If nSPT < 30 And nSPT >= 2 Then
                FUT = 15 + 35 * (30 - nSPT) / 28
            ElseIf nSPT < 2 Then
                FUT = 50
            End If

            Return FUT
        End Function


    End Class

    ''' <summary>
    ''' Aggregates SPT counts by soil so each soil gets a minimum, maximum and average from the
    ''' borings that use it.
    ''' </summary>
    Public Class SPT_AverageProfiler

        ''' <summary>
        ''' For each design section without a CPT index and with a valid SPT index, walks that
        ''' record's points, finds the boring layer at each point's elevation and adds the count to
        ''' that layer's soil. Each record is counted once, through the first section that
        ''' references it, with that section's boring. Soils with at least one count then get
        ''' nSPTmin, nSPTmax and the mean, and soils without counts keep their existing values.
        ''' </summary>
        Public Shared Sub AssignSPTaveragesToSoil(ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil))
            If P3.SPT_Records Is Nothing OrElse P3.SPT_Records.Count = 0 Then Exit Sub

            ' Records already counted are listed here, so two sections sharing a record do not
            ' double its points.
            Dim FullList As New List(Of Integer)

            Dim MaxNsoil As Integer = P3.SPT_Records.Count - 1
            Dim MaxNsoilLayers As Integer = MySoils.Count - 1, BB1, BB2, MaxPOint As Integer


            Dim MaxNsoilLayers1 As Integer = MySoils.Count - 1
            ' Per soil index, X counts samples and Y sums counts, both held in single precision by
            ' PointF. The min/max arrays use -1 as "no sample yet".
            Dim SLvals(MaxNsoilLayers1) As PointF, minVal(MaxNsoilLayers1) As Double, MaxVal(MaxNsoilLayers1) As Double
            ArraySetVal(minVal, -1)
            ArraySetVal(MaxVal, -1)
            For Each DS In P3.DesignSections
                If DS.CPTindex < 0 And DS.SPTindex >= 0 Then
                    If DS.SPTindex <= MaxNsoil AndAlso Not FullList.Contains(DS.SPTindex) Then
                        FullList.Add(DS.SPTindex)

                        BB1 = DS.BoringIndex


                        Dim B As Boring = P3.Borings(DS.BoringIndex)
                        Dim MyBorConcept As ProjectInformation = DS.ProjectInfo
                        BB2 = B.MyLayers.Count - 1
                        Dim ELsoil As Double = B.EL(1)

                        'here we searh for all points and get the averaeg from the sptindex, for each layer
                        Dim MySPT As SPT_Record = P3.SPT_Records(DS.SPTindex)
                        If MySPT.DP IsNot Nothing Then  ' HERE WE FORCE COLLECTION FROM THE SINGLE STRANDS THAT MAY OR MAY NOT HAVE A STRATEGI TPE
                            For II As Integer = 0 To MySPT.DP.GetUpperBound(0)
                                ' Point elevation is the boring's first elevation minus Z. Only
                                ' layers at index 1 or above and counts of 0 or more are
                                ' collected.
                                MaxPOint = B.LayerIndexAtEL(ELsoil - MySPT.DP(II).Z)
                                If MySPT.DP(II).SPT >= 0 And MaxPOint >= 1 Then
                                    ' SPT AVAILABLE
                                    Dim iL As Integer = B.MyLayerIndex(MaxPOint)
                                    SLvals(iL).X += 1
                                    SLvals(iL).Y += MySPT.DP(II).SPT
                                    ' The first sample replaces the -1 sentinel, and later ones
                                    ' tighten the minimum and widen the maximum.
                                    If minVal(iL) < 0 Then
                                        minVal(iL) = MySPT.DP(II).SPT
                                    Else
                                        minVal(iL) = System.Math.Min(minVal(iL), MySPT.DP(II).SPT)
                                    End If
                                    If MaxVal(iL) < 0 Then
                                        MaxVal(iL) = MySPT.DP(II).SPT
                                    Else
                                        MaxVal(iL) = System.Math.Max(MaxVal(iL), MySPT.DP(II).SPT)
                                    End If
                                End If
                            Next
                        End If

                    End If
                End If
            Next
            ' The loop starts at soil index 1, so soil 0 never receives averages. For example,
            ' counts 10, 20 and 30 give min 10, max 30 and mean 20.
            For II As Integer = 1 To MaxNsoilLayers1
                If minVal(II) >= 0 And SLvals(II).X > 0 Then
                    Dim tempVAL As Double = SLvals(II).Y
                    If Not Double.IsNaN(tempVAL) Then
                        MySoils(II).nSPTmin = minVal(II)
                        MySoils(II).nSPTmax = MaxVal(II)
                        MySoils(II).nSPT = tempVAL / SLvals(II).X
                    End If
                End If
            Next

        End Sub

    End Class

    ''' <summary>
    ''' One SPT sample: Z, the SPT count and its three integer components, RQD and REC. As a
    ''' structure it is copied by value, which is why CopyTo and InsertPoint move it field by field
    ''' into array slots.
    ''' </summary>
    Public Structure SPT_Point
        Public Z As Double
        Public SPT As Double
        Public SPT1, SPT2, SPT3 As Integer
        Public RQD As Double
        Public REC As Double
    End Structure


End Module
