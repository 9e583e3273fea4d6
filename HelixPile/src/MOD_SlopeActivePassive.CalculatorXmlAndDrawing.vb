' Runs the passive critical-surface search for each entry of MyCFS, finds a limiting vertical
' stress for 3D passive analysis, and stores, copies, converts, draws and hit-tests the
' calculator's settings and surfaces. Settings go out in two formats: a delimited text line, where
' ToString and FromString must keep the same field order and the same file-version gates, and XML,
' where fields are matched by element name. The text and XML formats hold different sets of
' fields. Drawing and hit-testing work only on the MyCFS array built by the analysis, and
' hit-testing changes the IsSelected flags that DrawDetectedPaths later reads.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports ZedGraph
Partial Module MOD_SlopeActivePassive



    Partial Public Class ActivePassivePressureCalculator
        ''' <summary>
        ''' Every MyCFS element gets a new SlidingSurface and this calculator's 3D and search
        ''' settings before its own passive analysis runs, so results from an earlier run are
        ''' replaced. MyCFS must already be sized, because GetUpperBound on Nothing throws.
        ''' </summary>
        Private Sub AnalyzeCriticalSurfacesPassive(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew,
                                                   ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
            Dim i As Integer
            For i = 0 To MyCFS.GetUpperBound(0)
                MyCFS(i).MySurface = New SlidingSurface
                MyCFS(i).Is3D = Me.Is3D
                MyCFS(i).RC_Side = Me.RC_Side
                MyCFS(i).SVE3Dmax = Me.SVEmaxLIM3D
                MyCFS(i).UseSVE3DLimit = Me.UseLimitSVE3D
                MyCFS(i).Width3D = Me.Width3D
                ' A Width3D of zero is passed to each surface as 10000 instead, so the surface
                ' always gets a nonzero width.
                If MyCFS(i).Width3D = 0 Then MyCFS(i).Width3D = 10000
                MyCFS(i).IncludeNailsInRes = Me.IncludeNailsInRes
                MyCFS(i).MyRS_Side = RS_Side
                MyCFS(i).SearchAlgorithm = Me.SearchAlgorithm
                MyCFS(i).AnalyzePassiveSurfaceAutoIterationWithAlgorithmSelection(MyN, DS, MyB, MySoils, MyCFS(i).MySurface, TXT_Up,
                                                                            MyFRM, OptAllowTensionCrack, OptRefreshForm, RS_Side, OptUseEQK, False, Nothing, False, P3, Windex)
            Next
        End Sub
        ''' <summary>
        ''' Returns the vertical stress at an elevation mHWALL below EL1, read from column MyN of
        ''' the left or right stress table. For example, with UseHwall3D False, Width3D 4 and EL1
        ''' 10, the stress is read at elevation 6.
        ''' </summary>
        Public Function MaxLimitingSVE3D_Passive(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer) As Double
            Dim mHWALL As Double
            Dim iL As Integer
            Dim EL1 As Double
            ' EL1 is the lower of two heights: the last point of the left surface and the first
            ' point of the right surface.
            EL1 = System.Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            Dim Hdiff As Double
            Hdiff = EL1 - ST.WallBottomActive

            If UseHwall3D = True Then
                ' The limiting height is Hdiff times Limit3DHP, capped at Width3D. For example,
                ' Hdiff 6 and Limit3DHP 1.5 give 9, which a Width3D of 8 caps to 8. A Width3D of
                ' zero does not limit the width.
                mHWALL = Hdiff * Limit3DHP
                If Width3D > 0 Then mHWALL = System.Math.Min(mHWALL, Width3D)
            Else
                ' Without UseHwall3D, Width3D alone sets the depth, so a Width3D of zero reads the
                ' stress at EL1 itself.
                mHWALL = Width3D
            End If
            Dim mEL1 As Double
            mEL1 = EL1 - mHWALL
            iL = Find_iAtEL(MyW, mEL1)
            ' Clamping keeps the index inside the EL array, so an elevation outside the results
            ' range reads the nearest end row.
            iL = System.Math.Min(iL, MyW.RES.EL.GetUpperBound(0))
            iL = System.Math.Max(iL, 0)

            ' A DR_Side of zero or below reads the left-side stresses SvL, and a positive value
            ' reads SvR.
            If ST.DR_Side <= 0 Then
                MaxLimitingSVE3D_Passive = MyW.SvL(iL, MyN)
            Else
                MaxLimitingSVE3D_Passive = MyW.SvR(iL, MyN)
            End If
        End Function


        ''' <summary>
        ''' Writes one line of fields separated by DIVS. From version 12.26, six 3D fields are
        ''' inserted before mMax, and from 12.5 a second line holds IncludeNailsInRes. SVEmaxLIM3D
        ''' and the search and smoothing settings are not written in this format.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ToString = nDIV & DIVS & DZ & DIVS & nP & DIVS & DXtol & DIVS & DXstart & DIVS & mMin & DIVS
            If MyVER >= 12.26 Then
                ToString = ToString & Is3D & DIVS & Width3D & DIVS & RC_Side & DIVS & UseLimitSVE3D & DIVS & UseHwall3D & DIVS & Limit3DHP & DIVS
            End If
            ToString = ToString & mMax & vbCrLf
            If MyVER >= 12.5 Then ToString = ToString & IncludeNailsInRes & vbCrLf
        End Function
        ''' <summary>
        ''' Reads the fields in the same order ToString writes them, and n advances through e as
        ''' each field is taken. Files older than 12.26 get their 3D settings from Reset3D, and
        ''' files older than 12.5 set IncludeNailsInRes to False.
        ''' </summary>
        Public Function FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation)
            nDIV = GetTextToCharNew(e, n, DIVS)
            DZ = GetTextToCharNew(e, n, DIVS)
            nP = GetTextToCharNew(e, n, DIVS)
            DXtol = GetTextToCharNew(e, n, DIVS)
            DXstart = GetTextToCharNew(e, n, DIVS)
            mMin = GetTextToCharNew(e, n, DIVS)
            If MyVER >= 12.26 Then
                Is3D = GetTextToCharNew(e, n, DIVS)
                Width3D = GetTextToCharNew(e, n, DIVS)
                RC_Side = GetTextToCharNew(e, n, DIVS)
                UseLimitSVE3D = GetTextToCharNew(e, n, DIVS)
                UseHwall3D = GetTextToCharNew(e, n, DIVS)
                Limit3DHP = GetTextToCharNew(e, n, DIVS)
            Else
                Reset3D(MyI)
            End If

            ' mMax is the last field on its line, so it is read up to the line break and not up to
            ' DIVS.
            mMax = GetTextToCharNew(e, n, vbCrLf)
            If MyVER >= 12.5 Then
                IncludeNailsInRes = GetTextToCharNew(e, n, vbCrLf)
            Else
                IncludeNailsInRes = False
            End If
        End Function
        ''' <summary>
        ''' The block has a header line, then the upper bound of AP, where -1 means none, then each
        ''' calculator's text, then a matching footer.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double, ByRef AP() As ActivePassivePressureCalculator, ByRef DESCRIB As String) As String
            Dim imax As Integer = -1
            Dim j As Integer
            ToString = "*START " & DESCRIB & " THRUST" & vbCrLf
            If AP IsNot Nothing Then imax = AP.GetUpperBound(0)
            ToString = ToString & imax & vbCrLf
            If imax >= 0 Then
                For j = 0 To imax
                    ToString = ToString & AP(j).ToString(DIVS, MyVER)
                Next
            End If
            ToString = ToString & "*END " & DESCRIB & " THRUST" & vbCrLf
        End Function

        ''' <summary>
        ''' AP is cleared first, so a stored count of -1 leaves it Nothing. Each entry is built with
        ''' MyI and then filled by the single-calculator FromString.
        ''' </summary>
        Public Function FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double,
                                   ByRef AP() As ActivePassivePressureCalculator, ByRef DESCRIB As String, ByRef MyI As ProjectInformation) As String
            AP = Nothing
            Dim j, imax As Integer
            Dim MyS As String
            ' This line is the block header. It is read only to move past it.
            MyS = GetTextToCharNew(e, n, vbCrLf)
            imax = GetTextToCharNew(e, n, vbCrLf)
            If imax >= 0 Then
                ReDim AP(imax)
                For j = 0 To imax
                    AP(j) = New ActivePassivePressureCalculator(MyI)
                    AP(j).FromString(e, n, DIVS, MyVER, MyI)
                Next
            End If
            ' Consumes the footer line so that n points past the block.
            MyS = GetTextToCharNew(e, n, vbCrLf)
        End Function
        ''' <summary>
        ''' Writes SVEmaxLIM3D, InitialIncrementType, StepIncrement, SearchAlgorithm and
        ''' SmoothingMethod, which the text format leaves out. It does not write nP.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("nDIV", nDIV)
            w.WriteElementString("DZ", DZ)
            w.WriteElementString("DXtol", DXtol)
            w.WriteElementString("DXstart", DXstart)
            w.WriteElementString("mMin", mMin)
            w.WriteElementString("mMax", mMax)
            w.WriteElementString("Is3D", Is3D)
            w.WriteElementString("Width3D", Width3D)
            w.WriteElementString("RC_Side", RC_Side)
            w.WriteElementString("UseLimitSVE3D", UseLimitSVE3D)
            w.WriteElementString("UseHwall3D", UseHwall3D)
            w.WriteElementString("Limit3DHP", Limit3DHP)
            w.WriteElementString("SVEmaxLIM3D", SVEmaxLIM3D)
            w.WriteElementString("IncludeNailsInRes", IncludeNailsInRes)
            w.WriteElementString("InitialIncrementType", InitialIncrementType)
            w.WriteElementString("StepIncrement", StepIncrement)
            w.WriteElementString("SearchAlgorithm", SearchAlgorithm)
            w.WriteElementString("SmoothingMethod", SmoothingMethod)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements are matched by LocalName in any order. Unknown names are ignored, and a missing
        ''' element leaves its field unchanged. With Option Strict Off, InnerText is converted
        ''' implicitly on each assignment. nP is not read here.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each n As System.Xml.XmlNode In wn
                Select Case n.LocalName
                    Case Is = "nDIV" : nDIV = n.InnerText
                    Case Is = "DZ" : DZ = n.InnerText
                    Case Is = "DXtol" : DXtol = n.InnerText
                    Case Is = "DXstart" : DXstart = n.InnerText
                    Case Is = "mMin" : mMin = n.InnerText
                    Case Is = "mMax" : mMax = n.InnerText

                    Case Is = "Is3D" : Is3D = n.InnerText
                    Case Is = "Width3D" : Width3D = n.InnerText
                    Case Is = "RC_Side" : RC_Side = n.InnerText
                    Case Is = "UseLimitSVE3D" : UseLimitSVE3D = n.InnerText
                    Case Is = "UseHwall3D" : UseHwall3D = n.InnerText
                    Case Is = "Limit3DHP" : Limit3DHP = n.InnerText
                    Case Is = "SVEmaxLIM3D" : SVEmaxLIM3D = n.InnerText
                    Case Is = "IncludeNailsInRes" : IncludeNailsInRes = n.InnerText
                    Case Is = "InitialIncrementType" : InitialIncrementType = n.InnerText
                    Case Is = "StepIncrement" : StepIncrement = n.InnerText
                    Case Is = "SearchAlgorithm" : SearchAlgorithm = n.InnerText
                    Case Is = "SmoothingMethod" : SmoothingMethod = n.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Because AP2 is ByRef, a caller passing Nothing receives the new instance. Only settings
        ''' are copied, not MyCFS, IsCalculated or any results.
        ''' </summary>
        Public Sub CopyTo(ByRef AP2 As ActivePassivePressureCalculator)
            If AP2 Is Nothing Then AP2 = New ActivePassivePressureCalculator
            AP2.nDIV = nDIV
            AP2.DZ = DZ
            AP2.nP = nP
            AP2.DXtol = DXtol
            AP2.DXstart = DXstart
            AP2.mMin = mMin
            AP2.mMax = mMax
            AP2.Is3D = Is3D
            AP2.Width3D = Width3D
            AP2.RC_Side = RC_Side
            AP2.UseLimitSVE3D = UseLimitSVE3D
            AP2.UseHwall3D = UseHwall3D
            AP2.Limit3DHP = Limit3DHP
            AP2.SVEmaxLIM3D = SVEmaxLIM3D
            AP2.IncludeNailsInRes = IncludeNailsInRes
            AP2.InitialIncrementType = InitialIncrementType
            AP2.StepIncrement = StepIncrement
            AP2.SearchAlgorithm = SearchAlgorithm
            AP2.SmoothingMethod = SmoothingMethod
        End Sub

        ''' <summary>
        ''' Only DZ, DXtol, DXstart and Width3D are scaled by the length factor U.L. With rounding,
        ''' DXtol keeps 4 decimals and the others keep 3; for example, a DZ of 0.5 times 3.28084
        ''' gives 1.64042, which rounds to 1.64.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            DZ *= U.L
            DXtol *= U.L
            DXstart *= U.L
            Width3D *= U.L
            If DoRound = True Then
                DZ = Math.Round(DZ, 3)
                DXtol = Math.Round(DXtol, 4)
                DXstart = Math.Round(DXstart, 3)
                Width3D = Math.Round(Width3D, 3)
            End If
        End Sub
        ''' <summary>
        ''' Nothing is drawn until MyCFS exists.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim i As Integer
            If MyCFS IsNot Nothing Then
                For i = 0 To MyCFS.GetUpperBound(0)

                    MyCFS(i).Draw(g, MyG, Xo, Yo)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Works only after a calculation. It saves each surface's IsSelected flag, clears them
        ''' all, and stops at the first surface whose detector reports a hit at MyX, MyY, returning
        ''' True with that index and a description. It returns False when there is no hit or when an
        ''' exception occurs, since exceptions are caught and ignored.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyS As String, ByRef MyDetIndx As Integer, ByRef ADD_des As String,
                               ByRef ChangeHasOccured As Boolean, ByRef MyI As ProjectInformation) As Boolean
            If IsCalculated = True Then
                Try
                    Dim Mb() As Boolean
                    ReDim Mb(MyCFS.GetUpperBound(0))
                    Dim j As Integer
                    For j = 0 To MyCFS.GetUpperBound(0)
                        Mb(j) = MyCFS(j).MyDetect.IsSelected
                        MyCFS(j).MyDetect.IsSelected = False
                    Next
                    For j = 0 To MyCFS.GetUpperBound(0)
                        If MyCFS(j).MyDetect.IsDetected(MyX, MyY) = True Then
                            MyDetIndx = j
                            MyS = j & ": " & ADD_des & " " & MyCFS(j).ReturnQuickDescription(MyI)
                            IsDetected = True
                            Exit For

                        End If
                    Next
                    For j = 0 To MyCFS.GetUpperBound(0)
                        ' ChangeHasOccured is set to True at the first flag that differs from its
                        ' saved value, and the loop stops there. It is never set back to False in
                        ' this method.
                        If Mb(j) <> MyCFS(j).MyDetect.IsSelected Then ChangeHasOccured = True : GoTo AfterThing
                    Next
AfterThing:

                Catch ex As Exception

                End Try
            End If

        End Function
        ''' <summary>
        ''' Only the first selected surface is drawn. Any runtime error jumps to Halt and ends the
        ''' sub silently.
        ''' </summary>
        Public Sub DrawDetectedPaths(ByRef g As Graphics, ByRef MyColor As Color)
            Dim j As Integer
            On Error GoTo Halt
            If IsCalculated = True Then

                For j = 0 To MyCFS.GetUpperBound(0)
                    If MyCFS(j).MyDetect.IsSelected = True Then
                        MyCFS(j).MyDetect.Draw(g, MyColor)
                        Exit For

                    End If
                Next

            End If
Halt:

        End Sub

    End Class

End Module
