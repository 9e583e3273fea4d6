' Holds the single shared Project3D_Deep instance, exposes module-level functions that forward
' indexed or whole-collection reads to it, and rebuilds the 3D model from its text form.
' StringToStructures3D walks one string with a shared cursor n. It reads nine sections in a fixed
' order: nodes, variable nodes, wall perimeters, struts, anchors, slabs, wale segments, surfaces
' and perimeters. Each section is a header line, a line with the highest index, then that many
' plus one records, parsed by the D3_ helpers or by each item's own reader. The unit routines
' scale node coordinates by a length factor and can round them.
Imports HelixPile.ModMain
Imports HelixPile.GeoMath
Imports HelixPile.Mod_Basic
Imports HelixPile.Mod_Math
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_Selection
Imports HelixPile.MOD_Perimeters3D
Imports HelixPile.MOD_Struts3D
Imports HelixPile.MOD_Anchors3D
Imports HelixPile.MOD_Slabs3D
Imports HelixPile.MOD_Wales3D
Imports HelixPile.MOD_Surfaces3D
Imports HelixPile.MOD_WallPerimeters
Imports HelixPile.MOD_LoadTest
Imports HelixPile.MOD_ModelProperties
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Concrete
Partial Module MOD_3D_Project
    ''' <summary>
    ''' Created once when the module initializes. Every accessor below reads Project3D at call time,
    ''' so assigning a new instance here redirects all of them.
    ''' </summary>
    Public Project3D As New Project3D_Deep

    Public HoloTempDirectory As String
    Public Show_3D_StructuralSections As Boolean = True
    Public Enable_FEM3D As Boolean
    Public Project3D_StageNumber As Integer = -1
    ''' <summary>
    ''' Each accessor forwards to Project3D. The overloads taking an index return one item, and
    ''' those without an index return the whole collection.
    ''' </summary>
    Public Function GeneralInfo() As ProjectInformation
        Return Project3D.GeneralInfo
    End Function
    Public Function DesignSections(ByRef i As Integer) As DesignSection
        Return Project3D.DesignSections(i)
    End Function
    Public Function DesignSections() As DesignSection()
        Return Project3D.DesignSections
    End Function
    Public Function HelicalAnchors(ByRef i As Integer) As Helical_Anchor
        Return Project3D.HelicalAnchors(i)
    End Function
    Public Function HelicalAnchors() As Helical_Anchor()
        Return Project3D.HelicalAnchors
    End Function
    Public Function NonHelicalSections() As List(Of Object)
        Return Project3D.NonHelicalSections
    End Function
    Public Function NonHelicalSections(ByVal i) As Object
        Return Project3D.NonHelicalSections(i)
    End Function
    Public Function Concrete(ByRef i As Integer) As StructuralMaterial
        Return Project3D.Concrete(i)
    End Function
    Public Function Steel(ByRef i As Integer) As StructuralMaterial
        Return Project3D.Steel(i)
    End Function
    Public Function RebarSteel(ByRef i As Integer) As StructuralMaterial
        Return Project3D.RebarSteel(i)
    End Function
    Public Function LoadTestRecords(ByRef i As Integer) As Mod_LoadTest.LoadTest
        Return Project3D.LoadTestRecords(i)
    End Function
    Public Function LoadTestRecords() As Mod_LoadTest.LoadTest()
        Return Project3D.LoadTestRecords
    End Function
    Public Function LoadTestRecordsLat(ByRef i As Integer) As Mod_LoadTest.LoadTest
        Return Project3D.LoadTestRecordsLat(i)
    End Function
    Public Function LoadTestRecordsLat() As Mod_LoadTest.LoadTest()
        Return Project3D.LoadTestRecordsLat
    End Function
    Public Function Rebars(ByVal i As Integer) As Rebar
        Return Project3D.Rebars(i)
    End Function
    Public Function Rebars() As Rebar()
        Return Project3D.Rebars
    End Function
    ''' <summary>
    ''' Reads the structure sections starting at cursor n and leaves n just past the last perimeter
    ''' record. The line at n is skipped, so n must point at a CRLF-terminated line that comes
    ''' before the node count. Every count line holds the highest index rather than the number of
    ''' records: a count of 3 reads four records, and -1 reads none. Field skips add 1, so DIVS is
    ''' assumed to be one character.
    ''' </summary>
    Sub StringToStructures3D(ByRef e As String, ByRef n As Integer, ByVal DIVS As String, ByVal MyVER As Double,
                           ByRef N3D As List(Of NODE),
                           ByRef N3D_Var As List(Of NODE_VAR),
                           ByRef WP3D As List(Of WallPerimeter),
                           ByRef STR3D As List(Of Strut3DD),
                           ByRef ANCH3D As List(Of Anchor3D),
                           ByRef SLB3D As List(Of Slab3D),
                           ByRef WALE3D As List(Of WaleSegment),
                           ByRef SUR3D As List(Of Surface3D),
                           ByRef PER3D As List(Of Perimeter3D),
                           ByRef P3 As Project3D_Deep)

        ' Reset before any NODE is constructed below, so the rebuilt node list starts from a known
        ' counter value.
        NODE.CounterNextTag = -1
        Dim i As Integer
        Dim k As Integer = e.IndexOf(vbCrLf, n)
        Dim S1 As String = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        Dim NUM_NODES As Integer = CInt(S1)
        n += S1.Length + 2
        ' The node list is replaced with a new object through ByRef, whereas the other sections'
        ' lists are cleared in place. Other holders of the old node list therefore keep its old
        ' content.
        N3D = New List(Of NODE)
        ' For 0 To -1 runs no iterations, so an empty node section needs no guard.
        For i = 0 To NUM_NODES
            N3D.Add(New NODE(True))
            D3_StringToNode(e, n, N3D(i), DIVS)
        Next

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        N3D_Var.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                N3D_Var.Add(New NODE_VAR(True))
                D3_StringToNodeVar(e, n, N3D_Var(i), DIVS)
            Next
        End If
        ' Files at or below version 8.071 get the first four variable nodes moved to the corners
        ' (-400,-400), (-400,400), (400,400), (400,-400). The Try swallows the out-of-range error
        ' when fewer than four nodes were read, and assignments made before the failing index are
        ' kept.
        If MyVER <= 8.071 Then
            Try
                N3D_Var(0).X = -400 : N3D_Var(0).Y = -400
                N3D_Var(1).X = -400 : N3D_Var(1).Y = +400
                N3D_Var(2).X = +400 : N3D_Var(2).Y = +400
                N3D_Var(3).X = +400 : N3D_Var(3).Y = -400
            Catch ex As Exception

            End Try
        End If
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        WP3D.Clear()
        ' Reset to 0 so an empty section leaves the counter at zero. After reading, it becomes the
        ' record count: a count line of 2 gives three wall perimeters and a counter of 3.
        P3.CounterNextWallPerimeter = 0
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                WP3D.Add(New WallPerimeter(False, Nothing))
                WP3D(i).StringToWallPerimeter(e, n, DIVS, MyVER, P3)
            Next
            P3.CounterNextWallPerimeter = NUM_NODES + 1
        End If

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        STR3D.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                STR3D.Add(New Strut3DD)
                STR3D(i).FromString(e, n, DIVS, MyVER)
            Next
        End If

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        ANCH3D.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                ANCH3D.Add(New Anchor3D(False, P3))
                ANCH3D(i).FromString(e, n, DIVS, MyVER)
            Next
        End If

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        SLB3D.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                SLB3D.Add(New Slab3D(False, P3))
                SLB3D(i).StringToSlab3D(e, n, DIVS, MyVER)
            Next
        End If
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        WALE3D.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                WALE3D.Add(New WaleSegment(False, Nothing))
                WALE3D(i).FromString(e, n, DIVS, MyVER, P3)
            Next
        End If

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        SUR3D.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                ' Unlike the other sections, each surface is parsed before it is added, so the
                ' list holds only surfaces whose reader returned.
                Dim s3 As New Surface3D
                s3.StringToSurface3D(e, n, DIVS, MyVER)
                SUR3D.Add(s3)
            Next
        End If

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        n += S1.Length + 2
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        NUM_NODES = CInt(S1)
        n += S1.Length + 2
        PER3D.Clear()
        If NUM_NODES >= 0 Then
            For i = 0 To NUM_NODES
                PER3D.Add(New Perimeter3D(True))
                D3_StringToPerimeter3D(e, n, PER3D(i), DIVS, MyVER)
            Next
        Else
            Try
                PER3D.Clear()
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Reads one node record laid out as Name, X, Y, Z and Index separated by DIVS, then IsSurface
    ''' ending in CRLF, and moves n to the start of the next line. CDbl, CInt and CBool follow the
    ''' current culture, so numbers written with a different decimal separator may fail or misread.
    ''' </summary>
    Public Sub D3_StringToNode(ByRef e As String, ByRef n As Integer, ByRef P As NODE, ByRef DIVS As String)
        Dim k As Integer
        k = e.IndexOf(DIVS, n)
        Dim S1 As String = e.Substring(n, k - n)
        P.Name = S1
        n += S1.Length + 1
        k = e.IndexOf(DIVS, n)
        S1 = e.Substring(n, k - n)
        P.X = CDbl(S1)
        n += S1.Length + 1
        k = e.IndexOf(DIVS, n)
        S1 = e.Substring(n, k - n)
        P.Y = CDbl(S1)
        n += S1.Length + 1
        k = e.IndexOf(DIVS, n)
        S1 = e.Substring(n, k - n)
        P.Z = CDbl(S1)
        n += S1.Length + 1
        k = e.IndexOf(DIVS, n)
        S1 = e.Substring(n, k - n)
        P.Index = CInt(S1)
        n += S1.Length + 1
        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        P.IsSurface = CBool(S1)
        n += S1.Length + 2
    End Sub
    ''' <summary>
    ''' Reads a variable node: Name, X and Y separated by DIVS on one line, then a line holding the
    ''' highest Z index, then one Z value per line. For example, a count of 1 fills Z(0) and Z(1)
    ''' from the next two lines. A negative count reads no lines and leaves Z as one zero entry.
    ''' </summary>
    Public Sub D3_StringToNodeVar(ByRef e As String, ByRef n As Integer, ByRef P As NODE_VAR, ByRef DIVS As String)
        Dim k As Integer = e.IndexOf(DIVS, n)
        Dim S1 As String = e.Substring(n, k - n)
        P.Name = S1
        n += S1.Length + 1
        k = e.IndexOf(DIVS, n)
        S1 = e.Substring(n, k - n)
        P.X = CDbl(S1)
        n += S1.Length + 1
        k = e.IndexOf(DIVS, n)
        S1 = e.Substring(n, k - n)
        P.Y = CDbl(S1)
        n += S1.Length + 1

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        Dim i As Integer, NUMNODES As Integer = CInt(S1)
        n += S1.Length + 2
        If NUMNODES >= 0 Then
            ReDim P.Z(NUMNODES)
            For i = 0 To NUMNODES
                k = e.IndexOf(vbCrLf, n)
                S1 = e.Substring(n, k - n)
                P.Z(i) = CDbl(S1)
                n += S1.Length + 2
            Next
        Else
            ReDim P.Z(0)
        End If

    End Sub
    ''' <summary>
    ''' Reads a perimeter: the name line, an IsOpen line only for versions 8.066 and later, and a
    ''' line with the highest point index. One line per point follows, holding N1 and OFF separated
    ''' by DIVS and IsVAR ending in CRLF. Older files lack the IsOpen line, so the flag keeps
    ''' whatever value the Perimeter3D already held.
    ''' </summary>
    Public Sub D3_StringToPerimeter3D(ByRef e As String, ByRef n As Integer, ByRef P As Perimeter3D, ByRef DIVS As String, ByVal MyVER As Double)
        Dim k As Integer = e.IndexOf(vbCrLf, n)
        Dim S1 As String = e.Substring(n, k - n)
        P.Name = S1
        n += S1.Length + 2
        If MyVER >= 8.066 Then
            k = e.IndexOf(vbCrLf, n)
            S1 = e.Substring(n, k - n)
            P.IsOpen = CBool(S1)
            n += S1.Length + 2
        End If

        k = e.IndexOf(vbCrLf, n)
        S1 = e.Substring(n, k - n)
        Dim i, NumPts As Integer
        NumPts = CInt(S1)
        n += S1.Length + 2
        ' RedimPreservePointList is called before the loop because the points are written by index
        ' into PTS, not added.
        P.PTS.Clear()
        If NumPts >= 0 Then
            P.RedimPreservePointList(NumPts)
            For i = 0 To NumPts
                k = e.IndexOf(DIVS, n)
                S1 = e.Substring(n, k - n)
                P.PTS(i).N1 = CInt(S1)
                n += S1.Length + 1

                k = e.IndexOf(DIVS, n)
                S1 = e.Substring(n, k - n)
                P.PTS(i).OFF = CDbl(S1)
                n += S1.Length + 1

                k = e.IndexOf(vbCrLf, n)
                S1 = e.Substring(n, k - n)
                P.PTS(i).IsVAR = CBool(S1)
                n += S1.Length + 2
            Next

        End If


    End Sub
    ''' <summary>
    ''' Applies Node_ModifyUnits to each node, and a Nothing list is skipped.
    ''' </summary>
    Public Sub NodeList_ModifyUnits(ByRef N As List(Of NODE),
                                    ByRef U As UnitConversion, ByRef DoRound As Boolean)
        If N IsNot Nothing Then
            For Each nd In N
                Node_ModifyUnits(nd, U, DoRound)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Scales X, Y and Z by the length factor U.L and, when DoRound is set, rounds each to U.rL
    ''' decimals. Scaling comes first, so rounding applies to converted values: with U.L = 0.3048
    ''' and rL = 2, X = 10 becomes 3.048 and then 3.05. Math.Round rounds halves to even by default.
    ''' </summary>
    Public Sub Node_ModifyUnits(ByRef N As NODE,
                                ByRef U As UnitConversion, ByRef DoRound As Boolean)


        N.X *= U.L
        N.Y *= U.L
        N.Z *= U.L
        If DoRound Then
            N.X = Math.Round(N.X, U.rL)
            N.Y = Math.Round(N.Y, U.rL)
            N.Z = Math.Round(N.Z, U.rL)
        End If
    End Sub
    ''' <summary>
    ''' Applies the same conversion to a variable node, covering every entry of the Z array. A
    ''' Nothing Z array is skipped in both the scaling and the rounding pass.
    ''' </summary>
    Public Sub NodeVAR_ModifyUnits(ByRef N As NODE_VAR,
                                   ByRef U As UnitConversion,
                                   ByRef DoRound As Boolean)
        Dim i As Integer

        N.X *= U.L


        N.Y *= U.L

        If N.Z IsNot Nothing Then
            For i = 0 To N.Z.GetUpperBound(0)
                N.Z(i) *= U.L
            Next
        End If

        If DoRound Then
            N.X = Math.Round(N.X, U.rL)
            N.Y = Math.Round(N.Y, U.rL)
            If N.Z IsNot Nothing Then
                For i = 0 To N.Z.GetUpperBound(0)

                    N.Z(i) = Math.Round(N.Z(i), U.rL)
                Next
            End If
        End If
    End Sub
End Module
