Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The shared functions (PK library 200) that the bills of materials and drawings call on a window group.</summary>
Public Class SharedFunctionsTests

    Private Shared Function Unit(ByVal windowset As AWindowset, ByVal x As Single, ByVal series As String) As Window
        Dim oWindow As New Window
        Dim asUnit As AWindow = oWindow
        asUnit.SeriesName = series
        asUnit.ParentWindowset = windowset
        asUnit.StartX = x
        windowset.Windows.Add(oWindow)
        Return oWindow
    End Function

    Private Shared Function Joining(ByVal left As AWindow, ByVal right As AWindow, ByVal optionName As String) As Mull
        Dim oMull As New Mull With {.MullType = MullTypes.INTEGRAL_MULL, .SelectedMullOption = New MullOption With {.BackendName = optionName}}
        oMull.LeftWindows.Add(left)
        oMull.RightWindows.Add(right)
        Return oMull
    End Function

    <Fact>
    Public Sub CommonFrameGroupsJoinTheUnitsOfTheSeriesIntegralMullOption()
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        group.WindowSets.Add(windowset)
        Dim a = Unit(windowset, 0, "Teutonic Series"), b = Unit(windowset, 36, "Teutonic Series"), c = Unit(windowset, 72, "Teutonic Series")
        windowset.mulls.Add(Joining(b, a, "Integral Mull"))
        windowset.mulls.Add(Joining(b, c, "Narrow (Mull Post)"))

        ' Teutonic units share a frame through an integral mull only; each group lists its units left to right.
        Dim groups = CSSharedFunctions.GetCommonFrameGroups(a)
        Assert.Equal(2, groups.Count)
        Assert.Equal(New Object() {a, b}, groups(0).WIDs.ToArray())
        Assert.Equal(New Object() {c}, groups(1).WIDs.ToArray())

        ' Forgent units share it through the narrow mull post instead.
        For Each oWindow As AWindow In windowset.Windows
            oWindow.SeriesName = "Forgent Series"
        Next
        groups = CSSharedFunctions.GetCommonFrameGroups(a)
        Assert.Equal(2, groups.Count)
        Assert.Equal(New Object() {a}, groups(0).WIDs.ToArray())
        Assert.Equal(New Object() {b, c}, groups(1).WIDs.ToArray())
    End Sub

End Class
