' Keeps torque installation factor profiles as parallel DIAM and FACTOR arrays indexed by point,
' writes them and arrays of them to XML and reads them back, copies them, inserts points, removes
' profiles from an array, and looks up a factor for a diameter. Lookups clamp below the first
' diameter, return -1 or the last factor above the final diameter depending on AcceptBeyondLimits,
' and otherwise hand the search to Find_VALatX. HelicalPlateConfiguration holds a named list of
' Helical_Plate objects tagged with a unit system number. It saves and loads them, converting
' plates whose stored unit differs from the caller's, and copies plates between itself and a
' Helical_Anchor.
Imports MathNet.Numerics.LinearAlgebra.Single
Imports DevExpress.Data.UnboundExpressionEditor
Imports DevExpress.XtraReports.UI.XRTableOfContents
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml

Partial Module MOD_Helical
    Partial Public Class TorqueFactorProfile

        'AcceptBeyondLimits = TRUE means that if a diameter is bigger
        'than the biggest diameter in the profile,
        'then the last installation factor of the profile is adopted.

        'Write program variables to XML
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            Dim i As Integer
            x.WriteStartElement("TorqueInstallationProfile")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)

            ' Points holds the upper bound, not the count: three points write 2, and no points
            ' write -1 with no PointData element, which ReadFromXML turns back into Nothing
            ' arrays.
            Dim N As Integer
            N = -1
            If DIAM IsNot Nothing Then N = DIAM.GetUpperBound(0)
            x.WriteElementString("Points", N)

            If N >= 0 Then
                x.WriteStartElement("PointData")
                x.WriteAttributeString("ID", N)
                ' Each TorquePoint carries its index as ID so ReadFromXML can put it back in the
                ' same slot; FACTOR is read with the same indexes as DIAM, so both arrays must
                ' have the same length.
                For i = 0 To N
                    x.WriteStartElement("TorquePoint")
                    x.WriteAttributeString("ID", i)
                    x.WriteElementString("DIAM", DIAM(i))
                    x.WriteElementString("FACTOR", FACTOR(i))
                    x.WriteEndElement()
                Next
                x.WriteEndElement()
            End If

            x.WriteEndElement()
        End Sub

        'Read program variables from XML
        Public Sub ReadFromXML(ByRef XL As XmlNode)
            Dim L2 As XmlNode
            Dim L3 As XmlNode
            Dim i As Integer
            Dim N As Integer
            ' Children are handled in document order, and Points must come before PointData
            ' because it sizes the arrays that the point loop fills.
            For Each L2 In XL.ChildNodes
                Select Case L2.LocalName
                    Case Is = "Name"
                        Name = L2.InnerText
                    Case Is = "Points"
                        ' InnerText is converted implicitly to Integer, so a non-numeric value
                        ' throws.
                        N = L2.InnerText
                        If N >= 0 Then
                            ReDim DIAM(N)
                            ReDim FACTOR(N)
                        Else
                            DIAM = Nothing
                            FACTOR = Nothing
                        End If
                    Case Is = "PointData"
                        For Each L3 In L2
                            ' The slot comes from the ID attribute, not from the element's
                            ' position, so points may appear in any order.
                            i = L3.Attributes("ID").InnerText
                            Select Case L3.LocalName
                                Case Is = "TorquePoint"
                                    For Each xLL As XmlNode In L3.ChildNodes
                                        Select Case xLL.LocalName
                                            Case Is = "DIAM"
                                                DIAM(i) = xLL.InnerText
                                            Case Is = "FACTOR"
                                                FACTOR(i) = xLL.InnerText
                                        End Select
                                    Next
                            End Select
                        Next
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes under an element named by GENNAME, with Number as the upper bound (-1 when H is
        ''' Nothing), then each profile with its array index as ID; it uses no state of the instance
        ''' it is called on.
        ''' </summary>
        Public Sub WriteInstallationFactorsToXML(ByRef X As XmlWriter, ByVal H() As TorqueFactorProfile, ByRef GENNAME As String)
            Dim N As Integer
            X.WriteStartElement(GENNAME)
            X.WriteAttributeString("ID", GENNAME)
            N = -1
            If H IsNot Nothing Then
                N = H.GetUpperBound(0)
                X.WriteElementString("Number", N)
                For i As Integer = 0 To N
                    H(i).WriteToXML(X, i)
                Next
            Else
                X.WriteElementString("Number", N)
            End If
            X.WriteEndElement()
        End Sub

        Public Sub ReadInstallationFactorsFromXML(ByRef xL As XmlNode, ByRef H() As TorqueFactorProfile)
            ' H is reset first, so when no Number element is present H stays Nothing, and Number
            ' must precede the profiles.
            H = Nothing
            Dim N As Integer
            Dim I As Integer

            For Each L2 As XmlNode In xL.ChildNodes
                Select Case L2.LocalName
                    Case Is = "Number"
                        N = L2.InnerText
                        ' Allocates N+1 empty slots; slots with no matching profile stay Nothing.
                        ReDim H(N)
                    Case Is = "TorqueInstallationProfile"
                        I = L2.Attributes("ID").InnerText
                        H(I) = New TorqueFactorProfile
                        H(I).ReadFromXML(L2)
                End Select
            Next
        End Sub

        '
        ' Copy the variables of "this" to a new variable
        '
        Public Sub CopyTo(ByRef T2 As TorqueFactorProfile)
            Dim N2 As Integer
            Dim i As Integer

            ' T2 is replaced by a new object through ByRef, and element values are copied one by
            ' one, so the copy never shares arrays with this profile.
            T2 = New TorqueFactorProfile
            T2.Name = Name
            T2.AcceptBeyondLimits = AcceptBeyondLimits

            ' With no DIAM the copy keeps only the name and flag.
            If DIAM Is Nothing Then Exit Sub
            N2 = DIAM.GetUpperBound(0)
            ReDim T2.DIAM(N2)
            ReDim T2.FACTOR(N2)
            For i = 0 To N2
                T2.DIAM(i) = DIAM(i)
                T2.FACTOR(i) = FACTOR(i)
            Next
        End Sub

        '
        'Insert a point to the profile
        '
        Public Sub InsertPoint(ByRef iIns As Integer, ByRef VALinsP As Double, ByRef VALinsY As Double)
            Dim i As Integer
            Try
                Dim N As Integer
                ' Inserting at iIns=1 into {0.2,0.3,0.4} raises the upper bound to 3, shifts slots
                ' 3←2 and 2←1, then writes slot 1, giving {0.2,new,0.3,0.4}; a negative iIns
                ' changes nothing.
                N = DIAM.GetUpperBound(0)
                If iIns >= 0 Then
                    N = N + 1
                    ReDim Preserve DIAM(N), FACTOR(N)
                    For i = N To iIns + 1 Step -1
                        DIAM(i) = DIAM(i - 1)
                        FACTOR(i) = FACTOR(i - 1)
                    Next
                    DIAM(iIns) = VALinsP
                    FACTOR(iIns) = VALinsY
                End If
            Catch ex As Exception

            End Try
        End Sub
        '
        'Remove a profile from the array of profiles
        '
        Public Sub RemoveAt(ByRef iDEL As Integer, ByRef T() As TorqueFactorProfile)
            ' A Nothing array is left as it is.
            If T Is Nothing Then Exit Sub

            Dim N As Integer
            N = T.GetUpperBound(0)
            ' Removing the only profile leaves T as Nothing rather than an empty array.
            If N = 0 Then
                T = Nothing
            Else
                ' For iDEL=1 of four profiles (N=3), profiles 2 and 3 move down to 1 and 2, then
                ' the last slot is dropped; CopyTo gives each slot a fresh object, so no two slots
                ' end up sharing one.
                For i As Integer = iDEL To N - 1
                    T(i + 1).CopyTo(T(i))
                Next
                ReDim Preserve T(N - 1)
            End If

        End Sub

        '
        'Returns the Torque installation factor for a given diameter.
        'Applied in the case of helicals only.
        '
        Public Function ReturnTorqueInstallationFactor(ByRef MyD As Double) As Double

            '
            'Returns the installation factor for MyD in m
            '
            ReturnTorqueInstallationFactor = -1 'in such a case that there is an invalid value for the installation factor, -1 is returned.

            ' DIAM(0) is taken as the lower end and DIAM(N) as the upper end of the profile, so
            ' the diameters are expected in ascending order and DIAM must hold at least one point.
            Dim N As Integer = DIAM.GetUpperBound(0)
            Dim FinalD As Double = DIAM(N)
            If MyD > FinalD Then
                ' Without AcceptBeyondLimits, a diameter past the last point returns -1.
                If Not AcceptBeyondLimits Then Exit Function
                'If beyond the limits of the profile then adopt the final value of the profile
                ReturnTorqueInstallationFactor = FACTOR(N)
            End If

            ' With diameters {0.2,0.3,0.4} and factors {10,9,8}, MyD=0.15 returns 10; values
            ' inside the range get their result from Find_VALatX through the ByRef return
            ' variable.
            If MyD <= DIAM(0) Then
                ReturnTorqueInstallationFactor = FACTOR(0)
            Else
                'Find the given diameter in the profile DIAM() values
                Find_VALatX(DIAM, FACTOR, MyD, ReturnTorqueInstallationFactor, 0)
            End If


        End Function

    End Class

    ''' <summary>
    ''' A named set of helical plates, with MyU recording which unit system their values are in.
    ''' </summary>
    Public Class HelicalPlateConfiguration
        Public Name As String
        Public PL As List(Of Helical_Plate)
        Public MyU As Integer
        Public Sub New(ByRef MyU1 As Integer)
            PL = New List(Of Helical_Plate)
            Name = "Not defined"
            MyU = MyU1
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            Dim i As Integer
            w.WriteStartElement("HelicalPileConfiguration")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' The stored unit number is what ReadFromXML compares against the caller's unit to
            ' decide on conversion.
            w.WriteElementString("UnitSystem", MyU)
            If PL.Count > 0 Then
                For i = 0 To PL.Count - 1
                    ' Each plate is written with its list index as ID.
                    PL(i).WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Sub ReadFromXML(ByRef XL As XmlNode, ByRef MyUnits As Integer)
            Dim L2 As XmlNode
            Dim HL As Helical_Plate
            ' Clearing first makes a read replace the plates; UnitSystem must come before the
            ' HelicalPlate elements, since each plate is checked against whatever MyU holds when
            ' it is read.
            PL.Clear()
            For Each L2 In XL.ChildNodes
                Select Case L2.LocalName
                    Case Is = "Name"
                        Name = L2.InnerText
                    Case Is = "UnitSystem"
                        MyU = L2.InnerText
                    Case Is = "HelicalPlate"
                        HL = New Helical_Plate
                        HL.ReadFromXML(L2)
                        If MyU <> MyUnits Then
                            ' Unit numbers are one-based while UnitConvert is indexed from zero,
                            ' hence the -1 on both sides; plates are converted with rounding on.
                            Dim Utemp As UnitConversion = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(MyUnits - 1))
                            HL.ModifyUnits(Utemp, True)
                        End If
                        PL.Add(HL)
                End Select
            Next
        End Sub

        Public Sub ModifyUnits(ByRef Utemp As UnitConversion, DoRound As Boolean, ByRef MyUnits As Integer)
            ' MyU is set to the target unit, and each plate is converted with the given convertor,
            ' which should match MyUnits.
            MyU = MyUnits
            If PL.Count > 0 Then
                For i As Integer = 0 To PL.Count - 1
                    PL(i).ModifyUnits(Utemp, DoRound)
                Next
            End If
        End Sub

        'Pass the helical plates of the configuration to a pile
        Public Sub PassConfigurationToPile(ByRef H As Helical_Anchor)
            Dim i As Integer
            If PL.Count > 0 Then
                ' The pile's plates are discarded and rebuilt from copies, so the pile and
                ' configuration share no plate objects; an empty configuration leaves the pile
                ' untouched.
                H.MyPlates = Nothing
                Dim N As Integer = PL.Count - 1
                ReDim Preserve H.MyPlates(N)
                H.UseDifferentPlates = True
                For i = 0 To N
                    PL(i).CopyTo(H.MyPlates(i))
                Next
            End If
        End Sub

        ' Pass the Pile section plates to the configuration
        Public Sub PassPileSectionPlatesToConfig(ByRef H As Helical_Anchor, Optional GenName As Boolean = True)
            Dim i As Integer
            PL.Clear()
            ' Name is cleared even when the pile has no plates, so such a configuration ends with
            ' an empty name.
            Name = ""
            If H.MyPlates.Count > 0 Then
                For i = 0 To H.MyPlates.Count - 1
                    Dim P As New Helical_Plate
                    H.MyPlates(i).CopyTo(P)
                    PL.Add(P)
                Next

                'Generate Name for configuration
                If GenName Then
                    For i = 0 To PL.Count - 1
                        ' If RoundDX is 2, plate diameters 0.3 and 0.254 give the name
                        ' "S0.3S0.25".
                        Name = Name & "S" & Math.Round(PL(i).Dh, Project3D.GeneralInfo.RoundDX)
                    Next
                End If

            End If
        End Sub

        '----------------------------
        ' Copy to another variable
        '----------------------------
        Public Sub CopyTo(ByRef H2 As HelicalPlateConfiguration)
            ' H2 must already exist with its PL list; the list is cleared and refilled with copies
            ' of each plate.
            H2.Name = Name
            H2.MyU = MyU
            H2.PL.Clear()
            If PL.Count > 0 Then
                For i As Integer = 0 To PL.Count - 1
                    Dim P As New Helical_Plate
                    PL(i).CopyTo(P)
                    H2.PL.Add(P)
                Next
            End If
        End Sub


    End Class

    ''' <summary>
    ''' Records one non-helical plate of a pile's MyPlates array, its distance to the previous
    ''' section and whether its flexibility values were altered.
    ''' </summary>
    Public Structure NHsectionInfo
        Dim NonHelicalINdexes As Integer 'Zero based index. >0 means the index of non helix plate based on the H.MyPlates array(Having the base as a section).  For H.Myplates()(NonHelicalINdexes) we have a non helical plate!
        Dim Li As Double                 'The distance from that non helical plate to the previous section.
        Dim IsTampered As Boolean        'Flag that denotes if the flexibility values of the specific section have been tampered for  the bearing capacity analysis. 
        Dim PreviousSection As Integer   'The index of the previous section plate.
    End Structure

    Public Structure Pipe_Properties
        Dim Dp As Double
        Dim Tp As Double
        Dim A As Double
        Dim I As Double
        Dim Sxx As Double
        Dim Zxx As Double
        Dim Sxy As Double
        Dim r As Double
        Dim J As Double
    End Structure

End Module
