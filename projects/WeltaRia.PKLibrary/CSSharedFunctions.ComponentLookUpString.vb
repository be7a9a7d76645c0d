' Builds a lookup key for a replacement or stand-alone component from the answers on a configured
' window or door, for use in a report field. The single shared function reads every unit-type flag
' and question answer first. It then runs a series of independent sections in a fixed order: vinyl
' hardware, vinyl frame and sash pieces, lineal and bulk parts, and non-vinyl parts. Each section
' that applies overwrites the running result, so when several apply the last one wins. Most
' sections produce a "name|color|location" triple; the non-vinyl stand-alone branch returns a bare
' part number instead.
Imports System.ComponentModel
Imports System.Text
Imports System.Linq

Imports ZALDETIA.DataObjects
Imports ZALDETIA.DataServices
Imports ZALDETIA.Services
Imports ZALDETIA.Services.Localization
Imports System.Runtime.InteropServices
Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region " BYMS Component Part - Reporting - Component Lookup field for CR "
    ''' <summary>
    ''' Returns the lookup key for the given unit, or an empty string when no section applies. For
    ''' example, a non-vinyl part whose stand-alone flag is set but matches none of the stand-alone
    ''' categories keeps whatever an earlier section produced, which may be empty. The window is
    ''' only read here and is never changed.
    ''' </summary>
    Private Shared Function ComponentLookUpString(ByVal oWindow As Window) As String
        'Solution for BYMS Components on CRs

        Dim strCompLookUp As String = String.Empty

        ' All flags are computed once, up front, and the sections below only test them. This is
        ' why each section can be checked without repeating the helper calls. The vinyl and
        ' lineal-bulk flags decide which of the later sections run at all.
        Dim boolIsLinealBulk As Boolean = CC_IsLinealBulkParts(oWindow)
        Dim boolIsLinealWeatherstrip As Boolean = CC_IsLinealWeatherstrip(oWindow)
        Dim boolIsBulkFastenersAdhesives As Boolean = CC_IsBulkFastenersAdhesives(oWindow)
        Dim boolIsBulkPaint As Boolean = CC_IsBulkPaint(oWindow)
        Dim boolIsVinyl As Boolean = CC_IsVinyl(oWindow)

        ' These unit-type and width-count flags are not exclusive as far as this method knows.
        ' Several branches combine them with Or, so a unit that reports more than one type takes
        ' the first matching branch inside each If/ElseIf chain.
        Dim boolIsCasement As Boolean = CC_IsCasement(oWindow)
        Dim boolIsAwning As Boolean = CC_IsAwning(oWindow)
        Dim boolIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim boolIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim boolIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
        Dim boolIsSingleSlider As Boolean = CC_IsSingleSlider(oWindow)
        Dim boolIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
        Dim boolIsPictureSlider As Boolean = CC_IsPictureSlider(oWindow)
        Dim boolIsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
        Dim boolIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
        Dim boolIsFrenchHinged As Boolean = CC_IsFrenchHinged(oWindow)
        Dim boolIs_Windquest As Boolean = CC_IsWindquest(oWindow)
        Dim boolIsOneWide As Boolean = CC_IsOneWide(oWindow)
        Dim boolIsTwoWide As Boolean = CC_IsTwoWide(oWindow)
        Dim boolIsThreeWide As Boolean = CC_IsThreeWide(oWindow)
        Dim boolIsFourWide As Boolean = CC_IsFourWide(oWindow)
        Dim boolIsHalfRound As Boolean = CC_IsHalfRound(oWindow)
        Dim boolIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(oWindow)

        ' The stand-alone flags only matter in the non-vinyl section near the end. The first one
        ' gates the whole stand-alone branch, and the others choose between returning a stored
        ' part number and running the vinyl extrusion query.
        Dim boolIsStandAloneComponentParts As Boolean = CC_IsStandAloneComponentParts(oWindow)
        Dim boolIsStandAloneComponentPartsDoorHandleSets As Boolean = CC_IsStandAloneComponentPartsDoorHandleSets(oWindow)
        Dim boolIsStandAloneComponentPartsDoorHinges As Boolean = CC_IsStandAloneComponentPartsDoorHinges(oWindow)
        Dim boolIsStandAloneComponentPartsDoorStrikes As Boolean = CC_IsStandAloneComponentPartsDoorStrikes(oWindow)
        Dim boolIsStandAloneComponentPartsDoorLockingHardware As Boolean = CC_IsStandAloneComponentPartsDoorLockingHardware(oWindow)
        Dim boolIsStandAloneComponentPartsWindowOperatingHardware As Boolean = CC_IsStandAloneComponentPartsWindowOperatingHardware(oWindow)
        Dim boolIsStandAloneComponentPartsWindowWeatherstrip As Boolean = CC_IsStandAloneComponentPartsWindowWeatherstrip(oWindow)
        Dim boolIsStandAloneComponentPartsDoorWeatherstrip As Boolean = CC_IsStandAloneComponentPartsDoorWeatherstrip(oWindow)
        Dim boolIsStandAloneComponentPartsSealants As Boolean = CC_IsStandAloneComponentPartsSealants(oWindow)
        Dim boolIsStandAloneComponentPartsPaintStain As Boolean = CC_IsStandAloneComponentPartsPaintStain(oWindow)
        Dim boolIsStandAloneComponentPartsVinylExtrusion As Boolean = CC_IsStandAloneComponentPartsVinylExtrusion(oWindow)

        ' The series name is compared against exact literals throughout. A series name that is
        ' spelled differently from those literals falls through to the generic branches.
        Dim strSeriesName As String = oWindow.SeriesName
        'get the question values
        Dim _strVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", False)
        ' Most answers are read with True as the last argument, and only the model value uses
        ' False. Every answer is later compared as a string with exact equality or Contains, so an
        ' answer that is missing or differently cased does not match any branch.
        Dim strComponentName As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True)
        Dim strPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)
        Dim strPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        Dim strEgress As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Egress Hardware", True)
        Dim strCoastal As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Coastal Hardware", True)
        Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True)
        Dim strDoorHandle As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim strDoorStrikeColor As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Strike Color", True)
        Dim strTypeOfWeatherstrip As String = GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Type of Weatherstrip", True)
        Dim strComponentPartNumber As String = GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Component Part Number", True)
        Dim strTypeOfPart As String = GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Type of Part", True)
        Dim strExteriorColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
        Dim strFrameAssemble As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly", True)
        Dim strWhichPiece As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
        Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim strWindowHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)
        Dim strStileLocksHandleType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Stile Locks Handle Type", True)
        Dim strHingeColor As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Color", True)
        Dim strStileLocksColor As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Stile Locks Color", True)
        ' The vintage answer from the Unit group is separate from the model answer read into
        ' _strVintage. Only this value drives the sliding door handle and hardware piece rules in
        ' the non-vinyl section.
        Dim strBYMSVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)

        'method will set these values based on the logic below
        Dim strBYMSComponentName As Object = ""
        ' The color and location slots start as "-", so a triple whose branch never sets them
        ' still has three pipe-separated fields. For example, a component with no matching rule
        ' yields "Name|-|-". The slots are declared As Object, so string concatenation and the
        ' later Contains calls on the component name rely on late binding.
        Dim strBYMSHardWareColor As Object = "-"
        Dim strBYMSCoastalLocation As Object = "-"
        ' The length stays 0 unless the unit is lineal bulk. A zero length therefore falls to the
        ' RebarPF name in the rebar rule.
        Dim dblLinealBulkLength As Single = 0

        ' if linealbulk get length
        If boolIsLinealBulk Then
            ' The length is read only for lineal bulk units, because the Lineal-Bulk Parts group
            ' is only expected on those units. It is used later to choose between the fixed-length
            ' rebar names.
            dblLinealBulkLength = oWindow.QuestionGroups("Lineal-Bulk Parts").Questions("Part Length").CurrentFloatValue
        End If

        ' if replacement get the correct name and part type from questions
        If CC_IsFieldService(oWindow) Then
            ' For field service units, the replacement answers take the place of the ordinary
            ' component and part type answers before anything else uses them. Because of this,
            ' every rule below keys on the replacement values.
            strComponentName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part", True)
            strPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True)
        End If

        ' The lookup name starts as the component name, and the vinyl rules then rename it in
        ' place. The non-vinyl section instead builds its result from strComponentName, so renames
        ' made through this variable do not reach that section's output.
        strBYMSComponentName = strComponentName

        ' On vinyl units, any hardware color containing "Custom" is treated as White before the
        ' rules below copy it into the color slot. For example, a custom bronze answer becomes
        ' White in the key.
        If (strHardwareColor.Contains("Custom") And boolIsVinyl) Then
            strHardwareColor = "White"
        End If

        '------------------------------------------------------------------------------------------------------------
        '--- This Section is the PART NUMBER for Component Parts and all other non-Unit Level Parts 

        If boolIsVinyl And Not boolIsLinealBulk And strPartType <> "Sash Components" And strPartType <> "Frame Components" Then

            ' This is the vinyl hardware section, which is skipped for lineal bulk units and for
            ' frame or sash pieces; those are handled by the section after it. Inside, casement or
            ' awning units go through the rules below. Later blocks for hung or slider units,
            ' sliding doors and exterior doors can each adjust the same three slots, in that
            ' order.
            If (boolIsCasement Or boolIsAwning) Then
                ' For the listed handle and lock pieces, the color slot takes the hardware color,
                ' which may already have been forced to White by the Custom rule above.
                If strComponentName = "Multi-Point Lock" Or strComponentName = "Handle Cover" Or _
                     strComponentName = "ADA Handle" Or strComponentName = "ADA Cover" Or _
                          strComponentName = "ADA Cover Left" Or strComponentName = "ADA Cover Left" Or _
                          strComponentName = "Folding Handle" Or strComponentName = "Locking Handle" Or _
                           strComponentName = "Handle with Cover" Then
                    strBYMSHardWareColor = strHardwareColor
                End If

                ' For the cover-type pieces, the location slot records the hinging side. Any
                ' hinging answer other than L or R defaults the location to L.
                If strComponentName = "ADA Cover" Or strComponentName = "ADA Cover Left" Or strComponentName = "Handle with Cover" Then
                    If strHinging = "L" Or strHinging = "R" Then
                        strBYMSCoastalLocation = strHinging
                    Else
                        strBYMSCoastalLocation = "L"
                    End If

                End If
                ' On one specific series, the stud bracket's color slot holds the hinging answer
                ' rather than a color.
                If strComponentName = "Stud Bracket" And (strSeriesName = "Latitude Series") Then
                    strBYMSHardWareColor = strHinging
                End If
                ' The keeper places the series name in the color slot, which is shortened to its
                ' first word at the end of the section. The location is CS for casement and AW
                ' otherwise.
                If strComponentName = "Keeper" Then
                    strBYMSHardWareColor = strSeriesName
                    If boolIsCasement = True Then
                        strBYMSCoastalLocation = "CS"
                    Else
                        strBYMSCoastalLocation = "AW"
                    End If
                End If

                '---  Special Function - ComponentLookUpString Pieces (This is the General Catch All Handle for CRs)

                If strComponentName = "Sash Lock" Then
                    ' On a casement or awning, the sash lock always takes location AW, even on a
                    ' casement. This value comes from this rule, not from the unit-type test.
                    strBYMSHardWareColor = strHardwareColor
                    strBYMSCoastalLocation = "AW"
                End If
                ' For casements, the operator name is chosen by unit width. Widths of 23.5 and up
                ' give the dual arm name, and widths from 13 up to but not including 17.5 give the
                ' single arm name. Every other width, including below 13 and from 17.5 up to 23.5,
                ' gives the Dyad name; for example, a width of 20 yields "Dyad Operator". Awnings
                ' always use the awning operator name.
                If strComponentName = "Operator" Then
                    If boolIsCasement = True Then
                        If oWindow.Width >= 23.5 Then
                            strBYMSComponentName = "Dual Arm Operator"
                        ElseIf oWindow.Width >= 13 And oWindow.Width < 17.5 Then
                            strBYMSComponentName = "Single Arm Operator"
                        Else
                            strBYMSComponentName = "Dyad Operator"
                        End If
                    ElseIf boolIsAwning = True Then
                        strBYMSComponentName = "Awning Operator"
                    End If
                    ' Only non-awning units put the hinging answer in the color slot for the
                    ' operator. An awning operator keeps the default "-".
                    If boolIsAwning = False Then
                        strBYMSHardWareColor = strHinging
                    End If
                End If

                If strComponentName = "Tie Bar Guide" And strSeriesName = "Windquest Series" Then
                    strBYMSHardWareColor = "Windquest"
                End If

                ' For casements, hinge arms and tracks get a -13 suffix, egress names, or -E and
                ' -C suffixes. Tracks and pairs always take -13. Single arms take -13 only at
                ' widths of 17.5 and up; below that they become the Egress-named arm, with no
                ' further suffix.
                If strComponentName = "Hinge Arm LL" Or strComponentName = "Hinge Arm UL" Or strComponentName = "Hinge Track LL" Or strComponentName = "Hinge Track UL" Or strComponentName = "Hinge Arm Pair" Or strComponentName = "Hinge Track Pair" Then
                    If boolIsCasement = True Then
                        ' For example, a Hinge Arm LL on a 15-wide casement fails both halves of
                        ' this test and becomes "Hinge Arm LL Egress". The same arm on an 18-wide
                        ' casement becomes "Hinge Arm LL-13".
                        If (strComponentName <> "Hinge Arm LL" And strComponentName <> "Hinge Arm UL") Or (oWindow.Width >= 17.5 And (strComponentName = "Hinge Arm LL" Or strComponentName = "Hinge Arm UL")) Then
                            strBYMSComponentName = strComponentName & "-13"
                        ElseIf strComponentName = "Hinge Arm LL" Then
                            strBYMSComponentName = "Hinge Arm LL Egress"
                        ElseIf strComponentName = "Hinge Arm UL" Then
                            strBYMSComponentName = "Hinge Arm UL Egress"
                        End If
                        ' For single arms and tracks that did not become Egress names, the -E or
                        ' -C suffix is built from the original name, so it replaces -13. For
                        ' example, a coastal Hinge Track UL becomes "Hinge Track UL-C". Egress
                        ' takes priority over coastal when both answers are Yes.
                        If (strBYMSComponentName <> "Hinge Arm UL Egress" And strBYMSComponentName <> "Hinge Arm LL Egress") And strComponentName <> "Hinge Arm Pair" And strComponentName <> "Hinge Track Pair" Then
                            If strEgress = "Yes" Then
                                strBYMSComponentName = strComponentName & "-E"
                            ElseIf strCoastal = "Yes" Then
                                strBYMSComponentName = strComponentName & "-C"
                            End If
                        Else
                            ' Pairs keep -13 and have -E or -C appended to it. For example, an
                            ' egress Hinge Arm Pair becomes "Hinge Arm Pair-13-E".
                            If strBYMSComponentName.Contains("Hinge Arm Pair") Or strBYMSComponentName.Contains("Hinge Track Pair") Then
                                If strEgress = "Yes" Then
                                    strBYMSComponentName += "-E"
                                ElseIf strCoastal = "Yes" Then
                                    strBYMSComponentName &= "-C"
                                End If
                            End If

                        End If
                    End If
                End If

                If strComponentName = "Operator Bracket" And strSeriesName = "Windquest Series" Then
                    strBYMSCoastalLocation = "Windquest"
                End If

                ' For these three hinge arm names, a Yes coastal answer changes only the location
                ' slot to "Coastal"; the name stays as it is.
                If (strComponentName = "10"" Egress Hinge Arm" Or strComponentName = "10"" Hinge Arm" Or strComponentName = "13"" Hinge Arm") AndAlso strCoastal = "Yes" Then
                    strBYMSCoastalLocation = "Coastal"
                End If

                ' For awnings on the two series tested here, the suffix on generic hinge arms and
                ' tracks is picked from height bands. These bands differ between the two series.
                If strComponentName = "Hinge Arm" Or strComponentName = "Hinge Track" Then
                    If boolIsAwning And strSeriesName = "Latitude Series" Then
                        ' On the first series, the bands are: below 17.5 gives -10, below 23.5
                        ' gives -14, below 30 gives -18, and anything else gives -22. For example,
                        ' a height of 24 yields "Hinge Arm-18".
                        If oWindow.Height < 17.5 Then
                            strBYMSComponentName = strComponentName & "-10"
                        ElseIf oWindow.Height < 23.5 Then
                            strBYMSComponentName = strComponentName & "-14"
                        ElseIf oWindow.Height < 30.0 Then
                            strBYMSComponentName = strComponentName & "-18"
                        Else
                            strBYMSComponentName = strComponentName & "-22"
                        End If
                        ' Here a coastal answer rebuilds the name from the original, so the height
                        ' suffix is replaced. For example, a coastal Hinge Track of any height
                        ' becomes "Hinge Track-C".
                        If strCoastal = "Yes" Then
                            strBYMSComponentName = strComponentName & "-C"
                        End If
                    ElseIf boolIsAwning And strSeriesName = "Windquest Series" Then
                        ' On the second series, the bands are: below 21 gives -14, below 25 gives
                        ' -18, and anything else gives -22. A coastal answer sets the location to
                        ' "Coastal" and keeps the height suffix.
                        If oWindow.Height < 21.0 Then
                            strBYMSComponentName = strComponentName & "-14"
                        ElseIf oWindow.Height < 25.0 Then
                            strBYMSComponentName = strComponentName & "-18"
                        Else
                            strBYMSComponentName = strComponentName & "-22"
                        End If
                        If strCoastal = "Yes" Then
                            strBYMSCoastalLocation = "Coastal"
                        End If

                    End If

                End If

                ' Casements on this series replace the generic arm or track name with a 13-inch
                ' name, which has an egress variant when the egress answer is Yes. A coastal
                ' answer sets only the location.
                If strSeriesName = "Windquest Series" And (strComponentName = "Hinge Arm" Or strComponentName = "Hinge Track") Then
                    If boolIsCasement = True Then
                        If strEgress <> "Yes" Then
                            If strComponentName = "Hinge Arm" Then
                                strBYMSComponentName = "13"" Hinge Arm"
                            Else
                                strBYMSComponentName = "13"" Hinge Track"
                            End If
                        Else
                            If strComponentName = "Hinge Arm" Then
                                strBYMSComponentName = "13"" Egress Hinge Arm"
                            Else
                                strBYMSComponentName = "13"" Egress Hinge Track"
                            End If
                        End If
                        If strCoastal = "Yes" Then
                            strBYMSCoastalLocation = "Coastal"
                        End If
                    End If
                End If

            End If

            ' This block handles hung and slider units. It runs after the casement block, so a
            ' unit flagged as both types can have its slots set by both blocks.
            If boolIsDoubleHung Or boolIsSingleHung Or boolIsSingleSlider Or boolIsDoubleSlider Or boolIsPictureSlider Or boolIsTripleSlider Then
                If (boolIsDoubleHung Or boolIsSingleHung Or boolIsDoubleSlider Or boolIsSingleSlider _
                   Or boolIsPictureSlider Or boolIsTripleSlider) And strComponentName = "Sash Lock" Then
                    ' The sash lock color starts as the series name, and the location encodes the
                    ' type. Double hung, double slider and triple slider give DH; single hung,
                    ' single slider and picture slider give SH.
                    strBYMSHardWareColor = strSeriesName
                    If (boolIsDoubleHung Or boolIsDoubleSlider Or boolIsTripleSlider) Then
                        strBYMSCoastalLocation = "DH"
                    ElseIf boolIsSingleHung Or boolIsSingleSlider Or boolIsPictureSlider Then
                        strBYMSCoastalLocation = "SH"
                    End If
                    ' For one series, the series name in the color slot is replaced by the actual
                    ' hardware color. Every other series keeps the series name, which is shortened
                    ' at the end of the section.
                    If strBYMSHardWareColor = "Latitude Series" Then
                        strBYMSHardWareColor = strHardwareColor
                    End If
                End If

                ' Windquest Series - Sash Keeper change for 11 Set - Pro-Series CRs
                If boolIsDoubleHung And boolIs_Windquest And strBYMSComponentName = "Sash Keeper" Then
                    ' The sash keeper and nite latch rules test the current lookup name rather
                    ' than the raw answer, so any earlier rename would stop them from matching.
                    strBYMSCoastalLocation = "Windquest"
                End If
                If (boolIsDoubleHung Or boolIsSingleHung Or boolIsSingleSlider) And boolIs_Windquest And strBYMSComponentName = "Nite Latch" Then
                    strBYMSCoastalLocation = "Windquest"
                End If

                ' On this series, the sash keeper and the left and right tilt latches carry the
                ' hardware color instead of the default "-".
                If strSeriesName = "Latitude Series" And strBYMSComponentName = "Sash Keeper" Then
                    strBYMSHardWareColor = strHardwareColor
                End If
                If strSeriesName = "Latitude Series" And (strComponentName = "Tilt Latch LH" Or strComponentName = "Tilt Latch RH") Then
                    strBYMSHardWareColor = strHardwareColor
                End If


                ' The sash roller carries the series name as its color. It is shortened along with
                ' the other series names at the end of the section.
                If strComponentName = "Sash Roller" Then
                    strBYMSHardWareColor = strSeriesName
                End If

                ' The balance name comes from a coil count that is computed elsewhere and returned
                ' as a Single. A count of 1 or less gives the single coil name, and exact counts
                ' of 2, 3 and 4 give the matching names. Any other value, such as 5 or 2.5, leaves
                ' the name unchanged, but the color is still set to the series name.
                If strComponentName = "Balance Top Sash LH" Or strComponentName = "Balance Top Sash RH" Then
                    Dim nCoilCount As Single = CustomValue("ReturnBalanceCoilCount_TopSash", Nothing, oWindow)
                    If nCoilCount <= 1 Then
                        strBYMSComponentName = "Balances - single coil"
                    ElseIf nCoilCount = 2 Then
                        strBYMSComponentName = "Balances - double coil"
                    ElseIf nCoilCount = 3 Then
                        strBYMSComponentName = "Balances - triple coil"
                    ElseIf nCoilCount = 4 Then
                        strBYMSComponentName = "Balances - quadruple coil"
                    End If
                    strBYMSHardWareColor = strSeriesName
                End If

                ' The bottom sash follows the same coil count mapping as the top sash, using the
                ' bottom sash count.
                If strComponentName = "Balance Bottom Sash LH" Or strComponentName = "Balance Bottom Sash RH" Then
                    Dim nCoilCount As Single = CustomValue("ReturnBalanceCoilCount_BottomSash", Nothing, oWindow)
                    If nCoilCount <= 1 Then
                        strBYMSComponentName = "Balances - single coil"
                    ElseIf nCoilCount = 2 Then
                        strBYMSComponentName = "Balances - double coil"
                    ElseIf nCoilCount = 3 Then
                        strBYMSComponentName = "Balances - triple coil"
                    ElseIf nCoilCount = 4 Then
                        strBYMSComponentName = "Balances - quadruple coil"
                    End If
                    strBYMSHardWareColor = strSeriesName
                End If

            End If

            ' For sliding doors, the location defaults to SP. The color is the hardware color for
            ' the lock handle and the series name for the keeper, bumper, screen handleset and
            ' panel rollers. For any other component, the color is a fixed word on one series and
            ' "-" on the others.
            If boolIsSlidingDoor = True Then
                strBYMSCoastalLocation = "SP"
                If strComponentName = "Lock Handle" Then
                    strBYMSHardWareColor = strHardwareColor
                ElseIf (strComponentName = "Keeper" Or strComponentName = "Bumper") Or (strComponentName = "Screen Handleset") Or (strComponentName = "Panel Rollers") Then
                    strBYMSHardWareColor = strSeriesName
                    strBYMSCoastalLocation = "SP"
                ElseIf strSeriesName = "Windquest Series" Then
                    strBYMSHardWareColor = "Windquest"
                    strBYMSCoastalLocation = "SP"
                Else
                    strBYMSHardWareColor = "-"
                    strBYMSCoastalLocation = "SP"
                End If

                ' A sill track cover on a door wider than 72 gets the 8 suffix; a width of exactly
                ' 72 keeps the plain name.
                If strComponentName = "Sill Track Cover" And oWindow.Width > 72.0 Then
                    strBYMSComponentName = "Sill Track Cover8"
                End If
                ' The handle pieces get the hardware color, whatever color the chain above
                ' assigned to them.
                If strComponentName = "Handleset" Or strComponentName = "Dummy Handle" Or strComponentName = "Lock Handle" Then
                    strBYMSHardWareColor = strHardwareColor
                    strBYMSCoastalLocation = "SP"
                End If

                ' This runs last in the sliding door block, so a Yes coastal answer sets SP-CR for
                ' every sliding door component and overrides the SP set above.
                If strCoastal = "Yes" Then
                    strBYMSCoastalLocation = "SP-CR"
                End If

            End If

            ' For exterior doors, the handle pieces take the hardware color and location XD.
            If boolIsExteriorDoor = True Then
                If strComponentName = "Handleset" Or strComponentName = "Dummy Handle" Or strComponentName = "Lock Handle" Then
                    strBYMSHardWareColor = strHardwareColor
                    strBYMSCoastalLocation = "XD"
                End If

                ' Any component whose name contains Strike, Gear or Extension gets a fixed vendor
                ' word as its color and "-" as its location. Only the exact name "Strike" appends
                ' a hinging side: L gives the L form, and any other hinging answer gives the R
                ' form.
                If strComponentName.Contains("Strike") Or strComponentName.Contains("Gear") Or strComponentName.Contains("Extension") Then
                    strBYMSHardWareColor = "Fentech"
                    strBYMSCoastalLocation = "-"
                    If strComponentName.Contains("Strike") Then
                        If strComponentName = "Strike" Then
                            If strHinging = "L" Then
                                strBYMSHardWareColor = "Fentech L"
                            Else
                                strBYMSHardWareColor = "Fentech R"
                            End If
                        End If
                        ' Every strike-named piece places the door strike color in the location
                        ' slot. This replaces the "-" set just above.
                        strBYMSCoastalLocation = strDoorStrikeColor
                    Else
                        ' Center gears and multi-point extensions mark French hinged doors in the
                        ' location slot. Other gear or extension pieces keep "-".
                        If strComponentName = "Center Gear" Or strComponentName = "Multi-Point Extension" Then
                            If boolIsFrenchHinged = True Then
                                strBYMSCoastalLocation = "French"
                            End If
                        End If
                    End If
                End If
            End If

            ' The two series names placed in the color slot are shortened to their first word
            ' before the key is built. For example, a color slot that holds the full series name
            ' becomes just that series' first word.
            If strBYMSHardWareColor = "Latitude Series" Then
                strBYMSHardWareColor = "Latitude"
            ElseIf strBYMSHardWareColor = "Windquest Series" Then
                strBYMSHardWareColor = "Windquest"
            End If

            ' The key is always written here for non-frame, non-sash vinyl parts, even when no
            ' rule changed a slot.
            strCompLookUp = strBYMSComponentName & "|" & strBYMSHardWareColor & "|" & strBYMSCoastalLocation

        End If

        'Report "Component Lookup" Field for Vinyl Trim - Vinyl Other Part
        If boolIsVinyl And boolIsLinealBulk = False Then
            ' This block handles vinyl frame pieces, which the previous section skipped. Sliding
            ' doors start with location SP.
            If strPartType = "Frame Components" Then
                If boolIsVinyl And boolIsSlidingDoor = True Then
                    strBYMSCoastalLocation = "SP"
                End If
                ' On one series, sliding door frame pieces take a color made from the series word,
                ' a dash and the exterior color.
                If boolIs_Windquest Then
                    If boolIsSlidingDoor = True Then
                        strBYMSHardWareColor = "Windquest-" & strExteriorColor
                        If strBYMSComponentName = "Sash Support Block" Then
                            ' The support block size comes from width bands: below 60 gives 5,
                            ' below 72 gives 6, and 72 or more gives 8. For example, a 71.5-wide
                            ' door gives "Support Block6".
                            If oWindow.Width < 60.0 Then
                                strBYMSComponentName = "Support Block5"
                            ElseIf oWindow.Width < 72.0 Then
                                strBYMSComponentName = "Support Block6"
                            Else
                                strBYMSComponentName = "Support Block8"
                            End If
                        End If
                    End If
                End If
                ' This repeats the series color assignment and applies the same width bands to the
                ' sill adapter.
                If boolIs_Windquest Then
                    If boolIsSlidingDoor = True Then
                        strBYMSHardWareColor = "Windquest-" & strExteriorColor
                        If strBYMSComponentName = "Sill Adapter" Then
                            If oWindow.Width < 60.0 Then
                                strBYMSComponentName = "Sill Adapter5"
                            ElseIf oWindow.Width < 72.0 Then
                                strBYMSComponentName = "Sill Adapter6"
                            Else
                                strBYMSComponentName = "Sill Adapter8"
                            End If
                        End If
                    End If

                End If
                ' On that series, the screen rail for sliding doors uses the bare series word as
                ' its color. The rail gets the 8 suffix only at widths of 94.75 or more.
                If boolIs_Windquest And (boolIsSlidingDoor = True) Then
                    If strBYMSComponentName = "Screen Rail" Then
                        strBYMSHardWareColor = "Windquest"
                        ' This threshold is inclusive: a width of exactly 94.75 already gives the
                        ' 8 suffix.
                        If oWindow.Width >= 94.75 Then
                            strBYMSComponentName = "Screen Rail8"
                        End If
                    End If
                End If


                ' Non-door frame pieces on that series put the full series name in the location
                ' slot. This value is not shortened, because the shortening step belonged to the
                ' previous section.
                If boolIs_Windquest And (boolIsSlidingDoor = False) Then
                    strBYMSCoastalLocation = "Windquest Series"
                End If

                ' The sill track location is SS for single sliders and SL for double, triple and
                ' picture sliders. The first matching flag wins.
                If boolIsSingleSlider And strBYMSComponentName = "Sill Track" Then
                    strBYMSCoastalLocation = "SS"
                ElseIf boolIsDoubleSlider And strBYMSComponentName = "Sill Track" Then
                    strBYMSCoastalLocation = "SL"
                ElseIf boolIsTripleSlider And strBYMSComponentName = "Sill Track" Then
                    strBYMSCoastalLocation = "SL"
                ElseIf boolIsPictureSlider And strBYMSComponentName = "Sill Track" Then
                    strBYMSCoastalLocation = "SL"
                End If


                ' The frame component key overwrites nothing from the previous section, because
                ' that section excluded frame components.
                strCompLookUp = strBYMSComponentName & "|" & strBYMSHardWareColor & "|" & strBYMSCoastalLocation

            End If

            'Sash Components
            If strPartType = "Sash Components" Then
                ' Sash pieces on the tested series take the full series name as their location,
                ' unless the unit is a sliding door. Sliding doors always use location SP, with
                ' either the series word or "-" as their color.
                If boolIs_Windquest And (boolIsSlidingDoor = False) Then
                    strBYMSCoastalLocation = "Windquest Series"
                End If
                If boolIs_Windquest And (boolIsSlidingDoor = True) Then
                    strBYMSHardWareColor = "Windquest"
                    strBYMSCoastalLocation = "SP"
                ElseIf boolIsSlidingDoor = True Then
                    strBYMSHardWareColor = "-"
                    strBYMSCoastalLocation = "SP"
                End If


                ' The sash key is built here, from the lookup name as it stood before this block
                ' plus the slots set just above.
                strCompLookUp = strBYMSComponentName & "|" & strBYMSHardWareColor & "|" & strBYMSCoastalLocation

            End If

        End If


        'Report the "Component Lookup" field for Weatherstrip and Bulk Parts - LINEAL BULK PARTS - WEATHERSTRIP, BULK GLAZING TAPE, FASTENERS BULK, ADHESIVES, PAINT & STAIN, PAINT KIT
        If boolIsLinealBulk = True Then


            ' This section runs for lineal bulk units whether or not they are vinyl. The vinyl
            ' sections above skip lineal bulk, so this is the only section that sets their key.
            ' Weatherstrip names come from the first listed code found in the type text. The order
            ' of the tests decides the result when the text contains more than one code, and text
            ' with none of these codes keeps the component name.
            If boolIsLinealWeatherstrip = True Then
                If strTypeOfWeatherstrip.Contains("91010") Then
                    strBYMSComponentName = "WSTP91010"
                ElseIf strTypeOfWeatherstrip.Contains("91012") Then
                    strBYMSComponentName = "WSTP91012"
                ElseIf strTypeOfWeatherstrip.Contains("91013") Then
                    strBYMSComponentName = "WSTP91013"
                ElseIf strTypeOfWeatherstrip.Contains("91014") Then
                    strBYMSComponentName = "WSTP91014"
                ElseIf strTypeOfWeatherstrip.Contains("91001") Then
                    strBYMSComponentName = "WSTP91001"
                ElseIf strTypeOfWeatherstrip.Contains("91002") Then
                    strBYMSComponentName = "WSTP91002"
                ElseIf strTypeOfWeatherstrip.Contains("91023") Then
                    strBYMSComponentName = "WSTP91023"
                ElseIf strTypeOfWeatherstrip.Contains("91022") Then
                    strBYMSComponentName = "WSTP91022"
                ElseIf strTypeOfWeatherstrip.Contains("91024") Then
                    strBYMSComponentName = "WSTP91024"
                ElseIf strTypeOfWeatherstrip.Contains("91025") Then
                    strBYMSComponentName = "WSTP91025"
                End If

            ElseIf boolIsBulkFastenersAdhesives = True Then
                ' For bulk fasteners and adhesives, the type-of-part answer replaces the component
                ' name. Screws and shims put the component part number into the color slot.
                strBYMSComponentName = strTypeOfPart
                If strBYMSComponentName = "Screws" Or strBYMSComponentName = "Shims" Then
                    strBYMSHardWareColor = strComponentPartNumber
                    strBYMSCoastalLocation = "-"
                ElseIf strBYMSComponentName = "Rebar" Then

                    ' The rebar name depends on an exact float comparison with the part length.
                    ' Lengths of 73 and 96 get their own names, and any other length, such as 72.9
                    ' or 0, gives RebarPF.
                    If dblLinealBulkLength = 73 Then
                        strBYMSComponentName = "Rebar73"
                    ElseIf dblLinealBulkLength = 96 Then
                        strBYMSComponentName = "Rebar96"
                    Else
                        strBYMSComponentName = "RebarPF"
                    End If
                End If

            ElseIf boolIsBulkPaint = True Then
                ' For bulk paint, only the name changes, so the key becomes the type of part with
                ' two "-" slots.
                strBYMSComponentName = strTypeOfPart
            End If

            ' This is the lineal bulk key. For a non-vinyl unit that is not stand-alone, the last
            ' section below still runs and replaces this key.
            strCompLookUp = strBYMSComponentName & "|" & strBYMSHardWareColor & "|" & strBYMSCoastalLocation
        End If


        'Report "Component Lookup" Field for Stand Alone Component CamParts 
        If boolIsVinyl = False Then

            ' Hardware Only Displayed on CRs
            If boolIsStandAloneComponentParts Then
                ' Non-vinyl stand-alone parts in any of these categories return the stored part
                ' number answer as the whole key, with no pipe separators.
                If boolIsStandAloneComponentPartsDoorHandleSets Or _
                    boolIsStandAloneComponentPartsDoorHinges Or _
                    boolIsStandAloneComponentPartsDoorStrikes Or _
                    boolIsStandAloneComponentPartsDoorLockingHardware Or _
                    boolIsStandAloneComponentPartsWindowOperatingHardware Or _
                    boolIsStandAloneComponentPartsWindowWeatherstrip Or _
                    boolIsStandAloneComponentPartsDoorWeatherstrip Or _
                    boolIsStandAloneComponentPartsSealants Or _
                    boolIsStandAloneComponentPartsPaintStain Then

                    ''Put a Get PartNumber from First Part Number

                    If Not oWindow.QuestionGroups("Component Parts").Questions("Part Number") Is Nothing Then
                        ' The part number string replaces any earlier key only when the question
                        ' exists. Otherwise, the earlier key, possibly empty, is kept.
                        Dim strTest As Object = oWindow.QuestionGroups("Component Parts").Questions("Part Number").CurrentStringValue
                        strCompLookUp = strTest
                    End If

                ElseIf boolIsStandAloneComponentPartsVinylExtrusion Then
                    '-- Lookup Used to Find Vinyl Part Number
                    Dim strCurrentVinylColor = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Color").CurrentStringValue
                    ' The four extrusion answers are read without a null check, so this branch
                    ' expects the Vinyl Extrusion Component Parts group to be present.
                    Dim strCurrentVinylLength = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Length").CurrentStringValue
                    Dim strCurrentVinylProfile = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile").CurrentStringValue
                    Dim strCurrentVinylNotched = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Notched").CurrentStringValue
                    ' The part number query is assembled as text. Every answer is wrapped in
                    ' single quotes with embedded single quotes doubled, so a value such as
                    ' O'Brien becomes O''Brien inside the literal.
                    Dim Esignaturequery As StringBuilder = New StringBuilder
                    Dim ds As DataTable = Nothing

                    ' A length answer of "Specify" drops the length filter and matches on color
                    ' and profile only. Any other length must match the table's length column
                    ' exactly.
                    If strCurrentVinylLength <> "Specify" Then
                        Esignaturequery.Append("SELECT [Part Number] FROM [Milenix_CompParts_VinylExtrusion] WHERE [Vinyl Extrusion Color] = '" & Replace(CStr(strCurrentVinylColor), "'", "''") & "' and [Vinyl Extrusion Length] = '" & Replace(CStr(strCurrentVinylLength), "'", "''") & "' and [Profile] = '" & Replace(CStr(strCurrentVinylProfile), "'", "''") & "'")
                        FillAttributeDataset(Esignaturequery.ToString(), ds, oWindow.LibraryObject)
                        ' When several rows match, the loop leaves the last row's part number in
                        ' place. When no rows match, or the dataset is Nothing, the key stays as
                        ' it was.
                        If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                            For Each row As DataRow In ds.Rows
                                strCompLookUp = row.Item("Part Number").ToString()
                            Next
                        End If
                    Else
                        ' Without the length filter, more rows can match, and the last one
                        ' returned again decides the part number.
                        Esignaturequery.Append("SELECT [Part Number] FROM [Milenix_CompParts_VinylExtrusion] WHERE [Vinyl Extrusion Color] = '" & Replace(CStr(strCurrentVinylColor), "'", "''") & "' and [Profile] = '" & Replace(CStr(strCurrentVinylProfile), "'", "''") & "'")
                        FillAttributeDataset(Esignaturequery.ToString(), ds, oWindow.LibraryObject)
                        If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                            For Each row As DataRow In ds.Rows
                                strCompLookUp = row.Item("Part Number").ToString()
                            Next
                        End If
                    End If

                    ' For these four profiles, a fixed part number replaces the query result. A
                    ' notched answer of No selects one set of numbers and Yes selects another; any
                    ' other notched answer keeps the query result.
                    If strCurrentVinylProfile = "B5189" Or strCurrentVinylProfile = "B5804" Or strCurrentVinylProfile = "B5805" Or strCurrentVinylProfile = "B5806" Then

                        ' The Notched answer is compared as an exact string. For one of these
                        ' profiles, a value such as "no" matches neither branch.
                        If strCurrentVinylNotched = "No" Then
                            If strCurrentVinylProfile = "B5189" Then
                                strCompLookUp = "5148880"
                            ElseIf strCurrentVinylProfile = "B5804" Then
                                strCompLookUp = "5112600"
                            ElseIf strCurrentVinylProfile = "B5805" Then
                                strCompLookUp = "5114160"
                            ElseIf strCurrentVinylProfile = "B5806" Then
                                strCompLookUp = "5114530"
                            End If

                        ElseIf strCurrentVinylNotched = "Yes" Then
                            If strCurrentVinylProfile = "B5189" Then
                                strCompLookUp = "5155790"
                            ElseIf strCurrentVinylProfile = "B5804" Then
                                strCompLookUp = "5155350"
                            ElseIf strCurrentVinylProfile = "B5805" Then
                                strCompLookUp = "5155720"
                            ElseIf strCurrentVinylProfile = "B5806" Then
                                strCompLookUp = "5155650"
                            End If
                        End If

                    End If
                    ' The extrusion branch returns at once. The key is the part number string
                    ' rather than a pipe-separated triple.
                    Return strCompLookUp

                End If

            ElseIf Not boolIsStandAloneComponentParts Then

                ' =======================================================================================================================
                ''-- Special Function - ComponentLookUpString -----.../Door/Handle & Locking Hardware/Handle Sets/Component Lookup

                If boolIsSlidingDoor Then

                    ' This covers non-vinyl units that are not stand-alone, starting with sliding
                    ' doors. For handlesets, the location slot takes the hardware color, and the
                    ' color slot takes a short code derived from the door handle answer.
                    If strBYMSComponentName = "Handleset" Then
                        strBYMSCoastalLocation = strHardwareColor

                        ' The listed vintage values use their own ordering of the handle tests.
                        ' Any other vintage uses the second chain, which also recognises pre-#404
                        ' multi-point text by substring.
                        If strBYMSVintage = "#407" Or strBYMSVintage = "#220" Or strBYMSVintage = "Pre-#220" Then
                            If strDoorHandle = "Multi-Point Lock w/o Keyed Cylinder" Or strDoorHandle = "#404 Multi-Point Lock w/o Keyed Cylinder" Then
                                strBYMSHardWareColor = "Mpt"
                            ElseIf strDoorHandle = "Multi-Point Lock w/ Keyed Cylinder" Or strDoorHandle = "#404 Multi-Point Lock w/ Keyed Cylinder" Then
                                strBYMSHardWareColor = "MptKeyed"
                            ElseIf strDoorHandle = "Pre-#404 Multi-Point Lock w/o Keyed Cylinder" Then
                                strBYMSHardWareColor = "MptPre-#404"
                            ElseIf strDoorHandle = "Single Point Lock w/o Keyed Cylinder" Then
                                strBYMSHardWareColor = "Sgl"
                            ElseIf strDoorHandle = "Single Point Lock w/ Keyed Cylinder" Then
                                strBYMSHardWareColor = "SglKeyed"
                            ElseIf strDoorHandle = "C Handle Single Point Lock" Or strDoorHandle.Contains("C Handle Dual") Then
                                strBYMSHardWareColor = "Sgl C Handle"
                            ElseIf strDoorHandle.Contains("Basic") And strBYMSVintage <> "Current Construction" Then
                                strBYMSHardWareColor = "Sgl-Classic"
                            End If

                        Else
                            ' In this chain, an exact multi-point answer is tested before the
                            ' Pre-#404 substring rule. This only changes the result when an answer
                            ' text happens to match both.
                            If strDoorHandle = "#404 Multi-Point Lock w/o Keyed Cylinder" Or strDoorHandle = "Multi-Point Lock w/o Keyed Cylinder" Then
                                strBYMSHardWareColor = "Mpt"
                            ElseIf strDoorHandle = "#404 Multi-Point Lock w/ Keyed Cylinder" Or strDoorHandle = "Multi-Point Lock w/ Keyed Cylinder" Then
                                strBYMSHardWareColor = "MptKeyed"
                            ElseIf strDoorHandle = "Single Point Lock w/o Keyed Cylinder" Then
                                strBYMSHardWareColor = "Sgl"
                            ElseIf strDoorHandle = "Single Point Lock w/ Keyed Cylinder" Then
                                strBYMSHardWareColor = "SglKeyed"
                            ElseIf strDoorHandle = "C Handle Single Point Lock" Or strDoorHandle.Contains("C Handle Dual") Then
                                strBYMSHardWareColor = "Sgl C Handle"
                            ElseIf strDoorHandle.Contains("Basic") And strBYMSVintage <> "Current Construction" Then
                                strBYMSHardWareColor = "Sgl-Classic"
                            ElseIf strDoorHandle.Contains("Pre-#404") And strDoorHandle.Contains("Multi") Then
                                strBYMSHardWareColor = "MptPre-#404"
                            End If
                        End If
                        ' This runs after both chains, so this series at Current Construction
                        ' always gets Sgl-Classic, whatever the handle answer was.
                        If strSeriesName = "Classic Series" And strBYMSVintage = "Current Construction" Then
                            strBYMSHardWareColor = "Sgl-Classic"
                        End If
                    ElseIf strBYMSComponentName = "Dummy Handleset" Then
                        ' Dummy handlesets also place the hardware color in the location slot, and
                        ' build the color code from Multi or Single in the handle text.
                        strBYMSCoastalLocation = strHardwareColor
                        ' The listed vintage values need only Multi or Single. Other vintages
                        ' separate C handle and pre-#404 variants, testing multi-point before
                        ' single-point.
                        If strBYMSVintage = "#407" Or strBYMSVintage = "#220" Or strBYMSVintage = "Pre-#220" Then
                            If strDoorHandle.Contains("Multi") Then
                                strBYMSHardWareColor = "MptDummy"
                            ElseIf strDoorHandle.Contains("Single") Then
                                strBYMSHardWareColor = "SglDummy"
                            End If
                        Else
                            ' For example, "#404 Multi-Point Lock w/o Keyed Cylinder" gives
                            ' MptDummy, and a single-point C handle answer gives SglDummyC-Handle.
                            If strDoorHandle.Contains("Multi") And Not strDoorHandle.Contains("Pre-#404") Then
                                strBYMSHardWareColor = "MptDummy"
                            ElseIf strDoorHandle.Contains("Single") And Not strDoorHandle.Contains("C Handle") And Not strDoorHandle.Contains("Pre-#404") Then
                                strBYMSHardWareColor = "SglDummy"
                            ElseIf strDoorHandle.Contains("Single") And strDoorHandle.Contains("C Handle") Then
                                strBYMSHardWareColor = "SglDummyC-Handle"
                            ElseIf strDoorHandle.Contains("Pre-#404") Then
                                strBYMSHardWareColor = "MptDummyPre-#404"
                            End If
                        End If

                        ''--- Package Pieces
                    ElseIf strComponentName = "Accessory Screw Package" Then
                        ' The screw package color comes from the width-count flags, tested in this
                        ' order: two wide, three wide, four wide, one wide. Two wide uses 2Wide
                        ' unless the frame assembly answer is exactly the panel-installed setup,
                        ' in which case it uses 2WideSIA.
                        If boolIsTwoWide And Not strFrameAssemble = "Frame Setup - Panel(s) Installed" Then
                            strBYMSHardWareColor = "2Wide"
                        ElseIf boolIsTwoWide Then
                            strBYMSHardWareColor = "2WideSIA"

                        ElseIf boolIsThreeWide Then
                            strBYMSHardWareColor = "3Wide"

                        ElseIf boolIsFourWide Then
                            strBYMSHardWareColor = "4Wide"

                        ElseIf boolIsOneWide Then

                            strBYMSHardWareColor = "Sdlt"

                        End If

                    ElseIf strComponentName = "Extension Jamb Base" Then
                        ' The jamb base code depends on which piece is ordered. Sides, left, right
                        ' and complete set share one code; any other answer keeps "-".
                        If strWhichPiece = "Sides" Or strWhichPiece = "Left" Or strWhichPiece = "Right" Or strWhichPiece = "Complete Set" Then
                            strBYMSHardWareColor = "4606"
                        ElseIf strWhichPiece = "Head" Then
                            strBYMSHardWareColor = "4607"
                        ElseIf strWhichPiece = "Sill" Then
                            strBYMSHardWareColor = "4611"
                        End If

                    ElseIf strComponentName = "Interior Stop" Then
                        ' For the interior stop, a one-wide unit takes its code before the piece
                        ' answer is checked. Head and non-head pieces then take separate codes.
                        If boolIsOneWide Then
                            strBYMSHardWareColor = "4631"
                        ElseIf strWhichPiece = "Head" Then
                            strBYMSHardWareColor = "4598"
                        ElseIf strWhichPiece <> "Head" Then
                            strBYMSHardWareColor = "4599"
                        End If

                    ElseIf strComponentName = "Stops" Then
                        strBYMSHardWareColor = "4604"

                    ElseIf strSeriesName = "Classic Series" And strComponentName = "Screen Channel" Then
                        strBYMSHardWareColor = "B5033"
                    ElseIf strComponentName = "Screen Channel" Then
                        strBYMSHardWareColor = "B1025"

                    ElseIf strComponentName = "Interlock" Then
                        If boolIsFourWide Then
                            strBYMSHardWareColor = "B5702"
                        Else
                            strBYMSHardWareColor = "B5711"
                        End If

                    ElseIf strBYMSComponentName.Contains("Weatherstrip") And Not (strBYMSComponentName = "Interlock With Weatherstrip") Then
                        ' From here on, the rules rename strComponentName because this section
                        ' builds its key from that variable. A weatherstrip name, other than the
                        ' interlock with weatherstrip, becomes the type-of-weatherstrip answer.
                        strComponentName = strTypeOfWeatherstrip

                    ElseIf strPartType = "ADA Ramp Kit" Then
                        ' An ADA ramp kit uses the part type as its name and clears both slots to
                        ' "-".
                        strComponentName = strPartType
                        strBYMSHardWareColor = "-"
                        strBYMSCoastalLocation = "-"
                    ElseIf strComponentName = "Stationary Head Bracket" Then
                        ' For the stationary head bracket, parting stops and bumper blocks, the
                        ' two vintage values tested here are appended directly to the name. For
                        ' example, "Parting Stop" becomes "Parting Stop#306".
                        If strBYMSVintage = "#306" Or strBYMSVintage = "Pre-#306" Then
                            strComponentName &= strBYMSVintage
                        End If
                    ElseIf strComponentName = "Parting Stop" Or strComponentName = "Bumper Block" Or strComponentName = "Vinyl Parting Stop" Then
                        If strBYMSVintage = "#306" Or strBYMSVintage = "Pre-#306" Then
                            strComponentName &= strBYMSVintage
                        End If
                    ElseIf strComponentName = "Panel Rollers" And strBYMSVintage = "Pre-#306" And strCoastal = "Yes" Then
                        ' Panel rollers get a special color only for the one vintage tested here
                        ' when the coastal answer is Yes. Otherwise they keep "-".
                        strBYMSHardWareColor = "CR-Pre-#306"
                    ElseIf strComponentName = "Multi Point Strike" Then
                        ' Strike, center gear and mortise latch renames are skipped for the listed
                        ' vintages and for an empty vintage. For other vintages, the suffix comes
                        ' from the #404 or pre-#404 text in the handle answer.
                        If Not (strBYMSVintage = "#407" Or strBYMSVintage = "" Or strBYMSVintage = "#220" Or strBYMSVintage = "Pre-#220") Then
                            If strDoorHandle.Contains("Pre-404") Then
                                strComponentName = "Multi Point StrikePre-#404"
                            ElseIf strDoorHandle.Contains("#404") And Not strDoorHandle.Contains("Pre-#404") Then
                                strComponentName = "Multi Point Strike#404"
                            ElseIf strDoorHandle.Contains("Pre-#404") Then
                                strComponentName = "Multi Point StrikePre-#404"
                            End If
                        End If
                    ElseIf strComponentName = "Multi Point Center Gear" Then
                        ' For example, a handle answer containing "#404" but not "Pre-#404" turns
                        ' the center gear into "Center Gear#404".
                        If Not (strBYMSVintage = "#407" Or strBYMSVintage = "" Or strBYMSVintage = "#220" Or strBYMSVintage = "Pre-#220") Then
                            If strDoorHandle.Contains("Pre-#404") Then
                                strComponentName = "Center GearPre-#404"
                            ElseIf strDoorHandle.Contains("#404") And Not strDoorHandle.Contains("Pre-#404") Then
                                strComponentName = "Center Gear#404"
                            End If
                        End If
                    ElseIf strComponentName = "Mortise Latch" Then
                        ' Mortise latch renaming also runs for one series regardless of vintage.
                        ' On that series, the Basic name is chosen when neither #404 rule matches.
                        If Not (strBYMSVintage = "#407" Or strBYMSVintage = "" Or strBYMSVintage = "#220" Or strBYMSVintage = "Pre-#220") Or strSeriesName = "Classic Series" Then
                            If strDoorHandle.Contains("Pre-#404") Then
                                strComponentName = "Mortise LatchPre-#404"
                            ElseIf strDoorHandle.Contains("#404") And Not strDoorHandle.Contains("Pre-#404") Then
                                strComponentName = "Mortise Latch#404"
                            ElseIf strDoorHandle.Contains("Basic") Or strSeriesName = "Classic Series" Then
                                strComponentName = "Mortise LatchBasic"
                            End If
                        End If
                    End If

                    ' =======================================================================================================================
                    '--- Special Function - ComponentLookUpString -----.../Window/Hardware & Accessories/Operating Hardware/Component Lookup
                ElseIf boolIsCasement = True Or boolIsAwning = True Then

                    ' This handles non-vinyl casements and awnings, from the operating hardware
                    ' branch onward. The awning operator and the awning tie bar guide use the AWN
                    ' color code.
                    If strComponentName = "Operator" Then
                        If boolIsAwning Then
                            strBYMSHardWareColor = "AWN"
                        End If

                    ElseIf strComponentName = "Tie Bar Guide" Then
                        ' The radius code applies only to half-round casements on one series whose
                        ' model text contains "Crank Out".
                        If boolIsAwning = True Then
                            strBYMSHardWareColor = "AWN"
                        ElseIf boolIsCasement = True And strSeriesName = "Ultra Series" And boolIsHalfRound = True And _strVintage.Contains("Crank Out") Then
                            strBYMSHardWareColor = "RADIUS"
                        End If

                    ElseIf strComponentName = "Tie Bar" Then
                        ' Tie bar names depend on the series, the hinging side and the performance
                        ' answer. An empty performance answer counts as Standard, so a
                        ' non-matching series with a blank answer becomes "TieBar Wood".
                        If strSeriesName = "Ultra Series" And boolIsAwning = True Then
                            strComponentName = "TieBar Ultra Awning "
                        ElseIf strSeriesName = "Ultra Series" And strHinging = "L" Then
                            strComponentName = "TieBar Ultra L"
                        ElseIf strSeriesName = "Ultra Series" And strHinging = "R" Then
                            strComponentName = "TieBar Ultra R"

                        ElseIf strSeriesName <> "Ultra Series" And (strPerformance = "Standard" Or strPerformance = "") Then
                            strComponentName = "TieBar Wood"
                        ElseIf strSeriesName <> "Ultra Series" And strPerformance <> "Standard" Then
                            strComponentName = "TieBar HI Wood"
                        End If

                    ElseIf strComponentName = "Lever Lock Handle" Then
                        ' The lever lock handle uses the hardware color. Its location is Mpt or
                        ' Sgl, depending on the text of the window hardware answer.
                        strBYMSHardWareColor = strHardwareColor
                        If strWindowHardware.Contains("Multi-Point") Then
                            strBYMSCoastalLocation = "Mpt"
                        ElseIf strWindowHardware.Contains("Single Point") Then
                            strBYMSCoastalLocation = "Sgl"
                        End If
                    ElseIf strComponentName = "Keeper" Then
                        ' The keeper color comes from the model text: push-out models use the
                        ' hardware color, models containing EP use a fixed code, and all others
                        ' use "-".
                        If _strVintage.Contains("Push Out") Then
                            strBYMSHardWareColor = strHardwareColor
                        ElseIf _strVintage.Contains("EP") Then
                            strBYMSHardWareColor = "EP706"
                        Else
                            strBYMSHardWareColor = "-"
                        End If

                    ElseIf strComponentName.Contains("Hinge Arm") Or strComponentName.Contains("Hinge Track") Then
                        ' Hinge arm and track colors come first from the push-out model, then from
                        ' one series, and otherwise from a default code.
                        If _strVintage.Contains("Push Out") Then
                            strBYMSHardWareColor = "PO"
                        ElseIf strSeriesName = "Ultra Series" Then
                            strBYMSHardWareColor = "706"
                        Else
                            strBYMSHardWareColor = "106"
                        End If
                        ' Stop pieces keep location "-". Other hinge pieces use 10 at widths up to
                        ' and including 30, and 14 above that; for example, 30 gives "10" and 30.5
                        ' gives "14".
                        If Not strComponentName.Contains("Stop") Then
                            If oWindow.Width <= 30 Then
                                strBYMSCoastalLocation = "10"
                            Else
                                strBYMSCoastalLocation = "14"
                            End If
                        End If

                    ElseIf strComponentName = "Handle" Or strComponentName = "Swing Screen Strike" Or strComponentName = "Escutcheon" Or strComponentName.Contains("Crank Handle") Or strComponentName = "Handle & Escutcheon" Or strComponentName = "Multi Point Handle" Then
                        strBYMSHardWareColor = strHardwareColor

                    ElseIf strBYMSComponentName.Contains("Weatherstrip") Then
                        strComponentName = strTypeOfWeatherstrip
                        ' The weatherstrip name is reduced to the first profile code found in the
                        ' type text. Text without any listed code keeps the full answer as the
                        ' name.
                        If strComponentName.Contains("B5046") Then
                            strComponentName = "B5046"
                        ElseIf strComponentName.Contains("B5048") Then
                            strComponentName = "B5048"
                        ElseIf strComponentName.Contains("B5047") Then
                            strComponentName = "B5047"
                        ElseIf strComponentName.Contains("B5148") Then
                            strComponentName = "B5148"
                        ElseIf strComponentName.Contains("B5151") Then
                            strComponentName = "B5151"
                        ElseIf strComponentName.Contains("B5152") Then
                            strComponentName = "B5152"
                        End If

                    End If

                ElseIf boolIsFoldingDoorOrWindow Then
                    ' For folding doors and windows, each component takes its color from the
                    ' matching hardware, hinge, stile lock or strike color answer. The stile locks
                    ' handle also places its handle type in the location slot.
                    If strComponentName = "Flush Bolt" Or strComponentName = "Flush Pull Handle" Or strComponentName.Contains("Hanger") Then
                        strBYMSHardWareColor = strHardwareColor
                    ElseIf strComponentName.Contains("Hinge") Then
                        strBYMSHardWareColor = strHingeColor
                    ElseIf strComponentName = "Stile Locks Handle" Then
                        strBYMSHardWareColor = strStileLocksColor
                        strBYMSCoastalLocation = strStileLocksHandleType

                    ElseIf strComponentName = "Strike Plate" Then
                        strBYMSHardWareColor = strDoorStrikeColor
                    ElseIf strBYMSComponentName.Contains("Weatherstrip") Then
                        strComponentName = strTypeOfWeatherstrip

                    End If

                End If

                ' The last key for non-vinyl, non-stand-alone units is built from
                ' strComponentName, not from the lookup name. Renames made in this section appear
                ' here, and the slots default to "-" when no rule matched.
                strCompLookUp = strComponentName & "|" & strBYMSHardWareColor & "|" & strBYMSCoastalLocation

            End If
        End If

        ' This is the key from whichever section ran last. An empty string means none of the
        ' sections applied to this unit.
        Return strCompLookUp
    End Function
#End Region
End Class
