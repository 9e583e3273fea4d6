Option Strict Off
Option Explicit On
Imports DevExpress.Internal.XtraSizingHelper
Imports DevExpress.XtraEditors
Imports DeepExCloud
Imports DeepExCloud.DeepEx_API
Imports DeepEx
Imports HelixPile.SlopeSearch
Imports DeepEx3D

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface
        Public Slices() As SlopeSlice

        Public R As Double

        ''' <summary>
        ''' Returns the extra resisting moment of one support on surface S about (SLP.X, SLP.Y). It
        ''' returns 0 when the support falls outside the surface, and in one tieback mode it adds
        ''' forces to the slices instead.
        ''' </summary>
        Function Mresist_Support(ByRef SP As Support, ByRef S As SlidingSurface, ByRef SL As SlopeSearch, ByRef MyN As Integer, ByRef MyB As Boring, _
                                       ByRef SLP As SlopePoint, ByRef DR_Side As Integer, ByRef R As Double, ByRef MyU As Integer, _
                                           ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
                                           ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, _
                                           ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep, Optional ByVal IncludeSoilReinf As Boolean = True) As Double

            Dim Mresist As Double = 0
            Dim CosN1 As Double
            ' Supports inactive at stage MyN, and any support when SUP_Type is 3, contribute 0.
            If SP.IsActive(MyN) Then
                If Not SL.SUP_Type = 3 Then

                    Dim VAL As Double, HAL As Double, sinAlph As Double
                    Dim V As Double
                    Dim IsADDstab As Boolean
                    Dim PullOOutStrenght As Double, Htb As Double
                    Dim PoolOutGeo As Double
                    Dim WallIntersect As Boolean
                    Dim iSliceInt As Integer
                    Dim PverticalTiebackSupportPONT As Integer
                    Dim isSliceSupInter As Integer

                    IsADDstab = False

                    'PARAMETRI DI SUPPORTO
                    Dim SoilRightWallX As Double = S.Slices(0).Xs1
                    ' SoilRightWallX is where the first slice starts and SoilLeftWallX is where
                    ' the last one ends. The support cases below test SP.X against these bounds.
                    Dim SoilLeftWallX As Double = S.Slices(S.Slices.GetUpperBound(0)).Xs2

                    Dim IsActiveSUP As Double = 0
                    Dim Fdirection As Double = 0
                    Dim PP As Double = 0


                    WallIntersect = False


                    Select Case SP.Type
                        Case Is = 0

                            'è tirante
                            'calcola la resistenza dell'ancoraggio, questa disponibilità deve essere divisa per lo sprofondamento (se UseFsupp = faLSE)
                            'che è pari al valore F tabellare - (FZ-FZwall) che a sua voltya deve essere ridotta dell'area della falda che sta su FZ, 
                            'la resistenza è poi spalmata lungo la lunghezza ancorata.

                            PullOOutStrenght = EFF_Tieback(MyN, SP, S, MyB, P3.Tiebacks, Mresist, PoolOutGeo, DR_Side, MyU, MySoils, tempUserCode, DS, Xint:=HAL, Yint:=VAL, iSliceInt:=iSliceInt, InterVertFaceB:=WallIntersect, UseCustomLineMode:=UseCustomLineMode, UseSoilCodeB:=UseSlopeCodeB, P3:=P3)

                            'Either the F values are user input or designer is forced to use the soil codes


                            Fdirection = 1


                            If PullOOutStrenght > 0 Then
                                'THE CODE MUST USE THE CORRECT DATA
                                PullOOutStrenght = PullOOutStrenght
                            End If

                            Select Case SL.SUP_Type
                                Case Is = 0
                                    'ANALYZE FOR A SET FX
                                    PP = System.Math.Min(Math.Abs(SP.Fx(MyN)), Mresist) / SP.S
                                Case Is = 1
                                    PP = System.Math.Min(SP.PallSTR(MyN), Mresist) / SP.S
                                Case Is = 2
                                    ' Ultimate mode caps the structural ultimate by the ultimate
                                    ' pull-out PoolOutGeo, not by the allowable value held in
                                    ' Mresist.
                                    PP = System.Math.Min(SP.PultSTR(MyN), PoolOutGeo) / SP.S
                            End Select


                            'SCOMPONI LA FORZA PP nella direzione XS e YS e trova il braccio rispetto alla ERTA...

                            If PP > 0 Then
                                If Not WallIntersect Then
                                    'assumiamo che il piano sia sempre P.G.
                                    CosN1 = Math.PI - S.Slices(iSliceInt).an

                                    'TORSIONE INDOTTA
                                    If Not SL.Option_IncreaseBaseShearDueToTiebacks Then


                                        'INDUCED MOMENT
                                        Dim AngleIn As Double = SP.Angle * Math.PI / 180.0
                                        Htb = Moment_ForceShearAtSlice(PP, AngleIn, HAL, VAL, SLP.X, SLP.Y, CosN1, S.Slices(iSliceInt).FR)
                                        ''adesso siamo in PG
                                        ''se abbiamo scelto la funzione che complicherebbe la formulazione take into account the inclination of .. 
                                        ''in EJGe (2005)
                                        If SL.UseFactorForTiebackShear Then
                                            '1 Indica che il calcolo è fatto assumendo che l'ancoraggio è ortogonale alla superficie destra e sinistra viene messo un muro...
                                            '1 is that the shear force at each column depends on the orientation of the passive element. 
                                            '1 The corresponding increment is dU = (1 – RT sin2(i – T))  Pi each time the interslice forces are mobilised.

                                            'We propose to take into account ths        
                                            'replacing the increase of Pi by an increase ROT(1 – RT sin2(i – T)) Pi...
                                            Htb *= Math.Min(SL.FactorTiebackShear, 1) '1 (1 – RT sin2(i – T))

                                        End If

                                    Else
                                        Dim FACTOR As Double = 1
                                        If SL.UseFactorForTiebackShear Then
                                            FACTOR = SL.FactorTiebackShear
                                        End If

                                        S.Slices(iSliceInt).tBtiebacks += ForceShearAtSlice_DueToF(FACTOR * PP, SP.Angle * Math.PI / 180.0, HAL, VAL, SLP.X, SLP.Y, CosN1, S.Slices(iSliceInt).FR)

                                        S.Slices(iSliceInt).nTiebacks += PP * Math.Sin(SP.Angle * Math.PI / 180.0 + S.Slices(iSliceInt).anDIR)
                                        S.Slices(iSliceInt).TpTiebacks += PP * Math.Abs(Math.Cos(SP.Angle * Math.PI / 180.0 + S.Slices(iSliceInt).anDIR))
                                        S.Slices(iSliceInt).FsupX += PP * Math.Cos(SP.Angle * Math.PI / 180.0)
                                        S.Slices(iSliceInt).FsupY += PP * Math.Sin(SP.Angle * Math.PI / 180.0)

                                        ' With this option the tieback acts only through the slice
                                        ' force totals above. IsADDstab skips the moment sum
                                        ' below, so this support returns 0 here and its effect is
                                        ' not counted twice.
                                        IsADDstab = True

                                        If Not SL.IgnoreTiebackNormalAtWall Then
                                            ' This call adds the tieback's vertical component to
                                            ' the slice under the head.
                                            PverticalTiebackSupportPONT = PverticalTiebackSupportAtPointOfApplication(MyN, SP, S, PverticalTiebackSupportPONT, DS, iSliceInt)
                                        End If


                                    End If




                                Else

                                    'The normal is taken at the interface with the wall ....SP.AlphaX
                                    'the Ancoraggi are not placed at the Interslice surface
                                    If iSliceInt = 0 Then
                                        'PG SX
                                        'PIANO VERTICALE

                                        Dim isBottomBorIN As Boolean = UseSoilMassParameters(HAL, VAL)

                                        Dim SoilIN As Soil = SoilAt_XYZ_DS(MyN, HAL, VAL, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, isBottomBorIN, P3.Slabs, P3, 0)

                                        If SoilIN.FR > 0 Then
                                            Dim AngleIn As Double = SP.Angle * Math.PI / 180.0
                                            ' On the first slice's vertical face the normal is
                                            ' PI/2 and the face soil's FR is used. With FR = 0,
                                            ' Htb stays 0.
                                            Htb = Moment_ForceShearAtSlice(PP, AngleIn, HAL, VAL, SLP.X, SLP.Y, Math.PI / 2, SoilIN.FR)
                                        End If
                                    ElseIf iSliceInt > 0 Then

                                        'CALCOLA IL MOMENTO DELLO SLICE RISPETTO A XC,ZC che è l'intersezione delle due superfici,,..
                                        'a partire da ALPHA.. o dalla interfaccia a meno copri)

                                        Dim isBottomBorIN As Boolean = UseSoilMassParameters(HAL, VAL)

                                        Dim SoilIN As Soil = SoilAt_XYZ_DS(MyN, HAL, VAL, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, isBottomBorIN, P3.Slabs, P3, 0)
                                        If SoilIN.FR > 0 Then
                                            Dim AngleIn As Double = SP.Angle * Math.PI / 180.0
                                            ' The same applies to the last slice's face, with the
                                            ' normal at 3·PI/2.
                                            Htb = Moment_ForceShearAtSlice(PP, AngleIn, HAL, VAL, SLP.X, SLP.Y, 3 * Math.PI / 2, SoilIN.FR)
                                        End If
                                    End If
                                End If
                            End If
                            ' The shear contribution is always taken as positive.
                            Htb = Math.Abs(Htb)

                        Case Is = 1
                            'è pali lamellare rigidi verticali verso monte
                            If Math.Cos(SP.Angle * Math.PI / 180) < 0 Then

                                If SP.X < SoilRightWallX Then Mresist_Support = 0 : GoTo 1511
                                If SP.X > SoilLeftWallX Then
                                    Mresist_Support = 0 : GoTo 1511
                                Else
                                    ' Past the two checks above, SP.X lies inside. With cos < 0
                                    ' the free end SP.X - Lfree·cos lies right of SP.X, so the
                                    ' pile counts only when that end passes SoilLeftWallX.
                                    If SP.X >= SoilRightWallX And _
                                       SP.X - (SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180)) <= SoilLeftWallX Then
                                        Mresist_Support = 0 : GoTo 1511
                                    End If
                                End If
                            Else

                                If SP.X > SoilLeftWallX Then

                                    Mresist_Support = 0 : GoTo 1511
                                End If
                                ' The first condition holds only when SP.X equals SoilLeftWallX,
                                ' since larger values have already returned.
                                If SP.X >= SoilLeftWallX And _
                                        SP.X - (SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180)) >= SoilRightWallX Then

                                    Mresist_Support = 0 : GoTo 1511
                                End If

                                If SP.X < SoilRightWallX Then Mresist_Support = 0 : GoTo 1511
                            End If

                            'SONO INTERNI A P e Q
                            IsActiveSUP = 1
                            Fdirection = -1

                            Select Case SL.SUP_Type
                                Case Is = 0

                                    PP = SP.Fx(MyN) / SP.S


                                Case Is = 1

                                    PP = SP.PallSTR(MyN) / SP.S


                                Case Is = 2

                                    PP = SP.PultSTR(MyN) / SP.S


                            End Select


                            '_______________________________________________________________________________________________________________________________
                        Case Is = 2
                            'è pali lamellare rigidi verticali verso valle

                            If SP.X < SoilRightWallX Then Mresist_Support = 0 : GoTo 1511
                            If SP.X > SoilLeftWallX Then Mresist_Support = 0 : GoTo 1511

                            If Math.Cos(SP.Angle * Math.PI / 180) < 0 Then

                                '### IS A  PALO LAMELLARE RIGIDO VERTICALI VERSO VALLE###

                                'SE SP è esterno a O allora è 0
                                'SONO INTERNI A P e Q
                                If SP.X >= SoilRightWallX And _
                                    SP.X - (SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180)) <= SoilLeftWallX Then
                                    Mresist_Support = 0 : GoTo 1511
                                Else
                                    'è pali lamellare rigidi verticali verso valle
                                    Fdirection = 1

                                End If
                            Else

                                'SP è dx O. Allora si verifica solo se è interno a O e P (se c'è)
                                'SONO INTERNI A P e Q
                                If SP.X >= SoilLeftWallX And _
                                       SP.X - (SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180)) >= SoilRightWallX Then
                                    Mresist_Support = 0 : GoTo 1511


                                Else
                                    Fdirection = -1

                                End If
                            End If
                            'SONO INTERNI A P e Q
                            IsActiveSUP = 1

                            Select Case SL.SUP_Type
                                Case Is = 0
                                    PP = SP.Fx(MyN) / SP.S


                                Case Is = 1

                                    PP = SP.PallSTR(MyN) / SP.S


                                Case Is = 2
                                    PP = SP.PultSTR(MyN) / SP.S


                            End Select


                        Case Is = 3


                            '_______________________________________________________________________________________________________________________________
                            'è un paramento rigido o un sovrastruttura rigida

                            'IF SP.x è interno a O e P..se presente..
                            'SONO INTERNI A O e P (se c'è)
                            If Math.Cos(SP.Angle * Math.PI / 180) < 0 Then
                                If SP.X < SoilRightWallX Then Mresist_Support = 0 : GoTo 1511

                                If SP.X >= SoilRightWallX And _
                                        SP.X - (SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180)) <= SoilLeftWallX Then
                                    Mresist_Support = 0 : GoTo 1511
                                End If
                            Else

                                If SP.X > SoilLeftWallX Then

                                    Mresist_Support = 0 : GoTo 1511
                                End If
                                If SP.X >= SoilLeftWallX And _
                                        SP.X - (SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180)) >= SoilRightWallX Then

                                    Mresist_Support = 0 : GoTo 1511
                                End If

                            End If
                            Fdirection = -1
                            'SONO INTERNI A P e Q
                            IsActiveSUP = 1

                            Select Case SL.SUP_Type
                                Case Is = 0
                                    PP = SP.Fx(MyN) / SP.S


                                Case Is = 1

                                    PP = SP.PallSTR(MyN) / SP.S


                                Case Is = 2
                                    PP = SP.PultSTR(MyN) / SP.S


                            End Select


                        Case Is = 4
                            'è piedino a sx sostegno lamellare verticale 
                            ' verso monte; solo nella progettazione rigido il bilanciamento della spinta a monte...
                            'IF SP.x è interno a O e P..se presente..
                            If SP.X < SoilRightWallX Then
                                Mresist_Support = 0 : GoTo 1511
                            Else
                                'SONO INTERNI A O e P (se c'è)
                            End If
                            If SP.X > SoilLeftWallX Then
                                Mresist_Support = 0 : GoTo 1511
                            Else
                                'SONO INTERNI A O e P (se c'è)

                            End If
                            IsActiveSUP = 1
                            Fdirection = 1

                            ' IsActiveSUP is already 1, so PP is always SP.Fx divided by SP.S,
                            ' whatever SUP_Type is.
                            PP = IsActiveSUP * SP.Fx(MyN) / SP.S


                        Case Is = 5
                            'è piedino a dx di sostegno lamellare verticale verso 
                            ' monte; solo nella progettazione rigido il bilanciamento della spinta a monte...

                            'IF SP.x è interno a O e P..se presente..
                            If SP.X < SoilRightWallX Then Mresist_Support = 0 : GoTo 1511
                            If SP.X > SoilLeftWallX Then Mresist_Support = 0 : GoTo 1511


                            'SONO INTERNI A P e Q

                            Fdirection = 1
                            IsActiveSUP = 1

                            PP = IsActiveSUP * SP.Fx(MyN) / SP.S

                            '_______________________________________________________________________________________________________________________________
                        Case Is = 6
                            'barra o chiodi sola resività LIMIT..


                        Case Is = 7
                            'è uncane rovescio

                        Case Is = 8, 9, 10
                            'prevede la presenza di MSER
                            'prevede la possbilità di soils reifnforcement
                            If IncludeSoilReinf Then
                                Dim INanch As Double = SP.Angle * Math.PI / 180

                                'IF SP.x è interno a O e P..se presente..
                                'SONO INTERNI A O e P (se c'è)

                                Fdirection = 1


                                Dim TBSR As Double = CAP_MSE_Reinforcement_Tension(MyN, SP, S, MyB, sinAlph, V, DR_Side, MySoils, tempUserCode, DS, HAL, VAL, iSliceInt, WallIntersect, isSliceSupInter)

                                ' A negative iSliceInt from CAP_MSE_Reinforcement_Tension leaves
                                ' PP at 0, so the support gives no moment.
                                If iSliceInt >= 0 Then
                                    Select Case SL.SUP_Type

                                        Case 0
                                            'ANALYZE FOR A SET FX

                                            PP = SP.Fx(MyN)

                                            Dim TBSRperFu As Double = TBSR / SP.SoilReinfResults(MyN).sFu(0)

                                        Case Is = 1

                                            PP = SP.PallSTR(MyN)
                                            ' Allowable mode caps the structural value by the
                                            ' reinforcement tension reduced by FS_GEO. Ultimate
                                            ' mode below caps it by the tension itself.
                                            PP = System.Math.Min(PP, TBSR / SP.FS_GEO(MyN))

                                        Case Is = 2

                                            PP = SP.PultSTR(MyN)
                                            PP = System.Math.Min(PP, TBSR)

                                    End Select

                                    PP = PP / SP.S

                                End If
                            End If

                    End Select

                    If Not IsADDstab Then
                        'IF SP.Z è tra 0 e R from the slsliding suface
                        If (System.Math.Abs(SLP.Y - SP.Z) <= R) Then
                            ' For DR_Side = 1 this reverses the sign of Fdirection. For DR_Side =
                            ' 0 it becomes 0, and only the vertical-component term below remains.
                            Fdirection = Fdirection * (-DR_Side)


                            ' This is the moment about (SLP.X, SLP.Y) with the force applied at
                            ' the head (SP.X, SP.Z): vertical lever times horizontal component,
                            ' minus horizontal lever times vertical component. Example: PP = 10,
                            ' angle 30°, SLP.Y - SP.Z = 4, SLP.X - SP.X = 2 and Fdirection -1 give
                            ' 4·(-1)·10·0.866 - 2·10·0.5 = -44.64.
                            Mresist_Support = (SLP.Y - SP.Z) * Fdirection * PP * System.Math.Cos(SP.Angle * Math.PI / 180) + -(SLP.X - SP.X) * PP * Math.Sin(SP.Angle * Math.PI / 180)


                        End If

                        ' Htb is added even when the head lies farther than R vertically from
                        ' SLP.Y. Only the tieback case sets it.
                        Mresist_Support += Htb
                    End If
                End If
            End If


1511:       Return Mresist_Support


        End Function

        ''' <summary>
        ''' Returns the fraction, from 0 to 1, of the ultimate pull-out PultGEO still available
        ''' beyond the sliding surface, and sets RgeoALL and RgeoULT. It also reports the crossing
        ''' point, its slice index (-1 if none) and whether the crossing is on a vertical face.
        ''' </summary>
        Function EFF_Tieback(ByRef MyN As Integer, ByRef SP As Support, ByRef S As SlidingSurface, ByRef MyB As Boring, _
                                        ByRef TB() As Tieback, _
                                        ByRef RgeoALL As Double, ByRef RgeoULT As Double, _
                                        ByRef DR_Side As Integer, ByRef MyU As Integer, _
                                           ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
                                           ByRef DS As DesignSection, _
                                           ByRef Xint As Double, ByRef Yint As Double, ByRef iSliceInt As Integer, _
                                           ByRef InterVertFaceB As Boolean, _
                                           ByRef UseCustomLineMode As Boolean, ByRef UseSoilCodeB As Boolean, _
                                           ByRef P3 As Project3D_Deep) As Double


            Dim BaseInter As Double
            Dim BaseInterALL As Double
            Dim WallIntersect As Boolean = False
            Dim XintFound As Double, YintFound As Double
            Dim CapgMessage As String = Nothing

            ' The outputs are reset so that early returns report no crossing.
            iSliceInt = -1 : InterVertFaceB = False


            Dim DROP As Double = SP.Angle * Math.PI / 180
            'CASE TIEBACKS ancoraggi
            Dim IsPullOOutOK As Boolean = False
            Dim SX As Double, SZ As Double
            Dim DX As Double, DZ As Double
            ' Example: angle 15°, head (0,0), Lfree 10 and Lfix 6 give SX = -9.66, SZ = -2.59, DX
            ' = -15.45 and DZ = -4.14.
            SX = SP.X - (SP.Lfree * Math.Cos(DROP))
            SZ = SP.Z - (SP.Lfree * Math.Sin(DROP))
            DX = SP.X - ((SP.Lfree + SP.Lfix) * Math.Cos(DROP))
            DZ = SP.Z - ((SP.Lfree + SP.Lfix) * Math.Sin(DROP))

            'll'ancoraggio, lungo la sua lunghezza libera, esiste solo dentro la superficie di scorrimento.
            'SE è missed oppure interseca la slisding suface all'esterno, non è attivo..


            Dim IsInside_SX As Boolean = Y_SlidingSurfaceBase(S, SX, BaseInter)

            Dim IsInside_DX As Boolean = Y_SlidingSurfaceBase(S, DX, BaseInterALL)

            ' The free-length end is outside the surface's x range, so the full geotechnical
            ' values apply and the efficiency is 1. SX and SZ move to the head so the search below
            ' tests the whole anchor, from head to fixed end.
            If Not IsInside_SX Then
                EFF_Tieback = 1
                RgeoALL = SP.PallGEO(MyN)
                RgeoULT = SP.PultGEO(MyN)
                IsPullOOutOK = True
                SX = SP.X
                SZ = SP.Z
                'la freelenght è interna..mentre la lunghezza fissa taglia la slsiding surface..
            Else

                If IsInside_SX And IsInside_DX Then
                    'CASI
                    If SZ >= BaseInter And DZ >= BaseInterALL Then

                        EFF_Tieback = 0
                        RgeoALL = 0
                        RgeoULT = 0
                        GoTo 1111

                    End If
                End If

                If IsInside_SX And Not IsInside_DX Then
                    If SZ <= BaseInter Then
                        'Ancoraggio non attivo a causa di una defaillance interna della lunghezza fissa da prima del raggiungimento del punto di fine di spostamento...
                        EFF_Tieback = 1
                        RgeoALL = SP.PallGEO(MyN)
                        RgeoULT = SP.PultGEO(MyN)
                        IsPullOOutOK = True
                        SX = SP.X
                        SZ = SP.Z
                    End If
                ElseIf IsInside_SX And IsInside_DX Then
                    If SZ <= BaseInter And DZ <= BaseInterALL Then
                        EFF_Tieback = 1
                        RgeoALL = SP.PallGEO(MyN)
                        RgeoULT = SP.PultGEO(MyN)
                        IsPullOOutOK = True
                        SX = SP.X
                        SZ = SP.Z
                        'la freelenght è interna..mentre la lunghezza fissa taglia la slsiding surface..
                    End If
                End If
            End If

            'trova dove getta l'ancoraggio...


            Dim E As Integer = S.Slices.GetUpperBound(0)
            ' A vertical face at the first slice exists only where the ground top ZT1 is above the
            ' base Zs1. A crossing there wins over base crossings because the GoTo bypasses the
            ' loop.
            If S.Slices(0).ZT1 > S.Slices(0).Zs1 Then

                WallIntersect = LineSegmentsIntesect(S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).Xs1, S.Slices(0).ZT1, SX, SZ, DX, DZ, XintFound, YintFound)
                If WallIntersect Then
                    Xint = XintFound
                    Yint = YintFound
                    iSliceInt = 0
                    InterVertFaceB = True
                    GoTo 1511
                End If

            End If
            If S.Slices(E).ZT2 > S.Slices(E).Zs2 Then
                WallIntersect = LineSegmentsIntesect(S.Slices(E).Xs2, S.Slices(E).Zs2, S.Slices(E).Xs2, S.Slices(E).ZT2, SX, SZ, DX, DZ, XintFound, YintFound)
                If WallIntersect Then
                    Xint = XintFound
                    Yint = YintFound
                    ' Only 0 or E mark a face crossing, which is why Mresist_Support treats any
                    ' positive index with WallIntersect as the last slice's face.
                    iSliceInt = E
                    InterVertFaceB = True
                    GoTo 1511
                End If
            End If


            ' The first base segment crossed, in slice order, is taken.
            For bb As Integer = 0 To E
                WallIntersect = LineSegmentsIntesect(S.Slices(bb).Xs1, S.Slices(bb).Zs1, S.Slices(bb).Xs2, S.Slices(bb).Zs2, SX, SZ, DX, DZ, XintFound, YintFound)
                If WallIntersect Then
                    Xint = XintFound
                    Yint = YintFound
                    iSliceInt = bb
                    GoTo 1511
                End If

            Next

            ' No crossing gives zero capacity, even in the cases above that set full capacity,
            ' because none of them skips the search.
            If Not WallIntersect Then
                EFF_Tieback = 0
                RgeoALL = 0
                RgeoULT = 0

                GoTo 1111
            End If


