' Prices special-order door hardware and builds frame groups for a window as shared helpers of
' this partial class. The hardware cost reads the window's Component Parts answers and composes a
' hardware description. Its wording depends on the brand argument, the active panel and the
' hinging and swing combination. That description is looked up through the library object's
' special-order hardware query, and the first row's Price becomes a Single. The frame group
' functions send a window either to SharedLibrary.GenerateFrameGroups with integral-mull
' parameters, then sort each group's WIDs, or to the manual generator, depending on the series
' name.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns 0 when the query finds no row, but 0.01 when a row is found whose Price is missing,
    ''' non-numeric or zero, so the two cases give different results.
    ''' </summary>
    Private Shared Function GetSpecialHardwareCost(ByVal oWindow As AWindow, ByVal strWhichHardware As String) As Single

        Dim intPriceBookID As Integer
        Dim sngPanelCharge As Single
        Dim songCharge As Single = 0.0
        Dim dtHardware As DataTable
        Dim drCurrentRow As DataRow
        Dim XOBT, hardware, activepanel, operation, PanelThickness, PanelHinging, PanelHingeSide, strDoorEscutcheon As String
        Dim strpanel As String = ""
        Dim strPVCDOOR_Hardware As String = ""
        Dim objValue As Object
        Dim strValue As String
        Dim decValue As Decimal

        intPriceBookID = oWindow.LibraryObject.Quote.PriceBook.ToString()

        ' All answers are back-end values from the Component Parts group, and the comparisons
        ' below match them exactly, so spelling and case must agree with those values.
        XOBT = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Door Handle Type")
        hardware = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Color")
        activepanel = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Active Panel")
        operation = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Unit Operation")
        PanelThickness = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Panel Thickness")
        PanelHinging = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Panel Hinging")
        strDoorEscutcheon = oWindow.GetQuestionCurrentBackEndValue("Component Parts", "Door Escutcheon Plate")

        If activepanel = "Active Panel" Then
            strpanel = "Active"
        ElseIf activepanel = "Inactive Panel" Then
            strpanel = "Inactive"
        End If
        PanelHingeSide = ""
        If operation.Contains("Inswing") Then PanelHingeSide = "Inswing"
        If operation.Contains("Outswing") Then PanelHingeSide = "Outswing"

        sngPanelCharge = oWindow.LookupPricingAttr(strpanel, "85", "-", "-", intPriceBookID)

        ' Any brand value other than the two tested leaves the description as initialised. Baldwin
        ' ignores hinging, so with handle type H and colour C an active panel gives "H
        ' Active/Entry C".
        If strWhichHardware = "Baldwin" Then
            If activepanel = "Active Panel" Then
                strPVCDOOR_Hardware = XOBT & " Active/Entry " & hardware
            ElseIf activepanel = "Inactive Panel" Then
                strPVCDOOR_Hardware = XOBT & " Patio " & hardware
            ElseIf activepanel = "Fixed Panel" Then
                strPVCDOOR_Hardware = XOBT & " Full Dummy " & hardware
            End If
        ElseIf strWhichHardware = "AshleyNorton" Then
            If activepanel = "Active Panel" Then
                ' Left hinging with Inswing and Right hinging with Outswing both yield Right. For
                ' example, H, escutcheon E, colour C with Left and Inswing gives "H E Active Right
                ' C". A hinging value other than Left or Right, or an operation naming neither
                ' swing, matches no branch.
                If (PanelHinging = "Left" And operation.Contains("Inswing")) Or (PanelHinging = "Right" And operation.Contains("Outswing")) Then
                    strPVCDOOR_Hardware = XOBT & " " & strDoorEscutcheon & " Active Right " & hardware
                ElseIf (PanelHinging = "Right" And operation.Contains("Inswing")) Or (PanelHinging = "Left" And operation.Contains("Outswing")) Then
                    strPVCDOOR_Hardware = XOBT & " " & strDoorEscutcheon & " Active Left " & hardware
                End If
            ElseIf activepanel = "Inactive Panel" Then
                ' Same handing mapping as the active case, with only the middle words differing;
                ' the fixed-panel branch below follows it too.
                If (PanelHinging = "Left" And operation.Contains("Inswing")) Or (PanelHinging = "Right" And operation.Contains("Outswing")) Then
                    strPVCDOOR_Hardware = XOBT & " " & strDoorEscutcheon & " InActive Right " & hardware
                ElseIf (PanelHinging = "Right" And operation.Contains("Inswing")) Or (PanelHinging = "Left" And operation.Contains("Outswing")) Then
                    strPVCDOOR_Hardware = XOBT & " " & strDoorEscutcheon & " InActive Left " & hardware
                End If
            ElseIf activepanel = "Fixed Panel" Then
                If (PanelHinging = "Left" And operation.Contains("Inswing")) Or (PanelHinging = "Right" And operation.Contains("Outswing")) Then
                    strPVCDOOR_Hardware = XOBT & " " & strDoorEscutcheon & " Full Dummy Right " & hardware
                ElseIf (PanelHinging = "Right" And operation.Contains("Inswing")) Or (PanelHinging = "Left" And operation.Contains("Outswing")) Then
                    strPVCDOOR_Hardware = XOBT & " " & strDoorEscutcheon & " Full Dummy Left " & hardware
                End If
            End If
        End If
        dtHardware = New DataTable
        ' The empty table created above is replaced by the query result, which is keyed by "BHDDR"
        ' and the composed description.
        dtHardware = oWindow.LibraryObject.BOM_GetSpecialOrderHardware("BHDDR", strPVCDOOR_Hardware)
        ' Only the first row is read, and only its Price column affects the result; every other
        ' column is visited and ignored.
        If dtHardware.Rows.Count > 0 Then
            drCurrentRow = dtHardware.Rows(0)
            For intCols As Integer = 0 To dtHardware.Columns.Count - 1
                strValue = ""
                objValue = drCurrentRow(intCols)
                ' Null and DBNull become an empty string, which fails IsNumeric and so ends in the
                ' 0.01 charge.
                If Not objValue Is Nothing AndAlso Not IsDBNull(objValue) Then strValue = objValue
                Select Case dtHardware.Columns(intCols).ColumnName
                    Case "Price"
                        ' AndAlso keeps CDec from running on a non-numeric string.
                        If IsNumeric(strValue) AndAlso CDec(strValue) <> 0 Then
                            decValue = strValue
                            ' This tests whether rounding to two decimals leaves the price
                            ' unchanged; either branch stores the price into the Single result.
                            If decValue = FormatNumber(decValue, 2) Then
                                songCharge = FormatNumber(decValue, 2)
                            Else
                                songCharge = decValue
                            End If
                        Else
                            ' The string converts implicitly to the Single 0.01.
                            songCharge = "0.01"
                        End If
                End Select
            Next intCols
        End If
        Return songCharge
    End Function

    Public Shared Function GetCommonFrameGroups( _
                    ByVal oWindow As AWindow) As FrameGroupCollection

        ' Convenience overload that never generates outer segments.
        Return GetCommonFrameGroups(oWindow, False)
    End Function
    ''' <summary>This function will use either the method supplied by sharedlibrary.GenerateFrameGroups which supports some
    ''' more complex scenarios or it will lean on a general algorithm.  The sharedlibrary.GenerateFrameGroups
    ''' will only really support complex mulling situations for Teutonic and Forgent.  Its use might be expanded upon in the future
    ''' to support alternative mulling methods.  In the meantime, the general algorithm does a good job of
    ''' adhering to the relatively common constraints that APIs need to adhere to.</summary>
    Public Shared Function GetCommonFrameGroups(ByVal oWindow As AWindow, _
                                               ByVal bGenerateOuterSegments As Boolean) As FrameGroupCollection
        Dim oFrameGroupCollection As FrameGroupCollection = Nothing

        If oWindow.SeriesName = "Teutonic Series" Or oWindow.SeriesName = "Forgent Series" Then

            Dim lstMullTypes As New List(Of MULLTYPES)
            lstMullTypes.Add(MULLTYPES.INTEGRAL_MULL)

            ' Parameters are built from the parent window group of the window's windowset, so
            ' groups cover that whole group with only integral mulls allowed.
            Dim params As New GenerateFrameGroupsParam(oWindow.ParentWindowset.ParentWindowGroup, lstMullTypes)
            params.GenerateOuterSegments = bGenerateOuterSegments
            ' Teutonic uses "Integral Mull" and Forgent overrides it with "Narrow (Mull Post)".
            Dim strMullOptionType As String = "Integral Mull"
            If oWindow.SeriesName = "Forgent Series" Then
                strMullOptionType = "Narrow (Mull Post)"
            End If
            params.MullOptionType = strMullOptionType

            oFrameGroupCollection = SharedLibrary.GenerateFrameGroups(params)

            'Sorting the frame group collection
            If oFrameGroupCollection IsNot Nothing Then
                For Each fg As FrameGroup In oFrameGroupCollection
                    ' Each group's WIDs list is sorted in place with IMulledStartYXComparer;
                    ' results from the manual path are returned without this sort.
                    fg.WIDs.Sort(New IMulledStartYXComparer)
                Next
            End If
        Else
            ' Every series other than the two named, including an unrecognised name, takes the
            ' general algorithm.
            oFrameGroupCollection = GenerateFrameGroups_Manual(oWindow, bGenerateOuterSegments)
        End If
        Return oFrameGroupCollection
    End Function
End Class
