' Turns stage, support and water data into text lines of an analysis input deck. PAR_DET_SUPPORTS
' first splits each support's per-stage activity flags into add/remove records held in four
' parallel arrays. The two generator loops then walk those arrays for one stage and ask the
' single-support or slab/strut routine for VARIABLE lines. PAR_ADD_GEOM_WATER writes the geom and
' water lines for a stage, and the two UTAB routines write pressure table rows, either from the
' stage's pressure profiles or from a wall's stored pressure results. The geometry and UTAB
' routines share one rule for which side comes first: a user-chosen driving side, or else
' whichever of the last left-surface point and the first right-surface point is higher.
Imports System.Math
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_3D_Project


Partial Module MOD_NL

    ''' <summary>
    ''' Builds one record per contiguous run of active stages for every support matching sp_TYPE,
    ''' where 0 is a support on wall 0 only, 1 is a support on wall 1 only, and -1 is a support
    ''' spanning walls 0 and 1 in either direction. Each record stores a name, the support index
    ''' (SPI), the first active stage (SPADD) and the first inactive stage after it, or nST1+1 if
    ''' the run lasts to the end (SPREMOVE). Example: IsActive over stages 0..4 = F,T,T,F,T gives
    ''' two records, 1/3 and 4/5.
    ''' </summary>
    Public Sub PAR_DET_SUPPORTS(ByRef SP As List(Of Support), ByRef sp_TYPE As Integer, ByRef SP_NAME() As String, ByRef SPI() As Integer, ByRef SPADD() As Integer, ByRef SPREMOVE() As Integer, ByRef nST1 As Integer)
        Dim I As Integer
        Dim j As Integer
        ' SPn is the last filled record index and is never reset between supports, so names are
        ' numbered across all supports (SPL_0, SPL_1, ...) rather than per support.
        Dim SPn As Integer = -1
        ' FOUND_START is -1 while no run is open and 0 while a run is open, which stops a second
        ' record from starting before the current run has been closed.
        Dim FOUND_START As Integer = -1
        '1) SOLDIER
        For I = 0 To SP.Count - 1
            FOUND_START = -1

            Select Case sp_TYPE
                Case 0
                    ' A support with WallIndexEnd above zero belongs to the spanning case (-1), so
                    ' it is skipped here even if it starts on wall 0.
                    If (SP(I).WallIndex = 0 And SP(I).WallIndexEnd <= 0) = False Then Continue For
                    FOUND_START = -1
                    ' IsActive must hold at least nST1+1 entries, because every stage from 0 to
                    ' nST1 is read.
                    For j = 0 To nST1
                        If SP(I).IsActive(j) = True And FOUND_START < 0 Then
                            SPn += 1
                            ' The caller's arrays are resized to exactly SPn+1 entries, so any
                            ' larger array passed in is cut down, and an array is left untouched
                            ' only when no support matches.
                            ReDim Preserve SP_NAME(SPn)
                            ReDim Preserve SPI(SPn)
                            ReDim Preserve SPADD(SPn)
                            ReDim Preserve SPREMOVE(SPn)

                            SP_NAME(SPn) = "SPL_" & SPn
                            SPI(SPn) = I
                            SPADD(SPn) = j
                            ' The remove stage defaults to one past the last stage and is
                            ' overwritten only if the support later turns inactive.
                            SPREMOVE(SPn) = nST1 + 1
                            FOUND_START = 0
                        End If
                        ' This test runs after the start test in the same pass, but it cannot
                        ' close a run opened at this j because the flag here is True.
                        If SP(I).IsActive(j) = False And FOUND_START = 0 Then
                            SPREMOVE(SPn) = j
                            FOUND_START = -1
                        End If
                    Next
                Case 1
                    ' The same scan as case 0, limited to supports on wall 1 only, with the prefix
                    ' SPR_.
                    If (SP(I).WallIndex = 1 And SP(I).WallIndexEnd <= 0) = False Then Continue For
                    FOUND_START = -1
                    For j = 0 To nST1
                        If SP(I).IsActive(j) = True And FOUND_START < 0 Then
                            SPn += 1
                            ReDim Preserve SP_NAME(SPn)
                            ReDim Preserve SPI(SPn)
                            ReDim Preserve SPADD(SPn)
                            ReDim Preserve SPREMOVE(SPn)

                            SP_NAME(SPn) = "SPR_" & SPn
                            SPI(SPn) = I
                            SPADD(SPn) = j
                            SPREMOVE(SPn) = nST1 + 1
                            FOUND_START = 0
                        End If
                        If SP(I).IsActive(j) = False And FOUND_START = 0 Then
                            SPREMOVE(SPn) = j
                            FOUND_START = -1
                        End If
                    Next
                ' Spanning supports are accepted in both directions, wall 0 to 1 and wall 1 to 0,
                ' and both use the prefix SPB_.
                Case -1
                    If SP(I).WallIndex = 0 And SP(I).WallIndexEnd = 1 Then
                        FOUND_START = -1
                        For j = 0 To nST1
                            If SP(I).IsActive(j) = True And FOUND_START < 0 Then
                                SPn += 1
                                ReDim Preserve SP_NAME(SPn)
                                ReDim Preserve SPI(SPn)
                                ReDim Preserve SPADD(SPn)
                                ReDim Preserve SPREMOVE(SPn)

                                SP_NAME(SPn) = "SPB_" & SPn
                                SPI(SPn) = I
                                SPADD(SPn) = j
                                SPREMOVE(SPn) = nST1 + 1
                                FOUND_START = 0
                            End If
                            If SP(I).IsActive(j) = False And FOUND_START = 0 Then
                                SPREMOVE(SPn) = j
                                FOUND_START = -1
                            End If
                        Next
                    End If


                    If SP(I).WallIndex = 1 And SP(I).WallIndexEnd = 0 Then
                        FOUND_START = -1
                        For j = 0 To nST1
                            If SP(I).IsActive(j) = True And FOUND_START < 0 Then
                                SPn += 1
                                ReDim Preserve SP_NAME(SPn)
                                ReDim Preserve SPI(SPn)
                                ReDim Preserve SPADD(SPn)
                                ReDim Preserve SPREMOVE(SPn)

                                SP_NAME(SPn) = "SPB_" & SPn
                                SPI(SPn) = I
                                SPADD(SPn) = j
                                SPREMOVE(SPn) = nST1 + 1
                                FOUND_START = 0
                            End If
                            If SP(I).IsActive(j) = False And FOUND_START = 0 Then
                                SPREMOVE(SPn) = j
                                FOUND_START = -1
                            End If
                        Next
                    End If
                ' Any other sp_TYPE value produces no records.
                Case Else

            End Select
        Next I
    End Sub
    ''' <summary>
    ''' Returns one "VARIABLE name thermal compression" line for stage MyN, or an empty string. A
    ''' line is written only when the support is active, MyN lies after its add stage and no later
    ''' than its remove stage, the support is Type 0, and the matching tieback in P3 has UseWire set
    ''' to False.
    ''' </summary>
    Public Function PAR_GenerateVariableFor_SingleSupport(ByRef MyN As Integer, ByRef SPname As String, ByRef SPadd As Integer, ByRef SPremove As Integer, ByRef SP As Support, ByRef tempSpace As String, ByRef P3 As Project3D_Deep) As String
        Dim tieID As Integer = SP.Index
        Dim SN As Integer = SP.IsActive.GetUpperBound(0)

        Dim WRITEVARIABLES As Boolean
        Dim CompressionVar As String = ""
        Dim ThermalStrainVar As String = ""
        Dim NameVar As String = ""
        ' The installation stage itself (MyN = SPadd) is excluded by the strict greater-than, so a
        ' variable is written only from the stage after installation.
        If SP.IsActive(MyN) = True Then
            If MyN > SPadd And MyN <= SPremove Then
                NameVar = SPname
                Select Case SP.Type
                    Case 0
                        If P3.Tiebacks(tieID).UseWire = False Then
                            ThermalStrainVar = 0.0#
                            ' Compression is Pult at this stage divided by S, rounded to 3 places;
                            ' for example Pult 150 and S 2 give 75, and the line reads "VARIABLE
                            ' SPL_0 0 75".
                            CompressionVar = Round(SP.Pult(MyN) / SP.S, 3)
                            ' A compression that rounds to zero is written with a thermal strain
                            ' of -0.01 in place of 0, so the line still carries a nonzero entry.
                            If CompressionVar = 0.0# Then
                                ThermalStrainVar = -0.01
                            End If
                            WRITEVARIABLES = True
                        End If
                    Case 1
                    Case 2
                    Case 3
                    Case 4
                    Case 5
                    Case Else
                End Select
            End If
        End If
        Dim tStr As String

        If WRITEVARIABLES = True Then
            ' In this line the thermal strain comes before the compression, which is the reverse
            ' of the field order used by PAR_GenerateVariableFor_Slab.
            tStr = tempSpace & "VARIABLE " & NameVar & " " & ThermalStrainVar & " " & CompressionVar & vbCrLf
        Else
            tStr = ""
        End If

        Return tStr
    End Function

    ''' <summary>
    ''' Loops over every record produced by PAR_DET_SUPPORTS and collects the tieback VARIABLE lines
    ''' for stage MyN. Each non-empty line is preceded by a comment line giving the stage, the
    ''' support index, the elevation rounded to 3 places and the project length unit. SPadd,
    ''' SPremove and SPindex must be at least as long as SPnames.
    ''' </summary>
    Public Function PAR_GenerateVariableCapacityForSupports(ByRef MyN As Integer, ByRef SPnames() As String, ByRef SPadd() As Integer, ByRef SPremove() As Integer, ByRef SPindex() As Integer, ByRef SP As List(Of Support), ByRef tempSpace As String, ByRef P3 As Project3D_Deep) As String
        'IN THIS FUNCTION, I TAKE FULLY ACTIVERECORDS OF SUPPORTS AND I WRITE THE VARIABLE COMMANDS, IF NEEDED ,SUCH AS THE FORCE/EA FOR TIMBER LAGGING
        Dim SN As Integer = SPnames.GetUpperBound(0)
        Dim iStr As String
        Dim txt As String = ""

        Try
            For I = 0 To SN
                iStr = ""
                ' SPindex maps each record back to its Support, so one support with several active
                ' runs is visited once per run.
                iStr = PAR_GenerateVariableFor_SingleSupport(MyN, SPnames(I), SPadd(I), SPremove(I), SP(SPindex(I)), tempSpace, P3)

                If iStr <> "" Then
                    txt = txt & tempSpace & "*Variable command, stage " & MyN & " for tieback  support " & SPindex(I) & ", at elevation " & Round(SP(SPindex(I)).Z, 3) & " " & P3.GeneralInfo.UnitL & vbCrLf
                    txt = txt & iStr
                End If
            Next I
        Catch ex As Exception

        End Try
        Return txt
    End Function
    ''' <summary>
    ''' Same loop as the tieback version, but it calls PAR_GenerateVariableFor_Slab, which writes
    ''' its own header comment lines, so nothing is added here apart from the returned text.
    ''' </summary>
    Public Function PAR_GenerateVariableForSlabsStruts(ByRef MyN As Integer, ByRef SPname() As String, ByRef SPadd() As Integer, ByRef SPremove() As Integer, ByRef SP_Index() As Integer, ByRef SP As List(Of Support), ByRef tempSpace As String) As String
        'IN THIS FUNCTION, I TAKE FULLY ACTIVERECORDS OF SUPPORTS AND I WRITE THE VARIABLE COMMANDS, IF NEEDED ,SUCH AS THE FORCE/EA FOR TIMBER LAGGING
        Dim SN As Integer = SPname.GetUpperBound(0)
        Dim iStr As String
        Dim txt As String = ""

        Try
            For I = 0 To SN
                iStr = ""
                iStr = PAR_GenerateVariableFor_Slab(MyN, SPname(I), SPadd(I), SPremove(I), SP(SP_Index(I)), tempSpace)

                If iStr <> "" Then
                    txt = txt & iStr
                End If
            Next I
        Catch ex As Exception

        End Try
        Return txt
    End Function
    ''' <summary>
    ''' Returns the VARIABLE line for a strut (Type 1) or slab (Type 3) support at stage MyN, with
    ''' two header comment lines. Unlike the tieback routine, the add stage itself is included. At
    ''' the add stage a line is written when a nonzero load is present. After the add stage, a line
    ''' is written when a value changed from the previous stage or, for slabs, when a load is still
    ''' present.
    ''' </summary>
    Public Function PAR_GenerateVariableFor_Slab(ByRef MyN As Integer, ByRef SPname As String, ByRef SPadd As Integer, ByRef SPremove As Integer, ByRef SP As Support, ByRef tempSpace As String) As String
        Dim tieID As Integer = SP.Index
        Dim SN As Integer = SP.IsActive.GetUpperBound(0)

        Dim WRITEVARIABLES As Boolean
        Dim CompressionVar As String = ""
        Dim ThermalStrainVar As String = ""
        Dim NameVar As String = ""
        Dim SurchargeVar As String = ""
        Dim tStr As String


        If SP.IsActive(MyN) = True Then
            If MyN >= SPadd And MyN <= SPremove Then
                NameVar = SPname
                Select Case SP.Type
                    Case 0

                    Case 4
                    Case 5
                    Case 1
                        ' For a strut after its add stage, a line is needed only when ThermalE
                        ' differs from the previous stage; Max(MyN-1,0) keeps the index from going
                        ' negative.
                        If MyN > SPadd Then
                            If SP.ThermalE(MyN) <> SP.ThermalE(Max(MyN - 1, 0)) Then
                                ' The strut compression is PultSTR over S with its sign flipped
                                ' and rounded to 4 places, and ThermalE goes into the fourth field
                                ' (SurchargeVar), which selects the four-field line below.
                                CompressionVar = Round(-SP.PultSTR(MyN) / SP.S, 4)
                                ThermalStrainVar = 0.0#
                                SurchargeVar = SP.ThermalE(MyN)
                                WRITEVARIABLES = True
                            End If
                        Else
                            ' The outer range test already guarantees MyN >= SPadd, so this branch
                            ' is the add stage, where only a nonzero ThermalE triggers a line.
                            If MyN = SPadd Then
                                If SP.ThermalE(MyN) <> 0.0# Then
                                    CompressionVar = Round(-SP.PultSTR(MyN) / SP.S, 4)
                                    ThermalStrainVar = 0.0#
                                    SurchargeVar = SP.ThermalE(MyN)
                                    WRITEVARIABLES = True
                                End If
                            End If
                        End If
                        If WRITEVARIABLES = True Then
                            tStr = tempSpace & "*Variable for strut support " & SPname & vbCrLf
                            tStr = tStr & tempSpace & "*          Name   Compression Tension=0   Thermal Strain" & vbCrLf
                        End If
                    Case 3
                        If MyN > SPadd Then
                            ' After the add stage a slab is written again whenever wL or ThermalE
                            ' changed, or whenever wL or uBottom is nonzero, so a constant nonzero
                            ' load is repeated at every stage.
                            If SP.wL(MyN) <> SP.wL(Max(MyN - 1, 0)) Or SP.ThermalE(MyN) <> SP.ThermalE(Max(MyN - 1, 0)) Or SP.wL(MyN) <> 0.0# Or SP.uBottom(MyN) <> 0.0# Then
                                ' The slab's second field is wL minus uBottom; for example wL 10,
                                ' uBottom 2 and ThermalE 0.0005 give "VARIABLE name 8 0.0005".
                                CompressionVar = SP.wL(MyN) - SP.uBottom(MyN)
                                ThermalStrainVar = SP.ThermalE(MyN)
                                WRITEVARIABLES = True
                            End If
                        Else
                            If MyN = SPadd Then
                                ' At the add stage uBottom alone does not trigger a line; only a
                                ' nonzero ThermalE or wL does.
                                If SP.ThermalE(MyN) <> 0.0# Or SP.wL(MyN) <> 0.0# Then
                                    CompressionVar = SP.wL(MyN) - SP.uBottom(MyN)
                                    ThermalStrainVar = SP.ThermalE(MyN)
                                    WRITEVARIABLES = True
                                End If
                            End If
                        End If
                        If WRITEVARIABLES = True Then
                            tStr = tempSpace & "*Variable for slab support " & SPname & vbCrLf
                            tStr = tStr & tempSpace & "*          Name   Surcharge-Ubottom,   Thermal Strain" & vbCrLf
                        End If
                    Case Else
                End Select


            End If
        End If

        ' tStr is assigned only inside the Type 1 and Type 3 branches, and WRITEVARIABLES is set
        ' only in those same branches, so the header text is always present when it is used here.
        If WRITEVARIABLES = True Then
            'creates the define variable if a thermal field are defined in 2D
            If SurchargeVar = "" Then
                ' Slabs leave SurchargeVar empty and get three fields, while struts get four
                ' fields with the thermal value last.
                tStr = tStr & tempSpace & "VARIABLE " & NameVar & " " & CompressionVar & " " & ThermalStrainVar & vbCrLf
            Else
                tStr = tStr & tempSpace & "VARIABLE " & NameVar & " " & CompressionVar & " " & ThermalStrainVar & " " & SurchargeVar & vbCrLf
            End If


            Return tStr
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns the "geom" line and, unless Water.Mode is 4, the "water" line for stage MyN. The
    ''' side order is the same in both lines: labels 101/301 put the left values first and labels
    ''' 102/302 put the right values first.
    ''' </summary>
    Public Function PAR_ADD_GEOM_WATER(ByRef MyN As Integer, ByRef ST As List(Of Stage), ByRef IsLEFT As Boolean, ByRef MyI As ProjectInformation, ByRef MyW As WallResults,
                                     ByRef DR_SideFinal As Integer, ByRef DS As DesignSection) As String 'This sub adds OriginalGeoemtry and initial water conditions
        Dim SL As Integer
        Dim L As Double
        Dim R As Double
        Dim GeoStr As String = ""
        Dim tabs As String = "    "
        Dim wGeoStr As String = ""
        Dim LWater As Double
        Dim RWater As Double
        Dim wTopStr As String = ""
        Dim wInitialMode As String = ""

        ' Left and right water elevations are read at the wall's X position from the wall results.
        ST(MyN).GetLeftRightWaterElev(LWater, RWater, MyW.RES.X)
        If ST(MyN).Water.Mode = 1 Then
            ' In Water.Mode 1 the fourth water field is set 100 above the highest of both water
            ' levels and the wall top; in any other mode it is the active wall bottom.
            Dim maxElev As Double = Max(Max(LWater, RWater), MyW.RES.Top) + 100
            wGeoStr = " " & maxElev
        Else
            wGeoStr = " " & Round(ST(MyN).WallBottomActive, 4) 'TOP OF WALL
        End If

        Dim UpdaAttitude As String = " NOUPD"
        If ST(MyN).Water.UpdatePressures = True Then
            UpdaAttitude = " UPDATE"
        End If

        ' The trailing water fields are " REMOVE" or " 0", followed by " UPDATE" or " NOUPD"
        ' depending on UpdatePressures.
        If ST(MyN).Water.UseLining = True Then
            wInitialMode = " REMOVE" & UpdaAttitude
        Else
            wInitialMode = " 0" & UpdaAttitude
        End If

        If IsLEFT = True Then
            'If gotta start from the captured excavation
            SL = ST(MyN).SurfaceL.GetUpperBound(0)
            ' L is the Y of the last left-surface point and R is the Y of the first right-surface
            ' point; these two ground levels decide the order when no side is forced.
            L = ST(MyN).SurfaceL(SL).Y
            R = ST(MyN).SurfaceR(0).Y

            ' A user-chosen driving side with DR_SideFinal -1 forces left-first and 1 forces
            ' right-first; other values fall through to the tests below.
            If DS.UserDrivingSide = True Then
                If DR_SideFinal = -1 Then
                    GoTo 101
                ElseIf DR_SideFinal = 1 Then
                    GoTo 102
                End If
            End If

            If L = R Then
                If DR_SideFinal = -1 Then
                    GoTo 101
                ElseIf DR_SideFinal = 1 Then
                    GoTo 102
                End If
            End If


            ' A DR_SideFinal of 0 leaves the choice to the ground levels below, and any nonzero -1
            ' or 1 still forces the order.
            If DR_SideFinal = 0 Then
                'do hardways
            ElseIf DR_SideFinal = -1 Then
                GoTo 101
            ElseIf DR_SideFinal = 1 Then
                GoTo 102
            End If

            ' The higher ground goes first, and ties go to the left; for example L 10 and R 4 give
            ' "geom 10 4".
            If L >= R Then
                GoTo 101
            Else
                GoTo 102
            End If

