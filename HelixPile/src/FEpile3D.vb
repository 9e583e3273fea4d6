' Groups a pile's beam segments under one tag and passes each call on to them in list order.
' Spring, imposed displacement and point load attachments go to the first segment whose line
' contains the given point. Model construction, interface setup, graphics, recording and import
' are forwarded to every segment in turn. The segment list and the isActive array are the caller's
' own objects, held by reference, so the pile shares that state with whoever built it.
Imports DeepEx
Imports OpenTK.Graphics.OpenGL
Imports DeepEx.OpenGL
Imports System.IO
Imports HelixPile.FEnode3D
Public Class FEpile3D
    '**********************
    'Pile made of connected beam segments for the 3D model
    '**********************

#Region "Instances"
    Public tag As String
    Public isActive() As Boolean 'active during staged construction
    'for structural analysis
    Public pileSegments As New List(Of FEgenericBeam3D)
#End Region
#Region "Methods"
    ''' <summary>
    ''' Stores the passed list and array themselves, not copies, so later changes the caller makes
    ''' to the segment list or the activity flags are seen here, and the reverse.
    ''' </summary>
    Public Sub New(ByRef tag As String, ByRef isActive() As Boolean, ByRef segments As List(Of FEgenericBeam3D))
        Me.tag = tag
        Me.isActive = isActive
        Me.pileSegments = segments
    End Sub
    ''' <summary>
    ''' Chains neighbours only. For n segments it adds n-1 connections: with three segments, 0 links
    ''' to 1 and 1 links to 2, each by the next segment's tag with six equal spring values. With
    ''' zero or one segment the loop range is empty and nothing is added.
    ''' </summary>
    Public Sub ConnectSegment()
        For i = 0 To Me.pileSegments.Count - 2
            pileSegments(i).addBeamToBeamConnectionSprings(pileSegments(i + 1).tag, 90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0)
        Next
    End Sub
    ''' <summary>
    ''' Only the first segment whose line contains (xc, yc, zc) gets the spring. A point on the
    ''' joint of two segments goes to the earlier one in the list, and a point on no segment is
    ''' silently ignored.
    ''' </summary>
    Public Sub addbeamtospringConnection(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double,
                              ByRef isactive() As Boolean, ByRef uniaxialmats() As Integer)
        For i = 0 To Me.pileSegments.Count - 1
            If Me.pileSegments(i).Line.isInLineSegment(xc, yc, zc) Then
                Me.pileSegments(i).addBeamToFixedSpringConnection(xc, yc, zc, isactive, uniaxialmats)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same first-match rule as addbeamtospringConnection: one segment at most receives the
    ''' displacement, and none if the point lies off every segment.
    ''' </summary>
    Public Sub addImposedDisp(ByRef pointimp As FEpointImposedDisp3D)
        For i = 0 To Me.pileSegments.Count - 1
            If Me.pileSegments(i).Line.isInLineSegment(pointimp.x, pointimp.y, pointimp.z) Then
                Me.pileSegments(i).AddPointImposedDisp(pointimp)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same first-match rule: the load goes to the first containing segment only, and is dropped
    ''' without notice if no segment contains it.
    ''' </summary>
    Public Sub addpointload(ByRef pointload As FEpointload3D)
        For i = 0 To Me.pileSegments.Count - 1
            If Me.pileSegments(i).Line.isInLineSegment(pointload.x, pointload.y, pointload.z) Then
                Me.pileSegments(i).AddPointLoad(pointload)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Checks the pile's own tag before any segment tag. It returns False when neither matches,
    ''' which is always the case for a non-matching tag and an empty segment list.
    ''' </summary>
    Public Function hasTag(ByRef tag As String) As Boolean
        If Me.tag = tag Then
            Return True
        Else
            For i = 0 To Me.pileSegments.Count - 1
                If Me.pileSegments(i).tag = tag Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' With no As clause this returns Object: the pile itself, the matching segment, or, after a
    ''' message box, the integer 0. Callers must check the type before using the result.
    ''' </summary>
    Public Function getComponent(ByRef tag As String)
        If tag = Me.tag Then
            Return Me
        Else
            For i = 0 To Me.pileSegments.Count - 1
                If Me.pileSegments(i).tag = tag Then
                    Return Me.pileSegments(i)
                End If
            Next
            MsgBox("tag " & tag & " could not be found!")
            Return 0
        End If
    End Function
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).addMesh(mesh3d)
        Next
    End Sub

    ''' <summary>
    ''' NodeId and EleId are ByRef and handed straight down, so any value a segment assigns to them
    ''' carries on to the next segment and back to the caller.
    ''' </summary>
    Friend Sub ConstructModel(ByRef mesh3d As Gmsh3D, ByRef nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).ConstructModel(mesh3d, nodes, NodeId, EleId, geotol)
        Next
    End Sub

    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).ConstructInterfaces(System, eleid)
        Next
    End Sub

    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).locateSoilInterface(system)
        Next
    End Sub

    Friend Sub contructnodes_Edgepoints_additionalConnectionPoints(ByRef system As systematicFEMmodel3D)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).contructnodes_Edgepoints_additionalConnectionPoints(system)
        Next
    End Sub

    Public Sub updateGraphics_Pre()
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).updateGraphics_Pre()
        Next
    End Sub

    Public Sub renderGraphics_Pre()
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).renderGraphics_Pre()
        Next
    End Sub

    Public Sub updateGraphics_Mesh()
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).updateGraphics_Mesh()
        Next
    End Sub

    Public Sub renderGraphics_Mesh()
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).renderGraphics_Mesh()
        Next
    End Sub

    ''' <summary>
    ''' Every segment receives the same results object, result index, deformation flag and scale, so
    ''' all segments draw from one result state.
    ''' </summary>
    Public Sub updateGraphics_Post(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer,
                                   ByRef showdeform As Boolean, ByRef deformscale As Double)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).updateGraphics_Post(beamResults, resultIndex, showdeform, deformscale)
        Next
    End Sub

    Public Sub renderGraphics_Post()
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).renderGraphics_Post()
        Next
    End Sub

    Public Sub record(ByRef outputfile As StreamWriter)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).record(outputfile)
        Next
    End Sub
    Public Sub recordInterfaces(ByRef outputfile As StreamWriter)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).recordInterfaces(outputfile)
        Next
    End Sub
    Public Sub recordStage(ByRef outputfile As StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).recordStage(outputfile, stg, disablestruct)
        Next
    End Sub
    Public Sub Import(ByRef stg As Integer)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).Import(stg)
        Next
    End Sub
    ''' <summary>
    ''' This overload also forwards the stress table unchanged to each segment, together with the
    ''' stage number.
    ''' </summary>
    Public Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).Import(stresses, stg)
        Next
    End Sub
    ''' <summary>
    ''' All segments receive the same beamResults object, so any adjustment each one makes to it
    ''' builds up across the whole pile.
    ''' </summary>
    Public Sub adjustMinMax(ByRef beamResults As EulerBeamResults3D)
        For j = 0 To pileSegments.Count - 1
            pileSegments(j).adjustMinMax(beamResults)
        Next
    End Sub
#End Region

End Class
