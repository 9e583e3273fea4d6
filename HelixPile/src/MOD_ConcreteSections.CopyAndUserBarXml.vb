' Counts a concrete section's bars, sums their longitudinal area and finds its widest bar, copies
' every section setting into another instance, tests two sections for equality field by field, and
' moves positioned steel beams and user-defined bar layers to and from XML. Each summary method
' first checks UseUserRebars and, when it is set, looks only at the UserRebars list. Otherwise it
' walks the top, bottom, left and right reinforcement set arrays, skipping any that are Nothing
' and, for some section Type values, skipping everything but the top sets. The XML writers emit
' one child element per field through implicit string conversion. The readers match children by
' LocalName in any order and convert InnerText back implicitly.
Imports HelixPile.MOD_Concrete
Imports System.Math
Imports MathNet.Numerics.Interpolation
Imports HelixPile.OPENSEESmod
Imports HelixPile.MOD_SteelBeams
Imports Clipper2Lib

Partial Module MOD_ConcreteSections

    Partial Class ConcreteSection

        ''' <summary>
        ''' Writes a positioned steel beam (beam with position parameters) to XML file
        ''' </summary>
        Public Sub WritePositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x As Xml.XmlWriter, ByRef id As String)
            ' The element and child names here must stay in step with
            ' ReadPositionedSteelBeamToXML, which matches the children x, y, IsInternal and
            ' SteelBeamSection by name.
            x.WriteStartElement("PositionedSteelBeam")
            x.WriteAttributeString("id", id)
            x.WriteElementString("x", SBM.x)
            x.WriteElementString("y", SBM.y)
            x.WriteElementString("IsInternal", SBM.IsInternal)
            WriteSteelBeamToXML(SBM.BM, x, "SteelBeam", "SteelBeamSection")

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Reads a positioned steel beam from XMl file
        ''' </summary>
        Public Sub ReadPositionedSteelBeamToXML(ByRef SBM As MOD_ConcreteSections.PositionedSteelBeam, ByRef x1 As Xml.XmlNode)
            Dim x2 As Xml.XmlNode

            ' Children are matched by LocalName in any order and unknown names are ignored, so a
            ' field whose element is absent keeps whatever value SBM already had.
            For Each x2 In x1.ChildNodes
                Select Case x2.LocalName
                    Case "x"
                        ' Unlike the user bar readers below, this method has no On Error Resume
                        ' Next, so a conversion failure on InnerText propagates to the caller.
                        SBM.x = x2.InnerText

                    Case "y"
                        SBM.y = x2.InnerText

                    Case "IsInternal"
                        SBM.IsInternal = x2.InnerText

                    Case "SteelBeamSection"
                        ReadSteelBeamFromXML(SBM.BM, x2)

                End Select

            Next x2

        End Sub


        ''' <summary>
        ''' Counts individual longitudinal bars. With user rebars on, the result is the sum of nBars
        ''' over UserRebars and the standard sets are never looked at; for example, layers of 4 and
        ''' 3 bars give 7.
        ''' </summary>
        Public Function ReturnNumberOfBars() As Integer

            Dim i As Integer
            Dim nB As Integer
            Dim RL As ReinforcementLayer

            nB = 0
            If Me.UseUserRebars = True Then
                For Each RL In Me.UserRebars
                    nB = nB + RL.nBars
                Next RL

                Return nB

            End If

            ' Every standard set adds its N, and an array that is Nothing contributes nothing.
            If Me.RStop IsNot Nothing Then
                For i = 0 To Me.RStop.GetUpperBound(0)
                    nB = nB + Me.RStop(i).N
                Next i
            End If

            ' Here only Type 4 drops the bottom and side sets, whereas ReturnTotalLongBarArea and
            ' ReturnMaxBar also drop them for Types 7 and 8.
            If Me.Type <> 4 Then 'la trave doppia non ha corrente inferiore
                If Me.RSbot IsNot Nothing Then
                    For i = 0 To Me.RSbot.GetUpperBound(0)
                        nB = nB + Me.RSbot(i).N
                    Next i
                End If
                If Me.RSleft IsNot Nothing Then
                    For i = 0 To Me.RSleft.GetUpperBound(0)
                        nB = nB + Me.RSleft(i).N
                    Next i
                End If
                If Me.RSright IsNot Nothing Then
                    For i = 0 To Me.RSright.GetUpperBound(0)
                        nB = nB + Me.RSright(i).N
                    Next i
                End If
            End If

            Return nB

        End Function

        ''' <summary>
        ''' Sums bar count times single-bar area over the active reinforcement. Layers of 4 bars
        ''' with Ast 201 and 3 bars with Ast 113 give 4*201 + 3*113 = 1143, in whatever unit Ast
        ''' uses.
        ''' </summary>
        Public Function ReturnTotalLongBarArea() As Double

            Dim i As Integer
            Dim Ast As Double
            Dim RL As ReinforcementLayer

            Ast = 0
            Dim PT As Integer
            ' A PrestressType of 1 short-circuits to zero before UseUserRebars is even checked.
            PT = PrestressType()
            If PT = 1 Then
                'No reinfirecemtn in this case
                Return 0.0

            End If
            If Me.UseUserRebars = True Then
                For Each RL In Me.UserRebars
                    Ast = Ast + RL.nBars * RL.R.Ast
                Next RL
                Return Ast
            End If

            If Me.RStop IsNot Nothing Then
                For i = 0 To Me.RStop.GetUpperBound(0)
                    Ast = Ast + Me.RStop(i).N * Me.RStop(i).R.Ast
                Next i
            End If

            ' For Types 4, 7 and 8 only the top sets count toward the total.
            If Me.Type = 4 Or Me.Type = 7 Or Me.Type = 8 Then Return Ast 'la trave doppia non ha corrente inferiore
            If Me.RSbot IsNot Nothing Then
                For i = 0 To Me.RSbot.GetUpperBound(0)
                    Ast = Ast + Me.RSbot(i).N * Me.RSbot(i).R.Ast
                Next i
            End If
            If Me.RSleft IsNot Nothing Then
                For i = 0 To Me.RSleft.GetUpperBound(0)
                    Ast = Ast + Me.RSleft(i).N * Me.RSleft(i).R.Ast
                Next i
            End If
            If Me.RSright IsNot Nothing Then
                For i = 0 To Me.RSright.GetUpperBound(0)
                    Ast = Ast + Me.RSright(i).N * Me.RSright(i).R.Ast
                Next i
            End If
            Return Ast
        End Function

        ''' <summary>
        ''' Returns the Rebar with the largest D among the active bars, scanning either the user
        ''' layers or the top, bottom, left and right sets in that order. The strict greater-than
        ''' keeps the first bar met among equal diameters, so two sets both with D 16 return the one
        ''' from the earlier set.
        ''' </summary>
        Public Function ReturnMaxBar() As Rebar

            Dim i As Integer
            Dim BarMax As Rebar = Nothing
            Dim RL As ReinforcementLayer

            If Me.UseUserRebars = True Then
                For Each RL In Me.UserRebars
                    If RL.R.D > BarMax.D Then BarMax = RL.R
                Next RL
                Return BarMax
            End If

            If Me.RStop IsNot Nothing Then
                For i = 0 To Me.RStop.GetUpperBound(0)
                    If Me.RStop(i).R.D > BarMax.D Then BarMax = Me.RStop(i).R
                Next i
            End If

            ' Types 4, 7 and 8 stop after the top sets, as in ReturnTotalLongBarArea.
            If Me.Type = 4 Or Me.Type = 7 Or Me.Type = 8 Then Return BarMax   'la trave doppia non ha corrente inferiore
            If Me.RSbot IsNot Nothing Then
                For i = 0 To Me.RSbot.GetUpperBound(0)
                    If Me.RSbot(i).R.D > BarMax.D Then BarMax = Me.RSbot(i).R
                Next i
            End If
            If Me.RSleft IsNot Nothing Then
                For i = 0 To Me.RSleft.GetUpperBound(0)
                    If Me.RSleft(i).R.D > BarMax.D Then BarMax = Me.RSleft(i).R
                Next i
            End If
            If Me.RSright IsNot Nothing Then
                For i = 0 To Me.RSright.GetUpperBound(0)
                    If Me.RSright(i).R.D > BarMax.D Then BarMax = Me.RSright(i).R
                Next i
            End If
            Return BarMax

        End Function

        ''' <summary>
        ''' Make exact coopy of this section
        ''' </summary>
        Public Sub Copy(ByRef S2 As ConcreteSection)
            ' A Nothing S2 is replaced by a new section, which the caller receives because S2 is
            ' ByRef. The top and bottom upper bounds are found before anything else because S2's
            ' layer arrays are sized from them before any set is copied.
            Dim i As Integer
            Dim nLeft As Integer
            Dim nright As Integer

            If S2 Is Nothing Then S2 = New ConcreteSection(0)

            S2.TreatAsSlab = Me.TreatAsSlab
            Dim nlt As Integer
            Dim nlb As Integer
            ' GetUpperBound throws when RStop or RSbot is Nothing. When only RSbot is missing, this
            ' source section gets one empty bottom layer and keeps its top layers; otherwise both
            ' counts fall back to 0 and it is reset to one top and one bottom layer, so copying
            ' also changes the source.
            Try
                nlt = Me.RStop.GetUpperBound(0)
                nlb = Me.RSbot.GetUpperBound(0)
            Catch ex As Exception
                If Me.RStop IsNot Nothing Then
                    nlb = 0
                    ReDim Me.RSbot(0)
                    Me.RSbot(0) = New ReinforcementSet
                Else
                    nlt = 0
                    nlb = 0
                    ConcElResetReinforcementLayers(Me, 0, 0)
                End If
            End Try
            Try
                ' A missing side array is marked with -1, so the copy below sets S2's matching
                ' array to Nothing instead of sizing it.
                If Me.RSleft IsNot Nothing Then nLeft = Me.RSleft.GetUpperBound(0) Else nLeft = -1
                If Me.RSright IsNot Nothing Then nright = Me.RSright.GetUpperBound(0) Else nright = -1
            Catch ex As Exception
            End Try
            ' The source's nLtop and nLbot are overwritten with the actual upper bounds, so the
            ' counts copied into S2 further down match the arrays that are cloned.
            Me.nLtop = nlt
            Me.nLbot = nlb
            ' The clone loops below write S2.RStop(0 to nlt) and S2.RSbot(0 to nlb) directly, so
            ' they depend on this call leaving arrays with at least those bounds.
            ConcElResetReinforcementLayers(S2, nlt, nlb)


            S2.Name = Me.Name
            S2.Section = Me.Section
            S2.ClearanceType = Me.ClearanceType
            ' Type, color, section constants, dimensions, strengths and limits are taken by
            ' CopyBasicDimensions.
            Me.CopyBasicDimensions(S2)
            S2.UseMultipleLayers = Me.UseMultipleLayers
            S2.nLtop = Me.nLtop
            S2.nLbot = Me.nLbot

            S2.Rv = Me.Rv
            S2.Sv = Me.Sv
            S2.Sh_crit = Me.Sh_crit
            S2.Sv_crit = Me.Sv_crit
            S2.Sh = Me.Sh
            S2.IsSpiral = Me.IsSpiral
            S2.omega = Me.omega
            S2.ConcMatIndex = Me.ConcMatIndex
            S2.RebarMatIndex = Me.RebarMatIndex
            S2.TimberMatIndex = Me.TimberMatIndex
            S2.UseGFRP = Me.UseGFRP
            S2.GFRPmatIndex = Me.GFRPmatIndex

            S2.N_stirrup_legs = Me.N_stirrup_legs
            S2.Alpha = Me.Alpha
            S2.Theta = Me.Theta
            S2.Shear_Spacing = Me.Shear_Spacing
            S2.Shear_Spacing_Critical = Me.Shear_Spacing_Critical


            ' Each top and bottom set is passed through clone rather than assigned, so S2 receives
            ' the object clone returns, not the source's array element.
            For i = 0 To nlt
                S2.RStop(i) = Me.RStop(i).clone
            Next i
            For i = 0 To nlb
                S2.RSbot(i) = Me.RSbot(i).clone
            Next i
            If nLeft >= 0 Then
                ReDim S2.RSleft(nLeft)
                For i = 0 To nLeft
                    ' A Nothing side entry in the source is first filled with a new
                    ' ReinforcementSet so clone always has an object; this writes into the source
                    ' section too.
                    If Me.RSleft(i) Is Nothing Then Me.RSleft(i) = New ReinforcementSet
                    S2.RSleft(i) = Me.RSleft(i).clone
                Next i
            Else
                S2.RSleft = Nothing

            End If
            If nright >= 0 Then
                ReDim S2.RSright(nright)
                For i = 0 To nright
                    If Me.RSright(i) Is Nothing Then Me.RSright(i) = New ReinforcementSet
                    S2.RSright(i) = Me.RSright(i).clone
                Next i
            Else
                S2.RSright = Nothing
            End If

            S2.UseUserRebars = Me.UseUserRebars
            ' Clear assumes S2.UserRebars already exists. Each layer then goes through
            ' copyReinforcmentLayer, whose result replaces the New object made on the line before.
            S2.UserRebars.Clear()
            If Me.UserRebars IsNot Nothing Then
                For i = 0 To Me.UserRebars.Count - 1
                    Dim R As New ReinforcementLayer

                    R = copyReinforcmentLayer(Me.UserRebars.Item(i))
                    S2.UserRebars.Add(R)

                Next i
            End If


            S2.Tsection_DefineSideBars = Me.Tsection_DefineSideBars
            S2.Tsection_RBside = Me.Tsection_RBside
            S2.Tsection_RBspace = Me.Tsection_RBspace
            S2.Tsection_HasInnerFlangeReinf = Me.Tsection_HasInnerFlangeReinf
            S2.Tsection_InnerFlange = Me.Tsection_InnerFlange
            S2.Tsection_UseWeb2ndLayer = Me.Tsection_UseWeb2ndLayer
            S2.Tsection_Web2ndLayer = Me.Tsection_Web2ndLayer


            S2.UseSingleLayer = Me.UseSingleLayer

            S2.HasSteelBeams = Me.HasSteelBeams
            S2.SteelBMS.Clear()
            S2.SteelSecHasConc = Me.SteelSecHasConc
            ' Steel beams are added as the same list items, with no clone, unlike the
            ' reinforcement sets above.
            If Me.SteelBMS.Count > 0 Then
                For i = 0 To Me.SteelBMS.Count - 1
                    S2.SteelBMS.Add(Me.SteelBMS(i))
                Next i
            End If

            ' The prestressing data goes from this section's PRS into S2's PRS.
            Me.PRS.Copy(S2.PRS)


            S2.UseFiberReinforcement = Me.UseFiberReinforcement
            S2.fiberReinfPercent = Me.fiberReinfPercent
            S2.Fe3 = Me.Fe3

        End Sub

        ''' <summary>
        ''' Copies only scalar properties, the section constants, flange and web dimensions,
        ''' material strengths and the Fall, Fmax and Mmax limits, and leaves all reinforcement
        ''' untouched.
        ''' </summary>
        Public Sub CopyBasicDimensions(ByRef S2 As ConcreteSection)

            S2.Type = Me.Type
            S2.MyColor = Me.MyColor

            S2.E = Me.E
            S2.Ixx = Me.Ixx
            S2.Iyy = Me.Iyy
            S2.A = Me.A


            S2.Tf = Me.Tf
            S2.Tw = Me.Tw
            S2.Bf = Me.Bf
            S2.H = Me.H
            S2.W = Me.W


            S2.Fc = Me.Fc
            S2.Fcd = Me.Fcd
            S2.Fy = Me.Fy
            S2.Fyd = Me.Fyd

            S2.Fall = Me.Fall
            S2.Fmax = Me.Fmax
            S2.Mmax = Me.Mmax


        End Sub

        ''' <summary>
        ''' Checks whether CONCRETE SECTIONS match
        ''' </summary>
        Public Function Matches(ByRef S2 As ConcreteSection) As Boolean
            ' Returns False at the first tested field that differs and True only when all tested
            ' fields are equal. All numeric tests use exact inequality, so values that differ only
            ' by rounding do not match. A Nothing S2 is replaced by a new section through ByRef
            ' before comparing.
            Dim p As Integer

            If S2 Is Nothing Then S2 = New ConcreteSection(0)

            If S2.Name <> Me.Name Then Return False
            If S2.Type <> Me.Type Then Return False
            If S2.PrestressType() <> Me.PrestressType() Then Return False
            If S2.TreatAsSlab <> Me.TreatAsSlab Then Return False
            If S2.Section <> Me.Section Then Return False

            If S2.E <> Me.E Then Return False
            If S2.Ixx <> Me.Ixx Then Return False
            If S2.Iyy <> Me.Iyy Then Return False
            If S2.A <> Me.A Then Return False


            If S2.Tf <> Me.Tf Then Return False
            If S2.Tw <> Me.Tw Then Return False
            If S2.Bf <> Me.Bf Then Return False
            If S2.H <> Me.H Then Return False
            If S2.W <> Me.W Then Return False


            If S2.Fc <> Me.Fc Then Return False
            If S2.Fcd <> Me.Fcd Then Return False
            If S2.Fy <> Me.Fy Then Return False
            If S2.Fyd <> Me.Fyd Then Return False

            If S2.Fall <> Me.Fall Then Return False
            If S2.Fmax <> Me.Fmax Then Return False
            If S2.Mmax <> Me.Mmax Then Return False

            If S2.UseMultipleLayers <> Me.UseMultipleLayers Then Return False

            If S2.nLtop <> Me.nLtop Then Return False
            If S2.nLbot <> Me.nLbot Then Return False
            ' Top and bottom sets are compared only by Ast, index by index. The equal nLtop and
            ' nLbot checks just above keep S2's index range in step with this one's.
            If Me.nLtop >= 0 Then
                For p = 0 To Me.nLtop
                    If Me.RStop(p).Ast <> S2.RStop(p).Ast Then Return False
                Next p
            End If
            If Me.nLbot >= 0 Then
                For p = 0 To Me.nLbot
                    If Me.RSbot(p).Ast <> S2.RSbot(p).Ast Then Return False
                Next p
            End If

            ' Stirrup bars are compared by area and name only.
            If S2.Rv.Ast <> Me.Rv.Ast Then Return False
            If S2.Rv.Name <> Me.Rv.Name Then Return False

            If S2.Sv <> Me.Sv Then Return False
            If S2.Sh_crit <> Me.Sh_crit Then Return False

            If S2.Sv_crit <> Me.Sv_crit Then Return False

            If S2.Sh <> Me.Sh Then Return False
            If S2.IsSpiral <> Me.IsSpiral Then Return False
            If S2.omega <> Me.omega Then Return False
            If S2.ConcMatIndex <> Me.ConcMatIndex Then Return False
            If S2.RebarMatIndex <> Me.RebarMatIndex Then Return False

            If S2.UseGFRP <> Me.UseGFRP Then Return False
            If S2.GFRPmatIndex <> Me.GFRPmatIndex Then Return False

            If S2.N_stirrup_legs <> Me.N_stirrup_legs Then Return False
            If S2.Alpha <> Me.Alpha Then Return False
            If S2.Theta <> Me.Theta Then Return False
            If S2.Shear_Spacing <> Me.Shear_Spacing Then Return False
            If S2.Shear_Spacing_Critical <> Me.Shear_Spacing_Critical Then Return False

            If S2.UseUserRebars <> Me.UseUserRebars Then Return False
            ' User layers are compared only when this section's list exists, and by position, so
            ' the same layers in a different order do not match. Radius, IsCircular, Placement and
            ' the cover flags are not part of the test.
            If Me.UserRebars IsNot Nothing Then
                If S2.UserRebars.Count <> Me.UserRebars.Count Then Return False
                For p = 0 To Me.UserRebars.Count - 1
                    If S2.UserRebars.Item(p).R.Ast <> Me.UserRebars.Item(p).R.Ast Then Return False
                    If S2.UserRebars.Item(p).nBars <> Me.UserRebars.Item(p).nBars Then Return False
                    If S2.UserRebars.Item(p).ang1 <> Me.UserRebars.Item(p).ang1 Then Return False
                    If S2.UserRebars.Item(p).ang2 <> Me.UserRebars.Item(p).ang2 Then Return False
                    If S2.UserRebars.Item(p).c <> Me.UserRebars.Item(p).c Then Return False
                    If S2.UserRebars.Item(p).X1 <> Me.UserRebars.Item(p).X1 Then Return False
                    If S2.UserRebars.Item(p).X2 <> Me.UserRebars.Item(p).X2 Then Return False
                    If S2.UserRebars.Item(p).Y1 <> Me.UserRebars.Item(p).Y1 Then Return False
                    If S2.UserRebars.Item(p).Y2 <> Me.UserRebars.Item(p).Y2 Then Return False

                Next p
            End If
            ' T-section bars are compared by their rebar Name alone.
            If S2.Tsection_DefineSideBars <> Me.Tsection_DefineSideBars Then Return False
            If S2.Tsection_RBside.Name <> Me.Tsection_RBside.Name Then Return False
            If S2.Tsection_RBspace <> Me.Tsection_RBspace Then Return False
            If S2.Tsection_HasInnerFlangeReinf <> Me.Tsection_HasInnerFlangeReinf Then Return False
            If S2.Tsection_InnerFlange.R.Name <> Me.Tsection_InnerFlange.R.Name Then Return False
            If S2.Tsection_UseWeb2ndLayer <> Me.Tsection_UseWeb2ndLayer Then Return False
            If S2.Tsection_Web2ndLayer.R.Name <> Me.Tsection_Web2ndLayer.R.Name Then Return False

            ' Side sets, steel beam list contents, prestressing data beyond PrestressType,
            ' ClearanceType, TimberMatIndex and the fiber settings are not compared, so sections
            ' that differ only there still match.
            If S2.HasSteelBeams <> Me.HasSteelBeams Then Return False
            If S2.SteelSecHasConc <> Me.SteelSecHasConc Then Return False

            Return True


        End Function

        ''' <summary>
        ''' Writes the UseUserRebars flag, the last layer index and one ReinforcementLayer element
        ''' per user layer, all under a single UserBarSettings element.
        ''' </summary>
        Public Sub WriteUserBarSettingsToXML(ByRef x As Xml.XmlWriter)
            'Scrive in X i dati sui ferri utente

            Dim i As Integer
            Dim ni As Integer

            x.WriteStartElement("UserBarSettings")
            x.WriteAttributeString("id", "All")

            x.WriteElementString("UseUserBars", UseUserRebars)

            ' NoUserLayers holds the upper index, not the count: three layers write 2 and an empty
            ' list writes -1.
            ni = Me.UserRebars.Count - 1
            x.WriteElementString("NoUserLayers", ni)

            If ni >= 0 Then
                For i = 0 To ni
                    ' Ids run RL0, RL1 and so on in list order; ReadUserBarSettingsXML ignores the
                    ' ids and rebuilds the list in document order.
                    WriteReinforcementLayerToXML(x, "RL" & i, UserRebars(i), "ReinforcementLayer")
                Next
            End If

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Rebuilds UserRebars from a UserBarSettings node. The list is cleared and the flag set to
        ''' False first, so a node without UseUserBars leaves user rebars off. On Error Resume Next
        ''' lets a bad value be skipped while the rest still loads.
        ''' </summary>
        Public Sub ReadUserBarSettingsXML(ByRef XL As Xml.XmlNode)
            On Error Resume Next
            Dim x As Xml.XmlNode
            Dim i As Integer = -1
            Dim nUl As Integer

            UserRebars.Clear()
            UseUserRebars = False

            For Each x In XL.ChildNodes

                Select Case x.LocalName
                    Case "UseUserBars"
                        UseUserRebars = x.InnerText

                    Case "NoUserLayers"
                        ' The layer count is read, but the list length follows the number of
                        ' ReinforcementLayer children actually found.
                        nUl = x.InnerText

                    Case "ReinforcementLayer"
                        ' i starts at -1 and tracks the index of the layer just added, so the
                        ' first layer is filled at index 0.
                        i += 1
                        UserRebars.Add(New ReinforcementLayer)
                        ReadReinforcementLayerXML(x, UserRebars(i))


                End Select

            Next x

        End Sub

        ''' <summary>
        ''' Writes one layer as a GENNAME element with the given id, its geometry and count fields,
        ''' and then its bar as a nested Rebar_steel element with id 1.
        ''' </summary>
        Public Sub WriteReinforcementLayerToXML(ByRef x As Xml.XmlWriter, ByRef id As String, ByRef RL As ReinforcementLayer, Optional GENNAME As String = "ReinforcementLayer")
            'Scrive in X i dati sui ferri utente

            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("id", id)

            x.WriteElementString("ang1", RL.ang1)
            x.WriteElementString("ang2", RL.ang2)
            x.WriteElementString("c", RL.c)
            ' cClear is written, but ReadReinforcementLayerXML has no case for it, so this reader
            ' does not restore it.
            x.WriteElementString("cClear", RL.cCLEAR)
            x.WriteElementString("cIsToOuter", RL.cIsToOuter)
            x.WriteElementString("IsCircular", RL.IsCircular)
            x.WriteElementString("nBars", RL.nBars)
            x.WriteElementString("Radius", RL.RA)
            x.WriteElementString("x1", RL.X1)
            x.WriteElementString("x2", RL.X2)
            x.WriteElementString("y1", RL.Y1)
            x.WriteElementString("y2", RL.Y2)
            x.WriteElementString("Placement", RL.Placement)

            WriteRebarToXML(x, "1", RL.R, "Rebar_steel")


            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Fills RL from a layer node; a Nothing RL is replaced by a new layer and handed back
        ''' through ByRef. Under On Error Resume Next, a child whose text fails to convert leaves
        ''' that field at its prior value, and reading continues with the next child.
        ''' </summary>
        Public Sub ReadReinforcementLayerXML(ByRef xL As Xml.XmlNode, ByRef RL As ReinforcementLayer)
            On Error Resume Next
            Dim x As Xml.XmlNode

            If RL Is Nothing Then RL = New ReinforcementLayer
            ' Setting this before the loop also resets a Placement left on a reused RL, so only a
            ' Placement child in the node can change it.
            RL.Placement = 0  'for default legacy placement

            For Each x In xL.ChildNodes

                Select Case x.LocalName
                    Case "ang1"
                        RL.ang1 = x.InnerText
                    Case "ang2"
                        RL.ang2 = x.InnerText
                    Case "c"
                        RL.c = x.InnerText
                    Case "cIsToOuter"
                        RL.cIsToOuter = x.InnerText
                    Case "IsCircular"
                        RL.IsCircular = x.InnerText
                    Case "nBars"
                        RL.nBars = x.InnerText
                    Case "Radius"
                        RL.RA = x.InnerText
                    Case "x1"
                        RL.X1 = x.InnerText
                    Case "x2"
                        RL.X2 = x.InnerText
                    Case "y1"
                        RL.Y1 = x.InnerText
                    Case "y2"
                        RL.Y2 = x.InnerText

                    Case "Rebar_steel"
                        ' The bar is read through ReadRebarXML into RL.R in place.
                        ReadRebarXML(x, RL.R)

                    Case "Placement"
                        'retrocompatiblità
                        RL.Placement = x.InnerText
                End Select

            Next x

        End Sub
    End Class

End Module