101:

            GeoStr = GeoStr & tabs & "geom " & L & " " & R & vbCrLf
            If ST(MyN).Water.Mode = 4 Then GoTo 105

            ' The second water value is the first side's level minus the other's; for example left
            ' 8 and right 3 give "water 8 5", followed by the fourth field and the mode fields.
            GeoStr = GeoStr & tabs & "water " & LWater & " " & LWater - RWater & wGeoStr & wInitialMode & vbCrLf

            GoTo 105

102:
            GeoStr = GeoStr & tabs & "geom " & R & " " & L & vbCrLf
            If ST(MyN).Water.Mode = 4 Then GoTo 105
            If ST(MyN).Water.Mode = 4 Then GoTo 105
            ' The right-first water line mirrors the left-first one, with RWater first and RWater
            ' minus LWater as the difference.
            GeoStr = GeoStr & tabs & "water " & RWater & " " & RWater - LWater & wGeoStr & wInitialMode & vbCrLf

            GoTo 105

        Else
            'If gotta start from the captured excavation

            SL = ST(MyN).SurfaceL.GetUpperBound(0)
            L = ST(MyN).SurfaceL(SL).Y
            R = ST(MyN).SurfaceR(0).Y

            ' In this branch the user-chosen side is honoured only when the design section has at
            ' least one wall.
            If DS.UserDrivingSide = True And DS.GetNumberOfWalls > 0 Then
                If DR_SideFinal = -1 Then
                    GoTo 301
                ElseIf DR_SideFinal = 1 Then
                    GoTo 302
                End If
            End If

            If L = R Then
                If DR_SideFinal = -1 Then
                    GoTo 301
                ElseIf DR_SideFinal = 1 Then
                    GoTo 302
                End If
            End If

            If DR_SideFinal = 0 Then
                'do hardways
            ElseIf DR_SideFinal = -1 Then
                GoTo 101
            ElseIf DR_SideFinal = 1 Then
                GoTo 102
            End If

            ' The same ground-level comparison as the left branch, leading to labels 301 and 302.
            If L >= R Then
                GoTo 301
            Else
                GoTo 302
            End If

