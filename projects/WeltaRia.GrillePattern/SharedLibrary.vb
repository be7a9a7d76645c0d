' Computes the direction of a line segment or a grille bar's drawn extent as an angle in radians,
' for rotating beveled notches. Both object overloads pass their endpoints to the four-coordinate
' overload, so every caller gets the same rules. The angle is measured from the positive X axis
' toward increasing Y and falls in [0, 2π).
Option Explicit On
Option Strict On

Imports OP = GrillePattern.GrillePatternHelpers
Imports PDS = WeltaRia.DllInterface
Imports PSS = WeltaRia.StructureSharedLibrary
Imports Emit = WeltaRia.ErrorManagement
Imports System.Math
Imports mdlGlobal = WeltaRia.GrillePattern.SharedLibrary

Public Class SharedLibrary

    Public Class DrawingHelpers

        Public Shared Function GetAngle(ByVal oLine As LineSegment) As Double
            'Find angle for rotation of beveled notches
            Return GetAngle(CDbl(oLine.StartX), CDbl(oLine.StartY), CDbl(oLine.EndX), CDbl(oLine.EndY))
        End Function

        Public Shared Function GetAngle(ByVal oGB As GrilleBar) As Double
            'Find angle for rotation of beveled notches
            Return GetAngle(CDbl(oGB.DrawStartX), CDbl(oGB.DrawStartY), CDbl(oGB.DrawEndX), CDbl(oGB.DrawEndY))
        End Function

        Public Shared Function GetAngle(ByVal TempStartX As Double, ByVal TempStartY As Double, ByVal TempEndX As Double, ByVal TempEndY As Double) As Double
            'Find angle for rotation of beveled notches
            Dim dAngleS As Double

            ' X values equal to 8 decimals count as vertical, which avoids dividing by a near-zero
            ' difference below; identical start and end points also land here and give 3π/2.
            If Round(TempStartX, 8) = Round(TempEndX, 8) Then
                If TempStartY < TempEndY Then
                    'Straight Down
                    dAngleS = PI / 2
                Else
                    'Straight Up
                    dAngleS = (3 * PI) / 2
                End If
            Else
                'Not straight vertically
                dAngleS = Atan(Abs((TempStartY - TempEndY) / (TempStartX - TempEndX)))

                'Adjust Angle for Quadrant
                'Q1
                If TempStartX < TempEndX Then
                    If TempStartY < TempEndY Then
                        dAngleS = dAngleS
                    Else
                        dAngleS = 2 * PI - dAngleS
                    End If
                Else
                    If TempStartY < TempEndY Then
                        ' Example: (0,0) to (-1,1) gives Atan(1) = π/4, then π - π/4 = 3π/4.
                        dAngleS = PI - dAngleS
                    Else
                        dAngleS = PI + dAngleS
                    End If
                End If
            End If
            ' A rightward horizontal line takes the 2π minus branch with an angle of 0 and gets
            ' 2π, which this loop folds back to 0.
            Do While dAngleS >= 2 * PI
                dAngleS = dAngleS - (2 * PI)
            Loop
            Return dAngleS
        End Function
    End Class

End Class