1511:
            ' Only partial cases reach here. Capacity is recomputed for a copy whose free length
            ' runs from the head to the crossing and whose fixed length runs from the crossing to
            ' the fixed end.
            If Not IsPullOOutOK Then
                Dim TBTEMP As New Support
                Dim A_NPT As Integer = 10
                REDIM_Support_Results(MyN, TBTEMP, False, P3.Slabs, DS.ProjectInfo)

                CopySupport(SP, TBTEMP, False, True, True)
                TBTEMP.Lfree = Math.Sqrt((SP.X - Xint) ^ 2 + (SP.Z - Yint) ^ 2)
                ' Example: head (0,0), crossing (-12,-3) and fixed end (-15.45,-4.14) give Lfree =
                ' √153 = 12.37 and Lfix = √(3.45² + 1.14²) = 3.63.
                TBTEMP.Lfix = Math.Sqrt((Xint - DX) ^ 2 + (Yint - DZ) ^ 2)

                'calcola Raltgeo

                RgeoULT = Tieback.Tieback_CAPG(MyN, TBTEMP, DS.Staging(SP.WallIndex).S(MyN), DS.Water(SP.WallIndex, MyN), DS.MyWall(SP.WallIndex), MyB, A_NPT, MyU, MySoils, tempUserCode, DS, DS.UseSoilBonds, TB(SP.Index), UseCustomLineMode, UseSoilCodeB, CapgMessage, DS.Staging(SP.WallIndex).Wres, P3)
                Dim P_G_temp As Double = 1 'indica nulla rispetto all'ammesso...(espresso per unità)...
                Dim F_ANCH_T_temp As Double = 1
                Dim F_ANCH_P_temp As Double = 1
                Dim FS_GEO_TB As Double = TB(SP.Index).FSgeo
                Dim TBSUM As Double = 1
                Dim FS_GEO_F_tb As Double = TB(SP.Index).FSgeo


                F_ANCH_T_temp = tempUserCode.S(0).F_ANCH_T
                F_ANCH_P_temp = tempUserCode.S(0).F_ANCH_P

                If SP.IsPermanent Then
                    P_G_temp = F_ANCH_P_temp
                Else
                    P_G_temp = F_ANCH_T_temp
                End If

                If DS.Staging(0).S(MyN).Use_UserTiebackGEOFS Then
                    FS_GEO_TB = DS.Staging(0).S(MyN).FS_TiebackGEO
                End If


                If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(MyN).UseMultipleCodes Or UseSoilCodeB Then
                    TBSUM = tempUserCode.S(0).F_Qskin
                    If Not tempUserCode.S(0).AllowFSgeoUSER Then
                        ' When the code disallows a user factor, FS_GEO_TB drops to 1 and only
                        ' F_Qskin reduces the allowable value.
                        FS_GEO_TB = 1
                    End If
                End If

                ' This block runs after the general code factors, so with UseSoilCodeB the
                ' SoilCodes values take precedence.
                If UseSoilCodeB Then
                    If SP.IsPermanent Then
                        P_G_temp = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_ANCH_P

                    Else
                        P_G_temp = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_ANCH_T

                    End If

                    TBSUM = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_Qskin
                    If Not SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).AllowFSgeoUSER Then
                        FS_GEO_TB = 1
                    End If
                End If

                ' Example: 300 / 1.2 = 250, which stays 250 under a PultGEO of 400. With FS_GEO_TB
                ' 1.5 and TBSUM 1.1 the allowable value is 250 / 1.65 = 151.5, and the efficiency
                ' is 250 / 400 = 0.625.
                RgeoULT = RgeoULT / P_G_temp

                RgeoULT = System.Math.Min(RgeoULT, SP.PultGEO(MyN))

                FS_GEO_F_tb = FS_GEO_TB * TBSUM

                RgeoALL = RgeoULT / FS_GEO_F_tb

                Try
                    EFF_Tieback = RgeoULT / SP.PultGEO(MyN)
                Catch ex As Exception
                    EFF_Tieback = 0
                End Try
                ' The efficiency is clamped to at most 1.
                EFF_Tieback = System.Math.Min(EFF_Tieback, 1)
            End If



