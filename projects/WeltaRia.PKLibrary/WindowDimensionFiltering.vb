' Restricts the call width, call height and drop answers offered for a window to the standard
' sizes that fit its type, series and layout, and keeps the current answer on an equivalent size
' that is still visible. StandardSizeFilter first runs a fixed sequence of helper filters and lock
' calls, then resolves an attribute group name and id. With no group it applies hand-written rules
' for hung bays, casement bays and bows, and some exterior doors; with a group it reads rows from
' the Attributes table and shows only the widths and heights listed there. Both paths then force
' default sizes for some types, validate both dimensions, and build help text from frame add-ons
' returned by the shared library. Segment windowsets that grow also get their drop answers sized.
' Every step changes answer visibility and current answers in place, so each later step sees what
' the earlier ones did, and the group path returns early when its query yields nothing.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ZALDETIA.Protocol
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.CallWindowDimensionsLogic
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.DataAccess
Imports TormeVex

Partial Public Class WindowDimensionFiltering
    Inherits VSAPKLibrary

    'UA-90
    Public Sub StandardSizeFilter(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow)
        ' These two flags are set only in the hung-bay branch, from the first window of the
        ' windowset. The second test sits in an ElseIf, so at most one of them is true. Together
        ' they decide which call-height labels stay visible.
        Dim hasDoubleHungCustomExcept As Boolean
        Dim hasDoubleHungTransomMasterExcept As Boolean
        'In English: When the Window Name is a Standard Size Name then the list of valid sizes should 
        'be driven based upon the XREF table
        FilterBottomBevel(SourceWindow)
        ' These filter and modify calls always run before any size logic. Their changes to
        ' jambliner, panel, stile and rail answers are therefore in place before widths and
        ' heights are chosen below.
        FilterExtendJambliner(SourceWindow)
        ModifyPanelWidths(SourceWindow)
        ModifyStilesRails(SourceWindow)
        ModifyIntermediateRails(SourceWindow)
        ModifyIntermediateRailLocations(SourceWindow)
        ModifyIntermediateStiles(SourceWindow)

        'The ACTUAL criteria by which to lay out the Window orientation
        Dim AttributeGroupIdentifier As Integer = 0 'Specifies the integer id of the group of attributes that specifies a particular size
        'The Frame-Level Dimensions upon which we will perform our logic
        Dim frameWidthDimension As Dimension
        Dim frameHeightDimension As Dimension
        ' This table is passed to FillAttributeDataset and tested for Nothing afterwards. Each
        ' branch resets it to Nothing first, so a query that yields nothing skips the filtering
        ' that depends on it.
        Dim AttributesDataSet As DataTable = Nothing

        'Grab the proper grouping
        Dim AttributeName As String = GetGroupName(SourceWindow, AttributeGroupIdentifier)
        ' VB names are case-insensitive, so this is the same variable as the windowGroupingString
        ' that holds every attribute query below.
        Dim WindowGroupingString As String = ""
        ' The window type is used only by the bow rules in the group path.
        Dim WindowType As WindowTypes = SourceWindow.WindowType

        frameWidthDimension = Nothing

        ' The group id starts at 0. The branch below treats an id of 0 or an empty name as "no
        ' group" and takes the hand-written path.
        StandardSizeFilter_AdjustCallWidthHeight(SourceWindow, AttributeGroupIdentifier, AttributeName)

        'Filtering of Split Sash
        FilterSashSplit(SourceWindow)
        'Filter drop for existing units in jambliner projects
        LockSashSplit(SourceWindow)
        ' Both the Drop and the Custom Drop dimensions go to LockDrop here. The segment drop
        ' sizing at the end of the method later rewrites their answers and values.
        LockDrop(SourceWindow, SourceWindow.Dimensions("Drop"))
        LockDrop(SourceWindow, SourceWindow.Dimensions("Custom Drop"))

        'Filtering of stuff like for DO/Folding without corner so that we only show closed angles allowed by front end
        FilterBowBayDeflection(SourceWindowset, SourceWindow)
        'Filter out the corner unit in a jambliner project
        HideCornerUnitLocation(SourceWindow)

        'Visibility and default selections for Stile and Rail attributes
        ModifyWindowStilesandRails(SourceWindow)

        FilterSpecifyWindowStilesAndRails(SourceWindow)

        'Get window type booleans and Frequently used window property values
        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
        ' The window-type flags are read once here, before any size answer is changed. Every later
        ' test uses these stored values instead of re-reading the window.
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim IsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(SourceWindow)
        Dim IsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(SourceWindow)
        Dim IsDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(SourceWindow)
        Dim IsSingleHungStudio As Boolean = CC_IsSingleHungStudio(SourceWindow)
        Dim IsDoubleHungTransom As Boolean = CC_IsDoubleHungTransom(SourceWindow)
        Dim IsSingleHungTransom As Boolean = CC_IsSingleHungTransom(SourceWindow)
        Dim IsSingleSliding As Boolean = CC_IsSingleSliding(SourceWindow)
        Dim IsDoubleSliding As Boolean = CC_IsDoubleSliding(SourceWindow)
        Dim IsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim IsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim IsDoubleHungBay As Boolean = CC_IsDoubleHungBay(SourceWindow)
        Dim IsSingleHungBay As Boolean = CC_IsSingleHungBay(SourceWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim IsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim IsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim IsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
        Dim IsCornerSection As Boolean = CC_IsCornerSection(SourceWindow)
        Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim Is4500Fixed As Boolean = CC_Is4500Fixed(SourceWindow)
        Dim IsSashKit As Boolean = CC_IsSashKit(SourceWindow)
        Dim IsMiteredCorner As Boolean = CC_IsMiteredCorner(SourceWindow)
        Dim IsNewKDoorPanels As Boolean = CC_IsNewKDoorPanels(SourceWindow)
        Dim IsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
        Dim IsFSCSwingingDoorTransom As Boolean = CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim IsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim IsCGImyQ As Boolean = CC_IsCGImyQ(SourceWindow)

        ' SeriesName is compared with literal series names throughout. A series that is not listed
        ' simply matches none of those rules.
        Dim SeriesName As String = SourceWindow.SeriesName

        'Get Window Top/Bottom Styles
        Dim SelectedUnit As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        ' The Model answer is needed by the later height rule that hides 6-6 and 7-0 unless the
        ' model is "Crank Out" in two named series. The drop section reads the same question
        ' again.
        Dim ExteriorDoorModel As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        ' FloatCheck holds the windowset's "Number of Panels Wide" value. It stays 0 when the
        ' window has no parent windowset or that question is missing. A value of 1 or 2 picks a
        ' width mapping table below, and the folding and multi-slide help text multiplies widths
        ' by it.
        Dim FloatCheck As Object = 0
        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' The value is stored as an Object, so the Select Case tests below compare it
                ' numerically at run time. A value such as 1.5 matches neither Case 1 nor Case 2.
                FloatCheck = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        'Get attributes data
        AttributesDataSet = Nothing
        ' An empty name or a zero id takes the hand-written path. That path acts only for
        ' non-vinyl hung bays, non-vinyl casement bays and bows, and fiberglass or steel exterior
        ' doors with the new panels. Any other window gets no list filtering from this block.
        If (AttributeName = "" Or AttributeGroupIdentifier = 0) Then 'Standard size filter will be carried out here
            If (IsSingleHungBay Or IsDoubleHungBay) And Not IsVinyl Then
                'If Fiberglass exterior door than would we use finished header's home run method OR
                'Our approach for Bays and bows since Bays/bows are arbitrary and layout tables won't solve problem
                'Get The Call/Stock Height
                Dim IsCenterPicture As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Center Picture", True)
                'DH(T) classic masters should use the same settings as DH(T) classic production 06/06/2013
                '06/13/2014, we need Half Round Picture and 3'4'5' transom's special in master session
                If SourceWindowset.Windows.Count > 0 AndAlso IsStandardCottage(SourceWindowset.Windows(0)) Then
                    ' The first window of the windowset serves as a template. A standard cottage
                    ' there turns on the master exception, which limits heights to "24/36" or
                    ' "24/36 / 5-6" plus Custom.
                    hasDoubleHungTransomMasterExcept = True
                ElseIf SourceWindowset.Windows.Count > 0 AndAlso IsCustomCottage(SourceWindowset.Windows(0)) Then
                    ' A custom cottage template instead leaves only the Custom height visible.
                    ' This is tested only when the standard-cottage test fails.
                    hasDoubleHungCustomExcept = True
                End If
                Dim CallHeightDimension As Dimension = SourceWindow.Dimensions("Call Height")
                Dim CallHeightDimension_ProductionTemplate As Dimension = Nothing
                If SourceWindowset.Windows.Count > 0 Then
                    ' The first window's call height becomes a second source for which answer to
                    ' select. It stays Nothing when the windowset has no windows.
                    CallHeightDimension_ProductionTemplate = SourceWindowset.Windows(0).Dimensions("Call Height")
                End If
                If Not CallHeightDimension Is Nothing Then 'We'll deal with the Floating Mullion
                    Dim windowGroupingString_Cottage As String = ""
                    'Container
                    For Each CallHeightAnswer As Answer In CallHeightDimension.Answers.GetVisibleAnswers
                        ' Each visible answer is hidden first, and only the Else branch shows it
                        ' again, so every Continue For leaves its answer hidden. Answers that were
                        ' hidden before the loop are never visited and stay hidden.
                        CallHeightAnswer.Visible = False 'Setting all visible propoerties
                        ' With the custom exception, only "Custom" gets past this test. The master
                        ' flag is then False and "Custom" has six characters, so it falls through
                        ' every later test to the Else and is shown.
                        If hasDoubleHungCustomExcept AndAlso Not CallHeightAnswer.DisplayName = "Custom" Then
                            Continue For '##################################################################################
                        ElseIf Not IsCenterPicture = "Yes" And hasDoubleHungTransomMasterExcept = False AndAlso CallHeightAnswer.DisplayName.Length > 2 And _
                                   Not CallHeightAnswer.DisplayName = "Custom" Then
                            ' Without center picture and without the master exception, labels
                            ' longer than two characters (other than Custom) are hidden. Only
                            ' labels of at most two characters, plus Custom, remain.
                            Continue For
                        ElseIf Not IsCenterPicture = "Yes" And hasDoubleHungTransomMasterExcept = True _
                                And Not CallHeightAnswer.DisplayName = "24/36" And Not CallHeightAnswer.DisplayName = "Custom" Then 'assuming Custom is shared
                            ' Without center picture but with the master exception, only "24/36"
                            ' and "Custom" remain.
                            Continue For '##################################################################################
                        ElseIf IsCenterPicture = "Yes" And hasDoubleHungTransomMasterExcept = False And (CallHeightAnswer.DisplayName.Length = 2 Or CallHeightAnswer.DisplayName = "24/36 / 5-6") Then
                            'Don't hide 2-0 answer as in EXCEPTION SET 1
                            Continue For '##################################################################################
                        ElseIf IsCenterPicture = "Yes" And hasDoubleHungTransomMasterExcept = True _
                                And Not CallHeightAnswer.DisplayName = "24/36 / 5-6" And Not CallHeightAnswer.DisplayName = "Custom" Then
                            ' With center picture and the master exception, only "24/36 / 5-6" and
                            ' "Custom" remain. With center picture and no master exception, the
                            ' branch above hides two-character labels and "24/36 / 5-6" and shows
                            ' everything else.
                            Continue For
                        Else
                            CallHeightAnswer.Visible = True
                            'If there are no sizes show the custom. Check it self
                            If Not CallHeightAnswer Is CallHeightDimension.CurrentAnswer Then
                                'Check to see if it wasn't already set to the custom answer using attributes
                                If CallHeightAnswer.DisplayName = CallHeightDimension.CurrentAnswer.DisplayName Or _
                                CallHeightAnswer.FloatValue = CallHeightDimension.Value Then
                                    ' A kept answer becomes current when it shares the current
                                    ' answer's label or its float equals the dimension's value.
                                    ' This reads CurrentAnswer.DisplayName, so a current answer
                                    ' must already exist. Continue For then skips the template
                                    ' match below.
                                    SourceWindow.Dimensions("Call Height").CurrentAnswer = CallHeightAnswer
                                    Continue For
                                End If
                            End If
                            ' Casement and double-hung products get a second chance: they match
                            ' against the template window's current call height, so the window
                            ' takes the template's size. The loop never exits early, so a later
                            ' kept answer can overwrite an earlier match.
                            If Not CallHeightAnswer Is CallHeightDimension.CurrentAnswer AndAlso Not CallHeightDimension_ProductionTemplate Is Nothing _
                                AndAlso SourceWindow.ProductType = ProductTypes.CasementandDoubleHungWindow Then
                                If CallHeightAnswer.DisplayName = CallHeightDimension_ProductionTemplate.CurrentAnswer.DisplayName Or _
                                CallHeightAnswer.FloatValue = CallHeightDimension_ProductionTemplate.Value Then
                                    SourceWindow.Dimensions("Call Height").CurrentAnswer = CallHeightAnswer
                                End If
                            End If
                        End If
                    Next CallHeightAnswer
                End If ' not call height Is Nothing
            ElseIf (IsCasementBay Or IsCasementBow) And Not IsVinyl Then
                'Get The Call/Stock Width
                frameWidthDimension = SourceWindow.Dimensions("Call Width")
                If Not frameWidthDimension Is Nothing Then 'We'll deal with the Floating Mullion
                    ' Only visible widths are visited. For one named series, one specific 2-8
                    ' answer is hidden and all others are left as they were.
                    For Each AnswerWidth As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                        If SeriesName = "Classic Series" And AnswerWidth.DisplayName = "2-8 (C-Series)" Then
                            AnswerWidth.Visible = False
                        End If
                    Next AnswerWidth
                    'Let's do a little validation here.
                    If Not frameWidthDimension.CurrentAnswer Is Nothing AndAlso _
                       SourceWindow.ParentCommon Is Nothing AndAlso _
                       SourceWindow.Width > 0 AndAlso _
                       frameWidthDimension.CurrentAnswer.FloatValue > 2 AndAlso _
                    frameWidthDimension.CurrentAnswer.FloatValue <> SourceWindow.Width Then
                        ' This reselection runs only when the window has no parent common, has a
                        ' typed width above 2, and its current answer's float differs from that
                        ' width. The visible answer whose float equals the typed width then
                        ' becomes current. Example: Width 48 with a current answer of 36 selects
                        ' the visible 48 answer. With no match the current answer is kept, and
                        ' with several matches the last one wins because the loop does not exit.
                        For Each ws As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                            If ws.FloatValue > 2 AndAlso ws.FloatValue = SourceWindow.Width Then
                                frameWidthDimension.CurrentAnswer = ws
                            End If
                        Next ws
                    End If

                End If
            ElseIf IsExteriorDoor And (SelectedUnit = "Fiberglass" Or SelectedUnit.Contains("Steel")) And IsNewKDoorPanels Then
                'If Fiberglass exterior door than would we use finished header's home run method

                Dim SelectedPanelType As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", False)
                Dim SelectedPanelGrain As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True)
                Dim SelectedPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
                Dim SelectedHinging As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

                'Quote the selected values before they go into the attribute queries
                Dim SqlUnit As String = Replace(SelectedUnit, "'", "''")
                Dim SqlPanelGrain As String = Replace(SelectedPanelGrain, "'", "''")
                Dim SqlPanelType As String = Replace(SelectedPanelType, "'", "''")
                Dim SqlPanelStyle As String = Replace(SelectedPanelStyle, "'", "''")

                ' Records that the loose query was used, so the height query further down uses the
                ' loose form as well. The three query shapes here and the three for heights must
                ' stay paired.
                Dim matchGrainSelected As Boolean = False
                'Milenix At.Val=Fiberglass::Milenix Narrow Profile::Cathedral::Classic #6::Sidelight Frame Option A::Top Panel::Bottom Panel::2-8 , AttrName=AttributeNameCode::panelgrain, GroupName=VinylFieldValidGroups
                If SelectedPanelGrain = "" Or SelectedPanelType = "" Or SelectedPanelStyle = "" Or SelectedPanelStyle.Contains("Custom") _
                Then
                    'Partial Attributes lookup to handle the previous case where everything is not selected or unit custom.
                    matchGrainSelected = True
                    ' The loose form accepts any row whose Attr1 starts with the unit followed by
                    ' "::". It is used when grain, type or style is unselected or the style is
                    ' custom.
                    windowGroupingString = "SELECT Attr2 FROM Attributes WHERE Attr1 LIKE '" & SqlUnit & "::%' AND GroupID = 359"
                ElseIf SelectedPanelStyle = "Undecided" Then
                    'Take only the first part of the Style's grain and match Attr2 that we get from the query above.
                    windowGroupingString = "SELECT Attr2 FROM Attributes WHERE Attr1 = '" & SqlUnit & "::" & SqlPanelGrain & "' AND Attr2 LIKE '" & SqlPanelType & "::%' AND GroupID = 359"
                Else
                    ' The full form adds a style prefix test on AttrValue. The "Undecided" form
                    ' above drops that test, so every style for the grain and type counts.
                    windowGroupingString = "SELECT Attr2 FROM Attributes WHERE Attr1 = '" & SqlUnit & "::" & SqlPanelGrain & "' AND Attr2 LIKE '" & SqlPanelType & "::%' AND AttrValue LIKE '" & SqlPanelStyle & "::%' AND GroupID = 359"
                End If
                FillAttributeDataset(windowGroupingString, AttributesDataSet)
                If Not AttributesDataSet Is Nothing Then
                    For Each AttribRow As DataRow In AttributesDataSet.Rows
                        'Change value
                        Dim Attr2Value As String = AttribRow("Attr2").ToString()
                        ' Attr2 holds segments joined by "::". The second segment, trimmed, is the
                        ' width label, so "Type::2-8" becomes "2-8"; a value with fewer than two
                        ' segments is kept whole. Each row is overwritten in place so the distinct
                        ' step below works on the labels alone.
                        If Not Split(Attr2Value, "::").Length < 2 Then
                            Attr2Value = Trim(Split(Attr2Value, "::")(1))
                        End If
                        AttribRow("Attr2") = Attr2Value
                    Next AttribRow
                    Dim FilteredtblFullData As DataView = AttributesDataSet.DefaultView
                    ' DataView.ToTable with distinct set to True keeps one row per width label.
                    ' Duplicates coming from different styles or grains therefore collapse before
                    ' matching.
                    AttributesDataSet = FilteredtblFullData.ToTable(True, "Attr2")
                    frameWidthDimension = SourceWindow.Dimensions("Call Width")
                    If Not frameWidthDimension Is Nothing Then 'We'll deal with the Floating Mullion
                        For Each AnswerWidth As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                            ' Each visible width is hidden here and shown again only when some
                            ' attribute row maps to its backend name and passes the hinging test.
                            AnswerWidth.Visible = False
                            For Each AttribRow As DataRow In AttributesDataSet.Rows
                                'Convert the stuff like 24/48/20/ to 8-0....
                                'Actual Attr2 value.....: 2-0
                                Dim AttributeAnswer_Width As String = AttribRow("Attr2").ToString()
                                Dim FinalWidth As String = ""
                                ' FloatCheck picks a panel-count table. Each entry turns a
                                ' single-panel label into a call width backend name, written as
                                ' the label followed directly by a number. Example: "2-8" becomes
                                ' "2-833.625" for one panel and "5-466.1875" for two. Any other
                                ' FloatCheck or label leaves FinalWidth empty, so that row can
                                ' only match an answer whose backend name is empty.
                                Select Case FloatCheck
                                    Case 1
                                        Select Case AttributeAnswer_Width
                                            Case "1-0"
                                                FinalWidth = "1-013.75"
                                            Case "1-2"
                                                FinalWidth = "1-215.75"
                                            Case "2-0"
                                                FinalWidth = "2-025.625"
                                            Case "2-4"
                                                FinalWidth = "2-429.625"
                                            Case "2-6"
                                                FinalWidth = "2-631.625"
                                            Case "2-8"
                                                FinalWidth = "2-833.625"
                                            Case "2-10"
                                                FinalWidth = "2-1035.625"
                                            Case "3-0"
                                                FinalWidth = "3-037.625"
                                            Case "3-6"
                                                FinalWidth = "3-643.625"
                                        End Select
                                    Case 2
                                        Select Case AttributeAnswer_Width
                                            Case "2-0"
                                                FinalWidth = "4-050.1875"
                                            Case "2-4"
                                                FinalWidth = "4-454.1875"
                                            Case "2-6"
                                                FinalWidth = "5-062.1875"
                                            Case "2-8"
                                                FinalWidth = "5-466.1875"
                                            Case "2-10"
                                                FinalWidth = "5-870.1875"
                                            Case "3-0"
                                                FinalWidth = "6-074.1875"
                                            Case "3-6"
                                                FinalWidth = "7-086.1875"
                                        End Select
                                End Select
                                ' With hinging "SDLT", only labels containing "1-" are kept; in
                                ' these tables those are "1-0" and "1-2", both in the one-panel
                                ' table. Any other hinging keeps only labels without "1-". Exit
                                ' For stops at the first row that shows the answer.
                                If AnswerWidth.BackendName = FinalWidth Then
                                    If SelectedHinging = "SDLT" And AttributeAnswer_Width.Contains("1-") Then
                                        AnswerWidth.Visible = True
                                        Exit For
                                    ElseIf Not SelectedHinging = "SDLT" And Not AttributeAnswer_Width.Contains("1-") Then
                                        AnswerWidth.Visible = True
                                        Exit For
                                    End If
                                End If
                            Next
                            'If there are no sizes show the custom. Check it self
                            If AnswerWidth.Visible AndAlso Not AnswerWidth Is frameWidthDimension.CurrentAnswer Then
                                'Check to see if it wasn't already set to the custom answer using attributes
                                If AnswerWidth.DisplayName = frameWidthDimension.CurrentAnswer.DisplayName Or _
                       AnswerWidth.FloatValue = frameWidthDimension.Value Then
                                    ' A shown answer that matches the current selection by label
                                    ' or by value takes over as the current answer. This reads
                                    ' CurrentAnswer.DisplayName, so a current width must exist.
                                    SourceWindow.Dimensions("Call Width").CurrentAnswer = AnswerWidth
                                End If
                            End If
                        Next 'frameWidthDimension Answer
                    End If 'frame width not nothing
                    ' Validation runs after the visibility changes, so the current width is
                    ' checked against the new visible set before heights are derived from it.
                    QnAHelpers.ValidateDimension(SourceWindow, frameWidthDimension)

                    '''''''''''''''''''''''''''''''
                    'Call Height
                    Dim frameHeightDimension_Exterior As Dimension = SourceWindow.Dimensions("Call Height")
                    If Not frameHeightDimension_Exterior Is Nothing AndAlso Not frameWidthDimension.CurrentAnswer Is Nothing Then 'We'll deal with the Floating Mullion
                        ' The library call, addressed by class and function name, returns pairs of
                        ' width and height answer ids. Only pairs whose width matches the current
                        ' width's backend name contribute, and each height answer is added once.
                        Dim answerHeightList_Exterior As CallWidthToCallHeightList = CType(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "CallGetWindowCallSizeAnswers", New Object() {SourceWindow.ParentWindowset, SourceWindow}), CallWidthToCallHeightList)
                        Dim PossibleHeightAnswers_Exterior As New AnswerList
                        For Each WidthHeightCriteria As CallWidthToCallHeight In answerHeightList_Exterior
                            ' An id that is not among the width or height answers gives Nothing,
                            ' and that pair is skipped.
                            Dim ansWidthTest_Exterior As Answer = frameWidthDimension.Answers(WidthHeightCriteria.WidthAnswerID)
                            'Get the current answer
                            If Not ansWidthTest_Exterior Is Nothing AndAlso ansWidthTest_Exterior.BackendName = frameWidthDimension.CurrentAnswer.BackendName Then
                                Dim ansHeightTest_Exterior As Answer = frameHeightDimension_Exterior.Answers(WidthHeightCriteria.HeightAnswerID)
                                If Not ansHeightTest_Exterior Is Nothing Then
                                    If Not PossibleHeightAnswers_Exterior.Contains(ansHeightTest_Exterior) Then PossibleHeightAnswers_Exterior.Add(ansHeightTest_Exterior)
                                End If
                            End If
                        Next
                        '######################################################################################################
                        'Attribute Filtering:
                        AttributesDataSet = Nothing

                        ' For two-panel units the current width label is mapped back to its
                        ' single-panel label, because the attribute rows are keyed by single-panel
                        ' widths. Example: "5-4" becomes "2-8". With one panel, or with a label
                        ' not listed, the label is used as it is.
                        Dim AttributeAnswer_Width_Exterior As String = frameWidthDimension.CurrentAnswer.DisplayName
                        'Attribute Filtering: map double panel widths back to single panel widths 20170825
                        Select Case FloatCheck
                            Case 2
                                Select Case AttributeAnswer_Width_Exterior
                                    Case "4-0"
                                        AttributeAnswer_Width_Exterior = "2-0"
                                    Case "4-4"
                                        AttributeAnswer_Width_Exterior = "2-4"
                                    Case "5-0"
                                        AttributeAnswer_Width_Exterior = "2-6"
                                    Case "5-4"
                                        AttributeAnswer_Width_Exterior = "2-8"
                                    Case "5-8"
                                        AttributeAnswer_Width_Exterior = "2-10"
                                    Case "6-0"
                                        AttributeAnswer_Width_Exterior = "3-0"
                                    Case "7-0"
                                        AttributeAnswer_Width_Exterior = "3-6"
                                End Select
                        End Select
                        If matchGrainSelected Then
                            ' Each query shape pairs with the one used for widths above. The width
                            ' label must be the last "::" segment of Attr2 for a row to match.
                            windowGroupingString = "SELECT Attr3 FROM Attributes WHERE Attr1 LIKE '" & SqlUnit & "::%' AND Attr2 like '%::" & Replace(AttributeAnswer_Width_Exterior, "'", "''") & "' AND GroupID = 359"
                        ElseIf SelectedPanelStyle = "Undecided" Then
                            windowGroupingString = "SELECT Attr3 FROM Attributes WHERE Attr1 = '" & SqlUnit & "::" & SqlPanelGrain & "' AND Attr2 = '" & SqlPanelType & "::" & Replace(AttributeAnswer_Width_Exterior, "'", "''") & "' AND GroupID = 359"
                        Else
                            windowGroupingString = "SELECT Attr3 FROM Attributes WHERE Attr1 = '" & SqlUnit & "::" & SqlPanelGrain & "' AND Attr2 = '" & SqlPanelType & "::" & Replace(AttributeAnswer_Width_Exterior, "'", "''") & "' AND AttrValue LIKE '" & SqlPanelStyle & "::%' AND GroupID = 359"
                        End If
                        FillAttributeDataset(windowGroupingString, AttributesDataSet)

                        ' Collects the heights that are finally allowed. It stays empty when the
                        ' attribute query returns nothing.
                        Dim PossibleHeightAnswers_Exterior_Exception = New AnswerList
                        If Not AttributesDataSet Is Nothing Then
                            For Each AttribRow As DataRow In AttributesDataSet.Rows
                                'Change value
                                Dim Attr3Value As String = AttribRow("Attr3").ToString()
                                ' When a height is present, Attr3 has at least four "::" segments,
                                ' and the fourth, trimmed, is the height label such as "8-0".
                                ' Shorter values are kept whole and will not match the height
                                ' table below.
                                If Not Split(Attr3Value, "::").Length < 4 Then
                                    Attr3Value = Trim(Split(Attr3Value, "::")(3))
                                End If
                                AttribRow("Attr3") = Attr3Value
                            Next AttribRow
                            Dim FilteredtblFullData_Height As DataView = AttributesDataSet.DefaultView
                            AttributesDataSet = FilteredtblFullData_Height.ToTable(True, "Attr3")

                            ' Only heights already allowed by the width/height pairs are tested.
                            ' The result is the overlap of the pair list and the attribute
                            ' heights.
                            For Each PossibleHeightAnswer As Answer In PossibleHeightAnswers_Exterior

                                For Each AttribRow As DataRow In AttributesDataSet.Rows
                                    'Convert the stuff like 24/48/20/ to 8-0....
                                    'Actual Attr3 value.....: 8-0

                                    Dim AttributeAnswer_Height_Exterior As String = AttribRow("Attr3").ToString()
                                    Dim FinalHeight As String = ""
                                    ' Height labels map to backend names in the same
                                    ' label-plus-number form. Any other label leaves FinalHeight
                                    ' empty.
                                    Select Case AttributeAnswer_Height_Exterior
                                        Case "6-8"
                                            FinalHeight = "6-882.71875"
                                        Case "7-0"
                                            FinalHeight = "7-086.71875"
                                        Case "8-0"
                                            FinalHeight = "8-098.71875"
                                    End Select
                                    ' A "Custom" backend name is accepted against any row, so
                                    ' Custom survives whenever at least one attribute row exists.
                                    ' Exit For keeps an answer from being added twice.
                                    If PossibleHeightAnswer.BackendName = FinalHeight Or PossibleHeightAnswer.BackendName = "Custom" Then
                                        PossibleHeightAnswers_Exterior_Exception.Add(PossibleHeightAnswer)
                                        Exit For 'Match only add one time. Maybe use exit sub since we only allow two heights here: Store and Main factory
                                    End If
                                Next AttribRow
                            Next PossibleHeightAnswer
                        End If
                        'Add to possible height answers
                        If PossibleHeightAnswers_Exterior_Exception.Count > 0 Then
                            'Show all answers of the possible frame heights
                            For Each HeightAnswer_Exterior As Answer In frameHeightDimension_Exterior.Answers
                                ' Every height answer is visited, not only the visible ones, so
                                ' answers hidden earlier reappear if they are in the overlap. When
                                ' the overlap is empty this step is skipped and heights keep their
                                ' earlier visibility.
                                If Not PossibleHeightAnswers_Exterior_Exception.Contains(HeightAnswer_Exterior) Then
                                    HeightAnswer_Exterior.Visible = False
                                Else
                                    HeightAnswer_Exterior.Visible = True
                                End If
                                'If there are no sizes show the custom. Check it self
                                If HeightAnswer_Exterior.Visible AndAlso Not HeightAnswer_Exterior Is frameHeightDimension_Exterior.CurrentAnswer Then
                                    'Check to see if it wasn't already set to the custom answer using attributes
                                    If HeightAnswer_Exterior.DisplayName = frameHeightDimension_Exterior.CurrentAnswer.DisplayName Or _
                           HeightAnswer_Exterior.FloatValue = frameHeightDimension_Exterior.Value Then
                                        ' As with widths, a visible height equal by label or value
                                        ' to the current one becomes current. This reads
                                        ' CurrentAnswer.DisplayName, so a current height must
                                        ' exist.
                                        SourceWindow.Dimensions("Call Height").CurrentAnswer = HeightAnswer_Exterior
                                    End If
                                End If
                            Next 'frameWidthDimension Answer
                        End If
                    End If 'frameHeightDimension_Exterior not nothing
                    '#################################################################################################
                End If 'Attributes dataset is not nothing
            End If 'house grouping criteria
        Else 'We have a group name
            ' In the group path, every row for the group name and id supplies a width in Attr2, a
            ' second number in Attr3 and a flag in AttrValue that must equal "True".
            windowGroupingString = "SELECT Attr2, Attr3, AttrValue FROM Attributes WHERE Attr1 = '" & Replace(AttributeName, "'", "''") & "' AND GroupID = " & AttributeGroupIdentifier
            FillAttributeDataset(windowGroupingString, AttributesDataSet)
            ' With no result the method returns here. The default-size, help-text and drop steps
            ' below are skipped as well.
            If AttributesDataSet Is Nothing Then Return

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'width
            frameWidthDimension = SourceWindow.Dimensions("Call Width")
            If Not frameWidthDimension Is Nothing Then 'We'll deal with the Floating Mullion
                For Each AnswerWidth As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                    ' Every visible width is hidden, and only a row that passes every rule below
                    ' shows it again. Widths that were hidden before this loop are never
                    ' reconsidered.
                    AnswerWidth.Visible = False 'Setting all visible propoerties
                    'If there are no sizes show the custom. Check it self
                    'Throw out the 24/48/20 size if the window is from a thirdsplit (J-28-3SP-1) 
                    If Not (AttributeName.Contains("ALL194") AndAlso IsThirdSplit(SourceWindow)) Then
                        For Each AttribRow As DataRow In AttributesDataSet.Rows
                            ' A row matches when its Attr2, converted with CSng, equals the
                            ' answer's float within SinglesAreEqual's tolerance and its AttrValue
                            ' is "True". A non-numeric Attr2 makes CSng throw.
                            If CommonConstants.SinglesAreEqual(AnswerWidth.FloatValue, CSng(AttribRow("Attr2").ToString())) AndAlso AttribRow("AttrValue").ToString() = "True" Then
                                '##################################################################
                                'Milenix Special Bow Rules
                                If WindowType = WindowTypes.ThreePanelBowWindow AndAlso Not CommonConstants.SinglesAreEqual(AnswerWidth.FloatValue / 2, CSng(AttribRow("Attr3").ToString())) Then
                                    Continue For
                                ElseIf WindowType = WindowTypes.FivePanelBowWindow AndAlso Not CommonConstants.SinglesAreEqual(AnswerWidth.FloatValue, CSng(AttribRow("Attr3").ToString())) Then
                                    Continue For
                                End If
                                '##################################################################
                                '10139: 807627: F-18-2. MCF-2
                                If AttributeName.StartsWith("PG") Then
                                    ' Names starting with PG-1, PG-2 and PG-3 each reject one
                                    ' width label. For PG-2, the 6-0 label is rejected only when
                                    ' its float is 77.5, so a 6-0 answer with another float still
                                    ' passes.
                                    If AttributeName.StartsWith("PG-1") AndAlso AnswerWidth.DisplayName = "3-0" Then
                                        Continue For
                                    ElseIf AttributeName.StartsWith("PG-2") AndAlso AnswerWidth.DisplayName = "6-0" AndAlso AnswerWidth.FloatValue = 77.5 Then
                                        Continue For
                                    ElseIf AttributeName.StartsWith("PG-3") AndAlso AnswerWidth.DisplayName = "9-0" Then
                                        Continue For
                                    End If
                                End If
                                '10139: 807627: F-22-2
                                If AttributeName.StartsWith("PV") Then
                                    ' Names starting with PV-1, PV-2 and PV-3 reject the "(Remod)"
                                    ' label of 3-6, 6-6 and 10-0 respectively.
                                    If AttributeName.StartsWith("PV-1") AndAlso AnswerWidth.DisplayName = "3-6 (Remod)" Then
                                        Continue For
                                    ElseIf AttributeName.StartsWith("PV-2") AndAlso AnswerWidth.DisplayName = "6-6 (Remod)" Then
                                        Continue For
                                    ElseIf AttributeName.StartsWith("PV-3") AndAlso AnswerWidth.DisplayName = "10-0 (Remod)" Then
                                        Continue For
                                    End If
                                End If
                                '927713: 931-2. PT1-2 Patio Door
                                If AttributeName.StartsWith("PT1") AndAlso AnswerWidth.DisplayName = "6-0" AndAlso AnswerWidth.FloatValue = 77.5 Then
                                    ' PT1 names reject 6-0 only at float 77.5, the same pair that
                                    ' PG-2 rejects.
                                    Continue For
                                End If
                                If AttributeName.StartsWith("GIT") Or AttributeName.StartsWith("FGIT") Then
                                    'filter out 31 1/4 wide and  37 1/4 wide for GIT and FGIT (PT-3)
                                    Dim x1 As Integer = IIf(AnswerWidth.DisplayName = "2-6 (Remod)" AndAlso AnswerWidth.FloatValue = 31.25, 1, 0)
                                    Dim x2 As Integer = IIf(AnswerWidth.DisplayName = "3-0 (Remod)" AndAlso AnswerWidth.FloatValue = 37.25, 1, 0)
                                    If (x1 Or x2) <> 0 Then
                                        Continue For
                                    End If
                                End If
                                If AttributeName.StartsWith("OTCS1") Then
                                    'OTC-S1 Sliding Sidelight
                                    Dim x1 As Integer = IIf(AnswerWidth.DisplayName = "2-6" AndAlso AnswerWidth.FloatValue = 31.25, 1, 0)
                                    ' Uses the same label-and-float test as above, but on the
                                    ' plain "2-6" and "3-0" labels with no Remod suffix.
                                    Dim x2 As Integer = IIf(AnswerWidth.DisplayName = "3-0" AndAlso AnswerWidth.FloatValue = 37.25, 1, 0)
                                    If (x1 Or x2) <> 0 Then
                                        Continue For
                                    End If
                                End If
                                '10139: 833623: J-28-2.
                                If IsMiteredCorner AndAlso Not AnswerWidth.DisplayName = "Custom" Then
                                    ' Mitered corners reject every matched width except Custom. A
                                    ' Custom answer may still be shown after the loop unless the
                                    ' window is a corner section.
                                    Continue For
                                End If
                                If AttributeGroupIdentifier = 86 AndAlso AttributeName.StartsWith("OTW2") Then
                                    'OTW-2 2 SI 3 SL Owens Window
                                    Dim x1 As Integer = IIf(AnswerWidth.DisplayName = "4-11 (Remod)" AndAlso AnswerWidth.FloatValue = 59.4375, 1, 0)
                                    ' This rule applies only when the group id is 86 and the name
                                    ' starts with OTW2.
                                    Dim x2 As Integer = IIf(AnswerWidth.DisplayName = "5-11 (Remod)" AndAlso AnswerWidth.FloatValue = 71.4375, 1, 0)
                                    If (x1 Or x2) <> 0 Then
                                        Continue For
                                    End If
                                End If
                                'The xref file is not set up for ALL116, so these sizes are filtered here.
                                If AttributeName.Contains("ALL116") And (AnswerWidth.DisplayName.Contains("Remod") Or AnswerWidth.DisplayName.Contains("/")) Then Continue For
                                'The F-28-2 xref file is not set up. "Inferior transoms do not fit in superior splits."
                                If (AttributeName.Contains("ALL190") Or AttributeName.Contains("ALL194")) And AnswerWidth.DisplayName.Contains("-") And Not AnswerWidth.DisplayName.Contains("Remod") Then Continue For
                                'The F-16, F-16-2, F-44 xref file is not set up.
                                If (SeriesName = "Classic Series" Or AttributeName.StartsWith("PV-")) AndAlso AnswerWidth.DisplayName.Contains("(Modular)") Then Continue For
                                ' For one named series, the four FSC door and transom types reject
                                ' Remod and Custom widths here. The Custom rule after the loop
                                ' excludes them too.
                                If SeriesName = "Ultra Series" AndAlso (IsFSCExteriorDoor Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom Or IsFSCSwingingDoorTransom) AndAlso (AnswerWidth.DisplayName.Contains("(Remod)") Or AnswerWidth.DisplayName = "Custom") Then Continue For
                                ' Reaching here means every rule passed. The answer is shown and
                                ' checked as a replacement for the current selection.
                                AnswerWidth.Visible = True
                                If Not AnswerWidth Is frameWidthDimension.CurrentAnswer Then
                                    'Check to see if it wasn't already set to the custom answer using attributes
                                    If AnswerWidth.DisplayName = frameWidthDimension.CurrentAnswer.DisplayName Or _
                        AnswerWidth.FloatValue = frameWidthDimension.Value Then
                                        ' KeepCurrentWidth blocks a swap between answers with
                                        ' equal values from different label families. Without it,
                                        ' a Modular current answer would jump to the Remod answer
                                        ' with the same float. Likewise, ALL194's "20/48/20" and
                                        ' "8-0 (Remod)" would replace each other.
                                        Dim KeepCurrentWidth As Boolean = False
                                        If AttributeName.Contains("ALL194") Then
                                            If AnswerWidth.DisplayName = "20/48/20" And frameWidthDimension.CurrentAnswer.DisplayName = "8-0 (Remod)" Then KeepCurrentWidth = True
                                            If AnswerWidth.DisplayName = "8-0 (Remod)" And frameWidthDimension.CurrentAnswer.DisplayName = "20/48/20" Then KeepCurrentWidth = True
                                        End If
                                        If frameWidthDimension.CurrentAnswer.DisplayName.Contains("Modular") AndAlso AnswerWidth.DisplayName.Contains("Remod") Then KeepCurrentWidth = True
                                        If frameWidthDimension.CurrentAnswer.DisplayName.Contains("Remod") AndAlso AnswerWidth.DisplayName.Contains("Modular") Then KeepCurrentWidth = True
                                        If Not KeepCurrentWidth Then
                                            SourceWindow.Dimensions("Call Width").CurrentAnswer = AnswerWidth
                                        End If
                                    End If
                                End If
                                'Add width wording for preventing minimum egress
                                If AttributeName = "ALL200" And (AnswerWidth.DisplayName = "3-2" Or AnswerWidth.DisplayName = "3-4") Then
                                    ' Only the ALL200 widths 3-2 and 3-4 get this egress help
                                    ' image path.
                                    AnswerWidth.HelpImage = "QA\Milenix\Images\General\MinEgress.gif"
                                End If
                                ' The first passing row decides, so later rows for the same width
                                ' are not tested.
                                Exit For
                            End If
                        Next AttribRow
                    End If
                    ' After the row loop, any answer whose backend name contains "Custom" is
                    ' shown. The exceptions are exterior doors of one named series or of
                    ' fiberglass unit, FSC types in another named series, corner sections and PV-
                    ' names. This also runs when the ALL194 third-split case skipped every row.
                    If AnswerWidth.BackendName.Contains("Custom") AndAlso Not ((IsExteriorDoor And (SeriesName = "Classic Series" Or SelectedUnit = "Fiberglass")) Or (SeriesName = "Ultra Series" And (IsFSCExteriorDoor Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom Or IsFSCSwingingDoorTransom))) AndAlso Not IsCornerSection AndAlso Not AttributeName.StartsWith("PV-") Then AnswerWidth.Visible = True
                Next AnswerWidth

                ' When the windowset does not grow size and at least one width is visible, Custom
                ' is shown regardless of the exclusions just applied.
                If Not SourceWindowset.GrowSize AndAlso frameWidthDimension.Answers.GetVisibleAnswers.Count > 0 AndAlso Not frameWidthDimension.Answers("Custom") Is Nothing Then
                    frameWidthDimension.Answers("Custom").Visible = True
                End If
                '##########################################################################
                'Let's do a little validation here.
                If Not frameWidthDimension.CurrentAnswer Is Nothing AndAlso _
                   SourceWindow.ParentCommon Is Nothing AndAlso _
                   SourceWindow.Width > 0 AndAlso _
                   frameWidthDimension.CurrentAnswer.FloatValue > 2 AndAlso _
                frameWidthDimension.CurrentAnswer.FloatValue <> SourceWindow.Width AndAlso _
                   (Not IsVinyl And (IsCasementAwningPicture OrElse IsCasementAwningTransom)) Then
                    ' The same typed-width reselection as in the casement bay branch, limited here
                    ' to non-vinyl casement-awning pictures and transoms.
                    For Each ws As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                        If ws.FloatValue > 2 AndAlso ws.FloatValue = SourceWindow.Width Then
                            frameWidthDimension.CurrentAnswer = ws
                        End If
                    Next ws
                End If
                '##########################################################################
                'Let's try and convert any standard transom heights into modular transom heights.
                If Not frameWidthDimension.CurrentAnswer Is Nothing AndAlso _
                   SourceWindow.ParentCommon Is Nothing AndAlso _
                   SourceWindow.Width > 0 AndAlso _
                   (IsSlidingDoor Or IsSlidingDoorTransom) AndAlso _
                   (SeriesName = "Ultra Series" Or SeriesName = "Heritage Series" Or SeriesName = "VistaLuxe Collection") AndAlso _
                Not frameWidthDimension.CurrentAnswer.Visible Then
                    ' Sliding doors and transoms in three named series whose current width is now
                    ' hidden move to the "(Remod)" answer with the same label when the product
                    ' type fits. Example: "10-0" on a patio door becomes "10-0 (Remod)". The first
                    ' visible match is taken.
                    Dim val As String = frameWidthDimension.CurrentAnswer.DisplayName
                    If (val = "3-6" AndAlso SourceWindow.ProductType = ProductTypes.TerraceDoor) OrElse
                   (val = "6-6" AndAlso (SourceWindow.ProductType = ProductTypes.TransomsTDL OrElse SourceWindow.ProductConfiguration = ProductConfigurations.TerraceDoorPair)) OrElse
                   (val = "10-0" AndAlso SourceWindow.ProductType = ProductTypes.PatioDoors) Then
                        For Each ws As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                            If ws.DisplayName = val & " (Remod)" Then
                                frameWidthDimension.CurrentAnswer = ws
                                Exit For
                            End If
                        Next ws
                    End If
                End If
                '##########################################################################
                'Lastly lets figure out if we need to show the custom answer for our width. This predicates the fact that our
                'Window can't find any valid widths which is highly unlikely so we assume it is off its original specs due to our new lock.
                If Not frameWidthDimension.CurrentAnswer Is Nothing AndAlso _
                   SourceWindow.ParentCommon Is Nothing AndAlso _
                   SourceWindow.Width > 0 AndAlso _
                   Not frameWidthDimension.CurrentAnswer.Visible AndAlso _
                   Not frameWidthDimension.Answers("Custom") Is Nothing AndAlso _
                   frameWidthDimension.Answers("Custom").Visible Then
                    ' As a last fallback, a current width that is still hidden moves to Custom,
                    ' but only when Custom is visible. Otherwise the hidden answer stays current
                    ' until the validation below.
                    frameWidthDimension.CurrentAnswer = frameWidthDimension.Answers("Custom")
                End If
            End If 'Not frameWidthDimension Is Nothing
            '##########################################################################
            'The most important validation of them all... Making sure that the current answer is the one that
            'The grandmother is sitting on that we use from XREF data.
            QnAHelpers.ValidateDimension(SourceWindow, frameWidthDimension)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'height
            Dim frameHeightDimension_XREFData As Dimension = SourceWindow.Dimensions("Call Height")
            ' Heights need a current width. When the height dimension or the current width is
            ' missing, no height filtering happens in this branch.
            If Not frameHeightDimension_XREFData Is Nothing AndAlso Not frameWidthDimension.CurrentAnswer Is Nothing Then
                ' The helper is given the current width's backend name. A null or empty result
                ' leaves height visibility unchanged, although the reselection steps further down
                ' still run.
                Dim availStdHeights As AnswerList = GetAvailableStandardHeights(SourceWindow, frameWidthDimension.CurrentAnswer.BackendName)
                If Not availStdHeights Is Nothing AndAlso availStdHeights.Count > 0 Then
                    ' Every height answer is visited, so answers hidden earlier are shown again
                    ' when they are listed.
                    For Each ans As Answer In frameHeightDimension_XREFData.Answers
                        If Not availStdHeights.Contains(ans) Then
                            ans.Visible = False
                        Else
                            ans.Visible = True
                        End If

                        ' Custom is hidden for corner sections and for FSC transoms of one named
                        ' series. This test runs after the availability test, so it overrides a
                        ' listed Custom.
                        If ans.DisplayName = "Custom" And (IsCornerSection Or (SeriesName = "Ultra Series" And (IsFSCSlidingDoorTransom Or IsFSCSwingingDoorTransom))) Then
                            ans.Visible = False
                        End If
                        ' For ALL146 or ALL152 names, 6-6 and 7-0 are hidden unless the series is
                        ' one of two named ones and the Model answer is "Crank Out".
                        If (AttributeName.Contains("ALL146") Or AttributeName.Contains("ALL152")) AndAlso Not ((SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection") And ExteriorDoorModel = "Crank Out") Then
                            Select Case ans.DisplayName
                                Case "6-6", "7-0"
                                    ans.Visible = False
                            End Select
                        End If

                        ' This runs after every hiding rule, so only an answer that ends up
                        ' visible can take over the selection.
                        If ans.Visible Then 'Again we need to make sure that the answer currently being used is the answer that gets selected
                            'If there are no sizes show the custom. Check it self
                            If Not ans Is frameHeightDimension_XREFData.CurrentAnswer Then
                                'Check to see if it wasn't already set to the custom answer using attributes
                                If ans.DisplayName = frameHeightDimension_XREFData.CurrentAnswer.DisplayName Or _
                                ans.FloatValue = frameHeightDimension_XREFData.Value Then
                                    SourceWindow.Dimensions("Call Height").CurrentAnswer = ans
                                End If
                            End If
                        End If

                        'Add height wording for preventing minimum egress
                        If AttributeName = "ALL200" And ans.DisplayName = "5-4" Then
                            ans.HelpImage = "QA\Milenix\Images\General\MinEgress.gif"
                        End If
                    Next ans 'height answer
                End If
                '##########################################################################
                If Not frameHeightDimension_XREFData.CurrentAnswer Is Nothing AndAlso _
                   SourceWindow.ParentCommon Is Nothing AndAlso _
                   SourceWindow.Height > 0 AndAlso _
                   frameHeightDimension_XREFData.CurrentAnswer.FloatValue > 2 AndAlso _
                frameHeightDimension_XREFData.CurrentAnswer.FloatValue <> SourceWindow.Height AndAlso _
                   (Not IsVinyl And (IsCasementAwningPicture OrElse IsCasementAwningTransom)) Then
                    ' The same typed-size reselection, applied to height for non-vinyl
                    ' casement-awning pictures and transoms.
                    For Each hs As Answer In frameHeightDimension_XREFData.Answers.GetVisibleAnswers
                        If hs.FloatValue > 2 AndAlso hs.FloatValue = SourceWindow.Height Then
                            frameHeightDimension_XREFData.CurrentAnswer = hs
                        End If
                    Next hs
                End If
                If Not frameHeightDimension_XREFData.CurrentAnswer Is Nothing AndAlso _
                   SourceWindow.ParentCommon Is Nothing AndAlso _
                   SourceWindow.Height > 0 Then
                    ' A narrow case: a hidden 42-inch transom height becomes the visible 41
                    ' 3/4-inch answer. It applies only to a 6-6 Remod width, in one of three named
                    ' series, on a general rectangle that is a terrace door pair.
                    If IsSlidingDoorTransom AndAlso _
                       (SeriesName = "Ultra Series" Or SeriesName = "Heritage Series" Or SeriesName = "VistaLuxe Collection") AndAlso _
                    Not frameHeightDimension_XREFData.CurrentAnswer.Visible AndAlso frameWidthDimension.CurrentAnswer.DisplayName = "6-6 (Remod)" And _
                    frameHeightDimension_XREFData.CurrentAnswer.DisplayName = "42"" (w/ 3"" Std.)" And SourceWindow.Shape = WindowTypes.GeneralRectangle And SourceWindow.ProductConfiguration = ProductConfigurations.TerraceDoorPair Then
                        For Each hs As Answer In frameHeightDimension_XREFData.Answers.GetVisibleAnswers
                            If hs.DisplayName = "41 3/4"" (w/ 3"" Std.)" Then
                                frameHeightDimension_XREFData.CurrentAnswer = hs
                                Exit For
                            End If
                        Next hs
                    End If
                End If
                If Not frameHeightDimension_XREFData.CurrentAnswer Is Nothing AndAlso _
                   Not frameHeightDimension_XREFData.CurrentAnswer.Visible AndAlso _
                   SourceWindow.ParentCommon Is Nothing AndAlso _
                   SourceWindow.Height > 0 AndAlso _
                   Not frameHeightDimension_XREFData.Answers("Custom") Is Nothing AndAlso _
                   frameHeightDimension_XREFData.Answers("Custom").Visible Then
                    ' As with width, a current height that is still hidden falls back to Custom
                    ' only when Custom is visible.
                    frameHeightDimension_XREFData.CurrentAnswer = frameHeightDimension_XREFData.Answers("Custom")
                End If

            End If 'frame height not nothing and currentanswerwidth is Nothing
        End If


        'Now we will align the mullions with texture mapping
        frameWidthDimension = SourceWindow.Dimensions("Call Width")
        frameHeightDimension = SourceWindow.Dimensions("Call Height")
        If Not frameWidthDimension Is Nothing And Not frameHeightDimension Is Nothing Then
            'Window is custom, or a Quickway custom or is Georgia Transom.
            'a. Width Answer 2-0 (W-Series) or 4-0 (W2-Series)
            'b. Height Answer 5-0
            If SourceWindow.Width < 0 Or IsCGImyQ Then 'Don't force width if widht already typed
                Dim SpecWidth As String = ""
                If IsCasement And (Not IsVinyl) Then
                    SpecWidth = "2-0 (W-Series)"
                ElseIf IsCasementAwningPicture And (Not IsVinyl) Then
                    SpecWidth = "4-0 (W2-Series)"
                ElseIf IsCGImyQ Then
                    SpecWidth = "3-0"
                End If
                ' A default is applied only when a visible answer carries exactly that label.
                ' Otherwise the current answer is left alone.
                If Not SpecWidth = "" Then
                    For Each ansWidth As Answer In frameWidthDimension.Answers.GetVisibleAnswers
                        If ansWidth.DisplayName = SpecWidth Then
                            frameWidthDimension.CurrentAnswer = ansWidth
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The same rule for height: only a negative Height, or IsCGImyQ, lets a default be
            ' forced.
            If SourceWindow.Height < 0 Or IsCGImyQ Then 'Don't force height if height already typed
                Dim SpecHeight As String = ""
                If (IsCasement Or IsCasementAwningPicture) And (Not IsVinyl) Then
                    SpecHeight = "5-0"
                ElseIf IsSwingingDoorTransom And SourceWindow.SeriesName = "VistaLuxe Collection" Then
                    SpecHeight = "1-4"
                ElseIf IsCGImyQ Then
                    ' The door height answer is mapped from feet-and-inches text, so 7' 0" gives
                    ' "7-0". Any other answer leaves no default.
                    Dim TopDoorStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "How tall is the door you are replacing?", True)
                    If TopDoorStyle = "6' 8""" Then
                        SpecHeight = "6-8"
                    ElseIf TopDoorStyle = "7' 0""" Then
                        SpecHeight = "7-0"
                    ElseIf TopDoorStyle = "8' 0""" Then
                        SpecHeight = "8-0"
                    End If
                End If
                If Not SpecHeight = "" Then
                    For Each ansHeight As Answer In frameHeightDimension.Answers.GetVisibleAnswers
                        If ansHeight.DisplayName = SpecHeight Then
                            frameHeightDimension.CurrentAnswer = ansHeight
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Both dimensions are validated before their visible-answer counts are checked below.
            QnAHelpers.ValidateDimension(SourceWindow, frameWidthDimension)
            QnAHelpers.ValidateDimension(SourceWindow, frameHeightDimension)
            ' When Custom is the only visible answer in both dimensions and is current in both,
            ' the two dimensions are hidden. One dimension alone does not trigger this.
            If frameWidthDimension.Answers.VisibleAnswerCount() = 1 AndAlso frameWidthDimension.CurrentAnswer.DisplayName = "Custom" AndAlso _
                frameHeightDimension.Answers.VisibleAnswerCount() = 1 AndAlso frameHeightDimension.CurrentAnswer.DisplayName = "Custom" Then
                frameWidthDimension.Visible = False
                frameHeightDimension.Visible = False
            End If
            'When we have a segment let's possibly add the custom answer to the width and height dimensions
            If Not SourceWindowset Is Nothing Then
                ' For windowsets that grow size, a Custom width or height unlocks the matching
                ' Frame Width or Frame Height dimension. Other answers leave its lock state as it
                ' was.
                If SourceWindowset.GrowSize Then
                    If Not frameWidthDimension.CurrentAnswer Is Nothing AndAlso frameWidthDimension.CurrentAnswer.DisplayName = "Custom" Then
                        Dim d As Dimension = SourceWindow.Dimensions("Frame Width")
                        If Not d Is Nothing Then
                            d.Locked = False
                        End If
                    End If
                    If Not frameHeightDimension.CurrentAnswer Is Nothing AndAlso frameHeightDimension.CurrentAnswer.DisplayName = "Custom" Then
                        Dim d As Dimension = SourceWindow.Dimensions("Frame Height")
                        If Not d Is Nothing Then
                            d.Locked = False
                        End If
                    End If
                End If
            End If
            'Whenever a Milenix window has a vinyl frame we need to calculate the frame width and height addon
            'So we can add to the "opening size" the actual frame sizes that can be drilled into the text file
            Dim frameWidthAddon As Single = 0
            Dim frameHeightAddon As Single = 0
            ' The locals are copied into this argument array, and the results are read back from
            ' slots 1 and 2. The boxed Singles in the array, not the locals, are what the call can
            ' update.
            Dim AddonArgs As Object() = New Object() {SourceWindow, frameWidthAddon, frameHeightAddon}
            LibraryObject.RunPKLibraryClassFunction(215, _
                                                 "WindowDimensionLogic", _
                                                 "GetFrameWidthHeightAddonToStandard", _
                                                 AddonArgs)
            frameWidthAddon = CSng(AddonArgs(1))
            frameHeightAddon = CSng(AddonArgs(2))
            ' Folding and multi-slide units replace the width addon with a type-specific offset
            ' from the same library class. The height addon stays as returned above.
            If IsFoldingDoorOrWindow Then
                Dim FoldingArgs As Object() = New Object() {SourceWindow, frameWidthAddon}
                LibraryObject.RunPKLibraryClassFunction(215, _
                                                     "WindowDimensionLogic", _
                                                     "GetFrameWidthHeightAddonToStandard_FoldingDoorWidthOffset", _
                                                     FoldingArgs)
                frameWidthAddon = CSng(FoldingArgs(1))
            ElseIf IsMultiSlide Then
                Dim MultiSlideArgs As Object() = New Object() {SourceWindow, frameWidthAddon}
                LibraryObject.RunPKLibraryClassFunction(215, _
                                                     "WindowDimensionLogic", _
                                                     "GetFrameWidthHeightAddonToStandard_MultiSlideDoorWidthOffset", _
                                                     MultiSlideArgs)
                frameWidthAddon = CSng(MultiSlideArgs(1))
            End If

            'Let's set a help text that shows standard size's.
            'Correcting naming convention "Std" vs "Opening Size"
            Dim StandardSizeText As String = "BS"
            If IsSashKit Then StandardSizeText = "SO"

            ' Each visible width with a positive float gets help text made of the prefix, "W ",
            ' Num2Frac of the width plus addon rounded to the nearest 1/64 inch, and an inch mark.
            For Each CallWidthAnswer As Answer In SourceWindow.Dimensions("Call Width").Answers.GetVisibleAnswers
                If (CallWidthAnswer.FloatValue > 0) Then
                    If IsFoldingDoorOrWindow Then
                        ' Folding widths are multiplied by FloatCheck, the number of panels wide.
                        ' Example: a 36 answer with 3 panels and an addon of 1.5 gives 109.5
                        ' before formatting. A FloatCheck of 0 leaves only the addon.
                        CallWidthAnswer.HelpDescription = StandardSizeText & "W " & Num2Frac(MathHelpers.Round(CallWidthAnswer.FloatValue * FloatCheck + frameWidthAddon, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                    ElseIf IsMultiSlide Then
                        ' Multi-slide widths count each pocket as an extra panel width: both sides
                        ' add 2, one OSV side adds 1, and any other answer adds 0. Example: 36
                        ' with 3 panels and pockets on both sides gives 36 × 5 = 180 plus the
                        ' addon.
                        Dim PocketValue As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True)
                        Dim NumOfPockets As Integer = 0
                        Select Case PocketValue
                            Case "Pocket on Both Sides"
                                NumOfPockets = 2
                            Case "Pocket on Left - OSV", "Pocket on Right - OSV"
                                NumOfPockets = 1
                        End Select
                        CallWidthAnswer.HelpDescription = StandardSizeText & "W " & Num2Frac(MathHelpers.Round(CallWidthAnswer.FloatValue * (FloatCheck + NumOfPockets) + frameWidthAddon, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                    Else
                        CallWidthAnswer.HelpDescription = StandardSizeText & "W " & Num2Frac(MathHelpers.Round(CallWidthAnswer.FloatValue + frameWidthAddon, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                    End If
                End If

            Next

            For Each CallHeightAnswer As Answer In SourceWindow.Dimensions("Call Height").Answers.GetVisibleAnswers
                ' Half Round backend names and non-positive floats get no height help text. Other
                ' heights get the prefix, "H " and the rounded height plus addon.
                If (CallHeightAnswer.FloatValue > 0) AndAlso Not CallHeightAnswer.BackendName.Contains("Half Round") Then
                    CallHeightAnswer.HelpDescription = StandardSizeText & "H " & Num2Frac(MathHelpers.Round(CallHeightAnswer.FloatValue + frameHeightAddon, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                End If
            Next
        End If

        ' Drop sizing applies only to windowsets whose name contains "Segment" but not "w/o Legs".
        If SourceWindowset.Name.Contains("Segment") And Not SourceWindowset.Name.Contains("w/o Legs") Then
            'Hide the size answers purposefully too big
            Dim drop As Dimension = SourceWindow.Dimensions("Drop")
            If Not drop Is Nothing Then
                ' Drop sizing needs a positive windowset width and height and GrowSize. Otherwise
                ' the drop dimension is hidden.
                If SourceWindowset.Width > 0 And SourceWindowset.Height > 0 And SourceWindowset.GrowSize Then
                    drop.Visible = True
                    Dim model As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
                    Dim slidingHeight As Single = -1
                    Dim hasBottomSlidesDoor As Boolean = False
                    Dim hasTopSlidesDoor As Boolean = False
                    Dim hasSashSplit As Boolean = False
                    ' Scans every window in the windowset. Hinging "S" marks a top slide, a sash
                    ' set marks a split, and any hinging other than empty or "SLDT" that contains
                    ' L, R, A, V or B sets hasBottomSlidesDoor.
                    For Each w As Window In SourceWindowset.Windows
                        Dim hinging As String = CommonConstants.GetQuestionCurrentBackEndValue(w, "Unit", "Hinging", True)
                        If Not (hinging = "" Or hinging = "SLDT") Then
                            If hinging.Contains("L") Or hinging.Contains("R") Or hinging.Contains("A") Or _
                                    hinging.Contains("V") Or hinging.Contains("B") Then
                                hasBottomSlidesDoor = True
                            End If
                        End If
                        If hinging = "S" Then
                            hasTopSlidesDoor = True
                        End If
                        If CC_IsAnySashSet(w) Then
                            hasSashSplit = True
                        End If
                    Next
                    'Here is where we figure out how top of the sliding door transom answers need to be are sized
                    'Safe guard if not thought of
                    '######################################################################################################
                    If IsExteriorDoor Or IsSlidingDoor Then
                        If SeriesName = "Ultra Series" Then
                            'Ultra: Radial Doors go from 36x82 to 120 aka 60+60
                            slidingHeight = SourceWindowset.Width / 2 - 1
                        End If
                    Else
                        'For Vinyl and other regular Doors
                        If hasSashSplit And Not IsVinyl And SourceWindowset.Height - 6 < SourceWindowset.Width / 2 - 1 Then
                            ' For other windows the limit is the smallest of height less 6
                            ' (non-vinyl with a sash split), height less 3, and half the width
                            ' less 1. Example: width 60 and height 30 without a split give 27,
                            ' because 27 is below 29.
                            slidingHeight = SourceWindowset.Height - 6
                        ElseIf SourceWindowset.Height - 3 < SourceWindowset.Width / 2 - 1 Then
                            slidingHeight = SourceWindowset.Height - 3
                        Else
                            slidingHeight = SourceWindowset.Width / 2 - 1
                        End If
                    End If
                    'If slidingHeight = -1 then Titanium, Superior or Milenix
                    If slidingHeight = -1 Then
                        ' The fallback for -1 is the windowset height, capped at half its width.
                        ' Example: width 60 and height 40 give 30.
                        slidingHeight = SourceWindowset.Height
                        If slidingHeight > SourceWindowset.Width / 2 Then
                            slidingHeight = SourceWindowset.Width / 2
                        End If
                    End If
                    ' Whatever path set it, the limit never exceeds 85.
                    If slidingHeight > 85 Then
                        slidingHeight = 85
                    End If
                    ' The limit before the vinyl radius cut is kept to cap a typed Custom Drop
                    ' further down.
                    Dim slidingHeightOriginal As Single = slidingHeight
                    If IsVinyl Then
                        ' Vinyl units pick a radius constant by type and series. A series not
                        ' listed keeps 0 and skips the cut.
                        Dim myRadiusDLOHeightOffsetWidthDouble As Single = 0
                        If Is4500Fixed Then
                            myRadiusDLOHeightOffsetWidthDouble = 13.25
                        Else
                            If SeriesName = "Windquest Series" AndAlso model.Contains("Narrow Profile") Then '10/5/2017 FB-21398
                                myRadiusDLOHeightOffsetWidthDouble = 11.75
                            ElseIf SeriesName = "Latitude Series" AndAlso (IsDoubleHungStudio Or IsDoubleHungTransom Or IsSingleHungStudio Or IsSingleHungTransom Or IsSlidingDoorTransom) Then '9/25/2017 FB-21398
                                myRadiusDLOHeightOffsetWidthDouble = 11.75
                            ElseIf (SeriesName = "Latitude Series" AndAlso IsCasement) And Not hasTopSlidesDoor Then
                                myRadiusDLOHeightOffsetWidthDouble = 14.5
                            ElseIf SeriesName = "Latitude Series" Then 'Latitude
                                myRadiusDLOHeightOffsetWidthDouble = 17.75 'Adjusted from 18.00 by 50/00 for all floors
                            ElseIf SeriesName = "Windquest Series" Then 'Windquest
                                myRadiusDLOHeightOffsetWidthDouble = 19.75 'Adjusted from 20.00 by 50/00 for all floors
                            End If
                        End If
                        If Not myRadiusDLOHeightOffsetWidthDouble <= 0 Then
                            'This isn't that accurate, so no fancy functions for you.
                            Dim tempElevationOffset As Single = myRadiusDLOHeightOffsetWidthDouble - Sqrt(myRadiusDLOHeightOffsetWidthDouble ^ 2 - (SourceWindowset.Width / 2) ^ 2)
                            If tempElevationOffset > 0 AndAlso slidingHeight > tempElevationOffset Then
                                slidingHeight = tempElevationOffset
                            End If
                        End If
                    End If
                    ' One of two lookup keys is chosen depending on whether the unit is vinyl.
                    ' LookupDimAttr then returns a fraction string for the windowset width under
                    ' attribute "2".
                    Dim modelSeries As String = "Milenix"
                    If IsVinyl Then
                        modelSeries = "KVW"
                    End If
                    Dim slidingHeightFractionString As String = ""
                    Dim slidingHeightNumber As Single = 0
                    'Using Made width make sure that we can add a slider with the given height to fit in it.
                    slidingHeightFractionString = LookupDimAttr(modelSeries, "2", SourceWindowset.Width)
                    ' For vinyl, the looked-up value is treated as a radius and turned into the
                    ' same segment height, rounded to 1/64 and formatted again. Otherwise the
                    ' looked-up fraction is used directly as the drop height.
                    If IsVinyl Then
                        Dim RadiusNumber As Single = CommonConstants.Frac2Num(slidingHeightFractionString)
                        slidingHeightNumber = RadiusNumber - Sqrt(RadiusNumber ^ 2 - (SourceWindowset.Width / 2) ^ 2)
                        slidingHeightFractionString = Num2Frac(MathHelpers.Round(slidingHeightNumber, 0.015625, GeneralMath.RoundDirection.Nearest))
                    Else
                        slidingHeightNumber = CommonConstants.Frac2Num(slidingHeightFractionString)
                    End If
                    ' The Standard Drop answer's label and float are rewritten on every run. The
                    ' dimension value follows them only when Standard Drop is the current answer.
                    drop.Answers("Standard Drop").DisplayName = "Standard Drop (" & slidingHeightFractionString & """)"
                    drop.Answers("Standard Drop").FloatValue = slidingHeightNumber
                    If drop.CurrentAnswer Is drop.Answers("Standard Drop") Then
                        drop.Value = slidingHeightNumber
                    End If
                    'Hide all answer that are taller than sliddingheight.
                    drop.Answers.ShowAllAnswers()
                    ' All answers are shown first, so a size hidden on an earlier run comes back
                    ' when the limit grows. Anything above the possibly vinyl-cut limit is then
                    ' hidden.
                    For Each dropAnswer As Answer In drop.Answers
                        If dropAnswer.FloatValue > slidingHeight Then
                            dropAnswer.Visible = False
                        End If
                    Next
                    'And Hide the std radio button answer itself
                    If Not drop.Answers(slidingHeightFractionString & """") Is Nothing Then
                        drop.Answers(slidingHeightFractionString & """").Visible = False
                    End If
                    'Need to set current answer if std not available
                    If Not drop.CurrentAnswer Is Nothing AndAlso Not drop.CurrentAnswer.Visible AndAlso Not (drop.CurrentAnswerBackendName = "Standard Drop" Or drop.CurrentAnswerBackendName = "Custom") Then
                        'Setting non visible answer to tall
                        SourceWindow.Dimensions("Custom Drop").Value = SourceWindow.Dimensions("Drop").Value
                        ' A current answer that is now hidden, other than Standard Drop or Custom,
                        ' is replaced by Custom. Its value is copied into Custom Drop first, so
                        ' the chosen height carries over as a custom entry.
                        drop.CurrentAnswer = drop.Answers("Custom")
                    End If
                    ' A negative Drop value shows Custom Drop. Unless the window is a radius DLO,
                    ' a larger Custom Drop is cut to slidingHeightOriginal, so the cap ignores the
                    ' vinyl radius cut.
                    If SourceWindow.Dimensions("Drop").Value < 0 Then
                        SourceWindow.Dimensions("Custom Drop").Visible = True
                        If Not WindowIsRadiusDLO(SourceWindow) Then
                            If SourceWindow.Dimensions("Custom Drop").Value > slidingHeightOriginal Then
                                SourceWindow.Dimensions("Custom Drop").Value = slidingHeightOriginal
                            End If
                        End If

                    Else
                        ' Otherwise Custom Drop is hidden and copies Drop's value, so both hold
                        ' the same height.
                        SourceWindow.Dimensions("Custom Drop").Visible = False
                        SourceWindow.Dimensions("Custom Drop").Value = SourceWindow.Dimensions("Drop").Value
                    End If
                Else 'no dimensions narrower than minimum, hide such dimensions
                    drop.Visible = False
                End If
            End If
        End If
    End Sub

End Class
