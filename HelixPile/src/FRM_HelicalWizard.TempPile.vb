' The wizard's preview pile: MyPile1 built from the current inputs the way SetWizardDesignSection
' builds the design pile (non-helical sections go to TempNonHelicalSections).
Partial Public Class FRM_HelicalWizard

    Private Sub SetTempHelicalPile()
        Dim Num = Function(T As TextBox, d As Double) If(IsNumeric(T.Text), CDbl(T.Text), d)
        If MyPile1 Is Nothing Then MyPile1 = New MOD_PileClass.Pile
        If TempNonHelicalSections Is Nothing Then TempNonHelicalSections = New List(Of Object)
        Dim P As Helical_Pile = MyPile1.MyPile
        P.Redim_Support_Nstages(0)
        P.IsActive(0) = True
        Dim Lall As Double = Num(TXT_Lfix, 10)
        P.Lfree = Num(TXT_LFREE, 0)
        P.Lfix = Math.Max(Lall - P.Lfree, 0.5)
        P.Index = Math.Max(CBX_PILE_SECTION.SelectedIndex, 0)
        P.UseCustomUnbraced = CHK_UserUnbraced.Checked
        P.LuV = If(CHK_UserUnbraced.Checked, Num(TXT_LuV, P.Lfree), P.Lfree)
        P.IncludeShaftFriction = Not RB_TYPE_SQUARE_SHAFT.Checked
        P.ShaftIsGrouted = False : P.ShaftGroutLimitLength = False : P.Lexternal = 0
        P.X = 0 : P.Z = 0
        P.PileTipPlugCondition = If(CHK_TipIsPlugged.Checked, 1, 0)
        If RB_Type_HelicalPile.Checked Then
            P.GeneralType = Helical_Pile.GeneralType_HELICAL
            ' Grouted shafts keep mdl (2 m or 0.5 ft units) of free length, as in the design pile.
            Dim mdl As Double = If(GeneralInfo.UnitSystem > 1, 0.5, 2.0)
            If RB_SQUARE_GROUTED.Checked Or RB_PIPE_GROUTED.Checked Then
                P.ShaftIsGrouted = True
                P.ShaftGroutLimitLength = True
                P.ShaftGroutDiameter = Num(TXT_Dgrout, 0)
                If Htemp IsNot Nothing AndAlso P.Index <= Htemp.GetUpperBound(0) Then P.ShaftGroutDiameter = Math.Max(P.ShaftGroutDiameter, Htemp(P.Index).Dp)
                P.ShaftGrout_Offset = Num(TXT_Lbot, 0)
            End If
            If RB_PIPE_SQUARE_GROUTED.Checked Then P.Lexternal = Num(TXT_PIPE_Lext, 0)
            If P.ShaftIsGrouted Or RB_PIPE_SQUARE_GROUTED.Checked Then
                P.Lfix = P.Lfree + P.Lfix - mdl
                P.Lfree = mdl
            End If
        Else
            Dim DS As New DesignSection
            DS.ProjectInfo = MyInfo : DS.MyInfo = MyInfo
            WizardpileNH(P, TempNonHelicalSections, DS)
        End If
        ' The preview spans 110% of the pile length, centred on its axis.
        MyInfo.Left = -1.1 * (P.Lfree + P.Lfix) / 2
        MyInfo.Right = 1.1 * (P.Lfree + P.Lfix) / 2
    End Sub
End Class