1111:
            Return EFF_Tieback
        End Function

        ''' <summary>
        ''' Adds a tieback's vertical component to the slice that holds its head, unless that slice
        ''' is the crossing slice.
        ''' </summary>
        Function PverticalTiebackSupportAtPointOfApplication(ByRef MyN As Integer, ByRef MySP As Support, ByRef S As SlidingSurface,
                                                          ByRef iSlice As Integer, ByRef DS As DesignSection, ByRef iSliceInt As Integer) As Double


            iSlice = -1

            ' When a right wall is used and the support runs between two different walls, nothing
            ' is added and -1 is returned.
            If DS.UseRightWall AndAlso MySP.WallIndexEnd >= 0 And MySP.WallIndex >= 0 And Not MySP.WallIndexEnd = MySP.WallIndex Then
                Return iSlice
            End If


            ' Both bounds are inclusive, so an X on a slice boundary matches the lower-index slice
            ' first.
            For IsBB As Integer = 0 To S.Slices.GetUpperBound(0)
                If Not MySP.X < S.Slices(IsBB).Xs1 And _
                    Not MySP.X > S.Slices(IsBB).Xs2 Then

                    'trovo ZT1 e ZT2
                    Find_VALinBetweenX(MySP.X, S.Slices(IsBB).Xs1, S.Slices(IsBB).ZT1, S.Slices(IsBB).Xs2, S.Slices(IsBB).Zs2)
                    Find_VALinBetweenX(MySP.X, S.Slices(IsBB).Xs1, S.Slices(IsBB).Zs1, S.Slices(IsBB).Xs2, S.Slices(IsBB).Zs2)


                    If MySP.WallIndex >= 0 Then

                        Dim Z5sx As Double = DS.Staging(MySP.WallIndex).MyWall.Top

                        ' The crossing slice is skipped because the caller already added this
                        ' tieback's vertical component to its FsupY. Here Fx is used rather than
                        ' the capped PP.
                        If Not iSliceInt = IsBB Then
                            S.Slices(IsBB).FsupY += MySP.Fx(MyN) * Math.Sin(MySP.Angle * Math.PI / 180) / MySP.S

                            ' The function returns the index one below the slice that received the
                            ' load.
                            iSlice = IsBB - 1

                            Exit For

                        End If
                    End If
                End If

                ' This early exit relies on the slices being ordered by increasing x.
                If S.Slices(IsBB).Xs1 > MySP.X Then
                    'gia superato..
                    GoTo 10
                End If
            Next

10:

            Return iSlice
        End Function

    End Class


End Module