301:

            GeoStr = GeoStr & tabs & "geom " & L & " " & R & vbCrLf
            If ST(MyN).Water.Mode = 4 Then GoTo 305
            ' The same water line as label 101, built from left-first values.
            GeoStr = GeoStr & tabs & "water " & LWater & " " & LWater - RWater & wGeoStr & wInitialMode & vbCrLf

            GoTo 305

302:
            GeoStr = GeoStr & tabs & "geom " & R & " " & L & vbCrLf
            If ST(MyN).Water.Mode = 4 Then GoTo 305
            ' The same water line as label 102, built from right-first values.
            GeoStr = GeoStr & tabs & "water " & RWater & " " & RWater - LWater & wGeoStr & wInitialMode & vbCrLf

305:
        End If
105:

        ' When Water.Mode is 4, the result holds only the geom line.
        Return GeoStr
    End Function

    ''' <summary>
    ''' Returns UTAB rows for wall Wname at stage MyN from the stage's UPRESSL and UPRESSR profiles,
    ''' one row per profile point, in the form "UTAB name side elevation pressure". When left is the
    ''' driving side, left pressures are tagged U and right pressures D; otherwise label 101 swaps
    ''' the tags.
    ''' </summary>
    Public Function PAR_ADD_UTAB(ByRef MyN As Integer, ByRef ST As List(Of Stage), ByVal Wname As String, ByRef DR_SideFinal As Integer, ByRef DS As DesignSection, ByRef tempSpace As String) As String
        'this function adds the UTAB for a giver wall and stage. 
        Dim I As Integer
        Dim SL As Integer
        Dim L As Double
        Dim R As Double
        Dim GeoStr As String = ""
        Dim useExtra As Boolean = False

        ' With a user-chosen side, only DR_SideFinal above zero swaps the tags. Without one, the
        ' ground levels decide, and the tags are swapped only when the left point is lower than
        ' the right.
        If DS.UserDrivingSide = True Then
            If DR_SideFinal > 0 Then GoTo 101
        Else
            SL = ST(MyN).SurfaceL.GetUpperBound(0)
            L = ST(MyN).SurfaceL(SL).Y
            R = ST(MyN).SurfaceR(0).Y

            If Not (L >= R) Then GoTo 101

        End If


        'RIGHT SIDE PRESSURES BECOMES LEFT, LEFT SIDE PRESSURE BECOMES LEFT
        If ST(MyN).UPRESSL.P(0) = 0.0# And useExtra = True Then
            I = 0
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " U " & ST(MyN).UPRESSL.Y(I) - 0.001 & " " & ST(MyN).UPRESSL.P(I) & vbCrLf
        End If
        ' Y(I) and P(I) are read for every index below PT.Count, so both arrays must have at least
        ' that many entries.
        For I = 0 To ST(MyN).UPRESSL.PT.Count - 1
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " U " & ST(MyN).UPRESSL.Y(I) & " " & ST(MyN).UPRESSL.P(I) & vbCrLf
        Next

        If ST(MyN).UPRESSR.P(0) = 0.0# And useExtra = True Then
            I = 0
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " D " & ST(MyN).UPRESSR.Y(I) - 0.001 & " " & ST(MyN).UPRESSR.P(I) & vbCrLf
        End If
        ' The right profile is written after the left one, so all U rows come before all D rows in
        ' this orientation.
        For I = 0 To ST(MyN).UPRESSR.PT.Count - 1
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " D " & ST(MyN).UPRESSR.Y(I) & " " & ST(MyN).UPRESSR.P(I) & vbCrLf
        Next

        GoTo 102

