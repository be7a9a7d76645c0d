' Another version of members of CalcLimitations that its built pieces also hold: those are built, these are not (see README).
Partial Public Class CalcLimitations

    ''' <summary>
    ''' Returns the base class list unchanged. This class adds no limitation metadata of its own, so
    ''' any change to which limitations are offered has to go into the base implementation or before
    ''' this Return.
    ''' </summary>
    Public Overrides Function GetAvailableLimitations(ByVal common As VSACommon) As SharedLibrary.LimitationMetaDataList
        'This function is called to determine which limitations can be displayed for a scenario chain
        'No custom limitations are required
        Return MyBase.GetAvailableLimitations(common)
    End Function

    ''' <summary>
    ''' The body is empty, so the stop types on oLimits stay exactly as the caller passed them, and
    ''' oCommon is not read.
    ''' </summary>
    Public Overrides Sub SetLimitationStopTypes(ByVal oLimits As LimitationList, ByVal oCommon As AVSACommon)
        'This function sets the Stop Type on the limitation controls for the CalculateCustomLimitation function
        'No stop type settings are required
    End Sub

    ''' <summary>
    ''' Passes both arguments straight to the base. Because ReturnLimitation is ByRef, whatever the
    ''' base assigns to it reaches this method's caller, and the Boolean returned is the base's
    ''' result.
    ''' </summary>
    Public Overrides Function CalculateCustomLimitation(ByVal SourceMetaLimitation As SharedLibrary.LimitationMetaData, ByRef ReturnLimitation As Limitations) As Boolean
        'No custom limitations need to be calculated
        Return MyBase.CalculateCustomLimitation(SourceMetaLimitation, ReturnLimitation)
    End Function

    ''' <summary>
    ''' Builds the full set of limitation messages for the current configuration. It clears each
    ''' window's own LimitationErrors, lets the base fill common.LimitationErrors, makes several
    ''' passes over common.Windows that append Limitations objects to that same collection, and
    ''' finally runs the per-question validators and ValidateApproval. Order matters here: the flags
    ''' and Limit guards are locals shared by every pass, so a value set in an earlier pass can
    ''' decide what a later pass adds.
    ''' </summary>
    Public Overrides Sub CalculateLimitations(ByVal common As VSACommon)
        'COMMON CODE TO MAKE THE VARIABLE SIGNIFIES THAT THE CURRENT DEVELOPMENT SERVER IS THE TEST AND/OR DEVELOPMENT SEVER
        Dim blnIsTestServer As Boolean = False
        ' Both server flags are overwritten for every window, so after the loop they hold only the
        ' result for the last window in common.Windows. With no windows both stay False, and every
        ' dev/test-only branch below is skipped.
        Dim blnIsDevServer As Boolean = False

        'Create the following to verify is on Test or Dev Server
        For Each thewindow As Window In common.Windows
            'clear existing errors
            thewindow.LimitationErrors.Clear()

            'Check to see if Tool is on Dev Server
            blnIsDevServer = CSSharedFunctions.CC_IsUserOnDevServer(thewindow)

            'Check to see if Tool is on Test Server
            blnIsTestServer = CSSharedFunctions.CC_IsUserOnTestServer(thewindow)
        Next
        'END COMMON BLOCK TO MAKE THE VARIABLE SIGNIFIES THAT THE CURRENT DEVELOPMENT SERVER IS THE TEST AND/OR DEVELOPMENT SEVER

        MyBase.CalculateLimitations(common)

        'In this code block you can change the LimitationErrors calculated in the base 
        'class by either: 
        '1) Setting the .Message property of the LimitationError or 
        '2) Adding any custom limitations to the VSACommon.LimitationErrors object

        Dim blnQuestionForACompany, blnContactPerson, blnContactPhone, blnJobSiteAddress1, blnJobSiteCity As Boolean
        ' These flags record what a form is missing or asks for. The same names are reused by
        ' several different forms below with different meanings; for example, blnJobSiteAddress1
        ' also means three or fewer hard copies in the drawings branch and an empty email address
        ' in the site-visit branch.
        Dim blnJobSiteState, blnJobSiteZip, blnJobSiteCountry, blnPhoneNumber As Boolean
        Dim blnDistContactNameQ, blnDistContactPhoneQ, blnDistContactEmailQ As Boolean
        Dim blnMgrContactPersonQ As Boolean
        Dim blnMgrContactPhoneQ, blnMgrContactMobileQ, blnMgrEmailQ As Boolean
        Dim blnJobsiteLocCostQ As Boolean
        Dim blnJobsiteLocDeliveryQ As Boolean
        Dim blnJobsiteLocRegionQ As Boolean
        Dim blnApprovedPriceQ As Boolean
        Dim blnLowClearancesQ As Boolean
        Dim blnShowListPricesQ As Boolean
        Dim blnApprovedWoodPriceQ As Boolean
        Dim blnApprovedListPriceQ As Boolean
        Dim blnOversizeQ As Boolean
        Dim blnServicesRequiredQ As Boolean
        ' The LimitN flags are guards: a guarded message is added only while its guard is False,
        ' and adding it sets the guard, so it appears at most once per run. Limit5, Limit6,
        ' Limit10 and Limit16 are shared by different forms, and only the registration pass resets
        ' one of them (Limit5). The first form to use a shared guard therefore blocks later
        ' messages tied to it.
        Dim Limit5, Limit6, Limit9, Limit10, Limit12, Limit13, Limit14, Limit16, Limit17, Limit18, Limit19, Limit20, Limit21, Limit22 As Boolean
        Dim Limit24, Limit27, Limit30, Limit33, Limit42 As Boolean
        'Initialize the Limitation Variables
        blnQuestionForACompany = False : blnContactPerson = False : blnContactPhone = False : blnJobSiteAddress1 = False : blnJobSiteCity = False
        blnJobSiteState = False : blnJobSiteZip = False : blnJobSiteCountry = False : blnPhoneNumber = False
        blnJobsiteLocCostQ = False : blnJobsiteLocDeliveryQ = False : blnJobsiteLocRegionQ = False : blnApprovedListPriceQ = False
        blnDistContactNameQ = False : blnDistContactPhoneQ = False : blnDistContactEmailQ = False
        blnMgrContactPersonQ = False : blnMgrContactPhoneQ = False : blnMgrContactMobileQ = False : blnMgrEmailQ = False
        blnOversizeQ = False : Limit18 = False : blnApprovedPriceQ = False : blnShowListPricesQ = False : blnLowClearancesQ = False : blnApprovedWoodPriceQ = False : Limit22 = False
        Limit5 = False : Limit10 = False : Limit6 = False : Limit16 = False : Limit17 = False : Limit19 = False : Limit20 = False : Limit33 = False
        Limit12 = False : Limit13 = False : Limit14 = False : Limit30 = False
        Limit42 = False : Limit9 = False : Limit24 = False : Limit21 = False : Limit27 = False : blnServicesRequiredQ = False
        blnDistContactNameQ = False : blnDistContactPhoneQ = False : blnDistContactEmailQ = False

        ' referencedQuestion is reused: first for the registration question in the registration
        ' pass, then for the Job Name question of the delivery form in the window loop further
        ' down.
        Dim referencedQuestion As ParadigmPlus.Question

