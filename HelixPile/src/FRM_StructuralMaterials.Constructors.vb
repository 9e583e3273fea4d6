' Constructors for the structural materials dialog. The second constructor copies the project's
' concrete, steel, rebar, user, timber and GFRP materials into working collections, each with a
' parallel index list. It then fills the lists, grids and unit labels, selects the requested tab
' and material, and shows the form modally from inside the constructor. Only when GetVals is true
' after the dialog closes are the values read back and the design sections reset; the form is then
' disposed. The first constructor only records the form's controls into an XML document.
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class FRM_StructuralMaterials
    Inherits System.Windows.Forms.Form

    Property GridsAreUpdatingB As Boolean = False

    ''' <summary>
    ''' True is list mode; false (table view) hides the New and Delete buttons before the dialog is
    ''' shown.
    ''' </summary>
    Private List_ModeB As Boolean = True

    Private Mgfrp As New System.Collections.Generic.List(Of GFRP_Material)

    ''' <summary>
    ''' Holds 0 to Mgfrp.Count - 1, one entry per GFRP material, like MCindex and the other index
    ''' arrays.
    ''' </summary>
    Private MGFRPindex As New System.Collections.Generic.List(Of Integer)

    ''' <summary>
    ''' Builds the form only to write its controls under node in xDoc; no materials are loaded and
    ''' the form is not shown.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()

        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub



    ''' <summary>
    ''' nMat is the material to select on tab nPage1; UseTableViewB is stored inverted in
    ''' List_ModeB.
    ''' </summary>
    Sub New(ByVal nMat As Integer, ByVal nPage1 As Integer, ByVal UseTableViewB As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()

        If UseTableViewB = True Then
            List_ModeB = False
        Else
            List_ModeB = True
        End If


        ' Steel names come from materlib.CSV under ParentDirectory\stlw; any failure is swallowed,
        ' leaving CBX_SteelMat empty while construction continues.
        Try
            SteelWorldDir = ParentDirectory & "stlw\"
            tempDataFile = SteelWorldDir + "materlib.CSV"
            Material_ReadNamesfromSteelWDatabase(MSnames, tempDataFile)
            Dim nNames = MSnames.GetUpperBound(0)
            For i = 0 To nNames
                CBX_SteelMat.Items.Add(MSnames(i).ToString)
            Next
        Catch ex As Exception

        End Try

        'Concrete
        Dim dimsnum = Project3D.Concrete.GetUpperBound(0)
        ' Sized from the source's upper bound, so an upper bound of 2 gives three elements, 0 to
        ' 2. Concrete, steel and rebar are not wrapped in Try, so a failure here ends
        ' construction.
        ReDim Mconc(dimsnum)
        ReDim MCindex(dimsnum)

        For i = 0 To dimsnum
            ' The dialog edits these working arrays; GetMatVals is called only when GetVals is
            ' true.
            Copy_Material(Project3D.Concrete(i), Mconc(i))
            MCindex(i) = i
        Next

        'Steel
        dimsnum = Project3D.Steel.GetUpperBound(0)
        ReDim Msteel(dimsnum)
        ReDim MSindex(dimsnum)

        For i = 0 To dimsnum
            Copy_Material(Project3D.Steel(i), Msteel(i))
            MSindex(i) = i
        Next

        'Rebar

        dimsnum = Project3D.RebarSteel.GetUpperBound(0)
        ReDim Mrebar(dimsnum)
        ReDim MRindex(dimsnum)

        For i = 0 To dimsnum
            Copy_Material(Project3D.RebarSteel(i), Mrebar(i))
            MRindex(i) = i
        Next

        'user defined
        Try
            ' User and timber copies sit in Try, so an error there is swallowed and the rest of
            ' the form still loads.
            dimsnum = Project3D.UserMat.GetUpperBound(0)
            ReDim Muser(dimsnum)
            ReDim MUindex(dimsnum)

            For i = 0 To dimsnum
                Copy_Material(Project3D.UserMat(i), Muser(i))
                MUindex(i) = i
            Next
        Catch ex As Exception

        End Try

        'timber
        Try
            dimsnum = Project3D.Timber.GetUpperBound(0)
            ReDim Mwood(dimsnum)
            ReDim MWindex(dimsnum)

            For i = 0 To dimsnum
                Copy_Material(Project3D.Timber(i), Mwood(i))
                MWindex(i) = i
            Next
        Catch ex As Exception

        End Try

        'GFRP

        Me.COL_DIAM_GFRP.HeaderText = Me.COL_DIAM_GFRP.HeaderText + "(" + GeneralInfo.UnitD + ")"
        Me.COL_GFRP_Fy.HeaderText = Me.COL_GFRP_Fy.HeaderText + "(" + GeneralInfo.UnitFy + ")"
        Me.LAB_E_GFRP.Text = GeneralInfo().UnitFy
        GFRP_Material.CopyList(Project3D.GFRP_Materials, Mgfrp)

        Try
            For i = 0 To Mgfrp.Count - 1
                MGFRPindex.Add(i)

            Next

        Catch ex As Exception

        End Try


        ' Runs after every working collection is built, so the selections below index populated
        ' lists.
        Update_DGRS(Mconc, Msteel, Mrebar)

        Update_LST_Mat(LST_CONC, Mconc)
        Update_LST_Mat(LST_STL, Msteel)
        Update_LST_Mat(LST_REB, Mrebar)
        Update_LST_Mat(LST_User, Muser)
        Update_LST_Mat(LST_WOOD, Mwood)
        Update_LST_GFRP_Mat(LST_GFRP, Mgfrp)

        UpdateMyUnits(GeneralInfo)

        ' Tab 0 selects nMat in the steel list and tab 1 in the concrete list; other lists get 0.
        ' An out-of-range index throws, and the catch skips the remaining assignments in that
        ' case.
        Try
            Me.TabCon.SelectedIndex = nPage1
            Select Case nPage1
                Case 0
                    Me.LST_CONC.SelectedIndex = 0
                    Me.LST_STL.SelectedIndex = nMat
                    Me.LST_REB.SelectedIndex = 0
                    Me.LST_User.SelectedIndex = 0
                    Me.LST_WOOD.SelectedIndex = 0
                    Me.LST_GFRP.SelectedIndex = 0
                Case 1
                    Me.LST_CONC.SelectedIndex = nMat
                    Me.LST_STL.SelectedIndex = 0
                    Me.LST_REB.SelectedIndex = 0
                    Me.LST_User.SelectedIndex = 0
                    Me.LST_WOOD.SelectedIndex = 0
                    Me.LST_GFRP.SelectedIndex = 0
                Case 2
                    Me.LST_CONC.SelectedIndex = 0
                    Me.LST_STL.SelectedIndex = 0
                    Me.LST_REB.SelectedIndex = nMat
                    Me.LST_User.SelectedIndex = 0
                    Me.LST_WOOD.SelectedIndex = 0
                    Me.LST_GFRP.SelectedIndex = 0
                Case 3
                    Me.LST_CONC.SelectedIndex = 0
                    Me.LST_STL.SelectedIndex = 0
                    Me.LST_REB.SelectedIndex = 0
                    Me.LST_User.SelectedIndex = nMat
                    Me.LST_WOOD.SelectedIndex = 0
                    Me.LST_GFRP.SelectedIndex = 0
                Case 4
                    Me.LST_CONC.SelectedIndex = 0
                    Me.LST_STL.SelectedIndex = 0
                    Me.LST_REB.SelectedIndex = 0
                    Me.LST_User.SelectedIndex = 0
                    Me.LST_WOOD.SelectedIndex = nMat
                    Me.LST_GFRP.SelectedIndex = 0
                Case 5
                    Me.LST_CONC.SelectedIndex = 0
                    Me.LST_STL.SelectedIndex = 0
                    Me.LST_REB.SelectedIndex = 0
                    Me.LST_User.SelectedIndex = 0
                    Me.LST_WOOD.SelectedIndex = 0
                    Me.LST_GFRP.SelectedIndex = nMat
            End Select
        Catch ex As Exception

        End Try

        Me.CBX_ConcStandard.SelectedIndex = 0
        Me.CBX_RebarStandard.SelectedIndex = 0

        If List_ModeB = False Then
            Me.BTNNew.Visible = False
            Me.BTNDelete.Visible = False
        End If

        ' Blocks until the user closes the dialog.
        Me.ShowDialog()

        If GetVals = True Then
            GetMatVals()
            ResetALLDesignSections(DesignSections)

        End If

        Try
            ' Disposed right after use, so this instance cannot be shown again.
            MyBase.Dispose()
        Catch ex As Exception

        End Try


    End Sub


End Class
