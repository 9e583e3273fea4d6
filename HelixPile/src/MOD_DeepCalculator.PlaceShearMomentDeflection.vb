Option Strict Off
Option Explicit On

Imports System.Math
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra.Solvers
Imports MathNet.Numerics.LinearAlgebra.Double.Solvers

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' ''************************************************************************************************* PLACE_CALCULATION. ROUTINES FOR RESULTS DISPLAY
    ''' ************************************************************************************************************************* Place_TotalSoilHorPress
    ''' </summary>
    Sub Place_TotalSoilHorPress(ByRef DS As DesignSection)
        Dim i As Integer
        Dim iMyS As Integer
        ' Both bounds are inclusive, so GetNumberOfWalls and GetNumberOfStages are taken as
        ' highest indices.
        For i = 0 To DS.GetNumberOfWalls
            For iMyS = 0 To DS.GetNumberOfStages
                Call Place_TotalSoilHorPress(DS.Staging(i).Wres, DS.Staging(i).S(iMyS), iMyS)
            Next iMyS
        Next i
    End Sub
    Sub Place_TotalSoilHorPress(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer)
        Dim bIsClayUndrained As Boolean
        ' Only UndrainedAnalysis 3 selects the branch that can leave water out.
        If ST.UndrainedAnalysis = 3 Then bIsClayUndrained = True
        Dim i As Integer
        Dim myNode As Integer = MyW.RES.EL.GetUpperBound(0)
        If bIsClayUndrained Then
            For i = 0 To myNode
                Call Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpLI(i), MyW.WpresL(i, MyN), MyN)
                Call Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpLJ(i), MyW.WpresL(i, MyN), MyN)
                Call Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpRI(i), MyW.WpresR(i, MyN), MyN)
                Call Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpRJ(i), MyW.WpresR(i, MyN), MyN)
            Next i
        Else
            For i = 0 To myNode
                Call Place_TotalSoilHorPressSoilSpring(MyW.SpLI(i), MyW.WpresL(i, MyN), MyN)
                Call Place_TotalSoilHorPressSoilSpring(MyW.SpLJ(i), MyW.WpresL(i, MyN), MyN)
                Call Place_TotalSoilHorPressSoilSpring(MyW.SpRI(i), MyW.WpresR(i, MyN), MyN)
                Call Place_TotalSoilHorPressSoilSpring(MyW.SpRJ(i), MyW.WpresR(i, MyN), MyN)
            Next i
        End If
        'Clean the J springs of the last node
        MyW.SpRJ(myNode).Sht(MyN) = 0
        MyW.SpLJ(myNode).Sht(MyN) = 0
    End Sub
    Sub Place_TotalSoilHorPressSoilSpring(ByRef S As SoilSpring, ByRef Uwat As Double, ByRef MyN As Integer)
        ' Inactive springs end at zero.
        S.Sht(MyN) = 0
        If S.IsActive(MyN) Then
            S.Sht(MyN) = S.R(MyN) + Uwat
        End If
    End Sub
    Sub Place_TotalSoilHorPressSoilSpring_TotalClays(ByRef S As SoilSpring, ByRef Uwat As Double, ByRef MyN As Integer)
        S.Sht(MyN) = 0
        If S.IsActive(MyN) Then
            ' Springs with SoilType 1 take the reaction alone with no water added. Other soils get
            ' reaction plus water, as in the drained routine.
            If S.SoilType(MyN) = 1 Then 'Clay Undrained
                S.Sht(MyN) = S.R(MyN)
            Else
                S.Sht(MyN) = S.R(MyN) + Uwat
            End If
        End If
    End Sub
    Function Place_Shear(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef FX() As Double, ByRef Winst As WallInstance) As Double
        '*********************************************************************
        ' Revisions:
        ' 1.0    25-6-2007    Creazione della funzione
        '*********************************************************************
        Dim i As Integer
        'Valore del tagliante in testa al palo
        Vi(0) = 0.0#
        'nel nodo 1 il taglierima è pari non solo al carico lineare
        'ma anche al eventuale carico concentrato applicato in testa
        Vj(0) = FX(0) + QL(0)
        Dim myDL As Double
        Dim MyIcos As Double
        ' The 0.5 averages the two end loads of each element, and dividing by the inclination
        ' cosine turns the elevation drop into length along the wall. With wj(i-1) 10, wi(i) 20, a
        ' drop of 2 and a cosine of 1, this adds 0.5 * 30 * 2 = 30 to the shear.
        MyIcos = 0.5 / ReturnWallInclinedCosSine(Winst)
        'Valore del taglio nella sezione superiore del palo
        For i = 1 To MyW.Nd()
            ' The length is positive only when elevations fall as the index grows.
            myDL = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
            ' Taglio prima della ripartizione del carico
            ' (valido per barre diritte e punti coincidenti)
            Vi(i) = Vj(i - 1) + (wi(i) + wj(i - 1)) * (myDL) * MyIcos
            ' Concentrated and line loads at the node make the jump from Vi to Vj.
            Vj(i) = Vi(i) + QL(i) + FX(i)
        Next i
        Place_Shear = Vj(MyW.Nd())
    End Function
    Function Place_Moment(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef Winst As WallInstance)
        '*********************************************************************
        ' Revisions:
        ' 1.0    25-6-2007    Creazione della funzione
        '*********************************************************************
        Dim i As Integer
        Dim myDL As Double
        Dim myicos As Double
        Dim myloc As Double
        'Inizializzazione del momento in testa al palo
        M1(0) = 0.0#
        'WINST E' OSTILE: A DIFFERENZA DI MYW O DS CHE DURANO UNA SESSIONE DI CALCOLO, 
        'CAMBIA CON I VARI CAMBIAMENTI DELL'UTENTE. 
        'Qundi Viene indicato come non posizione di riferimento Nord e sezione di riferimento
        'Le coordinate globali degli inserimenti sono quindi valide solo con riferimento al reale orientamento
        'del muraglione.
        'Cioè se siamo in Virtual section di un DS allora dobbiamo tenere in considerazione l'orientamento
        'Della DS in cui è visualizzata.
        myicos = 1.0 / ReturnWallInclinedCosSine(Winst)
        'Valore del momento nella sezione superiore del palo
        For i = 1 To MyW.Nd()
            myDL = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
            ' Moment of the linear load over the element plus the shear lever. With wj 10, wi 10,
            ' myloc 2 and Vj 0, the moment falls by 0.5 * 10 * 4 = 20.
            myloc = myDL * myicos
            'sezione non compatibile con angoli di inclinazione maggiori di pi greco
            M1(i) = M1(i - 1) - 0.5 * wj(i - 1) * myloc ^ 2 - (wi(i) - wj(i - 1)) * myloc ^ 2 / 6 - Vj(i - 1) * myloc
        Next i
        ' The negation runs only after the whole integration, so every step builds on the
        ' unflipped previous value. Callers receive the opposite sign, e.g. +20 for the example
        ' above.
        Dim k As Integer
        For k = 0 To MyW.Nd
            M1(k) = -M1(k)
        Next
        'M1 NEGATIVO: MOMENTO POSITIVO APPLICATO SU PARETE IN CALCESTRUZZO E DETERSIONE DI ARMATURA INFERIORE
        Place_Moment = M1(MyW.Nd)
    End Function
    ''' <summary>
    ''' Integrates moments from i1 toward i2 in either direction. The start value M1(i1) must
    ''' already be in place; only M1(0) is reset here.
    ''' </summary>
    Function Place_MomentFromNodeToNode(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyWinst As WallInstance)
        '*********************************************************************
        ' Revisions:
        ' 1.0   10/27/2005   Creazione della funzione
        ' 1.1   07/27/2018   Introduzione indici di partenza i2-i1 negativo
        '*********************************************************************
        'Gestisce ogni momento ma viene pensato per momenti simulati
        'Quindi non facenti parte della progettazione.
        'La funzione assume in input array riempiti in funzione dello stadio

        Dim i As Integer
        Dim dL As Double
        'Inizializzazione del momento in testa al palo
        M1(0) = 0.0#
        'Valore del momento nella sezione superiore del palo
        Dim MyIcos As Double
        'WINST E' OSTILE: A DIFFERENZA DI MYW O DS CHE DURANO UNA SESSIONE DI CALCOLO, 
        'CAMBIA CON I VARI CAMBIAMENTI DELL'UTENTE. 
        'Qundi Viene indicato come non posizione di riferimento Nord e sezione di riferimento
        'Le coordinate globali degli inserimenti sono quindi valide solo con riferimento al reale orientamento
        'del muraglione.
        'Cioè se siamo in Virtual section di un DS allora dobbiamo tenere in considerazione l'orientamento
        'Della DS in cui è visualizzata.
        MyIcos = 1.0 / ReturnWallInclinedCosSine(MyWinst)
        '20111129 Controllato simmetria (+) e uso di sottrazioni anziché additioni nelle trigonometrie
        If i2 >= i1 Then
            For i = i1 + 1 To i2
                dL = (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) * MyIcos
                M1(i) = M1(i - 1) - 0.5 * wj(i - 1) * dL ^ 2 - (wi(i) - wj(i - 1)) * dL ^ 2 / 6 - Vj(i - 1) * dL
            Next
        Else
            ' The backward walk takes each value from the known M1(i+1). Its shear term uses Vi of
            ' the lower node with a plus sign instead of Vj with a minus.
            For i = i1 - 1 To i2 Step -1
                dL = (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * MyIcos
                'M1(i + 1) il termine precedente è il valore noto
                M1(i) = M1(i + 1) - 0.5 * wj(i) * dL ^ 2 - (wi(i + 1) - wj(i)) * dL ^ 2 / 6 + Vi(i + 1) * dL
            Next
        End If
        Place_MomentFromNodeToNode = M1(i2)
    End Function
    ''' <summary>
    ''' Returns the first index in i1..i2 where M1 changes sign relative to M1(i1), or the first
    ''' later node where it is exactly zero, and -1 if neither occurs. Moments 5, 3, -2 from i1 = 0
    ''' give 2. If M1(i1) is zero, the first nonzero value counts as a change.
    ''' </summary>
    Function I_ZeroMoment(ByVal MyN As Integer, ByVal i1 As Integer, ByVal i2 As Integer, ByRef M1() As Double, ByVal DR_Side As Integer) As Integer
        '160101415
        'S'intende l'indice di inizio del segmento in cui il momento è nullo
        'Per individuare al variare del momento il segno della quota
        ' zero
        Dim i As Integer
        Dim X0sign As Integer '-1 sx dx +1
        Dim sign As Integer
        X0sign = 0
        I_ZeroMoment = -1
        If Not M1(i1) = 0 Then X0sign = M1(i1) / Abs(M1(i1))
        For i = i1 To i2
            If Not M1(i) = 0 Then
                If M1(i) <> 0 Then sign = M1(i) / Abs(M1(i)) Else I_ZeroMoment = i : Exit For
                If sign <> X0sign Then I_ZeroMoment = i : Exit For
            Else
                If i > i1 Then
                    I_ZeroMoment = i : Exit For
                End If
            End If
        Next
        Exit Function
    End Function
    Sub Set_Value(ByVal Val As Double, ByVal i1 As Integer, ByVal i2 As Integer, ByRef Array1() As Double)
        ' Fills i1..i2 inclusive. Any exception, such as an index past the array bounds, is caught
        ' and ignored, leaving the entries written before it.
        Try
            Dim i As Integer
            For i = i1 To i2
                Array1(i) = Val
            Next
        Catch er As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Integrates slopes upward from the bottom node, so TH(Nd) is the boundary value and must be
    ''' set by the caller. M1(0) is reset to 0 here.
    ''' </summary>
    Sub Place_CantSlope(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef TH() As Double, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef MyI As ProjectInformation, ByRef Winst As WallInstance)
        '*********************************************************************
        ' Revisions:
        ' 1.0    07/01/2007   Creazione della funzione
        '*********************************************************************
        Dim i As Integer
        Dim Dy As Double
        Dim SlopeL As Double
        Dim K1 As Double
        Dim K2 As Double
        Dim K3 As Double
        Dim K4 As Double
        Dim K6 As Double
        Dim dTH As Double

        Dim CONVf As Double 'approvata versione delta=0 1806
        Dim CONVM As Double
        Dim CONVEI As Double
        Dim CONVD As Double
        CONVf = 12.0#
        CONVM = 12.0#
        CONVEI = 1.0#
        CONVD = 1.0# / (12.0#)
        If MyI.UnitSystem = 2 Then
            CONVf = 100.0#
            CONVM = 100.0#
            CONVD = 1.0# / (100.0#)
            CONVEI = 10000.0#
        End If
        ' UnitSystem 2 also meets this test, so for it ConvLD overrides the values set just above.
        If MyI.UnitSystem >= 2 Then 'SI & GEO - assuming that EI in N m-2
            CONVf = MyI.ConvLD
            CONVM = MyI.ConvLD
            CONVD = 1.0# / (MyI.ConvLD)
            CONVEI = 1.0#
        End If

        M1(0) = 0.0#
        Dim iCoS As Double
        'WINST E' OSTILE: A DIFFERENZA DI MYW O DS CHE DURANO UNA SESSIONE DI CALCOLO, 
        'CAMBIA CON I VARI CAMBIAMENTI DELL'UTENTE. 
        'Qundi Viene indicato come non posizione di riferimento Nord e sezione di riferimento
        'Le coordinate globali degli inserimenti sono quindi valide solo con riferimento al reale orientamento
        'del muraglione.
        'Cioè se siamo in Virtual section di un DS allora dobbiamo tenere in considerazione l'orientamento
        'Della DS in cui è visualizzata.
        iCoS = 1.0 / ReturnWallInclinedCosSine(Winst)
        For i = MyW.Nd - 1 To 0 Step -1
            Dy = CONVf * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * iCoS
            K1 = wj(i) * CONVD
            K2 = wi(i + 1) * CONVD
            K3 = -Vi(i + 1)
            K4 = M1(i + 1) * CONVM
            ' Coincident elevations make Dy zero; Double division then gives infinity or NaN
            ' rather than an exception.
            SlopeL = (K1 - K2) / Dy
            K6 = MyW.EI(i, MyN) * CONVEI
            ' Slope change of element i from its linear load and from the shear Vi and moment M1
            ' at the lower node, divided by EI of element i in stage MyN. Each node reads TH(i+1),
            ' hence the bottom-up order.
            dTH = (1.0# / K6) * (K2 * Dy ^ 3 / 6.0# + SlopeL * Dy ^ 4 / 24.0# + K3 * Dy ^ 2 / 2.0# + K4 * Dy)
            TH(i) = TH(i + 1) + dTH
        Next i
    End Sub
    ''' <summary>
    ''' Integrates deflections upward from the bottom node, starting from DX0(Nd). TH must already
    ''' hold this stage's slopes.
    ''' </summary>
    Function Place_CantDeflections(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef DX1() As Double, ByRef DX0() As Double, ByRef TH() As Double, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef MyI As ProjectInformation, ByRef Winst As WallInstance) As Double
        '*********************************************************************
        ' Revisions:
        ' 1.0    02/01/2007   Creazione della Sub
        '*********************************************************************
        Dim i As Integer
        Dim myLa As Double
        Dim K2 As Double
        Dim K3 As Double
        Dim K4 As Double
        Dim K5 As Double
        Dim K6 As Double
        Dim CONVf As Double
        Dim CONVM As Double
        Dim CONVEI As Double
        Dim CONVlD As Double
        Dim CONVlM As Double
        Dim CONVEID As Double
        CONVf = 1.0#
        CONVM = 1.0#
        CONVEI = 144.0#
        CONVlD = 1.0#
        CONVlM = 12.0#
        CONVEID = 1.0#
        If MyI.UnitSystem = 2 Then
            CONVf = 100.0#
            CONVM = 100.0#
            CONVlD = 1.0#
            CONVEI = 10000.0#
            CONVlM = 1.0#
        End If
        ' UnitSystem 2 also meets this test, so for it ConvLD overrides the values set just above.
        If MyI.UnitSystem >= 2 Then 'SI & GEO - assuming that EI in N m-2
            CONVf = MyI.ConvLD
            CONVM = MyI.ConvLD
            CONVEID = 1 / MyI.ConvLD
            CONVlD = 1.0#
            CONVEI = 1.0#
            CONVlM = 1.0#
        End If

        M1(0) = 0.0#
        ' DX1(Nd) is copied from DX0 and then scaled by CONVlM along with every other node, so DX0
        ' must be in the unscaled length unit.
        DX1(MyW.Nd) = DX0(MyW.Nd)
        Dim dY As Double
        Dim myicos As Double
        'WINST E' OSTILE: A DIFFERENZA DI MYW O DS CHE DURANO UNA SESSIONE DI CALCOLO, 
        'CAMBIA CON I VARI CAMBIAMENTI DELL'UTENTE. 
        'Qundi Viene indicato come non posizione di riferimento Nord e sezione di riferimento
        'Le coordinate globali degli inserimenti sono quindi valide solo con riferimento al reale orientamento
        'del muraglione.
        'Cioè se siamo in Virtual section di un DS allora dobbiamo tenere in considerazione l'orientamento
        'Della DS in cui è visualizzata.
        myicos = 1.0 / ReturnWallInclinedCosSine(Winst)
        For i = MyW.Nd - 1 To 0 Step -1
            'Calcolo della lunghezza del muro
            myLa = CONVf * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * myicos
            dY = wj(i) * CONVEID
            K2 = wi(i + 1) * CONVEID
            K3 = -Vi(i + 1) * CONVlD
            K4 = M1(i + 1) * CONVM
            K6 = MyW.EI(i, MyN) * CONVEI
            ' Load gradient along the element. A zero myLa from coincident elevations gives
            ' infinity or NaN here.
            K5 = (dY - K2) / myLa
            Dim A, B, C, abb As Double
            A = (K2 * myLa ^ 4 / 24.0#)
            B = (K5 * myLa ^ 5 / 120.0#)
            C = K3 * myLa ^ 3 / 6.0#
            abb = K4 * myLa ^ 2 / 2.0#
            ' Cantilever deflection of the linearly loaded element plus the rigid rotation TH(i+1)
            ' * myLa carried from the lower node. Each node reads DX1(i+1), so the order must stay
            ' bottom-up.
            DX1(i) = DX1(i + 1) + (1.0# / K6) * (A + B + C + abb) + TH(i + 1) * myLa '20111106
        Next i
        ' Scaling happens once, after integration. Moving it inside the loop would compound it.
        For i = 0 To MyW.Nd
            DX1(i) = DX1(i) * CONVlM
        Next i
    End Function
    ''' <summary>
    ''' Sets the end nodes i1 and i2 to capacity values and interpolates a fictitious reaction
    ''' linearly between them. It then re-solves the spring reactions node by node according to the
    ''' sign of that reaction. Only DR_SIDE -1 and 1 do anything.
    ''' </summary>
    Sub Place_FixedCantR(ByVal MyN As Integer, ByVal DR_SIDE As Integer, ByRef MyW As WallResults, _
    ByVal i1 As Integer, ByVal i2 As Integer, ByRef saLI() As Double, ByRef saLJ() As Double, ByRef spLI() As Double, ByRef spLJ() As Double, _
                         ByRef saRI() As Double, ByRef saRJ() As Double, ByRef spRI() As Double, ByRef spRJ() As Double, ByRef Winst As WallInstance)
        'applicato 07 Giu 2005 2104
        '*********************************************************************
        ' Revisions:
        ' 1.0   11/11/2007    Fixed vector strengtheneded
        '*********************************************************************
        'Implementazione solo mista
        Dim i As Integer
        Dim mywidth As Double
        Dim K1 As Double
        Dim Asi As Double
        Dim Asj As Double
        Dim SRi(MyW.Nd) As Double               'Reaction Right Side
        Dim SRj(MyW.Nd) As Double               'Reaction Right Side
        Dim SRiA(MyW.Nd) As Double               'Reaction Right Side
        Dim SRjA(MyW.Nd) As Double               'Reaction Right Side
        Dim myicos As Double
        'WINST E' OSTILE: A DIFFERENZA DI MYW O DS CHE DURANO UNA SESSIONE DI CALCOLO, 
        'CAMBIA CON I VARI CAMBIAMENTI DELL'UTENTE. 
        'Qundi Viene indicato come non posizione di riferimento Nord e sezione di riferimento
        'Le coordinate globali degli inserimenti sono quindi valide solo con riferimento al reale orientamento
        'del muraglione.
        'Cioè se siamo in Virtual section di un DS allora dobbiamo tenere in considerazione l'orientamento
        'Della DS in cui è visualizzata.
        'applicazione 07 Giu 2005 2111
        myicos = 1.0 / ReturnWallInclinedCosSine(Winst)
        'SoilLength desueto
        mywidth = (MyW.RES.EL(i1) - MyW.RES.EL(i2)) * myicos
        Select Case DR_SIDE
            Case -1
                ' These end reactions must be written before Place_SOILWAtI runs, since it reads
                ' the spring R values set here.
                MyW.SpRJ(i1).R(MyN) = spRJ(i1)
                MyW.SpLJ(i1).R(MyN) = saLJ(i1)
                MyW.SpRI(i1).R(MyN) = spRI(i1)
                MyW.SpLI(i1).R(MyN) = saLI(i1)
                '
                MyW.SpRJ(i2).R(MyN) = saRJ(i2)
                MyW.SpLJ(i2).R(MyN) = spLJ(i2)
                MyW.SpRI(i2).R(MyN) = saRI(i2)
                MyW.SpLI(i2).R(MyN) = spLI(i2)

                Call Place_SOILWAtI(MyN, MyW, i1, Asi, Asj, MyW.RES.iExc(MyN), DR_SIDE)
                Call Place_SOILWAtI(MyN, MyW, i2, SRj(i2), SRi(i2), MyW.RES.iExc(MyN), -DR_SIDE)
                ' Linear gradient between the ends: Asj 10, SRj(i2) -10 and a width of 4 give K1 =
                ' -5, so SRj reaches 0 two length units below i1. Equal elevations at i1 and i2
                ' make the width zero and the gradient infinite or NaN.
                K1 = (SRj(i2) - Asj) / (mywidth)
                SRj(i1) = Asj
                'Calcolo della reazione fittizia dovuta alle spinte attive
                For i = i1 To i2 - 1
                    'Calcolo della quota assoluta e relativa Yp
                    SRj(i) = Asj + K1 * (MyW.RES.EL(i1) - MyW.RES.EL(i)) * myicos
                    Asi = SRj(i)
                Next i
                SRj(i2) = SRj(i2)
                'Calcolo della condizione di plasticizzazione
                For i = i1 + 1 To i2
                    ' A reaction of exactly zero takes this branch, whereas case 1 tests with a
                    ' strict < and sends zero to the other branch.
                    If SRj(i) <= 0.0 Then
                        'RESIDUO
                        SRiA(i) = saRI(i)
                        SRjA(i) = saRJ(i)
                        ' The -1 or 1 passed here becomes the Dr_Side of Place_RsoilAtIforW,
                        ' chosen by the sign of SRj. The stage's iExc value goes in as its ELpass.
                        ' SRiA and SRjA only supply wi and wj; the results land in the MyW spring
                        ' reactions.
                        Call Place_RsoilAtIforW(MyN, MyW, i, SRiA(i), SRjA(i), MyW.RES.iExc(MyN), -1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)
                    Else
                        'ATTIVOOOOOOO
                        SRiA(i) = spRI(i)
                        SRjA(i) = spRJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, SRiA(i), SRjA(i), MyW.RES.iExc(MyN), 1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)
                    End If
                    'Attenzione in realtà i valori che mi servono adesso sono le sole capacità portanti attive di valle
                Next i
            ' Mirror of case -1 with the left and right capacities exchanged.
            Case 1
                MyW.SpRJ(i1).R(MyN) = saRJ(i1)
                MyW.SpLJ(i1).R(MyN) = spLJ(i1)
                MyW.SpRI(i1).R(MyN) = saRI(i1)
                MyW.SpLI(i1).R(MyN) = spLI(i1)
                '
                MyW.SpRJ(i2).R(MyN) = spRJ(i2)
                MyW.SpLJ(i2).R(MyN) = saLJ(i2)
                MyW.SpRI(i2).R(MyN) = spRI(i2)
                MyW.SpLI(i2).R(MyN) = saLI(i2)

                Call Place_SOILWAtI(MyN, MyW, i1, Asi, Asj, MyW.RES.iExc(MyN), DR_SIDE)
                Call Place_SOILWAtI(MyN, MyW, i2, SRj(i2), SRi(i2), MyW.RES.iExc(MyN), -DR_SIDE)
                K1 = (SRj(i2) - Asj) / (mywidth)
                SRj(i1) = Asj
                For i = i1 To i2 - 1
                    SRj(i) = Asj + K1 * (MyW.RES.EL(i1) - MyW.RES.EL(i)) * myicos 'applicazione 07 Giu 2005 1105
                    Asi = SRj(i)
                Next i
                SRj(i2) = SRj(i2)
                'Calcolo della condizione di plasticizzazione
                For i = i1 + 1 To i2
                    If SRj(i) < 0.0 Then
                        SRiA(i) = spLI(i)
                        SRjA(i) = spLJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, SRiA(i), SRjA(i), MyW.RES.iExc(MyN), -1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)
                    Else
                        SRiA(i) = saLI(i)
                        SRjA(i) = saLJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, SRiA(i), SRjA(i), MyW.RES.iExc(MyN), 1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)
                    End If
                Next i
        End Select
    End Sub
    Sub Place_TotalWAtI(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal i As Integer, ByRef wi As Double, ByRef wj As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean)
        '160612
        '  131915, 140628
        'REVISED   2018 05 04
        'PICK FROM MYW TOTAL PRESSURES APPLICABLES (WATES AND ACTIVES) BASED ON VIRTUAL TESTS
        Dim Xi_Pr As Double '23072003
        Dim Xj_Pr As Double '23072003
        Dim Xi_Ar As Double '23072003
        Dim Xj_Ar As Double '23072003
        Dim Xi_W As Double '23072003
        Dim Xj_W As Double '23072003
        Dim Xi_Qr As Double '23072003
        Dim Xj_Qr As Double '23072003
        Dim MyFDR As Double 'Water Factors in relationship To Dr_Side
        Dim MyFRES As Double 'Water Factors in relationship To Dr_Side
        'myWI and MyWJ contains final result
        'Initialize Local variables values
        If Dr_Side <= 0 Then
            MyFDR = WaterFDR : MyFRES = WaterFRES
        Else
            MyFDR = WaterFRES : MyFRES = WaterFDR 'QUI SI INVERTONO
        End If
        'Selecting status
        If Dr_Side = -1 Then
            ' Above ELpass every multiplier is S. The mixed status, with only the J side changed,
            ' needs the node elevation to equal ELpass exactly as a Double.
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_W = MyW.S
                Xj_W = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Spass
                Xi_W = MyW.S
                Xj_W = MyW.Swater
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Totally passive status
                Xi_Pr = MyW.Sact
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.Spass
                Xj_Ar = MyW.Spass
                Xi_W = MyW.Swater
                Xj_W = MyW.Swater
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        Else 'In DR_Side=+1 active and passive pressures as well as LI and RI are swapped
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_W = MyW.S
                Xj_W = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Spass
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Sact
                Xi_W = MyW.S
                Xj_W = MyW.Swater
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Omogeneous condition, Passive pressure
                Xi_Pr = MyW.Spass
                Xj_Pr = MyW.Spass
                Xi_Ar = MyW.Sact
                Xj_Ar = MyW.Sact
                Xi_W = MyW.Swater
                Xj_W = MyW.Swater
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        End If
        'Place Pressures (BE CAREFUL DIRECTION +1 IS RIGHT)
        'Substtracted pressures (Passive and Active)
        wi = Xi_Pr * MyW.SpLI(i).R(MyN) + Xi_Qr * MyW.QpresI(i, MyN) - MyW.SpRI(i).R(MyN) * Xi_Ar '131915
        wj = Xj_Pr * MyW.SpLJ(i).R(MyN) + Xj_Qr * MyW.QpresJ(i, MyN) - MyW.SpRJ(i).R(MyN) * Xj_Ar
        'WATER PRESSURES -Const -Substituted pressures - Neutral pressures
        If Not UseNetWaterPressureMethodB Then
            wi = wi + Xi_W * (MyFDR * MyW.WpresL(i, MyN) - MyFRES * MyW.WpresR(i, MyN))
            wj = wj + Xj_W * (MyFDR * MyW.WpresL(i, MyN) - MyFRES * MyW.WpresR(i, MyN))
        Else
            Dim WTemp As Double
            ' Method B factors only the net difference. With WpresL 30, WpresR 10, WaterFDR 1.2
            ' and Dr_Side -1, the term is 20 * 1.2 = 24. The branch above would give 1.2 * 30 -
            ' WaterFRES * 10, i.e. 26 with WaterFRES 1.0.
            WTemp = (MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN))
            ' The factor follows the sign of the net pressure and flips for Dr_Side above zero. A
            ' net of zero stays zero.
            If Dr_Side <= 0 Then
                If WTemp > 0.0# Then WTemp = WTemp * WaterFDR Else If WTemp < 0.0# Then WTemp = WTemp * WaterFRES
            Else
                If WTemp < 0.0# Then WTemp = WTemp * WaterFDR Else If WTemp > 0.0# Then WTemp = WTemp * WaterFRES
            End If
            wi = wi + Xi_W * WTemp
            wj = wj + Xj_W * WTemp
        End If
    End Sub
    ''' <summary>
    ''' FSres multiplies every Spass multiplier, so values below 1 reduce the passive resistance.
    ''' Apart from that, this routine must stay in step with Place_TotalWAtI.
    ''' </summary>
    Sub Place_TotalWAtIwithFSres(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal i As Integer,
                                 ByRef wi As Double, ByRef wj As Double,
                                 ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean, ByRef FSres As Double)
        '160612
        '  131915, 140628
        'REVISED   2018 05 04
        'PICK FROM MYW TOTAL PRESSURES APPLICABLES (WATES AND ACTIVES) BASED ON VIRTUAL TESTS
        Dim Xi_Pr As Double '23072003
        Dim Xj_Pr As Double '23072003
        Dim Xi_Ar As Double '23072003
        Dim Xj_Ar As Double '23072003
        Dim Xi_W As Double '23072003
        Dim Xj_W As Double '23072003
        Dim Xi_Qr As Double '23072003
        Dim Xj_Qr As Double '23072003
        Dim MyFDR As Double 'Water Factors in relationship To Dr_Side
        Dim MyFRES As Double 'Water Factors in relationship To Dr_Side
        'myWI and MyWJ contains final result
        'Initialize Local variables values
        If Dr_Side <= 0 Then
            MyFDR = WaterFDR : MyFRES = WaterFRES
        Else
            MyFDR = WaterFRES : MyFRES = WaterFDR 'QUI SI INVERTONO
        End If
        'Selecting status
        If Dr_Side = -1 Then
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_W = MyW.S
                Xj_W = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Spass * FSres
                Xi_W = MyW.S
                Xj_W = MyW.Swater
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Totally passive status
                Xi_Pr = MyW.Sact
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.Spass * FSres
                Xj_Ar = MyW.Spass * FSres
                Xi_W = MyW.Swater
                Xj_W = MyW.Swater
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        Else 'In DR_Side=+1 active and passive pressures as well as LI and RI are swapped
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_W = MyW.S
                Xj_W = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Spass * FSres
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Sact
                Xi_W = MyW.S
                Xj_W = MyW.Swater
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Omogeneous condition, Passive pressure
                Xi_Pr = MyW.Spass * FSres
                Xj_Pr = MyW.Spass * FSres
                Xi_Ar = MyW.Sact
                Xj_Ar = MyW.Sact
                Xi_W = MyW.Swater
                Xj_W = MyW.Swater
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        End If
        'Place Pressures (BE CAREFUL DIRECTION +1 IS RIGHT)
        'Substtracted pressures (Passive and Active)
        wi = Xi_Pr * MyW.SpLI(i).R(MyN) + Xi_Qr * MyW.QpresI(i, MyN) - MyW.SpRI(i).R(MyN) * Xi_Ar '131915
        wj = Xj_Pr * MyW.SpLJ(i).R(MyN) + Xj_Qr * MyW.QpresJ(i, MyN) - MyW.SpRJ(i).R(MyN) * Xj_Ar
        'WATER PRESSURES -Const -Substituted pressures - Neutral pressures
        If Not UseNetWaterPressureMethodB Then
            wi = wi + Xi_W * (MyFDR * MyW.WpresL(i, MyN) - MyFRES * MyW.WpresR(i, MyN))
            wj = wj + Xj_W * (MyFDR * MyW.WpresL(i, MyN) - MyFRES * MyW.WpresR(i, MyN))
        Else
            Dim WTemp As Double
            WTemp = (MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN))
            If Dr_Side <= 0 Then
                If WTemp > 0.0# Then WTemp = WTemp * WaterFDR Else If WTemp < 0.0# Then WTemp = WTemp * WaterFRES
            Else
                If WTemp < 0.0# Then WTemp = WTemp * WaterFDR Else If WTemp > 0.0# Then WTemp = WTemp * WaterFRES
            End If
            wi = wi + Xi_W * WTemp
            wj = wj + Xj_W * WTemp
        End If
    End Sub
    ''' <summary>
    ''' Same status selection as Place_TotalWAtI, but only soil spring reactions enter and surcharge
    ''' and water are left out. The Asi and Asj values in Place_FixedCantR therefore hold soil
    ''' pressure only.
    ''' </summary>
    Sub Place_SOILWAtI(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal i As Integer, ByRef wi As Double, ByRef wj As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer)
        '160612
        '  131915
        'PICK FROM MYW SOIL PRESSURES APPLICABLES (WATES AND ACTIVES) BASED ON VIRTUAL TESTS
        Dim Xi_Pr As Double '23072003
        Dim Xj_Pr As Double '23072003
        Dim Xi_Ar As Double '23072003
        Dim Xj_Ar As Double '23072003
        Dim Xi_Qr As Double '23072003
        Dim Xj_Qr As Double '23072003
        If Dr_Side = -1 Then
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Spass
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Totally passive status
                Xi_Pr = MyW.Sact
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.Spass
                Xj_Ar = MyW.Spass
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        Else 'In DR_Side=+1 active and passive pressures as well as LI and RI are swapped
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Spass
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Sact
                Xi_Qr = MyW.S 'does not affect
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Omogeneous condition, Passive pressure
                Xi_Pr = MyW.Spass
                Xj_Pr = MyW.Spass
                Xi_Ar = MyW.Sact
                Xj_Ar = MyW.Sact
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        End If
        'Place Pressures (BE CAREFUL DIRECTION +1 IS RIGHT)
        wi = Xi_Pr * MyW.SpLI(i).R(MyN) - MyW.SpRI(i).R(MyN) * Xi_Ar
        wj = Xj_Pr * MyW.SpLJ(i).R(MyN) - MyW.SpRJ(i).R(MyN) * Xj_Ar
    End Sub
    Sub Place_RsoilAtIforW(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal i As Integer, ByRef wi As Double, ByRef wj As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer,
                         ByRef saLI() As Double, ByRef saLJ() As Double, ByRef spLI() As Double, ByRef spLJ() As Double,
                         ByRef saRI() As Double, ByRef saRJ() As Double, ByRef spRI() As Double, ByRef spRJ() As Double)
        '23072003
        Dim Xi_Pr As Double '23072003
        Dim Xj_Pr As Double '23072003
        Dim Xi_Ar As Double '23072003
        Dim Xj_Ar As Double '23072003
        Dim Xi_Qr As Double '23072003
        Dim Xj_Qr As Double '23072003
        If Dr_Side = -1 Then
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Spass
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Totally passive status
                Xi_Pr = MyW.Sact
                Xj_Pr = MyW.Sact
                Xi_Ar = MyW.Spass
                Xj_Ar = MyW.Spass
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        Else
            If MyW.RES.EL(i) > ELpass Then 'Totally active status
                Xi_Pr = MyW.S
                Xj_Pr = MyW.S
                Xi_Ar = MyW.S
                Xj_Ar = MyW.S
                Xi_Qr = MyW.S
                Xj_Qr = MyW.S
            ElseIf MyW.RES.EL(i) = ELpass Then 'Mixing condition, only J side is in Pass condition
                Xi_Pr = MyW.S
                Xj_Pr = MyW.Spass
                Xi_Ar = MyW.S
                Xj_Ar = MyW.Sact
                Xi_Qr = MyW.S
                Xj_Qr = MyW.Sact
            ElseIf MyW.RES.EL(i) < ELpass Then 'Totally passive status
                Xi_Pr = MyW.Spass
                Xj_Pr = MyW.Spass
                Xi_Ar = MyW.Sact
                Xj_Ar = MyW.Sact
                Xi_Qr = MyW.Sact
                Xj_Qr = MyW.Sact
            End If
        End If
        ' Only -1 and 1 write reactions; other Dr_Side values leave the springs untouched.
        Select Case Dr_Side
            Case -1 'Excavated Side is is Left (TOL)
                'Backfill side is on right
                'myWLI and MyWLJ contains final result
                MyW.SpLI(i).R(MyN) = saLI(i)   '20090819
                MyW.SpLJ(i).R(MyN) = saLJ(i)
                'i Determine spring reactions active side
                'WRI=WI=PIA*SIA+PIP*SIP-RI*SIR
                'THEN
                'RI=(( PIA * W- PIP*SilP)) /SiR
                'i considered in equilibrium
                'being silp the modulus of the left i horiz spring
                MyW.SpRI(i).R(MyN) = (Abs(wi) + MyW.SpLI(i).R(MyN) * Xi_Pr) / Xi_Ar
                ' Math.Min clips an infinite quotient from a zero multiplier to the capacity, but
                ' a NaN from 0/0 passes through.
                MyW.SpRI(i).R(MyN) = Min(MyW.SpRI(i).R(MyN), spRI(i)) 'SpringCapacities
                'i Determine spring reactions active side
                'WRJ=WJ=PJA*SJA+PJP*SJP-RJ*SjR
                'THEN
                'RJ=(( PJA * W- PJP*SJLP)) /SJR
                'i considered in equilibrium
                'being silp the modulus of the left j horiz spring
                MyW.SpRJ(i).R(MyN) = (Abs(wj) + MyW.SpLJ(i).R(MyN) * Xj_Pr) / Xj_Ar
                MyW.SpRJ(i).R(MyN) = Min(MyW.SpRJ(i).R(MyN), spRJ(i))       '20090819
            Case 1
                'myWRI and MyWRJ contains final result
                MyW.SpRI(i).R(MyN) = saRI(i)                               '20090819
                MyW.SpRJ(i).R(MyN) = saRJ(i)
                'i Determine spring reactions active side
                'WRI=WI=PIA*SIA+PIP*SIP-RI*SIR
                'THEN
                'Li=(( PIA * W- PIP*SilP)) /SiR
                'i considered in equilibrium
                'being silp the modulus of the left i horiz spring
                MyW.SpLI(i).R(MyN) = (Abs(wi) + MyW.SpRI(i).R(MyN) * Xi_Ar) / Xi_Pr
                MyW.SpLI(i).R(MyN) = Min(MyW.SpLI(i).R(MyN), spLI(i))       '20090819
                'i Determine spring reactions active side
                'WRJ=WJ=PJA*SJA+PJP*SJP-RJ*SjR
                'THEN
                'RJ=(( PJA * W- PJP*SJLP)) /SJR
                'i considered in equilibrium
                'being silp the modulus of the left j horiz spring
                MyW.SpLJ(i).R(MyN) = (Abs(wj) + MyW.SpRJ(i).R(MyN) * Xj_Ar) / Xj_Pr
                MyW.SpLJ(i).R(MyN) = Min(MyW.SpLJ(i).R(MyN), spLJ(i))       '20090819
        End Select
    End Sub
End Module
