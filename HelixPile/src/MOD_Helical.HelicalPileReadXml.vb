' Rebuilds a helical pile's settings from an XML element and removes a support from a pile list by
' position. ReadFromXML first sets default values, then walks the element's children and assigns
' each recognised child name to the matching member, converting its text; names it does not
' recognise are skipped. Nested SubSections and StageParameters children are placed into indexed
' slots chosen by their "ID" attributes. After the loop it adjusts the install method for ordinary
' piles, makes sure at least one subsection exists and regenerates plate positions from the loaded
' values. Erase_HelicalSupport drops one list entry and discards any error this raises.
Imports HelixPile.MOD_Helical
Imports System.Math

Partial Module MOD_Helical

    Partial Public Class Helical_Pile







        ''' <summary>
        ''' Fields set before the loop act as defaults and keep these values when the XML lacks the
        ''' matching element. Any child whose text cannot be converted by CBool, CInt, CDbl or CSng
        ''' throws out of this method, leaving the object partly loaded.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)

            kUnbraced = 1
            ShaftGrout_Offset = 1
            ShaftGroutLimitLength = False
            Lexternal = 1
            GeneralType = General_Types.Ordinary_Pile_Foundation 'For now
            ' A value of -1 marks the install method as not yet chosen; the check after the loop
            ' raises it for ordinary piles.
            PileInstallMethod = -1
            ' A new tip plate replaces any plate left from earlier use of this object, so no
            ' earlier plate data carries into the reload.
            Me.MyTipPlate = New HelicPlatePositioned
            ' This overrides the assignment three lines up, so a file with neither "GeneralType"
            ' nor "isHelical" loads as a helicoidal foundation.
            Me.GeneralType = General_Types.Helicoidal_Foundation

            ' Children are applied in document order and later ones win; for example "isHelical"
            ' set to true after "PileInstallMethod" resets the method to NoInstall, and
            ' "PileTipPlugCondition" after "PileTipIsPlugged" replaces the condition that flag
            ' set.
            For Each XSingle As Xml.XmlNode In XL.ChildNodes
                Dim NL As Integer
                Dim M As Integer

                Select Case XSingle.LocalName

                    Case Is = "Name"
                        Me.Name = XSingle.InnerText
                    Case Is = "IncludeShaftFriction"
                        Me.IncludeShaftFriction = CBool(XSingle.InnerText)
                    Case Is = "ShaftIsGrouted"
                        Me.ShaftIsGrouted = CBool(XSingle.InnerText)
                    Case Is = "ShaftGroutDiameter"
                        Me.ShaftGroutDiameter = CDbl(XSingle.InnerText)

                    Case Is = "GeneralType"
                        Me.GeneralType = CInt(XSingle.InnerText)
                    Case Is = "Type"
                        Me.Type = CInt(XSingle.InnerText)
                    Case Is = "Index"
                        Me.Index = CInt(XSingle.InnerText)
                    Case Is = "Z"
                        Me.Z = CDbl(XSingle.InnerText)
                    Case Is = "X"
                        Me.X = CDbl(XSingle.InnerText)
                    Case Is = "Y"
                        Me.Y = CDbl(XSingle.InnerText)
                    Case Is = "AllowTension"
                        Me.AllowTension = CBool(XSingle.InnerText)
                    Case Is = "IsPile"
                        Me.IsPile = CBool(XSingle.InnerText)
                    Case Is = "IsPermanent"
                        Me.IsPermanent = CBool(XSingle.InnerText)
                    Case Is = "PileInstallMethod"
                        Me.PileInstallMethod = CInt(XSingle.InnerText)
                    Case Is = "PrecastTypeDriven"
                        Me.PrecastTypeDriven = CInt(XSingle.InnerText)
                    Case Is = "PileDriveConditions"
                        Me.PileDriveConditions = CInt(XSingle.InnerText)
                    Case Is = "PileTipIsPlugged"
                        ' Only a true flag writes a value, setting the condition to 1; false
                        ' leaves the current condition as it is.
                        If CBool(XSingle.InnerText) Then
                            Me.PileTipPlugCondition = 1
                        End If
                    Case Is = "PileTipPlugCondition"
                        Me.PileTipPlugCondition = CInt(XSingle.InnerText)
                    Case Is = "isHelical"
                        ' A false value changes nothing; true forces both the type and the install
                        ' method, whatever earlier children set.
                        If CBool(XSingle.InnerText) Then
                            Me.GeneralType = General_Types.Helicoidal_Foundation
                            Me.PileInstallMethod = Driving_Methods.NoInstall
                        End If
                    Case Is = "PileTypeDD"
                        Me.PileTypeDD = CInt(XSingle.InnerText)

                    Case Is = "SubSections"
                        ' The "ID" attribute holds the highest subsection index, so NL + 1 empty
                        ' sections are created; ID="2" gives slots 0, 1 and 2. Clearing first
                        ' stops sections from an earlier read from staying in the list.
                        NL = CInt(XSingle.Attributes("ID").InnerText) 'Loop each subsection
                        Me.Li.Clear()
                        For M = 0 To NL
                            Me.Li.Add(New Lsection(0, 0))
                        Next
                        For Each XSub As Xml.XmlNode In XSingle
                            ' Every child of SubSections needs an "ID" attribute, because it is
                            ' read before the name is checked, and the index must fall between 0
                            ' and NL or the list indexer throws.
                            M = CInt(XSub.Attributes("ID").InnerText) ' Read the index
                            Select Case XSub.LocalName
                                Case Is = "SubSectionInput"
                                    For Each XProp As Xml.XmlNode In XSub.ChildNodes

                                        Select Case XProp.LocalName

                                            Case Is = "IsTampered"
                                                Me.Li(M).IsTampered = CBool(XProp.InnerText)
                                            Case Is = "previousSection"
                                                Me.Li(M).PreviousSection = CInt(XProp.InnerText)

                                            Case Is = "NonHelicalINdexes"
                                                Me.Li(M).NonHelicalIndex = CInt(XProp.InnerText)
                                                ' Negative indexes are clamped, so a stored -1
                                                ' becomes 0.
                                                Me.Li(M).NonHelicalIndex = Math.Max(Me.Li(M).NonHelicalIndex, 0)

                                            Case Is = "Li.dL"
                                                ' Lengths are stored at single precision through
                                                ' CSng, unlike most other members, which use CDbl.
                                                Me.Li(M).dL = CSng(XProp.InnerText)
                                            Case Is = "Li.Lf"
                                                Me.Li(M).Lf = CSng(XProp.InnerText)
                                            Case Is = "Li.Li"
                                                Me.Li(M).Li = CSng(XProp.InnerText)

                                        End Select

                                    Next
                            End Select
                        Next

                    Case Is = "Stages"
                        NL = CInt(XSingle.InnerText) 'Number of stages
                        ' A negative count is clamped to zero before it is passed on, so -3
                        ' becomes 0.
                        NL = Math.Max(NL, 0)
                        Redim_Support_Nstages(NL)
                    Case Is = "StageParameters" 'Input variables varying per stage
                        NL = CInt(XSingle.Attributes("ID").InnerText) 'Index of the stage
                        For Each XSub As Xml.XmlNode In XSingle
                            ' Each StageInput child picks its slot in IsActive, IsPrestressed and
                            ' Prestress by its own "ID", so those members must already hold that
                            ' index when this element is read.
                            M = CInt(XSub.Attributes("ID").InnerText)
                            Select Case XSub.LocalName

                                Case Is = "StageInput" 'INput for each pile/foundation
                                    For Each XProp As Xml.XmlNode In XSub.ChildNodes

                                        Select Case XProp.LocalName
                                            Case Is = "IsActive"
                                                Me.IsActive(M) = CBool(XProp.InnerText)
                                            Case Is = "IsPrestressed"
                                                Me.IsPrestressed(M) = CBool(XProp.InnerText)
                                            Case Is = "Prestress"
                                                Me.Prestress(M) = CDbl(XProp.InnerText)
                                        End Select

                                    Next

                            End Select
                        Next

                    Case Is = "UseProtection"
                        Me.UseProtection = CBool(XSingle.InnerText)
                    Case Is = "Tgalvanize"
                        Me.Tgalvanize = CDbl(XSingle.InnerText)
                    Case Is = "ProtectionType"
                        Me.ProtectionType = CInt(XSingle.InnerText)


                    Case Is = "Angle"
                        Me.Angle = CDbl(XSingle.InnerText)
                    Case Is = "AnglePlan"
                        Me.AnglePlan = CDbl(XSingle.InnerText)
                    Case Is = "EI"
                        Me.EI = CDbl(XSingle.InnerText)
                    Case Is = "EA"
                        Me.EA = CDbl(XSingle.InnerText)

                    Case Is = "S"
                        Me.S = CDbl(XSingle.InnerText)
                    Case Is = "Lfree"
                        Me.Lfree = CDbl(XSingle.InnerText)

                    Case Is = "Lfix"
                        Me.Lfix = CDbl(XSingle.InnerText)
                    Case Is = "Lexternal"
                        Me.Lexternal = CDbl(XSingle.InnerText)
                    Case Is = "LrcONLY"
                        Me.LrcONLY = CDbl(XSingle.InnerText)
                    Case Is = "Rfix"
                        Me.Rfix = CDbl(XSingle.InnerText)
                    Case Is = "LuH"
                        Me.LuH = CDbl(XSingle.InnerText)
                    Case Is = "LuV"
                        Me.LuV = CDbl(XSingle.InnerText)
                    Case Is = "UseCustomUnbraced"
                        Me.UseCustomUnbraced = CBool(XSingle.InnerText)
                    Case Is = "UnbracedMainShaftDoNotUse"
                        Me.UnbracedMainShaftDoNotUse = CBool(XSingle.InnerText)
                    Case Is = "kUnbraced"
                        Me.kUnbraced = CDbl(XSingle.InnerText)

                    Case Is = "ShaftGroutLimitLength"
                        Me.ShaftGroutLimitLength = CBool(XSingle.InnerText)
                    Case Is = "ShaftGrout_Offset"
                        Me.ShaftGrout_Offset = CDbl(XSingle.InnerText)

                    Case Is = "UseBelledCaisson"
                        Me.UseBelledCaisson = CBool(XSingle.InnerText)
                    Case Is = "BelledDiam"
                        Me.BelledDiam = CDbl(XSingle.InnerText)
                    Case Is = "BelledTbase"
                        Me.BelledTbase = CDbl(XSingle.InnerText)
                    Case Is = "BelledHeight"
                        Me.BelledHeight = CDbl(XSingle.InnerText)

                    Case Is = "IsNotRedundant"
                        Me.IsNotRedundant = CBool(XSingle.InnerText)
                    Case Is = "MyFins"
                        ' Fin arrangements are parsed by the shared list reader, which receives
                        ' the child nodes and fills MyFins.
                        PileFinArrangement.ReadListXML(XSingle.ChildNodes, Me.MyFins)
                    Case Is = "BottomCleanOutMethod"
                        Me.BottomCleanOutMethod = CInt(XSingle.InnerText)
                    Case Is = "ConcretePlacementMethod"
                        Me.ConcretePlacementMethod = CInt(XSingle.InnerText)
                    Case Is = "ConstructionCodeMethod"
                        Me.ConstructionCodeMethod = CInt(XSingle.InnerText)
                    Case Is = "DeepFoundationTypeCode"
                        Me.DeepFoundationTypeCode = CInt(XSingle.InnerText)
                    Case Is = "DisplacementLocation"
                        Me.DisplacementLocation = CInt(XSingle.InnerText)
                    Case Is = "DriveSequenceCode"
                        Me.DriveSequenceCode = CInt(XSingle.InnerText)
                    Case Is = "DriveSequence2Code"
                        Me.DriveSequence2Code = CInt(XSingle.InnerText)
                    Case Is = "PileTipTreatment"
                        Me.PileTipTreatment = CInt(XSingle.InnerText)
                    Case Is = "DrillingFluid"
                        Me.DrillingFluid = CInt(XSingle.InnerText)
                End Select
            Next
            ' Runs after every child has been read, so the final GeneralType decides the
            ' adjustment whatever order the elements came in.
            Select Case GeneralType
                Case General_Types.Ordinary_Pile_Foundation
                    ' Math.Max lifts an unset or lower method to DrivenPile and keeps any higher
                    ' stored value; for example the default -1 becomes DrivenPile. Helicoidal and
                    ' connection types keep whatever method was loaded.
                    PileInstallMethod = Math.Max(PileInstallMethod, Driving_Methods.DrivenPile) 'Driven preccast or steel piles

                Case General_Types.Helicoidal_Foundation

                Case General_Types.Connection_to_Existing_Elements

            End Select

            ' A file without subsections still gets one default section, so code that reads Li(0)
            ' finds an entry.
            If Li.Count = 0 Then
                Dim L1 As New Lsection(15, 0)
                Me.Li.Add(L1)
            End If
            ' Plate positions are rebuilt last so they use the final subsections, type and other
            ' loaded values together with the project's helical anchor data.
            GeneratePlatePositions(True, Project3D.HelicalAnchors)
        End Sub

        '''<summary> Erase a helical support </summary>
        Public Sub Erase_HelicalSupport(ByVal MyN As Integer,
                                  ByRef MySP As List(Of Pile),
                                  ByRef DS As DesignSection, ByRef OptionEraseWaleBeams As Boolean)

            ' RemoveAt throws when MyN is negative or not below the list count; the empty handler
            ' swallows that, so the list stays unchanged and the caller gets no sign that nothing
            ' was removed.
            Try

                ' Items after MyN move down one place, so indexes the caller holds for later items
                ' drop by one after a removal.
                MySP.RemoveAt(MyN)
            Catch ERR As Exception

            End Try
        End Sub

    End Class


End Module
