''' <summary>
''' Stores one tunnel lining's analysis results for each stage: most quantities are 2-D arrays
''' indexed (point, stage), and per-stage summaries are 1-D arrays indexed by stage. The
''' two-argument RedimTunnelResults sizes the arrays, including IsActive. The one-argument overload
''' later reuses IsActive's length to resize the point dimension, so IsActive must already exist,
''' either from that first call or from ReadXML. After the arrays are filled, addXYcoordinates
''' copies node positions, calculateMinMax stores each stage's extremes, and SmoothStressRing and
''' AmplifyMomentShearAxialResults change the end values in place. WriteToXML and ReadXML, with
''' their list versions, persist a fixed set of the arrays by element name.
''' </summary>
Public Class TunnelSegmentResults

    Public sectionId As Integer

    ''' <summary>
    ''' addXYcoordinates gives x and y one entry per mesh node, and FindClosestNode searches them.
    ''' </summary>
    Public x(), y() As Double

    ''' <summary>
    ''' Each array is indexed (point, stage); the i and j arrays at one point form the pair that
    ''' SmoothStressRing averages and that the ReturnMaxMin methods scan together.
    ''' </summary>
    Public Mi(,), Mj(,), Ni(,), Nj(,), Qi(,), Qj(,) As Double

    Public dx(,), dy(,) As Double
    Public crackWidth(,) As Double

    Public McapL(,), McapR(,), VcapTOP(,), VcapBOT(,), Pcap(,) As Double
    Public StressCheck(,), StressCheckP(,), StressCheckM(,), StressCheckV(,), StressCheckMaxMST(), StressCheckMaxPST(), StressCheckMaxV() As Double

    ''' <summary>
    ''' Neither RedimTunnelResults overload allocates these two; in this class they only get data
    ''' through ReadXML, and WriteToXML writes whatever they hold.
    ''' </summary>
    Public ReactionPer(,), Reactionshear(,) As Double


    ''' <summary>
    ''' One entry per stage, filled by calculateMinMax; the ReturnMaxMin methods have output
    ''' parameters that share the names dxmin and dxmax and shadow these fields inside those
    ''' methods.
    ''' </summary>
    Public Mmax(), Mmin(), Dxmax(), dxmin(), Qmax(), Qmin(), Nmax(), Nmin(), Dymax(), dymin() As Double
    Public crackEXT(), crackINT() As Double

    ''' <summary>
    ''' The one-argument RedimTunnelResults takes the upper bound of IsActive as the stage count.
    ''' </summary>
    Public IsActive() As Boolean
    Public ResultsExist() As Boolean


    ''' <summary>
    ''' Only the one-argument RedimTunnelResults sizes this array.
    ''' </summary>
    Public TlossFire() As Double

    Public StressCheckMax As Double

    ''' <summary>
    ''' Only the one-argument overload allocates qx and qy; WriteToXML does not write qx, qy, sh,
    ''' sv, sr or Water, so ReadXML cannot restore them.
    ''' </summary>
    Public qx(,), qy(,), Water(,) As Double
    Public sh(,), sv(,), sr(,) As Double

    ''' <summary>
    ''' Copies node i's coordinates into x(i) and y(i); x and y need an upper bound of at least
    ''' Nv.Count - 1 or an index exception is raised, and entries past the node count keep their
    ''' earlier values.
    ''' </summary>
    Public Sub addXYcoordinates(ByRef Nv As List(Of MeshNode))

        For i = 0 To Nv.Count - 1

            x(i) = Nv(i).x
            y(i) = Nv(i).y

        Next

    End Sub


    ''' <summary>
    ''' ReDim without Preserve replaces every array, so all earlier results are lost; the bounds are
    ''' inclusive, so npoints = 9 and nstages = 2 give 10 points by 3 stages. This overload does not
    ''' allocate qx, qy, TlossFire, ReactionPer or Reactionshear.
    ''' </summary>
    Public Sub RedimTunnelResults(ByRef nstages As Integer, ByRef npoints As Integer)

        ReDim x(npoints)
        ReDim y(npoints)

        ReDim Mi(npoints, nstages)
        ReDim Mj(npoints, nstages)
        ReDim Ni(npoints, nstages)
        ReDim Nj(npoints, nstages)
        ReDim Qi(npoints, nstages)
        ReDim Qj(npoints, nstages)
        ReDim dx(npoints, nstages)
        ReDim dy(npoints, nstages)
        ReDim McapL(npoints, nstages)
        ReDim McapR(npoints, nstages)
        ReDim VcapTOP(npoints, nstages)
        ReDim VcapBOT(npoints, nstages)
        ReDim Pcap(npoints, nstages)

        ReDim sh(npoints, nstages)
        ReDim sv(npoints, nstages)
        ReDim sr(npoints, nstages)
        ReDim Water(npoints, nstages)

        ReDim StressCheck(npoints, nstages)
        ReDim StressCheckP(npoints, nstages)
        ReDim StressCheckM(npoints, nstages)
        ReDim StressCheckV(npoints, nstages)
        ReDim StressCheckMaxMST(nstages)
        ReDim StressCheckMaxV(nstages)
        ReDim StressCheckMaxPST(nstages)

        ReDim crackWidth(npoints, nstages)

        ReDim IsActive(nstages)
        ReDim ResultsExist(nstages)

        ReDim Mmax(nstages)
        ReDim Mmin(nstages)
        ReDim Qmax(nstages)
        ReDim Qmin(nstages)
        ReDim Nmax(nstages)
        ReDim Nmin(nstages)

        ReDim Dxmax(nstages)
        ReDim dxmin(nstages)
        ReDim Dymax(nstages)
        ReDim dymin(nstages)

        ReDim crackEXT(nstages)
        ReDim crackINT(nstages)

    End Sub
    ''' <summary>
    ''' Scans one stage column over every point for its extremes, taking both the i and j values of
    ''' each end-value pair. Example: an Mi column of {3, -5} and an Mj column of {7, 1} give Mmax 7
    ''' and Mmin -5.
    ''' </summary>
    Public Sub calculateMinMax(stg As Integer)

        ' These seeds of plus and minus 1,000,000 are kept only if no value in the column goes
        ' past them.
        Dxmax(stg) = -1000000
        Dymax(stg) = -1000000
        Mmax(stg) = -1000000
        Nmax(stg) = -1000000
        Qmax(stg) = -1000000
        dxmin(stg) = 1000000
        dymin(stg) = 1000000
        Mmin(stg) = 1000000
        Nmin(stg) = 1000000
        Qmin(stg) = 1000000
        ' Both crack summaries are reset to zero here; this method does not compute them.
        crackEXT(stg) = 0
        crackINT(stg) = 0

        For i = 0 To Mi.GetUpperBound(0)
            Mmax(stg) = Math.Max(Mmax(stg), Mi(i, stg))
            Mmin(stg) = Math.Min(Mmin(stg), Mi(i, stg))
            Mmax(stg) = Math.Max(Mmax(stg), Mj(i, stg))
            Mmin(stg) = Math.Min(Mmin(stg), Mj(i, stg))
        Next

        For i = 0 To Ni.GetUpperBound(0)
            Nmax(stg) = Math.Max(Nmax(stg), Ni(i, stg))
            Nmin(stg) = Math.Min(Nmin(stg), Ni(i, stg))
            Nmax(stg) = Math.Max(Nmax(stg), Nj(i, stg))
            Nmin(stg) = Math.Min(Nmin(stg), Nj(i, stg))
        Next

        For i = 0 To Qi.GetUpperBound(0)
            Qmax(stg) = Math.Max(Qmax(stg), Qi(i, stg))
            Qmin(stg) = Math.Min(Qmin(stg), Qi(i, stg))
            Qmax(stg) = Math.Max(Qmax(stg), Qj(i, stg))
            Qmin(stg) = Math.Min(Qmin(stg), Qj(i, stg))
        Next
        For i = 0 To dx.GetUpperBound(0)
            Dxmax(stg) = Math.Max(Dxmax(stg), dx(i, stg))
            dxmin(stg) = Math.Min(dxmin(stg), dx(i, stg))
        Next
        For i = 0 To dy.GetUpperBound(0)
            Dymax(stg) = Math.Max(Dymax(stg), dy(i, stg))
            dymin(stg) = Math.Min(dymin(stg), dy(i, stg))
        Next


    End Sub


    ''' <summary>
    ''' Resizes the point dimension and keeps the stage count from IsActive, so it throws if
    ''' IsActive is not allocated. Every array listed is cleared, while IsActive, ResultsExist and
    ''' the per-stage extreme arrays keep their contents.
    ''' </summary>
    Public Sub RedimTunnelResults(ByRef npoints As Integer)

        ReDim x(npoints)
        ReDim y(npoints)
        Dim n = IsActive.GetUpperBound(0)
        ReDim Mi(npoints, n)
        ReDim Ni(npoints, n)
        ReDim Qi(npoints, n)
        ReDim Mj(npoints, n)
        ReDim Nj(npoints, n)
        ReDim Qj(npoints, n)
        ReDim dx(npoints, n)
        ReDim dy(npoints, n)
        ReDim McapL(npoints, n)
        ReDim McapR(npoints, n)
        ReDim VcapTOP(npoints, n)
        ReDim VcapBOT(npoints, n)
        ReDim Pcap(npoints, n)
        ReDim qx(npoints, n)
        ReDim qy(npoints, n)
        ReDim sh(npoints, n)
        ReDim sv(npoints, n)
        ReDim sr(npoints, n)
        ReDim Water(npoints, n)
        ReDim StressCheck(npoints, n)
        ReDim StressCheckP(npoints, n)
        ReDim StressCheckM(npoints, n)
        ReDim StressCheckV(npoints, n)
        ReDim StressCheckMaxMST(n)
        ReDim StressCheckMaxV(n)
        ReDim StressCheckMaxPST(n)
        ReDim crackWidth(npoints, n)
        ReDim TlossFire(n)

    End Sub
    ''' <summary>
    ''' Returns the dx extremes of one stage through the ByRef parameters and leaves the stored
    ''' Dxmax and dxmin fields untouched.
    ''' </summary>
    Public Sub ReturnMaxMinDX(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)


        dxmin = 1000000
        dxmax = -1000000


        For i = 0 To dx.GetUpperBound(0)
            dxmin = Math.Min(dxmin, dx(i, stg))
            dxmax = Math.Max(dxmax, dx(i, stg))

        Next

    End Sub
    ''' <summary>
    ''' Runs the same scan over the dy column; despite the parameter names, the outputs are dy
    ''' extremes.
    ''' </summary>
    Public Sub ReturnMaxMinDZ(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)


        dxmin = 1000000
        dxmax = -1000000


        For i = 0 To dy.GetUpperBound(0)
            dxmin = Math.Min(dxmin, dy(i, stg))
            dxmax = Math.Max(dxmax, dy(i, stg))

        Next


    End Sub
    ''' <summary>
    ''' Scans Mi and Mj into one range, which gives the same result that calculateMinMax stores in
    ''' Mmax and Mmin for that stage.
    ''' </summary>
    Public Sub ReturnMaxMinMoment(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)


        dxmin = 1000000
        dxmax = -1000000

        For i = 0 To Mi.GetUpperBound(0)

            dxmin = Math.Min(dxmin, Mi(i, stg))
            dxmax = Math.Max(dxmax, Mi(i, stg))

        Next
        For i = 0 To Mj.GetUpperBound(0)

            dxmin = Math.Min(dxmin, Mj(i, stg))
            dxmax = Math.Max(dxmax, Mj(i, stg))

        Next

    End Sub
    ''' <summary>
    ''' Merges qx and qy into one range; the loop bound comes from qx alone, so qy needs at least as
    ''' many rows, and both exist only after the one-argument RedimTunnelResults.
    ''' </summary>
    Public Sub ReturnMaxMinSurcharge(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)


        dxmin = 1000000
        dxmax = -1000000

        For i = 0 To qx.GetUpperBound(0)

            dxmin = Math.Min(dxmin, qx(i, stg))
            dxmax = Math.Max(dxmax, qx(i, stg))

            dxmin = Math.Min(dxmin, qy(i, stg))
            dxmax = Math.Max(dxmax, qy(i, stg))

        Next


    End Sub
    ''' <summary>
    ''' Scans Qi and Qj together, mirroring the Qmax and Qmin calculation without storing the
    ''' result.
    ''' </summary>
    Public Sub ReturnMaxMinShear(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)


        dxmin = 1000000
        dxmax = -1000000

        For i = 0 To Qi.GetUpperBound(0)

            dxmin = Math.Min(dxmin, Qi(i, stg))
            dxmax = Math.Max(dxmax, Qi(i, stg))

        Next
        For i = 0 To Qj.GetUpperBound(0)

            dxmin = Math.Min(dxmin, Qj(i, stg))
            dxmax = Math.Max(dxmax, Qj(i, stg))

        Next

    End Sub
    ''' <summary>
    ''' Scans Ni and Nj together, mirroring the Nmax and Nmin calculation without storing the
    ''' result.
    ''' </summary>
    Public Sub ReturnMaxMinAxial(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)


        dxmin = 1000000
        dxmax = -1000000

        For i = 0 To Ni.GetUpperBound(0)

            dxmin = Math.Min(dxmin, Ni(i, stg))
            dxmax = Math.Max(dxmax, Ni(i, stg))

        Next
        For i = 0 To Nj.GetUpperBound(0)

            dxmin = Math.Min(dxmin, Nj(i, stg))
            dxmax = Math.Max(dxmax, Nj(i, stg))

        Next

    End Sub
    ''' <summary>
    ''' For every stage, each interior point's N and M i and j values are replaced by their mean;
    ''' the Q arrays are left unchanged.
    ''' </summary>
    Public Sub SmoothStressRing()

        For j = 0 To Ni.GetUpperBound(1)
            For i = 1 To Ni.GetUpperBound(0) - 1

                Dim N = (Ni(i, j) + Nj(i, j)) / 2
                Ni(i, j) = N
                Nj(i, j) = N
                Dim m = (Mi(i, j) + Mj(i, j)) / 2
                Mi(i, j) = m
                Mj(i, j) = m

            Next

            ' The first and last points are treated as one joint that closes the ring: Ni(0) and
            ' Nj(last) are averaged and written to all four ends. Example: Ni(0) = 10 and Nj(last)
            ' = 14 set Ni and Nj at both points to 12. The M arrays are indexed with Ni's bound,
            ' so they must have the same shape.
            Dim NNN = (Ni(0, j) + Nj(Ni.GetUpperBound(0), j)) / 2
            Ni(0, j) = NNN
            Ni(Ni.GetUpperBound(0), j) = NNN
            Nj(0, j) = NNN
            Nj(Ni.GetUpperBound(0), j) = NNN
            Dim mmm = (Mi(0, j) + Mj(Mi.GetUpperBound(0), j)) / 2
            Mi(0, j) = mmm
            Mi(Ni.GetUpperBound(0), j) = mmm
            Mj(0, j) = mmm
            Mj(Ni.GetUpperBound(0), j) = mmm

        Next

    End Sub
    ''' <summary>
    ''' Multiplies the i and j values of one stage column by LF in place; repeated calls compound,
    ''' so two calls with 1.5 scale by 2.25.
    ''' </summary>
    Public Sub AmplifyMomentShearAxialResults(ByRef MyN As Integer, ByRef LF As Double)

        ' Any exception ends the loop without being reported, so rows already processed stay
        ' scaled and the rest stay unchanged.
        Try
            For J = 0 To Ni.GetUpperBound(0)


                Ni(J, MyN) *= LF
                Nj(J, MyN) *= LF

                Mi(J, MyN) *= LF
                Mj(J, MyN) *= LF

                Qi(J, MyN) *= LF
                Qj(J, MyN) *= LF

            Next


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Writes one wrapper element carrying ID, then each result with its list position as its ID;
    ''' ReadXMLlist rebuilds the order from the element sequence and does not read that ID.
    ''' </summary>
    Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of TunnelSegmentResults), Optional ByRef GENNAME As String = "TunnelSegmentResult")


        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)

        ' The Integer counter is converted to the String ID parameter of WriteToXML.
        Dim i As Integer = -1
        For Each e As TunnelSegmentResults In L
            i = i + 1
            e.WriteToXML(w, i)
        Next

        w.WriteEndElement()


    End Sub
    ''' <summary>
    ''' Replaces L with a new list instead of appending to it; wn should be the wrapper's child
    ''' nodes, and only elements named TunnelSegmentResult are read, so items written under another
    ''' GENNAME are skipped.
    ''' </summary>
    Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of TunnelSegmentResults))

        L = New List(Of TunnelSegmentResults)
        For Each el As Xml.XmlNode In wn

            Dim eln As String = el.LocalName
            Select Case eln
                Case "TunnelSegmentResult"
                    Dim d As New TunnelSegmentResults
                    d.ReadXML(el.ChildNodes)
                    L.Add(d)
            End Select

        Next


    End Sub
    ''' <summary>
    ''' Writes each array as a child element named after its field; ReadXML matches by name, so the
    ''' order here can change without breaking reading.
    ''' </summary>
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelSegmentResult")

        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)

        ' A failure part-way through is passed on to the caller, and the closing element below is
        ' then not written.
        Try

            WriteDoubleArrayToXM(w, "x", x, "Double")
            WriteDoubleArrayToXM(w, "y", y, "Double")


            WriteDouble2ArrayToXML(w, "Mi", Mi, "Double")
            WriteDouble2ArrayToXML(w, "Mj", Mj, "Double")

            WriteDouble2ArrayToXML(w, "Ni", Ni, "Double")
            WriteDouble2ArrayToXML(w, "Nj", Nj, "Double")

            WriteDouble2ArrayToXML(w, "Qi", Qi, "Double")
            WriteDouble2ArrayToXML(w, "Qj", Qj, "Double")

            WriteDouble2ArrayToXML(w, "dx", dx, "Double")
            WriteDouble2ArrayToXML(w, "dy", dy, "Double")

            WriteDouble2ArrayToXML(w, "crackWidth", crackWidth, "Double")

            WriteDouble2ArrayToXML(w, "McapL", McapL, "Double")
            WriteDouble2ArrayToXML(w, "McapR", McapR, "Double")

            WriteDouble2ArrayToXML(w, "VcapTOP", VcapTOP, "Double")
            WriteDouble2ArrayToXML(w, "VcapBOT", VcapBOT, "Double")

            WriteDouble2ArrayToXML(w, "Pcap", Pcap, "Double")

            WriteDouble2ArrayToXML(w, "StressCheck", StressCheck, "Double")
            WriteDouble2ArrayToXML(w, "StressCheckP", StressCheckP, "Double")
            WriteDouble2ArrayToXML(w, "StressCheckM", StressCheckM, "Double")
            WriteDouble2ArrayToXML(w, "StressCheckV", StressCheckV, "Double")
            WriteDoubleArrayToXM(w, "StressCheckMaxMST", StressCheckMaxMST, "Double")
            WriteDoubleArrayToXM(w, "StressCheckMaxPST", StressCheckMaxPST, "Double")
            WriteDoubleArrayToXM(w, "StressCheckMaxV", StressCheckMaxV, "Double")


            WriteDouble2ArrayToXML(w, "ReactionPer", ReactionPer, "Double")
            WriteDouble2ArrayToXML(w, "Reactionshear", Reactionshear, "Double")

            WriteDoubleArrayToXM(w, "Mmax", Mmax, "Double")
            WriteDoubleArrayToXM(w, "Mmin", Mmin, "Double")
            WriteDoubleArrayToXM(w, "Dxmax", Dxmax, "Double")
            WriteDoubleArrayToXM(w, "dxmin", dxmin, "Double")
            WriteDoubleArrayToXM(w, "Qmax", Qmax, "Double")
            WriteDoubleArrayToXM(w, "Qmin", Qmin, "Double")
            WriteDoubleArrayToXM(w, "Nmax", Nmax, "Double")
            WriteDoubleArrayToXM(w, "Nmin", Nmin, "Double")

            WriteDoubleArrayToXM(w, "Dymax", Dymax, "Double")
            WriteDoubleArrayToXM(w, "dymin", dymin, "Double")
            WriteDoubleArrayToXM(w, "crackEXT", crackEXT, "Double")
            WriteDoubleArrayToXM(w, "crackINT", crackINT, "Double")

            WriteBooleanArrayToXM(w, "IsActive", IsActive, "Boolean")
            WriteBooleanArrayToXM(w, "ResultsExist", ResultsExist, "Boolean")

            ' StressCheckMax goes through implicit Double-to-String conversion here, and ReadXML
            ' converts it back from InnerText.
            w.WriteElementString("StressCheckMax", StressCheckMax)

            WriteDoubleArrayToXM(w, "TlossFire", TlossFire, "FireLoss")

        Catch ex As Exception
            Throw
        End Try

        w.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Matches each child element by name, so the order in the file does not matter. Unknown names
    ''' are ignored, and a missing element leaves its field as it was, which for a new instance
    ''' means unallocated. One-dimensional readers get the element itself; two-dimensional readers
    ''' get its child nodes.
    ''' </summary>
    Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)


        For Each e As Xml.XmlNode In wn
            Dim n As String = e.LocalName
            Select Case n

                Case "x"
                    ReadDoubleArrayFromXML(e, x)
                Case "y"
                    ReadDoubleArrayFromXML(e, y)

                Case "Mi"
                    ReadDouble2ArrayXML(e.ChildNodes, Mi)
                Case "Mj"
                    ReadDouble2ArrayXML(e.ChildNodes, Mj)

                Case "Ni"
                    ReadDouble2ArrayXML(e.ChildNodes, Ni)
                Case "Nj"
                    ReadDouble2ArrayXML(e.ChildNodes, Nj)

                Case "Qi"
                    ReadDouble2ArrayXML(e.ChildNodes, Qi)
                Case "Qj"
                    ReadDouble2ArrayXML(e.ChildNodes, Qj)

                Case "dx"
                    ReadDouble2ArrayXML(e.ChildNodes, dx)
                Case "dy"
                    ReadDouble2ArrayXML(e.ChildNodes, dy)

                Case "crackWidth"
                    ReadDouble2ArrayXML(e.ChildNodes, crackWidth)

                Case "McapL"
                    ReadDouble2ArrayXML(e.ChildNodes, McapL)
                Case "McapR"
                    ReadDouble2ArrayXML(e.ChildNodes, McapR)

                Case "VcapTOP"
                    ReadDouble2ArrayXML(e.ChildNodes, VcapTOP)
                Case "VcapBOT"
                    ReadDouble2ArrayXML(e.ChildNodes, VcapBOT)

                Case "Pcap"
                    ReadDouble2ArrayXML(e.ChildNodes, Pcap)

                Case "StressCheck"
                    ReadDouble2ArrayXML(e.ChildNodes, StressCheck)
                Case "StressCheckP"
                    ReadDouble2ArrayXML(e.ChildNodes, StressCheckP)
                Case "StressCheckM"
                    ReadDouble2ArrayXML(e.ChildNodes, StressCheckM)
                Case "StressCheckV"
                    ReadDouble2ArrayXML(e.ChildNodes, StressCheckV)

                Case "ReactionPer"
                    ReadDouble2ArrayXML(e.ChildNodes, ReactionPer)
                Case "Reactionshear"
                    ReadDouble2ArrayXML(e.ChildNodes, Reactionshear)

                Case "StressCheckMaxMST"
                    ReadDoubleArrayFromXML(e, StressCheckMaxMST)
                Case "StressCheckMaxPST"
                    ReadDoubleArrayFromXML(e, StressCheckMaxPST)
                Case "StressCheckMaxV"
                    ReadDoubleArrayFromXML(e, StressCheckMaxV)

                Case "Mmax"
                    ReadDoubleArrayFromXML(e, Mmax)
                Case "Mmin"
                    ReadDoubleArrayFromXML(e, Mmin)
                Case "Dxmax"
                    ReadDoubleArrayFromXML(e, Dxmax)
                Case "dxmin"
                    ReadDoubleArrayFromXML(e, dxmin)
                Case "Qmax"
                    ReadDoubleArrayFromXML(e, Qmax)
                Case "Qmin"
                    ReadDoubleArrayFromXML(e, Qmin)
                Case "Nmax"
                    ReadDoubleArrayFromXML(e, Nmax)
                Case "Nmin"
                    ReadDoubleArrayFromXML(e, Nmin)

                Case "Dymax"
                    ReadDoubleArrayFromXML(e, Dymax)
                Case "dymin"
                    ReadDoubleArrayFromXML(e, dymin)

                Case "crackEXT"
                    ReadDoubleArrayFromXML(e, crackEXT)
                Case "crackINT"
                    ReadDoubleArrayFromXML(e, crackINT)


                Case "IsActive"
                    ReadBooleanArrayFromXML(e, IsActive)
                Case "ResultsExist"
                    ReadBooleanArrayFromXML(e, ResultsExist)
                Case "StressCheckMax"
                    StressCheckMax = e.InnerText

                Case "TlossFire"
                    ReadDoubleArrayFromXML(e, TlossFire)

            End Select

        Next


    End Sub
    ''' <summary>
    ''' Searches linearly for the point nearest (xINT, yINT) by straight-line distance, and the
    ''' strict less-than keeps the lower index on ties. Example: x = {0, 3}, y = {0, 4} and query
    ''' (3, 4) give distances 5 and 0, so 1 is returned. x must have at least one entry.
    ''' </summary>
    Public Function FindClosestNode(ByRef xINT As Double, ByRef yINT As Double) As Integer

        Dim MyN As Integer = 0

        Dim mydist = Math.Sqrt((x(0) - xINT) ^ 2 + (yINT - y(0)) ^ 2)

        For i = 1 To x.GetUpperBound(0)

            Dim d = Math.Sqrt((x(i) - xINT) ^ 2 + (yINT - y(i)) ^ 2)

            If d < mydist Then
                mydist = d
                MyN = i
            End If

        Next

        Return MyN


    End Function

End Class