101:

        'RIGHT SIDE PRESSURES BECOMES LEFT, LEFT SIDE PRESSURE BECOMES LEFT
        If ST(MyN).UPRESSL.P(0) = 0.0# And useExtra = True Then
            I = 0
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " D " & ST(MyN).UPRESSL.Y(I) - 0.001 & " " & ST(MyN).UPRESSL.P(I) & vbCrLf
        End If
        ' In the swapped orientation the left profile is tagged D and is still written first.
        For I = 0 To ST(MyN).UPRESSL.PT.Count - 1
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " D " & ST(MyN).UPRESSL.Y(I) & " " & ST(MyN).UPRESSL.P(I) & vbCrLf
        Next

        If ST(MyN).UPRESSR.P(0) = 0.0# And useExtra = True Then
            I = 0
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " U " & ST(MyN).UPRESSR.Y(I) - 0.001 & " " & ST(MyN).UPRESSR.P(I) & vbCrLf
        End If
        For I = 0 To ST(MyN).UPRESSR.PT.Count - 1
            GeoStr = GeoStr & tempSpace & "UTAB " & Wname & " U " & ST(MyN).UPRESSR.Y(I) & " " & ST(MyN).UPRESSR.P(I) & vbCrLf
        Next

102:

        Return GeoStr
    End Function
    ''' <summary>
    ''' Writes UTAB rows for wall Wname at stage MyN from the stored pressure arrays W.WpresL and
    ''' W.WpresR, indexed by point and stage, with elevations taken from W.RES.EL and values rounded
    ''' to 5 places. The U/D orientation follows the same rule as PAR_ADD_UTAB. These rows carry no
    ''' indentation prefix.
    ''' </summary>
    Public Function PAR_ADD_UTAB_FromWallPressures(ByRef MyN As Integer, ByRef W As WallResults, ByRef ST As List(Of Stage), ByVal Wname As String, ByRef DR_SideFinal As Integer, ByRef DS As DesignSection, Optional OptForceZeroPressureatGWT As Boolean = False) As String
        'this function adds the UTAB for a giver wall and stage.
        Dim SL As Integer
        Dim L As Double
        Dim R As Double
        Dim GeoStr As String = ""

        If DS.UserDrivingSide = True Then
            If DR_SideFinal > 0 Then GoTo 101
        Else
            SL = ST(MyN).SurfaceL.GetUpperBound(0)
            L = ST(MyN).SurfaceL(SL).Y
            R = ST(MyN).SurfaceR(0).Y

            If Not (L >= R) Then GoTo 101
        End If

        'RIGHT SIDE PRESSURES BECOMES LEFT, LEFT SIDE PRESSURE BECOMES LEFT

        'first write 0.0 at the water table if the option is active
        Dim LwaterLevel As Double
        Dim RwaterLevel As Double
        Dim I As Integer

        ' With the option set, a zero-pressure row is added at the water elevation at the X of the
        ' last left-surface point, but only if the pressures go from zero to positive somewhere
        ' along increasing index; only the first such change is used.
        If OptForceZeroPressureatGWT = True Then
            ST(MyN).GetLeftRightWaterElev(LwaterLevel, RwaterLevel, ST(MyN).SurfaceL(ST(MyN).SurfaceL.GetUpperBound(0)).X) 'get water elv. next to wall

            'start from the top and if you find that current elevaaton is not 0 at 
            For I = 1 To W.WpresL.GetUpperBound(0)
                If W.WpresL(I, MyN) > 0.0# And W.WpresL(I - 1, MyN) = 0.0# Then
                    GeoStr = GeoStr & "UTAB " & Wname & " U " & Round(LwaterLevel, 5) & " " & Round(0, 5) & vbCrLf
                    Exit For
                End If
            Next
            ' Both the right-side scan and the later loops are bounded by the upper bound of
            ' WpresL, so WpresR needs at least as many points.
            For I = 1 To W.WpresL.GetUpperBound(0)
                If W.WpresR(I, MyN) > 0.0# And W.WpresR(I - 1, MyN) = 0.0# Then
                    GeoStr = GeoStr & "UTAB " & Wname & " D " & Round(RwaterLevel, 5) & " " & Round(0, 5) & vbCrLf
                    Exit For

                End If
            Next
        End If

        ' Only positive pressures are written here, so zero and negative entries at this stage
        ' produce no row.
        For I = 0 To W.WpresL.GetUpperBound(0)
            If W.WpresL(I, MyN) > 0.0# Then
                GeoStr = GeoStr & "UTAB " & Wname & " U " & Round(W.RES.EL(I), 5) & " " & Round(W.WpresL(I, MyN), 5) & vbCrLf
            End If
        Next

        For I = 0 To W.WpresL.GetUpperBound(0)
            If W.WpresR(I, MyN) > 0.0# Then
                GeoStr = GeoStr & "UTAB " & Wname & " D " & Round(W.RES.EL(I), 5) & " " & Round(W.WpresR(I, MyN), 5) & vbCrLf
            End If
        Next

        GoTo 102

