' Holds a helical pile's geometry and stiffness values, converts them between unit systems, and
' answers two lookups about the pile. ModifyUnits scales the length, force and stiffness fields in
' place by the factors in a UnitConversion and, when asked, rounds each one to that unit's decimal
' count. PileTipIsPlugged reads the plug condition. NonHelicalSectionIndex maps a position along
' the pile to the non-helical index of the section in Li that contains it.
Imports System.Math
Imports HelixPile.ModMain
Partial Module MOD_Helical
    Partial Class Helical_Pile
        Public Z As Double '---Installation Depth (not including Lfree)
        Public X As Double '---UNUSED
        Public ShaftGroutDiameter As Double
        Public Prestress() As Double
        Public EI As Double
        Public EA As Double

        Public S As Double '---UNUSED - Pitch (same for all section)
        Public Lfree As Double '---Free length
        Public Lfix As Double '---Su length
        Public Lexternal As Double '---Unsupported length (above grade)
        Public LuH As Double '---Horizontal Unsupported length (above grade)
        Public LuV As Double '---Vertical Unsupported length
        Public ShaftGrout_Offset As Double '---Shaft Grout to the first section (UofMinnesota - does not consider this, but for LPILE purposes it becomes necessary)

        '---Reinforced belled pile
        Public BelledDiam As Double
        Public BelledTbase As Double
        Public BelledHeight As Double

        Public PileWeight As Double

        '---Pile Fins

        Public Sub ModifyUnits(U As UnitConversion, DoRound As Boolean)
            ' Values are multiplied in place, so calling this twice with the same factors converts
            ' twice. For example, with U.L = 0.3048, a Z of 10 becomes 3.048.
            Z *= U.L
            X *= U.L

            Lfix *= U.L
            Lfree *= U.L
            Lexternal *= U.L
            LrcONLY *= U.L
            BelledDiam *= U.L
            BelledHeight *= U.L
            BelledTbase *= U.L
            ShaftGrout_Offset *= U.L

            ' All three cases scale each section the same way. In the first case, an empty Li
            ' makes For 1 To 0 run no iterations, so the Count checks in the other cases change
            ' nothing.
            Select Case GeneralType
                Case 0 'UofMinnesota
                    For i = 1 To Li.Count
                        Li(i - 1).Li *= U.L
                        Li(i - 1).Lf *= U.L
                        Li(i - 1).dL *= U.L
                    Next
                Case 1 'DTR
                    If Li.Count > 0 Then
                        For i = 1 To Li.Count
                            Li(i - 1).Li *= U.L
                            Li(i - 1).Lf *= U.L
                            Li(i - 1).dL *= U.L
                        Next
                    End If
                Case Else
                    If Li.Count > 0 Then
                        For i = 1 To Li.Count
                            Li(i - 1).Li *= U.L
                            Li(i - 1).Lf *= U.L
                            Li(i - 1).dL *= U.L
                        Next
                    End If
            End Select
            LuH *= U.L
            LuV *= U.L
            S *= U.L
            EA *= U.F
            ' EI is scaled by the product of the modulus and inertia factors because it is a
            ' modulus times a second moment of area.
            EI *= (U.E * U.I)

            ShaftGroutDiameter *= U.Dx

            ' Any exception here is swallowed, for example when Prestress is Nothing. PileWeight
            ' is scaled before the loop, so it is still converted in that case.
            Try
                PileWeight *= U.F
                For i = 0 To Prestress.GetUpperBound(0)
                    Prestress(i) *= U.F
                Next
            Catch ex As Exception
            End Try

            For Each FIN In MyFins
                FIN.LSTART *= U.L
            Next

            ' Rounding comes after all scaling, so it acts on converted values. For example, 3.048
            ' rounded with rL = 2 gives 3.05.
            If DoRound = True Then
                Z = Math.Round(Z, U.rL)
                X = Math.Round(X, U.rL)

                Lfix = Math.Round(Lfix, U.rL)
                Lfree = Math.Round(Lfree, U.rL)
                Lexternal = Math.Round(Lexternal, U.rL)
                LrcONLY = Math.Round(LrcONLY, U.rL)
                BelledDiam = Math.Round(BelledDiam, U.rL)
                BelledHeight = Math.Round(BelledHeight, U.rL)
                BelledTbase = Math.Round(BelledTbase, U.rL)
                LuH = Math.Round(LuH, U.rL)
                LuV = Math.Round(LuV, U.rL)
                S = Math.Round(S, U.rL)
                ShaftGroutDiameter = Math.Round(ShaftGroutDiameter, U.rDx)
                ShaftGrout_Offset = Math.Round(ShaftGrout_Offset, U.rL)

                EA = Math.Round(EA, U.rF)
                ' The decimal count for EI is the sum of the modulus and inertia digits, matching
                ' the product used when scaling it.
                EI = Math.Round(EI, U.rE + U.rI)

                Try
                    PileWeight = Math.Round(PileWeight, U.rF)
                    For i = 0 To Prestress.GetUpperBound(0)
                        Prestress(i) = Math.Round(Prestress(i), U.rF)
                    Next

                Catch ex As Exception
                End Try

                For Each FIN In MyFins
                    FIN.LSTART = Math.Round(FIN.LSTART, U.rL)
                Next
            End If

        End Sub
        Public Function PileTipIsPlugged() As Boolean

            ' Any positive plug condition counts as plugged, while zero or a negative value means
            ' open.
            If PileTipPlugCondition > 0 Then
                Return True
            Else
                Return False
            End If

        End Function
        Public Function NonHelicalSectionIndex(lposition As Double) As Integer

            ' Sections are checked in order, and the first whose closed range from Li to Lf holds
            ' the position wins. For sections 0–5 and 5–10, position 5 returns the first section's
            ' index.
            For i = 1 To Li.Count
                If lposition <= Li(i - 1).Lf And lposition >= Li(i - 1).Li Then
                    Return Li(i - 1).NonHelicalIndex
                End If
            Next

            ' A position outside every section falls back to the first section's index, which
            ' requires Li to hold at least one section.
            Return Li(0).NonHelicalIndex
        End Function
    End Class
End Module
