' Keeps a module-wide list of named pile analysis profiles, each pairing a list of integer pile
' install method codes with a Helical_Analysis_Settings object. Five factory functions build the
' default profiles; they differ only in name, install method code and the number passed to
' ApplyRecommendedNHmethods. A pile gets its settings by searching the list for its install method
' code and receiving a copy of the first match. The list is saved as one PileAnalysisProfiles
' element holding one PileAnalysisProfile element per entry, and loading clears the list and
' rebuilds it from those elements.
Imports System.Xml

Module MOD_PIleAnalysisProfile
    Public PileAnalysisProfiles As New List(Of PileAnalysisProfile)
    Public Class PileAnalysisProfile
        Public Name As String
        Public PileInstallMethods As New List(Of Integer)
        Public H As Helical_Analysis_Settings
        Sub New(ByRef MyI As ProjectInformation)
            H = New Helical_Analysis_Settings(MyI)
        End Sub
        ''' <summary>
        ''' P is ByRef and is replaced by a new profile, so the caller's object is discarded. The
        ''' install codes are added to the new profile's own list rather than sharing this list, and
        ''' the settings are copied through CopyTo.
        ''' </summary>
        Public Sub Copy(ByRef P As PileAnalysisProfile, ByRef MyI As ProjectInformation)
            P = New PileAnalysisProfile(MyI)
            P.Name = Name
            P.PileInstallMethods.AddRange(PileInstallMethods)
            Me.H.CopyTo(P.H, MyI)
        End Sub
        ''' <summary>
        ''' The list is cleared first, so every existing profile is dropped. The order of the Add
        ''' calls is the order in which ReturnApplicableAnalysisProfile searches.
        ''' </summary>
        Public Sub SetDefaultProfiles(ByRef P As List(Of PileAnalysisProfile), ByRef MyI As ProjectInformation)
            P.Clear()
            P.Add(AddDrilledMethod(MyI))
            P.Add(AddCaissonMethod(MyI))
            P.Add(AddCFAMethod(MyI))
            P.Add(AddDrilledInDispMethod(MyI))
            P.Add(AddDrivenMethod(MyI))
        End Sub
        ''' <summary>
        ''' Each default factory sets both factors of safety to 3 and turns on tip resistance and
        ''' settlement analysis.
        ''' </summary>
        Public Function AddDrilledMethod(ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim PA As New PileAnalysisProfile(MyI)
            PA.H.ApplyRecommendedNHmethods(PA.H, False, 1)
            PA.Name = "Drilled pile methods"
            PA.H.FS_HelicalBearing = 3
            PA.H.FS_HelicalShaft = 3
            PA.PileInstallMethods.Add(PileInstallMethod.Drilled)
            PA.H.IncludeTipResistance = True
            PA.H.PerformSettlementAnalysis = True
            Return PA
        End Function
        Public Function AddCaissonMethod(ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim PA As New PileAnalysisProfile(MyI)
            PA.H.ApplyRecommendedNHmethods(PA.H, False, 3)
            PA.Name = "Caisson pile methods"
            PA.H.FS_HelicalBearing = 3
            PA.H.FS_HelicalShaft = 3
            ' The caisson and CFA profiles register the same Drilled code as the drilled profile.
            ' A lookup by code returns only the first match, so with the default order a Drilled
            ' pile gets the drilled profile.
            PA.PileInstallMethods.Add(PileInstallMethod.Drilled)
            PA.H.IncludeTipResistance = True
            PA.H.PerformSettlementAnalysis = True
            Return PA
        End Function
        Public Function AddCFAMethod(ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim PA As New PileAnalysisProfile(MyI)
            PA.H.ApplyRecommendedNHmethods(PA.H, False, 5)
            PA.Name = "CFA pile methods"
            PA.H.FS_HelicalBearing = 3
            PA.H.FS_HelicalShaft = 3
            PA.PileInstallMethods.Add(PileInstallMethod.Drilled)
            PA.H.IncludeTipResistance = True
            PA.H.PerformSettlementAnalysis = True
            Return PA
        End Function
        Public Function AddDrivenMethod(ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim PA As New PileAnalysisProfile(MyI)
            PA.H.ApplyRecommendedNHmethods(PA.H, False, 2)
            PA.Name = "Driven pile methods"
            PA.H.FS_HelicalBearing = 3
            PA.H.FS_HelicalShaft = 3
            PA.PileInstallMethods.Add(PileInstallMethod.Driven)
            PA.H.IncludeTipResistance = True
            PA.H.PerformSettlementAnalysis = True
            Return PA
        End Function
        Public Function AddDrilledInDispMethod(ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim PA As New PileAnalysisProfile(MyI)
            PA.H.ApplyRecommendedNHmethods(PA.H, False, 6)
            PA.Name = "Drilled-in-displacement pile methods"
            PA.H.FS_HelicalBearing = 3
            PA.H.FS_HelicalShaft = 3
            PA.PileInstallMethods.Add(PileInstallMethod.DrilledInDisp)
            PA.H.IncludeTipResistance = True
            PA.H.PerformSettlementAnalysis = True
            Return PA
        End Function
        ''' <summary>
        ''' The first profile whose code list contains MyInstallPileType wins, and a copy is
        ''' returned so that edits don't reach the stored profile. If no profile matches, Nothing is
        ''' returned, so callers must check for it. PA is only a placeholder here, because Copy
        ''' replaces it.
        ''' </summary>
        Public Shared Function ReturnApplicableAnalysisProfile(ByRef MyInstallPileType As Integer, ByRef P As List(Of PileAnalysisProfile), ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim PA As New PileAnalysisProfile(MyI)
            For i = 0 To P.Count - 1
                If P(i).PileInstallMethods.Contains(MyInstallPileType) = True Then
                    P(i).Copy(PA, MyI)
                    Return PA
                End If
            Next
            Return Nothing
        End Function
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("PileAnalysisProfile")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' Each install code is written as its own PileAnalysisProfile child element.
            For Each MI In PileInstallMethods
                w.WriteElementString("PileInstallMethod", MI)
            Next
            Me.H.WriteToXML(w, Name)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Only the install code list is cleared before reading, so Name and H keep their values
        ''' unless matching elements are present. Unknown elements are ignored, and CInt throws if a
        ''' code's text is not numeric.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNode)
            PileInstallMethods.Clear()
            For Each x As XmlNode In xL.ChildNodes
                Select Case x.LocalName
                    Case Is = "Name"
                        Name = x.InnerText
                    Case Is = "PileInstallMethod"
                        Dim PIM As Integer = CInt(x.InnerText)
                        Me.PileInstallMethods.Add(PIM)
                    Case Is = "HelicalAnalysisSettings"
                        Me.H.ReadFromXML(x)
                End Select
            Next
        End Sub

        Public Shared Sub WriteProfilesToXML(ByRef w As XmlWriter, ByRef ID As String, ByRef P As List(Of PileAnalysisProfile))
            w.WriteStartElement("PileAnalysisProfiles")
            w.WriteAttributeString("ID", P.Count)
            ' Starting at -1 makes the first profile's ID 0, so the IDs are zero-based list
            ' indexes. The parent element's ID attribute holds the profile count.
            Dim cI As Integer = -1
            For Each pAP In P
                cI = cI + 1
                pAP.WriteToXML(w, cI)
            Next
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadProfilesFromXML(ByRef xL As XmlNode, ByRef P As List(Of PileAnalysisProfile))
            P.Clear()
            For Each x As XmlNode In xL.ChildNodes
                Select Case x.LocalName
                    Case Is = "PileAnalysisProfile"
                        ' Each profile is built from MOD_3D_Project.GeneralInfo rather than from a
                        ' passed-in project. Profiles are added in document order, which sets the
                        ' search order.
                        Dim pAP As New PileAnalysisProfile(MOD_3D_Project.GeneralInfo)
                        pAP.ReadFromXML(x)
                        P.Add(pAP)
                End Select
            Next
        End Sub

    End Class
End Module
