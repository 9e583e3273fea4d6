' Serializes wall sections to XML and keeps their GFRP settings consistent before saving. The
' shared array writer opens a wrapper element and writes a "Number" child. It then calls the
' per-wall writer with a running index for each entry. The per-wall writer emits scalar properties
' as child elements and hands nested objects (sheet piles, beams, box sheet, diaphragms, user
' beams, secondary pile, vinyl and corrugated sheets, plate) to their own writers. Several steps
' replace missing members with default instances stored on the wall itself, so writing also
' changes the wall.
Imports HelixPile.MOD_3D_Project

Partial Module MOD_Walls
    Partial Public Class Wall






        ''' <summary>
        ''' Runs the per-wall check on every element; the array and each of its elements must be
        ''' non-null, since nothing here tests for Nothing.
        ''' </summary>
        Public Shared Sub PerformGFRPconsistencyChecks(ByRef w() As Wall)
            For i = 0 To w.GetUpperBound(0)
                w(i).PerformGFRPconsistencyChecks()
            Next
        End Sub
        '''' <summary>
        '''' GFRP matrial index is always between 0 and # of GFRP is stored in 3D project
        '''' </summary>
        '''' <remarks></remarks>
        Public Sub PerformGFRPconsistencyChecks()
            ' Clamps the index into the project's GFRP material list. With 3 materials, 5 becomes
            ' 2 and -1 becomes 0. With an empty list, Max gives 0 and then Min(0, -1) gives -1.
            GFRPmatIndex = Math.Min(Math.Max(0, GFRPmatIndex), Project3D.GFRP_Materials.Count - 1)
            '' also carry to concrete diaphragm
            If Me.Diaphragm IsNot Nothing Then
                For dd = 0 To Me.Diaphragm.GetUpperBound(0)
                    ' Copies the flag and the already-clamped index to each diaphragm. This must
                    ' follow the clamp, or the diaphragms would keep an out-of-range index.
                    Me.Diaphragm(dd).UseGFRP = Me.UseGFRP
                    Me.Diaphragm(dd).GFRPmatIndex = Me.GFRPmatIndex
                Next
            End If
        End Sub
#Region "OtherVariables"