#Region "Question Language: Sales Tools on two or more windows"
        ' bolContinue is declared once and never reset. Once any window passing
        ' CC_IsMarketingSalesTools finds a quantity above 1, the note is added on that pass of the
        ' outer loop and on every later pass, whether or not the later window qualifies. Example:
        ' with three windows, where window 0 qualifies and some window's group quantity is 2, the
        ' note is added three times.
        Dim bolContinue As Boolean = False
        For i As Integer = 0 To common.Windows.Count - 1
            ' Scans every window, not just window i. The quantity is read from the first window
            ' set of each window's parent common, through its parent window group.
            If CSSharedFunctions.CC_IsMarketingSalesTools(common.Windows(i)) Then
                For Each aWin As ParadigmPlus.Window In common.Windows
                    ' The quantity is held as a Single and compared with "> 1", so a quantity of
                    ' exactly 1 or anything below it does not trigger the note.
                    Dim intQuantity As Single = aWin.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity
                    If intQuantity > 1 Then
                        bolContinue = True
                        ' Exit For leaves only the inner For Each; the outer loop over i
                        ' continues.
                        Exit For
                    End If
                Next
            End If
            If bolContinue = True Then
                Dim lim As New Limitations
                lim.LimitationLevel = LimitationLevels.Required
                lim.LimitationType = LimitationTypes.Information
                lim.Message = "Note: Quantities greater than 1 must be entered in the option for Line Number Quantity, not in the Sales Order Line Quantity."
                lim.ReferenceToSource = Nothing
                common.LimitationErrors.Add(lim)
            End If
        Next
#End Region

