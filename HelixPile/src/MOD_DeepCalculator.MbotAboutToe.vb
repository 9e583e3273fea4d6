' Sums moments about level iSP, starting from Mtop, of the distributed loads and point loads QL on
' each segment from level iSP down to level i0, then returns the negated total. Inclined walls
' scale every elevation difference by the reciprocal of ReturnWallInclinedCosSine.
Partial Module MOD_DeepCalculator


    'ΜΟΜΕΝΤΌ ΣΤΟ ΤΟΕ ΠΑΣΣΙΒΗΣ ΚΑΤΑΣΤΑΣ

    Public Function Mbot_about_iTOE(iSP As Integer, i0 As Integer, ByRef MyW As WallResults, ByRef QL() As Double, ByRef wi() As Double, wj() As Double, Mtop As Double, DR_Side As Integer, ByRef MyWi As WallInstance) As Double

        Dim tope As Integer = wi.GetUpperBound(0)
        Dim i As Integer

        Dim DEPTHa As Double
        Dim DEPTHf As Double


        If MyWi.WallIsInclined = True Then
            Dim COS_fii As Double
            Dim LDEPTHa As Double
            Dim LDEPTHf As Double

            Mbot_about_iTOE = Mtop
            ' Each segment length and lever arm below is a vertical elevation difference
            ' multiplied by this reciprocal.
            COS_fii = 1 / ReturnWallInclinedCosSine(MyWi)

            For i = iSP To i0 - 1

                'ΠΡΟΣΔΙΟΡΙΖΟΥΜΕ ΤΙΣ ΑΠΟΣΤΑΣΕΙΣ ΤΩΝ ΟΠΟΙΩΝ ΝΕΡΩΝ ΤΑ ΚΕΝΤΡΑ ΒΑΡΟΥΝ ΑΠΟ ΤΟ ΤΟΕ.
                LDEPTHa = COS_fii * (MyW.RES.EL(iSP) - MyW.RES.EL(i))
                LDEPTHf = COS_fii * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))

                ' Each segment's load is a rectangle wj(i), centred mid-segment, plus a triangle
                ' rising to wi(i+1), centred two thirds down.
                Mbot_about_iTOE = Mbot_about_iTOE + wj(i) * LDEPTHf * (LDEPTHa + LDEPTHf / 2) + (wi(i + 1) - wj(i)) * LDEPTHf / 2 * (LDEPTHa + 2 * LDEPTHf / 3)

                Mbot_about_iTOE = Mbot_about_iTOE + QL(i) * LDEPTHa

            Next


        Else
            'ΟΡΙΖΟΝΤΙΟ ΤΙΜΕΛΙ

            Mbot_about_iTOE = Mtop

            For i = iSP To i0 - 1

                'ΠΡΟΣΔΙΟΡΙΖΟΥΜΕ ΤΙΣ ΑΠΟΣΤΑΣΕΙΣ ΤΩΝ ΟΠΟΙΩΝ ΝΕΡΩΝ ΤΑ ΚΕΝΤΡΑ ΒΑΡΟΥΝ ΑΠΟ ΤΟ ΤΟΕ.
                DEPTHa = MyW.RES.EL(iSP) - MyW.RES.EL(i)
                DEPTHf = MyW.RES.EL(i) - MyW.RES.EL(i + 1)

                ' For example, EL(iSP)=10, EL(i)=8, EL(i+1)=6, wj(i)=1 and wi(i+1)=3 give 1·2·3 +
                ' 2·1·(2+4/3) ≈ 12.67.
                Mbot_about_iTOE = Mbot_about_iTOE + wj(i) * DEPTHf * (DEPTHa + DEPTHf / 2) + (wi(i + 1) - wj(i)) * DEPTHf / 2 * (DEPTHa + 2 * DEPTHf / 3)

                ' QL(i) acts at the top of segment i, so its arm is zero when i = iSP.
                Mbot_about_iTOE = Mbot_about_iTOE + QL(i) * DEPTHa

            Next


        End If

        ' The negation also covers Mtop.
        Mbot_about_iTOE = -Mbot_about_iTOE


    End Function


End Module
