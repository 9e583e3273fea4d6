' Runs the pre-analysis warning checks for a design section. SetStandardWarnings builds the
' standard warning list for a language and unit system. PerformPreWarningTests then calls each
' check in turn, appending to the section's own warning list and passing the standard list along
' with it. Each check sits in its own Try block, so a failure in one is swallowed and the rest
' still run. Soil checks reach each boring layer through Warnings_Boring_PRE.
Imports System.CodeDom
Imports System.Text.Json.Serialization
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_Foundations
Imports HelixPile.MODsoils
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.Graphics.OpenGL4
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

Partial Module MOD_Warnings
    Public StandardWarnings As New List(Of Warning)

    Public StabilityWarningDX As String = "Critical issue with the deep excavation stability analysis located (502)."

    Public Sub SetStandardWarnings(ByRef W As List(Of Warning), ByRef MyU As Integer, ByRef U() As UnitConversion, ByRef LanguageNo As Integer)
        ' W is ByRef and gets a new list, so the caller's variable drops any earlier warnings
        ' before LoadWarnings fills it for the given language and unit index.
        W = New List(Of Warning)
        Warning.LoadWarnings(LanguageNo, W, MyU, U)
    End Sub

    Public Sub PerformPreWarningTests(ByRef DS As DesignSection, ByRef STW As List(Of Warning), ByRef DS_Index As Integer, ResetWarningsB As Boolean, ByRef P3 As Project3D_Deep)
        Dim Iw As Integer
        ' With ResetWarningsB False, existing warnings are kept and new ones are appended; with
        ' True, the list is emptied first.
        If ResetWarningsB = False Then
            Iw = DS.MyWarnings.Count - 1
        Else
            DS.MyWarnings.Clear()
        End If
        If IsNothing(DS.ProjectInfo) Then
        End If

        'Test the pre-warnings
        Try
            ' The boring is chosen by the section's BoringIndex, and -1 is passed as the wall
            ' index.
            Call Warnings_Boring_PRE(P3.Borings(DS.BoringIndex), P3.Soils, DS.MyWarnings, DS.UseConventional, DS.UseSprings, DS_Index, -1, STW)
        Catch excep As Exception

        End Try


        Try
            Call Warnings_MeshDensity_Nodes(DS, DS.MyWarnings, STW, DS_Index)
        Catch excep As Exception

        End Try

        Try
            Call Warnings_WallFriction(DS, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try
        Try
            Call Warnings_TiebackSections(DS, P3.Tiebacks, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try

        Try
            Call Warnings_TiebackSupportsLfree(DS, DS_Index, DS.MyWarnings, STW, P3.Soils, P3.Borings(DS.BoringIndex), P3)
        Catch ex As Exception

        End Try

        Try
            Call Warnings_Cantilever(DS, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try


        Dim NumberOfStages As Integer
        ' Walls and stages run from 0 up to and including the returned values. The stage count is
        ' read again for each wall. Water checks run for every stage, but classical-assumption
        ' checks run only when conventional analysis is enabled.
        For nW = 0 To DS.GetNumberOfWalls()
            NumberOfStages = DS.GetNumberOfStages()
            For ns = 0 To NumberOfStages
                Try
                    Call Warnings_WaterChecks(ns, DS.Staging(nW).S, DS.MyWarnings, STW, DS_Index, nW)
                Catch ex As Exception

                End Try

                Try
                    If DS.UseConventional = True Then
                        Call Warnings_ClassicalAssumptions(ns, DS.Staging(nW).S(ns), DS.MyWarnings, STW, DS_Index, nW, DS)
                    End If
                Catch ex As Exception

                End Try


            Next
        Next


        Try
            Call Warnings_Settlement(DS, DS.MyWarnings, STW, DS_Index, P3.Borings(DS.BoringIndex), P3)
        Catch ex As Exception

        End Try

        Try
            Call Warnings_SupportWallAxial(DS, DS.MyWarnings, STW, DS_Index)

        Catch ex As Exception

        End Try

    End Sub

    Public Sub Warnings_Boring_PRE(ByRef MyB As Boring, ByRef SL As List(Of Soil), ByRef W As List(Of Warning), ByRef UseClassic As Boolean, ByRef UseSprings As Boolean, ByRef DS_Index As Integer, ByRef nWall As Integer, ByRef STW As List(Of Warning))

        Dim FinalNo As Integer = W.Count - 1

        Try
            Dim L As Integer
            ' Layers are numbered from 1 to Nlayers. Each layer's LayerIndx picks its soil from SL
            ' and is also passed to Warnings_Soil. The inner Try skips a failing layer so later
            ' layers are still checked.
            For L = 1 To MyB.Nlayers
                Try
                    Call Warnings_Soil(SL(MyB.MyLayers(L).LayerIndx), W, STW, UseClassic, UseSprings, DS_Index, MyB.MyLayers(L).LayerIndx)
                Catch ex As Exception

                End Try
            Next L
        Catch ex As Exception

        End Try

    End Sub

End Module
