''' <summary>
''' Computes the extra lateral earth pressure that compaction rollers put on a wall, and stores
''' roller and compactor data. Each included RollerLoad becomes a strip load lying between two
''' distances from the wall. CalculateCompactorSurcharges then walks the wall's node elevations
''' below that side's surface. At each node it combines the 2-D elastic stress from Dsh_4512 with
''' the at-rest and overburden terms of qComp4511 and Dsh_Prime_4513, and adds the increase, scaled
''' by LF, into the left or right R values for load case MyN. RollerLoad saves and loads itself as
''' delimited text and XML, and RollerCompactor reads a tab-separated compactor table and builds a
''' summary grid, both converting units through ModMain.
''' </summary>
Module MOD_Compaction_Pressures
    Public Class CompactionPressureCalculator
        ''' <summary>
        ''' Adds the at-rest term (1 - sin PHIRAD)·svEff to the elastic stress DSH4512 scaled by
        ''' 0.25·(5^sin PHIRAD - 1). For PHIRAD = 0.5236 rad, sin = 0.5, so the result is 0.5·svEff
        ''' + 0.309·DSH4512.
        ''' </summary>
        Public Shared Function qComp4511(ByRef DSH4512 As Double, ByRef PHIRAD As Double, ByVal svEff As Double) As Double

            qComp4511 = (1 - Math.Sin(PHIRAD)) * svEff + 0.25 * (5 ^ Math.Sin(PHIRAD) - 1) * DSH4512

        End Function
        ''' <summary>
        ''' Returns the horizontal stress at depth zDepth under a strip of intensity pLineLoad
        ''' between x1min and x2max from the wall, with v used as Poisson's ratio. The bracket is
        ''' the far-edge term minus the near-edge term, so two equal edges give 0.
        ''' </summary>
        Public Shared Function Dsh_4512(ByRef pLineLoad As Double, ByRef v As Double, ByRef x1min As Double, ByRef x2max As Double, ByRef zDepth As Double) As Double
            'part of equation 4.5-1.2 in AGI TM3-34 based on Boussinesq and Love's 2-D solution

            Dim myzD As Double 'depth from top of line load

            Dim x1Lover3 As Double
            Dim x2Lover3 As Double

            ' Ordering the edges lets callers pass them either way round. Both must be nonzero,
            ' since the depth is divided by each.
            x1Lover3 = Math.Min(x1min, x2max)
            x2Lover3 = Math.Max(x1min, x2max)

            myzD = zDepth

            ' Zero depth returns 0 instead of dividing by myzD.
            If myzD = 0 Then
                Dsh_4512 = 0

            Else

                Dsh_4512 = pLineLoad / (Math.PI * myzD) * (1 / (1 + (myzD / x2Lover3) ^ 2) ^ 1.5 - (1 - 2 * v) / ((1 + (myzD / x2Lover3) ^ 2) ^ 0.5 + myzD / x2Lover3) - 1 / (1 + (myzD / x1Lover3) ^ 2) ^ 1.5 + (1 - 2 * v) / ((1 + (myzD / x1Lover3) ^ 2) ^ 0.5 + myzD / x1Lover3))

            End If
        End Function

        ''' <summary>
        ''' Gives the growth in horizontal pressure for an extra effective vertical stress DELTA_SVE
        ''' below the peak node. With sin PHIrad = 0.5 the factor is 0.25·0.5·(5 - 2.236) ≈ 0.346,
        ''' so DELTA_SVE = 10 gives about 3.46.
        ''' </summary>
        Public Shared Function Dsh_Prime_4513(ByRef PHIrad As Double, ByRef DELTA_SVE As Double) As Double
            Dsh_Prime_4513 = 0.25 * (1 - Math.Sin(PHIrad)) * (5 - 5 ^ Math.Sin(PHIrad)) * DELTA_SVE
        End Function

        ''' <summary>
        ''' Applies each roller whose Include flag is set, in list order, so their pressures add up
        ''' in the same load case.
        ''' </summary>
        Public Shared Sub CalculateCompactorSurchargesRollerLoad(ByRef RL As List(Of RollerLoad), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MySide As Integer, ByRef LF As Double)

            If RL.Count = 0 Then Exit Sub
            For i = 0 To RL.Count - 1
                If RL(i).Include Then
                    CalculateCompactorSurchargesRollerLoad(RL(i), MyN, MyW, ST, MySide, LF)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Turns one roller into a strip: weight over width gives the intensity, and the strip runs
        ''' from x1 to x1 + Width. For W = 6, Width = 8 and x1 = 3, this passes 0.75 over 3 to 11.
        ''' </summary>
        Public Shared Sub CalculateCompactorSurchargesRollerLoad(ByRef R As RollerLoad, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MySide As Integer, ByRef LF As Double)

            Dim pLineLoad As Double = R.W / R.Width
            Dim x2 As Double = R.x1 + R.Width
            ' Only the near edge is held at 0.01 or more, keeping Dsh_4512 away from a zero
            ' divisor; the far edge still uses the unclamped x1.
            Dim x1 As Double = Math.Max(R.x1, 0.01)

            CalculateCompactorSurcharges(pLineLoad, x1, x2, MyN, MyW, ST, MySide, LF)

        End Sub


        ''' <summary>
        ''' Works in passes over nodes i to Nd. It finds the node of peak elastic stress, computes
        ''' qComp4511 at each node, caps nodes above the peak at the passive value and rebuilds
        ''' nodes below it from the peak plus overburden growth. It then subtracts the at-rest part
        ''' and adds what is left.
        ''' </summary>
        Public Shared Sub CalculateCompactorSurcharges(ByRef pLineLoad As Double, ByRef x1min As Double, ByRef x2max As Double, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MySide As Integer, ByRef LF As Double)
            'this routine calculates the lateral pressure due compaction surcharge
            'MyN is the index of the load case being processed

            'equations 4.5-1.2 through 4.5-1.6 in AGI TM3-34
            'Based on the method presented in Naval Facility Design guide DM-7.02 50 Dock or Quay Walls and 51 Retaining Structures 

            Dim TEL As Double = ST.ReturnSideElev(MySide)
            ' Nothing is added when this side's surface is at or below the active wall bottom.
            If TEL <= ST.WallBottomActive Then Exit Sub

            ' i is the node index found for the surface elevation TEL; a negative result is lifted
            ' to 0 so the loops start at the top node.
            Dim i As Integer = MOD_Walls.Find_iAtEL(MyW.RES.EL, TEL)
            i = Math.Max(i, 0)

            Dim Nd As Integer = MyW.Nd
            Dim DSH As Double() = New Double(Nd) {}, DSH2 As Double() = New Double(Nd) {}
            Dim SVxo As Double() = New Double(Nd) {}, SVxo2 As Double() = New Double(Nd) {}
            Dim PHIO As Double() = New Double(Nd) {}, PHIO2 As Double() = New Double(Nd) {}
            Dim SVeff As Double() = New Double(Nd) {}
            Dim Z1 As Double
            Dim dShMax As Double = 0
            Dim iShear As Integer = 0

            For ii As Integer = 0 To Nd
                PHIO(ii) = MyW.nPoissonI(ii)
                PHIO2(ii) = MyW.nPoissonJ(ii)
            Next

            ' A MySide of 0 or below reads the left-side values, anything else the right. The same
            ' test picks where results are added at the end.
            If MySide <= 0 Then
                For ii As Integer = 0 To Nd
                    ' Fr(MyN) is used below as the angle in radians, both in qComp4511 and in the
                    ' at-rest term 1 - sin.
                    SVxo(ii) = MyW.SpLI(ii).Fr(MyN)
                    SVxo2(ii) = MyW.SpLJ(ii).Fr(MyN)
                    SVeff(ii) = MyW.SvL(ii, MyN)
                Next
            Else
                For ii As Integer = 0 To Nd
                    SVxo(ii) = MyW.SpRI(ii).Fr(MyN)
                    SVxo2(ii) = MyW.SpRJ(ii).Fr(MyN)
                    SVeff(ii) = MyW.SvR(ii, MyN)
                Next
            End If

            ' This pass only locates iShear, the node with the largest elastic stress from either
            ' array. iShear stays 0 if no value is positive.
            For ii As Integer = i To Nd


                Z1 = TEL - MyW.RES.EL(ii) 'depth from the top of the load

                DSH(ii) = Dsh_4512(pLineLoad, PHIO(ii), x1min, x2max, Z1)
                DSH2(ii) = Dsh_4512(pLineLoad, PHIO2(ii), x1min, x2max, Z1)

                If DSH(ii) > dShMax Then
                    iShear = ii
                    dShMax = DSH(ii)
                End If

                If DSH2(ii) > dShMax Then
                    iShear = ii
                    dShMax = DSH2(ii)
                End If

            Next

            For ii As Integer = i To Nd

                Z1 = TEL - MyW.RES.EL(ii)

                ' Replaces the pass-one values with the full compaction pressure, recomputing the
                ' elastic stress.
                DSH(ii) = qComp4511(Dsh_4512(pLineLoad, PHIO(ii), x1min, x2max, Z1), SVxo(ii), SVeff(ii))
                DSH2(ii) = qComp4511(Dsh_4512(pLineLoad, PHIO2(ii), x1min, x2max, Z1), SVxo2(ii), SVeff(ii))

            Next

            ' dShMax now becomes the larger full pressure at iShear, not the elastic peak found
            ' above.
            dShMax = Math.Max(DSH(iShear), DSH2(iShear))

            'calculate equation 4.5-1.4 in AGI TM3-34 
            'the wall passive

            For ii As Integer = i To iShear
                ' Above the peak, negative values are raised to 0 and capped at Rankine_Kp times
                ' SVeff. If iShear is above i (lower index), this loop does not run.
                DSH(ii) = Math.Min(Math.Max(DSH(ii), 0), Rankine_Kp(SVxo(ii), True) * SVeff(ii))
                DSH2(ii) = Math.Min(Math.Max(DSH2(ii), 0), Rankine_Kp(SVxo2(ii), True) * SVeff(ii))

            Next

            ' Effective vertical stress at the peak node; deeper nodes grow only by their
            ' overburden beyond this.
            Dim SIGMA_V As Double = SVeff(iShear)

            'change the sloping overburden at depth to acount for load
            For ii As Integer = iShear To Nd
                Dim DeltaSVe As Double = Math.Max(SVeff(ii) - SIGMA_V, 0)
                ' Below the peak, pressure is dShMax plus the Dsh_Prime_4513 growth, but never
                ' less than at-rest. With sin = 0.5, dShMax = 5, a rise of 10 and SVeff = 20, this
                ' gives max(5 + 3.46, 10) = 8.46.
                DSH(ii) = Math.Max(dShMax + Dsh_Prime_4513(SVxo(ii), DeltaSVe), (1 - Math.Sin(SVxo(ii))) * SVeff(ii))
                DSH2(ii) = Math.Max(dShMax + Dsh_Prime_4513(SVxo2(ii), DeltaSVe), (1 - Math.Sin(SVxo2(ii))) * SVeff(ii))
            Next

            ' Subtracts the at-rest pressure and floors the result at 0, leaving only the
            ' compaction increase. Nodes whose value fell back to at-rest therefore add nothing.
            For ii As Integer = 0 To Nd
                DSH(ii) = Math.Max(DSH(ii) - (1 - Math.Sin(SVxo(ii))) * SVeff(ii), 0)
                DSH2(ii) = Math.Max(DSH2(ii) - (1 - Math.Sin(SVxo2(ii))) * SVeff(ii), 0)
            Next


            ' Values are scaled by LF and added rather than assigned, so several rollers
            ' accumulate in R(MyN).
            If MySide <= 0 Then
                For ii As Integer = i To Nd
                    MyW.SpLI(ii).R(MyN) += DSH(ii) * LF
                    MyW.SpLJ(ii).R(MyN) += DSH2(ii) * LF
                Next
            Else
                For ii As Integer = i To Nd
                    MyW.SpRI(ii).R(MyN) += DSH(ii) * LF
                    MyW.SpRJ(ii).R(MyN) += DSH2(ii) * LF
                Next
            End If

        End Sub

    End Class

    ''' <summary>
    ''' One roller strip load: weight W spread over Width, starting x1 from the wall. Include
    ''' decides whether CalculateCompactorSurchargesRollerLoad uses it.
    ''' </summary>
    Public Class RollerLoad
        Public AnalysisMethod As Integer
        Public Name As String
        Public x1 As Double 'distance from the wall to the start of the line load
        Public Width As Double 'Width of the line load
        Public W As Double 'The weight of the roller
        Public Include As Boolean

        Public Sub New()
        End Sub
        ''' <summary>
        ''' With OptReset, the roller is included and given defaults. A UnitSystem above 1 replaces
        ''' those defaults, and above 2 they are converted from unit system 2 with rounding. MyI is
        ''' read only when OptReset is True.
        ''' </summary>
        Public Sub New(ByRef OptReset As Boolean, ByRef MyI As ProjectInformation)

            If OptReset Then
                Include = True
                x1 = 3.0#
                Width = 8.0#
                W = 6.0#
                If MyI.UnitSystem > 1 Then
                    x1 = 1
                    Width = 2.2
                    W = 30
                End If
                If MyI.UnitSystem > 2 Then
                    Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(2, MyI.UnitSystem)
                    ModifyUnits(UC, True)
                End If
            End If
        End Sub

        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String

            ' An empty Name is written as one space, which also changes this object's own Name.
            If Name = "" Then Name = " "
            ' Fields go in the order FromString reads them, separated by DIVS and ending with
            ' vbNewLine. MyVER is not used.
            ToString = Name & DIVS & AnalysisMethod & DIVS & x1 & DIVS & Width & DIVS & W & DIVS & Include & vbNewLine

        End Function

        ''' <summary>
        ''' Reads fields back in ToString order, advancing the shared position n. Each text piece is
        ''' converted implicitly to the field type, and the last field ends at the newline.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef divs As String, ByRef n As Integer)
            Name = GetTextToCharNew(e, n, divs)
            AnalysisMethod = GetTextToCharNew(e, n, divs)
            x1 = GetTextToCharNew(e, n, divs)
            Width = GetTextToCharNew(e, n, divs)
            W = GetTextToCharNew(e, n, divs)
            Include = GetTextToCharNew(e, n, vbNewLine)
        End Sub

        ''' <summary>
        ''' Writes an element named GENNAME with one RollerLoad child per entry, IDs 0, 1, 2 … in
        ''' list order. A Nothing list gives an empty element.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef x As Xml.XmlWriter, ByRef L As List(Of RollerLoad), ByRef GENNAME As String)
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", "list")
            Dim n As Integer
            If L IsNot Nothing Then
                n = -1
                For Each W As RollerLoad In L
                    n += 1
                    W.WriteToXML(x, n)
                Next
            End If
            x.WriteEndElement()
        End Sub

        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("RollerLoad")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)
            x.WriteElementString("AnalysisMethod", AnalysisMethod)
            x.WriteElementString("x1", x1)
            x.WriteElementString("Width", Width)
            x.WriteElementString("W", W)
            x.WriteElementString("Include", Include)
            x.WriteEndElement()


        End Sub

        ''' <summary>
        ''' Clears L, then builds one RollerLoad per child named RollerLoad and skips other nodes.
        ''' The ID attribute is not read, so order comes from document order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef x As Xml.XmlNodeList, ByRef L As List(Of RollerLoad))
            L.Clear()
            For Each XN As Xml.XmlNode In x
                Select Case XN.LocalName
                    Case Is = "RollerLoad"
                        Dim U As New RollerLoad
                        U.ReadFromXML(XN.ChildNodes)
                        L.Add(U)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Unknown child names are ignored, and missing ones keep the parameterless defaults
        ''' (Include False, numbers 0). InnerText is converted implicitly.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            For Each XN As Xml.XmlNode In xl
                Select Case XN.LocalName
                    Case Is = "Name" : Name = XN.InnerText
                    Case Is = "AnalysisMethod" : AnalysisMethod = XN.InnerText
                    Case Is = "x1" : x1 = XN.InnerText
                    Case Is = "Width" : Width = XN.InnerText
                    Case Is = "W" : W = XN.InnerText
                    Case Is = "Include" : Include = XN.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' R2 is ByRef, so a Nothing variable in the caller receives the new instance.
        ''' </summary>
        Sub CopyTo(ByRef R2 As RollerLoad)
            If R2 Is Nothing Then R2 = New RollerLoad
            R2.Name = Name
            R2.AnalysisMethod = AnalysisMethod
            R2.x1 = x1
            R2.Width = Width
            R2.W = W
            R2.Include = Include
        End Sub
        ''' <summary>
        ''' Clears R2 and copies each entry of R1 into a new RollerLoad, so later edits to items in
        ''' either list do not reach the other.
        ''' </summary>
        Public Shared Sub CopyList(ByRef R1 As List(Of RollerLoad), ByRef R2 As List(Of RollerLoad))
            If R2 Is Nothing Then R2 = New List(Of RollerLoad)
            R2.Clear()
            If R1.Count > 0 Then
                For i As Integer = 0 To R1.Count - 1
                    Dim U As New RollerLoad
                    R1(i).CopyTo(U)
                    R2.Add(U)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Scales lengths by U.L and weight by U.F, then optionally rounds to U.rL and U.rF digits.
        ''' </summary>
        Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            x1 *= U.L
            Width *= U.L

            W *= U.F

            If DoRound Then
                x1 = Math.Round(x1, U.rL)
                Width = Math.Round(Width, U.rL)
                W = Math.Round(W, U.rF)
            End If

        End Sub

        ''' <summary>
        ''' Writes a header line, the last index (Count - 1, so -1 for an empty list), the records,
        ''' and an end line. For MyVER below 19.02 nothing is written and the result is Nothing.
        ''' </summary>
        Public Shared Function RollerListToString(ByRef R As List(Of RollerLoad), ByRef MyVER As Double, ByRef DIVS As String) As String
            If MyVER >= 19.02 Then
                Dim n As Integer = R.Count - 1
                RollerListToString += "*Roller List Loads" & vbNewLine
                RollerListToString += n & vbNewLine
                For i As Integer = 0 To n
                    RollerListToString += R(i).ToString(MyVER, DIVS)
                Next
                RollerListToString += "*End roller list loads" & vbNewLine
            End If
        End Function

        ''' <summary>
        ''' Mirrors RollerListToString: skips the header, reads the last index, reads that many plus
        ''' one records and skips the end line, advancing n throughout. An empty list (index -1) or
        ''' MyVER below 19.02 returns Nothing, not an empty list.
        ''' </summary>
        Public Shared Function RollerListFromString(ByRef e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef DIVS As String) As List(Of RollerLoad)
            Dim R As New List(Of RollerLoad)

            Dim Ntot As Integer = -1
            If MyVER >= 19.02 Then
                GetTextToCharNew(e, n, vbNewLine)
                Ntot = GetTextToCharNew(e, n, vbNewLine)
                If Ntot >= 0 Then
                    For i As Integer = 0 To Ntot
                        Dim U As New RollerLoad
                        U.FromString(e, MyVER, DIVS, n)
                        R.Add(U)
                    Next
                End If
                GetTextToCharNew(e, n, vbNewLine)
                If Ntot >= 0 Then Return R
            End If
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' A catalogue compactor with drum width, weight and high and low centrifugal forces, filled
    ''' from a tab-separated file.
    ''' </summary>
    Public Class RollerCompactor
        Public Name As String
        Public DrumWidth As Double
        Public Weight As Double
        Public CentrifugalForceHigh As Double
        Public CentrifugalForceLow As Double

        Public Sub New() 'blank 
        End Sub

        ''' <summary>
        ''' Drum width is scaled as a length and all three forces by U.F, with optional rounding.
        ''' </summary>
        Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            DrumWidth *= U.L

            Weight *= U.F
            CentrifugalForceLow *= U.F
            CentrifugalForceHigh *= U.F
            If DoRound Then
                DrumWidth = Math.Round(DrumWidth, U.rL)
                Weight = Math.Round(Weight, U.rF)
                CentrifugalForceLow = Math.Round(CentrifugalForceLow, U.rF)
                CentrifugalForceHigh = Math.Round(CentrifugalForceHigh, U.rF)
            End If
        End Sub

        Public Shared Sub ReadFromStandardDatabase(ByRef R As List(Of RollerCompactor), ByRef MyI As ProjectInformation)
            ReadFromDatabase(ModMain.ParentDirectory & "TXTdata\CompactorData\VibratoryCompactRollerData.txt", R, MyI)
        End Sub

        ''' <summary>
        ''' Appends to R without clearing it first.
        ''' </summary>
        Public Shared Sub ReadFromDatabase(ByRef fname As String, ByRef R As List(Of RollerCompactor), ByRef MyI As ProjectInformation)
            Dim fn As Integer = 104
            Try
                ' Closes the file number first in case it was left open; any error from that close
                ' is ignored.
                FileClose(fn)
            Catch ex As Exception
            End Try
            Try
                FileOpen(fn, fname, OpenMode.Input)
                LineInput(fn) 'one header line
                Do Until EOF(fn)
                    Dim e() As String = LineInput(fn).Split(vbTab)
                    ' Rows with fewer than seven tab fields are skipped. Column 1 holds the row's
                    ' unit system, and rows in a different system are converted to MyI.UnitSystem
                    ' with rounding.
                    If e.GetUpperBound(0) >= 6 Then
                        Dim U As New RollerCompactor
                        U.Name = e(0)
                        Dim InUnits As Integer = e(1)
                        U.DrumWidth = e(2)
                        U.Weight = e(4)
                        U.CentrifugalForceHigh = e(5)
                        U.CentrifugalForceLow = e(6)

                        If InUnits <> MyI.UnitSystem Then
                            Dim U2 As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(InUnits, MyI.UnitSystem)
                            U.ModifyUnits(U2, True)
                        End If
                        R.Add(U)
                    End If
                Loop
            Catch ex As Exception
                ' A read or conversion error ends the loop with a message, and rows added before
                ' it stay in R.
                MsgBox("Unable to read compactor data file " & fname & ": " & ex.Message, MsgBoxStyle.Exclamation)
            End Try
            Try
                FileClose(fn)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The first index is the field (0 name through 4 low force) and the second is the row. Row
        ''' 0 holds headings with the project's unit labels, and compactor k goes in row k + 1. With
        ''' two compactors, rows 1 and 2 are filled and row 3 stays Nothing.
        ''' </summary>
        Public Shared Function GenerateSummaryTable(ByRef R As List(Of RollerCompactor), ByRef MyI As ProjectInformation) As String(,)
            Dim MyCol As Integer = R.Count + 1
            Dim i As Integer, ii As Integer
            Dim o(4, 0 To MyCol) As String
            i = 0
            o(0, i) = "Name"
            o(1, i) = "Weight (" & MyI.UnitF & ")"
            o(2, i) = "Drum width (" & MyI.UnitL & ")"
            o(3, i) = "Centrifugal force high (" & MyI.UnitF & ")"
            o(4, i) = "Centrifugal force low (" & MyI.UnitF & ")"
            If R.Count > 0 Then
                For ii = 0 To R.Count - 1
                    i += 1
                    o(0, i) = R(ii).Name
                    o(1, i) = R(ii).Weight
                    o(2, i) = R(ii).DrumWidth
                    o(3, i) = R(ii).CentrifugalForceHigh
                    o(4, i) = R(ii).CentrifugalForceLow
                Next
            End If
            Return o
        End Function


    End Class
End Module
