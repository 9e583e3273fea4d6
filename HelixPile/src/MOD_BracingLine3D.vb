' Keeps a bracing line as a local profile (PT, with X along the line and Z as elevation) plus a
' plan-placed copy (PTdraw) and a reference start node (PTref), and maps spans of the line to
' design-section supports through WaleLoadingPatternClass. SetFromTwoNodes builds PT first and
' then derives PTdraw from it by shifting to the start node and rotating toward the end node, so
' PT must be set before PTdraw is drawn. Distance lookups (GetElevationAtL, GetXAtL) feed
' FindRealNodeCoordinates, SplitBracingLine and load integration. Both classes persist through a
' line-based text form, where MyVER gates one pattern field, and through XML.
Imports System.Xml

Module MOD_BracingLine3D
    Class BracingLine3D
        Public Name As String
        Public Tag As String
        ''' <summary>
        ''' Local profile points; SetFromTwoNodes places them at X = 0 and X = plan length with Y =
        ''' 0, so every lookup measures along X and Z only.
        ''' </summary>
        Public PT As List(Of NODE) = New List(Of NODE)
        Public Property LoadingPatterns As List(Of WaleLoadingPatternClass) =
                                                        New List(Of WaleLoadingPatternClass)
        Public POS As Integer = 1
        ''' <summary>
        ''' PT points moved into plan position; FindRealNodeCoordinates and AngleFromX read the line
        ''' direction from its first and last points.
        ''' </summary>
        Public PTdraw As List(Of NODE) = New List(Of NODE)
        ''' <summary>
        ''' Plan start node of the line; it is the offset added back in FindRealNodeCoordinates when
        ''' L is a relative distance.
        ''' </summary>
        Public PTref As NODE = New NODE(False)

        ''' <summary>
        ''' B2 is ByRef so a Nothing target is created here. Loading patterns are copied into new
        ''' instances, so later edits to B2's patterns leave this line's patterns as they were.
        ''' </summary>
        Public Sub CopyTo(ByRef B2 As BracingLine3D,
                          Optional ByVal DoNotCopyNameAndTag As Boolean = False)
            If B2 Is Nothing Then B2 = New BracingLine3D
            If DoNotCopyNameAndTag = False Then
                B2.Name = Name
                B2.Tag = Tag
            End If
            B2.PT.Clear() : B2.PT = NODE.CloneList(PT)
            B2.POS = POS
            B2.PTdraw.Clear() : B2.PTdraw = NODE.CloneList(PTdraw)
            B2.LoadingPatterns.Clear()
            For i = 0 To LoadingPatterns.Count - 1
                Dim NS As New WaleLoadingPatternClass
                LoadingPatterns(i).CopyTo(NS)
                B2.LoadingPatterns.Add(NS)
            Next
            Copy_Node3D(PTref, B2.PTref)
        End Sub
        ''' <summary>
        ''' The counter is shared by the caller; for example nextItemN = 4 gives "BraceLine3_4" and
        ''' leaves the counter at 5, unless DoNotIncrease keeps it at 4.
        ''' </summary>
        Public Sub SetTag(ByRef nextItemN As Integer, Optional ByVal DoNotIncrease As Boolean = False)
            Tag = "BraceLine3_" & nextItemN
            If DoNotIncrease = False Then nextItemN += 1
        End Sub
        ''' <summary>
        ''' Uses plan length only (X and Y), so nodes at (0,0) and (3,4) give PT =
        ''' (0,0,ELEV),(5,0,ELEV). PT is rebuilt before SetPTdrawCoordinatesFromPoints because that
        ''' call transforms the current PT.
        ''' </summary>
        Public Sub SetFromTwoNodes(ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef ELEV As Double)
            Dim L As Double = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)
            PT.Clear()
            Dim Q1 As New NODE(False), Q2 As New NODE(False)
            Q1.X = 0 : Q1.Y = 0 : Q1.Z = ELEV
            Q2.X = L : Q2.Y = 0 : Q2.Z = ELEV
            PT.Add(Q1) : PT.Add(Q2)
            SetPTdrawCoordinatesFromPoints(NN1, NN2)
            Copy_Node3D(NN1, PTref)
        End Sub
        ''' <summary>
        ''' Replaces all patterns with at most one covering the whole plan length 0..L. A negative
        ''' SPindex leaves the list empty, so FindSupportTypeAtX and FindDSindexAtX then find
        ''' nothing at any x.
        ''' </summary>
        Public Sub SetWaleLoadingPatternFromOne(ByRef DSindex As Integer, ByRef SPindex As Integer,
                                                ByRef NN1 As NODE, ByRef NN2 As NODE,
                                                Optional ByVal ApplyToFullLength As Boolean = False)
            LoadingPatterns.Clear()
            If SPindex >= 0 Then
                Dim L As Double = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)
                Dim q As New WaleLoadingPatternClass
                q.L1 = 0 : q.L2 = L
                q.DSindex = DSindex
                q.SPindex = SPindex
                q.ApplyToFullLength = ApplyToFullLength
                LoadingPatterns.Add(q)
            End If
        End Sub
        ''' <summary>
        ''' Builds cumulative distances along the profile with AddLength, so a sloped segment counts
        ''' its true length: PT (0,0,10),(3,0,14) gives DIST = 0, 5. Distances are rounded to 7
        ''' decimals before the lookup. When IsRelativePos is False, L is treated as a local X and
        ''' shifted by PT(0).X first. PT needs at least one point because PT(0) is read. The -1 set
        ''' first is the result Find_Path_surfaceY_at_x writes into or leaves in place, and ValFound
        ''' carries its success flag.
        ''' </summary>
        Public Function GetElevationAtL(ByRef L As Double, ByVal IsRelativePos As Boolean,
                                        Optional ByRef ValFound As Boolean = False) As Double
            GetElevationAtL = -1
            Dim N = PT.Count - 1, DIST(N), Z(N) As Double, xOff As Double = 0
            If IsRelativePos = False Then xOff = PT(0).X
            Z(0) = PT(0).Z
            For i = 1 To N
                DIST(i) = DIST(i - 1) + AddLength(PT(i - 1), PT(i))
                DIST(i) = Math.Round(DIST(i), 7)
                Z(i) = PT(i).Z
            Next
            ValFound = Find_Path_surfaceY_at_x(DIST, Z, L - xOff, GetElevationAtL)
        End Function
        ''' <summary>
        ''' Maps a distance along the profile to local X using the same cumulative distances (not
        ''' rounded here): with PT (0,0,10),(3,0,14), L = 5 returns X = 3, since the slope makes X
        ''' advance less than L.
        ''' </summary>
        Public Function GetXAtL(ByRef L As Double) As Double
            GetXAtL = -1
            Dim N = PT.Count - 1, DIST(N), X(N) As Double
            X(0) = PT(0).X
            For i = 1 To N
                DIST(i) = DIST(i - 1) + AddLength(PT(i - 1), PT(i))
                X(i) = PT(i).X
            Next
            Find_Path_surfaceY_at_x(DIST, X, L, GetXAtL)
        End Function

        ''' <summary>
        ''' Y is left out because profile points lie in the local X-Z plane.
        ''' </summary>
        Public Function AddLength(ByRef P1 As NODE, ByRef P2 As NODE) As Double
            AddLength = Math.Sqrt((P1.X - P2.X) ^ 2 + (P1.Z - P2.Z) ^ 2)
        End Function

        ''' <summary>
        ''' Each PT point is shifted by NN1 and then rotated about NN1 by the NN1-to-NN2 angle, so
        ''' the local X axis follows the line in plan; Z is kept as is. PTref is refreshed to NN1 as
        ''' well.
        ''' </summary>
        Public Sub SetPTdrawCoordinatesFromPoints(ByRef NN1 As NODE, ByRef NN2 As NODE)
            PTdraw.Clear()
            Dim rotAng As Double = FindAnglefromX(NN1, NN2)
            For i = 0 To PT.Count - 1
                Dim v As NODE = PT(i).Clone(False)
                v.X += NN1.X : v.Y += NN1.Y
                Rotate_Coordinates(v.X, v.Y, NN1.X, NN1.Y, rotAng)
                PTdraw.Add(v)
            Next
            Copy_Node3D(NN1, PTref)
        End Sub

        ''' <summary>
        ''' Applies the same shift and rotation as SetPTdrawCoordinatesFromPoints to the single
        ''' point at distance L; Y starts at 0 because the profile has no Y offset.
        ''' </summary>
        Public Function FindRealNodeCoordinates(ByRef L As Double, ByRef NN1 As NODE, ByRef NN2 As NODE) As NODE
            Dim ReturnPT As New NODE(False)
            Dim rotAng As Double = FindAnglefromX(NN1, NN2)
            ReturnPT.X = GetXAtL(L)
            ReturnPT.Z = GetElevationAtL(L, True)

            ReturnPT.X += NN1.X
            ReturnPT.Y += NN1.Y
            Rotate_Coordinates(ReturnPT.X, ReturnPT.Y, NN1.X, NN1.Y, rotAng)
            Return ReturnPT
        End Function

        ''' <summary>
        ''' Takes the direction from PTdraw, so PTdraw must hold points. Relative: L is a distance
        ''' along the line, turned into local X by GetXAtL, rotated about the origin and offset by
        ''' PTref. Not relative: L is used directly as local X and the point is offset by PTdraw(0)
        ''' instead.
        ''' </summary>
        Public Function FindRealNodeCoordinates(ByRef L As Double,
                                                Optional ByVal IsRelative As Boolean = True) As NODE
            Dim ReturnPT As New NODE(False)
            Dim rotAng As Double
            With PTdraw
                rotAng = FindAnglefromX(.Item(0), .Item(.Count - 1))
            End With
            If IsRelative = False Then
                ReturnPT.X = L
            Else
                ReturnPT.X = GetXAtL(L)
            End If
            ReturnPT.Z = GetElevationAtL(L, IsRelative)
            Rotate_Coordinates(ReturnPT.X, ReturnPT.Y, 0, 0, rotAng)

            If ReturnPT.Z < 0 Then
                ReturnPT.Z = ReturnPT.Z
            End If

            If IsRelative = False Then
                ReturnPT.X += PTdraw(0).X
                ReturnPT.Y += PTdraw(0).Y
            Else
                ReturnPT.X += PTref.X
                ReturnPT.Y += PTref.Y
            End If
            Return ReturnPT
        End Function

        ''' <summary>
        ''' Text layout is Name, Tag and POS lines, then PT and PTdraw each as an upper-bound line
        ''' followed by X, Y, Z lines, then the pattern upper bound and the patterns. An upper bound
        ''' of -1 means an empty list. PTref is not part of the text form; only the XML carries it.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim s As String = Name & vbCrLf
            s &= Tag & vbCrLf
            s &= POS & vbCrLf
            s &= NodeListToString(PT, DIVS)
            s &= NodeListToString(PTdraw, DIVS)
            Dim nL As Integer = LoadingPatterns.Count - 1
            s &= nL & vbCrLf
            If nL >= 0 Then
                For i = 0 To nL
                    s &= LoadingPatterns(i).ToString(DIVS, MyVER)
                Next
            End If
            Return s
        End Function
        ''' <summary>
        ''' Reads fields in exactly the order ToString writes them, passing n along every call;
        ''' MyVER is handed to each pattern so it knows whether the ApplyToFullLength line is
        ''' present.
        ''' </summary>
        Public Sub FromString(ByRef OBJtxt As String, ByRef MyVER As Double,
                              ByRef DIVS As String, ByRef n As Integer)
            'NAME
            Name = GetTextToCharNew(OBJtxt, n, vbCrLf)
            Tag = GetTextToCharNew(OBJtxt, n, vbCrLf)
            POS = GetTextToCharNew(OBJtxt, n, vbCrLf)
            NodeListFromString(OBJtxt, n, PT, DIVS)
            NodeListFromString(OBJtxt, n, PTdraw, DIVS)
            Dim nL As Integer = GetTextToCharNew(OBJtxt, n, vbCrLf)
            LoadingPatterns.Clear()
            If nL >= 0 Then
                For i = 0 To nL
                    Dim q As New WaleLoadingPatternClass
                    q.FromString(OBJtxt, n, MyVER, DIVS)
                    LoadingPatterns.Add(q)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Writes Count - 1 first; two nodes give "1" followed by two "X DIVS Y DIVS Z" lines.
        ''' </summary>
        Public Function NodeListToString(ByRef P As List(Of NODE), ByRef DIVS As String) As String
            Dim n As Integer = P.Count - 1, s As String = n & vbCrLf
            If n >= 0 Then
                For i = 0 To n
                    s &= P(i).X & DIVS & P(i).Y & DIVS & P(i).Z & vbCrLf
                Next i
            End If
            Return s
        End Function

        ''' <summary>
        ''' Clears P before reading, so nodes already in the list are dropped even when the stored
        ''' bound is -1.
        ''' </summary>
        Public Sub NodeListFromString(ByRef OBJtxt As String, ByRef n As Integer,
                                      ByRef P As List(Of NODE), ByRef DIVS As String)
            Dim ln As Integer = GetTextToCharNew(OBJtxt, n, vbCrLf)
            P.Clear()
            If ln >= 0 Then
                For i = 0 To ln
                    Dim q As New NODE(False)
                    q.X = GetTextToCharNew(OBJtxt, n, DIVS)
                    q.Y = GetTextToCharNew(OBJtxt, n, DIVS)
                    q.Z = GetTextToCharNew(OBJtxt, n, vbCrLf)
                    P.Add(q)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Sums every pattern's share; each pattern clips startL..endL to its own span, so
        ''' overlapping patterns add together and no patterns give 0.
        ''' </summary>
        Public Function IntegrateLoad(ByRef DS() As DesignSection, ByRef MyN As Integer,
                                      ByVal startL As Double, ByVal endL As Double) As Double
            If LoadingPatterns.Count > 0 Then
                For i = 0 To LoadingPatterns.Count - 1
                    IntegrateLoad += LoadingPatterns(i).IntegrateLoad(DS, MyN, startL, endL)
                Next
            End If
        End Function

        ''' <summary>
        ''' Returns BaseAngle unchanged when PTdraw has fewer than two points to take a direction
        ''' from.
        ''' </summary>
        Public Function AngleFromX(Optional ByVal BaseAngle As Double = 0) As Double
            AngleFromX = BaseAngle
            If PTdraw.Count > 1 Then
                With PTdraw
                    Return FindAnglefromX(.Item(0), .Item(.Count - 1))
                End With
            End If
        End Function

        ''' <summary>
        ''' Returns two lines: index 0 is the part up to Ls and index 1 is the part beyond Ls,
        ''' re-based so that Ls becomes X = 0. The beyond part starts with a point at X = 0 carrying
        ''' the elevation at Ls.
        ''' </summary>
        Public Function SplitBracingLine(ByRef Ls As Double) As List(Of BracingLine3D)
            Dim ReturnList As New List(Of BracingLine3D)

            Dim firstLine As New BracingLine3D
            Dim q As New NODE(False)
            q.Z = GetElevationAtL(Ls, True)
            firstLine.PT.Add(q)
            For i = 0 To PT.Count - 1
                If PT(i).X > Ls Then
                    Copy_Node3D(PT(i), q)
                    q.X += -Ls
                    firstLine.PT.Add(q)
                End If
            Next
            ' Full-length patterns go to both parts unchanged. Others are kept beyond Ls only if
            ' they end after Ls, then shifted by -Ls with L1 floored at 0: span 2..8 split at 5
            ' becomes 0..3.
            For i = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(i).ApplyToFullLength = True Then
                    Dim mL As New WaleLoadingPatternClass
                    LoadingPatterns(i).CopyTo(mL)
                    firstLine.LoadingPatterns.Add(mL)
                Else
                    If LoadingPatterns(i).L2 > Ls Then
                        Dim mL As New WaleLoadingPatternClass
                        LoadingPatterns(i).CopyTo(mL)
                        mL.L2 += -Ls : mL.L1 += -Ls
                        mL.L1 = Math.Max(mL.L1, 0)
                        firstLine.LoadingPatterns.Add(mL)
                    End If
                End If
            Next i

            Dim secondLine As New BracingLine3D
            For i = 0 To PT.Count - 1
                If PT(i).X <= Ls Then
                    Copy_Node3D(PT(i), q)
                    secondLine.PT.Add(q)
                End If
            Next
            ' Closes the first part with a point at exactly Ls when its last kept point stops
            ' short of it, so both parts meet at the split.
            If secondLine.PT.Count > 0 Then
                If secondLine.PT(secondLine.PT.Count - 1).X < Ls Then
                    q = New NODE(False)
                    q.Z = GetElevationAtL(Ls, True)
                    q.X = Ls : secondLine.PT.Add(q)
                End If
            End If
            ' Patterns starting before Ls stay in the first part with L2 capped at Ls: span 2..8
            ' split at 5 becomes 2..5.
            For i = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(i).ApplyToFullLength = True Then
                    Dim mL As New WaleLoadingPatternClass
                    LoadingPatterns(i).CopyTo(mL)
                    secondLine.LoadingPatterns.Add(mL)
                Else
                    If LoadingPatterns(i).L1 < Ls Then
                        Dim mL As New WaleLoadingPatternClass
                        LoadingPatterns(i).CopyTo(mL)
                        mL.L2 = Math.Min(mL.L2, Ls)
                        secondLine.LoadingPatterns.Add(mL)
                    End If
                End If
            Next i

            ReturnList.Add(secondLine)
            ReturnList.Add(firstLine)

            Return ReturnList
        End Function

        ''' <summary>
        ''' Acts only when the support found at x has Type 0; otherwise every ByRef output keeps the
        ''' value it came in with. The angle is folded into 0..90 through |cos|: 120 gives |cos| =
        ''' 0.5 and then 60. Prestress comes from the first active, prestressed stage, and
        ''' IsPrestress is only ever set to True here.
        ''' </summary>
        Public Sub MatchTiebackSupportToDSatX(ByRef x As Double, ByRef DS() As DesignSection,
                                                ByRef Lfix As Double, ByRef Lfree As Double,
                                                ByRef TBindex As Integer, ByRef AngZ As Double,
                                                Optional ByRef Prestress As Double = 0,
                                                Optional ByRef IsPrestress As Boolean = False)
            If FindSupportTypeAtX(x, DS) = 0 Then
                Dim DSindex As Integer = -1, SPindex As Integer = -1
                DSindex = FindDSindexAtX(x, DS, SPindex)
                If DSindex >= 0 And SPindex >= 0 Then
                    Lfree = DS(DSindex).Supports(SPindex).Lfree
                    Lfix = DS(DSindex).Supports(SPindex).Lfix
                    TBindex = DS(DSindex).Supports(SPindex).Index
                    AngZ = DS(DSindex).Supports(SPindex).Angle
                    Dim CosTheta As Double = Math.Abs(Math.Cos(AngZ * Math.PI / 180))
                    AngZ = Math.Round(Math.Acos(CosTheta) * 180 / Math.PI, 2)
                    With DS(DSindex).Supports(SPindex)
                        For z = 0 To .IsActive.GetUpperBound(0)
                            If .IsActive(z) = True Then
                                If .IsPrestressed(z) = True Then
                                    IsPrestress = True
                                    Prestress = .Prestress(z)
                                    Exit For
                                End If
                            End If
                        Next z
                    End With
                End If
            End If
        End Sub
        ''' <summary>
        ''' Gives the support spacing S, or -1 when no section or support is matched; when the type
        ''' test fails, the function ends without Return and yields the default 0.
        ''' </summary>
        Public Function MatchTiebackSupportSpacingToDSatX(ByRef x As Double, ByRef DS() As DesignSection) As Double
            Dim s As Double = -1
            If FindSupportTypeAtX(x, DS) = 0 Then
                Dim DSindex As Integer = -1, SPindex As Integer = -1
                DSindex = FindDSindexAtX(x, DS, SPindex)
                If DSindex >= 0 And SPindex >= 0 Then s = DS(DSindex).Supports(SPindex).S
                Return s
            End If
        End Function


        ''' <summary>
        ''' The first pattern in list order whose span holds x decides, so at a shared end point the
        ''' earlier pattern wins. Returns -1 when none matches; ApplyToFullLength is not considered
        ''' here.
        ''' </summary>
        Public Function FindSupportTypeAtX(ByRef x As Double, ByRef DS() As DesignSection) As Integer
            FindSupportTypeAtX = -1
            For i = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(i).xIsWithin(x) = True Then
                    Return DS(LoadingPatterns(i).DSindex).Supports(LoadingPatterns(i).SPindex).Type
                End If
            Next i
        End Function
        Public Function FindDSindexAtX(ByRef x As Double, ByRef DS() As DesignSection, ByRef SPindex As Integer) As Integer
            FindDSindexAtX = -1
            SPindex = -1
            For i = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(i).xIsWithin(x) = True Then
                    SPindex = LoadingPatterns(i).SPindex
                    Return LoadingPatterns(i).DSindex
                End If
            Next i
        End Function

        ''' <summary>
        ''' Each child gets its 0-based list position as its ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String,
                                        ByRef ID As String, ByRef v As List(Of BracingLine3D))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim xcount As Integer = -1
            For Each item In v
                xcount += 1
                item.WriteToXML(wn, "BracingLine3D", xcount)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The list is cleared first; child elements with other names are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef v As List(Of BracingLine3D))
            If v Is Nothing Then v = New List(Of BracingLine3D)
            v.Clear()
            For Each JJ As XmlNode In wn
                Select Case JJ.LocalName
                    Case "BracingLine3D"
                        Dim mlist As New BracingLine3D
                        mlist.ReadXML(JJ.ChildNodes)
                        v.Add(mlist)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Tag", Tag)
            WriteNode3toXMLlist(wn, PT, "PT", "list")
            WriteNode3toXMLlist(wn, PTdraw, "PTdraw", "list")
            wn.WriteElementString("POS", POS)
            WaleLoadingPatternClass.WriteXMLlist(wn, "LoadingPatterns", LoadingPatterns)
            WriteNode3ToXML(wn, PTref, "PTref", "Node")
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements may come in any order, and an element that is absent leaves its field as it
        ''' was; POS is converted implicitly from the element text.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As XmlNodeList)
            For Each JJ As XmlNode In wn1
                Select Case JJ.LocalName
                    Case "Name" : Name = JJ.InnerText
                    Case "Tag" : Tag = JJ.InnerText
                    Case "PT" : ReadNode3toXMLlist(JJ.ChildNodes, PT)
                    Case "PTdraw" : ReadNode3toXMLlist(JJ.ChildNodes, PTdraw)
                    Case "POS" : POS = JJ.InnerText
                    Case "LoadingPatterns" : WaleLoadingPatternClass.ReadXMLlist(JJ.ChildNodes, LoadingPatterns)
                    Case "PTref" : ReadNodeFromXML(JJ, PTref)
                End Select
            Next JJ
        End Sub

        Public Shared Function ReturnFromTag(ByRef LL As List(Of BracingLine3D), ByRef TagToMatch As String) As BracingLine3D
            If LL Is Nothing Then Return Nothing
            For Each c As BracingLine3D In LL
                If c.Tag = TagToMatch Then Return c
            Next
            Return Nothing
        End Function
        Public Sub MovePointElevations(ByRef DZ As Double)
            MoveNodeZ(PTref, DZ)
            If PT.Count = 0 Then Return
            For i = 0 To PT.Count - 1
                MoveNodeZ(PT(i), DZ)
            Next
            For i = 0 To PTdraw.Count - 1
                MoveNodeZ(PTdraw(i), DZ)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One loaded span L1..L2 along the line, tied to support SPindex of design section DSindex;
    ''' ApplyToFullLength makes the load ignore the span limits.
    ''' </summary>
    Class WaleLoadingPatternClass
        Public DSindex As Integer
        Public SPindex As Integer
        Public L1 As Double
        Public L2 As Double
        Public ApplyToFullLength As Boolean

        Public Sub CopyTo(ByRef w As WaleLoadingPatternClass)
            If w Is Nothing Then w = New WaleLoadingPatternClass
            w.DSindex = DSindex
            w.SPindex = SPindex
            w.L1 = L1
            w.L2 = L2
            w.ApplyToFullLength = ApplyToFullLength
        End Sub

        ''' <summary>
        ''' ApplyToFullLength is written only when MyVER &gt;= 17.14, and FromString applies the
        ''' same test, so reader and writer must be given the same MyVER.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim s As String = DSindex & DIVS & SPindex & DIVS & L1 & DIVS & L2 & vbCrLf
            If MyVER >= 17.14 Then
                s &= ApplyToFullLength & vbCrLf
            End If
            Return s
        End Function

        Public Sub FromString(ByRef OBJtxt As String, ByRef n As Integer, ByRef MyVER As Double,
                              ByRef DIVS As String)
            DSindex = GetTextToCharNew(OBJtxt, n, DIVS)
            SPindex = GetTextToCharNew(OBJtxt, n, DIVS)
            L1 = GetTextToCharNew(OBJtxt, n, DIVS)
            L2 = GetTextToCharNew(OBJtxt, n, vbCrLf)
            ApplyToFullLength = False
            If MyVER >= 17.14 Then
                ApplyToFullLength = GetTextToCharNew(OBJtxt, n, vbCrLf)
            End If
        End Sub

        ''' <summary>
        ''' Orders the range, clips it to L1..L2 unless ApplyToFullLength, and returns 0 when the
        ''' overlap is empty or the section has no supports. SPindex is capped at the last support
        ''' and stored back into the field; MyN is capped at the last stage. The load per unit
        ''' length is |Fx * cos(Angle) / S|: Fx 100, Angle 60, S 2 over an overlap of 3 gives 75. An
        ''' inactive stage gives 0.
        ''' </summary>
        Public Function IntegrateLoad(ByRef DS() As DesignSection, ByRef MyN As Integer,
                                      ByVal startL As Double, ByVal endL As Double) As Double
            Dim s2 As Double, F As Double
            Dim s1 As Double = startL, se As Double = endL
            If se < s1 Then SwapValues(se, s1)
            If ApplyToFullLength = False Then
                se = Math.Min(se, L2)
                s1 = Math.Max(s1, L1)
            End If
            s2 = Math.Max(se - s1, 0)
            If s2 = 0 Then Return 0
            If DS(DSindex).Supports.Count = 0 Then Return 0
            SPindex = Math.Min(SPindex, DS(DSindex).Supports.Count - 1)
            Dim MyIndex As Integer = Math.Min(MyN, DS(DSindex).Supports(SPindex).IsActive.GetUpperBound(0))
            With DS(DSindex).Supports(SPindex)
                If .IsActive(MyIndex) = False Then Return 0
                F = .Fx(MyIndex)
                F *= Math.Cos(.Angle * Math.PI / 180)
                Return Math.Abs(F / .S) * s2
            End With
        End Function

        ''' <summary>
        ''' Both ends count as inside; any other x returns the default False.
        ''' </summary>
        Public Function xIsWithin(ByVal x As Double) As Boolean
            If x >= L1 And x <= L2 Then Return True
        End Function
        ''' <summary>
        ''' Writes an empty wrapper element when v is Nothing, so the reader still finds a
        ''' LoadingPatterns element.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String,
                                        ByRef v As List(Of WaleLoadingPatternClass))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            If v IsNot Nothing Then
                Dim xcount As Integer = -1
                For Each item In v
                    xcount += 1
                    item.WriteToXML(wn, "WaleLoadingPatternClass", xcount)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef v As List(Of WaleLoadingPatternClass))
            If v Is Nothing Then v = New List(Of WaleLoadingPatternClass)
            v.Clear()
            For Each JJ As XmlNode In wn
                Select Case JJ.LocalName
                    Case "WaleLoadingPatternClass"
                        Dim mlist As New WaleLoadingPatternClass
                        mlist.ReadXML(JJ.ChildNodes)
                        v.Add(mlist)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("DSindex", DSindex)
            wn.WriteElementString("SPindex", SPindex)
            wn.WriteElementString("L1", L1)
            wn.WriteElementString("L2", L2)
            wn.WriteElementString("ApplyToFullLength", ApplyToFullLength)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields whose elements are missing keep their current values; text is converted to the
        ''' field types implicitly.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each JJ As XmlNode In wn
                Select Case JJ.LocalName
                    Case "DSindex" : DSindex = JJ.InnerText
                    Case "SPindex" : SPindex = JJ.InnerText
                    Case "L1" : L1 = JJ.InnerText
                    Case "L2" : L2 = JJ.InnerText
                    Case "ApplyToFullLength" : ApplyToFullLength = JJ.InnerText
                End Select
            Next JJ
        End Sub
    End Class
End Module
