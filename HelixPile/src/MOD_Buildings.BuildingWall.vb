' Adds to two classes of the buildings module: the beam gets a rotated elevation drawing and XML
' save and load, and the wall gets its geometry, classification constants, elevation and plan
' drawing, and copying. Every drawing routine maps model coordinates to pixels as origin plus
' (coordinate minus window minimum) times scale, and flips the vertical axis by measuring down
' from the window maximum. Each drawing routine first checks the element's IsActive flag for the
' requested stage index. WriteToXML and ReadXML are a pair tied together only by the child element
' names. Copy builds a fresh wall, while CopyBuildingWallParameters only pushes shared properties
' into an existing one.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports HelixPile.MOD_XML
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_Steel
Imports HelixPile.MOD_1D
Imports HelixPile.MOD_Materials

Partial Module MOD_Buildings
    Partial Class BuildingBeam

        ''' <summary>
        ''' Draws the beam in elevation as a rectangle whose top edge is at Z1 and whose depth is
        ''' SEC.by, spanning the beam's horizontal extent after an optional plan rotation about the
        ''' origin (0,0). With THETAdeg = 0, X1 = 2, X2 = 6, Xmin = 0, SCLx = 10 and Xo = 20, the
        ''' rectangle starts at pixel 40 and is 40 pixels wide. MyN indexes IsActive directly, so it
        ''' must lie within that array's bounds.
        ''' </summary>
        Public Sub Draw_BuildingBeam2D_RotatedAxis(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean, ByRef THETAdeg As Double)

            If IsActive(MyN) Then               'draw only if the beam is active
                If DrawWithinLimits Then
                    ' Ymin and Ymax of the graph act as the vertical limits of the elevation, and
                    ' the whole beam is skipped if either end elevation falls outside them.
                    If (Math.Max(Z1, Z2) > MyG.Ymax) Or (Math.Min(Z1, Z2) < MyG.Ymin) Then Exit Sub
                End If

                Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
                MyPen.Width = 1

                Dim MyFont As Drawing.Font
                MyFont = New Font("Arial", 8, FontStyle.Regular)
                Dim MyBrush As New System.Drawing.SolidBrush(Drawing.Color.LightGray)


                Dim mx(1) As Double
                Dim my(1) As Double

                mx(0) = X1
                my(0) = Y1
                mx(1) = X2
                my(1) = Y2

                ' The rotation helper works on both arrays in place, and a zero angle leaves the
                ' original plan coordinates untouched.
                If THETAdeg <> 0 Then
                    Dim XC As Double = 0
                    Dim YC As Double = 0
                    Dim myTHETArad As Double = RAD(THETAdeg)
                    Mod_Math.Rotate_CoordinatesMult(mx, my, XC, YC, myTHETArad)
                End If


                Dim iX1 As Integer = Xo + (Math.Min(mx(0), mx(1)) - MyG.Xmin) * SCLx
                ' Only Z1 fixes the vertical position, and the rectangle extends downward on
                ' screen by the section depth.
                Dim iY1 As Integer = Zo + (MyG.Ymax - Z1) * SCLz
                Dim W As Integer = Math.Abs(mx(0) - mx(1)) * SCLx
                Dim H As Integer = SEC.by * SCLz
                g.FillRectangle(MyBrush, iX1, iY1, W, H)
                g.DrawRectangle(MyPen, iX1, iY1, W, H)
                MyPen.Dispose()
                MyFont.Dispose()
                MyBrush.Dispose()

            End If

        End Sub
        ''' <summary>
        ''' Writes one element named GENNAME carrying an ID attribute. The child element names
        ''' written here must match the Case labels in ReadXML, or the value is silently skipped on
        ''' reading.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")

            'Section Properties
            Building.WriteSectionToXML(wn, "SEC", SEC, "sec")

            WriteStructuralMaterialToXML(MAT, wn, "mat", "MAT")

            wn.WriteElementString("X1", CStr(X1))
            wn.WriteElementString("Y1", CStr(Y1))
            wn.WriteElementString("Z1", CStr(Z1))
            wn.WriteElementString("X2", CStr(X2))
            wn.WriteElementString("Y2", CStr(Y2))
            wn.WriteElementString("Z2", CStr(Z2))


            WriteDoubleArrayToXM(wn, "R1z", R1z, "array")
            WriteDoubleArrayToXM(wn, "R2z", R2z, "array")

            wn.WriteElementString("W", CStr(W))
            wn.WriteElementString("Level_N", CStr(Level_N))


            ' The two-dimensional arrays are written with separate helpers, and ReadXML reads them
            ' back by passing the element's child nodes rather than the element itself.
            WriteBoolean2ArrayToXML(wn, "SupportsItems", SupportsItems, "array")
            WriteIntegerArrayToXML(wn, "SupType", SupType, "array")

            WriteInteger2ArrayToXML(wn, "SupFL_I", SupFL_I, "array")
            WriteInteger2ArrayToXML(wn, "SupFL_J", SupFL_J, "array")
            WriteInteger2ArrayToXML(wn, "SupFL_K", SupFL_K, "array")
            WriteInteger2ArrayToXML(wn, "SupIndex", SupIndex, "array")

            WriteBooleanArrayToXM(wn, "IsSupportedOnCol", IsSupportedOnCol, "array")

            wn.WriteElementString("Sup_ColIndex1I", CStr(Sup_ColIndex1I))
            wn.WriteElementString("Sup_ColIndex1J", CStr(Sup_ColIndex1J))
            wn.WriteElementString("Sup_ColIndex1K", CStr(Sup_ColIndex1K))
            wn.WriteElementString("Sup_ColIndex2I", CStr(Sup_ColIndex2I))
            wn.WriteElementString("Sup_ColIndex2J", CStr(Sup_ColIndex2J))
            wn.WriteElementString("Sup_ColIndex2K", CStr(Sup_ColIndex2K))
            wn.WriteElementString("IsSupportedOnFooting", CStr(IsSupportedOnFooting))


            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Matches each child element by name, so their order in the file does not matter. Unknown
        ''' elements are ignored, and fields with no matching element keep whatever value they had
        ''' before the call.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As XmlNode)

            For Each wn As XmlNode In wn1.ChildNodes

                Select Case wn.LocalName

                    Case "IsActive" : ReadBooleanArrayFromXML(wn, IsActive)
                    Case "SEC" : Building.ReadSectionToXML(wn, SEC)
                    Case "MAT" : ReadStructuralMaterialXML(MAT, wn)
                    Case "X1" : X1 = CDbl(wn.InnerText)
                    Case "Y1" : Y1 = CDbl(wn.InnerText)
                    Case "Z1" : Z1 = CDbl(wn.InnerText)
                    Case "X2" : X2 = CDbl(wn.InnerText)
                    Case "Y2" : Y2 = CDbl(wn.InnerText)
                    Case "Z2" : Z2 = CDbl(wn.InnerText)
                    Case "R1z" : ReadDoubleArrayFromXML(wn, R1z)
                    Case "R2z" : ReadDoubleArrayFromXML(wn, R2z)
                    ' Under Option Strict Off, W and Level_N are converted implicitly from the
                    ' text, and a non-numeric value throws an InvalidCastException.
                    Case "W" : W = wn.InnerText
                    Case "Level_N" : Level_N = wn.InnerText

                    Case "SupportsItems" : ReadBoolean2ArrayXML(wn.ChildNodes, SupportsItems)
                    Case "SupType" : ReadIntegerArrayFromXML(wn, SupType)

                    Case "SupFL_I" : ReadInteger2ArrayXML(wn.ChildNodes, SupFL_I)
                    Case "SupFL_J" : ReadInteger2ArrayXML(wn.ChildNodes, SupFL_J)
                    Case "SupFL_K" : ReadInteger2ArrayXML(wn.ChildNodes, SupFL_K)
                    Case "SupIndex" : ReadInteger2ArrayXML(wn.ChildNodes, SupIndex)

                    Case "IsSupportedOnCol" : ReadBooleanArrayFromXML(wn, IsSupportedOnCol)
                    Case "Sup_ColIndex1I" : Sup_ColIndex1I = CInt(wn.InnerText)
                    Case "Sup_ColIndex1J" : Sup_ColIndex1J = CInt(wn.InnerText)
                    Case "Sup_ColIndex1K" : Sup_ColIndex1K = CInt(wn.InnerText)
                    Case "Sup_ColIndex2I" : Sup_ColIndex2I = CInt(wn.InnerText)
                    Case "Sup_ColIndex2J" : Sup_ColIndex2J = CInt(wn.InnerText)
                    Case "Sup_ColIndex2K" : Sup_ColIndex2K = CInt(wn.InnerText)

                    Case "IsSupportedOnFooting" : IsSupportedOnFooting = CBool(wn.InnerText)

                End Select

            Next wn

        End Sub

    End Class
    ''' <summary>
    ''' represents a wall element
    ''' </summary>
    Partial Class BuildingWall
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Sizes IsActive to nST + 1 stage flags (indices 0 to nST), which all start as False, so
        ''' the wall is drawn in no stage until flags are set.
        ''' </summary>
        Public Sub New(ByVal nST As Integer)

            ReDim Preserve IsActive(nST)

        End Sub

        Public H As Double 'height
        Public T As Double 'thickness of the wall
        Public Type As Integer
        Public xb1 As Double, yb1 As Double
        Public xb2 As Double, yb2 As Double
        ''' <summary>
        ''' Draw and Draw_Rotated treat the wall as spanning vertically from zb up to zb + H.
        ''' </summary>
        Public zb As Double 'beginning elevation
        Public W As Double ' width [m] for interior walls usually negative to account for disconnection on the end of the wall

        ''' <summary>
        ''' Indexed by the stage number passed as MyN to the drawing routines.
        ''' </summary>
        Public IsActive() As Boolean 'defines if the elements are active or inactive (IsActive(I)=False
        Public DENS As Double 's density of MAterial
        Public MyColor As System.Drawing.Color ' color of material for drawing purposes
        Public PERcentOpen As Double 'Percent of total plane area that has been reduced due to opening onthis plane

        Public USE_MAT As Boolean 'specifies if material is specified by user
        Public MAT As StructuralMaterial   'concrete material

        'added may 2016 for load by area: type of loads applied to the wall:
        Public LoadsType As Integer '0=not defined; 1=standard system (Load_I, Load_J, Load_K, Load_Index properties); 2=custom - loads specified individually at points J and K
        ''*****used for custom loading
        Public Load_I As Integer 'only used if LoadsType=1
        Public Load_J As Integer 'only used if LoadsType=1
        Public Load_K As Integer 'only used if LoadsType=1
        Public Load_Index As Integer 'loadIndex to identify the load in the broader array
        '***** end custom loading *******

        Public IsLocationType As Integer 'Interior\Exterior \Basement wall
        ''' <summary>
        ''' These three values are the ones IsLocationType is meant to hold.
        ''' </summary>
        Public Const Location_Interior = 0
        Public Const Location_Exterior = 1
        Public Const Location_Basement = 2

        Public LoadBearingType As Integer 'Loadbearing\ partition wall
        Public Const BuildingWall_loadBearingNotDef = 0 'not defined yet
        Public Const BuildingWall_loadBearing = 1
        Public Const BuildingWall_inFill = 2


        ''' <summary>
        ''' These untyped constants take the type of their literals (Integer) under Option Strict
        ''' Off.
        ''' </summary>
        Public Const WallType_Concrete = 0 'Type of material
        Public Const WallType_Wood = 1
        Public Const WallType_Brick = 2
        Public Const WallType_Glass = 3
        Public Const WallType_Stone = 4
        Public Const WallType_CinderBlock = 5

        Public eCrit As Double = 0.003
        Public MatCritIndex As Integer = -1 'index of critical element

        ''' <summary>
        ''' Draws the wall in elevation between its plan X ends, from zb up to zb + H, filled with
        ''' MyColor. With zb = 0, H = 3, Ymax = 10, SCLz = 20 and Zo = 5, the top sits at pixel 145
        ''' and the height is 60, so the bottom lands at pixel 205, where z = 0 maps.
        ''' </summary>
        Public Sub Draw(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean)

            'vertical Cross Section of wall
            If IsActive(MyN) Then               'draw only if the wall is active
                If DrawWithinLimits Then
                    ' A wall partly outside the vertical window is skipped entirely rather than
                    ' clipped.
                    If (zb + H > MyG.Ymax) Or (zb < MyG.Ymin) Then Exit Sub
                End If

                Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
                MyPen.Width = 1

                Dim MyFont As Drawing.Font
                MyFont = New Font("Arial", 8, FontStyle.Regular)
                Dim MyBrush As New System.Drawing.SolidBrush(Drawing.Color.LightGray)

                Dim iX1 As Integer = Xo + (Math.Min(xb1, xb2) - MyG.Xmin) * SCLx
                Dim iY1 As Integer = Zo + (MyG.Ymax - zb - H) * SCLz
                Dim W As Integer = Math.Abs(xb1 - xb2) * SCLx
                Dim hW As Integer = H * SCLz
                ' The light gray set when the brush was created is replaced by the wall's own
                ' color before filling.
                MyBrush.Color = MyColor
                g.FillRectangle(MyBrush, iX1, iY1, W, hW)
                g.DrawRectangle(MyPen, iX1, iY1, W, hW)
                MyPen.Dispose()
                MyFont.Dispose()
                MyBrush.Dispose()

            End If

        End Sub
        ''' <summary>
        ''' Projects the wall's ends into a view rotated by THETAdeg about the reference point
        ''' (xWall, yWall), then draws it the same way as Draw.
        ''' </summary>
        Public Sub Draw_Rotated(ByRef MyN1 As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean, ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double)

            ' A stage index beyond the end of IsActive uses the last stage's flag instead of
            ' throwing.
            Dim MyN As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            'vertical Cross Section of wall
            If IsActive(MyN) Then               'draw only if the wall is active
                If DrawWithinLimits Then
                    If (zb + H > MyG.Ymax) Or (zb < MyG.Ymin) Then Exit Sub
                End If

                Dim mx(1) As Double
                Dim my(1) As Double

                mx(0) = xb1
                mx(1) = xb2
                my(0) = yb1
                my(1) = yb2

                If THETAdeg <> 0 Then
                    Call Mod_Math.TransformCoordinatesXref(mx, my, xWall, yWall, THETAdeg, False)
                End If

                Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
                MyPen.Width = 1

                Dim MyFont As Drawing.Font
                MyFont = New Font("Arial", 8, FontStyle.Regular)
                Dim MyBrush As New System.Drawing.SolidBrush(Drawing.Color.LightGray)

                Dim iX1 As Integer = Xo + (Math.Min(mx(0), mx(1)) - MyG.Xmin) * SCLx
                Dim iY1 As Integer = Zo + (MyG.Ymax - zb - H) * SCLz
                Dim W As Integer = Math.Abs(mx(1) - mx(0)) * SCLx
                ' A wall seen edge-on projects to zero width, so a strip of half the thickness is
                ' drawn, starting half a thickness to the left. For example, T = 0.2 and SCLx = 50
                ' shift the start 5 pixels left and make the strip 5 pixels wide.
                If W = 0 Then
                    iX1 = iX1 + (-T * SCLx / 2)
                    W = T * SCLx / 2
                End If

                Dim hW As Integer = H * SCLz

                MyBrush.Color = MyColor

                g.FillRectangle(MyBrush, iX1, iY1, W, hW)
                g.DrawRectangle(MyPen, iX1, iY1, W, hW)
                MyPen.Dispose()
                MyFont.Dispose()
                MyBrush.Dispose()

            End If

        End Sub

        ''' <summary>
        ''' Copies this wall into B2. Because B2 is passed ByRef, the caller's variable ends up
        ''' pointing to a newly created wall.
        ''' </summary>
        Public Sub Copy(ByRef B2 As BuildingWall)

            Copy(Me, B2)

        End Sub
        Public Sub Copy(ByRef b1 As BuildingWall, ByRef b2 As BuildingWall)

            ' b2 is replaced, not filled in, so other references to the object the caller passed
            ' are not changed.
            b2 = New BuildingWall
            Dim N As Integer

            Dim Nmy As Integer
            ' GetUpperBound throws when IsActive was never allocated, and that case is recorded as
            ' -1 so the copy gets no stage array.
            Try
                Nmy = b1.IsActive.GetUpperBound(0)
            Catch ex As Exception
                Nmy = -1

            End Try

            b2.DENS = b1.DENS
            b2.H = b1.H
            b2.LoadBearingType = b1.LoadBearingType
            b2.IsLocationType = b1.IsLocationType
            b2.Load_I = b1.Load_I
            b2.Load_Index = b1.Load_Index
            b2.Load_J = b1.Load_J
            b2.Load_K = b1.Load_K
            b2.LoadsType = b1.LoadsType
            b2.MAT = b1.MAT
            Copy_Material(b1.MAT, b2.MAT)
            b2.MyColor = Drawing.Color.AliceBlue
            b2.MyColor = b1.MyColor
            b2.PERcentOpen = b1.PERcentOpen
            b2.T = b1.T
            b2.Type = b1.Type
            b2.USE_MAT = b1.USE_MAT
            b2.W = b1.W
            b2.xb1 = b1.xb1
            b2.xb2 = b1.xb2
            b2.yb1 = b1.yb1
            b2.yb2 = b1.yb2
            b2.zb = b1.zb
            b2.MatCritIndex = b1.MatCritIndex
            b2.eCrit = b1.eCrit

            ' The flags are copied element by element, so the copy's IsActive array is separate
            ' from the source's.
            If Nmy >= 0 Then
                ReDim b2.IsActive(Nmy)
                For N = 0 To Nmy
                    b2.IsActive(N) = b1.IsActive(N)
                Next N
            Else
                b2.IsActive = Nothing
            End If

        End Sub


        ''' <summary>
        ''' copies all the parameters which has the same value in all walls if they need to be different it should be changed after copying
        ''' </summary>
        Public Sub CopyBuildingWallParameters(ByRef BW2 As BuildingWall, ByRef CopyOnlyParameters As Boolean)

            ' When the flag is False nothing is copied. Geometry, stage flags, load indices and
            ' location type are never copied here, so each wall keeps its own.
            If CopyOnlyParameters Then
                BW2.T = T
                BW2.Type = Type
                BW2.MAT = MAT
                BW2.DENS = DENS 'usually is the same
                BW2.MyColor = MyColor
                BW2.MatCritIndex = MatCritIndex
                BW2.eCrit = eCrit

            End If


        End Sub

        ''' <summary>
        ''' Draws the wall in plan as a quadrilateral of thickness T centered on the line from (xb1,
        ''' yb1) to (xb2, yb2), filled in MyColor when active.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double, ByRef MyI As ProjectInformation, ByRef THETA As Double)

            Dim qx(3) As Double, qy(3) As Double
            'first check if the wall is outside the Plot Limits:
            If (xb1 < MyG.Xmin) Then Exit Sub
            ' Together with the preceding test on xb1, the wall is skipped if either end point
            ' lies outside the plot window in X or Y, so a partly visible wall is not drawn at
            ' all.
            If (xb1 > MyG.Xmax) Then Exit Sub
            If (xb2 < MyG.Xmin) Then Exit Sub
            If (xb2 > MyG.Xmax) Then Exit Sub
            If (yb1 > MyG.Ymax) Then Exit Sub
            If (yb1 < MyG.Ymin) Then Exit Sub
            If (yb2 > MyG.Ymax) Then Exit Sub
            If (yb2 < MyG.Ymin) Then Exit Sub

            qx(0) = xb1
            qx(1) = xb2
            qy(0) = yb1
            qy(1) = yb2
            '***hatch the element

            Dim alfa As Double
            ' Adding a quarter turn (π/2) to the line's angle gives the normal direction, and both
            ' ends are offset half the thickness each way along it. For a wall from (0,0) to (4,0)
            ' with T = 0.2, the corners become (0,-0.1), (4,-0.1), (4,0.1) and (0,0.1), or the
            ' same with y mirrored, either way running round the rectangle in order.
            alfa = Mod_Math.FindAnglefromX(qx(1), qy(1), qx(0), qy(0))
            alfa = 1.5707963267948966 + alfa
            qx(2) = qx(1) + 0.5 * T * Math.Cos(alfa)
            qx(3) = qx(0) + 0.5 * T * Math.Cos(alfa)
            qy(2) = qy(1) + 0.5 * T * Math.Sin(alfa)
            qy(3) = qy(0) + 0.5 * T * Math.Sin(alfa)

            qx(1) = qx(1) - 0.5 * T * Math.Cos(alfa)
            qx(0) = qx(0) - 0.5 * T * Math.Cos(alfa)
            qy(1) = qy(1) - 0.5 * T * Math.Sin(alfa)
            qy(0) = qy(0) - 0.5 * T * Math.Sin(alfa)


            Dim j As Integer

            Dim XL(3) As Integer
            Dim YL(3) As Integer


            Dim fuseriesGR As New System.Drawing.Drawing2D.GraphicsPath
            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)

            Dim MyBrush As New System.Drawing.SolidBrush(MyColor)

            j = 0
            ' The same scale SCLP serves both plan axes, and y is flipped from Ymax so that north
            ' points up on screen.
            XL(j) = MyXo + SCLP * (qx(j) - MyG.Xmin)
            YL(j) = MyYo + SCLP * (MyG.Ymax - qy(j))
            For j = 1 To 3
                XL(j) = MyXo + SCLP * (qx(j) - MyG.Xmin)
                YL(j) = MyYo + SCLP * (MyG.Ymax - qy(j))
                ' The segments join corners 0-1, 1-2 and 2-3, and CloseFigure adds the closing
                ' edge from corner 3 back to corner 0.
                fuseriesGR.AddLine(XL(j - 1), YL(j - 1), XL(j), YL(j))
            Next j

            fuseriesGR.CloseFigure()

            ' As in Draw_Rotated, a stage index past the end of IsActive falls back to the last
            ' stage.
            Dim myM As Integer = Math.Min(MyN, IsActive.GetUpperBound(0))

            If IsActive(myM) Then g.FillPath(MyBrush, fuseriesGR)

            ' An inactive wall is left unfilled and outlined with a gray dashed line, while an
            ' active one gets a solid black outline over its fill.
            If Not IsActive(myM) Then
                MyPen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
                MyPen.Color = Drawing.Color.Gray
            End If

            g.DrawPath(MyPen, fuseriesGR)
            fuseriesGR.Dispose()
            MyPen.Dispose()
            MyBrush.Dispose()


        End Sub


    End Class


End Module
