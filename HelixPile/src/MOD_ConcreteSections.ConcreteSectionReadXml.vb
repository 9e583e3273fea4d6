' Fills a ConcreteSection's properties from the child elements of one XML node. Each child is
' matched by its local name and converted into the property of the same meaning. Reinforcement
' sets, rebars, layers, steel beams and prestress data are handed to their own reader routines.
' Older files are detected from the version argument, and their lengths are rescaled after all
' children are read. Unknown elements are ignored.
Imports System.Drawing.Printing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Imports TreeView = System.Windows.Forms.TreeView
Imports TreeNode = System.Windows.Forms.TreeNode
Imports System.Windows.Forms
Imports System.Numerics
Imports HelixPile.MOD_Concrete

Partial Module MOD_ConcreteSections

    Partial Public Class ConcreteSection

        ''' <summary>
        ''' MyVER defaults to 20, so a caller that gives no version gets no unit conversion.
        ''' </summary>
        Public Sub ReadConcreteSectionXML(ByRef xL As System.Xml.XmlNode, Optional ByVal MyVER As Double = 20)
            ' A child whose text fails CInt, CDbl or CBool conversion skips just that statement,
            ' so the property keeps its prior value and reading goes on with the next child.
            On Error Resume Next

            ' Steel beams are only appended below, so the list is emptied first to stop a repeated
            ' read on the same object from piling up duplicates.
            SteelBMS.Clear()
            Dim cN As System.Xml.XmlNode
            'DONE_IN_D15: in D<=1.5 the dimensions of the section were in "m", except of the rebar diameter!
            Dim CONVERT15 = False
            ' Any version up to and including 2 counts as an old file; for example, 1.5 converts
            ' and 2.1 does not.
            If MyVER <= 2 Then CONVERT15 = True
            For Each cN In xL.ChildNodes
                Select Case cN.LocalName
                    Case "Name" : Name = cN.InnerText
                    Case "Section" : Section = cN.InnerText
                    Case "Type" : Type = CInt(cN.InnerText)
                    Case "Is_Beam" : IsBeam = CBool(cN.InnerText)
                    Case "Is_Column" : IsColumn = CBool(cN.InnerText)
                    Case "Section_close_to_edge" : Section_close_to_edge = CBool(cN.InnerText)
                    Case "Section_At_top_of_column" : Section_At_top_of_column = CBool(cN.InnerText)
                    Case "MyColor"
                        ' The stored integer is a packed ARGB value, rebuilt as a Color.
                        MyColor = Color.FromArgb(CInt(cN.InnerText))
                    Case "ClearanceType" : ClearanceType = CInt(cN.InnerText)

                    Case "E" : E = CDbl(cN.InnerText)
                    Case "Ixx" : Ixx = CDbl(cN.InnerText)
                    Case "Iyy" : Iyy = CDbl(cN.InnerText)

                    Case "Tf" : Tf = CDbl(cN.InnerText)
                    Case "Tw" : Tw = CDbl(cN.InnerText)
                    Case "Bf" : Bf = CDbl(cN.InnerText)
                    Case "Bw" : Tw = CDbl(cN.InnerText)
                    Case "Dinside" : Dinside = CDbl(cN.InnerText)
                    Case "H" : H = CDbl(cN.InnerText)
                    Case "D"

                    Case "A" : A = CDbl(cN.InnerText)
                    Case "RStop" : ReadReinforcementSetsFromXML(cN.ChildNodes, RStop)
                    Case "RSbot" : ReadReinforcementSetsFromXML(cN.ChildNodes, RSbot)
                    Case "RSleft" : ReadReinforcementSetsFromXML(cN.ChildNodes, RSleft)
                    Case "RSright" : ReadReinforcementSetsFromXML(cN.ChildNodes, RSright)
                    Case "NbarsColumnRequired" : NbarsColumnRequired = CInt(cN.InnerText)
                    Case "N_stirrup_legs" : N_stirrup_legs = CDbl(cN.InnerText)
                    Case "Theta" : Theta = CDbl(cN.InnerText)
                    Case "Alpha" : Alpha = CDbl(cN.InnerText)
                    Case "Position" : Position = CInt(cN.InnerText)
                    Case "reinf_pos" : reinf_pos = CInt(cN.InnerText)
                    Case "ReinforcementIsDefined" : ReinforcementIsDefined = CBool(cN.InnerText)
                    Case "UseMultipleLayers" : UseMultipleLayers = CBool(cN.InnerText)
                    Case "nLtop" : nLtop = CInt(cN.InnerText)
                    Case "nLbot" : nLbot = CInt(cN.InnerText)

                    'BACKWARWARDs COMPATIBILITY 1.1
                    Case "Top_Clearance"
                        ' Old clearance elements go into the first set of each side, and old
                        ' values are divided by ten as they are read; for example, 25 becomes 2.5.
                        RStop(0).c = CDbl(cN.InnerText) * If(CONVERT15, 0.1, 1.0)
                    Case "Bottom_Clearance"
                        RSbot(0).c = CDbl(cN.InnerText) * If(CONVERT15, 0.1, 1.0)
                    Case "Left_Clearance"
                        RSleft(0).c = CDbl(cN.InnerText) * If(CONVERT15, 0.1, 1.0)
                    Case "Right_Clearance"
                        RSright(0).c = CDbl(cN.InnerText) * If(CONVERT15, 0.1, 1.0)

                    Case "W" : W = CDbl(cN.InnerText)
                    Case "Fc" : Fc = CDbl(cN.InnerText)
                    Case "Fcd" : Fcd = CDbl(cN.InnerText)
                    Case "Fy" : Fy = CDbl(cN.InnerText)
                    Case "Fyd" : Fyd = CDbl(cN.InnerText)
                    Case "Fall" : Fall = CDbl(cN.InnerText)
                    Case "Fmax" : Fmax = CDbl(cN.InnerText)
                    Case "Mmax" : Mmax = CDbl(cN.InnerText)
                    Case "omega" : omega = CDbl(cN.InnerText)
                    Case "Rv" : ReadRebarXML(cN, Rv)
                    Case "Sv" : Sv = CDbl(cN.InnerText)
                    Case "Sh" : Sh = CDbl(cN.InnerText)
                    Case "Sv_crit" : Sv_crit = CDbl(cN.InnerText)
                    Case "Sh_crit" : Sh_crit = CDbl(cN.InnerText)
                    Case "IsSpiral" : IsSpiral = CBool(cN.InnerText)
                    Case "Shear_Spacing" : Shear_Spacing = CDbl(cN.InnerText)
                    Case "Shear_Spacing_Critical" : Shear_Spacing_Critical = CDbl(cN.InnerText)
                    Case "ConcMatIndex" : ConcMatIndex = CInt(cN.InnerText)
                    Case "RebarMatIndex" : RebarMatIndex = CInt(cN.InnerText)
                    Case "TimberMatIndex" : TimberMatIndex = CInt(cN.InnerText)
                    Case "TreatAsSlab" : TreatAsSlab = CBool(cN.InnerText)
                    Case "UseUserRebars" : UseUserRebars = CBool(cN.InnerText)
                    Case "UserRebars"
                        ' UserRebars is replaced only when this element is present; otherwise any
                        ' layers already held are kept.
                        UserRebars.Clear()
                        For Each r As System.Xml.XmlNode In cN.ChildNodes
                            Select Case r.LocalName
                                ' Only ReinforcementLayer children are read, and each becomes a
                                ' new layer appended in document order.
                                Case "ReinforcementLayer"
                                    Dim NewLayer As New ReinforcementLayer
                                    ReadReinforcementLayerXML(r, NewLayer)
                                    UserRebars.Add(NewLayer)
                            End Select
                        Next
                    Case "Tsection_DefineSideBars" : Tsection_DefineSideBars = CBool(cN.InnerText)
                    Case "Tsection_RBside" : ReadRebarXML(cN, Tsection_RBside)
                    Case "Tsection_RBspace" : Tsection_RBspace = CDbl(cN.InnerText)
                    Case "Tsection_HasInnerFlangeReinf" : Tsection_HasInnerFlangeReinf = CBool(cN.InnerText)
                    Case "Tsection_InnerFlange" : ReadReinforcementLayerXML(cN, Tsection_InnerFlange)
                    Case "Tsection_UseWeb2ndLayer" : Tsection_UseWeb2ndLayer = CBool(cN.InnerText)
                    Case "Tsection_Web2ndLayer" : ReadReinforcementLayerXML(cN, Tsection_Web2ndLayer)
                    Case "HasSteelBeams" : HasSteelBeams = CBool(cN.InnerText)
                    Case "NoSteelBeams"
                    Case "SteelSecHasConc" : SteelSecHasConc = CBool(cN.InnerText)
                    Case "UseGFRP" : UseGFRP = CBool(cN.InnerText)
                    Case "GFRPmatIndex" : GFRPmatIndex = CInt(cN.InnerText)
                    Case "PrestressParameters"
                        ' A fresh PrestressParameters is created so no values from an earlier read
                        ' carry over into this one.
                        PRS = New PrestressParameters
                        PRS.ReadXML(cN.ChildNodes)
                    Case "PositionedSteelBeam"
                        ' StBeam starts as Nothing, and whatever the helper leaves in it is
                        ' appended, so each PositionedSteelBeam element adds one entry.
                        Dim StBeam As PositionedSteelBeam = Nothing
                        ReadPositionedSteelBeamToXML(StBeam, cN)
                        SteelBMS.Add(StBeam)
                    Case "UseSingleLayer" : UseSingleLayer = CBool(cN.InnerText)
                    Case "UseFiberReinforcement" : UseFiberReinforcement = CBool(cN.InnerText)
                    Case "fiberReinfPercent" : fiberReinfPercent = CDbl(cN.InnerText)
                    Case "Fe3" : Fe3 = CDbl(cN.InnerText)

                End Select
            Next
            ' Scaling runs after the loop, so it applies whatever the element order was. Only A,
            ' Tf, Tw, Bf and H are scaled; for example, an old H of 0.5 becomes 50 and an old A of
            ' 0.25 becomes 2500. A gets the square of the length factor because it is an area.
            If CONVERT15 Then

                A *= 10000
                Tf *= 100
                Tw *= 100
                Bf *= 100
                H *= 100
            End If
        End Sub

    End Class

End Module
