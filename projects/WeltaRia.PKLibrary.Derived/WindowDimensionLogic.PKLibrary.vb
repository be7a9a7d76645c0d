Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    ' The questions StandardGlassSubUnitDimenesionFiltering reads, as the brand's data names them: the window type is the
    ' unit's "Model" (its "Replacement : 1 7/16"" Sash" answer, as the side offsets and the loose component dimensions read it), and a
    ' component screen's product is the "Component Product" of its "Component Parts" (as the loose component dimensions read it).
    Private Const QUESTION_TYPE_UNIVERSAL_WINDOW As String = "Model"
    Private Const QUESTION_TYPE_OF_WINDOW_EXTERIOR_UNITS As String = "Model"
    Private Const QUESTION_PART_CATEGORY As String = "Component Parts"
    Private Const QUESTION_MANUFACTURED_PRODUCT As String = "Component Product"

    ''' <summary>
    ''' The unit's next larger standard size: the smallest visible call width and call height whose
    ''' box size (the call size plus the frame add-on to standard) holds the unit's box size. Its
    ''' nominal size names the two call sizes ("2-6x5-0", as WeltaRia.PKLibrary's pricing reads "2-8x6-8"), or is "Oversized" when no call size
    ''' holds the unit, which then keeps its own size. Each glass grows with the box, sharing the
    ''' growth with the glass beside it (width) or above and below it (height); index 0 is the top.
    ''' </summary>
    Public Sub GetNextLargerSizeInformation(ByVal SourceWindow As AWindow, ByRef NominalSize As String, ByRef BoxWidth As Single, ByRef BoxHeight As Single,
                                            ByRef GlassWidths() As Single, ByRef GlassHeights() As Single)
        Dim AddWidth, AddHeight As Single
        GetFrameWidthHeightAddonToStandard(SourceWindow, AddWidth, AddHeight)
        Dim CallWidth As Answer = NextLargerCallSize(SourceWindow.Dimensions("Call Width"), SourceWindow.Width - AddWidth)
        Dim CallHeight As Answer = NextLargerCallSize(SourceWindow.Dimensions("Call Height"), SourceWindow.Height - AddHeight)

        If CallWidth Is Nothing OrElse CallHeight Is Nothing Then
            NominalSize = "Oversized"
            BoxWidth = SourceWindow.Width
            BoxHeight = SourceWindow.Height
        Else
            NominalSize = CallWidth.DisplayName & "x" & CallHeight.DisplayName
            BoxWidth = CallWidth.FloatValue + AddWidth
            BoxHeight = CallHeight.FloatValue + AddHeight
        End If

        Dim Lites As List(Of Glass) = SourceWindow.glass
        ReDim GlassWidths(Lites.Count - 1)
        ReDim GlassHeights(Lites.Count - 1)
        For i As Integer = 0 To Lites.Count - 1
            Dim Lite As Glass = Lites(i)
            GlassWidths(i) = Lite.Width + (BoxWidth - SourceWindow.Width) / Lites.FindAll(Function(g) g.StartY = Lite.StartY).Count
            GlassHeights(i) = Lite.Height + (BoxHeight - SourceWindow.Height) / Lites.FindAll(Function(g) g.StartX = Lite.StartX).Count
        Next
    End Sub

    ''' <summary>The smallest visible call size answer of at least that size; Nothing when none is.</summary>
    Private Function NextLargerCallSize(ByVal CallSize As Dimension, ByVal Size As Single) As Answer
        Dim NextLarger As Answer = Nothing
        If Not CallSize Is Nothing Then
            For Each CallAnswer As Answer In CallSize.Answers
                If CallAnswer.Visible AndAlso CallAnswer.FloatValue > 0 AndAlso CallAnswer.FloatValue >= Size AndAlso
                   (NextLarger Is Nothing OrElse CallAnswer.FloatValue < NextLarger.FloatValue) Then
                    NextLarger = CallAnswer
                End If
            Next
        End If
        Return NextLarger
    End Function

    ''' <summary>
    ''' Begins the tip to tip logic of a windowset whose frame size has changed: a corner unit's tip
    ''' to tip side widths follow its side widths with the offsets of its tip to tip type.
    ''' </summary>
    Private Sub BeginTipToTipDimensionLogic(ByVal SourceWindowset As AWindowset)
        SyncCornerSizesToTipToTipSizes(SourceWindowset, GetTipToTipOffsets(SourceWindowset, SharedLibrary.GetTipToTipType(SourceWindowset.Dimensions)))
    End Sub

End Class
