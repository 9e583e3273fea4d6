''' <summary>
''' Attaches a fixed six-degree-of-freedom uniaxial spring to the beam node that lies at the point
''' (xc, yc, zc). The spring is then written out, along with its stage deactivation. createInterface
''' must run before record or recordStage, because it is the only place that sets spring.
''' </summary>
Public Class ConnectionBeamToFixedSpring
    Public beamtag As String
    Public xc, yc, zc As Double
    Public isactive As Boolean()
    Public UniaxialMats(5) As Integer

    Private nodei As FEnode3D
    Public spring As FEspring6DOFuniaxial3Dfixed

    Public Sub New(ByRef beamtag As String, ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef isactive As Boolean(), ByRef UniaxialMats() As Integer)
        Me.xc = xc
        Me.yc = yc
        Me.zc = zc
        Me.isactive = isactive
        Me.beamtag = beamtag
        Me.UniaxialMats = UniaxialMats
    End Sub

    Public Sub createInterface(ByRef beam As FEgenericBeam3D, ByRef eleid As Integer)
        ' Cleared so that a repeated call cannot reuse a node found earlier. The first node within
        ' 0.0001 on every axis wins.
        Me.nodei = Nothing
        For i = 0 To beam.beamNodes.Count - 1
            If Math.Abs(beam.beamNodes(i).x - xc) <= 0.0001 Then
                If Math.Abs(beam.beamNodes(i).y - yc) <= 0.0001 Then
                    If Math.Abs(beam.beamNodes(i).z - zc) <= 0.0001 Then
                        Me.nodei = beam.beamNodes(i)
                        Exit For
                    End If
                End If
            End If
        Next
        If Me.nodei Is Nothing Then
            Throw New System.InvalidOperationException("No node of beam " + beamtag + " lies at the spring point.")
        End If
        ' The spring takes the next element id, and eleid, passed by reference, advances so the
        ' caller's counter stays in step.
        Me.spring = New FEspring6DOFuniaxial3Dfixed(eleid + 1, Me.nodei, Me.UniaxialMats)
        eleid = eleid + 1
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        Me.spring.record(outputfile)
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef Active As Boolean)
        If Active = False And Me.isactive(stg) = False Then
            outputfile.writeline("EleDeactivate " + CStr(Me.spring.eleid))
        End If
    End Sub
End Class
