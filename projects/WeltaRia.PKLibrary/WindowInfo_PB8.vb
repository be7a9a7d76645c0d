' Builds a snapshot of a window's configuration: the constructor stores the window and then runs
' the field initializers in a fixed sequence. Each initializer resolves named question groups,
' questions or dimensions into fields and copies their current answers into plain value fields. A
' question is first sought in the window's own group and, when not found there, on the parent
' window through FindQuestion, so a child window can inherit answers its parent holds. Dimensions
' are looked up only on the window itself. Each initializer returns at once when the window is
' Nothing, leaving its fields at their defaults.
Imports System.Windows
Imports System.Math
Imports System.text
Imports WeltaRia.DataAccess

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class WindowInfo_PB8


        ''' <summary>
        ''' Resolves the fourteen questions of the Component Parts group. When the group lookup
        ''' gives Nothing, none of them is set in the first pass and all fourteen fall through to
        ''' the parent search below.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitQuestions6()
            If oWindow Is Nothing Then Return
            ' The group reference is stored even when it is Nothing and is never replaced by the
            ' parent's group later, so Group46_ComponentParts reflects only the window's own
            ' group.
            Group46_ComponentParts = oWindow.QuestionGroups("Component Parts")
            If Group46_ComponentParts IsNot Nothing Then
                ' Questions are looked up by display name within their group, so a name such as
                ' Color or Quantity resolves to different questions in different groups.
                Q47_ComponentParts_ComponentProfile = Group46_ComponentParts.Questions("Component Profile")
                Q48_ComponentParts_PartCategory = Group46_ComponentParts.Questions("Part Category")
                Q49_ComponentParts_QuantityFreeNumeric = Group46_ComponentParts.Questions("Quantity")
                Q50_ComponentParts_BackbandApplied = Group46_ComponentParts.Questions("Backband Applied")
                Q51_ComponentParts_BackbevelCasing = Group46_ComponentParts.Questions("Backbevel Casing")
                Q53_ComponentParts_ForRadiusGeometricUnit = Group46_ComponentParts.Questions("For Radius/Geometric Unit")
                Q54_ComponentParts_Species = Group46_ComponentParts.Questions("Species")
                Q62_ComponentParts_Color = Group46_ComponentParts.Questions("Color")
                Q63_ComponentParts_WoodPanelInsertProfile = Group46_ComponentParts.Questions("Wood Panel Insert Profile")
                Q72_ComponentParts_ComponentProduct = Group46_ComponentParts.Questions("Component Product")
                Q152_ComponentParts_KeyedAlike = Group46_ComponentParts.Questions("Keyed Alike")
                Q224_ComponentParts_Location = Group46_ComponentParts.Questions("Location")
                Q247_ComponentParts_ComponentSeries = Group46_ComponentParts.Questions("Component Series")
                Q283_ComponentParts_InsertBeadProfile = Group46_ComponentParts.Questions("Insert Bead Profile")
            End If
            ' Fallback pass: only questions still Nothing are searched on the parent window, so a
            ' question the window has itself wins over the parent's. Example: if the window's
            ' group has Species but not Color, only Color is fetched from the parent.
            If oWindow.ParentWindow IsNot Nothing Then
                ' GroupTemp only receives the group found alongside each question; it is reused by
                ' all the calls below and never read afterwards.
                Dim GroupTemp As QuestionGroup = Nothing
                ' FindQuestion is handed the field itself as its last argument, and the tests
                ' below read that same field, so a match on the parent lands where a local match
                ' would have.
                If Q47_ComponentParts_ComponentProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Component Profile", GroupTemp, Q47_ComponentParts_ComponentProfile)
                If Q48_ComponentParts_PartCategory Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Part Category", GroupTemp, Q48_ComponentParts_PartCategory)
                If Q49_ComponentParts_QuantityFreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Quantity", GroupTemp, Q49_ComponentParts_QuantityFreeNumeric)
                If Q50_ComponentParts_BackbandApplied Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Backband Applied", GroupTemp, Q50_ComponentParts_BackbandApplied)
                If Q51_ComponentParts_BackbevelCasing Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Backbevel Casing", GroupTemp, Q51_ComponentParts_BackbevelCasing)
                If Q53_ComponentParts_ForRadiusGeometricUnit Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "For Radius/Geometric Unit", GroupTemp, Q53_ComponentParts_ForRadiusGeometricUnit)
                If Q54_ComponentParts_Species Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Species", GroupTemp, Q54_ComponentParts_Species)
                If Q62_ComponentParts_Color Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Color", GroupTemp, Q62_ComponentParts_Color)
                If Q63_ComponentParts_WoodPanelInsertProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Wood Panel Insert Profile", GroupTemp, Q63_ComponentParts_WoodPanelInsertProfile)
                If Q72_ComponentParts_ComponentProduct Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Component Product", GroupTemp, Q72_ComponentParts_ComponentProduct)
                If Q152_ComponentParts_KeyedAlike Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Keyed Alike", GroupTemp, Q152_ComponentParts_KeyedAlike)
                If Q224_ComponentParts_Location Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Location", GroupTemp, Q224_ComponentParts_Location)
                If Q247_ComponentParts_ComponentSeries Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Component Series", GroupTemp, Q247_ComponentParts_ComponentSeries)
                If Q283_ComponentParts_InsertBeadProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Component Parts", "Insert Bead Profile", GroupTemp, Q283_ComponentParts_InsertBeadProfile)
            End If
            ' Answers are copied only for questions found in either pass; a question that exists
            ' nowhere leaves its value field untouched, which after construction means its
            ' default. Quantity is the one question here read through CurrentFloatValue; all the
            ' others are cached as backend answer names.
            If Q47_ComponentParts_ComponentProfile IsNot Nothing Then QV47_ComponentParts_ComponentProfileAnswer = Q47_ComponentParts_ComponentProfile.CurrentAnswerBackendName
            If Q48_ComponentParts_PartCategory IsNot Nothing Then QV48_ComponentParts_PartCategoryAnswer = Q48_ComponentParts_PartCategory.CurrentAnswerBackendName
            If Q49_ComponentParts_QuantityFreeNumeric IsNot Nothing Then QV49_ComponentParts_QuantityFloatValue = Q49_ComponentParts_QuantityFreeNumeric.CurrentFloatValue
            If Q50_ComponentParts_BackbandApplied IsNot Nothing Then QV50_ComponentParts_BackbandAppliedAnswer = Q50_ComponentParts_BackbandApplied.CurrentAnswerBackendName
            If Q51_ComponentParts_BackbevelCasing IsNot Nothing Then QV51_ComponentParts_BackbevelCasingAnswer = Q51_ComponentParts_BackbevelCasing.CurrentAnswerBackendName
            If Q53_ComponentParts_ForRadiusGeometricUnit IsNot Nothing Then QV53_ComponentParts_ForRadiusGeometricUnitAnswer = Q53_ComponentParts_ForRadiusGeometricUnit.CurrentAnswerBackendName
            If Q54_ComponentParts_Species IsNot Nothing Then QV54_ComponentParts_SpeciesAnswer = Q54_ComponentParts_Species.CurrentAnswerBackendName
            If Q62_ComponentParts_Color IsNot Nothing Then QV62_ComponentParts_ColorAnswer = Q62_ComponentParts_Color.CurrentAnswerBackendName
            If Q63_ComponentParts_WoodPanelInsertProfile IsNot Nothing Then QV63_ComponentParts_WoodPanelInsertProfileAnswer = Q63_ComponentParts_WoodPanelInsertProfile.CurrentAnswerBackendName
            If Q72_ComponentParts_ComponentProduct IsNot Nothing Then QV72_ComponentParts_ComponentProductAnswer = Q72_ComponentParts_ComponentProduct.CurrentAnswerBackendName
            If Q152_ComponentParts_KeyedAlike IsNot Nothing Then QV152_ComponentParts_KeyedAlikeAnswer = Q152_ComponentParts_KeyedAlike.CurrentAnswerBackendName
            If Q224_ComponentParts_Location IsNot Nothing Then QV224_ComponentParts_LocationAnswer = Q224_ComponentParts_Location.CurrentAnswerBackendName
            If Q247_ComponentParts_ComponentSeries IsNot Nothing Then QV247_ComponentParts_ComponentSeriesAnswer = Q247_ComponentParts_ComponentSeries.CurrentAnswerBackendName
            If Q283_ComponentParts_InsertBeadProfile IsNot Nothing Then QV283_ComponentParts_InsertBeadProfileAnswer = Q283_ComponentParts_InsertBeadProfile.CurrentAnswerBackendName
        End Sub
        ''' <summary>
        ''' Same two-pass pattern for the Extrusion Component Parts group: own group first, then the
        ''' parent for whichever of Radius and Color is still missing.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitQuestions7()
            If oWindow Is Nothing Then Return
            Group57_ExtrusionComponentParts = oWindow.QuestionGroups("Extrusion Component Parts")
            If Group57_ExtrusionComponentParts IsNot Nothing Then
                Q58_ExtrusionComponentParts_Radius = Group57_ExtrusionComponentParts.Questions("Radius")
                Q59_ExtrusionComponentParts_Color = Group57_ExtrusionComponentParts.Questions("Color")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim GroupTemp As QuestionGroup = Nothing
                If Q58_ExtrusionComponentParts_Radius Is Nothing Then oWindow.ParentWindow.FindQuestion("Extrusion Component Parts", "Radius", GroupTemp, Q58_ExtrusionComponentParts_Radius)
                If Q59_ExtrusionComponentParts_Color Is Nothing Then oWindow.ParentWindow.FindQuestion("Extrusion Component Parts", "Color", GroupTemp, Q59_ExtrusionComponentParts_Color)
            End If
            ' Radius is cached as a backend answer name string like the choice questions, not
            ' through CurrentFloatValue as the Quantity questions are.
            If Q58_ExtrusionComponentParts_Radius IsNot Nothing Then QV58_ExtrusionComponentParts_RadiusAnswer = Q58_ExtrusionComponentParts_Radius.CurrentAnswerBackendName
            If Q59_ExtrusionComponentParts_Color IsNot Nothing Then QV59_ExtrusionComponentParts_ColorAnswer = Q59_ExtrusionComponentParts_Color.CurrentAnswerBackendName
        End Sub
        ''' <summary>
        ''' Resolves the single Color question of the Vinyl Extrusion Component Parts group; its
        ''' value field is separate from the two other Color fields, which come from different
        ''' groups and can hold different answers.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitQuestions8()
            If oWindow Is Nothing Then Return
            Group60_VinylExtrusionComponentParts = oWindow.QuestionGroups("Vinyl Extrusion Component Parts")
            If Group60_VinylExtrusionComponentParts IsNot Nothing Then
                Q61_VinylExtrusionComponentParts_Color = Group60_VinylExtrusionComponentParts.Questions("Color")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim GroupTemp As QuestionGroup = Nothing
                If Q61_VinylExtrusionComponentParts_Color Is Nothing Then oWindow.ParentWindow.FindQuestion("Vinyl Extrusion Component Parts", "Color", GroupTemp, Q61_VinylExtrusionComponentParts_Color)
            End If
            If Q61_VinylExtrusionComponentParts_Color IsNot Nothing Then QV61_VinylExtrusionComponentParts_ColorAnswer = Q61_VinylExtrusionComponentParts_Color.CurrentAnswerBackendName
        End Sub
        ''' <summary>
        ''' Resolves the three Internal Use questions with the same local-then-parent search; each
        ''' is cached only as its backend answer name.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitQuestions9()
            If oWindow Is Nothing Then Return
            Group64_InternalUse = oWindow.QuestionGroups("Internal Use")
            If Group64_InternalUse IsNot Nothing Then
                Q65_InternalUse_ApproveSizeLimitations = Group64_InternalUse.Questions("Approve Size Limitations")
                Q66_InternalUse_CustomUnitApproval = Group64_InternalUse.Questions("Custom Unit Approval")
                Q268_InternalUse_OrderChange = Group64_InternalUse.Questions("Order Change")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim GroupTemp As QuestionGroup = Nothing
                If Q65_InternalUse_ApproveSizeLimitations Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Approve Size Limitations", GroupTemp, Q65_InternalUse_ApproveSizeLimitations)
                If Q66_InternalUse_CustomUnitApproval Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Custom Unit Approval", GroupTemp, Q66_InternalUse_CustomUnitApproval)
                If Q268_InternalUse_OrderChange Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Order Change", GroupTemp, Q268_InternalUse_OrderChange)
            End If
            If Q65_InternalUse_ApproveSizeLimitations IsNot Nothing Then QV65_InternalUse_ApproveSizeLimitationsAnswer = Q65_InternalUse_ApproveSizeLimitations.CurrentAnswerBackendName
            If Q66_InternalUse_CustomUnitApproval IsNot Nothing Then QV66_InternalUse_CustomUnitApprovalAnswer = Q66_InternalUse_CustomUnitApproval.CurrentAnswerBackendName
            If Q268_InternalUse_OrderChange IsNot Nothing Then QV268_InternalUse_OrderChangeAnswer = Q268_InternalUse_OrderChange.CurrentAnswerBackendName
        End Sub
        ''' <summary>
        ''' Resolves PTAC Louver from the PTAC group, falling back to the parent window when the
        ''' window lacks the group or the question.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitQuestions10()
            If oWindow Is Nothing Then Return
            Group104_PTAC = oWindow.QuestionGroups("PTAC")
            If Group104_PTAC IsNot Nothing Then
                Q105_PTAC_PTACLouver = Group104_PTAC.Questions("PTAC Louver")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim GroupTemp As QuestionGroup = Nothing
                If Q105_PTAC_PTACLouver Is Nothing Then oWindow.ParentWindow.FindQuestion("PTAC", "PTAC Louver", GroupTemp, Q105_PTAC_PTACLouver)
            End If
            If Q105_PTAC_PTACLouver IsNot Nothing Then QV105_PTAC_PTACLouverAnswer = Q105_PTAC_PTACLouver.CurrentAnswerBackendName
        End Sub
        ''' <summary>
        ''' Resolves the Quantity question of the Part group. It shares its display name with the
        ''' Component Parts Quantity but has its own fields, and like that one it is cached through
        ''' CurrentFloatValue.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitQuestions11()
            If oWindow Is Nothing Then Return
            Group273_Part = oWindow.QuestionGroups("Part")
            If Group273_Part IsNot Nothing Then
                Q274_Part_QuantityFreeNumeric = Group273_Part.Questions("Quantity")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim GroupTemp As QuestionGroup = Nothing
                If Q274_Part_QuantityFreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Part", "Quantity", GroupTemp, Q274_Part_QuantityFreeNumeric)
            End If
            If Q274_Part_QuantityFreeNumeric IsNot Nothing Then QV274_Part_QuantityFloatValue = Q274_Part_QuantityFreeNumeric.CurrentFloatValue
        End Sub
        ''' <summary>
        ''' Dimensions are found by name on the window only; unlike the questions there is no
        ''' parent-window fallback, so when the window has no such dimension, the dimension field
        ''' and its value field stay unset.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Private Sub InitDimensions()
            If oWindow Is Nothing Then Return
            ' FindDimension is given the field itself, which is tested right after, so the call
            ' fills it when the dimension exists.
            oWindow.FindDimension("Frame Width", D19_FrameWidthFree)
            ' Frame Width, Frame Height and Individual Panel Height are cached through Value; the
            ' remaining four dimensions are cached as their backend answer name.
            If D19_FrameWidthFree IsNot Nothing Then DV19_FrameWidthValue = D19_FrameWidthFree.Value
            oWindow.FindDimension("Frame Height", D27_FrameHeightFree)
            If D27_FrameHeightFree IsNot Nothing Then DV27_FrameHeightValue = D27_FrameHeightFree.Value
            oWindow.FindDimension("Sash Split", D75_SashSplit)
            If D75_SashSplit IsNot Nothing Then DV75_SashSplitAnswer = D75_SashSplit.CurrentAnswerBackendName
            oWindow.FindDimension("Bottom Bevel", D78_BottomBevel)
            If D78_BottomBevel IsNot Nothing Then DV78_BottomBevelAnswer = D78_BottomBevel.CurrentAnswerBackendName
            oWindow.FindDimension("Individual Panel Height", D154_IndividualPanelHeightFree)
            If D154_IndividualPanelHeightFree IsNot Nothing Then DV154_IndividualPanelHeightValue = D154_IndividualPanelHeightFree.Value
            oWindow.FindDimension("Modify Window Stiles and Rails", D188_ModifyWindowStilesandRails)
            If D188_ModifyWindowStilesandRails IsNot Nothing Then DV188_ModifyWindowStilesandRailsAnswer = D188_ModifyWindowStilesandRails.CurrentAnswerBackendName
            oWindow.FindDimension("Extend Jambliner", D272_ExtendJambliner)
            If D272_ExtendJambliner IsNot Nothing Then DV272_ExtendJamblinerAnswer = D272_ExtendJambliner.CurrentAnswerBackendName
        End Sub

        ''' <summary>
        ''' Passing Nothing for the window is allowed: InitQuestions6 to InitQuestions11 and
        ''' InitDimensions each return early on a Nothing oWindow, so their fields keep their
        ''' defaults.
        ''' </summary>
        <WeltaRia.JitInPKCaching()> Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            ' The window must be stored before any initializer runs, since the initializers read
            ' oWindow rather than the constructor argument.
            Me.oWindow = oWindow
            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
            InitQuestions4()
            InitQuestions5()
            ' InitQuestions6 through InitQuestions11 each write their own set of group, question
            ' and value fields, so their order among themselves does not change what they cache.
            InitQuestions6()
            InitQuestions7()
            InitQuestions8()
            InitQuestions9()
            InitQuestions10()
            InitQuestions11()
            ' Dimensions are resolved last and read nothing the question initializers set.
            InitDimensions()
        End Sub

    End Class

End Class
