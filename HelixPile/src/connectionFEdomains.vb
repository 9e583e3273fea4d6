''' <summary>
''' Builds the links between shell, volume and soil nodes of a finite element model, either as rigid
''' equalDof ties or as three-direction elastic springs. The connection classes first collect pairs
''' of coincident nodes into parallel lists: soil nodes on a shell's plane and perimeter or on a
''' volume surface, shell nodes inside a volume, or volume nodes inside another volume.
''' createELements then turns each pair into a spring and numbers the springs from the caller's
''' ByRef eleid counter. record writes the springs, and recordStage writes per-stage lines: equalDof
''' for rigid pairs, or EleDeactivate for springs whose nodes or owning part are inactive. The
''' locate step must run before CreateInterface, and both must run before record and recordStage,
''' because those read the lists filled earlier.
''' </summary>
Public Class ConnectionShellToSoil
    Public shellTag As String

    ''' <summary>
    ''' Shell nodes matched to ContactN1 by CreateInterface; entry i is paired with ContactN1(i), so
    ''' both lists must keep the same order and length.
    ''' </summary>
    Dim nodeshell As List(Of FEnode3D) = New List(Of FEnode3D)


    ''' <summary>
    ''' Soil nodes found on the shell by the locate methods; for the two-sided interface these are
    ''' the first-side nodes, paired by index with ContactN2.
    ''' </summary>
    Public ContactN1 As List(Of FEnode3D) = New List(Of FEnode3D)
    ''' <summary>
    ''' Filled only for connectionType_spring; element i joins ContactN1(i) to nodeshell(i), which
    ''' recordStage relies on when it indexes all three lists with the same i.
    ''' </summary>
    Public springElements As List(Of FEspring3DOFelastic3D) = New List(Of FEspring3DOFelastic3D)
    ''' <summary>
    ''' Tag matched by getInterfaceGroup; the constructor does not set it, so it must be assigned
    ''' before locateSoilInterface runs for a two-sided interface.
    ''' </summary>
    Public InterfaceRegionName As String

    'para el caso de interface de 2 superficies:
    Public ContactN2 As List(Of FEnode3D) = New List(Of FEnode3D)
    ''' <summary>
    ''' N1 springs join ContactN1(i) to nodeshell(i) and N2 springs join ContactN2(i) to the same
    ''' shell node, so each shell node gets two springs.
    ''' </summary>
    Public springElementsN1 As List(Of FEspring3DOFelastic3D) = New List(Of FEspring3DOFelastic3D)
    Public springElementsN2 As List(Of FEspring3DOFelastic3D) = New List(Of FEspring3DOFelastic3D)
    ''' <summary>
    ''' Holds one of the three constants below; it picks the locate path, which elements are built,
    ''' and what record and recordStage write.
    ''' </summary>
    Public connectionType As Integer


    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_spring As Integer = 1

    Public Const connectionType_Rinterface As Integer = 2


    Public Sub New(ByRef shelltag As String, ByRef connectionType As Integer)
        MyBase.New() 'class constructor by deafult
        Me.shellTag = shelltag
        Me.connectionType = connectionType

    End Sub
    ''' <summary>
    ''' Two-sided interfaces take their nodes from the group whose tag equals InterfaceRegionName
    ''' and do nothing if none matches; the rigid and spring types scan the plain soil node list.
    ''' </summary>
    Sub locateSoilInterface(ByRef shell As FEslab3D, ByRef soilnodes As List(Of FEnode3D), ByRef interfacegroups As List(Of InterfaceGroupFE3D))

        If Me.connectionType = connectionType_Rinterface Then
            Dim group As InterfaceGroupFE3D = Me.getInterfaceGroup(interfacegroups)
            If group IsNot Nothing Then
                locateSoilInterface_doubleSide(shell, group)
            End If
        Else
            Me.locateSoilInterface_SingleSide(shell, soilnodes)
        End If

    End Sub

    ''' <summary>
    ''' Linear search that returns the first group whose tag equals InterfaceRegionName; when none
    ''' matches it shows a message box and falls off the end, so the function returns Nothing and
    ''' the caller must check for it.
    ''' </summary>
    Public Function getInterfaceGroup(ByRef interfacegroups As List(Of InterfaceGroupFE3D)) As InterfaceGroupFE3D

        For i = 0 To interfacegroups.Count - 1
            If interfacegroups(i).tag = Me.InterfaceRegionName Then
                Return interfacegroups(i)
            End If
        Next
        MsgBox("interfacegroup not found.")
    End Function
    ''' <summary>
    ''' A soil node is kept only if it lies in the shell's wall plane and within its perimeter. Its
    ''' second-side partner is taken from soilnodesN2 at the same index, so soilnodesN2 must be at
    ''' least as long as soilnodesN1 and ordered the same way.
    ''' </summary>
    Public Sub locateSoilInterface_doubleSide(ByRef shell As FEslab3D, ByRef Interf3D As InterfaceGroupFE3D)

        For nc = 0 To Interf3D.soilnodesN1.Count - 1
            If shell.WallPlane.IsInPlane(Interf3D.soilnodesN1(nc).x, Interf3D.soilnodesN1(nc).y, Interf3D.soilnodesN1(nc).z) Then

                'para el nodo NC
                If shell.withinperimeter(Interf3D.soilnodesN1(nc).x, Interf3D.soilnodesN1(nc).y, Interf3D.soilnodesN1(nc).z) Then
                    Me.ContactN1.Add(Interf3D.soilnodesN1(nc))
                    Me.ContactN2.Add(Interf3D.soilnodesN2(nc))

                End If

            End If

        Next


    End Sub
    ''' <summary>
    ''' Applies the same plane-then-perimeter test as the two-sided version, on one soil list; nodes
    ''' are appended in soil-list order, which sets the order of every later list.
    ''' </summary>
    Public Sub locateSoilInterface_SingleSide(ByRef shell As FEslab3D, ByRef soilnodes As List(Of FEnode3D))

        For nc = 0 To soilnodes.Count - 1
            If shell.WallPlane.IsInPlane(soilnodes(nc).x, soilnodes(nc).y, soilnodes(nc).z) Then
                If shell.withinperimeter(soilnodes(nc).x, soilnodes(nc).y, soilnodes(nc).z) Then
                    Me.ContactN1.Add(soilnodes(nc))
                End If

            End If

        Next

    End Sub
    ''' <summary>
    ''' For each contact node, scans the shell nodes and keeps the first one whose x, y and z are
    ''' exactly equal, with no tolerance; nodeshell stays aligned with ContactN1 only while every
    ''' contact node finds a match. It then builds the elements, advancing the caller's eleid.
    ''' </summary>
    Public Sub CreateInterface(ByRef shell As FEslab3D, ByRef eleid As Integer)

        '*********** grabar los nodos del shell *******************
        For i = 0 To Me.ContactN1.Count - 1
            'encontrar el nodo
            For j = 0 To shell.slabNodes.Count - 1
                If ContactN1(i).x = shell.slabNodes(j).x Then
                    If ContactN1(i).y = shell.slabNodes(j).y Then
                        If ContactN1(i).z = shell.slabNodes(j).z Then
                            Me.nodeshell.Add(shell.slabNodes(j))
                            Exit For
                        End If
                    End If
                End If

            Next

        Next
        'crear los elementos entre los ndoos de enterface

        Call createELements(eleid)

    End Sub
    ''' <summary>
    ''' Springs get a fixed stiffness of 4 * 10000000 = 40,000,000 in each of the three directions.
    ''' Ids run from eleid + 1, and eleid ends at the last id used; for example, eleid 100 with 3
    ''' shell nodes gives ids 101, 102 and 103 and leaves eleid at 103. Rigid connections create no
    ''' elements.
    ''' </summary>
    Sub createELements(ByRef eleid As Integer)

        If connectionType = connectionType_Rinterface Then
            createELements_Rint(eleid)
        ElseIf connectionType = connectionType_spring Then

            For i = 0 To nodeshell.Count - 1

                Me.springElements.Add(New FEspring3DOFelastic3D(eleid + 1, Me.ContactN1(i), Me.nodeshell(i), 4 * 10000000, 4 * 10000000, 4 * 10000000))
                eleid = eleid + 1
            Next
        End If


    End Sub
    ''' <summary>
    ''' Builds all N1 springs first and then all N2 springs, so with eleid 100 and 2 shell nodes the
    ''' N1 ids are 101 and 102, the N2 ids are 103 and 104, and eleid ends at 104.
    ''' </summary>
    Sub createELements_Rint(ByRef eleid As Integer)


        'elementos elasticos
        For i = 0 To nodeshell.Count - 1
            Me.springElementsN1.Add(New FEspring3DOFelastic3D(eleid + 1, Me.ContactN1(i), Me.nodeshell(i), 4 * 10000000, 4 * 10000000, 4 * 10000000))
            eleid = eleid + 1
        Next

        For i = 0 To nodeshell.Count - 1
            Me.springElementsN2.Add(New FEspring3DOFelastic3D(eleid + 1, Me.ContactN2(i), Me.nodeshell(i), 4 * 10000000, 4 * 10000000, 4 * 10000000))
            eleid = eleid + 1
        Next


    End Sub
    ''' <summary>
    ''' Writes only spring elements; rigid connections have none and write nothing here, since their
    ''' ties come from recordStage.
    ''' </summary>
    Sub record(ByRef outputfile As System.IO.StreamWriter)


        If connectionType = connectionType_spring Then
            For i = 0 To Me.springElements.Count - 1
                Me.springElements(i).record(outputfile)
            Next
        ElseIf Me.connectionType = connectionType_Rinterface Then
            For i = 0 To Me.springElementsN1.Count - 1
                Me.springElementsN1(i).record(outputfile)

            Next
            For i = 0 To Me.springElementsN2.Count - 1
                Me.springElementsN2(i).record(outputfile)

            Next
        End If

    End Sub
    ''' <summary>
    ''' Active says whether the shell is active at stage stg. When it is, rigid pairs get equalDof
    ''' lines and each spring whose soil or shell node is inactive at stg is deactivated; when it is
    ''' not, every spring of the connection is deactivated.
    ''' </summary>
    Sub recordStage(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef Active As Boolean)
        If Active = True Then
            For i = 0 To Me.ContactN1.Count - 1


                If connectionType = connectionType_rigid Then
                    ' Reads nodeshell(i) by the index of ContactN1, so the two lists must have the
                    ' same length.
                    outputfile.WriteLine("equalDof " & Me.ContactN1(i).id & " " & Me.nodeshell(i).id)
                End If

            Next

            If connectionType = connectionType_spring Then
                For i = 0 To Me.ContactN1.Count - 1


                    ' Uses Or rather than OrElse, so both Active calls run even when the first one
                    ' returns False.
                    If (Me.ContactN1(i).Active(stg) = False) Or (Me.nodeshell(i).Active(stg) = False) Then
                        outputfile.WriteLine("EleDeactivate " & Me.springElements(i).eleid)
                    End If
                Next

            ElseIf connectionType = connectionType_Rinterface Then
                For i = 0 To Me.ContactN1.Count - 1
                    If (Me.ContactN1(i).Active(stg) = False) Or (Me.nodeshell(i).Active(stg) = False) Then
                        outputfile.WriteLine("EleDeactivate " & Me.springElementsN1(i).eleid)
                    End If

                    ' The second side is judged on its own, so one side's spring can stay while
                    ' the other side's spring is deactivated.
                    If (Me.ContactN2(i).Active(stg) = False) Or (Me.nodeshell(i).Active(stg) = False) Then
                        outputfile.WriteLine("EleDeactivate " & Me.springElementsN2(i).eleid)
                    End If
                Next
            End If

        Else 'desactivar el interface si se desactiva el shell

            ' Rigid connections write nothing in this branch, so no equalDof lines are emitted for
            ' this stage.
            If connectionType = connectionType_spring Then
                For i = 0 To Me.springElements.Count - 1


                    outputfile.WriteLine("EleDeactivate " & Me.springElements(i).eleid)

                Next

            ElseIf connectionType = connectionType_Rinterface Then
                For i = 0 To Me.springElementsN1.Count - 1
                    outputfile.WriteLine("EleDeactivate " & Me.springElementsN1(i).eleid)

                Next
                For i = 0 To Me.springElementsN2.Count - 1
                    outputfile.WriteLine("EleDeactivate " & Me.springElementsN2(i).eleid)
                Next
            End If
        End If

    End Sub
End Class


''' <summary>
''' Clase para unir un shell con un volumen
''' </summary>
''' <remarks></remarks>
Public Class ConnectionShellToVolume
    ''' <summary>
    ''' nodei holds shell nodes and nodej the volume node matched to each; entry i of both lists is
    ''' one connected pair.
    ''' </summary>
    Dim nodei As List(Of FEnode3D) = New List(Of FEnode3D)
    Dim nodej As List(Of FEnode3D) = New List(Of FEnode3D)
    ''' <summary>
    ''' Filled only for the spring type; spring i joins nodei(i) to nodej(i).
    ''' </summary>
    Dim springs As List(Of FEspring3DOFelastic3D) = New List(Of FEspring3DOFelastic3D)

    Public shellTag, volumeTag As String
    Dim connectionType As Integer
    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_spring As Integer = 1

    ''' <summary>
    ''' Per-direction spring stiffnesses; only the five-argument constructor sets them, so the
    ''' three-argument one leaves them at 0.
    ''' </summary>
    Dim Kx, Ky, Kz As Double

    Public Sub New(ByRef shelltag As String, ByRef volumeTag As String, ByRef connectionType As Integer)
        MyBase.New()
        Me.shellTag = shelltag
        Me.volumeTag = volumeTag
        Me.connectionType = connectionType
    End Sub

    ''' <summary>
    ''' Always makes a spring connection with the given stiffnesses.
    ''' </summary>
    Public Sub New(ByRef shelltag As String, ByRef VolumeTag As String, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double)
        MyBase.New()
        Me.shellTag = shelltag
        Me.volumeTag = VolumeTag
        Me.connectionType = connectionType_spring
        Me.Kx = kx
        Me.Ky = ky
        Me.Kz = kz
    End Sub
    ''' <summary>
    ''' Crea la interface entre el Shell y volumen
    ''' </summary>
    ''' <param name="shell"> el elemento shell</param>
    ''' <param name="volume">el elemento volumen</param>
    ''' <param name="eleid">el numero de identificacion del elemento que se va a crear</param>
    ''' <remarks></remarks>
    Public Sub createInterface(ByRef shell As FEslab3D, ByRef volume As FEgenericExtrudedVolume3D, ByRef eleid As Integer)

        'buscar los nodos del volumen que se encuentran en el shell,
        'se hace sin lista de nodos del suelo, sino chequeando todos los nodos del volumen

        For i = 0 To shell.slabNodes.Count - 1
            ' Searches only for shell nodes inside the volume. A volume node matches when every
            ' coordinate differs by at most 0.0001, so a shell node at x 2.00005 matches a volume
            ' node at x 2.0. The first match wins, and both nodes of the pair are added together,
            ' which keeps nodei and nodej aligned.
            If volume.pointInVolume(shell.slabNodes(i).x, shell.slabNodes(i).y, shell.slabNodes(i).z) Then

                For j = 0 To volume.volumeNodes.Count - 1

                    If Math.Abs(volume.volumeNodes(j).x - shell.slabNodes(i).x) <= 0.0001 Then
                        If Math.Abs(volume.volumeNodes(j).y - shell.slabNodes(i).y) <= 0.0001 Then


                            If Math.Abs(volume.volumeNodes(j).z - shell.slabNodes(i).z) <= 0.0001 Then

                                Me.nodej.Add(volume.volumeNodes(j))
                                Me.nodei.Add(shell.slabNodes(i))
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' Builds the elements right after matching, advancing the caller's eleid.
        Me.createELements(eleid)
        'crear los elementos entre los ndoos de enterface
    End Sub
    ''' <summary>
    ''' Crea los elementos
    ''' </summary>
    ''' <param name="eleid">el numero de identificacion del elemento que se va a crear</param>
    ''' <remarks></remarks>
    Sub createELements(ByRef eleid As Integer)

        ' Only the spring type creates elements, using Kx, Ky and Kz; rigid pairs are written
        ' later by recordStage.
        If Me.connectionType = connectionType_spring Then
            For i = 0 To nodei.Count - 1

                Me.springs.Add(New FEspring3DOFelastic3D(eleid + 1, Me.nodei(i), Me.nodej(i), Me.Kx, Me.Ky, Me.Kz))
                eleid = eleid + 1
            Next
        End If

    End Sub
    ''' <summary>
    ''' Graba los elementos que conectan los shells a los ymacios
    ''' </summary>
    ''' <param name="outputfile">el archivo de salida</param>
    ''' <remarks></remarks>
    Sub record(ByRef outputfile As System.IO.StreamWriter)

        If connectionType = connectionType_spring Then
            For i = 0 To springs.Count - 1
                Me.springs(i).record(outputfile)
            Next
        End If

    End Sub
    ''' <summary>
    ''' desactiva los elementos que se desactivan en algun momento
    ''' </summary>
    ''' <param name="outputfile">el archivo de salida</param>
    ''' <remarks></remarks>
    Sub recordStage(ByVal stg As Integer, ByRef outputfile As System.IO.StreamWriter, ByRef active As Boolean)
        If active = True Then
            For i = 0 To nodei.Count - 1

                'tipo rigid
                If connectionType = connectionType_rigid Then

                    outputfile.WriteLine("equalDof" & " " & nodei(i).id & " " & nodej(i).id)

                ElseIf connectionType = connectionType_spring Then
                    'tipo spring
                    If nodei(i).Active(stg) = False Or nodej(i).Active(stg) = False Then
                        ' Spring i belongs to pair i because createELements added one spring per
                        ' pair, in order.
                        outputfile.WriteLine("EleDeactivate " & Me.springs(i).eleid)
                    End If
                End If



            Next
        Else
            If connectionType = connectionType_spring Then
                For i = 0 To springs.Count - 1
                    outputfile.WriteLine("EleDeactivate " & Me.springs(i).eleid)
                Next
            End If

        End If


    End Sub

End Class

''' <summary>
''' Clase para realizar la conexion entre un volumen y el suelo adyacente
''' </summary>
''' <remarks></remarks>
Public Class connectionVolumeToSoil
    ''' <summary>
    ''' Volume nodes matched to ContactSoil by CreateInterface; entry i pairs with ContactSoil(i).
    ''' </summary>
    Dim ContactVolume As List(Of FEnode3D) = New List(Of FEnode3D)

    Public volumeTag As String
    Public ContactSoil As List(Of FEnode3D) = New List(Of FEnode3D)
    Public springElements As List(Of FEspring3DOFelastic3D) = New List(Of FEspring3DOFelastic3D)
    Dim connectionType As Integer
    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_spring As Integer = 1

    Public Sub New(ByRef volumeTag As String, ByRef connectionType As Integer) 'class constructor by deafult
        MyBase.New()
        Me.volumeTag = volumeTag
        Me.connectionType = connectionType

    End Sub
    ''' <summary>
    ''' encuentra los nodos del suelo que se encuentran atadoas al volumen
    ''' </summary>
    ''' <param name="volume">el elemento volumen</param>
    ''' <param name="soilnodes"> lista de nodos del suelo</param>
    ''' <remarks></remarks>
    Sub locateSoilInterface(ByRef volume As FEgenericExtrudedVolume3D, ByRef soilnodes As List(Of FEnode3D))
        For nc = 0 To soilnodes.Count - 1

            ' The min-max box test runs first, so pointOnSurface is called only on soil nodes near
            ' the volume; a node must pass both tests to be kept.
            If volume.InMinMaxBox(soilnodes(nc).x, soilnodes(nc).y, soilnodes(nc).z) = True Then
                If volume.pointOnSurface(soilnodes(nc).x, soilnodes(nc).y, soilnodes(nc).z) Then
                    Me.ContactSoil.Add(soilnodes(nc))
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' crea el interface entre suelo y volumen
    ''' </summary>
    ''' <param name="volume">el elemento volumen</param>
    ''' <param name="eleid">el numero de identificacion del elemento que se va a crear</param>
    ''' <remarks></remarks>
    Sub CreateInterface(ByRef volume As FEgenericExtrudedVolume3D, ByRef eleid As Integer)
        ' Exact coordinate equality picks the first volume node found at each contact soil node.
        For i = 0 To Me.ContactSoil.Count - 1
            For j = 0 To volume.volumeNodes.Count - 1
                If ContactSoil(i).x = volume.volumeNodes(j).x Then
                    If ContactSoil(i).y = volume.volumeNodes(j).y Then
                        If ContactSoil(i).z = volume.volumeNodes(j).z Then
                            Me.ContactVolume.Add(volume.volumeNodes(j))
                            Exit For
                        End If
                    End If
                End If

            Next
        Next

        createELements(eleid)
    End Sub
    ''' <summary>
    ''' crea los elementos del interface
    ''' </summary>
    ''' <param name="eleid">el numero de identificacion del elemento que se va a crear</param>
    ''' <remarks></remarks>
    Sub createELements(ByRef eleid As Integer)
        ' Unlike the other classes, springs are made for every connection type, with the fixed
        ' 40,000,000 stiffness; record writes them only for the spring type.
        For i = 0 To ContactVolume.Count - 1
            Me.springElements.Add(New FEspring3DOFelastic3D(eleid + 1, Me.ContactSoil(i), Me.ContactVolume(i), 4 * 10000000, 4 * 10000000, 4 * 10000000))
            eleid = eleid + 1
        Next


    End Sub
    ''' <summary>
    ''' graba el archivo de salida
    ''' </summary>
    ''' <param name="outputfile">el archivo de salida</param>
    ''' <remarks></remarks>
    Sub record(ByRef outputfile As System.IO.StreamWriter)

        If Me.connectionType = connectionType_spring Then
            For i = 0 To springElements.Count - 1
                springElements(i).record(outputfile)
            Next
        End If

    End Sub
    ''' <summary>
    ''' encuentra si el elemento ahy que desactivrlo
    ''' </summary>
    ''' <param name="outputfile">el archivo de salida</param>
    ''' <remarks></remarks>
    Sub recordStage(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef Active As Boolean)
        ' When the volume is active, rigid pairs get equalDof, and a spring is deactivated when
        ' its soil node is inactive at stg; the volume node's state is not checked. When the
        ' volume is inactive, all springs are deactivated.
        If Active = True Then
            For i = 0 To Me.ContactSoil.Count - 1


                If connectionType = connectionType_rigid Then
                    ' Reads ContactVolume(i) by the index of ContactSoil, so both lists must have
                    ' the same length.
                    outputfile.WriteLine("equalDof " & Me.ContactSoil(i).id & " " & Me.ContactVolume(i).id)

                ElseIf connectionType = connectionType_spring Then
                    If Me.ContactSoil(i).Active(stg) = False Then
                        outputfile.WriteLine("EleDeactivate " & Me.springElements(i).eleid)
                    End If
                End If

            Next

        Else 'desactivar el interface si se desactiva el volumen

            If connectionType = connectionType_spring Then
                For i = 0 To Me.springElements.Count - 1


                    outputfile.WriteLine("EleDeactivate " & Me.springElements(i).eleid)

                Next
            End If

        End If

    End Sub
End Class
''' <summary>
''' conexion entre dos volumenes
''' </summary>
''' <remarks></remarks>
Public Class ConnectionVolumeToVolume
    ''' <summary>
    ''' nodei holds nodes of the first volume, and nodej the coincident node of the second volume.
    ''' </summary>
    Dim nodei As List(Of FEnode3D) = New List(Of FEnode3D)
    Dim nodej As List(Of FEnode3D) = New List(Of FEnode3D)
    Dim springs As List(Of FEspring3DOFelastic3D) = New List(Of FEspring3DOFelastic3D)

    Public volTag1, volTag2 As String
    Dim connectionType As Integer
    Public Const connectionType_rigid As Integer = 0
    ''' <summary>
    ''' The spring value here is 2, not 1 as in the other connection classes, so a caller passing 1
    ''' to the three-argument constructor gets no springs and no equalDof lines.
    ''' </summary>
    Public Const connectionType_spring As Integer = 2

    ''' <summary>
    ''' Set only by the five-argument constructor.
    ''' </summary>
    Dim Kx, Ky, Kz As Double

    Public Sub New(ByRef voltag1 As String, ByRef volTag2 As String, ByRef connectionType As Integer)
        MyBase.New() 'class constructor by deafult
        Me.volTag1 = voltag1
        Me.volTag2 = volTag2
        Me.connectionType = connectionType

    End Sub

    Public Sub New(ByRef voltag1 As String, ByRef volTag2 As String, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double)
        MyBase.New() 'class constructor by deafult
        Me.volTag1 = voltag1
        Me.volTag2 = volTag2
        Me.connectionType = connectionType_spring
        Me.Kx = kx
        Me.Ky = ky
        Me.Kz = kz
    End Sub

    Public Sub createInterface(ByRef vol1 As FEgenericExtrudedVolume3D, ByRef vol2 As FEgenericExtrudedVolume3D, ByRef eleid As Integer)

        'buscar los nodos del volumen 1 que se encuentran en el volumen 2,
        'se hace chequeando todos los nodos del volumen

        For i = 0 To vol1.volumeNodes.Count - 1
            ' Each first-volume node that lies inside the second volume is paired with the first
            ' second-volume node within 0.0001 in x, y and z; nodes inside with no such match are
            ' skipped, keeping the pair lists aligned.
            If vol2.pointInVolume(vol1.volumeNodes(i).x, vol1.volumeNodes(i).y, vol1.volumeNodes(i).z) Then


                For j = 0 To vol2.volumeNodes.Count - 1

                    If Math.Abs(vol2.volumeNodes(j).x - vol1.volumeNodes(i).x) <= 0.0001 Then
                        If Math.Abs(vol2.volumeNodes(j).y - vol1.volumeNodes(i).y) <= 0.0001 Then


                            If Math.Abs(vol2.volumeNodes(j).z - vol1.volumeNodes(i).z) <= 0.0001 Then

                                Me.nodej.Add(vol2.volumeNodes(j))
                                Me.nodei.Add(vol1.volumeNodes(i))
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Next

        Me.createELements(eleid)
        'crear los elementos entre los ndoos de enterface
    End Sub
    ''' <summary>
    ''' Creates one spring per pair with ids starting at eleid + 1, and leaves eleid at the last id
    ''' used.
    ''' </summary>
    Sub createELements(ByRef eleid As Integer)

        If Me.connectionType = connectionType_spring Then
            For i = 0 To nodei.Count - 1

                Me.springs.Add(New FEspring3DOFelastic3D(eleid + 1, Me.nodei(i), Me.nodej(i), Me.Kx, Me.Ky, Me.Kz))
                eleid = eleid + 1
            Next
        End If

    End Sub

    Sub record(ByRef outputfile As System.IO.StreamWriter)

        If connectionType = connectionType_spring Then
            For i = 0 To springs.Count - 1
                Me.springs(i).record(outputfile)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Takes no stage. When active, only rigid pairs write equalDof and springs are never
    ''' deactivated per node; when inactive, every spring is deactivated.
    ''' </summary>
    Sub recordStage(ByRef outputfile As System.IO.StreamWriter, ByRef active As Boolean)


        If active = True Then
            For i = 0 To nodei.Count - 1


                'tipo rigid
                If connectionType = connectionType_rigid Then

                    outputfile.WriteLine("equalDof" & " " & nodei(i).id & " " & nodej(i).id)
                End If


            Next
        Else
            If connectionType = connectionType_spring Then
                For i = 0 To springs.Count - 1
                    outputfile.WriteLine("EleDeactivate " & Me.springs(i).eleid)
                Next
            End If

        End If


    End Sub
End Class

Public Class ConnnectionCableToShell

End Class
