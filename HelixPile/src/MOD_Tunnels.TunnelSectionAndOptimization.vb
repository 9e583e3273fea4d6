' Proposes optimized reinforcement for tunnel linings and holds the tunnel cross-section type.
' OptimizeTunnelInstanceLining gathers candidate tunnel instances from the requested design
' section and from other calculated ones. It picks the candidate with the highest stress check
' outside the requested tunnel's lining sections and hands it to OptimizeTunnelInstanceLiningBase,
' which resizes reinforcement section by section with RCsolver. TunnelSection stores shape
' dimensions and lining ids, rebuilds a 25-point circular mesh and generic section from its
' radius, and round-trips itself through XML. A shared counter supplies tags; GetNextTag advances
' it and reading sections back overwrites it.
Partial Module MOD_Tunnels

    ''' <summary>
    ''' Returns True when the base optimizer proposes at least one new lining, and False when nDES
    ''' is not calculated or nothing was proposed. Only the existence of proposals is reported; the
    ''' proposed linings themselves are not returned from here.
    ''' </summary>
    Public Function OptimizeTunnelInstanceLining(ByRef iTUNNEL As Integer, ByRef nDES As Integer, ByRef P3 As Project3D_Deep) As Boolean

        'Verify if DS is calculted...
        If P3.DesignSections(nDES).IsCalculated = False Then
            Return False
        End If

        'Search Optimization selection
        Dim iSect As New List(Of Integer)
        Dim iDS As New List(Of Integer)
        Dim ExceptSections As New List(Of Integer) 'See Below... (any new Section other than the exceptions)

        'Select optimization section...
        iDS.Add(nDES)
        iSect.Add(iTUNNEL)

        ' ExceptSections collects the distinct lining section ids already used by the requested
        ' tunnel. Other tunnels become candidates only through results on sections outside this
        ' set.
        Dim DS As DesignSection = P3.DesignSections(nDES)
        For Each tr In DS.TunnelInstances(iTUNNEL).TunnelResults
            If ExceptSections.Contains(tr.sectionId) = False Then
                ExceptSections.Add(tr.sectionId)
            End If
        Next

        ' Each result of another tunnel on an outside section adds one candidate entry, so a
        ' tunnel with three such results is listed three times. The repeats only repeat the same
        ' max comparison.
        If DS.TunnelInstances.Count > 1 Then
            For i = 0 To DS.TunnelInstances.Count - 1
                If i = iTUNNEL Then Continue For
                For Each tr In DS.TunnelInstances(i).TunnelResults
                    If ExceptSections.Contains(tr.sectionId) = False Then
                        iDS.Add(nDES)
                        iSect.Add(i)
                    End If
                Next
            Next
        End If



        ' GetUpperBound(0) > 0 means at least two design sections exist; with a single one there
        ' is nothing else to scan.
        If P3.DesignSections.GetUpperBound(0) > 0 Then

            For jDS = 0 To P3.DesignSections.GetUpperBound(0)
                If jDS <> nDES Then
                    ' Only calculated design sections are searched, since their tunnel results
                    ' feed ReturnMaxStressCheck.
                    If P3.DesignSections(jDS).IsCalculated = True Then
                        If P3.DesignSections(jDS).TunnelInstances.Count > 0 Then
                            For i = 0 To P3.DesignSections(jDS).TunnelInstances.Count - 1
                                For Each tr In P3.DesignSections(jDS).TunnelInstances(i).TunnelResults
                                    If ExceptSections.Contains(tr.sectionId) = False Then
                                        iDS.Add(jDS)
                                        iSect.Add(i)
                                    End If
                                Next

                            Next
                        End If
                    End If
                End If
            Next
        End If

        ' Defaults to the requested tunnel, so when there is no other candidate it is optimized
        ' directly.
        Dim fSect As Integer = iSect.Item(0)
        Dim fDS As Integer = iDS.Item(0)

        If iSect.Count > 1 Then
            ' Keeps the candidate with the largest stress check over sections outside
            ' ExceptSections. The comparison is strict: with checks 0.8, 0.9, 0.9 the second entry
            ' is chosen and the third is passed over.
            Dim maxStressCheck As Double = P3.DesignSections(fDS).TunnelInstances(fSect).ReturnMaxStressCheck(ExceptSections)
            Dim localStressCheck As Double = 0
            For i = 1 To iDS.Count - 1
                localStressCheck = P3.DesignSections(iDS.Item(i)).TunnelInstances(iSect.Item(i)).ReturnMaxStressCheck(ExceptSections)

                If localStressCheck > maxStressCheck Then
                    maxStressCheck = localStressCheck
                    fSect = iSect.Item(i)
                    fDS = iDS.Item(i)
                End If
            Next
        End If

        ' SectReplace receives the ids of the sections whose optimization succeeded.
        Dim SectReplace As New List(Of Integer)
        Dim FinalLining As List(Of LiningSection) = _
            OptimizeTunnelInstanceLiningBase(P3.DesignSections(fDS).TunnelInstances(fSect), P3.DesignSections(fDS), P3, SectReplace)

        If FinalLining IsNot Nothing Then 'There are new Linings proposed
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs RCsolver on each distinct lining section of T and returns a modified copy of every
    ''' lining it could optimize, or Nothing when none succeeded. Ids of the optimized sections are
    ''' appended to iSECREPLACE.
    ''' </summary>
    Public Function OptimizeTunnelInstanceLiningBase(ByRef T As TunnelInstance, ByRef DS As DesignSection, _
                                                     ByRef P3 As Project3D_Deep, ByRef iSECREPLACE As List(Of Integer)) As List(Of LiningSection)

        If DS.IsCalculated = False Then 'That is to ensure that all data are ok
            Return Nothing
        End If

        ' Reinforcement ratio bounds passed to RCsolver as frcmin and frcmax. For UnitSystem above
        ' 1 they are rescaled by ConvLD; a ConvLD of 100 would make them 0.6 and 3.2.
        Dim frcmin As Double = 0.25
        Dim frcmax As Double = 1.25

        If DS.ProjectInfo.UnitSystem > 1 Then
            frcmin = 0.006 * DS.ProjectInfo.ConvLD
            frcmax = 0.032 * DS.ProjectInfo.ConvLD
        End If

        ' Largest and smallest bar spacing, used to derive BeamW and BeamH. Both are rescaled by
        ' ConvLD for UnitSystem above 1.
        Dim BeamSpaceMAX As Double = 12
        Dim BeamSpaceMIN As Double = 3

        If P3.GeneralInfo.UnitSystem > 1 Then
            BeamSpaceMAX = P3.GeneralInfo.ConvLD * 0.25
        End If

        If P3.GeneralInfo.UnitSystem > 1 Then
            BeamSpaceMIN = P3.GeneralInfo.ConvLD * 0.1
        End If

        Dim ReturnLining As New List(Of LiningSection)

        ' Starting values only; both are recomputed from the section width before each RCsolver
        ' call.
        Dim BeamW As Double = 1
        Dim BeamH As Double = 4

        Dim TBMwireMeshTunnel As Double = 0 'When TBM go outside of bar (below 0 no reinforcement)
        ' -1 marks that no TBM spacing limit applies. It is reset to -1 for every concrete section
        ' before the rings are examined.
        Dim maxTBMwirespace As Double = -1

        Dim ListSections As New List(Of Integer)
        Dim ListTSidx As New List(Of Integer)

        Dim IDX As Integer = -1
        ' Keeps one result per lining section, the one with the largest StressCheckMax, with
        ' earlier results winning ties. For example, sectionIds 2, 5, 2 with StressCheckMax 0.4,
        ' 0.9, 0.7 give ListSections {2, 5} and ListTSidx {2, 1}.
        For Each TS As TunnelSegmentResults In T.TunnelResults
            IDX += 1
            If ListSections.Contains(TS.sectionId) Then
                'Here we search the best selection between two different TS having the same sectionId
                Dim LISTidx As Integer = ListSections.IndexOf(TS.sectionId)
                Dim TSappo As TunnelSegmentResults = T.TunnelResults.Item(ListTSidx.Item(LISTidx))
                If TS.StressCheckMax > TSappo.StressCheckMax Then
                    'THE LATESTE TS IS BETTER: So We replace
                    ListTSidx(LISTidx) = IDX
                End If
            Else
                'Add New...
                ListSections.Add(TS.sectionId)
                ListTSidx.Add(IDX)
            End If
        Next

        For idx = 0 To ListTSidx.Count - 1

            'ANALYSIS RANGE OR CRITICAL PARAMETERS
            Dim TSglob As TunnelSegmentResults = T.TunnelResults.Item(ListTSidx.Item(idx))
            ' P3.Linings is indexed by sectionId directly, so every section id must be a valid
            ' index into it.
            Dim L As LiningSection = P3.Linings(TSglob.sectionId)

            ' Finds the point where each of the two stress-check families, MST and PST, peaks.
            Dim ipointMST As Integer = Mod_Math.Array_FindMaxPoint(TSglob.StressCheckMaxMST)
            Dim ipointPST As Integer = Mod_Math.Array_FindMaxPoint(TSglob.StressCheckMaxPST)

            Dim MSTwireMeshTunnel As Double = 0
            ' Only lining types 0 and 1 are optimized; type 3 and any other type add nothing to
            ' the result.
            Select Case L.type
                Case 0, 1 'Concrete Shotcrete, wireMesh
                    maxTBMwirespace = -1

                    ' When rings are present, half of the tunnel's minimum TBM reinforcement
                    ' becomes the spacing limit passed to the solver.
                    If T.Rings.Count > 0 Then

                        'Search for Max TBM reinforcement in the ring (Consider Measured from Intrados-Edge - in meter ())
                        maxTBMwirespace = 0.5 * T.ReturnMinTBMreinf 'Consider Measured from Intrados-Edge - in meter ()

                        T.ReturnMinSealBurstReinforcement()

                    End If


                    ' The governing point is the MST peak unless the PST peak is strictly larger;
                    ' ties stay with MST.
                    Dim ipoint As Integer = ipointMST
                    Dim ValMax As Double = TSglob.StressCheckMaxMST(ipointMST)

                    If TSglob.StressCheckMaxPST(ipointPST) > TSglob.StressCheckMaxMST(ipointMST) Then
                        ipoint = ipointPST
                        ValMax = TSglob.StressCheckMaxPST(ipointPST)
                    End If

                    ' A peak at or below zero means no positive demand on this section, so it is
                    ' skipped without a proposal.
                    If ValMax <= 0 Then Continue For

                    ' FSCLS is set only from the stage-0 wall safety factor at the governing
                    ' point. When UseWallFS is False it keeps the Double default of 0.
                    Dim FSCLS As Double

                    If DS.Staging(0).S(ipoint).UseWallFS = True Then
                        FSCLS = DS.Staging(0).S(ipoint).FS_STR_Wall
                    End If

                    Dim c As ConcreteSection = P3.Linings(TSglob.sectionId).getconcreteSection
                    ' The concrete code index always comes from design section 0, not from DS.
                    Dim index_concreteCode As Integer = P3.DesignSections(0).ConcCodeIndex

                    ' Strengths must be set and converted to the code's design values before the
                    ' solver runs, because the solver reads them from c.
                    c.SetFcFy(P3.Concrete, P3.RebarSteel)
                    c.Pass_Fcd_Fyd(ConcreteCodes(index_concreteCode))

                    ' Per-width limits become section values by multiplying by the width Bf and by
                    ' ConvDX. A positive seal-burst value replaces the TBM limit when it is
                    ' larger. For example, Bf = 1, ConvDX = 1, a TBM limit of 0.2 and a seal-burst
                    ' value of 0.3 give 0.3.
                    MSTwireMeshTunnel = T.ReturnMinSealBurstReinforcement

                    If maxTBMwirespace > 0 Then maxTBMwirespace *= (c.Bf * DS.ProjectInfo.ConvDX)
                    If MSTwireMeshTunnel > 0 Then
                        MSTwireMeshTunnel *= (c.Bf * DS.ProjectInfo.ConvDX)
                        maxTBMwirespace = Math.Max(MSTwireMeshTunnel, maxTBMwirespace)
                    End If

                    ' Two load cases share FSCLS. They use the rows of Mi holding the largest and
                    ' the smallest moment in column ipoint, each paired with its axial force from
                    ' Ni.
                    Dim FS() As Double = New Double(1) {}
                    Dim ML() As BeamLoad = New BeamLoad(1) {}
                    Dim ip As Integer = DoubleArray_FindMaxPoint(TSglob.Mi, ipoint)
                    Dim ip2 As Integer = DoubleArray_FindMinPoint(TSglob.Mi, ipoint)

                    Mod_Math.ArraySetVal(FS, FSCLS)

                    ' Moments and axial forces are scaled by Bf * ConvDX, like the spacing limits,
                    ' so loads and limits refer to the same section width.
                    ML(0).Mx = TSglob.Mi(ip, ipoint) * c.Bf * DS.ProjectInfo.ConvDX
                    ML(0).P = TSglob.Ni(ip, ipoint) * c.Bf * DS.ProjectInfo.ConvDX
                    ML(1).Mx = TSglob.Mi(ip2, ipoint) * c.Bf * DS.ProjectInfo.ConvDX
                    ML(1).P = TSglob.Ni(ip2, ipoint) * c.Bf * DS.ProjectInfo.ConvDX

                    Dim RCC As New RCsolver


                    ' BeamW and BeamH are the width divided by the largest and the smallest
                    ' spacing; Bf = 12 with spacings 12 and 3 gives 1 and 4.
                    BeamW = c.Bf / BeamSpaceMAX
                    BeamH = c.Bf / BeamSpaceMIN


                    ' After a successful call, the code reads the chosen reinforcement back from
                    ' c.RStop and c.RSbot.
                    Dim succOps As Boolean = RCC.OptimizeConcreteSection(c, False, ConcreteCodes(index_concreteCode), index_concreteCode, _
                                                               DS.ExamineHighSeismicReinfRequire, DS.ProjectInfo, 1, False, FS, ML, _
                                                                         frcmin, frcmax, _
                                                                         P3.RebarSteel, P3.Concrete, _
                                                                         Nothing, DS.SizeStandard, False, True, BeamW, BeamH, maxTBMwirespace, False)
                    If succOps = True Then
                        iSECREPLACE.Add(TSglob.sectionId)

                        ' The proposal is a copy of the current lining, held as
                        ' reinforcedConcreteLining, whose wire meshes are replaced by the solver's
                        ' bars.
                        Dim nuovo As reinforcedConcreteLining = P3.Linings(TSglob.sectionId).copyme
                        c.RStop(0).UseSpacing = True
                        ' Spacing is the width over the bar count, rounded to one more decimal
                        ' than RoundDX; Bf = 1, N = 8 and RoundDX = 2 give 0.125.
                        c.RStop(0).Space = Math.Round(c.Bf / c.RStop(0).N, DS.ProjectInfo.RoundDX + 1)

                        ' The top bars replace the first mesh. The bottom bars replace the second
                        ' mesh only when the lining has exactly two meshes.
                        If nuovo.WireMesh.Count > 0 Then nuovo.WireMesh.Item(0) = c.RStop(0)

                        If nuovo.WireMesh.Count = 2 Then
                            c.RSbot(0).UseSpacing = True
                            c.RSbot(0).Space = Math.Round(c.Bf / c.RSbot(0).N, DS.ProjectInfo.RoundDX + 1)
                            nuovo.WireMesh.Item(1) = c.RSbot(0)
                        End If

                        ReturnLining.Add(nuovo)
                    End If
                Case 3

            End Select
        Next

        ' An empty list is returned as Nothing, which OptimizeTunnelInstanceLining reads as no
        ' proposal.
        If ReturnLining.Count > 0 Then
            Return ReturnLining
        Else
            Return Nothing
        End If
    End Function

    Partial Class TunnelSection
        Public Name As String

        Public Tag As String

        ''' <summary>
        ''' Holds one of the SHAPE_ constants below; the Integer default of 0 is SHAPE_CIRCULAR.
        ''' </summary>
        Public SHAPE_TYPE As Integer 'CIRCULAR by default
        Public Const SHAPE_CIRCULAR As Integer = 0
        Public Const SHAPE_BOX As Integer = 1
        Public Const SHAPE_HORSESHOE As Integer = 2
        Public Const SHAPE_OVAL As Integer = 3
        Public Const SHAPE_USER As Integer = 4

        ''' <summary>
        ''' Radius read by UpdateCircularAnalysisSection; a value of 0 or less leaves the generic
        ''' section as it was.
        ''' </summary>
        Public r As Double

        ''' <summary>
        ''' When True, the circular segment also carries LiningId_Initial ahead of the final lining.
        ''' </summary>
        Public HAS_INITIAL_PROP As Boolean = False

        Public b As Double
        Public H As Double
        Public rH As Double
        Public rV As Double

        Public HAS_hor_base As Boolean = False

        Public LiningId_Initial As Integer

        Public LiningId_final As Integer        'Final Lining (or generic if no function of s is request)

        Public LiningId_roof As Integer
        Public LiningId_wall As Integer

        Public LiningId_base As Integer

        Public Const MAT_CONC As Integer = 0
        Public Const MAT_STEEL As Integer = 1

        Public Yr As Double

        Public Permeability As Double = 0.0000000001 '    (1 * 10 ^ (-10))

        Public GenericSection As New genericTunnelSection

        'Filler
        Public HasTunnelFiller As Boolean
        Public TunnelFiller As New TunnelFillerSettings

        ''' <summary>
        ''' A tag comes from the shared counter only when SetNextTag is True. Clone and the XML
        ''' reader pass False, then either set Tag themselves or leave it Nothing.
        ''' </summary>
        Public Sub New(ByVal SetNextTag As Boolean)
            'Set Next Tag if required
            If SetNextTag = True Then
                Me.Tag = GetNextTag()
            End If
        End Sub

        ''' <summary>
        ''' UnitSystem 1 gets a radius of 10 and its own permeability; every other value gets a
        ''' radius of 3. The generic section is then rebuilt from the new radius, replacing any
        ''' previous one.
        ''' </summary>
        Public Sub SetDefault(ByRef MyI As ProjectInformation)

            'Default circular tunnel parameters (radius by unit system)
            If MyI.UnitSystem = 1 Then
                Me.r = 10
                Me.Name = "20 ft diam. Circular tunnel"
                Me.Permeability = 0.00000000035  'm/second 
            Else
                Me.r = 3
                Me.Name = "6m diam. Circular tunnel"
                Me.Permeability = 0.0000000001 'm/second
            End If

            Me.HAS_INITIAL_PROP = False

            UpdateCircularAnalysisSection(Me)


        End Sub


#Region "Shape Analysis"

        ''' <summary>
        ''' Rebuilds GenericSection from the radius alone, replacing the previous one; b, H, rH, rV
        ''' and the shape type play no part here.
        ''' </summary>
        Friend Sub UpdateCircularAnalysisSection(ByRef me_T As TunnelSection)

            If me_T.r > 0 Then

                'Update generic section as well
                'Update Shcedule of liners for development (developemnt will be a segment ranging from 0 to 1, sence we are modelling axiis-simmetric
                Dim ControlableSegments As New List(Of controlSegment)

                'Add Initial linings if Required
                Dim actsegment As New controlSegment
                ' Nodes are 360/25 = 14.4 degrees apart, starting at (0, -r) and running
                ' counterclockwise; with r = 3, node 1 lies at about (0.75, -2.91). A 26th node
                ' with id 0 repeats the start to close the ring.
                Dim nPointsGeneric As Integer = 25 'Used generically to mesh the tunnel bitucale or other



                For i = 0 To nPointsGeneric - 1
                    'Add Circular Segment INositial Lining
                    ' ID tobe initialized        
                    actsegment.actualsegment.n.Add( _
                        New MeshNode(i, me_T.r * Math.Cos(Math.PI / 2 - (i / nPointsGeneric) * 2 * Math.PI), _
                                              -me_T.r * Math.Sin(Math.PI / 2 - (i / nPointsGeneric) * 2 * Math.PI), 0))
                Next

                'Finally...
                'Add Circular Segment INositial Lining
                ' ID tobe initialized      
                actsegment.actualsegment.n.Add( _
                    New MeshNode(0, me_T.r * Math.Cos(Math.PI / 2), -me_T.r * Math.Sin(Math.PI / 2), 0))

                ' With HAS_INITIAL_PROP the segment carries the initial lining and then the final
                ' lining, and it is added to the list once.
                If me_T.HAS_INITIAL_PROP = True Then
                    actsegment.linings.Add(New segmentLining("Initial lining", me_T.LiningId_Initial))
                End If

                ' The final lining is added in every case, after the initial one when present.
                ' This segment is the only one in the list.
                actsegment.linings.Add(New segmentLining("Final lining", me_T.LiningId_final))
                ControlableSegments.Add(actsegment)

                'Now Add Generic Section
                'Circular Equivalent
                me_T.GenericSection = New genericTunnelSection
                ' Lmax is set to the radius, and ExPolUser receives three userSegment entries
                ' built from r.
                me_T.GenericSection.Lmax = me_T.r

                me_T.GenericSection.ExPolUser.pointlist.Add(New userSegment(me_T.r, 0))

                me_T.GenericSection.ExPolUser.pointlist.Add(New userSegment(-me_T.r, 0, me_T.r, 0, 0))

                me_T.GenericSection.ExPolUser.pointlist.Add(New userSegment(me_T.r, 0, me_T.r, 0, 0))

                me_T.GenericSection.ControlableSegmentsEx = ControlableSegments


                ' The same 26 nodes are rebuilt for the area polygon. Areas keeps this object,
                ' while polysegmentEx receives the copy made by copyme.
                Dim localPoly As New MeshPolySegment

                For i = 0 To nPointsGeneric - 1
                    'Add Circular Segment INositial Lining
                    localPoly.n.Add( _
                        New MeshNode(i, me_T.r * Math.Cos(Math.PI / 2 - (i / nPointsGeneric) * 2 * Math.PI), _
                                              -me_T.r * Math.Sin(Math.PI / 2 - (i / nPointsGeneric) * 2 * Math.PI), 0))

                Next

                'Finally...
                'Add Circular Segment INositial Lining
                ' ID tobe initialized      
                localPoly.n.Add( _
                    New MeshNode(0, me_T.r * Math.Cos(Math.PI / 2), -me_T.r * Math.Sin(Math.PI / 2), 0))


                me_T.GenericSection.Areas.Add(localPoly)
                me_T.GenericSection.polysegmentEx = localPoly.copyme

            End If
        End Sub
#End Region


#Region "Tool function to work with set of data"
        ''' <summary>
        ''' Shared by all TunnelSection instances; starting at -1 makes the first tag
        ''' TUNNEL_SECTION_0. ReadFromXML overwrites it with the stored value.
        ''' </summary>
        Public Shared NextTagNumber As Integer = -1
        Public Shared Function GetNextTag() As String
            TunnelSection.NextTagNumber = TunnelSection.NextTagNumber + 1
            Return "TUNNEL_SECTION_" & TunnelSection.NextTagNumber
        End Function

        ''' <summary>
        ''' Tag is copied only when CopyTag is True; otherwise the clone's Tag stays Nothing.
        ''' TunnelFiller and GenericSection go through their own Clone and copyme.
        ''' </summary>
        Public Function Clone(ByVal CopyTag As Boolean) As TunnelSection


            Dim ret As New TunnelSection(False)

            ret.Name = Me.Name
            ret.SHAPE_TYPE = Me.SHAPE_TYPE
            ret.HAS_INITIAL_PROP = Me.HAS_INITIAL_PROP
            ret.HAS_hor_base = Me.HAS_hor_base


            If CopyTag = True Then
                ret.Tag = Me.Tag
            End If

            ret.r = Me.r

            ret.b = Me.b
            ret.H = Me.H
            ret.rH = Me.rH
            ret.rV = Me.rV

            ret.LiningId_Initial = Me.LiningId_Initial
            ret.LiningId_final = Me.LiningId_final

            ret.LiningId_base = Me.LiningId_base
            ret.LiningId_roof = Me.LiningId_roof
            ret.LiningId_wall = Me.LiningId_wall

            ret.Permeability = Me.Permeability

            ret.HasTunnelFiller = Me.HasTunnelFiller
            ret.TunnelFiller = Me.TunnelFiller.Clone

            ret.GenericSection = Me.GenericSection.copyme

            Return ret
        End Function


        ''' <summary>
        ''' Returns an empty string when writing throws, so a failure shows up only as an empty
        ''' result.
        ''' </summary>
        Public Shared Function writeSectionsToXMLString(ByRef T As List(Of TunnelSection)) As String
            Dim ret As String
            Dim sb As New Text.StringBuilder

            Try

                Dim settings As New Xml.XmlWriterSettings()
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New System.Text.UTF8Encoding()
                Dim wt As Xml.XmlWriter = Xml.XmlWriter.Create(sb, settings)

                TunnelSection.WriteListToXML(wt, T)

                ' Flush and Close push the buffered output into sb before it is read.
                wt.Flush()
                wt.Close()


            Catch ex As Exception
                ret = ""
                Return ret
            End Try

            ret = sb.ToString
            Return ret

        End Function

        ''' <summary>
        ''' NH is cleared first, so after a failure it may be empty or hold the sections read before
        ''' the error. Only TunnelSection children of a root TunnelSections element are read, and
        ''' other elements are ignored. Any exception returns False, including a failed text
        ''' conversion inside ReadFromXML.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef NH As List(Of HelixPile.MOD_Tunnels.TunnelSection)) As Boolean

            'Currently Clear the list
            NH.Clear()

            Dim myReader As System.Xml.XmlReader
            Try

                myReader = System.Xml.XmlReader.Create(New IO.StringReader(xml))

                Dim mydoc As New Xml.XmlDocument()
                mydoc.Load(myReader)
                Dim xl = mydoc.SelectNodes("/TunnelSections")

                For Each xn As Xml.XmlNode In xl
                    Dim localname = xn.LocalName

                    Select Case localname
                        Case "TunnelSections"
                            For Each xnr As Xml.XmlNode In xn.ChildNodes

                                Dim localname2 = xnr.LocalName

                                Select Case localname2
                                    Case "TunnelSection"

                                        Dim D As New TunnelSection(False)
                                        D.ReadFromXML(xnr.ChildNodes)
                                        NH.Add(D)

                                End Select
                            Next
                    End Select

                Next

                myReader.Close()

            Catch ex As Exception
                Return False
            End Try

            Return True

        End Function


        ''' <summary>
        ''' ID becomes an attribute of the element. The element names written here must match the
        ''' cases in ReadFromXML, and values are turned into text by implicit string conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef v As Xml.XmlWriter, ByRef ID As String)
            v.WriteStartElement("TunnelSection")
            v.WriteAttributeString("ID", ID)

            v.WriteElementString("Name", Name)
            v.WriteElementString("SHAPE_TYPE", Me.SHAPE_TYPE)
            v.WriteElementString("TAG", Me.Tag)

            v.WriteElementString("r", Me.r)

            v.WriteElementString("b", Me.b)
            v.WriteElementString("H", Me.H)

            v.WriteElementString("rH", Me.rH)
            v.WriteElementString("rV", Me.rV)

            v.WriteElementString("HAS_INITIAL_PROP", Me.HAS_INITIAL_PROP)
            v.WriteElementString("HAS_hor_base", Me.HAS_hor_base)

            v.WriteElementString("LiningId_base", Me.LiningId_base)
            v.WriteElementString("LiningId_final", Me.LiningId_final)
            v.WriteElementString("LiningId_Initial", Me.LiningId_Initial)

            v.WriteElementString("LiningId_roof", Me.LiningId_roof)
            v.WriteElementString("LiningId_wall", Me.LiningId_wall)

            ' The shared counter is written with every section, so reading several sections leaves
            ' it at the last stored value.
            v.WriteElementString("NextTagNumber", TunnelSection.NextTagNumber)
            v.WriteElementString("Permeability", Me.Permeability)

            v.WriteElementString("HasTunnelFiller", Me.HasTunnelFiller)

            'Writing tunnel Generic Section
            Me.GenericSection.WriteToXML(v, ID)

            ' The filler element is written only when TunnelFiller exists.
            If Me.TunnelFiller IsNot Nothing Then
                Me.TunnelFiller.WriteToXML(v, "Data", "TunnelFiller")
            End If

            v.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Elements may come in any order; unknown names are ignored and missing ones keep their
        ''' current values. Text is converted by implicit VB conversion, so non-numeric or
        ''' non-Boolean text throws, and readXMLString catches the exception.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In xl
                Dim localname = xn.LocalName

                Select Case localname

                    Case "Name"
                        Name = xn.InnerText

                    Case "SHAPE_TYPE"
                        SHAPE_TYPE = xn.InnerText

                    Case "TAG"
                        Tag = xn.InnerText

                    Case "r"
                        r = xn.InnerText

                    Case "b"
                        b = xn.InnerText

                    Case "H"
                        H = xn.InnerText

                    Case "rV"
                        rV = xn.InnerText

                    Case "rH"
                        rH = xn.InnerText

                    Case "HAS_INITIAL_PROP"
                        HAS_INITIAL_PROP = xn.InnerText

                    Case "HAS_hor_base"
                        HAS_hor_base = xn.InnerText

                    Case "LiningId_final"
                        LiningId_final = xn.InnerText

                    Case "LiningId_base"
                        LiningId_base = xn.InnerText

                    Case "LiningId_Initial"
                        LiningId_Initial = xn.InnerText

                    Case "LiningId_roof"
                        LiningId_roof = xn.InnerText

                    Case "LiningId_wall"
                        LiningId_wall = xn.InnerText

                    Case "NextTagNumber"
                        TunnelSection.NextTagNumber = xn.InnerText

                    Case "Permeability"
                        Permeability = xn.InnerText

                    Case "genericTunnelSection"
                        GenericSection.ReadFromXML(xn.ChildNodes)

                    Case "HasTunnelFiller"
                        HasTunnelFiller = xn.InnerText

                    Case "TunnelFiller"
                        TunnelFiller.ReadXML(xn.ChildNodes)
                End Select
            Next
        End Sub
#End Region

    End Class


End Module
