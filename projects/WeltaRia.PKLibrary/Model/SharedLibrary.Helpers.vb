Partial Public Class SharedLibrary

    Partial Public Class MathHelpers

        ''' <summary>The value rounded to the closest whole number, as the pricing scripts call Round with no tolerance.</summary>
        Public Shared Function Round(ByVal SourceValue As Double) As Double
            Return Round(SourceValue, 1, GeneralMath.RoundDirection.Closest)
        End Function

    End Class

End Class

Partial Public Class SharedLibrary

    Partial Public Class CalcComLengthHelpers

        ''' <summary>
        ''' The component segments of the windows, as the three-argument form; UseImprovedADPLogic
        ''' builds them from the ADPs (the form CSSharedFunctions' ADP workaround compares with the default).
        ''' </summary>
        Public Shared Function GetConfigurationsCompSegs(ByVal oWindows As WindowList, ByVal SortClockwise As Boolean, ByVal UseADPIfAvailable As Boolean, ByVal UseImprovedADPLogic As Boolean) As CompSegment()
            Return GetConfigurationsCompSegs(oWindows, SortClockwise, UseADPIfAvailable OrElse UseImprovedADPLogic)
        End Function

        ''' <summary>The component segments of a wrapping's windows (the wrapping holds them as a list of units).</summary>
        Public Shared Function GetConfigurationsCompSegs(ByVal oWindows As List(Of AWindow)) As CompSegment()
            Dim oWindowList As New WindowList
            oWindowList.AddRange(oWindows)
            Return GetConfigurationsCompSegs(oWindowList)
        End Function

    End Class

End Class

Partial Public Class SharedLibrary

    ''' <summary>The main unit a sub-unit belongs to: its topmost parent window (a unit is its own).</summary>
    Public Shared Function GetMainWindow(ByVal SourceWindow As AWindow) As AWindow
        Dim oMain As AWindow = SourceWindow
        While oMain IsNot Nothing AndAlso oMain.ParentWindow IsNot Nothing
            oMain = oMain.ParentWindow
        End While
        Return oMain
    End Function

    ''' <summary>The windowset stands with others in its window group, so its vertical mulls run through them.</summary>
    Public Shared Function WindowsetsShareVMulls(ByVal SourceWindowset As AWindowset) As Boolean
        Return SourceWindowset IsNot Nothing AndAlso SourceWindowset.ParentWindowGroup IsNot Nothing AndAlso SourceWindowset.ParentWindowGroup.WindowSets.Count > 1
    End Function

End Class
