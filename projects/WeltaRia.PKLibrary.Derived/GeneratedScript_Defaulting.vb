' Applies fixed default answers to a window's configuration questions when the window's product
' type, base product type, location, series number, sub-unit type or sub-unit name match
' hard-coded rules. WindowQuestionDefaulting first lets the base class run its own defaulting. It
' then builds a WindowInfo_WND snapshot, which copies the window's classification values and looks
' up each needed Question by group and question name, falling back to the parent window when the
' window itself lacks it. Each rule sets the default and current answer together on the found
' question, skips any question that could not be resolved, and logs the assignment when debug
' history is enabled. Rules run top to bottom, so where two rules match the same question the
' later one leaves the final answer.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia

#Region " Questions and Answers Defaulting Code "

''' <summary>
''' Both overrides here call their base implementation before anything else, so the rules in this
''' class are layered on top of whatever the base setup already assigned.
''' </summary>
Public Class GeneratedScript_Defaulting
    Inherits NonCS_WindowsetInitialSetup

    ''' <summary>
    ''' Snapshot of one window, built once per WindowQuestionDefaulting call. The constructor copies
    ''' classification values and resolves question references, and after that the rules only read
    ''' these fields. A null window leaves every field at its initial value: the enum fields stay 0
    ''' and all group and question references stay Nothing.
    ''' </summary>
    Private Class WindowInfo_WND
        Public oWindow As AWindow

        ''' <summary>
        ''' These values are copied from the window at construction, so later changes to the window,
        ''' including answers set by the rules, are not reflected here.
        ''' </summary>
        Public iSeriesID As Integer
        Public iPType As ProductTypes = 0
        ''' <summary>
        ''' The hinging rules test this base product type, while the hardware rules test iPType
        ''' instead.
        ''' </summary>
        Public iBasePType As ProductTypes = 0
        Public iWinLoc As StandardWindowLocations = 0
        ''' <summary>
        ''' Only the Condition Information rule reads this name, comparing it against a literal.
        ''' </summary>
        Public sSUName As String
        Public iSUType As SubUnitTypes = 0

        'Group Declarations

        Public Group1_Unit As QuestionGroup

        ''' <summary>
        ''' The whole Hardware-Accessories group is held here so its nine questions can be read from
        ''' one lookup.
        ''' </summary>
        Public Group3_HardwareAccessories As QuestionGroup

        Public Group13_ConditionInformation As QuestionGroup

        'Question Variable Declarations

        Public Q2_Unit_Hinging As Question
        ''' <summary>
        ''' Each Question field stays Nothing when neither this window nor its parent yields the
        ''' question. Every rule in WindowQuestionDefaulting checks for that before assigning, so a
        ''' missing question turns its rule into a no-op.
        ''' </summary>
        Public Q4_HardwareAccessories_Boring As Question
        Public Q5_HardwareAccessories_StrikeType As Question
        Public Q6_HardwareAccessories_HingeColor As Question
        Public Q7_HardwareAccessories_SashPlough As Question
        Public Q8_HardwareAccessories_DeadlockBore As Question
        Public Q9_HardwareAccessories_DoorHardwareColor As Question
        Public Q10_HardwareAccessories_EdgeBore As Question
        Public Q11_HardwareAccessories_EdgeBoreSize As Question
        Public Q12_HardwareAccessories_AwningMultiPointHardware As Question
        Public Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects As Question


        ''' <summary>
        ''' Copies six classification values from the window so the rules can compare them as plain
        ''' fields.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitOtherFields()
            ' Without this guard the property reads below would fail on a null window. Each Init
            ' method repeats the same guard for the same reason.
            If (oWindow Is Nothing) Then Exit Sub
            iSeriesID = oWindow.SeriesID
            iPType = oWindow.ProductType
            iBasePType = oWindow.BaseProductType
            iWinLoc = oWindow.WindowLocation
            sSUName = oWindow.SubUnitName
            iSUType = oWindow.SubUnitType
        End Sub
        ''' <summary>
        ''' Resolves the single question the hinging rules need, first locally and then from the
        ''' parent window.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions1()
            If (oWindow Is Nothing) Then Exit Sub
            ' Looks up the group by its name. The code treats a Nothing result as a missing group
            ' and skips the question lookup.
            Group1_Unit = oWindow.QuestionGroups("Unit")
            If (Not (Group1_Unit Is Nothing)) Then
                Q2_Unit_Hinging = Group1_Unit.Questions("Hinging")
            End If
            ' The parent fallback runs only for questions that are still unresolved, so a question
            ' found on this window always takes precedence over the parent's.
            If (Not (oWindow.ParentWindow Is Nothing)) Then
                Dim q_parent_window_QuestionGroup As QuestionGroup = Nothing
                ' q_parent_window_QuestionGroup is passed so FindQuestion can supply the group
                ' alongside the question. Its value is not read afterwards.
                If (Q2_Unit_Hinging Is Nothing) Then oWindow.ParentWindow.FindQuestion("Unit", "Hinging", q_parent_window_QuestionGroup, Q2_Unit_Hinging)
            End If
        End Sub
        <JitInPKCaching()>
        Private Sub InitQuestions2()
            If (oWindow Is Nothing) Then Exit Sub
            ' The group and question names here must match the names the window's collections
            ' hold, including the hyphen and the spaces.
            Group3_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")
            If (Not (Group3_HardwareAccessories Is Nothing)) Then
                ' All nine hardware questions come from the same group, so if the group is
                ' missing, all nine are left for the parent fallback below.
                Q4_HardwareAccessories_Boring = Group3_HardwareAccessories.Questions("Boring")
                Q5_HardwareAccessories_StrikeType = Group3_HardwareAccessories.Questions("Strike Type")
                Q6_HardwareAccessories_HingeColor = Group3_HardwareAccessories.Questions("Hinge Color")
                Q7_HardwareAccessories_SashPlough = Group3_HardwareAccessories.Questions("Sash Plough")
                Q8_HardwareAccessories_DeadlockBore = Group3_HardwareAccessories.Questions("Deadlock Bore")
                Q9_HardwareAccessories_DoorHardwareColor = Group3_HardwareAccessories.Questions("Door Hardware Color")
                Q10_HardwareAccessories_EdgeBore = Group3_HardwareAccessories.Questions("Edge Bore")
                Q11_HardwareAccessories_EdgeBoreSize = Group3_HardwareAccessories.Questions("Edge Bore Size")
                Q12_HardwareAccessories_AwningMultiPointHardware = Group3_HardwareAccessories.Questions("Awning Multi-Point Hardware")
            End If
            If (Not (oWindow.ParentWindow Is Nothing)) Then
                ' One group variable is shared by all nine fallback calls. Any call may overwrite
                ' it, and that does no harm because only the question argument is used.
                Dim q_parent_window_QuestionGroup As QuestionGroup = Nothing
                If (Q4_HardwareAccessories_Boring Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Boring", q_parent_window_QuestionGroup, Q4_HardwareAccessories_Boring)
                If (Q5_HardwareAccessories_StrikeType Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Strike Type", q_parent_window_QuestionGroup, Q5_HardwareAccessories_StrikeType)
                If (Q6_HardwareAccessories_HingeColor Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hinge Color", q_parent_window_QuestionGroup, Q6_HardwareAccessories_HingeColor)
                If (Q7_HardwareAccessories_SashPlough Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Plough", q_parent_window_QuestionGroup, Q7_HardwareAccessories_SashPlough)
                If (Q8_HardwareAccessories_DeadlockBore Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Deadlock Bore", q_parent_window_QuestionGroup, Q8_HardwareAccessories_DeadlockBore)
                If (Q9_HardwareAccessories_DoorHardwareColor Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Door Hardware Color", q_parent_window_QuestionGroup, Q9_HardwareAccessories_DoorHardwareColor)
                If (Q10_HardwareAccessories_EdgeBore Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Edge Bore", q_parent_window_QuestionGroup, Q10_HardwareAccessories_EdgeBore)
                If (Q11_HardwareAccessories_EdgeBoreSize Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Edge Bore Size", q_parent_window_QuestionGroup, Q11_HardwareAccessories_EdgeBoreSize)
                If (Q12_HardwareAccessories_AwningMultiPointHardware Is Nothing) Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Awning Multi-Point Hardware", q_parent_window_QuestionGroup, Q12_HardwareAccessories_AwningMultiPointHardware)
            End If
        End Sub
        <JitInPKCaching()>
        Private Sub InitQuestions3()
            If (oWindow Is Nothing) Then Exit Sub
            Group13_ConditionInformation = oWindow.QuestionGroups("Condition Information")
            If (Not (Group13_ConditionInformation Is Nothing)) Then
                Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects = Group13_ConditionInformation.Questions("Factory Applied Finish Free from Defects")
            End If
            If (Not (oWindow.ParentWindow Is Nothing)) Then
                Dim q_parent_window_QuestionGroup As QuestionGroup = Nothing
                ' Runs only when the local lookup left the question unresolved, whether the group
                ' was missing or the question was absent from it.
                If (Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects Is Nothing) Then oWindow.ParentWindow.FindQuestion("Condition Information", "Factory Applied Finish Free from Defects", q_parent_window_QuestionGroup, Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects)
            End If
        End Sub

        <JitInPKCaching()>
        Public Sub New(ByVal oWindow As AWindow)
            ' The window must be stored before the Init calls because each one reads oWindow. The
            ' Init methods write disjoint fields, so their order relative to each other does not
            ' change the result.
            Me.oWindow = oWindow
            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the grille app reference passed to its constructor.
    ''' </summary>
    Private Class GrilleAppInfo_WND
        Public ga As AGrilleApp
        <JitInPKCaching()>
        Public Sub New(ByVal ga As AGrilleApp)
            Me.ga = ga
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the wrapping reference passed to its constructor.
    ''' </summary>
    Private Class WrapInfo_WND
        Public oWrap As AVSAWrapping
        <JitInPKCaching()>
        Public Sub New(ByVal oWrap As AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the windowset reference passed to its constructor.
    ''' </summary>
    Private Class WindowSetInfo_WND
        Public windowSet As AWindowset
        <JitInPKCaching()>
        Public Sub New(ByVal windowSet As AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the window reference. Unlike WindowInfo_WND, it copies no classification values
    ''' and resolves no questions.
    ''' </summary>
    Private Class WindowInfo_GAD
        Public oWindow As AWindow
        <JitInPKCaching()>
        Public Sub New(ByVal oWindow As AWindow)
            Me.oWindow = oWindow
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the grille app reference passed to its constructor.
    ''' </summary>
    Private Class GrilleAppInfo_GAD
        Public ga As AGrilleApp
        <JitInPKCaching()>
        Public Sub New(ByVal ga As AGrilleApp)
            Me.ga = ga
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the wrapping reference passed to its constructor.
    ''' </summary>
    Private Class WrapInfo_GAD
        Public oWrap As AVSAWrapping
        <JitInPKCaching()>
        Public Sub New(ByVal oWrap As AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the windowset reference passed to its constructor.
    ''' </summary>
    Private Class WindowSetInfo_GAD
        Public windowSet As AWindowset
        <JitInPKCaching()>
        Public Sub New(ByVal windowSet As AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class

    <JitInPKCaching()>
    Public Overrides Sub WindowQuestionDefaulting(ByVal SourceWindow As WeltaRia.AWindow)

        ' Runs the base defaulting first. Any answer it set on a question that a matching rule
        ' below covers is then replaced.
        MyBase.WindowQuestionDefaulting(SourceWindow)

        ' Returning here means WindowInfo_WND is never built for a null window, so that class's
        ' own null guards are not reached from this method.
        If (SourceWindow Is Nothing) Then Exit Sub
        Dim m_Window As AWindow = Nothing
        Dim m_Wrap As AVSAWrapping = Nothing
        Dim m_GA As AGrilleApp = Nothing
        m_Window = SourceWindow
        m_Wrap = SourceWindow.ParentWrapping
        m_GA = SourceWindow.Grilleapp
        ' History recording needs both the debug mode flag and the configuration permission. When
        ' this is False, answers are still assigned but nothing is logged.
        Dim b_IsQAHistoryOn As Boolean = If(DebugMode AndAlso ParadigmPlusAppConfig.CanViewQAScriptHistory, True, False)
        'This is used to track Assignments (AW) and Manditory State Changes (MCA) & Manditory State Changes using Keyword Changes (KW)


        Dim my_window_WindowSet As AWindowset = Nothing
        Dim my_window_WindowSetGroup As AWindowGroup = Nothing

        my_window_WindowSet = SourceWindow.ParentWindowset
        If (Not (my_window_WindowSet Is Nothing)) Then
            my_window_WindowSetGroup = my_window_WindowSet.ParentWindowGroup
        End If

        ' Built once. Every rule below reads classification values from this snapshot rather than
        ' from the window, and assigning answers does not refresh it.
        Dim winfo_Window As New WindowInfo_WND(m_Window)


        ' Reused for every rule's condition. Each rule overwrites it before testing, so no result
        ' carries over from one rule to the next.
        Dim cnd_bool As Boolean

        ' The hinging rules pair a base product type with a window location. Historic gets L, R
        ' and S for Left, Right and Top, and Special gets TL, TR and VH for the same three
        ' locations. Special has no Bottom or Center rule, so a Special window at Bottom keeps
        ' whatever Hinging answer it already had.
        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Historic AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Left)

        ' The rule needs both the condition and a resolved question, so a missing Hinging question
        ' makes it a no-op rather than an error.
        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                ' When the library configuration is available, its
                ' ApplyUnansweredInsteadOfDefaultAnswer setting is passed through. Otherwise the
                ' one-argument overload is used. Every rule in this method follows the same
                ' two-branch form.
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("L", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("L")
            End If
            If b_IsQAHistoryOn Then
                ' Each rule in this method passes its own distinct leading number, so a history
                ' entry shows which rule fired even when two rules write the same answer.
                Call SharedLibrary.AddQAScriptHistory(161, "Unit", "Hinging", "L", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Special AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Left)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("TL", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("TL")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(6350, "Unit", "Hinging", "TL", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Historic AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Right)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("R", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("R")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(162, "Unit", "Hinging", "R", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Special AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Right)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("TR", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("TR")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(6351, "Unit", "Hinging", "TR", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Historic AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Top)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("S", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("S")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(163, "Unit", "Hinging", "S", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Special AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Top)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("VH", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("VH")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(6352, "Unit", "Hinging", "VH", 0, "", m_Window)
            End If
        End If

        ' Historic Top, Bottom and Center all assign S, but they stay separate rules with separate
        ' history numbers: 163, 164 and 165.
        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Historic AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Bottom)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("S", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("S")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(164, "Unit", "Hinging", "S", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iBasePType = ProductTypes.Historic AndAlso winfo_Window.iWinLoc = StandardWindowLocations.Center)

        If cnd_bool AndAlso winfo_Window.Q2_Unit_Hinging IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("S", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q2_Unit_Hinging.SetDefaultAndCurrentAnswer("S")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(165, "Unit", "Hinging", "S", 0, "", m_Window)
            End If
        End If

        ' Series 36 splits on whether the product type is Storm. Non-Storm windows get the 2-3/8
        ' inch backset boring and Storm windows get None. The two conditions are complementary
        ' within the series, so at most one of them fires.
        cnd_bool = (winfo_Window.iPType <> ProductTypes.Storm AndAlso winfo_Window.iSeriesID = 36)

        If cnd_bool AndAlso winfo_Window.Q4_HardwareAccessories_Boring IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                ' The doubled quotes inside the literal are VB escapes, so the stored answer text
                ' contains a single double-quote character after each measurement.
                winfo_Window.Q4_HardwareAccessories_Boring.SetDefaultAndCurrentAnswer("2-1/8"" Face with 2-3/8"" Backset", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q4_HardwareAccessories_Boring.SetDefaultAndCurrentAnswer("2-1/8"" Face with 2-3/8"" Backset")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(1278, "Hardware-Accessories", "Boring", "2-1/8"" Face with 2-3/8"" Backset", 0, "", m_Window)
            End If
        End If

        cnd_bool = (winfo_Window.iPType = ProductTypes.Storm AndAlso winfo_Window.iSeriesID = 36)

        If cnd_bool AndAlso winfo_Window.Q4_HardwareAccessories_Boring IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q4_HardwareAccessories_Boring.SetDefaultAndCurrentAnswer("None", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q4_HardwareAccessories_Boring.SetDefaultAndCurrentAnswer("None")
            End If
            If b_IsQAHistoryOn Then
                ' This history call is still inside the rule's If block, so a Storm window whose
                ' Boring question was not found is not logged either.
                Call SharedLibrary.AddQAScriptHistory(18118, "Hardware-Accessories", "Boring", "None", 0, "", m_Window)
            End If
        End If

        ' Series 36 alone sets both Strike Type and Hinge Color. Each question is checked
        ' separately, so a missing Strike Type question does not stop the Hinge Color assignment.
        cnd_bool = (winfo_Window.iSeriesID = 36)

        If cnd_bool Then
            If winfo_Window.Q5_HardwareAccessories_StrikeType IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q5_HardwareAccessories_StrikeType.SetDefaultAndCurrentAnswer("Standard Strike Prep", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q5_HardwareAccessories_StrikeType.SetDefaultAndCurrentAnswer("Standard Strike Prep")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(1286, "Hardware-Accessories", "Strike Type", "Standard Strike Prep", 0, "", m_Window)
                End If
            End If
            If winfo_Window.Q6_HardwareAccessories_HingeColor IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q6_HardwareAccessories_HingeColor.SetDefaultAndCurrentAnswer("Satin Brass", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q6_HardwareAccessories_HingeColor.SetDefaultAndCurrentAnswer("Satin Brass")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(1287, "Hardware-Accessories", "Hinge Color", "Satin Brass", 0, "", m_Window)
                End If
            End If
        End If

        ' Slider windows in any series get the bottom-only sash plough answer.
        cnd_bool = (winfo_Window.iPType = ProductTypes.Slider)

        If cnd_bool AndAlso winfo_Window.Q7_HardwareAccessories_SashPlough IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q7_HardwareAccessories_SashPlough.SetDefaultAndCurrentAnswer("Bottom Sash Plough Only", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q7_HardwareAccessories_SashPlough.SetDefaultAndCurrentAnswer("Bottom Sash Plough Only")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(17200, "Hardware-Accessories", "Sash Plough", "Bottom Sash Plough Only", 0, "", m_Window)
            End If
        End If

        ' These chained checks form an OR over four product types. Each later test runs only when
        ' the earlier ones were False.
        cnd_bool = (winfo_Window.iPType = ProductTypes.FrenchNarrow)
        If Not cnd_bool Then cnd_bool = (winfo_Window.iPType = ProductTypes.FrenchWide)
        If Not cnd_bool Then cnd_bool = (winfo_Window.iPType = ProductTypes.FrenchMultiSash)
        If Not cnd_bool Then cnd_bool = (winfo_Window.iPType = ProductTypes.Bay)

        ' This block overrides the series 36 answers above for Hinge Color and Boring. For
        ' example, a FrenchWide window in series 36 first gets Satin Brass and the 2-3/8 inch
        ' backset. Because this block runs later, it ends with Solid Brass and the 2-3/4 inch
        ' backset.
        If cnd_bool Then
            If winfo_Window.Q6_HardwareAccessories_HingeColor IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q6_HardwareAccessories_HingeColor.SetDefaultAndCurrentAnswer("Solid Brass", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q6_HardwareAccessories_HingeColor.SetDefaultAndCurrentAnswer("Solid Brass")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(15369, "Hardware-Accessories", "Hinge Color", "Solid Brass", 0, "", m_Window)
                End If
            End If
            If winfo_Window.Q4_HardwareAccessories_Boring IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q4_HardwareAccessories_Boring.SetDefaultAndCurrentAnswer("2-1/8"" Face with 2-3/4"" Backset", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q4_HardwareAccessories_Boring.SetDefaultAndCurrentAnswer("2-1/8"" Face with 2-3/4"" Backset")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(15377, "Hardware-Accessories", "Boring", "2-1/8"" Face with 2-3/4"" Backset", 0, "", m_Window)
                End If
            End If
            ' Deadlock Bore is assigned only in this four-type block. Other product types leave it
            ' as it was.
            If winfo_Window.Q8_HardwareAccessories_DeadlockBore IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q8_HardwareAccessories_DeadlockBore.SetDefaultAndCurrentAnswer("No Deadlock Bore", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q8_HardwareAccessories_DeadlockBore.SetDefaultAndCurrentAnswer("No Deadlock Bore")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(15381, "Hardware-Accessories", "Deadlock Bore", "No Deadlock Bore", 0, "", m_Window)
                End If
            End If
        End If

        ' Requires both the sliding patio door product type and a stationary sub-unit type. Other
        ' sub-unit types of the same door are left unchanged.
        cnd_bool = (winfo_Window.iPType = ProductTypes.SlidingPatioDoor AndAlso winfo_Window.iSUType = SubUnitTypes.Stationary)

        If cnd_bool AndAlso winfo_Window.Q9_HardwareAccessories_DoorHardwareColor IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q9_HardwareAccessories_DoorHardwareColor.SetDefaultAndCurrentAnswer("Rustic Umber", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q9_HardwareAccessories_DoorHardwareColor.SetDefaultAndCurrentAnswer("Rustic Umber")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(64118, "Hardware-Accessories", "Door Hardware Color", "Rustic Umber", 0, "", m_Window)
            End If
        End If

        ' The same four-type test is repeated because the sliding patio door rule overwrote
        ' cnd_bool.
        cnd_bool = (winfo_Window.iPType = ProductTypes.FrenchNarrow)
        If Not cnd_bool Then cnd_bool = (winfo_Window.iPType = ProductTypes.FrenchWide)
        If Not cnd_bool Then cnd_bool = (winfo_Window.iPType = ProductTypes.FrenchMultiSash)
        If Not cnd_bool Then cnd_bool = (winfo_Window.iPType = ProductTypes.Bay)

        If cnd_bool Then
            ' Edge Bore and Edge Bore Size are set only by this block. Each is skipped on its own
            ' if its question was not resolved.
            If winfo_Window.Q10_HardwareAccessories_EdgeBore IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q10_HardwareAccessories_EdgeBore.SetDefaultAndCurrentAnswer("Mortise Bore", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q10_HardwareAccessories_EdgeBore.SetDefaultAndCurrentAnswer("Mortise Bore")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(15385, "Hardware-Accessories", "Edge Bore", "Mortise Bore", 0, "", m_Window)
                End If
            End If
            If winfo_Window.Q11_HardwareAccessories_EdgeBoreSize IsNot Nothing Then
                'Answer Always Assignment (AW)
                If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                    winfo_Window.Q11_HardwareAccessories_EdgeBoreSize.SetDefaultAndCurrentAnswer("1"" Edge Bore", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
                Else
                    winfo_Window.Q11_HardwareAccessories_EdgeBoreSize.SetDefaultAndCurrentAnswer("1"" Edge Bore")
                End If
                If b_IsQAHistoryOn Then
                    Call SharedLibrary.AddQAScriptHistory(15389, "Hardware-Accessories", "Edge Bore Size", "1"" Edge Bore", 0, "", m_Window)
                End If
            End If
        End If

        ' Only awning windows in series 32 get the no multi-point lock answer. Awnings in other
        ' series are untouched.
        cnd_bool = (winfo_Window.iPType = ProductTypes.Awning AndAlso winfo_Window.iSeriesID = 32)

        If cnd_bool AndAlso winfo_Window.Q12_HardwareAccessories_AwningMultiPointHardware IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q12_HardwareAccessories_AwningMultiPointHardware.SetDefaultAndCurrentAnswer("No Multi-Point Lock", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q12_HardwareAccessories_AwningMultiPointHardware.SetDefaultAndCurrentAnswer("No Multi-Point Lock")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(27426, "Hardware-Accessories", "Awning Multi-Point Hardware", "No Multi-Point Lock", 0, "", m_Window)
            End If
        End If

        ' If the sub-unit name is Nothing, VB string equality treats it as an empty string. The
        ' comparison is then simply False and the rule is skipped.
        cnd_bool = (winfo_Window.sSUName = "test")

        If cnd_bool AndAlso winfo_Window.Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects IsNot Nothing Then
            'Answer Always Assignment (AW)
            If LibraryObject IsNot Nothing AndAlso LibraryObject.ParadigmPlusAppConfig IsNot Nothing Then
                winfo_Window.Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects.SetDefaultAndCurrentAnswer("No", LibraryObject.ParadigmPlusAppConfig.ApplyUnansweredInsteadOfDefaultAnswer)
            Else
                winfo_Window.Q14_ConditionInformation_FactoryAppliedFinishFreefromDefects.SetDefaultAndCurrentAnswer("No")
            End If
            If b_IsQAHistoryOn Then
                Call SharedLibrary.AddQAScriptHistory(32084, "Condition Information", "Factory Applied Finish Free from Defects", "No", 0, "", m_Window)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds no grille-app rules of its own, so only the base implementation's defaulting applies to
    ''' grille apps.
    ''' </summary>
    <JitInPKCaching()>
    Public Overrides Sub GrilleAppDefaulting(ByVal SourceGA As WeltaRia.AGrilleApp)

        MyBase.GrilleAppDefaulting(SourceGA)

    End Sub
End Class
#End Region
