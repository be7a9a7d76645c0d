' Adjusts windows and windowsets through overrides of the GeneratedScript_Defaulting hooks, during
' file loading, layout and initialization. LoadWindowPKSerialization fills blank helper questions
' in the "Unit" group and reads the sticky height flag before handing off to the base loader.
' GetSubUnitNames builds "Panel n" or "Glass n" tab names from product checks. When it falls
' through to the base list, it stores the windowset in gWindowSet. StackingScriptBeforeLayout
' reads gWindowSet, so it copies DP layout answers into a new windowset only after GetSubUnitNames
' has stored a windowset. BeforeWindowSetInitialize hides redundant layout questions and limits
' panel choices for users without internal options.
Imports WeltaRia
Imports System.Xml
Imports TormeVex
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.Math
Imports System.IO
Imports TormeVex.DataStorage
Imports TormeVex.DataStorage.Common
Imports TormeVex.DataStorage.qppCaulkValueHelper
Imports TormeVex.VersionLedgers
Imports TormeVex.CatNoTranslation
Imports TormeVex.Brands

Partial Public Class WindowsetInitialSetup : Inherits GeneratedScript_Defaulting

    ''' <summary>
    ''' Fills only helper questions that are still blank, so values already saved in the file are
    ''' kept, then returns the base loader's result unchanged.
    ''' </summary>
    Public Overrides Function LoadWindowPKSerialization(ByVal window As WeltaRia.AWindow, ByVal windownode As XmlNode) As String
        'set group questions
        Dim aQG As QuestionGroup = window.QuestionGroups("Unit")
        ' Without a "Unit" group all question defaults are skipped, but the stickyheight element
        ' is still read below.
        If aQG IsNot Nothing Then
            Dim aQuestion As Question = aQG.Questions("Dynamic Defaulting Helper")
            Dim aQuestionTwo As Question = aQG.Questions("Dynamic Defaulting Helper 2")
            Dim aPriceColorQuestion As Question = aQG.Questions("Translate Helper")

            ' SR13867: Question to store the DP selected by the user to generate the catalog number.
            Dim aCatalogQuestion As Question = aQG.Questions("Catalog")
            Dim aHelperCatalogQuestion As Question = aQG.Questions("Catalog Helper")

            '*********************************************************************************************
            'ENTERPRISE PRICING FEB 7 2011 CODE UPDATE
            '*********************************************************************************************
            If aQuestionTwo IsNot Nothing AndAlso aQuestionTwo.CurrentStringValue = "" Then
                ' Helper 2 is derived here, before the first helper is defaulted further down, so
                ' it is computed from the loaded value and not from the generated default.
                Dim bIsLoadingFrom1MoveConversion As Boolean = False
                'MOVE VERSION Conversion triggered from the ADMT (supported file version -1)
                If windownode.OwnerDocument IsNot Nothing Then
                    ' Reads the PKVersion attribute of the root windowgroup element; the value
                    ' "-1" marks a file coming through the move conversion.
                    Dim filteredFileVersion As XmlNode = windownode.OwnerDocument.SelectSingleNode("windowgroup/@PKVersion")
                    If filteredFileVersion IsNot Nothing Then
                        If filteredFileVersion.Value = "-1" Then bIsLoadingFrom1MoveConversion = True
                    End If
                End If

                If bIsLoadingFrom1MoveConversion Then
                    ' For converted files the value comes from an attribute lookup rather than
                    ' from the first helper question.
                    aQuestionTwo.CurrentStringValue = (CommonConstants.PK_LookupAttribute(window, "447", "Current", "-", "-"))
                Else
                    'Original logic
                    If aQuestion IsNot Nothing AndAlso aQuestion.CurrentStringValue <> "" Then
                        ' The first helper is stored as "Name::Number". For example, "Live::3"
                        ' splits into {"Live","3"} and gives helper 2 "3", while "Other::5" gives
                        ' "-1". A value without "::" leaves helper 2 blank, so the fallback below
                        ' sets "0".
                        Dim sQuestionParts() As String = Split(aQuestion.CurrentStringValue, "::")
                        If sQuestionParts.Length > 1 Then
                            If sQuestionParts(0) = "Live" AndAlso IsNumeric(sQuestionParts(1)) Then
                                ' CInt normalizes numeric text, so "Live::3.0" stores "3".
                                aQuestionTwo.CurrentStringValue = CStr(CInt(sQuestionParts(1)))
                            Else
                                aQuestionTwo.CurrentStringValue = "-1"  ' this is for a new window with no current setting.
                            End If
                        End If
                    End If
                End If

                'safety setting
                If aQuestionTwo.CurrentStringValue = "" Then aQuestionTwo.CurrentStringValue = "0" 'Live
            End If

            '*********************************************************************************************
            'END ENTERPRISE PRICING FEB 7 2011 CODE UPDATE
            '*********************************************************************************************

            If aQuestion IsNot Nothing AndAlso aQuestion.CurrentStringValue = "" Then
                ' The product line setting seeds the default, and "Unknown" is used when the
                ' setting is missing.
                Dim sDefault As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.ProductLine)
                If sDefault Is Nothing Then sDefault = "Unknown"


                ' The "::0" suffix gives the same "Name::Number" shape that the split above
                ' expects, for example "Unknown::0".
                sDefault &= "::"
                sDefault &= "0"

                aQuestion.CurrentStringValue = sDefault
            End If

            ' This runs before the catalog block, so a blank Translate Helper is read there as 0.
            If aPriceColorQuestion IsNot Nothing AndAlso aPriceColorQuestion.CurrentStringValue = "" Then
                aPriceColorQuestion.CurrentStringValue = "0" 'live
            End If

            '***************************************************************************
            'SR13867: Initialize the catalog question if the current value is not set.
            '***************************************************************************
            If aHelperCatalogQuestion IsNot Nothing AndAlso aHelperCatalogQuestion.CurrentStringValue = "" Then

                ' Integer.TryParse leaves 0 when the catalog answer's backend name is not numeric.
                Dim iPriceColor As Integer = 0
                If aCatalogQuestion IsNot Nothing AndAlso aCatalogQuestion.CurrentAnswer IsNot Nothing Then
                    Integer.TryParse(aCatalogQuestion.CurrentAnswer.BackendName, iPriceColor)
                End If
                ' Parsed from Translate Helper, which by this point is at least "0".
                Dim iDivision As Integer = 0
                If aPriceColorQuestion IsNot Nothing AndAlso aPriceColorQuestion.CurrentStringValue IsNot Nothing Then
                    Integer.TryParse(aPriceColorQuestion.CurrentStringValue, iDivision)
                End If

                ' The range 44 to 50 inclusive takes priority over the catalog answer. For
                ' example, "47" gives "2020". A value of "12" with catalog backend "305" gives
                ' "305". When both are 0, the helper stays blank and is tried again on the next
                ' load.
                If iDivision >= 44 And iDivision <= 50 Then
                    aHelperCatalogQuestion.CurrentStringValue = "2020"
                ElseIf iPriceColor > 0 Then
                    aHelperCatalogQuestion.CurrentStringValue = CStr(iPriceColor)
                End If

            End If

        End If

        ' The optional stickyheight child is converted with CBool, so it accepts "True"/"False" or
        ' numeric text; other text raises InvalidCastException.
        Dim stickyHeight As XmlNode = windownode.SelectSingleNode("stickyheight")
        If stickyHeight IsNot Nothing Then
            window.StickyHeight = CBool(stickyHeight.InnerText)
        End If

        Return MyBase.LoadWindowPKSerialization(window, windownode)
    End Function

    ''' <summary>
    ''' Adds no behavior of its own and only forwards to the base.
    ''' </summary>
    Public Overrides Sub BeforeLayoutQuestionChange(ByVal windowset As WeltaRia.AWindowset, ByVal question As WeltaRia.Question, ByVal tempquestion As WeltaRia.Question)
        MyBase.BeforeLayoutQuestionChange(windowset, question, tempquestion)
    End Sub

    ''' <summary>
    ''' Copies current values of layout questions whose backend name contains "DP" from an existing
    ''' windowset into newWS, then hides the copies. Nothing happens until GetSubUnitNames has set
    ''' gWindowSet.
    ''' </summary>
    Public Overrides Sub StackingScriptBeforeLayout(ByVal existingCommon As WeltaRia.AVSACommon, ByVal newWS As WeltaRia.AWindowset)
        'windowset layout question behavior change for specific products/part.
        If gWindowSet IsNot Nothing AndAlso newWS.LayoutQuestions.Count > 0 AndAlso gWindowSet.ParentCommon IsNot Nothing Then

            Dim aCommon As WeltaRia.VSACommon
            ' Only the first common is examined. The loop exits immediately if that common has no
            ' windowsets, and it exits after processing that common's first windowset.
            For Each aCommon In gWindowSet.ParentCommon
                If aCommon.WindowSets.Count <= 0 Then
                    Exit For
                Else
                    For Each aQuestion As WeltaRia.Question In aCommon.WindowSets(0).LayoutQuestions


                        ' Contains is case-sensitive, so only an uppercase "DP" matches.
                        If aQuestion.BackendName.Contains("DP") Then

                            Dim returnedQuestion As WeltaRia.Question = Nothing
                            returnedQuestion = newWS.LayoutQuestions(aQuestion.BackendName)
                            If returnedQuestion IsNot Nothing Then

                                ' Choice answers are matched by backend name, so if newWS lacks
                                ' that answer its current answer is left as is. Other question
                                ' types copy no value.
                                Select Case aQuestion.QuestionType
                                    Case WeltaRia.QuestionTypes.YesNo, WeltaRia.QuestionTypes.Style

                                        If Not aQuestion.CurrentAnswer Is Nothing Then

                                            Dim aAns As WeltaRia.Answer = returnedQuestion.Answers(aQuestion.CurrentAnswerBackendName)
                                            If aAns IsNot Nothing Then returnedQuestion.CurrentAnswer = aAns

                                        End If

                                    Case WeltaRia.QuestionTypes.Float
                                        returnedQuestion.CurrentFloatValue = aQuestion.CurrentFloatValue

                                    Case WeltaRia.QuestionTypes.String

                                        returnedQuestion.CurrentStringValue = aQuestion.CurrentStringValue

                                End Select
                                ' The matching question is hidden even when no value was copied,
                                ' for example for unhandled question types.
                                returnedQuestion.Visible = False
                            End If

                        End If

                    Next
                    Exit For
                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Renames exactly matching display names in place before passing the list to the base; a
    ''' Nothing list goes straight to the base.
    ''' </summary>
    Public Overrides Function ModifyBrandList(ByVal lBrands As TormeVex.Brands.BrandList) As TormeVex.Brands.BrandList

        If lBrands IsNot Nothing Then
            For i As Integer = 0 To lBrands.Count - 1
                If lBrands(i).DisplayName = "Default PK" Or lBrands(i).DisplayName = "Main PK" Then
                    lBrands(i).DisplayName = "Window and Door Products"
                End If
            Next
        End If

        Return MyBase.ModifyBrandList(lBrands)
    End Function

    ''' <summary>
    ''' Uses the same authorization check that BeforeWindowSetInitialize applies to UserObject.
    ''' </summary>
    Public Overrides Function IsInternalUser() As Boolean
        Return CSSharedFunctions.IsUserAuthorized_InternalOptions(UserObject)
    End Function

    ''' <summary>
    ''' Checks run in order, and the first match returns: patio door panels, transom glass by sash
    ''' count, exterior door glass, custom or shaped unit glass, then stand-alone parts. Only the
    ''' fall-through to the base list sets gWindowSet and the StileAndRail ShownSeparate flag.
    ''' </summary>
    Public Overrides Function GetSubUnitNames(ByRef windowset As WeltaRia.AWindowset, ByRef window As WeltaRia.AWindow, ByRef SUType As WeltaRia.SubUnitTypes, ByRef ShownSeparate As Boolean) As String()

        'QA
        Dim aWindow As Window = window

        ' Walks up to the top-level window. Most glass checks use this top-level window, while the
        ' transom and exterior door checks use the window passed in.
        While aWindow.ParentWindow IsNot Nothing
            aWindow = aWindow.ParentWindow
        End While

        If SUType = SubUnitTypes.Panel AndAlso window IsNot Nothing AndAlso window.ProductType = ProductTypes.DoorStacking_PatioDoor AndAlso windowset IsNot Nothing Then
            Dim aQuestion As Question = windowset.LayoutQuestions.Item("Number of Panels Wide")
            If aQuestion IsNot Nothing Then
                ShownSeparate = True
                ' The float panel count becomes names; for example, 3.0 gives {"Panel 1","Panel
                ' 2","Panel 3"}. ShownSeparate is ByRef, so the caller sees True.
                Dim iPanels As Integer = CInt(aQuestion.CurrentFloatValue)
                Dim sPanels(iPanels - 1) As String

                For PanelIndex As Integer = 1 To iPanels
                    sPanels(PanelIndex - 1) = "Panel " & PanelIndex
                Next
                Return sPanels
            End If
        End If

        'do swinging door transoms here
        If SUType = SubUnitTypes.Glass And (CSSharedFunctions.CC_IsSwingingDoorTransom(window) Or CSSharedFunctions.CC_IsSlidingDoorTransom(window)) Then
            Dim sNumberOfSashInTransomFrame As String = Nothing
            ' Sash counts other than the three listed fall through to the later checks.
            sNumberOfSashInTransomFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Number of Sash in Transom Frame", True, "")
            ' For example, "2 Sash in 1 Frame" returns {"Glass 1","Glass 2"}.
            If sNumberOfSashInTransomFrame = "2 Sash in 1 Frame" Then
                Dim GLassIndex As Integer = 0
                Dim glasstypes(1) As String
                For GLassIndex = 1 To 2
                    glasstypes(GLassIndex - 1) = "Glass " & GLassIndex
                Next
                Return glasstypes
            ElseIf sNumberOfSashInTransomFrame = "3 Sash in 1 Frame" Then
                Dim GLassIndex As Integer = 0
                Dim glasstypes(2) As String
                For GLassIndex = 1 To 3
                    glasstypes(GLassIndex - 1) = "Glass " & GLassIndex
                Next
                Return glasstypes
            ElseIf sNumberOfSashInTransomFrame = "4 Sash in 1 Frame" Then
                Dim GLassIndex As Integer = 0
                Dim glasstypes(3) As String
                For GLassIndex = 1 To 4
                    glasstypes(GLassIndex - 1) = "Glass " & GLassIndex
                Next
                Return glasstypes
            End If
        End If
        ' Read from the top-level window and shared by the exterior door and custom unit branches.
        Dim sPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(aWindow, "Unit", "Panel Style", True, "")
        'Custom Units with Glass (Acitve DX case #LP-126)
        If SUType = SubUnitTypes.Glass And CSSharedFunctions.CC_IsExteriorDoor(window) Then

            Dim FiberGlassSash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", True, "")

            ' Applies to fiberglass or any material containing "Steel". The "Custom Panel Style w/
            ' Glass" case is excluded here and handled by the custom branch, which uses the item
            ' information count instead.
            If (FiberGlassSash = "Fiberglass" Or FiberGlassSash.Contains("Steel")) _
              And Not sPanelStyle = "Custom Panel Style w/ Glass" Then
                ' One name per entry in the window's glass collection; for example, two glass
                ' entries give "Glass 1" and "Glass 2".
                Dim count As Integer = (CType(window, Window).glass).Count
                Dim glasstypes(count - 1) As String
                For i As Integer = 1 To count
                    glasstypes(i - 1) = "Glass " & i
                Next
                Return glasstypes
            End If
        End If

        ' When the glass count is blank or "0", nothing is returned here. The ElseIf is then
        ' skipped and control continues to the panel insert check and the base list.
        If SUType = SubUnitTypes.Glass And (CSSharedFunctions.CC_IsCustomUnit(aWindow) Or CSSharedFunctions.CC_IsOtherShape(aWindow) Or sPanelStyle = "Custom Panel Style w/ Glass" Or CSSharedFunctions.CC_IsVistaLuxeAL(aWindow)) Then
            Dim sTotalGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(aWindow, "Item Information", "Number of Pieces of Glass Required", True, "")
            If (sTotalGlass <> "") AndAlso sTotalGlass <> "0" Then
                Dim GLassIndex As Integer = 1
                Dim iTotalGlass As Integer = 1
                ' Frac2Num converts the stored text to a number before truncating to Integer.
                iTotalGlass = CInt(CommonConstants.Frac2Num(sTotalGlass))
                'If TotalGlass is greater than 1, run loop to add the glass subunit tabs.
                Dim sSashmaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(aWindow, "Unit", "Sash Material", True, "")
                ' For fiberglass or steel sashes the count is multiplied by panels wide. For
                ' example, 2 pieces and 3 panels give "Glass 1" to "Glass 6". The count stays as
                ' is when the layout question is absent.
                If sSashmaterial = "Fiberglass" Or sSashmaterial.Contains("Steel") Then
                    'aGroupedUnitWindowSet.Count or find the window on which panel style is selected then assign the window set count
                    Dim aTotalPanels As Integer = 1
                    Dim aWindowSet As WeltaRia.AWindowset = aWindow.ParentWindowset
                    If aWindowSet IsNot Nothing AndAlso aWindowSet.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                        aTotalPanels = CInt(DirectCast(aWindowSet.LayoutQuestions.Item("Number of Panels Wide"), Question).CurrentFloatValue)
                    End If
                    iTotalGlass = iTotalGlass * aTotalPanels
                End If
                Dim glasstypes(iTotalGlass - 1) As String
                For GLassIndex = 1 To iTotalGlass
                    glasstypes(GLassIndex - 1) = "Glass " & GLassIndex
                Next
                Return glasstypes
            End If
        ElseIf SUType = SubUnitTypes.Glass And CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(aWindow) Then
            'SR #12136: When adding this part, it is ot tied into an already existing window that contaians a glass subunit.
            'The window parts are currently Vinyl Window for Rework - Glass and Vinyl Window for Rework - Frame
            Dim glasstypes(0) As String
            ' A stand-alone glass part always gets exactly one glass tab.
            glasstypes(0) = "Glass 1"
            Return glasstypes
        End If
        'SR #12136: When adding this part, it is ot tied into an already existing window that contaians a glass subunit.
        'The window parts are currently Vinyl Window for Rework - Glass and Vinyl Window for Rework - Frame, From the window
        If SUType = SubUnitTypes.Glass AndAlso CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(aWindow) = True Then
            'Return New SubUnit Array(No Glass)
            Dim SubUnitNames(-1) As String
            ' Returns an empty array, not Nothing, so the part shows no glass tabs.
            Return SubUnitNames
        End If

        ' Base names are used when no check above matched.
        Dim aArray() As String = MyBase.GetSubUnitNames(windowset, window, SUType, ShownSeparate)

        'Bug #17894. flipping the order of sub-units for Windowsliders\TransomSliders and Dualsliders\SwingingDoorCombo (unit questions - Billing copy and Unit tag).
        If aArray IsNot Nothing AndAlso aArray.Length > 1 Then
            '  'Request #16239 Qty of sub unit - Change Order to Sash than it's Grid pattern.
            Select Case window.ProductType
                ' For these two product types the order is reversed, so {"A","B"} becomes
                ' {"B","A"}. This happens only when there are at least two names.
                Case ProductTypes.TiltDoubleHungWindows, ProductTypes.DoubleSliderWindow
                    Array.Reverse(aArray)
            End Select
        End If
        ' StackingScriptBeforeLayout reads this stored windowset when it copies DP answers.
        gWindowSet = windowset
        ' Matches on the enum member's name, so any product type whose name contains
        ' "StileAndRail" is shown separately.
        If window.ProductType.ToString().Contains("StileAndRail") Then ShownSeparate = True

        Return aArray

    End Function

    ''' <summary>
    ''' The base initialization runs first, and then the layout question visibility is adjusted.
    ''' </summary>
    Public Overrides Sub BeforeWindowSetInitialize(ByVal windowset As WeltaRia.AWindowset)
        'tracker #4480 - Disable the options that are only available for internal user based on their group.
        MyBase.BeforeWindowSetInitialize(windowset)
        Dim bIsInternalUser As Boolean
        'Quality Assurance(QA_DES_QA) user can access Internal Options
        'Requested to disable the SC access to internal options
        Dim bIsSystemAdmin As Boolean = False
        Dim sProfile As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.ProductLine)
        If sProfile IsNot Nothing AndAlso sProfile = "Dev" Then bIsSystemAdmin = True

        bIsInternalUser = CSSharedFunctions.IsUserAuthorized_InternalOptions(UserObject)

        Dim oNumPanelWideComboQuestion As Question = windowset.LayoutQuestions("Number of Panels Wide")
        Dim oNumWideComboQuestion As Question = windowset.LayoutQuestions("Number Wide")
        ' A "Number Wide" question with only one visible answer offers no choice, so it is hidden.
        If oNumWideComboQuestion IsNot Nothing AndAlso oNumWideComboQuestion.VisibleAnswerCount = 1 Then oNumWideComboQuestion.Visible = False
        ' When "Number of Panels Wide" is visible, "Number Wide" is hidden as well.
        If oNumWideComboQuestion IsNot Nothing AndAlso Not oNumPanelWideComboQuestion Is Nothing AndAlso oNumPanelWideComboQuestion.Visible = True Then
            oNumWideComboQuestion.Visible = False
            'reversing the call out of layout questions that are duplicated into windowset from window.
            If windowset.SeriesID = 38 AndAlso (windowset.ProductType = ProductTypes.TiltSlideDoor And windowset.Name.Contains("Tilt-Slide Door")) _
                AndAlso UserObject IsNot Nothing AndAlso Not bIsInternalUser Then
                ' For series 38 tilt-slide doors with a logged-in user lacking internal options,
                ' the 1-panel and 4-panel answers are hidden.
                If oNumPanelWideComboQuestion.Answers("1") IsNot Nothing Then
                    oNumPanelWideComboQuestion.Answers("1").Visible = False
                End If
                If oNumPanelWideComboQuestion.Answers("4") IsNot Nothing Then
                    oNumPanelWideComboQuestion.Answers("4").Visible = False
                End If
                ' Selects 2 panels, replacing any current answer, so a hidden answer cannot stay
                ' selected.
                If oNumPanelWideComboQuestion.Answers("2") IsNot Nothing Then oNumPanelWideComboQuestion.CurrentAnswer = oNumPanelWideComboQuestion.Answers("2")
            End If
        End If

    End Sub

End Class
