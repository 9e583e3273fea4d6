' Checks one soil's input parameters against a list of standard warning templates, and appends a
' warning to W for each value that a template flags. The soil type decides which friction-angle,
' cohesion, undrained-strength and unit-weight checks run and which template indices they use.
' UseClassic and UseSprings add checks tied to those analysis modes. Most checks pass the value to
' the template's CompareToValue and, when that returns True, append through
' AddFromStandardWarning. Some checks then edit the new warning through W(W.Count - 1), so they
' rely on that call adding at the end of W.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Serialization
Imports DevExpress.XtraCharts
Imports DevExpress.XtraReports.Wizards
Imports HelixPile.MODconcrete
Imports HelixPile.MODFoundations
Imports HelixPile.MODSteel
Imports HelixPile.MODsoils
Imports MathNet.Numerics
Imports Microsoft.Office.Interop

Partial Module MOD_Warnings
    ''' <summary>
    ''' STW is indexed by fixed positions, up to 77 when UseSprings is set and up to 51 otherwise,
    ''' so a shorter list throws ArgumentOutOfRangeException. W is the argument the method grows,
    ''' while DS_Index and SoilIndex pass unchanged into every warning.
    ''' </summary>
    Public Sub Warnings_Soil(ByRef S As Soil, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef UseClassic As Boolean, ByRef UseSprings As Boolean, ByRef DS_Index As Integer, ByRef SoilIndex As Integer)

        Dim I As Integer = -1
        Dim WL As Integer = W.Count - 1
        ' The suffix names the soil in every message and is passed both as the detail text and as
        ' the last argument of each AddFromStandardWarning call.
        Dim InsertString As String = " (Soil: " & S.Name & ")"
        Dim WarningString As String
        Dim v As Double
        Dim LargerData As Boolean
        Dim Kp As Double
        Dim Ka As Double

        ' Soil type 1 takes the Else branch, with its own friction-angle templates (28, 29) and
        ' the extra Classic and Springs checks; every other type uses templates 26 and 27 here.
        If S.SoilType <> 1 Then
            '--clay

            '   '-----FR
            v = S.FR : I = 26 : LargerData = False
            ' Each check follows one pattern: load v and the template index I, let that template
            ' decide through CompareToValue whether v falls outside its range, and only then
            ' append a warning carrying v.
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.FR : I = 27 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If

            ' Type 5 skips the cohesion check, so in this branch only its friction angle is
            ' tested.
            If S.SoilType <> 5 Then
                '        '-----c
                v = S.c : I = 31 : LargerData = False
                If STW(I).CompareToValue(STW(I), v) Then
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                End If
            End If
        Else
            '--sand
            '   '-----FR
            v = S.FR : I = 28 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.FR : I = 29 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If

            ' MinSh is tested only when the classical analysis is in use.
            If UseClassic Then
                '---Sh
                v = S.MinSh : I = 51 : LargerData = False
                If STW(I).CompareToValue(STW(I), v) Then
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                End If
            End If

            If UseSprings Then
                ' FRcv and FRpeak reuse the two templates used for FR, so one type 1 soil can
                ' produce up to six warnings from templates 28 and 29, each carrying the angle
                ' that was tested.
                v = S.FRcv : I = 28 : LargerData = False
                If STW(I).CompareToValue(STW(I), v) Then
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                End If
                v = S.FRcv : I = 29 : LargerData = False
                If STW(I).CompareToValue(STW(I), v) Then
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                End If

                v = S.FRpeak : I = 28 : LargerData = False
                If STW(I).CompareToValue(STW(I), v) Then
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                End If
                v = S.FRpeak : I = 29 : LargerData = False
                If STW(I).CompareToValue(STW(I), v) Then
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                End If
                ' This check does not call CompareToValue: any FRcv strictly below FRpeak adds
                ' template 30 with both angles in the detail text, e.g. FRpeak 36 and FRcv 32 give
                ' " (Soil: name), FRpeak= 36 deg., FRcv = 32 deg.". Equal angles add nothing.
                If S.FRcv < S.FRpeak Then
                    I = 30 : v = S.FRcv : WarningString = InsertString & ", FRpeak= " & S.FRpeak & " deg., FRcv = " & S.FRcv & " deg."
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, WarningString, v, InsertString)
                End If

                v = S.c : I = 31 : LargerData = False
                ' Here LargerData decides instead of CompareToValue: any positive c adds template
                ' 31, while c of zero or below adds nothing.
                If v > 0 Then LargerData = True
                If LargerData Then
                    '  warning C not used
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
                    ' Description and subject are overwritten on the last element of W, which is
                    ' the warning just added only if AddFromStandardWarning appends to the end.
                    W(W.Count - 1).Description = "Soil type: " & InsertString & ", c' not used in Paratie analysis for clays. Only used for classical analysis."
                    W(W.Count - 1).Subject = "Soil type: " & InsertString & ", clay effective cohesion."
                End If
            End If

            ' Undrained strength Su is checked against templates 33 and 34 for type 1 whatever the
            ' values of UseClassic and UseSprings.
            v = S.Su : I = 33 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.Su : I = 34 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)

            End If
        End If

        ' Unit-weight checks run only for types 0, 1, 2 and 5, each with its own block of four
        ' consecutive templates (bases 35, 39, 43, 47): gt is tested against base and base+2, gd
        ' against base+1 and base+3. Any other type gets no unit-weight warning.
        If S.SoilType = 0 Then
            '        '-----gamma
            v = S.gt : I = 35 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 36 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gt : I = 37 : LargerData = True
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 38 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
        End If

        If S.SoilType = 1 Then
            '        '-----gamma
            v = S.gt : I = 39 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 40 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gt : I = 41 : LargerData = True
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 42 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
        End If
        If S.SoilType = 2 Then
            '        '-----gamma
            v = S.gt : I = 43 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 44 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gt : I = 45 : LargerData = True
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 46 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
        End If
        If S.SoilType = 5 Then
            '        '-----gamma
            v = S.gt : I = 47 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 48 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gt : I = 49 : LargerData = True
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
            v = S.gd : I = 50 : LargerData = False
            If STW(I).CompareToValue(STW(I), v) Then
                STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, v, InsertString)
            End If
        End If

        ' With springs, the entered earth-pressure coefficients are compared with Rankine values
        ' recomputed from a friction angle: FR for types other than 1, FRpeak for type 1.
        If UseSprings Then

            '-----
            If S.SoilType <> 1 Then
                Kp = Rankine_Kp(S.FR, False) : Ka = Rankine_Ka(S.FR, False)

                ' Both sides are rounded to three decimals before comparing, so small differences
                ' pass: a computed 3.0000 against an entered 3.0004 both give 3.000 and add
                ' nothing, while 3.0006 gives 3.001 and adds template 75. The warning carries the
                ' entered KpP.
                If Math.Round(Kp, 3) <> Math.Round(S.KpP, 3) Then
                    I = 75
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, S.KpP, InsertString)
                    ' ValueRec is set on the end-of-list warning, so the recommended value shown
                    ' is the recomputed Kp at three decimals.
                    W(W.Count - 1).ValueRec = Math.Round(Kp, 3)
                End If
                ' Same rule for the active coefficient, using template 77 and KaP, with the
                ' rounded Rankine Ka stored as ValueRec.
                If Math.Round(Ka, 3) <> Math.Round(S.KaP, 3) Then
                    I = 77
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, S.KaP, InsertString)
                    W(W.Count - 1).ValueRec = Math.Round(Ka, 3)
                End If
            Else
                ' Type 1 uses the peak angle for the KpP and KaP pair, so these must match Rankine
                ' values from FRpeak rather than FR.
                Kp = Rankine_Kp(S.FRpeak, False) : Ka = Rankine_Ka(S.FRpeak, False)
                If Math.Round(Kp, 3) <> Math.Round(S.KpP, 3) Then
                    I = 75
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, S.KpP, InsertString)
                    W(W.Count - 1).ValueRec = Math.Round(Kp, 3)
                End If
                If Math.Round(Ka, 3) <> Math.Round(S.KaP, 3) Then
                    I = 77
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, S.KaP, InsertString)
                    W(W.Count - 1).ValueRec = Math.Round(Ka, 3)
                End If
            End If


            '-----
            If S.SoilType = 1 Then
                ' A second pair, KpCV and KaCV, is checked only for type 1, against Rankine values
                ' from FRcv, with templates 74 and 76; for other types no constant-volume
                ' coefficients are checked here.
                Kp = Rankine_Kp(S.FRcv, False) : Ka = Rankine_Ka(S.FRcv, False)

                If Math.Round(Kp, 3) <> Math.Round(S.KpCV, 3) Then
                    I = 74
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, S.KpCV, InsertString)
                    W(W.Count - 1).ValueRec = Math.Round(Kp, 3)
                End If
                If Math.Round(Ka, 3) <> Math.Round(S.KaCV, 3) Then
                    I = 76
                    STW(I).AddFromStandardWarning(W, STW(I), DS_Index, -1, -1, SoilIndex, InsertString, S.KaCV, InsertString)
                    W(W.Count - 1).ValueRec = Math.Round(Ka, 3)
                End If
            Else
                ' peak-vs cv is managed elswhere for peats

            End If


        End If

    End Sub

End Module
