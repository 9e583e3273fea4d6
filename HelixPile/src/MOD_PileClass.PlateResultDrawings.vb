' Draws the results of one design stage onto a pile in the plot: result graphics on the plates or
' cylinder, load arrows, and a text block of capacities next to the pile head. Both routines read
' per-stage arrays from MyRes indexed by MyStage. They do nothing unless DS.IsCalculated is set
' and those arrays reach that stage. ControlResultDrawingsPlates chooses between the tension and
' compression case and between individual-plate and cylinder results, then passes the drawing to
' each plate's DrawResult and to the pile's side-arrow routines. DrawCapacity formats the matching
' capacity values, rounded to the project's RoundF digits, and places the text using the same
' screen mapping of pile coordinates.
Partial Module MOD_PileClass


    Partial Public Class Pile

#Region "NEW Methods"

        ''' <summary>
        ''' Decides which failure mechanism to show for MyStage and draws it. When
        ''' Show_ResultControling is set, the governing load direction and the lower capacity
        ''' override the caller's tension, cylinder and plate flags; otherwise those flags are used
        ''' as passed. Plate graphics are drawn before the load arrows, and a stage without results
        ''' gets only the arrows.
        ''' </summary>
        Public Sub ControlResultDrawingsPlates(ByRef g As Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font, ByRef SCLdraw As Double, ByRef DS As DesignSection, ByRef Show_ResultTensionB As Boolean, ByRef Show_ResultCylinderB As Boolean, ByRef Show_ResultPlatesB As Boolean)
            ' ShowLoadB and ShowCRITlabelB start True and nothing here changes them, so the arrow
            ' block below always runs once the stage guard passes.
            Dim ShowLoadB As Boolean = True
            ' These stay False unless the stage has results, so a stage without results draws no
            ' plate or cylinder graphics.
            Dim ShowCylinderB, ShowPlateB As Boolean
            Dim ShowTensionB As Boolean = Show_ResultTensionB
            Dim ShowCRITlabelB As Boolean = True

            If DS.IsCalculated Then
                ' Guards the ResultsExist lookups below. A stage past the end of the array draws
                ' nothing at all, not even load arrows.
                If MyRes.ResultsExist.GetUpperBound(0) >= MyStage Then
                    If DS.IsCalculated = True And MyRes.ResultsExist(MyStage) = True Then
                        ShowCylinderB = Show_ResultCylinderB
                        ShowPlateB = Show_ResultPlatesB
                        ' In controlling mode the direction with the higher stress check governs,
                        ' and a tie goes to compression; for example, comp 0.8 against tension 0.8
                        ' shows compression.
                        If Show_ResultControling = True Then
                            If MyRes.StressCheckGEOcomp(MyStage) >= MyRes.StressCheckGEOtension(MyStage) Then
                                ShowTensionB = False
                            Else
                                ShowTensionB = True
                            End If
                            If ShowTensionB = True Then
                                If ShowTensionB = ShowCRITlabelB Then
                                    ' Within the governing direction the mechanism with the lower
                                    ' capacity is shown. For example, cylinder 120 against plates
                                    ' 150 shows the cylinder, and equal values show the plates.
                                    If MyRes.FXcylinderMethod_Tension(MyStage) < MyRes.FXindividualPlateTension(MyStage) Then
                                        ShowCylinderB = True
                                        ShowPlateB = False
                                    Else
                                        ShowCylinderB = False
                                        ShowPlateB = True
                                    End If
                                End If
                            Else
                                ' Compression follows the same rule with the compression
                                ' capacities: the lower value wins, and a tie goes to the plates.
                                If MyRes.FXcylinderMethod(MyStage) < MyRes.FXindividualPlate(MyStage) Then
                                    ShowCylinderB = True
                                    ShowPlateB = False
                                Else
                                    ShowCylinderB = False
                                    ShowPlateB = True
                                End If
                            End If
                        End If
                    End If
                    Dim i As Integer
                    ' Individual-plate mode draws every plate in MyPlates with a red pen. Cylinder
                    ' mode draws the result of only one plate.
                    If ShowPlateB = True Then
                        For i = 0 To MyRes.MyPlates.GetUpperBound(0)
                            MyRes.MyPlates(i).DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.Red, SCLdraw, 0, ShowTensionB, False, MyFont)
                        Next
                    ElseIf ShowCylinderB = True Then
                        ' In the cylinder case, compression uses the first plate (index 0) and
                        ' tension uses the last plate (the upper bound of MyPlates).
                        If ShowTensionB = False Then
                            i = 0
                        Else
                            i = MyRes.MyPlates.GetUpperBound(0)
                        End If
                        MyRes.MyPlates(i).DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.Red, SCLdraw, 0, ShowTensionB, False, MyFont)
                    End If

                    ' The tip plate is added only in compression, only when some mechanism is
                    ' shown, and only when its CAPGEO for the stage is positive. It uses an
                    ' orange-red pen and passes False as the tension flag and True for the flag
                    ' that follows.
                    If ShowCylinderB Or ShowPlateB Then
                        If MyRes.MyTipPlate.CAPGEO(MyStage) > 0 And ShowTensionB = False Then
                            MyRes.MyTipPlate.DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.OrangeRed, SCLdraw, 0, False, True, MyFont)
                        End If
                    End If
                    ' DoneSetback starts False on each call and is handed to whichever side-arrow
                    ' routine runs.
                    Dim DoneSetback As Boolean = False
                    If ShowLoadB Then
                        ' DS.IsCalculated is already True at this point, so this branch runs only
                        ' when the stage has no results. Helical and non-helical piles then use
                        ' different arrow routines.
                        If DS.IsCalculated = False Or MyRes.ResultsExist(MyStage) = False Then
                            If IsHelical() Then
                                MyPile.DrawSideArrow(g, MyTB, MyStage, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, DoneSetback, MyFont, DS.Stages(MyStage).HelicalSettings.IncludeShaftFriction, ShowTensionB)
                            Else
                                MyPile.DrawSideArrowNH(g, MyTB, MyStage, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, DoneSetback, MyFont, DS.Stages(MyStage).HelicalSettings.IncludeShaftFriction, ShowTensionB)
                            End If
                        Else
                            ' When results exist, the plate case and the case with no mechanism
                            ' chosen use the ordinary arrows, while cylinder-only uses
                            ' DrawSideArrowBeyondPlates. Non-helical piles get no arrow in either
                            ' case.
                            If ShowPlateB = True Or ShowCylinderB = False Then
                                If IsHelical() Then
                                    MyPile.DrawSideArrow(g, MyTB, MyStage, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, DoneSetback, MyFont, DS.Stages(MyStage).HelicalSettings.IncludeShaftFriction, ShowTensionB)
                                End If
                            Else
                                If IsHelical() Then
                                    MyPile.DrawSideArrowBeyondPlates(g, MyTB, MyStage, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, DoneSetback, MyFont, DS.Stages(MyStage).HelicalSettings.IncludeShaftFriction, ShowTensionB)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds a multi-line capacity label for MyStage and draws it up and to the left of the
        ''' pile head. OptShowCapOnlyFailureModeB takes precedence: when it is set, only the
        ''' direction and mechanisms chosen by the Show_Result flags are listed. Otherwise
        ''' OptShowAllFailureModesB chooses between four overall capacity lines and eight
        ''' per-mechanism lines.
        ''' </summary>
        Public Sub DrawCapacity(ByRef g As Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font, ByRef SCLdraw As Double, ByRef DS As DesignSection, ByRef Show_ResultTensionB As Boolean, ByRef Show_ResultCylinderB As Boolean, ByRef Show_ResultPlatesB As Boolean, ByRef OptShowCapOnlyFailureModeB As Boolean, ByRef OptShowAllFailureModesB As Boolean)
            ' Each label line holds a caption, the value rounded to RoundF digits, and the force
            ' unit. Lines that are never assigned stay Nothing.
            Dim myT As String
            Dim M1CapGEOT As String
            Dim M1CapGEO As String
            Dim M1CapGEOSettle As String
            Dim M1CapGEOULT As String
            Dim M1CapGEOTULT As String
            Dim M1CapPlats As String
            Dim M1CapPlatsULT As String
            Dim M1CapPlatsT As String
            Dim M1CapPlatsTULT As String
            If DS.IsCalculated Then
                If MyRes.ResultsExist.GetUpperBound(0) >= MyStage Then
                    If DS.IsCalculated = True And MyRes.ResultsExist(MyStage) = True Then
                        ' Default mode lists the design and ultimate overall capacities for
                        ' tension and compression.
                        If OptShowCapOnlyFailureModeB = False Then
                            If Not OptShowAllFailureModesB Then
                                M1CapGEOT = "Fcap.tension= " & Math.Round(MyRes.PallGEOtension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapGEO = "Fcap.comp= " & Math.Round(MyRes.PallGEO(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapGEOTULT = "Fcap.ten.ULT= " & Math.Round(MyRes.PultGEOtension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapGEOULT = "Fcap.comp.ULT= " & Math.Round(MyRes.PultGEO(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                            Else
                                ' All-failure-modes mode lists design (DES) and ultimate (ULT)
                                ' values for the cylinder and individual-plate methods, in both
                                ' directions.
                                M1CapGEOT = "Cylinder.tension.DES= " & Math.Round(MyRes.FXcylinderMethod_Tension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapGEOTULT = "Cylinder.tension.ULT= " & Math.Round(MyRes.FXcylinderMethod_Tension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapPlatsT = "Plate.tension.DES= " & Math.Round(MyRes.FXindividualPlateTension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapPlatsTULT = "Plate.tension.ULT= " & Math.Round(MyRes.FXindividualPlateTension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapPlats = "Plate.comp.DES= " & Math.Round(MyRes.FXindividualPlate(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapPlatsULT = "Plate.comp.ULT= " & Math.Round(MyRes.FXindividualPlate_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapGEO = "Cylinder.comp.DES= " & Math.Round(MyRes.FXcylinderMethod(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                M1CapGEOULT = "Cylinder.comp.ULT= " & Math.Round(MyRes.FXcylinderMethod_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                ' For non-helical piles the cylinder values are relabelled CAP,
                                ' while the plate lines keep their captions.
                                If Not IsHelical() Then
                                    M1CapGEOT = "CAP.tension.DES= " & Math.Round(MyRes.FXcylinderMethod_Tension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    M1CapGEOTULT = "CAP.tension.ULT= " & Math.Round(MyRes.FXcylinderMethod_Tension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    M1CapGEO = "CAP.comp.DES= " & Math.Round(MyRes.FXcylinderMethod(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    M1CapGEOULT = "CAP.comp.ULT= " & Math.Round(MyRes.FXcylinderMethod_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                End If
                            End If

                            ' The settlement-based compression line is set only when PY results
                            ' exist, the stage's value is positive, and the stage both performs
                            ' the settlement analysis and defines capacity from it. In
                            ' capacity-only mode this block is skipped, so that line stays unset.
                            If Not MyRes.PYcriteria Is Nothing Then
                                If MyRes.PYcriteria(MyStage).PallGEO > 0 And DS.Stages(MyStage).HelicalSettings.DefineCapFromSettlement And DS.Stages(MyStage).HelicalSettings.PerformSettlementAnalysis Then
                                    M1CapGEOSettle = "Fcap.comp.PY= " & Math.Round(MyRes.PYcriteria(MyStage).PallGEO, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                End If
                            End If
                        Else
                            ' Capacity-only mode fills the M1CapGEOT slots with the cylinder (or
                            ' shaft) pair and the M1CapGEO slots with the plate pair, so an
                            ' unselected mechanism leaves its slots unset. For non-helical
                            ' compression only the CAP pair can be set.
                            If Show_ResultTensionB Then
                                If IsHelical() Then
                                    If Show_ResultCylinderB Then
                                        M1CapGEOT = "Cylinder.tension= " & Math.Round(MyRes.FXcylinderMethod_Tension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOTULT = "Cylinder.tensionULT= " & Math.Round(MyRes.FXcylinderMethod_Tension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    End If
                                    If Show_ResultPlatesB Then
                                        M1CapGEO = "Plate.tension= " & Math.Round(MyRes.FXindividualPlateTension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOULT = "Plate.tensionULT= " & Math.Round(MyRes.FXindividualPlateTension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF

                                    End If
                                Else
                                    If Show_ResultCylinderB Then
                                        M1CapGEOT = "Shaft.tension= " & Math.Round(MyRes.FXcylinderMethod_Tension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOTULT = "Shaft.tensionULT= " & Math.Round(MyRes.FXcylinderMethod_Tension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    End If
                                    If Show_ResultPlatesB Then
                                        M1CapGEO = "Plate.tension= " & Math.Round(MyRes.FXindividualPlateTension(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOULT = "Plate.tensionULT= " & Math.Round(MyRes.FXindividualPlateTension_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    End If
                                End If
                            Else
                                If IsHelical() Then
                                    If Show_ResultCylinderB Then
                                        M1CapGEOT = "Cylinder.comp= " & Math.Round(MyRes.FXcylinderMethod(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOTULT = "Cylinder.compULT= " & Math.Round(MyRes.FXcylinderMethod_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    End If
                                    If Show_ResultPlatesB Then
                                        M1CapGEO = "Plate.comp= " & Math.Round(MyRes.FXindividualPlate(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOULT = "Plate.compULT= " & Math.Round(MyRes.FXindividualPlate_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    End If
                                Else
                                    If Show_ResultCylinderB Then
                                        M1CapGEOT = "CAP.comp= " & Math.Round(MyRes.FXcylinderMethod(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                        M1CapGEOTULT = "CAP.compULT= " & Math.Round(MyRes.FXcylinderMethod_ULT(MyStage), Project3D.GeneralInfo.RoundF) & " " & GeneralInfo().UnitF
                                    End If
                                End If
                            End If
                        End If
                        ' In Visual Basic an unassigned String compares equal to "", so any of the
                        ' four main lines left unset becomes a single space and still takes up its
                        ' line in the label.
                        If M1CapGEOT = "" Then M1CapGEOT = " "
                        If M1CapGEO = "" Then M1CapGEO = " "
                        If M1CapGEOTULT = "" Then M1CapGEOTULT = " "
                        If M1CapGEOULT = "" Then M1CapGEOULT = " "

                        Dim br As New Pen(Color.DimGray)
                        Dim Xpos As Integer
                        Dim Ypos As Integer
                        Dim fBrush As New SolidBrush(Color.Black)

                        Dim c As Integer
                        Dim r As Integer
                        Dim Xmin As Double
                        Dim Ymin As Double

                        ' c and r flip the axis direction, and Xmin/Ymin pick the plot edge that
                        ' maps to the origin. For example, Xo 50, pile X 10 and ScaleX 5 give Xpos
                        ' 100 with Xmin 0, and also when reversed with Xmax 20: (10-20)*-1*5 = 50,
                        ' plus 50 gives 100.
                        If MyG.ReverseX = False Then
                            c = 1
                            Xmin = MyG.Xmin
                        Else
                            c = -1
                            Xmin = MyG.Xmax
                        End If
                        If MyG.ReverseY = False Then
                            r = 1
                            Ymin = MyG.Ymin
                        Else
                            r = -1
                            Ymin = MyG.Ymax
                        End If
                        Xpos = CInt(Xo + (MyPile.X - Xmin) * c * MyG.ScaleX)
                        ' The pile head point is raised by 20 pixels so the label clears it.
                        Ypos = CInt(Yo + (MyPile.Z - Ymin) * r * MyG.ScaleY - 20)

                        ' Yspace is the extra vertical lift in pixels and starts at six line
                        ' heights of the font; Yspace2 is one line height.
                        Dim Yspace As Integer = CInt(6 * g.MeasureString("A", MyFont).Height)
                        Dim Yspace2 As Integer = CInt(g.MeasureString("A", MyFont).Height)
                        ' The default order is ULT tension, ULT compression, design tension,
                        ' design compression. The all-modes text lists plate values and then
                        ' cylinder values, tension before compression, and each line ends with a
                        ' line break.
                        If Not OptShowAllFailureModesB Then
                            myT = M1CapGEOTULT & vbCrLf & M1CapGEOULT & vbCrLf & M1CapGEOT & vbCrLf & M1CapGEO
                        Else
                            myT = M1CapPlatsT & vbCrLf
                            myT = myT & M1CapPlatsTULT & vbCrLf
                            myT = myT & M1CapGEOT & vbCrLf
                            myT = myT & M1CapGEOTULT & vbCrLf
                            myT = myT & M1CapPlats & vbCrLf
                            myT = myT & M1CapPlatsULT & vbCrLf
                            myT = myT & M1CapGEO & vbCrLf
                            myT = myT & M1CapGEOULT & vbCrLf
                        End If

                        ' The settlement line is appended on its own line, and the lift is set to
                        ' six line heights again. All-modes text then adds four more line heights.
                        If M1CapGEOSettle <> "" Then
                            myT = myT & vbCrLf & M1CapGEOSettle
                            Yspace = Yspace2 * 6
                        End If
                        If OptShowAllFailureModesB Then
                            Yspace += Yspace2 * 4
                        End If
                        ' Torque is prepended as the first line, rounded to three decimals, and
                        ' adds one and a third line heights. For example, with a 15-pixel line
                        ' height in all-modes mode the lift is 90 + 60 + 20 = 170 pixels.
                        If MyRes.TorqueIsCalculated AndAlso MyRes.TorqueRequired > 0 Then
                            myT = "Torque= " & Math.Round(MyRes.TorqueRequired, 3) & GeneralInfo().UnitM & vbCrLf & myT
                            Yspace = CInt(Yspace + Yspace2 * 1.3333333333333333)
                        End If
                        ' The layout box is 225 pixels wide at a 15-pixel line height and scales
                        ' with the font. MeasureString then returns the size the text needs when
                        ' wrapped to that width.
                        Dim s As New SizeF(CSng(225 * Yspace2 / 15), Yspace)
                        s = g.MeasureString(myT, MyFont, s)
                        ' The text's right edge sits one and a half line heights left of the pile
                        ' head, and its bottom sits a third of a line above it.
                        Dim Xa As Integer = CInt(Xpos - s.Width - Yspace2 * 1.5)
                        Dim Ya As Integer = CInt(Ypos - s.Height - Yspace2 / 3)
                        ' The extra lift scales with the absolute cosine of the pile angle. With
                        ' Yspace 90, the text rises 90 pixels at 0°, 45 pixels at 60°, and not at
                        ' all at 90°.
                        Ya = CInt(Ya + (-Yspace) * Math.Abs(Math.Cos(MyPile.Angle * Math.PI / 180)))

                        ' The brush and pen are created on each call and disposed right after the
                        ' text is drawn.
                        g.DrawString(myT, MyFont, fBrush, Xa, Ya)
                        fBrush.Dispose()
                        br.Dispose()

                    End If
                End If
            End If
        End Sub

#End Region

    End Class

End Module
