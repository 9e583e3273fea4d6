' Rebuilds a footing's state from an XML element by reading each child element by its local name.
' Collections are emptied first so the footing reflects only the file, and element names with no
' matching case are skipped silently. Scalar settings are converted straight from element text,
' while nested elements are handed to each child object's own reader and the results are appended
' to the footing's lists. Per-stage values fill arrays indexed by a running counter, so the stage
' count element must come before the stage blocks. Pile coordinates are recomputed once, after
' everything is read.
Imports System.Math
Imports System.Xml
Imports DeepEx.ModPubFunc2
Imports HelixPile.clsLayer
Imports MathNet.Numerics.Integration
Imports Microsoft.Office.Interop
Imports Microsoft.SqlServer

Partial Module MOD_Footings

    Partial Public Class Footing

        ''' <summary>
        ''' Reads every child of xL in document order. When a scalar element repeats, the later
        ''' value overwrites the earlier one.
        ''' </summary>
        Public Sub ReadXML(ByRef xL As XmlNode)

            ' Starts at -1 because it is incremented before each StageData block is read, so the
            ' first block lands at index 0.
            Dim RedimStageNeeded As Integer = -1
            Dim NstageResult As Integer = -1
            ' Without these clears, reading into an existing footing would append the file's
            ' piles, loads and springs to the old ones.
            Piles.Clear()
            MyLoads.Clear()
            MyAreaLoads.Clear()
            MyLinearLoads.Clear()
            RestrainSlabSprings.Clear()


            ' Reset here so that a file with no UserPerimeter element does not keep the previous
            ' perimeter.
            UserPerimeter = New ModBorings.SurfaceLine
            ' Matching on LocalName ignores any namespace prefix on the child elements.
            For Each xN As XmlNode In xL.ChildNodes
                Select Case xN.LocalName

                    Case Is = "Name" : Name = xN.InnerText
                    ' CDbl, CInt and CBool use the current culture, and they throw if the text
                    ' cannot be converted. A bad value therefore aborts the read partway, leaving
                    ' the fields before it already set.
                    Case Is = "By" : By = CDbl(xN.InnerText)
                    Case Is = "Bx" : Bx = CDbl(xN.InnerText)
                    Case Is = "Dx" : Dx = CDbl(xN.InnerText)
                    Case Is = "Dy" : Dy = CDbl(xN.InnerText)
                    Case Is = "ElasticityEquation" : ElasticityEquation = CInt(xN.InnerText)

                    Case Is = "L" : L = CDbl(xN.InnerText)
                    Case Is = "Shape" : Shape = CInt(xN.InnerText)
                    Case Is = "T" : T = CDbl(xN.InnerText)
                    Case Is = "THETA" : THETA = CDbl(xN.InnerText)
                    Case Is = "X" : x = CDbl(xN.InnerText)
                    Case Is = "Y" : y = CDbl(xN.InnerText)
                    Case Is = "Z" : z = CDbl(xN.InnerText)
                    Case Is = "WallIndex" : WallIndex = CInt(xN.InnerText)
                    Case Is = "PilesAreFixed" : PilesAreFixed = CBool(xN.InnerText)
                    ' The element name LoadingModel is stored into LoadingMode, so both names must
                    ' be kept when renaming either one.
                    Case Is = "LoadingModel" : LoadingMode = CInt(xN.InnerText)
                    Case Is = "LateralGroupMode" : LateralGroupMode = CInt(xN.InnerText)
                    Case Is = "VerticalGroupMode" : VerticalGroupMode = CInt(xN.InnerText)
                    Case Is = "TreatAsPileRaft" : TreatAsPileRaft = CBool(xN.InnerText)
                    Case Is = "IgnorePileCapWeight" : IgnorePileCapWeight = CBool(xN.InnerText)
                    Case Is = "RigidPerimeterConnection" : RigidPerimeterConnection = CBool(xN.InnerText)
                    Case Is = "PileRaftPileMethod" : PileRaftPileMethod = CInt(xN.InnerText)
                    Case Is = "PileRaftSoilSpringMethod" : PileRaftSoilSpringMethod = CInt(xN.InnerText)
                    Case Is = "PileRaftLateralResMethod" : PileRaftLateralResMethod = CInt(xN.InnerText)
                    Case Is = "ConcMatIndex" : ConcMatIndex = CInt(xN.InnerText)
                    Case Is = "RebarMatIndex" : RebarMatIndex = CInt(xN.InnerText)

                    Case Is = "Chamfer" : chamfer = CDbl(xN.InnerText)
                    Case Is = "r" : r = CDbl(xN.InnerText)
                    Case Is = "MaterialType" : MaterialType = CInt(xN.InnerText)
                    Case Is = "SteelMatIndex" : SteelMatIndex = CInt(xN.InnerText)


                    ' RedimStages is called with the count before any StageData is read. The stage
                    ' arrays below are indexed assuming this call has already happened.
                    Case Is = "Nstages"
                        NstageResult = CInt(xN.InnerText)
                        RedimStages(NstageResult, False)

                    Case Is = "StageData"

                        ' For example, the third StageData element in the file writes its values
                        ' at index 2 of every stage array. A StageData block that appears before
                        ' Nstages, or beyond the size set there, indexes arrays not yet sized for
                        ' it.
                        RedimStageNeeded = RedimStageNeeded + 1
                        Dim xn2 As XmlNode
                        For Each xn2 In xN.ChildNodes

                            Select Case xn2.LocalName
                                ' Fields missing from a StageData block leave that stage's array
                                ' entries at whatever RedimStages set.
                                Case Is = "IsActive" : IsActive(RedimStageNeeded) = CBool(xn2.InnerText)
                                Case Is = "AverageLoad" : AverageLoad(RedimStageNeeded) = CBool(xn2.InnerText)
                                Case Is = "Mx" : Mx(RedimStageNeeded) = CDbl(xn2.InnerText)
                                ' The XML name My is stored in Myy.
                                Case Is = "My" : Myy(RedimStageNeeded) = CDbl(xn2.InnerText)
                                Case Is = "Vx" : Vx(RedimStageNeeded) = CDbl(xn2.InnerText)
                                Case Is = "Vy" : Vy(RedimStageNeeded) = CDbl(xn2.InnerText)
                                Case Is = "P" : P(RedimStageNeeded) = CDbl(xn2.InnerText)
                                Case Is = "TreatAsPointLoad" : TreatAsPointLoad(RedimStageNeeded) = CBool(xn2.InnerText)
                                Case Is = "Torsion" : Torsion(RedimStageNeeded) = CDbl(xn2.InnerText)

                            End Select

                        Next



                    ' Each FootingPile reads its own child element. Repeated FootingPiles elements
                    ' keep appending, because Piles is cleared only at the start of this method.
                    Case Is = "FootingPiles" 'Added for version 9
                        Dim xNode2 As XmlNode
                        For Each xNode2 In xN.ChildNodes
                            Select Case xNode2.LocalName
                                Case Is = "FootingPile"
                                    Dim thisPile As New FootingPile
                                    thisPile.ReadFromXML(xNode2)
                                    Piles.Add(thisPile)
                            End Select
                        Next

                    ' This list is cleared at the start of this method, so springs keep their file
                    ' order.
                    Case "RestrainSlabSprings" 'Added for version 9
                        Dim xNode2 As XmlNode
                        For Each xNode2 In xN.ChildNodes
                            Select Case xNode2.LocalName
                                Case Is = "SlabSpring"
                                    Dim thisslabSpring As New slabSpring
                                    thisslabSpring.ReadFromXML(xNode2)
                                    RestrainSlabSprings.Add(thisslabSpring)
                            End Select
                        Next

                    ' Load groups are appended in file order, so their positions in MyLoads follow
                    ' the document.
                    Case "FootingLoadGroups"
                        Dim xNode2 As XmlNode
                        For Each xNode2 In xN.ChildNodes
                            Select Case xNode2.LocalName
                                Case Is = "LoadGroup"
                                    Dim thisLoadGroup As New MOD_LoadGroup.LoadGroup
                                    thisLoadGroup.ReadFromXML(xNode2)
                                    MyLoads.Add(thisLoadGroup)
                            End Select
                        Next

                    ' A fresh SurfaceLine is created again here, so only the SurfaceLine children
                    ' of this element contribute points. If there are several, each one is read
                    ' into the same object in turn.
                    Case "UserPerimeter" 'Added for Version 14
                        UserPerimeter = New ModBorings.SurfaceLine
                        Dim xNode2 As XmlNode
                        For Each xNode2 In xN.ChildNodes
                            Select Case xNode2.LocalName
                                Case Is = "SurfaceLine"
                                    UserPerimeter.ReadFromXML(xNode2)
                            End Select
                        Next
                    Case "AreaLoads" 'Added for Version 14
                        ' Cleared again inside the case, so if AreaLoads appears more than once
                        ' only the last element's loads remain. FootingPiles behaves differently
                        ' and appends.
                        MyAreaLoads.Clear()
                        Dim xnde2 As XmlNode
                        For Each xnde2 In xN.ChildNodes
                            Select Case xnde2.LocalName
                                Case "AreaLoad"
                                    Dim thisARload As New MOD_AreaLoad.AreaLoad
                                    thisARload.ReadFromXML(xnde2)
                                    MyAreaLoads.Add(thisARload)
                            End Select
                        Next

                    Case "LinearLoads" 'Added for Version 14
                        ' Same rule as AreaLoads: a repeated LinearLoads element replaces the
                        ' loads read earlier.
                        MyLinearLoads.Clear()
                        Dim xnde2 As XmlNode
                        For Each xnde2 In xN.ChildNodes
                            Select Case xnde2.LocalName
                                Case "LinearLoad"
                                    Dim thisARload As New MOD_LineLoading.LinearLoad
                                    thisARload.ReadFromXML(xnde2)
                                    MyLinearLoads.Add(thisARload)
                            End Select
                        Next

                    ' The whole child list and the existing SlabStrips collection are passed to
                    ' SlabStrip.ReadXMLlist. That method decides how the strips are built.
                    Case "SlabStrips"
                        SlabStrip.ReadXMLlist(xN.ChildNodes, SlabStrips)

                    ' The element name is matched with this exact spelling. The reinforcement sets
                    ' are replaced with a new object before reading.
                    Case "PrefferedReinforcements"
                        PreferredReinforcements = New MOD_SlabStrip.SlabPreferredReinforcementSets
                        PreferredReinforcements.ReadXML(xN.ChildNodes)

                    Case "TreatAsSlab"
                        TreatAsSlab = CBool(xN.InnerText)
                    Case "UseSideWalls"
                        UseSideWalls = CBool(xN.InnerText)
                    Case "Hwalls" 'Added for version 14
                        Hwalls = CDbl(xN.InnerText)
                    Case "Twalls" ' Added for version 14
                        Twalls = CDbl(xN.InnerText)
                End Select


            Next
            ' Runs only after every element has been read, so pile positions are recomputed from
            ' the final footing geometry and the complete Piles list.
            ResetPileXYZ(Project3D)
        End Sub

    End Class
End Module
