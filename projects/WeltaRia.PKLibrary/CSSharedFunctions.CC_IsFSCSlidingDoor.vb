' Sorts a configurator window into product and order categories by testing the name or display
' name of its parent windowset, its series name, or answers in its "Unit" question group. Every
' predicate returns False for a Nothing window, and most also return False when the window has no
' parent windowset. Predicates about unit type or vintage first follow ParentWindow links up to
' the top-level window, so unit-wide answers are read there. Those predicates then call
' CC_IsFieldService to decide whether the "Replacement Item" or the "Unit Type" answer applies.
' Composite predicates join simpler tests with VB's non-short-circuit Or, so every operand is
' evaluated.
Imports System.Math
Imports TormeVex
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "---------------------------------- Methods - Collapsed ----------------------------------"

#Region "Vinyl Unit Methods"

    ''' <summary>
    ''' True only when the parent windowset name contains "Sliding" and the complementary
    ''' product-line substring, and contains neither "Transom" nor "Window". String.Contains is
    ''' ordinal and case-sensitive, so "sliding" in lower case does not match. A name holding both
    ''' "Sliding" and "Transom" gives False here and is left to the transom predicates.
    ''' </summary>
    Public Shared Function CC_IsFSCSlidingDoor(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Sliding") And oWindow.ParentWindowset.Name.Contains("Forgent Complementary") And Not (oWindow.ParentWindowset.Name.Contains("Transom") Or oWindow.ParentWindowset.Name.Contains("Window"))) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Adds a hinging check to the name test, so a sliding-door windowset only counts when its
    ''' unit's hinging answer is the sidelite code.
    ''' </summary>
    Public Shared Function CC_IsTeutonicSlidingDoorSidelite(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing Then
            ' The hinging answer is fetched before the parent windowset is checked. The comparison
            ' below needs an exact, case-sensitive match to "SDLT".
            Dim sHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Uses And, not AndAlso, so every Contains call and the hinging comparison run even
            ' after one of them fails. Only the outer AndAlso guards against a missing parent
            ' windowset.
            If oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Sliding") And oWindow.ParentWindowset.Name.Contains("Teutonic") And Not (oWindow.ParentWindowset.Name.Contains("Transom") Or oWindow.ParentWindowset.Name.Contains("Window")) And sHinging = "SDLT") Then Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' The transom counterpart of the sidelite test. The name must contain "Sliding", the
    ''' product-line substring and "Transom", and no hinging answer is consulted.
    ''' </summary>
    Public Shared Function CC_IsTeutonicSlidingDoorTransom(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Sliding") And oWindow.ParentWindowset.Name.Contains("Teutonic") And oWindow.ParentWindowset.Name.Contains("Transom")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Matches any name containing "Sliding" unless it also contains one of the six excluded
    ''' substrings: "Transom", "Bifold", "Lift and Slide", "Latitude", "Windquest" or "Window". For
    ''' example, a name with "Sliding" and "Lift and Slide" returns False here, and
    ''' CC_IsLiftandSlide picks it up instead.
    ''' </summary>
    Public Shared Function CC_IsGAVPSlidingDoor(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Sliding") And Not oWindow.ParentWindowset.Name.Contains("Transom") And Not oWindow.ParentWindowset.Name.Contains("Bifold") And Not oWindow.ParentWindowset.Name.Contains("Lift and Slide") And Not oWindow.ParentWindowset.Name.Contains("Latitude") And Not oWindow.ParentWindowset.Name.Contains("Windquest") And Not oWindow.ParentWindowset.Name.Contains("Window")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Needs only "Transom" and "SP" in the name. "Sliding" is not required, and "SP" can match
    ''' anywhere, including inside a longer upper-case word.
    ''' </summary>
    Public Shared Function CC_IsSlidingDoorTransom(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Transom") And oWindow.ParentWindowset.Name.Contains("SP")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' A narrower form of CC_IsSlidingDoorTransom: any name accepted here is also accepted there,
    ''' because it must contain the complementary product-line substring as well.
    ''' </summary>
    Public Shared Function CC_IsFSCSlidingDoorTransom(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Transom") And oWindow.ParentWindowset.Name.Contains("Forgent Complementary") And oWindow.ParentWindowset.Name.Contains("SP")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' VB gives And higher precedence than Or, so the test reads as ("Transom" and "XD") or
    ''' ("Transom" and "SP"). A name "Transom XD" is True, and a name containing "XD" and "SP" but
    ''' not "Transom" is False.
    ''' </summary>
    Public Shared Function CC_IsDoorTransom(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Transom") And oWindow.ParentWindowset.Name.Contains("XD") Or oWindow.ParentWindowset.Name.Contains("Transom") And oWindow.ParentWindowset.Name.Contains("SP")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' True if any of the five predicates matches. Since Or does not short-circuit, all five are
    ''' called every time, even after an early match.
    ''' </summary>
    Public Shared Function CC_IsAnyForgent(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso (CC_IsForgent(oWindow) Or CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow)) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' A plain substring test on the parent windowset name. It does not climb to the top-level
    ''' window.
    ''' </summary>
    Public Shared Function CC_IsSashKit(oWindow As ParadigmPlus.Window) As Boolean '4/28/2017 - QA 7997
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Sash Kit") Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Substring test on "Lift and Slide". CC_IsGAVPSlidingDoor excludes the same substring, so no
    ''' name satisfies both.
    ''' </summary>
    Public Shared Function CC_IsLiftandSlide(oWindow As ParadigmPlus.Window) As Boolean '4/28/2017 - QA 9632
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Lift and Slide") Then Return True Else Return False
    End Function

    Public Shared Function CC_IsMultiSlide(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Multi Slide") Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Matches "Folding Door" only. CC_IsFoldingDoorOrWindow below accepts this and "Folding
    ''' Window" together.
    ''' </summary>
    Public Shared Function CC_IsFoldingDoor(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Folding Door") Then Return True Else Return False
    End Function

    Public Shared Function CC_IsFoldingWindow(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Folding Window") Then Return True Else Return False
    End Function

    Public Shared Function CC_IsFoldingDoorOrWindow(oWindow As ParadigmPlus.Window) As Boolean
        ' The union of CC_IsFoldingDoor and CC_IsFoldingWindow, tested in a single expression.
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Folding Door") Or oWindow.ParentWindowset.Name.Contains("Folding Window")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Returns True for complete units and mull kits outside field service. Otherwise it returns
    ''' True only when the produced year and month, combined as a yyyymm number, are at or after
    ''' 201803.
    ''' </summary>
    Public Shared Function CC_IsForgentDHVintageMarch2018(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            ' Climbs to the top-level window, because the unit-type and produced-date answers are
            ' read from there.
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop

            Dim bIsFieldServiceUnit As Boolean = CC_IsFieldService(oLocalWindowset)

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            ' This early return skips the date check. A field-service complete unit still falls
            ' through to the date test.
            If (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit") And bIsFieldServiceUnit = False Then Return True

            ' Indexes the "Unit" group and its "Month Produced" question directly rather than
            ' through the value helper, because the numeric FloatValue of the chosen answer is
            ' needed.
            Dim slVintageQuestion As ParadigmPlus.Question = oLocalWindowset.QuestionGroups("Unit").Questions("Month Produced")
            Dim sUnitVintageValue As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Month Produced", True, "")
            Dim sMonthProducedFloatValue As Single = 0

            ' Finds the answer whose text equals the current back-end value. If none matches, the
            ' month stays 0. If several match, the last one wins.
            For Each oMonthAnswer As Answer In slVintageQuestion.Answers
                If oMonthAnswer.ToString = sUnitVintageValue Then
                    sMonthProducedFloatValue = oMonthAnswer.FloatValue
                End If
            Next

            Dim slYearQuestion As ParadigmPlus.Question = oLocalWindowset.QuestionGroups("Unit").Questions("Year Produced")
            Dim sUnitYearValue As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Year Produced", True, "")
            Dim sYearProducedFloatValue As Single = 0

            ' Same lookup for the year. An unmatched year leaves 0, which yields a tiny combined
            ' number that fails the threshold.
            For Each oYearAnswer As Answer In slYearQuestion.Answers
                If oYearAnswer.ToString = sUnitYearValue Then
                    sYearProducedFloatValue = oYearAnswer.FloatValue
                End If
            Next

            Dim sUnitTypeVintageConcate As Single = 0

            ' & joins the values as text, so a zero is inserted to pad one-digit months. Year 2018
            ' and month 3 give "2018" & "0" & "3" = "201803", which parses to 201803. An unmatched
            ' month of 0 gives "201800".
            If sMonthProducedFloatValue < 10 Then
                sUnitTypeVintageConcate = CSng(sYearProducedFloatValue & 0 & sMonthProducedFloatValue)
            Else
                ' Two-digit months need no padding: year 2018 and month 11 give "201811".
                sUnitTypeVintageConcate = CSng(sYearProducedFloatValue & sMonthProducedFloatValue)
            End If

            ' Six-digit values like these are held exactly in a Single, so the comparison is
            ' precise. For example, 201802 returns False and 201803 returns True.
            If sUnitTypeVintageConcate >= 201803 Then Return True

        End If

        Return False
    End Function

    ''' <summary>
    ''' Two independent routes lead to True: an attribute lookup keyed by the current user, or the
    ''' quote's child type. Both require a parent windowset.
    ''' </summary>
    Public Shared Function CC_IsFieldService(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.UserObject IsNot Nothing Then
                Dim sUsername As String = oWindow.UserObject.UserName
                Dim bIsUserInternal As Boolean = IsUserAuthorized_InternalOptions(oWindow.UserObject)
                ' The lookup key uses the lower-cased user name and the internal-options flag as
                ' text ("True" or "False" from CStr). The result must be exactly "True".
                If CommonConstants.PK_LookupAttribute(oWindow, "283", "IsFieldService", sUsername.ToLower, CStr(bIsUserInternal)) = "True" Then Return True
            End If
            ' Otherwise, the window counts as field service when the quote owning its window group
            ' has the FieldService child type. Each link of that chain is checked for Nothing
            ' first.
            If oWindow.ParentWindowset.ParentWindowGroup IsNot Nothing AndAlso oWindow.ParentWindowset.ParentWindowGroup.Quote IsNot Nothing AndAlso oWindow.ParentWindowset.ParentWindowGroup.Quote.ChildType = Quotation.ChildQuoteTypes.FieldService Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsForgent1_0(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Forgent Replacement") Then Return True Else Return False
    End Function

    Public Shared Function CC_IsForgent2_0(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Forgent New Construction") Then Return True Else Return False
    End Function

    ''' <summary>
    ''' True only for a hung-style unit in the CC_IsUltra family whose top-level "Vintage" answer
    ''' exactly equals the quoted code.
    ''' </summary>
    Public Shared Function CC_IsDHNosingWithScreenChannel(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            ' Uses AndAlso after CC_IsUltra, so the hung-type predicates are skipped when it
            ' fails. Among themselves they use Or, so each of them is evaluated.
            If CC_IsUltra(oLocalWindowset) AndAlso (CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oLocalWindowset) Or CC_IsDoubleSingleHungStudio(oLocalWindowset) Or CC_IsDoubleHungBay(oLocalWindowset) Or CC_IsSingleHungBay(oLocalWindowset) Or CC_IsStudioOfDHSHBay(oLocalWindowset)) Then
                If (GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Vintage", True, "")) = "#1117" Then Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsPocketWindow(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Pocket Window") Then Return True Else Return False
    End Function

    Public Shared Function CC_IsOtherMilenixItem(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Other Milenix Item") Or oWindow.ParentWindowset.Name.Contains("Other Vivante Item")) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Unlike the Loose* predicates below, it reads answers from the given window itself, without
    ''' climbing to the top-level window.
    ''' </summary>
    Public Shared Function CC_IsPartsOnly(ByVal oWindow As ParadigmPlus.Window) As Boolean '1/11/2021 - Resolved QA 15277.
        If Not (oWindow Is Nothing) Then
            Dim sUnitType As String
            Dim bIsFieldServiceUnit As Boolean = CC_IsFieldService(oWindow)
            sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
            Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
            ' For a field-service unit, a non-empty "Replacement Item" answer replaces the unit
            ' type. Otherwise "Unit Type" decides.
            If bIsFieldServiceUnit And Not sReplacementItem = "" Then sUnitType = sReplacementItem
            ' Either spelling counts: "Parts Only" or plain "Parts".
            If sUnitType = "Parts Only" Or sUnitType = "Parts" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Compares DisplayName, not Name, and needs an exact match to "Other".
    ''' </summary>
    Public Shared Function CC_IsOtherShape(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.DisplayName = "Other" Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Also accepts the exact name "By Part Number", so every window accepted by CC_IsOtherPart or
    ''' CC_IsByPartNumber is accepted here too.
    ''' </summary>
    Public Shared Function CC_IsOtherMilenixPart(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Other Milenix Part") Or oWindow.ParentWindowset.Name.Contains("Other Vivante Part") Or oWindow.ParentWindowset.Name = "By Part Number") Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Performs the same exact-name test as CC_IsByPartNumber.
    ''' </summary>
    Public Shared Function CC_IsOtherPart(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name = "By Part Number" Then Return True Else Return False
    End Function

    Public Shared Function CC_IsByPartNumber(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name = "By Part Number" Then Return True Else Return False
    End Function

    ''' <summary>
    ''' An exact, case-sensitive name comparison, not a substring test.
    ''' </summary>
    Public Shared Function CC_IsSpecialOrderItem(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name = "Special Order Item" Then Return True Else Return False
    End Function

    Public Shared Function CC_IsCustomUnit(oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Custom Unit") Then Return True Else Return False
    End Function


    Public Shared Function CC_IsTestWoodPart(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Wood Parts") Then Return True Else Return False
    End Function

    Public Shared Function CC_IsTestExtrusionPart(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Extrusion Parts") Then Return True Else Return False
    End Function

    ''' <summary>
    ''' True when either test-part predicate matches. Both are evaluated because Or does not
    ''' short-circuit.
    ''' </summary>
    Public Shared Function CC_IsTestItem(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso (CC_IsTestWoodPart(oWindow) Or CC_IsTestExtrusionPart(oWindow)) Then Return True Else Return False
    End Function

    Public Shared Function CC_IsGenerationDisplay(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Generation Display") Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Any back-end value other than exactly "None" returns True. Unlike the other calls in this
    ''' file, it passes False as the fourth argument.
    ''' </summary>
    Public Shared Function CC_IsQuickCodeDisplayUnit(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing AndAlso (GetQuestionCurrentBackEndValue(oWindow, "Unit", "Display Units Helper", False, "") <> "None") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns False for every window, so anything driven by this predicate stays hidden.
    ''' </summary>
    Public Shared Function CC_MakeDisplayUnitsHelperVisible(ByVal oWindow As ParadigmPlus.Window) As Boolean 'QA 7659, QA 13355, QA 15392
        Return False
    End Function

    ''' <summary>
    ''' Also returns False unconditionally, whatever window is passed.
    ''' </summary>
    Public Shared Function CC_MakeQuickCodesHelperVisible(ByVal oWindow As ParadigmPlus.Window) As Boolean '11/5/2020 - QA 13035
        Return False
    End Function

    Public Shared Function CC_IsOldFoundation(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing Then '6/23/2020 - QA 7659
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            ' Requires the window's own series to be the one CC_IsLatitude recognises, and its
            ' parent windowset name to contain "Single", "Basement" or "Picture Slider".
            If oWindow.ParentWindowset IsNot Nothing AndAlso (CC_IsLatitude(oWindow) And (oWindow.ParentWindowset.Name.Contains("Single") Or oWindow.ParentWindowset.Name.Contains("Basement") Or oWindow.ParentWindowset.Name.Contains("Picture Slider"))) Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsLatitude(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing Then
            ' Reads SeriesName from the window itself, not from its parent windowset. Only the
            ' exact text "Latitude Series" matches.
            Select Case (oWindow.SeriesName)
                Case "Latitude Series" : Return True
                Case Else : Return False
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies only to field-service units. Any "Replacement Item" answer other than exactly
    ''' "Complete Unit" returns True, while non-field-service units always return False.
    ''' </summary>
    Public Shared Function CC_IsServiceNotACompleteUnit(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                If GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "") <> "Complete Unit" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This method and the Loose* predicates below share one pattern. They climb to the top-level
    ''' window, then compare "Replacement Item" for field-service units or "Unit Type" otherwise
    ''' against one fixed value.
    ''' </summary>
    Public Shared Function CC_IsCompleteUnit(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            ' "Unit Type" is read before the field-service check, but it is compared only in the
            ' non-field-service branch.
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                ' For field service, the unit type is ignored entirely. A field-service window
                ' whose "Unit Type" is "Complete Unit" but whose "Replacement Item" differs
                ' returns False.
                If sReplacementItem = "Complete Unit" Then Return True
            Else
                If sUnitType = "Complete Unit" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching the value "Frame Only".
    ''' </summary>
    Public Shared Function CC_IsLooseFrame(oWindow As ParadigmPlus.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Frame Only" Then Return True
            Else
                If sUnitType = "Frame Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Sash Only" in whichever answer applies.
    ''' </summary>
    Public Shared Function CC_IsLooseSash(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Sash Only" Then Return True
            Else
                If sUnitType = "Sash Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Screen Only".
    ''' </summary>
    Public Shared Function CC_IsLooseScreen(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Screen Only" Then Return True
            Else
                If sUnitType = "Screen Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Glass Only".
    ''' </summary>
    Public Shared Function CC_IsLooseGlass(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Glass Only" Then Return True
            Else
                If sUnitType = "Glass Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Grille Only".
    ''' </summary>
    Public Shared Function CC_IsLooseGrille(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Grille Only" Then Return True
            Else
                If sUnitType = "Grille Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Combination Only".
    ''' </summary>
    Public Shared Function CC_IsLooseCombination(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Combination Only" Then Return True
            Else
                If sUnitType = "Combination Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Astragal Only". The comparison is exact, so "Stationary Astragal
    ''' Only" does not match here.
    ''' </summary>
    Public Shared Function CC_IsLooseAstragal(oWindow As ParadigmPlus.Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Astragal Only" Then Return True
            Else
                If sUnitType = "Astragal Only" Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern, matching "Stationary Astragal Only". It is kept separate from
    ''' CC_IsLooseAstragal because the equality tests never overlap.
    ''' </summary>
    Public Shared Function CC_IsLooseStationaryAstragal(ByVal oWindow As ParadigmPlus.Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim oLocalWindowset As ParadigmPlus.Window = oWindow
            Do While oLocalWindowset.ParentWindow IsNot Nothing
                oLocalWindowset = oLocalWindowset.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Unit Type", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(oLocalWindowset)
            If bIsFieldService Then
                Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(oLocalWindowset, "Unit", "Replacement Item", True, "")
                If sReplacementItem = "Stationary Astragal Only" Then Return True
            Else
                If sUnitType = "Stationary Astragal Only" Then Return True
            End If
        End If
        Return False
    End Function

#End Region

#End Region

End Class
