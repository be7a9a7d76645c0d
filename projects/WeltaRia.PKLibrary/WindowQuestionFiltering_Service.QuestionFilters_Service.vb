' Filters and fills in a window's questions. It climbs from the given window to its topmost
' parent, then runs a fixed chain of filter calls over that window's question groups. Windows
' flagged as field service get further steps: the service, replacement-item and component-part
' filters, a long set of visibility rules driven by the Replacement Item answer, and then locking
' of the service groups. Unless it exits early for a missing group, it then always runs the
' internal notes, quotation ID and extended lead time steps. After that it copies sill and
' installation answers down from a conventional-mull parent wrapping. Finally, for corner-section
' or tabletop display units of four listed series, it builds a bill-of-materials instruction list
' from the visible answers and writes the matching part code into the wrapping's Stock Display
' Part Number question.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Service
	Inherits VSAPKLibrary

    ''' <summary>
    ''' SourceWindow is used as given for a few lookups: the component-parts and dev-server checks,
    ''' the installation answers and the part-condition answers. MyWindow, its topmost parent,
    ''' drives everything else. When SourceWindow has no parent window, both names refer to the same
    ''' object, so the two sets of lookups read the same questions.
    ''' </summary>
    Sub QuestionFilters_Service(ByVal SourceWindow As WeltaRia.AWindow)
        ' Begin Declare & Initialize
        Dim MyWindow As WeltaRia.Window = SourceWindow
        ' Determine
        ' that this program was chosen and is running on a window,
        ' not a wrapping or a unit.
        Do While (Not (MyWindow.ParentWindow Is Nothing))
            ' The loop stops at the first window whose ParentWindow is Nothing. Example: a
            ' sub-unit inside a unit inside a top-level window takes two steps, and every group
            ' lookup below then reads the top-level window's groups.
            MyWindow = MyWindow.ParentWindow
        Loop

        Dim IsComponentParts As Boolean
        Dim IsUserOnDevServer As Boolean
        Dim QGUnit As WeltaRia.QuestionGroup
        Dim QGPerf As WeltaRia.QuestionGroup
        Dim QGInst As WeltaRia.QuestionGroup
        Dim QGGDef As WeltaRia.QuestionGroup
        Dim QGRepl As WeltaRia.QuestionGroup
        Dim QGInternal As WeltaRia.QuestionGroup
        Dim QGItemInfo As WeltaRia.QuestionGroup
        Dim QGItemDescription As WeltaRia.QuestionGroup
        Dim Q1003QuotationID As WeltaRia.Question
        Dim QPanelAutomationDelivery As QuestionGroup
        Dim Q1003MullGroup As WeltaRia.Question
        Dim Q1003Unit As WeltaRia.Question
        Dim Q1003SubUnit As WeltaRia.Question
        Dim Q1003ReplParts As WeltaRia.Question
        Dim Q1003ReplPartsType As WeltaRia.Question
        ' End Declare & Initialize

        ' Begin Logic
        QGUnit = MyWindow.QuestionGroups("Unit")
        ' QGPerf holds the Installation Information group and QGInst holds the Condition
        ' Information group, despite their names. Every later QGPerf question is an installation
        ' question and every QGInst question is a condition question.
        QGPerf = MyWindow.QuestionGroups("Installation Information")
        QGInst = MyWindow.QuestionGroups("Condition Information")
        QGGDef = MyWindow.QuestionGroups("Glass Defects")
        QGRepl = MyWindow.QuestionGroups("Replacement Parts")
        QGInternal = MyWindow.QuestionGroups("Internal Use")
        ' QGItemInfo and QGItemDescription are not part of the null check below, so the two custom
        ' unit filters can receive Nothing when these groups are absent.
        QGItemInfo = MyWindow.QuestionGroups("Item Information")
        QGItemDescription = MyWindow.QuestionGroups("Item Description")

        'Return if these Groups are Null
        If QGUnit Is Nothing Or QGInternal Is Nothing Or QGPerf Is Nothing Or QGInst Is Nothing Or QGGDef Is Nothing Or QGRepl Is Nothing Then
            ' Any one of these six groups missing ends the whole method. Nothing below runs for
            ' such a window: not the custom filters, not the internal or quotation steps, not the
            ' sill copy and not the part lookup.
            Exit Sub
        End If
        ' The quotation question is fetched now because the Unit group is known to exist. It is
        ' handed to SetQuotationID near the end, after all filtering is done.
        Q1003QuotationID = QGUnit.Questions("QuotationID")

        'The inclusion of the panel automation delivery question will be proccessed first for that of
        'QuestionFiltersCustom.
        QPanelAutomationDelivery = MyWindow.QuestionGroups("Panel Automation Delivery")
        ' The Panel Automation Delivery group is looked up without a null check, so the filter
        ' receives Nothing on windows that lack it.
        FilterPanelAutomationDelivery(CType(MyWindow, Window), QPanelAutomationDelivery)

        'Process the custom unit filter.
        FilterCustomUnit(CType(MyWindow, Window), QGItemInfo)

        'Process the custom unit description filter.
        FilterCustomUnitDescriptions(CType(MyWindow, Window), QGItemDescription)

        ' Filtering code for 1003 Form questions
        ' The unit, subunit and mull group questions are now on the window level which share
        ' the back end name with the same questions on the unit level a the time of 
        ' unit level questions filtering

        Q1003MullGroup = QGUnit.Questions("For Which Mull Group")
        ' Each of these lookups yields Nothing when the Unit group has no question of that
        ' back-end name. The questions are used only inside the field-service block.
        Q1003Unit = QGUnit.Questions("For Which Unit")
        Q1003SubUnit = QGUnit.Questions("For Which Sub Unit")

        ' The replacement component and replacement component part type question will be handled differently if it is the
        ' components parts you are working in
        Q1003ReplPartsType = QGUnit.Questions("Replacement Component Part Type")
        ' The part type question is filtered before the part question, and both are filtered only
        ' for field-service windows.
        Q1003ReplParts = QGUnit.Questions("Replacement Component Part")

        ' Check to see if current window is an components parts window
        IsComponentParts = CSSharedFunctions.CC_IsComponentParts(CType(SourceWindow, WeltaRia.Window))

        ' Check if user is Dev Server
        IsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(CType(SourceWindow, WeltaRia.Window))

        ' The field-service test reads the topmost window, while the component-parts and
        ' dev-server tests above read SourceWindow. For a nested window these can describe
        ' different objects.
        Dim cIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(MyWindow)

        If cIsFieldService = True Then
            ' The inner test checks the same value as the outer one, so its body runs every time
            ' the field-service block is entered.
            If cIsFieldService = True Then
                ' Filter these questions
                FilterServiceMullGroup(MyWindow, Q1003MullGroup)
                ' The call order matters when one filter depends on another's answer. The mull
                ' group is filtered first, then the replacement item, the part type, the unit, the
                ' component part, the sub-unit and finally the replacement parts group.
                FilterReplacementItem(MyWindow)
                ' The component part type filter runs only when there is a user object with a user
                ' name. Without a signed-in name it is skipped and the question keeps its earlier
                ' state.
                If Not UserObject Is Nothing Then
                    If UserObject.UserName IsNot Nothing Then
                        Copy1003_FilterComponentPartType(MyWindow, Q1003ReplPartsType)
                    End If
                End If
                FilterServiceUnit(MyWindow, Q1003Unit)
                If Not UserObject Is Nothing Then
                    If UserObject.UserName IsNot Nothing Then
                        ' On the dev server, the replacement component part filter runs only when
                        ' Copy1003_RunComponentPartFilteringForWindow approves this window.
                        ' Everywhere else it runs whenever a user name is present.
                        If IsUserOnDevServer Then
                            ' Only filter the replacement component part on Dev Server
                            If Copy1003_RunComponentPartFilteringForWindow(MyWindow) Then
                                Copy1003_FilterReplacementComponentPart(MyWindow, Q1003ReplParts)
                            End If
                        Else
                            Copy1003_FilterReplacementComponentPart(MyWindow, Q1003ReplParts)
                        End If
                    End If
                End If
                ' The sub-unit filter runs after the unit filter, so it sees the unit question as
                ' that filter left it.
                FilterServiceSubUnit(MyWindow, Q1003SubUnit)

                'Call the Method FilterReplacementParts
                FilterReplacementParts(MyWindow, QGRepl)
            End If

            ' Renaming the group only changes its header for field-service windows. The question
            ' lookups that follow go through the QGUnit reference fetched earlier.
            If MyWindow.QuestionGroups("Unit") IsNot Nothing Then
                'Changes the header name "Unit" to "Service Information"
                MyWindow.QuestionGroups("Unit").Name = "Service Information"
            End If
            'Turns on the Service Questions Which are driven Off by IsserviceCall
            If QGUnit.Questions("Reason for Service") IsNot Nothing Then
                ' These two questions are switched on unconditionally for field-service windows.
                ' Each is guarded only against being absent from the group.
                QGUnit.Questions("Reason for Service").Visible = True
            End If
            If QGUnit.Questions("Field Service Needed") IsNot Nothing Then
                QGUnit.Questions("Field Service Needed").Visible = True
            End If

            'Filter for Unit Group Questions
            Dim strReplacementItem As String
            ' Almost every visibility rule below compares this string against fixed answer names.
            ' A value that matches none of them leaves all the rule-driven questions as earlier
            ' filtering left them.
            strReplacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Replacement Item", True, "")
            ' When only field service is requested, the No answer to Field Service Needed is
            ' hidden, leaving the user the remaining answers.
            If strReplacementItem = "No Parts, Field Service Only" Then
                If Not QGUnit.Questions("Field Service Needed") Is Nothing Then
                    If Not QGUnit.Questions("Field Service Needed").Answers("No") Is Nothing Then
                        QGUnit.Questions("Field Service Needed").Answers("No").Visible = False
                    End If
                End If
            End If
            Dim strFieldServiceNeeded As String
            strFieldServiceNeeded = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Field Service Needed", True, "")
            ' This line does not check that the question exists, unlike the two questions above. A
            ' Yes answer therefore assumes the Unit group contains Description of Field Service.
            If strFieldServiceNeeded = "Yes" Then
                QGUnit.Questions("Description of Field Service").Visible = True
            End If

            ' Three spellings count as a parts order here: Parts Only, Component Part Kit and
            ' Parts. All three show the Reason for Parts Only question.
            If strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Then
                If Not QGUnit.Questions("Reason for Parts Only") Is Nothing Then
                    QGUnit.Questions("Reason for Parts Only").Visible = True
                End If
            End If

            Dim mbHasPartConURL As Boolean
            Dim IsUserAdmin As Boolean
            'allow users to see these questions and answers
            mbHasPartConURL = False
            If Not UserObject Is Nothing Then
                If UserObject.UserName IsNot Nothing Then
                    ' The flag becomes True only for a fixed list of three user names, and only
                    ' while on the dev server. Every other user takes the first rule set below,
                    ' and these users take the second.
                    If (UserObject.UserName = "fieldtester2" Or UserObject.UserName = "tester.a@partner.example" Or UserObject.UserName = "tester.b@partner.example") And IsUserOnDevServer = True Then
                        mbHasPartConURL = True
                    End If
                End If
            End If


            ' In this rule set, questions are only ever switched on, never hidden. Anything not
            ' matched keeps the visibility it had before this method ran.
            If mbHasPartConURL = False Then

                ' Example: with Replacement Item set to Sill Only, all six installation questions
                ' become visible. With Sash Only, none of them are touched.
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sill Only" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGPerf.Questions("Unit Abuse").Visible = True
                    QGPerf.Questions("Re-Fabrication of Product").Visible = True
                    QGPerf.Questions("Not Square/Plumb").Visible = True
                    QGPerf.Questions("Not Nailed and Sealed Properly in Opening").Visible = True
                    QGPerf.Questions("Not Supported Properly").Visible = True
                    QGPerf.Questions("Shipping Materials Not Removed").Visible = True
                End If

                Dim strUnitAbused As String
                Dim strReFabricated As String
                Dim strSquarePlumb As String
                Dim strNailed As String
                Dim strSupported As String
                Dim strShippingMatsRemoved As String

                ' These answers are read from SourceWindow rather than MyWindow. The back-end
                ' names must match the questions' back-end names exactly, including
                ' capitalization.
                strUnitAbused = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Installation Information", "Unit Abuse", True, "")
                strReFabricated = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Installation Information", "RE-Fabrication of Product", True, "")
                strSquarePlumb = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Installation Information", "Not Square/Plumb", True, "")
                strNailed = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Installation Information", "Not Nailed and Sealed Properly in Opening", True, "")
                strSupported = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Installation Information", "Not Supported Properly", True, "")
                strShippingMatsRemoved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Installation Information", "Shipping Materials Not Removed", True, "")

                ' A Yes to any one of the six installation questions is enough to show the
                ' explanation. Example: Unit Abuse No and Not Supported Properly Yes shows it.
                If strUnitAbused = "Yes" Or strReFabricated = "Yes" Or strSquarePlumb = "Yes" Or strNailed = "Yes" Or strSupported = "Yes" Or strShippingMatsRemoved = "Yes" Then
                    QGPerf.Questions("Installation Explanation").Visible = True
                End If

                'Filter for Condition Information Group Questions
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    ' The condition rules use two item sets. A narrow set covers Complete Unit,
                    ' Sash Only, the three parts spellings and field service only. A broad set
                    ' adds Frame Only and Mull Kit. The margin, lock, hardware and sash-shape
                    ' questions use the narrow set.
                    QGInst.Questions("Proper Margin on Sash to Frame").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    ' This rule uses the broad set, so a Frame Only or Mull Kit replacement also
                    ' asks whether the unit was properly finished.
                    QGInst.Questions("Unit Properly Finished").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGInst.Questions("Locks Line Up to Catches").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGInst.Questions("Hardware Operates without Resistance").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGInst.Questions("Sash Not Warped or Twisted or Out-of-Square").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    ' The weatherstrip, factory finish, wood parts and exposure questions all use
                    ' the broad set, like Unit Properly Finished.
                    QGInst.Questions("Weatherstrip Length Appropriate").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGInst.Questions("Factory Applied Finish Free from Defects").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGInst.Questions("No Visible Problems with Wood Parts").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGInst.Questions("Unit Not Exposed to Non-Warranted Conditions").Visible = True
                End If

                ' This rule has the widest list. It is the only condition rule that covers Sill
                ' Only, Screen Only, Combination Only, Jambliner Only, Head / Sill Track Only,
                ' Grille Only and Astragal Only.
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sill Only" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Screen Only" Or strReplacementItem = "Combination Only" Or strReplacementItem = "Jambliner Only" Or strReplacementItem = "Head / Sill Track Only" Or strReplacementItem = "Grille Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Or strReplacementItem = "Astragal Only" Then
                    QGInst.Questions("Other Conditions (Must Explain)").Visible = True
                End If

                'Filter for Glass Defects Group Questions
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    ' All glass defect questions share one list, which adds Glass Only to the
                    ' narrow set. Example: Glass Only shows all seven glass questions, while Frame
                    ' Only shows none of them.
                    QGGDef.Questions("Stress Crack (Interior)").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGGDef.Questions("Seal Failure (Fogged Glass)").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGGDef.Questions("Sealant Loss of Adhesion (Glazing Intact)").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGGDef.Questions("Visual Defects (Must Explain)").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGGDef.Questions("Implosion").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGGDef.Questions("Low-E Failure").Visible = True
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Or strReplacementItem = "Parts Only" Or strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGGDef.Questions("Other Glass Defects (Must Explain)").Visible = True
                End If

                'Condition Information/other conditions
                Dim strOtherCon As String
                Dim strVisualDefects As String
                Dim strOtherGlass As String
                ' These answers are read after the questions were made visible. A stored Yes on a
                ' question that the rules above left hidden still shows its explanation.
                strVisualDefects = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Glass Defects", "Visual Defects (Must Explain)", True, "")

                strOtherGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Glass Defects", "Other Glass Defects (Must Explain)", True, "")

                strOtherCon = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Condition Information", "Other Conditions (Must Explain)", True, "")
                ' Each explanation question appears only on an exact Yes from its parent question.
                ' Any other value leaves it unchanged rather than hiding it.
                If strOtherCon = "Yes" Then
                    QGInst.Questions("Other Conditions Explanation").Visible = True
                End If

                If strVisualDefects = "Yes" Then
                    QGGDef.Questions("Visual Defects Explanation").Visible = True
                End If

                If strOtherGlass = "Yes" Then
                    QGGDef.Questions("Other Glass Defects Explanation").Visible = True
                End If
            End If ' end if mbHasPartConURL = False

            'Filter Questions for mbHasPartConURL = True
            If mbHasPartConURL = True Then
                ' In this rule set, many questions are explicitly hidden when their rule fails, so
                ' the result no longer depends on their earlier state.
                Dim strFrameType As String
                Dim strInteriorFinish As String
                Dim strInteriorFrameFinish As String
                Dim strInteriorSashFinish As String
                Dim strGlassType As String
                Dim strExteriorFinish As String
                Dim strExteriorFrameFinish As String
                Dim strExteriorSashFinish As String
                Dim strExteriorCoating As String
                Dim strFogged As String
                Dim IsVinyl As Boolean
                Dim IsAllStat As Boolean

                'Filter for Service and Abuse
                strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")

                ' The finish answers come from the Species-Finish-Color group, and the glass
                ' answer from the Glass group. The frame type is read from the Unit group.
                strInteriorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", True, "")

                strInteriorFrameFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")

                strInteriorSashFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")

                strGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True, "")

                strExteriorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish", True, "")

                strExteriorFrameFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")

                strExteriorSashFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

                strExteriorCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating", True, "")

                strFogged = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass Information", "Is there a Seal Failure (Fogged Glass)", True, "")

                ' The vinyl and all-stat flags decide which branch of several of the following
                ' rules applies.
                IsVinyl = CSSharedFunctions.CC_IsVinyl(CType(SourceWindow, WeltaRia.Window))

                IsAllStat = CSSharedFunctions.CC_IsAllStat(CType(SourceWindow, WeltaRia.Window))

                Dim Q3107GlassIrregularities As WeltaRia.Question
                ' This question is fetched once here and may be Nothing. The delamination rule
                ' below checks it before touching its answers.
                Q3107GlassIrregularities = QGGDef.Questions("Are there Glass Irregularities")

                ' These three abuse questions use the same item list as the first rule set's
                ' installation questions, and they are never hidden here.
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sill Only" Or strReplacementItem = "No Parts, Field Service Only" Then
                    QGPerf.Questions("Was the Product Abused and/or Neglected").Visible = True
                    QGPerf.Questions("Was the Product Modified").Visible = True
                    QGPerf.Questions("Was Shimmed,Secured,Sealed per Milenix Instructions").Visible = True
                End If

                ' Example: Glass Only falls to the Else branch and hides the maintenance question.
                ' Screen Only shows it.
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sill Only" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Screen Only" Then
                    QGInst.Questions("Was the Product Properly Maintained").Visible = True
                Else
                    QGInst.Questions("Was the Product Properly Maintained").Visible = False
                End If

                'Filter for Installation Information Group Questions
                If IsVinyl = False Then
                    ' For non-vinyl units, any frame type containing Direct Set hides the margin
                    ' question. Other frame types show it only for the four listed items and
                    ' otherwise leave it unchanged.
                    If Not strFrameType.Contains("Direct Set") Then
                        If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Then
                            QGInst.Questions("Is there a Proper Margin Between Sash to Frame").Visible = True

                        End If
                    Else
                        QGInst.Questions("Is there a Proper Margin Between Sash to Frame").Visible = False
                    End If
                End If

                If IsVinyl = True Then
                    ' For vinyl units, product type 1 hides the margin question. Any other product
                    ' type shows it only for the four listed items.
                    If SourceWindow.ProductType <> 1 Then
                        If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Then
                            QGInst.Questions("Is there a Proper Margin Between Sash to Frame").Visible = True


                        End If
                    Else
                        QGInst.Questions("Is there a Proper Margin Between Sash to Frame").Visible = False
                    End If
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Then
                    If IsVinyl = False Then
                        ' A single primed or unfinished interior finish is enough to show the
                        ' question. Example: a factory frame finish with an Unfinished sash finish
                        ' still shows it. This check runs only for non-vinyl units, so vinyl units
                        ' leave this question untouched.
                        If strInteriorFinish = "Primed Latex" Or strInteriorFinish = "Unfinished" Or strInteriorFinish = "KP2 Primed" Or strInteriorFrameFinish = "Primed Latex" Or strInteriorFrameFinish = "Unfinished" Or strInteriorFrameFinish = "KP2 Primed" Or strInteriorSashFinish = "Primed Latex" Or strInteriorSashFinish = "Unfinished" Or strInteriorSashFinish = "KP2 Primed" Then
                            QGInst.Questions("Was it Field Finished per Milenix Specifications").Visible = True

                        Else
                            QGInst.Questions("Was it Field Finished per Milenix Specifications").Visible = False

                        End If
                    End If
                End If


                ' This rule follows the same split as the margin question. Non-vinyl units hide
                ' the question for Direct Set frames, and vinyl units hide it for product type 1.
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Then
                    If IsVinyl = False Then
                        If Not strFrameType.Contains("Direct Set") Then
                            QGInst.Questions("Is the Sash Warped, Twisted, or Out of Square").Visible = True
                        Else
                            QGInst.Questions("Is the Sash Warped, Twisted, or Out of Square").Visible = False
                        End If

                    ElseIf IsVinyl = True Then
                        If SourceWindow.ProductType <> 1 Then
                            QGInst.Questions("Is the Sash Warped, Twisted, or Out of Square").Visible = True

                        Else
                            QGInst.Questions("Is the Sash Warped, Twisted, or Out of Square").Visible = False

                        End If
                    End If
                End If


                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Screen Only" Then
                    ' All-stat units always hide the hardware question for these items. All other
                    ' units show it.
                    If IsAllStat = False Then
                        QGInst.Questions("Does Hardware Operate Correctly").Visible = True

                    Else
                        QGInst.Questions("Does Hardware Operate Correctly").Visible = False
                    End If
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Screen Only" Then
                    ' The two flags record whether any interior or exterior factory finish exists.
                    ' Either one alone is enough to show the factory-finish question.
                    Dim mbQ3083_Finish_Displayed As Boolean = False
                    Dim mbQ3083_ReFinish_Displayed As Boolean = False

                    ' Wood or Clad - Factory Finish
                    If IsVinyl = False Then
                        ' An empty answer counts as no finish. Example: interior finish empty,
                        ' frame finish Unfinished and sash finish Stain still sets the flag
                        ' through the sash test.
                        If (strInteriorFinish <> "Unfinished" And strInteriorFinish <> "") Or (strInteriorFrameFinish <> "Unfinished" And strInteriorFrameFinish <> "") Or (strInteriorSashFinish <> "Unfinished" And strInteriorSashFinish <> "") Then
                            mbQ3083_Finish_Displayed = True
                        End If
                        If (strExteriorFinish <> "Unfinished" And strExteriorFinish <> "") Or (strExteriorFrameFinish <> "Unfinished" And strExteriorFrameFinish <> "") Or (strExteriorSashFinish <> "Unfinished" And strExteriorSashFinish <> "") Then
                            mbQ3083_ReFinish_Displayed = True
                        End If
                    End If

                    ' Vinyl - Factory Finish
                    If IsVinyl = True Then
                        ' Vinyl units count as finished only with an exterior coating of Yes or an
                        ' Interior Laminate interior finish. The wood and clad finish answers are
                        ' ignored for them.
                        If strExteriorCoating = "Yes" Then
                            mbQ3083_ReFinish_Displayed = True
                        End If
                        If strInteriorFinish = "Interior Laminate" Then
                            mbQ3083_Finish_Displayed = True
                        End If
                    End If

                    If mbQ3083_ReFinish_Displayed = True Or mbQ3083_Finish_Displayed = True Then
                        QGInst.Questions("Does Factory Finish meet Milenix's Specifications").Visible = True
                    Else
                        QGInst.Questions("Does Factory Finish meet Milenix's Specifications").Visible = False
                    End If
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Screen Only" Then
                    ' Unlike the first rule set, this question is not asked for Glass Only or
                    ' parts replacements, and it is hidden for them.
                    QGInst.Questions("Do Wood Parts meet Milenix's Standards").Visible = True

                Else
                    QGInst.Questions("Do Wood Parts meet Milenix's Standards").Visible = False
                End If

                ' Sill Only is included here but not in the wood parts rule above.
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Frame Only" Or strReplacementItem = "Mull Kit" Or strReplacementItem = "Sill Only" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Screen Only" Then
                    QGInst.Questions("Was Product Exposed to Non-Warranted Conditions").Visible = True

                Else
                    QGInst.Questions("Was Product Exposed to Non-Warranted Conditions").Visible = False
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Then
                    ' An empty glass answer, or any glass answer containing No Glass, hides the
                    ' sealant question. For other items the question is left unchanged.
                    If strGlassType.Contains("No Glass") = False And strGlassType <> "" Then
                        QGInst.Questions("Is the Glass to Sash Sealant Intact").Visible = True
                    Else
                        QGInst.Questions("Is the Glass to Sash Sealant Intact").Visible = False
                    End If
                End If

                'Filter for Glass Defects Group Questions
                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Then
                    ' The glass defect questions in this set are shown only for Complete Unit,
                    ' Sash Only and Glass Only, and are hidden for every other item.
                    QGGDef.Questions("Is there an Interior Stress Crack").Visible = True

                Else
                    QGGDef.Questions("Is there an Interior Stress Crack").Visible = False
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Then
                    QGGDef.Questions("Is there a Seal Failure (Fogged Glass)").Visible = True

                Else
                    QGGDef.Questions("Is there a Seal Failure (Fogged Glass)").Visible = False
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Then
                    Dim strGlassTypeAnswer As String
                    ' This reads the Glass Type question, which is a different question from the
                    ' Glass answer held in strGlassType.
                    strGlassTypeAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type", True, "")
                    QGGDef.Questions("Are there Glass Irregularities").Visible = True
                    If Not Q3107GlassIrregularities Is Nothing Then
                        If Not Q3107GlassIrregularities.Answers("Delamination") Is Nothing Then
                            ' When the glass type is known and not laminated, Delamination is
                            ' hidden. When it contains Laminated, it is shown. When it is empty,
                            ' the answer keeps its earlier state.
                            If Not strGlassTypeAnswer.Contains("Laminated") And strGlassTypeAnswer <> "" Then
                                Q3107GlassIrregularities.Answers("Delamination").Visible = False
                            Else
                                If strGlassTypeAnswer.Contains("Laminated") Then
                                    Q3107GlassIrregularities.Answers("Delamination").Visible = True
                                End If
                            End If
                        End If
                    End If
                End If

                If strReplacementItem = "Complete Unit" Or strReplacementItem = "Sash Only" Or strReplacementItem = "Glass Only" Then
                    ' The implosion question follows the same three-item rule as the other glass
                    ' defect questions here.
                    QGGDef.Questions("Is there Glass Implosion").Visible = True


                Else
                    QGGDef.Questions("Is there Glass Implosion").Visible = False
                End If

            End If ' end if mbHasPartConURL = True

            ' Lock all Question in Closed Window

            ' Lock all Service Question in Closed Window
            LockServiceQuestions(MyWindow, "Unit", "Reason for Service")
            ' The three service questions are locked by group and back-end name for the
            ' field-service case.
            LockServiceQuestions(MyWindow, "Unit", "Field Service Needed")
            LockServiceQuestions(MyWindow, "Unit", "Description of Field Service")

            ' Lock Questions in Closed Window for Mfg error Call
            Dim tmpQuest As Question
            ' Every question in the four groups is passed by its back-end name with that group's
            ' name. The string passed must match the group the loop walks: Installation
            ' Information for QGPerf, Condition Information for QGInst, and so on.
            For Each tmpQuest In QGPerf.Questions
                Dim tmpName As String = tmpQuest.BackendName
                LockServiceQuestions(MyWindow, "Installation Information", tmpName)
            Next
            For Each tmpQuest In QGInst.Questions
                Dim tmpName As String = tmpQuest.BackendName
                LockServiceQuestions(MyWindow, "Condition Information", tmpName)
            Next
            For Each tmpQuest In QGGDef.Questions
                Dim tmpName As String = tmpQuest.BackendName
                LockServiceQuestions(MyWindow, "Glass Defects", tmpName)
            Next
            For Each tmpQuest In QGRepl.Questions
                Dim tmpName As String = tmpQuest.BackendName
                LockServiceQuestions(MyWindow, "Replacement Parts", tmpName)
            Next

        End If

        ''Call method FilterInternal
        FilterInternal(CType(MyWindow, Window), QGInternal)
        ''Call ValidateInternalNotes
        ValidateInternalNotes(CType(MyWindow, Window), QGInternal)

        'SetQuotationID method will add quotation Id to the question
        'and make the quotationid unprintable
        SetQuotationID(CType(MyWindow, Window), Q1003QuotationID)

        ' This question is fetched from the Unit group without a check, so ExtendedLeadtime may
        ' receive Nothing.
        Dim ExtendedLeadTimeGroup As WeltaRia.Question
        'Get Question Extended LeadTime Group and calling Extended LeadTime
        ExtendedLeadTimeGroup = QGUnit.Questions("Extended Leadtime Group")
        ' This step and the three before it run for every window that passes the group check,
        ' whether or not it is field service.
        ExtendedLeadtime(CType(MyWindow, Window), ExtendedLeadTimeGroup)

        'When the Window is a bottommost Window with a Floor Sill
        'and the Conventional Mull is Yes - then Copy the Flooor Sill on
        'Bottommost Window(s) answer to the Floor Sill on the Bottommost window
        Dim IsConventionalMull As Boolean = False

        ' A window counts as part of a conventional mull only when it has a parent wrapping and
        ' that wrapping's flag question reads exactly Yes.
        If Not MyWindow.ParentWrapping Is Nothing Then
            Dim QParentWrpConventionMull As WeltaRia.Question
            ' FindQuestion searches all of the wrapping's groups for the question with this name.
            ' The result is Nothing when no group has it.
            QParentWrpConventionMull = MyWindow.ParentWrapping.QuestionGroups.FindQuestion("Do Not Remove - See MJG")
            If Not QParentWrpConventionMull Is Nothing Then
                If QParentWrpConventionMull.CurrentStringValue = "Yes" Then
                    IsConventionalMull = True
                End If
            End If
        End If

        ' Every copy below takes an answer name from the wrapping and sets it on the window only
        ' when the window's question offers an answer of that exact name.
        If IsConventionalMull = True Then
            Dim strWinFloorSillPos As String
            Dim strBottomSill As String
            Dim strDoorSill As String
            Dim strPrepForInstall As String
            Dim strInstallationClips As String
            ' The window floor sill starts at No and changes only by substring. A wrapping answer
            ' containing Outswing gives Outswing, and Inswing is tested first, so an answer
            ' containing both gives Inswing.
            If CSSharedFunctions.CC_IsWindowWithFloorSill(MyWindow) Then
                strWinFloorSillPos = "No"
                strBottomSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(MyWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
                If strBottomSill.Contains("Inswing") Then
                    strWinFloorSillPos = "Inswing"
                ElseIf strBottomSill.Contains("Outswing") Then
                    strWinFloorSillPos = "Outswing"
                End If
                If Not MyWindow.QuestionGroups("Unit") Is Nothing Then
                    If Not MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill") Is Nothing Then
                        ' When the window's question has no answer named by strWinFloorSillPos,
                        ' its current answer is left unchanged.
                        If Not MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill").Answers(strWinFloorSillPos) Is Nothing Then
                            MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill").CurrentAnswer = MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill").Answers(strWinFloorSillPos)
                        End If
                    End If
                End If
            Else
                ' Windows without a floor sill are set to No. Unlike the branch above, this path
                ' does not check that the Unit group exists before reading it.
                If Not MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill") Is Nothing Then
                    If Not MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill").Answers("No") Is Nothing Then
                        MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill").CurrentAnswer = MyWindow.QuestionGroups("Unit").Questions("Window Floor Sill").Answers("No")
                    End If
                End If
            End If

            ' Exterior doors copy the wrapping's Door Sill answer by name. An empty wrapping
            ' answer leaves the window's Door Sill unchanged.
            If CSSharedFunctions.CC_IsExteriorDoor(MyWindow) Then
                strDoorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(MyWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")
                If strDoorSill <> "" Then
                    If Not MyWindow.QuestionGroups("Unit") Is Nothing Then
                        If Not MyWindow.QuestionGroups("Unit").Questions("Door Sill") Is Nothing Then
                            If Not MyWindow.QuestionGroups("Unit").Questions("Door Sill").Answers(strDoorSill) Is Nothing Then
                                MyWindow.QuestionGroups("Unit").Questions("Door Sill").CurrentAnswer = MyWindow.QuestionGroups("Unit").Questions("Door Sill").Answers(strDoorSill)
                            End If
                        End If
                    End If
                End If
            End If

            ' When CC_IsForgent is true, the installation prep and installation clip answers are
            ' copied down the same way. Each copy is independent, so one can succeed while the
            ' other is skipped.
            If CSSharedFunctions.CC_IsForgent(MyWindow) Then
                strPrepForInstall = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(MyWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Prep for Installation", True, "")
                If strPrepForInstall <> "" Then
                    If Not MyWindow.QuestionGroups("Unit") Is Nothing Then
                        If Not MyWindow.QuestionGroups("Unit").Questions("Prep for Installation") Is Nothing Then
                            If Not MyWindow.QuestionGroups("Unit").Questions("Prep for Installation").Answers(strPrepForInstall) Is Nothing Then
                                MyWindow.QuestionGroups("Unit").Questions("Prep for Installation").CurrentAnswer = MyWindow.QuestionGroups("Unit").Questions("Prep for Installation").Answers(strPrepForInstall)
                            End If
                        End If
                    End If
                End If

                ' The clips answer is read and copied even when the prep answer above was empty.
                strInstallationClips = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(MyWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Installation Clips", True, "")
                If strInstallationClips <> "" Then
                    If Not MyWindow.QuestionGroups("Unit") Is Nothing Then
                        If Not MyWindow.QuestionGroups("Unit").Questions("Installation Clips") Is Nothing Then
                            If Not MyWindow.QuestionGroups("Unit").Questions("Installation Clips").Answers(strInstallationClips) Is Nothing Then
                                MyWindow.QuestionGroups("Unit").Questions("Installation Clips").CurrentAnswer = MyWindow.QuestionGroups("Unit").Questions("Installation Clips").Answers(strInstallationClips)
                            End If

                        End If
                    End If
                End If
            End If
        End If

        ' this section of code is for the unit section window tabletop Stock Display Part Number auto-lookup
        If CSSharedFunctions.CC_IsCornerSection(MyWindow) Or CSSharedFunctions.CC_IsTabletopDisplayFromOption(MyWindow) Then
            ' The part lookup runs only for the four series named here. For any other series, a
            ' corner or tabletop unit is left without a lookup.
            If (MyWindow.SeriesName = "Forgent Series") Or (MyWindow.SeriesName = "Teutonic Series") Or (MyWindow.SeriesName = "Ultra Series") Or (MyWindow.SeriesName = "Heritage Series") Then
                ' The instruction list gathers back-end name and answer display name pairs. These
                ' pairs are the only input to the part lookup.
                Dim piBOMListInstructions As New TormeVex.MultilevelBomInstructionList
                Dim mrDataTable As DataTable
                Dim mi_levels As Integer
                Dim mstrPartDescription As String
                ' Four levels are passed to the lookup. The description keeps None - Special Order
                ' unless the lookup returns a usable code.
                mi_levels = 4
                mstrPartDescription = "None - Special Order"

                'loop through the groups on the window to see if any questions are filtered on
                'these are filtered out of the groups to create the bill of materials instruction
                'the grille question has a special rule so its group is not evaluated
                For Each piGroup As WeltaRia.QuestionGroup In MyWindow.QuestionGroups
                    ' Only these five window groups contribute. Groups with other names are
                    ' skipped entirely.
                    Select Case piGroup.Name
                        'only these groups are considered
                        Case "Performance", "Unit", "Glass", "Species-Finish-Color", "Hardware-Accessories"
                            For Each piQuest As WeltaRia.Question In piGroup.Questions
                                'when filtering out questions in tabletops we need only add
                                'the questions to the instruction list
                                If piQuest.Visible Then
                                    If piQuest.CurrentAnswer IsNot Nothing Then
                                        If piQuest.CurrentAnswer.Visible Then
                                            piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction(piQuest.BackendName, piQuest.CurrentAnswer.DisplayName))
                                        End If
                                    End If
                                End If
                            Next
                    End Select
                Next
                'window level dimensions are not part of the groups so they need to be evaluated
                'the call dimensions are brought in when you filter either by width or height on the top of
                'tabletop windows
                'All other dimensions are locked and invisible
                If CSSharedFunctions.CC_IsTabletopDisplayFromOption(MyWindow) Then
                    ' Dimensions and grille details are added only for tabletop displays from
                    ' option. Corner sections use the group answers and wrapping answers alone.
                    For Each piDim As WeltaRia.Dimension In MyWindow.Dimensions
                        Select Case piDim.BackendName
                            ' Only the two call dimensions are considered. They are added with the
                            ' same visible-answer test as the questions.
                            Case "Call Width", "Call Height"
                                If piDim.Visible Then
                                    If piDim.CurrentAnswer IsNot Nothing Then
                                        If piDim.CurrentAnswer.Visible Then
                                            piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction(piDim.BackendName, piDim.CurrentAnswer.DisplayName))
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                    'grilles can be changed in other groups so they can't be evaluated with
                    'the other groups. If grillapp is visible then grilleapp, barsize, secondary barsize, internal spacers
                    'must be evaluated.  Also visible dark bar is added.
                    If Not MyWindow.Grilleapp Is Nothing Then
                        If MyWindow.Grilleapp.Visible Then
                            ' Lite Divisions is added whenever the grille application is visible,
                            ' even when its display name is None. The pattern and bar questions
                            ' are added only otherwise.
                            piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction("Lite Divisions", MyWindow.Grilleapp.DisplayName))
                            If MyWindow.Grilleapp.DisplayName <> "None" Then
                                If Not MyWindow.Grillepattern Is Nothing Then
                                    If MyWindow.Grillepattern.Visible Then
                                        ' The grid pattern is added using its ToString text rather
                                        ' than a display name.
                                        piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction("Grid Pattern", MyWindow.Grillepattern.ToString))
                                    End If
                                End If
                                ' Only three grille questions are considered, and each passes the
                                ' same visible-answer test.
                                For Each piQuest As WeltaRia.Question In MyWindow.Grilleapp.Questions
                                    Select Case piQuest.BackendName
                                        Case "Bar Size", "Second Bar Size", "Internal Spacers"
                                            If piQuest.Visible Then
                                                If piQuest.CurrentAnswer IsNot Nothing Then
                                                    If piQuest.CurrentAnswer.Visible Then
                                                        piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction(piQuest.BackendName, piQuest.CurrentAnswer.DisplayName))
                                                    End If
                                                End If
                                            End If
                                    End Select
                                Next
                                'there is a rule that makes it so if the Grille Division Type is set to none then the lower number wide and high fields are 0
                                'these questions are at the glass level so we must loop through the glass to check their filtering
                                For Each piGlass As WeltaRia.Glass In MyWindow.glass
                                    'the glass has a questiongroup in it for all the questions not to be confused with the
                                    'questiongroup of the same name
                                    For Each piQuest As WeltaRia.Question In piGlass.Questions
                                        ' Each glass pane's own questions are examined, so a
                                        ' window with several panes can add several instructions
                                        ' with the same name.
                                        Select Case piQuest.BackendName
                                            Case "Number Wide", "Number High", "Grille Division Type"
                                                If piQuest.Visible Then
                                                    If piQuest.CurrentAnswer IsNot Nothing Then
                                                        If piQuest.CurrentAnswer.Visible Then
                                                            Dim mbAddToInstructions As Object
                                                            ' The flag is declared as Object but holds only
                                                            ' False or True. When True, it means the instruction
                                                            ' is skipped.
                                                            mbAddToInstructions = False
                                                            'this is for when lower number wide and high is visible and the lower number wide and high is zero
                                                            If piQuest.DisplayName = "Lower Number Wide" Or piQuest.DisplayName = "Lower Number High" Then
                                                                If Not piGlass.Questions("Grille Division Type") Is Nothing Then
                                                                    If Not piGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                                                        If piGlass.Questions("Grille Division Type").CurrentAnswer.DisplayName = "None" Then
                                                                            mbAddToInstructions = True
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                            'this is for all other cases adding their filtered answers
                                                            If Not mbAddToInstructions Then
                                                                ' These pane instructions use the question's display
                                                                ' name, while every other instruction uses the
                                                                ' back-end name.
                                                                piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction(piQuest.DisplayName, piQuest.CurrentAnswer.DisplayName))
                                                            End If

                                                        End If
                                                    End If
                                                End If
                                        End Select
                                    Next
                                Next
                            End If
                        End If
                    End If
                End If

                'now we go through the wrapping group question info and wrap them into the BOMInstructionlist
                If Not MyWindow.ParentWrapping Is Nothing Then
                    For Each piGroup As WeltaRia.QuestionGroup In MyWindow.ParentWrapping.QuestionGroups
                        Select Case piGroup.Name
                            ' Wrapping answers come from two groups. The Stock Display Part Number
                            ' question itself is excluded, so its earlier value never feeds the
                            ' lookup that sets it.
                            Case "Casing-Jambs-Trim", "Miscellaneous"
                                For Each piQuest As WeltaRia.Question In piGroup.Questions
                                    If ((piQuest.Visible) And (piQuest.DisplayName <> "Stock Display Part Number")) Then
                                        If piQuest.CurrentAnswer IsNot Nothing Then
                                            If piQuest.CurrentAnswer.Visible Then
                                                piBOMListInstructions.Add(New TormeVex.MultilevelBomInstruction(piQuest.BackendName, piQuest.CurrentAnswer.DisplayName))
                                            End If
                                        End If
                                    End If
                                Next
                        End Select
                    Next
                End If
                'run the bom instructions through BOM_GetPartByInstructions, if we get a row back from mrDataTable 
                'then we have found a part
                mrDataTable = CSSharedFunctions.BOM_GetPartByInstructions(LibraryObject, mi_levels, piBOMListInstructions)
                ' When the lookup returns no table or no rows, the default description is kept.
                If mrDataTable IsNot Nothing Then
                    For Each mrDataRow As DataRow In mrDataTable.Rows
                        If mrDataRow IsNot Nothing Then
                            ' Only the first non-Nothing row is examined. If its Code is DBNull,
                            ' the loop still exits and the default description stays.
                            If mrDataRow("Code") IsNot Nothing AndAlso IsDBNull(mrDataRow("Code")) = False Then
                                mstrPartDescription = mrDataRow("Code").ToString
                            End If
                            Exit For
                        End If
                    Next
                End If
                If mrDataTable IsNot Nothing Then
                    ' The table is disposed once its code has been copied into a string.
                    mrDataTable.Dispose()
                End If
                'getting part is complete now see the explanation of why we aren't updating Stock Display Part Number in the release notes
                If MyWindow.ParentWrapping IsNot Nothing AndAlso MyWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing AndAlso MyWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing Then
                    ' The part number question is shown, overwritten and locked every time this
                    ' lookup runs. A failed lookup therefore writes None - Special Order.
                    MyWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible = True
                    MyWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue = mstrPartDescription
                    MyWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Locked = True
                End If
            End If
        End If
        ' End Logic
    End Sub

End Class
