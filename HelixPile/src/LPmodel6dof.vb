''' <summary>
''' Holds six-entry arrays of lumped-parameter coefficients, one entry per degree of freedom in the
''' order x, y, z, rx, ry, torsion, as TclRecord uses them. The save method writes the fifteen
''' arrays as fifteen text lines to file number 1, and load reads the same fifteen lines back, in
''' the same order, from a reader object. TclRecord writes Tcl "set" commands to file number 1,
''' followed by a "source" line for a Tcl script that uses those variables. The caller must open
''' file number 1 before calling save or TclRecord. The array order in save and load must stay
''' identical, because load assigns each line by its position, not by its label.
''' </summary>
Public Class LPmodel6dof
    ''' <summary>
    ''' Declaring with (5) gives six elements, indices 0 to 5. TclRecord names these Kx, Ky, Kz,
    ''' Krx, Kry and Kt in that order.
    ''' </summary>
    Public K(5) As Double
    Public M(5) As Double
    Public C(5) As Double
    ''' <summary>
    ''' The m, c, cs and k groups, each numbered 1 to 3, are written only by the non-modal branch of
    ''' TclRecord; the modal branch uses K alone.
    ''' </summary>
    Public m1(5) As Double
    Public m2(5) As Double
    Public m3(5) As Double
    Public c1(5) As Double
    Public c2(5) As Double
    Public c3(5) As Double
    Public cs1(5) As Double
    Public cs2(5) As Double
    Public cs3(5) As Double
    Public k1(5) As Double
    Public k2(5) As Double
    Public k3(5) As Double

    ''' <summary>
    ''' Each line is a label followed by six values, separated by single spaces. load depends on the
    ''' label being exactly one token, because it skips the first token. The &amp; operator formats
    ''' each Double in the current culture, and load's implicit conversion parses in the current
    ''' culture, so a save/load round trip is consistent on one machine.
    ''' </summary>
    Public Sub save()

        PrintLine(1, "K  " & K(0) & " " & K(1) & " " & K(2) & " " & K(3) & " " & K(4) & " " & K(5))
        PrintLine(1, "M  " & M(0) & " " & M(1) & " " & M(2) & " " & M(3) & " " & M(4) & " " & M(5))
        PrintLine(1, "C  " & C(0) & " " & C(1) & " " & C(2) & " " & C(3) & " " & C(4) & " " & C(5))
        PrintLine(1, "m1  " & m1(0) & " " & m1(1) & " " & m1(2) & " " & m1(3) & " " & m1(4) & " " & m1(5))
        PrintLine(1, "m2  " & m2(0) & " " & m2(1) & " " & m2(2) & " " & m2(3) & " " & m2(4) & " " & m2(5))
        PrintLine(1, "m3  " & m3(0) & " " & m3(1) & " " & m3(2) & " " & m3(3) & " " & m3(4) & " " & m3(5))
        PrintLine(1, "c1  " & c1(0) & " " & c1(1) & " " & c1(2) & " " & c1(3) & " " & c1(4) & " " & c1(5))
        PrintLine(1, "c2  " & c2(0) & " " & c2(1) & " " & c2(2) & " " & c2(3) & " " & c2(4) & " " & c2(5))
        PrintLine(1, "c3  " & c3(0) & " " & c3(1) & " " & c3(2) & " " & c3(3) & " " & c3(4) & " " & c3(5))
        PrintLine(1, "cs1  " & cs1(0) & " " & cs1(1) & " " & cs1(2) & " " & cs1(3) & " " & cs1(4) & " " & cs1(5))
        PrintLine(1, "cs2  " & cs2(0) & " " & cs2(1) & " " & cs2(2) & " " & cs2(3) & " " & cs2(4) & " " & cs2(5))
        PrintLine(1, "cs3  " & cs3(0) & " " & cs3(1) & " " & cs3(2) & " " & cs3(3) & " " & cs3(4) & " " & cs3(5))
        PrintLine(1, "k1  " & k1(0) & " " & k1(1) & " " & k1(2) & " " & k1(3) & " " & k1(4) & " " & k1(5))
        PrintLine(1, "k2  " & k2(0) & " " & k2(1) & " " & k2(2) & " " & k2(3) & " " & k2(4) & " " & k2(5))
        PrintLine(1, "k3  " & k3(0) & " " & k3(1) & " " & k3(2) & " " & k3(3) & " " & k3(4) & " " & k3(5))
    End Sub
    ''' <summary>
    ''' sr is untyped, so ReadLine is resolved at run time; any object with a ReadLine method
    ''' returning a line of text works. Exactly fifteen lines are consumed, in the same order that
    ''' save writes them. The label token is never checked, so a line out of place silently fills
    ''' the wrong array.
    ''' </summary>
    Public Sub load(ByVal sr)
        Dim txt As String()
        ' Splitting on both space and tab with RemoveEmptyEntries tolerates runs of whitespace.
        ' For example, "K  1.5 2 3 4 5 6" gives txt = {"K","1.5","2","3","4","5","6"}, so K(0) =
        ' 1.5 and K(5) = 6. A line with fewer than seven tokens raises IndexOutOfRangeException,
        ' and extra tokens are ignored. At end of stream, ReadLine returns Nothing, and the Split
        ' call then fails.
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            ' The String is converted implicitly to Double. Text that is not numeric throws
            ' InvalidCastException, leaving the arrays partly loaded.
            K(i - 1) = txt(i)
        Next i
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            M(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            C(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            m1(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            m2(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            m3(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            c1(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            c2(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            c3(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            cs1(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            cs2(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            cs3(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            k1(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            k2(i - 1) = txt(i)
        Next
        txt = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For i = 1 To 6
            k3(i - 1) = txt(i)
        Next
    End Sub

    ''' <summary>
    ''' Writes the Tcl definition of one foundation model attached to node baseid at (xc, yc, zc).
    ''' All arguments are untyped and are concatenated into the script text as given.
    ''' ModalProperties goes through CBool, so a Boolean or a string such as "True" works.
    ''' </summary>
    Public Sub TclRecord(xc, yc, zc, baseid, ModalProperties)
        'ModalProperties=true or false defines whether the data from the LP model are in the form of linear modal properties or 
        'a non-linear (bilinear) impedance function
        If CBool(ModalProperties) Then
            ' Tcl evaluates the tag itself. For example, baseid = 12 gives tag = 12000 when the
            ' script runs, not when this line is written.
            PrintLine(1, "set tag [expr {" & baseid & "*1000}];		#id tag of the first internal node of the foundation LP model ")
            PrintLine(1, "set Basenode " & baseid & ";        #Base node at which the LP model Is connected")
            PrintLine(1, "set dirx " & xc & ";		#coordinate x of the base Node")
            PrintLine(1, "set diry " & yc & ";		#coordinate y of the base Node")
            PrintLine(1, "set dirz " & zc & ";		#coordinate z of the base Node")
            ' The modal branch writes only the six K stiffnesses and then sources 6DOFmodal.tcl.
            ' The arrays keep their values, because clamping happens only in the other branch.
            PrintLine(1, "set Kx " & K(0))
            PrintLine(1, "set Ky " & K(1))
            PrintLine(1, "set Kz " & K(2))
            PrintLine(1, "set Krx " & K(3))
            PrintLine(1, "set Kry " & K(4))
            PrintLine(1, "set Kt " & K(5))
            PrintLine(1, "source 6DOFmodal.tcl")
        Else
            Dim i As Integer, j As Integer
            PrintLine(1, "##### Foundation LP model ###")
            PrintLine(1, "set tag [expr {" & baseid & "*1000}];		#id tag of the first internal node of the foundation LP model ")
            PrintLine(1, "set Basenode " & baseid & ";        #Base node at which the LP model Is connected")
            PrintLine(1, "set dirx " & xc & ";		#coordinate x of the base Node")
            PrintLine(1, "set diry " & yc & ";		#coordinate y of the base Node")
            PrintLine(1, "set dirz " & zc & ";		#coordinate z of the base Node")
            ' Raises every coefficient of every degree of freedom to at least 0.01, so that no
            ' zero or negative value is written. For example, K(2) = 0 becomes 0.01, K(2) = -5
            ' becomes 0.01, and 3 stays 3. The clamp overwrites the stored arrays, so a later save
            ' writes the clamped values.
            For j = 0 To 5
                K(j) = Math.Max(K(j), 0.01)
                C(j) = Math.Max(C(j), 0.01)
                M(j) = Math.Max(M(j), 0.01)
                c1(j) = Math.Max(c1(j), 0.01)
                c2(j) = Math.Max(c2(j), 0.01)
                c3(j) = Math.Max(c3(j), 0.01)
                k1(j) = Math.Max(k1(j), 0.01)
                k2(j) = Math.Max(k2(j), 0.01)
                k3(j) = Math.Max(k3(j), 0.01)
                cs1(j) = Math.Max(cs1(j), 0.01)
                cs2(j) = Math.Max(cs2(j), 0.01)
                cs3(j) = Math.Max(cs3(j), 0.01)
            Next
            ' i multiplies the mass-type values written below. With i = 1, each product equals the
            ' stored value, for example 1 * M(0) = M(0).
            i = 1
            PrintLine(1, "#### Sx  (lumped parameters of X translational Impedance function) ###")
            ' Each block selects one degree of freedom through j and writes its fifteen
            ' coefficients. The Tcl names carry the direction in the name, for example Kx, cxs1
            ' and kx3 for j = 0. Tcl's set ignores the tabs and extra spaces between words.
            j = 0
            PrintLine(1, "set Kx " & K(j))
            PrintLine(1, "set Mx	   " & i * M(j))
            PrintLine(1, "set Cx	  " & C(j))
            PrintLine(1, "set mx1	  " & i * m1(j))
            PrintLine(1, "set mx2	  " & i * m2(j))
            PrintLine(1, "set mx3	 " & i * m3(j))
            PrintLine(1, "set cx1	 " & c1(j))
            PrintLine(1, "set cx2	  " & c2(j))
            PrintLine(1, "set cx3	  " & c3(j))
            PrintLine(1, "set cxs1	  " & cs1(j))
            PrintLine(1, "set cxs2	  " & cs2(j))
            PrintLine(1, "set cxs3	 " & cs3(j))
            PrintLine(1, "set kx1	 " & k1(j))
            PrintLine(1, "set kx2	 " & k2(j))
            PrintLine(1, "set kx3	  " & k3(j))
            PrintLine(1, "#### Sy  (lumped parameters Of Y translational Impedance Function) ###")
            ' j = 1 selects the y translation, written as Ky, My, my1 through ky3.
            j = 1
            PrintLine(1, "set Ky " & K(j))
            PrintLine(1, "set My	   " & i * M(j))
            PrintLine(1, "set Cy	  " & C(j))
            PrintLine(1, "set my1	  " & i * m1(j))
            PrintLine(1, "set my2	  " & i * m2(j))
            PrintLine(1, "set my3	 " & i * m3(j))
            PrintLine(1, "set cy1	 " & c1(j))
            PrintLine(1, "set cy2	  " & c2(j))
            PrintLine(1, "set cy3	  " & c3(j))
            PrintLine(1, "set cys1	  " & cs1(j))
            PrintLine(1, "set cys2	  " & cs2(j))
            PrintLine(1, "set cys3	 " & cs3(j))
            PrintLine(1, "set ky1	 " & k1(j))
            PrintLine(1, "set ky2	 " & k2(j))
            PrintLine(1, "set ky3	  " & k3(j))
            PrintLine(1, "##### Sz  (lumped parameters of Z translational Impedance function) ###")
            ' j = 2 selects the z translation.
            j = 2
            PrintLine(1, "set Kz " & K(j))
            PrintLine(1, "set Mz	   " & i * M(j))
            PrintLine(1, "set Cz	  " & C(j))
            PrintLine(1, "set mz1	  " & i * m1(j))
            PrintLine(1, "set mz2	  " & i * m2(j))
            PrintLine(1, "set mz3	 " & i * m3(j))
            PrintLine(1, "set cz1	 " & c1(j))
            PrintLine(1, "set cz2	  " & c2(j))
            PrintLine(1, "set cz3	  " & c3(j))
            PrintLine(1, "set czs1	  " & cs1(j))
            PrintLine(1, "set czs2	  " & cs2(j))
            PrintLine(1, "set czs3	 " & cs3(j))
            PrintLine(1, "set kz1	 " & k1(j))
            PrintLine(1, "set kz2	 " & k2(j))
            PrintLine(1, "set kz3	  " & k3(j))
            PrintLine(1, "#### Srx  (lumped parameters of X rotational Impedance function) ###")
            ' j = 3 selects rotation about x. Its masses are written without the i factor, which
            ' gives the same numbers while i = 1.
            j = 3
            PrintLine(1, "set Krx " & K(j))
            PrintLine(1, "set Mrx	   " & M(j))
            PrintLine(1, "set Crx	  " & C(j))
            PrintLine(1, "set mrx1	  " & m1(j))
            PrintLine(1, "set mrx2	  " & m2(j))
            PrintLine(1, "set mrx3	 " & m3(j))
            PrintLine(1, "set crx1	 " & c1(j))
            PrintLine(1, "set crx2	  " & c2(j))
            PrintLine(1, "set crx3	  " & c3(j))
            PrintLine(1, "set crxs1	  " & cs1(j))
            PrintLine(1, "set crxs2	  " & cs2(j))
            PrintLine(1, "set crxs3	 " & cs3(j))
            PrintLine(1, "set krx1	 " & k1(j))
            PrintLine(1, "set krx2	 " & k2(j))
            PrintLine(1, "set krx3	  " & k3(j))
            PrintLine(1, "#### Sry  (lumped parameters of X rotational Impedance function) ###")
            ' j = 4 selects rotation about y, and its values are written as Kry through kry3.
            j = 4
            PrintLine(1, "set Kry " & K(j))
            PrintLine(1, "set Mry	   " & i * M(j))
            PrintLine(1, "set Cry	  " & C(j))
            PrintLine(1, "set mry1	  " & i * m1(j))
            PrintLine(1, "set mry2	  " & i * m2(j))
            PrintLine(1, "set mry3	 " & i * m3(j))
            PrintLine(1, "set cry1	 " & c1(j))
            PrintLine(1, "set cry2	  " & c2(j))
            PrintLine(1, "set cry3	  " & c3(j))
            PrintLine(1, "set crys1	  " & cs1(j))
            PrintLine(1, "set crys2	  " & cs2(j))
            PrintLine(1, "set crys3	 " & cs3(j))
            PrintLine(1, "set kry1	 " & k1(j))
            PrintLine(1, "set kry2	 " & k2(j))
            PrintLine(1, "set kry3	  " & k3(j))
            PrintLine(1, "#### St  (lumped parameters of torsional Impedance function) ###")
            ' j = 5 selects torsion, and its values are written as Kt through kt3.
            j = 5
            PrintLine(1, "set Kt " & K(j))
            PrintLine(1, "set Mt	   " & i * M(j))
            PrintLine(1, "set Ct	  " & C(j))
            PrintLine(1, "set mt1	  " & i * m1(j))
            PrintLine(1, "set mt2	  " & i * m2(j))
            PrintLine(1, "set mt3	 " & m3(j))
            PrintLine(1, "set ct1	 " & c1(j))
            PrintLine(1, "set ct2	  " & c2(j))
            PrintLine(1, "set ct3	  " & c3(j))
            PrintLine(1, "set cts1	  " & cs1(j))
            PrintLine(1, "set cts2	  " & cs2(j))
            PrintLine(1, "set cts3	 " & cs3(j))
            PrintLine(1, "set kt1	 " & k1(j))
            PrintLine(1, "set kt2	 " & k2(j))
            PrintLine(1, "set kt3	  " & k3(j))
            ' Tcl runs commands in sequence, so this source line must stay after every set above;
            ' the sourced script can then read all the variables, including tag and Basenode.
            PrintLine(1, "source 6DOF.tcl")
        End If
    End Sub

End Class