#End Region

        ''' <summary>
        ''' Writes GENNAME with an ID attribute. When WL is Nothing, the element is left empty, with
        ''' no Number child at all.
        ''' </summary>
        Public Shared Sub WriteArrayToXML(ByRef wn As Xml.XmlWriter, ByRef WL() As Wall, ByRef GENNAME As String, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            If WL IsNot Nothing Then
                Dim jj As Integer = -1
                ' Number holds the upper bound, not the count: three walls give 2, and an empty
                ' array gives -1.
                Dim nelems As Integer = WL.GetUpperBound(0)
                wn.WriteElementString("Number", nelems)
                For Each ELEM In WL
                    If ELEM Is Nothing Then
                        ' Assigning the loop variable writes a default wall for a null slot but
                        ' leaves that array slot Nothing.
                        ELEM = New Wall
                    End If
                    jj += 1
                    ' jj is the zero-based position of the wall. It becomes the ID1 attribute,
                    ' separate from the wall's own ID written inside.
                    ELEM.WriteToXML(wn, "WallSection", jj)
                Next
            End If
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes one wall as a GENNAME element. ID1 carries the caller's positional index, while
        ''' the ID child carries the wall's stored ID.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID1 As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID1", ID1)
            wn.WriteElementString("ID", ID)
            ' An empty Tag is replaced on the wall itself by a single space, so the written Tag is
            ' never empty.
            If Tag = "" Then Tag = " "
            wn.WriteElementString("Tag", Tag)

            ' Missing lagging settings are created with defaults and kept on the wall before they
            ' are written.
            If Lag_Settings Is Nothing Then Lag_Settings = New LaggingAnalysisSettings
            Lag_Settings.WriteToXML(wn, "Lag_Settings", "opts")

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("WallType", WallType)
            wn.WriteElementString("PileType", PileType)
            wn.WriteElementString("WallTypeClassIndex", WallTypeClassIndex)
            wn.WriteElementString("PipeIsCustom", PipeIsCustom)
            wn.WriteElementString("PipesIncludeConcreteCap", PipesIncludeConcreteCap)
            wn.WriteElementString("Lb", Lb)
            wn.WriteElementString("W", W)
            wn.WriteElementString("S", S)
            wn.WriteElementString("Swater", Swater)
            wn.WriteElementString("Fc", Fc)
            wn.WriteElementString("Econc", Econc)
            wn.WriteElementString("FyRebar", FyRebar)
            wn.WriteElementString("Esteel", Esteel)
            wn.WriteElementString("FySteel", FySteel)
            wn.WriteElementString("vP", vP)
            wn.WriteElementString("Spass", Spass)
            wn.WriteElementString("Sact", Sact)
            wn.WriteElementString("PileOffset", PileOffset)
            wn.WriteElementString("PileOffsetRigidBehavior", PileOffsetRigidBehavior)
            wn.WriteElementString("PileOffsetStiffnessFactor", PileOffsetStiffnessFactor)
            wn.WriteElementString("UsePileOffset", UsePileOffset)
            wn.WriteElementString("gSteel", gSteel)
            wn.WriteElementString("gConc", gConc)
            wn.WriteElementString("UseReinforcement", UseReinforcement)
            wn.WriteElementString("UsePlainConcrete", UsePlainConcrete)
            wn.WriteElementString("FcTP", FcTP)
            wn.WriteElementString("FillWConcrete", FillWConcrete)
            wn.WriteElementString("UseCover", UseCover)

            wn.WriteElementString("UsePipeThread", UsePipeThread)
            wn.WriteElementString("ThreadReduce", ThreadReduce)

            wn.WriteElementString("ConcreteEffectI", ConcreteEffectI)
            wn.WriteElementString("LxUnbraced_Subgrade", LxUnbraced_Subgrade)
            wn.WriteElementString("ConcMatIndex", ConcMatIndex)
            wn.WriteElementString("ConcSteelIndex", ConcSteelIndex)
            wn.WriteElementString("SteelMatIndex", SteelMatIndex)
            wn.WriteElementString("UnreinforcedConcMatIndex", UnreinforcedConcMatIndex)
            wn.WriteElementString("TimberMatIndex", TimberMatIndex)
            wn.WriteElementString("UseGFRP", UseGFRP)
            wn.WriteElementString("GFRPmatIndex", GFRPmatIndex)


            WriteSheetPileToXML(wn, Sheet, "Sheet", "basic")
            WriteSteelBeamToXML(Beam, wn, "Beam", "Beam")

            ' Written alongside the basic sheet with a different element name. The combined-sheet
            ' data that follows uses its own writer.
            WriteSheetPileToXML(wn, CombinedSheet, "CombinedSheet", "CombinedSheet")  '' optional
            WriteCombinedSheetPileToXML(wn, CombinedSheetData, "CB", "CombinedSheetData")

            ' Same default-and-keep pattern as the lagging settings, so a box-sheet element is
            ' always present.
            If MyBoxSheet Is Nothing Then MyBoxSheet = New BoxSheetPile
            MyBoxSheet.WriteToXML(wn, "MyBoxSheet", "BXS")

            wn.WriteElementString("UseDoubleChannel", UseDoubleChannel)
            wn.WriteElementString("ChannelOffset", ChannelOffset)

            wn.WriteElementString("SP_ClaysIgnore", SP_ClaysIgnore)
            wn.WriteElementString("SP_ClaysM", SP_ClaysM)

            wn.WriteElementString("Secant_EmptyPile_Different", Secant_EmptyPile_Different)
            wn.WriteElementString("Secant_EmptyPile_Size", Secant_EmptyPile_Size)
            wn.WriteElementString("Secant_MultipleEmptyPiles", Secant_MultipleEmptyPiles)
            wn.WriteElementString("Secant_NemptyPiles", Secant_NemptyPiles)

            wn.WriteElementString("Secant_NemptyPiles", Secant_NemptyPiles)

            wn.WriteElementString("UseMultipleSlabs", UseMultipleSlabs)
            ' ndia is the diaphragm upper bound, or -1 when there are none. Number therefore
            ' follows the same upper-bound convention as the wall array.
            Dim ndia As Integer
            If Me.Diaphragm IsNot Nothing Then
                ndia = Me.Diaphragm.GetUpperBound(0)
            Else
                ndia = -1
            End If

            WriteDoubleArrayToXM(wn, "LslabSection", Lslabsection, "array")

            Dim jj As Integer
            jj = -1
            wn.WriteStartElement("Diaphragms")
            wn.WriteAttributeString("ID", "all")
            wn.WriteElementString("Number", ndia)
            ' The loop is skipped when ndia is -1, leaving a Diaphragms element that holds only
            ' Number.
            If ndia >= 0 Then
                For Each DIAELEM In Me.Diaphragm
                    jj += 1
                    ' Each diaphragm is written with its zero-based position as its identifier.
                    DIAELEM.WriteConcreteSectionToXML(wn, jj, "Concrete_Section")
                Next
            End If
            wn.WriteEndElement()

            ' Mirrors the diaphragm block but writes no ID attribute on the wrapper. An absent
            ' UserBeams array yields Number -1 and no children.
            wn.WriteStartElement("UserBeams")
            Dim nbeams As Integer
            jj = -1
            If UserBeams IsNot Nothing Then
                nbeams = UserBeams.GetUpperBound(0)
            Else
                nbeams = -1
            End If
            wn.WriteElementString("Number", nbeams)
            If nbeams >= 0 Then
                For Each uelem In UserBeams
                    jj += 1
                    WriteUserBeamToXML(wn, uelem, "UserBeam", jj)
                Next
            End If
            wn.WriteEndElement()


            wn.WriteElementString("LagIndex_Conc", LagIndex_Conc)
            wn.WriteElementString("LagIndex_Timber", LagIndex_Timber)
            wn.WriteElementString("LagPosition", LagPosition)
            wn.WriteElementString("LagType", LagType)
            wn.WriteElementString("Lag_SteelFy", Lag_SteelFy)
            wn.WriteElementString("Lag_SteelT", Lag_SteelT)

            wn.WriteElementString("HasReinforcedSecondaryPile", HasReinforcedSecondaryPile)
            ' A missing secondary pile is replaced by ConcreteSection(0) and stored. It is then
            ' written with the fixed identifier "2".
            If SecondaryPile Is Nothing Then SecondaryPile = New ConcreteSection(0)
            SecondaryPile.WriteConcreteSectionToXML(wn, "2", "SecondaryPile")

            ' Neither the vinyl nor the corrugated sheet is tested for Nothing, so both must
            ' already be set before writing.
            MyVinylSheet.WriteToXML(wn, "VinylData")
            CorrugatedSheet.WriteToXML(wn, "COR", "CorrugatedSheet")
            wn.WriteElementString("Permeability", Permeability)
            wn.WriteElementString("FEM3DMODE", FEM3DMODE.ToString)
            wn.WriteElementString("FEM3D_RATIOI2", FEM3D_RATIOI2.ToString)
            wn.WriteElementString("FEM3D_RATIOI12", FEM3D_RATIOI12.ToString)
            wn.WriteElementString("FEM3D_RATIOA13", FEM3D_RATIOA13.ToString)
            wn.WriteElementString("FEM3D_RATIOA23", FEM3D_RATIOA23.ToString)
            ' The user plate is optional, and its element is left out entirely when it is Nothing.
            ' Readers must cope with its absence.
            If USERPLATE IsNot Nothing Then
                USERPLATE.WriteToXML(wn, "UserPLT", "USERPLATE")
            End If
            wn.WriteElementString("IncludeReinforcementEI", IncludeReinforcementEI)
            wn.WriteElementString("SoldierPileIsDrilled", SoldierPileIsDrilled)
            wn.WriteElementString("PlainConcreteCodeMode", PlainConcreteCodeMode)

            wn.WriteElementString("HasFillerPile", HasFillerPile)
            ' Closes the GENNAME element opened at the start of the method, so every element
            ' written above nests inside it.
            wn.WriteEndElement()
        End Sub

    End Class


End Module
