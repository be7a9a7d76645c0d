' Computes sizes and screen measures for a window. The size helpers take a strReturn string that
' picks "Width" or "Height", and any other value yields 0. Three of them share one bounding-box
' pattern: they scan a set of windows, keep the smallest StartX/StartY and the largest
' StartX+Width/StartY+Height, and subtract. They differ only in the set scanned: all windows of
' the VSACommon, the window's sub mull group, or its common frame group. The screen helpers read
' width and height through CustomValue and turn them into an area, a half perimeter or a full
' perimeter.
Imports WeltaRia.Data.DataAccessInterface
Imports WeltaRia.Data.DataAccessInterface.SharedAPI

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns 1.0 for either dimension unless CC_IsDHStudioSameSizeAsDH reports true. Only then
    ''' does it look up a size and its Width and Height attributes. The result is a boxed Single for
    ''' "Width" or "Height" and an Integer 0 for anything else.
    ''' </summary>
    Private Shared Function NextLargestDHS2DHSize(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Object
        Dim blnDHSameSize As Boolean
        Dim oGlass As Window
        Dim sKey As String
        Dim enumReturnCode As Data.PricingReturnCodes
        Dim sSearchSize As String, sReturn As String
        Dim dHDWidth As Single, dHDHeight As Single

        oGlass = oWindow
        Do While Not oGlass.ParentWindow Is Nothing
            oGlass = oGlass.ParentWindow
        Loop
        blnDHSameSize = CC_IsDHStudioSameSizeAsDH(oWindow)
        sSearchSize = ""
        dHDWidth = 1.0
        dHDHeight = 1.0
        If blnDHSameSize Then
            ' LookupDimAttr finds the size string from the window's current Width and Height. That
            ' string is the key for both PK_LookupAttribute calls, so width and height come from
            ' the same size entry.
            sSearchSize = oWindow.DataAccess.LookupDimAttr("-", "7", oWindow.Width, oWindow.Height, enumReturnCode)
            sKey = "7-" & sSearchSize
            sReturn = PK_LookupAttribute(oWindow, "227", sSearchSize, "Width", "-")
            Dim sReturnHt As String
            sReturnHt = PK_LookupAttribute(oWindow, "227", sSearchSize, "Height", "-")
            ' Each dimension falls back on its own: a non-numeric lookup result uses the window's
            ' own value. For example, a width result of "36" with a non-numeric height result
            ' gives 36 and oWindow.Height.
            If IsNumeric(sReturn) Then
                dHDWidth = CSng(sReturn)
            Else
                dHDWidth = oWindow.Width
            End If

            If IsNumeric(sReturnHt) Then
                dHDHeight = CSng(sReturnHt)
            Else
                dHDHeight = oWindow.Height
            End If
        End If

        Select Case strReturn
            Case "Width"
                Return dHDWidth
            Case "Height"
                Return dHDHeight
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Returns the bounding box of every window in oCommon.Windows; oWindow itself is not read. For
    ''' example, windows at StartX 0 and StartX 30, each 30 wide, both at StartY 0 and 40 high, give
    ''' start 0 and end 60. That yields Width 60 and Height 40.
    ''' </summary>
    Private Shared Function CalculateMullBoxSize(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Object
        Dim dMullBoxWidth As Single
        Dim dMullBoxHeight As Single
        Dim dMullBoxStartX As Single = -999
        Dim dMullBoxStartY As Single = -999
        Dim dMullBoxEndX As Single = -999
        Dim dMullBoxEndY As Single = -999
        Dim oLightWindow As Window

        ' -999 marks an unset bound, so the first window sets all four bounds. With no windows
        ' every bound stays -999, and both results are -999 - -999 = 0.
        For Each oLightWindow In oCommon.Windows
            If dMullBoxStartX = -999 Or dMullBoxStartX > oLightWindow.StartX Then
                dMullBoxStartX = oLightWindow.StartX
            End If
            If dMullBoxStartY = -999 Or dMullBoxStartY > oLightWindow.StartY Then
                dMullBoxStartY = oLightWindow.StartY
            End If
            If dMullBoxEndX = -999 Or dMullBoxEndX < (oLightWindow.StartX + oLightWindow.Width) Then
                dMullBoxEndX = (oLightWindow.StartX + oLightWindow.Width)
            End If
            If dMullBoxEndY = -999 Or dMullBoxEndY < (oLightWindow.StartY + oLightWindow.Height) Then
                dMullBoxEndY = (oLightWindow.StartY + oLightWindow.Height)
            End If
        Next

        dMullBoxWidth = dMullBoxEndX - dMullBoxStartX
        dMullBoxHeight = dMullBoxEndY - dMullBoxStartY

        Select Case strReturn
            Case "Width"
                Return dMullBoxWidth
            Case "Height"
                Return dMullBoxHeight
            Case Else
                Return 0
        End Select

    End Function

    Private Shared Function CalculateSMGMullBoxSize(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Object
        'this function does the same thing as the above function but for submullgroups instead of entire mulls
        Dim dMullBoxWidth As Single
        Dim dMullBoxHeight As Single
        Dim dMullBoxStartX As Single = -999
        Dim dMullBoxStartY As Single = -999
        Dim dMullBoxEndX As Single = -999
        Dim dMullBoxEndY As Single = -999
        Dim sbg As MullHelpers.SubMullGroup
        Dim oLightWindow As Window

        sbg = MullHelpers.GetSMGFromWindow(oWindow)
        ' If the window has no sub mull group, the result is 0 whatever strReturn asks for.
        If (Not sbg Is Nothing) Then
            For Each oLightWindow In sbg.WIDs
                If dMullBoxStartX = -999 Or dMullBoxStartX > oLightWindow.StartX Then
                    dMullBoxStartX = oLightWindow.StartX
                End If
                If dMullBoxStartY = -999 Or dMullBoxStartY > oLightWindow.StartY Then
                    dMullBoxStartY = oLightWindow.StartY
                End If
                If dMullBoxEndX = -999 Or dMullBoxEndX < (oLightWindow.StartX + oLightWindow.Width) Then
                    dMullBoxEndX = (oLightWindow.StartX + oLightWindow.Width)
                End If
                If dMullBoxEndY = -999 Or dMullBoxEndY < (oLightWindow.StartY + oLightWindow.Height) Then
                    dMullBoxEndY = (oLightWindow.StartY + oLightWindow.Height)
                End If
            Next

            dMullBoxWidth = dMullBoxEndX - dMullBoxStartX
            dMullBoxHeight = dMullBoxEndY - dMullBoxStartY

            Select Case strReturn
                Case "Width"
                    Return dMullBoxWidth
                Case "Height"
                    Return dMullBoxHeight
                Case Else
                    Return 0
            End Select

        Else
            Return 0
        End If

    End Function

    Public Shared Function CalculateCommonFrameBoxSize(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Object
        Dim dFrameGroupBoxWidth As Single
        Dim dFrameGroupBoxHeight As Single
        Dim dFrameGroupBoxStartX As Single = -999
        Dim dFrameGroupBoxStartY As Single = -999
        Dim dFrameGroupBoxEndX As Single = -999
        Dim dFrameGroupBoxEndY As Single = -999
        Dim oLightWindow As Window
        Dim fg As FrameGroup
        Dim fgc As FrameGroupCollection
        Dim awin As WeltaRia.AWindow
        Dim wl As WeltaRia.WindowList = New WeltaRia.WindowList

        fgc = GetCommonFrameGroups(oWindow)
        ' If the window belongs to no common frame groups, the box is the window alone, so Width
        ' and Height equal its own.
        If fgc.Count > 0 Then
            For Each fg In fgc
                ' Windows are matched by reference. Exit For leaves only the inner loop, so the
                ' outer loop goes on, and a later group that also holds the window replaces wl. If
                ' no group holds it, wl stays the new empty list and both results come out 0.
                For Each awin In fg.WIDs
                    If awin Is oWindow Then
                        wl = fg.WIDs
                        Exit For
                    End If
                Next

            Next
        Else
            wl.Add(oWindow)
        End If

        ' wl can only become Nothing by taking a group's WIDs value; in that case the result is 0.
        If Not wl Is Nothing Then
            For Each oLightWindow In wl
                If dFrameGroupBoxStartX = -999 Or dFrameGroupBoxStartX > oLightWindow.StartX Then
                    dFrameGroupBoxStartX = oLightWindow.StartX
                End If
                If dFrameGroupBoxStartY = -999 Or dFrameGroupBoxStartY > oLightWindow.StartY Then
                    dFrameGroupBoxStartY = oLightWindow.StartY
                End If
                If dFrameGroupBoxEndX = -999 Or dFrameGroupBoxEndX < (oLightWindow.StartX + oLightWindow.Width) Then
                    dFrameGroupBoxEndX = (oLightWindow.StartX + oLightWindow.Width)
                End If
                If dFrameGroupBoxEndY = -999 Or dFrameGroupBoxEndY < (oLightWindow.StartY + oLightWindow.Height) Then
                    dFrameGroupBoxEndY = (oLightWindow.StartY + oLightWindow.Height)
                End If
            Next

            dFrameGroupBoxWidth = dFrameGroupBoxEndX - dFrameGroupBoxStartX
            dFrameGroupBoxHeight = dFrameGroupBoxEndY - dFrameGroupBoxStartY

            Select Case strReturn
                Case "Width"
                    Return dFrameGroupBoxWidth
                Case "Height"
                    Return dFrameGroupBoxHeight
                Case Else
                    Return 0
            End Select
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Area is the CustomValue width times height over 144, which is 12 × 12. For example, 36 × 48
    ''' gives 1728 / 144 = 12.
    ''' </summary>
    Private Shared Function CalculateScreenOSMSqFt(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim oGlass As Window
        Dim dOutSideMeasure As Single, dHeight As Single, dWidth As Single

        ' Find the glass and get the outside width & height
        oGlass = oWindow
        Do While Not oGlass.ParentWindow Is Nothing
            oGlass = oGlass.ParentWindow
        Loop

        dOutSideMeasure = 0
        dWidth = CustomValue("ReturnScreenOSMW", oCommon, oWindow)
        dHeight = CustomValue("ReturnScreenOSMH", oCommon, oWindow)

        dOutSideMeasure = (dWidth * dHeight) / 144

        Return dOutSideMeasure

    End Function

    ''' <summary>
    ''' Width plus height over 12, not doubled, unlike CalculateScreenOSMPerimeterFt. For example,
    ''' (36 + 48) / 12 = 7.
    ''' </summary>
    Private Shared Function CalculateScreenOSMPerFt(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim oGlass As Window
        Dim dOutSideMeasure As Single, dHeight As Single, dWidth As Single

        ' Find the glass and get the outside width & height
        oGlass = oWindow
        Do While Not oGlass.ParentWindow Is Nothing
            oGlass = oGlass.ParentWindow
        Loop

        dOutSideMeasure = 0
        dWidth = CustomValue("ReturnScreenOSMW", oCommon, oWindow)
        dHeight = CustomValue("ReturnScreenOSMH", oCommon, oWindow)

        dOutSideMeasure = (dWidth + dHeight) / 12

        Return dOutSideMeasure

    End Function

    ''' <summary>
    ''' Full perimeter over 12, for example ((36 + 48) × 2) / 12 = 14, before the rounding step
    ''' below. An input of 35 × 47 gives 164 / 12 ≈ 13.667 before rounding.
    ''' </summary>
    Private Shared Function CalculateScreenOSMPerimeterFt(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim oGlass As Window
        Dim dOutSideMeasure As Single, dHeight As Single, dWidth As Single

        ' Find the glass and get the outside width & height
        oGlass = oWindow
        Do While Not oGlass.ParentWindow Is Nothing
            oGlass = oGlass.ParentWindow
        Loop

        dOutSideMeasure = 0
        dWidth = CustomValue("ReturnScreenOSMW", oCommon, oWindow)
        dHeight = CustomValue("ReturnScreenOSMH", oCommon, oWindow)

        dOutSideMeasure = ((dWidth + dHeight) * 2) / 12

        ' this needs to be rounded to the nearest .05, assuming that it results in a non-integer
        dOutSideMeasure = SharedLibrary.MathHelpers.Round(dOutSideMeasure, 0.05, TormeVex.GeneralMath.RoundDirection.Nearest)

        Return dOutSideMeasure

    End Function

End Class
