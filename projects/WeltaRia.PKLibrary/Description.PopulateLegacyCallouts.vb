Option Strict Off
Option Explicit On

Imports WeltaRia.DataAccessInterface

''' <remarks>***********************************************************************************************
''' Legacy code assumes one callout per item, so use only one solid component callout and
''' merge various window configurations into the most applicable.
'''
''' AVSACommon.ProductCode = returns window set or unit callout, depending on whether you call from
'''     the window set or unit level.
''' window.ProductCode = returns specific window callout
'''
''' Group callouts:
''' AVSA with UnitGroup<> "Accessory" or "Other"--see separate routine for this.
''' UnitGroup<> "Other"
''' Window Group<> "FactoryMull" or "StockMull" (factory mulls only)
'''
''' IF PROBLEMS:
''' 1)
''' Window group callouts that have a mix of sash and full frame use ParentWindowSet.LayoutQuestions
''' ("Number of Panels Wide") which may not be correct
''' </remarks>
Partial Public Class Description
    Inherits NonCS_Description

    ''' <summary>
    ''' Fills the callout of every window in the first window's sub mull group, then the common's
    ''' own callout. When the common has no windows, or the first window has no sub mull group, no
    ''' window callouts are set here.
    ''' </summary>
    Private Sub PopulateLegacyCallouts( _
        ByVal oCommon As AVSACommon _
        )

        Dim smg As MullHelpers.SubMullGroup
        Dim wnd As AWindow

        If oCommon.Windows.Count > 0 Then
            smg = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))
            If Not smg Is Nothing Then
                For Each wnd In smg.WIDs
                    PopulateLegacyCallouts_SetProductCode(wnd)
                Next
            End If
        End If
        ' Runs even with no windows, because the common overload exits itself when Windows is
        ' empty.
        PopulateLegacyCallouts_SetProductCode(oCommon)

    End Sub


    ''' <remarks>***********************************************************************************************
    ''' The product code for parts is only displayed next to the part's name, not the unit.
    ''' </remarks>
    Private Sub PopulateLegacyCallouts_SetProductCode( _
        ByVal window As AWindow _
        )

        window.ProductCode = PopulateLegacyCallouts_GetWindowCallout(window)

    End Sub


    ''' <remarks>***********************************************************************************************
    ''' The product code for parts is only displayed next to the part's name, not the unit.
    ''' </remarks>
    Private Sub PopulateLegacyCallouts_SetProductCode( _
        ByVal oCommon As AVSACommon _
        )

        Dim strCallout As String = ""
        Dim strUnit As String
        Dim strSubUnit As String

        'Stop processing if there are no windows.
        '(under some conditions we only have a common and we don't need to get a callout
        'number for this common; we already have those callout numbers within each window object).
        If oCommon.Windows.Count = 0 Then Exit Sub

        ' Unit type and sub unit type come from the first window only, and every branch below keys
        ' off that window.
        strUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Unit Type", True)
        strSubUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Sub Unit Type", True)

        'NOTE: The Unit code should never be "Parts" since we changed that to "Frame Only"!
        If oCommon.Windows(0).SeriesName = "Parts" Then
            'PARTS (not for supply chain)
            'get the actual part number
            If Not oCommon.Windows(0).QuestionGroups("Component Parts") Is Nothing Then
                If Not oCommon.Windows(0).QuestionGroups("Component Parts").Questions("Part Number") Is Nothing Then
                    If oCommon.Windows(0).QuestionGroups("Component Parts").Questions("Part Number").Visible Then
                        strCallout = oCommon.Windows(0).QuestionGroups("Component Parts").Questions("Part Number").CurrentStringValue
                    End If
                End If
            End If
            ' Falls back to the product tree name when the part number question is missing, hidden
            ' or empty.
            If strCallout = "" Then strCallout = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oCommon.Windows(0))

        ElseIf CSSharedFunctions.CC_IsOtherMilenixItem(oCommon.Windows(0)) Then
            ' These items get a fixed callout and do not use unit type or part number.
            strCallout = "Other Milenix Item"

        ElseIf CSSharedFunctions.CC_IsOtherMilenixPart(oCommon.Windows(0)) Then
            'There are a lot of ways parts are being entered,
            'so pull the part number.
            If Not oCommon.Windows(0).QuestionGroups("Part") Is Nothing Then
                If Not oCommon.Windows(0).QuestionGroups("Part").Questions("Part Number") Is Nothing Then
                    If oCommon.Windows(0).QuestionGroups("Part").Questions("Part Number").Visible Then
                        ' If the "Part" group or its part number question is missing or hidden,
                        ' the callout stays empty.
                        strCallout = oCommon.Windows(0).QuestionGroups("Part").Questions("Part Number").CurrentStringValue
                    End If
                End If
            End If

        ElseIf strUnit = "Component Part Kit" Then
            ' For a kit, the "Component Part" back end value is used first. If it is empty,
            ' "Component Part Type" is used. A visible, non-empty "Other Component Part Number (If
            ' Available)" then replaces that type.
            strCallout = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Component Part", True)
            If strCallout = "" Then
                strCallout = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Component Part Type", True)
                If Not oCommon.Windows(0).QuestionGroups("Unit") Is Nothing Then
                    If Not oCommon.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)") Is Nothing Then
                        If oCommon.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").Visible Then
                            If Not oCommon.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").CurrentStringValue = "" Then
                                strCallout = oCommon.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").CurrentStringValue
                            End If
                        End If
                    End If
                End If
            End If

        ElseIf Not (strUnit = "Complete Unit" Or strUnit = "Frame Only" Or strUnit = "") Then
            'Replacing "Only" with nothing would change "Frame Only" to "Frame", but
            'this result was incorrectly identified as a Unit (window) Callout option by implementation
            'of an "invalid callout" error, which was supposed to only be obtained
            'if there were no callouts found. To fix the inconsistency, the result of "Frame"
            'should be directed at the PC questions so that the system provides a component callout
            'for hardware (mulling and installation accessories) only scenarios where 
            'Unit Type = "Frame Only". When Unit Type = "Frame Only", both PC questions should be directed
            'at "Frame" and "Frame Only" should only be used on the screen. That way, we will always
            'look for a component callout when ordering a Get All Hardware order.

            'This conversion code is run on a unit by unit basis at the beginning of this sub.
            'So unless the window is at the bottom of a subunit, this code should not be called all at once.
            'But it is. So sash needs to be checked for any subunit.

            strCallout = Trim(Replace(strUnit, "Only", ""))
            ' This test runs after "Only" has been removed, so "Sash Only" also becomes "Panel"
            ' when the window set has more than zero panels wide.
            If strCallout = "Sash" Then
                If Not oCommon.Windows(0).ParentWindowset Is Nothing Then
                    If Not oCommon.Windows(0).ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                        If oCommon.Windows(0).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue > 0 Then
                            strCallout = "Panel"
                        End If
                    End If
                End If
            End If

            ' Sub unit "All" is numbered as 1. An empty sub unit or "Specify Sub Unit Per Mull"
            ' adds no number.
            If strSubUnit = "All" Then
                strCallout = strCallout & " 1"

            ElseIf strSubUnit = "" Or strSubUnit = "Specify Sub Unit Per Mull" Then
                'Do nothing

            Else
                Dim sUnitWithoutLetters As String
                ' Strips ordinal suffixes so "1st", "2nd" and "3rd" become "1", "2" and "3",
                ' giving "Sash 2" for unit "Sash Only" and sub unit "2nd". Replace is
                ' case-sensitive here, and "4th" keeps its "th", so it is not numeric and is
                ' appended whole as "Sash 4th".
                sUnitWithoutLetters = Replace(Replace(Replace(strSubUnit, "st", ""), "nd", ""), "rd", "")
                If IsNumeric(sUnitWithoutLetters) Then
                    strCallout = strCallout & " " & sUnitWithoutLetters
                Else
                    strCallout = strCallout & " " & strSubUnit
                End If

            End If

        Else
            'The label is never populated with a unit callout if there is only one unit on the window set.
            'Because no product code was found, the callout found for the window should be the default
            'for the window set.
            Dim smg As MullHelpers.SubMullGroup
            ' Holds one window list per factory-mulled group, built from the sub mull group below.
            Dim windows As New List(Of WindowList)

            smg = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))

            If Not smg Is Nothing Then
                For Each wnd As AWindow In smg.WIDs

                    ' A window already found in a list built for an earlier window is skipped.
                    ' This way each list is created once and its callout is not repeated. Windows
                    ' are compared by reference.
                    Dim addWindowList As Boolean = True
                    For Each GroupWnds As WindowList In windows
                        For Each window As AWindow In GroupWnds
                            If window Is wnd Then
                                addWindowList = False
                            End If
                        Next
                    Next

                    'If a window list for this window doesn't already exist
                    'create a new list, add it to the list of window lists
                    'and add the new window to this list
                    If addWindowList Then
                        windows.Add(CreateCalloutWindowList(wnd, "FactoryMull"))
                    End If
                Next
            End If

            'string together the group callouts for each group of windows
            For Each groupWindows As WindowList In windows

                ' The sub mull group can span several commons. Only a list whose first window
                ' belongs to this common adds to this common's callout.
                If oCommon.Windows.Contains(groupWindows(0)) Then

                    'get the callout for the window group
                    Dim groupCallout As String
                    Dim hingePositions As String

                    groupCallout = PopulateLegacyCallouts_GetWindowGroupCallout(groupWindows(0))

                    ' Only a group of exactly one window gets a frame assembly suffix.
                    ' Multi-window groups keep the bare group callout.
                    If groupWindows.Count = 1 Then
                        '# 10. For Stock Units:
                        '   if Unit Attribute "Frame Assembly" = "Frame Knocked Down" then Frame KD
                        '   if Unit Attribute "Frame Assembly" = "Frame Knocked Down–Panel(s) Loose" then Frame KD
                        '   if Unit Attribute "Frame Assembly" = "Frame Setup" then Frame Setup No Panels
                        '   if Unit Attribute "Frame Assembly" = "Frame Setup–Panel(s) Loose" then Frame Setup, No Panels
                        '   if Unit Attribute "Frame Assembly" = "Frame Setup and All Panels Installed" then nothing
                        '   if Unit Attribute "Frame Assembly" = "Frame Setup–Panel(s) Installed" then Frame Setup, Stat Panel(s), Stat Panel Position(s): ie Frame Setup, Stat Panel(s) 1,2
                        '   if Unit Attribute "Frame Assembly" = "Frame Setup and Stationary Panel(s) Installed" then Frame Setup, with Stat Panel(s), Stat Panel Position(s): ie Frame Setup, Stat Panel(s) 1,2"
                        Dim strFrameAssembly As String
                        ' Frame assembly and hinging are read from the common's first window, not
                        ' from the group's first window.
                        strFrameAssembly = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Frame Assembly", True)
                        ' Matching is exact, so the dash and spacing must match the stored back
                        ' end value. A value not listed here adds no suffix, the same as "Frame
                        ' Setup and All Panels Installed".
                        Select Case strFrameAssembly
                            Case "Frame Knocked Down", "Frame Knocked Down - Panel(s) Loose"
                                groupCallout = groupCallout & "-Frame KD"
                            Case "Frame Setup", "Frame Setup - Panel(s) Loose"
                                groupCallout = groupCallout & "-Frame Setup, No Panels"
                            Case "Frame Setup and All Panels Installed"
                                'nothing
                            Case "Frame Setup - Panel(s) Installed", _
                            "Frame Setup and Stationary Panel(s) Installed", _
                            "Frame Setup - Stat Panel(s) Installed"
                                groupCallout = groupCallout & "-Frame Setup, with Panel"
                                hingePositions = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Hinging", True)
                                ' Positions are 1-based and every character advances the count,
                                ' but only "F" and "S" add a number. For example, hinging "XFS" on
                                ' group callout "MULL" gives "MULL-Frame Setup, with Panel, 2, 3".
                                For i As Integer = 1 To hingePositions.Length
                                    If Mid(hingePositions, i, 1) = "F" Or Mid(hingePositions, i, 1) = "S" Then
                                        If Not groupCallout.EndsWith("Panels") Then
                                            groupCallout = groupCallout & ","
                                        End If
                                        groupCallout = groupCallout & " " & i
                                    End If
                                Next
                        End Select

                    End If

                    ' "Frame Only" orders always carry a frame component. The Contains check stops
                    ' a second "Frame" when an assembly suffix already added one, so "MULL"
                    ' becomes "MULL-Frame" but "MULL-Frame KD" is left as is.
                    If strUnit = "Frame Only" And Not groupCallout.Contains("Frame") Then
                        'add component callout for frame mulls that are ordered with only the frame / hardware option
                        groupCallout &= "-Frame"
                    End If

                    ' The " : " separator goes only between two non-empty parts. For example,
                    ' "MULL" and "VQMULL" join as "MULL : VQMULL".
                    If strCallout <> "" And groupCallout <> "" Then
                        strCallout = strCallout & " : "
                    End If

                    strCallout = strCallout & groupCallout
                End If
            Next

        End If

        oCommon.ProductCode = strCallout

    End Sub

    ''' <remarks>***********************************************************************************************
    ''' Returns the group callout for the factory mulled window group that holds the window.
    ''' Stock groups use the window set callout.
    ''' </remarks>
    Private Function PopulateLegacyCallouts_GetWindowGroupCallout( _
            ByVal window As AWindow _
        ) As String
        ' Starts empty. A custom group whose series matches none of the branches below stays empty
        ' and ends as "Callout Not Found".
        PopulateLegacyCallouts_GetWindowGroupCallout = ""

        Dim common As AVSACommon = window.ParentCommon
        Dim windowset As AWindowset = window.ParentWindowset
        Dim groupWindows As WindowList = CreateCalloutWindowList(window, "FactoryMull")
        Dim stockWindowList As WindowList = CreateCalloutWindowList(window, "StandardFactoryMull")

        ' Equal counts for the factory mull list and the standard factory mull list mark the group
        ' as stock. A stock group takes the window set style callout instead of a series mull
        ' code.
        If groupWindows.Count = stockWindowList.Count Then
            '#16. If unit is stock, use the component unit style callout.
            PopulateLegacyCallouts_GetWindowGroupCallout = PopulateLegacyCallouts_GetWindowsetCallout(window)

        Else
            '#17. If unit is custom use this logic for each window group:
            '   Determine the series of the windows:
            '       Classic Series
            '       Forgent Series
            '       Heritage Series
            '       Windquest Series
            '       Teutonic Series
            '       VistaLuxe Collection
            '       Ultra Series
            '       Latitude Series
            '   Determine whether there are any casement bows
            '   Determine whether there are any casement bays
            '   Determine whether there are any double hung or single hung bays
            '   Determine whether there are craftsman, fiberglass sash or pocket windows
            '   Determine whether there are other items, other parts or special order items

            'Process Windows
            Dim isCasementBow, isCasementBay, isDoubleHungBay, isCustom, is16_14Extension, isTanTrim, isCraftsman, isFiberglassSash, _
            isPocketExtension, isSingleHungBay As Boolean
            Dim isHeritage, isClassic, isUltra, isVistaLuxe, isLatitude, isWindquest, isTeutonic, isForgent As Boolean
            Dim isSpecialOrder, isOtherMilenixItem, isOtherMilenixPart As Boolean
            Dim hingeAngle As Single
            isHeritage = False
            isCasementBow = False
            isClassic = False
            isUltra = False
            isVistaLuxe = False
            isLatitude = False
            isWindquest = False
            isTeutonic = False
            isForgent = False
            isCasementBay = False
            isDoubleHungBay = False
            isCraftsman = False
            isFiberglassSash = False
            isPocketExtension = False
            isSingleHungBay = False
            isOtherMilenixItem = False
            isOtherMilenixPart = False
            isSpecialOrder = False
            ' Each flag is set if any window in the group matches, so a mixed group carries every
            ' flag its windows raise.
            For Each wnd As AWindow In groupWindows

                Select Case wnd.SeriesName
                    Case "Ultra Series"
                        isUltra = True
                    Case "Heritage Series"
                        isHeritage = True
                    Case "Classic Series"
                        isClassic = True
                    Case "VistaLuxe Collection"
                        isVistaLuxe = True
                    Case "Latitude Series"
                        isLatitude = True
                    Case "Windquest Series"
                        isWindquest = True
                    Case "Teutonic Series"
                        isTeutonic = True
                    Case "Forgent Series"
                        isForgent = True
                    Case Else

                End Select
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(wnd, "Unit", "Model", True) = "Craftsman" Then
                    isCraftsman = True
                End If
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(wnd, "Unit", "Sash Material", True) = "Fiberglass" Then
                    isFiberglassSash = True
                End If
                If CSSharedFunctions.CC_IsPocketWindow(wnd) Then
                    isPocketExtension = True
                End If
                If CSSharedFunctions.CC_IsCasementBow(wnd) Then
                    isCasementBow = True
                End If
                If CSSharedFunctions.CC_IsCasementBay(wnd) Then
                    isCasementBay = True
                End If
                If CSSharedFunctions.CC_IsDoubleHungBay(wnd) Then
                    isDoubleHungBay = True
                End If
                If CSSharedFunctions.CC_IsSingleHungBay(wnd) Then
                    isSingleHungBay = True
                End If
                If CSSharedFunctions.CC_IsOtherMilenixItem(wnd) Then
                    isOtherMilenixItem = True
                End If
                If CSSharedFunctions.CC_IsOtherMilenixPart(wnd) Then
                    isOtherMilenixPart = True
                End If
                If CSSharedFunctions.CC_IsSpecialOrderItem(wnd) Then
                    isSpecialOrder = True
                End If
            Next

            'Determine group callout
            If isOtherMilenixPart Then
                PopulateLegacyCallouts_GetWindowGroupCallout = "COMPONENT"

            ElseIf isOtherMilenixItem Or isSpecialOrder Then
                PopulateLegacyCallouts_GetWindowGroupCallout = "CUSTOM"

            ElseIf isLatitude Then
                If isCasementBow Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "VCWCUST"
                ElseIf isCasementBay Or isDoubleHungBay Or isSingleHungBay Then
                    hingeAngle = 0
                    ' A missing "Angle Of Deflection" leaves the angle at 0, giving "0VCYCUST".
                    ' CStr writes a Single without trailing zeros, so 40 gives "40VCYCUST" and
                    ' 22.5 gives "22.5VCYCUST".
                    Dim fltHingeAngle As Dimension = window.ParentWindowset.Dimensions("Angle Of Deflection")
                    If Not fltHingeAngle Is Nothing Then
                        hingeAngle = fltHingeAngle.Value
                    End If
                    ' Casement bay wins over double hung bay, and double hung bay wins over single
                    ' hung bay, when a group has more than one.
                    If isCasementBay Then
                        PopulateLegacyCallouts_GetWindowGroupCallout = CStr(hingeAngle) & "VCYCUST"               ' 40VCYCUST  where 40 is the angle of deflection attached to the windowset
                    ElseIf isDoubleHungBay Then
                        PopulateLegacyCallouts_GetWindowGroupCallout = CStr(hingeAngle) & "VRYCUST"               ' 40VRYCUST  where 40 is the angle of deflection attached to the windowset
                    ElseIf isSingleHungBay Then
                        PopulateLegacyCallouts_GetWindowGroupCallout = CStr(hingeAngle) & "VSYCUST"               ' 40VSYCUST  where 40 is the angle of deflection attached to the windowset
                    End If
                Else
                    PopulateLegacyCallouts_GetWindowGroupCallout = "VMULL"
                End If

            ElseIf isWindquest Then
                PopulateLegacyCallouts_GetWindowGroupCallout = "VQMULL"

            ElseIf isTeutonic Then
                PopulateLegacyCallouts_GetWindowGroupCallout = "V4MULL"

            ElseIf isForgent Then
                PopulateLegacyCallouts_GetWindowGroupCallout = "MMULL"

            ElseIf isUltra Then
                If isCasementBow Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UCSBOW"
                ElseIf isCasementBay Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UCSBAY"
                ElseIf isDoubleHungBay Or isSingleHungBay Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UDHBAY"
                ElseIf isCraftsman And Not isFiberglassSash Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UCRMULL"
                ElseIf isFiberglassSash And Not isCraftsman Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UDRMULL"
                ElseIf isPocketExtension Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UPMULL"
                Else
                    PopulateLegacyCallouts_GetWindowGroupCallout = "UMULL"
                End If

            ElseIf isHeritage Then
                If isCasementBow Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "WCSBOW"
                ElseIf isCasementBay Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "WCSBAY"
                ElseIf isDoubleHungBay Or isSingleHungBay Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "WDHBAY"
                ElseIf isCraftsman And Not isFiberglassSash Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "CRMULL"
                ElseIf isFiberglassSash And Not isCraftsman Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "KDRMULL"
                Else
                    PopulateLegacyCallouts_GetWindowGroupCallout = "MULL"
                End If

            ElseIf isClassic Then
                If isCasementBow Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "CCSBOW"
                ElseIf isCasementBay Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "CCSBAY"
                ElseIf isDoubleHungBay Or isSingleHungBay Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "CDHBAY"
                ElseIf isCraftsman And Not isFiberglassSash Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "CRMULL"
                ElseIf isFiberglassSash And Not isCraftsman Then
                    PopulateLegacyCallouts_GetWindowGroupCallout = "KDRMULL"
                Else
                    PopulateLegacyCallouts_GetWindowGroupCallout = "MULL"
                End If

            ElseIf isVistaLuxe Then
                PopulateLegacyCallouts_GetWindowGroupCallout = "VLMULL"
            End If
        End If

        ' The ToLower comparison treats "N/A" in any letter case the same as an empty callout.
        If PopulateLegacyCallouts_GetWindowGroupCallout = "" Or PopulateLegacyCallouts_GetWindowGroupCallout.ToLower = "n/a" Then
            'The product code is not populated with a unit callout if
            'there is only one unit on the window set. If there was 
            'no window callout found for the window set earlier because 
            'no records were available for the window group, then 
            'the callout should have been found for the window and
            'should be the default for the window set.

            PopulateLegacyCallouts_GetWindowGroupCallout = "Callout Not Found"
        End If

    End Function

End Class
