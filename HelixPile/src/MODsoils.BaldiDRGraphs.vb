' Returns one of nine fixed 51-point curves through two ByRef arrays, picked by an exact match on
' the relative density DR. Each matched case rebuilds both arrays, writes the common Y1 grid and
' its own X1 column, then falls through to shared code that multiplies X1 by 1000. Unless MyU is
' 2, that code gets a factor from DetermineUnitConvertor and applies it to both arrays. The sub
' itself keeps no value between calls. Its output depends only on DR, MyU and what
' DetermineUnitConvertor returns.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System

Partial Module MODsoils

    ''' <summary>
    ''' Fills X1 and Y1 with one tabulated curve for the relative density DR. It then multiplies X1
    ''' by 1000 and converts both arrays when MyU is not 2. Both arrays are ByRef, so the caller's
    ''' variables end up holding the arrays made by ReDim, and whatever they held before is dropped
    ''' in every matched case. DR and MyU are read but never changed.
    ''' </summary>
    Public Sub SetBaldiDRgraphs(ByRef DR As Double, ByRef X1() As Double, ByRef Y1() As Double, ByRef MyU As Integer)
        'DR=0.2,0.3, 0.4, 0.5 ,0.6 ,0.7 , 0.8 , 0.9,1.0 f(90deg)
        Dim dum As UnitConversion
        ' Both loops after the Select block reuse i. The second For resets it to 0, so the value
        ' of 51 that i holds after the first loop is never read. dum, declared just above, is
        ' assigned only on the MyU <> 2 path and is read only there.
        Dim i As Integer

        ' Select Case compares Doubles for exact equality, so DR must be one of the nine literals
        ' below. A value that is close but not equal matches no Case, such as 0.1 + 0.2 or an
        ' in-between density like 0.35. Case Else then leaves the sub at once, so X1 and Y1 keep
        ' what the caller passed, unscaled and unconverted.
        Select Case DR

            ' This is the lowest density in the set. Before the factor of 1000, X1 runs from 3.699
            ' at Y1 = 50 to 8.442 at Y1 = 550.
            Case 0.2

                ' ReDim without Preserve makes a new zero-filled array with upper bound 50, which
                ' gives 51 entries at indices 0 to 50. Every case uses the same bound, which keeps
                ' X1 and Y1 the same length for the shared loops at the end.
                ReDim Y1(50)
                ' X1 is ByRef, so assigning the new array here replaces the caller's variable
                ' itself. ReDim without Preserve builds a new array instead of clearing the old
                ' one in place. Any other variable that still refers to the caller's old array
                ' therefore keeps its old contents.
                ReDim X1(50)
                ' Y1 is the same in all nine cases: Y1(i) = 50 + 10 * i. Index 0 holds 50, index
                ' 25 holds 300 and index 50 holds 550. Only X1 changes with DR.
                Y1(0) = 50

                ' Y1 is a Double array, so each whole-number literal is stored exactly, as in
                ' 60.0. Only the later multiplication by dum.S can give these entries a fractional
                ' part.
                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                ' Index 5 gives 50 + 10 × 5 = 100. The same index in this case's X1 holds 4.696,
                ' so the pair leaves as 4696 and 100 when MyU = 2.
                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                ' These named constants stand in the index positions between 9 and 37. The table
                ' has no gaps only if they take the values 10 through 36 in this order, one per
                ' line. A constant with any other value would leave a slot at the zero from ReDim
                ' or overwrite a neighbour. By the 50 + 10 * i pattern, the slot after index 9
                ' holds 150.
                Y1(ROCK_TYPE_Dolerite) = 150
                ' Option Strict Off lets these constants convert to an array index implicitly,
                ' whatever numeric type they are declared with. An index outside 0 to 50 throws
                ' IndexOutOfRangeException at this point. By then ReDim has already replaced the
                ' caller's arrays, so a caller that catches the exception is left holding a partly
                ' filled pair.
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                ' Gypsum is the 27th named constant in this run. Under the 10-to-36 layout it
                ' lands on index 36, and 50 + 10 × 36 gives the 410 written here.
                Y1(ROCK_Type_Gypsum) = 410

                ' Plain numeric indices resume at 37. This assumes the last named constant above
                ' is 36.
                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                ' Index 50 is the last slot the ReDim made, so 550 is the top of the Y1 grid in
                ' every case. With MyU = 2, Y1 is never scaled and still ends at 550.
                Y1(50) = 550

                ' In every case X1 rises strictly with the index, and at any fixed index it grows
                ' with DR. Index 0, for example, holds 3.699, 4.371, 5.804, 7.55, 9.515, 12.195,
                ' 15.273, 20.44 and 27.203 for DR 0.2 to 1.0. Both orders hold across all nine
                ' tables.
                X1(0) = 3.699

                ' Steps between neighbouring X1 values shrink along the table. From 3.699 to 3.939
                ' the step is 0.240, while the final step, 8.389 to 8.442, is 0.053. Equal 10-unit
                ' steps in Y1 thus bring smaller and smaller gains in X1 as Y1 grows.
                X1(1) = 3.939

                X1(2) = 4.153

                X1(3) = 4.349

                X1(4) = 4.528

                X1(5) = 4.696

                X1(6) = 4.852

                ' 5.0 is the same Double as 5. The trailing zero changes neither the stored value
                ' nor its scaled result, which is 5000 when MyU = 2.
                X1(7) = 5.0

                X1(8) = 5.139

                X1(9) = 5.272

                ' X1 reuses the Y1 index constants in the same order, so each X1 value sits beside
                ' the Y1 value written with the same name. If Dolerite is 10, then 5.399 pairs
                ' with 150 and becomes 5399 after scaling.
                X1(ROCK_TYPE_Dolerite) = 5.399
                X1(ROCK_TYPE_Diabase) = 5.52
                X1(ROCK_TYPE_Rhyolite) = 5.636
                X1(ROCK_TYPE_amphibole) = 5.748
                X1(ROCK_TYPE_gabbro) = 5.856
                X1(ROCK_TYPE_gneiss) = 5.96
                X1(ROCK_TYPE_granite) = 6.061
                X1(ROCK_TYPE_Rorite) = 6.159
                X1(ROCK_TYPE_QuartzDiorite) = 6.254
                X1(ROCK_TYPE_WoodbineShale) = 6.346
                X1(ROCK_TYPE_Conglomerate) = 6.436
                X1(ROCK_TYPE_Breccia) = 6.524
                X1(ROCK_TYPE_Dolomite) = 6.609
                X1(ROCK_TYPE_Chalk) = 6.692
                X1(ROCK_TYPE_Schist) = 6.773
                X1(ROCK_TYPE_Phyllite) = 6.853
                X1(ROCK_TYPE_Migmatite) = 6.931
                X1(ROCK_TYPE_Basalt) = 7.007
                X1(ROCK_TYPE_Dacite) = 7.081
                X1(ROCK_TYPE_Tuff) = 7.154
                X1(ROCK_TYPE_Obsidian) = 7.226
                X1(ROCK_TYPE_Pumice) = 7.297
                X1(ROCK_TYPE_Peridotite) = 7.366
                X1(ROCK_TYPE_Syenite) = 7.434
                ' Worked pair: under the 10-to-36 layout Diorite is index 34. This 7.5 therefore
                ' sits beside Y1 = 390 and leaves as 7500 and 390 when MyU = 2.
                X1(ROCK_TYPE_Diorite) = 7.5
                X1(ROCK_TYPE_Amphibolite) = 7.566
                X1(ROCK_Type_Gypsum) = 7.63

                X1(37) = 7.694
                X1(38) = 7.757
                X1(39) = 7.818
                X1(40) = 7.879
                X1(41) = 7.939
                X1(42) = 7.998
                X1(43) = 8.056
                X1(44) = 8.113
                X1(45) = 8.17

                X1(46) = 8.226
                X1(47) = 8.281
                X1(48) = 8.335
                X1(49) = 8.389
                ' This closes the DR = 0.2 column. Across the whole table X1 grows by a factor of
                ' about 2.28, from 3.699 to 8.442, while Y1 grows elevenfold, from 50 to 550.
                X1(50) = 8.442


            ' For DR = 0.3, X1 spans 4.371 to 11.226. When MyU = 2, X1(0) leaves as 4371.
            Case 0.3


                ' Each case writes its own full copy of the Y1 grid rather than sharing one. A
                ' change to the grid has to be made in all nine cases, or the columns would no
                ' longer line up at equal Y1 values.
                ReDim Y1(50)
                ReDim X1(50)
                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR[ dg/m3]=0.3
                X1(0) = 4.371

                ' For DR = 0.3 the first step is 0.324 (4.371 to 4.695) and the last is 0.081
                ' (11.145 to 11.226). This is the same flattening seen at DR = 0.2, only on larger
                ' numbers.
                X1(1) = 4.695

                X1(2) = 4.989

                X1(3) = 5.258

                X1(4) = 5.508

                X1(5) = 5.741

                X1(6) = 5.96

                X1(7) = 6.167

                X1(8) = 6.365

                X1(9) = 6.553

                X1(ROCK_TYPE_Dolerite) = 6.733
                X1(ROCK_TYPE_Diabase) = 6.906
                X1(ROCK_TYPE_Rhyolite) = 7.073
                X1(ROCK_TYPE_amphibole) = 7.234
                ' Under the 10-to-36 layout gabbro is index 14, with Y1 = 190. The 7.39 here sits
                ' between the 5.856 of DR = 0.2 and the 9.909 of DR = 0.4 at that index.
                X1(ROCK_TYPE_gabbro) = 7.39
                X1(ROCK_TYPE_gneiss) = 7.54
                X1(ROCK_TYPE_granite) = 7.686
                X1(ROCK_TYPE_Rorite) = 7.828
                X1(ROCK_TYPE_QuartzDiorite) = 7.966
                X1(ROCK_TYPE_WoodbineShale) = 8.101
                X1(ROCK_TYPE_Conglomerate) = 8.232
                X1(ROCK_TYPE_Breccia) = 8.36
                X1(ROCK_TYPE_Dolomite) = 8.485
                X1(ROCK_TYPE_Chalk) = 8.607
                X1(ROCK_TYPE_Schist) = 8.727
                X1(ROCK_TYPE_Phyllite) = 8.844
                X1(ROCK_TYPE_Migmatite) = 8.959
                X1(ROCK_TYPE_Basalt) = 9.072
                X1(ROCK_TYPE_Dacite) = 9.182
                X1(ROCK_TYPE_Tuff) = 9.291
                X1(ROCK_TYPE_Obsidian) = 9.397
                X1(ROCK_TYPE_Pumice) = 9.502
                X1(ROCK_TYPE_Peridotite) = 9.605
                X1(ROCK_TYPE_Syenite) = 9.706
                X1(ROCK_TYPE_Diorite) = 9.806
                X1(ROCK_TYPE_Amphibolite) = 9.904
                ' 10.001 is the first X1 above 10 in this column. Under the 10-to-36 layout it is
                ' index 36, so after the factor of 1000 it reads 10001 at Y1 = 410.
                X1(ROCK_Type_Gypsum) = 10.001

                X1(37) = 10.096
                X1(38) = 10.19
                X1(39) = 10.282
                X1(40) = 10.374
                X1(41) = 10.464
                X1(42) = 10.553
                X1(43) = 10.64
                X1(44) = 10.727
                X1(45) = 10.813

                X1(46) = 10.897
                X1(47) = 10.981
                X1(48) = 11.063
                X1(49) = 11.145
                X1(50) = 11.226

            ' DR = 0.4 covers 5.804 to 15.168. X1 and Y1 are ReDimmed in a different order than in
            ' the first two cases. This has no effect, since both arrays are rebuilt before any
            ' use.
            Case 0.4

                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR=0.4
                X1(0) = 5.804

                X1(1) = 6.244

                X1(2) = 6.642

                ' 7.007 is also the Basalt entry of the DR = 0.2 table. There it sits at Y1 = 320
                ' under the 10-to-36 layout, against Y1 = 80 here, so a denser column reaches the
                ' same X1 at a much smaller Y1.
                X1(3) = 7.007

                X1(4) = 7.345

                X1(5) = 7.662

                X1(6) = 7.96

                X1(7) = 8.243

                X1(8) = 8.511

                X1(9) = 8.768

                X1(ROCK_TYPE_Dolerite) = 9.013
                X1(ROCK_TYPE_Diabase) = 9.249
                X1(ROCK_TYPE_Rhyolite) = 9.477
                X1(ROCK_TYPE_amphibole) = 9.696
                X1(ROCK_TYPE_gabbro) = 9.909
                X1(ROCK_TYPE_gneiss) = 10.114
                X1(ROCK_TYPE_granite) = 10.314
                X1(ROCK_TYPE_Rorite) = 10.508
                X1(ROCK_TYPE_QuartzDiorite) = 10.697
                ' Under the 10-to-36 layout this 10.881 is index 19, with Y1 = 240. The same slot
                ' holds 6.346 for DR = 0.2 and 14.009 for DR = 0.5, so the rise with DR holds here
                ' too.
                X1(ROCK_TYPE_WoodbineShale) = 10.881

                X1(ROCK_TYPE_Conglomerate) = 11.06
                X1(ROCK_TYPE_Breccia) = 11.235
                X1(ROCK_TYPE_Dolomite) = 11.406
                X1(ROCK_TYPE_Chalk) = 11.574
                X1(ROCK_TYPE_Schist) = 11.738
                X1(ROCK_TYPE_Phyllite) = 11.898
                X1(ROCK_TYPE_Migmatite) = 12.055
                X1(ROCK_TYPE_Basalt) = 12.21
                X1(ROCK_TYPE_Dacite) = 12.361
                X1(ROCK_TYPE_Tuff) = 12.51
                X1(ROCK_TYPE_Obsidian) = 12.656
                X1(ROCK_TYPE_Pumice) = 12.8
                X1(ROCK_TYPE_Peridotite) = 12.941
                X1(ROCK_TYPE_Syenite) = 13.08
                X1(ROCK_TYPE_Diorite) = 13.217
                X1(ROCK_TYPE_Amphibolite) = 13.351
                X1(ROCK_Type_Gypsum) = 13.484

                X1(37) = 13.615
                X1(38) = 13.744
                X1(39) = 13.871
                ' 13.997 at index 40 pairs with Y1 = 450. With MyU = 2 that pair leaves as 13997
                ' and 450.
                X1(40) = 13.997
                X1(41) = 14.12
                X1(42) = 14.243
                X1(43) = 14.363
                X1(44) = 14.482
                X1(45) = 14.6

                X1(46) = 14.716
                X1(47) = 14.831
                X1(48) = 14.945
                X1(49) = 15.057
                ' This ends the DR = 0.4 column. From index 0 to 50, X1 grows about 2.61 times,
                ' from 5.804 to 15.168, compared with about 2.28 times for DR = 0.2.
                X1(50) = 15.168

            ' DR = 0.5 spans 7.55 to 19.424. Worked example: X1(5) = 9.921 pairs with Y1(5) = 100.
            ' When MyU = 2 they leave as 9921 and 100.
            Case 0.5

                ' Both arrays are rebuilt here too. A caller that passed in longer or shorter
                ' arrays always gets back 51-entry ones whenever DR matches one of the nine
                ' literals.
                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR= 0.5
                X1(0) = 7.55

                X1(1) = 8.112

                X1(2) = 8.62

                X1(3) = 9.086

                X1(4) = 9.518

                X1(5) = 9.921

                X1(6) = 10.301

                X1(7) = 10.66

                X1(8) = 11.002

                X1(9) = 11.328

                X1(ROCK_TYPE_Dolerite) = 11.64
                X1(ROCK_TYPE_Diabase) = 11.94
                X1(ROCK_TYPE_Rhyolite) = 12.229
                X1(ROCK_TYPE_amphibole) = 12.507
                X1(ROCK_TYPE_gabbro) = 12.777
                X1(ROCK_TYPE_gneiss) = 13.038
                X1(ROCK_TYPE_granite) = 13.291
                X1(ROCK_TYPE_Rorite) = 13.537
                X1(ROCK_TYPE_QuartzDiorite) = 13.776
                X1(ROCK_TYPE_WoodbineShale) = 14.009
                X1(ROCK_TYPE_Conglomerate) = 14.236
                X1(ROCK_TYPE_Breccia) = 14.458
                X1(ROCK_TYPE_Dolomite) = 14.674
                X1(ROCK_TYPE_Chalk) = 14.886
                X1(ROCK_TYPE_Schist) = 15.094
                X1(ROCK_TYPE_Phyllite) = 15.297
                X1(ROCK_TYPE_Migmatite) = 15.496
                X1(ROCK_TYPE_Basalt) = 15.691
                X1(ROCK_TYPE_Dacite) = 15.882
                X1(ROCK_TYPE_Tuff) = 16.07
                X1(ROCK_TYPE_Obsidian) = 16.255
                X1(ROCK_TYPE_Pumice) = 16.436
                X1(ROCK_TYPE_Peridotite) = 16.615
                X1(ROCK_TYPE_Syenite) = 16.79
                X1(ROCK_TYPE_Diorite) = 16.963
                X1(ROCK_TYPE_Amphibolite) = 17.133
                X1(ROCK_Type_Gypsum) = 17.301

                X1(37) = 17.466
                X1(38) = 17.628
                X1(39) = 17.789
                X1(40) = 17.947
                X1(41) = 18.103
                X1(42) = 18.257
                X1(43) = 18.409
                X1(44) = 18.56
                X1(45) = 18.708

                X1(46) = 18.854
                X1(47) = 18.999
                X1(48) = 19.142
                X1(49) = 19.284
                ' This is the last DR = 0.5 entry. The factor of 1000 turns it into 19424 at Y1 =
                ' 550 when MyU = 2, and the column has grown about 2.57 times since index 0.
                X1(50) = 19.424

            ' DR = 0.6 spans 9.515 to 26.206, roughly three times the DR = 0.2 values at the same
            ' index.
            Case 0.6

                ' The sub never blends two columns. A DR between two literals, such as 0.55, is
                ' handled only by the Case Else exit, with the caller's arrays left as they were.
                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550


                'DR=.6
                X1(0) = 9.515

                ' DR = 0.6 starts with a step of 0.762 (9.515 to 10.277) and ends with one of
                ' 0.202 (26.004 to 26.206).
                X1(1) = 10.277

                X1(2) = 10.969

                X1(3) = 11.605

                X1(4) = 12.197

                X1(5) = 12.753

                X1(6) = 13.277

                X1(7) = 13.774

                X1(8) = 14.247

                X1(9) = 14.701

                X1(ROCK_TYPE_Dolerite) = 15.135
                X1(ROCK_TYPE_Diabase) = 15.554
                X1(ROCK_TYPE_Rhyolite) = 15.957
                X1(ROCK_TYPE_amphibole) = 16.347
                X1(ROCK_TYPE_gabbro) = 16.725
                X1(ROCK_TYPE_gneiss) = 17.092
                X1(ROCK_TYPE_granite) = 17.448
                X1(ROCK_TYPE_Rorite) = 17.794
                X1(ROCK_TYPE_QuartzDiorite) = 18.131
                X1(ROCK_TYPE_WoodbineShale) = 18.46

                X1(ROCK_TYPE_Conglomerate) = 18.781
                X1(ROCK_TYPE_Breccia) = 19.095
                X1(ROCK_TYPE_Dolomite) = 19.402
                X1(ROCK_TYPE_Chalk) = 19.702
                X1(ROCK_TYPE_Schist) = 19.997
                X1(ROCK_TYPE_Phyllite) = 20.285
                X1(ROCK_TYPE_Migmatite) = 20.568
                X1(ROCK_TYPE_Basalt) = 20.846
                X1(ROCK_TYPE_Dacite) = 21.119
                X1(ROCK_TYPE_Tuff) = 21.387
                X1(ROCK_TYPE_Obsidian) = 21.65
                X1(ROCK_TYPE_Pumice) = 21.91
                X1(ROCK_TYPE_Peridotite) = 22.165
                X1(ROCK_TYPE_Syenite) = 22.416
                X1(ROCK_TYPE_Diorite) = 22.663
                X1(ROCK_TYPE_Amphibolite) = 22.907
                X1(ROCK_Type_Gypsum) = 23.147

                X1(37) = 23.384
                X1(38) = 23.618
                X1(39) = 23.848
                X1(40) = 24.076
                X1(41) = 24.3
                X1(42) = 24.522
                X1(43) = 24.741
                X1(44) = 24.958
                X1(45) = 25.172

                X1(46) = 25.383
                X1(47) = 25.592
                X1(48) = 25.799
                X1(49) = 26.004
                ' After the factor of 1000, this last DR = 0.6 entry reads 26206 at Y1 = 550 when
                ' MyU = 2.
                X1(50) = 26.206

            ' DR = 0.7 spans 12.195 to 35.288.
            Case 0.7

                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR=0.7
                X1(0) = 12.195

                ' The first step grows with DR across the nine columns: 0.240, 0.324, 0.440,
                ' 0.562, 0.762, then 1.026 here, then 1.363, 1.815 and 2.419.
                X1(1) = 13.221

                X1(2) = 14.156

                X1(3) = 15.018

                X1(4) = 15.823

                X1(5) = 16.579

                X1(6) = 17.294

                X1(7) = 17.974

                X1(8) = 18.623

                X1(9) = 19.245

                X1(ROCK_TYPE_Dolerite) = 19.842
                X1(ROCK_TYPE_Diabase) = 20.418
                X1(ROCK_TYPE_Rhyolite) = 20.974
                X1(ROCK_TYPE_amphibole) = 21.512
                X1(ROCK_TYPE_gabbro) = 22.033
                X1(ROCK_TYPE_gneiss) = 22.54
                X1(ROCK_TYPE_granite) = 23.033
                X1(ROCK_TYPE_Rorite) = 23.512
                X1(ROCK_TYPE_QuartzDiorite) = 23.98
                X1(ROCK_TYPE_WoodbineShale) = 24.436

                ' Under the 10-to-36 layout this is index 20, with Y1 = 250. After scaling with
                ' MyU = 2 the pair is 24882 and 250.
                X1(ROCK_TYPE_Conglomerate) = 24.882
                X1(ROCK_TYPE_Breccia) = 25.319
                X1(ROCK_TYPE_Dolomite) = 25.746
                X1(ROCK_TYPE_Chalk) = 26.164
                X1(ROCK_TYPE_Schist) = 26.574
                X1(ROCK_TYPE_Phyllite) = 26.976
                X1(ROCK_TYPE_Migmatite) = 27.371
                X1(ROCK_TYPE_Basalt) = 27.759
                X1(ROCK_TYPE_Dacite) = 28.14
                X1(ROCK_TYPE_Tuff) = 28.514
                X1(ROCK_TYPE_Obsidian) = 28.883
                X1(ROCK_TYPE_Pumice) = 29.246
                X1(ROCK_TYPE_Peridotite) = 29.603
                X1(ROCK_TYPE_Syenite) = 29.955
                X1(ROCK_TYPE_Diorite) = 30.302
                X1(ROCK_TYPE_Amphibolite) = 30.644
                X1(ROCK_Type_Gypsum) = 30.981

                X1(37) = 31.313
                X1(38) = 31.641
                X1(39) = 31.965
                X1(40) = 32.285
                X1(41) = 32.601
                X1(42) = 32.913
                X1(43) = 33.222
                X1(44) = 33.527
                X1(45) = 33.828

                X1(46) = 34.126
                X1(47) = 34.421
                X1(48) = 34.713
                X1(49) = 35.002
                ' This is the last DR = 0.7 entry. Its final step, 35.002 to 35.288, is 0.286, a
                ' little over a quarter of the column's first step of 1.026.
                X1(50) = 35.288



            ' DR = 0.8 spans 15.273 to 47.003.
            Case 0.8

                ' Like every matched case, this one starts from zero-filled arrays. The result
                ' therefore never depends on what X1 or Y1 held on entry.
                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR=0.8
                X1(0) = 15.273

                ' For DR = 0.8 the first step is 1.363 (15.273 to 16.636). The last step, 46.6 to
                ' 47.003, is 0.403.
                X1(1) = 16.636

                X1(2) = 17.882

                X1(3) = 19.038

                X1(4) = 20.118

                X1(5) = 21.137

                X1(6) = 22.103

                X1(7) = 23.023

                X1(8) = 23.903

                X1(9) = 24.748

                X1(ROCK_TYPE_Dolerite) = 25.562
                X1(ROCK_TYPE_Diabase) = 26.347
                X1(ROCK_TYPE_Rhyolite) = 27.107
                X1(ROCK_TYPE_amphibole) = 27.843
                X1(ROCK_TYPE_gabbro) = 28.558
                X1(ROCK_TYPE_gneiss) = 29.253
                X1(ROCK_TYPE_granite) = 29.93
                X1(ROCK_TYPE_Rorite) = 30.589
                X1(ROCK_TYPE_QuartzDiorite) = 31.234
                X1(ROCK_TYPE_WoodbineShale) = 31.863
                X1(ROCK_TYPE_Conglomerate) = 32.479
                X1(ROCK_TYPE_Breccia) = 33.081
                X1(ROCK_TYPE_Dolomite) = 33.672
                X1(ROCK_TYPE_Chalk) = 34.251
                X1(ROCK_TYPE_Schist) = 34.819
                X1(ROCK_TYPE_Phyllite) = 35.377
                X1(ROCK_TYPE_Migmatite) = 35.925
                X1(ROCK_TYPE_Basalt) = 36.463
                X1(ROCK_TYPE_Dacite) = 36.993
                X1(ROCK_TYPE_Tuff) = 37.515
                X1(ROCK_TYPE_Obsidian) = 38.028
                X1(ROCK_TYPE_Pumice) = 38.533
                X1(ROCK_TYPE_Peridotite) = 39.032
                X1(ROCK_TYPE_Syenite) = 39.523
                X1(ROCK_TYPE_Diorite) = 40.007
                X1(ROCK_TYPE_Amphibolite) = 40.485
                X1(ROCK_Type_Gypsum) = 40.956

                X1(37) = 41.421
                X1(38) = 41.881
                X1(39) = 42.334
                X1(40) = 42.783
                X1(41) = 43.226
                X1(42) = 43.664
                X1(43) = 44.097
                X1(44) = 44.525
                X1(45) = 44.949

                X1(46) = 45.368
                X1(47) = 45.783
                X1(48) = 46.194
                ' 46.6 is the same Double as 46.600. After scaling it reads 46600 at Y1 = 540 when
                ' MyU = 2.
                X1(49) = 46.6
                X1(50) = 47.003

            ' DR = 0.9 spans 20.44 to 62.573.
            Case 0.9

                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR=0.9
                X1(0) = 20.44

                ' For DR = 0.9 the first step is 1.815 (20.44 to 22.255). The last step, 62.04 to
                ' 62.573, is 0.533.
                X1(1) = 22.255

                X1(2) = 23.914

                X1(3) = 25.452

                X1(4) = 26.89

                X1(5) = 28.245

                X1(6) = 29.529

                X1(7) = 30.753

                X1(8) = 31.923

                X1(9) = 33.046

                X1(ROCK_TYPE_Dolerite) = 34.127
                X1(ROCK_TYPE_Diabase) = 35.171
                X1(ROCK_TYPE_Rhyolite) = 36.18
                X1(ROCK_TYPE_amphibole) = 37.158
                X1(ROCK_TYPE_gabbro) = 38.107
                X1(ROCK_TYPE_gneiss) = 39.03
                X1(ROCK_TYPE_granite) = 39.929
                X1(ROCK_TYPE_Rorite) = 40.805
                X1(ROCK_TYPE_QuartzDiorite) = 41.66
                X1(ROCK_TYPE_WoodbineShale) = 42.496
                X1(ROCK_TYPE_Conglomerate) = 43.313
                X1(ROCK_TYPE_Breccia) = 44.113
                X1(ROCK_TYPE_Dolomite) = 44.896
                X1(ROCK_TYPE_Chalk) = 45.665
                X1(ROCK_TYPE_Schist) = 46.419
                X1(ROCK_TYPE_Phyllite) = 47.159
                X1(ROCK_TYPE_Migmatite) = 47.886
                ' Worked pair for DR = 0.9: under the 10-to-36 layout Basalt is index 27. This
                ' 48.6 therefore sits beside Y1 = 320 and leaves as 48600 and 320 with MyU = 2.
                X1(ROCK_TYPE_Basalt) = 48.6
                X1(ROCK_TYPE_Dacite) = 49.303
                X1(ROCK_TYPE_Tuff) = 49.995
                X1(ROCK_TYPE_Obsidian) = 50.676
                X1(ROCK_TYPE_Pumice) = 51.346
                X1(ROCK_TYPE_Peridotite) = 52.007
                X1(ROCK_TYPE_Syenite) = 52.658
                X1(ROCK_TYPE_Diorite) = 53.3
                X1(ROCK_TYPE_Amphibolite) = 53.933
                X1(ROCK_Type_Gypsum) = 54.558

                X1(37) = 55.175
                X1(38) = 55.784
                X1(39) = 56.386
                X1(40) = 56.98
                X1(41) = 57.568
                X1(42) = 58.148
                X1(43) = 58.722
                X1(44) = 59.29
                X1(45) = 59.852

                X1(46) = 60.407
                X1(47) = 60.957
                X1(48) = 61.501
                X1(49) = 62.04
                X1(50) = 62.573

            ' This case matches only a DR of exactly 1. X1 spans 27.203 to 83.398, which is about
            ' 7.4 times the DR = 0.2 value at index 0 and 9.9 times at index 50.
            Case 1.0

                ReDim X1(50)
                ReDim Y1(50)

                Y1(0) = 50

                Y1(1) = 60

                Y1(2) = 70

                Y1(3) = 80

                Y1(4) = 90

                Y1(5) = 100

                Y1(6) = 110

                Y1(7) = 120

                Y1(8) = 130

                Y1(9) = 140

                Y1(ROCK_TYPE_Dolerite) = 150
                Y1(ROCK_TYPE_Diabase) = 160
                Y1(ROCK_TYPE_Rhyolite) = 170
                Y1(ROCK_TYPE_amphibole) = 180
                Y1(ROCK_TYPE_gabbro) = 190
                Y1(ROCK_TYPE_gneiss) = 200
                Y1(ROCK_TYPE_granite) = 210
                Y1(ROCK_TYPE_Rorite) = 220
                Y1(ROCK_TYPE_QuartzDiorite) = 230
                Y1(ROCK_TYPE_WoodbineShale) = 240
                Y1(ROCK_TYPE_Conglomerate) = 250
                Y1(ROCK_TYPE_Breccia) = 260
                Y1(ROCK_TYPE_Dolomite) = 270
                Y1(ROCK_TYPE_Chalk) = 280
                Y1(ROCK_TYPE_Schist) = 290
                Y1(ROCK_TYPE_Phyllite) = 300
                Y1(ROCK_TYPE_Migmatite) = 310
                Y1(ROCK_TYPE_Basalt) = 320
                Y1(ROCK_TYPE_Dacite) = 330
                Y1(ROCK_TYPE_Tuff) = 340
                Y1(ROCK_TYPE_Obsidian) = 350
                Y1(ROCK_TYPE_Pumice) = 360
                Y1(ROCK_TYPE_Peridotite) = 370
                Y1(ROCK_TYPE_Syenite) = 380
                Y1(ROCK_TYPE_Diorite) = 390
                Y1(ROCK_TYPE_Amphibolite) = 400
                Y1(ROCK_Type_Gypsum) = 410

                Y1(37) = 420
                Y1(38) = 430
                Y1(39) = 440
                Y1(40) = 450
                Y1(41) = 460
                Y1(42) = 470
                Y1(43) = 480
                Y1(44) = 490
                Y1(45) = 500

                Y1(46) = 510
                Y1(47) = 520
                Y1(48) = 530
                Y1(49) = 540
                Y1(50) = 550

                'DR=1
                X1(0) = 27.203

                ' In the DR = 1.0 column the first step is 2.419 (27.203 to 29.622). The last
                ' step, 82.686 to 83.398, is 0.712.
                X1(1) = 29.622

                X1(2) = 31.834

                X1(3) = 33.883

                ' 35.8 at index 4 pairs with Y1 = 90. With MyU = 2 the pair leaves as 35800 and
                ' 90.
                X1(4) = 35.8

                X1(5) = 37.606

                X1(6) = 39.319

                X1(7) = 40.95

                X1(8) = 42.51

                X1(9) = 44.008

                X1(ROCK_TYPE_Dolerite) = 45.449
                X1(ROCK_TYPE_Diabase) = 46.841
                X1(ROCK_TYPE_Rhyolite) = 48.186
                X1(ROCK_TYPE_amphibole) = 49.491
                X1(ROCK_TYPE_gabbro) = 50.757
                X1(ROCK_TYPE_gneiss) = 51.988
                X1(ROCK_TYPE_granite) = 53.186
                X1(ROCK_TYPE_Rorite) = 54.355
                X1(ROCK_TYPE_QuartzDiorite) = 55.496
                X1(ROCK_TYPE_WoodbineShale) = 56.61
                ' Under the 10-to-36 layout this 57.7 is index 20, with Y1 = 250. That is more
                ' than double the 24.882 that DR = 0.7 holds at the same slot.
                X1(ROCK_TYPE_Conglomerate) = 57.7
                X1(ROCK_TYPE_Breccia) = 58.767
                X1(ROCK_TYPE_Dolomite) = 59.813
                X1(ROCK_TYPE_Chalk) = 60.837
                X1(ROCK_TYPE_Schist) = 61.843
                X1(ROCK_TYPE_Phyllite) = 62.83
                X1(ROCK_TYPE_Migmatite) = 63.8
                X1(ROCK_TYPE_Basalt) = 64.754
                X1(ROCK_TYPE_Dacite) = 65.691
                X1(ROCK_TYPE_Tuff) = 66.614
                X1(ROCK_TYPE_Obsidian) = 67.522
                X1(ROCK_TYPE_Pumice) = 68.417
                X1(ROCK_TYPE_Peridotite) = 69.298
                X1(ROCK_TYPE_Syenite) = 70.167
                X1(ROCK_TYPE_Diorite) = 71.024
                X1(ROCK_TYPE_Amphibolite) = 71.869
                X1(ROCK_Type_Gypsum) = 72.703

                X1(37) = 73.526
                X1(38) = 74.339
                X1(39) = 75.142
                X1(40) = 75.935
                X1(41) = 76.718
                X1(42) = 77.493
                X1(43) = 78.259
                X1(44) = 79.017
                X1(45) = 79.766

                X1(46) = 80.507
                X1(47) = 81.241
                X1(48) = 81.967
                X1(49) = 82.686
                ' Given the orders noted for X1 across index and DR, 83.398 is the largest table
                ' value in the sub. Scaled to 83398 at Y1 = 550, it is the highest X1 returned
                ' when MyU = 2.
                X1(50) = 83.398
            ' Exiting here also skips the scaling loop and the MyU branch. DetermineUnitConvertor
            ' is therefore not called when DR has no table.
            Case Else
                Exit Sub
        End Select

        'convert to N/m
        For i = 0 To X1.GetUpperBound(0)
            ' Only X1 is multiplied by 1000, and Y1 keeps its table values. For example, X1(0) =
            ' 27.203 for DR = 1.0 becomes 27203. Every matched case builds fresh arrays, so this
            ' factor is applied once per call. An unmatched DR never reaches this loop.
            X1(i) *= 1000
        Next


        ' MyU = 2 is the system the values are already in. No conversion object is built, and the
        ' arrays leave as N/m after the step above.
        If MyU <> 2 Then 'stored as N/m
            ' The source is always UnitConvert(1) and the target is UnitConvert(MyU - 1). MyU = 2
            ' would therefore map onto the source entry itself, and any other MyU picks a
            ' different entry. MyU - 1 must name an existing entry.
            dum = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyU - 1))
            ' The loop bound comes from X1 alone, and Y1 is read with the same i. Y1 must
            ' therefore be at least as long as X1, and every case makes both 51 long.
            For i = 0 To X1.GetUpperBound(0)
                ' X1 and Y1 take the same factor, dum.S, at every index.
                X1(i) *= dum.S
                ' Both arrays share one factor, so the ratio between them survives the conversion.
                ' For DR = 0.5 at index 5, X1 = 9921 × S and Y1 = 100 × S still give a ratio of
                ' 99.21. Only calls with MyU other than 2 reach this line.
                Y1(i) *= dum.S
            Next

        End If
    End Sub

End Module