101:
        I = I
        'first write 0.0 at the water table if the option is active
        Dim LwaterLevelR As Double
        Dim RwaterLevelR As Double


        ' The swapped orientation adds the same optional zero-pressure rows, with the left level
        ' tagged D and the right level tagged U.
        If OptForceZeroPressureatGWT = True Then
            ST(MyN).GetLeftRightWaterElev(LwaterLevelR, RwaterLevelR, ST(MyN).SurfaceL(ST(MyN).SurfaceL.GetUpperBound(0)).X) 'get water elv. next to wall

            'start from the top and if you find that current elevaaton is not 0 at 
            For I = 1 To W.WpresL.GetUpperBound(0)
                If W.WpresL(I, MyN) > 0.0# And W.WpresL(I - 1, MyN) = 0.0# Then
                    GeoStr = GeoStr & "UTAB " & Wname & " D " & Round(LwaterLevelR, 5) & " " & Round(0, 5) & vbCrLf
                    Exit For
                End If
            Next
            For I = 1 To W.WpresL.GetUpperBound(0)
                If W.WpresR(I, MyN) > 0.0# And W.WpresR(I - 1, MyN) = 0.0# Then
                    GeoStr = GeoStr & "UTAB " & Wname & " U " & Round(RwaterLevelR, 5) & " " & Round(0, 5) & vbCrLf
                    Exit For

                End If
            Next
        End If


        For I = 0 To W.WpresL.GetUpperBound(0)
            ' In this orientation every nonzero pressure is written, which includes negative
            ' values, whereas the unswapped branch writes positive values only.
            If W.WpresL(I, MyN) = 0.0# Then
            Else
                GeoStr = GeoStr & "UTAB " & Wname & " D " & Round(W.RES.EL(I), 5) & " " & Round(W.WpresL(I, MyN), 5) & vbCrLf
            End If
        Next

        For I = 0 To W.WpresL.GetUpperBound(0)
            If W.WpresR(I, MyN) = 0.0# Then
            Else
                GeoStr = GeoStr & "UTAB " & Wname & " U " & Round(W.RES.EL(I), 5) & " " & Round(W.WpresR(I, MyN), 5) & vbCrLf
            End If
        Next

102:

        Return GeoStr
    End Function

End Module
