' Turns hydraulic strut records into delimited text and back. A shared cursor `n`, passed ByRef,
' walks the text, and each field must be read with the same delimiter and in the same order it was
' written. Version thresholds decide which later fields are present and which get computed
' defaults. The database variants put a version line and a unit-system line before a strut or a
' transition, and convert units on load when the stored system differs from the project's. The
' list writer and reader frame many struts between a header line and a footer line, storing the
' last index rather than the count.
Imports System.Math
Imports Clipper2Lib
Imports HelixPile.ModAponte
Imports Newtonsoft.Json
Partial Module MOD_HydraulicStruts
    Partial Public Class HydraulicStrut
        ' ******* Datos Generales

        '***** TRANSICIONES *****
        '***** DATOS PARA DETERMINAR LA CAPACIDAD NOMINAL GLOBAL DE LA ESTRUCTURA *******
        ''' <summary>
        ''' Reads one strut starting at cursor n, which is passed ByRef and left just past the last
        ''' field read. Fields must be read in the order they were saved. Fields added later are
        ''' read only when MyVER shows the file holds them; otherwise they get defaults.
        ''' </summary>
        Public Overloads Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef MyI As ProjectInformation)
            ' `i` and `j` hold the stored last index of each transition list, not a count, so -1
            ' means an empty list.
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim Trans1 As StrutTransition

            ' Some fields end at DIVS and others at vbCrLf; reading one with the wrong delimiter
            ' would shift every field after it.
            Name = GetTextToCharNew(e, n, DIVS)
            Manufacturer = GetTextToCharNew(e, n, vbCrLf)
            ' StringToStrut returns the advanced cursor, and assigning it back to `n` keeps later
            ' reads aligned.
            n = StringToStrut(e, n, MainStrutSection, DIVS, MyVER)
            ' Text is converted implicitly to each property's type, so a malformed field raises an
            ' error that this method does not catch.
            UseJack = GetTextToCharNew(e, n, DIVS)
            Lhydraulics = GetTextToCharNew(e, n, DIVS)
            Ahydraulics = GetTextToCharNew(e, n, DIVS)
            Efluid = GetTextToCharNew(e, n, DIVS)
            '*******************************
            Dhydraulic = GetTextToCharNew(e, n, DIVS)
            '*******************************************************
            LHydraulicUnit = GetTextToCharNew(e, n, DIVS)
            NumberOfHydraulicUnits = GetTextToCharNew(e, n, vbCrLf)
            Lconnect = GetTextToCharNew(e, n, vbCrLf)
            TransitionsAreSymmetrical = GetTextToCharNew(e, n, vbCrLf)
            '*****************************
            i = GetTextToCharNew(e, n, vbCrLf)
            LeftTransitions.Clear()
            If i >= 0 Then

                For k = 0 To i
                    TransitionFromString(e, n, Trans1, DIVS, MyVER)
                    LeftTransitions.Add(Trans1)
                Next k
            End If
            '*****************************
            j = GetTextToCharNew(e, n, vbCrLf)
            RightTransitions.Clear()
            If j >= 0 Then

                For k = 0 To j
                    TransitionFromString(e, n, Trans1, DIVS, MyVER)
                    RightTransitions.Add(Trans1)
                Next k
            End If
            HasRatedStrength = GetTextToCharNew(e, n, vbCrLf)

            Pall = GetTextToCharNew(e, n, DIVS)
            Pyield = GetTextToCharNew(e, n, DIVS)
            FySteel = GetTextToCharNew(e, n, vbCrLf)

            ' The list is cleared before the version check, so files older than 12.13 leave it
            ' empty.
            CapProfiles.Clear()
            If MyVER >= 12.13 Then
                '*********************************************
                Dim v As Integer
                Dim M As StrutCapacityEnvelopeProfile
                v = GetTextToCharNew(e, n, vbCrLf)
                If v >= 0 Then
                    M = New StrutCapacityEnvelopeProfile
                    ' VB names are case-insensitive, so `I` is the same variable as `i` declared
                    ' above, whose earlier value is no longer needed.
                    For I = 0 To v
                        '*********************************************
                        CapProfileFromString(e, n, DIVS, MyVER, M)
                        Call CapProfiles.Add(M)
                        '*********************************************
                    Next I
                End If
            End If
            '*************************
            If (MyVER >= 12.17) Then
                ' Four plates and then two connectors are read in this order, and the writer must
                ' emit them in the same order.
                StrutPlateFromString(e, n, StartPlate, DIVS, MyVER)
                StrutPlateFromString(e, n, EndPlate, DIVS, MyVER)
                StrutPlateFromString(e, n, StartStrutPlate, DIVS, MyVER)
                StrutPlateFromString(e, n, EndStrutPlate, DIVS, MyVER)
                StrutConnectionFromString(e, n, StartConnector, DIVS, MyVER)
                StrutConnectionFromString(e, n, EndConnector, DIVS, MyVER)
            Else
                ' For older files, each plate is reset through ResetStrutPlate instead of being
                ' read.
                ResetStrutPlate(StartPlate)
                ResetStrutPlate(EndPlate)
                ResetStrutPlate(StartStrutPlate)
                ResetStrutPlate(EndStrutPlate)
            End If
            '*****************************
            If (MyVER >= 12.18) Then
                JackType = GetTextToCharNew(e, n, DIVS)
                DhydInner = GetTextToCharNew(e, n, vbCrLf)
            Else
                JackType = 0
                ' The default inner diameter is 90% of Dhydraulic; for example, 200 gives 180,
                ' rounded to MyI.RoundDX digits.
                DhydInner = Round(Me.Dhydraulic * 0.9, MyI.RoundDX)
            End If
            '***************************************************
            ' Se ajusta ver 12.55
            If (MyVER >= 12.55) Then
                HYD_Lmax = GetTextToCharNew(e, n, DIVS)
                HYD_Lmin = GetTextToCharNew(e, n, vbCrLf)
                Dim NN As Integer
                Dim A As Double
                ' Unlike the other stored counts, NN is a true count: 3 runs the loop 0 To 2 and
                ' reads three values.
                NN = GetTextToCharNew(e, n, vbCrLf)
                '*********************************************
                STDL.Clear()
                If (NN >= 1) Then
                    For I = 0 To NN - 1
                        '*********************************************
                        A = GetTextToCharNew(e, n, vbCrLf)
                        '*********************************************
                        STDL.Add(A)
                        '*********************************************
                    Next I
                End If
            Else
                ' The defaults scale the unit length; for example, LHydraulicUnit 2.4 gives Lmax
                ' 3.0 and Lmin 1.2.
                HYD_Lmax = Round(LHydraulicUnit * 1.25, 3)
                HYD_Lmin = Round(LHydraulicUnit * 0.5, 3)
            End If
            If (MyVER >= 12.56) Then
                HYD_Lout = GetTextToCharNew(e, n, vbCrLf)
            Else
                ' This relies on HYD_Lmin already being set by either branch above; for example,
                ' Lmin 1.2 gives 0.96.
                HYD_Lout = Round(0.8 * HYD_Lmin, 3)
            End If
            '************************************

        End Sub
        '************************************************
        Public Shadows Function ToDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As String
            Dim V As String
            ' The header is the version line, then the unit-system line, then the strut text.
            ' FromDataBaseString reads these back in the same order.
            V = MyVER & vbCrLf
            V += MyI.UnitSystem & vbCrLf
            V += Me.ToString(DIVS, MyVER)
            Return V
        End Function

        Public Shadows Function FromDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef e As String, ByRef MyI As ProjectInformation) As Boolean
            Dim n As Integer
            Dim Ver As Double
            Dim USys As Integer
            ' Any runtime error jumps to the label at the end, and the function returns whatever
            ' result was last assigned.
            On Error GoTo 12030
            Dim conv As UnitConversion
            FromDataBaseString = False
            ' The version stored in the text, not the MyVER argument, drives the version checks in
            ' FromString.
            Ver = GetTextToCharNew(e, n, vbCrLf)
            USys = GetTextToCharNew(e, n, vbCrLf)
            FromString(e, DIVS, Ver, n, MyI)
            ' Success is recorded before unit conversion, so an error raised during conversion
            ' still returns True.
            FromDataBaseString = True
            '********************************
            'Si las unidades son distintas se hace conversion
            If USys <> MyI.UnitSystem Then
                ' UnitConvert is indexed by unit system minus one, so the systems are numbered
                ' from 1; system 2 uses index 1.
                conv = ModMain.DetermineUnitConvertor(UnitConvert(USys - 1), UnitConvert(MyI.UnitSystem - 1))
                ModifyUnits(conv, True)
            End If
12030:
        End Function

        Public Function TransitionToString(ByRef T As StrutTransition, ByRef DIV As String, ByRef MyVER As Double) As String
            ' `S` starts as Nothing, and `&` treats Nothing as an empty string.
            Dim S As String
            If (MyVER >= 12.16) Then
                ' An empty ID is written as a single space so the field has content between
                ' delimiters. Because `T` is ByRef, the caller's transition also keeps the space.
                If (T.ID = "") Then T.ID = " "
                S = S & T.ID & DIV
            End If
            S = S & T.ShapeType & DIV
            S = S & T.L & DIV
            S = S & T.ConnectionFlangeEnd & DIV
            S = S & T.ConnectionFlangeStart & DIV
            S = S & T.tFlanges & DIV
            S = S & T.Bstart & DIV
            S = S & T.Bend & DIV
            S = S & T.Dstart & DIV
            S = S & T.Dend & DIV
            S = S & T.t & DIV
            S = S & T.HasStiffenersStart & DIV
            S = S & T.HasStiffenersEnd & DIV
            S = S & T.StiffennersConnect & DIV
            S = S & T.Lstiff1 & DIV
            S = S & T.Lstiff2 & DIV
            S = S & T.Dstiff1 & DIV
            S = S & T.Dstiff2 & DIV
            S = S & T.Tstiff & DIV
            S = S & T.Nstiffeners & DIV
            S = S & T.Nitems & DIV
            ' Only the last field ends with vbCrLf, matching the delimiters TransitionFromString
            ' reads.
            S = S & T.Offset & vbCrLf
            Return S
        End Function


        '************************************************
        Public Sub TransitionFromString(ByRef e As String, ByRef n As Integer, ByRef T As StrutTransition, ByRef DIV As String, ByRef MyVER As Double)
            If (MyVER >= 12.16) Then
                T.ID = GetTextToCharNew(e, n, DIV)
            Else
                ' Files before 12.16 stored no ID, so a fixed label is assigned and no field is
                ' consumed.
                T.ID = "Transition section"
            End If
            T.ShapeType = GetTextToCharNew(e, n, DIV)
            T.L = GetTextToCharNew(e, n, DIV)
            T.ConnectionFlangeEnd = GetTextToCharNew(e, n, DIV)
            T.ConnectionFlangeStart = GetTextToCharNew(e, n, DIV)
            T.tFlanges = GetTextToCharNew(e, n, DIV)
            T.Bstart = GetTextToCharNew(e, n, DIV)
            T.Bend = GetTextToCharNew(e, n, DIV)
            T.Dstart = GetTextToCharNew(e, n, DIV)
            T.Dend = GetTextToCharNew(e, n, DIV)
            T.t = GetTextToCharNew(e, n, DIV)
            T.HasStiffenersStart = GetTextToCharNew(e, n, DIV)
            T.HasStiffenersEnd = GetTextToCharNew(e, n, DIV)
            T.StiffennersConnect = GetTextToCharNew(e, n, DIV)
            T.Lstiff1 = GetTextToCharNew(e, n, DIV)
            T.Lstiff2 = GetTextToCharNew(e, n, DIV)
            T.Dstiff1 = GetTextToCharNew(e, n, DIV)
            T.Dstiff2 = GetTextToCharNew(e, n, DIV)
            T.Tstiff = GetTextToCharNew(e, n, DIV)
            T.Nstiffeners = GetTextToCharNew(e, n, DIV)
            T.Nitems = GetTextToCharNew(e, n, DIV)
            T.Offset = GetTextToCharNew(e, n, vbCrLf)
            '*********************************************
        End Sub
        '************************************************
        Public Function TransitionToDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef T As StrutTransition, ByRef MyI As ProjectInformation) As String
            Dim V As String
            ' Uses the same two-line header as ToDataBaseString, which
            ' TransitionFromDataBaseString expects.
            V = MyVER & vbCrLf
            V += MyI.UnitSystem & vbCrLf
            V += TransitionToString(T, DIVS, MyVER)
            Return V
        End Function
        '************************************************
        Public Function TransitionFromDataBaseString(ByRef T As StrutTransition, ByRef DIVS As String, ByRef MyVER As Double, ByRef e As String, ByRef MyI As ProjectInformation) As Boolean
            Dim n As Integer
            Dim Ver As Double
            Dim USys As Integer
            On Error GoTo 12030
            Dim conv As UnitConversion
            TransitionFromDataBaseString = False

            Ver = GetTextToCharNew(e, n, vbCrLf)
            USys = GetTextToCharNew(e, n, vbCrLf)
            ' The stored version `Ver` decides whether an ID field is read.
            TransitionFromString(e, n, T, DIVS, Ver)

            If USys <> MyI.UnitSystem Then
                conv = ModMain.DetermineUnitConvertor(UnitConvert(USys - 1), UnitConvert(MyI.UnitSystem - 1))
                ModifyUnitsStrutTransition(T, conv, True)
            End If
            ' Unlike the strut loader, True is set only after any unit conversion has finished.
            TransitionFromDataBaseString = True

12030:
        End Function

        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double, ByRef H As List(Of HydraulicStrut)) As String
            Dim n As Integer
            Dim i As Integer
            ' The function name is used as the accumulator and starts as Nothing, which
            ' concatenates as empty text.
            ToString = ToString & "* Hydraulic struts" & vbCrLf

            ' An empty list writes -1, which the reader takes as "no struts".
            n = H.Count - 1
            ToString = ToString & n & vbCrLf
            If n >= 0 Then
                For i = 0 To n
                    ToString = ToString & H.Item(i).ToString(DIVS, MyVER)
                Next i
            End If
            ToString = ToString & "* End hydraulic struts" & vbCrLf

        End Function
        Public Overloads Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef H As List(Of HydraulicStrut), ByRef MyI As ProjectInformation)
            Dim u As HydraulicStrut
            Dim m As Integer
            Dim p As Integer
            H.Clear()
            ' The header line is consumed but its text is not checked.
            GetTextToCharNew(e, n, vbCrLf)
            m = GetTextToCharNew(e, n, vbCrLf)
            If m >= 0 Then
                For p = 0 To m
                    ' A new instance is created on each pass, so every list entry is a separate
                    ' strut.
                    u = New HydraulicStrut(False)
                    u.FromString(e, DIVS, MyVER, n, MyI)
                    H.Add(u)
                Next p
            End If
            ' Consuming the footer leaves `n` just past this block for whatever is read next.
            GetTextToCharNew(e, n, vbCrLf)
        End Sub
    End Class

End Module
