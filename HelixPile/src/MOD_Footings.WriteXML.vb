' Serialises a footing into an XML writer as one element holding its scalar settings, its
' per-stage loads, and nested lists of piles, load groups, springs, perimeter, area and linear
' loads, reinforcement options and slab strips. The caller owns the writer and its enclosing
' document; WriteXML only opens and closes its own element, so it can sit anywhere in a larger
' file.
Imports DeepEx

Partial Module MOD_Footings

    ''' <summary>
    ''' Defines a footing and stores arrays of calculation data.
    ''' </summary>
    Partial Public Class Footing

        'dimensional variables:


        Public Sub WriteXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "Footing")

            ' GENNAME sets the outer tag, so the same layout can be written under a name other
            ' than Footing; every child element below must be closed before the final
            ' WriteEndElement closes this one.
            w.WriteStartElement(GENNAME)

            w.WriteAttributeString("ID", ID)
            ' Tag names are the file format and do not always match the members: LoadingMode is
            ' written as LoadingModel, Myy as My, and x, y, z as X, Y, Z, so a reader must use
            ' these tags.
            w.WriteElementString("Name", Name)
            w.WriteElementString("By", By)
            w.WriteElementString("Bx", Bx)
            w.WriteElementString("Dx", Dx)
            w.WriteElementString("Dy", Dy)
            w.WriteElementString("ElasticityEquation", ElasticityEquation)
            w.WriteElementString("L", L)
            w.WriteElementString("Shape", Shape)
            w.WriteElementString("T", T)

            w.WriteElementString("THETA", THETA)
            w.WriteElementString("X", x)
            w.WriteElementString("Y", y)
            w.WriteElementString("Z", z)
            w.WriteElementString("WallIndex", WallIndex)
            w.WriteElementString("PilesAreFixed", PilesAreFixed)
            w.WriteElementString("LoadingModel", LoadingMode)

            w.WriteElementString("LateralGroupMode", LateralGroupMode)
            w.WriteElementString("VerticalGroupMode", VerticalGroupMode)
            w.WriteElementString("TreatAsPileRaft", TreatAsPileRaft)
            w.WriteElementString("PileRaftPileMethod", PileRaftPileMethod)
            w.WriteElementString("PileRaftSoilSpringMethod", PileRaftSoilSpringMethod)
            w.WriteElementString("PileRaftLateralResMethod", PileRaftLateralResMethod)
            w.WriteElementString("RigidPerimeterConnection", RigidPerimeterConnection)
            w.WriteElementString("IgnorePileCapWeight", IgnorePileCapWeight)
            w.WriteElementString("ConcMatIndex", ConcMatIndex)
            w.WriteElementString("RebarMatIndex", RebarMatIndex)
            w.WriteElementString("Chamfer", chamfer)
            w.WriteElementString("r", r)
            w.WriteElementString("MaterialType", MaterialType)
            w.WriteElementString("SteelMatIndex", SteelMatIndex)

            ' Nstages stores the upper bound, not the length: three stages write 2, and an empty
            ' IsActive array writes -1, which skips the stage loop.
            Dim StageCount As Integer = IsActive.GetUpperBound(0)
            w.WriteElementString("Nstages", StageCount)
            If StageCount >= 0 Then
                ' The loop indexes AverageLoad, Mx, Myy and the other stage arrays up to the
                ' IsActive bound, so RedimStages is called with that bound first.
                Me.RedimStages(StageCount, True)
                For I = 0 To StageCount

                    w.WriteStartElement("StageData")
                    ' Each StageData element carries its zero-based stage index as its ID.
                    w.WriteAttributeString("ID", I)
                    w.WriteElementString("IsActive", IsActive(I))
                    w.WriteElementString("AverageLoad", AverageLoad(I))
                    w.WriteElementString("Mx", Mx(I))
                    w.WriteElementString("My", Myy(I))
                    w.WriteElementString("Vx", Vx(I))
                    w.WriteElementString("Vy", Vy(I))
                    w.WriteElementString("P", P(I))
                    w.WriteElementString("Torsion", Torsion(I))
                    w.WriteElementString("TreatAsPointLoad", TreatAsPointLoad(I))

                    w.WriteEndElement()

                Next
            End If
            'piles
            w.WriteStartElement("FootingPiles")
            ' The pile list is tagged with MyVersion so a reader can tell which pile layout
            ' follows.
            w.WriteAttributeString("Version", MyVersion)

            ' Empty collections still produce their wrapper element, only without children, so
            ' every section tag is always present.
            If Piles.Count > 0 Then
                For I = 0 To Piles.Count - 1
                    Piles(I).WriteToXML(w)
                Next
            End If
            w.WriteEndElement()

            w.WriteStartElement("FootingLoadGroups")
            If MyLoads.Count > 0 Then
                For I = 0 To MyLoads.Count - 1
                    ' The list position is passed as each load group's ID; reordering MyLoads
                    ' changes these IDs.
                    MyLoads(I).WriteToXML(w, I)
                Next
            End If
            w.WriteEndElement()

            w.WriteStartElement("RestrainSlabSprings")
            If RestrainSlabSprings.Count > 0 Then
                For I = 0 To RestrainSlabSprings.Count - 1
                    RestrainSlabSprings(I).WriteToXML(w, I)
                Next
            End If
            w.WriteEndElement()

            w.WriteStartElement("UserPerimeter")
            UserPerimeter.WriteToXML(w, "UserPerimeter", "SurfaceLine")
            w.WriteEndElement()

            w.WriteStartElement("AreaLoads")
            If MyAreaLoads.Count > 0 Then
                For I = 0 To MyAreaLoads.Count - 1
                    MyAreaLoads(I).WriteToXml(w, I)
                Next
            End If
            w.WriteEndElement()

            w.WriteStartElement("LinearLoads")
            If MyLinearLoads.Count > 0 Then
                For I = 0 To MyLinearLoads.Count - 1
                    MyLinearLoads(I).WriteToXml(w, I)
                Next
            End If
            w.WriteEndElement()

            ' Reinforcement options and slab strips write their own wrapper tags, so no start
            ' element is opened for them here.
            PreferredReinforcements.WriteToXML(w, "Opts", "PrefferedReinforcements")
            SlabStrip.WriteXMLlist(w, SlabStrips, "SlabStrips", "SlabStrips")

            w.WriteElementString("TreatAsSlab", TreatAsSlab)
            w.WriteElementString("UseSideWalls", UseSideWalls)
            w.WriteElementString("Hwalls", Hwalls)
            w.WriteElementString("Twalls", Twalls)

            ' Closes the GENNAME element opened at the start.
            w.WriteEndElement()
        End Sub


    End Class


End Module
