Imports System.Xml

Module MOD_PileFins

 Public Class PileFinConfiguration

  ''' <summary>
  ''' Shared by all configurations. It starts at -1 so the first tag ends in 0. It is saved and
  ''' restored with the list XML so that tags issued after a reload continue the sequence.
  ''' </summary>
  Public Shared CounterNextTag As Integer = -1

  Public NAME As String
  Public TAG As String
  Public NPLATES As Integer = 2

  Public PROFILE_TYPE As Integer = PROF_RECT
  Public Const PROF_RECT As Integer = 0
  Public Const PROF_USER As Integer = 1

  Public t, L, D As Double

  Public SECTION_TYPE As Integer = SECTION_PLATE
  Public Const SECTION_PLATE As Integer = 0
  Public Const SECTION_T As Integer = 1

  Public Bf As Double = 0.0#

  ''' <summary>
  ''' Used by PROF_USER. X is the position along the fin and Z the fin size, in fin units, ascending
  ''' in X.
  ''' </summary>
  Public PT As New List(Of Node3D)

  Public Shared Function GetNextTag() As String
   CounterNextTag = CounterNextTag + 1
   Return "FINCONGIG_" & CounterNextTag
  End Function
  ''' <summary>
  ''' Configurations read from XML are created without a tag, because TAG comes from the file.
  ''' </summary>
  Public Sub New(Optional ByVal SetTag As Boolean = False)
   If SetTag Then
    TAG = GetNextTag()
   End If
  End Sub
  Public Shared Function CloneList(ByRef L As List(Of PileFinConfiguration)) As List(Of PileFinConfiguration)
   Dim nL As New List(Of PileFinConfiguration)
   For Each MyC As PileFinConfiguration In L
    ' Tags are kept so that arrangements pointing at CONFIG_TAG still resolve. L must not be
    ' Nothing.
    nL.Add(MyC.Clone(True))
   Next
   Return nL
  End Function
  ''' <summary>
  ''' With CopyTAG False, TAG stays Nothing and the caller must assign one. PT goes through
  ''' Node3D.CloneList instead of sharing the same list reference.
  ''' </summary>
  Public Function Clone(Optional ByVal CopyTAG As Boolean = True) As PileFinConfiguration
   Dim nMyC As New PileFinConfiguration(False)
   nMyC.NAME = Me.NAME
   If CopyTAG Then
    nMyC.TAG = Me.TAG
   End If
   nMyC.NPLATES = Me.NPLATES
   nMyC.PROFILE_TYPE = Me.PROFILE_TYPE
   nMyC.t = Me.t
   nMyC.L = Me.L
   nMyC.D = Me.D
   nMyC.Bf = Me.Bf
   nMyC.SECTION_TYPE = Me.SECTION_TYPE
   nMyC.PT = Node3D.CloneList(Me.PT)
   Return nMyC
  End Function
  Public Shared Sub WriteListXML(ByRef w As XmlWriter, ByRef L As List(Of PileFinConfiguration), ByRef ID As String, Optional ByVal GENNAME As String = "PileFinConfigurationList")
   ' The second argument is the namespace URI, so the ID becomes the element namespace too.
   ' Readers match on LocalName, which ignores it.
   w.WriteStartElement(GENNAME, ID)
   w.WriteAttributeString("ID", ID)

   ' Numbers are written through implicit string conversion, so reading back assumes the same
   ' number format.
   w.WriteElementString("CounterNextTag", CounterNextTag)

   Dim CC As Integer = -1
   If Not L Is Nothing Then
    For Each mL As PileFinConfiguration In L
     CC += 1
     mL.WriteToXML(w, CC, "PileFinConfiguration")
    Next
   End If
   w.WriteEndElement()
  End Sub
  ''' <summary>
  ''' L is always replaced, so empty input gives an empty list rather than Nothing. A stored
  ''' CounterNextTag overrides the running counter.
  ''' </summary>
  Public Shared Sub ReadListXML(ByRef wn As XmlNodeList, ByRef L As List(Of PileFinConfiguration))
   L = New List(Of PileFinConfiguration)
   For Each nodeL As XmlNode In wn
    Select Case nodeL.LocalName
     Case "CounterNextTag"
      ' Non-numeric text here throws on the implicit conversion.
      CounterNextTag = nodeL.InnerText
     Case "PileFinConfiguration"
      Dim mL As New PileFinConfiguration()
      mL.ReadXML(nodeL.ChildNodes)
      L.Add(mL)
    End Select
   Next
  End Sub
  Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "PileFinConfiguration")
   w.WriteStartElement(GENNAME, ID)
   w.WriteAttributeString("ID", ID)

   w.WriteElementString("NAME", NAME)
   w.WriteElementString("TAG", TAG)
   w.WriteElementString("NPLATES", NPLATES)

   w.WriteElementString("PROFILE_TYPE", PROFILE_TYPE)
   w.WriteElementString("t", t)
   w.WriteElementString("L", L)
   w.WriteElementString("D", D)
   w.WriteElementString("Bf", Bf)

   w.WriteElementString("SECTION_TYPE", SECTION_TYPE)

   ' When PT is Nothing no element is written, and a reader keeps its default empty list.
   If PT Is Nothing = False Then
    Node3D.WriteListToXML(w, PT, "PT", "Node3D")
   End If

   w.WriteEndElement()
  End Sub
  Public Sub ReadXML(ByRef wn As XmlNodeList)
   For Each nodeL As XmlNode In wn
    Select Case nodeL.LocalName

     Case "NAME" : NAME = nodeL.InnerText
     Case "TAG" : TAG = nodeL.InnerText
     Case "NPLATES" : NPLATES = nodeL.InnerText

     Case "PROFILE_TYPE" : PROFILE_TYPE = nodeL.InnerText
     Case "t" : t = nodeL.InnerText
     Case "L" : L = nodeL.InnerText
     Case "D" : D = nodeL.InnerText
     Case "Bf" : Bf = nodeL.InnerText

     Case "SECTION_TYPE" : SECTION_TYPE = nodeL.InnerText

     ' Points are appended to the existing list.
     Case "PT" : Node3D.ReadXMLlist(nodeL.ChildNodes, PT)

    End Select
   Next
  End Sub
  ''' <summary>
  ''' Returns the index in list L of the configuration whose TAG matches the parameter TAG_TO_MATCH
  ''' </summary>
  ''' <param name="L"></param>
  ''' <param name="TAG_TO_MATCH"></param>
  ''' <returns></returns>
  Public Shared Function ReturnIndexFromTag(ByRef L As List(Of PileFinConfiguration), ByRef TAG_TO_MATCH As String) As Integer
   If L Is Nothing Then Return -1
   If L.Count = 0 Then Return -1
   For f As Integer = 0 To L.Count - 1
    ' The first matching tag wins if tags are duplicated.
    If L(f).TAG = TAG_TO_MATCH Then Return f
   Next
   Return -1
  End Function
  ''' <summary>
  ''' Returns the perimeter of the pile + fins EXACT
  ''' </summary>
  ''' <param name="dP"></param>
  ''' <param name="dFIN"></param>
  ''' <returns></returns>
  Public Function ReturnPerimeterFull(ByRef dP As Double, ByRef dFIN As Double, ByRef MyI As ProjectInformation) As Double
   ' Exact outline: the pile circle plus both faces of every plate. Example: dP = 0.3, dFIN = 0.1,
   ' four plates gives 0.942 + 0.8 = 1.742. Negative NPLATES counts as zero, and an unknown
   ' SECTION_TYPE adds nothing. A T section also adds 2·Bf − t per plate, the flange outline minus
   ' the part covered by the web, clamped at zero.
   Return ReturnPerimeterFullNH(Math.PI * dP, dFIN, MyI)
  End Function
  ''' <summary>
  ''' Returns the perimeter of the pile + fins EXACT NON HEL/INT PILES
  ''' </summary>
  ''' <param name="PER"></param>
  ''' <param name="dFIN"></param>
  ''' <param name="MyI"></param>
  ''' <returns></returns>
  Public Function ReturnPerimeterFullNH(ByRef PER As Double, ByRef dFIN As Double, ByRef MyI As ProjectInformation) As Double
   ' Takes a perimeter already computed instead of a diameter. Only the flange term is scaled by
   ' ConvDX, so PER and dFIN must already be in the result units.
   Dim myF As Double = PER
   Select Case Me.SECTION_TYPE
    Case PileFinConfiguration.SECTION_PLATE
     myF += Math.Max(Me.NPLATES, 0) * dFIN * 2.0#
    Case PileFinConfiguration.SECTION_T
     myF += Math.Max(Me.NPLATES, 0) * (dFIN * 2.0# + Math.Max((Me.Bf * 2.0# - Me.t) * MyI.ConvDX, 0.0#))
   End Select
   Return myF
  End Function
  ''' <summary>
  ''' Returns the perimeter of the fins EXACT but considering the polygon all around NON HEL INT PILES
  ''' </summary>
  ''' <param name="PER"></param>
  ''' <param name="dFIN"></param>
  ''' <param name="MyI"></param>
  ''' <returns></returns>
  Public Function ReturnPerimeterArroundFinsNH(ByRef PER As Double, ByRef dFIN As Double, ByRef MyI As ProjectInformation) As Double
   ' Fewer than two plates cannot form a polygon, so the perimeter is returned unchanged.
   If Me.NPLATES < 2 Then Return PER
   Select Case Me.NPLATES
    Case 2
     Select Case Me.SECTION_TYPE
      Case PileFinConfiguration.SECTION_PLATE
       ' With two plates the wrapping outline is taken equal to the exact one.
       Return PER + dFIN * Me.NPLATES * 2
      Case PileFinConfiguration.SECTION_T
       Return PER + (dFIN * 2.0# + Math.Max((Me.Bf * 2.0# - Me.t) * MyI.ConvDX, 0.0#)) * Me.NPLATES
     End Select
    Case Else
     Select Case Me.SECTION_TYPE
      Case PileFinConfiguration.SECTION_PLATE
       ' For three or more plates the wrapping polygon joins adjacent fin tips at radius L1 = dp/2
       ' + dFIN, with 2π/N between tips, so each side is 2·L1·sin(π/N). Example: dp = 0.3, dFIN =
       ' 0.1, N = 4 gives L1 = 0.25, side 0.354, total 1.414. The pile surface itself is not
       ' added.
       Dim myAngle As Double = Math.PI / Me.NPLATES
       ' PER is a perimeter, so dividing by π recovers the diameter used for the tip radius.
       Dim mydp As Double = PER / Math.PI

       Dim L1 As Double = (0.5 * mydp + dFIN)
       Dim l2 As Double = L1 * Math.Sin(myAngle)
       Dim l3 As Double = l2 * 2.0# * Me.NPLATES

       Return l3
      Case PileFinConfiguration.SECTION_T

       Dim myAngle As Double = Math.PI / Me.NPLATES
       Dim LB As Double = Me.Bf * MyI.ConvDX
       Dim mydp As Double = PER / Math.PI

       ' R is the distance from the pile axis to a flange edge, with half the flange width across
       ' and dp/2 + dFIN out.
       Dim R As Double = System.Math.Sqrt((0.5 * Me.Bf * MyI.ConvDX) ^ 2 + (0.5 * mydp + dFIN) ^ 2)
       ' ALFA is the angle the half flange subtends at the pile axis, seen from the fin centre
       ' line.
       Dim ALFA As Double = Math.Atan(0.5 * Me.Bf * MyI.ConvDX / (0.5 * mydp + dFIN))
       Dim BETA As Double = 2 * myAngle - 2 * ALFA
       Dim LI As Double = R * Math.Sin(BETA / 2) * 2

       Return (LB + LI) * NPLATES

     End Select

   End Select
  End Function
  ''' <summary>
  ''' Returns the perimeter of the fins EXACT but considering the polygon all around
  ''' </summary>
  ''' <param name="dp"></param>
  ''' <param name="dFIN"></param>
  ''' <returns></returns>
  Public Function ReturnPerimeterArroundFins(ByRef dp As Double, ByRef dFIN As Double, ByRef MyI As ProjectInformation) As Double

   ' Same as the NH version but takes a diameter.
   If Me.NPLATES < 2 Then Return Math.PI * dp
   Select Case Me.NPLATES
    Case 2
     Dim myPER As Double = dp * Math.PI
     Select Case Me.SECTION_TYPE
      Case PileFinConfiguration.SECTION_PLATE
       Return myPER + dFIN * Me.NPLATES * 2
      Case PileFinConfiguration.SECTION_T
       Return myPER + (dFIN * 2.0# + Math.Max((Me.Bf * 2.0# - Me.t) * MyI.ConvDX, 0.0#)) * Me.NPLATES
     End Select

    Case Else
     Select Case Me.SECTION_TYPE
      Case PileFinConfiguration.SECTION_PLATE
       Dim myAngle As Double = Math.PI / Me.NPLATES
       Dim L1 As Double = (0.5 * dp + dFIN)
       Dim l2 As Double = L1 * Math.Sin(myAngle)
       Return l2 * 2.0# * Me.NPLATES
      Case PileFinConfiguration.SECTION_T

       Dim myAngle As Double = Math.PI / Me.NPLATES
       Dim LB As Double = Me.Bf * MyI.ConvDX
       Dim R As Double = System.Math.Sqrt((0.5 * LB) ^ 2 + (0.5 * dp + dFIN) ^ 2)
       Dim ALFA As Double = Math.Atan(0.5 * LB / (0.5 * dp + dFIN))
       Dim BETA As Double = 2 * myAngle - 2 * ALFA
       Dim LI As Double = R * Math.Sin(BETA / 2) * 2

       Return (LB + LI) * NPLATES

     End Select

   End Select
  End Function
  ''' <summary>
  ''' Returns the dimension D that is necessary to create a triangulation that takes into account the parameter Depth
  ''' </summary>
  ''' <param name="MyDepth"></param>
  ''' <param name="convLD"></param>
  ''' <param name="DepthToFins"></param>
  ''' <param name="ConvertToLengthUnits"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ReturnFinAtDepth(ByRef MyDepth As Double, ByRef convLD As Double, ByRef DepthToFins As Double, ByVal ConvertToLengthUnits As Boolean) As Double
   ' Zero is returned outside [DepthToFins, DepthToFins + length]. GetLength(1/convLD) gives the
   ' length in length units, so convLD converts length units to fin units.
   If MyDepth < DepthToFins Then Return 0.0#

   Dim ml, mConvD As Double
   ml = Me.GetLength(1.0# / convLD) ' The length of this profile in LENGTH units
   If MyDepth > (DepthToFins + ml) Then Return 0.0# ' Deapth is outside this profile.
   ' Returns the length at depth
   mConvD = 1.0#
   If ConvertToLengthUnits Then mConvD = 1.0# / convLD
   Select Case Me.PROFILE_TYPE
    Case PileFinConfiguration.PROF_RECT
     Return Me.D * mConvD
    Case PileFinConfiguration.PROF_USER
     ' The offset into the fin is converted back to fin units to compare with PT X. Example: depth
     ' 2.5, start 2, convLD 100 gives mXC = 50.
     Dim mXC As Double = (MyDepth - DepthToFins) * convLD
     ' PT must be ascending in X. Beyond the last point, or with fewer than two points, the result
     ' is zero.
     For f As Integer = 1 To Me.PT.Count - 1
      If mXC <= Me.PT(f).X Then
       Return Mod_Math.Find_VALinBetweenX(mXC, Me.PT(f - 1).X, Me.PT(f - 1).Z, Me.PT(f).X, Me.PT(f).Z) * mConvD
      End If
     Next
     Return 0.0#
   End Select

  End Function
  ''' <summary>
  ''' Returns the length of the fin - in units of length
  ''' </summary>
  ''' <param name="convDX"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetLength(ByRef convDX As Double) As Double
   ' A user profile's length is the X of its last point. An empty PT or an unknown PROFILE_TYPE
   ' gives 0.
   Select Case Me.PROFILE_TYPE
    Case PileFinConfiguration.PROF_RECT
     Return Me.L * convDX
    Case PileFinConfiguration.PROF_USER
     If Me.PT Is Nothing Then Return 0.0#
     If Me.PT.Count = 0 Then Return 0.0#
     Return Me.PT(Me.PT.Count - 1).X * convDX
   End Select
  End Function
  ''' <summary>
  ''' Returns a list of nodes in Length units, length of FIN should be in calculation units and in the global reference system (pile reference system)
  ''' </summary>
  ''' <param name="PileNodes">List of nodes of the pile</param>
  ''' <param name="PileX">X coordinate of the insertion point of the fin</param>
  ''' <param name="PileZ">Z coordinate of the insertion point of the fin</param>
  ''' <param name="ANGLE_PILE_VRAD">Angle of the pile for which the fins will be added to with respect to the vertical axis in RAD</param>
  ''' <param name="FIN_ROTATION_RAD">Rotationm of the start fin with respect to X axis - This rotates the whole group of fins with respect to Z local</param>
  ''' <param name="LSTART">The start length of the fin - If FromBottom is true, the Lstart is from the bottom upwards [REF SYS]</param>
  ''' <param name="MyI">Project information</param>
  ''' <param name="LOCAL_PILE_ROT_RAD"></param>
  ''' <returns></returns>
  Public Function GenerateDrawNodesPileNH(ByRef PileNodes As List(Of Node3D), ByRef PileX As Double, ByRef PileZ As Double, ByRef ANGLE_PILE_VRAD As Double, FIN_ROTATION_RAD As Double, ByRef LSTART As Double, ByRef MyI As ProjectInformation, Optional ByVal LOCAL_PILE_ROT_RAD As Double = 0.0#) As List(Of Node3D)
   ' Pipeline order matters. First the outline is built in fin coordinates, then X is scaled by
   ' the cosine of the total rotation (60° halves the width), then it is rotated about the origin
   ' for the pile inclination, and only then moved to the insertion point. Rotating after the
   ' translation would pivot about the wrong point.
   Dim N As List(Of Node3D) = Me.GenerateDrawNodePositionsNHfull(PileNodes, MyI, LSTART, LOCAL_PILE_ROT_RAD)
   ' Nothing comes back when a user profile has fewer than two points.
   If N Is Nothing Then Return N
   ' The nodes coordinate are in length units

   ' ROTATION BASE ON THE fin ROTATION ANGLE
   If FIN_ROTATION_RAD + LOCAL_PILE_ROT_RAD <> 0 Then
    For Each nn In N
     nn.X *= Math.Cos(FIN_ROTATION_RAD + LOCAL_PILE_ROT_RAD)
    Next
   End If

   ' TRANSFORMATION TO MAKE IT A LOCAL X AXIS PERPENDICULAR TO THE SURFACE OF THE PILE ! - CONSIDER THE LOCAL ROT FOR THE PILE
   If Math.Round(ANGLE_PILE_VRAD, 4) <> Math.Round(Math.PI / 2, 4) Then
    ' The nodes of the HN rotate on the pile around the point defined by L1
    Dim myCC As Double = ANGLE_PILE_VRAD - Math.PI / 2
    Dim RING As Double = Math.Cos(LOCAL_PILE_ROT_RAD)
    Dim YY As Double = 0.0#
    Dim ZZ As Double = 0.0#
    Mod_Math.Rotate_CoordinatesMult(N, YY, ZZ, myCC)
   End If

   'TRANSLATE THE NODES TO THE DESIRED L1 POS
   For Each nn As Node3D In N
    ' The drawing Y axis receives the pile Z coordinate.
    nn.X += PileX
    nn.Y += PileZ
   Next

   Return N

  End Function

  ''' <summary>
  ''' Builds the fin outline in drawing coordinates, with X across the fin and Y along the pile.
  ''' PileNodes X is the distance along the pile and Y a width, half of which is later added to X.
  ''' Returns Nothing for a user profile with fewer than two points.
  ''' </summary>
  Public Function GenerateDrawNodePositionsNHfull(ByRef PileNodes As List(Of Node3D), ByRef MyI As ProjectInformation, ByRef LSTART As Double, Optional ByVal LOCAL_PILE_ROT_RAD As Double = 0.0#) As List(Of Node3D)

   ' We knowt that the LSTART is measured starting from the pile's nodes in global LENGTH UNITS

   Dim N As New List(Of Node3D)
   Dim N1 As Node3D
   Dim LC As List(Of Double)

   Select Case PROFILE_TYPE

    Case PROF_RECT ' Draw a rectangle - Starting from 0 , left of pile and insert this litte segment on the pile's nodes
     N.Add(New Node3D With {.X = 0, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.D * MyI.ConvDX, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.D * MyI.ConvDX, .Y = Me.L * MyI.ConvDX})
     N.Add(New Node3D With {.X = 0, .Y = Me.L * MyI.ConvDX})

    Case PROF_USER ' Draw a rectangle - Starting from 0 , left of pile and insert this litte matchin X with the pile's nodes
     If Me.PT.Count <= 1 Then Return Nothing
     ' A zero-size point is added at each end whose size is not zero, so the outline closes on the
     ' pile surface.
     If Me.PT(0).Z > 0 Then
      N.Add(New Node3D With {.X = 0, .Y = Me.PT(0).X * MyI.ConvDX})
     End If
     ' Profile points store position along the fin in X and fin size in Z, so the axes are swapped
     ' here.
     For Each P0 In Me.PT ' Invert the coordinate X and Z will become depth and distance
      N1 = New Node3D With {.X = P0.Z * MyI.ConvDX, .Y = P0.X * MyI.ConvDX}
      N.Add(N1)
     Next
     Dim v As Integer = Me.PT.Count - 1
     If Me.PT(v).Z > 0 Then N.Add(New Node3D With {.X = 0, .Y = Me.PT(v).X * MyI.ConvDX})

   End Select

   ' INSERT THE POINTS ON THE NODES OF THE PILE
   ' WE HAVE TO CREATE A DIFFERENT REFERENCE SYSTEM THAT MANAGES THE LEFT SIDE AS 0 AND THE RIGHT SIDE AS -R FROM 0
   LC = New List(Of Double)

   For Each nn In N
    ' LC mirrors the Y of every node and must stay index-aligned with N for the insertion below.
    nn.Y += LSTART
    LC.Add(nn.Y)
   Next

   ' Insert the coordinates on the nodes of the main pile 
   For i As Integer = 0 To PileNodes.Count - 2
    Dim ddS As Double = PileNodes(i).X
    ' A negative index means the pile node is not within the outline, and it is skipped.
    Dim IInsert As Integer = Mod_Math.Find_StartPointInX(LC, ddS)
    If IInsert < 0 Then Continue For
    ' Comparison is rounded to 4 decimals so that a pile node already lying on an outline point is
    ' not inserted twice.
    If Math.Round(ddS, 4) = Math.Round(LC(IInsert), 4) Then Continue For ' The points in the list are identical to the existing ones
    Dim ii1 As Integer = i + 1
    Dim ddE As Double = PileNodes(ii1).X
    ' A point is inserted only when the outline point found is not at the next pile node. This
    ' adds vertices where the pile width changes, and it needs IInsert + 1 to exist.
    If Math.Round(LC(IInsert), 4) <> Math.Round(ddE, 4) Then
     ' Inserts the nodes on the pile if within the actual section
     Dim m2 As New Node3D
     m2.Y = ddS
     m2.X = Mod_Math.Find_VALinBetweenX(ddS, LC(IInsert), N(IInsert).X, LC(IInsert + 1), N(IInsert + 1).X)
     ' LC and N are inserted at the same index so that later searches see the new point.
     LC.Insert(IInsert + 1, ddS)
     N.Insert(IInsert + 1, m2)
    End If
   Next

   ' Translate every point to the pile left side - This draws the outline on the left side of the pile
   For Each nn In N
    ' Y is negated so that positions along the pile are drawn downwards.
    nn.Y *= -1
   Next
   Dim DRAW_DYDR As Double
   For i As Integer = 0 To N.Count - 1
    ' Find at which X the point is projected
    DRAW_DYDR = Math.Abs(N(i).Y)
    For k As Integer = 0 To PileNodes.Count - 2
     ' A point on a shared pile node takes the first segment because of Exit For. Points beyond
     ' the pile nodes get no surface offset.
     If DRAW_DYDR >= Math.Abs(PileNodes(k).X) And DRAW_DYDR <= Math.Abs(PileNodes(k + 1).X) Then
      Dim DDZ As Double = Mod_Math.Find_VALinBetweenX(DRAW_DYDR, PileNodes(k).X, PileNodes(k).Y, PileNodes(k + 1).X, PileNodes(k + 1).Y)
      N(i).X += DDZ * 0.5
      Exit For
     End If
    Next
   Next

   GenerateDrawNodePositionsNHfull = N

  End Function
  ''' <summary>
  ''' Outer edge only, with no return to the pile surface. It is used as the base line for the
  ''' flange outline.
  ''' </summary>
  Public Function GenerateDrawNodePositionsNHEndPlate(ByRef PileNodes As List(Of Node3D), ByRef MyI As ProjectInformation, ByRef LSTART As Double, Optional ByVal LOCAL_PILE_ROT_RAD As Double = 0.0#) As List(Of Node3D)
   ' Only for T type

   ' We knowt that the LSTART is measured starting from the pile's nodes in global LENGTH UNITS

   Dim N As New List(Of Node3D)
   Dim N1 As Node3D
   Dim LC As List(Of Double)

   Select Case PROFILE_TYPE

    Case PROF_RECT ' Draw a rectangle - Starting from 0 , left of pile and insert this litte segment on the pile's nodes
     N.Add(New Node3D With {.X = Me.D * MyI.ConvDX, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.D * MyI.ConvDX, .Y = Me.L * MyI.ConvDX})

    Case PROF_USER ' Draw a rectangle - Starting from 0 , left of pile and insert this litte matchin X with the pile's nodes
     If Me.PT.Count <= 1 Then Return Nothing
     For Each P0 In Me.PT ' Invert the coordinate X and Z will become depth and distance
      N1 = New Node3D With {.X = P0.Z * MyI.ConvDX, .Y = P0.X * MyI.ConvDX}
      N.Add(N1)
     Next

   End Select

   ' INSERT THE POINTS ON THE NODES OF THE PILE
   ' WE HAVE TO CREATE A DIFFERENT REFERENCE SYSTEM THAT MANAGES THE LEFT SIDE AS 0 AND THE RIGHT SIDE AS -R FROM 0
   LC = New List(Of Double)

   For Each nn In N
    nn.Y += LSTART
    LC.Add(nn.Y)
   Next

   ' Insert the coordinates on the nodes of the main pile 
   For i As Integer = 0 To PileNodes.Count - 2
    Dim ddS As Double = PileNodes(i).X
    Dim IInsert As Integer = Mod_Math.Find_StartPointInX(LC, ddS)
    If IInsert < 0 Then Continue For
    If Math.Round(ddS, 4) = Math.Round(LC(IInsert), 4) Then Continue For ' The points in the list are identical to the existing ones
    Dim ii1 As Integer = i + 1
    Dim ddE As Double = PileNodes(ii1).X
    If Math.Round(LC(IInsert), 4) <> Math.Round(ddE, 4) Then
     ' Inserts the nodes on the pile if within the actual section
     Dim m2 As New Node3D
     m2.Y = ddS
     m2.X = Mod_Math.Find_VALinBetweenX(ddS, LC(IInsert), N(IInsert).X, LC(IInsert + 1), N(IInsert + 1).X)
     LC.Insert(IInsert + 1, ddS)
     N.Insert(IInsert + 1, m2)
    End If
   Next

   ' Translate every point to the pile left side - This draws the outline on the left side of the pile
   For Each nn In N
    nn.Y *= -1
   Next
   Dim DRAW_DYDR As Double
   For i As Integer = 0 To N.Count - 1
    ' Find at which X the point is projected
    DRAW_DYDR = Math.Abs(N(i).Y)
    For k As Integer = 0 To PileNodes.Count - 2
     If DRAW_DYDR >= Math.Abs(PileNodes(k).X) And DRAW_DYDR <= Math.Abs(PileNodes(k + 1).X) Then
      Dim DDZ As Double = Mod_Math.Find_VALinBetweenX(DRAW_DYDR, PileNodes(k).X, PileNodes(k).Y, PileNodes(k + 1).X, PileNodes(k + 1).Y)
      N(i).X += DDZ * 0.5
      Exit For
     End If
    Next
   Next

   GenerateDrawNodePositionsNHEndPlate = N

  End Function

  ''' <summary>
  ''' Flange outline for a T section. It starts from the outer fin edge only, then rotates, offsets
  ''' by half the flange width and translates.
  ''' </summary>
  Public Function GenerateDrawNodesPileTFlangeExact(ByRef PileNodes As List(Of Node3D), ByRef PileX As Double, ByRef PileZ As Double, ByRef ANGLE_PILE_VRAD As Double, FIN_ROTATION_RAD As Double, ByRef LSTART As Double, ByRef MyI As ProjectInformation, ByRef MyF As PileFinConfiguration, Optional ByVal LOCAL_PILE_ROT_RAD As Double = 0.0#) As List(Of Node3D)
   ' Returns the nodes of the profile expressed in length units

   Dim N As List(Of Node3D) = Me.GenerateDrawNodePositionsNHEndPlate(PileNodes, MyI, LSTART, LOCAL_PILE_ROT_RAD)
   If N Is Nothing Then Return N
   ' The nodes coordinate are in length units

   ' ROTATION BASE ON THE fin ROTATION ANGLE
   If FIN_ROTATION_RAD + LOCAL_PILE_ROT_RAD <> 0 Then
    For Each nn In N
     nn.X *= Math.Cos(FIN_ROTATION_RAD + LOCAL_PILE_ROT_RAD)
    Next
   End If

   ' TRANSFORMATION TO MAKE IT A LOCAL X AXIS PERPENDICULAR TO THE SURFACE OF THE PILE !
   If Math.Round(ANGLE_PILE_VRAD, 4) <> Math.Round(Math.PI / 2, 4) Then
    ' The nodes of the HN rotate on the pile around the point defined by L1
    Dim myCC As Double = ANGLE_PILE_VRAD - Math.PI / 2
    Dim RING As Double = Math.Cos(LOCAL_PILE_ROT_RAD)
    Dim YY As Double = 0.0#
    Dim ZZ As Double = 0.0#
    Mod_Math.Rotate_CoordinatesMult(N, YY, ZZ, myCC)
   End If

   ' PART FOR THE FLAGES -BUT FLAGES ARE CONNECTED TO EACH OTHER AND NO NODE IS SHARED
   Dim myRAD_A As Double = FIN_ROTATION_RAD - Math.PI / 2
   ' Creates the list of nodes
   Dim NF As New List(Of Node3D)
   ' When the fin rotation is 0 or π, checked to 3 decimals, the flange is drawn as a strip of
   ' thickness t behind the outer edge. Otherwise its half width Bf/2 is projected by
   ' cos(myRAD_A). Example: rotation π/2 shows the full half width, and π/3 shows 0.866 of it.
   If Math.Round(Math.Abs(Math.Cos(myRAD_A)), 3) = 0.0# Then ' FLAGE PERPENDICULAR TO THE PILE
    NF.AddRange(N)
    For i As Integer = N.Count - 1 To 0 Step -1
     NF.Add(New Node3D With {.X = N(i).X - Me.t * MyI.ConvDX * Math.Sin(myRAD_A), .Y = N(i).Y})
    Next
   Else ' FLAGE NOT PERPENDICULAR
    Dim FLGW As Double = Me.Bf / 2.0# * MyI.ConvDX
    For i As Integer = 0 To N.Count - 1
     ' The offset is perpendicular to the pile axis, so it uses the pile angle from vertical.
     NF.Add(New Node3D With {.X = N(i).X - FLGW * Math.Cos(myRAD_A) * Math.Sin(ANGLE_PILE_VRAD), .Y = N(i).Y + FLGW * Math.Cos(myRAD_A) * Math.Cos(ANGLE_PILE_VRAD)})
    Next
    ' The second pass runs backwards so that the two offset edges join into one closed outline
    ' instead of crossing.
    For i As Integer = N.Count - 1 To 0 Step -1
     NF.Add(New Node3D With {.X = N(i).X + FLGW * Math.Cos(myRAD_A) * Math.Sin(ANGLE_PILE_VRAD), .Y = N(i).Y - FLGW * Math.Cos(myRAD_A) * Math.Cos(ANGLE_PILE_VRAD)})
    Next
   End If

   For Each nn As Node3D In NF
    nn.X += PileX
    nn.Y += PileZ
   Next

   Return NF

  End Function
  ''' <summary>
  ''' The rectangle is centred on the fin line, spanning ±Bf/2. User points are used as they are,
  ''' with no closing points and no point-count check.
  ''' </summary>
  Public Function GenerateDrawNodePositionsNHfullFlange(ByRef PileNodes As List(Of Node3D), ByRef MyI As ProjectInformation, ByRef LSTART As Double, Optional ByVal LOCAL_PILE_ROT_RAD As Double = 0.0#) As List(Of Node3D)

   ' We know that the LSTART is measured starting from the pile's nodes in global LENGTH UNITS

   Dim N As New List(Of Node3D)
   Dim LC As List(Of Double)

   Select Case PROFILE_TYPE

    Case PROF_RECT ' Draw a rectangle - Starting from 0 , left of pile and insert this litte segment on the pile's nodes
     N.Add(New Node3D With {.X = -Me.Bf / 2 * MyI.ConvDX, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.Bf / 2 * MyI.ConvDX, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.Bf / 2 * MyI.ConvDX, .Y = Me.L * MyI.ConvDX})
     N.Add(New Node3D With {.X = -Me.Bf / 2 * MyI.ConvDX, .Y = Me.L * MyI.ConvDX})

    Case PROF_USER ' Draw a rectangle - Starting from 0 , left of pile and insert this litte matchin X with the pile's nodes
     For Each P0 In Me.PT ' Invert the coordinate X and Z will become depth and distance
      N.Add(New Node3D With {.X = P0.Z * MyI.ConvDX, .Y = P0.X * MyI.ConvDX})
     Next

   End Select

   ' INSERT THE POINTS ON THE NODES OF THE PILE
   ' WE HAVE TO CREATE A DIFFERENT REFERENCE SYSTEM THAT MANAGES THE LEFT SIDE AS 0 AND THE RIGHT SIDE AS -R FROM 0
   LC = New List(Of Double)
   For Each nn In N
    nn.Y += LSTART
    LC.Add(nn.Y)
   Next

   ' Insert the coordinates on the nodes of the main pile 
   For i As Integer = 0 To PileNodes.Count - 2
    Dim ddS As Double = PileNodes(i).X
    Dim IInsert As Integer = Mod_Math.Find_StartPointInX(LC, ddS)
    If IInsert < 0 Then Continue For
    If Math.Round(ddS, 4) = Math.Round(LC(IInsert), 4) Then Continue For ' The points in the list are identical to the existing ones
    Dim ii1 As Integer = i + 1
    Dim ddE As Double = PileNodes(ii1).X
    If Math.Round(LC(IInsert), 4) <> Math.Round(ddE, 4) Then
     ' Inserts the nodes on the pile if within the actual section
     Dim m2 As New Node3D
     m2.Y = ddS
     m2.X = Mod_Math.Find_VALinBetweenX(ddS, LC(IInsert), N(IInsert).X, LC(IInsert + 1), N(IInsert + 1).X)
     LC.Insert(IInsert + 1, ddS)
     N.Insert(IInsert + 1, m2)
    End If
   Next

   ' Translate every point to the pile left side - This draws the outline on the left side of the pile
   For Each nn In N
    nn.Y *= -1
   Next
   Dim DRAW_DYDR As Double
   For i As Integer = 0 To N.Count - 1
    ' Find at which X the point is projected
    DRAW_DYDR = Math.Abs(N(i).Y)
    For k As Integer = 0 To PileNodes.Count - 2
     If DRAW_DYDR >= Math.Abs(PileNodes(k).X) And DRAW_DYDR <= Math.Abs(PileNodes(k + 1).X) Then
      Dim DDZ As Double = Mod_Math.Find_VALinBetweenX(DRAW_DYDR, PileNodes(k).X, PileNodes(k).Y, PileNodes(k + 1).X, PileNodes(k + 1).Y)
      N(i).X += DDZ * 0.5
      Exit For
     End If
    Next
   Next

   GenerateDrawNodePositionsNHfullFlange = N

  End Function
  ''' <summary>
  ''' The outline from GenerateDrawNodePositionsHelical already has Y downwards and the surface
  ''' offset applied, so here it is only projected, rotated about the origin and translated.
  ''' </summary>
  Public Function GenerateDrawNodePositionsHelicalFull(ByRef LEXT As Double, ByRef Dext As Double, ByRef MyI As ProjectInformation, ByRef ANGLE_PILE_VRAD As Double, ByRef PILEZ As Double, ByRef PILEX As Double, ByRef LSTART As Double, ByRef DMAIN As Double, FIN_ROTATION_RAD As Double, Optional ByVal LOCAL_PILE_ROT_RAD As Double = 0.0#) As List(Of Node3D)
   Dim N As List(Of Node3D) = Me.GenerateDrawNodePositionsHelical(LEXT:=LEXT, Dext:=Dext, MyI:=MyI, LSTART:=LSTART, Dmain:=DMAIN)

   If N Is Nothing Then Return N

   ' QUI SONO IN COORDINATED DEFINITE DAL SISTEMA DI RIFERIMENTO  DEL FIN STESSO !!!
   ' DOVREI ORIENTARE LE PIASTRE IN MODO DA AVERE L'ASSE DELLE Y NELLA DIREZIONE DELLA PILE, IN MODO DA FARLE COINCIDERE COL NODO
   ' TRANSLATE on the PILE SURFACE DEFINED BY THE Dext e Le
   ' The nodes coordinate are in length units

   ' ROTATION BASE ON THE fin ROTATION ANGLE
   If FIN_ROTATION_RAD + LOCAL_PILE_ROT_RAD <> 0 Then
    For Each nn In N
     nn.X *= Math.Cos(FIN_ROTATION_RAD + LOCAL_PILE_ROT_RAD)
    Next
   End If

   ' TRANSFORMATION TO MAKE IT A LOCAL X AXIS PERPENDICULAR TO THE SURFACE OF THE PILE !
   If Math.Round(ANGLE_PILE_VRAD, 4) <> Math.Round(Math.PI / 2, 3) Then
    ' The nodes of the HN rotate on the pile around the point defined by L1
    Dim myCC As Double = ANGLE_PILE_VRAD - Math.PI / 2
    Dim YY As Double = 0.0#
    Dim ZZ As Double = 0.0#
    Mod_Math.Rotate_CoordinatesMult(N, YY, ZZ, myCC)
   End If

   'TRANSLATE THE NODES TO THE DESIRED L1 POS
   For Each nn As Node3D In N
    nn.X += PILEX
    nn.Y += PILEZ
   Next

   Return N

  End Function

  ''' <summary>
  ''' Unlike the NH versions, no pile nodes are inserted: Y is negative from the start and LSTART
  ''' moves it deeper.
  ''' </summary>
  Public Function GenerateDrawNodePositionsHelical(ByRef LEXT As Double, ByRef Dext As Double, ByRef MyI As ProjectInformation, ByRef LSTART As Double, ByRef Dmain As Double) As List(Of Node3D)
   ' Returns a list of nodes that are in length units
   Dim N As New List(Of Node3D)
   Select Case PROFILE_TYPE
    Case PROF_RECT ' Draw a rectangle - Starting from 0 , left of pile and insert this litte segment on the pile's nodes
     N.Add(New Node3D With {.X = 0, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.D * MyI.ConvDX, .Y = 0.0#})
     N.Add(New Node3D With {.X = Me.D * MyI.ConvDX, .Y = -Me.L * MyI.ConvDX})
     N.Add(New Node3D With {.X = 0, .Y = -Me.L * MyI.ConvDX})
    Case PROF_USER ' Draw a rectangle - Starting from 0 , left of pile and insert this litte matchin X with the pile's nodes
     If Me.PT.Count <= 1 Then Return Nothing
     If Me.PT(0).Z > 0 Then
      N.Add(New Node3D With {.X = 0, .Y = -Me.PT(0).X * MyI.ConvDX})
     End If
     For Each P0 In Me.PT  ' Invert the coordinate X and Z will become depth and distance
      N.Add(New Node3D With {.X = P0.Z * MyI.ConvDX, .Y = -P0.X * MyI.ConvDX})
     Next
     Dim v As Integer = Me.PT.Count - 1
     If Me.PT(v).Z > 0 Then N.Add(New Node3D With {.X = 0, .Y = -Me.PT(v).X * MyI.ConvDX})
   End Select
   ' Insert the depth of the section
   For Each nn In N
    nn.Y += -LSTART
   Next

   ' CREATE A LENGTH OF FIN CORRESPONDING TO THE DEPTH
   ' LEXT [LENGTH = Ln / 2] is the tip of the pile where to add the enlargement
   ' Ln/2 is the distance of this point from 0

   If LEXT <= 0 Or Dext = 0.0# Then
    ' PILE HAS NO ENLARGEMENT 
    ' Creates the FINS
    ' Traslates the nodes to the right by D/2 the etters span of the pile
    Dim l1 As Double = Dmain * 0.5 * MyI.ConvDX
    For Each nn As Node3D In N
     nn.X += l1
    Next
    Return N
   End If
   ' PILE HAS AN ENALRGEMENT AND LEXT SPECIFIES WHERE IT STARTS TO MEASURE THE ENLARGEMENT
   ' THE FIRST POINT SHOULD BE INSERTED AT LEXT
   Dim ll As Integer = N.Count - 1
   ' If LEXT is outside the depth span of the outline, it is returned without an extra vertex.
   If LEXT >= Math.Abs(N(ll).Y) Or LEXT < Math.Abs(N(0).Y) Then Return N ' nothing to insert since the Lext is behind outside the fin defined - no enargement is present
   For p As Integer = 1 To N.Count - 1
    ' A vertex is inserted at depth LEXT between the two neighbouring points, so the outline has a
    ' corner where the enlargement starts.
    If LEXT <= Math.Abs(N(p).Y) Then ' this is the point that we need to add
     Dim myXX As Double = Mod_Math.Find_VALinBetweenX(LEXT, Math.Abs(N(p - 1).Y), N(p - 1).X, Math.Abs(N(p).Y), N(p).X)
     Dim N1 As New Node3D With {.X = myXX, .Y = -LEXT}
     N.Insert(p, N1)
     Exit For
    End If
   Next

   GenerateDrawNodePositionsHelical = N

  End Function
  ''' <summary>
  ''' Returns the index of the pile fin configuration at a given length - takes into account the profile. -1 if no found
  ''' </summary>
  ''' <param name="LFINS"></param>
  ''' <param name="L"></param>
  ''' <param name="LPOS"></param>
  ''' <param name="MyI"></param>
  ''' <returns></returns>
  Public Shared Function ReturnFinConfigIndexAtLength(ByRef LFINS As List(Of Double), ByRef L As List(Of PileFinConfiguration), ByRef LPOS As Double, ByRef MyI As ProjectInformation) As Integer
   ' LFINS and L are parallel, so start i belongs to configuration i, and L needs at least as many
   ' entries. Both ends are inclusive, and where ranges overlap the first one wins.
   Dim mI As Integer = -1
   For Each LStart As Double In LFINS
    mI += 1
    Dim LEND As Double = LStart + L(mI).GetLength(MyI.ConvDX)
    If LPOS >= LStart And LPOS <= LEND Then
     Return mI
    End If
   Next
   Return -1
  End Function
  ''' <summary>
  ''' Returns the width considering just 2 plates - rotated of FinStartRotationDEG all around the pile
  ''' </summary>
  ''' <param name="FinStartRotationDEG"></param>
  ''' <param name="dfIN"></param>
  ''' <param name="dPILE"></param>
  ''' <param name="valx"></param>
  ''' <param name="valy"></param>
  ''' <remarks></remarks>
  Public Sub SetWidthXY(ByVal FinStartRotationDEG As Double, ByRef dfIN As Double, ByRef dPILE As Double, ByRef valx As Double, ByRef valy As Double)
   ' valx and valy are running maxima across calls. The caller sets their starting values.
   Dim bx, by, R As Double
   If Me.NPLATES = 2 Then
    ' With two opposite plates the full span is R = dPILE + 2·dfIN projected on each axis.
    ' Example: R = 0.5 at 30° gives 0.433 by 0.25.
    R = 2.0# * dfIN + dPILE
    bx = Math.Abs(R * Math.Cos(RAD(FinStartRotationDEG)))
    by = Math.Abs(R * Math.Sin(RAD(FinStartRotationDEG)))
    valx = Math.Max(valx, bx)
    valy = Math.Max(valy, by)
   Else
    Dim ANGLE_START As Double = RAD(FinStartRotationDEG)
    ' For other counts the tips lie at radius R/2, spaced 2π/N apart. Example: R = 0.5, N = 3,
    ' ANGLE_START = π/2 gives a box of 0.433 by 0.375.
    Dim deltaANG As Double = 2 * Math.PI / Me.NPLATES
    R = dPILE + 2.0# * dfIN
    Dim XMAX, XMIN, YMAX, YMIN As Double
    ' The box starts at the origin, so the pile centre is always inside it.
    XMAX = 0.0# : XMIN = 0.0# : YMAX = 0.0# : YMIN = 0.0#
    For i As Integer = 1 To Me.NPLATES
     Dim xv As Double = 0.5 * R * Math.Cos(ANGLE_START)
     Dim yv As Double = 0.5 * R * Math.Sin(ANGLE_START)
     XMIN = Math.Min(xv, XMIN)
     XMAX = Math.Max(xv, XMAX)
     YMIN = Math.Min(yv, YMIN)
     YMAX = Math.Max(yv, YMAX)
     ANGLE_START += deltaANG
    Next
    valx = Math.Max(valx, Math.Abs(XMAX - XMIN))
    valy = Math.Max(valy, Math.Abs(YMAX - YMIN))
   End If
  End Sub
  ''' <summary>
  ''' Converts t, D, L, Bf and every PT coordinate by convDX. Rounding to iRDX decimals happens only
  ''' after all values are scaled.
  ''' </summary>
  Public Sub ModifyUnits(ByRef convDX As Double, ByVal DoRound As Boolean, ByVal iRDX As Integer)
   ' Multiplies the dimension of the fin to new units (not lengths) by convDX
   Me.t *= convDX
   Me.Bf *= convDX
   Me.D *= convDX
   Me.L *= convDX
   For Each nn As Node3D In Me.PT
    nn.X *= convDX
    nn.Y *= convDX
    nn.Z *= convDX
   Next
   If DoRound Then
    Me.t = Math.Round(Me.t, iRDX)
    Me.Bf = Math.Round(Me.Bf, iRDX)
    Me.D = Math.Round(Me.D, iRDX)
    Me.L = Math.Round(Me.L, iRDX)
    For Each nn As Node3D In Me.PT
     nn.X = Math.Round(nn.X, iRDX)
     nn.Y = Math.Round(nn.Y, iRDX)
     nn.Z = Math.Round(nn.Z, iRDX)
    Next
   End If
  End Sub
  Public Function GenerateUserPTtable(ByRef MyI As ProjectInformation) As String(,)
   Dim nR As Integer = Me.PT.Count
   ' Row 0 holds the headers and rows 1..Count hold the points, with point numbers starting at 1.
   Dim myM(2, nR) As String
   Dim mC As Integer = 0
   myM(0, mC) = "Point"
   myM(1, mC) = "Fin size (" & MyI.UnitD & ")"
   myM(2, mC) = "Depth from start (" & MyI.UnitD & ")"
   For Each nn As Node3D In Me.PT
    mC += 1
    myM(0, mC) = mC
    myM(1, mC) = Math.Round(nn.Z, MyI.RoundDX)
    myM(2, mC) = Math.Round(nn.X, MyI.RoundDX)
   Next
   Return myM
  End Function

 End Class

 ''' <summary>
 ''' Places a configuration on a pile. The configuration is referenced by CONFIG_TAG, so tags must
 ''' stay stable across cloning and loading.
 ''' </summary>
 Public Class PileFinArrangement

  ''' <summary>
  ''' Fin distance from the start of the pile
  ''' </summary>
  ''' <remarks></remarks>
  Public LSTART As Double
  Public CONFIG_TAG As String
  ''' <summary>
  ''' Angle in degrees
  ''' </summary>
  ''' <remarks></remarks>
  Public THETA_DEG As Double
  ''' <summary>
  ''' TRUE if fin start is defined starting from the bottom upwards
  ''' </summary>
  ''' <remarks></remarks>
  Public FromBottom As Boolean = False
  Public Shared Function CloneList(ByRef L As List(Of PileFinArrangement)) As List(Of PileFinArrangement)
   Dim nL As New List(Of PileFinArrangement)
   For Each mL As PileFinArrangement In L
    nL.Add(mL.Clone)
   Next
   Return nL
  End Function
  Public Function Clone() As PileFinArrangement
   Dim nL As New PileFinArrangement
   nL.LSTART = Me.LSTART
   nL.CONFIG_TAG = Me.CONFIG_TAG
   nL.THETA_DEG = Me.THETA_DEG
   nL.FromBottom = Me.FromBottom
   Return nL
  End Function
  Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "PileFinArrangement")
   w.WriteStartElement(GENNAME, ID)
   w.WriteAttributeString("ID", ID)
   w.WriteElementString("LSTART", Me.LSTART)
   w.WriteElementString("CONFIG_TAG", Me.CONFIG_TAG)
   w.WriteElementString("THETA_DEG", Me.THETA_DEG)
   w.WriteElementString("FromBottom", Me.FromBottom)
   w.WriteEndElement()
  End Sub
  Public Sub ReadXML(ByRef wn As XmlNodeList)
   For Each nodeL As XmlNode In wn
    Select Case nodeL.LocalName
     Case "LSTART" : Me.LSTART = nodeL.InnerText
     Case "CONFIG_TAG" : Me.CONFIG_TAG = nodeL.InnerText
     Case "THETA_DEG" : Me.THETA_DEG = nodeL.InnerText
     ' Expects the text written for a Boolean, converted implicitly.
     Case "FromBottom" : Me.FromBottom = nodeL.InnerText
    End Select
   Next
  End Sub
  Public Shared Sub WriteListXML(ByRef w As XmlWriter, ByRef L As List(Of PileFinArrangement), ByRef ID As String, Optional ByVal GENNAME As String = "PileFinArrangementList")
   w.WriteStartElement(GENNAME, ID)
   w.WriteAttributeString("ID", ID)
   Dim CC As Integer = -1
   If Not L Is Nothing Then
    For Each mL As PileFinArrangement In L
     CC += 1
     mL.WriteToXML(w, CC, "PileFinArrangement")
    Next
   End If
   w.WriteEndElement()
  End Sub
  Public Shared Sub ReadListXML(ByRef wn As XmlNodeList, ByRef L As List(Of PileFinArrangement))
   L = New List(Of PileFinArrangement)
   For Each nodeL As XmlNode In wn
    Select Case nodeL.LocalName
     Case "PileFinArrangement"
      Dim mL As New PileFinArrangement()
      mL.ReadXML(nodeL.ChildNodes)
      L.Add(mL)
    End Select
   Next
  End Sub
  ''' <summary>
  ''' Returns the depth at which the fin begins in this arrangement
  ''' </summary>
  ''' <param name="PileLength"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetLstart(ByRef PileLength As Double, ByVal LimitToZero As Double) As Double
   ' LimitToZero acts as a flag, and any non-zero value clamps. Example: pile 10, LSTART 3 from
   ' the bottom gives 7, and LSTART 12 gives -2 or 0.
   If Me.FromBottom = False Then Return Me.LSTART
   If LimitToZero <> 0.0# Then
    Return Math.Max(PileLength - Me.LSTART, 0.0#)
   Else : Return PileLength - Me.LSTART
   End If
  End Function
  Public Shared Function GenerateTable(ByRef L As List(Of PileFinArrangement), ByRef MyI As ProjectInformation) As String(,)
   Dim nR As String = L.Count
   ' Row 0 holds the headers. L must not be Nothing.
   Dim myM(3, nR) As String
   Dim myC As Integer = 0
   myM(0, myC) = "Lstart (" & MyI.UnitL & ")"
   myM(1, myC) = "Ref."
   myM(2, myC) = GREEK_THETA & " (deg)"
   myM(3, myC) = "Config."
   For Each pA As PileFinArrangement In L
    myC += 1
    myM(0, myC) = Math.Round(pA.LSTART, 3)
    If pA.FromBottom Then
     myM(1, myC) = "Bottom"
    Else
     myM(1, myC) = "Top"
    End If
    myM(2, myC) = Math.Round(pA.THETA_DEG, 2)
    ' Names are looked up in Project3D.PileFinConfigs, not in a list passed in.
    Dim IConfig As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, pA.CONFIG_TAG)
    If IConfig >= 0 Then
     myM(3, myC) = Project3D.PileFinConfigs(IConfig).NAME
    Else
     myM(3, myC) = "Not found"
    End If

   Next
   Return myM
  End Function
  ''' <summary>
  ''' Returns the list of tags of the configurations in the arrangement - Nothing if none
  ''' </summary>
  ''' <param name="L"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GenerateTagListOfUsedConfigs(ByRef L As List(Of PileFinArrangement)) As List(Of String)
   ' Empty input gives Nothing, not an empty list. Tags without a configuration are dropped, and
   ' each tag appears once, in order of first use.
   If L Is Nothing Then Return Nothing
   If L.Count = 0 Then Return Nothing
   Dim myL As New List(Of String)
   For Each rA As PileFinArrangement In L
    Dim IConfig As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, rA.CONFIG_TAG)
    If IConfig >= 0 Then
     If Not myL.Contains(rA.CONFIG_TAG) Then
      myL.Add(rA.CONFIG_TAG)
     End If
    End If
   Next
   Return myL
  End Function
  ''' <summary>
  ''' Returns the list of configurations used in L
  ''' </summary>
  ''' <param name="L"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GenerateListOfUsedConfigs(ByRef L As List(Of PileFinArrangement)) As List(Of PileFinConfiguration)
   If L Is Nothing Then Return Nothing
   If L.Count = 0 Then Return Nothing
   Dim mylt As New List(Of String)
   Dim mylc As New List(Of PileFinConfiguration)
   For Each rA As PileFinArrangement In L
    Dim IConfig As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, rA.CONFIG_TAG)
    If IConfig >= 0 Then
     If Not mylt.Contains(rA.CONFIG_TAG) Then
      mylt.Add(rA.CONFIG_TAG)
      ' The configuration objects in Project3D.PileFinConfigs are returned, not clones.
      mylc.Add(Project3D.PileFinConfigs(IConfig))
     End If
    End If
   Next
   Return mylc
  End Function
 End Class
End Module
