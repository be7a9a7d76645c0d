' Builds pricing-time snapshots of configured items. Each nested class takes a window, windowset
' or wrapping object, looks up named question groups and questions on it, and copies each found
' question's current answer into a plain field: the backend name as a String, or a Single for the
' numeric jamb depth. Constructors store the source object before calling the Init methods,
' because every Init method reads that field and returns at once when it is Nothing. For windows
' with a ParentWindow, a question not found on the window itself is searched for on the parent by
' group and question name, so the window's own question takes precedence. The QV fields keep the
' answers as they were when the Init methods ran, and later answer changes do not show in them
' unless those methods run again.
Imports WeltaRia


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class GlassInfo_PB7
        ''' <summary>
        ''' Assigns oWindow first because InitQuestions4, InitQuestions5 and InitDimensions all read
        ''' it and exit immediately when it is Nothing. If the constructor is given Nothing, those
        ''' three methods leave their lookup fields at their defaults and do not throw. The Init
        ''' calls run in a fixed sequence, ending with InitDimensions.
        ''' </summary>
        <JitInPKCachingAttribute()> Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
            InitQuestions4()
            InitQuestions5()
            InitDimensions()
        End Sub

        ''' <summary>
        ''' VB runs these field initializers before the constructor body, so every CFNotSet_ flag in
        ''' this class is already True by the time the Init methods run. Each stays True until some
        ''' other code assigns it.
        ''' </summary>
        Public CFNotSet_IsSubUnitIncludedGrille As Boolean = True
        Public CFNotSet_IsComponentPartsPDLKit As Boolean = True
        Public CFNotSet_IsFieldService As Boolean = True
        Public CFNotSet_IsSubUnitIncludedComponentParts As Boolean = True
        Public CFNotSet_IsCornerSection As Boolean = True
        Public CFNotSet_IsExteriorDoor As Boolean = True
        Public CFNotSet_IsSubUnitIncludedSash As Boolean = True
        Public CFNotSet_IsComponentParts As Boolean = True
        Public CFNotSet_IsVinyl As Boolean = True
        Public CFNotSet_RunNewGlass As Boolean = True
        Public CFNotSet_IsComponentPartKit As Boolean = True
        Public CFNotSet_IsLooseGlass As Boolean = True
        Public CFNotSet_IsLooseGrille As Boolean = True
        Public CFNotSet_IsLooseScreen As Boolean = True
        Public CFNotSet_IsSpringScreenConversionKit As Boolean = True
        Public CFNotSet_IsSlidingDoorTransom As Boolean = True
        Public CFNotSet_IsSlidingDoor As Boolean = True
        Public CFNotSet_TurnedOff As Boolean = True
        Public CFNotSet_IsVistaLuxe As Boolean = True
        Public CFNotSet_IsSubUnitIncludedGlass As Boolean = True
        Public CFNotSet_IsCGIMyQ As Boolean = True
        Public CFNotSet_IsCompleteUnit As Boolean = True
        Public CFNotSet_IsLooseSash As Boolean = True
        Public CFNotSet_IsLooseCombination As Boolean = True
        Public CFNotSet_IsNewKDoorPanels As Boolean = True
        Public CFNotSet_IsStandAloneComponentPartsGlass As Boolean = True
        Public CFNotSet_UnitNotAvailableWithGlass As Boolean = True
        Public CFNotSet_InsulatedGlassUnit As Boolean = True
        Public CFNotSet_IsTripleGlazed As Boolean = True
        Public CFNotSet_IsLooseFrame As Boolean = True
        Public CFNotSet_IsVivante As Boolean = True
        Public CFNotSet_IsForgent As Boolean = True
        Public CFNotSet_Is4500 As Boolean = True
        Public CFNotSet_IsFSCSlidingDoor As Boolean = True
        Public CFNotSet_IsFSCSlidingDoorTransom As Boolean = True

        ''' <summary>
        ''' Resolves the Performance question in three steps. The group is looked up by name on this
        ''' window, then the question inside that group. If the question is still Nothing and the
        ''' window has a parent, the parent's FindQuestion is asked with the same group and question
        ''' names. Last, the backend name of the current answer is copied into QV91. If neither
        ''' lookup yields a question, QV91 keeps its prior value, which is Nothing on a fresh
        ''' instance.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions4()
            ' With no window there is nothing to read, so the group, the question and the answer
            ' all stay at their defaults.
            If oWindow Is Nothing Then Exit Sub
            Group90_Performance = oWindow.QuestionGroups("Performance")
            ' The group lookup result is checked for Nothing before its Questions collection is
            ' used, so a window without this group falls through to the parent search instead of
            ' failing.
            If Group90_Performance IsNot Nothing Then
                Q91_Performance_Performance = Group90_Performance.Questions("Performance")
            End If
            ' The parent is searched only for a question that is still Nothing, so a question
            ' found on this window always wins over one with the same name on the parent. grp is
            ' passed to FindQuestion and is not read afterwards here.
            If oWindow.ParentWindow IsNot Nothing Then
                Dim grp As QuestionGroup = Nothing
                If Q91_Performance_Performance Is Nothing Then oWindow.ParentWindow.FindQuestion("Performance", "Performance", grp, Q91_Performance_Performance)
            End If
            ' The answer is read only after both lookups, so a question that came from the parent
            ' is captured the same way as one from this window.
            If Q91_Performance_Performance IsNot Nothing Then
                QV91_Performance_PerformanceAnswer = Q91_Performance_Performance.CurrentAnswerBackendName
            End If
        End Sub

        ''' <summary>
        ''' Follows the same lookup order as InitQuestions4, but for two questions in the
        ''' Hardware-Accessories group. Each question falls back to the parent on its own. For
        ''' example, Crank Cover and Handle may come from this window while Hardware Color comes
        ''' from the parent.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions5()
            If oWindow Is Nothing Then Exit Sub
            Group130_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")
            If Group130_HardwareAccessories IsNot Nothing Then
                Q131_HardwareAccessories_CrankCoverandHandle = Group130_HardwareAccessories.Questions("Crank Cover and Handle")
                Q132_HardwareAccessories_HardwareColor = Group130_HardwareAccessories.Questions("Hardware Color")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                ' The same grp local is passed to both FindQuestion calls.
                Dim grp As QuestionGroup = Nothing
                If Q131_HardwareAccessories_CrankCoverandHandle Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Crank Cover and Handle", grp, Q131_HardwareAccessories_CrankCoverandHandle)
                If Q132_HardwareAccessories_HardwareColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hardware Color", grp, Q132_HardwareAccessories_HardwareColor)
            End If
            ' Each answer is copied under its own check. If the crank question is missing, the
            ' hardware colour answer is still read.
            If Q131_HardwareAccessories_CrankCoverandHandle IsNot Nothing Then
                QV131_HardwareAccessories_CrankCoverandHandleAnswer = Q131_HardwareAccessories_CrankCoverandHandle.CurrentAnswerBackendName
            End If
            If Q132_HardwareAccessories_HardwareColor IsNot Nothing Then
                QV132_HardwareAccessories_HardwareColorAnswer = Q132_HardwareAccessories_HardwareColor.CurrentAnswerBackendName
            End If
        End Sub

        ''' <summary>
        ''' Looks up one dimension by name on this window. Unlike the question loaders, this method
        ''' has no ParentWindow fallback.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitDimensions()
            If oWindow Is Nothing Then Exit Sub
            ' The D190 field itself is handed to FindDimension, and the check below reads that
            ' field afterwards. The answer is therefore taken only when the call left the field
            ' set.
            oWindow.FindDimension("Modify Stiles and Rails", D190_ModifyStilesandRails)
            If D190_ModifyStilesandRails IsNot Nothing Then
                DV190_ModifyStilesandRailsAnswer = D190_ModifyStilesandRails.CurrentAnswerBackendName
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Holds the glazing-bead and pricing-lookup answers for a window. They are loaded once in the
    ''' constructor from the Unit and Glass groups, using the same search order as the glass info
    ''' class: this window first, then its parent.
    ''' </summary>
    Private Class WoodPanelInfo_PB7
        ''' <summary>
        ''' Stores the window before either loader runs, because both loaders read oWindow and
        ''' return early when it is Nothing.
        ''' </summary>
        <JitInPKCachingAttribute()> Public Sub New(ByVal oWindow As AWindow)
            Me.oWindow = oWindow
            InitQuestions1()
            InitQuestions2()
        End Sub
        Public oWindow As AWindow
        ''' <summary>
        ''' This flag starts True. The CF_IsSubUnitIncludedSash field beside it has no initializer,
        ''' so it starts False.
        ''' </summary>
        Public CFNotSet_IsSubUnitIncludedSash As Boolean = True
        Public CF_IsSubUnitIncludedSash As Boolean
        Public Group84_Unit As QuestionGroup
        Public Q85_Unit_FixedPanelGlazingBead As Question
        ''' <summary>
        ''' Each QV field holds the backend name of the current answer. It is Nothing when the
        ''' question was found neither on the window nor on its parent.
        ''' </summary>
        Public QV85_Unit_FixedPanelGlazingBeadAnswer As String
        Public Q88_Unit_PricingLookup As Question
        Public QV88_Unit_PricingLookupAnswer As String
        Public Group86_Glass As QuestionGroup
        Public Q87_Glass_GlazingBead As Question
        Public QV87_Glass_GlazingBeadAnswer As String

        ''' <summary>
        ''' Loads two questions from the Unit group. For example, if this window's Unit group has
        ''' Pricing Lookup but not Fixed Panel Glazing Bead, Q88 comes from the window and only Q85
        ''' is searched for on the parent. If the parent lacks it too, QV85 stays Nothing.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions1()
            If oWindow Is Nothing Then Exit Sub
            Group84_Unit = oWindow.QuestionGroups("Unit")
            If Group84_Unit IsNot Nothing Then
                Q85_Unit_FixedPanelGlazingBead = Group84_Unit.Questions("Fixed Panel Glazing Bead")
                Q88_Unit_PricingLookup = Group84_Unit.Questions("Pricing Lookup")
            End If
            ' A window with no ParentWindow gets no second chance. Any question missing from its
            ' own Unit group leaves both its Q and QV fields unset.
            If oWindow.ParentWindow IsNot Nothing Then
                Dim grp As QuestionGroup = Nothing
                If Q85_Unit_FixedPanelGlazingBead Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Fixed Panel Glazing Bead", grp, Q85_Unit_FixedPanelGlazingBead)
                If Q88_Unit_PricingLookup Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Pricing Lookup", grp, Q88_Unit_PricingLookup)
            End If
            If Q85_Unit_FixedPanelGlazingBead IsNot Nothing Then
                QV85_Unit_FixedPanelGlazingBeadAnswer = Q85_Unit_FixedPanelGlazingBead.CurrentAnswerBackendName
            End If
            If Q88_Unit_PricingLookup IsNot Nothing Then
                QV88_Unit_PricingLookupAnswer = Q88_Unit_PricingLookup.CurrentAnswerBackendName
            End If
        End Sub

        ''' <summary>
        ''' Counterpart of InitQuestions1 for the single Glazing Bead question in the Glass group.
        ''' It reads only oWindow and none of the fields InitQuestions1 sets, so the two loaders do
        ''' not depend on each other's results.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions2()
            If oWindow Is Nothing Then Exit Sub
            Group86_Glass = oWindow.QuestionGroups("Glass")
            If Group86_Glass IsNot Nothing Then
                Q87_Glass_GlazingBead = Group86_Glass.Questions("Glazing Bead")
            End If
            If oWindow.ParentWindow IsNot Nothing Then
                Dim grp As QuestionGroup = Nothing
                If Q87_Glass_GlazingBead Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", grp, Q87_Glass_GlazingBead)
            End If
            If Q87_Glass_GlazingBead IsNot Nothing Then
                QV87_Glass_GlazingBeadAnswer = Q87_Glass_GlazingBead.CurrentAnswerBackendName
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Keeps a reference to the windowset it is given and does no question lookups when it is
    ''' constructed.
    ''' </summary>
    Private Class WindowSetInfo_PB7

        <JitInPKCachingAttribute()> Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet

        End Sub
        Public windowSet As AWindowset

    End Class

    Partial Private Class WrapInfo_PB8
        ''' <summary>
        ''' The wrapping object that both loaders in this class read from. While it is Nothing,
        ''' InitQuestions1 and InitQuestions2 return immediately and leave every field at its
        ''' default.
        ''' </summary>
        Public oWrap As AVSAWrapping

        ''' <summary>
        ''' Unlike the flags in the window classes, these CFNotSet_ flags have no initializer and so
        ''' start False, as do their CF_ partners.
        ''' </summary>
        Public CFNotSet_IsVinyl As Boolean
        Public CF_IsVinyl As Boolean
        Public CFNotSet_IsCasementBay As Boolean
        Public CF_IsCasementBay As Boolean
        Public CFNotSet_IsStandardSizeBay As Boolean
        Public CF_IsStandardSizeBay As Boolean
        Public CFNotSet_IsComponentParts As Boolean
        Public CF_IsComponentParts As Boolean
        Public CFNotSet_IsCasementBow As Boolean
        Public CF_IsCasementBow As Boolean
        Public CFNotSet_IsStandardSizeBow As Boolean
        Public CF_IsStandardSizeBow As Boolean
        Public CFNotSet_IsDoubleHungBay As Boolean
        Public CF_IsDoubleHungBay As Boolean
        Public CFNotSet_IsSingleHungBay As Boolean
        Public CF_IsSingleHungBay As Boolean
        Public CFNotSet_UseFormulaBasedPricing As Boolean
        Public CF_UseFormulaBasedPricing As Boolean
        Public CFNotSet_IsStandAloneComponentPartsWoodPart As Boolean
        Public CF_IsStandAloneComponentPartsWoodPart As Boolean
        Public CFNotSet_IsSubUnitIncludedComponentParts As Boolean
        Public CF_IsSubUnitIncludedComponentParts As Boolean
        Public CFNotSet_IsComponentPartsExtCasing As Boolean
        Public CF_IsComponentPartsExtCasing As Boolean
        Public CFNotSet_IsCompleteUnit As Boolean
        Public CF_IsCompleteUnit As Boolean
        Public CFNotSet_IsLooseFrame As Boolean
        Public CF_IsLooseFrame As Boolean
        Public CFNotSet_IsBowBay As Boolean
        Public CF_IsBowBay As Boolean
        Public CFNotSet_IsBay As Boolean
        Public CF_IsBay As Boolean
        Public CFNotSet_IsVivante As Boolean
        Public CF_IsVivante As Boolean
        Public CFNotSet_Is4500 As Boolean
        Public CF_Is4500 As Boolean
        Public CFNotSet_IsFSCSlidingDoor As Boolean
        Public CF_IsFSCSlidingDoor As Boolean
        Public CFNotSet_IsFSCSlidingDoorTransom As Boolean
        Public CF_IsFSCSlidingDoorTransom As Boolean
        Public CFNotSet_IsSashKit As Boolean
        Public CF_IsSashKit As Boolean
        Public CFNotSet_IsCGIMyQ As Boolean
        Public CF_IsCGIMyQ As Boolean
        Public CFNotSet_IsSubUnitIncludedFrame As Boolean
        Public CF_IsSubUnitIncludedFrame As Boolean
        Public CFNotSet_IsComponentPartsIntCasing As Boolean
        Public CF_IsComponentPartsIntCasing As Boolean
        Public CFNotSet_IsLatitude As Boolean
        Public CF_IsLatitude As Boolean
        Public CFNotSet_ExtJambPriceRequired As Boolean
        Public CF_ExtJambPriceRequired As Boolean
        Public CFNotSet_IsMultiWideTiltTurn As Boolean
        Public CF_IsMultiWideTiltTurn As Boolean
        Public CFNotSet_IsComponentPartsExtensionJambs As Boolean
        Public CF_IsComponentPartsExtensionJambs As Boolean
        Public CFNotSet_IsForgent As Boolean
        Public CF_IsForgent As Boolean
        Public CFNotSet_TurnedOff As Boolean
        Public CF_TurnedOff As Boolean
        Public CFNotSet_IsWindquest As Boolean
        Public CF_IsWindquest As Boolean
        Public CFNotSet_IsLooseGlass As Boolean
        Public CF_IsLooseGlass As Boolean
        Public CFNotSet_IsMultiSlide As Boolean
        Public CF_IsMultiSlide As Boolean
        Public CFNotSet_RunCollectionPricing As Boolean
        Public CF_RunCollectionPricing As Boolean
        Public CFNotSet_IsVistaLuxeAL As Boolean
        Public CF_IsVistaLuxeAL As Boolean
        ''' <summary>
        ''' Each question has a Q field for the question object and a QV field for its captured
        ''' answer. Both stay Nothing until a loader finds the question in the wrapping's groups.
        ''' </summary>
        Public Group8_CasingJambsTrim As QuestionGroup
        Public Q9_CasingJambsTrim_HeadandSeatBoard As Question
        Public QV9_CasingJambsTrim_HeadandSeatBoardAnswer As String
        Public Q13_CasingJambsTrim_InsulatedPlatform As Question
        Public QV13_CasingJambsTrim_InsulatedPlatformAnswer As String
        Public Q14_CasingJambsTrim_SupportBrackets As Question
        Public QV14_CasingJambsTrim_SupportBracketsAnswer As String
        Public Q15_CasingJambsTrim_CableSupport As Question
        Public QV15_CasingJambsTrim_CableSupportAnswer As String
        Public Q52_CasingJambsTrim_BackBevel As Question
        Public QV52_CasingJambsTrim_BackBevelAnswer As String
        Public Q97_CasingJambsTrim_DoorSillColor As Question
        Public QV97_CasingJambsTrim_DoorSillColorAnswer As String
        Public Q98_CasingJambsTrim_FloorSillColor As Question
        Public QV98_CasingJambsTrim_FloorSillColorAnswer As String
        Public Q99_CasingJambsTrim_DoorSill As Question
        Public QV99_CasingJambsTrim_DoorSillAnswer As String
        Public Q100_CasingJambsTrim_JambDepthFreeNumeric As Question
        ''' <summary>
        ''' Jamb Depth is a free numeric question, so its value is kept as a Single rather than as a
        ''' backend name. The field stays 0 when the question is absent, which reads the same as an
        ''' entered depth of 0.
        ''' </summary>
        Public QV100_CasingJambsTrim_JambDepthFloatValue As Single
        Public Q101_CasingJambsTrim_ReinforcedSill As Question
        Public QV101_CasingJambsTrim_ReinforcedSillAnswer As String
        Public Q202_CasingJambsTrim_BackPrimingofFrame As Question
        Public QV202_CasingJambsTrim_BackPrimingofFrameAnswer As String
        Public Q203_CasingJambsTrim_BackPrimingofCasing As Question
        Public QV203_CasingJambsTrim_BackPrimingofCasingAnswer As String
        Public Q244_CasingJambsTrim_ExteriorCasingAccessories As Question
        Public QV244_CasingJambsTrim_ExteriorCasingAccessoriesAnswer As String
        Public Q248_CasingJambsTrim_KerfJambs As Question
        Public QV248_CasingJambsTrim_KerfJambsAnswer As String
        Public Q249_CasingJambsTrim_WideBlindStop As Question
        Public QV249_CasingJambsTrim_WideBlindStopAnswer As String
        Public Q250_CasingJambsTrim_BackBand As Question
        Public QV250_CasingJambsTrim_BackBandAnswer As String
        Public Q251_CasingJambsTrim_SillNosing As Question
        Public QV251_CasingJambsTrim_SillNosingAnswer As String
        Public Q252_CasingJambsTrim_InteriorCasingAccessories As Question
        Public QV252_CasingJambsTrim_InteriorCasingAccessoriesAnswer As String
        Public Q253_CasingJambsTrim_InstallationMethod As Question
        Public QV253_CasingJambsTrim_InstallationMethodAnswer As String
        Public Q254_CasingJambsTrim_FrameExtension As Question
        Public QV254_CasingJambsTrim_FrameExtensionAnswer As String
        Public Q255_CasingJambsTrim_PrepBrickmouldforJchannel As Question
        Public QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer As String
        Public Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose As Question
        Public QV256_CasingJambsTrim_ShipFactoryMulledMullCoversLooseAnswer As String
        Public Q257_CasingJambsTrim_JambsApplied As Question
        Public QV257_CasingJambsTrim_JambsAppliedAnswer As String
        Public Q259_CasingJambsTrim_JambsExact As Question
        Public QV259_CasingJambsTrim_JambsExactAnswer As String
        Public Q260_CasingJambsTrim_OffsetJambs As Question
        Public QV260_CasingJambsTrim_OffsetJambsAnswer As String
        Public Q263_CasingJambsTrim_DripCap As Question
        Public QV263_CasingJambsTrim_DripCapAnswer As String
        Public Q281_CasingJambsTrim_Standoff As Question
        Public QV281_CasingJambsTrim_StandoffAnswer As String
        Public Q282_CasingJambsTrim_DisplayUnit As Question
        Public QV282_CasingJambsTrim_DisplayUnitAnswer As String
        Public Group265_Miscellaneous As QuestionGroup
        Public Q266_Miscellaneous_Scooter As Question
        Public QV266_Miscellaneous_ScooterAnswer As String
        Public Q269_Miscellaneous_AdditionalMullGroupNotes As Question
        Public QV269_Miscellaneous_AdditionalMullGroupNotesAnswer As String
        Public Q284_Miscellaneous_RequestRushforthisItem As Question
        Public QV284_Miscellaneous_RequestRushforthisItemAnswer As String

        ''' <summary>
        ''' Reads the Casing-Jambs-Trim group from the wrapping only, with no parent search. A
        ''' question missing from the group leaves its Q and QV fields at their defaults. All
        ''' question lookups sit inside the group check. The answer copies below are each guarded by
        ''' their own Nothing test, so a missing group skips every copy instead of throwing.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions1()
            If oWrap Is Nothing Then Exit Sub
            Group8_CasingJambsTrim = oWrap.QuestionGroups("Casing-Jambs-Trim")
            If Group8_CasingJambsTrim IsNot Nothing Then
                Q9_CasingJambsTrim_HeadandSeatBoard = Group8_CasingJambsTrim.Questions("Head and Seat Board")
                Q13_CasingJambsTrim_InsulatedPlatform = Group8_CasingJambsTrim.Questions("Insulated Platform")
                Q14_CasingJambsTrim_SupportBrackets = Group8_CasingJambsTrim.Questions("Support Brackets")
                Q15_CasingJambsTrim_CableSupport = Group8_CasingJambsTrim.Questions("Cable Support")
                Q52_CasingJambsTrim_BackBevel = Group8_CasingJambsTrim.Questions("Back Bevel")
                Q97_CasingJambsTrim_DoorSillColor = Group8_CasingJambsTrim.Questions("Door Sill Color")
                Q98_CasingJambsTrim_FloorSillColor = Group8_CasingJambsTrim.Questions("Floor Sill Color")
                Q99_CasingJambsTrim_DoorSill = Group8_CasingJambsTrim.Questions("Door Sill")
                Q100_CasingJambsTrim_JambDepthFreeNumeric = Group8_CasingJambsTrim.Questions("Jamb Depth")
                Q101_CasingJambsTrim_ReinforcedSill = Group8_CasingJambsTrim.Questions("Reinforced Sill")
                Q202_CasingJambsTrim_BackPrimingofFrame = Group8_CasingJambsTrim.Questions("Back Priming of Frame")
                Q203_CasingJambsTrim_BackPrimingofCasing = Group8_CasingJambsTrim.Questions("Back Priming of Casing")
                Q244_CasingJambsTrim_ExteriorCasingAccessories = Group8_CasingJambsTrim.Questions("Exterior Casing/Accessories")
                Q248_CasingJambsTrim_KerfJambs = Group8_CasingJambsTrim.Questions("Kerf Jambs")
                Q249_CasingJambsTrim_WideBlindStop = Group8_CasingJambsTrim.Questions("Wide Blind Stop")
                Q250_CasingJambsTrim_BackBand = Group8_CasingJambsTrim.Questions("Back Band")
                Q251_CasingJambsTrim_SillNosing = Group8_CasingJambsTrim.Questions("Sill Nosing")
                Q252_CasingJambsTrim_InteriorCasingAccessories = Group8_CasingJambsTrim.Questions("Interior Casing/Accessories")
                Q253_CasingJambsTrim_InstallationMethod = Group8_CasingJambsTrim.Questions("Installation Method")
                Q254_CasingJambsTrim_FrameExtension = Group8_CasingJambsTrim.Questions("Frame Extension")
                Q255_CasingJambsTrim_PrepBrickmouldforJchannel = Group8_CasingJambsTrim.Questions("Prep Brickmould for J-channel")
                Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose = Group8_CasingJambsTrim.Questions("Ship Factory Mulled, Mull Covers Loose")
                Q257_CasingJambsTrim_JambsApplied = Group8_CasingJambsTrim.Questions("Jambs Applied")
                Q259_CasingJambsTrim_JambsExact = Group8_CasingJambsTrim.Questions("Jambs Exact")
                Q260_CasingJambsTrim_OffsetJambs = Group8_CasingJambsTrim.Questions("Offset Jambs")
                Q263_CasingJambsTrim_DripCap = Group8_CasingJambsTrim.Questions("Drip Cap")
                Q281_CasingJambsTrim_Standoff = Group8_CasingJambsTrim.Questions("Standoff")
                Q282_CasingJambsTrim_DisplayUnit = Group8_CasingJambsTrim.Questions("Display Unit")
            End If
            ' Answers are copied one at a time. An absent question skips only its own copy and
            ' leaves the others unaffected.
            If Q9_CasingJambsTrim_HeadandSeatBoard IsNot Nothing Then
                QV9_CasingJambsTrim_HeadandSeatBoardAnswer = Q9_CasingJambsTrim_HeadandSeatBoard.CurrentAnswerBackendName
            End If
            If Q13_CasingJambsTrim_InsulatedPlatform IsNot Nothing Then
                QV13_CasingJambsTrim_InsulatedPlatformAnswer = Q13_CasingJambsTrim_InsulatedPlatform.CurrentAnswerBackendName
            End If
            If Q14_CasingJambsTrim_SupportBrackets IsNot Nothing Then
                QV14_CasingJambsTrim_SupportBracketsAnswer = Q14_CasingJambsTrim_SupportBrackets.CurrentAnswerBackendName
            End If
            If Q15_CasingJambsTrim_CableSupport IsNot Nothing Then
                QV15_CasingJambsTrim_CableSupportAnswer = Q15_CasingJambsTrim_CableSupport.CurrentAnswerBackendName
            End If
            If Q52_CasingJambsTrim_BackBevel IsNot Nothing Then
                QV52_CasingJambsTrim_BackBevelAnswer = Q52_CasingJambsTrim_BackBevel.CurrentAnswerBackendName
            End If
            If Q97_CasingJambsTrim_DoorSillColor IsNot Nothing Then
                QV97_CasingJambsTrim_DoorSillColorAnswer = Q97_CasingJambsTrim_DoorSillColor.CurrentAnswerBackendName
            End If
            If Q98_CasingJambsTrim_FloorSillColor IsNot Nothing Then
                QV98_CasingJambsTrim_FloorSillColorAnswer = Q98_CasingJambsTrim_FloorSillColor.CurrentAnswerBackendName
            End If
            If Q99_CasingJambsTrim_DoorSill IsNot Nothing Then
                QV99_CasingJambsTrim_DoorSillAnswer = Q99_CasingJambsTrim_DoorSill.CurrentAnswerBackendName
            End If
            ' This is the one question in the group read through CurrentFloatValue. Every other
            ' question here uses CurrentAnswerBackendName.
            If Q100_CasingJambsTrim_JambDepthFreeNumeric IsNot Nothing Then
                QV100_CasingJambsTrim_JambDepthFloatValue = Q100_CasingJambsTrim_JambDepthFreeNumeric.CurrentFloatValue
            End If
            If Q101_CasingJambsTrim_ReinforcedSill IsNot Nothing Then
                QV101_CasingJambsTrim_ReinforcedSillAnswer = Q101_CasingJambsTrim_ReinforcedSill.CurrentAnswerBackendName
            End If
            If Q202_CasingJambsTrim_BackPrimingofFrame IsNot Nothing Then
                QV202_CasingJambsTrim_BackPrimingofFrameAnswer = Q202_CasingJambsTrim_BackPrimingofFrame.CurrentAnswerBackendName
            End If
            If Q203_CasingJambsTrim_BackPrimingofCasing IsNot Nothing Then
                QV203_CasingJambsTrim_BackPrimingofCasingAnswer = Q203_CasingJambsTrim_BackPrimingofCasing.CurrentAnswerBackendName
            End If
            If Q244_CasingJambsTrim_ExteriorCasingAccessories IsNot Nothing Then
                QV244_CasingJambsTrim_ExteriorCasingAccessoriesAnswer = Q244_CasingJambsTrim_ExteriorCasingAccessories.CurrentAnswerBackendName
            End If
            If Q248_CasingJambsTrim_KerfJambs IsNot Nothing Then
                QV248_CasingJambsTrim_KerfJambsAnswer = Q248_CasingJambsTrim_KerfJambs.CurrentAnswerBackendName
            End If
            If Q249_CasingJambsTrim_WideBlindStop IsNot Nothing Then
                QV249_CasingJambsTrim_WideBlindStopAnswer = Q249_CasingJambsTrim_WideBlindStop.CurrentAnswerBackendName
            End If
            If Q250_CasingJambsTrim_BackBand IsNot Nothing Then
                QV250_CasingJambsTrim_BackBandAnswer = Q250_CasingJambsTrim_BackBand.CurrentAnswerBackendName
            End If
            If Q251_CasingJambsTrim_SillNosing IsNot Nothing Then
                QV251_CasingJambsTrim_SillNosingAnswer = Q251_CasingJambsTrim_SillNosing.CurrentAnswerBackendName
            End If
            If Q252_CasingJambsTrim_InteriorCasingAccessories IsNot Nothing Then
                QV252_CasingJambsTrim_InteriorCasingAccessoriesAnswer = Q252_CasingJambsTrim_InteriorCasingAccessories.CurrentAnswerBackendName
            End If
            If Q253_CasingJambsTrim_InstallationMethod IsNot Nothing Then
                QV253_CasingJambsTrim_InstallationMethodAnswer = Q253_CasingJambsTrim_InstallationMethod.CurrentAnswerBackendName
            End If
            If Q254_CasingJambsTrim_FrameExtension IsNot Nothing Then
                QV254_CasingJambsTrim_FrameExtensionAnswer = Q254_CasingJambsTrim_FrameExtension.CurrentAnswerBackendName
            End If
            If Q255_CasingJambsTrim_PrepBrickmouldforJchannel IsNot Nothing Then
                QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer = Q255_CasingJambsTrim_PrepBrickmouldforJchannel.CurrentAnswerBackendName
            End If
            If Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose IsNot Nothing Then
                QV256_CasingJambsTrim_ShipFactoryMulledMullCoversLooseAnswer = Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose.CurrentAnswerBackendName
            End If
            If Q257_CasingJambsTrim_JambsApplied IsNot Nothing Then
                QV257_CasingJambsTrim_JambsAppliedAnswer = Q257_CasingJambsTrim_JambsApplied.CurrentAnswerBackendName
            End If
            If Q259_CasingJambsTrim_JambsExact IsNot Nothing Then
                QV259_CasingJambsTrim_JambsExactAnswer = Q259_CasingJambsTrim_JambsExact.CurrentAnswerBackendName
            End If
            If Q260_CasingJambsTrim_OffsetJambs IsNot Nothing Then
                QV260_CasingJambsTrim_OffsetJambsAnswer = Q260_CasingJambsTrim_OffsetJambs.CurrentAnswerBackendName
            End If
            If Q263_CasingJambsTrim_DripCap IsNot Nothing Then
                QV263_CasingJambsTrim_DripCapAnswer = Q263_CasingJambsTrim_DripCap.CurrentAnswerBackendName
            End If
            If Q281_CasingJambsTrim_Standoff IsNot Nothing Then
                QV281_CasingJambsTrim_StandoffAnswer = Q281_CasingJambsTrim_Standoff.CurrentAnswerBackendName
            End If
            If Q282_CasingJambsTrim_DisplayUnit IsNot Nothing Then
                QV282_CasingJambsTrim_DisplayUnitAnswer = Q282_CasingJambsTrim_DisplayUnit.CurrentAnswerBackendName
            End If
        End Sub
        ''' <summary>
        ''' Counterpart of InitQuestions1 for the Miscellaneous group, following the same rules:
        ''' there is no parent fallback, and each answer is captured only when its question was
        ''' found.
        ''' </summary>
        <JitInPKCachingAttribute()> Private Sub InitQuestions2()
            If oWrap Is Nothing Then Exit Sub
            Group265_Miscellaneous = oWrap.QuestionGroups("Miscellaneous")
            If Group265_Miscellaneous IsNot Nothing Then
                Q266_Miscellaneous_Scooter = Group265_Miscellaneous.Questions("Scooter")
                Q269_Miscellaneous_AdditionalMullGroupNotes = Group265_Miscellaneous.Questions("Additional Mull Group Notes")
                Q284_Miscellaneous_RequestRushforthisItem = Group265_Miscellaneous.Questions("Request Rush for this Item")
            End If
            ' The free-text notes and rush-request questions are read through
            ' CurrentAnswerBackendName like the choice questions. Their QV fields therefore hold
            ' whatever that property returns for them.
            If Q266_Miscellaneous_Scooter IsNot Nothing Then
                QV266_Miscellaneous_ScooterAnswer = Q266_Miscellaneous_Scooter.CurrentAnswerBackendName
            End If
            If Q269_Miscellaneous_AdditionalMullGroupNotes IsNot Nothing Then
                QV269_Miscellaneous_AdditionalMullGroupNotesAnswer = Q269_Miscellaneous_AdditionalMullGroupNotes.CurrentAnswerBackendName
            End If
            If Q284_Miscellaneous_RequestRushforthisItem IsNot Nothing Then
                QV284_Miscellaneous_RequestRushforthisItemAnswer = Q284_Miscellaneous_RequestRushforthisItem.CurrentAnswerBackendName
            End If
        End Sub
    End Class
End Class
