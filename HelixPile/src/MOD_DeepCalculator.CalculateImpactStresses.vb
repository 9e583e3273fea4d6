' Marks, per stage, which neighbouring wall of a design section imposes impact stresses on
' another, and flags the affected wall's stage data for recalculation. The first overload walks
' the wall indices listed in WallN. For each one it calls the second overload for the pair formed
' with its left neighbour and for the pair formed with its right neighbour, always passing the
' lower index as WindexL. The second overload asks SteppedWalls_ImpactFactor for a factor at every
' stage. When the factor is positive, it records the impacting wall index in ImpactWindex1, clears
' SpringIsCalculated on the impacted wall's stage and, where multiple codes are used, resets the
' inclusion value for the current code.
Imports GMap.NET.MapProviders
Imports System.CodeDom
Imports DevExpress.XtraSpreadsheet.Model.History
Imports GMap.NET.Internals
Imports DevExpress.CodeParser
Imports HelixPile.MOD_Infos
Imports CBIOS4NET
Imports ETABSv1
Imports GMap.NET.WindowsForms.ToolTips
Imports System.Xml.Serialization
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Filtering
Imports HelixPile.MOD_Supports
Imports netDxf
Imports System.Text.Json
Imports netDxf.Tables
Imports HelixPile.MOD_SoilCodes
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraBars.Docking2010.Customization
Imports HelixPile.MOD_SplaySpringCalculator
Imports GMap.NET.Projections
Imports OpenTK.Compute.OpenCL
Imports TopoMarkMapProjections.Projections

Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Calculates the impact stresses for the left and right neighbour sections.
        ''' </summary>
        Public Shared Sub CalculateImpactStresses(ByVal nCurrentCode As Integer,
                                                         ByRef MySP As List(Of Support),
                                                          ByRef tempSoils As List(Of Soil),
                                                          ByRef tempInfo As ProjectInformation,
                                                          ByRef tempUserCode As General_SoilCode,
                                                          ByRef DS As DesignSection,
                                                          ByRef TXT_Up As TextBox,
                                                          ByRef ImpactWindex1() As Integer,
                                                          ByRef DSindex As Integer,
                                                          ByRef TXT_MSG As TextBox,
                                                          ByRef PBAR As ProgressBar,
                                                          ByRef PBARbase As Integer,
                                                          ByRef UseCustomLineMode As Boolean,
                                                          ByRef MySpaceS As String,
                                                          ByRef MyFRM As FormMainNew,
                                                          ByRef OptRecalcWaterAndSoilStressesB As Boolean,
                                                          ByRef OptUseDistributionAngle As Integer,
                                                          ByRef WallN As List(Of Integer),
                                                            ByRef MyScratch As ScratchWriter,
                                                            ByRef P3 As Project3D_Deep)
            'Find out if the neighbour wall is on the left or right.
            Dim nCodeIndex As Integer = DS.GetNumberOfWalls()

            ' One flag per wall index from 0 to the value of GetNumberOfWalls, set as each listed
            ' wall is visited.
            Dim WallCalculated(nCodeIndex) As Boolean

            Dim nNeighbour As Integer = -1
            ' Starting at -1 and incrementing before use lets the loop read WallN from index 0; it
            ' ends when the counter passes the wall count or runs past the end of WallN, whichever
            ' comes first.
            Do While nNeighbour <= nCodeIndex
                nNeighbour += 1
                If nNeighbour > WallN.Count - 1 Then Exit Do
                ' WallN holds wall indices, not positions; e.g. WallN = {2} with walls 0 to 4
                ' produces the pairs (1,2) and (2,3).
                Dim nWall As Integer = WallN(nNeighbour)
                WallCalculated(nWall) = True
                'Retain the original wall index.
                'Find neighbor wall index.
                Dim neighbourWindexLeft As Integer = nWall - 1
                Dim neighbourWindexRight As Integer = nWall + 1

                ' Wall 0 has no left neighbour, so it only forms a pair to its right.
                If neighbourWindexLeft >= 0 Then
                    '------------------------------CALCULATE SUPPORTS FROM LEFT
                    CalculateImpactStresses(nCurrentCode, MySP, tempSoils, tempInfo, tempUserCode, DS, TXT_Up, ImpactWindex1, DSindex, TXT_MSG, PBAR, PBARbase, UseCustomLineMode, MySpaceS, MyFRM, OptRecalcWaterAndSoilStressesB, OptUseDistributionAngle, neighbourWindexLeft, nWall, MyScratch, P3)
                End If
                ' The bound is the value from GetNumberOfWalls, so the right pair is skipped once
                ' nWall+1 exceeds it.
                If neighbourWindexRight <= nCodeIndex Then
                    '------------------------------CALCULATE SUPPORTS FROM RIGHT
                    CalculateImpactStresses(nCurrentCode, MySP, tempSoils, tempInfo, tempUserCode, DS, TXT_Up, ImpactWindex1, DSindex, TXT_MSG, PBAR, PBARbase, UseCustomLineMode, MySpaceS, MyFRM, OptRecalcWaterAndSoilStressesB, OptUseDistributionAngle, nWall, neighbourWindexRight, MyScratch, P3)
                End If
            Loop


        End Sub

        ''' <summary>
        ''' Calculates the impact stresses for only single pair of walls.
        ''' This method is called from the previous methods for every neighbor pair
        ''' </summary>
        Public Shared Sub CalculateImpactStresses(ByVal nCurrentCode As Integer,
                                                         ByRef MySP As List(Of Support),
                                                          ByRef tempSoils As List(Of Soil),
                                                          ByRef tempInfo As ProjectInformation,
                                                          ByRef tempUserCode As General_SoilCode,
                                                          ByRef DS As DesignSection,
                                                          ByRef TXT_Up As TextBox,
                                                          ByRef ImpactWindex1() As Integer,
                                                          ByRef DSindex As Integer,
                                                          ByRef TXT_MSG As TextBox,
                                                          ByRef PBAR As ProgressBar,
                                                          ByRef PBARbase As Integer,
                                                          ByRef UseCustomLineMode As Boolean,
                                                          ByRef MySpaceS As String,
                                                          ByRef MyFRM As FormMainNew,
                                                          ByRef OptRecalcWaterAndSoilStressesB As Boolean,
                                                          ByRef OptUseDistributionAngle As Integer,
                                                          ByVal WindexL As Integer,
                                                          ByVal WindexR As Integer,
                                                           ByRef MyScratch As ScratchWriter,
                                                            ByRef P3 As Project3D_Deep)
            '----------------------------------------------------
            '--------------RECALCULATE IMPACT STRESSES
            Dim multiFactor As Double = 0
            ' ImpactWindex1 is ByRef, so this replaces the caller's array with one entry per stage
            ' index from 0 to GetNumberOfStages; with 3 stages that is four entries. Every pair
            ' call rebuilds it, so after the first overload finishes the caller holds only the
            ' last pair's results.
            ReDim ImpactWindex1(DS.GetNumberOfStages)
            '-----------------------------------------LOOP OVER ALL STAGES
            Dim T As Integer
            Dim wasCuttedFromRight As Boolean

            Dim MyMsg As String
            ' One result object is shared by every stage call made for this pair.
            Dim MyXML As New MOD_XmlResults.MyXML_Result
            For T = 0 To DS.GetNumberOfStages
                ' -1 means no impact at this stage, and it stays so whenever the factor is zero or
                ' negative.
                ImpactWindex1(T) = -1
                multiFactor = 0
                ' Reset per stage so a value from the previous stage cannot carry over; if the
                ' call leaves it unchanged, a positive factor is treated as impact on the right
                ' wall.
                wasCuttedFromRight = True
                MyMsg = vbNewLine
                ' Evaluates the two walls and their stage states at stage T. A positive result
                ' means one wall affects the other. The wasCuttedFromRight and MyMsg values are
                ' read afterwards to decide which side to update and what to log.
                multiFactor = SteppedWalls_ImpactFactor(T, DS.Staging(WindexL).MyWall, DS.Staging(WindexR).MyWall, DS.Staging(WindexL).S(T), DS.Staging(WindexR).S(T),
                                                                                    wasCuttedFromRight,
                                                                                    MyMsg, MySpaceS, False, MyXML, P3.GeneralInfo)
                ' The right wall is the affected one, so the left index is stored as the source of
                ' impact and the right wall's stage is invalidated.
                If wasCuttedFromRight = True And multiFactor > 0 Then
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)
                    ImpactWindex1(T) = WindexL
                    ' Clearing this flag marks the right wall's spring results at this stage as
                    ' needing recalculation.
                    DS.Staging(WindexR).S(T).SpringIsCalculated = False
                    If DS.Staging(WindexR).S(T).UseMultipleCodes = True Then
                        ' Springs are tested before the conventional method, so if both flags are
                        ' true the value 0 is used; if neither is set the code inclusion is left
                        ' unchanged.
                        If DS.UseSprings = True Then
                            DS.Staging(WindexR).S(T).Mult_CodesIsIncludedSet(nCurrentCode, 0)
                        ElseIf DS.UseConventional = True Then
                            DS.Staging(WindexR).S(T).Mult_CodesIsIncludedSet(nCurrentCode, -1)
                        End If
                    End If
                End If
                ' Mirror of the case above: the left wall is affected, so the right index is
                ' stored and the left wall's stage is invalidated. The two branches cannot both
                ' run because the flag is either true or false.
                If wasCuttedFromRight = False And multiFactor > 0 Then
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)
                    DS.Staging(WindexL).S(T).SpringIsCalculated = False
                    ImpactWindex1(T) = WindexR
                    If DS.Staging(WindexL).S(T).UseMultipleCodes = True Then
                        If DS.UseSprings = True Then
                            DS.Staging(WindexL).S(T).Mult_CodesIsIncludedSet(nCurrentCode, 0)
                        ElseIf DS.UseConventional = True Then
                            ' Same choice as for the right wall: 0 under springs, -1 under the
                            ' conventional method.
                            DS.Staging(WindexL).S(T).Mult_CodesIsIncludedSet(nCurrentCode, -1)
                        End If
                    End If
                End If
            Next
        End Sub

    End Class


End Module
