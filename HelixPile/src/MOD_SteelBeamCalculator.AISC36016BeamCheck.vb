' Runs a steel beam strength check and reports it two ways: as plain text returned through
' MyResult, and as XML rows appended to MyXML.MyRow. The routine first works out the axial and
' bending stresses from the loads. It then classifies the section's web and flange through
' AISC_36_16_IsCompact. Next it takes the axial and bending capacities from the helper routines,
' storing them on MyB. A combined interaction ratio then decides whether the section is adequate.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        Public Sub AISC_360_16_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            Dim Eq As String
            Dim Reslt As String
            Dim ResultTXT As String
            Dim StressTXT As String

            Dim Fa As Double
            Dim fbx As Double
            Dim fby As Double

            ' Moments are in k-ft and are turned into k-in by the factor 12. Live and dead moments
            ' are added as absolute values, so opposite signs never cancel. For example, Mx=10 and
            ' MxDL=-5 with Sxx=20 give (10+5)*12/20 = 9.
            Fa = MyL.P / MyS.A
            fbx = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / MyS.Sxx
            fby = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / MyS.Syy

            ' Each step is put into the value attribute of an XML row, and the text is not
            ' escaped. Precision and unit labels come from the project settings in MyI.
            StressTXT = "Axial stress: fa= P/A = " & Math.Round(MyL.P, MyI.RoundF) & "/" & Math.Round(MyS.A, MyI.RoundA) & "= " & Math.Round(Fa, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & StressTXT & "'/></c></row>")
            StressTXT = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & Math.Round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fbx, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & StressTXT & "'/></c></row>")
            StressTXT = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & Math.Round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fby, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & StressTXT & "'/></c></row>")

            ' A custom section gets its own line in addition to the line for its Type code.
            Reslt = "SECTION: " & MyS.DES + ControlChars.NewLine
            If MyS.Type = 0 Then Reslt += "Section is W or I beam" & ControlChars.NewLine
            If MyS.Type = 1 Then Reslt += "Section is pipe" & ControlChars.NewLine
            If MyS.Type = 2 Then Reslt += "Section is hollow" & ControlChars.NewLine
            If MyS.IsCustom = True Then Reslt += "Section is custom" & ControlChars.NewLine
            MyXML.MyRow.Add("<row><c><x v='" & Reslt & "'/></c></row>")
            ' MyS.Section is added only after the XML row has been written, so it shows in the
            ' text report but not in the XML.
            Reslt = Reslt & MyS.Section & ControlChars.NewLine

            ResultTXT = ResultTXT & Reslt & ControlChars.NewLine

            Reslt = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            MyXML.MyRow.Add("<row><c><x v='" & Reslt & "'/></c></row>")
            ResultTXT = ResultTXT & Reslt & ControlChars.NewLine

            Reslt = Check_KLR(MyS, MyL, MyB)
            ResultTXT = ResultTXT & Reslt

            ' This call must run before the Select blocks below, because it fills in the four
            ' compactness fields of MyS through ByRef.
            AISC_36_16_IsCompact(MyS, MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyXML.MyRow, -1)

            Dim MaxFromAISC As Double

            ' Codes 0, 1 and 2 mean compact, noncompact and slender. A Type value not covered here
            ' or in the pipe block adds no classification text.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Reslt = "Section has compact web in compression"
                    Case 1
                        Reslt = "Section has noncompact web in compression"
                    Case 2
                        Reslt = "Section has slender web in compression"
                End Select
                ResultTXT = ResultTXT & Reslt & ControlChars.NewLine
                Select Case MyS.WebIsCompactB
                    Case 0
                        Reslt = "Section has compact web in flexure"
                    Case 1
                        Reslt = "Section has noncompact web in flexure"
                    Case 2
                        Reslt = "Section has slender web in flexure"
                End Select
                ResultTXT = ResultTXT & Reslt & ControlChars.NewLine
                Select Case MyS.FlangeIsCompact
                    Case 0
                        Reslt = "Section has compact flange in compression"
                    Case 1
                        Reslt = "Section has noncompact flange in compression"
                    Case 2
                        Reslt = "Section has slender flange in compression"
                End Select
                ResultTXT = ResultTXT & Reslt & ControlChars.NewLine
                Select Case MyS.FlangeIsCompactB
                    Case 0
                        Reslt = "Section has compact flange in flexure"
                    Case 1
                        Reslt = "Section has noncompact flange in flexure"
                    Case 2
                        Reslt = "Section has slender flange in flexure"
                End Select
                ResultTXT = ResultTXT & Reslt & ControlChars.NewLine
            End If

            ' For a pipe, only WebIsCompact is reported, as the class of the whole section.
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Reslt = "Pipe is compact"
                    Case 1
                        Reslt = "Pipe is noncompact"
                    Case 2
                        Reslt = "Pipe is slender"
                End Select
                ResultTXT = ResultTXT & Reslt & ControlChars.NewLine
            End If


            ' The sign of Fa decides whether the section is treated as compressed or tensioned.
            ' Zero load takes the compression path.
            If Fa >= 0 Then ResultTXT = ResultTXT & "Axial Compression Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & " ksi" & ControlChars.NewLine Else ResultTXT = ResultTXT & "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & " ksi" & ControlChars.NewLine
            ResultTXT = ResultTXT & "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(fbx), 2) & " ksi" & ControlChars.NewLine
            ResultTXT = ResultTXT & "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(fby), 2) & " ksi" & ControlChars.NewLine
            If Fa >= 0 Then
                ' The routine returns a capacity stress, so multiplying by the gross area gives
                ' the axial capacity Pa. Eq is filled in ByRef with the equation label, which is
                ' written out right away.
                MyB.Fa = Fu_Comp_AISC_360_16(MyS, MyB, MyC, Eq, MyXML)
                MyB.Pa = MyB.Fa * MyS.A
                ResultTXT = ResultTXT & "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & Eq & ControlChars.NewLine
                MyXML.MyRow.Add("<row><c><x v='" & GREEK_PHI & "P'/><s v='n'/><x v='= F'/><s v='u'/><x v='A'/><s v='st'/><x v='= " & Math.Round(MyB.Pa, 2) & " k'/></c></row>")
            Else
                MyB.Fa = CDbl(Fu_Tens_AISC_360_10(MyS, MyXML.MyRow, MyC))
                MyB.Pa = MyB.Fa * MyS.A
                ResultTXT = ResultTXT & "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & ControlChars.NewLine
            End If

            ' Eq is shared by each capacity routine and overwritten on each call. Each label must
            ' therefore be read before the next call.
            MyB.MaX = MuX_AISC_360_16(MyS, MyB, MyC, Eq, MyXML.MyRow)
            ResultTXT = ResultTXT & "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & Eq & ControlChars.NewLine

            MyB.MaY = MuY_AISC_360_16(MyS, MyB, MyC, Eq, MyXML.MyRow)
            ResultTXT = ResultTXT & "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & Eq & ControlChars.NewLine

            ' Axial load is passed with its sign, while moments go in as summed absolute values,
            ' the same as in the stress lines. The ratio is rounded to three places. MaxFromAISC
            ' comes back ByRef and replaces the X bending capacity stored just above.
            MyB.StressCheck = Math.Round(Check_SteelBeam_AISC_360_16(MyS, MyB, MyC, Eq, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL), MyXML, MaxFromAISC), 3)
            MyB.MaX = MaxFromAISC
            ' Only a ratio strictly above 1 fails, so exactly 1.000 after rounding passes.
            If MyB.StressCheck > 1 Then
                Reslt = ">1.0 Section not adequate."
            Else
                Reslt = "<=1.0 Section adequate."
            End If
            ResultTXT = ResultTXT & "Combined Stress Check= " & MyB.StressCheck & " " & Reslt & " Eq. " & Eq & ControlChars.NewLine

            ' The caller gets the full text report here. The XML rows have already been added
            ' along the way.
            MyResult = ResultTXT


        End Sub

    End Class

End Module
