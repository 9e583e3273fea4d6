''' <summary>
''' Models one support member of a staged excavation (tieback, strut, slab, wire or pile): its
''' geometry as start and end nodes, per-stage activity and prestress, and its calculation results.
''' Each element keeps StageInput, a Support object (MySupport) and a FootingPile (MyPile) in step.
''' The stage methods resize or shift all three together, and the calculation and drawing code reads
''' them. Connection types and tags tie an element's ends to other supports or elements: after
''' HandleFormLaunch edits an element, CheckCoordinates and CheckCoordinatesConnectedElements move
''' the ends of dependent elements. XML writers and readers round-trip element lists, and
''' ReadFromXML rebuilds the derived stage arrays after loading. SupportElementStageParameters holds
''' one stage's flags, and ElementConnector holds one 3D connection record with its stiffness
''' selector.
''' </summary>
Module MOD_SupportElement

    ''' <summary>
    ''' Stage index n is one entry of StageInput and also one slot of MySupport.IsActive and of the
    ''' pile's IsActive array. Methods that add, insert or delete stages must touch all of them so
    ''' the same index means the same stage everywhere.
    ''' </summary>
    Public Class SupportElement
        Public Name As String
        ''' <summary>
        ''' Holds one of the Type_ constants below, and GetDescription, SetSupport, Draw,
        ''' HandleFormLaunch and AmplifyMomentShearAxialResults branch on it.
        ''' </summary>
        Public Type As Integer 'S_TYPE
        ''' <summary>
        ''' Identity key for lookups: ReturnFromTag and ReturnIndexFromTag match it exactly, and
        ''' CheckCoordinatesConnectedElements compares it against other elements' connection tags.
        ''' </summary>
        Public Tag As String 'S_TYPE
        ''' <summary>
        ''' Index within the support list
        ''' </summary>
        ''' <remarks></remarks>
        Public SectionIndex As Integer = 0 'S_Profile

        ''' <summary>
        ''' These values are written to XML as plain integers and read back with CInt, so
        ''' renumbering them changes the meaning of saved files. HandleFormLaunch also matches strut
        ''' and slab by the literals 1 and 2.
        ''' </summary>
        Public Const Type_Tieback As Integer = 0
        Public Const Type_Strut As Integer = 1
        Public Const Type_Slab As Integer = 2
        Public Const Type_Wire As Integer = 3
        Public Const Type_Pile As Integer = 4


        ''' <summary>
        ''' HandleFormLaunch reads the prefix: "SUP_" resolves the tag to a Support and "SUPE_" to
        ''' another SupportElement. An empty end tag sends the element through the unconnected
        ''' branch of CheckCoordinates. The tags must not be Nothing when StartsWith or ToUpper runs
        ''' on them.
        ''' </summary>
        Public ConnectStartItemTag As String 'S_TYPE
        Public ConnectEndItemTag As String 'S_TYPE

        ''' <summary>
        ''' Lfree and Lfix together set the element length. With no end connection, the end node
        ''' lies Lfree + Lfix back from the start along Angle.
        ''' </summary>
        Public Lfree As Double
        Public Lfix As Double
        ''' <summary>
        ''' Offsets along the connected item. CheckCoordinates places the start LOff1 back along the
        ''' start support's direction and the end LOff2 along the end item. HandleFormLaunch and
        ''' RecheckLoffset1 recompute them after edits.
        ''' </summary>
        Public LOff1 As Double
        Public LOff2 As Double
        ''' <summary>
        ''' Compared with StageParameterConnectionTYPE values in CheckCoordinates,
        ''' CheckCoordinates3D, CheckConnections2D and CheckCoordinatesConnectedElements. The value
        ''' picks how the ends are re-derived from the connected item.
        ''' </summary>
        Public ConnectionTypeStart As Integer
        Public ConnectionTypeEnd As Integer
        Public S As Double
        ''' <summary>
        ''' The 2D code uses X as horizontal and Z as vertical; Y is set only by the 3D routines.
        ''' </summary>
        Public StartNode As New NODE(False)
        Public EndNode As New NODE(False)
        ''' <summary>
        ''' In degrees, as DrawConcreteElem converts it with PI/180. A positive angle puts the end
        ''' below the start, because the end is computed as start minus length times (cos, sin).
        ''' </summary>
        Public Angle As Double
        ''' <summary>
        ''' Plan rotation that splits the horizontal projection into X and Y in GetDrawNodesTieback
        ''' and in the 3D strut end placement.
        ''' </summary>
        Public RotationFromX As Double
        ''' <summary>
        ''' One entry per stage, indexed 0 to Count-1. SetSupport, ResetPileActiveStages and
        ''' WriteToXML treat Count-1 as the last stage index.
        ''' </summary>
        Public StageInput As New List(Of SupportElementStageParameters)
        Public MySupport As New Support
        Public MyPile As New FootingPile      'NELLE FASI DI CALCOLO LO UTILIZZO PER METTERE IN RILEVATO I PALI (riempimento del terreno sopra tappo palo)
        Public MyRes As New HelicalPileResults
        ''' <summary>
        ''' Indexed by stage in AmplifyMomentShearAxialResults, which scales an entry only when the
        ''' array exists.
        ''' </summary>
        Public FEMres() As supportElement_FEMresults
        ''' <summary>
        ''' Kept as a string, default "-1", and copied and persisted verbatim.
        ''' </summary>
        Public coupledTunneInstance As String = "-1"

        ''' <summary>
        ''' CheckCoordinates3D reads only the first entry, and only for unconnected piles.
        ''' </summary>
        Public MyConnections As New List(Of ElementConnector)

        ''' <summary>
        ''' x1, y1 and z1 read the start node, and x2, y2 and z2 read the end node. They return the
        ''' nodes' current values, so they change as soon as a node is moved.
        ''' </summary>
        Public Function x1() As Double
            Return StartNode.X
        End Function
        Public Function y1() As Double
            Return StartNode.Y
        End Function
        Public Function z1() As Double
            Return StartNode.Z
        End Function
        Public Function x2() As Double
            Return EndNode.X
        End Function
        Public Function y2() As Double
            Return EndNode.Y
        End Function
        Public Function z2() As Double
            Return EndNode.Z
        End Function

        ''' <summary>
        ''' Builds a display label from the element type. Tiebacks, struts and slabs add the section
        ''' name looked up by SectionIndex and S rounded to three decimals with the length unit, so
        ''' S=2.50049 prints as 2.5. Piles show only the name. For Type_Wire or an unknown type no
        ''' case matches, and the function returns Nothing.
        ''' </summary>
        Public Function GetDescription(ByRef P3 As Project3D_Deep) As String
            Select Case Type
                Case SupportElement.Type_Tieback
                    Return "Tiedown: " & Name & ", " & P3.Tiebacks(SectionIndex).Name & "/" & Math.Round(S, 3) & P3.GeneralInfo.UnitL
                Case SupportElement.Type_Strut
                    Return "Steel member: " & Name & ", " & P3.Struts(SectionIndex).name & "/" & Math.Round(S, 3) & P3.GeneralInfo.UnitL
                Case SupportElement.Type_Slab
                    Return "Slab: " & Name & ", " & P3.Slabs(SectionIndex).Name & "/" & Math.Round(S, 3) & P3.GeneralInfo.UnitL
                Case SupportElement.Type_Pile
                    Return "Pile:" & Me.Name
            End Select
        End Function
        ''' <summary>
        ''' nST is the last stage index, so nST+1 fresh default entries are created; nST=3 gives
        ''' four entries and pile flags for indexes 0 to 3. Any earlier stage settings are
        ''' discarded, and MySupport is not resized here.
        ''' </summary>
        Public Sub SetStages(ByRef nST As Integer)
            StageInput.Clear()
            For i As Integer = 0 To nST
                StageInput.Add(New SupportElementStageParameters)
            Next

            ' ReDim without Preserve, so every pile activity flag starts as False until
            ' ResetPileActiveStages or SetActive sets it.
            ReDim MyPile.MyPile.MyPile.IsActive(nST)
        End Sub

        ''' <summary>
        ''' Rebuilds the pile activity array from StageInput one to one. An empty StageInput gives
        ''' an upper bound of -1, that is an empty array.
        ''' </summary>
        Public Sub ResetPileActiveStages()
            ReDim MyPile.MyPile.MyPile.IsActive(StageInput.Count - 1)

            For i As Integer = 0 To StageInput.Count - 1
                MyPile.MyPile.MyPile.IsActive(i) = StageInput(i).IsActive
            Next

        End Sub

        ''' <summary>
        ''' SETS THE SUPPORT CLASS TO CALCULATE ELEMENT (TIEBACKS AND RAKERS)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetSupport()
            ' nStages is the last stage index, taken from StageInput, and MySupport's arrays are
            ' sized to match it.
            Dim nStages As Integer = Me.StageInput.Count - 1

            ' The arrays are sized before anything is copied, so the IsActive loop below can index
            ' 0 to nStages.
            Redim_Support_Nstages(Me.MySupport, nStages, -1)  'RIDEFINISCE TUTTO
            REDIM_Support_Parameters(nStages, Me.MySupport)

            Me.MySupport.Lfree = Me.Lfree
            Me.MySupport.Lfix = Me.Lfix
            Me.MySupport.X = Me.x1
            Me.MySupport.Z = Me.z1
            Me.MySupport.Angle = Me.Angle

            ' Only tiebacks, struts and slabs map to a Support type; for piles and wires
            ' MySupport.Type keeps its previous value.
            Select Case Me.Type
                Case SupportElement.Type_Tieback
                    Me.MySupport.Type = SupportTYPE.TIEBAKS
                Case SupportElement.Type_Strut
                    Me.MySupport.Type = SupportTYPE.RAKERS
                Case SupportElement.Type_Slab
                    Me.MySupport.Type = SupportTYPE.SLAB
            End Select

            ' After the redimension, activity is the only per-stage value copied into MySupport;
            ' prestress is copied in HandleFormLaunch.
            For res_stage = 0 To nStages
                MySupport.IsActive(res_stage) = Me.StageInput(res_stage).IsActive
            Next
        End Sub

        ''' <summary>
        ''' Sets activity for the inclusive stage range MyN1 to MyN2. The StageInput loop clamps its
        ''' start at 0, but the MySupport and pile loops use the raw bounds inside Try blocks. An
        ''' index outside one of those arrays ends that loop silently at that point, and earlier
        ''' slots keep the new value.
        ''' </summary>
        Public Sub SetActive(ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef val As Boolean)
            Dim myn As Integer
            myn = Math.Max(MyN1, 0)
            For resi As Integer = myn To MyN2
                Me.StageInput(resi).IsActive = val
            Next
            Try
                For va = MyN1 To MyN2
                    Me.MySupport.IsActive(va) = val
                Next
            Catch ex As Exception

            End Try
            Try
                For va = MyN1 To MyN2
                    Me.MyPile.MyPile.MyPile.IsActive(va) = val
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Clamps the stage into 0 to Count-1: with four stages, 7 reads stage 3 and -2 reads stage
        ''' 0. At least one StageInput entry must exist, or indexing 0 throws.
        ''' </summary>
        Public Function IsActive(ByRef myn1 As Integer) As Boolean
            Dim IND As Integer = Math.Min(myn1, Me.StageInput.Count - 1)
            IND = Math.Max(IND, 0)
            Return Me.StageInput(IND).IsActive
        End Function

        ''' <summary>
        ''' Clamps only from above, so a stage past the last returns the last stage's flag.
        ''' </summary>
        Public Function IsPrestressed(ByRef myn1 As Integer) As Boolean
            Dim IND As Integer = Math.Min(myn1, Me.StageInput.Count - 1)
            Return Me.StageInput(IND).IsPrestressed
        End Function

        ''' <summary>
        ''' True whenever the stored prestress value is nonzero, whatever IsPrestressed says.
        ''' </summary>
        Public Function ReturnPress(ByRef myn1 As Integer) As Boolean
            Dim IND As Integer = Math.Min(myn1, Me.StageInput.Count - 1)
            Return Not Me.StageInput(IND).Prestress = 0
        End Function

        ''' <summary>
        ''' S2 is ByRef and is replaced by a new instance, so the caller's variable is rebound. The
        ''' Tag is copied only when OptCopyTag is set; otherwise the copy has no Tag and tag lookups
        ''' will not find it. MyRes and FEMres are not copied and keep the new instance's defaults.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As SupportElement, ByRef OptCopyTag As Boolean)
            S2 = New SupportElement
            S2.Name = Me.Name
            If OptCopyTag Then S2.Tag = Me.Tag
            S2.Type = Me.Type
            S2.Angle = Me.Angle
            S2.coupledTunneInstance = Me.coupledTunneInstance
            S2.SectionIndex = Me.SectionIndex
            S2.ConnectEndItemTag = Me.ConnectEndItemTag
            S2.ConnectionTypeEnd = Me.ConnectionTypeEnd
            S2.ConnectionTypeStart = Me.ConnectionTypeStart
            S2.ConnectStartItemTag = Me.ConnectStartItemTag
            S2.Lfix = Me.Lfix
            S2.Lfree = Me.Lfree
            S2.LOff1 = Me.LOff1
            S2.LOff2 = Me.LOff2
            S2.S = Me.S
            ' The nodes go through Clone and the stage entries through their own CopyTo, rather
            ' than sharing references with the source.
            S2.StartNode = Me.StartNode.Clone(False)
            S2.EndNode = Me.EndNode.Clone(False)
            For Each ts In Me.StageInput
                Dim newSt As New SupportElementStageParameters
                ts.CopyTo(newSt)
                S2.StageInput.Add(newSt)
            Next

            MOD_Supports.CopySupport(Me.MySupport, S2.MySupport, False, True, True)
            Me.MyPile.Copy(S2.MyPile)

            ' CloneList returns Nothing when the source list is Nothing, and the copy then has no
            ' connector list.
            S2.MyConnections = ElementConnector.CloneList(Me.MyConnections)

        End Sub

        Public Sub CopyAxLoads(ByRef S2 As SupportElement)

        End Sub

        Public Sub CopyFEMresults(ByRef S2 As SupportElement)

            'PER L'INSTANTE NON FACCIO NULLA
            S2.FEMres = Nothing
            If Me.FEMres Is Nothing Then Exit Sub


        End Sub

        ''' <summary>
        ''' Dispatches on Type. Tiebacks and struts use the shared 2D routines with the section
        ''' looked up by SectionIndex. Slabs draw their body and then the surcharge on top. Piles
        ''' draw a side view. MyN is the stage being drawn, and Type_Wire draws nothing.
        ''' </summary>
        Public Sub Draw(ByRef g As Drawing.Graphics, ByRef MyG As GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyN As Integer, ByRef MyI As ProjectInformation,
                               ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer,
                               ByRef MyFont As Drawing.Font, ByRef DS As DesignSection, ByRef OptShowTiebackDimB As Boolean, ByRef P3 As Project3D_Deep, ByRef SCLLOAD As Double)

            Select Case Type
                Case SupportElement.Type_Tieback
                    Dim MyT As New Support

                    MOD_DrawDeepEX2D.DrawDeepEX2D.DrawTieback(g, Me.MySupport, P3.Tiebacks(Me.SectionIndex), MyN, xo, yo, MyG, MyI, ShowTransparentB, TranLevel1,
                                                   ShowStressCheckB, ResultOptionB, MyFont, OptShowTiebackDimB, DS)

                Case SupportElement.Type_Strut
                    MOD_DrawDeepEX2D.DrawDeepEX2D.DrawRaker(g, Me.MySupport, P3.Struts(Me.SectionIndex), MyN, xo, yo, MyG, MyI, ShowTransparentB, TranLevel1,
                                                   ShowStressCheckB, ResultOptionB, MyFont, DS)

                Case SupportElement.Type_Slab
                    DrawConcreteElem(g, Me.MySupport, P3.Slabs(Me.SectionIndex), MyN, xo, yo, MyG, MyI, ShowTransparentB, TranLevel1, ShowStressCheckB, ResultOptionB, MyFont, DS)
                    Me.DrawSurcharge(g, MyN, xo, yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel1, MyFontMedium, Drawing.Color.Green)
                Case SupportElement.Type_Pile
                    ' CInt of a Boolean gives -1 for True and 0 for False in VB, so DrawSide
                    ' receives -1 or 0 as the active flag.
                    Me.MyPile.DrawSide(g, MyG, MyN, xo, yo, MyI, P3.NonHelicalSections, P3.HelicalAnchors, ShowTransparentB, TranLevel1, MyFont, ResultOptionB, CInt(Me.IsActive(MyN)), False)
            End Select
        End Sub

        ''' <summary>
        ''' DISEGNA LA SOLETTA DI CALCESTRUZZO (base=h)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub DrawConcreteElem(ByRef g As System.Drawing.Graphics, ByRef MySP As Support, ByRef MyST As ConcreteSection, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                               ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer,
                               ByRef MyFont As System.Drawing.Font, ByRef DS As DesignSection)
            ' Every model point maps to the screen as origin + (value - field edge) * direction *
            ' scale. The field edge is Xmin/Ymin, or Xmax/Ymax when the axis is reversed. With
            ' Xo=50, Xmin=0, ScaleX=10 and X=3, Ax is 80.
            Dim Ax As Integer, Bx As Integer, Ay As Integer, By As Integer, Cx As Integer = 0, Cy As Integer = 0
            Dim python As New Pen(Color.DimGray)
            Dim Px As Single, Py As Single
            Dim diconcrete As New SolidBrush(Color.LightGray)
            Dim MyScaleX As Double = MyG.ScaleX
            Dim MyScaleY As Double = MyG.ScaleY
            'TRASLAZIONE DEL PUNTO MOD_DESIGNSECTION

            Dim ReverseX, ReverseY As Integer
            Dim FieldX, FieldY As Double
            Dim XPRINT As String
            Dim MyW As Integer
            ' WTEXT divides the section depth when the pen width is set: 12 normally and 100 when
            ' UnitSystem is 2 or more. MyW is never below 2 px; H=2 with ScaleX=60 and WTEXT=12
            ' gives 5 px.
            Dim WTEXT As Double = 12
            If MyI.UnitSystem >= 2 Then WTEXT = 100

            If MyG.ReverseX = False Then
                ReverseX = 1
                FieldX = MyG.Xmin
            Else
                ReverseX = -1
                FieldX = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                ReverseY = 1
                FieldY = MyG.Ymin
            Else
                ReverseY = -1
                FieldY = MyG.Ymax
            End If

            Dim xm As Double = MySP.X

            Ax = CInt(Xo + (xm - FieldX) * ReverseX * MyScaleX)
            Ay = CInt(Yo + (MySP.Z - FieldY) * ReverseY * MyScaleY)
            Cx = Ax
            Cy = Ay

            ' Point B is Lfree back from the head along Angle, so the drawn slab covers only the
            ' free length.
            Bx = CInt(Xo + (xm - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - FieldX) * ReverseX * MyScaleX)
            By = CInt(Yo + (MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) - FieldY) * ReverseY * MyScaleY)

            Dim ANGOLO As Double = MySP.Angle * Math.PI / 180
            Dim pali As New Drawing2D.GraphicsPath
            MyW = CInt(System.Math.Max(2, 0.5 * MyST.H * MyScaleX / WTEXT))
            python.Width = CSng(MyW)
            python.Color = Color.DimGray
            python.DashStyle = Drawing2D.DashStyle.Dash

            ' Transparency keeps the RGB colour and replaces only the alpha with TranLevel, on
            ' both the outline pen and the fill.
            If ShowTransparentB Then
                python.Color = Color.FromArgb(TranLevel, python.Color.R, python.Color.G, python.Color.B)
                diconcrete.Color = Color.FromArgb(TranLevel, diconcrete.Color.R, diconcrete.Color.G, diconcrete.Color.B)
            End If

            ' An active slab is drawn as a filled solid outline. An inactive slab keeps the dashed
            ' pen and gets only its centreline, drawn further down.
            If MySP.IsActive(MyStage) Then
                python.DashStyle = Drawing2D.DashStyle.Solid

                python.Width = 1
                python.Color = Color.Black
                If ShowTransparentB Then
                    python.Color = Color.FromArgb(TranLevel, python.Color.R, python.Color.G, python.Color.B)
                End If

                ' These defaults put C and P one half-width above A and B; only the shallow branch
                ' uses them as they stand.
                Cy = Ay - MyW
                Py = By - MyW
                Dim valx As Double
                Dim valocc As Double
                valx = 60 'polar 60 grados
                valocc = Math.Sin(RAD(valx))
                ' Picks the outline from the slope. When |sin| of the slab angle is at least sin
                ' of 60 degrees, the member is within 30 degrees of vertical and gets a rectangle
                ' offset perpendicular to its axis. Otherwise it gets a band of thickness 2*MyW
                ' with vertical ends.
                If Math.Abs(Math.Sin(RAD(MySP.Angle))) >= valocc Then

                    'verticale
                    Cx = CInt(Ax + MyW * Math.Sin(ANGOLO))
                    ' Cx and Px are computed from the old Ax and Bx before those are overwritten,
                    ' so the two long sides lie at +MyW and -MyW from the axis.
                    Ax = CInt(Ax - MyW * Math.Sin(ANGOLO))
                    Px = CSng(Bx + MyW * Math.Sin(ANGOLO))
                    Bx = CInt(Bx - MyW * Math.Sin(ANGOLO))

                    Cy = CInt(Ay + MyW * Math.Cos(ANGOLO))
                    Ay = CInt(Ay - MyW * Math.Cos(ANGOLO))
                    Py = CSng(By + MyW * Math.Cos(ANGOLO))
                    By = CInt(By - MyW * Math.Cos(ANGOLO))


                    pali.AddLine(Ax, Ay, Bx, By)
                    pali.AddLine(Bx, By, Px, Py)
                    pali.AddLine(Px, Py, Cx, Cy)
                    pali.AddLine(Cx, Cy, Ax, Ay)


                Else
                    ' Shallow case: top edge from A to B at -MyW, B's vertical end, the bottom
                    ' edge at +MyW back to A, then A's end closes the path.
                    pali.AddLine(Ax, Cy, Bx, Py)

                    pali.AddLine(Bx, By - MyW, Bx, By + MyW)

                    pali.AddLine(Bx, By + MyW, Ax, Ay + MyW)

                    pali.AddLine(Ax, Ay + MyW, Ax, Ay - MyW)
                End If
                ' When stress checks are shown the fill colour comes from the stage's stress
                ' result; the same brush later colours the prestress text.
                If ShowStressCheckB Then
                    diconcrete.Color = MOD_DrawDeepEX2D.DrawDeepEX2D.SupportStressColor(MySP, MyStage, 1, ResultOptionB)
                End If
                g.FillPath(diconcrete, pali)
                g.DrawPath(python, pali)
            End If
            If Not MySP.IsActive(MyStage) Then
                g.DrawLine(python, Ax, Ay, Bx, By)
            End If

            ' The label is prestress per unit S; Prestress 100 with S 2 prints "p 50" plus force
            ' and length units. ArbitraryPlanes sections also multiply by the cosine of
            ' AnglePlane. The x position is moved left about 5 px per character to centre the
            ' text.
            If MySP.IsPrestressed(MyStage) Then
                Dim PRESTRESS As String
                If DS.ShapeType <> SectionShapeTYPE.ArbitraryPlanes Then

                    PRESTRESS = "p " & CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S, 2)) & MyI.UnitF & "/" & MyI.UnitL

                Else
                    PRESTRESS = "p " & CStr(Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S, 2)) & MyI.UnitF & "/" & MyI.UnitL

                End If

                Px = CSng(((Cx + Bx) / 2) - (PRESTRESS.Length * 5))
                Py = CSng(((Cy + By) / 2) - 6)

                g.DrawString(PRESTRESS, MyFont, diconcrete, Px, Py)
            End If
            ' Any exception while reading or drawing the stress value is swallowed, so a missing
            ' result only drops the label.
            Try
                If MySP.IsActive(MyStage) And ShowStressCheckB Then
                    XPRINT = CStr(Math.Round(MySP.StressCheckSTR(MyStage), 3))
                    ' The later flag wins: global envelope over envelope over the value for the
                    ' stage.
                    If Show_Envelopes Then XPRINT = CStr(Math.Round(MySP.StressCheckMaxSTR, 3))

                    If Show_GlobalEnvelopes Then XPRINT = CStr(Math.Round(MySP.StressCheckMaxSTRGlobal, 3))
                    Dim VV = MySP.Angle

                    'SCRIVO IL VALORE DELLO STRESS CHECK
                    XPRINT = "STR= " & XPRINT

                    Dim e As Double
                    ' Screen angle of the member when the X and Y scales differ: atan(sin*ScaleY /
                    ' (cos*ScaleX)). At 45 degrees with ScaleY twice ScaleX this is about 63.4
                    ' degrees, and the text is rotated by its negative.
                    e = Math.Atan((Math.Sin(VV * Math.PI / 180) * MyG.ScaleY) / (Math.Cos(VV * Math.PI / 180) * MyG.ScaleX)) * 180 / Math.PI

                    Px = CSng((Ax + Bx) / 2)
                    Py = CSng(((Cy + By) / 2) - MyW / 2)
                    Call DrawRotatedText(g, XPRINT, -e, Px, Py, MyFont, Brushes.Black)
                End If
            Catch ex As Exception

            End Try


            ' The pen, brush and path are created here and disposed here; the caller's Graphics
            ' and Font are left alone.
            python.Dispose()
            diconcrete.Dispose()
            pali.Dispose()
        End Sub

        ''' <summary>
        ''' DISEGNA IL CARICO ACCIDENTALE DEL PUNTONE
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub DrawSurcharge(ByRef g As System.Drawing.Graphics, ByVal MyStage1 As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                                ByVal SCLLoad As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As System.Drawing.Font, ByVal MyC As Color)


            ' Returns without drawing when the element is inactive or the surcharge for the stage
            ' is zero. The stage is clamped to wL's upper bound, so a later stage reuses the last
            ' load.
            If Me.IsActive(MyStage1) = False Then Exit Sub
            Dim MySTAGE = Math.Min(MyStage1, Me.MySupport.wL.GetUpperBound(0))
            If MySupport.wL(MySTAGE) = 0 Then Exit Sub
            Dim A1x As Integer, A1y As Integer, C1x As Integer, C1y As Integer
            Dim MySurcharge = SCLLoad
            Dim VplotLen As Integer = 8
            Dim LIneaGriglia As New Pen(Color.DimGray)
            Dim TextBrush As New SolidBrush(MyC)
            Dim MyScaleX = MyG.ScaleX
            Dim MyScaleY = MyG.ScaleY

            Dim ReverseX, ReverseY As Integer
            Dim FieldX, FieldY As Double

            If MyG.ReverseX = False Then
                ReverseX = 1
                FieldX = MyG.Xmin
            Else
                ReverseX = -1
                FieldX = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                ReverseY = 1
                FieldY = MyG.Ymin
            Else
                ReverseY = -1
                FieldY = MyG.Ymax
            End If


            LIneaGriglia.Width = 1

            C1x = CInt(Xo + (x1() - FieldX) * ReverseX * MyScaleX)
            C1y = CInt(Yo + (z1() - FieldY) * ReverseY * MyScaleY)
            LIneaGriglia.Color = MyC
            ' This check can differ from the one at entry only when clamping changed the stage
            ' index.
            If Me.IsActive(MySTAGE) = False Then
                LIneaGriglia.Color = Color.DimGray
                TextBrush.Color = Color.DimGray
            End If
            If ShowTransparentB Then
                LIneaGriglia.Color = Color.FromArgb(TranLevel, LIneaGriglia.Color.R, LIneaGriglia.Color.G, LIneaGriglia.Color.B)
                TextBrush.Color = Color.FromArgb(TranLevel, TextBrush.Color.R, TextBrush.Color.G, TextBrush.Color.B)
            End If
            Dim A1xout(1), A1yout(1), C1xout(1), C1yout(1) As Double
            A1xout(0) = x1()
            A1yout(0) = z1()
            C1xout(0) = -Me.MySupport.wL(MySTAGE) * Math.Sin(RAD(Angle))
            C1yout(0) = -Me.MySupport.wL(MySTAGE) * Math.Cos(RAD(Angle))

            A1xout(1) = x2()
            A1yout(1) = z2()
            C1yout(1) = C1yout(0)
            C1xout(1) = C1xout(0)

            Dim A2x As Integer = CInt(Xo + (A1xout(0) - FieldX) * ReverseX * MyScaleX)
            Dim A2y As Integer = CInt(Yo + (A1yout(0) - FieldY) * ReverseY * MyScaleY)
            Dim A1x1 As Integer = A2x
            Dim A1y1 As Integer = A2y
            If Me.IsActive(MySTAGE) Then

                LIneaGriglia.Color = MyC
                LIneaGriglia.Width = 2
                LIneaGriglia.DashStyle = Drawing2D.DashStyle.Solid

            Else

                LIneaGriglia.Color = Color.DimGray
                LIneaGriglia.Width = 1
                LIneaGriglia.DashStyle = Drawing2D.DashStyle.Dash
            End If
            If ShowTransparentB Then
                LIneaGriglia.Color = Color.FromArgb(TranLevel, LIneaGriglia.Color.R, LIneaGriglia.Color.G, LIneaGriglia.Color.B)
            End If
            Dim resi As Integer
            ' Each pass draws a leader at one end. Pass 0 draws the start's side line; pass 1
            ' draws the load line joining the two offset points and the baseline joining the two
            ' element ends. A2/A1x1 carry the previous pass's points.
            For resi = 0 To 1
                C1x = CInt(Xo + (A1xout(resi) - FieldX) * ReverseX * MyScaleX)
                C1y = CInt(Yo + (A1yout(resi) - FieldY) * ReverseY * MyScaleY)

                A1x = CInt(C1x - C1xout(resi) * MySurcharge)
                A1y = CInt(C1y - C1yout(resi) * MySurcharge)

                ' beta is atan(x/y) of the load vector, and the leader is drawn at PI/2 - beta;
                ' for a vertical load x is 0, so beta is 0 and the leader points at PI/2.
                Dim beta = Math.Atan(C1xout(resi) / C1yout(resi))

                Dim MyL = Math.Round((C1xout(resi) ^ 2 + C1yout(resi) ^ 2) ^ 0.5, 3)
                Call DrawLeader(g, C1x, C1y, MyL * MySurcharge, Math.PI / 2 - beta, VplotLen, 0, MySupport.wL(MySTAGE), LIneaGriglia, MyFont)
                g.DrawLine(LIneaGriglia, A1x, A1y, A2x, A2y)
                g.DrawLine(LIneaGriglia, C1x, C1y, A1x1, A1y1)
                A2x = A1x
                A2y = A1y
                A1x1 = C1x
                A1y1 = C1y

            Next
            ' For a purely vertical load on a level element, more unlabelled leaders are drawn
            ' every 50 px strictly inside the ends. Ends at 100 and 300 px give leaders at 150,
            ' 200 and 250. The step is positive, so none are drawn when A2x is below A1x+50.
            If C1xout(0) = 0 And C1xout(1) = 0 Then
                If A1yout(0) = A1yout(1) And C1yout(0) = C1yout(1) Then
                    resi = 0
                    A1x = CInt(Xo + (A1xout(resi) - FieldX) * ReverseX * MyScaleX)
                    A1y = CInt(Yo + (A1yout(resi) - FieldY) * ReverseY * MyScaleY)
                    Dim beta = Math.Atan(C1xout(resi) / C1yout(resi))
                    A2x = CInt(Xo + (A1xout(1) - FieldX) * ReverseX * MyScaleX)
                    C1y = A1y


                    Dim MyL = Math.Round((C1xout(0) ^ 2 + C1yout(0) ^ 2) ^ 0.5, 3)
                    For C1x = A1x + 50 To A2x - 50 Step 50
                        Call DrawLeader(g, C1x, C1y, MyL * MySurcharge, Math.PI / 2 - beta, VplotLen, 0, "", LIneaGriglia, MyFont)
                    Next
                End If
            End If
            LIneaGriglia.Dispose()
            TextBrush.Dispose()
        End Sub


        ''' <summary>
        ''' Serialises the list through WriteElementsToXML into a string with tab indentation. Any
        ''' exception returns "", so callers cannot tell a failure from empty output except by that
        ''' value.
        ''' </summary>
        Public Shared Function writeElementsToXMLString(ByRef T As List(Of SupportElement)) As String
            Dim strw As New System.Text.StringBuilder()
            Try
                Dim xwsett2 As New System.Xml.XmlWriterSettings
                xwsett2.Indent = True
                xwsett2.IndentChars = ControlChars.Tab
                xwsett2.Encoding = New System.Text.UTF8Encoding
                Dim xmlw As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(strw, xwsett2)
                WriteElementsToXML(xmlw, T)
                xmlw.Flush()
                xmlw.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return strw.ToString
        End Function
        ''' <summary>
        ''' Reverses writeElementsToXMLString: only a root named SupportElements is read, and only
        ''' its SupportElement children become elements. NH is cleared first, so on a parse error it
        ''' may keep the elements read so far while the function returns False.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef NH As List(Of SupportElement)) As Boolean

            NH.Clear()
            Try
                Dim xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(New IO.StringReader(xml))
                Dim XmlDoc As New System.Xml.XmlDocument
                XmlDoc.Load(xr)
                Dim XL As System.Xml.XmlNodeList = XmlDoc.SelectNodes("/SupportElements")
                Dim xi As System.Xml.XmlNode
                Dim wi As System.Xml.XmlNode
                For Each xi In XL
                    Dim Lname As String = xi.LocalName
                    Select Case Lname
                        Case "SupportElements"
                            For Each wi In xi.ChildNodes
                                Select Case wi.LocalName
                                    Case "SupportElement"
                                        Dim newSupportElement As New SupportElement

                                        newSupportElement.ReadFromXML(wi.ChildNodes)
                                        NH.Add(newSupportElement)
                                End Select
                            Next
                    End Select
                Next
                xr.Close()

            Catch ex As Exception
                Return False
            End Try


            Return True
        End Function

        ''' <summary>
        ''' The wrapper's ID attribute holds the element count and each element gets its zero-based
        ''' position. The readers select by element name and ignore both IDs.
        ''' </summary>
        Public Shared Sub WriteElementsToXML(ByRef x As System.Xml.XmlWriter, ByRef SP As List(Of SupportElement), Optional ByVal GENNAME As String = "SupportElements")
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", CStr(SP.Count))
            Dim ID As Integer = -1

            For Each S0 In SP
                ID += 1
                S0.WriteToXML(x, CStr(ID))
            Next

            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Numbers are written with CStr and read back with CDbl/CInt, and both follow the current
        ''' culture's number format. Files therefore read back as written only under the same
        ''' decimal separator.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)

            x.WriteStartElement("SupportElement")
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("Name", Name)
            x.WriteElementString("Type", CStr(Type))
            x.WriteElementString("Tag", Tag)

            x.WriteElementString("SectionIndex", CStr(SectionIndex))

            x.WriteElementString("ConnectStartItemTag", ConnectStartItemTag)
            x.WriteElementString("ConnectEndItemTag", ConnectEndItemTag)

            x.WriteElementString("Lfree", CStr(Lfree))
            x.WriteElementString("Lfix", CStr(Lfix))
            x.WriteElementString("LOff1", CStr(LOff1))
            x.WriteElementString("LOff2", CStr(LOff2))
            x.WriteElementString("ConnectionTypeStart", CStr(ConnectionTypeStart))
            x.WriteElementString("ConnectionTypeEnd", CStr(ConnectionTypeEnd))

            x.WriteElementString("S", CStr(S))

            x.WriteElementString("Angle", CStr(Angle))

            ' The node helpers write StartNode and EndNode as elements named after the node, and
            ' ReadFromXML matches them by those names.
            WriteNode3ToXML(x, Me.StartNode, "StartNode", "1")
            WriteNode3ToXML(x, Me.EndNode, "EndNode", "2")

            x.WriteElementString("coupledTunneInstance", coupledTunneInstance)

            ' Stage entries are written in list order, and ReadFromXML appends them in document
            ' order, which rebuilds the same stage indexes.
            Dim STAGES As Integer = -1
            For Each SS In StageInput
                STAGES += 1
                SS.WriteToXML(x, CStr(STAGES))
            Next
            Me.MyPile.WriteToXML(x)
            ElementConnector.WriteListXML(x, Me.MyConnections, "MyConnections")

            ' MySupport is written last and only when present. On reading, its absence leaves
            ' resetSToldIndex at -1, which forces SetSupport unless there are no stages.
            If Not MySupport Is Nothing Then
                Me.MySupport.WriteToXML(x, "MySupport", "MySupport")
            End If


            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears SP and adds one element per child named SupportElement; other children are
        ''' skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef x As System.Xml.XmlNodeList, ByRef SP As List(Of SupportElement))

            SP.Clear()
            For Each w1 As System.Xml.XmlNode In x
                Select Case w1.LocalName
                    Case "SupportElement"
                        Dim TPP As New SupportElement
                        TPP.ReadFromXML(w1.ChildNodes)
                        SP.Add(TPP)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Fills fields by element name and ignores unknown names, so element order and missing
        ''' fields are tolerated. Besides the node elements, standalone x1, z1, x2 and z2 elements
        ''' also set coordinates, and the one that appears later wins.
        ''' </summary>
        Public Sub ReadFromXML(ByRef x1 As System.Xml.XmlNodeList)

            Me.StageInput.Clear()
            ' Takes MySupport's stored stage upper bound when a MySupport element is read. It
            ' stays -1 otherwise.
            Dim resetSToldIndex As Integer = -1
            For Each w1 As System.Xml.XmlNode In x1
                Select Case w1.LocalName
                    Case "Name" : Name = w1.InnerText
                    Case "Type" : Type = CInt(w1.InnerText)
                    Case "Tag" : Tag = w1.InnerText
                    Case "SectionIndex" : SectionIndex = CInt(w1.InnerText)
                    Case "ConnectStartItemTag" : ConnectStartItemTag = w1.InnerText
                    Case "ConnectEndItemTag" : ConnectEndItemTag = w1.InnerText
                    Case "Lfree" : Lfree = CDbl(w1.InnerText)
                    Case "Lfix" : Lfix = CDbl(w1.InnerText)
                    Case "LOff1" : LOff1 = CDbl(w1.InnerText)
                    Case "LOff2" : LOff2 = CDbl(w1.InnerText)
                    Case "ConnectionTypeStart" : ConnectionTypeStart = CInt(w1.InnerText)
                    Case "ConnectionTypeEnd" : ConnectionTypeEnd = CInt(w1.InnerText)
                    Case "S" : S = CDbl(w1.InnerText)

                    Case "StartNode" : ReadNodeFromXML(w1, Me.StartNode)
                    Case "EndNode" : ReadNodeFromXML(w1, Me.EndNode)
                    Case "x1" : Me.StartNode.X = CDbl(w1.InnerText)
                    Case "z1" : Me.StartNode.Z = CDbl(w1.InnerText)
                    Case "x2" : Me.EndNode.X = CDbl(w1.InnerText)
                    Case "z2" : Me.EndNode.Z = CDbl(w1.InnerText)

                    Case "Angle" : Angle = CDbl(w1.InnerText)
                    Case "coupledTunneInstance" : coupledTunneInstance = w1.InnerText
                    Case "SupportElementStageParameters"
                        Dim NHP As New SupportElementStageParameters
                        NHP.ReadFromXML(w1.ChildNodes)
                        StageInput.Add(NHP)
                    ' FootingPile and MySupport are replaced with new instances before reading, so
                    ' values already held by this object do not carry over into them.
                    Case "FootingPile"
                        MyPile = New FootingPile
                        MyPile.ReadFromXML(w1)
                    Case "MySupport"
                        MySupport = New Support
                        MySupport.ReadXML(w1.ChildNodes)

                        resetSToldIndex = MySupport.IsActive.GetUpperBound(0)
                    Case "MyConnections"
                        ' ReadXMLList appends, so connectors already in MyConnections are kept
                        ' alongside the ones read here.
                        ElementConnector.ReadXMLList(w1.ChildNodes, Me.MyConnections)

                End Select
            Next


            ' The pile's activity array is always rebuilt from StageInput. SetSupport runs only
            ' when MySupport's stored stage count disagrees: five stage entries against a stored
            ' upper bound of 3 triggers it, and so does a missing MySupport.
            Dim STGIN As Integer = StageInput.Count - 1

            Me.ResetPileActiveStages()

            If Not STGIN = resetSToldIndex Then
                SetSupport()
            End If
        End Sub


        ''' <summary>
        ''' Copies the element's values into MySupport or the pile, opens the matching form, and on
        ''' accept copies the edits back. It then re-derives the geometry from the connections and
        ''' moves any elements attached to this one. A cancelled form leaves the element's own
        ''' fields as they were, although MySupport has already received the copied values.
        ''' </summary>
        Public Sub HandleFormLaunch(ByRef nDES As Integer, ByRef MyN As Integer, ByRef valsChanged As Boolean, ByRef DS As DesignSection, Optional Is3Ditem As Boolean = False)
            ' GESTISCE L'INPUT SPECIFICO DEI PARAMETRI DEL PALO IN MOD_HELICALPILE ED IN Project3D_Deep_Deep. GLI INPUT RIGUARDANO ANCHE 
            ' EVENTUALI PRECARICHI INSERITI NELLA LISTA ATTIACHED LOADS.

            Dim CONNECTED_SUPPORT As Boolean
            Dim strMin As Double
            Dim strMAX As Double
            Dim IsConnected As Boolean

            Select Case Me.Type

                Case Is = SupportElement.Type_Tieback

                    Me.MySupport.S = Me.S
                    Me.MySupport.Angle = Me.Angle
                    Me.MySupport.Lfree = Me.Lfree
                    Me.MySupport.Lfix = Me.Lfix
                    Me.MySupport.Index = Me.SectionIndex
                    Me.MySupport.Z = Me.z1
                    Me.MySupport.X = Me.x1
                    Me.MySupport.WallIndexEnd = -1

                    Dim OldX = Me.MySupport.X
                    Dim objSupport As Object = Me.MySupport
                    IsConnected = True
                    Dim strOutput As String
                    strOutput = "Start is not connected"

                    ' A start on a Support limits the editable x range to the span of that
                    ' support's free length. A support at X=10 with Lfree=4 and Angle 0 gives the
                    ' range 6 to 10. IsConnected is set to False here, which is what later selects
                    ' the offset recalculation.
                    If Me.ConnectStartItemTag.StartsWith("SUP_") Then
                        IsConnected = False
                        Dim iSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectStartItemTag)
                        strOutput = "Start@ Support x= " & Math.Round(iSupport.X, 3)
                        strMin = Math.Min(iSupport.X, iSupport.X - iSupport.Lfree * Math.Cos(RAD(iSupport.Angle)))
                        strMAX = Math.Max(iSupport.X, iSupport.X - iSupport.Lfree * Math.Cos(RAD(iSupport.Angle)))
                        CONNECTED_SUPPORT = True
                    End If
                    ' Prestress is pushed into MySupport before the form opens and pulled back
                    ' after, so the form edits the element's per-stage values through MySupport.
                    For i = 0 To Me.StageInput.Count - 1
                        Me.MySupport.IsPrestressed(i) = Me.StageInput(i).IsPrestressed
                        Me.MySupport.Prestress(i) = Me.StageInput(i).Prestress
                    Next
                    Dim newForm = New FRM_ModSupport(objSupport, MyN, nDES, valsChanged, IsConnected, strMin, strMAX, CONNECTED_SUPPORT, False, strOutput)
                    If Not newForm.GetValues Then Exit Select
                    Me.S = Me.MySupport.S
                    Me.Angle = Me.MySupport.Angle
                    Me.Lfree = Me.MySupport.Lfree
                    Me.Lfix = Me.MySupport.Lfix
                    Me.SectionIndex = Me.MySupport.Index
                    Me.StartNode.Z = Me.MySupport.Z
                    Me.StartNode.X = Me.MySupport.X
                    ' LOff1 first shifts by the horizontal move. For a Support start it is then
                    ' replaced by the horizontal gap to the support head, signed by the direction
                    ' of the support's cosine: support X=10 and x1=7 give 3 when the cosine is
                    ' positive and -3 when it is negative.
                    Me.LOff1 += Me.x1 - OldX
                    If Not IsConnected Then
                        Dim iSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectStartItemTag)
                        If Not iSupport Is Nothing Then
                            Me.LOff1 = (iSupport.X - Me.x1) * Math.Cos(RAD(iSupport.Angle)) / Math.Abs(Math.Cos(RAD(iSupport.Angle)))
                        End If
                    End If
                    For i = 0 To Me.StageInput.Count - 1
                        Me.StageInput(i).IsPrestressed = Me.MySupport.IsPrestressed(i)
                        Me.StageInput(i).Prestress = Me.MySupport.Prestress(i)
                    Next

                    CheckCoordinatesConnectedElements(Me.Tag, DS)
                ' 1 and 2 are Type_Strut and Type_Slab. Struts and slabs share this editor, which
                ' also resolves end connections.
                Case 1, 2
                    Me.MySupport.S = Me.S
                    Me.MySupport.Angle = Me.Angle
                    Me.MySupport.Lfree = Me.Lfree
                    Me.MySupport.Lfix = Me.Lfix
                    Me.MySupport.Index = Me.SectionIndex
                    Me.MySupport.Z = Me.z1
                    Me.MySupport.X = Me.x1
                    Me.MySupport.WallIndexEnd = -1

                    Dim OldX = Me.MySupport.X
                    Dim objSupport As Object = Me.MySupport
                    IsConnected = True
                    Dim strOutput As String
                    strOutput = "Start is not connected"
                    If Me.ConnectStartItemTag.StartsWith("SUP_") Then
                        IsConnected = False
                        Dim iSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectStartItemTag)
                        strOutput = "Start@ Support x= " & Math.Round(iSupport.X, 3)
                        strMin = Math.Min(iSupport.X, iSupport.X - iSupport.Lfree * Math.Cos(RAD(iSupport.Angle)))
                        strMAX = Math.Max(iSupport.X, iSupport.X - iSupport.Lfree * Math.Cos(RAD(iSupport.Angle)))
                        CONNECTED_SUPPORT = True
                    End If
                    Dim sSupport As SupportElement
                    ' Checked after the "SUP_" test, so a "SUPE_" start sets the range to the
                    ' connected element's x1 to x2 span and relabels the output text.
                    If Me.ConnectStartItemTag.StartsWith("SUPE_") Then
                        IsConnected = False
                        sSupport = DS.TagManager.ReturnSupportElementFromTag(DS, Me.ConnectStartItemTag)
                        strOutput = "Start@ SupportElem " & sSupport.Name
                        strMin = Math.Min(sSupport.x1, sSupport.x2)
                        strMAX = Math.Max(sSupport.x1, sSupport.x2)
                        CONNECTED_SUPPORT = True
                    End If
                    Dim eSupport As SupportElement
                    Dim bSupport As Support
                    If Me.ConnectEndItemTag.StartsWith("SUPE_") Then
                        eSupport = DS.TagManager.ReturnSupportElementFromTag(DS, Me.ConnectEndItemTag)
                        strOutput &= " to S_Elem: " & eSupport.Name
                    End If
                    If Me.ConnectEndItemTag.StartsWith("SUP_") Then
                        bSupport = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectEndItemTag)
                        strOutput &= " to Support z= " & Math.Round(bSupport.Z, 3)
                    End If
                    ' Records the end point before editing. It is passed to
                    ' CheckCoordinatesConnectedElements so dependents take the InitP2 branch of
                    ' CheckCoordinates.
                    Dim InitP2 As New MOD_RC_Slab.Node3D
                    InitP2.X = Me.x2
                    InitP2.Z = Me.z2

                    Dim newForm = New FRM_ModSupport(objSupport, MyN, nDES, valsChanged, IsConnected, strMin, strMAX, CONNECTED_SUPPORT, True, strOutput)
                    If newForm.GetValues Then
                        Me.S = Me.MySupport.S
                        Me.Angle = Me.MySupport.Angle
                        Me.Lfree = Me.MySupport.Lfree
                        Me.Lfix = Me.MySupport.Lfix
                        Me.SectionIndex = Me.MySupport.Index
                        Me.StartNode.Z = Me.MySupport.Z
                        Me.StartNode.X = Me.MySupport.X
                        Dim DeltaX = Me.x1 - OldX
                        Me.LOff1 += DeltaX
                        If Me.ConnectStartItemTag.StartsWith("SUPE_") Then
                            Dim pStart As NODE
                            ' Snaps the start onto the connected element: a ray from the start at
                            ' Angle is intersected with the element's segment. The intersection's
                            ' Y is stored as Z.
                            If VectorLineSegmentIntersect(Me.StartNode, RAD(Me.Angle), sSupport.StartNode, sSupport.EndNode, pStart, True) Then
                                Me.StartNode.Z = pStart.Y
                                Me.StartNode.X = pStart.X
                            End If
                        End If
                        If Me.ConnectEndItemTag.StartsWith("SUP_") Then
                            ' With the end on a Support, Lfree is the vertical gap over |sin| of
                            ' Angle: z1=0, z2=-6 and |sin|=0.5 give 12. The end x is then put back
                            ' along Angle, and LOff2 shifts by the same horizontal move as the
                            ' start.
                            Me.Lfree = Math.Abs(Me.z1 - Me.z2) / Math.Abs(Math.Sin(RAD(Me.Angle)))
                            Me.EndNode.X = Math.Round(Me.x1 - Me.Lfree * Math.Cos(RAD(Me.Angle)), 6)
                            Me.MySupport.Lfree = Me.Lfree
                            Me.LOff2 += DeltaX

                        End If
                        If Me.ConnectEndItemTag.StartsWith("SUPE_") Then
                            Dim pEnd As NODE
                            ' With the end on another element, a hit moves the end to the
                            ' intersection. Lfree and LOff2 become straight distances and Angle is
                            ' recomputed from the two nodes. Without a hit only the end x is
                            ' recomputed from Lfree and Angle, and z stays where it was.
                            If VectorLineSegmentIntersect(Me.StartNode, RAD(Me.Angle), eSupport.StartNode, eSupport.EndNode, pEnd, True) Then
                                Me.EndNode.Z = pEnd.Y
                                Me.EndNode.X = pEnd.X
                                Me.Lfree = Math.Sqrt((Me.x1 - Me.x2) ^ 2 + (Me.z1 - Me.z2) ^ 2)
                                Me.LOff2 = Math.Sqrt((eSupport.x1 - Me.x2) ^ 2 + (eSupport.z1 - Me.z2) ^ 2)
                                Me.Angle = FindAnglefromX(Me.StartNode, Me.EndNode)
                                Me.MySupport.Angle = Me.Angle
                            Else
                                Me.EndNode.X = Math.Round(Me.x1 - Me.Lfree * Math.Cos(RAD(Me.Angle)), 6)

                            End If

                            Me.MySupport.Lfree = Me.Lfree

                        End If
                        ' An unconnected end falls to the last branch of CheckCoordinates, which
                        ' places it Lfree + Lfix along MySupport.Angle.
                        If Me.ConnectEndItemTag = "" Then
                            CheckCoordinates(DS)
                        End If
                        CheckCoordinatesConnectedElements(Me.Tag, DS, InitP2)
                        If Is3Ditem Then
                            CheckCoordinates3D(Project3D)
                        End If
                    End If

                Case Is = SupportElement.Type_Pile

                    Me.MySupport.S = Me.S
                    Me.MySupport.Angle = Me.Angle
                    Me.MySupport.Lfree = Me.Lfree
                    Me.MySupport.Lfix = Me.Lfix
                    Me.MySupport.Index = Me.SectionIndex

                    Me.MySupport.Z = Me.z1
                    Me.MySupport.X = Me.x1
                    Me.MySupport.WallIndexEnd = -1
                    Me.MySupport.WallIndexEnd = -1

                    ' OldX comes from the pile, which the form edits; the accepted values are read
                    ' back from the pile rather than from MySupport.
                    Dim OldX = Me.MyPile.MyPile.X
                    Dim NEWH = Me.MyPile.MyPile.MyPile
                    IsConnected = True
                    If Me.ConnectStartItemTag.StartsWith("SUP_") Then
                        IsConnected = False
                    End If


                    ' Results are passed to the form only after a calculation; otherwise MyPar
                    ' stays Nothing.
                    Dim MyPar As Object
                    If DS.IsCalculated Then
                        MyPar = Me.MyRes
                    End If

                    Dim newForm = New FRM_HelicalPileSupport(NEWH, MyN, valsChanged, nDES, MyPar)
                    If newForm.GetValues Then
                        Me.Angle = Me.MyPile.MyPile.Angle
                        Me.Lfree = Me.MyPile.MyPile.Lfree
                        Me.Lfix = Me.MyPile.MyPile.Lfix
                        Me.SectionIndex = Me.MySupport.Index
                        Me.StartNode.Z = Me.MyPile.MyPile.Z
                        Me.StartNode.X = Me.MyPile.MyPile.X

                        If Not Is3Ditem Then
                            ' In 2D, a pile starting on a slab element takes its head elevation
                            ' from the slab: the slab support's Z plus sin(slab angle) times
                            ' LOff1. The pile's own Z is set to match. The TIEBACKS_RAKERS case
                            ' changes nothing here.
                            If Me.ConnectionTypeStart > 0 Then
                                Select Case Me.ConnectionTypeStart
                                    Case StageParameterConnectionTYPE.TIEBACKS_RAKERS
                                    Case StageParameterConnectionTYPE.slab
                                        Dim s0 = ReturnFromTag(DS.SupportElements, Me.ConnectStartItemTag)
                                        If Not s0 Is Nothing Then
                                            Select Case s0.Type
                                                Case Is = SupportElement.Type_Slab
                                                    Me.StartNode.Z = s0.MySupport.Z + Math.Sin(RAD(s0.Angle)) * Me.LOff1
                                                    Me.MyPile.MyPile.MyPile.Z = Me.StartNode.Z
                                            End Select
                                        End If

                                End Select
                            End If
                        End If

                        ' The end is Lfree + Lfix along Angle from the possibly adjusted head,
                        ' rounded to 6 decimals.
                        Me.EndNode.X = Math.Round(Me.x1 - (Me.Lfree + Me.Lfix) * Math.Cos(RAD(Me.Angle)), 6)
                        Me.EndNode.Z = Math.Round(Me.z1 - (Me.Lfree + Me.Lfix) * Math.Sin(RAD(Me.Angle)), 6)

                        Dim DeltaX = Me.x1 - OldX
                        Me.LOff1 += DeltaX
                        If Not Is3Ditem Then
                            ' RecheckLoffset1 sets LOff1 to the straight distance from the
                            ' connected item. For a Support start, the block below then overrides
                            ' it with the signed horizontal gap.
                            Call RecheckLoffset1(DS)

                        End If

                        If IsConnected = False Then
                            Dim iSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectStartItemTag)
                            If Not iSupport Is Nothing Then
                                Me.LOff1 = (iSupport.X - Me.x1) * Math.Cos(RAD(iSupport.Angle)) / Math.Abs(Math.Cos(RAD(iSupport.Angle)))

                            End If
                        End If

                        CheckCoordinatesConnectedElements(Me.Tag, DS)
                        If Is3Ditem Then
                            CheckCoordinates3D(Project3D)

                        End If

                        ' Any accepted pile edit resets the detailed sections of every support
                        ' element group in the 3D project.
                        MOD_SupportElementGroup.SupportElementGroup.ResetDetailedSection(Project3D.SupportElementGroups, Project3D)
                    End If

                Case SupportElement.Type_Wire

            End Select

        End Sub


        ''' <summary>
        ''' Re-derives the ends from the connected items. For the start, the node is placed LOff1
        ''' back from the connected support's head, or from the connected element's start, along
        ''' that item's angle. The result is mirrored into MySupport and the pile. The end is placed
        ''' from its own connection, and then Lfree and Angle are recomputed from the two nodes.
        ''' </summary>
        Public Sub CheckCoordinates(ByRef DS As DesignSection, Optional InitP2 As MOD_RC_Slab.Node3D = Nothing)

            Select Case Me.ConnectionTypeStart
                Case StageParameterConnectionTYPE.TIEBACKS_RAKERS
                    If Not DS Is Nothing Then
                        Dim iSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectStartItemTag)
                        If Not iSupport Is Nothing Then
                            Me.StartNode.X = iSupport.X - Me.LOff1 * Math.Cos(RAD(iSupport.Angle))
                            Me.StartNode.Z = iSupport.Z - Me.LOff1 * Math.Sin(RAD(iSupport.Angle))
                            Me.MySupport.X = Me.x1
                            Me.MySupport.Z = Me.z1
                            Me.MyPile.MyPile.MyPile.X = Me.x1
                            Me.MyPile.MyPile.MyPile.Z = Me.z1
                            Me.Lfree = Me.MySupport.Lfree
                        End If
                    End If
                Case StageParameterConnectionTYPE.slab
                    If Not DS Is Nothing Then
                        Dim iElem As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, Me.ConnectStartItemTag)
                        If Not iElem Is Nothing Then
                            Me.StartNode.X = iElem.x1 - Me.LOff1 * Math.Cos(RAD(iElem.Angle))
                            Me.StartNode.Z = iElem.z1 - Me.LOff1 * Math.Sin(RAD(iElem.Angle))
                            Me.MySupport.X = Me.x1
                            Me.MySupport.Z = Me.z1
                            Me.MyPile.MyPile.MyPile.X = Me.x1
                            Me.MyPile.MyPile.MyPile.Z = Me.z1
                            Me.Lfree = Me.MySupport.Lfree
                        End If
                    End If
            End Select
            Select Case Me.ConnectionTypeEnd
                Case StageParameterConnectionTYPE.TIEBACKS_RAKERS
                    If Not DS Is Nothing Then
                        Dim eSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectEndItemTag)
                        If Not eSupport Is Nothing Then
                            Me.EndNode.X = eSupport.X - Me.LOff2 * Math.Cos(RAD(eSupport.Angle))
                            Me.EndNode.Z = eSupport.Z - Me.LOff2 * Math.Sin(RAD(eSupport.Angle))
                            Me.MySupport.Lfree = Math.Sqrt((Me.x2 - Me.x1) ^ 2 + (Me.z2 - Me.z1) ^ 2)
                            Me.Lfree = Me.MySupport.Lfree
                            ' The angle comes from the end-to-start direction, scaled by 180/PI
                            ' and shifted by -180 degrees.
                            Me.Angle = FindAnglefromX(Me.x2, Me.z2, Me.x1, Me.z1) * 180 / Math.PI - 180
                        End If
                    End If

                Case StageParameterConnectionTYPE.slab
                    If Not DS Is Nothing Then
                        Dim eSupport As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, Me.ConnectEndItemTag)
                        If Not eSupport Is Nothing Then
                            ' Without InitP2 the end sits LOff2 along the slab from the slab's
                            ' start. With InitP2, the distance from this element's end (or start,
                            ' when the tags differ) to InitP2 is laid off from the slab's end
                            ' along its angle, and LOff2 becomes the distance from the slab's
                            ' start.
                            If InitP2 Is Nothing Then
                                Me.EndNode.X = eSupport.x1 + Me.LOff2 * Math.Cos(RAD(eSupport.Angle))
                                Me.EndNode.Z = eSupport.z1 + Me.LOff2 * Math.Sin(RAD(eSupport.Angle))

                            Else
                                Dim MyDistance As Double
                                If eSupport.Tag = Me.ConnectEndItemTag Then
                                    MyDistance = Math.Sqrt((Me.x2 - InitP2.X) ^ 2 + (Me.z2 - InitP2.Z) ^ 2)
                                    Me.EndNode.X = eSupport.x2 + MyDistance * Math.Cos(RAD(eSupport.Angle))
                                    Me.EndNode.Z = eSupport.z2 + MyDistance * Math.Sin(RAD(eSupport.Angle))
                                    Me.LOff2 = Math.Sqrt((eSupport.x1 - Me.x2) ^ 2 + (eSupport.z1 - Me.z2) ^ 2)
                                Else
                                    MyDistance = Math.Sqrt((Me.x1 - InitP2.X) ^ 2 + (Me.z1 - InitP2.Z) ^ 2)
                                    Me.EndNode.X = eSupport.x2 + MyDistance * Math.Cos(RAD(eSupport.Angle))
                                    Me.EndNode.Z = eSupport.z2 + MyDistance * Math.Sin(RAD(eSupport.Angle))
                                    Me.LOff2 = Math.Sqrt((eSupport.x1 - Me.x2) ^ 2 + (eSupport.z1 - Me.z2) ^ 2)


                                End If

                            End If

                            Me.MySupport.Lfree = Math.Sqrt((Me.x2 - Me.x1) ^ 2 + (Me.z2 - Me.z1) ^ 2)
                            Me.Lfree = Me.MySupport.Lfree
                            ' An end resting on a slab has no fixed length, in this element and in
                            ' MySupport alike.
                            Me.Lfix = 0
                            Me.MySupport.Lfix = 0
                            Me.Angle = FindAnglefromX(Me.x2, Me.z2, Me.x1, Me.z1) * 180 / Math.PI - 180
                        End If
                    End If
                ' Unconnected end: placed Lfree + Lfix along MySupport.Angle, so MySupport must
                ' already carry the current angle when this runs.
                Case Else
                    Me.EndNode.X = Me.x1 - Math.Round((Me.Lfree + Me.Lfix) * Math.Cos(RAD(Me.MySupport.Angle)), 6)
                    Me.EndNode.Z = Me.z1 - Math.Round((Me.Lfree + Me.Lfix) * Math.Sin(RAD(Me.MySupport.Angle)), 6)
            End Select

        End Sub

        ''' <summary>
        ''' Sets LOff1 to the straight distance from the connected support's head, or from the
        ''' connected element's start, to this start. A head at (10, 0) and a start at (7, -4) give
        ''' 5. When the tag finds nothing it becomes 0, and with no DS or another connection type it
        ''' stays unchanged.
        ''' </summary>
        Public Sub RecheckLoffset1(ByRef DS As DesignSection, Optional InitP2 As MOD_RC_Slab.Node3D = Nothing)

            Select Case Me.ConnectionTypeStart
                Case StageParameterConnectionTYPE.TIEBACKS_RAKERS
                    If Not DS Is Nothing Then
                        Dim iSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, Me.ConnectStartItemTag)
                        If Not iSupport Is Nothing Then
                            Dim xinit = Me.x1
                            Me.LOff1 = Math.Sqrt((iSupport.X - xinit) ^ 2 + (iSupport.Z - Me.z1) ^ 2)

                        Else
                            Me.LOff1 = 0
                        End If
                    End If
                Case StageParameterConnectionTYPE.slab
                    If Not DS Is Nothing Then
                        Dim iElem As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, Me.ConnectStartItemTag)
                        If Not iElem Is Nothing Then
                            Dim xinit = Me.x1
                            Me.LOff1 = Math.Sqrt((iElem.x1 - xinit) ^ 2 + (iElem.z1 - Me.z1) ^ 2)
                        Else
                            Me.LOff1 = 0
                        End If
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' 3D counterpart of CheckCoordinates, reading positions from the 3D project. Each start
        ''' connection type sets the start node, and each end connection type then sets the end
        ''' node. The None cases derive the end from the element's length and the pile's angles.
        ''' </summary>
        Public Sub CheckCoordinates3D(ByRef P As Project3D_Deep)
            Select Case Me.ConnectionTypeStart
                Case StageParameterConnectionTYPE.None
                    Select Case Me.Type
                        Case SupportElement.Type_Pile
                            If Not Me.MyPile.MyPile Is Nothing Then
                                Me.StartNode.Z = Me.MyPile.MyPile.MyPile.Z
                                Me.StartNode.X = Me.MyPile.MyPile.MyPile.X
                                Me.StartNode.Y = Me.MyPile.MyPile.MyPile.Y
                            End If
                            ' Only the first connector is used. When it is a 3D strut, the pile
                            ' head goes to the strut node at LOff1, and its elevation is raised to
                            ' that node but never lowered below the pile's current Z.
                            If Me.MyConnections.Count > 0 Then
                                Dim eConn As ElementConnector = Me.MyConnections(0)
                                Select Case eConn.ConnectedItemType
                                    Case StageParameterConnectionTYPE.strut3D
                                        Dim S3 = MOD_Struts3D.Strut3DD.ReturnFromTag(P.Struts3D, eConn.ConnectionItemTag)
                                        If Not S3 Is Nothing Then
                                            Dim n3 = S3.ReturnNodeFromStartOffset(Me.LOff1, P)
                                            If Not n3 Is Nothing Then
                                                Me.MyPile.MyPile.MyPile.Z = Math.Max(n3.Z, Me.MyPile.MyPile.MyPile.Z)
                                                Me.MyPile.MyPile.MyPile.X = n3.X
                                                Me.MyPile.MyPile.MyPile.Y = n3.Y
                                                Me.StartNode.Z = Me.MyPile.MyPile.MyPile.Z
                                                Me.StartNode.X = Me.MyPile.MyPile.MyPile.X
                                                Me.StartNode.Y = Me.MyPile.MyPile.MyPile.Y
                                            End If
                                        End If
                                End Select
                            End If
                    End Select
                ' A start on a 3D slab takes the slab's centre elevation. It is copied into
                ' MySupport or the pile by Type, and each copy is skipped when its target is
                ' Nothing.
                Case StageParameterConnectionTYPE.Slab3D, StageParameterConnectionTYPE.Slab3DTop
                    Dim s3 = MOD_Slabs3D.Slab3D.ReturnFromTag(P.Slabs3D, Me.ConnectStartItemTag)
                    If Not s3 Is Nothing Then
                        Me.StartNode.Z = s3.GetCenterElevation(P.Surfaces3D, P)
                    End If
                    Select Case Me.Type
                        Case SupportElement.Type_Tieback
                            If Me.MySupport Is Nothing Then Exit Select
                            Me.MySupport.Z = Me.StartNode.Z
                        Case SupportElement.Type_Pile


                            If Me.MyPile.MyPile Is Nothing Then Exit Select
                            Me.MyPile.MyPile.MyPile.Z = Me.StartNode.Z
                        Case SupportElement.Type_Strut
                            If Me.MySupport Is Nothing Then Exit Select
                            Me.MySupport.Z = Me.StartNode.Z
                    End Select
                Case StageParameterConnectionTYPE.wale3D
                    Dim s3 = MOD_Wales3D.WaleSegment.ReturnFromTag(P.WaleSegments, Me.ConnectStartItemTag)
                    If Not s3 Is Nothing Then
                        Me.StartNode.Z = s3.Z
                        ' The wale's Z is applied first, and the node found along the axis at
                        ' LOff1 then replaces the start whenever one is returned.
                        Dim n3 = s3.GetNodeAlongAxis(Me.LOff1, P, True)
                        If Not n3 Is Nothing Then
                            Me.StartNode = n3.Clone(False)
                        End If
                    End If
                Case StageParameterConnectionTYPE.strut3D
                    Dim S3 = MOD_Struts3D.Strut3DD.ReturnFromTag(P.Struts3D, Me.ConnectStartItemTag)
                    If Not S3 Is Nothing Then
                        Dim n3 = S3.GetNodeAlongAxis(Me.LOff1, P, True)
                        If Not n3 Is Nothing Then Me.StartNode = n3.Clone(False)
                    End If
            End Select
            Select Case Me.ConnectionTypeEnd
                Case StageParameterConnectionTYPE.Slab3D, StageParameterConnectionTYPE.Slab3DTop
                    Dim s3 = MOD_Slabs3D.Slab3D.ReturnFromTag(P.Slabs3D, Me.ConnectEndItemTag)
                    If Not s3 Is Nothing Then
                        Me.EndNode.Z = s3.GetCenterElevation(P.Surfaces3D, P)

                        If Me.Type = SupportElement.Type_Strut Then
                            ' For struts ending on a 3D slab, Lfree becomes the elevation drop
                            ' over sin of the angle, rounded to 6 decimals. X and Y of the end
                            ' follow along the plan rotation unless Round(|RAD(Angle)|, 4) equals
                            ' 1.
                            Dim value = Math.Round((StartNode.Z - EndNode.Z) / Math.Sin(RAD(MySupport.Angle)), 6)
                            MySupport.Lfree = value
                            If Math.Round(Math.Abs(RAD(MySupport.Angle)), 4) <> 1 Then
                                EndNode.X = StartNode.X + value * Math.Cos(RAD(MySupport.Angle)) * Math.Cos(RAD(RotationFromX))
                                EndNode.Y = StartNode.Y + value * Math.Cos(RAD(MySupport.Angle)) * Math.Sin(RAD(RotationFromX))

                            End If
                        End If
                    End If
                Case StageParameterConnectionTYPE.wale3D
                    Dim s3 = MOD_Wales3D.WaleSegment.ReturnFromTag(P.WaleSegments, Me.ConnectEndItemTag)
                    If Not s3 Is Nothing Then
                        Me.EndNode.Z = s3.Z
                        Dim n3 = s3.GetNodeAlongAxis(Me.LOff2, P, True)
                        If Not n3 Is Nothing Then
                            Me.EndNode = n3.Clone(False)
                        End If
                    End If
                Case StageParameterConnectionTYPE.strut3D
                    Dim S3 = MOD_Struts3D.Strut3DD.ReturnFromTag(P.Struts3D, Me.ConnectEndItemTag)
                    If Not S3 Is Nothing Then
                        Dim n3 = S3.GetNodeAlongAxis(Me.LOff2, P, True)
                        If Not n3 Is Nothing Then
                            Me.EndNode = n3.Clone(False)
                        End If
                    End If
                ' Unconnected ends of tiebacks and piles use the pile's localROT for plan
                ' direction and the pile's angle for slope. The length is Lfree + Lfix, and Z
                ' drops by length times sin.
                Case StageParameterConnectionTYPE.None
                    Select Case Me.Type
                        Case SupportElement.Type_Tieback


                            Me.EndNode.X = Me.StartNode.X + Math.Cos(RAD(Me.MyPile.localROT)) * (Me.Lfree + Me.Lfix) * Math.Cos(RAD(Me.MyPile.MyPile.Angle))
                            Me.EndNode.Y = Me.StartNode.Y + Math.Sin(RAD(Me.MyPile.localROT)) * (Me.Lfree + Me.Lfix) * Math.Cos(RAD(Me.MyPile.MyPile.Angle))
                            Me.EndNode.Z = Me.StartNode.Z - (Me.Lfree + Me.Lfix) * Math.Sin(RAD(Me.MyPile.MyPile.Angle))
                        Case SupportElement.Type_Pile
                            Me.EndNode.X = Me.StartNode.X + Math.Cos(RAD(Me.MyPile.localROT)) * (Me.Lfree + Me.Lfix) * Math.Cos(RAD(Me.MyPile.MyPile.Angle))
                            Me.EndNode.Y = Me.StartNode.Y + Math.Sin(RAD(Me.MyPile.localROT)) * (Me.Lfree + Me.Lfix) * Math.Cos(RAD(Me.MyPile.MyPile.Angle))
                            Me.EndNode.Z = Me.StartNode.Z - (Me.Lfree + Me.Lfix) * Math.Sin(RAD(Me.MyPile.MyPile.Angle))
                    End Select
            End Select

        End Sub

        ''' <summary>
        ''' Returns the positions in SP of elements whose start tag matches, ignoring case, in list
        ''' order. Elements of every type are included, and TotalPressureFromTiedownPrestress keeps
        ''' only tiebacks.
        ''' </summary>
        Public Shared Function ListOfAttachedTiedownElements(ByRef SP As List(Of SupportElement), ByRef SUPPORT_TAG As String) As List(Of Integer)
            Dim NH As New List(Of Integer)
            Dim i As Integer = -1
            For Each S0 In SP
                i += 1
                If S0.ConnectStartItemTag.ToUpper() = SUPPORT_TAG.ToUpper Then
                    NH.Add(i)
                End If
            Next
            Return NH
        End Function
        ''' <summary>
        ''' Sums pressure at elevation z from the listed prestressed tiebacks at stage MyN. Elements
        ''' outside the head to end span add nothing. From the head down to the bottom of the free
        ''' length Z1 the full Prestress/(S*LSUPPORT) applies, and below Z1 it ramps over Lfix. Head
        ''' 0, Z1 -4, Lfix 6 and full 20 give 20 at z=-2 and 10 at z=-7.
        ''' </summary>
        Public Shared Function TotalPressureFromTiedownPrestress(ByRef MyN As Integer, ByRef LSUPPORT As Double, ByRef SP As List(Of SupportElement),
                                             ByRef ILIST As List(Of Integer), ByRef z As Double) As Double
            If ILIST Is Nothing Then Return 0
            If ILIST.Count = 0 Then Return 0
            If SP.Count = 0 Then Return 0
            Dim ST As SupportElement
            Dim Z1 As Double
            Dim PP As Double
            For i = 0 To ILIST.Count - 1
                ST = SP(ILIST(i))
                If ST.Type = SupportElement.Type_Tieback Then
                    ' MyN is not clamped here, so it must be a valid index in each listed
                    ' element's StageInput.
                    If ST.StageInput(MyN).IsPrestressed Then
                        If z > ST.z1 Then Continue For
                        If z <= ST.z2 Then Continue For
                        Z1 = ST.z1 - ST.Lfree * Math.Sin(RAD(ST.Angle))
                        If z >= Z1 Then
                            PP += ST.StageInput(MyN).Prestress / (ST.S * LSUPPORT)
                        Else
                            If ST.Lfix > 0 Then
                                PP += (Z1 - z) / ST.Lfix * ST.StageInput(MyN).Prestress / (ST.S * LSUPPORT)
                            End If

                        End If
                    End If

                End If
            Next
            Return PP


        End Function

        ''' <summary>
        ''' START FROM DS.SUPPORTELEMENT AND FIND THOSE CONNECTED TO SUPPORT OR SUPPORTELEMENT
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub CheckCoordinatesConnectedElements(ByRef TAG_SELEM_CHANGED As String, ByRef DS As DesignSection, Optional InitP2 As MOD_RC_Slab.Node3D = Nothing)
            ' Rechecks every element whose start or end is a slab-type connection to the changed
            ' tag, comparing exactly. Each dependent is rechecked once and its own dependents are
            ' not followed, so chains deeper than one level need further calls.
            For Each S0 In DS.SupportElements
                Dim IsSupportConnected As Boolean
                IsSupportConnected = False
                If S0.ConnectionTypeStart = StageParameterConnectionTYPE.slab Then
                    If S0.ConnectStartItemTag = TAG_SELEM_CHANGED Then
                        IsSupportConnected = True
                    End If
                End If
                If S0.ConnectionTypeEnd = StageParameterConnectionTYPE.slab Then
                    If S0.ConnectEndItemTag = TAG_SELEM_CHANGED Then
                        IsSupportConnected = True
                    End If
                End If
                If IsSupportConnected Then
                    S0.CheckCoordinates(DS, InitP2)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Appends one stage and copies the previous last stage into it. On Error Resume Next skips
        ''' failures in MySupport, the pile or the copy; with no stages the copy from index -1 fails
        ''' and is skipped.
        ''' </summary>
        Public Sub AddStage()
            'AGGIUNGO UN'ULTERIORE STADIO NEI PARAMETRI PER TIREBACKS E RAKERS
            On Error Resume Next
            Dim nST2 As Integer = Me.StageInput.Count

            Me.StageInput.Add(New SupportElementStageParameters)

            Me.MySupport.AddStage(nST2)
            Me.MyPile.MyPile.AddStage(nST2)
            'AVENDO AGGIUNTO UNO STADIO SOLAMENTE COPIO L'ULTIMO.
            Me.CopyStage(nST2 - 1, nST2)
        End Sub
        ''' <summary>
        ''' Grows the stages up to index nSTmax, and each new stage is a copy of the last one that
        ''' existed before the call. Three stages and nSTmax=5 add 3, 4 and 5 from stage 2. When
        ''' nSTmax is below the current count nothing is added.
        ''' </summary>
        Public Sub AddStage(ByRef nSTmax As Integer)
            'AGGIUNGO UN'ULTERIORE STADIO NEI PARAMETRI PER TIREBACKS E RAKERS
            On Error Resume Next
            Dim nST2 As Integer = Me.StageInput.Count - 1
            Dim nST3 As Integer = nST2 + 1
            For nTIE = nST3 To nSTmax
                Me.StageInput.Add(New SupportElementStageParameters)

                Me.MySupport.AddStage(nTIE)
                Me.MyPile.MyPile.AddStage(nTIE)
                Me.CopyStage(nST2, nTIE)
            Next


        End Sub

        ''' <summary>
        ''' The StageInput copy is unguarded and throws on a bad index. The MySupport and pile
        ''' copies swallow their exceptions.
        ''' </summary>
        Public Sub CopyStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            Me.StageInput(MyN1).CopyTo(Me.StageInput(MyN2))
            Try
                Me.MySupport.CopyStage(MyN1, MyN2)
            Catch ex As Exception

            End Try
            Try
                Me.MyPile.MyPile.CopyStage(MyN1, MyN2)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' A copy of stage MyN is inserted at MyN, so the old MyN and its copy sit side by side.
        ''' MySupport and the pile grow by one and shift up by copying from the top down. With
        ''' stages 0-3 and MyN=1 the copies are 3→4, 2→3 and 1→2, leaving 1 and 2 equal.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            'INSERISCE UNA NUOVA FASE
            Dim A As New SupportElementStageParameters
            Me.StageInput(MyN).CopyTo(A)
            Me.StageInput.Insert(MyN, A)
            Dim nSTG As Integer = Me.StageInput.Count - 1

            If Not Me.MySupport Is Nothing Then
                Me.MySupport.AddStage(nSTG)
            End If
            If Not Me.MyPile Is Nothing Then
                If Not Me.MyPile.MyPile Is Nothing Then
                    Me.MyPile.MyPile.AddStage(nSTG)
                End If
            End If

            For resi = nSTG To MyN + 1 Step -1
                If Not Me.MySupport Is Nothing Then
                    Me.MySupport.CopyStage(resi - 1, resi)
                End If
                If Not Me.MyPile Is Nothing Then
                    Me.MyPile.MyPile.CopyStage(resi - 1, resi)
                End If
            Next

        End Sub

        ''' <summary>
        ''' StageInput never drops below one entry. The MySupport and pile deletions are still
        ''' attempted, inside Try blocks, even when StageInput was not shortened.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer, ByRef nST As Integer)
            If Me.StageInput.Count > 1 Then Me.StageInput.RemoveAt(MyN)

            Try
                Me.MySupport.DeleteStage(MyN, nST)
            Catch ex As Exception

            End Try
            Try
                Me.MyPile.MyPile.DeleteStage(MyN, nST)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Multiplies the length fields by U.L and, when DoRound is set, rounds them to U.rL
        ''' decimals; U.L=1000 turns Lfree 2.5 into 2500. Angle and RotationFromX are left
        ''' unchanged. MySupport is converted over the current stage count.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean, ConvertTemp As Boolean, ByVal ConvertToC As Boolean)
            Call StartNode.ModifyUnits(U.L, DoRound)
            Call EndNode.ModifyUnits(U.L, DoRound)
            Me.Lfix *= U.L
            Me.Lfree *= U.L
            Me.S *= U.L
            Me.LOff1 *= U.L
            Me.LOff2 *= U.L
            If DoRound Then
                Me.Lfree = Math.Round(Me.Lfree, U.rL)
                Me.Lfix = Math.Round(Me.Lfix, U.rL)
                Me.S = Math.Round(Me.S, U.rL)
                Me.LOff1 = Math.Round(Me.LOff1, U.rL)
                Me.LOff2 = Math.Round(Me.LOff2, U.rL)
            End If
            ModifyUnits_Supports(Me.MySupport, U, DoRound, Me.StageInput.Count - 1, ConvertTemp, ConvertToC)
            Me.MyPile.MyPile.ModifyUnits(U, DoRound, Nothing)
        End Sub

        ''' <summary>
        ''' Resizes result arrays for nST stages, optionally keeping existing values, and zeroes the
        ''' stored maximum stress checks. MyRes is sized with the helical plate count from
        ''' GetNplates.
        ''' </summary>
        Public Sub ResetResults(ByRef nST As Integer, ByRef OptPreserve As Boolean, ByRef P3 As Project3D_Deep)
            Call REDIM_Support_Results(nST, Me.MySupport, OptPreserve, P3.Slabs, P3.GeneralInfo)
            Me.MySupport.StressCheckMax = 0
            Me.MySupport.StressCheckMaxSTR = 0
            Me.MySupport.StressCheckMaxGEO = 0

            Me.MyRes.Redim_ResultsNstages(nST, OptPreserve, Me.GetNplates)
        End Sub
        ''' <summary>
        ''' Returns -1 when there is no pile or the pile is not helical. Otherwise the count comes
        ''' from Project3D.HelicalAnchors at the pile's index.
        ''' </summary>
        Public Function GetNplates() As Integer
            If Me.MyPile Is Nothing Then Return -1
            If Me.MyPile.MyPile.IsHelical = False Then Return -1
            Return Project3D.HelicalAnchors(Me.MyPile.MyPile.MyPile.Index).NumberOfHelixPlatesZeroBased


        End Function
        ''' <summary>
        ''' Stacks each element's envelope table vertically and skips elements without stress
        ''' points. maxRows starts at -1 and adds each table's row count: tables of 3 and 4 rows
        ''' give 6, a 7-row array, filled at rows 0-2 and 3-6. The width is the widest table, and an
        ''' empty list gives an array with no rows.
        ''' </summary>
        Public Shared Function GenerateEnvelopeResultsForListOfElements(ByRef SL As List(Of SupportElement), ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef MyI As ProjectInformation, OptGenUltimate As Boolean, ByRef DS As DesignSection) As String(,)
            Dim MaxParams As Integer
            Dim maxRows As Integer = -1
            Dim nS = SL.Count - 1
            Dim ListofArrays As New List(Of String(,))

            For Each SE In SL
                If Not SE.MyRes.StressPoints Is Nothing Then
                    Dim Mys As String(,)
                    Mys = SE.MyRes.GenerateEnvelopeCustomTable(iST1, iST2, MyI, OptGenUltimate, DS, SE.MyPile.MyPile.Name & ", ")
                    ListofArrays.Add(Mys)
                    MaxParams = Math.Max(MaxParams, Mys.GetUpperBound(1))
                    maxRows += Mys.GetUpperBound(0) + 1


                End If

            Next
            Dim NewArray(maxRows, MaxParams) As String

            Dim nCurrentPos As Integer = -1
            For Each Arr In ListofArrays
                nCurrentPos += 1
                CopyArrayStringToOtherAtPosition(Arr, NewArray, nCurrentPos)
                nCurrentPos += Arr.GetUpperBound(0)
            Next
            Return NewArray

        End Function
        ''' <summary>
        ''' iCOL is used as the row offset in S2: row r of s1 goes to row iCOL+r with the same
        ''' column. S2 must be large enough to hold the whole of s1 at that offset.
        ''' </summary>
        Public Shared Sub CopyArrayStringToOtherAtPosition(ByRef s1 As String(,), ByRef S2 As String(,), ByRef iCOL As Integer)
            Dim nCurrentROW As Integer
            For iROW = 0 To s1.GetUpperBound(0)
                nCurrentROW = iCOL + iROW
                For jCOL = 0 To s1.GetUpperBound(1)
                    S2(nCurrentROW, jCOL) = s1(iROW, jCOL)
                Next
            Next

        End Sub
        ''' <summary>
        ''' Returns three nodes: the head, the end of the free length and the end of the fixed
        ''' length. The horizontal part is split by RotationFromX and Z drops by sin of Angle. With
        ''' cos 0.8, sin 0.6, Lfree 10, Lfix 5 and no rotation, the points are 8 and 12 further in X
        ''' and 6 and 9 lower.
        ''' </summary>
        Public Function GetDrawNodesTieback() As List(Of NODE)
            Dim NH As New List(Of NODE)
            NH.Add(Me.StartNode.Clone(False))
            NH.Add(New NODE(False))
            NH.Add(New NODE(False))
            Dim Ang = RAD(Me.Angle)
            Dim ang2 = RAD(Me.RotationFromX)
            If NH(1) Is Nothing Then NH(1) = New NODE(False)
            If NH(2) Is Nothing Then NH(2) = New NODE(False)
            NH(1).X = NH(0).X + Math.Cos(Ang) * Me.Lfree * Math.Cos(ang2)
            NH(1).Y = NH(0).Y + Math.Cos(Ang) * Me.Lfree * Math.Sin(ang2)
            NH(1).Z = NH(0).Z - Math.Sin(Ang) * Me.Lfree

            NH(2).X = NH(0).X + Math.Cos(Ang) * (Me.Lfix + Me.Lfree) * Math.Cos(ang2)
            NH(2).Y = NH(0).Y + Math.Cos(Ang) * (Me.Lfix + Me.Lfree) * Math.Sin(ang2)
            NH(2).Z = NH(0).Z - Math.Sin(Ang) * (Me.Lfix + Me.Lfree)
            Return NH
        End Function
        ''' <summary>
        ''' Piles keep their detection path on the pile and other types keep it on MySupport. Each
        ''' path is created on first request, so this never returns Nothing.
        ''' </summary>
        Public Function MyDetect() As DetectionPath
            If Me.Type = SupportElement.Type_Pile Then
                If Me.MyPile.MyPile.MyPile.DetectPathPlan Is Nothing Then Me.MyPile.MyPile.MyPile.DetectPathPlan = New DetectionPath
                Return Me.MyPile.MyPile.MyPile.DetectPathPlan
            Else
                If Me.MySupport.DetectPath Is Nothing Then Me.MySupport.DetectPath = New DetectionPath
                Return Me.MySupport.DetectPath
            End If
        End Function
        ''' <summary>
        ''' Returns the steel area and modulus through the ByRef arguments. The area is scaled by
        ''' ConvDX squared. The modulus is divided by ConvDX squared in unit system 1 or when
        ''' diameters are in mm, and multiplied by ConvE otherwise.
        ''' </summary>
        Public Sub GetTiebackEAFEM3D(ByRef A As Double, ByRef E As Double)
            A = Project3D.Tiebacks(Me.SectionIndex).Afree * Project3D.GeneralInfo.ConvDX ^ 2
            Dim RM = Project3D.Tiebacks(Me.SectionIndex).RebarMatIndex
            If Project3D.GeneralInfo.UnitSystem = 1 Or (Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM) Then
                E = Project3D.RebarSteel(RM).E / (Project3D.GeneralInfo.ConvDX ^ 2)
            Else
                E = Project3D.RebarSteel(RM).E * Project3D.GeneralInfo.ConvE
            End If
        End Sub
        Public Sub GetTiebackEAgroutFEM3D(ByRef A As Double, ByRef E As Double, ByRef I As Double)
            Dim T = Project3D.Tiebacks(Me.SectionIndex)
            Dim OPTC As Double = T.Efree / Project3D.Concrete(T.ConcMatIndex).E
            A = (Math.PI * T.Dfix ^ 2 / 4 - T.Afree + OPTC * T.Afree) * Project3D.GeneralInfo.ConvDX ^ 2
            If Project3D.GeneralInfo.UnitSystem = 1 Or (Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM) Then
                E = Project3D.Concrete(T.ConcMatIndex).E / (Project3D.GeneralInfo.ConvDX ^ 2)
            Else
                E = Project3D.Concrete(T.ConcMatIndex).E * Project3D.GeneralInfo.ConvE
            End If
            I = Math.PI * (T.Dfix * Project3D.GeneralInfo.ConvDX) ^ 4 / 64
        End Sub
        ''' <summary>
        ''' First element whose Tag equals ValTag, compared case-sensitively, or Nothing when none
        ''' does.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of SupportElement), ByRef ValTag As String) As SupportElement
            For Each SE In ST3
                If SE.Tag = ValTag Then Return SE
            Next
            Return Nothing

        End Function

        ''' <summary>
        ''' Same match as ReturnFromTag but returns the position, or -1 when no element matches.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of SupportElement), ByRef ValTag As String) As Integer
            Dim i As Integer = -1
            For Each SE In ST3
                i += 1
                If SE.Tag = ValTag Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Scales stage MyN's axial force, shears and moments in MySupport by StandardFactor. Piles
        ''' also scale the element's FEM results and MyRes. Exceptions from FEM scaling are
        ''' swallowed, but the MySupport arrays are indexed without a guard, so MyN must be in
        ''' range.
        ''' </summary>
        Public Sub AmplifyMomentShearAxialResults(ByVal MyN As Integer, ByVal StandardFactor As Double)
            Select Case Me.Type
                Case SupportElement.Type_Pile
                    If Not Me.MySupport Is Nothing Then
                        Me.MySupport.Fx(MyN) *= StandardFactor
                        Me.MySupport.VL(MyN) *= StandardFactor
                        Me.MySupport.VR(MyN) *= StandardFactor
                        Me.MySupport.ML(MyN) *= StandardFactor
                        Me.MySupport.MR(MyN) *= StandardFactor
                        Me.MySupport.M(MyN) *= StandardFactor
                        If Not Me.MySupport.FEMres Is Nothing Then
                            Try
                                Me.MySupport.FEMres(MyN).MultMomentsShears(StandardFactor)
                            Catch ex As Exception

                            End Try
                        End If
                        If Not Me.FEMres Is Nothing Then
                            Try
                                Me.FEMres(MyN).MultMomentsShears(StandardFactor)
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    If Not Me.MyRes Is Nothing Then
                        Me.MyRes.AmplifyResults(MyN, StandardFactor)

                    End If

                Case Else
                    If Not Me.MySupport Is Nothing Then
                        Me.MySupport.Fx(MyN) *= StandardFactor
                        Me.MySupport.VL(MyN) *= StandardFactor
                        Me.MySupport.VR(MyN) *= StandardFactor
                        Me.MySupport.ML(MyN) *= StandardFactor
                        Me.MySupport.MR(MyN) *= StandardFactor
                        Me.MySupport.M(MyN) *= StandardFactor
                        If Not Me.MySupport.FEMres Is Nothing Then
                            Try
                                Me.MySupport.FEMres(MyN).MultMomentsShears(StandardFactor)
                            Catch ex As Exception

                            End Try
                        End If
                    End If

            End Select


        End Sub
        ''' <summary>
        ''' A slab connection whose tag no longer resolves to an element is switched to None. The
        ''' tag string itself is left as it was.
        ''' </summary>
        Public Sub CheckConnections2D(ByRef DS As DesignSection)
            Select Case Me.ConnectionTypeStart
                Case StageParameterConnectionTYPE.slab
                    If ReturnFromTag(DS.SupportElements, Me.ConnectStartItemTag) Is Nothing Then
                        Me.ConnectionTypeStart = StageParameterConnectionTYPE.None
                    End If
            End Select
            Select Case Me.ConnectionTypeEnd
                Case StageParameterConnectionTYPE.slab
                    If ReturnFromTag(DS.SupportElements, Me.ConnectEndItemTag) Is Nothing Then
                        Me.ConnectionTypeEnd = StageParameterConnectionTYPE.None
                    End If
            End Select
        End Sub
    End Class
    ''' <summary>
    ''' Stage settings for one element at one stage index; lists of these are kept parallel to
    ''' MySupport's stage arrays.
    ''' </summary>
    Public Class SupportElementStageParameters
        Public IsActive As Boolean
        Public IsPrestressed As Boolean
        Public Prestress As Double

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Booleans are written through CStr as "True"/"False", which CBool in ReadFromXML reads
        ''' back.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)

            x.WriteStartElement("SupportElementStageParameters")
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("IsActive", CStr(IsActive))
            x.WriteElementString("IsPrestressed", CStr(IsPrestressed))
            x.WriteElementString("Prestress", CStr(Prestress))

            x.WriteEndElement()
        End Sub


        Public Sub ReadFromXML(ByRef x1 As System.Xml.XmlNodeList)

            For Each w1 As System.Xml.XmlNode In x1
                Select Case w1.LocalName
                    Case "IsActive" : IsActive = CBool(w1.InnerText)
                    Case "IsPrestressed" : IsPrestressed = CBool(w1.InnerText)
                    Case "Prestress" : Prestress = CDbl(w1.InnerText)


                End Select
            Next


        End Sub

        ''' <summary>
        ''' Fills an existing instance, unlike SupportElement.CopyTo, which allocates the target.
        ''' </summary>
        Public Sub CopyTo(ByRef S As SupportElementStageParameters)
            S.IsPrestressed = IsPrestressed
            S.IsActive = IsActive
            S.Prestress = Prestress

        End Sub

    End Class


    ''' <summary>
    ''' One connection from an element to a 3D item, given by item type and tag. TYPE picks the
    ''' stiffness values returned by ReturnKxKyKz and ReturnRotationKxKyKz.
    ''' </summary>
    Public Class ElementConnector

        Public PositionAlongElement As Double
        Public ConnectedItemType As Integer
        Public ConnectionItemTag As String
        ''' <summary>
        ''' Returns Nothing for a Nothing list, otherwise a new list of Clone results in the same
        ''' order.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of ElementConnector)) As List(Of ElementConnector)
            If L Is Nothing Then Return Nothing
            Dim NewLIST As New List(Of ElementConnector)
            For Each S In L
                NewLIST.Add(S.Clone)
            Next
            Return NewLIST
        End Function
        Public Function Clone() As ElementConnector
            Dim S1 As New ElementConnector

            S1.PositionAlongElement = PositionAlongElement
            S1.ConnectedItemType = ConnectedItemType
            S1.ConnectionItemTag = ConnectionItemTag
            S1.TYPE = TYPE


            Return S1
        End Function
        ''' <summary>
        ''' Writes a wrapper named GENNAME with the count as its ID. SupportElement passes
        ''' "MyConnections", the name its ReadFromXML matches before handing the children to
        ''' ReadXMLList.
        ''' </summary>
        Public Shared Sub WriteListXML(ByRef x As System.Xml.XmlWriter, ByRef SP As List(Of ElementConnector), Optional ByVal GENNAME As String = "ElementConnector")
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", CStr(SP.Count))
            Dim ID As Integer = -1
            For Each S0 In SP
                ID += 1
                S0.WriteToXML(x, CStr(ID))
            Next

            x.WriteEndElement()
        End Sub
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("ElementConnector")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("PositionAlongElement", CStr(PositionAlongElement))
            w.WriteElementString("ConnectedItemType", CStr(ConnectedItemType))
            w.WriteElementString("ConnectionItemTag", ConnectionItemTag)
            w.WriteElementString("TYPE", CStr(TYPE))
            w.WriteEndElement()

        End Sub
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each w1 As System.Xml.XmlNode In wn
                Select Case w1.LocalName
                    Case "PositionAlongElement"
                        PositionAlongElement = CDbl(w1.InnerText)
                    Case "ConnectedItemType"
                        ConnectedItemType = CInt(w1.InnerText)
                    Case "ConnectionItemTag"
                        ConnectionItemTag = w1.InnerText
                    Case "TYPE"
                        TYPE = CInt(w1.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Appends ElementConnector children to L without clearing it, and creates L first when it
        ''' is Nothing; the ByRef lets the caller see the new list.
        ''' </summary>
        Public Shared Sub ReadXMLList(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of ElementConnector))
            If L Is Nothing Then L = New List(Of ElementConnector)
            For Each w1 As System.Xml.XmlNode In wn
                Select Case w1.LocalName
                    Case "ElementConnector"
                        Dim S1 As New ElementConnector
                        S1.ReadXML(w1.ChildNodes)
                        L.Add(S1)

                End Select
            Next

        End Sub
        ''' <summary>
        ''' TYPE 0 and 1 return 900000 on all three axes. TYPE 2 and any other value return the node
        ''' as NODE(False) constructs it.
        ''' </summary>
        Public Function ReturnKxKyKz() As NODE
            Dim NH As New NODE(False)
            Select Case TYPE
                Case Is = 0, 1
                    NH.X = 900000
                    NH.Y = 900000
                    NH.Z = 900000

                Case Is = 2
            End Select
            Return NH
        End Function
        ''' <summary>
        ''' TYPE 0 returns 0.5 on each axis and TYPE 1 returns 900000. Other values return the node
        ''' as constructed.
        ''' </summary>
        Public Function ReturnRotationKxKyKz() As NODE
            Dim NH As New NODE(False)
            Select Case TYPE
                Case 0
                    NH.X = 0.5
                    NH.Y = 0.5
                    NH.Z = 0.5
                Case 1
                    NH.X = 900000
                    NH.Y = 900000
                    NH.Z = 900000

                Case Is = 2
            End Select
            Return NH
        End Function
        ''' <summary>
        ''' Item types -1 and 0, and any type without a case, give "Not defined". A 3D strut or slab
        ''' whose tag does not resolve keeps only its prefix, such as "3D strut: ".
        ''' </summary>
        Public Function ReturnName(ByRef P3 As Project3D_Deep) As String
            Dim S1 As String = "Not defined"
            Select Case ConnectedItemType
                Case -1, 0
                    Return "Not defined"
                Case StageParameterConnectionTYPE.strut3D
                    S1 = "3D strut: "
                    Dim S3 = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, ConnectionItemTag)
                    If S3 Is Nothing Then

                    Else
                        S1 &= S3.Name
                    End If
                Case StageParameterConnectionTYPE.Slab3D
                    S1 = "3D slab: "
                    Dim S3 = MOD_Slabs3D.Slab3D.ReturnFromTag(P3.Slabs3D, ConnectionItemTag)
                    If S3 Is Nothing Then

                    Else
                        S1 &= S3.Name
                    End If
            End Select
            Return S1
        End Function
        ''' <summary>
        ''' RESTITUISCE ME=TAGMATCH
        ''' </summary>
        ''' <remarks></remarks>
        Public Function IsConnectedToItem(ByRef TAG_TO_MATCH As String, Optional ByRef TYPE_TO_MATCH As Integer = -1) As Boolean
            ' A negative TYPE_TO_MATCH, the default, compares only the tag. Otherwise both the tag
            ' and the item type must match.
            If TYPE_TO_MATCH < 0 Then
                If TAG_TO_MATCH = ConnectionItemTag Then
                    Return True
                End If
            Else
                If TAG_TO_MATCH = ConnectionItemTag And TYPE_TO_MATCH = ConnectedItemType Then
                    Return True
                End If
            End If
            Return False

        End Function

        ''' <summary>
        ''' RESTITUISCE L'INDICE DELLA LISTA CORRISPONDENTE AL TAG
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function IsConnectedToIndex(ByRef L As List(Of ElementConnector), ByRef TAG_TO_MATCH As String, Optional ByRef TYPE_TO_MATCH As Integer = -1) As Integer
            ' Returns the first matching position, or -1 for a Nothing list or no match.
            If L Is Nothing Then Return -1
            For i = 0 To L.Count - 1
                If L(i).IsConnectedToItem(TAG_TO_MATCH, TYPE_TO_MATCH) Then Return i
            Next
            Return -1

        End Function
        ''' <summary>
        ''' Defaults to 0, which selects the first case in both stiffness functions; it is persisted
        ''' as its own XML element.
        ''' </summary>
        Public TYPE As Integer = 0

    End Class
End Module
