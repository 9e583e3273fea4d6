''' <summary>
''' Each mesh element holds its node ids, material and section ids, two P–y response curves and
''' lists of point loads, and writes itself as text command lines to file number 1. That file must
''' already be open before any record method runs. The zero-length element and spring writers come
''' in 2D and 3D forms and add an orientation built from an angle in degrees.
''' recordUniaxialMaterials joins the negative and positive curves into one multilinear material, or
''' sets enable to False when the positive curve cannot be used. recordtrapezoidalLoad writes one
''' point-load line for each entry in Py.
''' </summary>
Module meshElementDef
    Class meshElement
        Public id As Single
        Public Nodei As Single
        Public Nodej As Single
        Public sectionId As Integer
        ''' <summary>
        ''' P holds forces and y holds displacements, matched by index. recordUniaxialMaterials
        ''' reads y with P's indices, so y must be at least as long as P.
        ''' </summary>
        Public PYresponsep As MOD_HelicalPileResults.PYresponse
        Public PYresponsen As MOD_HelicalPileResults.PYresponse
        Public matId As Integer
        ''' <summary>
        ''' recordUniaxialMaterials sets this to False instead of writing a material.
        ''' </summary>
        Public enable As Boolean = True
        ''' <summary>
        ''' Py, Px and xl are read at the same index, so Px and xl need at least as many entries as
        ''' Py.
        ''' </summary>
        Public Py As List(Of Single) = New List(Of Single)
        Public Px As List(Of Single) = New List(Of Single)
        Public xl As List(Of Single) = New List(Of Single)
        ''' <summary>
        ''' The parameters are untyped and are passed as Object values. The angle is in degrees, and
        ''' angle / 360 * 2 * PI converts it to radians before Cos and Sin are taken.
        ''' </summary>
        Public Sub recordZeroElement(materialIDx, dir, angle)

            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   " & materialIDx & " -dir " _
                                               & dir)
            Else
                ' The local x axis is (cos, sin, 0) in the XY plane, with the second vector fixed
                ' at 1 1 0. At 90 degrees the cosine prints as a tiny nonzero number, not exactly
                ' 0.
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   " & materialIDx & " -dir " _
                                               & dir & " -orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " " & Math.Sin(angle / 360 * 2 * Math.PI) & " 0 1 1 0")

            End If

        End Sub
        ''' <summary>
        ''' Two materials are written, for directions 1 and 2. The rotation here lies in the XZ
        ''' plane, as (cos, 0, sin) with a second vector of 1 0 1.
        ''' </summary>
        Public Sub recordZeroElement3D(materialIDx, materialIDy, angle)

            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   " & materialIDx & "  " & materialIDy & " -dir " & 1 & " " & 2)
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   " & materialIDx & "  " & materialIDy & " -dir " & 1 & " " & 2 & " -orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " 0 " & Math.Sin(angle / 360 * 2 * Math.PI) & " 1 0 1")

            End If

        End Sub
        ''' <summary>
        ''' This uses the fixed material tag 10000001 and does not take a material parameter.
        ''' </summary>
        Public Sub recordZeroSpring(angle)

            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   10000001 -dir 1")
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   10000001 -dir 1  " _
                                               & "-orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " " & Math.Sin(angle / 360 * 2 * Math.PI) & " 0 1 1 0")

            End If

        End Sub
        Public Sub recordZeroSpring3D(angle)

            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   10000001 10000001 -dir 1 2")
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " _
                                               & id & "  " & Nodei & "  " & Nodej _
                                               & " -mat   10000001 10000001 -dir 1 2 " _
                                               & "-orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " 0 " & Math.Sin(angle / 360 * 2 * Math.PI) & " 1 0 1")

            End If

        End Sub
        Public Sub recordUniaxialMaterials()
            ' A positive curve of exactly two points is skipped. Its second displacement is read
            ' next, so the curve needs at least two entries.
            If (PYresponsep.P.Length = 2) Then
                enable = False
                Return
            End If
            If (Double.IsInfinity(PYresponsep.y(1))) Then
                enable = False
                Return
            End If
            Dim strainP As String = " -strain  "
            Dim stressP As String = " -stress  "
            ' The negative curve is walked backwards from its last index down to 1, so index 0 is
            ' left out. For a length of 3, this appends indices 2 and then 1.
            For j = 1 To PYresponsen.P.Length - 1
                strainP = strainP & "  " & PYresponsen.y(PYresponsen.P.Length - j)
                stressP = stressP & "  " & PYresponsen.P(PYresponsen.P.Length - j)
            Next

            ' Every point of the positive curve, from index 0 on, follows the reversed negative
            ' points in both lists.
            For j = 1 To (PYresponsep.P.Length)
                strainP = strainP & "  " & PYresponsep.y(j - 1)
                stressP = stressP & "  " & PYresponsep.P(j - 1)
            Next
            ' matId becomes the material tag.
            PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & matId & strainP & stressP)
        End Sub
        Public Sub recordtrapezoidalLoad()
            If Py.Count > 0 Then
                For i = 0 To Py.Count - 1
                    ' Each line writes Px(i), xl(i) and Py(i) in that order. An empty Py list
                    ' writes nothing.
                    PrintLine(1, "eleLoad -ele " & id & " -type -beamPoint " & Px(i) & " " & xl(i) & " " & Py(i))
                Next
            End If

        End Sub

    End Class


End Module
