' Loads a Wall's settings from an XML element by walking its child elements in document order and
' dispatching on each child's local name. Simple values are assigned straight from the element
' text. Nested structures are handed to readers on other modules or on the member objects
' themselves. Element order matters only inside the Diaphragms and UserBeams blocks, where a
' Number element must come before the entries so that the array exists to receive them. Child
' elements with unrecognised names are skipped without error.
Imports System.Xml
Partial Module MOD_Walls

    Partial Public Class Wall


        ''' <summary>
        ''' Only members named by a child element are touched, so anything absent from the XML keeps
        ''' its current value. If a name appears twice, the later element overwrites the earlier
        ''' one.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNode)
            For Each xNode As XmlNode In wn.ChildNodes
                ' Matching uses LocalName, so a namespace prefix on an element does not stop it
                ' from being recognised.
                Select Case xNode.LocalName
                    Case "ID"
                        ' Each simple case assigns InnerText directly. Where the target is not a
                        ' String, Visual Basic converts the text implicitly, and text that cannot
                        ' be converted raises an exception that ends the whole read.
                        ID = xNode.InnerText
                    Case "Tag"
                        Tag = xNode.InnerText
                    Case "Lag_Settings"
                        ' A fresh settings object is built every time this element appears, so any
                        ' previous lagging settings are discarded rather than merged.
                        Lag_Settings = New MOD_Lagging.LaggingAnalysisSettings
                        Lag_Settings.ReadXML(xNode)
                    Case "Name"
                        Name = xNode.InnerText
                    Case "WallType"
                        WallType = xNode.InnerText
                    Case "PileType"
                        PileType = xNode.InnerText
                    Case "WallTypeClassIndex"
                        WallTypeClassIndex = xNode.InnerText
                    Case "PipeIsCustom"
                        PipeIsCustom = xNode.InnerText
                    Case "PipesIncludeConcreteCap"
                        PipesIncludeConcreteCap = xNode.InnerText
                    Case "Lb"
                        Lb = xNode.InnerText
                    Case "W"
                        W = xNode.InnerText
                    Case "S"
                        S = xNode.InnerText
                    Case "Swater"
                        Swater = xNode.InnerText
                    Case "Fc"
                        Fc = xNode.InnerText
                    Case "Econc"
                        Econc = xNode.InnerText
                    Case "FyRebar"
                        FyRebar = xNode.InnerText
                    Case "Esteel"
                        Esteel = xNode.InnerText
                    Case "FySteel"
                        FySteel = xNode.InnerText
                    Case "vP"
                        vP = xNode.InnerText
                    Case "Spass"
                        Spass = xNode.InnerText
                    Case "Sact"
                        Sact = xNode.InnerText
                    Case "PileOffset"
                        PileOffset = xNode.InnerText
                    Case "PileOffsetRigidBehavior"
                        PileOffsetRigidBehavior = xNode.InnerText
                    Case "PileOffsetStiffnessFactor"
                        PileOffsetStiffnessFactor = xNode.InnerText
                    Case "UsePileOffset"
                        UsePileOffset = xNode.InnerText
                    Case "gSteel"
                        gSteel = xNode.InnerText
                    Case "gConc"
                        gConc = xNode.InnerText
                    Case "UseReinforcement"
                        UseReinforcement = xNode.InnerText
                    Case "UsePlainConcrete"
                        UsePlainConcrete = xNode.InnerText
                    Case "FcTP"
                        FcTP = xNode.InnerText
                    Case "FillWConcrete"
                        FillWConcrete = xNode.InnerText
                    Case "UseCover"
                        UseCover = xNode.InnerText
                    Case "UsePipeThread"
                        UsePipeThread = xNode.InnerText
                    Case "ThreadReduce"
                        ThreadReduce = xNode.InnerText
                    Case "ConcreteEffectI"
                        ConcreteEffectI = xNode.InnerText
                    Case "LxUnbraced_Subgrade"
                        LxUnbraced_Subgrade = xNode.InnerText
                    Case "ConcMatIndex"
                        ConcMatIndex = xNode.InnerText
                    Case "ConcSteelIndex"
                        ConcSteelIndex = xNode.InnerText
                    Case "SteelMatIndex"
                        SteelMatIndex = xNode.InnerText
                    Case "UnreinforcedConcMatIndex"
                        UnreinforcedConcMatIndex = xNode.InnerText
                    Case "TimberMatIndex"
                        TimberMatIndex = xNode.InnerText
                    Case "UseGFRP"
                        UseGFRP = xNode.InnerText
                    Case "GFRPmatIndex"
                        GFRPmatIndex = xNode.InnerText

                    Case "Sheet"
                        ' Sheet and CombinedSheet below are filled by the same sheet-pile reader,
                        ' each from its own element.
                        MOD_SheetPiles.ReadSheetPileXML(xNode, Sheet)
                    Case "Beam"
                        MOD_SteelBeams.ReadSteelBeamFromXML(Beam, xNode)

                    Case "CombinedSheet"
                        MOD_SheetPiles.ReadSheetPileXML(xNode, CombinedSheet)
                    Case "CombinedSheetData"
                        MOD_SheetPiles.ReadCombinedSheetPileXML(xNode, CombinedSheetData)
                    Case "MyBoxSheet"
                        ' As with Lag_Settings, a new box sheet pile replaces any existing one
                        ' before it reads its own element.
                        MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile
                        MyBoxSheet.ReadXML(xNode)

                    Case "UseDoubleChannel"
                        UseDoubleChannel = xNode.InnerText
                    Case "ChannelOffset"
                        ChannelOffset = xNode.InnerText

                    Case "SP_ClaysIgnore"
                        SP_ClaysIgnore = xNode.InnerText
                    Case "SP_ClaysM"
                        SP_ClaysM = xNode.InnerText

                    Case "Secant_EmptyPile_Different"
                        Secant_EmptyPile_Different = xNode.InnerText
                    Case "Secant_EmptyPile_Size"
                        Secant_EmptyPile_Size = xNode.InnerText
                    Case "Secant_MultipleEmptyPiles"
                        Secant_MultipleEmptyPiles = xNode.InnerText
                    Case "Secant_NemptyPiles"
                        Secant_NemptyPiles = xNode.InnerText

                    Case "UseMultipleSlabs"
                        UseMultipleSlabs = xNode.InnerText
                    Case "LslabSection"
                        ' The slab section lengths are read as a list of doubles by the shared XML
                        ' helper into Lslabsection.
                        MOD_XML.ReadDoubleArrayFromXML(xNode, Lslabsection)
                    Case "Diaphragms"
                        ' dn and idx are local to this element, so each Diaphragms block starts
                        ' filling again from slot 0.
                        Dim dn As Integer
                        Dim idx As Integer = -1
                        For Each c As XmlNode In xNode.ChildNodes
                            Select Case c.LocalName
                                Case "Number"
                                    dn = c.InnerText
                                    If dn >= 0 Then
                                        ' ReDim takes the upper bound, so Number = 3 gives slots 0
                                        ' to 3, four sections in all, and any earlier contents are
                                        ' dropped.
                                        ReDim Diaphragm(dn)
                                    Else
                                        ' A negative count clears the array entirely instead of
                                        ' sizing it.
                                        Diaphragm = Nothing
                                    End If
                                Case "Concrete_Section"
                                    ' idx starts at -1, so the first Concrete_Section lands in
                                    ' slot 0, the second in slot 1, and so on in document order.
                                    idx = idx + 1
                                    ' Each slot gets a new section before reading, because ReDim
                                    ' leaves the slots as Nothing.
                                    Diaphragm(idx) = New MOD_ConcreteSections.ConcreteSection(0)
                                    Diaphragm(idx).ReadConcreteSectionXML(c, 20)
                            End Select
                        Next
                    Case "UserBeams"
                        Dim un As Integer
                        ' The user beam block follows the same count-then-entries pattern as
                        ' Diaphragms, with its own index starting at -1.
                        Dim ubidx As Integer = -1
                        For Each ub As XmlNode In xNode.ChildNodes
                            Select Case ub.LocalName
                                Case "Number"
                                    un = ub.InnerText
                                    If un >= 0 Then
                                        ' Number = 2 gives UserBeams(0) to UserBeams(2), three
                                        ' slots.
                                        ReDim UserBeams(un)
                                    Else
                                        UserBeams = Nothing
                                    End If
                                Case "UserBeam"
                                    ubidx = ubidx + 1
                                    ' No beam object is created here before the call, unlike the
                                    ' diaphragm sections, so filling the slot is left to
                                    ' ReadUserBeamXML.
                                    ReadUserBeamXML(ub, UserBeams(ubidx))
                            End Select
                        Next

                    Case "LagIndex_Conc"
                        LagIndex_Conc = xNode.InnerText
                    Case "LagIndex_Timber"
                        LagIndex_Timber = xNode.InnerText
                    Case "LagPosition"
                        LagPosition = xNode.InnerText
                    Case "LagType"
                        LagType = xNode.InnerText
                    Case "Lag_SteelFy"
                        Lag_SteelFy = xNode.InnerText
                    Case "Lag_SteelT"
                        Lag_SteelT = xNode.InnerText

                    Case "HasReinforcedSecondaryPile"
                        HasReinforcedSecondaryPile = xNode.InnerText
                    Case "SecondaryPile"
                        ' The secondary pile is reused if it already exists and is only created
                        ' when missing, so it is filled in place rather than replaced.
                        If SecondaryPile Is Nothing Then SecondaryPile = New MOD_ConcreteSections.ConcreteSection(0)
                        SecondaryPile.ReadConcreteSectionXML(xNode, 20)

                    Case "VinylSheetPile"
                        ' The vinyl sheet, the corrugated sheet and USERPLATE read into instances
                        ' that must already exist, because none is created in this method. Each of
                        ' them receives the child node list rather than the element itself.
                        MyVinylSheet.ReadXML(xNode.ChildNodes)
                    Case "CorrugatedSheet"
                        CorrugatedSheet.ReadXML(xNode.ChildNodes)

                    Case "Permeability"
                        Permeability = xNode.InnerText
                    Case "FEM3DMODE"
                        ' The FEM3D mode and the ratio values below are plain assignments with the
                        ' same implicit conversion as the other simple fields.
                        FEM3DMODE = xNode.InnerText
                    Case "FEM3D_RATIOI2"
                        FEM3D_RATIOI2 = xNode.InnerText
                    Case "FEM3D_RATIOI12"
                        FEM3D_RATIOI12 = xNode.InnerText
                    Case "FEM3D_RATIOA13"
                        FEM3D_RATIOA13 = xNode.InnerText
                    Case "FEM3D_RATIOA23"
                        FEM3D_RATIOA23 = xNode.InnerText
                    Case "USERPLATE"
                        USERPLATE.ReadXML(xNode.ChildNodes)
                    Case "IncludeReinforcementEI"
                        IncludeReinforcementEI = xNode.InnerText
                    Case "SoldierPileIsDrilled"
                        SoldierPileIsDrilled = xNode.InnerText
                    Case "PlainConcreteCodeMode"
                        PlainConcreteCodeMode = xNode.InnerText
                    Case "HasFillerPile"
                        ' This is the last recognised name; any other child element falls through
                        ' the Select Case and is ignored.
                        HasFillerPile = xNode.InnerText
                End Select
            Next
        End Sub
    End Class

End Module
