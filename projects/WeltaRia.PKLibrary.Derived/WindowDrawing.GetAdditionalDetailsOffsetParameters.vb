' Adjusts the additional-detail parameters of a window drawing after the inherited step has run. A
' first If/ElseIf chain picks exactly one product family: hung units, the slider kinds, sliding
' windows, sliding doors or tilt-slide doors. That branch sets, adds or removes interlock offsets
' and detail types, using the unit's question answers, series name, vinyl flag and panel count. A
' second stage runs for units whose SubUnitType is None and that pass CC_IsAnySashSet and no
' excluded category. It scans the numbered "Additional Detail N" slots for an inside-frame detail
' or a free slot, and fills a free slot with a frame accent detail from per-series offset tables.
' All results go into DrawingInfo.Parameters.
Imports System.Collections.Generic
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia
Imports System.Math
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing


    ''' <summary>
    ''' Only DrawingInfo.Parameters is edited; the window is only read, through its series name,
    ''' product predicates, question answers, parent windowset and subunit geometry. The branches of
    ''' the first chain are exclusive, so the first matching product predicate decides which
    ''' interlock rules apply.
    ''' </summary>
    Public Overrides Sub GetAdditionalDetailsOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)

        ' Runs the inherited step first, so every parameter this override sets, adds or removes
        ' below is applied after, and on top of, what the base produced.
        MyBase.GetAdditionalDetailsOffsetParameters(window, DrawingInfo)

        'FRAME ACCENT DETAIL(INSIDE OF MULL)-SERIES HUNG PRODUCT LOGIC

        'DOUBLE HUNG:ALL SERIES
        If CC_IsDoubleHung(window) Or CC_IsSingleHung(window) Or CC_IsDoubleHungBay(window) Or CC_IsSingleHungBay(window) Then

            ' Hung units only update an interlock offset entry that already exists; when the
            ' lookup gives Nothing, which this check relies on, nothing is written for this
            ' family. The slider branches below call Add instead.
            If Not DrawingInfo.Parameters("Additional Detail 1 Interlock Offset") Is Nothing Then

                ' The Model answer is compared exactly against one model name below, so a value
                ' that merely contains that name takes the other paths.
                Dim sDoorType As String = GetQuestionCurrentBackEndValue(window, "Unit", "Model", True)

                Dim fltInterlockOffset As Single = 0.0

                ' Order matters: any non-vinyl unit other than the named model gets 0.625 before
                ' the series is looked at, so the series tests below apply only to vinyl units.
                ' Example: a vinyl single-hung unit in the series tested second gets 0.5, while a
                ' vinyl single-hung unit in an unlisted series falls through to -0.890625.
                If sDoorType <> "Majesta" And Not CC_IsVinyl(window) Then
                    fltInterlockOffset = 0.625
                ElseIf sDoorType = "Majesta" Then
                    ' The named model gets 0 whether it is vinyl or not, because the non-vinyl
                    ' test above excludes it.
                    fltInterlockOffset = 0
                ElseIf window.SeriesName.Contains("Forgent") Then
                    ' Series tests use Contains and the first matching substring wins, so the
                    ' earlier series test takes precedence.
                    fltInterlockOffset = 0.3125
                ElseIf window.SeriesName.Contains("Latitude") Then
                    fltInterlockOffset = 0.5
                ElseIf CC_IsDoubleHung(window) Then
                    fltInterlockOffset = 0.15625
                Else
                    ' Only a vinyl single-hung or single-hung bay unit outside the listed series
                    ' reaches this negative offset, since double-hung units are caught just above.
                    fltInterlockOffset = -0.890625
                End If

                ' Overwrites the value of the existing entry in place instead of adding a new
                ' entry.
                DrawingInfo.Parameters("Additional Detail 1 Interlock Offset").FloatValue = fltInterlockOffset

            End If

            'FORGENT SLIDING WINDOW-ALL SERIES
        ElseIf CC_IsForgentSlidingWindow(window) Then

            Dim fltInterlockOffset As Single = 0.0

            Dim sHingingType As String = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True)

            If sHingingType = "AF" Then
                fltInterlockOffset = 2.25
            Else
                fltInterlockOffset = 2.25
            End If

            ' Stored under the from-operating parameter name, unlike the hung branch, which
            ' updates the plain interlock offset.
            DrawingInfo.Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)

        ElseIf CC_IsDoubleSlider(window) Or CC_IsSingleSlider(window) Then
            Dim fltInterlockOffset As Single = 0.0
            ' Any answer other than exactly No, including an empty one, is treated as reverse
            ' operation and takes the Else paths below.
            Dim sIsReverse As String = GetQuestionCurrentBackEndValue(window, "Unit", "Reverse Operation", True)

            ' Non-vinyl sliders depend only on reverse operation: 1.75 when not reversed, 0.625
            ' otherwise.
            If Not CC_IsVinyl(window) Then
                If sIsReverse = "No" Then
                    fltInterlockOffset = 1.75
                Else
                    fltInterlockOffset = 0.625
                End If
            Else
                'vinyl
                If sIsReverse = "No" Then
                    ' Vinyl and not reversed: a double slider gets 1.359375, and a single slider
                    ' gets 1.75 in the series tested here and 2 elsewhere. Reversed vinyl double
                    ' sliders drop to 0.25, while single sliders keep the same 1.75 or 2 split.
                    If CC_IsDoubleSlider(window) Then
                        fltInterlockOffset = 1.359375
                    Else
                        If window.SeriesName.Contains("Latitude") Then
                            fltInterlockOffset = 1.75
                        Else
                            fltInterlockOffset = 2
                        End If
                    End If
                Else
                    If CC_IsDoubleSlider(window) Then
                        fltInterlockOffset = 0.25
                    Else
                        If window.SeriesName.Contains("Latitude") Then
                            fltInterlockOffset = 1.75
                        Else
                            fltInterlockOffset = 2
                        End If
                    End If
                End If
            End If

            ' Only detail 1's from-operating offset is written for double and single sliders.
            DrawingInfo.Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)

        ElseIf CC_IsTripleSlider(window) Or CC_IsPictureSlider(window) Then
            ' Triple and picture sliders: non-vinyl gets 0.625, while vinyl gives 0.25 only for a
            ' triple slider in the series tested below and 0 in every other vinyl case.
            Dim fltInterlockOffset As Single = 0.0

            If Not CC_IsVinyl(window) Then
                fltInterlockOffset = .625
            Else
                'vinyl
                If window.SeriesName.Contains("Latitude") Then
                    If CC_IsTripleSlider(window) Then
                        fltInterlockOffset = 0.25
                    Else
                        fltInterlockOffset = 0
                    End If
                Else
                    fltInterlockOffset = 0
                End If
            End If

            ' Replaces the center-of-interlock offsets for details 1 and 2 with from-operating
            ' offsets and the explicit types "1" and "2", so both interlocks share one offset
            ' value. These numeric type strings matter later: the frame-accent scan treats a slot
            ' whose type is not an inside-frame label as occupied and moves on to the next slot.
            With DrawingInfo
                .Parameters.Remove("Additional Detail 1 Interlock Offset from Center of Interlock")
                .Parameters.Remove("Additional Detail 2 Interlock Offset from Center of Interlock")
                .Parameters.Add("Additional Detail 1 Type", "1")
                .Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)
                .Parameters.Add("Additional Detail 2 Type", "2")
                .Parameters.Add("Additional Detail 2 Interlock Offset from Operating", fltInterlockOffset)
            End With

            'SLIDING WINDOW-ALL SERIES
        ElseIf CC_IsSingleSliding(window) Or CC_IsDoubleSliding(window) Then

            Dim fltInterlockOffset As Single = 0.0
            Dim sHingingType As String = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True)

            ' AF or AL hinging, or any single sliding unit, gives 2.1875; only a double sliding
            ' unit with some other hinging answer gets 0.25.
            If sHingingType = "AF" Or sHingingType = "AL" Then
                fltInterlockOffset = 2.1875
            ElseIf CC_IsSingleSliding(window) Then
                fltInterlockOffset = 2.1875
            Else
                fltInterlockOffset = 0.25
            End If

            DrawingInfo.Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)

        ElseIf CC_IsTripleSliding(window) Then

            Dim fltInterlockOffset As Single = 0.0

            ' Triple sliding units use a fixed 0.25 for both interlocks, with no question answers
            ' consulted.
            fltInterlockOffset = 0.25

            ' Same pattern as the triple and picture slider branch: the center-of-interlock
            ' entries are removed, then both details get a type and the shared offset.
            With DrawingInfo
                .Parameters.Remove("Additional Detail 1 Interlock Offset from Center of Interlock")
                .Parameters.Remove("Additional Detail 2 Interlock Offset from Center of Interlock")
                .Parameters.Add("Additional Detail 1 Type", "1")
                .Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)
                .Parameters.Add("Additional Detail 2 Type", "2")
                .Parameters.Add("Additional Detail 2 Interlock Offset from Operating", fltInterlockOffset)
            End With


        ElseIf CC_IsQuadSliding(window) Then

            Dim fltInterlockOffset As Single = 0.0
            Dim sHingingType As String = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True)

            ' SAAS hinging gives 0.25; any other answer, including an empty one, gives 2.1875.
            If sHingingType = "SAAS" Then
                fltInterlockOffset = 0.25
            Else
                fltInterlockOffset = 2.1875
            End If

            ' Unlike the sliding branches above, this removes the from-operating entries
            ' themselves before adding the type and offset for each detail.
            With DrawingInfo
                .Parameters.Remove("Additional Detail 1 Interlock Offset from Operating")
                .Parameters.Add("Additional Detail 1 Type", "1")
                .Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)
                .Parameters.Remove("Additional Detail 2 Interlock Offset from Operating")
                .Parameters.Add("Additional Detail 2 Type", "2")
                .Parameters.Add("Additional Detail 2 Interlock Offset from Operating", fltInterlockOffset)
            End With

            'SLIDING DOOR
        ElseIf CC_IsSlidingDoor(window) Then

            Dim fltInterlockOffset As Single = 0.0
            ' Panel style is read with False as the last argument, while every other lookup in
            ' this method passes True.
            Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", False)
            Dim sHingingType As String = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True)

            ' Stays 0 when there is no parent windowset or it lacks the panel-count question. With
            ' 0, none of the width cases below match, so no interlock parameters are written. CInt
            ' rounds to the nearest integer with halves to even, so 2.5 would become 2.
            Dim iWidth As Integer
            If Not window.ParentWindowset Is Nothing AndAlso Not window.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                iWidth = CInt(window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            End If


            ' Non-vinyl: regular stiles give 0.421875 and wide stiles give 2.0; any other style
            ' takes its value from the first glass subunit's left stile choice.
            If Not CC_IsVinyl(window) Then
                If sPanelStyle = "Regular Stiles" Then
                    fltInterlockOffset = 0.421875
                ElseIf sPanelStyle = "Wide Stiles" Then
                    fltInterlockOffset = 2.0
                Else
                    ' Only the first subunit whose name contains Glass is used. Exit For stops
                    ' after it even when its stile answer matched none of the cases, which leaves
                    ' the offset at 0.
                    For Each subunit As Window In window.SubUnits
                        If subunit.SubUnitName.Contains("Glass") Then
                            Dim GlassWidth As Single = 2.625
                            Dim sLeftStile As String = GetQuestionCurrentBackEndValue(subunit, "Unit", "Specify Left Stile", True)
                            If sLeftStile = "Standard Left Stile (3"")" Then
                                fltInterlockOffset = 0.421875
                            ElseIf sLeftStile = "Wide Stile (4 9/16"")" Then
                                fltInterlockOffset = 2
                            ElseIf sLeftStile = "Custom Left Stile" Then
                                If Not subunit.QuestionGroups("Unit") Is Nothing AndAlso Not subunit.QuestionGroups("Unit").Questions("Custom Left Stile") Is Nothing Then
                                    ' A custom stile width is reduced by 2.625; for example, a
                                    ' custom value of 5 gives 5 - 2.625 = 2.375. If the Unit group
                                    ' or the question is missing, the offset stays 0.
                                    fltInterlockOffset = subunit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue - 2.625
                                End If
                            End If

                            Exit For
                        End If
                    Next
                End If
            Else
                ' Vinyl doors ignore panel style: 0.5 in the series tested here and 0 otherwise.
                If window.SeriesName.Contains("Latitude") Then
                    fltInterlockOffset = 0.5
                Else
                    fltInterlockOffset = 0.0
                End If

            End If

            ' Two panels have one interlock, written as detail 1 with the computed offset.
            If iWidth = 2 Then
                DrawingInfo.Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)
            ElseIf iWidth = 3 Then
                ' Three panels: detail 1 is written for AFS, FAS and AFA hinging, and detail 2 for
                ' SFA, SAF and AFA. AFA therefore gets both details, each with the unadjusted
                ' offset.
                If sHingingType = "AFS" Or sHingingType = "FAS" Or sHingingType = "AFA" Then
                    If sHingingType = "FAS" Then
                        Dim fltLeftDOfromGlass As Single = 0.0
                        Dim fltRightDOfromGlass As Single = 0.0
                        ' For FAS the offset is recomputed from geometry: the gap between the
                        ' first panel's end and the second panel's start, each adjusted by its
                        ' daylight-opening offset from glass, minus the stile offset. A missing
                        ' daylight parameter counts as 0.
                        Dim tmpFloat As ParametricParameter = Nothing

                        'Get Daylight Opening Right Side Offset from Glass parameter.
                        tmpFloat = DrawingInfo.Parameters("Daylight Opening Right Side Offset from Glass")
                        If Not tmpFloat Is Nothing Then
                            fltRightDOfromGlass = tmpFloat.FloatValue
                        End If

                        'Get Daylight Opening Left Side Offset from Glass parameter.
                        tmpFloat = DrawingInfo.Parameters("Daylight Opening Left Side Offset from Glass")
                        If Not tmpFloat Is Nothing Then
                            fltLeftDOfromGlass = tmpFloat.FloatValue
                        End If

                        ' Uses the subunits at index 0 and 1. Example: SubUnits(1).StartX 40, left
                        ' offset 1, interlock offset 0.421875, SubUnits(0).EndX 38 and right
                        ' offset 0.5 give 40 + 1 - 0.421875 - (38 - 0.5) = 3.078125.
                        fltInterlockOffset = window.SubUnits(1).StartX + (fltLeftDOfromGlass) - (fltInterlockOffset) - ((window.SubUnits(0).EndX) - (fltRightDOfromGlass))
                    End If
                    ' Replaces the center-of-interlock variant of detail 1 with a typed
                    ' from-operating entry.
                    DrawingInfo.Parameters.Remove("Additional Detail 1 Interlock Offset from Center of Interlock")
                    DrawingInfo.Parameters.Add("Additional Detail 1 Type", "1")
                    DrawingInfo.Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)
                End If

                If sHingingType = "SFA" Or sHingingType = "SAF" Or sHingingType = "AFA" Then
                    If sHingingType = "SAF" Then
                        Dim fltLeftDOfromGlass As Single = 0.0
                        Dim fltRightDOfromGlass As Single = 0.0
                        Dim tmpFloat As ParametricParameter = Nothing

                        'Get Daylight Opening Right Side Offset from Glass parameter.
                        tmpFloat = DrawingInfo.Parameters("Daylight Opening Right Side Offset from Glass")
                        If Not tmpFloat Is Nothing Then
                            fltRightDOfromGlass = tmpFloat.FloatValue
                        End If

                        'Get Daylight Opening Left Side Offset from Glass parameter.
                        tmpFloat = DrawingInfo.Parameters("Daylight Opening Left Side Offset from Glass")
                        If Not tmpFloat Is Nothing Then
                            fltLeftDOfromGlass = tmpFloat.FloatValue
                        End If

                        ' SAF mirrors FAS on the second interlock, between subunits 1 and 2, with
                        ' the offset subtracted inside the parentheses. Example:
                        ' SubUnits(2).StartX 80, left offset 1, SubUnits(1).EndX 78, right offset
                        ' 0.5 and interlock offset 0.421875 give 80 + 1 - (78 - 0.5 + 0.421875) =
                        ' 3.078125.
                        fltInterlockOffset = window.SubUnits(2).StartX + (fltLeftDOfromGlass) - ((window.SubUnits(1).EndX) - (fltRightDOfromGlass) + (fltInterlockOffset))
                    End If

                    DrawingInfo.Parameters.Remove("Additional Detail 2 Interlock Offset from Center of Interlock")
                    DrawingInfo.Parameters.Add("Additional Detail 2 Type", "2")
                    DrawingInfo.Parameters.Add("Additional Detail 2 Interlock Offset from Operating", fltInterlockOffset)
                End If
            ElseIf iWidth = 4 Then
                ' Four panels: both details get the same offset, and any existing from-operating
                ' entries are removed first.
                DrawingInfo.Parameters.Remove("Additional Detail 1 Interlock Offset from Operating")
                DrawingInfo.Parameters.Add("Additional Detail 1 Type", "1")
                DrawingInfo.Parameters.Add("Additional Detail 1 Interlock Offset from Operating", fltInterlockOffset)

                DrawingInfo.Parameters.Remove("Additional Detail 2 Interlock Offset from Operating")
                DrawingInfo.Parameters.Add("Additional Detail 2 Type", "2")
                DrawingInfo.Parameters.Add("Additional Detail 2 Interlock Offset from Operating", fltInterlockOffset)
            End If


        ElseIf CC_IsTiltSlideDoor(window) Then
            ' Tilt-slide doors only strip detail types. Two panels remove detail 1's type, three
            ' also remove detail 2's, and four also remove detail 3's; with no panel count (0)
            ' nothing is removed. A stripped slot becomes free for the frame-accent scan below
            ' only if it also has no head offset.
            Dim iWidth As Integer
            If Not window.ParentWindowset Is Nothing AndAlso Not window.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                iWidth = CInt(window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            End If

            If iWidth = 2 Or iWidth = 3 Or iWidth = 4 Then
                DrawingInfo.Parameters.Remove("Additional Detail 1 Type")

            End If

            If iWidth = 3 Or iWidth = 4 Then
                DrawingInfo.Parameters.Remove("Additional Detail 2 Type")
            End If

            If iWidth = 4 Then
                DrawingInfo.Parameters.Remove("Additional Detail 3 Type")
            End If

        End If

        'OTHER GLASS/PANEL DETAILS/ADDITIONAL DETAIL LINES RELATING TO SIDES AND TOP/SILL

        If window.SubUnitType = SubUnitTypes.None Then

            ' This second stage is independent of which product branch ran above, but it sees the
            ' parameters that branch left behind.
            If (CC_IsAnySashSet(window)) Then

                Dim isPocketLog As Boolean = False

                ' Product type also matches when its enum name, lower-cased, contains
                ' stileandraildoor, so any enum member with that text counts.
                If window.ProductType = ProductTypes.Cabinet Or CC_IsSashKit(window) _
                        Or CC_IsPocketWindow(window) Or (CType(window.ProductType, ProductTypes)).ToString.ToLower.Contains("stileandraildoor") _
                        Or window.ProductType = ProductTypes.HalfRoundSet Then

                    isPocketLog = True

                End If

                ' A unit flagged by either of these booleans, or by any of the category checks
                ' below, gets no frame accent detail.
                Dim isMilenixVertSplitLog As Boolean = False

                ' A series named Parts is excluded unless it is a stand-alone panel insert, which
                ' has its own raised-panel rule further down.
                If window.SeriesName = "Parts" AndAlso Not CC_IsStandAloneComponentPartsPanelInsert(window) Then
                    isMilenixVertSplitLog = True
                End If


                If Not (isPocketLog Or isMilenixVertSplitLog Or CC_IsOtherMilenixItem(window) Or CC_IsOtherMilenixPart(window) Or CC_IsSpecialOrderItem(window) Or CC_IsCustomUnit(window) Or CC_IsLinealBulkParts(window) Or CC_IsComponentPartsOtherComponent(window) Or CC_IsTestItem(window) Or CC_IsOtherShape(window)) Then
                    ' adIndex is incremented before its first use, so slot 1 is the first slot
                    ' checked.
                    Dim adIndex As Integer = 0
                    Dim hasInsideFrame As Boolean = False
                    Dim insideFrameStr As String

                    ' The loop walks slots 1, 2, 3 and so on. It stops at the first slot whose
                    ' type is an inside-frame label, or at the first slot with neither a type nor
                    ' a head offset, where it writes the frame accent detail. A slot with no type
                    ' but a head offset is skipped. Example: types "1" and "2" in slots 1 and 2
                    ' and nothing in slot 3 puts the new detail in slot 3.
                    While Not hasInsideFrame

                        adIndex = adIndex + 1

                        'check for inside frame additional details(using Click2Specify as a clue )

                        If Not DrawingInfo.Parameters("Additional Detail " & adIndex & " Type") Is Nothing Then
                            ' Any other type, such as the numeric types added above, leaves
                            ' hasInsideFrame False, so the next slot is tried.
                            insideFrameStr = DrawingInfo.Parameters("Additional Detail " & adIndex & " Type").StringValue

                            ' Three labels count as an existing inside-frame detail. Frame Accent
                            ' Detail is the type this method writes, so a slot filled earlier with
                            ' that type is also recognised.
                            If Not insideFrameStr Is Nothing AndAlso (insideFrameStr = "Inside Of Frame" Or insideFrameStr = "Inside Frame" Or insideFrameStr = "Frame Accent Detail") Then

                                hasInsideFrame = True
                            End If

                        ElseIf DrawingInfo.Parameters("Additional Detail " & adIndex & " Head Offset") Is Nothing Then

                            'THEN WE HAVE TO CHECK OUT BASIS OF DESIGN ON COMPLEMENTARY PROJECT AND ADD DETAILS FROM THERE!


                            Dim headVar As Single = 0
                            ' Reached only for a slot with neither a type nor a head offset.
                            ' sideVar is one value shared by all three edges, while leftVar,
                            ' rightVar and headVar set single edges; 0 means unset.
                            Dim sideVar As Single = 0
                            Dim leftVar As Single = 0
                            Dim rightVar As Single = 0

                            ' These answers are read once for the tables below: clad profile,
                            ' hinging, model and construction type come from the unit, and the
                            ' sill type comes from the parent wrapping's Casing-Jambs-Trim group.
                            Dim cladProfile As String = CommonConstants.GetQuestionCurrentBackEndValue(window, "Unit", "Clad Profile", True)
                            Dim winHingeType As String = CommonConstants.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True)
                            Dim winSeriesType As String = CommonConstants.GetQuestionCurrentBackEndValue(window, "Unit", "Model", True)
                            Dim constructionType As String = CommonConstants.GetQuestionCurrentBackEndValue(window, "Unit", "Construction Type", True)
                            Dim doorSillType As String = CommonConstants.GetQuestionCurrentBackEndValue(window.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)


                            ' Used only in the sliding-door-transom table, where it decides one
                            ' series' crank-out value.
                            Dim isComplementaryProject As Boolean = CC_IsComplementaryProducts(window)


                            ' Product families are tested in order and only the first match fills
                            ' offsets. A series or model that is not listed leaves all offsets at
                            ' 0, which later means no detail is added.
                            If CC_IsCasement(window) Or CC_IsAwning(window) Or CC_IsCasementAwningPicture(window) _
                                Or CC_IsCasementAwningTransom(window) Or CC_IsCasementBay(window) Or CC_IsCasementBow(window) _
                                Or CC_IsFrenchCasement(window) Then

                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series"

                                        ' A clad profile of Yes selects 0.796875 instead of 0.8125
                                        ' for the first two series.
                                        If cladProfile = "Yes" Then

                                            sideVar = 0.796875
                                        Else
                                            sideVar = 0.8125
                                        End If
                                    Case "Ultra Series"
                                        sideVar = 0.78125
                                    Case "VistaLuxe Collection"
                                        sideVar = 0.46875
                                    Case "Latitude Series"
                                        ' In this series, a hinging answer of exactly S leaves
                                        ' sideVar at 0, so no frame accent detail is added.
                                        If winHingeType <> "S" Then
                                            sideVar = 0.6
                                        End If
                                    Case "Windquest Series"
                                        sideVar = 0.599
                                    Case "Vivante Windows and Doors"
                                        sideVar = 1
                                    Case "Forgent Series"
                                        sideVar = 0.567
                                End Select

                            ElseIf CC_IsInswingCasement(window) Or CC_IsInswingFrenchCasement(window) Then
                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series"
                                        ' Explicit left, right and head values are used as they
                                        ' stand; sideVar stays 0, so the fill step adds nothing.
                                        leftVar = 0.75
                                        rightVar = 1.375
                                        headVar = 0.75
                                    Case "Ultra Series"
                                        sideVar = 0.75
                                End Select
                            ElseIf CC_IsDoubleSlider(window) Or CC_IsTripleSlider(window) Then

                                Select Case window.SeriesName

                                    Case "Heritage Series", "Classic Series"

                                        ' The second series always takes the clad values, whatever
                                        ' the clad answer is.
                                        If cladProfile = "Yes" Or window.SeriesName = "Classic Series" Then
                                            leftVar = 0.75
                                            rightVar = 1.99
                                            headVar = 0.75

                                        Else
                                            leftVar = 0.75
                                            rightVar = 1.979
                                            headVar = 0.75
                                        End If
                                    Case "Ultra Series"

                                        leftVar = 0.75
                                        rightVar = 1.931
                                        headVar = 0.75
                                    Case "Latitude Series"
                                        If CC_IsDoubleSlider(window) Then
                                            leftVar = 1.153
                                            rightVar = 1.083
                                            headVar = 1.083

                                        ElseIf CC_IsTripleSlider(window) Then

                                            ' A triple slider in this series sets only the shared
                                            ' value, so left, right and head all become 1.153
                                            ' after the fill step.
                                            sideVar = 1.153

                                        End If
                                End Select
                            ElseIf CC_IsSingleSlider(window) Or CC_IsPictureSlider(window) Then
                                Select Case window.SeriesName
                                    Case "Latitude Series"

                                        leftVar = 1.765
                                        rightVar = 1.22
                                        headVar = 1.22
                                    Case "Windquest Series"

                                        sideVar = 1.244

                                End Select

                            ElseIf CC_IsForgentSlidingWindow(window) Or CC_IsForgentTripleSlidingWindow(window) Then

                                sideVar = 1.693


                            ElseIf CC_IsDoubleHung(window) Or CC_IsSingleHung(window) Or CC_IsDoubleHungBay(window) Or CC_IsSingleHungBay(window) Then
                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series"
                                        ' Model matching uses Contains and stops at the first
                                        ' matching word, so a model containing two of these words
                                        ' takes the earlier branch.
                                        If winSeriesType.Contains("Traditional") Then
                                            leftVar = 0.75
                                            rightVar = 1.666
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Sterling") Then
                                            leftVar = 0.75
                                            rightVar = 1.579
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Magnum") Then
                                            leftVar = 1.0625
                                            rightVar = 2.125
                                            headVar = 1.0625
                                        ElseIf winSeriesType.Contains("Majesta") Then
                                            leftVar = 0.75
                                            rightVar = 1.892
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Old World Classic") Then
                                            leftVar = 3.5
                                            rightVar = 2.113
                                            headVar = 1.0625
                                        End If
                                    Case "Ultra Series"
                                        If winSeriesType.Contains("Traditional") Then
                                            leftVar = 0.75
                                            rightVar = 1.666
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Sterling") Then
                                            leftVar = 0.75
                                            rightVar = 1.692
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Magnum") Then
                                            leftVar = 1.0625
                                            rightVar = 2.125
                                            headVar = 1.0625
                                        ElseIf winSeriesType.Contains("Majesta") Then
                                            leftVar = 0.75
                                            rightVar = 1.973
                                            headVar = 0.75
                                        End If
                                    Case Else

                                        'double hung & single hung
                                        If CC_IsDoubleHung(window) Or CC_IsDoubleHungBay(window) Then
                                            Select Case window.SeriesName
                                                Case "Latitude Series"

                                                    ' This is an exact model comparison, in which the
                                                    ' doubled quote is a literal inch mark inside the
                                                    ' string. Bay units always take the first set of
                                                    ' values.
                                                    If winSeriesType = "Replacement : 3 1/4"" Frame" Or CC_IsDoubleHungBay(window) Then

                                                        leftVar = 1.366
                                                        rightVar = 0.744
                                                        headVar = 1.627
                                                    Else
                                                        leftVar = 0.845
                                                        rightVar = 0.845
                                                        headVar = 1.106
                                                    End If
                                                Case "Windquest Series"
                                                    sideVar = 1.244
                                                Case "Forgent Series"
                                                    sideVar = 1.693
                                            End Select
                                        ElseIf CC_IsSingleHung(window) Then
                                            Select Case window.SeriesName
                                                Case "Latitude Series"
                                                    leftVar = 1.21875
                                                    rightVar = 0.597
                                                    headVar = 1.21875
                                                Case "Windquest Series"
                                                    sideVar = 1.244

                                            End Select
                                        End If
                                End Select

                            ElseIf CC_IsDoubleSingleHungStudio(window) Then
                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series"
                                        If winSeriesType.Contains("Traditional") Then

                                            ' As in the slider table, the second series always
                                            ' uses the clad values.
                                            If cladProfile = "Yes" Or window.SeriesName = "Classic Series" Then
                                                leftVar = 0.75
                                                rightVar = 1.677
                                                headVar = 0.75
                                            Else
                                                leftVar = 0.75
                                                rightVar = 1.666
                                                headVar = 0.75
                                            End If
                                        ElseIf winSeriesType.Contains("Sterling") Then
                                            leftVar = 0.75
                                            rightVar = 1.422
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Magnum") Then
                                            leftVar = 1.0625
                                            rightVar = 2
                                            headVar = 1.0625
                                        ElseIf winSeriesType.Contains("Majesta") Then
                                            leftVar = 0.75
                                            rightVar = 1.892
                                            headVar = 0.75
                                        End If
                                    Case "Ultra Series"
                                        If winSeriesType.Contains("Traditional") Then
                                            leftVar = 0.75
                                            rightVar = 1.48
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Sterling") Then
                                            leftVar = 0.75
                                            rightVar = 1.422
                                            headVar = 0.75
                                        ElseIf winSeriesType.Contains("Magnum") Then
                                            leftVar = 1.0625
                                            rightVar = 2
                                            headVar = 1.0625
                                        ElseIf winSeriesType.Contains("Majesta") Then
                                            leftVar = 0.75
                                            rightVar = 1.845
                                            headVar = 0.75
                                        End If

                                End Select

                            ElseIf CC_IsDoubleSingleHungTransom(window) Then
                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series"
                                        ' Every listed model gives 0.75; an unlisted model leaves
                                        ' sideVar at 0.
                                        If winSeriesType.Contains("Traditional") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Sterling") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Magnum") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Majesta") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Old World Classic") Then
                                            sideVar = 0.75
                                        End If

                                    Case "Ultra Series"
                                        If winSeriesType.Contains("Traditional") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Sterling") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Magnum") Then
                                            sideVar = 0.75
                                        ElseIf winSeriesType.Contains("Majesta") Then
                                            sideVar = 0.75
                                        End If
                                End Select

                            ElseIf CC_IsDoubleHungStudio(window) Or CC_IsDoubleHungTransom(window) Then

                                ' Only the third listed series sets a value; the first two cases
                                ' are empty and leave the offsets at 0.
                                Select Case window.SeriesName
                                    Case "Latitude Series"
                                    Case "Windquest Series"
                                    Case "Forgent Series"
                                        sideVar = 1.693
                                End Select

                            ElseIf CC_IsSingleHungStudio(window) Or CC_IsSingleHungTransom(window) Then
                                ' Neither listed series sets a value, so these units get no frame
                                ' accent detail.
                                Select Case window.SeriesName
                                    Case "Latitude Series"
                                    Case "Windquest Series"
                                        'no reveal on older windquest single hung transom
                                End Select

                            ElseIf CC_IsSingleSliding(window) Or CC_IsDoubleSliding(window) Or CC_IsTripleSliding(window) Or CC_IsQuadSliding(window) Then
                                ' Both series groups listed here use the same left, right and head
                                ' values.
                                Select Case window.SeriesName
                                    Case "Heritage Series"
                                        leftVar = 0.75
                                        rightVar = 2.046875
                                        headVar = 1.6875
                                    Case "Ultra Series", "VistaLuxe Collection"
                                        leftVar = 0.75
                                        rightVar = 2.046875
                                        headVar = 1.6875
                                End Select

                            ElseIf CC_IsSwingingDoorTransom(window) Then

                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series", "Ultra Series"

                                        ' This is an exact model match. For example, the outswing
                                        ' door profile gives 1.0625 on all three edges after the
                                        ' fill step.
                                        Select Case winSeriesType

                                            Case "Match Traditional Profile"

                                                sideVar = 0.75

                                            Case "Match Inswing Door Profile"

                                                sideVar = 0.75


                                            Case "Match Outswing Door Profile"

                                                sideVar = 1.0625
                                            Case "Match Crank Out Profile", "Match Push Out Profile", "Match EP Push Out Profile", "Match XL Crank Out Profile", "Match EP Crank Out Profile"

                                                Select Case window.SeriesName

                                                    Case "Heritage Series", "Classic Series"
                                                        If cladProfile = "Yes" Then
                                                            sideVar = 0.796875
                                                        Else
                                                            sideVar = 0.8125
                                                        End If

                                                    Case "Ultra Series"
                                                        sideVar = 0.78125
                                                End Select
                                        End Select
                                    Case Else

                                End Select

                            ElseIf CC_IsSlidingDoorTransom(window) Then
                                Select Case window.SeriesName
                                    Case "Heritage Series", "Classic Series", "Ultra Series", "VistaLuxe Collection"
                                        Select Case winSeriesType

                                            Case "Match Sliding Door Profile"

                                                sideVar = 1.0625


                                            Case "Match Crank Out Profile", "Match Push Out Profile", "Match EP Push Out Profile", "Match XL Crank Out Profile", "Match EP Crank Out Profile"

                                                Select Case window.SeriesName

                                                    Case "Heritage Series", "Classic Series"
                                                        If cladProfile = "Yes" Then
                                                            sideVar = 0.796875
                                                        Else
                                                            sideVar = 0.8125
                                                        End If

                                                    Case "Ultra Series"
                                                        sideVar = 0.78125
                                                    Case "VistaLuxe Collection"
                                                        ' Without a complementary project, this series
                                                        ' leaves sideVar at 0.
                                                        If isComplementaryProject Then
                                                            sideVar = 0.78125
                                                        Else
                                                        End If
                                                End Select
                                            Case Else

                                        End Select
                                End Select
                            ElseIf CC_IsForgentSlidingWindow(window) Or CC_IsForgentTripleSlidingWindow(window) Then

                                Select Case window.SeriesName
                                    Case "Forgent Series"
                                End Select
                            ElseIf CC_IsExteriorDoor(window) Or CC_IsTeutonicEntranceDoor(window) Then

                                Select Case window.SeriesName
                                    Case "Latitude Series"
                                        sideVar = 1.21875
                                    Case "Teutonic Series"
                                        ' Two named sills set explicit values with a small
                                        ' sill-side figure. Any other sill, including an empty
                                        ' answer, uses 1.575 on every edge.
                                        Select Case doorSillType
                                            Case "Thermally Broken Aluminum Sill"
                                                leftVar = 1.575
                                                rightVar = 0.295
                                                headVar = 1.575
                                            Case "ADA-compliant w/ Thermal Break"
                                                leftVar = 1.575
                                                rightVar = 0.5
                                                headVar = 1.575
                                            Case Else

                                                sideVar = 1.575
                                        End Select
                                End Select

                            ElseIf CC_IsSlidingDoor(window) Then


                                Select Case window.SeriesName
                                    Case "Latitude Series"
                                        sideVar = 1.229
                                    Case "Windquest Series"
                                        sideVar = 0.9
                                    Case "Teutonic Series", "Forgent Series"
                                        leftVar = 1.107
                                        rightVar = 1.969
                                        headVar = 1.892
                                End Select

                            ElseIf CC_IsTiltSlideDoor(window) Then

                                Select Case window.SeriesName
                                    Case "Teutonic Series"
                                        sideVar = 1.575
                                End Select

                            ElseIf CC_IsTiltTurn(window) Or CC_IsTiltTurnPicture(window) Or CC_IsTiltTurnTransom(window) Then

                                Select Case window.SeriesName
                                    Case "Heritage Series"
                                        ' Construction type chooses between a shared value for a
                                        ' basic frame and explicit values for a finished frame;
                                        ' any other answer leaves zeros.
                                        If constructionType = "Basic Frame" Then
                                            sideVar = 1.526
                                        ElseIf constructionType = "Finished Frame" Then
                                            leftVar = 2.151
                                            rightVar = 2.589
                                            headVar = 2.151
                                        End If
                                    Case "Ultra Series"
                                        sideVar = 1.921875
                                    Case "Teutonic Series"
                                        sideVar = 1.575

                                End Select
                            ElseIf CC_IsStandAloneComponentPartsPanelInsert(window) Then


                                Dim bHasRaisedPanelInsert As Boolean = False 'set default to false

                                Dim cp_WoodPanelInsertProfile, cp_MetalPanelInsertProfile As String
                                cp_WoodPanelInsertProfile = GetQuestionCurrentBackEndValue(window, "Component Parts", "Wood Panel Insert Profile", True)
                                cp_MetalPanelInsertProfile = GetQuestionCurrentBackEndValue(window, "Component Parts", "Metal Panel Insert Profile", True)

                                ' The metal profile is used when present, and the wood profile is
                                ' checked only when the metal profile is empty. A profile
                                ' containing Raised gives 1 on every edge.
                                If cp_MetalPanelInsertProfile = "" Then

                                    If cp_WoodPanelInsertProfile.Contains("Raised") Then
                                        bHasRaisedPanelInsert = True
                                    End If

                                Else
                                    If cp_MetalPanelInsertProfile.Contains("Raised") Then
                                        bHasRaisedPanelInsert = True
                                    End If

                                End If

                                If bHasRaisedPanelInsert Then
                                    sideVar = 1
                                End If

                            End If

                            ' The fill step: a positive sideVar fills any edge that is still 0 and
                            ' leaves explicit edges untouched. Example: leftVar 0.75, rightVar 0,
                            ' headVar 0 and sideVar 1 give 0.75, 1 and 1.
                            If sideVar > 0.0 Then
                                If leftVar = 0.0 Then
                                    leftVar = sideVar
                                End If
                                If rightVar = 0.0 Then
                                    rightVar = sideVar
                                End If
                                If headVar = 0.0 Then
                                    headVar = sideVar
                                End If
                            End If
                            ' Nothing is written when all three edges are still 0, yet the loop
                            ' still ends below, so later slots are not tried.
                            If leftVar <> 0.0 Or rightVar <> 0.0 Or headVar <> 0.0 Then

                                With DrawingInfo

                                    ' The new slot is typed Frame Accent Detail, the same label
                                    ' the scan above looks for.
                                    .Parameters.Add("Additional Detail " & adIndex & " Type", "Frame Accent Detail")

                                    ' The side, left side and right side offsets all take leftVar;
                                    ' rightVar is used only for the sill offset.
                                    .Parameters.Add("Additional Detail " & adIndex & " Side Offset", leftVar)
                                    'new scripting to enable us to add first Additional detail (usually an inside of frame detail) for glass wizard.
                                    .Parameters.Add("Additional Detail " & adIndex & " Left Side Offset", leftVar)
                                    .Parameters.Add("Additional Detail " & adIndex & " Right Side Offset", leftVar)
                                    ' The sill offset adds the ReturnFloorSillOffset custom value
                                    ' to rightVar. For example, rightVar 1.979 plus a custom value
                                    ' of 0.5 stores 2.479.
                                    .Parameters.Add("Additional Detail " & adIndex & " Sill Offset", rightVar _
                                                    + CustomValue("ReturnFloorSillOffset", window.ParentCommon, window))
                                    .Parameters.Add("Additional Detail " & adIndex & " Head Offset", headVar)
                                End With
                            End If
                            ' Set whether or not any parameters were added, so the loop always
                            ' ends at the first free slot.
                            hasInsideFrame = True
                        End If

                    End While
                End If
            End If
        End If
    End Sub
End Class
