''' <summary>
''' Looks up an allowable tension factor for steel by type and yield strength.
''' Steel_AllowableTensionProfile holds a list of SteelAllowableTprof bands, each with a half-open
''' strength range, the types it covers, the unit system of its limits and a factor. SetCNprofile
''' must be called first to fill the list and set DefaultAlpha. ReturnAlpha asks every band through
''' IsApplicable and keeps the smallest matching factor, falling back to DefaultAlpha when none
''' match. ReturnAlphaTieback first maps a tieback's type, then calls ReturnAlpha.
''' </summary>
Module MOD_SteelAllowableTensionFactors
    Class SteelAllowableTprof
        Public TYPES As List(Of Integer)
        Public Const TYPE_STRAND As Integer = 0
        Public Const TYPE_BAR As Integer = 1
        Public Const TYPE_USER As Integer = 2
        Public Const TYPE_STEELBEAM As Integer = 3
        Public Fy1 As Double,
               Fy2 As Double,
               UnitSystem As Integer
        Public Allfactor As Double
        Public Sub New()
            TYPES = New List(Of Integer)
        End Sub
        ''' <summary>
        ''' Returns False when a non-empty TYPES list lacks TYPE; an empty list lets the band apply
        ''' to every type.
        ''' </summary>
        Public Function IsApplicable(ByRef Fy As Double, ByRef TYPE As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As Boolean
            If TYPES.Count > 0 AndAlso Not TYPES.Contains(TYPE) Then Return Nothing
            ' Working on a copy keeps the caller's ByRef Fy unchanged by the conversion below.
            Dim MyFc = Fy
            If MyI.UnitSystem <> Me.UnitSystem Then
                ' Rescales Fy from the project's unit system to the band's by the ratio of the two
                ' UnitConvert fc entries, indexed by UnitSystem minus one.
                MyFc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(Me.UnitSystem - 1).fc
            End If
            ' The range is half-open, so for type 0 a value of exactly 1470 falls in the 1470–2000
            ' band (0.71), not the 1100–1470 band.
            If Me.Fy1 <= MyFc And MyFc < Me.Fy2 Then Return True
            Return False
        End Function
    End Class
    Class Steel_AllowableTensionProfile
        Public Name As String,
               MyProfiles As List(Of SteelAllowableTprof),
               DefaultAlpha As Double
        Public Sub New()
            MyProfiles = New List(Of SteelAllowableTprof)
        End Sub
        Public Sub SetCNprofile()
            Name = "CN (Chinese code)" : DefaultAlpha = 0.6
            Dim NewItem As SteelAllowableTprof
            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(0)
            ' The strand bands run 800 to 2000 with no gaps or overlaps, so strand values below
            ' 800 or from 2000 up get DefaultAlpha.
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 1470 : NewItem.Fy2 = 2000 : NewItem.Allfactor = 0.71
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(0)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 800 : NewItem.Fy2 = 970 : NewItem.Allfactor = 0.64
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(0)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 970 : NewItem.Fy2 = 1100 : NewItem.Allfactor = 0.67
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(0)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 1100 : NewItem.Fy2 = 1470 : NewItem.Allfactor = 0.64
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            ' Bars and user-defined steel share these four bands, which run 0 to 1530.
            NewItem.TYPES.Add(1) : NewItem.TYPES.Add(2)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 0 : NewItem.Fy2 = 980 : NewItem.Allfactor = 0.64
            Me.MyProfiles.Add(NewItem)


            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(1) : NewItem.TYPES.Add(2)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 980 : NewItem.Fy2 = 1080 : NewItem.Allfactor = 0.66
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(1) : NewItem.TYPES.Add(2)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 1080 : NewItem.Fy2 = 1230 : NewItem.Allfactor = 0.71
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            NewItem.TYPES.Add(1) : NewItem.TYPES.Add(2)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 1230 : NewItem.Fy2 = 1530 : NewItem.Allfactor = 0.73
            Me.MyProfiles.Add(NewItem)

            NewItem = New SteelAllowableTprof
            ' One band covers types 3 and 4 from 0 up to 2230.
            NewItem.TYPES.Add(3) : NewItem.TYPES.Add(4)
            NewItem.UnitSystem = 2 : NewItem.Fy1 = 0 : NewItem.Fy2 = 2230 : NewItem.Allfactor = 0.6
            Me.MyProfiles.Add(NewItem)
        End Sub
        Public Function ReturnAlpha(ByRef TYPE As Integer, ByRef Fy As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' 1000 is a sentinel above every factor; Math.Min keeps the lowest factor if bands
            ' ever overlap.
            Dim Alpha As Double = 1000
            For i As Integer = 0 To Me.MyProfiles.Count - 1
                If Me.MyProfiles(i).IsApplicable(Fy, TYPE, MyI) Then
                    Alpha = Math.Min(Alpha, Me.MyProfiles(i).Allfactor)
                End If
            Next
            ' With no match, for example type 1 at 1600, the result is DefaultAlpha, 0.6 after
            ' SetCNprofile.
            If Alpha = 1000 Then Alpha = DefaultAlpha
            Return Alpha
        End Function
        Public Function ReturnAlphaTieback(ByRef TB As MOD_Tiebacks.Tieback, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim TYPE As Integer = TB.Type
            ' A type 0 tieback with a positive Dinternal is looked up with the type 1 bands.
            If TB.Type = 0 And TB.Dinternal > 0 Then TYPE = 1
            Return ReturnAlpha(TYPE, TB.Fy, MyI)
        End Function
    End Class


End Module