#Region "10 pc Cap"
        ' State for the quantity note pass. strProposedQ holds the displayed answer of the Item
        ' Quantity question, strItemQ its back-end value, and singleQuantity the Quantity
        ' question. They are declared outside the loops, so after this pass they keep the last
        ' qualifying window's values, and strItemQ and singleQuantity are reassigned by the next
        ' passes.
        Dim strProposedQ As String = ""
        Dim strItemQ As String = ""
        Dim singleQuantity As Single = 0
        Dim bolNewPriceSetEnteredBlock As Boolean = False
        Dim blnPackageQ As Boolean = False
        Dim blnTenRuleQ As Boolean = False

        strProposedQ = ""
        strItemQ = ""
        singleQuantity = 0
        bolNewPriceSetEnteredBlock = False
        blnPackageQ = False
        blnTenRuleQ = False
        'Please identify the action block or procedure being executed when the price set entered event was triggered, only ONE item should be inside the if statement below
        '*******Start Of Price Set Entered Action Block or Procedure*******
        For i As Integer = 0 To common.Windows.Count - 1
            ' Only windows that pass CC_IsMarketingSalesTools are examined; any other window adds
            ' nothing in this pass.
            If CSSharedFunctions.CC_IsMarketingSalesTools(common.Windows(i)) Then
                ' The body reads only common.Windows(i), never aWin, so each round of this inner
                ' loop recomputes the same values for window i. The number of windows changes how
                ' often they are read, not what they end as.
                For Each aWin As ParadigmPlus.Window In common.Windows

                    ' The Quantity and Item Quantity questions are looked up in a question group
                    ' named after the window's own window set.
                    Dim strWindowsetName As String = common.Windows(i).ParentWindowset.Name.ToString
                    singleQuantity = common.Windows(i).QuestionGroups(strWindowsetName).Questions("Quantity").CurrentFloatValue
                    ' strItemQ is the back-end value, and strProposedQ just below is the string
                    ' value of the same question. The note text uses both: strProposedQ for the
                    ' unit wording, and strItemQ for the number placed before "Pieces".
                    strItemQ = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), common.Windows(i).ParentWindowset.Name, "Item Quantity", True, "")
                    strProposedQ = common.Windows(i).QuestionGroups(strWindowsetName).Questions("Item Quantity").CurrentStringValue

                    ' Flags a single-piece quantity outside 1 to 10: 12 or 0.5 sets blnTenRuleQ,
                    ' while 1 and 10 do not.
                    If (singleQuantity > 10 Or singleQuantity < 1) And strProposedQ = "Single Piece" Then
                        blnTenRuleQ = True
                    End If

                    ' An answer containing "Package" with a quantity of 10 or more sets
                    ' blnPackageQ; a quantity of 9 does not.
                    If strProposedQ.Contains("Package") And singleQuantity >= 10 Then
                        blnPackageQ = True
                    End If
                    ' Set once any quantity is above zero and never cleared. After one qualifying
                    ' window sets it, every later qualifying window also gets a note, even one
                    ' whose quantity is 0.
                    If singleQuantity > 0 Then
                        bolNewPriceSetEnteredBlock = True
                    End If

                Next
                ' strQuestion starts as the displayed answer and is made plural below when more
                ' than one unit is ordered.
                If bolNewPriceSetEnteredBlock Then
                    Dim strToolTip As String = ""
                    Dim strQuestion As String = strProposedQ
                    Dim bolHasGreaterThanOneQuantity As Boolean = False
                    ' Only an exact "Single Piece" answer is pluralised; for example, quantity 3
                    ' gives strQuestion "Single Pieces".
                    If (strProposedQ = "Single Piece") And (singleQuantity > 1) Then
                        bolHasGreaterThanOneQuantity = True
                        strQuestion = "Single Pieces"
                    End If
                    ' Any answer containing "Package" with a quantity above 1 becomes "Packages".
                    ' With a quantity of exactly 1, the raw answer text is used.
                    If (strProposedQ.Contains("Package") And singleQuantity > 1) Then
                        bolHasGreaterThanOneQuantity = True
                        strQuestion = "Packages"
                    End If

                    ' Example: "Single Piece" with quantity 3 gives "Manufacturer Note: You will
                    ' receive a Quantity of 3 Single Pieces."
                    If strProposedQ.Contains("Single Piece") Then
                        strToolTip = "Manufacturer Note: You will receive a Quantity of " & singleQuantity & " " & strQuestion & "."
                    ElseIf strProposedQ.Contains("Package") Then

                        If bolHasGreaterThanOneQuantity = False Then
                            strToolTip = "Manufacturer Note: You will receive a Quantity of " & singleQuantity & " " & strQuestion & "."
                        ElseIf bolHasGreaterThanOneQuantity = True Then
                            ' Example: an answer containing "Package", a quantity of 2 and a
                            ' back-end value of 6 give "Manufacturer Note: You will receive a
                            ' Quantity of 2 Packages of 6 Pieces."
                            strToolTip = "Manufacturer Note: You will receive a Quantity of " & singleQuantity & " " & strQuestion & " of " & strItemQ & " Pieces."
                        End If
                    End If
                    ' This is checked after the other cases, so an answer containing "Box"
                    ' replaces any text chosen above. A Box answer keeps its raw text in the
                    ' message unless it also contains "Package" with a quantity above 1.
                    If strProposedQ.Contains("Box") Then
                        strToolTip = "Manufacturer Note: You will receive a Quantity of " & singleQuantity & " " & strQuestion & "."
                    End If

                    ' Adds one Note-level entry per qualifying window. Its message is whatever
                    ' strToolTip holds, which stays empty when the answer contains none of "Single
                    ' Piece", "Package" or "Box".
                    Dim lim As New Limitations
                    lim.LimitationLevel = LimitationLevels.Note
                    lim.LimitationType = LimitationTypes.Information
                    lim.Message = strToolTip
                    lim.ReferenceToSource = Nothing
                    common.LimitationErrors.Add(lim)

                End If
            End If
        Next

        '*******End Of Price Set Entered Action Block or Procedure*******

        'Please identify the action block or procedure being executed when the price set entered event was triggered, only ONE item should be inside the if statement below
        '*******Start Of Price Set Entered Action Block or Procedure*******

        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsMarketingSalesTools(common.Windows(i)) Then
                For Each aWin As ParadigmPlus.Window In common.Windows

                    Dim strWindowsetName As String = common.Windows(i).ParentWindowset.Name.ToString
                    ' This pass reads the back-end value of the Item question, not Item Quantity,
                    ' and tests it against the item names below.
                    strItemQ = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), common.Windows(i).ParentWindowset.Name, "Item", True, "")
                    singleQuantity = common.Windows(i).QuestionGroups(strWindowsetName).Questions("Quantity").CurrentFloatValue

                    ' Contains is a substring test, so any item whose back-end value includes one
                    ' of these names matches, whatever text comes before or after it.
                    If strItemQ.Contains("Mica Color Chip") Or _
                       strItemQ.Contains("Ext Color Chip - Anchor Gray") Or _
                       strItemQ.Contains("Ext Color Chip - Emerald Isle") Or _
                       strItemQ.Contains("Ext Color Chip - Mediterranean") Or _
                       strItemQ.Contains("Ext Color Chip - Onyx") Or _
                       strItemQ.Contains("Ext Color Chip - Papaya") Or _
                       strItemQ.Contains("Ext Color Chip - Coastal Storm") Or _
                       strItemQ.Contains("Ext Color Chip - Castlerock") Or _
                       strItemQ.Contains("Ext Color Chip - Corbeau") Or _
                       strItemQ.Contains("Ext Color Chip - Cider") Or _
                       strItemQ.Contains("Ext Color Chip - Nutmeg") Or _
                       strItemQ.Contains("Ext Color Chip - Khaki") Or _
                       strItemQ.Contains("Ext Color Chip - Shadow") Or _
                       strItemQ.Contains("Ext Color Chip - Shale") Or _
                       strItemQ.Contains("Ext Color Chip - Smokestack") Or _
                       strItemQ.Contains("Ext Color Chip - Maize") Or _
                       strItemQ.Contains("Ext Color Chip - Lunar") Or _
                       strItemQ.Contains("Ext Color Chip - Sapphire") Or _
                       strItemQ.Contains("Ext Color Chip - Roma") Or _
                       strItemQ.Contains("Ext Color Chip - Copper Canyon") Or _
                       strItemQ.Contains("Ext Color Chip - Bronze") Or _
                       strItemQ.Contains("Ext Color Chip - Sahara") Or _
                       strItemQ.Contains("Ext Color Chip - Midnight") Or _
                       strItemQ.Contains("Ext Color Chip - Cloud") Or _
                       strItemQ.Contains("Ext Color Chip - Steel Gray") Then

                        ' Only quantities above 10 trip the cap: 10 passes, while 11 sets Limit18.
                        If singleQuantity > 10 Then
                            Limit18 = True
                        End If
                    End If
                Next
            End If

            ' A new Limitations object is built on each pass but added only when Limit18 is True.
            ' Limit18 is never cleared, so once one matching window exceeds 10, the message is
            ' added on that pass and on every later pass of the outer loop.
            Dim Limit As New Limitations
            If Limit18 = True Then
                ' Limit5 set here does not reach the later checks, because the registration pass
                ' resets Limit5 for each window before testing it.
                Limit5 = True
                Limit.LimitationLevel = LimitationLevels.Required
                Limit.LimitationType = LimitationTypes.Information
                Limit.Message = "Quantity for this item cannot exceed 10 pieces"
                Limit.ReferenceToSource = Nothing
                common.LimitationErrors.Add(Limit)
            End If

        Next

        '*******End Of Price Set Entered Action Block or Procedure*******

        'Please identify the action block or procedure being executed when the price set entered event was triggered, only ONE item should be inside the if statement below
        '*******Start Of Price Set Entered Action Block or Procedure*******

        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsMarketingSalesTools(common.Windows(i)) Then
                For Each aWin As ParadigmPlus.Window In common.Windows

                    ' Follows the same pattern as the chip pass: the back-end Item value of each
                    ' qualifying window is compared with the exact text "Select Option".
                    strItemQ = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), common.Windows(i).ParentWindowset.Name, "Item", True, "")

                    If strItemQ = "Select Option" Then
                        Limit22 = True
                    End If
                Next
            End If

            ' Limit22 is never cleared. After the first window whose item is still "Select
            ' Option", the required message is added on that pass and again on each later pass.
            If Limit22 = True Then
                Dim Limit As New Limitations
                blnServicesRequiredQ = True
                Limit.LimitationLevel = LimitationLevels.Required
                Limit.LimitationType = LimitationTypes.Information
                Limit.Message = "Please select one of the following options."
                Limit.ReferenceToSource = Nothing
                common.LimitationErrors.Add(Limit)
            End If
        Next

        '*******End Of Price Set Entered Action Block or Procedure*******

        'Please identify the action block or procedure being executed when the price set entered event was triggered, only ONE item should be inside the if statement below
        '*******Start Of Price Set Entered Action Block or Procedure*******
        Dim strValue As String = ""
        Dim strItem As String = ""
        referencedQuestion = Nothing
        ' Checks registration one window at a time. Unlike the other passes, it clears its flag
        ' and guard at the start of each window, so every qualifying window adds its own message.
        For i As Integer = 0 To common.Windows.Count - 1
            blnQuestionForACompany = False
            Limit5 = False
            referencedQuestion = Nothing
            ' The group lookup is tested for Nothing before use, so a window without a
            ' Registration group leaves referencedQuestion as Nothing.
            If common.Windows(i).QuestionGroups("Registration") IsNot Nothing Then
                referencedQuestion = common.Windows(i).QuestionGroups("Registration").Questions("Registered Company or Name")
            End If
            ' strItem here is the window set name, not the item; the item's back-end value goes
            ' into strValue.
            strItem = common.Windows(i).ParentWindowset.Name
            strValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), common.Windows(i).ParentWindowset.Name, "Item", True, "")
            'If the registered company or name question is found on the price catalog and has no entry, flag it
            If referencedQuestion IsNot Nothing And strItem = "Price Catalogs" And strValue = "2011 Wood Products Price Catalog" Then
                If referencedQuestion.CurrentStringValue = "" Then
                    blnQuestionForACompany = True
                End If
            End If
            ' Limit5 was reset for this window, so the guard never blocks here; for example, two
            ' catalog windows with empty names give two messages. After the loop,
            ' blnQuestionForACompany and Limit5 keep the last window's values, and the form loop
            ' below reads both.
            If blnQuestionForACompany And Limit5 = False Then
                Limit5 = True
                Dim Limit As New Limitations
                Limit.LimitationLevel = LimitationLevels.Required
                Limit.LimitationType = LimitationTypes.Information
                Limit.Message = "Must enter a registered company or name"
                Limit.ReferenceToSource = Nothing
                common.LimitationErrors.Add(Limit)
            End If
        Next
        '*******End Of Price Set Entered Action Block or Procedure*******

