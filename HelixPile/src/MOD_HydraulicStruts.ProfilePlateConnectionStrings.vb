' Converts strut capacity profiles, plate-stiffener connections and strut connections to delimited
' text and back, and draws one support on a 2D section view. Each ToString writer emits fields in
' a fixed order, separated by DIVS, with each record line ending in vbCrLf. The matching
' FromString reader pulls the fields back with GetTextToCharNew from e at position n in the same
' order, so the two lists must change together. Readers rely on Visual Basic's implicit conversion
' from text to Boolean, Double and Integer. Defaults for plates and connections come from
' MainStrutSection.BM, and DrawStrutSupport turns model coordinates into pixels before drawing the
' strut and its labels.
Imports HelixPile.MOD_Struts
Imports HelixPile.MOD_Supports
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_2D_Section
Imports HelixPile.MOD_3D_Section
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_StressStrain

Partial Module MOD_HydraulicStruts
    Partial Public Class HydraulicStrut



        ''' <summary>
        ''' Writes the name line, two Boolean lines, a line with the upper bound of C.P, then one "P
        ''' DIVS L" line per point; for example, three points write 2 followed by three point lines.
        ''' C.L is read with the same index range as C.P.
        ''' </summary>
        Function CapProfileToString(ByRef DIVS As String, ByRef MyVER As Double, ByRef C As StrutCapacityEnvelopeProfile) As String

            CapProfileToString = ""
            ' An empty name is written as a single space; because C is ByRef, the caller's profile
            ' keeps the space too.
            If (C.Name = "") Then C.Name = " "
            CapProfileToString = C.Name & vbCrLf                  'String
            CapProfileToString += C.IsAllowable & vbCrLf                'Boolean
            CapProfileToString += C.UseCapProfile & vbCrLf                'Boolean

            ' The value -1 stands for "no points" and is the case that CapProfileFromString
            ' checks.
            Dim I As Integer = If(C.P Is Nothing, -1, C.P.GetUpperBound(0))

            CapProfileToString += I & vbCrLf                'Integer
            If (I >= 0) Then
                For J = 0 To I
                    CapProfileToString += C.P(J) & DIVS & C.L(J) & vbCrLf                'Double
                Next
            End If

        End Function

        ''' <summary>
        ''' Reads fields in exactly the order CapProfileToString wrote them, passing the same e and
        ''' n to every GetTextToCharNew call.
        ''' </summary>
        Sub CapProfileFromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef C As StrutCapacityEnvelopeProfile)

            Dim I As Integer

            C.Name = GetTextToCharNew(e, n, vbCrLf)                  'String
            C.IsAllowable = GetTextToCharNew(e, n, vbCrLf)                'Boolean
            C.UseCapProfile = GetTextToCharNew(e, n, vbCrLf)                'Boolean

            I = GetTextToCharNew(e, n, vbCrLf)                'Integer

            ' Both arrays are cleared first, so a stored count of -1 leaves them Nothing instead
            ' of keeping old points.
            C.P = Nothing
            C.L = Nothing

            If (I >= 0) Then
                ' ReDim Preserve on a Nothing array simply allocates I+1 elements.
                ReDim Preserve C.P(I)
                ReDim Preserve C.L(I)
                For J = 0 To I
                    ' P ends at DIVS and L at vbCrLf, mirroring how each point line was written.
                    C.P(J) = GetTextToCharNew(e, n, DIVS)                'Double
                    C.L(J) = GetTextToCharNew(e, n, vbCrLf)                'Double
                Next
            End If

        End Sub


        ''' <summary>
        ''' Produces a single line of eleven fields; StrutPlateFromString depends on this exact
        ''' order.
        ''' </summary>
        Function StrutPlateToString(ByRef P As StrutPlateStiffenerConnection,
                                    ByRef DIVS As String, ByRef MyVER As Double) As String

            ' The implicit return variable starts as Nothing, which string concatenation treats as
            ' empty, so the first += gives just the text.
            StrutPlateToString += P.HasStiffeners & DIVS
            StrutPlateToString += P.Bpl & DIVS
            StrutPlateToString += P.Dpl & DIVS
            StrutPlateToString += P.Dstiff1 & DIVS
            StrutPlateToString += P.LstBot & DIVS
            StrutPlateToString += P.LstTop & DIVS
            StrutPlateToString += P.Nstiff & DIVS
            StrutPlateToString += P.ShapeType & DIVS
            StrutPlateToString += P.Tplate & DIVS
            StrutPlateToString += P.tStiff & DIVS
            StrutPlateToString += P.UsePlate & vbCrLf

        End Function

        ''' <summary>
        ''' Only the last field is read up to vbCrLf; every other field ends at DIVS.
        ''' </summary>
        Sub StrutPlateFromString(ByRef e As String, ByRef n As Integer, ByRef P As StrutPlateStiffenerConnection, ByRef DIVS As String, ByRef MyVER As Double)

            P.HasStiffeners = GetTextToCharNew(e, n, DIVS)          'Boolean
            P.Bpl = GetTextToCharNew(e, n, DIVS)                    'Double
            P.Dpl = GetTextToCharNew(e, n, DIVS)                    'Double
            P.Dstiff1 = GetTextToCharNew(e, n, DIVS)
            P.LstBot = GetTextToCharNew(e, n, DIVS)
            P.LstTop = GetTextToCharNew(e, n, DIVS)
            P.Nstiff = GetTextToCharNew(e, n, DIVS)
            P.ShapeType = GetTextToCharNew(e, n, DIVS)
            P.Tplate = GetTextToCharNew(e, n, DIVS)
            P.tStiff = GetTextToCharNew(e, n, DIVS)
            P.UsePlate = GetTextToCharNew(e, n, vbCrLf)

        End Sub


        ''' <summary>
        ''' Only five fields are reset; HasStiffeners, Bpl, Dstiff1, LstBot, LstTop and Nstiff keep
        ''' their current values.
        ''' </summary>
        Sub ResetStrutPlate(ByRef P As StrutPlateStiffenerConnection)

            With P

                .UsePlate = False
                .Tplate = MainStrutSection.BM.tP
                .ShapeType = 0
                ' Plate depth is the main section depth plus 10 percent, rounded to a whole
                ' number; for example, D = 300 gives 330.
                .Dpl = Math.Round(MainStrutSection.BM.D * 1.1, 0)
                .tStiff = .Tplate

            End With

        End Sub


        ''' <summary>
        ''' Writes seven fields on one line, with the same space substitution for an empty ID as the
        ''' profile name.
        ''' </summary>
        Function StrutConnectionToString(ByRef C As StrutConnection,
                                         ByRef DIVS As String, ByRef MyVER As Double) As String

            StrutConnectionToString = ""
            If (C.ID = "") Then C.ID = " "
            StrutConnectionToString += C.ID & DIVS
            StrutConnectionToString += C.B & DIVS
            StrutConnectionToString += C.D & DIVS
            StrutConnectionToString += C.Npl_Start & DIVS
            StrutConnectionToString += C.Npl_Strut & DIVS
            StrutConnectionToString += C.tP & DIVS
            StrutConnectionToString += C.Type & vbCrLf

        End Function

        Sub StrutConnectionFromString(ByRef e As String, ByRef n As Integer, ByRef C As StrutConnection, ByRef DIVS As String, ByRef MyVER As Double)

            C.ID = GetTextToCharNew(e, n, DIVS)                  'String
            C.B = GetTextToCharNew(e, n, DIVS)                  'Double
            C.D = GetTextToCharNew(e, n, DIVS)                  'Double
            C.Npl_Start = GetTextToCharNew(e, n, DIVS)          'Integer
            C.Npl_Strut = GetTextToCharNew(e, n, DIVS)          'Integer
            C.tP = GetTextToCharNew(e, n, DIVS)                 'Double
            C.Type = GetTextToCharNew(e, n, vbCrLf)             'Integer

            ' If either plate count reads as zero, both are set to the defaults; for example,
            ' Npl_Start = 4 and Npl_Strut = 0 become 3 and 2.
            If (C.Npl_Strut = 0 Or C.Npl_Start = 0) Then
                C.Npl_Strut = 2
                C.Npl_Start = 3
            End If

            ' A zero thickness becomes twice the main section's tP; for example, 10 becomes 20.
            If (C.tP = 0) Then
                C.tP = MainStrutSection.BM.tP * 2
            End If

        End Sub


        ''' <summary>
        ''' Works out the strut's start and end in model units, maps them to pixels, then draws the
        ''' strut through DrawStrut2D or as a dashed line, followed by any labels.
        ''' </summary>
        Sub DrawStrutSupport(ByRef g As Graphics, ByRef MySP As Support, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                             ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef MyGRP As System.Drawing.Drawing2D.GraphicsPath)


            Dim myPen As New Pen(Color.DimGray)

            Dim TheFirst As Boolean = True
            Dim XstrutB As Boolean = False
            If (MySP.Type = MOD_Supports.SupportType.Strut) Then XstrutB = True

            Dim XstartStrut As Double = MySP.X
            ' The end lies Lfree back along the angle given in degrees; for example, X = 0, Lfree
            ' = 10 and Angle = 60 give -5.
            Dim XendStrut As Double = MySP.X - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180.0#)
            Try
                ' The start moves to the wale face and the same offset is taken off the end, so
                ' the end X stays put; with face 2 and X 0, the end is 2 - 5 - 2 = -5. Any
                ' exception leaves both values unshifted.
                If (MySP.WaleBeamIndex >= 0) Then
                    XstartStrut = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                    XendStrut = XstartStrut - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180.0#) - (DS.WaleBeams(MySP.WaleBeamIndex).tempXface - MySP.X)

                End If
            Catch ex As Exception

            End Try

            ' Anchors with an end wale beam end at that beam's face, replacing the computed end X.
            If (MySP.Type = MOD_Supports.SupportType.Anchor) Then
                Try
                    If (MySP.WaleBeamIndexEnd >= 0) Then
                        XendStrut = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                    End If
                Catch ex As Exception

                End Try
            ElseIf (MySP.Type = MOD_Supports.SupportType.Strut) Then

            End If
            ' x maps to pixels as Xo + (x - Xmin) * ScaleX.
            Dim MyXstartLocation As Integer = Xo + (XstartStrut - MyG.Xmin) * MyG.ScaleX
            Dim MyXlocation As Integer = Xo + (XendStrut - MyG.Xmin) * MyG.ScaleX


            Dim ZendStrut As Double = MySP.Z

            ' Anchors keep the end at the start depth; other types drop by Lfree times the sine of
            ' the angle.
            If (MySP.Type <> MOD_Supports.SupportType.Anchor) Then
                ZendStrut = MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180.0#)

            End If

            ' The vertical axis is flipped through Ymax, so a larger Z is drawn higher on screen.
            Dim MyStartYlocation As Integer = Yo + (MyG.Ymax - MySP.Z) * MyG.ScaleY
            Dim MyYlocation As Integer = Yo + (MyG.Ymax - ZendStrut) * MyG.ScaleY

            ' Active supports get the full drawing from model coordinates; inactive ones get a
            ' thick gray dashed line between the pixel points.
            If (MySP.IsActive(MyStage)) Then
                Call DrawStrut2D(g, XstartStrut, MySP.Z, XendStrut, ZendStrut, TheFirst, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, MySP, MyStage, XstrutB, MyGRP)
            Else
                myPen.Color = Color.DimGray
                myPen.DashStyle = Drawing2D.DashStyle.Dash
                myPen.Width = 7
                g.DrawLine(myPen, MyXstartLocation, MyStartYlocation, MyXlocation, MyYlocation)
            End If


            Dim mysolidbrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MyStr As String
            Dim numchars As Integer
            Dim MyCX As Single
            Dim MyCY As Single

            If (MySP.IsActive(MyStage)) Then

                If (MySP.IsPrestressed(MyStage)) Then

                    ' Prestress is shown per unit spacing; for example, a prestress of 200 with S
                    ' = 2 is labelled 100.
                    MyStr = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 1) & " " & MyI.UnitF & "/" & MyI.UnitL

                    ' Centring is approximate, at 5 pixels per character, and the label sits 12
                    ' pixels above the midpoint.
                    MyCX = (MyXstartLocation + MyXlocation) / 2 - MyStr.Length * 5
                    MyCY = (MyStartYlocation + MyYlocation) / 2 - 12
                    g.DrawString(MyStr, MyFont, mysolidbrush, MyCX, MyCY)
                End If

                If (ShowStressCheckB = True) Then
                    MyStr = "STR= " & Math.Round(MySP.StressCheck(MyStage), 3)
                    ' The global envelope takes precedence over the envelope, which takes
                    ' precedence over the stage value.
                    If (ModMain.Show_Envelopes = True) Then
                        MyStr = "STR= " & Math.Round(MySP.StressCheckMax, 3)
                    End If
                    If (ModMain.Show_GlobalEnvelopes = True) Then
                        MyStr = "STR= " & Math.Round(MySP.StressCheckMaxGlobal, 3)
                    End If
                    ' Centred on the midpoint using the measured width, with a layout width of
                    ' 150, and raised by its height plus 2 pixels.
                    MyCX = (MyXstartLocation + MyXlocation) / 2 - (g.MeasureString(MyStr, MyFont, 150)).ToSize().Width / 2
                    MyCY = (MyStartYlocation + MyYlocation) / 2 - numchars / 2 - 2 - (g.MeasureString(MyStr, MyFont, 150)).ToSize().Height
                    g.DrawString(MyStr, MyFont, mysolidbrush, MyCX, MyCY)
                End If
            End If

            ' The pen and brush are created in this method, so they are disposed here.
            mysolidbrush.Dispose()
            myPen.Dispose()

        End Sub


    End Class


End Module
