' Holds the input and result data of a steel connection check, with the routines that reset, copy,
' convert and save that data. SteelConnection keeps the inputs and owns its Welds list, its
' stiffener plates and a BasePlateData. SetDefault fills it with twelve welds numbered by side
' index 1 to 12 and one plate, and the weld helpers find welds by that side index.
' SteelConnectionResults owns WeldResults, SteelStiffenerStageResuls, StiffenerEquationResult and
' BasePlateStageResults records and passes ModifyUnits, XML writing and XML reading down to them.
' Every ModifyUnits multiplies fields in place by UnitConversion factors, so each conversion must
' be applied exactly once. The XML readers match child element names to the names the writers use,
' and leave any field with no element unchanged, apart from the lists they clear first.
Option Explicit On
Imports DeepEx
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports ZedGraph
Imports System.Drawing.Drawing2D
''' <summary>
''' Nested classes in a module can be named without the module prefix, so the rest of the program
''' refers to these types directly.
''' </summary>
Module MOD_SteelConnectionData
    'THIS MODULE CONTAINS ALLTHE CLASSES AND ROUTINES FOR THE STEEL DATA CONTAINER
    Public Class SteelConnection
        Public NAME As String
        Public TAG As String

        'Stiffener data
        Public StiffenerPlates As New List(Of SteelStiffener)
        Public UseDiagonalStiffeners As Boolean
        Public UseMomentAngles As Boolean
        Public DiagStiffener As New SteelStiffener

        'Geometry extra dimension for multiple beams at bottom of tower
        Public UseStiffeners As Boolean
        ''' <summary>
        ''' Beam and Strut have no initializer, so they stay Nothing until other code assigns them.
        ''' Neither SetDefault nor ModifyUnits touches them.
        ''' </summary>
        Public Beam As SteelBeam 'BOTTOM (main beam)
        Public UseMultipleBeams As Boolean
        ''' <summary>
        ''' nBeams starts at 1 and ClearBetweenBeams at 0.5. SetDefault resets neither of them, and
        ''' of the two only ClearBetweenBeams is rescaled by ModifyUnits (by U.D).
        ''' </summary>
        Public nBeams As Integer = 1
        Public ClearBetweenBeams As Double = 0.5
        'ONLY ONE STRUT (at angle theta in direction xx)
        Public Strut As SteelBeam 'TOP STRUT

        ''' <summary>
        ''' Holds one of the four StrutAlignment_ constants below, 0 to 3, and SetDefault picks
        ''' StrutAlignment_WebsAligned. Nothing in this class checks that the value is in that
        ''' range.
        ''' </summary>
        Public StrutAlignment As Integer
        Public Const StrutAlignment_WebsBase As Integer = 0
        Public Const StrutAlignment_WebsAligned As Integer = 1
        Public Const StrutAlignment_WebsNormal As Integer = 2
        Public Const StrutAlignment_FlangesNormal As Integer = 3

        Public Nplates As Integer = 2
        Public FlangeRestrained As Boolean
        Public Lunbraced As Double 'Unsupported length of beam
        Public Vy As Double
        Public Mbeam As Double
        Public PaBeam As Double

        Public UseStrutAngleAA As Boolean
        Public UseStrutAngleBB As Boolean
        ''' <summary>
        ''' SetDefault sets both angles to 0 with their Use flags off. Unlike XstrutLocation,
        ''' ModifyUnits leaves the angles as they are.
        ''' </summary>
        Public StrutAngleAA As Double
        Public StrutAngleBB As Double

        ''' <summary>
        ''' The StrutLocation_ constants start at 1, so the initial value 0 of a new instance
        ''' matches none of them until SetDefault assigns StrutLocation_AwayFromEnd.
        ''' </summary>
        Public StrutLocationOption As Integer
        Public Const StrutLocation_NearEnd As Integer = 1
        Public Const StrutLocation_AwayFromEnd As Integer = 2
        Public Const StrutLocation_Custom As Integer = 3
        ''' <summary>
        ''' SetDefault sets 12. ModifyUnits scales this by U.L, the only field in this class that
        ''' takes the L factor rather than D, F or M.
        ''' </summary>
        Public XstrutLocation As Double 'used only of custom option comes in play

        ''' <summary>
        ''' Welds_E70XX is 0, so a new instance already holds E70XX before SetDefault assigns it.
        ''' </summary>
        Public WeldDesignation As Integer
        Public Const Welds_E70XX As Integer = 0
        Public Const Welds_E80XX As Integer = 1
        Public tWelds As Double
        Public WeldsAreUsed As Boolean
        Public WeldType As String
        ''' <summary>
        ''' The value 1 equals Weld.LengthMode_USER, the same value SetDefault gives every weld's
        ''' LengthMode. A Weld created on its own starts at LengthMode_FULL (0) instead.
        ''' </summary>
        Public WeldLengthMode As Integer = 1 ' user length

        Public BasePlateExists As Boolean
        ''' <summary>
        ''' SetDefault sets this to 1. No named constants for its values are declared in this class.
        ''' </summary>
        Public BearingMode As Integer
        Public UseDoubleWebAngles As Boolean
        ''' <summary>
        ''' Created with the connection and never replaced here. SetDefault and ModifyUnits work on
        ''' this same object.
        ''' </summary>
        Public BasePlate As New BasePlateData


        Public IgnoreWeb As Boolean
        ''' <summary>
        ''' Set both here and in SetDefault to 5/3 written as a decimal. ModifyUnits does not scale
        ''' it.
        ''' </summary>
        Public ASDPbfMult As Double = 1.6666666666666667
        Public ConsiderPanelDeformation As Boolean

        'Stiffeners will be designed ?
        Public StiffenerDesignMode As Integer = StiffenerDesignMode_DoNotDesign
        ''' <summary>
        ''' The field initializer above already uses DoNotDesign (1). Constants are resolved at
        ''' compile time, so it may appear before this declaration.
        ''' </summary>
        Public Const StiffenerDesignMode_DoNotDesign As Integer = 1
        Public Const StiffenerDesignMode_Auto As Integer = 2
        Public Const StiffenerDesignMode_UserDefined As Integer = 3


        ''' <summary>
        ''' Welds are looked up by Weld.SideIndex, not by list position, through ReturnMatchingWeld.
        ''' After SetDefault, list position i holds side i + 1.
        ''' </summary>
        Public Welds As New List(Of Weld) 'whole set of welds included per side
        'web angles
        Public WebAnglesDesignMode As Integer
        ''' <summary>
        ''' No member of this class reads or writes the web-angle, bolt, weld-size and web-angle
        ''' result fields from here down. SetDefault leaves them at their type defaults and
        ''' ModifyUnits does not scale them.
        ''' </summary>
        Public WebAnglesWtoBeam As Double
        Public WebAnglesWtoStrut As Double
        Public WebAnglesLtoBeam As Double
        Public WebAnglesLtoStrut As Double
        Public WebAnglesT As Double
        Public WebAnglesSetBack As Double
        Public WebAnglesFy As Double 'yield of angle section
        Public WebAnglesFu As Double 'ultimate stress of angle section

        'bolts to beam
        Public UseWebAnglesBeamBolts As Boolean
        Public WebAnglesBeamBoltsN As Integer 'total number of bolts for the given location
        Public WebAnglesBeamBoltType As Integer
        Public WebAnglesBeamBoltD As Double 'bolt diameter
        Public WebAnglesBeamBoltS As Double 'spacing
        Public WebAnglesBeamBoltsG As Double 'gage
        Public WebAnglesBeamBoltsStress As Double
        Public WebAnglesBeamBoltsStressV As Double
        Public WebAnglesBeamBoltsStressT As Double

        Public WebAnglesBeamBoltsStressAll As Double
        Public WebAnglesBeamBoltsStressVall As Double
        Public WebAnglesBeamBoltsStressTall As Double

        'bolts to strut
        Public UseWebAnglesStrutBolts As Boolean
        Public WebAnglesStrutBoltsN As Integer 'total number of bolts for the given location
        Public WebAnglesStrutBoltType As Integer
        Public WebAnglesStrutBoltD As Double
        Public WebAnglesStrutBoltS As Double
        Public WebAnglesStrutBoltOffSet As Double
        Public WebAnglesStrutBoltsStress As Double
        Public WebAnglesStrutBoltsStressV As Double
        Public WebAnglesStrutBoltsStressT As Double


        Public WebAnglesStrutBoltsStressAll As Double
        Public WebAnglesStrutBoltsStressVall As Double
        Public WebAnglesStrutBoltsStressTall As Double

        'welds to beam
        Public UseWebAnglesBeamWelds As Boolean
        Public UseWebAnglesStrutWelds As Boolean
        Public WebAnglesBeamWeldsT As Double
        Public WebAnglesUseStrutWelds As Double
        Public WebAnglesStrutWeldsT As Double

        'results
        Public WebAnglesWeldsToBeamOK As Boolean
        Public WebAnglesWeldsToStrutOk As Boolean
        Public WebAnglesBoltsToBeamOk As Boolean
        Public WebAnglesBoltsToStrutOk As Boolean
        Public WebAnglesTtoBeamOK As Boolean
        Public WebAnglesTtoStrutOK As Boolean
        Public WebAnglesStrutTwOK As Boolean
        Public WebAnglesMecc As Double 'Eccentricity of the reaction with the webs
        Public WebAnglesRequiredTtoStrut As Double
        Public WebAnglesRequiredTtoBeam As Double

        Public WebAnglesRequiredTbeam As Double
        Public WebAnglesRequiredTstrut As Double

        Public WebAnglesStrutWeldStress As Double
        Public WebAnglesStrutWeldStressV As Double
        Public WebAnglesStrutWeldStressT As Double
        Public WebAnglesStrutWeldStressAll As Double
        Public WebAnglesStrutWeldStressVall As Double
        Public WebAnglesStrutWeldStressTall As Double

        Public WebAnglesBeamWeldStress As Double
        Public WebAnglesBeamWeldStressV As Double
        Public WebAnglesBeamWeldStressT As Double
        Public WebAnglesBeamWeldStressAll As Double
        Public WebAnglesBeamWeldStressVall As Double
        Public WebAnglesBeamWeldStressTall As Double

        'TEMP
        Public Function Stiffener() As SteelStiffener
            ' Returns the first plate object itself, so changes made through it change
            ' StiffenerPlates(0). On an instance made with New the list is empty until SetDefault
            ' adds a plate, and Item(0) then throws ArgumentOutOfRangeException.
            Return StiffenerPlates.Item(0)
        End Function
        ''' <summary>
        ''' Sets the Use flag of the weld whose SideIndex is iW. When no weld has that index, the
        ''' call does nothing and reports nothing. Both arguments are ByRef but neither is assigned,
        ''' so the caller's variables are not changed.
        ''' </summary>
        Public Sub SetUseWelds(ByRef iW As Integer, ByRef Use As Boolean)
            Dim A As Weld = ReturnMatchingWeld(iW)
            If A IsNot Nothing Then A.Use = Use
        End Sub
        ''' <summary>
        ''' Returns False both when no weld has the side index and when the matching weld is
        ''' switched off, so the result cannot tell the two cases apart. After SetDefault, iW = 4
        ''' gives True and iW = 13 gives False.
        ''' </summary>
        Public Function UseWelds(ByRef iW As Integer) As Boolean
            Dim A As Weld = ReturnMatchingWeld(iW)
            If A Is Nothing Then
                Return False
            Else
                Return A.Use
            End If
        End Function
        ''' <summary>
        ''' Returns 1 when a weld with this side index exists and is switched on, and 0 when none
        ''' does or it is switched off.
        ''' </summary>
        Public Function UseWeldsInteger(ByRef iW As Integer) As Integer
            Return If(UseWelds(iW), 1, 0)
        End Function
        ''' <summary>
        ''' Searches the list in order, so with duplicate SideIndex values the first match wins. An
        ''' empty list or no match returns Nothing. After SetDefault, iW = 4 returns Welds(3).
        ''' </summary>
        Public Function ReturnMatchingWeld(ByRef iW As Integer) As Weld
            For Each W As Weld In Me.Welds
                If W.SideIndex = iW Then Return W
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Leaves both lists empty and every other field at its declared default. SetDefault must
        ''' run to create the twelve welds and the single stiffener plate that Stiffener(), UseWelds
        ''' and the rest rely on.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Resets the inputs to a fixed starting design. Both lists are cleared before they are
        ''' refilled, so calling this again yields the same twelve welds and one plate rather than
        ''' adding more. Fields it does not name, such as Beam, Strut, the loads and the web-angle
        ''' data, keep whatever they held.
        ''' </summary>
        Public Sub SetDefault()
            StrutAlignment = StrutAlignment_WebsAligned
            UseStrutAngleAA = False
            UseStrutAngleBB = False
            StrutAngleAA = 0
            StrutAngleBB = 0
            StrutLocationOption = StrutLocation_AwayFromEnd
            XstrutLocation = 12
            WeldDesignation = Welds_E70XX
            ' 3/8 evaluates to 0.375. Like the other sizes set here, it is a plain number in the
            ' units in use before any ModifyUnits call.
            tWelds = 3 / 8
            'setup new welds
            Welds.Clear()
            ' i runs from 0 to 11, giving SideIndex values 1 to 12. These are the same numbers as
            ' the Weld.Location_ constants from Right_Out_Flange to Top_of_Right_Flange, so no
            ' weld gets 0 (Location_AllArround).
            For i As Integer = 0 To 11
                Dim W As New Weld
                W.SideIndex = i + 1
                W.t = 3 / 8
                W.Use = False
                W.L = 1
                ' 1 equals Weld.LengthMode_USER, which matches the WeldLengthMode set on the
                ' connection just below.
                W.LengthMode = 1
                Welds.Add(W)
            Next
            WeldLengthMode = 1
            ' These calls must come after the loop, because SetUseWelds only finds welds that are
            ' already in the list. They switch on sides 1, 4 and 7, which by the Location_ numbers
            ' are Right_Out_Flange, Bottom_of_Web and Left_Out_Flange.
            SetUseWelds(1, True)
            SetUseWelds(4, True)
            SetUseWelds(7, True)
            WeldType = "Fillet"
            ' The list is cleared and then given exactly one plate, so Stiffener(), which reads
            ' item 0, works after this call.
            StiffenerPlates.Clear()

            Dim ST As New SteelStiffener
            StiffenerDesignMode = StiffenerDesignMode_DoNotDesign
            Nplates = 2
            ST.Width = 6
            ST.Height = 6
            ST.T = 1
            ST.Weld = 3 / 8
            StiffenerPlates.Add(ST)

            UseStiffeners = False
            IgnoreWeb = True
            ConsiderPanelDeformation = False

            BearingMode = 1
            ASDPbfMult = 1.6666666666666667

            ' The existing BasePlate object is kept and only some of its fields are overwritten.
            ' BoltType, WeldSize, the bolt offsets, Bolt8TSpace and the OK flags keep their
            ' previous values.
            BasePlateExists = False
            BasePlate.W = 24
            BasePlate.B = 24
            BasePlate.T = 3 / 6
            BasePlate.BoltD = 3 / 4
            BasePlate.Fy = 36
            BasePlate.Fu = 58
            BasePlate.Weld = 3 / 8
            BasePlate.DesignMode = BasePlateData.DesignMode_Investigation
            BasePlate.Connection = BasePlateData.ConnectionType_Welded


        End Sub
        ''' <summary>
        ''' Converts by multiplying in place, so every call applies the factors again. Calling it
        ''' twice with the same U scales the values twice. The owned plates, welds and base plate
        ''' receive DoRound, but the fields scaled directly in this method are never rounded.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            For Each P In StiffenerPlates
                P.ModifyUnits(U, DoRound)
            Next

            For Each W In Welds
                W.ModifyUnits(U, DoRound)
            Next

            ' XstrutLocation takes U.L, while ClearBetweenBeams and tWelds take U.D, so the two
            ' factors may differ. Vy and PaBeam take U.F, and Mbeam takes U.M.
            XstrutLocation *= U.L
            Vy *= U.F
            PaBeam *= U.F
            Mbeam *= U.M
            ClearBetweenBeams *= U.D
            tWelds *= U.D
            BasePlate.ModifyUnits(U, DoRound)
        End Sub

    End Class


    Public Class Weld
        ''' <summary>
        ''' Type is a Visual Basic keyword, so the field name is bracketed. It holds WeldType_Fillet
        ''' (0) or WeldType_FULL_PEN (1), and a new Weld starts at Fillet.
        ''' </summary>
        Public [Type] As Integer
        Public Const WeldType_Fillet As Integer = 0
        Public Const WeldType_FULL_PEN As Integer = 1
        Public Use As Boolean
        Public SideIndex As Integer
        Public Path As New List(Of Node3D) 'at the moments only the stiffener web
        ''' <summary>
        ''' A Weld made with New starts at LengthMode_FULL (0). SetDefault and ReadFromXML are what
        ''' change it.
        ''' </summary>
        Public LengthMode As Integer = LengthMode_FULL
        Public Const LengthMode_FULL As Integer = 0
        Public Const LengthMode_USER As Integer = 1
        Public L As Double
        Public t As Double
        'for the stiffener web welds
        Public Const Location_AllArround As Integer = 0
        ''' <summary>
        ''' The numbers 1 to 12 are the SideIndex values that SetDefault gives the twelve welds.
        ''' LocationDescription turns each of these numbers, and 0, into display text.
        ''' </summary>
        Public Const Location_Right_Out_Flange As Integer = 1
        Public Const Location_Bottom_Right_Flange As Integer = 2
        Public Const Location_Inside_Bottom_of_Right_Flange As Integer = 3
        Public Const Location_Bottom_of_Web As Integer = 4
        Public Const Location_Inside_Bottom_of_Left_Flange As Integer = 5
        Public Const Location_Bottom_of_Left_Flange As Integer = 6
        Public Const Location_Left_Out_Flange As Integer = 7
        Public Const Location_Top_of_Left_Flange As Integer = 8
        Public Const Location_Inside_Top_of_Left_Flange As Integer = 9
        Public Const Location_Top_of_Web As Integer = 10
        Public Const Location_Inside_Top_of_Right_Flange As Integer = 11
        Public Const Location_Top_of_Right_Flange As Integer = 12
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Makes a deep copy: the scalar fields are copied and each Path node is cloned. Moving a
        ''' node in the copy therefore leaves the original weld's path unchanged.
        ''' </summary>
        Public Function Clone() As Weld
            Dim W As New Weld
            W.Type = [Type]
            W.Use = Use
            W.SideIndex = SideIndex
            W.LengthMode = LengthMode
            W.L = L
            W.t = t
            For Each P In Path
                W.Path.Add(P.Clone)
            Next
            Return W
        End Function
        ''' <summary>
        ''' Builds a new list in the same order with every weld cloned. The input list is only read,
        ''' despite ByRef, and an empty list gives an empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef WL As List(Of Weld)) As List(Of Weld)
            Dim nl As New List(Of Weld)
            For Each W In WL
                nl.Add(W.Clone)
            Next
            Return nl
        End Function
        ''' <summary>
        ''' Scales L and t by U.D. When DoRound is set, L is rounded to rD decimals and t to rD + 2.
        ''' For example, with D = 25.4 and rD = 1, L = 1 becomes 25.4 and t = 3/8 becomes 9.525,
        ''' which is kept at three decimals.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, DoRound As Boolean)
            L *= u.D
            t *= u.D
            If DoRound Then
                L = Math.Round(L, u.rD)
                t = Math.Round(t, u.rD + 2)
            End If
            ' The path nodes go through the shared Node3D helper with the same factors and the
            ' same rounding flag.
            Node3D.ModifyUnitsList(Path, u, DoRound)
        End Sub

        ''' <summary>
        ''' Writes one GENNAME element that wraps one Weld element per item, in list order. ReadList
        ''' expects the child nodes of this wrapper.
        ''' </summary>
        Public Shared Sub WriteList(ByRef w As Xml.XmlWriter, ByRef wl As List(Of Weld), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            Dim I As Integer
            For Each Item In wl
                I += 1
                Item.WriteToXML(w, I)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Empties WL first, then adds a new Weld for each child element named Weld, in document
        ''' order. Children with any other name are skipped.
        ''' </summary>
        Public Shared Sub ReadList(ByRef w As System.Xml.XmlNodeList, ByRef WL As List(Of Weld))
            WL.Clear()
            For Each xn As Xml.XmlNode In w
                Select Case xn.LocalName
                    Case "Weld"
                        Dim NewWeld As New Weld
                        NewWeld.ReadFromXML(xn.ChildNodes)
                        WL.Add(NewWeld)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Values become element text through Visual Basic's implicit conversion, which ReadFromXML
        ''' reverses. Each element name here must match a Case label there, for example PATH written
        ''' in capitals.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("Weld")
            w.WriteElementString("Type", [Type])
            w.WriteElementString("Use", Use)
            w.WriteElementString("SideIndex", SideIndex)
            WriteNode3DListToXML(w, Path, "PATH", "ALL")
            w.WriteElementString("LengthMode", LengthMode)
            w.WriteElementString("L", L)
            w.WriteElementString("t", t)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Path is emptied first, so reading into an existing weld does not append to its old
        ''' nodes. Any other field with no matching element keeps its current value.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As System.Xml.XmlNodeList)
            Path.Clear()
            For Each xn As Xml.XmlNode In xl
                Select Case xn.LocalName
                    Case "Type"
                        ' Each assignment from InnerText relies on implicit conversion. Text that
                        ' does not convert to the field's type raises InvalidCastException.
                        [Type] = xn.InnerText
                    Case "Use"
                        Use = xn.InnerText
                    Case "SideIndex"
                        SideIndex = xn.InnerText
                    Case "PATH"
                        ReadNode3DListFromXML(xn, Path)
                    Case "LengthMode"
                        LengthMode = xn.InnerText
                    Case "L"
                        L = xn.InnerText
                    Case "t"
                        t = xn.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Maps 0 to 12, the Location_ numbers, to display text. Any other value, such as 13 or -1,
        ''' falls through the Select and returns Nothing.
        ''' </summary>
        Public Shared Function LocationDescription(ByRef TYP As Integer) As String
            Select Case TYP
                Case 0
                    Return "All arround"
                Case 1
                    Return "Right out flange"
                Case 2
                    Return "Bottom right flange"
                Case 3
                    Return "Inside bottom of right flange"
                Case 4
                    Return "Bottom of web"
                Case 5
                    Return "Inside bottom of left flaneg"
                Case 6
                    Return "Bottom of left flange"
                Case 7
                    Return "Left out flange"
                Case 8
                    Return "Top of left flange"
                Case 9
                    Return "Inside top of left flange"
                Case 10
                    Return "Top of web"
                Case 11
                    Return "Inside top of right flange"
                Case 12
                    Return "Top of right flange"
            End Select
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' SteelConnectionResults holds two of these records, WeldStrength and WeldStrengthStrut. Each
    ''' is written under its own element name, so its readxml can be given the right children.
    ''' </summary>
    Public Class WeldResults
        'weld results
        Public fyWelds As Double
        Public fyWeldsL As Double
        Public faWelds As Double
        Public faWeldsL As Double
        Public Sub New()
        End Sub
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ' For example, with fc = 6.895 and D = 25.4, fyWelds = 10 becomes 68.95 and fyWeldsL =
            ' 10 becomes 1751.33. DoRound is accepted but no rounding is done here.
            fyWelds *= U.fc
            ' Per-length values are a stress times a length, so they scale by fc * D, not by
            ' fc alone.
            fyWeldsL *= U.fc * U.D
            faWelds *= U.fc
            faWeldsL *= U.fc * U.D
        End Sub
        ''' <summary>
        ''' The ID goes out as an attribute. readxml receives only the child elements, so the
        ''' attribute and the wrapper's name matter only to the caller that picks the element.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "WeldResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("fyWelds", fyWelds)
            w.WriteElementString("fyWeldsL", fyWeldsL)
            w.WriteElementString("faWelds", faWelds)
            w.WriteElementString("faWeldsL", faWeldsL)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the children of a WeldResults element. Unknown names are ignored, and a field with
        ''' no element keeps its previous value.
        ''' </summary>
        Public Sub readxml(ByRef wn As Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "fyWelds"
                        fyWelds = xn.InnerText
                    Case "fyWeldsL"
                        fyWeldsL = xn.InnerText
                    Case "faWelds"
                        faWelds = xn.InnerText
                    Case "faWeldsL"
                        faWeldsL = xn.InnerText
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Holds the results of one connection check. It owns the weld, stiffener and base-plate result
    ''' objects, creates them with the instance, and forwards unit conversion and XML reading and
    ''' writing to each.
    ''' </summary>
    Public Class SteelConnectionResults
        'results
        Public F_Normal As Double
        Public Vx As Double 'shear in xx
        Public Vy As Double 'shear in yy
        Public Myy As Double 'flexure yy
        Public P_axial As Double
        Public FS_LOADS As Double 'Factor of safety sued for loads
        Public WeldStrength As New WeldResults
        Public WeldStrengthStrut As New WeldResults 'for the cases where strut has different weld requirements

        Public Ixwelds As Double
        Public Iywelds As Double
        Public Sxwelds As Double
        Public Sywelds As Double
        Public WeldsLength As Double
        Public WeldsStressRatio As Double
        Public WeldsStress As Double
        Public WeldsStressMax As Double
        Public WeldsOK As Boolean
        Public TweldsMin As Double
        Public Twelds As Double
        Public LweldFlange As Double
        Public LweldWeb As Double
        Public StrutCz As Double
        Public StrutCx As Double
        Public StrutIefZ As Double
        Public StrutIefX As Double
        Public StrutAef As Double


        ''' <summary>
        ''' The constructor puts one empty entry here, so StiffenerRes() has an item 0 on a new
        ''' object. readxml replaces that entry only when the file contains RES elements.
        ''' </summary>
        Public RES As New List(Of SteelStiffenerStageResuls)
        Public STIFFEQ As New List(Of StiffenerEquationResult)
        ''' <summary>
        ''' The constructor argument only sets Equation, so this summary starts with equation number
        ''' 0.
        ''' </summary>
        Public StiffSummary As New StiffenerEquationResult(0)
        Public StiffStageSummary As New SteelStiffenerStageResuls
        Public TextWarnings As New List(Of String)
        Public Nbear As Double
        Public fasd As Double
        Public Pbf As Double
        Public PbfTension As Double
        ''' <summary>
        ''' Visual Basic array bounds are upper indices, so Pflange holds 5 values (indices 0 to 4)
        ''' and Pweb holds 3 (0 to 2). ModifyUnits passes both arrays with U.F to Array_Multiply.
        ''' </summary>
        Public Pflange(4) As Double
        Public Pweb(2) As Double
        Public UseStiffeners As Boolean

        Public HasBasePlateResults As Boolean
        Public BasePlateRes As New BasePlateStageResults

        Public Stub_WeldResistanceProvided As Double
        Public Stub_WeldResistanceStressCheck As Double
        Public Stub_AxialShearStrength As Double
        Public Stub_AxialShearStrengthCheck As Double
        Public Stub_AxialMemberStrength As Double
        Public Stub_AxialMemberStressCheck As Double
        Public Sub New()
            RES.Add(New SteelStiffenerStageResuls)
        End Sub
        ''' <summary>
        ''' Returns RES(0) itself, not a copy. This works on a new object because New adds that
        ''' entry, but it throws if RES has been emptied.
        ''' </summary>
        Public Function StiffenerRes() As SteelStiffenerStageResuls
            Return RES.Item(0)
        End Function
        ''' <summary>
        ''' Scales in place, so call it once per conversion. Each field takes the factor for its
        ''' kind of value (D, I, Sx, A, fc or F), and the owned result objects convert themselves
        ''' with the same U and DoRound.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Ixwelds *= U.I
            Iywelds *= U.I
            Sxwelds *= U.Sx
            Sywelds *= U.Sx
            WeldsLength *= U.D
            WeldsStress *= U.fc
            WeldsStressMax *= U.fc
            TweldsMin *= U.D
            Twelds *= U.D
            LweldFlange *= U.D
            LweldWeb *= U.D
            StrutCz *= U.D
            StrutCx *= U.D
            StrutIefZ *= U.I
            StrutIefX *= U.I
            StrutAef *= U.A
            Nbear *= U.D

            For Each S In STIFFEQ
                S.ModifyUnits(U, DoRound)
            Next
            StiffSummary.ModifyUnits(U, DoRound)
            StiffStageSummary.modifyunits(U, DoRound)

            WeldStrength.ModifyUnits(U, DoRound)
            WeldStrengthStrut.ModifyUnits(U, DoRound)
            Pbf *= U.F
            PbfTension *= U.F
            Array_Multiply(Pflange, U.F)
            Array_Multiply(Pweb, U.F)

            BasePlateRes.ModifyUnits(U, DoRound)

            F_Normal *= U.F
            Vx *= U.F
            Vy *= U.F
            P_axial *= U.F

            Stub_WeldResistanceProvided *= U.F
            Stub_AxialShearStrength *= U.F
        End Sub
        ''' <summary>
        ''' The nested element names written here (WeldStrength, RES, STIFFEQ, StiffSummary,
        ''' StiffStageSummary, BasePlateRes and the rest) are exactly the Case labels in readxml.
        ''' Renaming one on only one side means that data is skipped on load.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SteelConnectionResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("F_Normal", F_Normal)
            w.WriteElementString("Vx", Vx)
            w.WriteElementString("Vy", Vy)
            w.WriteElementString("Myy", Myy)
            w.WriteElementString("P_axial", P_axial)
            w.WriteElementString("FS_LOADS", FS_LOADS)

            If WeldStrength IsNot Nothing Then WeldStrength.WriteToXML(w, "data", "WeldStrength")
            If WeldStrengthStrut IsNot Nothing Then WeldStrengthStrut.WriteToXML(w, "data", "WeldStrengthStrut")

            w.WriteElementString("Ixwelds", Ixwelds)
            w.WriteElementString("Iywelds", Iywelds)
            w.WriteElementString("Sxwelds", Sxwelds)
            w.WriteElementString("Sywelds", Sywelds)
            w.WriteElementString("WeldsLength", WeldsLength)
            w.WriteElementString("WeldsStressRatio", WeldsStressRatio)
            w.WriteElementString("WeldsStress", WeldsStress)
            w.WriteElementString("WeldsStressMax", WeldsStressMax)
            w.WriteElementString("WeldsOK", WeldsOK)
            w.WriteElementString("TweldsMin", TweldsMin)
            w.WriteElementString("Twelds", Twelds)
            w.WriteElementString("LweldFlange", LweldFlange)
            w.WriteElementString("LweldWeb", LweldWeb)
            w.WriteElementString("StrutCz", StrutCz)
            w.WriteElementString("StrutCx", StrutCx)
            w.WriteElementString("StrutIefZ", StrutIefZ)
            w.WriteElementString("StrutIefX", StrutIefX)
            w.WriteElementString("StrutAef", StrutAef)
            If RES IsNot Nothing Then
                ' i starts at -1 and is incremented before use, so the IDs run 0, 1, 2 and so on.
                ' Every entry is written under the element name RES, which is the name readxml
                ' collects.
                Dim i As Integer = -1
                For Each R In RES
                    i += 1
                    R.WriteToXML(w, i, "RES")
                Next
            End If
            If STIFFEQ IsNot Nothing Then
                Dim i As Integer = -1
                For Each R In STIFFEQ
                    i += 1
                    R.WriteXML(w, i, "STIFFEQ")
                Next
            End If
            ' Each owned object is written only when it is not Nothing. The constructor creates
            ' all of them, so one is skipped only if other code has set that field to Nothing.
            If StiffSummary IsNot Nothing Then StiffSummary.WriteXML(w, "Summary", "StiffSummary")
            If StiffStageSummary IsNot Nothing Then StiffStageSummary.WriteToXML(w, "StageSummary", "StiffStageSummary")
            WriteStringListToXML(w, "TextWarnings", TextWarnings, "List")
            w.WriteElementString("Nbear", Nbear)
            w.WriteElementString("fasd", fasd)
            w.WriteElementString("Pbf", Pbf)
            w.WriteElementString("PbfTension", PbfTension)
            WriteDoubleArrayToXM(w, "Pflange", Pflange, "List")
            WriteDoubleArrayToXM(w, "Pweb", Pweb, "List")
            w.WriteElementString("UseStiffeners", UseStiffeners)
            w.WriteElementString("HasBasePlateResults", HasBasePlateResults)

            w.WriteElementString("Stub_WeldResistanceProvided", Stub_WeldResistanceProvided)
            w.WriteElementString("Stub_WeldResistanceStressCheck", Stub_WeldResistanceStressCheck)
            w.WriteElementString("Stub_AxialShearStrength", Stub_AxialShearStrength)
            w.WriteElementString("Stub_AxialShearStrengthCheck", Stub_AxialShearStrengthCheck)
            w.WriteElementString("Stub_AxialMemberStrength", Stub_AxialMemberStrength)
            w.WriteElementString("Stub_AxialMemberStressCheck", Stub_AxialMemberStressCheck)

            If BasePlateRes IsNot Nothing Then BasePlateRes.WriteToXML(w, "PlateRes", "BasePlateRes")
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' RES entries from the file replace what RES held, and STIFFEQ entries are added to what
        ''' STIFFEQ already holds, in file order. Every
        ''' other element overwrites one field, and any field with no element keeps its value.
        ''' </summary>
        Public Sub readxml(ByRef wn As Xml.XmlNodeList)
            ' Records whether a RES element has been seen, so RES is cleared once, at the first
            ' RES element, and later RES elements append. A file with two RES elements drops the
            ' default entry from New and leaves exactly those two. With no RES elements, the
            ' default entry stays.
            Dim ResRead As Boolean = False
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "F_Normal"
                        F_Normal = xn.InnerText
                    Case "Vx"
                        Vx = xn.InnerText
                    Case "Vy"
                        Vy = xn.InnerText
                    Case "Myy"
                        Myy = xn.InnerText
                    Case "P_axial"
                        P_axial = xn.InnerText
                    Case "FS_LOADS"
                        FS_LOADS = xn.InnerText


                    Case "WeldStrength"
                        WeldStrength.readxml(xn.ChildNodes)
                    Case "WeldStrengthStrut"
                        WeldStrengthStrut.readxml(xn.ChildNodes)
                    Case "Ixwelds"
                        Ixwelds = xn.InnerText
                    Case "Iywelds"
                        Iywelds = xn.InnerText
                    Case "Sxwelds"
                        Sxwelds = xn.InnerText
                    Case "Sywelds"
                        Sywelds = xn.InnerText
                    Case "WeldsLength"
                        WeldsLength = xn.InnerText
                    Case "WeldsStressRatio"
                        WeldsStressRatio = xn.InnerText
                    Case "WeldsStress"
                        WeldsStress = xn.InnerText
                    Case "WeldsStressMax"
                        WeldsStressMax = xn.InnerText
                    Case "WeldsOK"
                        WeldsOK = xn.InnerText
                    Case "TweldsMin"
                        TweldsMin = xn.InnerText
                    Case "Twelds"
                        Twelds = xn.InnerText
                    Case "LweldFlange"
                        LweldFlange = xn.InnerText
                    Case "LweldWeb"
                        LweldWeb = xn.InnerText
                    Case "StrutCz"
                        StrutCz = xn.InnerText
                    Case "StrutCx"
                        StrutCx = xn.InnerText
                    Case "StrutIefZ"
                        StrutIefZ = xn.InnerText
                    Case "StrutIefX"
                        StrutIefX = xn.InnerText
                    Case "StrutAef"
                        StrutAef = xn.InnerText
                    Case "RES"
                        Dim S As New SteelStiffenerStageResuls
                        S.readxml(xn.ChildNodes)
                        If Not ResRead Then RES.Clear()
                        ResRead = True
                        RES.Add(S)
                    ' Unlike RES, STIFFEQ is never cleared here, so reading into an object that
                    ' already holds equations appends the file's entries after them. The 0 passed
                    ' to New is overwritten when the element has an Equation child.
                    Case "STIFFEQ"
                        Dim S As New StiffenerEquationResult(0)
                        S.ReadXML(xn.ChildNodes)
                        STIFFEQ.Add(S)
                    Case "StiffSummary"
                        ' StiffSummary, StiffStageSummary, WeldStrength, WeldStrengthStrut and
                        ' BasePlateRes are read into the objects already held, so any of their
                        ' fields missing from the file keeps its prior value.
                        StiffSummary.ReadXML(xn.ChildNodes)
                    Case "StiffStageSummary"
                        StiffStageSummary.readxml(xn.ChildNodes)
                    Case "TextWarnings"
                        ReadStringListFromXML(xn, TextWarnings)
                    Case "Nbear"
                        Nbear = xn.InnerText
                    Case "fasd"
                        fasd = xn.InnerText
                    Case "Pbf"
                        Pbf = xn.InnerText
                    Case "PbfTension"
                        PbfTension = xn.InnerText
                    Case "Pflange"
                        ' The array fields are filled through the shared helper. The declared
                        ' sizes stay 5 for Pflange and 3 for Pweb unless the helper changes them.
                        ReadDoubleArrayFromXML(xn, Pflange)
                    Case "Pweb"
                        ReadDoubleArrayFromXML(xn, Pweb)
                    Case "UseStiffeners"
                        UseStiffeners = xn.InnerText
                    Case "HasBasePlateResults"
                        HasBasePlateResults = xn.InnerText
                    Case "Stub_WeldResistanceProvided"
                        Stub_WeldResistanceProvided = xn.InnerText
                    Case "Stub_WeldResistanceStressCheck"
                        Stub_WeldResistanceStressCheck = xn.InnerText
                    Case "Stub_AxialShearStrength"
                        Stub_AxialShearStrength = xn.InnerText
                    Case "Stub_AxialShearStrengthCheck"
                        Stub_AxialShearStrengthCheck = xn.InnerText
                    Case "Stub_AxialMemberStrength"
                        Stub_AxialMemberStrength = xn.InnerText
                    Case "Stub_AxialMemberStressCheck"
                        Stub_AxialMemberStressCheck = xn.InnerText
                    Case "BasePlateRes"
                        BasePlateRes.ReadXML(xn.ChildNodes)

                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' A stiffener plate with its size, two end nodes N1 and N2, and an outline Path that SetPath
    ''' builds from them. N1, N2 and the path nodes are owned objects, so Clone copies each of them.
    ''' </summary>
    Public Class SteelStiffener
        Public Name As String
        Public Width As Double
        Public Height As Double
        Public T As Double
        Public Weld As Double
        Public Ast As Double
        Public N1 As New Node3D
        Public N2 As New Node3D
        Public THETA As Double
        ''' <summary>
        ''' LocationTop is 0, so a new stiffener counts as top until this is set.
        ''' </summary>
        Public LocationType As Integer
        Public Const LocationTop As Integer = 0
        Public Const LocationBot As Integer = 1
        Public Path As New List(Of Node3D)
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Returns a new list in the same order with every plate cloned. The input is only read,
        ''' despite ByRef.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SteelStiffener)) As List(Of SteelStiffener)
            Dim nl As New List(Of SteelStiffener)
            For Each S In L
                nl.Add(S.Clone)
            Next
            Return nl
        End Function
        ''' <summary>
        ''' Makes a deep copy: N1, N2 and every Path node are cloned, so editing the copy's geometry
        ''' does not move the original.
        ''' </summary>
        Public Function Clone() As SteelStiffener
            Dim S As New SteelStiffener
            S.Name = Name
            S.Width = Width
            S.Height = Height
            S.T = T
            S.Weld = Weld
            S.Ast = Ast
            S.N1 = N1.Clone
            S.N2 = N2.Clone
            S.THETA = THETA
            S.LocationType = LocationType
            For Each P In Path
                S.Path.Add(P.Clone)
            Next
            Return S
        End Function
        ''' <summary>
        ''' Unlike Weld.ModifyUnits, the plate's own values are never rounded here, and the nodes
        ''' are converted with rounding off whatever DoRound says.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            Width *= U.D
            Height *= U.D
            T *= U.D
            Weld *= U.D
            Ast *= U.A
            N1.ModifyUnits(U, False)
            N2.ModifyUnits(U, False)
            For Each p In Path
                p.ModifyUnits(U, False)
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds Path as four corners: a rectangle whose length is FT and whose width is T,
        ''' centred on a line through N1 parallel to X. The list is then passed, with N1's X and Y
        ''' and the angle from FindAnglefromX, to Rotate_CoordinatesMult. Call it again after N1, N2
        ''' or T change, because Path is not updated otherwise.
        ''' </summary>
        Public Sub SetPath(ByRef MyI As ProjectInformation)

            Path.Clear()
            Dim FT As Double = Node_DistancePlan(N1, N2)
            ' N1 is cloned so that the offset and the later coordinate change act on the copy, not
            ' on N1 itself.
            Dim stempn As Node3D = N1.Clone
            ' Take N1 = (0, 0, 0), N2 = (10, 0, 0), T = 1 and ConvDX = 1, and suppose
            ' Node_DistancePlan returns 10. The corners are then (0, 0.5), (10, 0.5), (10, -0.5)
            ' and (0, -0.5), all at N1's Z.
            stempn.Y += T * 1 / 2 * MyI.ConvDX
            Dim T1 As New Node3D
            T1.X = stempn.X + FT
            T1.Y = stempn.Y
            T1.Z = stempn.Z
            Dim T2 As New Node3D
            T2.X = T1.X
            T2.Y = T1.Y - T * MyI.ConvDX
            T2.Z = T1.Z
            Dim T3 As New Node3D
            T3.X = stempn.X
            T3.Y = T2.Y
            T3.Z = T2.Z
            Path.Add(stempn)
            Path.Add(T1)
            Path.Add(T2)
            Path.Add(T3)
            ' This local variable shadows the THETA field, which SetPath leaves as it was.
            Dim THETA As Double = FindAnglefromX(N1, N2)
            Rotate_CoordinatesMult(Path, N1.X, N1.Y, THETA)
        End Sub
        ''' <summary>
        ''' Writes one GENNAME element with an ID attribute, wrapping one SteelStiffener element per
        ''' plate in list order.
        ''' </summary>
        Public Shared Sub WriteList(ByRef w As Xml.XmlWriter, ByRef L As List(Of SteelStiffener), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim I As Integer
            For Each S In L
                I += 1
                S.WriteToXML(w, I)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Empties L first, then adds one plate for each child named SteelStiffener, in document
        ''' order. Children with any other name are ignored.
        ''' </summary>
        Public Shared Sub ReadList(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of SteelStiffener))
            L.Clear()
            For Each xn As Xml.XmlNode In wl
                Select Case xn.LocalName
                    Case "SteelStiffener"
                        Dim S As New SteelStiffener
                        S.ReadXML(xn.ChildNodes)
                        L.Add(S)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The element names written here, including N1, N2 and Path, must match the Case labels in
        ''' ReadXML for the plate to load back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SteelStiffener")
            w.WriteElementString("Name", Name)
            w.WriteElementString("Width", Width)
            w.WriteElementString("Height", Height)
            w.WriteElementString("T", T)
            w.WriteElementString("Weld", Weld)
            w.WriteElementString("Ast", Ast)
            WriteNode3DToXML(w, N1, "N1", "PT1")
            WriteNode3DToXML(w, N2, "N2", "PT2")

            w.WriteElementString("THETA", THETA)
            w.WriteElementString("LocationType", LocationType)
            WriteNode3DListToXML(w, Path, "Path", "Points")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fills fields from matching children only. A field with no child keeps its current value,
        ''' and unknown names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In wl
                Select Case xn.LocalName
                    Case "Name"
                        Name = xn.InnerText
                    Case "Width"
                        Width = xn.InnerText
                    Case "Height"
                        Height = xn.InnerText
                    Case "T"
                        T = xn.InnerText
                    Case "Weld"
                        Weld = xn.InnerText
                    Case "Ast"
                        Ast = xn.InnerText
                    Case "N1"
                        ReadNode3DFromXML(xn, N1)
                    Case "N2"
                        ReadNode3DFromXML(xn, N2)
                    Case "THETA"
                        THETA = xn.InnerText
                    Case "LocationType"
                        LocationType = xn.InnerText
                    Case "Path"
                        ReadNode3DListFromXML(xn, Path)
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Outcome of one stiffener check. SteelConnectionResults keeps a list of these in RES and one
    ''' more as StiffStageSummary.
    ''' </summary>
    Public Class SteelStiffenerStageResuls
        Public Name As String
        Public OK As Boolean
        Public WeldsOK As Boolean
        Public Wmin As Double
        Public Wmax As Double
        Public Hmin As Double
        Public Hmax As Double
        Public Hstiff As Double
        Public Tstiff As Double
        Public Twelds As Double
        Public Tmin As Double
        Public WeldCapacity As Double
        Public WeldCapacityMin As Double
        Public ForceTprovided As Double
        Public ForceCprovided As Double
        Public AstMin As Double
        Public AstProvided As Double
        Public StiffenerStress As Double
        Public StiffenerStressMax As Double
        Public StressCheckPlates As Double
        Public StressCheck As Double
        Public StressCheckWelds As Double
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Rounding happens only after every field has been scaled, so each rounded value is
        ''' already in the new units. Lengths round to U.rD decimals, forces to U.rF, areas to U.rA
        ''' and stresses to U.rfc.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            Wmin *= U.D
            Wmax *= U.D
            Hmin *= U.D
            Hmax *= U.D
            Tmin *= U.D
            WeldCapacity *= U.F
            WeldCapacityMin *= U.F
            AstMin *= U.A
            AstProvided *= U.A
            StiffenerStress *= U.fc
            StiffenerStressMax *= U.fc
            Hstiff *= U.D
            Tstiff *= U.D
            Twelds *= U.D
            If DoRound Then
                Wmin = Math.Round(Wmin, U.rD)
                Wmax = Math.Round(Wmax, U.rD)
                Hmin = Math.Round(Hmin, U.rD)
                Hmax = Math.Round(Hmax, U.rD)
                Tmin = Math.Round(Tmin, U.rD)
                Hstiff = Math.Round(Hstiff, U.rD)
                Tstiff = Math.Round(Tstiff, U.rD)
                Twelds = Math.Round(Twelds, U.rD)

                WeldCapacity = Math.Round(WeldCapacity, U.rF)
                WeldCapacityMin = Math.Round(WeldCapacityMin, U.rF)

                AstMin = Math.Round(AstMin, U.rA)
                AstProvided = Math.Round(AstProvided, U.rA)

                StiffenerStress = Math.Round(StiffenerStress, U.rfc)
                StiffenerStressMax = Math.Round(StiffenerStressMax, U.rfc)
            End If
        End Sub
        ''' <summary>
        ''' GENNAME defaults to SteelStiffenerStageResults. SteelConnectionResults passes RES or
        ''' StiffStageSummary instead, and those are the names its reader matches.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SteelStiffenerStageResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("OK", OK)
            w.WriteElementString("WeldsOK", WeldsOK)
            w.WriteElementString("Wmin", Wmin)
            w.WriteElementString("Wmax", Wmax)
            w.WriteElementString("Hmin", Hmin)
            w.WriteElementString("Hmax", Hmax)
            w.WriteElementString("Hstiff", Hstiff)
            w.WriteElementString("Tstiff", Tstiff)
            w.WriteElementString("Twelds", Twelds)
            w.WriteElementString("Tmin", Tmin)
            w.WriteElementString("WeldCapacity", WeldCapacity)
            w.WriteElementString("WeldCapacityMin", WeldCapacityMin)
            w.WriteElementString("ForceTprovided", ForceTprovided)
            w.WriteElementString("ForceCprovided", ForceCprovided)
            w.WriteElementString("AstMin", AstMin)
            w.WriteElementString("AstProvided", AstProvided)
            w.WriteElementString("StiffenerStress", StiffenerStress)
            w.WriteElementString("StiffenerStressMax", StiffenerStressMax)
            w.WriteElementString("StressCheckPlates", StressCheckPlates)
            w.WriteElementString("StressCheck", StressCheck)
            w.WriteElementString("StressCheckWelds", StressCheckWelds)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the children of one stage element. Unknown names are ignored, and missing ones
        ''' leave fields unchanged.
        ''' </summary>
        Public Sub readxml(ByRef wn As Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "Name"
                        Name = xn.InnerText
                    Case "OK"
                        OK = xn.InnerText
                    Case "WeldsOK"
                        WeldsOK = xn.InnerText
                    Case "Wmin"
                        Wmin = xn.InnerText
                    Case "Wmax"
                        Wmax = xn.InnerText
                    Case "Hmin"
                        Hmin = xn.InnerText
                    Case "Hmax"
                        Hmax = xn.InnerText
                    Case "Hstiff"
                        Hstiff = xn.InnerText
                    Case "Tstiff"
                        Tstiff = xn.InnerText
                    Case "Twelds"
                        Twelds = xn.InnerText
                    Case "Tmin"
                        Tmin = xn.InnerText
                    Case "WeldCapacity"
                        WeldCapacity = xn.InnerText
                    Case "WeldCapacityMin"
                        WeldCapacityMin = xn.InnerText
                    Case "ForceTprovided"
                        ForceTprovided = xn.InnerText
                    Case "ForceCprovided"
                        ForceCprovided = xn.InnerText
                    Case "AstMin"
                        AstMin = xn.InnerText
                    Case "AstProvided"
                        AstProvided = xn.InnerText
                    Case "StiffenerStress"
                        StiffenerStress = xn.InnerText
                    Case "StiffenerStressMax"
                        StiffenerStressMax = xn.InnerText
                    Case "StressCheckPlates"
                        StressCheckPlates = xn.InnerText
                    Case "StressCheck"
                        StressCheck = xn.InnerText
                    Case "StressCheckWelds"
                        StressCheckWelds = xn.InnerText
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Result of one stiffener equation, numbered by Equation. There is no parameterless
    ''' constructor, so every creation supplies a number. The readers pass 0 and let the Equation
    ''' element set the real value.
    ''' </summary>
    Public Class StiffenerEquationResult
        Public OK As Boolean
        Public Equation As Integer
        Public EquationName As String
        Public StiffenerForceReqC As Double
        Public StiffenerForceReqT As Double
        Public StiffenersRequired As Integer
        Public ResistanceProvided As Double
        Public Sub New(ByVal MyEQ As Integer)
            Equation = MyEQ
        End Sub
        ''' <summary>
        ''' The three forces take U.F and, when DoRound is set, are rounded to U.rF decimals.
        ''' StiffenersRequired is a count and is not scaled.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            StiffenerForceReqC *= U.F
            StiffenerForceReqT *= U.F
            ResistanceProvided *= U.F
            If DoRound Then
                StiffenerForceReqC = Math.Round(StiffenerForceReqC, U.rF)
                StiffenerForceReqT = Math.Round(StiffenerForceReqT, U.rF)
                ResistanceProvided = Math.Round(ResistanceProvided, U.rF)
            End If
        End Sub
        ''' <summary>
        ''' This method is named WriteXML, not WriteToXML as in the other classes, and
        ''' SteelConnectionResults calls it by this name.
        ''' </summary>
        Public Sub WriteXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "StiffenerEquationResult")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("OK", OK)
            w.WriteElementString("Equation", Equation)
            w.WriteElementString("EquationName", EquationName)
            w.WriteElementString("StiffenerForceReqC", StiffenerForceReqC)
            w.WriteElementString("StiffenerForceReqT", StiffenerForceReqT)
            w.WriteElementString("StiffenersRequired", StiffenersRequired)
            w.WriteElementString("ResistanceProvided", ResistanceProvided)
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "OK"
                        OK = xn.InnerText
                    Case "Equation"
                        Equation = xn.InnerText
                    Case "EquationName"
                        EquationName = xn.InnerText
                    Case "StiffenerForceReqC"
                        StiffenerForceReqC = xn.InnerText
                    Case "StiffenerForceReqT"
                        StiffenerForceReqT = xn.InnerText
                    Case "StiffenersRequired"
                        StiffenersRequired = xn.InnerText
                    Case "ResistanceProvided"
                        ResistanceProvided = xn.InnerText
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Base plate input owned by SteelConnection.BasePlate. It holds the sizes, material values,
    ''' the chosen design and connection modes, and the check flags.
    ''' </summary>
    Public Class BasePlateData
        Public T As Double
        Public B As Double 'depth
        Public W As Double 'width
        Public WeldSize As Double
        Public Fy As Double
        Public Fu As Double
        ''' <summary>
        ''' The initializer gives Investigation (2), the same value SetDefault assigns. Automatic is
        ''' 1.
        ''' </summary>
        Public DesignMode As Integer = BasePlateData.DesignMode_Investigation
        Public Const DesignMode_Automatic As Integer = 1
        Public Const DesignMode_Investigation As Integer = 2

        ''' <summary>
        ''' Welded is 1, 4TBOLT is 2 and 8TBOLT is 3. The initializer and SetDefault both choose
        ''' Welded.
        ''' </summary>
        Public Connection As Integer = BasePlateData.ConnectionType_Welded
        Public Const ConnectionType_Welded As Integer = 1
        Public Const ConnectionType_4TBOLT As Integer = 2
        Public Const ConnectionType_8TBOLT As Integer = 3

        Public Weld As Double
        Public BoltD As Double
        Public BoltType As Integer

        Public WeldsOK As Boolean
        Public OK As Boolean
        Public BoltsOK As Boolean
        Public ShearOK As Boolean
        Public BoltBearOK As Boolean
        Public BoltOffsetXX As Double
        Public BoltOffsetYY As Double
        Public Bolt8TSpace As Double
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Values are scaled only, and DoRound is not used. Fy and Fu take the stress factor U.fc,
        ''' like the stresses in the other classes here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            T *= U.D
            B *= U.D
            W *= U.D
            Fy *= U.fc
            Fu *= U.fc
            Weld *= U.D
            BoltD *= U.D
            Bolt8TSpace *= U.D
        End Sub
    End Class
    ''' <summary>
    ''' Base plate check results held in SteelConnectionResults.BasePlateRes. They are written under
    ''' the name BasePlateRes and read back into the same object.
    ''' </summary>
    Public Class BasePlateStageResults
        Public PlateIndex As Integer
        Public BoltShearStress As Double
        Public BoltTensionStress As Double
        Public BoltBearing As Double
        Public WeldStress As Double
        Public BoltShearStressMax As Double
        Public BoltTensionStressMax As Double
        Public BoltBearingMax As Double
        Public WeldsStressMax As Double
        Public WeldStressRatio As Double
        Public Trequired As Double
        Public Shear As Double
        Public BendingStress As Double
        Public ShearMax As Double
        Public BendingStressMax As Double
        Public Sub New()

        End Sub
        ''' <summary>
        ''' BoltBearing, BoltBearingMax, Shear and ShearMax take U.F, the stress fields take U.fc,
        ''' and Trequired takes U.D. PlateIndex and WeldStressRatio are left unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            BoltShearStress *= U.fc
            BoltTensionStress *= U.fc
            BoltBearing *= U.F
            WeldStress *= U.fc
            BoltShearStressMax *= U.fc
            BoltTensionStressMax *= U.fc
            BoltBearingMax *= U.F
            WeldsStressMax *= U.fc
            Trequired *= U.D
            Shear *= U.F
            BendingStress *= U.fc
            ShearMax *= U.F
            BendingStressMax *= U.fc

        End Sub
        ''' <summary>
        ''' Unlike the other result writers, GENNAME has no default here, so every caller must name
        ''' the element.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("PlateIndex", PlateIndex)
            w.WriteElementString("BoltShearStress", BoltShearStress)
            w.WriteElementString("BoltTensionStress", BoltTensionStress)
            w.WriteElementString("BoltBearing", BoltBearing)
            w.WriteElementString("WeldStress", WeldStress)
            w.WriteElementString("BoltShearStressMax", BoltShearStressMax)
            w.WriteElementString("BoltTensionStressMax", BoltTensionStressMax)
            w.WriteElementString("BoltBearingMax", BoltBearingMax)
            w.WriteElementString("WeldsStressMax", WeldsStressMax)
            w.WriteElementString("WeldStressRatio", WeldStressRatio)
            w.WriteElementString("Trequired", Trequired)
            w.WriteElementString("Shear", Shear)
            w.WriteElementString("BendingStress", BendingStress)
            w.WriteElementString("ShearMax", ShearMax)
            w.WriteElementString("BendingStressMax", BendingStressMax)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the children of a BasePlateRes element. Unknown names are ignored, and a field
        ''' with no element keeps its current value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "PlateIndex"
                        PlateIndex = xn.InnerText
                    Case "BoltShearStress"
                        BoltShearStress = xn.InnerText
                    Case "BoltTensionStress"
                        BoltTensionStress = xn.InnerText
                    Case "BoltBearing"
                        BoltBearing = xn.InnerText
                    Case "WeldStress"
                        WeldStress = xn.InnerText
                    Case "BoltShearStressMax"
                        BoltShearStressMax = xn.InnerText
                    Case "BoltTensionStressMax"
                        BoltTensionStressMax = xn.InnerText
                    Case "BoltBearingMax"
                        BoltBearingMax = xn.InnerText
                    Case "WeldsStressMax"
                        WeldsStressMax = xn.InnerText
                    Case "WeldStressRatio"
                        WeldStressRatio = xn.InnerText
                    Case "Trequired"
                        Trequired = xn.InnerText
                    Case "Shear"
                        Shear = xn.InnerText
                    Case "BendingStress"
                        BendingStress = xn.InnerText
                    Case "ShearMax"
                        ShearMax = xn.InnerText
                    Case "BendingStressMax"
                        BendingStressMax = xn.InnerText

                End Select
            Next
        End Sub
    End Class


End Module