#End Region '10 pc Cap

        ' References for the form loop. Their meaning changes by branch: referencedQuestion12 is
        ' the distributor contact name in the delivery branch, the drawing type in the drawings
        ' branch, and the email address in the site-visit branch.
        Dim referencedQuestion1 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion2 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion3 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion4 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion5 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion6 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion7 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion8 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion9 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion10 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion11 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion12 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion13 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion14 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion15 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion16 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion17 As ParadigmPlus.Question = Nothing
        Dim referencedQuestion18 As ParadigmPlus.Question = Nothing
        Dim ReferencedGroup As ParadigmPlus.QuestionGroup = Nothing
        Dim ReferencedGroup2 As ParadigmPlus.QuestionGroup = Nothing
        Dim ReferencedGroup3 As ParadigmPlus.QuestionGroup = Nothing
        Dim ReferencedGroup4 As ParadigmPlus.QuestionGroup = Nothing
        Dim ReferencedGroup5 As ParadigmPlus.QuestionGroup = Nothing
        Dim ReferencedQuestion20 As ParadigmPlus.Question = Nothing
        Dim ReferencedQuestion21 As ParadigmPlus.Question = Nothing
        Dim strGroupName As String = Nothing


        ' Common and common name the same parameter, because Visual Basic identifiers are
        ' case-insensitive. Each window is checked against five forms in turn. A form's branch
        ' runs only when the window has that form's group, and its main checks run only when the
        ' window set's name equals the form name.
        For i As Integer = 0 To Common.Windows.Count - 1
            'Reset the question references for each window
            referencedQuestion = Nothing
            referencedQuestion2 = Nothing
            referencedQuestion3 = Nothing
            referencedQuestion4 = Nothing
            referencedQuestion5 = Nothing
            referencedQuestion6 = Nothing
            referencedQuestion7 = Nothing
            referencedQuestion8 = Nothing
            referencedQuestion9 = Nothing
            referencedQuestion12 = Nothing
            referencedQuestion13 = Nothing
            referencedQuestion14 = Nothing
            referencedQuestion15 = Nothing
            referencedQuestion16 = Nothing
            referencedQuestion17 = Nothing
            referencedQuestion18 = Nothing

            ' Any of these lookups can give Nothing when the window lacks that group; the IsNot
            ' Nothing tests below depend on that.
            ReferencedGroup = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form")
            ReferencedGroup4 = Common.Windows(i).QuestionGroups("Special Delivery Request Form")
            ReferencedGroup2 = Common.Windows(i).QuestionGroups("Estimate Form")
            ReferencedGroup3 = Common.Windows(i).QuestionGroups("Request For Drawings")
            ReferencedGroup5 = Common.Windows(i).QuestionGroups("Site Visit Request Form")

            strGroupName = Common.Windows(i).ParentWindowset.Name

            If ReferencedGroup IsNot Nothing Then
                ' The group is looked up by name again rather than through ReferencedGroup. The
                ' Distributor Contact Person and Job Site Contact Person groups below are read
                ' with no Nothing check, so this branch assumes that a window with the delivery
                ' form group has both of those groups too.
                referencedQuestion = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Name")
                referencedQuestion2 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Contact Person")
                referencedQuestion3 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Contact Person Phone")
                referencedQuestion4 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Site Address Line 1")
                referencedQuestion5 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Site Address Line 2")
                referencedQuestion6 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Site City")
                referencedQuestion7 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Site State / Province / Region")
                referencedQuestion8 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Site ZIP / Postal Code")
                referencedQuestion9 = Common.Windows(i).QuestionGroups("Job Site Delivery Requirements / Form").Questions("Job Site Country")
                'Distributor Contact Person
                referencedQuestion12 = Common.Windows(i).QuestionGroups("Distributor Contact Person").Questions("Distributor Contact Name")
                referencedQuestion13 = Common.Windows(i).QuestionGroups("Distributor Contact Person").Questions("Distributor Contact Phone")
                referencedQuestion14 = Common.Windows(i).QuestionGroups("Distributor Contact Person").Questions("Distributor Contact Email")

                'Job Site Contact Person
                referencedQuestion15 = Common.Windows(i).QuestionGroups("Job Site Contact Person").Questions("Contact Person Name")
                referencedQuestion16 = Common.Windows(i).QuestionGroups("Job Site Contact Person").Questions("Contact Person Phone")
                referencedQuestion17 = Common.Windows(i).QuestionGroups("Job Site Contact Person").Questions("Contact Person Mobile")
                referencedQuestion18 = Common.Windows(i).QuestionGroups("Job Site Contact Person").Questions("Contact Person Email")

                'Job Site Delivery Requirements / Form
                If ReferencedGroup IsNot Nothing Then
                    'Job Site Delivery Requirements / Form
                    If strGroupName = "Job Site Delivery Requirements / Form" Then

                        If referencedQuestion.CurrentStringValue = "" Then
                            blnQuestionForACompany = True
                        End If
                        If referencedQuestion2.CurrentStringValue = "" And referencedQuestion2.Visible Then
                            blnContactPerson = True
                        End If
                        If referencedQuestion3.CurrentStringValue = "" And referencedQuestion3.Visible Then
                            blnContactPhone = True
                        End If

                        If referencedQuestion4.CurrentStringValue = "" Then
                            blnJobSiteAddress1 = True
                        End If
                        If referencedQuestion6.CurrentStringValue = "" Then
                            blnJobSiteCity = True
                        End If
                        If referencedQuestion7.CurrentStringValue = "" Then
                            blnJobSiteState = True
                        End If
                        If referencedQuestion8.CurrentStringValue = "" Then
                            blnJobSiteZip = True
                        End If

                        If referencedQuestion9.CurrentStringValue = "" Then
                            blnJobSiteCountry = True
                        End If
                        ' Any non-empty contact phone, visible or not, turns on the 48-hour
                        ' contact note.
                        If referencedQuestion3.CurrentStringValue <> "" Then
                            blnPhoneNumber = True
                        End If

                        ' These four are set for every delivery-form window. As a result, the
                        ' three job site notes and one of the two pricing notes are added as soon
                        ' as the first such window is seen.
                        blnJobsiteLocCostQ = True
                        blnJobsiteLocDeliveryQ = True
                        blnJobsiteLocRegionQ = True
                        blnApprovedListPriceQ = True

                        'On the test or development server, check the approval and contact questions
                        If blnIsDevServer Or blnIsTestServer Then

                            Dim strRequestFormApproval As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(i), "Job Site Delivery Requirements / Form", "Have You Read / Approved the Request Form", True, "")
                            Dim strRequestFormByApproval As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(i), "Job Site Delivery Requirements / Form", "Job Site Delivery Request Form Agreed To By", True, "")
                            Dim strClearance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(i), "Job Site Information", "Are There Any Low Clearances Less Than 13_6", True, "")
                            If referencedQuestion12.CurrentStringValue = "" Then
                                blnDistContactNameQ = True
                            End If

                            ' The phone and mobile questions are tested through CurrentFloatValue
                            ' against -1, while the name and email questions are tested as empty
                            ' strings.
                            If referencedQuestion13.CurrentFloatValue = -1 Then
                                blnDistContactPhoneQ = True
                            End If

                            If referencedQuestion14.CurrentStringValue = "" Then
                                blnDistContactEmailQ = True
                            End If

                            If referencedQuestion15.CurrentStringValue = "" Then
                                blnMgrContactPersonQ = True
                            End If

                            If referencedQuestion16.CurrentFloatValue = -1 Then
                                blnMgrContactPhoneQ = True
                            End If

                            If referencedQuestion17.CurrentFloatValue = -1 Then
                                blnMgrContactMobileQ = True
                            End If

                            If referencedQuestion18.CurrentStringValue = "" Then
                                blnMgrEmailQ = True
                            End If

                            ' Any answer other than exactly "Yes", including an empty one, sets
                            ' the approval flag; for example, "No" sets it and "Yes" does not.
                            If strRequestFormApproval <> "Yes" Or strRequestFormApproval = "" Then
                                blnApprovedPriceQ = True
                            End If

                            ' Whether this window counts as undecided is left to
                            ' CSSharedFunctions.CC_IsUndecidedSelected.
                            If CSSharedFunctions.CC_IsUndecidedSelected(Common.Windows(i)) Then
                                blnShowListPricesQ = True
                            End If

                            ' Only an exact "Yes" to the low-clearance question leads to the
                            ' clearance note.
                            If strClearance = "Yes" Then
                                blnLowClearancesQ = True
                            End If

                            ' This is always set on dev/test servers, so the net-price note below
                            ' is shown there for any delivery-form window.
                            blnApprovedWoodPriceQ = True
                        End If
                    End If
                    ' From here to the end of the branch, each message is guarded by its Limit
                    ' flag, so it is added at most once per run. These checks run for every window
                    ' with the group and read shared flags, so a flag set while an earlier window
                    ' was checked can add its message while a later window is processed.
                    If blnContactPerson And Limit10 = False Then
                        Limit10 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Must enter a contact person."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnContactPhone And Limit6 = False Then
                        Limit6 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Must enter a contact person phone."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnApprovedPriceQ And Limit9 = False Then
                        Limit9 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Must read and approve Job Site Delivery Requirement/Pricing/Policy.  This information is drawn from our Basic Policy Guidelines Book."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    ' The clearance note and the ones after it are Note level. In this block only
                    ' the contact person, contact phone and approval messages are Required.
                    If blnLowClearancesQ And Limit21 = False Then
                        Limit21 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Low Clearances will need to be reviewed and approved by Milenix."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnShowListPricesQ And Limit24 = False Then
                        Limit24 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Undecided Job Site Information: Please select the appropriate answers concerning the job site."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If

                    If blnPhoneNumber And Limit33 = False Then
                        Limit33 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Note:  Production Control will contact the distributor 48 hours prior to delivery.  The contact person should be available to our driver while enroute if questions arise."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If

                    If blnJobsiteLocCostQ And Limit12 = False Then
                        Limit12 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  The requirements stated for a job site delivery are understood and it has been verified that this request meets those requirements."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobsiteLocDeliveryQ And Limit13 = False Then
                        Limit13 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Cost of job site delivery is not reflected in the list price."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobsiteLocRegionQ And Limit14 = False Then
                        Limit14 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Job site ""outside of normal region charges"" may apply."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If

                    ' Exactly one of the two pricing notes is chosen per window: the net-price
                    ' note (Limit27) on dev/test, and the review note (Limit30) elsewhere. A run
                    ' on any other server never shows the net-price note.
                    If blnIsDevServer Or blnIsTestServer Then
                        If blnApprovedWoodPriceQ And Limit27 = False Then
                            Limit27 = True
                            Dim lim As New Limitations
                            lim.LimitationLevel = LimitationLevels.Note
                            lim.LimitationType = LimitationTypes.Information
                            lim.Message = "Manufacturer Note:  All prices shown are a Net Price and will not have a discount."
                            lim.ReferenceToSource = Nothing
                            common.LimitationErrors.Add(lim)
                        End If
                    Else
                        If blnApprovedListPriceQ And Limit30 = False Then
                            Limit30 = True
                            Dim lim As New Limitations
                            lim.LimitationLevel = LimitationLevels.Note
                            lim.LimitationType = LimitationTypes.Information
                            lim.Message = "Manufacturer Note:  Review Job Site Delivery Requirement/Pricing/Policy.  This information is drawn from our Basic Policy Guidelines Book."
                            lim.ReferenceToSource = Nothing
                            common.LimitationErrors.Add(lim)
                        End If
                    End If
                End If
            End If

            'Special Delivery Request Form
            If ReferencedGroup4 IsNot Nothing Then
                ' Both flags are cleared for each window with this group. This also drops any
                ' contact-phone flag left by the delivery branch before the drawings and
                ' site-visit branches read it.
                blnContactPhone = False
                blnOversizeQ = False

                If strGroupName = "Special Delivery Request Form" Then
                    ' The back-end value of the delivery method drives both checks below.
                    Dim strRequestedDeliveryMethod As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(i), "Special Delivery Request Form", "Requested Delivery Method", True, "")
                    ' AndAlso makes sure both questions exist before their values are read; if
                    ' either one is missing, the phone check is skipped.
                    If ReferencedGroup4.Questions("Ship To Phone") IsNot Nothing AndAlso ReferencedGroup4.Questions("Ship To Mobile") IsNot Nothing Then
                        ' A phone is required only when both phone fields are empty and the method
                        ' is anything other than the standard mail option. For example, "Common
                        ' Carrier" with both fields empty adds the message, while standard mail
                        ' with both empty does not.
                        If ReferencedGroup4.Questions("Ship To Phone").CurrentStringValue = "" And ReferencedGroup4.Questions("Ship To Mobile").CurrentStringValue = "" And strRequestedDeliveryMethod <> "Standard Mail (USPS)" Then
                            blnContactPhone = True
                        End If
                    End If


                    ' The oversize note is added for any chosen method except the two named here.
                    ' An empty method adds nothing, and the standard mail option does add it.
                    If Not strRequestedDeliveryMethod = "" And Not strRequestedDeliveryMethod = "Common Carrier" And Not strRequestedDeliveryMethod = "Customer Pick Up" Then
                        blnOversizeQ = True
                    End If
                    ' Unlike the guarded messages, these two are added for every matching window.
                    ' Setting Limit6 here means that a later drawings or site-visit message
                    ' guarded by Limit6 is then skipped.
                    If blnContactPhone Then
                        Limit6 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Must enter a Ship To Phone or Mobile number."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If

                    If blnOversizeQ Then
                        Limit42 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note: An additional shipping charge will be applied to any oversized package.  Oversize is defined as over 96"" in length or 130"" in length and girth.  Does not apply to shipments on KKway or Common Carrier."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                End If
            End If

            'Estimate Form
            If ReferencedGroup2 IsNot Nothing Then
                ' A window that is the estimate form sets both flags, so both estimate notes
                ' appear. A window that only has the group can still add them when earlier
                ' branches or windows left either flag True.
                If strGroupName = "Estimate Form" Then
                    blnQuestionForACompany = True
                    blnContactPerson = True
                End If
                ' Limit5 may already be True from the last window of the registration pass or from
                ' an earlier drawings window, in which case this note is skipped.
                If blnQuestionForACompany And Limit5 = False Then
                    Limit5 = True
                    Dim lim As New Limitations
                    lim.LimitationLevel = LimitationLevels.Note
                    lim.LimitationType = LimitationTypes.Information
                    lim.Message = "Manufacturer Note:  Estimate valid only for sizes and quantities listed.  This is an estimate only, not an order.  Estimate Void after 30 days."
                    lim.ReferenceToSource = Nothing
                    common.LimitationErrors.Add(lim)
                End If
                If blnContactPerson And Limit10 = False Then
                    Limit10 = True
                    Dim lim As New Limitations
                    lim.LimitationLevel = LimitationLevels.Note
                    lim.LimitationType = LimitationTypes.Information
                    lim.Message = "Manufacturer Note:  All items by our company which are outside our normal specifications are not to be considered as meeting any specific window test, therefore, we cannot assume responsibility for their operation or function.  All stile and rail dimensions for doors are nominal."
                    lim.ReferenceToSource = Nothing
                    common.LimitationErrors.Add(lim)

                End If
            End If


            'Price Quote Request / Drawings
            If ReferencedGroup3 IsNot Nothing Then

                'Price Quote Request / Drawings
                If (strGroupName = "Request For Drawings") Then

                    'Reset Variables
                    referencedQuestion10 = Nothing
                    ' The references are cleared before each lookup, so a question missing here
                    ' shows as Nothing rather than as a value from an earlier window. Only
                    ' referencedQuestion1 is tested for Nothing below; the others are dereferenced
                    ' directly.
                    referencedQuestion11 = Nothing
                    ReferencedQuestion20 = Nothing
                    ReferencedQuestion21 = Nothing
                    referencedQuestion12 = Nothing
                    referencedQuestion13 = Nothing
                    referencedQuestion14 = Nothing
                    referencedQuestion15 = Nothing
                    referencedQuestion16 = Nothing
                    referencedQuestion17 = Nothing
                    referencedQuestion1 = Nothing

                    referencedQuestion10 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Working with a Milenix Project Coordinator")
                    referencedQuestion11 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Name of Project Coordinator")
                    ReferencedQuestion20 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Special Certification Requirements")
                    ReferencedQuestion21 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Description of Certification Requirements")
                    referencedQuestion12 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Type of Drawings Required")
                    referencedQuestion13 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Description of Customer Specified Drawings")
                    referencedQuestion14 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Drawing Numbers to be Revised")
                    referencedQuestion15 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Info Supplied: Architect/Contractor Dwgs w/Specs")
                    referencedQuestion16 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Info Supplied: Marked-up (red lined) Drawings")
                    referencedQuestion17 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Drawing Format Required: Hard copies (UPS-Fed EX)")
                    referencedQuestion1 = Common.Windows(i).QuestionGroups("Request For Drawings").Questions("Number of Hard Copies Required")

                    ' A drawing-revision request with no drawing numbers sets
                    ' blnQuestionForACompany, which leads to the required message below if Limit5
                    ' is still False.
                    If referencedQuestion12.CurrentStringValue = "Drawing Revisions" Then
                        If referencedQuestion14.CurrentStringValue = "" Then
                            blnQuestionForACompany = True
                        End If
                    End If
                    If referencedQuestion15.CurrentStringValue = "Yes" Then
                        blnContactPerson = True
                    End If
                    If referencedQuestion16.CurrentStringValue = "Yes" Then
                        blnContactPhone = True
                    End If
                    If referencedQuestion17.CurrentStringValue = "Yes" Then
                        If referencedQuestion1 IsNot Nothing Then
                            'Number of Hard Copies
                            Dim referencedHardCopy As Double
                            ' The Double from CurrentFloatValue is turned into a string by
                            ' implicit conversion, then back into a number through
                            ' CSSharedFunctions.Frac2Num. For example, 2 gives the up-to-3 note
                            ' (Limit16), and 5 gives the billed-plotting note (Limit17).
                            Dim strHardCopyQ As String = referencedQuestion1.CurrentFloatValue
                            referencedHardCopy = CSSharedFunctions.Frac2Num(CStr(strHardCopyQ))
                            If referencedHardCopy <= 3 Then
                                blnJobSiteAddress1 = True
                            ElseIf referencedHardCopy > 3 Then
                                blnJobSiteCity = True
                            End If
                        End If
                        ' Any "Yes" for hard copies leads to the shipping charge note, even when
                        ' the count question is missing.
                        blnJobSiteState = True
                    End If
                    ' This is always set for a drawings window, so the accuracy note is added
                    ' once, for the first such window.
                    blnJobSiteZip = True

                    ' Each message here reads flags that other branches also set. For example, an
                    ' empty job site address in an earlier delivery window leaves
                    ' blnJobSiteAddress1 True, which adds the up-to-3 hard copies note here.
                    If blnQuestionForACompany And Limit5 = False Then
                        Limit5 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Must enter drawing numbers to be revised."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnContactPerson And Limit10 = False Then
                        Limit10 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Please attach architect/contractor drawings with specifications to quote."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnContactPhone And Limit6 = False Then
                        Limit6 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Please attach marked up (red lined) drawings to quote."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobSiteAddress1 And Limit16 = False Then
                        Limit16 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Up to 3 hard copies are included in the price of the shop drawings."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobSiteCity And Limit17 = False Then
                        Limit17 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Up to 3 hard copies are included in the price of the shop drawings.  More than 3 hard copies will be billed for plotting time at the shop drawing per hour charge."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobSiteState And Limit19 = False Then
                        Limit19 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  All hard copy shipping charges are to be paid by the customer."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobSiteZip And Limit20 = False Then
                        Limit20 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Note
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "Manufacturer Note:  Please note that the more accurate/exact information that is provided will facilitate faster drawing turn-around time."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                End If
            End If

            'Site Visit Request Form
            If ReferencedGroup5 IsNot Nothing Then

                'Site Visit Request Form
                If (strGroupName = "Site Visit Request Form") Then
                    'Reset Variables
                    ReferencedQuestion20 = Nothing
                    referencedQuestion10 = Nothing
                    referencedQuestion11 = Nothing
                    referencedQuestion16 = Nothing
                    referencedQuestion17 = Nothing
                    referencedQuestion14 = Nothing
                    referencedQuestion12 = Nothing
                    referencedQuestion15 = Nothing

                    ' All of these questions come from the Site Location group, which is read with
                    ' no Nothing check, so a window with the site visit group is assumed to have
                    ' it.
                    ReferencedQuestion20 = Common.Windows(i).QuestionGroups("Site Location").Questions("Name")
                    referencedQuestion10 = Common.Windows(i).QuestionGroups("Site Location").Questions("Address")
                    referencedQuestion11 = Common.Windows(i).QuestionGroups("Site Location").Questions("City")
                    referencedQuestion16 = Common.Windows(i).QuestionGroups("Site Location").Questions("State")
                    referencedQuestion17 = Common.Windows(i).QuestionGroups("Site Location").Questions("Zip")
                    referencedQuestion14 = Common.Windows(i).QuestionGroups("Site Location").Questions("Phone")
                    referencedQuestion12 = Common.Windows(i).QuestionGroups("Site Location").Questions("Email Address")
                    referencedQuestion15 = Common.Windows(i).QuestionGroups("Site Location").Questions("Preferred Method of Contact")
                    ' The name, address, city, state and ZIP flags add no message in this branch.
                    ' They reach later windows' estimate and drawings checks through the shared
                    ' flags.
                    If ReferencedQuestion20.CurrentStringValue = "" Then
                        blnQuestionForACompany = True
                    End If
                    If referencedQuestion10.CurrentStringValue = "" Then
                        blnContactPerson = True
                    End If
                    If referencedQuestion11.CurrentStringValue = "" Then
                        blnJobSiteCity = True
                    End If
                    If referencedQuestion16.CurrentStringValue = "" Then
                        blnJobSiteState = True
                    End If
                    If referencedQuestion17.CurrentStringValue = "" Then
                        blnJobSiteZip = True
                    End If
                    ' A phone is required only when Phone is the preferred method; for example,
                    ' "Email" with an empty phone adds nothing for the phone.
                    If referencedQuestion15.CurrentStringValue = "Phone" And referencedQuestion14.CurrentStringValue = "" Then
                        blnContactPhone = True
                    End If
                    If referencedQuestion15.CurrentStringValue = "Email" And referencedQuestion12.CurrentStringValue = "" Then
                        blnJobSiteAddress1 = True
                    End If
                    ' Both messages are skipped when Limit6 or Limit16 was already set by an
                    ' earlier form, including by the drawings notes, because these guards are
                    ' shared.
                    If blnContactPhone And Limit6 = False Then
                        Limit6 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "If the preferred method of contact is Phone a Phone Number must be entered."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                    If blnJobSiteAddress1 And Limit16 = False Then
                        Limit16 = True
                        Dim lim As New Limitations
                        lim.LimitationLevel = LimitationLevels.Required
                        lim.LimitationType = LimitationTypes.Information
                        lim.Message = "If the preferred method of contact is email an email address must be entered."
                        lim.ReferenceToSource = Nothing
                        common.LimitationErrors.Add(lim)
                    End If
                End If
            End If
        Next

