' Builds the text of soil-parameter change commands for one phase and one wall from a list of soil
' changes. PAR_GenerateSoilChangeCommandsLayerLinesIndex filters the list by wall, by phase number
' and by the layers each change targets. It then dispatches each surviving change on its VAR code
' to one of the PAR_CHANGEcommand_* writers and joins what they return. Each writer emits zero,
' one or two lines of the form "change <LayerBaseDes><layer> <keyword> <value>" ending in CRLF,
' picking the u-, d- or both keyword variants from the change's TYPE. Several writers emit only
' for one value of the layer's IsCL flag, and five of them rescale the value according to the unit
' index MyU.
Partial Module MOD_NL
    ''' <summary>
    ''' Returns the joined commands for every change whose nACT equals MyN. It returns an empty
    ''' string when SL is empty or nothing matches, and also when any exception is raised inside the
    ''' Try, because the Catch throws away everything already built.
    ''' </summary>
    Public Function PAR_GenerateSoilChangeCommandsLayerLinesIndex(ByRef SL As List(Of MOD_SoilChanges.SOIL_CHANGE), ByRef isCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByRef LSi() As Integer, ByVal MyN As Integer, ByVal MyU As Integer, ByVal tempSpace As String, ByRef LayerBaseDes As String, ByRef LINDEX() As Integer, ByRef Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection) As String

        Dim MyRet As String = ""
        Dim MyRet2 As String = ""


        Try

            Dim myLi As Integer
            Dim myJ As Integer
            ' Upper bound of the layer flag array; together with LSi's bound it limits which layer
            ' indices the inner loop may visit.
            Dim myCLi As Integer = isCL.GetUpperBound(0)
            Dim myLi2 As Integer

            myLi = SL.Count - 1
            ' An empty change list ends the work at once, before any other array is touched.
            If myLi < 0 Then Return ""
            myLi2 = LINDEX.GetUpperBound(0)
            Dim myLayN As Integer
            Dim bool_WRITTEN_2NDLAY As Boolean

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'NEL CASO DI JK PARERSION == 1       LE MODIFICHE APPLICATE SOLO AI PARAMETRI DEL SUOLO DEVONO ESSERE FATTE SOLO SU LAYER PARENT, OPPURE AI TRATTI STESSO IN GENERALE?
            'penso sia SOLO SU LAYER PARENT PERCHè MODIFICARE PARAMETRI DEL SUOLO SU UN TRATTO NON PARENT PUO PORTARE A VALORI CAMBIATI NEL TRATTO PARENT  (non sarebbe logico)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            For myLi = 0 To SL.Count - 1
                ' The wall filter applies only when the design section uses a right wall.
                ' AppliedWall 1 keeps a change only for Windex 0, AppliedWall 2 only for Windex 1,
                ' and 0 or any other code keeps it for both walls. Without a right wall, every
                ' change passes regardless of AppliedWall.
                If DS.UseRightWall Then
                    Select Case SL(myLi).AppliedWall
                        Case 0  '--> tutti
                        Case 1  ' solo parete sinistra
                            If Windex <> 0 Then Continue For
                        Case 2  ' solo parete destra
                            If Windex <> 1 Then Continue For
                        Case Else   'come nel "tutti"
                    End Select
                End If
                ' Only changes belonging to the phase being written (MyN) produce commands.
                If SL(myLi).nACT <> MyN Then Continue For
                '***se ok si interseca --> scrivo i change-->>
                For myJ = 0 To Math.Min(myCLi, LSi.GetUpperBound(0))
                    ' Two ways of targeting. A change tied to a soil matches every layer whose LSi
                    ' entry equals its Soil_Index, so one change can produce commands for several
                    ' layers. A change tied to a layer matches through LINDEX and stops after its
                    ' first written layer.
                    If SL(myLi).IsAppliedToLayer = False Then
                        If SL(myLi).Soil_Index <> LSi(myJ) Then Continue For
                        ' myLayN is passed to the writers both as the layer number in the command
                        ' text and as the index read from IsCL.
                        myLayN = myJ + 1
                        bool_WRITTEN_2NDLAY = False
                    Else
                        If SL(myLi).nLayer <> LINDEX(myJ) Then Continue For
                        myLayN = myJ + 1
                        bool_WRITTEN_2NDLAY = True
                    End If

                    ' Cleared for each layer so that a writer returning nothing cannot leave the
                    ' previous layer's text to be appended again.
                    MyRet = ""

                    ' VAR selects the soil parameter. Codes 11 and 12 share one writer, which
                    ' reads VAR itself to choose the behaviour letter. Any code outside 0 to 13
                    ' leaves MyRet empty, and nothing is written.
                    Select Case SL(myLi).VAR
                        Case 0
                            MyRet = tempSpace & PAR_CHANGEcommand_Gd(isCL, MyB, myLayN, SL(myLi), MyU, LayerBaseDes)
                        Case 1
                            MyRet = tempSpace & PAR_CHANGEcommand_Gb(MyB, myLayN, SL(myLi), MyU, LayerBaseDes)
                        Case 2
                            MyRet = tempSpace & PAR_CHANGEcommand_Gw(MyB, myLayN, SL(myLi), MyU, LayerBaseDes)
                        Case 3
                            ' For cohesion and undrained strength the project information supplies
                            ' the conversion factor instead of the unit table. The layer number is
                            ' passed twice, once as nL1 and once as iSL.
                            MyRet = tempSpace & PAR_CHANGEcommand_COHE(isCL, MyB, myLayN, SL(myLi), MyU, myLayN, LayerBaseDes, DS.ProjectInfo)
                        Case 4
                            MyRet = tempSpace & PAR_CHANGEcommand_FR(isCL, MyB, myLayN, SL(myLi), myLayN, LayerBaseDes)
                        Case 5
                            MyRet = tempSpace & PAR_CHANGEcommand_KA(isCL, MyB, myLayN, SL(myLi), myLayN, LayerBaseDes)
                        Case 6
                            MyRet = tempSpace & PAR_CHANGEcommand_Kp(isCL, MyB, myLayN, SL(myLi), myLayN, LayerBaseDes)
                        Case 7
                            MyRet = tempSpace & PAR_CHANGEcommand_STIFAC(MyB, myLayN, SL(myLi), LayerBaseDes)
                        Case 8
                            MyRet = tempSpace & PAR_CHANGEcommand_Su(isCL, MyB, myLayN, SL(myLi), MyU, myLayN, LayerBaseDes, DS.ProjectInfo)
                        Case 9
                            MyRet = tempSpace & PAR_CHANGEcommand_Eu(isCL, MyB, myLayN, SL(myLi), myLayN, LayerBaseDes)
                        Case 10
                            MyRet = tempSpace & PAR_CHANGEcommand_Kwu(isCL, MyB, myLayN, SL(myLi), myLayN, LayerBaseDes)
                        Case 11, 12
                            MyRet = tempSpace & PAR_CHANGEcommand_UBEHAVI(isCL, MyB, myLayN, SL(myLi), myLayN, LayerBaseDes)
                        Case 13
                            MyRet = tempSpace & PAR_CHANGEcommand_PERM(MyB, myLayN, SL(myLi), LayerBaseDes)
                    End Select
                    ' A writer can return an empty string because of the IsCL gate or an unmatched
                    ' TYPE. In that case the layer-targeted search goes on to the next matching
                    ' index rather than stopping.
                    If MyRet <> "" Then
                        MyRet2 = MyRet2 & MyRet
                        ' For a change tied to a layer, only the first index that produced text is
                        ' written. For example, if LINDEX holds 4 at positions 2 and 5, only layer
                        ' 3 receives the command.
                        If bool_WRITTEN_2NDLAY = True Then Exit For
                    End If
                Next
            Next

        Catch ex As Exception
            ' Partial output is discarded, so a failure anywhere yields no change commands at all
            ' rather than an incomplete set.
            MyRet2 = ""
        End Try

        If MyRet2 <> "" Then
            Return MyRet2
        Else
            Return ""
        End If



    End Function
    ''' <summary>
    ''' Writes the gammad line for layer nL1. IsCL and MyB are accepted but not consulted, so this
    ''' line is written for every layer type.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Gd(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByVal MyU As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        ' With MyU below 2 the value is divided by 1000; for example, VAL 19000 with LayerBaseDes
        ' "L" and nL1 3 gives "change L3 gammad 19".
        Dim CAREFUL2Convert As Double = 1000   ' 1 prima di modificare le unità di misura, dopo " " m
        nL = nL1
        ' For MyU 2 or higher, the divisor is the ratio of the unit table's g entry at index 1 to
        ' its entry at MyU - 1. When MyU is 2 both entries are the same, so the divisor is 1 and
        ' VAL is written unchanged.
        If MyU >= 2 Then CAREFUL2Convert = (1.0 * UnitConvert(1).g) / UnitConvert(MyU - 1).g
        ' The Double is turned into text by Visual Basic's string conversion, which follows the
        ' current culture's number format, including its decimal separator.
        MyRet = MyRet & "change " & LayerBaseDes & nL & " gammad " & (SL.VAL / CAREFUL2Convert) & vbCrLf
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same scaling and format as the gammad writer, but the keyword is gammab. No layer-type check
    ''' is made.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Gb(ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByVal MyU As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        Dim CAREFUL2Convert As Double = 1000   ' 1 prima di modificare le unità di misura, dopo " " m
        nL = nL1
        If MyU >= 2 Then CAREFUL2Convert = (1.0 * UnitConvert(1).g) / UnitConvert(MyU - 1).g
        MyRet = MyRet & "change " & LayerBaseDes & nL & " gammab " & (SL.VAL / CAREFUL2Convert) & vbCrLf

        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same scaling and format as the gammad writer, but the keyword is gammaw. No layer-type check
    ''' is made.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Gw(ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByVal MyU As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        Dim CAREFUL2Convert As Double = 1000   ' 1 prima di modificare le unità di misura, dopo " " m
        nL = nL1
        If MyU >= 2 Then CAREFUL2Convert = (1.0 * UnitConvert(1).g) / UnitConvert(MyU - 1).g
        MyRet = MyRet & "change " & LayerBaseDes & nL & " gammaw " & (SL.VAL / CAREFUL2Convert) & vbCrLf

        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Writes friction-angle lines unscaled, and only for layers whose IsCL flag at iSL is False.
    ''' </summary>
    Public Function PAR_CHANGEcommand_FR(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef iSL As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer

        nL = nL1
        If IsCL(iSL) = False Then
            ' TYPE -1 writes only the u- line, 0 writes the u- line then the d- line, and 1 writes
            ' only the d- line. Any other TYPE gives an empty result, which the caller treats as
            ' nothing written.
            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-frict " & (SL.VAL) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-frict " & (SL.VAL) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-frict " & (SL.VAL) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-frict " & (SL.VAL) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Cohesion lines, written only when IsCL(iSL) is False; the other writers share the same TYPE
    ''' rules for u- and d- lines.
    ''' </summary>
    Public Function PAR_CHANGEcommand_COHE(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByVal MyU As Integer, ByRef iSL As Integer, ByRef LayerBaseDes As String, ByRef MyI As MODprojectInfo.ProjectInformation) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        Dim CAREFUL2Convert As Double = 1000   ' 1 prima di modificare le unità di misura, dopo " " m
        nL = nL1
        ' Dividing by 1/ConvC multiplies by ConvC. With ConvC 2, VAL 5 is written as 10. Below MyU
        ' 2 the value is divided by 1000 instead.
        If MyU >= 2 Then CAREFUL2Convert = (1 / MyI.ConvC)

        If IsCL(iSL) = False Then
            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-cohe " & (SL.VAL / CAREFUL2Convert) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-cohe " & (SL.VAL / CAREFUL2Convert) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-cohe " & (SL.VAL / CAREFUL2Convert) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-cohe " & (SL.VAL / CAREFUL2Convert) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes the KA coefficient unscaled, only for layers whose IsCL flag at iSL is False, with
    ''' the usual TYPE selection of u- and d- lines.
    ''' </summary>
    Public Function PAR_CHANGEcommand_KA(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef iSL As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer

        nL = nL1
        If IsCL(iSL) = False Then

            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-ka " & (SL.VAL) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-ka " & (SL.VAL) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-ka " & (SL.VAL) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-ka " & (SL.VAL) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes the Kp coefficient unscaled, only for layers whose IsCL flag at iSL is False, with
    ''' the usual TYPE selection of u- and d- lines.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Kp(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef iSL As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer

        nL = nL1
        If IsCL(iSL) = False Then

            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-kp " & (SL.VAL) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-kp " & (SL.VAL) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-kp " & (SL.VAL) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-kp " & (SL.VAL) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes the stifac factor unscaled. There is no IsCL gate, so it applies to every matched
    ''' layer.
    ''' </summary>
    Public Function PAR_CHANGEcommand_STIFAC(ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        nL = nL1
        Select Case SL.TYPE
            Case -1
                MyRet = MyRet & "change " & LayerBaseDes & nL & " u-stifac " & (SL.VAL) & vbCrLf

            Case 0
                MyRet = MyRet & "change " & LayerBaseDes & nL & " u-stifac " & (SL.VAL) & vbCrLf
                MyRet = MyRet & "change " & LayerBaseDes & nL & " d-stifac " & (SL.VAL) & vbCrLf

            Case 1
                MyRet = MyRet & "change " & LayerBaseDes & nL & " d-stifac " & (SL.VAL) & vbCrLf
        End Select
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Mirror of the cohesion writer for the opposite layer flag: the line is written only when
    ''' IsCL(iSL) is True, with the same ConvC-based scaling.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Su(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByVal MyU As Integer, ByRef iSL As Integer, ByRef LayerBaseDes As String, ByRef MyI As MODprojectInfo.ProjectInformation) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        Dim CAREFUL2Convert As Double = 1000   ' 1 prima di modificare le unità di misura, dopo " " m
        nL = nL1
        If MyU >= 2 Then CAREFUL2Convert = (1 / MyI.ConvC)

        ' Because of this gate, a Su change aimed at a layer whose flag is False writes nothing.
        ' For a layer-targeted change, the caller then keeps searching.
        If IsCL(iSL) = True Then
            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-su " & (SL.VAL / CAREFUL2Convert) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-su " & (SL.VAL / CAREFUL2Convert) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-su " & (SL.VAL / CAREFUL2Convert) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-su " & (SL.VAL / CAREFUL2Convert) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes Eu unscaled, only when IsCL(iSL) is True.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Eu(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef iSL As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer

        nL = nL1
        If IsCL(iSL) = True Then

            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-eu " & (SL.VAL) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-eu " & (SL.VAL) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-eu " & (SL.VAL) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-eu " & (SL.VAL) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes Kwu unscaled, only when IsCL(iSL) is True.
    ''' </summary>
    Public Function PAR_CHANGEcommand_Kwu(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef iSL As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer

        nL = nL1
        If IsCL(iSL) = True Then

            Select Case SL.TYPE
                Case -1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-kwu " & (SL.VAL) & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-kwu " & (SL.VAL) & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-kwu " & (SL.VAL) & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-kwu " & (SL.VAL) & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes a behaviour letter instead of a number. VAR 11 gives "d" and VAR 12 gives "u", and
    ''' SL.VAL is ignored. The line is written only when IsCL(iSL) is True.
    ''' </summary>
    Public Function PAR_CHANGEcommand_UBEHAVI(ByRef IsCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef iSL As Integer, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        Dim ud As String
        nL = nL1


        If IsCL(iSL) = True Then
            If SL.VAR = 11 Then ud = "d"
            If SL.VAR = 12 Then ud = "u"
            Select Case SL.TYPE
                Case -1
                    ' The letter written is the same for the u- and d- keywords. TYPE only chooses
                    ' which keywords receive it.
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-behavi " & ud & vbCrLf

                Case 0
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " u-behavi " & ud & vbCrLf
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-behavi " & ud & vbCrLf

                Case 1
                    MyRet = MyRet & "change " & LayerBaseDes & nL & " d-behavi " & ud & vbCrLf
            End Select
        End If
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes permeability unscaled from a soil change record. There is no IsCL gate, and the TYPE
    ''' rules match the other writers.
    ''' </summary>
    Public Function PAR_CHANGEcommand_PERM(ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef SL As MOD_SoilChanges.SOIL_CHANGE, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        nL = nL1
        Select Case SL.TYPE
            Case -1
                MyRet = MyRet & "change " & LayerBaseDes & nL & " u-perm " & (SL.VAL) & vbCrLf

            Case 0
                MyRet = MyRet & "change " & LayerBaseDes & nL & " u-perm " & (SL.VAL) & vbCrLf
                MyRet = MyRet & "change " & LayerBaseDes & nL & " d-perm " & (SL.VAL) & vbCrLf

            Case 1
                MyRet = MyRet & "change " & LayerBaseDes & nL & " d-perm " & (SL.VAL) & vbCrLf
        End Select
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Produces the same perm lines as PAR_CHANGEcommand_PERM, but takes TYPE and VAL directly, so
    ''' a caller can write permeability without building a SOIL_CHANGE. For example, TYPE 0 with VAL
    ''' 1E-05 gives a u-perm line followed by a d-perm line.
    ''' </summary>
    Public Function PAR_CHANGEcommand_PERM_BASE(ByRef MyB As MOD_BoringClass.Boring, ByVal nL1 As Integer, ByRef TYPE As Integer, ByRef VAL As Double, ByRef LayerBaseDes As String) As String
        Dim MyRet As String = ""
        Dim nL As Integer
        nL = nL1
        Select Case TYPE
            Case -1
                MyRet = MyRet & "change " & LayerBaseDes & nL & " u-perm " & (VAL) & vbCrLf

            Case 0
                MyRet = MyRet & "change " & LayerBaseDes & nL & " u-perm " & (VAL) & vbCrLf
                MyRet = MyRet & "change " & LayerBaseDes & nL & " d-perm " & (VAL) & vbCrLf

            Case 1
                MyRet = MyRet & "change " & LayerBaseDes & nL & " d-perm " & (VAL) & vbCrLf
        End Select
        If MyRet <> "" Then
            Return MyRet
        Else
            Return ""
        End If
    End Function

End Module
