Option Compare Text

Imports System.Math
Imports System.Threading.Thread 'used as a simple way to pasue execution for one or two milliseconds
Imports HelixPile.HelixPile_Utilities
Imports HelixPile.ModMain
Imports HelixPile.MODsoils
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_Excavation

Partial Module MOD_SlopeStabl

    Partial Class SlidingSurface
        'as part of the Janbu Simple method (see class Slicing)
        'we define a 'slide direction' (DR_Side). A positive slide direction means sliding works to the right
        '(i.e. the higher ground will will be on the left of the sliding mass, the sliding mass will actually be moving downslope to the right)
        'This is equivalent to sliding work to the left, if the angles are negative as is certainly the case for an active wedge.

        ''' <summary>
        ''' will instantiate a float in a threadpool for the specific analysis. Note that this
        ''' threading is only used in the end section of a sliding surface search when the actual slip surface is searched, slices defined, and calcs performed
        ''' </summary>
        ''' <param name="Indx">the index of this thread (i.e. if there are 4 processors, the index will be between 0 and 3)
        ''' this index participates in the determination of what left or right Custom SlopeLines will be used for the calculation</param>
        Public Sub AnalyzeCurrentSlidingSet(ByRef Indx As Integer, HasSteepSurface As Boolean)
            If Indx < 0 Then Return 'calling application expects -1 to have special meaning

            Dim s As SlidingSurface = MyGlobalSlideSets(Indx).MySur
            ' Nothing is passed for the alert box and scratch writer, so this run gets no TextBox
            ' or ScratchWriter from here.
            Dim temp_salert As TextBox = Nothing
            Dim temp_scratch As ScratchWriter = Nothing
            Dim temp_worked As Boolean = False
            ' Both searches take the same arguments from the same queued set. Only the search
            ' routine differs.
            If HasSteepSurface Then
                s.AnalyzeSlopeStabilityAutoSpecificFollowSurface(MyGlobalSlideSets(Indx).MyN, MyGlobalSlideSets(Indx).DS, MyGlobalSlideSets(Indx).tempUserCode, MyGlobalSlideSets(Indx).DR_Side, _
                                                        MyGlobalSlideSets(Indx).MyB, MyGlobalSlideSets(Indx).MySoils, MyGlobalSlideSets(Indx).SL, MyGlobalSlideSets(Indx).Windex, MyGlobalSlideSets(Indx).SLP, MyGlobalSlideSets(Indx).SF, temp_salert, MyGlobalSlideSets(Indx).UserSoilCase1, _
                                                        MyGlobalSlideSets(Indx).DS.UseCustomLineMode, MyGlobalSlideSets(Indx).Xground, MyGlobalSlideSets(Indx).Zground, MyGlobalSlideSets(Indx).UseSlopeCodeB, MyGlobalSlideSets(Indx).y3Dmin, _
                                                        MyGlobalSlideSets(Indx).y3Dmax, MyGlobalSlideSets(Indx).MyFRM, temp_scratch, temp_worked, Project3D, _
                                                        MyGlobalSlideSets(Indx).CustomSL1, MyGlobalSlideSets(Indx).CustomSL2, MyGlobalSlideSets(Indx).Indx)

            Else
                s.AnalyzeSlopeStabilityAutoSpecific(MyGlobalSlideSets(Indx).MyN, MyGlobalSlideSets(Indx).DS, MyGlobalSlideSets(Indx).tempUserCode, MyGlobalSlideSets(Indx).DR_Side, _
                                                        MyGlobalSlideSets(Indx).MyB, MyGlobalSlideSets(Indx).MySoils, MyGlobalSlideSets(Indx).SL, MyGlobalSlideSets(Indx).Windex, MyGlobalSlideSets(Indx).SLP, MyGlobalSlideSets(Indx).SF, temp_salert, MyGlobalSlideSets(Indx).UserSoilCase1, _
                                                        MyGlobalSlideSets(Indx).DS.UseCustomLineMode, MyGlobalSlideSets(Indx).Xground, MyGlobalSlideSets(Indx).Zground, MyGlobalSlideSets(Indx).UseSlopeCodeB, MyGlobalSlideSets(Indx).y3Dmin, _
                                                        MyGlobalSlideSets(Indx).y3Dmax, MyGlobalSlideSets(Indx).MyFRM, temp_scratch, temp_worked, Project3D, _
                                                        MyGlobalSlideSets(Indx).CustomSL1, MyGlobalSlideSets(Indx).CustomSL2, MyGlobalSlideSets(Indx).Indx)

            End If

            ' Set only after the analysis call returns. If either analysis throws, this flag stays
            ' False and CheckForThreadCalcsToFinish keeps looping.
            MyGlobalSlideSets(Indx).Calculated = True 'this tells the calling app that the thread is finished
        End Sub
        ''' <summary>
        ''' Blocks until every queued set reports Calculated, refreshing the drawing once per pass.
        ''' An empty list returns at once.
        ''' </summary>
        Public Sub CheckForThreadCalcsToFinish()
            If MyGlobalSlideSets.Count = 0 Then Return
            Dim isdone As Boolean = False
            While isdone = False
                wait(0.25)
                ' Assume finished, then let any set that is still running reset this. The first
                ' unfinished set ends the scan early.
                isdone = True 'until proven false
                For Each ss As AutoSlopeSlidingSurfaceSet In MyGlobalSlideSets
                    If ss.Calculated = False Then isdone = False : Exit For
                Next
                ' Runs on every pass, including the last one after all sets finish, so the final
                ' results are drawn. Only the first set's form is redrawn, and only when it has
                ' one.
                If Not MyGlobalSlideSets(0).MyFRM Is Nothing Then MyGlobalSlideSets(0).MyFRM.UpdateDrawing()
            End While
            Return
        End Sub

    End Class

End Module