#Region "Validate Custom Note Windows"
        ' Each validator makes its own pass over all windows for one group and question. The
        ' description check and the price check come in pairs for the same charge.
        Call ValidateCustomNoteWindow(Common, "Internal Use", "Other Job Site Delivery Charge Description")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Other Job Site Delivery Charge")
        Call ValidateCustomNoteWindow(Common, "Internal Use", "Other Residential Delivery Charge Description")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Other Residential Delivery Charge")
        ' These three validators take the group name and question name in the same way as the
        ' others.
        Call ValidateMilesOutsideNormalRegion(Common, "Internal Use", "Miles Outside of Normal Region")
        Call ValidateRMALineNumber(Common, "RMA", "Original Order Line Number")
        Call ValidateNumberHardCopiesNeeded(Common, "Request For Drawings", "# of Hard Copies Required")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "List Price")
        Call ValidateCustomAddonPriceWindow(Common, "Order Change Charge", "Order Change Charge")
        Call ValidateCustomAddonPriceWindow(Common, "Cancellation Charge", "Cancellation Charge")
        Call ValidateCustomAddonPriceWindow(Common, "Drawing Charge", "Drawing Charge")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Glass Cost")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Drawings Cost")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Wood Parts Cost")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Metal Cost")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Prefinish Cost")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Purchased Parts Cost")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Milenix Other Cost")
        Call ValidateCustomAddonPriceWindow(Common, "RMA", "RMA Pending Credit")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Charged Amount")
        Call ValidateCustomAddonPriceWindow(Common, "Internal Use", "Additional Charges")
