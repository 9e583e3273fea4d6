' Builds the report text that describes a retaining wall, and draws the design section's boring
' onto a section graphic. GenerateWallStringWallFriction fills caller-owned strings with the wall
' friction angle lines. RETURN_WallStringSTR builds a name line for the wall type and then a
' properties line for the same type, and it calls WallStringFiberReinforcement to add a fiber line
' to some concrete walls. DrawMyBorings picks one boring by the section's boring index and places
' it either at the ground surface start or at its own X. It then optionally draws Su graphs using
' module-level settings, fonts and Project3D.
Partial Module MOD_DesignSection


    ''' <summary>
    ''' Writes into caller-owned strings. A DFrictionType of 0 gives zero, 1 gives a percentage of
    ''' phi from DFRP, and 2 gives degrees from DFR. Any other code leaves tempFR as it came in, and
    ''' tempBfrA is only read.
    ''' </summary>
    Public Sub GenerateWallStringWallFriction(ByRef MyW As MOD_WallResults.WallInstance, ByRef tempFR As String, ByRef tempBfrA As Boolean, ByRef tempFRA As String)
        Select Case MyW.DFrictionType
            Case Is = 0
                tempFR = "Wall " & GREEK_DELTA & "= 0 deg" & vbNewLine

            Case Is = 1
                ' For example, DFRP = 66.66667 gives "Wall δ= 66.667% φ" followed by a newline.
                tempFR = "Wall " & GREEK_DELTA & "= " & Math.Round(MyW.DFRP, 3) & "% " & GREEK_PHI & vbNewLine

            Case Is = 2
                tempFR = "Wall " & GREEK_DELTA & "= " & Math.Round(MyW.DFR, 3) & "deg" & vbNewLine

        End Select

        'Active Earth Pressure
        If MyW.OptUseDifferentActiveDelta And tempBfrA Then
            ' Reached only when the wall asks for a separate driving delta and the caller passes
            ' tempBfrA as True; otherwise tempFRA keeps its incoming value. The same type code
            ' picks the form, but the values come from DFR_AP and DFR_A.
            Select Case MyW.DFrictionType
                Case Is = 0
                    tempFRA = "Wall " & GREEK_DELTA & ".drive= 0 deg" & vbNewLine

                Case Is = 1
                    tempFRA = "Wall " & GREEK_DELTA & ".drive= " & Math.Round(MyW.DFR_AP, 3) & "% " & GREEK_PHI & vbNewLine

                Case Is = 2
                    tempFRA = "Wall " & GREEK_DELTA & ".drive= " & Math.Round(MyW.DFR_A, 3) & " deg" & vbNewLine

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Returns two parts. The first is a name line chosen by WallType, shortened when
    ''' UseShortVersionB is set. After a newline comes a properties line, also chosen by WallType,
    ''' whose labels depend on MyU and on the size standard of the project's first design section.
    ''' </summary>
    Public Function RETURN_WallStringSTR(ByRef MyWL As MOD_Walls.Wall, ByRef DIV As String, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection,
                                         ByRef Windex As Integer, ByRef UseShortVersionB As Boolean, ByRef P3 As Project3D_Deep) As String
        Dim Mystr As String = ""
        Dim UnitF As String = "ksi"
        Dim UnitL As String = "in"
        'change kips or tonnes
        Dim UseSI_Internal_B As Boolean
        Dim KipOrKip As String = ""

        ' Read from P3's first design section, not from DS. SizeStandard 1 gives an apostrophe and
        ' any other value gives "k", so the text reads "Fy'Beam" or "FykBeam".
        If P3.DesignSections(0).SizeStandard <> 1 Then
            UseSI_Internal_B = True
        End If
        If UseSI_Internal_B Then
            KipOrKip = "k"
        Else
            KipOrKip = "'"
        End If

        ' With MyU below 2, the hard-coded US labels stay. With 2 or more, the labels come from
        ' the project information. Only the labels change: stored values are printed without
        ' conversion, except the timber thickness.
        If MyU >= 2 Then
            UnitF = MyI.UnitFy
            UnitL = MyI.UnitD
        End If

        ' Only types 0, 1, 4, 5 and 7 have short names; types 2, 3, 6 and 10 ignore the flag. For
        ' a reinforced type 0 wall, the short version replaces the whole label instead of
        ' appending to it.
        Select Case MyWL.WallType
            Case Is = 0
                Mystr = "Soldier pile & timber lagging"
                If UseShortVersionB Then
                    Mystr = "Soldier Pile-Lagging"
                End If
                If MyWL.UseReinforcement Then
                    If Not UseShortVersionB Then
                        If Not MyWL.UsePlainConcrete Then
                            Mystr = Mystr & ": Reinforced concrete piles"
                        Else
                            Mystr = Mystr & ": Plain concrete piles, soil mix."
                        End If
                    Else
                        If Not MyWL.UsePlainConcrete Then
                            Mystr = "Reinf. Conc. Piles (lag.)"
                        Else
                            Mystr = "Plain Conc. Piles (soil mix)"
                        End If
                    End If
                End If

            Case Is = 1
                Mystr = "Steel sheet piling"
                If UseShortVersionB Then
                    Mystr = "Steel Sheets"
                End If

            Case Is = 2
                Mystr = "Secant pile wall"
                If MyWL.UseReinforcement Then
                    If Not MyWL.UsePlainConcrete Then
                        Mystr = Mystr & ": Reinforced intesecting concrete piles (alternating)"
                    Else
                        Mystr = Mystr & ": Plain intesecting concrete piles, soil mix."
                    End If
                End If

            Case Is = 3
                Mystr = "Tangent pile wall"
                If MyWL.UseReinforcement Then
                    If Not MyWL.UsePlainConcrete Then
                        Mystr = Mystr & ": Reinforced concrete piles"
                    Else
                        Mystr = Mystr & ": Plain concrete piles, soil mix."
                    End If
                End If

            Case Is = 4
                Mystr = "Diaphragm wall (US: slurry wall)"
                If UseShortVersionB Then
                    Mystr = "Diaphragm"
                End If

            Case Is = 5
                Mystr = "Soldier pile and tremied concrete (SPTC) wall"
                If UseShortVersionB Then
                    Mystr = "SPTC Wall"
                End If

            Case Is = 6
                Mystr = "Custom"

            Case Is = 7
                Mystr = "Gravity Retaining Wall"
                If UseShortVersionB Then
                    Mystr = "Gravity"
                End If

            Case Is = 10
                Mystr = "Timber sheet pile"

        End Select
        ' The section and length labels are picked the same way. UnitF is reset and then reloaded,
        ' which gives the same result as the first block, and UnitL keeps its value from that
        ' block.
        Dim UnitA As String = "in3"
        Dim UnitC As String = "ft"
        Dim UnitD As String = "kcf"
        UnitF = "ksi"
        If MyU >= 2 Then
            UnitA = MyI.UnitSxx
            UnitC = MyI.UnitL
            UnitF = MyI.UnitFy
            UnitD = MyI.UnitgMat
        End If

        Mystr = Mystr & vbNewLine

        ' Types without a case here (6 and any unlisted code) end with just the name line and its
        ' newline.
        Select Case MyWL.WallType
            Case Is = 0
                ' An unreinforced pile is described as a steel beam, with its section modulus and
                ' the spacing S. The reinforced branches need Diaphragm(0) and its first top rebar
                ' set RStop(0) to exist, and they use H as the diameter. Plain concrete replaces
                ' the rebars with FcTP shown as a percentage of Fc.
                If Not MyWL.UseReinforcement Then
                    Mystr = Mystr + "Pile: " & MyWL.Beam.DES & ", Sxx= " & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitA & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                    Mystr = Mystr + "Fy" & KipOrKip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & UnitF
                Else
                    If Not MyWL.UsePlainConcrete Then
                        ' For example, H = 36, N = 8, a rebar named "#9" and S = 6 give "Pile
                        ' Diam: 36 in, 8 Rebars #9, @6 ft O.C." with US labels.
                        Mystr = Mystr + "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                        Mystr = Mystr & "Fy" & KipOrKip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                    Else
                        Mystr = Mystr + "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                        Mystr = Mystr + "Ft" & KipOrKip & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & KipOrKip & "' , Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                    End If

                End If

            Case Is = 1
                ' The sheet section modulus is given per unit wall length, so its label combines
                ' UnitA and UnitC.
                Mystr = Mystr + "DES: " & MyWL.Sheet.Designation & ", Sxx= " & Math.Round(MyWL.Sheet.Sxx, 2) & " " & UnitA & "/" & UnitC & vbNewLine
                Mystr = Mystr + "Fy" & KipOrKip & "Sheet = " & Math.Round(MyWL.FySteel, 2) & " " & UnitF

            Case Is = 2
                If Not MyWL.UseReinforcement Then
                    Mystr = Mystr + "Pile: " & MyWL.Beam.DES & ", Sxx= " & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitA & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                    Mystr = Mystr + "Fy" & KipOrKip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                Else
                    If Not MyWL.UsePlainConcrete Then
                        Mystr = Mystr + "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                        Mystr = Mystr & "Fy" & KipOrKip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                        ' The fiber line goes on its own line and only for reinforced secant,
                        ' tangent and diaphragm walls; reinforced type 0 piles never get it.
                        If MyWL.Diaphragm(0).UseFiberReinforcement Then
                            MyStr = MyStr & vbNewLine & WallStringFiberReinforcement(MyWL, MyI)
                        End If
                    Else
                        Mystr = Mystr + "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                        Mystr = Mystr + "Ft" & KipOrKip & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & KipOrKip & "' , Fc" & KipOrKip & "'= " & Math.Round(MyWL.Fc, 2) & UnitF
                    End If

                End If

            Case Is = 3
                If Not MyWL.UseReinforcement Then
                    Mystr = Mystr + "Pile: " & MyWL.Beam.DES & ", Sxx= " & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitA & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                    Mystr = Mystr + "Fy" & KipOrKip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & UnitF & ", Fc" & KipOrKip & "'= " & Math.Round(MyWL.Fc, 2) & UnitF
                Else
                    If Not MyWL.UsePlainConcrete Then
                        Mystr = Mystr + "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                        Mystr = Mystr & "Fy" & KipOrKip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                        If MyWL.Diaphragm(0).UseFiberReinforcement Then
                            MyStr = MyStr & vbNewLine & WallStringFiberReinforcement(MyWL, MyI)
                        End If
                    Else
                        Mystr = Mystr + "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                        Mystr = Mystr + "Ft" & KipOrKip & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & KipOrKip & "' , Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                    End If

                End If

            Case Is = 4
                If Not UseShortVersionB Then
                    ' Thickness is H. The first top set RStop(0) is labelled L and the first
                    ' bottom set RSbot(0) is labelled R, both per spacing S. The short form drops
                    ' the word "Rebars".
                    Mystr = Mystr + "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-Rebars " & MyWL.Diaphragm(0).RSbot(0).R.Name & "/" & Math.Round(MyWL.S, 2) & " " & UnitC & vbNewLine
                    Mystr = Mystr & "Fy" & KipOrKip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                    If MyWL.Diaphragm(0).UseFiberReinforcement Then
                        MyStr = MyStr & vbNewLine & WallStringFiberReinforcement(MyWL, MyI)
                    End If
                Else
                    Mystr = Mystr + "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & UnitL & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-" & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-" & MyWL.Diaphragm(0).RSbot(0).R.Name & "/" & Math.Round(MyWL.S, 2) & " " & UnitC & vbNewLine
                    Mystr = Mystr & "Fy" & KipOrKip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF
                    If MyWL.Diaphragm(0).UseFiberReinforcement Then
                        MyStr = MyStr & vbNewLine & WallStringFiberReinforcement(MyWL, MyI)
                    End If
                End If

            Case Is = 5
                Mystr = Mystr + "Pile: " & MyWL.Beam.DES & ", Sxx= " & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitA & ", @" & Math.Round(MyWL.S, 2) & " " & UnitC & " O.C." & vbNewLine
                Mystr = Mystr + "Fy" & KipOrKip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & UnitF & ", Fc" & KipOrKip & "= " & Math.Round(MyWL.Fc, 2) & UnitF

            Case Is = 7 'gravity
                ' Gravity walls print the concrete density gConc to 3 decimals in the density
                ' label, along with the rebar and concrete strengths.
                Mystr = MyStr + "Concrete density: " & Math.Round(MyWL.gConc, 3) & " " & UnitD & ", Fy" & KIPORKip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & UnitF & ", Fc" & KIPORKip & "'= " & Math.Round(MyWL.Fc, 2) & UnitF

            Case Is = 10
                ' Thickness is W times ConvLD, rounded to RoundDX digits. Fb comes from P3.Timber
                ' at TimberMatIndex, rounded to RoundF + 1 digits, and is labelled with MyI.UnitFy
                ' whatever MyU is.
                Mystr = Mystr + "Thick: " & Math.Round(MyWL.W * MyI.ConvLD, MyI.RoundDX) & " " & UnitL & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-Rebars " & MyWL.Diaphragm(0).RSbot(0).R.Name & ", f'b= " & Math.Round(P3.Timber(MyWL.TimberMatIndex).Fb, MyI.RoundF + 1) & MyI.UnitFy

        End Select
        Return MyStr


    End Function
    ''' <summary>
    ''' Returns an empty string when the fiber flag is off. Fe3 is rounded to RoundF + 1 digits, so
    ''' with RoundF = 1 a value of 0.456 prints as 0.46. The text starts with a space because
    ''' callers put it after a newline.
    ''' </summary>
    Public Function WallStringFiberReinforcement(ByRef MyWL As MOD_Walls.Wall, ByRef MyI As ProjectInformation) As String
        Dim Mystr As String = ""
        If MyWL.Diaphragm(0).UseFiberReinforcement Then
            Mystr = " fiber, fec3= " & Math.Round(MyWL.Diaphragm(0).Fe3, MyI.RoundF + 1) & MyI.UnitFy
        End If
        Return Mystr
    End Function


    ''' <summary>
    ''' Draws only the boring at DS.BoringIndex from MyB; the other borings in the list are not
    ''' drawn.
    ''' </summary>
    Public Sub DrawMyBorings(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByVal MyB As List(Of Boring), ByRef MyG As GraphSetting,
                                 ByVal MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal MyNst As Integer,
                                 ByRef DS As DesignSection, ByRef ShowTransparentB As Boolean, ByRef TransLevel As Integer, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef DrawOnSideB As Boolean,
                                 ByRef BoringIsDrawnOnRightB As Boolean, ByRef Soils As List(Of Soil))

        Dim I As Integer
        Dim INDEXBOR As Integer
        Dim NBor As Integer = MyB.Count - 1
        Dim Xins As Integer
        Dim BoringRightB As Boolean = False 'set false as default

        INDEXBOR = DS.BoringIndex
        'draw on side option
        If DrawOnSideB Then
            Try
                ' For example, MyXo = 50, surface X = 10, Xmin = 0 and ScaleX = 5 give 100.
                ' Fractional results are rounded when assigned to the Integer.
                Xins = MyXo + (DS.Stages(0).SurfaceL(0).X - MyG.Xmin) * MyG.ScaleX
                DrawBoringSectionTableFormat(g, MyB(INDEXBOR), MyG, Xins, MyYo, MyNst, DS, ShowTransparentB, TransLevel, MyFont, MyFontC, BoringRightB, Soils)

            Catch ex As Exception

            End Try
        Else
            ' Otherwise the boring is drawn at its own X only when that X lies within Xmin to
            ' Xmax, and nothing is drawn outside that range. Exceptions in either branch are
            ' swallowed, so the rest of the routine still runs.
            Try
                If MyB(INDEXBOR).X >= MyG.Xmin And MyB(INDEXBOR).X <= MyG.Xmax Then
                    ' Shifted 5 pixels left of the boring's scaled position.
                    Xins = MyXo + (MyB(INDEXBOR).X - MyG.Xmin) * MyG.ScaleX - 5 'make 5 shorter
                    DrawBoringSection(g, MyB(INDEXBOR), MyG, Xins, MyYo, MyNst, DS, ShowTransparentB, TransLevel, MyFont, MyFontC, Soils)
                End If
            Catch ex As Exception
            End Try

        End If

        ' Controlled by the module-level Show_Soil_CF and placed outside any Try, so errors here
        ' reach the caller. It passes the EL of the boring's layer at index 1, and uses
        ' module-level fonts and Project3D.
        If Show_Soil_CF Then
            DrawDeepEX2D.DrawSuGraphs(g, MyI, MyG.ScaleY, MyB(DS.BoringIndex).MyLayers(1).EL, MyXo, MyYo, MyFontMedium, MyFontSmall, 100, MyG, DS, 40, Project3D)
        End If

        ' Reports BoringRightB, which is False unless the table routine set it, back to the
        ' caller.
        BoringIsDrawnOnRightB = BoringRightB


    End Sub

End Module
