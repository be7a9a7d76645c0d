' Answers yes/no pricing questions about a window or door unit from its answered questions,
' sub-unit dimensions, parent layout counts, mull attachments and client groupings. Each Shared
' function takes a Window and yields False when it is Nothing, either explicitly or by reaching
' End Function with the Boolean default. Answer values are read through
' GetQuestionCurrentBackEndValue or straight from a Dimension's current answer. Several functions
' combine other CC_ classifiers: CC_IsCustomStileRailDoor calls CC_CustomLockRailLocation, and the
' three awning mull checks share one setup and differ only in which layout branch they keep. No
' state is shared between calls, so the order of calls does not matter.
Imports WeltaRia.WindowElements
Imports System.Text.RegularExpressions
Imports System.Math
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports System.Data.SqlClient


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Pricing for lock rail location Ultra
    ''' </summary>
    Public Shared Function CC_CustomLockRailLocation(ByVal oWindow As Window) As Boolean 'Added 8/5/2010
        ' Returns True as soon as any rule finds the intermediate rail at a location outside the
        ' allowed set for the material; if no rule fires, only a visible "Modify Intermediate
        ' Rails" answer of "Yes" can still make it True.
        If Not oWindow Is Nothing Then
            'Pricing for lock rail location
            Dim iintermediateRailWidth, intermediateRailLength As Single
            ' Both values start at 0, so when the sub-unit path or dimension is missing the later
            ' checks compare against 0; for example, an extruded unit with width 0 matches neither
            ' the 4 nor the 8 branch below.
            intermediateRailLength = 0
            iintermediateRailWidth = 0
            Dim bFlag As Boolean = False
            Dim sqlPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
            Dim sqlSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
            ' For these two styles the rail scan and location rules are skipped, and only the
            ' modify answer at the end decides.
            If sqlPanelStyle <> "Full Lite" And sqlPanelStyle <> "Full Panel" Then
                ' First pass reads the rail width only along the exact sub-unit path Slab,
                ' Opening, Intermediate Rail 1; if several matching dimensions exist, the last one
                ' read wins.
                For Each oSubunit As Window In oWindow.SubUnits
                    If oSubunit.SubUnitName = "Slab" Then
                        For Each osubsub As Window In oSubunit.SubUnits
                            If osubsub.SubUnitName = "Opening" Then
                                For Each oIntRail1subsub As Window In osubsub.SubUnits
                                    If oIntRail1subsub.SubUnitName = "Intermediate Rail 1" Then
                                        For Each oDim As Dimension In oIntRail1subsub.Dimensions
                                            If oDim.DisplayName = "Overall Intermediate Rail Width" Then
                                                iintermediateRailWidth = CSng(oDim.Value)
                                            ElseIf oDim.DisplayName = "Intermediate Rail Length" Then
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
                ' Second pass matches any sub-unit whose name contains "Slab" and returns from
                ' inside the loops on the first location that breaks the rule for the material.
                For Each oSubunit As Window In oWindow.SubUnits
                    If oSubunit.SubUnitName.Contains("Slab") Then
                        For Each osubsub As Window In oSubunit.SubUnits
                            If osubsub.SubUnitName = "Opening" Then
                                For Each oIntRail1subsub As Window In osubsub.SubUnits
                                    If oIntRail1subsub.SubUnitName = "Intermediate Rail 1" Then
                                        For Each oDim As Dimension In oIntRail1subsub.Dimensions
                                            If oDim.DisplayName = "Intermediate Rail Location from Bottom of Slab" Then
                                                intermediateRailLength = CSng(oDim.Value)
                                                ' Extruded panel-over styles allow 24, 30 or 40; for
                                                ' example, location 36 on "1 Panel Over 1 Panel"
                                                ' returns True, while 30 falls through and stays in
                                                ' intermediateRailLength for the checks after the
                                                ' loops.
                                                If sqlSashMaterial = "Extruded" And sqlPanelStyle.Contains("Over") And sqlPanelStyle.Contains("Panel") And Not (intermediateRailLength = CSng(24) Or intermediateRailLength = CSng(30) Or intermediateRailLength = CSng(40)) Then
                                                    Return True
                                                ElseIf sqlSashMaterial <> "Extruded" And Not (intermediateRailLength = CSng(30)) And Not (intermediateRailLength = CSng(40)) And sqlPanelStyle <> "8 Panels" Then
                                                    Return True
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

                ' Reached only when no location was flagged inside the loops, with
                ' intermediateRailLength holding the last location read (or 0). For extruded units
                ' the rail width picks the expected location: width 4 expects 30 and width 8
                ' expects 40, so width 8 at location 30 returns True.
                If sqlSashMaterial = "Extruded" Then
                    If bFlag Then
                        Return True
                    ElseIf Not intermediateRailLength = CSng(30) And iintermediateRailWidth = CSng(4) Then
                        Return True
                    ElseIf Not intermediateRailLength = CSng(40) And iintermediateRailWidth = CSng(8) Then
                        Return True
                    End If
                Else
                    ' Non-extruded fallback accepts 40 or 24, and "8 Panels" styles pass; for
                    ' example, location 30 passes the in-loop check but returns True here on a "2
                    ' Panels" style.
                    If bFlag = True Or (Not intermediateRailLength = CSng(40) And Not intermediateRailLength = CSng(24) And Not sqlPanelStyle = "8 Panels") Then
                        Return True
                    End If
                End If
            End If

            Dim sSelection As String = ""
            Dim oCurrentAnswerDim As Dimension = oWindow.Dimensions("Modify Intermediate Rails")
            ' The answer counts only when both the question and its current answer are visible; a
            ' hidden one leaves sSelection empty, so it cannot force True.
            If Not oCurrentAnswerDim Is Nothing AndAlso oCurrentAnswerDim.Visible AndAlso Not oCurrentAnswerDim.CurrentAnswer Is Nothing AndAlso oCurrentAnswerDim.CurrentAnswer.Visible Then sSelection = oCurrentAnswerDim.CurrentAnswerBackendName
            If sSelection = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the visible "Modify Intermediate Rails" answer names the 8" cross rail at 40"; a
    ''' Nothing window reaches End Function and yields the default False.
    ''' </summary>
    Public Shared Function CC_IsLockRail8(ByVal oWindow As Window) As Boolean 'Added 7/21/2010
        If Not oWindow Is Nothing Then
            Dim sSelection As String = ""
            Dim oCurrentAnswerDim As Dimension = oWindow.Dimensions("Modify Intermediate Rails")
            If Not oCurrentAnswerDim Is Nothing AndAlso oCurrentAnswerDim.Visible AndAlso Not oCurrentAnswerDim.CurrentAnswer Is Nothing AndAlso oCurrentAnswerDim.CurrentAnswer.Visible Then sSelection = oCurrentAnswerDim.CurrentAnswerBackendName
            ' Contains is used, so any back-end name that embeds this phrase matches, whatever
            ' text surrounds it.
            If sSelection.Contains("8"" Cross Rail at 40""") Then
                Return True
            End If


            Return False
        End If
    End Function


    ''' <summary>
    ''' Verifies whether or not a door is custom based on certain criteria.
    ''' If the door is considered custom, it will return true, otherwise the function will return false.
    ''' </summary>
    Public Shared Function CC_IsCustomStileRailDoor(ByVal oWindow As Window) As Boolean
        ' Rules are tested in order: panel style, raised panel, material with style, user modify
        ' answers, then product family combinations. The first rule that matches returns True; if
        ' none matches, the function ends without a Return and yields False.
        If Not oWindow Is Nothing Then
            Dim bIsSpecialRaiseProd As Boolean
            Dim bIsCustomLockRailLocation As Boolean
            Dim iIntStileNum As Single = 0
            Dim iIntRailNum As Single = 0
            Dim sCurrentAnswer As String = ""
            Dim bCustom As Boolean

            Dim sMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
            Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")

            bCustom = False 'M4020


            ' Both helpers run before any style rule; CC_CustomLockRailLocation reads the same
            ' panel style and "Modify Intermediate Rails" answer again on its own.
            bIsSpecialRaiseProd = CC_IsSpecialRaisedPanelDoor(oWindow) 'M3875 
            bIsCustomLockRailLocation = CC_CustomLockRailLocation(oWindow)


            'Added 7/22/2010
            'Added 10/10/2011 M3701
            Dim bolIsNoBottomRail As Boolean
            Dim bolIsNoTopRail As Boolean
            bolIsNoBottomRail = False
            bolIsNoTopRail = False

            ' A full lite unit is custom only when "Modify Stiles and Rails" has a current answer
            ' whose ToString is "Yes" and the question is visible.
            If sPanelStyle = "Full Lite" Then
                Dim oCurrentAnswer As Dimension
                oCurrentAnswer = oWindow.Dimensions("Modify Stiles and Rails")
                If Not oCurrentAnswer Is Nothing AndAlso Not oCurrentAnswer.CurrentAnswer Is Nothing Then
                    If oCurrentAnswer.CurrentAnswer.ToString = "Yes" Then
                        If oCurrentAnswer.Visible Then
                            Return True
                        End If
                    End If
                End If
            End If

            ' Full panel is custom regardless of material or answers.
            If sPanelStyle = "Full Panel" Then Return True

            ' These four panel-over styles are custom for every material.
            If sPanelStyle = "1 Panel Over 1 Panel" Or sPanelStyle = "1 Panel Over 2 Panels" Or sPanelStyle = "2 Panels Over 2 Panels" Or sPanelStyle = "2 Lites Over 2 Panels" Then Return True

            If bIsSpecialRaiseProd = True Then
                Return True
            End If

            ' Extruded material makes three more styles custom; the same styles in other materials
            ' go on to the answer checks below.
            If sMaterial = "Extruded" And (sPanelStyle = "6 Panels" Or sPanelStyle = "8 Panels" Or sPanelStyle = "1 Lite Over 1 Lite") Then
                Return True
            End If

            Dim sSelection As String = ""
            Dim oCurrentAnswerDim As Dimension = oWindow.Dimensions("Modify Stiles and Rails")
            ' Unlike the two checks below, this one requires only the current answer to be
            ' visible, not the question itself.
            If Not oCurrentAnswerDim Is Nothing AndAlso Not oCurrentAnswerDim.CurrentAnswer Is Nothing AndAlso oCurrentAnswerDim.CurrentAnswer.Visible Then sSelection = oCurrentAnswerDim.CurrentAnswerBackendName

            Dim sIntermSelection As String = ""
            Dim oIntermCurrentAnswerDim As Dimension = oWindow.Dimensions("Modify Intermediate Rails")
            If Not oIntermCurrentAnswerDim Is Nothing AndAlso oIntermCurrentAnswerDim.Visible AndAlso Not oIntermCurrentAnswerDim.CurrentAnswer Is Nothing AndAlso oIntermCurrentAnswerDim.CurrentAnswer.Visible Then sIntermSelection = oIntermCurrentAnswerDim.CurrentAnswerBackendName

            Dim sIntermStileSelection As String = ""
            Dim oIntermStileCurrentAnswerDim As Dimension = oWindow.Dimensions("Modify Intermediate Stiles")
            If Not oIntermStileCurrentAnswerDim Is Nothing AndAlso oIntermStileCurrentAnswerDim.Visible AndAlso Not oIntermStileCurrentAnswerDim.CurrentAnswer Is Nothing AndAlso oIntermStileCurrentAnswerDim.CurrentAnswer.Visible Then sIntermStileSelection = oIntermStileCurrentAnswerDim.CurrentAnswerBackendName

            ' Contains("Yes") lets any back-end name that includes "Yes" count, and any one of the
            ' three answers is enough.
            If sIntermSelection.Contains("Yes") Or sIntermStileSelection.Contains("Yes") Or sSelection.Contains("Yes") Then
                Return True
            End If

            Dim bIsMultislide As Boolean
            Dim bIsVistaLuxe As Boolean
            ' These classifiers are evaluated only when every earlier rule has failed, because
            ' each earlier match returns first.
            bIsMultislide = CC_IsMultiSlide(oWindow)
            bIsVistaLuxe = CC_IsVistaLuxe(oWindow)
            Dim bIsFoldingDoorWin As Boolean
            bIsFoldingDoorWin = CC_IsFoldingDoorOrWindow(oWindow)

            ' The family combinations below count as custom for every style except "Full Lite".
            If bIsVistaLuxe And bIsMultislide And Not sPanelStyle = "Full Lite" Then
                Return True
            End If

            If bIsVistaLuxe And bIsFoldingDoorWin And Not sPanelStyle = "Full Lite" Then
                Return True
            End If


        End If
    End Function


    ''' <summary>
    ''' Exact match on the Model back-end value; CC_IsAnyMagnum below uses Contains, so model values
    ''' that merely include the text also match there.
    ''' </summary>
    Public Shared Function CC_IsMagnum(ByVal oWindow As Window) As Boolean 'Added 4/29/2010
        If Not oWindow Is Nothing Then
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            If sModel = "Magnum" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Substring match, so it is True for every value that CC_IsMagnum accepts and possibly more.
    ''' </summary>
    Public Shared Function CC_IsAnyMagnum(ByVal oWindow As Window) As Boolean 'Added 4/29/2010
        If Not oWindow Is Nothing Then
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            If sModel.Contains("Magnum") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' True when the effective combination color is not in the standard list; a Nothing window or a
    ''' standard color reaches End Function and yields False.
    ''' </summary>
    Public Shared Function CC_SpecialColorCombo(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sExtColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
            Dim sCombColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Combination Color", True, "")
            Dim sMatchAll As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Exterior Colors", True, "")
            Dim sExtFinType As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")

            ' With "Match All Exterior Colors" set to "Yes", the exterior color replaces the
            ' combination color, so an exterior "White" is judged standard even if a different
            ' combination color was answered.
            If sMatchAll = "Yes" Then
                sCombColor = sExtColor
            End If

            ' The listed colors and an empty answer fall into the empty Then branch, which means
            ' standard; any other value returns True.
            If sCombColor = "White" Or sCombColor = "Beige" Or sCombColor = "Black" Or sCombColor = "Chutney" Or sCombColor = "Hartford Green" Or _
               sCombColor = "Rustic" Or sCombColor = "Sand" Or sCombColor = "Ultra Pure White" Or sCombColor = "" Then
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Standard awning mull pricing applies only to awnings that are not casement-awning pictures,
    ''' are not oversized and get multi-wide casement pricing. Any one of two layout shapes then
    ''' qualifies.
    ''' </summary>
    Public Shared Function CC_IsStandardAwningMull(ByVal oWindow As Window) As Boolean 'Added 4/16/2010
        If Not oWindow Is Nothing Then
            Dim iNumWide, iNumHigh As Single
            iNumWide = 0
            iNumHigh = 0

            ' All four classifiers are evaluated up front, even for windows that are not awnings.
            Dim bIsOversized As Boolean = CC_IsOversized(oWindow)
            Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
            Dim bIsCasePic As Boolean = CC_IsCasementAwningPicture(oWindow)
            Dim bIsMultiCasementPricing As Boolean = CC_MultiWideCasementPricing(oWindow)

            ' Counts stay 0 without a parent set or layout question, so the first branch fails (it
            ' needs at least 1 wide) and so does the second (it needs more than 1 high).
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                    iNumWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number High") Is Nothing Then
                    iNumHigh = oWindow.ParentWindowset.LayoutQuestions("Number High").CurrentFloatValue
                End If
            End If

            'the only case for Standard Mull Pricing
            If bIsAwning And Not bIsCasePic Then
                'Stacked Multi Awning
                If iNumWide >= 1 And iNumWide <= 3 And iNumHigh <= 3 Then
                    ' Stacked shape: 1 to 3 wide and at most 3 high; for example, 2 wide by 3
                    ' high, not oversized and with multi-wide pricing, returns True.
                    If Not bIsOversized Then
                        If bIsMultiCasementPricing Then
                            Return True
                        End If
                    End If
                End If
                'Single Wide Multi Awning
                If iNumHigh > 1 And iNumHigh <= 3 Then
                    ' Single-wide shape: 2 or 3 high, with no width test, so 5 wide by 2 high
                    ' qualifies here even though it fails the stacked branch.
                    If Not bIsOversized Then
                        If bIsMultiCasementPricing Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Keeps only the stacked branch of CC_IsStandardAwningMull, so 5 wide by 2 high yields False
    ''' here.
    ''' </summary>
    Public Shared Function CC_IsStandardAwningMullWidth(ByVal oWindow As Window) As Boolean 'Added 4/16/2010
        If Not oWindow Is Nothing Then
            Dim iNumWide, iNumHigh As Single
            iNumWide = 0
            iNumHigh = 0

            Dim bIsOversized As Boolean = CC_IsOversized(oWindow)
            Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
            Dim bIsCasePic As Boolean = CC_IsCasementAwningPicture(oWindow)
            Dim bIsMultiCasementPricing As Boolean = CC_MultiWideCasementPricing(oWindow)

            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                    iNumWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number High") Is Nothing Then
                    iNumHigh = oWindow.ParentWindowset.LayoutQuestions("Number High").CurrentFloatValue
                End If
            End If

            'the only case for Standard Mull Pricing
            If bIsAwning And Not bIsCasePic Then
                'Stacked Multi Awning
                If iNumWide >= 1 And iNumWide <= 3 And iNumHigh <= 3 Then
                    ' Same oversize and multi-wide pricing gate as the combined check.
                    If Not bIsOversized Then
                        If bIsMultiCasementPricing Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Keeps only the single-wide branch of CC_IsStandardAwningMull, so 2 wide by 1 high yields
    ''' False here.
    ''' </summary>
    Public Shared Function CC_IsStandardAwningMullHeight(ByVal oWindow As Window) As Boolean 'Added 4/16/2010
        If Not oWindow Is Nothing Then
            Dim iNumWide, iNumHigh As Single
            iNumWide = 0
            iNumHigh = 0

            Dim bIsOversized As Boolean = CC_IsOversized(oWindow)
            Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
            Dim bIsCasePic As Boolean = CC_IsCasementAwningPicture(oWindow)
            Dim bIsMultiCasementPricing As Boolean = CC_MultiWideCasementPricing(oWindow)

            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                    iNumWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number High") Is Nothing Then
                    iNumHigh = oWindow.ParentWindowset.LayoutQuestions("Number High").CurrentFloatValue
                End If
            End If

            'the only case for Standard Mull Pricing
            If bIsAwning And Not bIsCasePic Then

                'Single Wide Multi Awning
                If iNumHigh > 1 And iNumHigh <= 3 Then
                    ' Same oversize and multi-wide pricing gate as the combined check.
                    If Not bIsOversized Then
                        If bIsMultiCasementPricing Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If
    End Function

    Public Shared Function CC_IsLatitudeWithVerticalMull(ByVal oWindow As Window) As Boolean 'Added 3/31/2010
        If Not oWindow Is Nothing Then
            Dim bIsLatitude As Boolean = CC_IsLatitude(oWindow)

            ' Both the left and right mull collections must be non-Nothing; their counts are not
            ' examined.
            If Not oWindow.LeftMulls Is Nothing And Not oWindow.RightMulls Is Nothing Then
                If bIsLatitude Then
                    Return True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' The three bay picture checks differ only in the bay classifier. Each is True for the unit
    ''' located at "Center" when "Center Picture" is "Yes".
    ''' </summary>
    Public Shared Function CC_IsPictureOfCSBay(ByVal oWindow As Window) As Boolean 'Added 3/31/2010
        If Not oWindow Is Nothing Then
            If CC_IsCasementBay(oWindow) Then
                If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "") = "Yes" Then
                    ' The location is compared through its ToString text, so the name must read
                    ' exactly "Center".
                    If oWindow.WindowLocation.ToString = "Center" Then
                        Return True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same test as CC_IsPictureOfCSBay, with CC_IsDoubleHungBay as the bay classifier.
    ''' </summary>
    Public Shared Function CC_IsPictureOfDHBay(ByVal oWindow As Window) As Boolean 'Added 3/31/2010
        If Not oWindow Is Nothing Then
            If CC_IsDoubleHungBay(oWindow) Then
                If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "") = "Yes" Then
                    If oWindow.WindowLocation.ToString = "Center" Then
                        Return True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same test as CC_IsPictureOfCSBay, with CC_IsSingleHungBay as the bay classifier.
    ''' </summary>
    Public Shared Function CC_IsPictureOfSHBay(ByVal oWindow As Window) As Boolean 'Added 3/31/2010
        If Not oWindow Is Nothing Then
            If CC_IsSingleHungBay(oWindow) Then
                If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "") = "Yes" Then
                    If oWindow.WindowLocation.ToString = "Center" Then
                        Return True
                    End If
                End If
            End If
        End If
    End Function

    Public Shared Function CC_IsWindquestSHPricedAsUI(ByVal oWindow As Window) As Boolean 'Added 3/31/2010
        If Not oWindow Is Nothing Then
            Dim bIsWQuest As Boolean = CC_IsWindquest(oWindow)
            Dim bIsSH As Boolean = CC_IsSingleHung(oWindow)

            If bIsWQuest And bIsSH Then
                ' Either dimension over its limit is enough; 42 by 60 returns True, while exactly
                ' 41.5 by 71.5 does not, because both tests are strict.
                If oWindow.Width > 41.5 Or oWindow.Height > 71.5 Then
                    Return True
                End If
            End If
        End If

    End Function

    Public Shared Function CC_IsFoldingWindowPricedAsDoor(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsFoldingEW As Boolean = CC_IsFoldingWindow(oWindow)
            Dim dHeight As Single
            If bIsFoldingEW Then
                ' The height is taken from the first Auxiliary sub-unit, not from the unit itself;
                ' with no such sub-unit the function yields False.
                Dim subSlidingList As WindowList = oWindow.SubUnits.GetByType(SubUnitTypes.Auxiliary)
                If subSlidingList.Count > 0 Then
                    dHeight = subSlidingList(0).Height
                    ' Strictly greater than 72, so an auxiliary height of exactly 72 does not
                    ' qualify.
                    If bIsFoldingEW And dHeight > 72.0 Then
                        Return True
                    End If
                End If
            End If
        End If
    End Function

    Public Shared Function CC_IsGAireNoCutDownHeight(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            Dim bIsSlider As Boolean = CC_IsSlidingDoor(oWindow)
            Dim bIs4Wide As Boolean = CC_IsFourWide(oWindow)
            Dim bIsCustomWidth As Boolean = CC_IsCustomWidthUnit(oWindow)
            Dim bIsCustomHeight As Boolean = CC_IsCustomHeightUnit(oWindow)


            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

            ' GAire GLI4WDR
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    ' The integration ID only gates the unit tests, which are the same on every
                    ' pass; any matching grouping is enough.
                    For Each oGrouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If oGrouping.IntegrationID = "4WDR" Then
                            ' Requires a standard width but a custom height, the opposite of the
                            ' width condition in CC_IsGAireNoCutDown4Wide.
                            If bIsSlider And sModel = "Garden-Aire" And bIs4Wide And bIsCustomWidth = False And bIsCustomHeight = True Then
                                ' 79.9375 is 79 15/16, which a Single holds exactly, so the
                                ' equality test is exact for heights entered at that value.
                                If oWindow.Height = 79.9375 Then
                                    Return True
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Function


    Public Shared Function CC_IsGAireNoCutDown4Wide(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            Dim bIsSlider As Boolean = CC_IsSlidingDoor(oWindow)
            Dim bIs4Wide As Boolean = CC_IsFourWide(oWindow)
            Dim bIsCustomWidth As Boolean = CC_IsCustomWidthUnit(oWindow)
            Dim bIsCustomHeight As Boolean = CC_IsCustomHeightUnit(oWindow)
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

            ' GAire GLI4GAREMOD
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each oGrouping As ClientGrouping In oWindow.clientInfo.Groupings
                        If oGrouping.IntegrationID = "4GAREMOD" Then
                            ' Unlike CC_IsGAireNoCutDownHeight, both width and height must be
                            ' custom here.
                            If bIsSlider And sModel = "Garden-Aire" And bIs4Wide And bIsCustomWidth And bIsCustomHeight Then
                                ' Each width ends in 11/32 and, like the height, is exactly
                                ' representable, so only these three exact widths pass.
                                If (oWindow.Width = 116.34375 Or oWindow.Width = 140.34375 _
                                Or oWindow.Width = 188.34375) AndAlso oWindow.Height = 79.9375 Then
                                    Return True
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Function

    Public Shared Function CC_IsGAireAdjustedCutDownCharges(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            Dim bIsSlider As Boolean = CC_IsSlidingDoor(oWindow)
            Dim bIsCustomWidth As Boolean = CC_IsCustomWidthUnit(oWindow)
            Dim bIsCustomHeight As Boolean = CC_IsCustomHeightUnit(oWindow)
            Dim bIsComplete As Boolean = CC_IsCompleteUnit(oWindow)


            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

            ' GAire Cutdown GLI80GAHT
            If Not oWindow.clientInfo Is Nothing Then
                If Not oWindow.clientInfo.Groupings Is Nothing Then
                    For Each oGrouping As ClientGrouping In oWindow.clientInfo.Groupings
                        ' Gated like the two functions above, keyed to its own integration ID and
                        ' to CC_IsCompleteUnit instead of the four-wide and custom size tests.
                        If oGrouping.IntegrationID = "80GAHT" Then
                            If bIsSlider And sModel = "Garden-Aire" And bIsComplete Then
                                If oWindow.Height = 95.5 Then
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Function

    Public Shared Function CC_PriceMultiSlideAsOversized(ByVal oWindow As Window) As Boolean 'Added 4/29/2010
        If Not oWindow Is Nothing Then
            ' Walks ParentWindow up to the outermost window, so the multi-slide test is made on
            ' the whole assembly while the nominal size is read from the unit passed in.
            Dim oTopWindow As Window = oWindow
            While Not oTopWindow.ParentWindow Is Nothing
                oTopWindow = CType(oTopWindow.ParentWindow, Window)
            End While

            Dim sNominalSize As String = ""
            sNominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

            If CC_IsMultiSlide(oTopWindow) Then
                If sNominalSize = "Oversized" Then
                    Return True
                End If
            End If
        End If
    End Function

    'Enhancement 4539
    Public Shared Function CC_IsComponentPartNonStandardLength(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            Dim bIsCustomWidth As Boolean = CC_IsCustomWidthUnit(oWindow)
            Dim bIsCustomHeight As Boolean = CC_IsCustomHeightUnit(oWindow)

            ' Either a custom height or a custom width is enough.
            If bIsCustomHeight = True Or bIsCustomWidth = True Then
                Return True
            End If
        End If
    End Function

    'M4016 12/7/2011
    Public Shared Function CC_Is4500IntegralMullCharge(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim intLeft As Single = 0
            Dim intRight As Single = 0
            Dim bolTopMull As Boolean = False
            Dim bolBottomMull As Boolean = False
            Dim bolLeftMull As Boolean = False
            Dim bolRightMull As Boolean = False

            ' The count test guards each singular mull property. A side counts only for an
            ' integral mull whose answer text is one of the two listed widths.
            If oWindow.TopMulls.Count > 0 Then
                If Not oWindow.TopMull Is Nothing Then
                    If oWindow.TopMull.MullType = MullTypes.Integral Then
                        If Not oWindow.TopMull.CurrentAnswer Is Nothing Then
                            If oWindow.TopMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Or oWindow.TopMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                                bolTopMull = True
                            End If
                        End If
                    End If
                End If
            End If

            If oWindow.BottomMulls.Count > 0 Then
                If Not oWindow.BottomMull Is Nothing Then
                    If oWindow.BottomMull.MullType = MullTypes.Integral Then
                        If Not oWindow.BottomMull.CurrentAnswer Is Nothing Then
                            If oWindow.BottomMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Or oWindow.BottomMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                                bolBottomMull = True
                            End If
                        End If
                    End If
                End If
            End If

            If oWindow.LeftMulls.Count > 0 Then
                If Not oWindow.LeftMull Is Nothing Then
                    If oWindow.LeftMull.MullType = MullTypes.Integral Then
                        If Not oWindow.LeftMull.CurrentAnswer Is Nothing Then
                            If oWindow.LeftMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Or oWindow.LeftMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                                bolLeftMull = True
                            End If
                        End If
                    End If
                End If
            End If

            If oWindow.RightMulls.Count > 0 Then
                If Not oWindow.RightMull Is Nothing Then
                    If oWindow.RightMull.MullType = MullTypes.Integral Then
                        If Not oWindow.RightMull.CurrentAnswer Is Nothing Then
                            If oWindow.RightMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Or oWindow.RightMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                                bolRightMull = True
                            End If
                        End If
                    End If
                End If
            End If

            ' Needs a qualifying horizontal mull (top or bottom) and a qualifying vertical mull
            ' (left or right); for example, an integral top at 3 3/8" with an integral left at 4
            ' 5/8" returns True, while top and bottom alone do not.
            If (bolTopMull Or bolBottomMull) And (bolLeftMull Or bolRightMull) Then
                Return True
            End If
        End If
    End Function


End Class
