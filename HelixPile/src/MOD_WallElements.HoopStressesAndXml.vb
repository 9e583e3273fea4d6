' Supports per-stage work on a wall element: matching stages of other elements that use the same
' wall section, repairing inconsistent stage and elevation data, deciding whether the element is
' secondary to the main wall, computing hoop buckling safety factors and hoop stresses, forcing
' one wall section on all stages, shifting the element, and an XML round trip. Per-stage state
' lives in arrays indexed by stage number, such as IsActive, WallProperty, HoopMin, HoopMax and
' FS_HoopBuck. ReadXML recognises exactly the tag names WriteToXML emits, so a written element can
' be read back into a fresh instance.
Imports System.Xml

Partial Module MOD_WallElements
    Partial Public Class WallElement
        ''' <summary>
        ''' One match record: a design section index, an element index within that section's
        ''' WallElements, and that element's stages whose wall section equals this element's section
        ''' at the reference stage.
        ''' </summary>
        Private Structure iDSwaleElements
            Dim iDS As Integer
            Dim iWL As Integer
            Dim iSTcommon() As Integer
        End Structure
        Public Sub DetermineCriticalMomentsForStageProperty(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef Mleft As Double, ByRef Mright As Double)

            Dim iSTcommon() As Integer

            Dim iDSWL As iDSwaleElements()

            Dim numDSWL As Integer
            ' Starting at -1 lets the first match grow the array to a single slot at index 0.
            numDSWL = -1

            For iDS = 0 To DS.GetUpperBound(0)

                ' Sections not yet calculated are skipped whole, as are calculated sections with
                ' no elements.
                If DS(iDS).IsCalculated Then
                    If DS(iDS).WallElements.Count = 0 Then
                        Continue For
                    End If

                    For iWL = 0 To DS(iDS).WallElements.Count - 1

                        ' A record is appended only when the callee returns True, so iSTcommon is
                        ' only stored after it has just been rebuilt for this element.
                        If DetermineStagesWithSameProperties(MyN, Me, DS(iDS).WallElements(iWL), iSTcommon) Then
                            numDSWL = numDSWL + 1
                            ReDim Preserve iDSWL(numDSWL)
                            iDSWL(numDSWL).iDS = iDS
                            iDSWL(numDSWL).iWL = iWL
                            Array_Copy(iSTcommon, iDSWL(numDSWL).iSTcommon, -1)

                        End If
                    Next

                End If

            Next

        End Sub
        ''' <summary>
        ''' Takes the wall section W1 uses at stage MyN and scans every stage of W2, collecting the
        ''' indices of active stages with that same section. Example: if W1 uses section 2 and W2 is
        ''' active in stages 0, 2 and 3 with sections 2, 1 and 2, iSTcommon becomes {0, 3} and the
        ''' result is True.
        ''' </summary>
        Public Function DetermineStagesWithSameProperties(ByRef MyN As Integer, ByRef W1 As WallElement, ByRef W2 As WallElement, ByRef iSTcommon() As Integer) As Boolean

            Dim ipr As Integer
            Dim ist As Integer
            Dim is2 As Integer
            ipr = W1.WallProperty(MyN)

            is2 = -1
            For ist = 0 To W2.IsActive.GetUpperBound(0)
                If W2.IsActive(ist) Then
                    If W2.WallProperty(ist) = ipr Then
                        is2 = is2 + 1
                        ReDim Preserve iSTcommon(is2)
                        iSTcommon(is2) = ist
                    End If
                End If
            Next

            ' With no match the function ends without a Return, so VB yields the Boolean default
            ' False and iSTcommon is left as it was.
            If is2 >= 0 Then Return True

        End Function
        ''' <summary>
        ''' Repairs three kinds of inconsistency and appends a line to tempECHO for each repair; i
        ''' is used only to label the messages.
        ''' </summary>
        Public Sub IntegrityCheck(ByRef DS As DesignSection, ByRef tempECHO As String, ByRef i As Integer, ByRef WallSections() As Wall)

            Dim numstage As Integer
            Dim N As Integer

            numstage = DS.GetNumberOfStages
            ' The loop below indexes WallProperty up to numstage, so it relies on the array's
            ' upper bound being at least numstage.
            N = IsActive.GetUpperBound(0)
            If N <> numstage Then
                ResetStages(numstage)
                tempECHO = tempECHO & "The number of stages for wall element " & i & " changed from " & N & " to " & numstage & vbNewLine
            End If

            For IST = 0 To numstage
                ' Only the upper bound is checked. Example: with sections 0 to 2, a stored
                ' property 5 becomes 0.
                If WallProperty(IST) > WallSections.GetUpperBound(0) Then
                    WallProperty(IST) = 0
                    tempECHO = tempECHO & "The wall property the wall element" & i & " for stage " & IST & " was greater than the number of wall sections. Property reset to 0. " & vbNewLine
                End If
            Next

            ' Example: Top 10 and Bottom 12 give Bottom 9 and L 1.
            If Top <= Bottom Then
                tempECHO = tempECHO & "The top elevation " & Top & " for wall element " & Name & " is equal or below the bottom wall elevation " & Bottom & vbNewLine
                Bottom = Top - 1
                L = 1
                tempECHO = tempECHO & "     Bottom elevation set to Top -1 = " & Bottom & vbNewLine
            End If

        End Sub
        ''' <summary>
        ''' Uses the first active stage whose wall section is not water as the reference stage, and
        ''' returns False when no such stage exists. It reads that stage's surfaces from the staging
        ''' selected by WallIndex and first tests elevation, then falls back to PositionOption and
        ''' the side DR_Side reports.
        ''' </summary>
        Public Function IsSecondaryElement(ByRef DS As DesignSection, ByRef WLS() As Wall) As Boolean

            Dim DRS As Integer
            Dim WALLtop As Double
            Dim WallELbot As Double
            Dim iWLref As Integer
            ' Array.IndexOf returns -1 when no stage is active, which ends the search below.
            iWLref = Array.IndexOf(IsActive, True)
            Do
                If iWLref < 0 Then Return False
                If WLS(WallProperty(iWLref)).WallType <> Wall.enumWallType.WT_WATER Then Exit Do
                iWLref = Array.IndexOf(IsActive, True, iWLref + 1)
            Loop

            ' A WallIndex other than 0 or 1 leaves both elevations and DRS at 0.
            Select Case WallIndex
                Case 0
                    WallELbot = DS.Staging(0).S(iWLref).SurfaceL(DS.Staging(0).S(iWLref).SurfaceL.GetUpperBound(0)).Y
                    WALLtop = DS.Staging(0).S(iWLref).SurfaceR(0).Y
                    DRS = DS.Staging(0).S(iWLref).DR_Side
                Case 1
                    WallELbot = DS.Staging(1).S(iWLref).SurfaceL(DS.Staging(1).S(iWLref).SurfaceL.GetUpperBound(0)).Y
                    WALLtop = DS.Staging(1).S(iWLref).SurfaceR(0).Y
                    DRS = DS.Staging(1).S(iWLref).DR_Side
            End Select

            ' Tolerance below the higher surface: 1 normally, 3 in EN units.
            Dim DY As Double
            DY = 1
            If DS.ProjectInfo.UnitSystem = ProjectInformation.enumUnits.EN Then DY = 3
            ' Example: surfaces at 18 and 20 with DY 1 accept an element with Top 25 and Bottom
            ' 19.5, since 19.5 >= 19; Bottom 18 falls through to the position rules.
            If Top > Math.Max(WallELbot, WALLtop) And _
             Bottom >= Math.Max(WallELbot, WALLtop) - DY Then _
             Return True

            ' The two branches mirror each other for the side reported by DRS. Options 2 and 3
            ' return nothing when their test fails, and any unlisted option reaches End Function,
            ' so both yield False.
            If DRS <= 0 Then
                Select Case PositionOption
                    Case -1
                        Return False
                    Case 0
                        Return False
                    Case 1
                        Return True
                    Case 2
                        If Xoff >= 0 Then Return True
                    Case 3
                        ' Rounding to 3 decimals makes nearly equal positions count as equal,
                        ' which returns False.
                        If Math.Round(X, 3) > Math.Round(DS.Staging(WallIndex).MyWall.X, 3) Then Return True
                End Select
            Else
                Select Case PositionOption
                    Case -1
                        Return True
                    Case 0
                        Return False
                    Case 1
                        Return False
                    Case 2
                        If Xoff < 0 Then Return True
                    Case 3
                        If Math.Round(X, 3) < Math.Round(DS.Staging(WallIndex).MyWall.X, 3) Then Return True
                End Select
            End If

        End Function
        ''' <summary>
        ''' Computes stage MyN's hoop buckling safety factor and hoop stresses from the effective
        ''' axisymmetric thickness and the radius. Non-corrugated sections use a single buckling
        ''' load against HoopMin. Corrugated pipes evaluate an AASHTO load at every node in EL and
        ''' keep the smallest safety factor over the nodes whose hoop value is compressive.
        ''' </summary>
        Public Sub ComputeHoopStresses(ByRef MyN As Integer, ByRef myW() As Wall, ByRef S As ScratchWriter, ByRef ST As Stage, ByRef Wi As WallInstance, ByRef P3 As Project3D_Deep, ByRef Wres As WallResults)

            Dim T As Double
            Dim bo As Double
            Dim Fc As Double
            Dim tempECHO As String

            Dim th As Double

            Dim fs As Double
            Dim LOAD As Double
            Dim SIGMAMAX As Double
            Dim SIGMAMIN As Double
            Dim AtEl As Integer
            Dim FOSHOOP As Double
            Dim LoadLJ As Double

            If S IsNot Nothing Then S.WriteMSG("*Examine hoop buckling for wall element")

            bo = Top - Bottom
            Dim WT As Wall = myW(WallProperty(MyN))
            T = ReturnEffectiveWallAxisymThick(WT, Fc, True, bo, tempECHO, Wi, P3.GeneralInfo)
            If S IsNot Nothing Then S.WriteStageNumber(MyN, P3)

            If S IsNot Nothing Then S.WriteMSG("Effective hoop thickness with tolerances T= " & Math.Round(T, 3) & P3.GeneralInfo.UnitL)
            ' The raw thickness is echoed first, then negative values are clamped to 0.
            T = Math.Max(T, 0)

            th = 1
            SIGMAMAX = HoopMax(MyN)
            SIGMAMIN = HoopMin(MyN)

            ' Example: X 5, section width 1 and first left-surface point at X 0 give rad 5.5.
            Dim rad As Double = X + WT.W / 2 - ST.SurfaceL(0).X
            T = Math.Max(T, 0)

            ' th is the unit factor applied to stored stresses: 1/ConvLD² in EN units, otherwise
            ' 1/ConvE.
            If P3.GeneralInfo.UnitSystem = ProjectInformation.enumUnits.EN Then
                th = 1 / (P3.GeneralInfo.ConvLD ^ 2)
            Else
                th = 1 / P3.GeneralInfo.ConvE
            End If

            If WT.WallType <> Wall.enumWallType.WT_CORRUGATED_PIPE Then

                LOAD = HOOP_Buckling_Load(Fc, T, rad, P3.GeneralInfo)

                ' Water sections still compute LOAD but leave before any stress is stored, with a
                ' fixed safety factor of 100.
                If WT.WallType = Wall.enumWallType.WT_WATER Then
                    HasFS_Buckling_Hoop(MyN) = False
                    FS_HoopBuck(MyN) = 100
                    Exit Sub
                End If

                ' Only a compressive (negative) minimum gets a factor. Example: LOAD 500 and
                ' HoopMin -100 give 5. Otherwise FS_HoopBuck keeps its earlier value.
                If HoopMin(MyN) < 0 Then
                    If LOAD > 0 Then
                        FOSHOOP = LOAD / Math.Abs(HoopMin(MyN))
                    Else
                        FOSHOOP = 0
                    End If
                    FS_HoopBuck(MyN) = FOSHOOP
                End If

                ' With zero thickness the stored stresses keep their previous values.
                If T > 0 Then
                    HoopSigmaMAX(MyN) = th * SIGMAMAX / T
                    HoopSigmaMIN(MyN) = th * SIGMAMIN / T
                End If

            Else

                ' FOSHOOPmin starts at 1000, so if no node is compressive the factor reported
                ' below is 1000 and LOAD stays 0.
                Dim pMIN As Double = 1.0E+08
                Dim FOShoopCHEK As Double = 1000
                Dim FOSHOOPmin As Double
                FOSHOOPmin = 1000
                For N = 0 To EL.GetUpperBound(0)
                    AtEl = Find_iAtEL(Wres, EL(N))
                    LoadLJ = DEG(Wres.SpLJ(AtEl).Fr(MyN))

                    pMIN = Hoop_BucklingLoadAASHTO(WT.CorrugatedSheet.E, WT.CorrugatedSheet.rx,
                                                    rad, P3.GeneralInfo, LoadLJ,
                                                    WT.CorrugatedSheet.FySkin, WT.CorrugatedSheet.A * WT.CorrugatedSheet.PercentEffective / 100, WT.CorrugatedSheet.Fu)

                    ' The absolute value of Min(HoopJ, 0) is nonzero exactly when the node's hoop
                    ' value is negative. Example: pMIN 300 and HoopJ -60 give 5.
                    If Math.Abs(Math.Min(HoopJ(N, MyN), 0)) <> 0 Then
                        FOSHOOPCHEK = pMIN / Math.Abs(Math.Min(HoopJ(N, MyN), 0))

                        If FOSHOOPCHEK < FOSHOOPmin Then
                            LOAD = pMIN
                            FOSHOOPmin = FOSHOOPCHEK
                        End If
                    End If

                Next

                If HoopMin(MyN) < 0 Then
                    FS_HoopBuck(MyN) = FOSHOOPmin
                    HasFS_Buckling_Hoop(MyN) = True
                    If T > 0 Then
                        HoopSigmaMAX(MyN) = th * SIGMAMAX / T
                        ' In this branch the minimum stress is taken from the governing node's
                        ' buckling load, not from HoopMin.
                        HoopSigmaMIN(MyN) = th * LOAD / T
                    End If

                Else
                    FS_HoopBuck(MyN) = 100
                    HasFS_Buckling_Hoop(MyN) = False
                End If
            End If

        End Sub
        ''' <summary>
        ''' When a single section is used, copies stage 0's section index to every stage.
        ''' </summary>
        Public Sub PassSameWallSectionIndex(ByRef P3 As Project3D_Deep)

            If UseDifferentWallSections Then Exit Sub
            ' WallProperty(0) is passed by reference, so the clamped index is written back into it
            ' as well.
            PassSameWallSectionIndex(WallProperty(0), P3.WallSections)

        End Sub
        Public Sub PassSameWallSectionIndex(ByRef iSEC As Integer, ByRef WallSections() As Wall)

            ' If WallSections has no bounds the clamp is skipped and the unclamped index is still
            ' copied to every stage.
            On Error Resume Next
            iSEC = Math.Min(iSEC, WallSections.GetUpperBound(0))
            For iwp = 0 To WallProperty.GetUpperBound(0)
                WallProperty(iwp) = iSEC
            Next

        End Sub
        ''' <summary>
        ''' Returns -1 left of the staging wall's X, 1 right of the first right-surface point of
        ''' staging stage 0, and 0 in between or on any error. Example: with bounds 2 and 10, x1 of
        ''' 1, 5 and 12 give -1, 0 and 1.
        ''' </summary>
        Public Function DeterminePositionIndex(ByRef x1 As Double, ByRef DS As DesignSection, ByRef Windex As Integer) As Integer

            On Error GoTo L0

            Dim OP As Double = 0
            Dim xOP As Double
            Dim xBegin As Double
            xBegin = DS.Staging(Windex).MyWall.X
            Select Case Windex
                Case 0
                    xOP = DS.Staging(Windex).S(0).SurfaceR(0).X
                Case 1
                    xOP = DS.Staging(Windex).S(0).SurfaceR(0).X
            End Select


            If x1 < xBegin Then OP = -1
            ' Checked second, so it wins if both tests hold.
            If x1 > xOP Then OP = 1

L0:
            Return OP

        End Function

        ''' <summary>
        ''' Shifts both elevations by the same DZ, so L stays valid.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DZ As Double)

            X += DX

            Top += DZ

            Bottom += DZ

        End Sub
        ''' <summary>
        ''' Each element gets its zero-based position in the list as its ID.
        ''' </summary>
        Public Shared Sub WriteToXMLlist(ByRef w As XmlWriter, ByRef WL As List(Of WallElement), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim i As Integer = -1
            For Each E As WallElement In WL
                i = i + 1
                E.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Numbers and Booleans are written through VB's implicit conversion to String, and ReadXML
        ''' converts them back the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("WallElement")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("WallIndex", WallIndex)
            w.WriteElementString("Xoff", Xoff)

            w.WriteElementString("X", X)
            w.WriteElementString("Top", Top)
            w.WriteElementString("Bottom", Bottom)
            w.WriteElementString("L", L)
            w.WriteElementString("PositionOption", PositionOption)
            w.WriteElementString("IsSlave", IsSlave)
            w.WriteElementString("UseDifferentWallSections", UseDifferentWallSections)
            w.WriteElementString("FIX_ROT_top", FIX_ROT_top)
            w.WriteElementString("FIX_ROT_bot", FIX_ROT_bot)
            w.WriteElementString("FIX_TR_top", FIX_TR_top)
            w.WriteElementString("FIX_TR_bot", FIX_TR_bot)
            WriteBooleanArrayToXM(w, "IsActive", IsActive, "list")
            WriteIntegerArrayToXML(w, "WallProperty", WallProperty, "list")

            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' The list is emptied first, and only child nodes named WallElement become elements.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef WL As List(Of WallElement))
            WL.Clear()
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "WallElement"
                        Dim E As New WallElement
                        E.ReadXML(w.ChildNodes)
                        WL.Add(E)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Unknown tags are ignored, and fields whose tags are absent keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "Name"
                        Name = w.InnerText
                    Case "WallIndex"
                        WallIndex = w.InnerText
                    Case "Xoff"
                        Xoff = w.InnerText
                    Case "X"
                        X = w.InnerText
                    Case "Top"
                        Top = w.InnerText
                    Case "Bottom"
                        Bottom = w.InnerText
                    Case "L"
                        L = w.InnerText
                    Case "PositionOption"
                        PositionOption = w.InnerText
                    Case "IsSlave"
                        IsSlave = w.InnerText
                    Case "UseDifferentWallSections"
                        UseDifferentWallSections = w.InnerText
                    Case "FIX_ROT_top"
                        FIX_ROT_top = w.InnerText
                    Case "FIX_ROT_bot"
                        FIX_ROT_bot = w.InnerText
                    Case "FIX_TR_top"
                        FIX_TR_top = w.InnerText
                    Case "FIX_TR_bot"
                        FIX_TR_bot = w.InnerText
                    Case "IsActive"
                        ReadBooleanArrayFromXML(w, IsActive)
                    Case "WallProperty"
                        ReadIntegerArrayFromXML(w, WallProperty)
                End Select
            Next
        End Sub
    End Class
End Module
