' Binds named question groups, questions and dimensions of an AWindow to typed fields of the
' nested WindowInfo_PB7 class, then copies each found item's current answer or numeric value into
' a matching QV or DV field. The constructor stores the window and then runs the initializers in a
' fixed order, ending with InitDimensions. Each question initializer first looks up its group on
' the window itself. It then searches the parent window for any question still unset, and only
' after that reads answers, so a question found in either place yields a value. GrilleAppInfo_PB7
' pairs questions with answers in the same way for an AGrilleApp and keeps an integer copied from
' it.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class WindowInfo_PB7

        ''' <summary>
        ''' Resolves the fourteen questions of the "Component Parts" group in three passes. It looks
        ''' them up directly in the window's own group, then searches the parent window for any that
        ''' are still Nothing, then copies each resolved question's answer into its QV field.
        ''' Quantity is the only numeric question here, so it is read through CurrentFloatValue, and
        ''' the others store CurrentAnswerBackendName.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions6()
            ' Without a window nothing can be looked up, so returning here leaves every field of
            ' this group unassigned by this call.
            If oWindow Is Nothing Then Exit Sub
            ' The group reference is kept as a field and also used below. When it is Nothing, the
            ' direct lookups are skipped and every question depends on the parent-window search.
            Group46_ComponentParts = oWindow.QuestionGroups.Item("Component Parts")
            If Group46_ComponentParts IsNot Nothing Then

                ' Each question is fetched by the display name inside the quotes, not by the field
                ' name. Renaming a question therefore means editing this literal and the matching
                ' literal in the FindQuestion call below.
                Q47_ComponentParts_ComponentProfile = Group46_ComponentParts.Questions.Item("Component Profile")
                Q48_ComponentParts_PartCategory = Group46_ComponentParts.Questions.Item("Part Category")
                Q49_ComponentParts_QuantityFreeNumeric = Group46_ComponentParts.Questions.Item("Quantity")
                Q50_ComponentParts_BackbandApplied = Group46_ComponentParts.Questions.Item("Backband Applied")
                Q51_ComponentParts_BackbevelCasing = Group46_ComponentParts.Questions.Item("Backbevel Casing")
                Q53_ComponentParts_ForRadiusGeometricUnit = Group46_ComponentParts.Questions.Item("For Radius/Geometric Unit")
                Q54_ComponentParts_Species = Group46_ComponentParts.Questions.Item("Species")
                Q62_ComponentParts_Color = Group46_ComponentParts.Questions.Item("Color")
                Q63_ComponentParts_WoodPanelInsertProfile = Group46_ComponentParts.Questions.Item("Wood Panel Insert Profile")
                Q72_ComponentParts_ComponentProduct = Group46_ComponentParts.Questions.Item("Component Product")
                Q152_ComponentParts_KeyedAlike = Group46_ComponentParts.Questions.Item("Keyed Alike")
                Q224_ComponentParts_Location = Group46_ComponentParts.Questions.Item("Location")
                Q247_ComponentParts_ComponentSeries = Group46_ComponentParts.Questions.Item("Component Series")
                Q283_ComponentParts_InsertBeadProfile = Group46_ComponentParts.Questions.Item("Insert Bead Profile")

            End If
            ' The parent fallback runs only for fields the direct pass left as Nothing, so a
            ' question present in this window wins over one of the same name in the parent.
            ' tempGroup is a throwaway shared by every call in this block, and its value is never
            ' read afterwards.
            If oWindow.ParentWindow IsNot Nothing Then
                Dim tempGroup As QuestionGroup = Nothing
                ' Example: if this window has no "Component Parts" group, Q47 is still Nothing
                ' here, and the parent is searched with both the group name and the question name.
                If Q47_ComponentParts_ComponentProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Component Profile", tempGroup, Q47_ComponentParts_ComponentProfile)
                If Q48_ComponentParts_PartCategory Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Part Category", tempGroup, Q48_ComponentParts_PartCategory)
                If Q49_ComponentParts_QuantityFreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Quantity", tempGroup, Q49_ComponentParts_QuantityFreeNumeric)
                If Q50_ComponentParts_BackbandApplied Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Backband Applied", tempGroup, Q50_ComponentParts_BackbandApplied)
                If Q51_ComponentParts_BackbevelCasing Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Backbevel Casing", tempGroup, Q51_ComponentParts_BackbevelCasing)
                If Q53_ComponentParts_ForRadiusGeometricUnit Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "For Radius/Geometric Unit", tempGroup, Q53_ComponentParts_ForRadiusGeometricUnit)
                If Q54_ComponentParts_Species Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Species", tempGroup, Q54_ComponentParts_Species)
                If Q62_ComponentParts_Color Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Color", tempGroup, Q62_ComponentParts_Color)
                If Q63_ComponentParts_WoodPanelInsertProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Wood Panel Insert Profile", tempGroup, Q63_ComponentParts_WoodPanelInsertProfile)
                If Q72_ComponentParts_ComponentProduct Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Component Product", tempGroup, Q72_ComponentParts_ComponentProduct)
                If Q152_ComponentParts_KeyedAlike Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Keyed Alike", tempGroup, Q152_ComponentParts_KeyedAlike)
                If Q224_ComponentParts_Location Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Location", tempGroup, Q224_ComponentParts_Location)
                If Q247_ComponentParts_ComponentSeries Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Component Series", tempGroup, Q247_ComponentParts_ComponentSeries)
                If Q283_ComponentParts_InsertBeadProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Insert Bead Profile", tempGroup, Q283_ComponentParts_InsertBeadProfile)
            End If
            ' Answers are read only after both lookup passes, so a question found solely in the
            ' parent still gets its QV value. Moving this block above the fallback would leave
            ' such values unset. Each QV field holds the answer as read at this moment and does
            ' not follow later edits to the question.
            If Q47_ComponentParts_ComponentProfile IsNot Nothing Then
                QV47_ComponentParts_ComponentProfileAnswer = Q47_ComponentParts_ComponentProfile.CurrentAnswerBackendName
            End If
            If Q48_ComponentParts_PartCategory IsNot Nothing Then
                QV48_ComponentParts_PartCategoryAnswer = Q48_ComponentParts_PartCategory.CurrentAnswerBackendName
            End If
            ' Quantity is a free numeric entry, so its value is taken as a float rather than an
            ' answer name. If the question was not found, QV49 is not assigned.
            If Q49_ComponentParts_QuantityFreeNumeric IsNot Nothing Then
                QV49_ComponentParts_QuantityFloatValue = Q49_ComponentParts_QuantityFreeNumeric.CurrentFloatValue
            End If
            If Q50_ComponentParts_BackbandApplied IsNot Nothing Then
                QV50_ComponentParts_BackbandAppliedAnswer = Q50_ComponentParts_BackbandApplied.CurrentAnswerBackendName
            End If
            If Q51_ComponentParts_BackbevelCasing IsNot Nothing Then
                QV51_ComponentParts_BackbevelCasingAnswer = Q51_ComponentParts_BackbevelCasing.CurrentAnswerBackendName
            End If
            If Q53_ComponentParts_ForRadiusGeometricUnit IsNot Nothing Then
                QV53_ComponentParts_ForRadiusGeometricUnitAnswer = Q53_ComponentParts_ForRadiusGeometricUnit.CurrentAnswerBackendName
            End If
            If Q54_ComponentParts_Species IsNot Nothing Then
                QV54_ComponentParts_SpeciesAnswer = Q54_ComponentParts_Species.CurrentAnswerBackendName
            End If
            If Q62_ComponentParts_Color IsNot Nothing Then
                QV62_ComponentParts_ColorAnswer = Q62_ComponentParts_Color.CurrentAnswerBackendName
            End If
            If Q63_ComponentParts_WoodPanelInsertProfile IsNot Nothing Then
                QV63_ComponentParts_WoodPanelInsertProfileAnswer = Q63_ComponentParts_WoodPanelInsertProfile.CurrentAnswerBackendName
            End If
            If Q72_ComponentParts_ComponentProduct IsNot Nothing Then
                QV72_ComponentParts_ComponentProductAnswer = Q72_ComponentParts_ComponentProduct.CurrentAnswerBackendName
            End If
            If Q152_ComponentParts_KeyedAlike IsNot Nothing Then
                QV152_ComponentParts_KeyedAlikeAnswer = Q152_ComponentParts_KeyedAlike.CurrentAnswerBackendName
            End If
            If Q224_ComponentParts_Location IsNot Nothing Then
                QV224_ComponentParts_LocationAnswer = Q224_ComponentParts_Location.CurrentAnswerBackendName
            End If
            If Q247_ComponentParts_ComponentSeries IsNot Nothing Then
                QV247_ComponentParts_ComponentSeriesAnswer = Q247_ComponentParts_ComponentSeries.CurrentAnswerBackendName
            End If
            If Q283_ComponentParts_InsertBeadProfile IsNot Nothing Then
                QV283_ComponentParts_InsertBeadProfileAnswer = Q283_ComponentParts_InsertBeadProfile.CurrentAnswerBackendName
            End If

        End Sub
        ''' <summary>
        ''' Applies the same local-then-parent-then-read order to the two questions of "Extrusion
        ''' Component Parts".
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions7()
            If oWindow Is Nothing Then Exit Sub
            Group57_ExtrusionComponentParts = oWindow.QuestionGroups.Item("Extrusion Component Parts")
            If Group57_ExtrusionComponentParts IsNot Nothing Then

                ' A "Color" question is also looked up under two other group names in this class.
                ' Each one gets its own field because every lookup is keyed by the group name as
                ' well as the question name.
                Q58_ExtrusionComponentParts_Radius = Group57_ExtrusionComponentParts.Questions.Item("Radius")
                Q59_ExtrusionComponentParts_Color = Group57_ExtrusionComponentParts.Questions.Item("Color")

            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim tempGroup As QuestionGroup = Nothing
                If Q58_ExtrusionComponentParts_Radius Is Nothing Then oWindow.ParentWindow.FindQuestion("Extrusion Component Parts", "Radius", tempGroup, Q58_ExtrusionComponentParts_Radius)
                If Q59_ExtrusionComponentParts_Color Is Nothing Then oWindow.ParentWindow.FindQuestion("Extrusion Component Parts", "Color", tempGroup, Q59_ExtrusionComponentParts_Color)
            End If
            If Q58_ExtrusionComponentParts_Radius IsNot Nothing Then
                QV58_ExtrusionComponentParts_RadiusAnswer = Q58_ExtrusionComponentParts_Radius.CurrentAnswerBackendName
            End If
            If Q59_ExtrusionComponentParts_Color IsNot Nothing Then
                QV59_ExtrusionComponentParts_ColorAnswer = Q59_ExtrusionComponentParts_Color.CurrentAnswerBackendName
            End If

        End Sub
        ''' <summary>
        ''' Single-question form of the same pattern, for the "Vinyl Extrusion Component Parts"
        ''' group.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions8()
            If oWindow Is Nothing Then Exit Sub
            Group60_VinylExtrusionComponentParts = oWindow.QuestionGroups.Item("Vinyl Extrusion Component Parts")
            If Group60_VinylExtrusionComponentParts IsNot Nothing Then

                Q61_VinylExtrusionComponentParts_Color = Group60_VinylExtrusionComponentParts.Questions.Item("Color")

            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim tempGroup As QuestionGroup = Nothing
                If Q61_VinylExtrusionComponentParts_Color Is Nothing Then oWindow.ParentWindow.FindQuestion("Vinyl Extrusion Component Parts", "Color", tempGroup, Q61_VinylExtrusionComponentParts_Color)
            End If
            If Q61_VinylExtrusionComponentParts_Color IsNot Nothing Then
                QV61_VinylExtrusionComponentParts_ColorAnswer = Q61_VinylExtrusionComponentParts_Color.CurrentAnswerBackendName
            End If

        End Sub
        ''' <summary>
        ''' Resolves the three "Internal Use" questions, searching this window first and then the
        ''' parent window, and stores their backend answer names.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions9()
            If oWindow Is Nothing Then Exit Sub
            Group64_InternalUse = oWindow.QuestionGroups.Item("Internal Use")
            If Group64_InternalUse IsNot Nothing Then

                ' Only the quoted names matter for lookup. The numbers in the field names have no
                ' effect on which question is found.
                Q65_InternalUse_ApproveSizeLimitations = Group64_InternalUse.Questions.Item("Approve Size Limitations")
                Q66_InternalUse_CustomUnitApproval = Group64_InternalUse.Questions.Item("Custom Unit Approval")
                Q268_InternalUse_OrderChange = Group64_InternalUse.Questions.Item("Order Change")

            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim tempGroup As QuestionGroup = Nothing
                If Q65_InternalUse_ApproveSizeLimitations Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Approve Size Limitations", tempGroup, Q65_InternalUse_ApproveSizeLimitations)
                If Q66_InternalUse_CustomUnitApproval Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Custom Unit Approval", tempGroup, Q66_InternalUse_CustomUnitApproval)
                If Q268_InternalUse_OrderChange Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Order Change", tempGroup, Q268_InternalUse_OrderChange)
            End If
            If Q65_InternalUse_ApproveSizeLimitations IsNot Nothing Then
                QV65_InternalUse_ApproveSizeLimitationsAnswer = Q65_InternalUse_ApproveSizeLimitations.CurrentAnswerBackendName
            End If
            If Q66_InternalUse_CustomUnitApproval IsNot Nothing Then
                QV66_InternalUse_CustomUnitApprovalAnswer = Q66_InternalUse_CustomUnitApproval.CurrentAnswerBackendName
            End If
            If Q268_InternalUse_OrderChange IsNot Nothing Then
                QV268_InternalUse_OrderChangeAnswer = Q268_InternalUse_OrderChange.CurrentAnswerBackendName
            End If

        End Sub
        ''' <summary>
        ''' Resolves the single question of the "PTAC" group, falling back to the parent window, and
        ''' keeps its backend answer name.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions10()
            If oWindow Is Nothing Then Exit Sub
            Group104_PTAC = oWindow.QuestionGroups.Item("PTAC")
            If Group104_PTAC IsNot Nothing Then

                Q105_PTAC_PTACLouver = Group104_PTAC.Questions.Item("PTAC Louver")

            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim tempGroup As QuestionGroup = Nothing
                If Q105_PTAC_PTACLouver Is Nothing Then oWindow.ParentWindow.FindQuestion("PTAC", "PTAC Louver", tempGroup, Q105_PTAC_PTACLouver)
            End If
            If Q105_PTAC_PTACLouver IsNot Nothing Then
                QV105_PTAC_PTACLouverAnswer = Q105_PTAC_PTACLouver.CurrentAnswerBackendName
            End If

        End Sub
        ''' <summary>
        ''' Resolves the "Quantity" question of the "Part" group. Like Q49 it is numeric, so QV274
        ''' receives CurrentFloatValue. The same question name appears in two groups, and the group
        ''' name keeps the two fields apart.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions11()
            If oWindow Is Nothing Then Exit Sub
            Group273_Part = oWindow.QuestionGroups.Item("Part")
            If Group273_Part IsNot Nothing Then

                Q274_Part_QuantityFreeNumeric = Group273_Part.Questions.Item("Quantity")

            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim tempGroup As QuestionGroup = Nothing
                If Q274_Part_QuantityFreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Part", "Quantity", tempGroup, Q274_Part_QuantityFreeNumeric)
            End If
            If Q274_Part_QuantityFreeNumeric IsNot Nothing Then
                QV274_Part_QuantityFloatValue = Q274_Part_QuantityFreeNumeric.CurrentFloatValue
            End If

        End Sub

        ''' <summary>
        ''' Looks up seven named dimensions on this window only. Unlike the question initializers,
        ''' there is no parent-window fallback. A DV field is assigned only when its D field holds a
        ''' reference after FindDimension returns. Dimensions whose field names end in Free are read
        ''' through Value, and the others through CurrentAnswerBackendName.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitDimensions()
            If oWindow Is Nothing Then Exit Sub
            oWindow.FindDimension("Frame Width", D19_FrameWidthFree)
            If D19_FrameWidthFree IsNot Nothing Then
                DV19_FrameWidthValue = D19_FrameWidthFree.Value
            End If
            oWindow.FindDimension("Frame Height", D27_FrameHeightFree)
            If D27_FrameHeightFree IsNot Nothing Then
                DV27_FrameHeightValue = D27_FrameHeightFree.Value
            End If
            ' Sash Split is a choice rather than a measurement, so DV75 stores the backend answer
            ' name, not a number.
            oWindow.FindDimension("Sash Split", D75_SashSplit)
            If D75_SashSplit IsNot Nothing Then
                DV75_SashSplitAnswer = D75_SashSplit.CurrentAnswerBackendName
            End If
            oWindow.FindDimension("Bottom Bevel", D78_BottomBevel)
            If D78_BottomBevel IsNot Nothing Then
                DV78_BottomBevelAnswer = D78_BottomBevel.CurrentAnswerBackendName
            End If
            ' Individual Panel Height is numeric like the frame sizes, so DV154 takes Value.
            oWindow.FindDimension("Individual Panel Height", D154_IndividualPanelHeightFree)
            If D154_IndividualPanelHeightFree IsNot Nothing Then
                DV154_IndividualPanelHeightValue = D154_IndividualPanelHeightFree.Value
            End If
            oWindow.FindDimension("Modify Window Stiles and Rails", D188_ModifyWindowStilesandRails)
            If D188_ModifyWindowStilesandRails IsNot Nothing Then
                DV188_ModifyWindowStilesandRailsAnswer = D188_ModifyWindowStilesandRails.CurrentAnswerBackendName
            End If
            oWindow.FindDimension("Extend Jambliner", D272_ExtendJambliner)
            If D272_ExtendJambliner IsNot Nothing Then
                DV272_ExtendJamblinerAnswer = D272_ExtendJambliner.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' Stores the window first, because every initializer shown here exits at once when oWindow
        ''' is Nothing. Calling them before this assignment would leave their fields unassigned.
        ''' Passing Nothing as the window produces an object whose group, question and dimension
        ''' fields are never assigned by these methods.
        ''' </summary>
        <JitInPKCachingAttribute()> Public Sub New(ByVal oWindow As AWindow)
            Me.oWindow = oWindow
            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
            InitQuestions4()
            InitQuestions5()
            ' InitQuestions6 through InitQuestions11 each write only the fields of their own
            ' group, so their order relative to one another does not change the result.
            InitQuestions6()
            InitQuestions7()
            InitQuestions8()
            InitQuestions9()
            InitQuestions10()
            InitQuestions11()
            InitDimensions()
        End Sub
    End Class

    Partial Private Class GrilleAppInfo_PB7
        ''' <summary>
        ''' InitOtherFields reads from this field and does nothing while it is Nothing.
        ''' </summary>
        Public ga As AGrilleApp
        ''' <summary>
        ''' Receives a copy of ga.GAI in InitOtherFields. If that method runs while ga is Nothing,
        ''' this stays at the Integer default of 0.
        ''' </summary>
        Public iGAI As Integer
        ''' <summary>
        ''' Each Q field holds a Question, and the QV field after it holds that question's backend
        ''' answer name, the same pairing used in the window info class.
        ''' </summary>
        Public Q261_ga_BarSize As Question
        Public QV261_ga_BarSizeAnswer As String
        Public Q262_ga_SecondBarSize As Question
        Public QV262_ga_SecondBarSizeAnswer As String
        Public Q276_ga_BarProfileInterior As Question
        Public QV276_ga_BarProfileInteriorAnswer As String

        ''' <summary>
        ''' Copies ga.GAI into iGAI so later reads need not go through ga. The guard makes a call
        ''' made before ga is set do nothing and leave iGAI unchanged.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitOtherFields()
            If ga Is Nothing Then Exit Sub
            iGAI = ga.GAI
        End Sub
    End Class

End Class
