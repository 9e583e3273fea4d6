' Builds default joint data and keeps a tunnel instance's ring sets consistent with its tunnel
' section and final concrete lining. The check compares each ring template's diameter and
' thickness with the section's clear diameter and its concrete lining, and reports any differences
' as text. The generator then edits the project so they match: it clones a section when the shape
' or diameter must change, and appends a lining when the thickness must change. Both methods find
' templates through P3.TunnelData.RINGTEMPLATES, a TunnelSegmentSectionHolder, which serializes,
' clones and unit-converts its lists together. SegmentalJointResultHolder collects joint check
' results and can reset the TBM-related ones.
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports DeepEx
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Tunnels
Imports MathNet
Imports netDxf.Tables

Partial Friend Module MOD_SegmentalLining

    Partial Public Class SegmentalRingGenerator
        ''' <summary>
        ''' Generates a joint with default dimensions for a typical flat joint, in the project's unit system
        ''' </summary>
        ''' <returns>A joint with predefined dimensions typical for flat rctangular joints</returns>
        Public Shared Function GenerateDefaultFlatJoint(ByRef MyI As ProjectInformation) As SegmentalJoint
            ' The values below apply when UnitSystem is 1 or lower. For any higher unit system,
            ' each dimension is replaced by a fixed base value multiplied by ConvLD.
            Dim myJ As New SegmentalJoint(True)
            myJ.Name = "Typical Flat joint"
            Dim i_hr As Double = 1.25
            Dim i_hsb As Double = 1.25
            Dim i_hseat As Double = 0.787
            Dim i_tbot As Double = 0.275
            Dim i_tsb As Double = 0.275
            Dim i_sl As Double = 0.1
            Dim i_tOut As Double = 1.0 / 8
            Dim i_hInsert As Double = 0.5
            ' The insert thickness starts equal to the outer thickness, and in the other unit
            ' system both get the same scaled value, so the two stay equal either way.
            Dim i_tInsert As Double = i_tOut
            Dim i_chamfer As Double = 0.2
            If MyI.UnitSystem > 1 Then
                i_hr = MyI.ConvLD * 0.03
                i_hsb = MyI.ConvLD * 0.031
                i_hseat = MyI.ConvLD * 0.02
                i_tbot = MyI.ConvLD * 0.007
                i_tsb = MyI.ConvLD * 0.007
                i_sl = MyI.ConvLD * 0.0025
                i_tOut = MyI.ConvLD * 0.003
                i_hInsert = MyI.ConvLD * 0.012
                i_tInsert = MyI.ConvLD * 0.003
                i_chamfer = MyI.ConvLD * 0.005
            End If

            ' The bottom thickness feeds both Internal_t and External_t, the seat height goes to
            ' External_hr, and the inward and outward external slants share one value.
            myJ.Internal_hr = i_hr
            myJ.Internal_t = i_tbot
            myJ.Internal_slant = i_tsb
            myJ.External_hr = i_hseat
            myJ.External_hst = i_hsb
            myJ.External_t = i_tbot
            myJ.External_slantIn = i_sl
            myJ.External_slantOut = i_sl
            myJ.External_JointIsInternal = True
            myJ.TYPE = 1
            myJ.External_tOUT = i_tOut
            myJ.External_hInsert = i_hInsert
            myJ.External_tInsert = i_tInsert
            myJ.External_Chamfer = i_chamfer
            myJ.Internal_Chamfer = i_chamfer
            myJ.External_HasChamfer = True
            Return myJ
        End Function
        ''' <summary>
        ''' Checks for a tunnel instance if all the ring sets have the same diameter and thickness with the section's properties
        ''' </summary>
        Public Shared Function CheckTunnelInstanceRingsForConsistency(ByRef T As TunnelInstance, ByRef P3 As Project3D_Deep, ByRef myMSG As String) As Boolean
            ' Returns True when anything is inconsistent and the caller should halt, and False
            ' otherwise. myMSG is cleared first so it carries only this call's findings.
            myMSG = ""
            Dim MySec As TunnelSection = TunnelSection.ReturnBasedOnTag(T.SectionTag, P3.TunnelSections)
            ' A non-circular section is reported at once and no ring set is examined.
            If MySec.SHAPE_TYPE <> 0 Then
                myMSG = "Tunnel section " & MySec.Name & " is not circular"
                Return True
            End If
            Dim rc_lining As reinforcedConcreteLining = Nothing
            ' An index out of range, or an entry that cannot be taken as reinforcedConcreteLining,
            ' lands in Catch. That leaves rc_lining Nothing and skips every thickness check below,
            ' while the message alone still makes the result True.
            Try
                rc_lining = P3.Linings(MySec.LiningId_final)
            Catch ex As Exception
                myMSG &= "Final tunnel lining of section " & MySec.Name & " is not concrete or not defined" & vbNewLine
            End Try
            ' The rings must match the section diameter less the initial lining on both sides: r =
            ' 3.5 with heq = 0.25 gives 7.0 - 0.5 = 6.5.
            Dim SectionTunnelDdn As Double = MySec.r * 2
            If MySec.HAS_INITIAL_PROP Then
                SectionTunnelDdn -= P3.Linings(MySec.LiningId_Initial).heq * 2
            End If

            Dim C1 As Integer = 0
            ' C1 counts every ring set, including those whose template tag is not found, so set
            ' numbers in messages equal each set's 1-based position in T.Rings.
            For Each MyR In T.Rings
                Dim TRT As TunnelRingTemplate = TunnelRingTemplate.ReturnFromTag(P3.TunnelData.RINGTEMPLATES, MyR.TUNNEL_RING_TEMPLATE_TAG)
                C1 += 1
                If TRT Is Nothing Then Continue For
                ' The comparison is exact, so a diameter differing only by rounding is still
                ' reported.
                If TRT.D <> SectionTunnelDdn Then
                    myMSG &= "Tunnel ring template for set " & C1 & " and section have different diameters" & vbNewLine
                End If
                If rc_lining IsNot Nothing Then
                    ' Thickness is checked as the lining's Wc against the template's T.
                    If rc_lining.Wc <> TRT.T Then
                        myMSG &= "Tunnel ring template for set " & C1 & " and section have different thickness" & vbNewLine
                    End If
                End If
            Next
            If myMSG <> "" Then Return True 'there are errors, halt from progress
            Return False
        End Function
        ''' <summary>
        ''' Corrects the tunnel instance ring information holder inconsistency.Meaning that the tunnel section ccontrolling ring information (thickness and diameter)
        ''' is changed as necessary and new lining section for concrete, if required, is added to the project.
        ''' </summary>
        Public Shared Sub GenerateProjectSectionsForTunnelInstanceRingsCnsistency(ByRef T As TunnelInstance, ByRef P3 As Project3D_Deep)
            ' Changes are made by adding sections and linings to P3, then re-pointing T.SectionTag
            ' and the section's LiningId_final.
            Dim MySec As TunnelSection = TunnelSection.ReturnBasedOnTag(T.SectionTag, P3.TunnelSections)
            Dim RCL As Integer
            Dim SectionTunnelDdn As Double = MySec.r * 2
            ' InitialLiningT is twice the initial lining's heq. It is subtracted to get the clear
            ' diameter and added back when a ring diameter becomes a section radius.
            Dim InitialLiningT As Double = 0
            If MySec.HAS_INITIAL_PROP Then
                InitialLiningT = P3.Linings(MySec.LiningId_Initial).heq * 2
            End If
            SectionTunnelDdn -= InitialLiningT
            ' WasCircular becomes True once T points at a circular section created by this call;
            ' after that, the diameter loop edits that section in place instead of cloning again.
            Dim WasCircular As Boolean
            If MySec.SHAPE_TYPE <> 0 Then
                'the reference tunnel section for this profile is not circular. Clone and make it circular
                Dim NewSEC As New TunnelSection(False)
                ' The instance is moved to a circular copy, leaving the original non-circular
                ' section in P3.TunnelSections as it was.
                NewSEC = MySec.Clone(False)
                NewSEC.Tag = TunnelSection.GetNextTag
                NewSEC.SHAPE_TYPE = 0
                NewSEC.Name = "New tunnel section"
                P3.TunnelSections.Add(NewSEC)
                'assign this section to the instance
                T.SectionTag = NewSEC.Tag
                RCL = MySec.LiningId_final
                SectionTunnelDdn = NewSEC.r * 2 - InitialLiningT
                WasCircular = True
            Else
                RCL = MySec.LiningId_final
            End If

            Dim WasThicknessFound As Boolean = True
            Dim NewConcreteSection As reinforcedConcreteLining
            ' A copy of the current final lining is taken so that a changed thickness can be added
            ' as a new lining. If none can be obtained, a fresh lining with Ws = 10 is appended at
            ' once and RCL points at it. WasThicknessFound = False then marks that this object is
            ' already in P3.Linings and may be edited in place.
            Try
                NewConcreteSection = P3.Linings(RCL).copyme
            Catch ex As Exception
                NewConcreteSection = New reinforcedConcreteLining
                NewConcreteSection.concId = 0
                NewConcreteSection.steelrebarId = 0
                NewConcreteSection.name = "Segmental lining"
                NewConcreteSection.Ws = 10
                WasThicknessFound = False 'no concrete section, no thiuckness found
                P3.Linings.Add(NewConcreteSection)
                RCL = P3.Linings.Count - 1
            End Try

            Dim C1 As Integer = 0
            Dim ChangedSectionDiameter As Boolean = False
            For Each MyR In T.Rings
                Dim TRT As TunnelRingTemplate = TunnelRingTemplate.ReturnFromTag(P3.TunnelData.RINGTEMPLATES, MyR.TUNNEL_RING_TEMPLATE_TAG)
                C1 += 1
                If TRT Is Nothing Then Continue For
                ' Only the first ring set whose diameter differs changes the section. With sets of
                ' 6.5, 6.8 and 7.0 against a clear diameter of 6.5, the 6.8 set sets the radius
                ' and 7.0 is ignored.
                If ChangedSectionDiameter Then Continue For 'no preference is given. The first encountered is used as the controlling diameter
                If TRT.D <> SectionTunnelDdn Then
                    If WasCircular Then
                        ' The radius puts the initial lining back: a template D of 6.5 with
                        ' InitialLiningT 0.5 gives r = (6.5 + 0.5) / 2 = 3.5.
                        TunnelSection.ReturnBasedOnTag(T.SectionTag, P3.TunnelSections).r = (TRT.D + InitialLiningT) / 2
                    Else
                        ' A circular section not yet cloned is copied first, so the section T
                        ' originally referenced keeps its radius.
                        Dim NewSEC As New TunnelSection(False)
                        NewSEC = MySec.Clone(False)
                        NewSEC.Tag = TunnelSection.GetNextTag
                        NewSEC.SHAPE_TYPE = 0
                        NewSEC.Name = "New tunnel section"
                        NewSEC.r = (TRT.D + InitialLiningT) / 2
                        P3.TunnelSections.Add(NewSEC)
                        'assign this section to the instance
                        T.SectionTag = NewSEC.Tag
                        WasCircular = True
                    End If
                    ChangedSectionDiameter = True
                End If
            Next
            ' This loop does not stop at the first mismatch. Each differing T overwrites Ws on the
            ' same lining object, so Ws ends equal to the T of the last ring set that has a
            ' template.
            For Each MyR In T.Rings
                Dim TRT As TunnelRingTemplate = TunnelRingTemplate.ReturnFromTag(P3.TunnelData.RINGTEMPLATES, MyR.TUNNEL_RING_TEMPLATE_TAG)
                C1 += 1
                If TRT Is Nothing Then Continue For
                If TRT.T <> NewConcreteSection.Ws Then
                    If WasThicknessFound = False Then
                        NewConcreteSection.Ws = TRT.T
                    Else
                        ' On the first mismatch, the copy of the existing lining (not yet in the
                        ' list) is renamed after that thickness and appended. The lining at the
                        ' old index is left as it was, and later mismatches edit the appended
                        ' copy.
                        NewConcreteSection.Ws = TRT.T
                        NewConcreteSection.name = "RC Lining " & TRT.T
                        P3.Linings.Add(NewConcreteSection)
                        WasThicknessFound = False
                        RCL = P3.Linings.Count - 1
                    End If
                End If
            Next
            ' The index is stored on whichever section T now references, which is the original
            ' only when no clone was made. If every thickness matched, the copy is discarded and
            ' RCL still names the original lining.
            TunnelSection.ReturnBasedOnTag(T.SectionTag, P3.TunnelSections).LiningId_final = RCL
        End Sub

    End Class

    ''' <summary>
    ''' Project-wide store for segmental tunnel lists and scalar factors, which are written, read,
    ''' cloned and unit-converted together.
    ''' </summary>
    Public Class TunnelSegmentSectionHolder
        Public PANELS As New List(Of SegmentalLining)
        Public JOINTS As New List(Of SegmentalJoint)
        Public RINGTEMPLATES As New List(Of TunnelRingTemplate)
        Public TBMPROFILES As New List(Of TBMprofile)
        Public LOADCOMBS As New List(Of SegmentalLiningLoadComb)
        ''' <summary>
        ''' These defaults stay in force until ReadXML finds an element of the same name.
        ''' </summary>
        Public ReduceConcreteForTBMinstallCheck As Double = 0.8
        Public LoadFactorForSegmentalLiningHanging As Double = 1.4
        Public LoadFactorForGasketSealChecks As Double = 1.4
        Public GASKETS As New List(Of TunnelGasket) 'the gaskets used in each Ring Template
        Public MinSegmentEccentricity As Double = 0

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelSegmentSectionHolder")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' The names passed for each list, and the scalar element names, match the Case labels
            ' in ReadXML, which does not depend on element order.
            SegmentalJoint.WriteXMLlist(w, JOINTS, "List", "JOINTS")
            SegmentalLining.WriteXMLlist(w, PANELS, "List", "PANELS")
            TunnelRingTemplate.WriteXMLlist(w, RINGTEMPLATES, "List", "RINGTEMPLATES")
            TBMprofile.WriteXMLlist(w, TBMPROFILES, "List", "TBMPROFILES")
            SegmentalLiningLoadComb.WriteXMLlist(w, LOADCOMBS, "List", "LOADCOMBS")
            ' Doubles are turned into text implicitly here and parsed back with CDbl in ReadXML,
            ' both following the current culture.
            w.WriteElementString("ReduceConcreteForTBMinstallCheck", ReduceConcreteForTBMinstallCheck)
            TunnelGasket.WriteXMLlist(w, GASKETS, "List", "GASKETS")
            w.WriteElementString("LoadFactorForSegmentalLiningHanging", LoadFactorForSegmentalLiningHanging)
            w.WriteElementString("LoadFactorForGasketSealChecks", LoadFactorForGasketSealChecks)
            w.WriteElementString("MinSegmentEccentricity", MinSegmentEccentricity)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' Elements are matched by LocalName in any order. Unknown names are ignored, missing
            ' scalars keep their current values, and lists are filled through ReadXMLlist into the
            ' lists this object already holds.
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "JOINTS" : SegmentalJoint.ReadXMLlist(x.ChildNodes, JOINTS)
                    Case "PANELS" : SegmentalLining.ReadXMLlist(x.ChildNodes, PANELS)
                    Case "RINGTEMPLATES" : TunnelRingTemplate.ReadXMLlist(x.ChildNodes, RINGTEMPLATES)
                    Case "TBMPROFILES" : TBMprofile.ReadXMLlist(x.ChildNodes, TBMPROFILES)
                    Case "LOADCOMBS" : SegmentalLiningLoadComb.ReadXMLlist(x.ChildNodes, LOADCOMBS)
                    Case "ReduceConcreteForTBMinstallCheck" : ReduceConcreteForTBMinstallCheck = CDbl(x.InnerText)
                    Case "LoadFactorForSegmentalLiningHanging" : LoadFactorForSegmentalLiningHanging = CDbl(x.InnerText)
                    Case "LoadFactorForGasketSealChecks" : LoadFactorForGasketSealChecks = CDbl(x.InnerText)
                    Case "GASKETS" : TunnelGasket.ReadXMLlist(x.ChildNodes, GASKETS)
                    Case "MinSegmentEccentricity" : MinSegmentEccentricity = CDbl(x.InnerText)
                End Select
            Next
        End Sub

        Public Function Clone() As TunnelSegmentSectionHolder
            ' New lists are built from each element's own Clone, so the copy and this holder do
            ' not share list objects; the flags passed differ by type and are kept as shown.
            Dim myT As New TunnelSegmentSectionHolder
            For Each xJ In PANELS
                myT.PANELS.Add(xJ.Clone(True))
            Next
            For Each xJ In JOINTS
                myT.JOINTS.Add(xJ.Clone(True))
            Next
            For Each xJ In RINGTEMPLATES
                myT.RINGTEMPLATES.Add(xJ.Clone(True, True))
            Next
            For Each xJ In LOADCOMBS
                myT.LOADCOMBS.Add(xJ.Clone(False))
            Next
            For Each xJ In TBMPROFILES
                myT.TBMPROFILES.Add(xJ.Clone(True))
            Next
            myT.ReduceConcreteForTBMinstallCheck = ReduceConcreteForTBMinstallCheck
            myT.LoadFactorForSegmentalLiningHanging = LoadFactorForSegmentalLiningHanging
            myT.LoadFactorForGasketSealChecks = LoadFactorForGasketSealChecks
            For Each xJ In GASKETS
                myT.GASKETS.Add(xJ.Clone(True))
            Next
            myT.MinSegmentEccentricity = MinSegmentEccentricity
            Return myT
        End Function

        Public Sub SetDefaultCombs()
            ' Discards any existing combinations and installs four defaults in order: SLS, ULS,
            ' then the operating and maximum seismic ones.
            LOADCOMBS.Clear()
            LOADCOMBS.Add(SegmentalLiningLoadComb.SetSLS)
            LOADCOMBS.Add(SegmentalLiningLoadComb.SetULS)
            LOADCOMBS.Add(SegmentalLiningLoadComb.SetFactorsSeismicOperatingDesignEQ)
            LOADCOMBS.Add(SegmentalLiningLoadComb.SetFactorsSeismicMaxDesignEQ)
        End Sub

        Public Function LF_Bursting() As Double
            ' The bursting factor is at least 1.2 and rises to the largest TBMramShoe among
            ' combinations that are neither seismic nor SLS. For example, an ULS TBMramShoe of 1.5
            ' gives 1.5, while 1.1 leaves 1.2.
            LF_Bursting = 1.2
            For Each cmb In LOADCOMBS
                If cmb.IsEQ = False And cmb.IsSLS = False Then
                    LF_Bursting = Math.Max(LF_Bursting, cmb.TBMramShoe)
                End If
            Next
        End Function

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean, ByVal MyUnew As Integer)
            ' Each child converts itself; only the TBM profiles also receive MyUnew.
            For Each iP In PANELS
                iP.ModifyUnits(U, DoRound)
            Next
            For Each iP In JOINTS
                iP.ModifyUnits(U, DoRound)
            Next
            For Each iP In RINGTEMPLATES
                iP.ModifyUnits(U, DoRound)
            Next
            For Each iP In TBMPROFILES
                iP.ModifyUnits(U, DoRound, MyUnew)
            Next
            ' MinSegmentEccentricity is scaled by Dx and, when rounding, kept to three more
            ' decimals than rDx.
            MinSegmentEccentricity *= U.Dx
            If DoRound Then MinSegmentEccentricity = Math.Round(MinSegmentEccentricity, U.rDx + 3)
        End Sub
    End Class

    Partial Public Class SegmentalJointResultHolder
        Public RingIndex As Integer 'the Index of the RingTemplate in the Project3D_Tunnel.TunnelRingTemplates
        Public RingTemplate As String 'that string needs to be updated whenever the Ring Templates ID is renamed
        ''' <summary>
        ''' These flags are Shared, so one setting applies to every result holder.
        ''' </summary>
        Public Shared ShowAllResults As Boolean
        Public Shared ShowJointRotations As Boolean
        Public Shared ShowSoilLoss As Boolean
        Public Shared ShowFlowRate As Boolean
        'These three variables are stored in the outer radius
        Public ContactResistance As Double 'that variable is stored in the outer radius
        Public ContactTBMstress As Double 'that variable is stored in the outer radius
        Public RAT_ContactStress As Double 'that variable is stored in the outer radiusa

        Public BurstForceVertical As Double
        Public BurstForceCircumferencial As Double
        Public MinReinfBurstingLong As Double
        Public MinReinfBurstingRadial As Double

        Public EdgeShearStressMax As Double 'maximum shear stress of Concrete on the Joint Edge (at the support positions)
        Public HoopEdgeConcreteShearStrength As Double ' the Joint Contact Hoop Shear strength of concrete

        Public MTmax As Double 'Tangential Moment at the critical joint due to stability
        ''' <summary>
        ''' Both torsion safety factors start at -1 rather than 0, and ResetTBMchecks restores -1.
        ''' </summary>
        Public FSTorsion_Friction As Double = -1 'factor of safety against Torsion for the Friction Force
        Public FSTorsion_ConcreteShear As Double = -1 'factor of safety against Torsion for the Concrete Shear
        Public MTmaxVc As Double 'Tangential Moment at the critical joint as carried by Vc

        Public GasketResults As New List(Of TunnelGasketResults)
        Public ErectionBoltResults As New List(Of TunnelTopPanelHangingBoltResults)
        Public MyXML As New MyXML_Result
        Public L As New List(Of SegmentalJointResults)

        Public Function ReturnMaxJointStress() As Double 'Max Joint Resistance as optained from the Values bacl analysis
            ' Keeps the largest value Mod_Math.Array_FindMax returns for each result's RT.st,
            ' starting from 0, so an empty L gives 0 and negative maxima never show.
            ReturnMaxJointStress = 0
            For Each iL In L
                ReturnMaxJointStress = Math.Max(ReturnMaxJointStress, Mod_Math.Array_FindMax(iL.RT.st, -1))
            Next
        End Function

        Public Sub ResetTBMchecks()
            ' Clears only the TBM contact, bursting and torsion results and replaces MyXML with an
            ' empty one. GasketResults, ErectionBoltResults and the joint results in L are left
            ' untouched.
            ContactResistance = 0
            ContactTBMstress = 0
            RAT_ContactStress = 0
            BurstForceVertical = 0
            BurstForceCircumferencial = 0
            MinReinfBurstingLong = 0
            MinReinfBurstingRadial = 0
            MTmax = 0 'Tangential Moment at the critical joint due to stability
            FSTorsion_Friction = -1 'factor of safety against Torsion for the Friction Force
            FSTorsion_ConcreteShear = -1 'factor of safety against Torsion for the Concrete Shear
            MTmaxVc = 0 'Tangential Moment at the critical joint as carried by Vc
            MyXML = New MyXML_Result
        End Sub

    End Class

End Module
