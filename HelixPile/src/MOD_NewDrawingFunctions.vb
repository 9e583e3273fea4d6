' Builds screen-space hit-test outlines for objects drawn on a model view: supports, piles,
' tiebacks, surcharges, loads, plotted points, borings, water lines and slope-search markers. Many
' generators convert model coordinates to pixels from the GraphSetting scales, its axis limits and
' the Xo/Yo origin. They then fill the shared PTS array with a closed polygon and rebuild GRP from
' it, while the anchor pixel and model coordinates go to the DetectionPath passed as DP.
' IsDetected tests a mouse position against GRP and Draw strokes it, so a generator must run
' before either one. GRP must already exist, which the four-argument constructor ensures.
Imports System.Drawing.Drawing2D

Module MOD_NewDrawingFunctions


    ''' <summary>
    ''' Holds one clickable region. The outline goes into this instance's GRP and PTS, but most
    ''' generators write Handle, ActualX and ActualY to the DP argument, which need not be this
    ''' instance.
    ''' </summary>
    Public Class DetectionPath

        ''' <summary>
        ''' Pixel anchor of the object, written by several generators; the tieback and helical
        ''' generators reset it to (0,0) rather than the head position.
        ''' </summary>
        Public Handle As Point
        ''' <summary>
        ''' Model-space coordinates of the anchor, usually the object's own X and elevation, kept
        ''' beside the pixel Handle so a hit can be mapped back to model values.
        ''' </summary>
        Public ActualX As Double
        Public ActualY As Double
        Public DrawAt As Point
        Public X() As Integer
        Public Y() As Integer
        ''' <summary>
        ''' Set from the first constructor argument; the slope generators pass the design-section
        ''' index they receive.
        ''' </summary>
        Public DS_Index As Integer
        ''' <summary>
        ''' Slope slice and sliding-surface paths are created with 24 here, and the auto-limit paths
        ''' with 0.
        ''' </summary>
        Public [Type] As Integer 'lines for each surcharge, points() or lines() is used for different types of data
        ''' <summary>
        ''' For slope slices this becomes the slice's position in the Slices array.
        ''' </summary>
        Public Index As Integer
        Public StageNo As Integer
        Public REG As Region
        ''' <summary>
        ''' The region that IsDetected and Draw read. The generators that call GRP.Reset need it to
        ''' exist, which only the four-argument constructor or an outside assignment ensures.
        ''' </summary>
        Public GRP As GraphicsPath
        ''' <summary>
        ''' Scratch polygon resized by each generator. GenerateFromWaterMark fills indexes 1 to 4
        ''' and 7 to 9 of whatever array is already here, so its caller must size PTS first.
        ''' </summary>
        Public PTS() As Point

        Public IsSelected As Boolean
        Public IsChecked As Boolean

        ''' <summary>
        ''' Records the indices and creates an empty GraphicsPath, so a path built this way can go
        ''' straight to any generator that resets GRP.
        ''' </summary>
        Sub New(ByVal MyDesignSection As Integer, ByVal MyType As Integer, ByVal MyIndex As Integer, ByVal MyStageNo As Integer)
            Me.DS_Index = MyDesignSection
            Me.Type = MyType
            Me.Index = MyIndex
            Me.StageNo = MyStageNo
            Me.GRP = New GraphicsPath
            IsSelected = False
        End Sub
        ''' <summary>
        ''' Leaves GRP as Nothing. IsDetected then catches the resulting exception and reports no
        ''' hit, and generators that call GRP.Reset need GRP assigned first.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Chooses the outline builder from MySP.GeneralType; SCLload and DS are accepted but not
        ''' passed on.
        ''' </summary>
        Public Sub GenerateFromSupport(ByRef MySP As Helical_Pile, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                       ByRef MyI As ProjectInformation, ByRef DP As DetectionPath, ByRef Xo As Integer, ByRef Yo As Integer, SCLload As Double,
                                       ByRef DS As DesignSection)
            ' Only 0, 1 and 2 are handled; any other GeneralType leaves GRP holding whatever it
            ' held before.
            Select Case MySP.GeneralType
                Case = 1 'general type
                    ' The helical anchor record is looked up by MySP.Index in
                    ' MOD_3D_Project.HelicalAnchors, so that index must be valid for the
                    ' collection.
                    Me.GenerateFromHelical(MySP, MOD_3D_Project.HelicalAnchors(MySP.Index), MyStage, MyG, MyI, DP, Xo, Yo)
                Case = 0
                    Me.GenerateFromHelicalNH(MySP, MyStage, MyG, MyI, DP, Xo, Yo)
                Case = 2
                    Me.GenerateFromSoneColumn(MySP, MyStage, MyG, MyI, DP, Xo, Yo)
            End Select
        End Sub

        ''' <summary>
        ''' Outlines a tieback as two joined bands along its inclined axis: a 2-pixel half-width
        ''' band over the free length, then a wider band over the next Lfix length, whose width
        ''' depends on whether the support is active at MyStage.
        ''' </summary>
        Public Sub GenerateFromTieback(ByRef MySP As Support, ByRef MyTB As Tieback, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                       ByRef MyI As ProjectInformation, ByRef DP As DetectionPath, ByRef Xo As Integer, ByRef Yo As Integer)

            Dim Xplus As Integer
            Dim Xmin As Integer
            Dim yPlus As Integer
            Dim yMin As Integer
            Dim XplusFree As Integer
            Dim yPlusFree As Integer
            Dim XminF As Integer
            Dim yMinF As Integer
            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY

            ' Anchor model coordinates are the support's X and Z; the pixel Handle is zeroed below
            ' instead of being set to the head.
            DP.ActualX = MySP.X
            DP.ActualY = MySP.Z


            ' Model-to-pixel mapping used throughout: x grows right from MyG.Xmin, and y is
            ' flipped from MyG.Ymax so a higher elevation gives a smaller pixel y. For example, Xo
            ' = 40, Xmin = 0, ScaleX = 10 and X = 5 give pixel x 90.
            Xmin = Xo + (MySP.X - MyG.Xmin) * ScaleX
            yMin = Yo + (MyG.Ymax - MySP.Z) * ScaleY

            ' The axis runs from the head toward smaller x and larger pixel y (left and down on
            ' screen), at Angle degrees below horizontal. Xplus/yPlus is the pixel point at
            ' distance Lfree.
            Xplus = CInt(Xmin - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) * ScaleX)
            yPlus = CInt(yMin + MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) * ScaleY)

            ' Despite the name, XplusFree/yPlusFree is the far end of the whole tieback, at Lfree
            ' + Lfix from the head.
            XplusFree = CInt(Xmin - (MySP.Lfree + MySP.Lfix) * Math.Cos(MySP.Angle * Math.PI / 180) * ScaleX)
            yPlusFree = CInt(yMin + (MySP.Lfree + MySP.Lfix) * Math.Sin(MySP.Angle * Math.PI / 180) * ScaleY)
            DP.Handle.X = 0 : DP.Handle.Y = 0
            ' Half-width in pixels of the free-length band.
            Dim dst As Double = 2
            ' The pen's Width serves only as a scratch value for the fixed-band width: 6 when
            ' inactive; when active, the larger of 8 and the scaled Dfix diameter, minus 2.
            PEN1.Width = 6
            If MySP.IsActive(MyStage) Then
                PEN1.Width = 8
                PEN1.Width = Math.Max(PEN1.Width, MyTB.Dfix * MyI.ConvDX * ScaleX)
                PEN1.Width = PEN1.Width - 2
            End If
            ' Half-width of the fixed band. Inactive gives 6/2 + 2 = 5 px; active with Dfix
            ' scaling to 20 px gives max(8, 20) - 2 = 18, so 18/2 + 2 = 11 px.
            Dim Dst2 As Double = PEN1.Width / 2 + 2
            PEN1.Width = 2
            PEN1.Color = Drawing.Color.DimGray
            ' Perpendicular offsets: (sin, cos) of the angle is normal to the axis direction
            ' (-cos, sin). At Angle = 0 the offsets are 0 horizontally and ±dst vertically, a flat
            ' band 4 px tall.
            Dim MyAx As Integer = CInt(dst * Math.Sin(MySP.Angle * Math.PI / 180))
            Dim MyBx As Integer = CInt(Dst2 * Math.Sin(MySP.Angle * Math.PI / 180))
            Dim MyAy As Integer = CInt(dst * Math.Cos(MySP.Angle * Math.PI / 180))
            Dim MyBy As Integer = CInt(Dst2 * Math.Cos(MySP.Angle * Math.PI / 180))
            ' Eight vertices walk one side from head to far end (0 to 3) and return along the
            ' other side (4 to 7). Points 1-2 and 5-6 form the step where the band widens at the
            ' free/fixed boundary.
            ReDim PTS(7)
            PTS(0).X = Xmin - MyAx
            PTS(1).X = Xplus - MyAx
            PTS(2).X = Xplus - MyBx : PTS(3).X = XplusFree - MyBx : PTS(4).X = XplusFree + MyBx : PTS(5).X = Xplus + MyBx
            PTS(6).X = Xplus + MyAx : PTS(7).X = Xmin + MyAx
            PTS(0).Y = yMin - MyAy
            PTS(1).Y = yPlus - MyAy
            PTS(2).Y = yPlus - MyBy : PTS(3).Y = yPlusFree - MyBy : PTS(4).Y = yPlusFree + MyBy : PTS(5).Y = yPlus + MyBy
            PTS(6).Y = yPlus + MyAy : PTS(7).Y = yMin + MyAy

            ' The path is rebuilt from scratch, so an earlier outline for this instance is
            ' discarded.
            GRP.Reset() : GRP.AddLines(PTS) : GRP.CloseFigure()
        End Sub

        ''' <summary>
        ''' Same two-band outline as the tieback, for a helical pile, with the horizontal extent
        ''' foreshortened by the plan angle and the band widths taken from the shaft diameter and
        ''' optional grout column.
        ''' </summary>
        Public Sub GenerateFromHelical(ByRef MySP As Helical_Pile, ByRef MyTB As Helical_Anchor, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                       ByRef MyI As ProjectInformation, ByRef DP As DetectionPath, ByRef Xo As Integer, ByRef Yo As Integer)

            Dim Xplus As Integer
            Dim Xmin As Integer
            Dim yPlus As Integer
            Dim yMin As Integer
            Dim XplusFree As Integer
            Dim yPlusFree As Integer
            Dim XminF As Integer
            Dim yMinF As Integer
            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            ' Cosine of AnglePlan in degrees. It shrinks every horizontal distance, so a pile at
            ' 60° plan angle shows half its horizontal reach, and one at 90° shows none.
            Dim COS0 As Double = Math.Cos(MySP.AnglePlan / 360 * 2 * Math.PI)

            DP.ActualX = MySP.X
            DP.ActualY = MySP.Z


            Xmin = Xo + (MySP.X - MyG.Xmin) * ScaleX
            yMin = Yo + (MyG.Ymax - MySP.Z) * ScaleY

            ' Only the x step carries COS0; vertical drop along the axis is unaffected by the plan
            ' angle.
            Xplus = CInt(Xmin - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) * COS0 * ScaleX)
            yPlus = CInt(yMin + MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) * ScaleY)

            XplusFree = CInt(Xmin - (MySP.Lfree + MySP.Lfix) * Math.Cos(MySP.Angle * Math.PI / 180) * COS0 * ScaleX)
            yPlusFree = CInt(yMin + (MySP.Lfree + MySP.Lfix) * Math.Sin(MySP.Angle * Math.PI / 180) * ScaleY)
            ' Handle is zeroed rather than set to the head pixel.
            DP.Handle.X = 0 : DP.Handle.Y = 0
            ' The pen width 6 is used only as a minimum grout band width in the dst formula below.
            PEN1.Width = 6
            ' Shaft band half-width: scaled Dp in pixels halved plus 2. A 10 px shaft gives 7.
            Dim Dst2 As Double = MyTB.Dp * MyI.ConvDX * ScaleX / 2 + 2
            Dim dst As Double
            ' A grouted shaft's second band uses half the largest of 6 px, the scaled grout
            ' diameter and the scaled shaft plus 2. With a 30 px grout and 10 px shaft, dst =
            ' max(6, 30, 12)/2 = 15; ungrouted, both bands share Dst2.
            If MySP.ShaftIsGrouted Then
                dst = Math.Max(Math.Max(PEN1.Width, MySP.ShaftGroutDiameter * MyI.ConvDX * ScaleX), MyTB.Dp * MyI.ConvDX * ScaleX + 2) / 2
            Else
                dst = Dst2
            End If
            ' The A offsets (shaft width) cover head to Lfree, and the B offsets (dst) cover Lfree
            ' to the far end. The y offsets carry COS0 so they stay perpendicular to the
            ' foreshortened axis.
            Dim MyAx As Integer = CInt(Dst2 * Math.Sin(MySP.Angle * Math.PI / 180))
            Dim MyBx As Integer = CInt(dst * Math.Sin(MySP.Angle * Math.PI / 180))
            Dim MyAy As Integer = CInt(Dst2 * Math.Cos(MySP.Angle * Math.PI / 180) * COS0)
            Dim MyBy As Integer = CInt(dst * Math.Cos(MySP.Angle * Math.PI / 180) * COS0)
            ' Same eight-vertex layout as the tieback outline.
            ReDim PTS(7)
            PTS(0).X = Xmin - MyAx
            PTS(1).X = Xplus - MyAx
            PTS(2).X = Xplus - MyBx : PTS(3).X = XplusFree - MyBx : PTS(4).X = XplusFree + MyBx : PTS(5).X = Xplus + MyBx
            PTS(6).X = Xplus + MyAx : PTS(7).X = Xmin + MyAx
            PTS(0).Y = yMin - MyAy
            PTS(1).Y = yPlus - MyAy
            PTS(2).Y = yPlus - MyBy : PTS(3).Y = yPlusFree - MyBy : PTS(4).Y = yPlusFree + MyBy : PTS(5).Y = yPlus + MyBy
            PTS(6).Y = yPlus + MyAy : PTS(7).Y = yMin + MyAy

            ' Replaces any earlier outline in GRP.
            GRP.Reset() : GRP.AddLines(PTS) : GRP.CloseFigure()
            PEN1.Dispose()
        End Sub


        ''' <summary>
        ''' Outlines a non-helical pile built from the entries in MySP.Li. Each entry contributes a
        ''' start and end point on both sides of the axis, with an optional belled base on the last
        ''' entry. Side one runs forward and side two backward, giving one closed polygon.
        ''' </summary>
        Public Sub GenerateFromHelicalNH(ByRef MySP As Helical_Pile, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                         ByRef MyI As ProjectInformation, ByRef DP As DetectionPath, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim i As Integer
            Dim Xmin As Single
            Dim ymin As Single
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim ptNo As Single
            ' Plan-angle foreshortening factor for horizontal distances, as in
            ' GenerateFromHelical.
            Dim COS0 As Double = Math.Cos(MySP.AnglePlan / 360 * 2 * Math.PI)
            ' Using 180 - Angle gives cos = -cos(Angle) and sin = sin(Angle), so the axis again
            ' runs left and down from the head like the tieback and helical outlines.
            Dim ThetaMX As Double = 180 - MySP.Angle
            Dim Thetax As Single
            Dim ys As Single
            Dim ys1 As Single
            DP.ActualX = MySP.X
            DP.ActualY = MySP.Z

            ' Two points per entry, plus two more when the bell replaces the last entry's single
            ' end point with three (bell top, base taper, base end).
            If MySP.UseBelledCaisson Then
                ptNo = 2 * MySP.Li.Count + 2
            Else
                ptNo = 2 * MySP.Li.Count
            End If
            ' Arrays are filled from index 1 to ptNo; index 0 stays unused, and the copy loops
            ' below start at 1.
            Dim XX1(ptNo) As Single
            Dim xx2(ptNo) As Single
            Dim Y1(ptNo) As Single
            Dim Y2(ptNo) As Single
            ' Pixel position of the pile head, the origin for every point along the axis.
            Xmin = Xo + (MySP.X - MyG.Xmin) * ScaleX
            ymin = Yo + (MyG.Ymax - MySP.Z) * ScaleY
            ' First side. Li and Lf of each entry are used as distances along the axis for that
            ' entry's start and end points.
            For i = 1 To MySP.Li.Count
                ' Half of the section's side dimension, converted by ConvDX. Despite its name,
                ' Thetax is a half-width, not an angle.
                Thetax = MyI.ConvDX * MOD_3D_Project.NonHelicalSections(MySP.Li(i - 1).NonHelicalIndex).getDside() / 2
                ' A tampered entry starts at the previous entry's half-width and ends at its own,
                ' so the outline tapers between them. This reads entry i - 2, so the flag is
                ' usable only from the second entry on.
                If MySP.Li(i - 1).IsTampered Then
                    ys1 = MyI.ConvDX * MOD_3D_Project.NonHelicalSections(MySP.Li(i - 2).NonHelicalIndex).getDside() / 2
                Else
                    ys1 = Thetax
                End If

                ' Start point offset sideways by +ys1 along the normal (sin Angle, cos
                ' Angle·COS0); the double negative on -ys1 works out to a positive offset.
                XX1(2 * (i - 1) + 1) = Xmin + MySP.Li(i - 1).Li * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - (-ys1) * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                Y1(2 * (i - 1) + 1) = ymin + MySP.Li(i - 1).Li * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + -ys1 * ScaleY * Math.Cos(ThetaMX * Math.PI / 180) * COS0


                ' The bell applies only to the last entry, and only when UseBelledCaisson is set.
                If i = MySP.Li.Count And MySP.UseBelledCaisson Then
                    ' Bell top: shaft half-width at BelledHeight above the entry's end distance.
                    XX1(2 * (i - 1) + 2) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 2) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - Thetax * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    ' Bell flare: half of BelledDiam at BelledTbase above the end, so the taper
                    ' runs from the shaft width to the bell width.
                    XX1(2 * (i - 1) + 3) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 3) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    ' Bell base corner: half of BelledDiam at the end distance itself.
                    XX1(2 * (i - 1) + 4) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 4) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                Else
                    ' End of an ordinary entry at its own half-width; in a stack of equal
                    ' sections, consecutive end/start points coincide.
                    XX1(2 * (i - 1) + 2) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - (-Thetax) * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 2) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + -Thetax * ScaleY * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                End If
            Next i

            ' Second side, same distances but offset the other way, which is why ys and Thetax
            ' enter with the opposite sign.
            For i = 1 To MySP.Li.Count
                Thetax = MyI.ConvDX * MOD_3D_Project.NonHelicalSections(MySP.Li(i - 1).NonHelicalIndex).getDside() / 2
                If MySP.Li(i - 1).IsTampered Then
                    ys = MyI.ConvDX * MOD_3D_Project.NonHelicalSections(MySP.Li(i - 2).NonHelicalIndex).getDside() / 2
                Else
                    ys = Thetax
                End If

                ' Start point offset by -ys along the same normal used for side one.
                xx2(2 * (i - 1) + 1) = Xmin + MySP.Li(i - 1).Li * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - ys * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                Y2(2 * (i - 1) + 1) = ymin + MySP.Li(i - 1).Li * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + ys * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0


                If i = MySP.Li.Count And MySP.UseBelledCaisson Then
                    xx2(2 * (i - 1) + 2) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 2) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + Thetax * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    xx2(2 * (i - 1) + 3) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 3) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    xx2(2 * (i - 1) + 4) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 4) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                Else
                    xx2(2 * (i - 1) + 2) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 2) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + Thetax * ScaleY * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                End If
            Next i
            ' The polygon holds both sides: ptNo points forward plus ptNo points back.
            ReDim PTS(2 * ptNo - 1)


            ' Side one is copied in axis order: PTS(0) gets XX1(1), up to PTS(ptNo - 1).
            For i = 1 To ptNo
                PTS(i - 1).X = XX1(i) : PTS(i - 1).Y = Y1(i)
            Next i
            ' Side two is copied reversed so the outline returns toward the head. With two plain
            ' entries (ptNo = 4), PTS(4) to PTS(7) take side-two points 4, 3, 2, 1.
            For i = 1 To ptNo
                PTS(i + ptNo - 1).X = xx2(ptNo - i + 1) : PTS(i + ptNo - 1).Y = Y2(ptNo - i + 1)
            Next i

            ' CloseFigure joins the last side-two start point back to PTS(0) across the pile head.
            GRP.Reset() : GRP.AddLines(PTS) : GRP.CloseFigure()
            PEN1.Dispose()
        End Sub

        ''' <summary>
        ''' Same entry-by-entry outline as GenerateFromHelicalNH, with widths read from the stone
        ''' column sections.
        ''' </summary>
        Public Sub GenerateFromSoneColumn(ByRef MySP As Helical_Pile, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                         ByRef MyI As ProjectInformation, ByRef DP As DetectionPath, ByRef Xo As Integer, ByRef Yo As Integer)

            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim i As Integer
            Dim Xmin As Single
            Dim ymin As Single
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim ptNo As Single
            ' Plan-angle factor applied to horizontal distances.
            Dim COS0 As Double = Math.Cos(MySP.AnglePlan / 360 * 2 * Math.PI)
            Dim ThetaMX As Double = 180 - MySP.Angle
            Dim Thetax As Single
            Dim ys As Single
            Dim ys1 As Single
            DP.ActualX = MySP.X
            DP.ActualY = MySP.Z

            If MySP.UseBelledCaisson Then
                ptNo = 2 * MySP.Li.Count + 2
            Else
                ptNo = 2 * MySP.Li.Count
            End If
            Dim XX1(ptNo) As Single
            Dim xx2(ptNo) As Single
            Dim Y1(ptNo) As Single
            Dim Y2(ptNo) As Single
            ' Head pixel, the origin for all points along the axis.
            Xmin = Xo + (MySP.X - MyG.Xmin) * ScaleX
            ymin = Yo + (MyG.Ymax - MySP.Z) * ScaleY
            For i = 1 To MySP.Li.Count
                ' Half of the stone column section D, used without a ConvDX factor, unlike the
                ' non-helical version.
                Thetax = MOD_3D_Project.Project3D.StoneColumnSections(MySP.Li(i - 1).NonHelicalIndex).D / 2
                ' As in the non-helical outline, a tampered entry takes its start width from entry
                ' i - 2, so the flag only works past the first entry.
                If MySP.Li(i - 1).IsTampered Then
                    ys1 = MOD_3D_Project.Project3D.StoneColumnSections(MySP.Li(i - 2).NonHelicalIndex).D / 2
                Else
                    ys1 = Thetax
                End If

                ' Side one start point: x shifted by -ys1·sin(Angle) and y by
                ' +ys1·cos(Angle)·COS0. For a vertical pile (Angle 90) that is ys1 pixels to the
                ' left of the axis.
                XX1(2 * (i - 1) + 1) = Xmin + MySP.Li(i - 1).Li * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - ys1 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                Y1(2 * (i - 1) + 1) = ymin + MySP.Li(i - 1).Li * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + -ys1 * ScaleY * Math.Cos(ThetaMX * Math.PI / 180) * COS0


                ' Bell points for the last entry, laid out as in the non-helical outline.
                If i = MySP.Li.Count And MySP.UseBelledCaisson Then
                    XX1(2 * (i - 1) + 2) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 2) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - Thetax * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    XX1(2 * (i - 1) + 3) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 3) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    XX1(2 * (i - 1) + 4) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 4) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                Else
                    XX1(2 * (i - 1) + 2) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y1(2 * (i - 1) + 2) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + -Thetax * ScaleY * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                End If
            Next i

            ' Second side; for a vertical pile these points sit +ys pixels to the right, mirroring
            ' side one.
            For i = 1 To MySP.Li.Count
                Thetax = MOD_3D_Project.Project3D.StoneColumnSections(MySP.Li(i - 1).NonHelicalIndex).D / 2
                If MySP.Li(i - 1).IsTampered Then
                    ys = MOD_3D_Project.Project3D.StoneColumnSections(MySP.Li(i - 2).NonHelicalIndex).D / 2
                Else
                    ys = Thetax
                End If

                xx2(2 * (i - 1) + 1) = Xmin + MySP.Li(i - 1).Li * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + ys * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                Y2(2 * (i - 1) + 1) = ymin + MySP.Li(i - 1).Li * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - ys * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0


                If i = MySP.Li.Count And MySP.UseBelledCaisson Then
                    xx2(2 * (i - 1) + 2) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 2) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledHeight) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + Thetax * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    xx2(2 * (i - 1) + 3) = Xmin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 3) = ymin + (MySP.Li(i - 1).Lf - MySP.BelledTbase) * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0

                    xx2(2 * (i - 1) + 4) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 - MySP.BelledDiam / 2 * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 4) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) + MySP.BelledDiam / 2 * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                Else
                    xx2(2 * (i - 1) + 2) = Xmin + MySP.Li(i - 1).Lf * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0 + Thetax * ScaleX * Math.Sin(ThetaMX * Math.PI / 180)
                    Y2(2 * (i - 1) + 2) = ymin + MySP.Li(i - 1).Lf * ScaleY * Math.Sin(ThetaMX * Math.PI / 180) - Thetax * ScaleX * Math.Cos(ThetaMX * Math.PI / 180) * COS0
                End If
            Next i
            ' Assembly is identical to GenerateFromHelicalNH: side one forward, side two reversed,
            ' then closed.
            ReDim PTS(2 * ptNo - 1)


            For i = 1 To ptNo
                PTS(i - 1).X = XX1(i) : PTS(i - 1).Y = Y1(i)
            Next i
            For i = 1 To ptNo
                PTS(i + ptNo - 1).X = xx2(ptNo - i + 1) : PTS(i + ptNo - 1).Y = Y2(ptNo - i + 1)
            Next i

            GRP.Reset() : GRP.AddLines(PTS) : GRP.CloseFigure()
            PEN1.Dispose()
        End Sub

        ''' <summary>
        ''' Outlines an arrow leader starting at (x1, y1) and running MyLength pixels opposite the
        ''' direction THETA1 (radians), with an arrowhead at the start and a box sized to MyText at
        ''' the far end. The box sits left of the end for near-horizontal leaders pointing left, and
        ''' uses the other layout otherwise.
        ''' </summary>
        Public Sub GenerateFromLeader(ByRef g As Graphics, ByVal x1 As Double, ByVal y1 As Double, ByVal MyLength As Double, ByVal THETA1 As Double, ByVal MyTick As Double,
                                      ByVal MyOffset As Double, ByVal MyText As String, ByRef DP As DetectionPath)
            Dim X0 As Double, Y0 As Double
            Dim X1o As Double, y1o As Double
            Dim X2o As Double, Y2o As Double
            Dim xL As Double, yL As Double
            Dim xL2 As Double, yL2 As Double
            Dim xR2 As Double, yR2 As Double
            Dim xR As Double, yR As Double
            Dim XL3 As Double, yL3 As Double
            Dim XR3 As Double, yR3 As Double
            Dim PTa As Point, PTb As Point, PTc As Point, PTd As Point, PTe As Point, PTf As Point
            Dim HalfTick As Double
            Dim RectLoc1 As PointF = New PointF
            Dim RectLoc2 As PointF = New PointF
            ' Font size in points; the font only measures MyText and is disposed in Finally.
            Dim E = 8
            Dim MyFont As Font = New Font("Arial", E)
            HalfTick = MyTick / 2


            Try
                ' Arrow tip, pulled back from (x1, y1) by MyOffset along THETA1; the callers in
                ' this class pass 0, so the tip is the load point.
                X0 = x1 - MyOffset * Math.Cos(THETA1)
                Y0 = y1 - MyOffset * Math.Sin(THETA1)
                ' cos(π/2 - θ) = sin θ and sin(π/2 - θ) = cos θ, so X1o/y1o and X2o/Y2o lie
                ' HalfTick pixels either side of the tip, perpendicular to the leader.
                X1o = X0 + HalfTick * Math.Cos(Math.PI / 2 - THETA1)
                y1o = Y0 - HalfTick * Math.Sin(Math.PI / 2 - THETA1)
                X2o = X0 - HalfTick * Math.Cos(Math.PI / 2 - THETA1)
                Y2o = Y0 + HalfTick * Math.Sin(Math.PI / 2 - THETA1)

                ' Barb ends, HalfTick further back along the leader. With θ = 0, tip (100, 50) and
                ' HalfTick 4, the barbs are at (96, 46) and (96, 54).
                xL = X1o - HalfTick * Math.Cos(THETA1)
                yL = y1o - HalfTick * Math.Sin(THETA1)
                XL3 = X2o - HalfTick * Math.Cos(THETA1)
                yL3 = Y2o - HalfTick * Math.Sin(THETA1)

                ' Far end of the leader, where the text box is attached.
                xL2 = X0 - MyLength * Math.Cos(THETA1)
                yL2 = Y0 - MyLength * Math.Sin(THETA1)
                PTa.X = CInt(X0) : PTa.Y = CInt(Y0)
                PTc.X = CInt(X1o) : PTc.Y = CInt(y1o)
                PTd.X = CInt(xL) : PTd.Y = CInt(yL)
                PTe.X = CInt(X2o) : PTe.Y = CInt(Y2o)
                PTf.X = CInt(XL3) : PTf.Y = CInt(yL3)
                PTb.X = CInt(xL2) : PTb.Y = CInt(yL2)


                Dim tWidth As Double, tHeight As Double, x2a As Double
                Dim y2b As Double, y0a As Double
                Dim x1a As Double, y1a As Double
                ' Text size in pixels on g; tWidth is half the width plus 2 and tHeight the full
                ' height.
                Dim TextSize As SizeF = g.MeasureString(MyText, MyFont)
                tWidth = TextSize.ToPointF.X * 0.5 + 2
                tHeight = TextSize.ToPointF.Y

                Dim mySlope As Double
                Dim switch As Integer
                ' The slope in pixel space picks the box layout. A vertical leader (equal x) skips
                ' this and is handled by the rounded test below.
                If X0 <> xL2 Then
                    mySlope = (Y0 - yL2) / (X0 - xL2)
                    ' Near-horizontal leader (|slope| < 1). When the tip is right of the far end,
                    ' the box goes left of it and switch is 1; otherwise switch stays 0.
                    If mySlope < 1 And mySlope > -1 Then
                        If X0 > xL2 Then
                            x1a = xL2 - MyTick / 2 - tWidth
                            y1a = yL2 - tHeight / 2
                            x2a = xL2 + tWidth
                            y2b = yL2 + tHeight * 2
                            switch = 1
                        Else
                            x1a = xL2 + MyTick / 2
                            y1a = yL2 - tHeight / 2
                            x2a = xL2 + tWidth
                            y2b = yL2 + tHeight * 2
                        End If
                    End If
                    ' Steep leaders center the box on the far end's x and place it above that
                    ' point.
                    If Math.Abs(mySlope) >= 1 Then
                        If Y0 >= yL2 Then
                            x1a = xL2 - tWidth / 2
                            y1a = yL2 - HalfTick - tHeight
                            x2a = x1a + tWidth
                            y2b = y0a + tHeight * 2
                        Else
                            x1a = xL2 - tWidth / 2
                            y1a = yL2 - HalfTick - tHeight
                            x2a = x1a + tWidth
                            y2b = y0a + tHeight * 2
                        End If
                    End If
                End If
                ' Rounding to 2 decimals catches leaders that are vertical apart from
                ' floating-point noise. The box is centered horizontally, above the end when the
                ' tip is lower on screen and below it otherwise.
                If Math.Round(X0, 2) = Math.Round(xL2, 2) Then
                    If Y0 >= yL2 Then
                        x1a = xL2 - tWidth / 2
                        y1a = yL2 - HalfTick - tHeight
                        x2a = x1a + tWidth
                        y2b = y0a + tHeight * 2
                    Else
                        x1a = xL2 - tWidth / 2
                        y1a = yL2 + HalfTick
                        x2a = x1a + tWidth
                        y2b = y0a + tHeight * 2
                    End If
                End If

                RectLoc1.X = x1a
                RectLoc1.Y = y1a
                RectLoc2.X = x2a
                RectLoc2.Y = y2b
                ' From here x2a is the full text width plus 2, the box width used by the switch 1
                ' layout.
                x2a = TextSize.ToPointF.X + 2

                ' Eleven vertices: tip, lower barb, shaft edge, box corners (3 to 8), the other
                ' shaft edge and the upper barb.
                ReDim PTS(10)
                Dim fff As Double = 2
                ' Starts 2 px beyond the tip along THETA1 so clicks right at the tip still hit.
                PTS(0).X = CInt(PTa.X + fff * Math.Cos(THETA1))
                PTS(0).Y = CInt(PTa.Y + fff * Math.Sin(THETA1))

                ' Lower barb pushed 2 px outward; PTS(2) then comes back HalfTick - 2 toward the
                ' axis, where the shaft band begins. For θ = 0 with PTf (96, 54) that gives (96,
                ' 56) then (96, 52).
                PTS(1).X = CInt(PTf.X - fff * Math.Sin(THETA1))
                PTS(1).Y = CInt(PTf.Y + fff * Math.Cos(THETA1))


                PTS(2).X = CInt(PTf.X + (HalfTick - 2) * Math.Sin(THETA1))
                PTS(2).Y = CInt(PTf.Y - (HalfTick - 2) * Math.Cos(THETA1))

                ' switch selects how the box is stitched to the shaft end; it can only be 0 or 1
                ' because it is only assigned 1 above.
                Select Case switch
                    Case 0
                        ' Layout 0: from the shaft end go to x1a - 5, up by tHeight + 2, right by
                        ' twice tWidth (the full text width plus 4), then back down and in to the
                        ' shaft's other edge.
                        PTS(3).X = PTb.X - fff * Math.Sin(THETA1) : PTS(3).Y = PTb.Y
                        PTS(4).X = CInt(x1a - 5)
                        PTS(4).Y = PTS(3).Y
                        PTS(5).X = PTS(4).X : PTS(5).Y = CInt(PTS(4).Y - tHeight - fff)
                        PTS(6).X = CInt(PTS(5).X + 2 * tWidth) : PTS(6).Y = PTS(5).Y
                        PTS(7).X = PTS(6).X : PTS(7).Y = PTS(3).Y
                        PTS(8).X = PTb.X + (fff) * Math.Sin(THETA1) : PTS(8).Y = PTS(3).Y
                    ' Layout 1, box left of the leader end. With θ = 0 and the end at y 50, the
                    ' shaft edges are y 52 and 48, and the box spans text width + 2 leftward, from
                    ' y 50 - tHeight/2 to 50 + tHeight/2.
                    Case 1
                        PTS(3).X = PTb.X
                        PTS(3).Y = CInt(PTb.Y + fff * Math.Cos(THETA1))
                        PTS(4).X = PTS(3).X
                        PTS(4).Y = CInt(y1a + tHeight)
                        PTS(5).X = CInt(PTS(4).X - x2a)
                        PTS(5).Y = PTS(4).Y
                        PTS(6).X = PTS(5).X : PTS(6).Y = CInt(y1a)
                        PTS(7).X = PTS(3).X : PTS(7).Y = PTS(6).Y
                        PTS(8).X = PTS(3).X
                        PTS(8).Y = CInt(PTb.Y - fff * Math.Cos(THETA1))
                End Select

                ' Upper barb, 2 px outside the barb end PTd; PTS(9) is HalfTick back toward the
                ' axis, closing the shaft's other edge. For the θ = 0 example these are (96, 44)
                ' and (96, 48).
                PTS(10).X = PTd.X + fff * Math.Sin(THETA1) : PTS(10).Y = PTd.Y - fff * Math.Cos(THETA1)
                PTS(9).X = PTS(10).X - HalfTick * Math.Sin(THETA1) : PTS(9).Y = PTS(10).Y + HalfTick * Math.Cos(THETA1)

                ' Replaces GRP only when every step above succeeded; an exception earlier is
                ' swallowed and leaves the previous outline in place.
                GRP.Reset() : GRP.AddLines(PTS) : GRP.CloseFigure()
            Catch ex As Exception
            Finally
                ' The measuring font is released on both the success and failure paths.
                MyFont.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Routes surface surcharges to the ground-following outline and all others to the
        ''' two-point strip. Any exception is swallowed, leaving GRP unchanged.
        ''' </summary>
        Public Sub GenerateFromSurcharge(ByRef MySU As Surcharge, ByRef ST As StageHolder, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                         ByRef MyI As ProjectInformation, ByVal SCLload As Double,
                                         ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath)
            Try
                If MySU.IsSurface Then
                    GenerateFromSurfaceSurcharge(MySU, ST, MyStage, MyG, MyI, SCLload, Xo, Yo, DP)
                Else
                    GenerateFromSurchargeGeneral(MySU, ST, MyStage, MyG, MyI, SCLload, Xo, Yo, DP)
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Outlines a surcharge that follows the ground surface between X1 and X2. Every surface
        ''' vertex in that span becomes a base point, with a load interpolated linearly between the
        ''' end values. The polygon is the ground edge plus the load-offset edge in reverse.
        ''' </summary>
        Public Sub GenerateFromSurfaceSurcharge(ByRef MySU As Surcharge, ByRef ST As StageHolder, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                                ByRef MyI As ProjectInformation, ByVal SCLload As Double,
                                                ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath)
            Dim qx As Double, qz As Double
            Dim x1 As Double, y1 As Double, Dist As Double
            Dim qX2 As Double, qZ2 As Double
            Dim XsK() As Double, YsK() As Double, qX1() As Double
            Dim qZ1() As Double, SCLdist As Double
            Dim maxLoad As Double, DiffX As Double, DiffZ As Double
            Dim Dx As Double, dz As Double
            Dim i As Integer, ii As Integer
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim DxScaleX As Double, DxScaleY As Double
            Dim XminDr As Double, ymaxDr As Double
            Dim iNo As Integer = 0
            Dim ptNo As Integer
            Dim SCLload1 As Double = SCLload
            Dim Xdr As Double, Ydr As Double
            Dim Xdr1 As Integer, ydr1 As Integer
            Dim xdr2 As Integer, ydr2 As Integer
            Dim xP As Integer, yP As Integer
            Dim DXs = 1
            Dim DZs = -1
            xP = Xo + (MySU.X1 - MyG.Xmin) * DXs * ScaleX
            yP = Yo + (MySU.Q(0).Z1 - MyG.Ymax) * DZs * ScaleY
            Dim XR() As Integer, YR() As Integer, XR1() As Integer, YR1() As Integer

            ' Each array starts with one slot for the X1 start point and grows with ReDim Preserve
            ' as vertices are found.
            ReDim qX1(0)
            ReDim qZ1(0)
            ReDim XsK(0)
            ReDim YsK(0)

            ' Every vertex's elevation and end loads come from the MyStage entry of Q.
            If MySU.IsSurface Then
                XsK(0) = MySU.X1
                YsK(0) = MySU.Q(MyStage).Z1
                qX1(0) = MySU.Q(MyStage).qX1
                qZ1(0) = MySU.Q(MyStage).qZ1

                ' The loop below stops at ptNo - 1, so SurfaceL's final point is not tested; the
                ' X2 end is appended separately afterwards.
                ptNo = ST.S(MyStage).SurfaceL.GetUpperBound(0)
                Try
                    ' Load gradient per unit of x along the surcharge. With qZ1 = 100, qZ2 = 200,
                    ' X1 = 0 and X2 = 10, DiffZ = 10.
                    DiffZ = MySU.Q(MyStage).qZ2 - MySU.Q(MyStage).qZ1
                    DiffZ = DiffZ / (MySU.X2 - MySU.X1)
                Catch ex As Exception
                    DiffZ = 0
                End Try
                Try
                    DiffX = MySU.Q(MyStage).qX2 - MySU.Q(MyStage).qX1
                    DiffX = DiffX / (MySU.X2 - MySU.X1)
                Catch ex As Exception
                    DiffX = 0
                End Try

                ' Surface points inside [X1, X2], ends included, are added in array order, so the
                ' order of SurfaceL decides the outline order.
                For i = 0 To ptNo - 1
                    x1 = ST.S(MyStage).SurfaceL(i).X
                    y1 = ST.S(MyStage).SurfaceL(i).Y
                    If x1 >= MySU.X1 And x1 <= MySU.X2 Then
                        iNo = iNo + 1
                        ReDim Preserve XsK(iNo), YsK(iNo), qX1(iNo), qZ1(iNo)
                        XsK(iNo) = x1
                        YsK(iNo) = y1
                        ' Linear interpolation from the X1 value; in the example a point at x = 4
                        ' carries 100 + 10·4 = 140.
                        qZ1(iNo) = MySU.Q(MyStage).qZ1 + DiffZ * (x1 - MySU.X1)
                        qX1(iNo) = MySU.Q(MyStage).qX1 + DiffX * (x1 - MySU.X1)

                    End If
                Next i
                ' The X2 end is always added last with its own elevation Z2 and end loads, so even
                ' with no interior vertices the outline has two base points.
                iNo = iNo + 1

                ReDim Preserve XsK(iNo), YsK(iNo), qX1(iNo), qZ1(iNo)
                XsK(iNo) = MySU.X2
                YsK(iNo) = MySU.Q(MyStage).Z2
                qZ1(iNo) = MySU.Q(MyStage).qZ2
                qX1(iNo) = MySU.Q(MyStage).qX2
                ReDim XR(iNo), YR(iNo), XR1(iNo), YR1(iNo)
                ' Base points use the same pixel mapping as the supports, with elevation flipped
                ' against MyG.Ymax.
                For i = 0 To iNo
                    XR(i) = Xo + (XsK(i) - MyG.Xmin) * ScaleX
                    YR(i) = Yo + (MyG.Ymax - YsK(i)) * ScaleY
                    ' The load edge is offset by load times SCLload pixels. A positive qZ moves it
                    ' up on screen and a positive qX moves it left; a load of 140 with SCLload 0.2
                    ' rises 28 px.
                    XR1(i) = XR(i) - qX1(i) * SCLload1
                    YR1(i) = YR(i) - qZ1(i) * SCLload1
                    ' Where both load components round to no offset, the top point is lifted 2 px
                    ' so the polygon keeps some thickness to click on.
                    If XR1(i) = XR(i) And YR1(i) = YR(i) Then
                        YR1(i) = YR(i) - 2
                    End If
                Next i
                ' Polygon of 2·(iNo + 1) points: base points first, then load points in reverse.
                ReDim PTS(iNo * 2 + 1)
                For i = 0 To iNo
                    PTS(i).X = XR(i) : PTS(i).Y = YR(i)
                Next i
                ' Index 2·iNo + 1 - i puts load point iNo right after the last base point and load
                ' point 0 last. With iNo = 2: PTS(3) = load 2, PTS(4) = load 1, PTS(5) = load 0.
                For i = iNo To 0 Step -1
                    PTS(iNo + iNo + 1 - i).X = XR1(i)
                    PTS(iNo + iNo + 1 - i).Y = YR1(i)
                Next i

                GRP.Reset()
                GRP.AddLines(PTS)
                GRP.CloseFigure()
                ' The anchor is the surcharge's start: pixel of the first base point, model X1 and
                ' the stage's Z1.
                DP.Handle.X = XR(0)
                DP.Handle.Y = YR(0)
                DP.ActualX = MySU.X1
                DP.ActualY = MySU.Q(MyStage).Z1
            End If
        End Sub

        ''' <summary>
        ''' Outlines a non-surface surcharge as a four-point strip between its two end points and
        ''' their load-offset counterparts, ignoring the ground profile.
        ''' </summary>
        Public Sub GenerateFromSurchargeGeneral(ByRef MySU As Surcharge, ByRef ST As StageHolder, ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                                ByRef MyI As ProjectInformation, ByVal SCLload As Double,
                                                ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath)
            Dim qx As Double, qz As Double
            Dim x1 As Double, y1 As Double, Dist As Double
            Dim qX2 As Double, qZ2 As Double
            Dim SCLdist As Double
            Dim maxLoad As Double
            Dim Dx As Double, dz As Double
            Dim i As Integer, ii As Integer
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim DxScaleX As Double, DxScaleY As Double
            Dim XminDr As Double, ymaxDr As Double
            Dim iNo As Integer = 0
            Dim ptNo As Integer
            Dim SCLload1 As Double = SCLload
            Dim Xdr As Double, Ydr As Double
            Dim Xdr1 As Integer, ydr1 As Integer
            Dim xdr2 As Integer, ydr2 As Integer
            Dim xP As Integer, yP As Integer
            Dim DXs = 1
            Dim DZs = -1
            xP = Xo + (MySU.X1 - MyG.Xmin) * DXs * ScaleX
            yP = Yo + (MySU.Q(0).Z1 - MyG.Ymax) * DZs * ScaleY

            Dim Ivalid As Boolean = MySU.Q(MyStage).IsActive
            Dim XR() As Integer, YR() As Integer, XR1() As Integer, YR1() As Integer
            ' Two slots for the start and end; they stay zero unless the branch below fills them.
            Dim XsK(1) As Double, YsK(1) As Double, qX1(1) As Double, qZ1(1) As Double
            ' When reached through GenerateFromSurcharge, IsSurface is False, so this branch runs.
            If MySU.IsOnWall Or MySU.IsSurface = False Then
                XsK(0) = MySU.X1
                YsK(0) = MySU.Q(MyStage).Z1
                qX1(0) = MySU.Q(MyStage).qX1
                qZ1(0) = MySU.Q(MyStage).qZ1

                ptNo = ST.S(MyStage).SurfaceL.GetUpperBound(0)

                XsK(1) = MySU.X2
                YsK(1) = MySU.Q(MyStage).Z2
                qZ1(1) = MySU.Q(MyStage).qZ2
                qX1(1) = MySU.Q(MyStage).qX2
            End If
            ' iNo is fixed at 1, so the same assembly code as the surface version yields exactly
            ' four points: start, end, end offset, start offset.
            iNo = 1
            ReDim XR(iNo), YR(iNo), XR1(iNo), YR1(iNo)
            For i = 0 To iNo
                XR(i) = Xo + (XsK(i) - MyG.Xmin) * ScaleX
                YR(i) = Yo + (MyG.Ymax - YsK(i)) * ScaleY
                ' Load offset in pixels, same sign rules and 2 px minimum lift as the surface
                ' version.
                XR1(i) = XR(i) - qX1(i) * SCLload1
                YR1(i) = YR(i) - qZ1(i) * SCLload1
                If XR1(i) = XR(i) And YR1(i) = YR(i) Then
                    YR1(i) = YR(i) - 2
                End If
            Next i

            ' Ordering: base start, base end, offset end, offset start, then closed.
            ReDim PTS(iNo * 2 + 1)
            For i = 0 To iNo
                PTS(i).X = XR(i) : PTS(i).Y = YR(i)
            Next i
            For i = iNo To 0 Step -1
                PTS(iNo + iNo + 1 - i).X = XR1(i)
                PTS(iNo + iNo + 1 - i).Y = YR1(i)
            Next i

            GRP.Reset()
            GRP.AddLines(PTS)
            GRP.CloseFigure()
        End Sub
        ''' <summary>
        ''' Outlines a line load as an arrow leader whose length is proportional to the stage's
        ''' resultant force and whose direction comes from its components. The load point goes into
        ''' DP as the anchor.
        ''' </summary>
        Public Sub GenerateFromLineLoad(ByRef g As Graphics, ByVal MyL As LineLoad, ByVal MyStage As Integer,
                                        ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                        ByVal SCLLOAD As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath)
            Dim Xmin As Integer, yPlus As Integer
            Dim EWT As Integer
            Dim c As Double = SCLLOAD
            Dim MyScale As Double
            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim SOLIDBRUSH As SolidBrush = New SolidBrush(Color.Red)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            EWT = 8
            PEN1.Width = 1


            ' Pixel position of the load point from its X and the stage's Z.
            Xmin = Xo + (MyL.X - MyG.Xmin) * ScaleX
            yPlus = Yo + (MyG.Ymax - MyL.Z(MyStage)) * ScaleY
            PEN1.Color = Drawing.Color.Red
            Dim MyAngle As Double
            ' If FindAnglefromX throws, MyAngle stays 0 and the leader is drawn horizontal.
            Try
                MyAngle = FindAnglefromX(MyL.Px(MyStage), MyL.Pz(MyStage), 0, 0)
            Catch Myex As Exception
            End Try

            Dim s As Double

            If MyL.Pz(MyStage) = 0 Then
                'lineload in direction x
                s = MyL.Px(MyStage)
            End If
            ' Resultant magnitude rounded to 3 decimals. Px = 3 and Pz = 4 give 5, and with
            ' SCLLOAD 10 the leader is 50 px long.
            MyScale = Math.Round((MyL.Px(MyStage) ^ 2 + MyL.Pz(MyStage) ^ 2) ^ 0.5, 3)
            DP.ActualX = MyL.X
            DP.ActualY = MyL.Z(MyStage)
            ' The anchor is the load point itself, not the far end of the leader.
            DP.Handle.X = Xmin
            DP.Handle.Y = yPlus
            ' Zero offset puts the arrow tip on the load point; tick 8 gives a 4-pixel barb
            ' half-size; the label is the rounded magnitude.
            GenerateFromLeader(g, Xmin, yPlus, MyScale * c, MyAngle, EWT, 0, CStr(MyScale), DP)
            PEN1.Dispose() : SOLIDBRUSH.Dispose()
        End Sub
        ''' <summary>
        ''' Same leader outline as GenerateFromLineLoad, for a load group on a pile. The arrow
        ''' direction is turned by the pile's inclination as it appears on screen.
        ''' </summary>
        Public Sub GenerateFromLoadGroup(ByRef g As Graphics, ByVal MyL As LoadGroup, ByVal MyStage As Integer,
                                         ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                         ByVal SCLLOAD As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath,
                                         ByRef MySP As Helical_Pile)
            Dim Xmin As Integer, yPlus As Integer
            Dim EWT As Integer
            Dim c As Double = SCLLOAD
            Dim MyScale As Double
            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim SOLIDBRUSH As SolidBrush = New SolidBrush(Color.Red)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            EWT = 8
            PEN1.Width = 1
            Xmin = Xo + (MyL.X - MyG.Xmin) * ScaleX
            yPlus = Yo + (MyG.Ymax - MyL.Z) * ScaleY
            PEN1.Color = Drawing.Color.Red
            Dim MyAngle As Double
            Try
                ' Base direction from the stage's TotalLoadXmax and TotalLoadZcomp; an exception
                ' leaves MyAngle at 0 and skips the tilt.
                MyAngle = FindAnglefromX(MyL.TotalLoadXmax(MyStage), MyL.TotalLoadZcomp(MyStage), 0, 0)
                ' Adds the pile tilt, corrected for unequal axis scales: atan(tan(90° -
                ' Angle)·ScaleX/ScaleY). A vertical pile (Angle 90) adds nothing; Angle 45 with
                ' equal scales adds π/4.
                MyAngle = MyAngle + Math.Atan(Math.Tan(Math.PI / 2 - MySP.Angle * Math.PI / 180) * MyG.ScaleX / MyG.ScaleY)
            Catch Myex As Exception
            End Try
            Dim s As Double
            ' Leader length and label use the rounded resultant of the two stage totals.
            MyScale = Math.Round((MyL.TotalLoadXmax(MyStage) ^ 2 + MyL.TotalLoadZcomp(MyStage) ^ 2) ^ 0.5, 3)
            DP.ActualX = MyL.X
            DP.ActualY = MyL.Z
            DP.Handle.X = Xmin
            DP.Handle.Y = yPlus
            GenerateFromLeader(g, Xmin, yPlus, MyScale * c, MyAngle, EWT, 0, CStr(MyScale), DP)
            PEN1.Dispose() : SOLIDBRUSH.Dispose()
        End Sub

        ''' <summary>
        ''' Outlines one trapezoidal distributed load from MyLoads along the side of a pile. Loads
        ''' are scaled against the largest component of all combinations in the group, and the
        ''' trapezoid is rotated with the pile's inclination.
        ''' </summary>
        Public Sub GenerateFromLoadGroupTrap(ByRef g As Graphics, ByVal myloadsIndex As Integer,
                                             ByRef MyLoads As TrapLoadGroup,
                                             ByVal MyStage As Integer, ByRef MyG As GraphSetting,
                                             ByRef MyI As ProjectInformation,
                                             ByVal SCLLOAD As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath,
                                             ByRef MySP As Helical_Pile)
            Dim i As Integer
            ' The combination being outlined; the rest of the group is used only for the common
            ' scale.
            Dim MyL = MyLoads.Combinations(myloadsIndex)

            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim SOLIDBRUSH As SolidBrush = New SolidBrush(Color.Red)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim loadScale As Double
            PEN1.Width = 1
            Dim n As Integer

            Dim DrawREVX As Integer : Dim DrawREVY As Integer
            Dim MinX As Single : Dim MinZ As Single
            Dim RotationX As Single
            ' Rotation from vertical in degrees; a vertical pile (Angle 90) gives 0.
            RotationX = 90 - MySP.Angle
            ' Reversed axes flip the sign of local x and measure from the opposite limit.
            If MyG.ReverseX = False Then
                DrawREVX = 1 : MinX = MyG.Xmin
            Else
                DrawREVX = -1 : MinX = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                DrawREVY = 1 : MinZ = MyG.Ymin
            Else
                DrawREVY = -1 : MinZ = MyG.Ymax
            End If


            Dim LLrad As Single
            Dim LLpathsThickness As Single
            ' Widest cross-section dimension, which sets how far from the axis the loaded face
            ' lies. Helical piles compare shaft, grout, external pipe and external RC dimensions.
            Select Case MySP.GeneralType
                Case = System_Type.Helical  'general type
                    LLrad = 0
                    LLrad = Math.Max(LLrad, MOD_3D_Project.HelicalAnchors(MySP.Index).Dp)
                    If MySP.ShaftIsGrouted Then
                        LLrad = Math.Max(LLrad, MySP.ShaftGroutDiameter)
                    End If
                    If MOD_3D_Project.HelicalAnchors(MySP.Index).HasExternalPipe Then
                        LLrad = Math.Max(LLrad, MOD_3D_Project.HelicalAnchors(MySP.Index).ExternalPipe.Dp)
                    End If
                    If MOD_3D_Project.HelicalAnchors(MySP.Index).HasExternalRC Then
                        LLrad = Math.Max(LLrad, MOD_3D_Project.HelicalAnchors(MySP.Index).RC.H)
                    End If
                ' Non-helical piles use the largest getD over all entries in MySP.Li.
                Case = System_Type.Nonhelical
                    LLrad = 0

                    For i = 1 To MySP.Li.Count
                        If MOD_3D_Project.NonHelicalSections(MySP.Li(i - 1).NonHelicalIndex).getD > LLrad Then
                            LLrad = MOD_3D_Project.NonHelicalSections(MySP.Li(i - 1).NonHelicalIndex).getD
                        End If
                    Next
                Case = System_Type.StoneColumn
                    LLrad = 0
                    For i = 1 To MySP.Li.Count
                        If MOD_3D_Project.Project3D.StoneColumnSections(MySP.Li(i - 1).NonHelicalIndex).D > LLrad Then
                            LLrad = MOD_3D_Project.Project3D.StoneColumnSections(MySP.Li(i - 1).NonHelicalIndex).D
                        End If
                    Next
                    ' Only the stone column width is multiplied by ConvLD here.
                    LLrad = LLrad * MyI.ConvLD

            End Select
            ' Largest absolute start or end component of any combination, read at stage 0 for
            ' combinations that are the same in all stages. It is the common divisor, so every
            ' combination in a group is drawn to one scale.
            Dim max As Single
            For i = 0 To MyLoads.Combinations.Count - 1
                If MyLoads.Combinations(i).IsSameAllStages Then
                    n = 0
                Else
                    n = MyStage
                End If
                max = Math.Max(max, Math.Max(Math.Max(Math.Max(Math.Abs(MyLoads.Combinations(i).Qxf(n)), Math.Abs(MyLoads.Combinations(i).Qxs(n))), Math.Abs(MyLoads.Combinations(i).Qzf(n))), Math.Abs(MyLoads.Combinations(i).Qzs(n))))
            Next
            ' Stage index used for this combination's values, chosen by the same rule as in the
            ' scan above.
            If MyL.IsSameAllStages Then
                n = 0
            Else
                n = MyStage
            End If
            ' Four corners; if the load is not active at this stage they stay at (0,0), and GRP
            ' becomes a degenerate path with no area.
            ReDim PTS(3)
            If MyL.IsActive(n) Or MyL.IsSameAllStages Then
                Dim ScaleLoadMax As Single
                Dim MyDX As Single
                Dim RotatedX As Single
                Dim RotatedZ As Single
                ' Pixel-space cap for the largest load: the larger of the pile width and 60 px in
                ' model units, halved. 60/ConvDX/ScaleX·ConvDX/2 = 30/ScaleX, so the largest load
                ' spans at least 30 px.
                ScaleLoadMax = Math.Max(LLrad, 60 / MyI.ConvDX / ScaleX) * MyI.ConvDX / 2
                PEN1.Color = Color.Red
                ' Local x: the loaded face at half the pile width, then minus the scaled start
                ' x-load. A load equal to max moves a full ScaleLoadMax away.
                MyDX = -LLrad * MyI.ConvDX / 2 * DrawREVX - ScaleLoadMax * MyL.Qxs(n) / max
                RotatedX = MyDX
                RotatedZ = MyL.Li(n) - MySP.Z - ScaleLoadMax * MyL.Qzs(n) / max
                ' Rotates the local (x, z) point by RotationX and adds the origin of the model x
                ' axis. The same formula is used for all four corners.
                PTS(0).X = CInt(Xo + (-MinX) * DrawREVX * ScaleX + RotatedX * ScaleX * Math.Cos(RotationX / 180 * Math.PI) - RotatedZ * ScaleX * Math.Sin(RotationX / 180 * Math.PI))
                PTS(0).Y = CInt(Yo + (-MinZ) * DrawREVY * ScaleY + RotatedZ * ScaleY * Math.Cos(RotationX / 180 * Math.PI) + RotatedX * ScaleX * Math.Sin(RotationX / 180 * Math.PI))


                ' Corner on the pile face at the start distance, with no load offset.
                MyDX = -LLrad * MyI.ConvDX / 2 * DrawREVX
                RotatedX = MyDX
                RotatedZ = MyL.Li(n) - MySP.Z
                PTS(1).X = CInt(Xo + (-MinX) * DrawREVX * ScaleX + RotatedX * ScaleX * Math.Cos(RotationX / 180 * Math.PI) - RotatedZ * ScaleX * Math.Sin(RotationX / 180 * Math.PI))
                PTS(1).Y = CInt(Yo + (-MinZ) * DrawREVY * ScaleY + RotatedZ * ScaleY * Math.Cos(RotationX / 180 * Math.PI) + RotatedX * ScaleX * Math.Sin(RotationX / 180 * Math.PI))


                ' Outer corner at the end distance, offset by the end loads Qxf and Qzf. It goes
                ' into PTS(3) so the corners run outer start, face start, face end, outer end.
                MyDX = -LLrad * MyI.ConvDX / 2 * DrawREVX - ScaleLoadMax * MyL.Qxf(n) / max
                RotatedX = MyDX
                RotatedZ = MyL.Lf(n) - MySP.Z - ScaleLoadMax * MyL.Qzf(n) / max
                PTS(3).X = CInt(Xo + (-MinX) * DrawREVX * ScaleX + RotatedX * ScaleX * Math.Cos(RotationX / 180 * Math.PI) - RotatedZ * ScaleX * Math.Sin(RotationX / 180 * Math.PI))
                PTS(3).Y = CInt(Yo + (-MinZ) * DrawREVY * ScaleY + RotatedZ * ScaleY * Math.Cos(RotationX / 180 * Math.PI) + RotatedX * ScaleX * Math.Sin(RotationX / 180 * Math.PI))


                MyDX = -LLrad * MyI.ConvDX / 2 * DrawREVX
                RotatedX = MyDX
                RotatedZ = MyL.Lf(n) - MySP.Z
                PTS(2).X = CInt(Xo + (-MinX) * DrawREVX * ScaleX + RotatedX * ScaleX * Math.Cos(RotationX / 180 * Math.PI) - RotatedZ * ScaleX * Math.Sin(RotationX / 180 * Math.PI))
                PTS(2).Y = CInt(Yo + (-MinZ) * DrawREVY * ScaleY + RotatedZ * ScaleY * Math.Cos(RotationX / 180 * Math.PI) + RotatedX * ScaleX * Math.Sin(RotationX / 180 * Math.PI))

            End If
            ' The path is rebuilt even when the load is inactive, replacing any earlier outline
            ' with the zero-point shape.
            GRP.Reset() : GRP.AddLines(PTS) : GRP.CloseFigure()
            PEN1.Dispose() : SOLIDBRUSH.Dispose()
        End Sub

        ''' <summary>
        ''' Outlines a plotted data point as a small diamond. When X or Y values are shown, the
        ''' outline also takes in a box above the point sized to the label text, so clicking the
        ''' label selects the point.
        ''' </summary>
        Public Sub GenerateFromPoint(ByRef g As Graphics, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting,
                                     ByRef Xval As Double, ByRef Yval As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath)

            Dim Xp As Integer, yP As Integer
            Dim MarkX As Integer, MarkY As Integer
            Dim DXs = 1 'MyG.ReverseX
            Dim DZs = -1 'MyG.ReverseY
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim iX As Integer, IY As Integer
            Dim Xmin As Double, Yminmax As Double
            Dim MyFont As Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
            Dim myBrush As SolidBrush = New SolidBrush(Color.Black)
            Dim DLogOffset As Double
            ' Log-scale x offset: log10 of the axis minimum, used only when that minimum is at
            ' least 10; otherwise 0. Xmin = 100 gives 2.
            If MyG.Xmin >= 10 Then
                DLogOffset = Math.Log(MyG.Xmin, 10)
            End If

            Dim ShowTx As Boolean = False
            Xp = MyD.MarkSize + 5 : yP = Xp

            Try
                ' IY holds the x direction sign and Xmin the x origin; DXs and Yminmax do the same
                ' for y.
                If MyG.ReverseX = False Then
                    IY = 1 : Xmin = MyG.Xmin
                Else
                    IY = -1 : Xmin = MyG.Xmax
                End If
                If MyG.ReverseY = False Then
                    DXs = 1 : Yminmax = MyG.Ymin
                Else
                    DXs = -1 : Yminmax = MyG.Ymax
                End If


                ' Linear x position from the chosen limit.
                Xp = Xo + (Xval - Xmin) * IY * ScaleX
                ' On a log x axis the position counts decades from the offset: Xval = 1000 with
                ' Xmin = 100 lands one ScaleX to the right of Xo.
                If MyG.LogScaleX Then
                    Xp = Xo + (Math.Log(Xval, 10) - DLogOffset) * IY * ScaleX
                End If

                ' Unlike the model-view mapping, y is not flipped here: with ReverseY off, a
                ' larger value gives a larger pixel y.
                yP = Yo + (Yval - Yminmax) * DXs * ScaleY
                DP.ActualX = Xval
                DP.ActualY = Yval

                If MyD.ShowXvalues Or MyD.ShowYvalues Then
                    ShowTx = True
                End If
                If MyD.MarkStyle = 0 Then
                    MarkX = Xp + 1 : MarkY = yP + 1
                End If
                Dim DataSymbol As String

                ' The label string only sets the width of the label box; it depends on which of
                ' the two values are shown.
                If MyD.ShowXvalues And MyD.ShowYvalues Then
                    DataSymbol = "(" & CStr(Math.Round(Xval, 2)) & "," & CStr(Math.Round(Yval, 2)) & ")"
                ElseIf (Not MyD.ShowXvalues) And MyD.ShowYvalues Then
                    DataSymbol = CStr(Math.Round(Yval, 2))
                ElseIf MyD.ShowXvalues And (Not MyD.ShowYvalues) Then
                    DataSymbol = (Math.Round(Xval, 2)).ToString
                End If
                DP.Handle.X = Xp
                DP.Handle.Y = yP
                ReDim PTS(3)
                ' DLogOffset is reused as the diamond half-size, at least 2 px. MarkSize 6 gives
                ' 4.
                DLogOffset = Math.Max(MyD.MarkSize / 2 + 1, 2)
                ' Diamond vertices top, right, bottom, left. With half-size 4 around (Xp, yP):
                ' (Xp, yP-4), (Xp+4, yP), (Xp, yP+4), (Xp-4, yP).
                PTS(0).X = Xp : PTS(1).X = CInt(Xp + DLogOffset) : PTS(2).X = Xp : PTS(3).X = CInt(Xp - DLogOffset)
                PTS(0).Y = CInt(yP - DLogOffset) : PTS(1).Y = yP : PTS(2).Y = CInt(yP + DLogOffset) : PTS(3).Y = yP
                ' With a label, the outline runs from the diamond top left to Xp - 20, up to yP -
                ' 15, right by the text width, then down to the diamond-top height. CloseFigure
                ' then joins it back to the diamond's first point.
                If ShowTx Then
                    ReDim Preserve PTS(8)
                    PTS(4).X = PTS(0).X : PTS(4).Y = PTS(0).Y : PTS(5).X = Xp - 20 : PTS(5).Y = PTS(4).Y
                    Dim MySizefr As SizeF

                    MySizefr = g.MeasureString(DataSymbol, MyFont)

                    PTS(6).X = PTS(5).X : PTS(6).Y = yP - 15
                    PTS(7).X = CInt(PTS(6).X + MySizefr.ToPointF().X) : PTS(7).Y = PTS(6).Y
                    PTS(8).X = PTS(7).X : PTS(8).Y = PTS(4).Y
                End If
                GRP.Reset()
                GRP.AddLines(PTS)
                GRP.CloseFigure()
            Catch ex As Exception

            End Try
            MyFont.Dispose() : myBrush.Dispose()
        End Sub
        ''' <summary>
        ''' Outlines a plotted segment as a thin band around its two end pixels, which Offset_Path
        ''' then adjusts. The first end becomes the anchor.
        ''' </summary>
        Public Sub GenerateFromLine(ByRef g As Graphics, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting,
                                    ByRef Xval1 As Double, ByRef Yval1 As Double, ByRef Xval2 As Double, ByRef Yval2 As Double,
                                    ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath)
            Dim i As Integer
            Dim Xp1 As Integer, xP2 As Integer, Yp1 As Integer, Yp2 As Integer
            Dim X4 As Integer
            Dim DXs = 1 'MyG.ReverseX
            Dim DZs = -1 'MyG.ReverseY
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim iX As Integer, IY As Integer
            Dim Xmin As Double, Yminmax As Double
            Dim DLogOffset As Double, Dist1 As Double
            If MyG.Xmin >= 10 Then
                DLogOffset = Math.Log(MyG.Xmin, 10)
            End If
            Try
                ' Direction signs and origins are chosen as in GenerateFromPoint.
                If MyG.ReverseX = False Then
                    IY = 1 : Xmin = MyG.Xmin
                Else
                    IY = -1 : Xmin = MyG.Xmax
                End If
                If MyG.ReverseY = False Then
                    DXs = 1 : Yminmax = MyG.Ymin
                Else
                    DXs = -1 : Yminmax = MyG.Ymax
                End If
                ' First end point, linear or log x, measured from the axis limit.
                Xp1 = Xo + (Xval1 - Xmin) * IY * ScaleX
                If MyG.LogScaleX Then
                    Xp1 = Xo + (Math.Log(Xval1, 10) - DLogOffset) * IY * ScaleX
                End If


                Yp1 = Yo + (Yval1 - Yminmax) * DXs * ScaleY
                ' The second end point's pixels are measured from Xval1 and Yval1, not from the
                ' axis limits.
                xP2 = Xo + (Xval2 - Xval1) * IY * ScaleX
                If MyG.LogScaleX Then
                    xP2 = Xo + (Math.Log(Xval2, 10) - Math.Log(Xval1, 10)) * IY * ScaleX
                End If
                Yp2 = Yo + (Yval2 - Yval1) * DXs * ScaleY
                DP.ActualX = Xval1
                DP.ActualY = Yval1
                Dim p1 As Point, p2 As Point, p3 As Point, p4 As Point
                ' When the second x lies left of the first, both are shifted right by |xP2|,
                ' keeping their gap. Xp1 = 50 with xP2 = 30 becomes 80 and 60.
                If xP2 < Xp1 Then
                    Xp1 = Xp1 + Math.Abs(xP2)
                    xP2 = xP2 + Math.Abs(xP2)
                End If
                ' Same idea for y, with an extra 5 px added to both.
                If Yp2 < Yp1 Then
                    Yp1 = Yp1 + (Math.Abs(Yp2) + 5)
                    Yp2 = Yp2 + (Math.Abs(Yp2) + 5)
                End If
                DP.Handle.X = Xp1 : DP.Handle.Y = Yp1
                ' Four corners: each end point 1 px below and 1 px above, giving a 2 px band.
                Dim tempX(3), tempY(3) As Double
                tempX(0) = Xp1
                tempX(1) = xP2
                tempX(2) = xP2
                tempX(3) = Xp1

                tempY(0) = Yp1 + 1
                tempY(1) = Yp2 + 1
                tempY(2) = Yp2 - 1
                tempY(3) = Yp1 - 1
                Try
                    Dim ThicknessAdd As Double = 1
                    ' The corner arrays go into Offset_Path and come back through the same arrays
                    ' with thickness 1 before being copied into PTS.
                    Offset_Path(tempX, tempY, tempX, tempY, ThicknessAdd, True)

                    ReDim PTS(3)
                    For i = 0 To 3
                        PTS(i).X = tempX(i) : PTS(i).Y = tempY(i)
                    Next
                    ' The band is added with AddLines only; no CloseFigure follows here.
                    GRP.Reset()
                    GRP.AddLines(PTS)
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Outlines a boring for hit testing. It is either a thin column at the boring's x with a
        ''' name tab above it, or, when shown on the side, a wide column at the surface's left edge
        ''' whose width fits the longest soil label.
        ''' </summary>
        Public Sub GenerateFromBoringSection(ByRef g As Graphics, ByVal MyB As Boring, ByVal MyG As GraphSetting, ByVal MyN As Integer,
                                             ByRef DS As DesignSection, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath,
                                             ByRef MyFont As Font, ByRef MyFontC As Font,
                                             ByVal ShowOnSideB As Boolean, ByRef PlaceAtRightIfApplicableB As Boolean, ByRef Soils As List(Of Soil))
            Dim X0 As Integer, yo1 As Integer, yo2 As Integer, Yboring As Double
            Dim DXs = 1 'MyG.ReverseX
            Dim DZs = -1 'MyG.ReverseY
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim i As Integer
            Dim H2 As Integer = 10
            Dim Xmin As Double, Ymax As Double
            Dim Lwidth As Integer = 2
            Dim LChar As String
            Dim CC As Double = 0
            Dim CC2 As Double = 0
            Dim c As Double, fr As Double
            Dim L1 As String
            Dim INtext As Integer = 0
            Dim MaxText As Integer
            Dim ytext As Integer
            Dim MyText As String
            Dim AppendText As String
            Yboring = Math.Max(MyB.Z, MyB.EL(1))

            ' Standard mode: a 10-pixel column from the boring's first EL value down to the bottom
            ' of the view.
            If ShowOnSideB = False Then
                yo1 = Yo + (MyG.Ymax - MyB.EL(1)) * ScaleY
                yo2 = Yo + (MyG.Ymax - MyG.Ymin) * ScaleY
                ' Column centered on the boring's x by stepping back half of H2.
                X0 = Xo + (MyB.X - MyG.Xmin) * ScaleX - H2 / 2
                ' Name width in pixels; it sets the width of the tab above the column.
                Dim MyLength As Integer = CInt(g.MeasureString(MyB.Name, MyFont).ToPointF().X)
                Dim MySizefr As SizeF = g.MeasureString(MyB.Name, MyFont)
                ytext = Yo + (MyG.Ymax - MyB.EL(1)) * ScaleY
                DP.ActualX = MyB.X
                DP.ActualY = MyB.EL(1)
                ReDim PTS(7)
                ' PTS layout: 0 top-left, 1 bottom-left, 2 bottom-right, 3 top-right, 4 tab right
                ' at the top line, 5 tab top-right, 6 tab top-left, 7 tab left at the top line.
                PTS(0).X = X0 : PTS(1).X = PTS(0).X : PTS(2).X = X0 + H2 : PTS(3).X = PTS(2).X
                ' The tab runs from half the name width left of the column to half the name width
                ' right of its right edge. X0 = 100 with a 40 px name gives 80 to 130.
                PTS(6).X = CInt(PTS(0).X - MyLength / 2) : PTS(4).X = CInt(PTS(0).X + MyLength / 2 + H2)
                PTS(5).X = PTS(4).X : PTS(7).X = PTS(6).X
                ' The tab rises to 15 px above the boring top (ytext equals yo1 here).
                PTS(0).Y = yo1 : PTS(7).Y = PTS(0).Y : PTS(6).Y = ytext - 15 : PTS(5).Y = PTS(6).Y
                PTS(4).Y = PTS(0).Y : PTS(3).Y = PTS(0).Y
                ' Handle is the center of the column's top.
                DP.Handle.X = CInt(X0 + H2 / 2)
                DP.Handle.Y = yo1
                PTS(1).Y = CInt(Yo + (MyG.Ymax - MyG.Ymin) * ScaleY)
                ' If the boring top lies below the view bottom, the column bottom is clamped to
                ' the top so the rectangle does not turn inside out.
                PTS(1).Y = Math.Max(PTS(1).Y, PTS(0).Y)
                PTS(2).Y = PTS(1).Y
            Else
                ' Side mode: a panel at the x of stage 0's first SurfaceL point, its width grown
                ' to fit every label of every layer.
                Dim Layers As Integer = MyB.Nlayers
                Dim c1 As Double
                Dim fr1 As Double
                Dim F1 As String
                Dim Lb1(Layers) As String
                Dim Lb2(Layers) As String
                Dim Lb3(Layers) As String
                Dim C1Array(Layers) As Double
                Dim FrArray(Layers) As Double
                yo1 = Yo + (MyG.Ymax - MyB.EL(1)) * ScaleY
                yo2 = Math.Abs((MyG.Ymax - MyG.Ymin)) * ScaleY + Yo
                X0 = Xo + (DS.Stages(0).SurfaceL(0).X - MyG.Xmin) * ScaleX
                For i = 1 To Layers
                    ' Layers run from 1 to Nlayers, and each is mapped to Soils through
                    ' MyLayerIndex.
                    c1 = Math.Round(Soils(MyB.MyLayerIndex(i)).c, 0)
                    fr1 = Math.Round(Soils(MyB.MyLayerIndex(i)).fR, 2)
                    F1 = "c= "
                    ' For clay, the stage's UndrainedAnalysis chooses which strength the label
                    ' shows: c' with friction, Su with no friction, or Su with friction kept
                    ' unless the soil is flagged undrained.
                    If Soils(MyB.MyLayerIndex(i)).SoilType = SoilLayers.Clay Then
                        Select Case DS.Stages(MyN).UndrainedAnalysis
                            Case CLayerType.ShearStrength
                                F1 = "c'= " : c1 = Soils(MyB.MyLayerIndex(i)).c
                                fr1 = Soils(MyB.MyLayerIndex(i)).fR
                            Case CLayerType.SuPlusEffective
                                F1 = "Su=" : c1 = Soils(MyB.MyLayerIndex(i)).Su : fr1 = 0
                            Case CLayerType.UndrainedOnly
                                F1 = "Su" : c1 = Soils(MyB.MyLayerIndex(i)).Su
                                If Soils(MyB.MyLayerIndex(i)).IsUndrained Then fr1 = 0
                        End Select
                    End If
                    ' These label strings only serve to measure width; they are built the same way
                    ' for every layer.
                    Lb3(i) = "gt= " & CStr(Math.Round(Soils(MyB.MyLayerIndex(i)).gt, 3)) & " " & DS.ProjectInfo.UnitDS
                    If c1 > 0 Then Lb2(i) = F1 & CStr(Math.Round(c1, 1)) & " " & DS.ProjectInfo.UnitC
                    Lb1(i) = "Fr= " & CStr(Math.Round(fr1, 3)) & " deg"
                    ' H2 keeps the widest measured string: soil name in MyFont, the others in
                    ' MyFontC. The cohesion label counts only when c1 > 0 and the friction label
                    ' only when fr1 > 0.
                    H2 = Math.Max(H2, g.MeasureString(Soils(MyB.MyLayerIndex(i)).Name, MyFont).Width)
                    H2 = Math.Max(H2, g.MeasureString(Lb3(i), MyFontC).Width)
                    C1Array(i) = c1
                    FrArray(i) = fr1
                    If c1 > 0 Then H2 = Math.Max(H2, g.MeasureString(Lb2(i), MyFontC).Width)
                    If fr1 > 0 Then H2 = Math.Max(H2, g.MeasureString(Lb1(i), MyFontC).Width)
                Next i
                ' 20 px of padding on top of the widest label.
                H2 = H2 + 20
                ' Placing on the right shifts the panel so its right edge, not its left, is at the
                ' surface start.
                If PlaceAtRightIfApplicableB Then X0 = X0 - H2
                ReDim PTS(3)
                PTS(0).X = X0 : PTS(1).X = PTS(0).X : PTS(2).X = CInt(X0 + H2) : PTS(3).X = PTS(2).X
                ' Panel rectangle from the boring top to the view bottom, clamped as in standard
                ' mode.
                PTS(0).Y = yo1 : PTS(1).Y = Math.Max(PTS(0).Y, yo2) : PTS(2).Y = PTS(1).Y : PTS(3).Y = PTS(0).Y
            End If
            GRP.Reset()
            GRP.AddLines(PTS)
            GRP.CloseFigure()
        End Sub

        ''' <summary>
        ''' Outlines a horizontal water table as a 2-pixel band across the view, or across custom
        ''' limits. A water-drop marker is cut into its middle, and the band is built only while the
        ''' level lies between MyI.Bottom and MyI.Top.
        ''' </summary>
        Public Sub GenerateFromGroundWaterTable(ByRef g As Graphics, ByVal MyWT As GroundWaterStageData, ByVal MyST As Stage, ByVal MyStage As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                                ByRef UseCustomXLIMs As Boolean, ByRef XcL1 As Double, ByRef XcR1 As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath, ByRef DS As DesignSection)
            Dim PEN1 As Pen = New Pen(Color.DimGray)
            Dim SOLIDBRUSH As SolidBrush = New SolidBrush(Color.LightBlue)
            Dim DXs = 1 'MyG.ReverseX
            Dim DZs = -1 'MyG.ReverseY
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim Xmin As Double = MyG.Xmin, ymax As Double
            Dim xp1 As Integer, yP As Integer, xp2 As Integer, yP2 As Integer

            PEN1.Width = 1
            PEN1.Color = Color.Blue


            ' Eleven vertices: band start, marker points 1 to 4, band end pair 5 and 6, marker
            ' points 7 to 9, band start lower edge 10.
            ReDim PTS(10)
            ' Xmin equals MyG.Xmin, so xp1 is Xo and xp2 is Xo plus the full axis width.
            xp1 = Xo + (MyG.Xmin - Xmin) * DXs * ScaleX
            xp2 = Xo + (MyG.Xmax - MyG.Xmin) * DXs * ScaleX
            DP.ActualX = MyG.Xmin
            ' Custom limits replace both ends, and the anchor x becomes XcL1.
            If UseCustomXLIMs Then
                xp1 = Xo + (XcL1 - Xmin) * DXs * ScaleX
                xp2 = Xo + (XcR1 - Xmin) * DXs * ScaleX
                DP.ActualX = XcL1
            End If
            yP = Yo + (MyG.Ymax - MyWT.Z) * ScaleY
            yP2 = yP
            DP.ActualY = MyWT.Z
            ' Outside the Top..Bottom range all eleven points stay at (0,0), so nothing can be
            ' clicked.
            If Not (MyWT.Z > MyI.Top Or MyWT.Z < MyI.Bottom) Then
                ' Fills PTS 1 to 4 and 7 to 9 around the band midpoint; it must run after PTS was
                ' sized above.
                GenerateFromWaterMark(g, CInt((xp1 + xp2) / 2), CInt((yP + yP2) / 2))
                ' Band edges 1 px above and below the level line at both ends.
                PTS(0).X = xp1 : PTS(0).Y = yP - 1 : PTS(5).Y = yP - 1 : PTS(5).X = xp2 : PTS(6).X = xp2 : PTS(6).Y = yP + 1
                PTS(10).X = xp1 : PTS(10).Y = yP + 1
            End If
            ' Anchor at the band's left end on the level line.
            DP.Handle.X = xp1 : DP.Handle.Y = yP
            GRP.Reset()
            GRP.AddLines(PTS)
            GRP.CloseFigure()
            PEN1.Dispose() : SOLIDBRUSH.Dispose()
        End Sub
        ''' <summary>
        ''' Writes the water-drop marker vertices into PTS indexes 1 to 4 and 7 to 9 around (MyX,
        ''' MyY). PTS is not resized here, so it must already hold at least ten points.
        ''' </summary>
        Public Sub GenerateFromWaterMark(ByRef g As Graphics, ByVal MyX As Integer, ByVal MyY As Integer)
            Dim PEN1 As Pen = New Pen(Color.Blue)
            Dim SOLIDBRUSH As SolidBrush = New SolidBrush(Color.LightBlue)
            Dim Xp1 As Integer, Xp2 As Integer, yP1 As Integer, ypP2 As Integer
            Dim X1 As Integer, X2 As Integer, y3 As Integer, EWT As Integer

            ' EWT is the gap and spread and y3 the marker width: 4 and 20 px.
            EWT = 4
            y3 = 20

            ' With center (200, 100): top corners at x 190 and 210, y 100 - 10 - 4 = 86.
            X1 = CInt(MyX - y3 / 2)
            X2 = CInt(MyX + y3 / 2)
            yP1 = CInt(MyY - y3 / 2 - EWT)
            ypP2 = MyY - EWT

            ' Upper side: leaves the band at (MyX-1, MyY-1), rises to the two top corners and
            ' returns at (MyX+1, MyY-1), forming a triangle above the line.
            PTS(1).X = MyX - 1 : PTS(2).X = X1 : PTS(3).X = X2 : PTS(4).X = MyX + 1
            PTS(1).Y = MyY - 1 : PTS(2).Y = yP1 : PTS(3).Y = yP1 : PTS(4).Y = MyY - 1
            ' Lower side, traversed right to left: (MyX+14, MyY+1), down to (MyX, MyY+7), back up
            ' to (MyX-14, MyY+1), a shallow V under the line.
            PTS(7).X = PTS(3).X + EWT : PTS(8).X = MyX : PTS(9).X = PTS(2).X - EWT
            PTS(7).Y = MyY + 1 : PTS(8).Y = MyY + 7 : PTS(9).Y = MyY + 1
            PEN1.Dispose() : SOLIDBRUSH.Dispose()

        End Sub

        ''' <summary>
        ''' Hands a custom water surface to its own GenerateDetectionPaths, passing the first
        ''' WaterSettings entry of design section nDES.
        ''' </summary>
        Public Sub GenerateFromGroundWaterSurface(ByRef g As Graphics, ByVal MyWT As GroundWaterStageData, ByVal MyStage As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                             ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath, ByRef nDES As Integer)

            MyWT.CustomSurface.GenerateDetectionPaths(Xo, Yo, MyG, DP, Project3D.DesignSections(nDES).WaterSettings(0), nDES, g)


        End Sub

        ''' <summary>
        ''' Hands a surface line to its own GenerateDetectionPaths with the series settings and
        ''' section index.
        ''' </summary>
        Public Sub GenerateFromSurfaceLine(ByRef g As Graphics, ByVal MySL As SurfaceLine, ByVal MyStage As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                             ByRef Xo As Integer, ByRef Yo As Integer, ByRef DP As DetectionPath, ByRef nDES As Integer, ByRef MyD As DataSeriesSettings)
            MySL.GenerateDetectionPaths(Xo, Yo, MyG, DP, MyD, nDES, g)
        End Sub
        ''' <summary>
        ''' Appends a dimension arc of radius MyOffset around (x0, y0), from THETA1 to THETA2 in
        ''' radians, to the GraphicsPath g, with two tick lines at the THETA2 end. It works on the
        ''' caller's path, not GRP.
        ''' </summary>
        Public Sub GenerateFromLeaderAngle(ByRef g As Drawing2D.GraphicsPath, ByVal x0 As Double, ByVal y0 As Double,
                                      ByVal THETA1 As Double, ByVal THETA2 As Double, ByVal MyThickness As Integer,
                                      ByVal MyTick As Double, ByVal MyOffset As Double, ByVal MyText As String,
                                      MyColor As System.Drawing.Color)
            Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double
            Dim x1a As Double, y1a As Double, x2a As Double, y2a As Double, x3a As Double, y3a As Double, x4a As Double, y4a As Double
            Dim x5 As Double, x6 As Double
            Dim y5 As Double, y6 As Double, x5a As Double, y5a As Double, x6a As Double, y6a As Double

            Dim THETA3 As Double
            ' HalfTick carries the sign of the sweep (THETA2 - THETA1), so the ticks lean along
            ' the arc's direction either way.
            Dim HalfTick As Double = MyTick / 2 * (THETA2 - THETA1) / Math.Abs(THETA2 - THETA1)
            Dim TEMPA As Double

            Dim SpaceAngleDeg As Double = 5 'degs
            ' Chord step of 5°, given its sign below.
            Dim SpaceAngle As Double = 5 * Math.PI / 180 ' rads
            Dim CC As Double = Math.Cos(THETA1)
            Dim SS As Double = Math.Sin(THETA1)
            Dim CC1 As Double = Math.Cos(THETA2)
            Dim ss1 As Double = Math.Sin(THETA2)

            Dim PTa As Point, PTb As Point, PTc As Point, PTd As Point, PTe As Point, PTf As Point
            Dim PTg As Point, PTh As Point, PTi As Point, PTj As Point, PTk As Point, PTl As Point
            Try
                THETA3 = (THETA1 + THETA2) / 2
                TEMPA = THETA1
                Dim PEN1 As Pen = New Pen(Color.Black)
                PEN1.Width = MyThickness
                PEN1.Color = MyColor
                PEN1.DashStyle = DashStyle.Solid
                x1 = x0 + MyOffset * Math.Cos(THETA1)
                y1 = y0 + MyOffset * Math.Sin(THETA1)
                x3 = x0 + (MyOffset - HalfTick) * Math.Cos(THETA1)
                y3 = y0 + (MyOffset - HalfTick) * Math.Sin(THETA1)
                x5 = x3 - HalfTick * Math.Sin(THETA1)
                y5 = y3 + HalfTick * Math.Cos(THETA1)
                x4 = x0 + (MyOffset + HalfTick) * Math.Cos(THETA1)
                y4 = y0 + (MyOffset + HalfTick) * Math.Sin(THETA1)
                x6 = x4 - HalfTick * Math.Sin(THETA1)
                y6 = y4 + HalfTick * Math.Cos(THETA1)
                ' End point of the arc at THETA2, the base of the two tick lines.
                x2 = x0 + MyOffset * Math.Cos(THETA2)
                y2 = y0 + MyOffset * Math.Sin(THETA2)
                x3a = x0 + (MyOffset - HalfTick) * Math.Cos(THETA2)
                y3a = y0 + (MyOffset - HalfTick) * Math.Sin(THETA2)
                ' Tick points: one HalfTick inside the radius and one outside, each pushed
                ' HalfTick along the tangent.
                x5a = x3a + HalfTick * Math.Sin(THETA2)
                y5a = y3a - HalfTick * Math.Cos(THETA2)
                x4a = x0 + (MyOffset + HalfTick) * Math.Cos(THETA2)
                y4a = y0 + (MyOffset + HalfTick) * Math.Sin(THETA2)
                x6a = x4a + HalfTick * Math.Sin(THETA2)
                y6a = y4a - HalfTick * Math.Cos(THETA2)
                ' The step takes the sweep's sign so the For loop counts down when THETA2 <
                ' THETA1.
                SpaceAngle = SpaceAngle * (THETA2 - THETA1) / Math.Abs(THETA2 - THETA1)
                Dim MyInt As Integer = 1
                ' Chords of 5° from THETA1. For 0 to π/2 the counter runs 0°, 5°, … 85°, each
                ' chord ending 5° further.
                For TEMPA = THETA1 To THETA2 - SpaceAngle Step SpaceAngle
                    PTa.X = CInt(x0 + MyOffset * Math.Cos(TEMPA)) : PTa.Y = CInt(y0 + MyOffset * Math.Sin(TEMPA))
                    PTb.X = CInt(x0 + MyOffset * Math.Cos(TEMPA + SpaceAngle)) : PTb.Y = CInt(y0 + MyOffset * Math.Sin(TEMPA + SpaceAngle))
                    g.AddLine(PTa, PTb)
                Next
                ' One more chord ending exactly at THETA2, so the arc reaches the end even when
                ' floating-point steps stop the loop short.
                PTa.X = CInt(x0 + MyOffset * Math.Cos(THETA2 - SpaceAngle)) : PTa.Y = CInt(y0 + MyOffset * Math.Sin(THETA2 - SpaceAngle))
                PTb.X = CInt(x0 + MyOffset * Math.Cos(THETA2)) : PTb.Y = CInt(y0 + MyOffset * Math.Sin(THETA2))
                g.AddLine(PTa, PTb)
                PTc.X = CInt(x1) : PTc.Y = CInt(y1)
                PTe.X = CInt(x3) : PTe.Y = CInt(y3)
                PTf.X = CInt(x5) : PTf.Y = CInt(y5)
                PTg.X = CInt(x4) : PTg.Y = CInt(y4)
                PTh.X = CInt(x6) : PTh.Y = CInt(y6)
                PTd.X = CInt(x2) : PTd.Y = CInt(y2)
                PTi.X = CInt(x3a) : PTi.Y = CInt(y3a)
                PTj.X = CInt(x5a) : PTj.Y = CInt(y5a)
                PTk.X = CInt(x4a) : PTk.Y = CInt(y4a)
                PTl.X = CInt(x6a) : PTl.Y = CInt(y6a)
                ' Two lines from the arc end to the inner and outer tick points form the
                ' arrowhead.
                g.AddLine(PTd, PTj)
                g.AddLine(PTd, PTl)

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Gives every slice of the sliding surface its own DetectionPath: a closed quadrilateral
        ''' from the slice base up its right side to the top, across to the left top point and back.
        ''' Exceptions are swallowed.
        ''' </summary>
        Public Sub GenerateFromSlopeSurface(ByRef MyS As SlidingSurface, ByRef MyN1 As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef DS_Index As Integer)
            Try
                Dim i As Integer
                Dim X1, X2 As Integer, y1 As Integer, y1b As Integer
                For i = 0 To MyS.Slices.GetUpperBound(0)
                    ' Each slice gets a new path with type 24, index 0 and stage MyN1; the index
                    ' is overwritten with the slice number below.
                    MyS.Slices(i).DetectPath = New DetectionPath(DS_Index, 24, 0, MyN1)


                    X1 = Xo + (MyS.Slices(i).Xs1 - MyG.Xmin) * MyG.ScaleX : X2 = Xo + (MyS.Slices(i).Xs2 - MyG.Xmin) * MyG.ScaleX
                    y1 = Yo + (MyG.Ymax - MyS.Slices(i).Zs1) * MyG.ScaleY
                    y1b = Yo + (MyG.Ymax - MyS.Slices(i).Zs2) * MyG.ScaleY
                    ' Despite the X in the names, XsTop and XsTop2 are pixel y values of the slice
                    ' top at its right (ZT2) and left (zt1) sides.
                    Dim XsTop As Integer = Yo + (MyG.Ymax - MyS.Slices(i).ZT2) * MyG.ScaleY
                    Dim XsTop2 As Integer = Yo + (MyG.Ymax - MyS.Slices(i).zt1) * MyG.ScaleY
                    ' A second new GraphicsPath replaces the one the constructor made, before
                    ' lines are added.
                    MyS.Slices(i).DetectPath.GRP = New GraphicsPath
                    MyS.Slices(i).DetectPath.GRP.Reset()
                    ' Base, right side, top, then CloseFigure adds the left side from (X1, XsTop2)
                    ' back to the base start.
                    MyS.Slices(i).DetectPath.GRP.AddLine(X1, y1, X2, y1b)
                    MyS.Slices(i).DetectPath.GRP.AddLine(X2, y1b, X2, XsTop)
                    MyS.Slices(i).DetectPath.GRP.AddLine(X2, XsTop, X1, XsTop2)
                    MyS.Slices(i).DetectPath.GRP.CloseFigure()
                    MyS.Slices(i).DetectPath.Index = i

                Next i
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Builds one thin band along the whole slip base into MyDET, which is replaced by a new
        ''' DetectionPath. Base segments are traced 1 px above going forward and 1 px below coming
        ''' back, giving a 2-pixel strip.
        ''' </summary>
        Public Sub GenerateFromSlopeSurfaceDirect(ByRef MyS As SlidingSurface, ByRef MyN1 As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                                                  ByRef DS_Index As Integer, ByRef MyDET As DetectionPath)
            Try
                Dim maxi As Integer = MyS.Slices.GetUpperBound(0)
                MyDET = New DetectionPath(DS_Index, 24, 0, MyN1)
                MyDET.GRP.Reset()
                Dim X1, X2 As Integer, y1 As Integer, y1b As Integer
                ' Forward pass over the slices at y - 1.
                For i As Integer = 0 To maxi
                    X1 = Xo + (MyS.Slices(i).Xs1 - MyG.Xmin) * MyG.ScaleX : X2 = Xo + (MyS.Slices(i).Xs2 - MyG.Xmin) * MyG.ScaleX
                    y1 = CInt(Yo + (MyG.Ymax - MyS.Slices(i).Zs1) * MyG.ScaleY - 1)
                    y1b = CInt(Yo + (MyG.Ymax - MyS.Slices(i).Zs2) * MyG.ScaleY - 1)
                    MyDET.GRP.AddLine(X1, y1, X2, y1b)
                Next
                ' Reverse pass at y + 1 with each segment drawn right to left, so the path returns
                ' to the start before CloseFigure.
                For i As Integer = maxi To 0 Step -1
                    X1 = Xo + (MyS.Slices(i).Xs1 - MyG.Xmin) * MyG.ScaleX
                    X2 = Xo + (MyS.Slices(i).Xs2 - MyG.Xmin) * MyG.ScaleX
                    y1 = CInt(Yo + (MyG.Ymax - MyS.Slices(i).Zs1) * MyG.ScaleY + 1)
                    y1b = CInt(Yo + (MyG.Ymax - MyS.Slices(i).Zs2) * MyG.ScaleY + 1)
                    MyDET.GRP.AddLine(X2, y1b, X1, y1)
                Next
                MyDET.GRP.CloseFigure()
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Outlines the slope-stability center search area as a rectangle, rotated by SL.Rotation,
        ''' or as a small plus mark at the first corner when a user surface or a single center is
        ''' used. The result goes into SL.DetectPath.GRP, which is replaced here.
        ''' </summary>
        Public Sub GenerateFromSlopeGrid(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyG As GraphSetting,
                                         ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer,
                                         ByRef DS As DesignSection, ByRef Windex As Integer)
            Dim i As Integer
            Dim X1(3) As Double, y1(3) As Double
            Dim XT(3) As Integer, YT(3) As Integer
            Dim MyWidth As Double, MyHeight As Double
            Dim WidthNew As Double, HeightNew As Double
            Dim XP As Double, YP As Double
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            SL.DetectPath.GRP = New GraphicsPath
            ' Both flags come from SL.CenterSearchMethod through the MOD_SlopeStabl helpers; the
            ' second arguments are passed as given.
            Dim UseExactCoord As Boolean = MOD_SlopeStabl.SlopeReturnUseExactCoord(SL.CenterSearchMethod, True)
            Dim UseSingleCenter As Boolean = MOD_SlopeStabl.SlopeReturnUseSingleCenterRad(SL.CenterSearchMethod, False)
            ' Exact mode: the corner at (Xc, Yc) with DXX added horizontally and DZZ vertically.
            ' MyHeight holds the horizontal extent and MyWidth the vertical one.
            If UseExactCoord Then
                XP = SL.Xc : WidthNew = XP + SL.DXX
                YP = SL.Yc : HeightNew = YP + SL.DZZ
                MyWidth = HeightNew - YP
                MyHeight = WidthNew - XP
            Else
                ' Wall-relative mode: corners offset from the wall's X and Top by xL/xR and yT/yB.
                XP = DS.Staging(Windex).MyWall.X + SL.xL : WidthNew = DS.Staging(Windex).MyWall.X + SL.xR
                YP = DS.Staging(Windex).MyWall.Top + SL.yT : HeightNew = DS.Staging(Windex).MyWall.Top + SL.yB
                ' Angle from FindAnglefromX for the two corners, shifted by -1.5π and the rotation
                ' in radians. The diagonal length times its sine and negative cosine gives the two
                ' extents used below.
                Dim THETA1 As Double = FindAnglefromX(WidthNew, HeightNew, XP, YP)
                THETA1 = THETA1 - 1.5 * Math.PI + SL.Rotation * Math.PI / 180
                WidthNew = Math.Sqrt((WidthNew - XP) ^ 2 + (HeightNew - YP) ^ 2)
                MyHeight = WidthNew * Math.Sin(THETA1) : MyWidth = -WidthNew * Math.Cos(THETA1)
            End If

            Dim Adjust As Double
            ' Corners in order: origin, along the horizontal extent, then out by the vertical
            ' extent, then back.
            X1(0) = XP : y1(0) = YP
            X1(1) = XP + MyHeight : y1(1) = y1(0)
            X1(2) = X1(1) : y1(2) = YP + MyWidth
            X1(3) = X1(0) : y1(3) = YP + MyWidth
            i = 0
            ' The rectangle is drawn only when neither a user surface nor a single center is in
            ' use.
            If SL.UseUserSurface = False AndAlso Not UseSingleCenter Then
                Adjust = -SL.Rotation * Math.PI / 180
                ' Rotate_CoordinatesMult is called with the first corner and -Rotation in radians;
                ' the corners are converted to pixels after this call.
                Rotate_CoordinatesMult(X1, y1, X1(0), y1(0), Adjust)
                XT(i) = CInt(Xo + (X1(i) - MyG.Xmin) * ScaleX)
                YT(i) = CInt(Yo + (MyG.Ymax - y1(i)) * ScaleY)
                ' Edges 0-1, 1-2 and 2-3 are added; CloseAllFigures supplies 3-0.
                For i = 1 To 3
                    XT(i) = CInt(Xo + (X1(i) - MyG.Xmin) * ScaleX)
                    YT(i) = CInt(Yo + (MyG.Ymax - y1(i)) * ScaleY)
                    SL.DetectPath.GRP.AddLine(XT(i - 1), YT(i - 1), XT(i), YT(i))
                Next i
                SL.DetectPath.GRP.CloseAllFigures()
            Else
                ' Plus marker with 5 px arms and 2 px thickness at the first corner. Around (100,
                ' 100) it runs (99,99), (99,95), (101,95), (101,99), (105,99), (105,101),
                ' (101,101), (101,105), (99,105), (99,101), (95,101), (95,99).
                Dim Pointsize As Integer = 5
                Dim XXX As Integer, YYY As Integer, Visual(11) As Point
                XXX = CInt(Xo + (X1(i) - MyG.Xmin) * ScaleX)
                YYY = CInt(Yo + (MyG.Ymax - y1(i)) * ScaleY)

                Visual(0).X = XXX - 1 : Visual(0).Y = YYY - 1
                Visual(1).X = XXX - 1 : Visual(1).Y = YYY - Pointsize
                Visual(2).X = XXX + 1 : Visual(2).Y = Visual(1).Y
                Visual(3).X = Visual(2).X : Visual(3).Y = Visual(0).Y
                Visual(4).X = XXX + Pointsize : Visual(4).Y = Visual(3).Y
                Visual(5).X = Visual(4).X : Visual(5).Y = YYY + 1
                Visual(6).X = Visual(2).X : Visual(6).Y = Visual(5).Y
                Visual(7).X = Visual(2).X : Visual(7).Y = YYY + Pointsize
                Visual(8).X = Visual(0).X : Visual(8).Y = Visual(7).Y
                Visual(9).X = Visual(0).X : Visual(9).Y = YYY + 1

                Visual(10).X = XXX - Pointsize : Visual(10).Y = Visual(9).Y
                Visual(11).X = Visual(10).X : Visual(11).Y = Visual(0).Y

                SL.DetectPath.GRP.AddLines(Visual)
                SL.DetectPath.GRP.CloseAllFigures()
            End If
        End Sub
        ''' <summary>
        ''' Builds a clickable strip along the dimension line that shows the radius search range,
        ''' from the first radius point to the last. The line goes into SL.DetectPathR.GRP, and
        ''' Widen then turns it into a 3-pixel-wide outline.
        ''' </summary>
        Public Sub GenerateFromSlopeRadiusLimits(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyN As Integer, ByRef MyG As GraphSetting,
                                                 ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer, ByRef DS As DesignSection, ByRef Windex As Integer)
            Dim c1 As Double, R2 As Double, X1 As Double, Y1 As Double, Rf1 As Double, Rf2 As Double, XP1 As Double, XP2 As Double
            Dim YP1 As Double, XP As Double, YP As Double
            Dim yP2 As Double
            Dim MyPEN As Pen
            ' The search center is either wall-relative or the exact Xc/Yc, as in
            ' GenerateFromSlopeGrid.
            If Not MOD_SlopeStabl.SlopeReturnUseExactCoord(SL.CenterSearchMethod, True) Then
                XP = DS.Staging(Windex).MyWall.X + SL.xL : YP = DS.Staging(Windex).MyWall.Top + SL.yT
            Else
                XP = SL.Xc : YP = SL.Yc
            End If
            X1 = XP : Y1 = YP
            ' With explicit radius points, the dimension runs from RPstart to RPfinish, and the
            ' radii are their distances from the center.
            If SL.UseRadiiPoints Then
                Rf1 = Math.Sqrt((SL.RPstart.X - X1) ^ 2 + (SL.RPstart.Y - Y1) ^ 2)
                R2 = Math.Sqrt((SL.RPfinish.X - X1) ^ 2 + (SL.RPfinish.Y - Y1) ^ 2)

                c1 = (R2 - Rf1) / SL.nR
                XP1 = SL.RPstart.X : YP1 = SL.RPstart.Y
                XP2 = SL.RPfinish.X : yP2 = SL.RPfinish.Y
            ElseIf SL.UseSingleRadius = False And SL.UseExactRadius = False Then

                ' Start point on the wall's x: either Rs_FromBot below the wall base (Top - L) or
                ' Rs_FromSub below the excavation elevation for stage MyN.
                Select Case SL.R_StartType
                    Case MOD_SlopeStabl.SlopeStart_ABrad.Fromkeyelevationabovebasewall
                        Rf1 = Math.Sqrt((X1 - DS.Staging(Windex).MyWall.X) ^ 2 + (Y1 - (DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L - SL.Rs_FromBot)) ^ 2)
                        XP1 = DS.Staging(Windex).MyWall.X
                        YP1 = DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L - SL.Rs_FromBot

                    Case MOD_SlopeStabl.SlopeStart_ABrad.FromKeyElevationAboveExcavationWall
                        Rf1 = Math.Sqrt((X1 - DS.Staging(Windex).MyWall.X) ^ 2 + (Y1 - (DS.Staging(Windex).Wres.RES.EL(DS.Staging(Windex).Wres.RES.iExc(MyN)) - SL.Rs_FromSub)) ^ 2)
                        XP1 = DS.Staging(Windex).MyWall.X
                        YP1 = DS.Staging(Windex).Wres.RES.EL(DS.Staging(Windex).Wres.RES.iExc(MyN)) - SL.Rs_FromSub
                End Select
                ' End elevation: the domain bottom, Rf_StrP below the start point, or the fixed
                ' Rf_EL. The end x is then set equal to the start x, so the dimension is vertical.
                Select Case SL.R_FinType
                    Case Slopestop_Abrad.fromBottomofdomain
                        R2 = Math.Sqrt((X1 - (DS.Staging(Windex).MyWall.X)) ^ 2 + (Y1 - (DS.ProjectInfo.Bottom)) ^ 2)
                        yP2 = DS.ProjectInfo.Bottom
                    Case Slopestop_Abrad.FromFirstRadius
                        R2 = Rf1 + SL.Rf_StrP
                        yP2 = YP1 - SL.Rf_StrP
                    Case Slopestop_Abrad.Fromexactelevationbelowwall
                        R2 = Math.Sqrt((X1 - (DS.Staging(Windex).MyWall.X)) ^ 2 + (Y1 - (SL.Rf_EL)) ^ 2)
                        yP2 = SL.Rf_EL
                End Select
                c1 = (R2 - Rf1) / SL.nR

                XP2 = XP1
            ElseIf SL.UseExactRadius Then
                ' Exact radii: both points lie straight below the center, at distances R_Start and
                ' R_Fin.
                Rf1 = SL.R_Start : R2 = SL.R_Fin
                XP1 = XP : YP1 = YP - Rf1
                XP2 = XP : yP2 = YP - R2
                c1 = (R2 - Rf1) / SL.nR
            Else
                ' Single radius: only Rf1 is assigned in this branch.
                Rf1 = SL.rSingle

            End If

            MyPEN = New Pen(Color.DarkGreen, 1)
            ' Model-to-pixel conversion with the usual y flip.
            XP1 = Xo + (XP1 - MyG.Xmin) * MyG.ScaleX : XP2 = Xo + (XP2 - MyG.Xmin) * MyG.ScaleX
            YP1 = Yo + (MyG.Ymax - YP1) * MyG.ScaleY : yP2 = Yo + (MyG.Ymax - yP2) * MyG.ScaleY
            ' Cleared first because DrawDimension adds to the path it is given.
            SL.DetectPathR.GRP.Reset()
            DrawDimension(g, XP1, YP1, XP2, yP2, 10, 0, " ", Color.DarkGreen, MyFontSmall, SL.DetectPathR.GRP)
            Dim myPENB As Pen
            ' wide patch
            myPENB = New Pen(Color.LightBlue, 3)
            ' GraphicsPath.Widen replaces the line with the outline of a 3-pixel pen stroke,
            ' giving a thin line an area that IsVisible can hit.
            SL.DetectPathR.GRP.Widen(myPENB)
            SL.DetectPathR.GRP.CloseFigure()

        End Sub

        ''' <summary>
        ''' Clickable strip for the left automatic search limits: a horizontal dimension from
        ''' AUTO_XLmin to AUTO_XLmax, widened to 3 px.
        ''' </summary>
        Public Sub GenerateFromSlopeAutoLimitLeft(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyN As Integer, ByRef MyG As GraphSetting,
                                                 ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)

            Dim Y1 As Double
            Dim Y2 As Double

            Dim XP1 As Double = SL.AUTO_XLmin
            Dim XP2 As Double = SL.AUTO_XLmax
            ' Y_SurfaceGeneral is evaluated at both x values for stage MyN.
            Y1 = Y_SurfaceGeneral(MyN, XP1, DS, P3)

            Y2 = Y_SurfaceGeneral(MyN, XP2, DS, P3)
            ' Both ends take the larger of the two values, so the dimension is level at the higher
            ' one.
            Y2 = Math.Max(Y1, Y2)
            Y1 = Y2
            XP1 = Xo + (XP1 - MyG.Xmin) * MyG.ScaleX : XP2 = Xo + (XP2 - MyG.Xmin) * MyG.ScaleX
            Y1 = Yo + (MyG.Ymax - Y1) * MyG.ScaleY : Y2 = Yo + (MyG.Ymax - Y2) * MyG.ScaleY
            ' The path object is created on first use and reused afterwards.
            If SL.DetectPath_AutoL Is Nothing Then SL.DetectPath_AutoL = New DetectionPath(DSindex, 0, 0, 0)



            SL.DetectPath_AutoL.GRP.Reset()
            ' DrawDimension adds the dimension geometry to the cleared path before widening.
            DrawDimension(g, XP1, Y1, XP2, Y2, 10, 0, " ", Color.DarkGreen, MyFontSmall, SL.DetectPath_AutoL.GRP)
            ' wide patch
            Dim myPENB As Pen
            myPENB = New Pen(Color.LightBlue, 3)
            SL.DetectPath_AutoL.GRP.Widen(myPENB)
            SL.DetectPath_AutoL.GRP.CloseFigure()

        End Sub
        ''' <summary>
        ''' Same as GenerateFromSlopeAutoLimitLeft, using AUTO_XRmin/AUTO_XRmax and storing into
        ''' DetectPath_AutoR.
        ''' </summary>
        Public Sub GenerateFromSlopeAutoLimitRight(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyN As Integer, ByRef MyG As GraphSetting,
                                      ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)

            Dim Y1 As Double
            Dim Y2 As Double

            Dim XP1 As Double = SL.AUTO_XRmin
            Dim XP2 As Double = SL.AUTO_XRmax
            Y1 = Y_SurfaceGeneral(MyN, XP1, DS, P3)

            Y2 = Y_SurfaceGeneral(MyN, XP2, DS, P3)
            ' Both ends take the larger of the two values, giving a level dimension.
            Y2 = Math.Max(Y1, Y2)
            Y1 = Y2
            XP1 = Xo + (XP1 - MyG.Xmin) * MyG.ScaleX : XP2 = Xo + (XP2 - MyG.Xmin) * MyG.ScaleX
            Y1 = Yo + (MyG.Ymax - Y1) * MyG.ScaleY : Y2 = Yo + (MyG.Ymax - Y2) * MyG.ScaleY
            ' Created lazily, like the left-limit path.
            If SL.DetectPath_AutoR Is Nothing Then SL.DetectPath_AutoR = New DetectionPath(DSindex, 0, 0, 0)


            SL.DetectPath_AutoR.GRP.Reset()
            DrawDimension(g, XP1, Y1, XP2, Y2, 10, 0, " ", Color.DarkGreen, MyFontSmall, SL.DetectPath_AutoR.GRP)
            ' wide patch
            Dim myPENB As Pen
            myPENB = New Pen(Color.LightBlue, 3)
            SL.DetectPath_AutoR.GRP.Widen(myPENB)
            SL.DetectPath_AutoR.GRP.CloseFigure()
        End Sub
        ''' <summary>
        ''' Hit test: True when the pixel lies inside the filled GRP region. Any exception, such as
        ''' GRP being Nothing, reports no hit.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer) As Boolean

            Dim MyOut As Boolean = False
            Try
                ' GraphicsPath.IsVisible without a Graphics tests the fill interior, so widened
                ' and closed outlines matter; a zero-area path never matches.
                If GRP.IsVisible(MyX, MyY) Then
                    MyOut = True
                End If

            Catch ex As Exception

            End Try
            Return MyOut
        End Function

        ''' <summary>
        ''' Same fill-interior test as IsDetected, also returning False on any exception.
        ''' </summary>
        Public Function IsDetectedOnlyGraphicsPath(ByRef MyX As Integer, ByRef MyY As Integer) As Boolean

            Dim MyOut As Boolean = False
            Try
                If GRP.IsVisible(MyX, MyY) Then
                    MyOut = True
                End If

            Catch ex As Exception

            End Try
            Return MyOut
        End Function
        ''' <summary>
        ''' Strokes the current GRP with a 2-pixel pen of MyColor, for instance to highlight a
        ''' selected object; the pen is disposed afterwards.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, MyColor As Color)
            Dim PEN1 As Pen = New Pen(MyColor)
            PEN1.Width = 2

            g.DrawPath(PEN1, GRP)
            PEN1.Dispose()
        End Sub
    End Class


End Module
