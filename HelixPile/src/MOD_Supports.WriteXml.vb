' Saves Support objects to XML, reads them back, and keeps each support's per-stage input arrays
' the same length. WriteXMLlist wraps a list of supports in one element and calls WriteToXML for
' each. WriteToXML first calls ResizeStageInput, so every per-stage array and SoilReinfStageParam
' match the upper bound of IsActive before they are written by stage index. ReadXMLlist goes the
' other way and turns each child node named Support into a new Support through ReadXML.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports DeepEx2

Partial Module MOD_Supports

    Partial Public Class Support




        ''' <summary>
        ''' Shifts every entry of R.q by the same amount, changing R in place. With q = {1, 2} and
        ''' val = 0.5, q becomes {1.5, 2.5}.
        ''' </summary>
        Public Sub AddValueToBaseReaction(ByRef R As BaseSlabStageResults, ByRef val As Double)
            Dim j As Integer
            For j = 0 To R.q.GetUpperBound(0)
                R.q(j) += val
            Next
        End Sub
        ''' <summary>
        ''' n is an upper bound, not a count: n = 2 leaves each per-stage array with indices 0 to 2.
        ''' ReDim Preserve keeps the existing stage values and fills new slots with the type's
        ''' default (0 or False). A smaller n drops the trailing stages.
        ''' </summary>
        Public Sub ResizeStageInput(ByRef n As Integer)


            ReDim Preserve AutoLength(n)
            ReDim Preserve Fx(n)
            ReDim Preserve FxBasic(n)
            ReDim Preserve RmaxDYNAMIC(n)
            ReDim Preserve RminDYNAMIC(n)
            ReDim Preserve FxST(n)
            ReDim Preserve FxEND(n)
            ReDim Preserve Prestress(n)
            ReDim Preserve IsActive(n)
            ReDim Preserve IsFixedatEnd(n)
            ReDim Preserve IsFixedatWall(n)
            ReDim Preserve IsPrestressed(n)
            ReDim Preserve Pall(n)
            ReDim Preserve Pthermal(n)
            ReDim Preserve PallGEO(n)
            ReDim Preserve PallSTR(n)
            ReDim Preserve Prestress(n)
            ReDim Preserve Pult(n)
            ReDim Preserve PultGEO(n)
            ReDim Preserve PultSTR(n)
            ReDim Preserve ResultsExist(n)
            ReDim Preserve StressCheck(n)
            ReDim Preserve wL(n)
            ReDim Preserve ThermalE(n)
            ReDim Preserve TreatSlabAsPlug(n)
            ReDim Preserve PaccidentH(n)
            ReDim Preserve PaccidentY(n)
            ReDim Preserve Temperature(n)
            ReDim Preserve MSE_DirectFSsliding(n)
            ReDim Preserve MSE_Eccentricity(n)
            ' The soil-reinforcement list is brought to n + 1 entries as well. When it is empty it
            ' gets fresh objects, when it is longer it is trimmed from the end, and when it is
            ' shorter it is padded with clones of its last entry, so new stages inherit the last
            ' stage's settings.
            If Me.SoilReinfStageParam.Count = 0 Then
                For j = 0 To n
                    Me.SoilReinfStageParam.Add(New SoilReinforcementStageParameters)
                Next
            ElseIf n < Me.SoilReinfStageParam.Count - 1 Then
                ' Removing from the highest index downward keeps the remaining indices valid. With
                ' Count = 4 and n = 1, entries 3 and then 2 are removed.
                For j = Me.SoilReinfStageParam.Count - 1 To n + 1 Step -1
                    Me.SoilReinfStageParam.RemoveAt(j)
                Next
            ElseIf n > Me.SoilReinfStageParam.Count - 1 Then
                ' Count grows inside the loop, so each pass clones the entry just added. With
                ' Count = 2 and n = 3, this adds indices 2 and 3, both copies of the old index 1.
                For j = Me.SoilReinfStageParam.Count To n
                    Me.SoilReinfStageParam.Add(Me.SoilReinfStageParam(Me.SoilReinfStageParam.Count - 1).Clone)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Funzione che verifica se il supporto verra simulatoperimpedire che la sezione del muro nel punto di innesto del tirantese diventa tutta precompressa
        ''' il supporto viene simulato come un plug nella platea di fondazione
        ''' </summary>
        ''' <returns></returns>
        Public Function FEsimulateAsbase()


            ' Returns True as soon as any stage flags the slab as a plug. An empty array skips the
            ' loop and gives False.
            For j = 0 To TreatSlabAsPlug.GetUpperBound(0)
                If TreatSlabAsPlug(j) = True Then Return True
            Next
            Return False
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef sl As List(Of Support), ByRef GENNAME As String)
            ' write parameters
            w.WriteStartElement(GENNAME)
            ' The wrapper element is tagged ID="list". Each Support is nested inside it under its
            ' default element name "Support", which is the name ReadXMLlist matches when reading.
            w.WriteAttributeString("ID", "list")
            ' k is an Integer passed to the String ID parameter, so every support in the list is
            ' written with ID "-1". ReadXMLlist does not read this ID and rebuilds the list in
            ' document order.
            Dim k As Integer = -1
            For Each s As Support In sl
                s.WriteToXML(w, k)
            Next
            w.WriteEndElement()
            'end write parameters
        End Sub
        ''' <summary>
        ''' Writes one support as a single element containing, in order: scalar settings as child
        ''' elements, the AllowAutoLength array, a StageParameters block, the pile data, and one
        ''' SoilReinfStageParam element per list entry. The final WriteEndElement closes the element
        ''' opened here. Each value reaches WriteElementString as a String through implicit
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "Support")
            ' write parameters
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Tag", Me.Tag)
            w.WriteElementString("Angle", Me.Angle)
            w.WriteElementString("AnglePlane", Me.AnglePlane)
            MOD_XML.WriteBooleanArrayToXM(w, "AllowAutoLength", Me.AutoLength, "array")
            w.WriteElementString("AllowTension", Me.AllowTension)
            w.WriteElementString("StrutSectionType", Me.StrutSectionType)
            w.WriteElementString("ReleaseSlabVerticalEnds", Me.ReleaseSlabVerticalEnds)
            w.WriteElementString("ReleaseEndReaction", Me.ReleaseEndReaction)

            w.WriteElementString("EA", Me.EA)
            w.WriteElementString("EI", Me.EI)
            w.WriteElementString("ename", Me.ename)
            w.WriteElementString("BaseSpringMethod", Me.BaseSpringMethod)
            w.WriteElementString("BaseSubgradeReaction", Me.BaseSubgradeReaction)
            w.WriteElementString("FSP_MAX", Me.FSP_MAX)
            w.WriteElementString("FSP_MIN", Me.FSP_MIN)
            w.WriteElementString("Index", Me.Index)
            w.WriteElementString("IsPile", Me.IsPile)
            w.WriteElementString("IsPermanent", Me.IsPermanent)
            w.WriteElementString("IsSlave", Me.IsSlave)
            w.WriteElementString("IsHelicalAnchor", Me.IsHelicalAnchor)

            w.WriteElementString("kROT", Me.kROT)
            w.WriteElementString("kT", Me.kT)
            w.WriteElementString("Kx", Me.Kx)

            w.WriteElementString("Lfix", Me.Lfix)
            w.WriteElementString("Lfree", Me.Lfree)
            w.WriteElementString("LuH", Me.LuH)
            w.WriteElementString("LuV", Me.LuV)

            w.WriteElementString("Rmax", Me.Rmax)
            w.WriteElementString("Rmin", Me.Rmin)
            w.WriteElementString("S", Me.S)
            w.WriteElementString("Type", Me.Type)
            w.WriteElementString("UseCustomUnbraced", Me.UseCustomUnbraced)
            w.WriteElementString("UseElastoPlastic", Me.UseElastoPlastic)
            w.WriteElementString("WallIndex", Me.WallIndex)
            w.WriteElementString("WallIndexEnd", Me.WallIndexEnd)
            w.WriteElementString("X", Me.X)
            w.WriteElementString("Z", Me.Z)
            w.WriteElementString("Rfix", Me.Rfix)
            w.WriteElementString("MomentEffective", Me.MomentEffective)
            w.WriteElementString("IsHelicalAnchor", Me.IsHelicalAnchor)
            w.WriteElementString("WaleBeamIndex", Me.WaleBeamIndex)
            w.WriteElementString("WaleBeamIndexEnd", Me.WaleBeamIndexEnd)
            w.WriteElementString("MatIndex", Me.MatIndex)
            w.WriteElementString("UseMaterialStiff", Me.UseMaterialStiff)
            w.WriteElementString("MatType", Me.MatType)
            w.WriteElementString("ELPL_stiff", Me.ELPL_stiff)
            w.WriteElementString("Position", Me.Position)
            w.WriteElementString("IsConnectedToHeelBlock", Me.IsConnectedToHeelBlock)
            w.WriteElementString("HeelBlockConnectionIndex", Me.HeelBlockConnectionIndex)
            w.WriteElementString("BetaTemp", Me.BetaTemp)
            w.WriteElementString("AdjustStiffness", Me.AdjustStiffness)
            w.WriteElementString("SharedSupportIndex", Me.SharedSupportIndex)
            w.WriteElementString("ShareReactionload", Me.ShareReactionload)
            w.WriteElementString("StiffAdjustPercent", Me.StiffAdjustPercent)
            w.WriteElementString("MinEccentricity", Me.MinEccentricity)
            w.WriteElementString("MinEccentricityY", Me.MinEccentricityY)
            w.WriteElementString("IncludeSecondaryPY", Me.IncludeSecondaryPY)
            w.WriteElementString("MSE_ConnectionStrengthType", Me.MSE_ConnectionStrengthType)
            w.WriteElementString("MSE_ConnectionPercent", Me.MSE_ConnectionPercent)
            w.WriteElementString("MSE_ConnectionStrengthUser", Me.MSE_ConnectionStrengthUser)
            'STAGE Input 
            Dim n As Integer = Me.IsActive.GetUpperBound(0)
            ' IsActive sets the stage count. Resizing first gives every array read in the loop
            ' below, and SoilReinfStageParam, the same upper bound n, so indexing by i cannot run
            ' past a shorter array.
            Me.ResizeStageInput(n)
            w.WriteStartElement("StageParameters")
            ' nStages holds the upper bound, not the count. Three stages give n = 2, nStages = 2
            ' and StageParameter IDs 0, 1 and 2. If IsActive is empty, n = -1 and no
            ' StageParameter is written.
            w.WriteAttributeString("nStages", n)
            w.WriteElementString("nStages", n)
            Dim i As Integer
            For i = 0 To n
                w.WriteStartElement("StageParameter")
                w.WriteAttributeString("ID", i)
                w.WriteElementString("AutoLength", Me.AutoLength(i))
                w.WriteElementString("Fx", Me.Fx(i))
                w.WriteElementString("FxBasic", Me.FxBasic(i))
                w.WriteElementString("FxST", Me.FxST(i))
                w.WriteElementString("FxEND", Me.FxEND(i))
                w.WriteElementString("Prestress", Me.Prestress(i))
                w.WriteElementString("IsActive", Me.IsActive(i))
                w.WriteElementString("IsFixedatEnd", Me.IsFixedatEnd(i))
                w.WriteElementString("IsFixedatWall", Me.IsFixedatWall(i))
                w.WriteElementString("IsPrestressed", Me.IsPrestressed(i))
                w.WriteElementString("Pall", Me.Pall(i))
                w.WriteElementString("Pthermal", Me.Pthermal(i))
                w.WriteElementString("PallGEO", Me.PallGEO(i))
                w.WriteElementString("PallSTR", Me.PallSTR(i))
                w.WriteElementString("Prestress", Me.Prestress(i))
                w.WriteElementString("Pult", Me.Pult(i))
                w.WriteElementString("PultGEO", Me.PultGEO(i))
                w.WriteElementString("PultSTR", Me.PultSTR(i))
                w.WriteElementString("ResultsExist", Me.ResultsExist(i))
                w.WriteElementString("StressCheck", Me.StressCheck(i))
                w.WriteElementString("wL", Me.wL(i))
                w.WriteElementString("ThermalE", Me.ThermalE(i))
                w.WriteElementString("TreatSlabAsPlug", Me.TreatSlabAsPlug(i))
                w.WriteElementString("PaccidentH", Me.PaccidentH(i))
                w.WriteElementString("PaccidentY", Me.PaccidentY(i))
                w.WriteElementString("Temperature", Me.Temperature(i))
                w.WriteEndElement()
            Next
            'End STAGE Inpit
            w.WriteEndElement()

            ' The pile data goes inside this support's element, after the stage block and before
            ' the soil-reinforcement entries.
            Me.MyPile.WriteToXML(w)

            If Me.SoilReinfStageParam.Count > 0 Then
                For i = 0 To Me.SoilReinfStageParam.Count - 1
                    ' After ResizeStageInput this list holds n + 1 entries, so each entry's ID i
                    ' lines up with the StageParameter IDs written above.
                    Me.SoilReinfStageParam(i).WriteToXML(w, i, "SoilReinfStageParam")
                Next
            End If



            'end write parameters
            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Replaces the list's contents: sl is cleared first, then each node named Support becomes
        ''' a new Support filled by ReadXML from its child nodes and is appended in document order.
        ''' Nodes with any other name are skipped. Passing the children of the list element written
        ''' by WriteXMLlist therefore yields one Support for each one written.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef sl As List(Of Support))
            sl.Clear()
            For Each nn As Xml.XmlNode In wn

                Dim s As System.Xml.XmlNode
                Select Case nn.LocalName
                    Case "Support"
                        s = nn
                        Dim si As New Support
                        si.ReadXML(s.ChildNodes)
                        sl.Add(si)
                End Select
            Next
        End Sub

    End Class



End Module