#End Region

        ' ValidateApproval runs last, after every other message in this method has been added.
        Call ValidateApproval(Common)
    End Sub

    ''' <summary>
    ''' Adds at most one Required message per call, for the first window where the named question is
    ''' visible and empty. Both failure flags are set once and never cleared, so later empty windows
    ''' add nothing. Example: if windows 0 and 2 are both empty, only one "Description required for"
    ''' message is added, naming the question.
    ''' </summary>
    Private Sub ValidateCustomNoteWindow(ByVal Common As VSACommon, ByVal strNoteQuestionGroup As String, ByVal strNoteQuestion As String)
        ' When adding another custom note window to this sub, make sure there is no "_" in the question group name, because the 
        '   GetQuestionBackEndValue() function will not work properly with question groups that have "_" in them.
        '   For example, in a host windowset, the question group where the "_" causes the problem is called "_Custom Notes".

        Dim bolPricedQuestionsEntered As Boolean = False
        Dim bolValidationFailure As Boolean = False
        Dim desiredQ As Question = Nothing
        Dim desiredLim As Limitations = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1
            Dim strMessage As String = ""
            ' A window without the group or the question is skipped, and a hidden question is
            ' never checked.
            Dim desiredGroup As QuestionGroup = Common.Windows(i).QuestionGroups(strNoteQuestionGroup)
            If Not desiredGroup Is Nothing Then
                Dim desiredQuestion As Question = desiredGroup.Questions(strNoteQuestion)
                If Not desiredQuestion Is Nothing Then
                    If desiredQuestion.Visible Then
                        Dim strDescription As String = desiredQuestion.CurrentStringValue
                        If strDescription = "" Then
                            strMessage = "Description required for " & strNoteQuestion
                            desiredQ = desiredQuestion
                        End If
                    End If
                End If
            End If
            If Not strMessage = "" Then bolValidationFailure = True
            If bolValidationFailure And Not bolPricedQuestionsEntered Then
                bolPricedQuestionsEntered = True
                desiredLim = New Limitations
                desiredLim.LimitationLevel = LimitationLevels.Required
                desiredLim.LimitationType = LimitationTypes.Information
                desiredLim.Message = strMessage
                desiredLim.ReferenceToSource = Nothing
                Common.LimitationErrors.Add(desiredLim)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows the same one-message-per-call rule as ValidateCustomNoteWindow, applied to a visible
    ''' price question whose text must be a number from -999998 to 999998 inclusive.
    ''' </summary>
    Private Sub ValidateCustomAddonPriceWindow(ByRef Common As VSACommon, ByVal strAddonQuestionGroup As String, ByVal strAddonQuestion As String)
        ' When adding another custom addon price window to this sub, make sure there is no "_" in the question group name, because the 
        '   GetQuestionBackEndValue() function will not work properly with question groups that have "_" in them.
        '   For example, in a host windowset, the question group where the "_" causes the problem is called "_Custom Notes".

        Dim bolPricedQuestionsEntered As Boolean = False
        Dim bolValidationFailure As Boolean = False
        Dim desiredQ As Question = Nothing
        Dim desiredLim As Limitations = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1
            Dim strMessage As String = ""
            Dim desiredGroup As QuestionGroup = Common.Windows(i).QuestionGroups(strAddonQuestionGroup)
            If Not desiredGroup Is Nothing Then
                Dim desiredQuestion As Question = desiredGroup.Questions(strAddonQuestion)
                If Not desiredQuestion Is Nothing Then
                    If desiredQuestion.Visible Then
                        Dim strAmount As String = desiredQuestion.CurrentStringValue
                        ' IsNumeric returns False for an empty string, so a visible price left
                        ' blank gets the "not a valid number" message, just as text such as "abc"
                        ' does.
                        If IsNumeric(strAmount) Then
                            Dim decAmount As Decimal = 0
                            Dim blnCanConvert As Boolean = True
                            ' Text that IsNumeric accepts but the Decimal conversion rejects is
                            ' caught here and reported as out of range instead of throwing.
                            Try
                                decAmount = CType(strAmount, Decimal)
                            Catch
                                blnCanConvert = False
                            End Try
                            If blnCanConvert Then
                                decAmount = CType(strAmount, Decimal)
                                ' Example: "1500" passes, while "1000000" or "-999999" gets the
                                ' out-of-range message.
                                If decAmount < -999998 Or decAmount > 999998 Then
                                    ' out of range
                                    strMessage = "The dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values"
                                    desiredQ = desiredQuestion
                                End If
                            Else
                                ' Out of range
                                strMessage = "The dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values"
                                desiredQ = desiredQuestion
                            End If
                        Else
                            ' not a valid number
                            strMessage = "The dollar amount in the " & strAddonQuestion & " question is not a valid number"
                            desiredQ = desiredQuestion
                        End If
                    End If
                End If
            End If
            If Not strMessage = "" Then bolValidationFailure = True
            If bolValidationFailure And Not bolPricedQuestionsEntered Then
                bolPricedQuestionsEntered = True
                desiredLim = New Limitations
                desiredLim.LimitationLevel = LimitationLevels.Required
                desiredLim.LimitationType = LimitationTypes.Information
                desiredLim.Message = strMessage
                desiredLim.ReferenceToSource = Nothing
                Common.LimitationErrors.Add(desiredLim)
            End If
        Next
    End Sub





End Class
