' Parses a concrete section record from a delimited text format, and writes and reads the
' user-defined reinforcement layers stored inside it. StringToSlab walks the text with a running
' character index, reading fields in a fixed order and gating later blocks on the file version
' MyVER. It hands that same index to UserRebarsFromString, which calls
' ReinforcementLayerFullFromString once per layer, and to PositionedSteelBeamFromString, which
' ends in StringToSteelBeam. Fields inside a line are separated by DIVS and lines end with vbCrLf,
' so every reader has to consume exactly what the matching writer emitted, or every later field
' shifts.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports System.Math

Partial Module MOD_ConcreteSections


#Region "Generic Concrete Section"

    Partial Public Class ConcreteSection

        #Region "User rebars (1/2)"
        #End Region

        #Region "T section"



        #End Region

        ''' <summary>
        ''' Reads one positioned steel beam starting at nST and leaves nST past it, so StringToSlab
        ''' can keep reading. The x and y offsets share a line separated by DIVS, and IsInternal
        ''' closes that line; the beam's own section data follows and is read by StringToSteelBeam.
        ''' </summary>
        Public Sub PositionedSteelBeamFromString(ByRef e As String,
                                            ByRef DIVS As String,
                                            ByRef nST As Integer,
                                            ByRef BM As PositionedSteelBeam,
                                            ByRef MyVER As Double)
            With BM
                .x = GetTextToCharNew(e, nST, DIVS)
                .y = GetTextToCharNew(e, nST, DIVS)
                .IsInternal = GetTextToCharNew(e, nST, vbCr)
            End With
            ' The index returned by StringToSteelBeam is assigned back to nST so the caller's
            ' position moves past the beam data.
            nST = StringToSteelBeam(e, nST, BM.BM, DIVS, MyVER)
        End Sub

        ''' <summary>
        ''' Fills S from text e starting at nST and returns the index just after the section, so a
        ''' caller can go on to the next record. Fields are taken strictly in file order. Blocks
        ''' added in later format versions are read only when MyVER reaches their threshold and
        ''' otherwise get defaults, so older files still load.
        ''' </summary>
        Public Function StringToSlab(ByRef e As String,
                                     ByVal nST As Integer,
                                     ByRef S As ConcreteSection,
                                     ByRef DIVS As String,
                                     ByRef MyVER As Double) As Integer

            ' los is the last valid index of e and bounds every GetTextToChar search below.
            Dim los As Integer = e.Length - 1
            Dim tmp As String
            Dim nI As Integer
            Dim nF As Integer
            ' Layer counts and the multiple-layer flag are reset and the layers rebuilt with index
            ' 0 before any read, because the fixed fields below write straight into RSbot(0) and
            ' RStop(0), and files older than 8.151 never supply these counts.
            S.nLbot = 0
            S.nLtop = 0
            S.UseMultipleLayers = False
            With S
                ConcElResetReinforcementLayers(S, 0, 0)
                nI = nST
                'reads the name of concrete section
                tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                'assigns the name of section to the corresponding variable
                S.Name = tmp
                ' GetTextToChar returns text without moving nI, so the index is advanced by hand:
                ' the field length plus 2 for the vbCrLf pair, or plus 1 after a DIVS field, which
                ' assumes DIVS is one character. For example, the name "S1" read at index 10
                ' leaves the next field at 14.
                nI = nI + tmp.Length + 2
                'reads the name of steel section
                tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                'assigns the name of section to the corresponding variable
                S.Section = tmp
                nI = nI + tmp.Length + 2
                'area concrete
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns area concrete
                S.A = tmp
                nI = nI + tmp.Length + 1
                'area bottom rebars
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns area bottom rebars
                S.RSbot(0).Ast = tmp
                nI = nI + tmp.Length + 1
                'area top rebars
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns area top rebars
                S.RStop(0).Ast = tmp
                nI = nI + tmp.Length + 1
                'flange width
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns flange width
                S.Bf = tmp
                nI = nI + tmp.Length + 1
                'web thickness
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns web thickness
                S.Tw = tmp
                nI = nI + tmp.Length + 1
                'concrete cover bottom (axial centers)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns concrete cover bottom (axial centers)
                S.RSbot(0).C = tmp
                nI = nI + tmp.Length + 1
                'concrete cover top)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns concrete cover top
                S.RStop(0).C = tmp
                nI = nI + tmp.Length + 1
                'section heigth
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns section heigth
                S.H = tmp
                nI = nI + tmp.Length + 1
                'elastic modulus
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns elastic modulus
                S.E = tmp
                nI = nI + tmp.Length + 1
                'compression strength
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                'assigns compression strength
                S.Fc = tmp
                nI = nI + tmp.Length + 1
                '***Steel yield strength 
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Fy = tmp
                nI = nI + tmp.Length + 1
                'defines a property (Fall = average between Fc and Fy)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Fall = tmp
                nI = nI + tmp.Length + 1
                'defines a property (max compression load. End of helices should not be taken into account
                '                   the area of this zone)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Fmax = tmp
                nI = nI + tmp.Length + 1
                'defines a property (Isec = inertia of section round of x axis = Ecls*Ic + Es*Is)
                tmp = GetTextToChar(e, nI, los, DIVS, True) 'deprecated value
                nI = nI + tmp.Length + 1
                'defines a property (A* = factor to find the effective area of a helical pile)
                tmp = GetTextToChar(e, nI, los, DIVS, True) 'deprecated value
                nI = nI + tmp.Length + 1
                'defines a property (Aeff = area of the section that is not interested by end helix)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                ' This value and the two before it are read only to step past them; no member of S
                ' receives them, but dropping the reads would shift every later field.
                nI = nI + tmp.Length + 1
                'defines a property (I2 = moment of inertia of the section of a micropile round y axis; it depends on number
                '                   of reinforcement and also on the presence of steel profile inside or neer to the section 
                '                   of concrete)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Ixx = tmp
                nI = nI + tmp.Length + 1
                'defines a property (I2 = moment of inertia of the section of a micropile round y axis; it depends on number
                '                   of reinforcement and also on the presence of steel profile inside or neer to the section 
                '                   of concrete)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Iyy = tmp
                nI = nI + tmp.Length + 1
                'defines max moment flexure inside the section x element
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Mmax = tmp
                nI = nI + tmp.Length + 1
                'Color
                S.MyColor = System.Drawing.Color.FromArgb(GetTextToChar(e, nI, los, DIVS, True))
                nF = S.MyColor.ToArgb()
                tmp = nF.ToString 'Replace format is voluntary
                nI = nI + tmp.Length + 1
                'defines no bar b(N. bars bottom) 
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.RSbot(0).N = tmp
                nI = nI + tmp.Length + 1
                'defines no bar s(N. bars top) 
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.RStop(0).N = tmp
                nI = nI + tmp.Length + 1
                'define area bottom bar
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.RSbot(0).R.Ast = tmp
                nI = nI + tmp.Length + 1
                'defines diameter bottom bar
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.RSbot(0).R.D = tmp
                nI = nI + tmp.Length + 1
                'defines type bottom bar
                S.RSbot(0).R.Name = GetTextToChar(e, nI, los, DIVS, True)
                tmp = S.RSbot(0).R.Name.ToString
                nI = nI + tmp.Length + 1
                'define area top bar
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.RStop(0).R.Ast = tmp
                nI = nI + tmp.Length + 1
                'defines diameter top bar
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.RStop(0).R.D = tmp
                nI = nI + tmp.Length + 1
                'defines type top bar
                S.RStop(0).R.Name = GetTextToChar(e, nI, los, DIVS, True)
                tmp = S.RStop(0).R.Name.ToString
                nI = nI + tmp.Length + 1
                'TF (Flange thickness)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Tf = tmp
                nI = nI + tmp.Length + 1
                'TW (Web thickness)
                tmp = GetTextToChar(e, nI, los, DIVS, True)
                S.Tw = tmp
                nI = nI + tmp.Length + 1
                'self weight
                tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                S.W = tmp
                ' Self weight closes the fixed part of the record, so the advance here is 2 for
                ' the line break.
                nI = nI + tmp.Length + 2

                ' The version blocks below follow file order, not numeric order: the 12.09 spacing
                ' block sits before the 8.152 vertical bar block, so the reads have to keep this
                ' sequence to match newer files.
                If MyVER >= 8.08 Then
                    tmp = GetTextToChar(e, nI, los, DIVS, True)
                    S.ConcMatIndex = tmp
                    nI = nI + tmp.Length + 1
                    tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                    S.RebarMatIndex = tmp
                    nI = nI + tmp.Length + 2
                End If
                If MyVER >= 8.122 Then
                    tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                    S.TreatAsSlab = tmp
                    nI = nI + tmp.Length + 2
                Else
                    ' Files before 8.122 carry no such flag, so their sections load as slabs.
                    S.TreatAsSlab = True
                End If
                ' nLtop and nLbot are highest layer indices, not counts: the loops run from 0 to
                ' each value inclusive, so nLtop = 1 means two top layers.
                ' ConcElResetReinforcementLayers is called again with these values before the
                ' loops so every index they touch exists.
                If MyVER >= 8.151 Then
                    tmp = GetTextToChar(e, nI, los, DIVS, True)
                    S.nLtop = tmp
                    nI = nI + tmp.Length + 1
                    tmp = GetTextToChar(e, nI, los, DIVS, True)
                    S.nLbot = tmp
                    nI = nI + tmp.Length + 1
                    tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                    S.UseMultipleLayers = tmp
                    nI = nI + tmp.Length + 2
                    ConcElResetReinforcementLayers(S, S.nLtop, S.nLbot)
                    ' Each layer takes one line: cover, bar name, bar area, bar diameter and bar
                    ' count separated by DIVS, then the layer's total area closing the line.
                    For nF = 0 To S.nLtop
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RStop(nF).C = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RStop(nF).R.Name = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RStop(nF).R.Ast = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RStop(nF).R.D = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RStop(nF).N = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                        S.RStop(nF).Ast = tmp
                        nI = nI + tmp.Length + 2
                        ' Spacing is not stored before 12.09, so it is switched off with Space set
                        ' to 6; the block below overwrites both for newer files.
                        S.RStop(nF).UseSpacing = False
                        S.RStop(nF).Space = 6
                    Next nF
                    For nF = 0 To S.nLbot
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RSbot(nF).C = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RSbot(nF).R.Name = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RSbot(nF).R.Ast = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RSbot(nF).R.D = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, DIVS, True)
                        S.RSbot(nF).N = tmp
                        nI = nI + tmp.Length + 1
                        tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                        S.RSbot(nF).Ast = tmp
                        nI = nI + tmp.Length + 2
                        S.RSbot(nF).UseSpacing = False
                        S.RSbot(nF).Space = 6
                    Next nF
                End If
                ' Spacing pairs come one per layer, top layers first, over the same index ranges
                ' as the layer loops above. No manual advance follows GetTextToCharNew; this code
                ' relies on it moving nI past the delimiter itself.
                If MyVER >= 12.09 Then
                    For nF = 0 To S.nLtop
                        S.RStop(nF).UseSpacing = GetTextToCharNew(e, nI, DIVS)
                        S.RStop(nF).Space = GetTextToCharNew(e, nI, vbCr)
                    Next nF
                    For nF = 0 To S.nLbot
                        S.RSbot(nF).UseSpacing = GetTextToCharNew(e, nI, DIVS)
                        S.RSbot(nF).Space = GetTextToCharNew(e, nI, vbCr)
                    Next nF
                End If


                ' The vertical bar Rv takes one line of area, diameter and name, then the spacings
                ' Sh and Sv take a second line.
                If MyVER >= 8.152 Then
                    tmp = GetTextToChar(e, nI, los, DIVS, True)
                    S.Rv.Ast = tmp
                    nI = nI + tmp.Length + 1
                    tmp = GetTextToChar(e, nI, los, DIVS, True)
                    S.Rv.D = tmp
                    nI = nI + tmp.Length + 1
                    tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                    S.Rv.Name = tmp
                    nI = nI + tmp.Length + 2
                    tmp = GetTextToChar(e, nI, los, DIVS, True)
                    S.Sh = tmp
                    nI = nI + tmp.Length + 1
                    tmp = GetTextToChar(e, nI, los, vbCrLf, True)
                    S.Sv = tmp
                    nI = nI + tmp.Length + 2

                Else
                    ' Older files have no vertical bar data, so it is cleared to a single-space
                    ' name with zero sizes and spacings.
                    S.Rv.Name = " "
                    S.Rv.Ast = 0
                    S.Rv.D = 0
                    S.Sh = 0
                    S.Sv = 0
                End If

                ' T-section data: three flags, the side bar spacing, then the side rebar and two
                ' full layer records, each reader moving nI on its own.
                If MyVER >= 12.01 Then
                    S.Tsection_DefineSideBars = GetTextToCharNew(e, nI, DIVS)
                    S.Tsection_HasInnerFlangeReinf = GetTextToCharNew(e, nI, DIVS)
                    S.Tsection_UseWeb2ndLayer = GetTextToCharNew(e, nI, vbCr)
                    S.Tsection_RBspace = GetTextToCharNew(e, nI, vbCr)
                    RebarFromString(e, S.Tsection_RBside, DIVS, nI)
                    ReinforcementLayerFromString(e, nI, S.Tsection_Web2ndLayer, DIVS)
                    ReinforcementLayerFromString(e, nI, S.Tsection_InnerFlange, DIVS)
                Else
                    S.Tsection_DefineSideBars = False
                    S.Tsection_HasInnerFlangeReinf = False
                    S.Tsection_UseWeb2ndLayer = False
                    ' Older files get a default side rebar from the first entry of Rebars, spaced
                    ' at twelve diameters rounded to Project3D.GeneralInfo.RoundDX decimals; a
                    ' diameter of 16 gives 192. The second web layer defaults to two bars of the
                    ' first top layer's rebar.
                    S.Tsection_RBside = Rebars(0)
                    S.Tsection_RBspace = Math.Round(Rebars(0).D * 12, Project3D.GeneralInfo.RoundDX)
                    S.Tsection_Web2ndLayer.nBars = 2
                    S.Tsection_Web2ndLayer.R = S.RStop(0).R
                End If
                ' User rebars exist from 12.41 on; older sections start with the feature off and
                ' an empty list.
                If MyVER >= 12.41 Then
                    UserRebarsFromString(e, nI, S, MyVER, DIVS)
                Else
                    S.UseUserRebars = False
                    S.UserRebars.Clear()
                End If
                ' Steel beam data is cleared before the version check, so sections from files
                ' before 12.76 end with no beams.
                S.HasSteelBeams = False
                S.SteelSecHasConc = False
                S.SteelBMS.Clear()
                If MyVER >= 12.76 Then
                    S.Dinside = GetTextToCharNew(e, nI, vbCr)
                    S.HasSteelBeams = GetTextToCharNew(e, nI, DIVS)
                    S.SteelSecHasConc = GetTextToCharNew(e, nI, vbCr)
                    ' nBMS is the highest beam index written, so -1 means no beams follow and the
                    ' loop is skipped, while 0 reads one beam.
                    Dim nBMS As Integer = GetTextToCharNew(e, nI, vbCr)
                    If nBMS >= 0 Then
                        Dim BM As PositionedSteelBeam
                        For I = 0 To nBMS
                            PositionedSteelBeamFromString(e, DIVS, nI, BM, MyVER)
                            S.SteelBMS.Add(BM)
                        Next I
                    End If
                End If
            End With

            ' nI now points just past the last field this version carries, where the next record
            ' starts.
            Return nI

        End Function

        ''' <summary>
        ''' Writes one layer in the layout ReinforcementLayerFullFromString reads back: the
        ''' RebarToString text, one line with the circular flag, bar count, placement, RA and the
        ''' X1, X2, Y1, Y2 values, then one line with the two angles. Any change in order here needs
        ''' the same change in the reader.
        ''' </summary>
        Public Function ReinforcementLayerFullToString(ByRef R As ReinforcementLayer, ByRef DIVS As String) As String
            Dim tmp As String = RebarToString(R.R, DIVS)
            tmp = tmp & R.IsCircular & DIVS & R.nBars & DIVS & R.Placement & DIVS & R.RA & DIVS & R.X1 & DIVS & R.X2 & DIVS & R.Y1 & DIVS & R.Y2 & vbCrLf
            tmp = tmp & R.ang1 & DIVS & R.ang2 & vbCrLf
            Return tmp
        End Function

        ''' <summary>
        ''' Reads a layer written by ReinforcementLayerFullToString and moves nST past it; a new
        ''' layer is created when R is Nothing, so callers may pass an empty slot.
        ''' </summary>
        Public Sub ReinforcementLayerFullFromString(ByRef e As String,
                                                  ByRef nST As Integer,
                                                  ByRef R As ReinforcementLayer,
                                                  ByRef DIVS As String)
            If R Is Nothing Then R = New ReinforcementLayer
            RebarFromString(e, R.R, DIVS, nST)
            With R
                .IsCircular = GetTextToCharNew(e, nST, DIVS)
                .nBars = GetTextToCharNew(e, nST, DIVS)
                .Placement = GetTextToCharNew(e, nST, DIVS)
                .RA = GetTextToCharNew(e, nST, DIVS)
                .X1 = GetTextToCharNew(e, nST, DIVS)
                .X2 = GetTextToCharNew(e, nST, DIVS)
                .Y1 = GetTextToCharNew(e, nST, DIVS)
                ' Y2 and ang2 close their lines, so they are read up to vbCr rather than DIVS.
                .Y2 = GetTextToCharNew(e, nST, vbCr)
                .ang1 = GetTextToCharNew(e, nST, DIVS)
                .ang2 = GetTextToCharNew(e, nST, vbCr)
            End With
        End Sub

#Region "User rebars (2/2)"
        ''' <summary>
        ''' Rebar for beam positioned inside the section (ActiveState)
        ''' </summary>
        Public Function UserRebarsToString(ByRef S As ConcreteSection, ByRef MyVER As Double, ByRef DIVS As String) As String
            ' Emits the use flag on one line, then the highest layer index, then each layer in
            ' list order. tmp starts as Nothing, which the & operator treats as an empty string.
            Dim tmp As String
            Dim nB As Integer = -1
            tmp = tmp & S.UseUserRebars & vbCrLf
            ' A missing list is written the same as an empty one, as index -1, so the reader
            ' creates no layers.
            If S.UserRebars IsNot Nothing Then nB = S.UserRebars.Count - 1
            tmp = tmp & nB & vbCrLf
            If nB >= 0 Then
                For I = 0 To nB
                    tmp = tmp & ReinforcementLayerFullToString(S.UserRebars(I), DIVS)
                Next I
            End If
            Return tmp
        End Function

        ''' <summary>
        ''' Rebar for beam positioned inside the section (ActiveState)
        ''' </summary>
        Public Sub UserRebarsFromString(ByRef e As String,
                                        ByRef n As Integer,
                                        ByRef S As ConcreteSection,
                                        ByRef MyVer As Double,
                                        ByRef DIVS As String)
            ' Mirrors UserRebarsToString: flag line, highest index, then the layers. The list is
            ' cleared first so reading into an existing section replaces its layers instead of
            ' appending to them.
            Dim nB As Integer
            S.UseUserRebars = GetTextToCharNew(e, n, vbCr)
            nB = GetTextToCharNew(e, n, vbCr)
            S.UserRebars.Clear()
            If nB >= 0 Then
                For I = 0 To nB
                    ' Each slot is added empty and then filled by
                    ' ReinforcementLayerFullFromString, so the list ends with nB + 1 layers in
                    ' file order.
                    Dim BM As New ReinforcementLayer
                    S.UserRebars.Add(BM)
                    ReinforcementLayerFullFromString(e, n, S.UserRebars(I), DIVS)
                Next I
            End If
        End Sub
#End Region

    End Class

#End Region


End Module
