' The overloads the PK libraries call ParametricParameterList and MathHelpers with and 213/027
' do not declare: a parameter given as a Double, a rounding direction given as its number (0 none,
' that is the nearest, 1 down, 2 up, as Pricing_RH_2021's rounding samples pair the numbers with the names).
Partial Public Class ParametricParameterList

    Public Overloads Function Add(ByVal ParameterName As String, ByVal ParameterValue As Double) As Integer
        Return Add(ParameterName, CSng(ParameterValue))
    End Function

End Class

Partial Public Class SharedLibrary

    Partial Public Class MathHelpers

        Public Shared Function Round(ByVal SourceValue As Double, ByVal Tolerance As Double, ByVal RoundingDirection As Integer) As Double
            Return Round(SourceValue, Tolerance, {GeneralMath.RoundDirection.Nearest, GeneralMath.RoundDirection.Down, GeneralMath.RoundDirection.Up}(RoundingDirection))
        End Function

        ''' <summary>The value rounded to the nearest multiple of the tolerance.</summary>
        Public Shared Function Round(ByVal SourceValue As Double, ByVal Tolerance As Double) As Double
            Return Round(SourceValue, Tolerance, GeneralMath.RoundDirection.Nearest)
        End Function

    End Class

End Class
