' Fills a Soil instance with preset geotechnical parameters chosen by an integer known-soil code,
' and also provides a soil-type name lookup and an organic clay/peat preset. Codes 1 to 18 each
' assign a hard-coded set of values: strength, stiffness, index properties, consolidation,
' permeability and lateral-load parameters. Each literal is scaled into the project's unit system
' through a UnitConversion from DetermineUnitConvertor. Codes 19 up to ASTMcode_SM are instead
' built by the Dingo importer and copied onto this instance. After the chosen branch, shared
' fallbacks fill zero permeabilities and a zero Eu. The drained/undrained flags set by the
' hand-written branches then decide the analysis mode before ResetSoilsToRankine runs. A field
' that a branch does not assign keeps whatever the instance held before, so the result depends on
' prior state as well as on the code.
Partial Module MODsoils
    Partial Public Class Soil
        ''' <summary>
        ''' Upper bound of the importer range: codes 19 through 53 are built from importer codes
        ''' rather than from hand-written values in this file.
        ''' </summary>
        Public Const ASTMcode_SM As Integer = 53

        ''' <summary>
        ''' Picks one branch by code, writes parameters onto this instance, then applies the shared
        ''' fallbacks and the drainage decision. MyI supplies only UnitSystem, the target of every
        ''' conversion. A code of 0, a negative code or a code above 53 matches no branch. The soil
        ''' then keeps its values apart from the Kx/Kz/Eu fallbacks, and the drainage block does
        ''' nothing because its local flags stay False. Neither ByRef argument is written back.
        ''' </summary>
        Public Sub SetParametersFromKnownSoil(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyKnownSoilType As Integer)

            ' These locals shadow the instance members of the same names. Branches set only the
            ' locals, and the block at the end copies the outcome onto Me.IsDrained and
            ' Me.IsUndrained explicitly.
            Dim IsUndrained As Boolean = False
            Dim IsDrained As Boolean = False
            Dim MyTmpKnownSoil As Integer

            MyTmpKnownSoil = MyKnownSoilType

            If MyTmpKnownSoil = 3 Then
                Dim myu As UnitConversion
                ' Code 3, code 8 and the importer path use a convertor built with 2 as its first
                ' argument; every other hand-written branch uses 1. The literals in each branch
                ' are therefore written in the units that convertor reads from, which is why code
                ' 3 has a Pref of 100 where most branches have 2.0.
                myu = DetermineUnitConvertor(2, MyI.UnitSystem)
                IsDrained = True
                FR = 27
                FRcv = 27
                FRpeak = 22
                ' Every hand-written branch sets the local IsDrained to True. Whether IsUndrained
                ' is also True decides the final mode, and undrained wins when both are set.
                IsUndrained = True
                OCR = 1.2
                nOCR = 0.75
                v = 0.35
                rEur = 4.5
                ' Each quantity family has its own factor and rounding digits from the same
                ' convertor: g/rg for unit weights, c/rc for strengths, S/rS for moduli and
                ' pressures.
                gd = Math.Round(14 * myu.g, myu.rg)
                gt = Math.Round(16 * myu.g, myu.rg)
                Su = Math.Round(20 * myu.c, myu.rc)
                Pref = Math.Round(100 * myu.S, myu.rS)
                E = Math.Round(2500 * myu.S, myu.rS)
                Go = Math.Round(6000 * myu.S, myu.rS)
                ' Eoed scales E by OCR to the 0.6 power, reading OCR as already set. With OCR 1.2
                ' the factor is about 1.1156, so an E of 2500 with a stress factor of 1 gives
                ' roughly 2789.
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 3 'see codes at form1 in picture box used for checking
                PIindex = 50
                LLlimit = 90.0#
                PLlimit = 30.0#
                e0 = 1.8#
                Cc = 0.35#
                Cr = 0.05#
                ' Permeabilities are velocities, so they scale once by the length factor. Rounding
                ' to 10 decimals keeps values near 1E-9 but turns anything below 5E-11 into zero.
                Kx = Math.Round(0.000000005 * myu.L, 10)
                Kz = Math.Round(0.000000002 * myu.L, 10)

                ' Cv has units of length squared over time, so the length factor is squared. With
                ' a factor of 1 this gives 1.44 × 0.0072 = 0.010368, rounded to 0.0104.
                Cv = Math.Round(1.44 * 0.0072 * myu.L ^ 2, 4)
                g70 = 0.0012#
                PYmodel = 6
                e50 = 0.04#
                ' Bond scales by the PR factor but is rounded with the rfc digit count.
                Bond = Math.Round(5 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 2 Then
                'soft to stiif clay highly plastic
                'http://www.earthsci.org/Courses/GEOL232/engineering_preperties.html

                Dim myu As UnitConversion
                ' Same parameter set as code 3 but with literals read through convertor 1, for
                ' example a Pref of 2.0 and an E of 250.
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 25
                FRcv = 25
                FRpeak = 20
                IsUndrained = True
                OCR = 1.2
                nOCR = 0.75
                v = 0.35
                rEur = 4.0#
                gd = Math.Round(95 * myu.g, myu.rg)
                gt = Math.Round(100 * myu.g, myu.rg)
                Su = Math.Round(400 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(250 * myu.S, myu.rS)
                Go = Math.Round(600 * myu.S, myu.rS)
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 2 'see codes at form1 in picture box used for checking
                PIindex = 70
                LLlimit = 110.0#
                PLlimit = 40.0#
                e0 = 2.0#
                Cc = 0.5#
                Cr = 0.07#
                ' At 3.28E-11 this value sits below the 10-decimal cutoff, so these two lines
                ' round to 15 decimals instead.
                Kx = Math.Round(3.2808398950131233E-11 * myu.L, 15)
                Kz = Math.Round(1.6404199475065617E-11 * myu.L, 15)
                Cv = Math.Round(0.046512000000000005 * myu.L ^ 2, 4)
                g70 = 0.0015#
                PYmodel = 6
                e50 = 0.04#
                Bond = Math.Round(1 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 1 Then
                'https://geotechdata.info/parameter/undrained-shear-strenght
                'OCR=1.25 and 2.5 from Aydogan et al 2011
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 33
                FRcv = 33
                FRpeak = 21.5
                IsUndrained = True
                ' Only codes 1, 7, 8, 13 and 14 assign c; the other branches leave c at whatever
                ' the soil already held.
                c = 0.0#
                OCR = 1.0#
                nOCR = 0.8
                gd = Math.Round(117 * myu.g, myu.rg)
                ' Total unit weight is set equal to dry unit weight here and in most later
                ' branches, so both share the same converted value.
                gt = gd
                Su = Math.Round(1000 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(575 * myu.S, myu.rS)
                Go = 2000
                SoilType = 1
                Model = 1
                KnownSoilType = 1 'see codes at form1 in picture box used for checking
                ' OCR is raised from 1.0 to 1.1 before Eoed is computed on the next line, so Eoed
                ' uses 1.1. That gives 1.1^0.6 ≈ 1.0589, or about 609 from an E of 575 when the
                ' stress factor is 1.
                OCR = 1.1  '1.25 for Dr=50%
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                m = 0.8#
                v = 0.2#
                rEur = 5.0#
                PIindex = 30
                LLlimit = 50.0#
                PLlimit = 20.0#
                ' su/sigmav'=0.22   PL= 35.5+0.37 PI 
                'http://site.iugs.org/ebooks/IC/IC168/IC168.html
                fClaySVEslope = 0.22
                e0 = 1.02#
                Cc = 0.2#
                Cr = 0.03#
                Kx = Math.Round(1.4468503937007876E-09 * myu.L, 10)
                Kz = Math.Round(1.167979002624672E-09 * myu.L, 10)
                Cv = Math.Round(0.72744768 * myu.L ^ 2, 4)
                g70 = 0.001#
                Go = Math.Round(1200 * myu.S, myu.rS)
                PYmodel = 6
                e50 = 0.02#
                Bond = Math.Round(5 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 7 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 33
                FRcv = 33
                FRpeak = 21.5
                IsUndrained = True
                nOCR = 0.8
                gd = Math.Round(120 * myu.g, myu.rg)
                gt = gd
                ' Code 7 sets both a cohesion c and a much larger Su, whereas most clay branches
                ' set only Su.
                c = Math.Round(200 * myu.c, myu.rc)
                Su = Math.Round(3000 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(575 * myu.S, myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 7 'see codes at form1 in picture box used for checking
                ' OCR 3 is assigned before Eoed reads it: 3^0.6 ≈ 1.933, so an E of 575 gives
                ' about 1112 when the stress factor is 1.
                OCR = 3.0#
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                m = 0.8#
                v = 0.2#
                rEur = 5.0#
                PIindex = 30
                LLlimit = 50.0#
                PLlimit = 20.0#
                e0 = 1.02#
                Cc = 0.2#
                Cr = 0.03#
                'mt2yr
                Kx = Math.Round(4.52755905511811E-08 * myu.L, 10)  'mt/s
                Kz = Math.Round(1.3349737532808398E-08 * myu.L, 10)
                Cv = Math.Round(0.72744768 * myu.L ^ 2, 4)
                Go = Math.Round(1000 * myu.S, myu.rS)
                g70 = 0.0006#
                PYmodel = 4
                e50 = 0.001#
                Bond = Math.Round(10 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 8 Then
                Dim myu As UnitConversion
                ' Like code 3, this branch reads its literals through convertor 2.
                myu = DetermineUnitConvertor(2, MyI.UnitSystem)
                IsDrained = True
                FR = 26
                FRcv = 26
                FRpeak = 20
                IsUndrained = True
                ' The high OCR feeds Eoed below: 5^0.6 ≈ 2.627, so an E of 45000 gives about
                ' 118,190 when the stress factor is 1.
                OCR = 5
                nOCR = 0.7
                v = 0.25
                rEur = 7
                gd = Math.Round(20 * myu.g, myu.rg)
                gt = gd
                c = Math.Round(5 * myu.c, myu.rc)
                Su = Math.Round(150 * myu.c, myu.rc)
                Pref = Math.Round(100 * myu.S, myu.rS)
                E = Math.Round(45000 * myu.S, myu.rS)
                Go = Math.Round(50000 * myu.S, myu.rS)
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                m = 0.8#
                SoilType = 1
                Model = 1
                KnownSoilType = 8 'see codes at form1 in picture box used for checking

                PIindex = 40
                LLlimit = 70.0#
                PLlimit = 30.0#
                e0 = 0.9#
                Cc = 0.25#
                Cr = 0.03#
                Kx = Math.Round(0.000000001 * myu.L, 10)
                Kz = Math.Round(0.0000000005 * myu.L, 10)
                Cv = Math.Round(0.08639999999999999 * myu.L ^ 2, 4)
                g70 = 0.0008#
                PYmodel = 4
                e50 = 0.001#
                Bond = Math.Round(80 * myu.PR, myu.rfc)
                '!!!http://www.bgtu.ru/dostup/2012/1-2_2012/14-yuryev_3r.pdf Kx=  Kz=5.78E04,  Cv = 4,14E-06  Cr=5.85e-3
            ElseIf MyTmpKnownSoil = 9 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 24
                FRcv = 24
                FRpeak = 18
                IsUndrained = True
                OCR = 1.2
                nOCR = 0.75
                v = 0.25
                rEur = 4.5
                gd = Math.Round(107 * myu.g, myu.rg)
                gt = gd
                Su = Math.Round(600 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(138 * myu.S, myu.rS)
                Go = Math.Round(500 * myu.S, myu.rS)
                m = 1.0#
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 9 'see codes at form1 in picture box used for checking
                PIindex = 50
                LLlimit = 90
                PLlimit = 35
                e0 = 1.5
                Cc = 0.3
                Cr = 0.04
                Kx = Math.Round(3.2808398950131233E-09 * myu.L, 10)
                Kz = Math.Round(1.6404199475065616E-09 * myu.L, 10)
                Cv = Math.Round(0.139536 * myu.L ^ 2, 4)
                g70 = 0.0012#
                PYmodel = 6
                e50 = 0.03#
                Bond = Math.Round(1 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 11 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 27
                FRcv = 27
                FRpeak = 22
                IsUndrained = True
                OCR = 5.0#
                nOCR = 0.7
                v = 0.3
                rEur = 6
                gd = Math.Round(110 * myu.g, myu.rg)
                gt = gd
                Su = Math.Round(2000 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(800 * myu.S, myu.rS)
                Go = Math.Round(2500 * myu.S, myu.rS)
                ' Code 11 uses the square root of OCR instead of the 0.6 power: √5 ≈ 2.236, so an
                ' E of 800 gives about 1789.
                Eoed = Math.Round(E * Math.Pow(OCR, 0.5), myu.rS)
                m = 0.7#
                SoilType = 1
                Model = 1
                KnownSoilType = 11 'see codes at form1 in picture box used for checking
                PIindex = 40
                LLlimit = 70.0#
                PLlimit = 30.0#
                e0 = 1.1#
                Cc = 0.22#
                Cr = 0.03#
                Kx = Math.Round(6.561679790026247E-10 * myu.L, 10)  'mt/s
                Kz = Math.Round(3.2808398950131236E-10 * myu.L, 10)
                Cv = Math.Round(0.18604800000000002 * myu.L ^ 2, 4)
                g70 = 0.0007000000000000001
                PYmodel = 4
                e50 = 0.001#
                Bond = Math.Round(7 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 12 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 29
                FRcv = 29
                FRpeak = 25
                IsUndrained = True
                OCR = 3
                nOCR = 0.75
                v = 0.25
                rEur = 5
                gd = Math.Round(115 * myu.g, myu.rg)
                gt = gd
                Su = Math.Round(1200 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(600 * myu.S, myu.rS)
                Go = Math.Round(2000 * myu.S, myu.rS)
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                m = 0.7#
                SoilType = 1
                Model = 1
                KnownSoilType = 12 'see codes at form1 in picture box used for checking
                PIindex = 35
                LLlimit = 60.0#
                PLlimit = 25.0#
                e0 = 1.0#
                Cc = 0.2#
                Cr = 0.03#
                Kx = Math.Round(9.84251968503937E-10 * myu.L, 10)  'mt/s
                Kz = Math.Round(4.921259842519685E-10 * myu.L, 10)
                Cv = Math.Round(0.1674432 * myu.L ^ 2, 4)
                g70 = 0.0008#
                PYmodel = 4
                e50 = 0.003#
                Bond = Math.Round(2 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 13 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 32
                FRcv = 32
                FRpeak = 28
                ' Code 13 leaves IsUndrained False, so despite the Su set below, the end block
                ' selects drained mode with Coefh 1 and Coefv 0.
                IsUndrained = False
                OCR = 5
                nOCR = 0.7
                v = 0.3
                rEur = 6
                gd = Math.Round(125 * myu.g, myu.rg)
                gt = gd
                c = Math.Round(300 * myu.c, myu.rc)
                Su = Math.Round(3000 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(1200 * myu.S, myu.rS)
                Go = Math.Round(3500 * myu.S, myu.rS)
                Eoed = Math.Round(E * Math.Pow(OCR, 0.5), myu.rS)
                m = 0.4#
                ' SoilType 0 is the value returnsoiltypedscription reports as sand, although this
                ' branch still carries clay-like index values.
                SoilType = 0
                Model = 1
                KnownSoilType = 13 'see codes at form1 in picture box used for checking
                PIindex = 25
                LLlimit = 50.0#
                PLlimit = 20.0#
                e0 = 0.8#
                Cc = 0.15#
                Cr = 0.02#
                ' Fifteen decimals is the most Math.Round accepts. At this setting values near
                ' 5E-11 and 3E-11 stay nonzero, so the fallback at the end does not replace them
                ' with its default.
                Kx = Math.Round(4.9212598425196857E-11 * myu.L, 15)  'mt/s
                Kz = Math.Round(3.2808398950131233E-11 * myu.L, 15)
                Cv = Math.Round(0.09302400000000001 * myu.L ^ 2, 4)
                g70 = 0.0006#
                PYmodel = 1
                ' Branches with PYmodel 1 set kReese, scaled by the Fsub factor and rounded with
                ' rS digits, and leave e50 alone. The PYmodel 4 and 6 branches set e50 instead, so
                ' whichever one a branch skips keeps its earlier value.
                kReese = Math.Round(80 * myu.Fsub, myu.rS)
                Bond = Math.Round(60 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 10 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 40
                FRcv = 40
                FRpeak = 40
                ' Code 10 is fully drained: equal friction angles, nOCR 1, Su 0, and no clay index
                ' or compression values.
                IsUndrained = False
                OCR = 1.0#
                nOCR = 1
                v = 0.3
                rEur = 3
                Bond = Math.Round(40 * myu.PR, myu.rfc)
                gd = Math.Round(130 * myu.g, myu.rg)
                gt = Math.Round(135 * myu.g, myu.rg)
                Su = 0.0#
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(2931 * myu.S, myu.rS)
                Go = Math.Round(5000 * myu.S, myu.rS)
                ' Eoed here is a flat 0.8 of E with no OCR term, rounded with rE digits rather
                ' than rS. With a stress factor of 1, 2931 × 0.8 = 2344.8.
                Eoed = Math.Round(E * 0.8, myu.rE)
                m = 0.5#
                SoilType = 0
                Model = 1
                KnownSoilType = 10 'see codes at form1 in picture box used for checking
                PIindex = 0
                LLlimit = 0.0#
                PLlimit = 0.0#
                e0 = 0.65#
                Cc = 0
                Cr = 0
                Kx = Math.Round(0.00032808398950131233 * myu.L, 10)  'mt/s
                Kz = Math.Round(0.00016404199475065617 * myu.L, 10)
                ' A zero Cv is stored as is; unlike a zero Kx or Kz, nothing after the branches
                ' replaces it.
                Cv = 0
                g70 = 0.0005#
                PYmodel = 1
                kReese = Math.Round(50 * myu.Fsub, myu.rS)
                Bond = Math.Round(40 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 4 Then  'Clay, stiff to very stiff
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 28
                FRcv = 28
                FRpeak = 24
                IsUndrained = True
                OCR = 1.2
                nOCR = 0.7
                v = 0.35
                rEur = 4.5
                gd = Math.Round(100 * myu.g, myu.rg)
                gt = Math.Round(110 * myu.g, myu.rg)
                Su = Math.Round(500 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(300 * myu.S, myu.rS)
                Go = Math.Round(800 * myu.S, myu.rS)
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 4 'see codes at form1 in picture box used for checking
                PIindex = 40
                LLlimit = 70.0#
                PLlimit = 25.0#
                e0 = 1.5#
                Cc = 0.28#
                Cr = 0.04#
                Kx = Math.Round(3.937007874015748E-10 * myu.L, 10)
                Kz = Math.Round(1.9685039370078743E-10 * myu.L, 10)
                Cv = Math.Round(0.0744192 * myu.L ^ 2, 4)
                g70 = 0.001#
                PYmodel = 6
                e50 = 0.02#
                Bond = Math.Round(2 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 5 Then  'Lean clay, stiff
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 26
                FRcv = 26
                FRpeak = 22
                IsUndrained = True
                OCR = 4
                nOCR = 0.65
                v = 0.3
                rEur = 5.5
                gd = Math.Round(100 * myu.g, myu.rg)
                gt = Math.Round(120 * myu.g, myu.rg)
                Su = Math.Round(2000 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(1000 * myu.S, myu.rS)
                Go = Math.Round(3000 * myu.S, myu.rS)
                ' Square-root OCR term: OCR 4 gives a factor of exactly 2, so an E of 1000 yields
                ' an Eoed of 2000 when the stress factor is 1.
                Eoed = Math.Round(E * Math.Pow(OCR, 0.5), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 5 'see codes at form1 in picture box used for checking
                PIindex = 45
                LLlimit = 80.0#
                PLlimit = 30.0#
                e0 = 1.2#
                Cc = 0.24#
                Cr = 0.035#
                Kx = Math.Round(2.6246719160104987E-10 * myu.L, 10)  'mt/s
                Kz = Math.Round(9.842519685039371E-11 * myu.L, 10)
                Cv = Math.Round(0.11162879999999999 * myu.L ^ 2, 4)
                g70 = 0.0008#
                PYmodel = 4
                e50 = 0.001#
                Bond = Math.Round(7 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 6 Then  'Firm to stiff clay,
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 30
                FRcv = 30
                FRpeak = 28
                IsUndrained = True
                OCR = 3.5
                nOCR = 0.7
                v = 0.3
                rEur = 5.0#
                gd = Math.Round(110 * myu.g, myu.rg)
                gt = Math.Round(125 * myu.g, myu.rg)
                Su = Math.Round(1500 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(800 * myu.S, myu.rS)
                Go = Math.Round(2800 * myu.S, myu.rS)
                ' Code 6 uses a 0.55 exponent: 3.5^0.55 ≈ 1.992, so an E of 800 gives about 1593.
                Eoed = Math.Round(E * Math.Pow(OCR, 0.55), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 6 'see codes at form1 in picture box used for checking
                PIindex = 35
                LLlimit = 65.0#
                PLlimit = 25.0#
                e0 = 1.0#
                Cc = 0.18#
                Cr = 0.03#
                Kx = Math.Round(3.2808398950131233E-09 * myu.L, 10)  'mt/s
                Kz = Math.Round(1.6404199475065616E-09 * myu.L, 10)
                Cv = Math.Round(0.139536 * myu.L ^ 2, 4)
                g70 = 0.0009#
                PYmodel = 4
                e50 = 0.001#
                Bond = Math.Round(6 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 14 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 40
                FRcv = 40
                FRpeak = 30
                IsUndrained = False
                OCR = 3
                nOCR = 0.7
                v = 0.3
                rEur = 6
                gd = Math.Round(135 * myu.g, myu.rg)
                gt = gd
                ' Code 14 assigns c but never Su, so Su keeps its previous value while the drained
                ' mode is selected.
                c = Math.Round(500 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(1200 * myu.S, myu.rS)
                Go = Math.Round(3500 * myu.S, myu.rS)
                Eoed = Math.Round(E * Math.Pow(OCR, 0.5), myu.rS)
                m = 0.4#
                SoilType = 0
                Model = 1
                KnownSoilType = 14 'see codes at form1 in picture box used for checking
                PIindex = 25
                LLlimit = 50.0#
                PLlimit = 20.0#
                e0 = 0.8#
                Cc = 0.15#
                Cr = 0.02#
                'mt2yr
                Kx = Math.Round(4.921259842519685E-07 * myu.L, 10)  'mt/s
                Kz = Math.Round(3.2808398950131235E-07 * myu.L, 10)
                Cv = Math.Round(0.09302400000000001 * myu.L ^ 2, 4)
                g70 = 0.0006#
                PYmodel = 1
                kReese = Math.Round(80 * myu.Fsub, myu.rS)
                Bond = Math.Round(60 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 15 Then  'Loose sand; Dr = 20% - 40%; N - SPT = 5 - 10
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 30
                FRcv = 30
                ' Codes 10 and 15 keep FR, FRcv and FRpeak equal, whereas every SoilType 1 preset
                ' sets FRpeak below FRcv.
                FRpeak = 30
                IsUndrained = False
                OCR = 1
                nOCR = 1
                v = 0.3
                rEur = 3
                Bond = Math.Round(7 * myu.PR, myu.rfc)
                gd = Math.Round(115 * myu.g, myu.rg)
                gt = Math.Round(120 * myu.g, myu.rg)
                Su = 0.0#
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(500 * myu.S, myu.rS)
                Go = Math.Round(1000 * myu.S, myu.rS)
                Eoed = Math.Round(E * 0.8, myu.rE)
                m = 0.5#
                SoilType = 0
                Model = 1
                KnownSoilType = 15   'see codes at form1 in picture box used for checking
                PIindex = 0
                LLlimit = 0.0#
                PLlimit = 0.0#
                e0 = 0.8#
                Cc = 0
                Cr = 0
                'mt2y
                Kx = Math.Round(0.00032808398950131233 * myu.L, 10)  'mt/s
                Kz = Math.Round(0.00016404199475065617 * myu.L, 10)
                Cv = 0
                g70 = 0.0005#
                PYmodel = 1
                kReese = Math.Round(50 * myu.Fsub, myu.rS)
                Bond = Math.Round(7 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 16 Then

                ' Codes 9 and 16 set the same values except gd (107 vs 115), Su (600 vs 1250) and
                ' E (138 vs 300).
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 24
                FRcv = 24
                FRpeak = 18
                IsUndrained = True
                OCR = 1.2
                nOCR = 0.75
                v = 0.25
                rEur = 4.5
                gd = Math.Round(115 * myu.g, myu.rg)
                gt = gd
                Su = Math.Round(1250 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(300 * myu.S, myu.rS)
                Go = Math.Round(500 * myu.S, myu.rS)
                m = 1.0#
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 16 'see codes at form1 in picture box used for checking
                PIindex = 50
                LLlimit = 90.0#
                PLlimit = 35.0#
                e0 = 1.5#
                Cc = 0.3#
                Cr = 0.04#
                Kx = Math.Round(3.2808398950131233E-09 * myu.L, 10)  'mt/s
                Kz = Math.Round(1.6404199475065616E-09 * myu.L, 10)
                Cv = Math.Round(0.139536 * myu.L ^ 2, 4)
                g70 = 0.0012#
                PYmodel = 6
                e50 = 0.03#
                Bond = Math.Round(1 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 17 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 24
                FRcv = 24
                FRpeak = 20
                IsUndrained = True
                OCR = 3.2
                nOCR = 0.29
                v = 0.25
                rEur = 5.8
                gd = Math.Round(115 * myu.g, myu.rg)
                gt = gd
                Su = Math.Round(3500 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(617 * myu.S, myu.rS)
                Go = Math.Round(1800 * myu.S, myu.rS)
                m = 1.0#
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 17 'see codes at form1 in picture box used for checking
                PIindex = 38
                LLlimit = 65.0#
                PLlimit = 27.0#
                e0 = 1.0#
                Cc = 0.75#
                Cr = 0.1#
                Kx = Math.Round(9.000000000000001E-09, 10)
                Kz = Math.Round(3.0000000000000004E-09, 10)
                Cv = 0.05
                g70 = 0.0012#
                PYmodel = 4
                e50 = 0.005#
                Bond = Math.Round(1 * myu.PR, myu.rfc)
            ElseIf MyTmpKnownSoil = 18 Then
                Dim myu As UnitConversion
                myu = DetermineUnitConvertor(1, MyI.UnitSystem)
                IsDrained = True
                FR = 24
                FRcv = 24
                FRpeak = 20
                IsUndrained = True
                OCR = 2.8
                nOCR = 0.29
                v = 0.25
                rEur = 5.8
                gd = Math.Round(115 * myu.g, myu.rg)
                gt = gd
                Su = Math.Round(2500 * myu.c, myu.rc)
                Pref = Math.Round(2.0# * myu.S, myu.rS)
                E = Math.Round(617 * myu.S, myu.rS)
                Go = Math.Round(1800 * myu.S, myu.rS)
                m = 1.0#
                Eoed = Math.Round(E * Math.Pow(OCR, 0.6), myu.rS)
                SoilType = 1
                Model = 1
                KnownSoilType = 18 'see codes at form1 in picture box used for checking
                PIindex = 38
                LLlimit = 65.0#
                PLlimit = 27.0#
                e0 = 1.1#
                Cc = 0.75#
                Cr = 0.1#
                Kx = Math.Round(9.000000000000001E-09, 10)
                Kz = Math.Round(3.0000000000000004E-09, 10)
                Cv = 0.1
                g70 = 0.0012#
                PYmodel = 4
                e50 = 0.005#
                Bond = Math.Round(1 * myu.PR, myu.rfc)


            ElseIf MyTmpKnownSoil >= 19 AndAlso MyTmpKnownSoil <= ASTMcode_SM Then
                ' Turns the integer code into the importer's main code string, which also names
                ' the soil built from it.
                Dim soilCode As String = MOD_ImportDingo.DingoImporter.GetMainCodeFromKnownSoil(MyKnownSoilType)
                ' The importer builds a fresh Soil from the code string and this soil's
                ' Description. Its values come out in the units convertor 2 reads from, so
                ' conversion is needed only when the project uses another system.
                Dim mySoil As Soil = MOD_ImportDingo.DingoImporter.CreateSoilFromCode(Nothing, soilCode, Nothing, 3, Description, "")
                ' Name is set to the code string only on this conversion path; when the project
                ' already uses system 2 the importer's own name stands.
                If mySoil IsNot Nothing AndAlso MyI.UnitSystem <> 2 Then
                    Dim myUnit As UnitConversion = DetermineUnitConvertor(2, MyI.UnitSystem)
                    ModifyUnits_Soil(mySoil, myUnit, True)
                    mySoil.Name = soilCode
                End If
                If mySoil IsNot Nothing Then
                    ' The requested code is written onto the generated soil before Copy runs, so
                    ' the values that Copy carries across include it.
                    mySoil.KnownSoilType = MyKnownSoilType
                    ' Me is handed to Copy. If the importer returned Nothing, this is skipped and
                    ' the instance keeps its old values. The local drainage flags stay False on
                    ' this path, so the end block leaves drainage settings as copied.
                    mySoil.Copy(Me, False)
                End If
            End If

            ' A zero permeability is replaced by a small default, with Kz set an order of
            ' magnitude below Kx. The zero can come from an unmatched code, an earlier zero or a
            ' value rounded away.
            If Kx = 0 Then
                Kx = 0.0000001
            End If
            If Kz = 0 Then
                Kz = 0.00000001
            End If
            ' No branch assigns Eu, so a soil whose Eu is still zero takes the freshly set E. A
            ' nonzero Eu from earlier stays as it was, even though E changed.
            If Eu = 0 Then
                Eu = E
            End If
            ' Both hand-written outcomes end in the same Rankine reset; only the member flags,
            ' UnDrainedType and the Coefh/Coefv pair differ between them.
            If IsDrained = True Then
                If IsUndrained = True Then
                    Me.IsUndrained = True
                    Me.IsDrained = False
                    ' Undrained mode is the mirror of the drained case below: Coefv 1 and Coefh 0.
                    ' The member IsDrained is forced False even though the branch had set the
                    ' local True.
                    UnDrainedType = 0
                    Me.Coefh = 0.0#
                    Me.Coefv = 1.0#
                    MODsoils.ResetSoilsToRankine(Me)
                Else
                    Me.IsUndrained = False
                    Me.IsDrained = True
                    Me.Coefh = 1.0#
                    Me.Coefv = 0.0#
                    MODsoils.ResetSoilsToRankine(Me)
                End If


            End If


        End Sub

        ''' <param name="v"> integer defining soil code:
        ''' soiltype = 0 'sand
        ''' soiltype = 1 'clay
        ''' soiltype = 2 'silt
        ''' soiltype = 3 'gravel
        ''' soiltype = 4 'igm
        ''' </param>
        Public Shared Function returnsoiltypedscription(ByRef v As Integer) As String
            ' Maps the SoilType values this class writes to lower-case names; the known-soil
            ' presets produce only 0 and 1. Any value outside 0 to 4 returns an empty string
            ' rather than failing, and the ByRef argument is only read.
            Dim mystring As String
            Select Case v
                Case 0
                    mystring = "sand"
                Case 2
                    mystring = "silt"
                Case 1
                    mystring = "clay"
                Case 3
                    mystring = "gravel"
                Case 4
                    mystring = "igm"
                Case Else
                    mystring = ""
            End Select
            Return mystring
        End Function

        ''' <summary>
        '''Organic clays and peats: This is a group of soils where there are no well‐defined values for deciding what is the appropriate design strength‐stress ratio. Several types of uncemented peat are known from different regions of the world. The strength‐stress ratio for different types of muskegs in different regions (Jackson 1983 and Karlsrud 1985 and 2012) is found to vary between 0.18 to 0.45
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <remarks>set soil parameters to Organic clays and peats based on IV.R1 "Establishing Ladd’s SuR/σvc’ Design Values"  page 282-283 referring to Danziger and Ladd. (1998), "Consolidated undrained direct simple shear tests on an undisturbed soft organic clay," Deformational Characteristics of Geomaterials, Lisbon, page 279 </remarks>
        Public Sub SetSoilToOrganicClay(ByRef MyI As MODprojectInfo.ProjectInformation)
            ' All literals here are written in unit system 1 and converted once at the end. Unlike
            ' SetParametersFromKnownSoil, this sets Name, Description, Color and UseInVariation,
            ' and leaves KnownSoilType untouched.
            SoilType = 1
            Name = "O1"
            Description = "Soft organic clay/peat"
            c = 0.0
            Su = 350.0      'Accorging to Ladd (1991) the ratio sur/sigmavc for organic soils varies in the range 0.14-0.20, while Jamiolkowski et al.(1985) quote lower values (0.1) in those cases where the principal stress axes could rotate, as in the presence of embankment (127 kPa/m3 i.e. 350 psf/ft)
            FR = 20.0#
            FRcv = 20.0#
            FRpeak = 15.0#
            yAngle = 0
            gt = 105.0
            gd = 90.0
            UseInVariation = True
            Color = System.Drawing.Color.LightGreen
            ' Kx and Kz are set nonzero directly, so this preset needs no zero fallback.
            Kx = 0.01
            Kz = 0.01
            Model = 1
            IsDrained = True
            ' Both drainage flags stay True here. Nothing collapses them to one mode or sets Coefh
            ' and Coefv the way the known-soil routine does.
            IsUndrained = True
            E = 60.0#
            m = 0.8#
            v = 0.45#
            vur = 0.2
            Pref = 2.0#
            Eoed = 60.0#
            Cv = 100.0#
            Ch = 300.0#
            Cc = 0.5#
            Cr = 0.05#
            e0 = 1.5#
            PYmodel = 6
            kReese = 0.0#
            e50 = 0.02#
            f = 20.0#
            Bond = 5.0#
            ' Conversion runs after every assignment so each literal is converted exactly once; a
            ' field set after this block would stay in system-1 units. When the project already
            ' uses system 1, the values are kept as written.
            If MyI.UnitSystem <> 1 Then
                Dim myaStressConverter As UnitConversion
                myaStressConverter = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits_Soil(Me, myaStressConverter, True)
            End If

        End Sub
    End Class
End Module
