' Defines per-object snapshot classes used in pricing, each built from a grille app or a window,
' that copy configuration questions and their current backend answer names into public fields.
' Every constructor first stores its source object, then runs InitOtherFields, then its numbered
' InitQuestions methods in order, and each of those methods exits at once when the source is
' Nothing. For a window, each question is looked up in the window's own named group first, and
' only the ones still missing are requested from the parent window. An answer string is filled
' only when its question was found, so a missing question leaves its answer field at Nothing.
' SlabInfo_PB7 also classifies custom sizing from Call Width and Call Height dimensions found up
' the parent chain, and GlassInfo_PB7 records the grille pattern number found on the window or a
' parent.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary, ZALDETIA.CoreFunctions, ZALDETIA.BusinessObjects, ZALDETIA.PCS, PKDatabase.PK, ZALDETIA.DataServices
Imports ZALDETIA.DataAccessObjects
Imports System.Math
Imports [Interface]
Imports ZALDETIA.Services.CalculationServices
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Classes"


    Partial Private Class GrilleAppInfo_PB7
        ''' <summary>
        ''' Reads three grille questions by display name straight from ga's own Questions
        ''' collection, with no question group and no parent fallback, then copies each found
        ''' question's current backend answer name into the matching QV field.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions1()
            ' With no grille app there is nothing to read, so every question and answer field
            ' keeps whatever value it already had.
            If ga Is Nothing Then Exit Sub
            Q261_ga_BarSize = ga.Questions("Bar Size")
            Q262_ga_SecondBarSize = ga.Questions("Second Bar Size")
            Q276_ga_BarProfileInterior = ga.Questions("Bar Profile - Interior")
            ' Each answer is guarded separately because any of the three lookups can return
            ' Nothing; a missing question leaves its answer field unchanged rather than raising an
            ' error.
            If Q261_ga_BarSize IsNot Nothing Then
                QV261_ga_BarSizeAnswer = Q261_ga_BarSize.CurrentAnswerBackendName
            End If
            If Q262_ga_SecondBarSize IsNot Nothing Then
                QV262_ga_SecondBarSizeAnswer = Q262_ga_SecondBarSize.CurrentAnswerBackendName
            End If
            If Q276_ga_BarProfileInterior IsNot Nothing Then
                QV276_ga_BarProfileInteriorAnswer = Q276_ga_BarProfileInterior.CurrentAnswerBackendName
            End If
        End Sub

        ''' <summary>
        ''' ga must be stored before the init calls because both of them read Me.ga, and
        ''' InitOtherFields runs before the question lookups so that any state it prepares is
        ''' already in place when they run.
        ''' </summary>
        <JitInPKCaching()>
        Public Sub New(ga As AGrilleApp)
            Me.ga = ga
            Me.InitOtherFields()
            Me.InitQuestions1()
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of a slab window for pricing: its series id, a custom sizing code worked out from
    ''' call dimensions, and the Unit, Performance, Hardware-Accessories and Species-Finish-Color
    ''' questions together with their current answers.
    ''' </summary>
    Private Class SlabInfo_PB7
        Public oWindow As AWindow
        Public iSeriesID As Integer
        Public iCustomSizing As Integer
        ''' <summary>
        ''' Every CF_ flag in this class has a CFNotSet_ companion that starts as True while the
        ''' flag itself starts as False; no member of this class writes either field of a pair, so
        ''' both keep these defaults after construction.
        ''' </summary>
        Public CFNotSet_IsSpecialRaisedPanelDoor As Boolean = True
        Public CF_IsSpecialRaisedPanelDoor As Boolean
        Public CFNotSet_IsCustomStileRailDoor As Boolean = True
        Public CF_IsCustomStileRailDoor As Boolean
        Public CFNotSet_IsFoldingDoor As Boolean = True
        Public CF_IsFoldingDoor As Boolean
        Public CFNotSet_IsSubUnitIncludedSash As Boolean = True
        Public CF_IsSubUnitIncludedSash As Boolean
        Public CFNotSet_IsMultiSlide As Boolean = True
        Public CF_IsMultiSlide As Boolean
        Public CFNotSet_IsFoldingWindow As Boolean = True
        Public CF_IsFoldingWindow As Boolean
        Public CFNotSet_IsFoldingWindowPricedAsDoor As Boolean = True
        Public CF_IsFoldingWindowPricedAsDoor As Boolean
        Public CFNotSet_Is4500 As Boolean = True
        Public CF_Is4500 As Boolean
        Public CFNotSet_IsExteriorDoor As Boolean = True
        Public CF_IsExteriorDoor As Boolean
        Public CFNotSet_IsLooseSash As Boolean = True
        Public CF_IsLooseSash As Boolean
        Public CFNotSet_IsVinyl As Boolean = True
        Public CF_IsVinyl As Boolean
        Public CFNotSet_IsVistaLuxe As Boolean = True
        Public CF_IsVistaLuxe As Boolean
        Public CFNotSet_IsCompleteUnit As Boolean = True
        Public CF_IsCompleteUnit As Boolean
        Public CFNotSet_IsCGIMyQ As Boolean = True
        Public CF_IsCGIMyQ As Boolean
        Public CFNotSet_IsSwingingDoorTransom As Boolean = True
        Public CF_IsSwingingDoorTransom As Boolean
        Public CFNotSet_TurnedOff As Boolean = True
        Public CF_TurnedOff As Boolean
        Public CFNotSet_IsCornerSection As Boolean = True
        Public CF_IsCornerSection As Boolean
        Public CFNotSet_IsLiftandSlide As Boolean = True
        Public CF_IsLiftandSlide As Boolean
        Public CFNotSet_NeedStdRadiusAdd As Boolean = True
        Public CF_NeedStdRadiusAdd As Boolean
        Public CFNotSet_IsRemodbyCustomSizeForPricingException As Boolean = True
        Public CF_IsRemodbyCustomSizeForPricingException As Boolean
        Public CFNotSet_IsCustomSizeUnit As Boolean = True
        Public CF_IsCustomSizeUnit As Boolean
        Public CFNotSet_IsRemodSize As Boolean = True
        Public CF_IsRemodSize As Boolean
        Public CFNotSet_IsComponentParts As Boolean = True
        Public CF_IsComponentParts As Boolean
        Public CFNotSet_IsPivotDoor As Boolean = True
        Public CF_IsPivotDoor As Boolean
        Public CFNotSet_IsVistaLuxeAL As Boolean = True
        Public CF_IsVistaLuxeAL As Boolean
        Public CFNotSet_IsRobbi As Boolean = True
        Public CF_IsRobbi As Boolean
        Public CFNotSet_RunCollectionPricing As Boolean = True
        Public CF_RunCollectionPricing As Boolean
        ''' <summary>
        ''' Sets iSeriesID from the window and sets iCustomSizing to 1, 2, 3 or 4, depending on
        ''' whether the call width and call height are treated as custom.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitOtherFields()
            ' Without a window, iSeriesID and iCustomSizing both stay at the Integer default of 0,
            ' a value the mapping below never produces.
            If oWindow Is Nothing Then Exit Sub
            Me.iSeriesID = oWindow.SeriesID
            Dim CustomWidth, CustomHeight As Boolean
            Dim CustomCallWidth As Dimension = Nothing
            Dim CustomCallHeight As Dimension = Nothing
            Dim CallSizeWindow As AWindow = Nothing
            Dim sizingWindow = oWindow
            ' Climbs from this window through its parents and stops at the first window that has a
            ' Call Width dimension, or after the topmost window when none has one. Call Height is
            ' re-read on every pass and is taken only from the window where the climb stops, even
            ' when that window lacks it and an ancestor has it. CallSizeWindow always ends as the
            ' last window visited.
            While CustomCallWidth Is Nothing And Not sizingWindow Is Nothing
                CallSizeWindow = sizingWindow
                CustomCallWidth = sizingWindow.Dimensions("Call Width")
                CustomCallHeight = sizingWindow.Dimensions("Call Height")
                sizingWindow = sizingWindow.ParentWindow
            End While
            ' A missing dimension counts as custom. OrElse short-circuits, so CustomCallSize is
            ' only called with a real Dimension and never receives Nothing.
            CustomWidth = CustomCallWidth Is Nothing OrElse QnAHelpers.CustomCallSize(CallSizeWindow, CustomCallWidth)
            CustomHeight = CustomCallHeight Is Nothing OrElse QnAHelpers.CustomCallSize(CallSizeWindow, CustomCallHeight)
            ' Example: a Call Width is found and CustomCallSize reports it as custom, while no
            ' Call Height is found, so CustomWidth and CustomHeight are both True and the code is
            ' 4. If only the width is custom the code is 2, if only the height it is 3, and if
            ' neither it is 1.
            If CustomWidth And CustomHeight Then
                Me.iCustomSizing = 4
            ElseIf CustomWidth Then
                Me.iCustomSizing = 2
            ElseIf CustomHeight Then
                Me.iCustomSizing = 3
            Else
                Me.iCustomSizing = 1
            End If
        End Sub
        ''' <summary>
        ''' Each Q field holds the Question object that was found, or Nothing, and the QV field next
        ''' to it holds that question's CurrentAnswerBackendName at construction time.
        ''' </summary>
        Public Group4_Unit As QuestionGroup
        Public Q5_Unit_Model As Question
        Public QV5_Unit_ModelAnswer As String
        Public Q6_Unit_SashMaterial As Question
        Public QV6_Unit_SashMaterialAnswer As String
        Public Q7_Unit_PanelStyle As Question
        Public QV7_Unit_PanelStyleAnswer As String
        Public Q31_Unit_SideliteOperation As Question
        Public QV31_Unit_SideliteOperationAnswer As String
        Public Q34_Unit_PricingLookup As Question
        Public QV34_Unit_PricingLookupAnswer As String
        Public Q79_Unit_NominalSize As Question
        Public QV79_Unit_NominalSizeAnswer As String
        Public Q89_Unit_Hinging As Question
        Public QV89_Unit_HingingAnswer As String
        Public Q124_Unit_PanelGroove As Question
        Public QV124_Unit_PanelGrooveAnswer As String
        Public Q127_Unit_RaisedMoulding As Question
        Public QV127_Unit_RaisedMouldingAnswer As String
        Public Q187_Unit_PanelProfile As Question
        Public QV187_Unit_PanelProfileAnswer As String
        ''' <summary>
        ''' Fills the Unit group's ten questions, first from this window's own "Unit" group and
        ''' then, for any still missing, from the parent window, and only after that reads their
        ''' answers.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then Exit Sub
            ' The group lookup covers this window only; when the window has no "Unit" group, all
            ' ten questions stay Nothing until the parent fallback below.
            Group4_Unit = oWindow.QuestionGroups("Unit")
            If Group4_Unit IsNot Nothing Then
                Q5_Unit_Model = Group4_Unit.Questions("Model")
                Q6_Unit_SashMaterial = Group4_Unit.Questions("Sash Material")
                Q7_Unit_PanelStyle = Group4_Unit.Questions("Panel Style")
                Q31_Unit_SideliteOperation = Group4_Unit.Questions("Sidelite Operation")
                Q34_Unit_PricingLookup = Group4_Unit.Questions("Pricing Lookup")
                Q79_Unit_NominalSize = Group4_Unit.Questions("Nominal Size")
                Q89_Unit_Hinging = Group4_Unit.Questions("Hinging")
                Q124_Unit_PanelGroove = Group4_Unit.Questions("Panel Groove")
                Q127_Unit_RaisedMoulding = Group4_Unit.Questions("Raised Moulding")
                Q187_Unit_PanelProfile = Group4_Unit.Questions("Panel Profile")
            End If
            ' Each missing question is requested from the parent window by group and question
            ' name, passing the field itself so the search can fill it. Questions already found on
            ' this window are never replaced. One ParentGroup variable is reused across all the
            ' calls.
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                If Q5_Unit_Model Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Model", ParentGroup, Q5_Unit_Model)
                If Q6_Unit_SashMaterial Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Sash Material", ParentGroup, Q6_Unit_SashMaterial)
                If Q7_Unit_PanelStyle Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Panel Style", ParentGroup, Q7_Unit_PanelStyle)
                If Q31_Unit_SideliteOperation Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Sidelite Operation", ParentGroup, Q31_Unit_SideliteOperation)
                If Q34_Unit_PricingLookup Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Pricing Lookup", ParentGroup, Q34_Unit_PricingLookup)
                If Q79_Unit_NominalSize Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Nominal Size", ParentGroup, Q79_Unit_NominalSize)
                If Q89_Unit_Hinging Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Hinging", ParentGroup, Q89_Unit_Hinging)
                If Q124_Unit_PanelGroove Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Panel Groove", ParentGroup, Q124_Unit_PanelGroove)
                If Q127_Unit_RaisedMoulding Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Raised Moulding", ParentGroup, Q127_Unit_RaisedMoulding)
                If Q187_Unit_PanelProfile Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Panel Profile", ParentGroup, Q187_Unit_PanelProfile)
            End If
            ' Answers are read only after the parent fallback, so questions found through the
            ' parent also produce answer strings; a question found nowhere leaves its answer at
            ' Nothing.
            If Q5_Unit_Model IsNot Nothing Then
                QV5_Unit_ModelAnswer = Q5_Unit_Model.CurrentAnswerBackendName
            End If
            If Q6_Unit_SashMaterial IsNot Nothing Then
                QV6_Unit_SashMaterialAnswer = Q6_Unit_SashMaterial.CurrentAnswerBackendName
            End If
            If Q7_Unit_PanelStyle IsNot Nothing Then
                QV7_Unit_PanelStyleAnswer = Q7_Unit_PanelStyle.CurrentAnswerBackendName
            End If
            If Q31_Unit_SideliteOperation IsNot Nothing Then
                QV31_Unit_SideliteOperationAnswer = Q31_Unit_SideliteOperation.CurrentAnswerBackendName
            End If
            If Q34_Unit_PricingLookup IsNot Nothing Then
                QV34_Unit_PricingLookupAnswer = Q34_Unit_PricingLookup.CurrentAnswerBackendName
            End If
            If Q79_Unit_NominalSize IsNot Nothing Then
                QV79_Unit_NominalSizeAnswer = Q79_Unit_NominalSize.CurrentAnswerBackendName
            End If
            If Q89_Unit_Hinging IsNot Nothing Then
                QV89_Unit_HingingAnswer = Q89_Unit_Hinging.CurrentAnswerBackendName
            End If
            If Q124_Unit_PanelGroove IsNot Nothing Then
                QV124_Unit_PanelGrooveAnswer = Q124_Unit_PanelGroove.CurrentAnswerBackendName
            End If
            If Q127_Unit_RaisedMoulding IsNot Nothing Then
                QV127_Unit_RaisedMouldingAnswer = Q127_Unit_RaisedMoulding.CurrentAnswerBackendName
            End If
            If Q187_Unit_PanelProfile IsNot Nothing Then
                QV187_Unit_PanelProfileAnswer = Q187_Unit_PanelProfile.CurrentAnswerBackendName
            End If
        End Sub
        Public Group94_Performance As QuestionGroup
        Public Q95_Performance_Performance As Question
        Public QV95_Performance_PerformanceAnswer As String
        ''' <summary>
        ''' Same lookup, fallback and answer pattern as InitQuestions1, for the single Performance
        ''' question.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions2()
            If oWindow Is Nothing Then Exit Sub
            Group94_Performance = oWindow.QuestionGroups("Performance")
            If Group94_Performance IsNot Nothing Then
                Q95_Performance_Performance = Group94_Performance.Questions("Performance")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                ' The group and the question are both named "Performance"; both names must match
                ' the configuration's display names exactly.
                If Q95_Performance_Performance Is Nothing Then oWindow.ParentWindow.FindQuestion("Performance", "Performance", ParentGroup, Q95_Performance_Performance)
            End If
            If Q95_Performance_Performance IsNot Nothing Then
                QV95_Performance_PerformanceAnswer = Q95_Performance_Performance.CurrentAnswerBackendName
            End If
        End Sub
        Public Group158_HardwareAccessories As QuestionGroup
        Public Q159_HardwareAccessories_BeveledPanelEdge As Question
        Public QV159_HardwareAccessories_BeveledPanelEdgeAnswer As String
        Public Q164_HardwareAccessories_Mantel As Question
        Public QV164_HardwareAccessories_MantelAnswer As String
        ''' <summary>
        ''' Looks up the beveled panel edge and mantel questions in the "Hardware-Accessories"
        ''' group. The hyphenated group name has to match exactly, or both questions fall through to
        ''' the parent search.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions3()
            If oWindow Is Nothing Then Exit Sub
            Group158_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")
            If Group158_HardwareAccessories IsNot Nothing Then
                Q159_HardwareAccessories_BeveledPanelEdge = Group158_HardwareAccessories.Questions("Beveled Panel Edge")
                Q164_HardwareAccessories_Mantel = Group158_HardwareAccessories.Questions("Mantel")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                If Q159_HardwareAccessories_BeveledPanelEdge Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Beveled Panel Edge", ParentGroup, Q159_HardwareAccessories_BeveledPanelEdge)
                If Q164_HardwareAccessories_Mantel Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mantel", ParentGroup, Q164_HardwareAccessories_Mantel)
            End If
            If Q159_HardwareAccessories_BeveledPanelEdge IsNot Nothing Then
                QV159_HardwareAccessories_BeveledPanelEdgeAnswer = Q159_HardwareAccessories_BeveledPanelEdge.CurrentAnswerBackendName
            End If
            If Q164_HardwareAccessories_Mantel IsNot Nothing Then
                QV164_HardwareAccessories_MantelAnswer = Q164_HardwareAccessories_Mantel.CurrentAnswerBackendName
            End If
        End Sub
        Public Group199_SpeciesFinishColor As QuestionGroup
        Public Q200_SpeciesFinishColor_WireBrushedPanel As Question
        Public QV200_SpeciesFinishColor_WireBrushedPanelAnswer As String
        ''' <summary>
        ''' Looks up the wire brushed panel question in the "Species-Finish-Color" group, with the
        ''' same own-window-then-parent order used by the other InitQuestions methods.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions4()
            If oWindow Is Nothing Then Exit Sub
            Group199_SpeciesFinishColor = oWindow.QuestionGroups("Species-Finish-Color")
            If Group199_SpeciesFinishColor IsNot Nothing Then
                Q200_SpeciesFinishColor_WireBrushedPanel = Group199_SpeciesFinishColor.Questions("Wire Brushed Panel")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                If Q200_SpeciesFinishColor_WireBrushedPanel Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Wire Brushed Panel", ParentGroup, Q200_SpeciesFinishColor_WireBrushedPanel)
            End If
            If Q200_SpeciesFinishColor_WireBrushedPanel IsNot Nothing Then
                QV200_SpeciesFinishColor_WireBrushedPanelAnswer = Q200_SpeciesFinishColor_WireBrushedPanel.CurrentAnswerBackendName
            End If
        End Sub

        ''' <summary>
        ''' oWindow is assigned first because every init method reads it. InitOtherFields then runs,
        ''' followed by the four question groups in numbered order; the question methods depend only
        ''' on oWindow, not on one another.
        ''' </summary>
        <JitInPKCaching()>
        Public Sub New(oWindow As AWindow)
            Me.oWindow = oWindow
            Me.InitOtherFields()
            Me.InitQuestions1()
            Me.InitQuestions2()
            Me.InitQuestions3()
            Me.InitQuestions4()
        End Sub
    End Class

    Partial Private Class GlassInfo_PB7
        ''' <summary>
        ''' Snapshot of a window for glass pricing: its series id, the grille pattern number, and
        ''' the Unit, Internal Use and Glass questions together with their answers.
        ''' </summary>
        Public oWindow As AWindow
        Public iSeriesID As Integer
        Public iGPI As Integer
        ''' <summary>
        ''' Unlike SlabInfo_PB7, these CF_ flags have no CFNotSet_ companions; each simply starts as
        ''' False.
        ''' </summary>
        Public CF_IsSubUnitIncludedGrille As Boolean
        Public CF_IsComponentPartsPDLKit As Boolean
        Public CF_IsFieldService As Boolean
        Public CF_IsSubUnitIncludedComponentParts As Boolean
        Public CF_IsCornerSection As Boolean
        Public CF_IsExteriorDoor As Boolean
        Public CF_IsSubUnitIncludedSash As Boolean
        Public CF_IsComponentParts As Boolean
        Public CF_IsVinyl As Boolean
        Public CF_RunNewGlass As Boolean
        Public CF_IsComponentPartKit As Boolean
        Public CF_IsLooseGlass As Boolean
        Public CF_IsLooseGrille As Boolean
        Public CF_IsLooseScreen As Boolean
        Public CF_IsSpringScreenConversionKit As Boolean
        Public CF_IsSlidingDoorTransom As Boolean
        Public CF_IsSlidingDoor As Boolean
        Public CF_TurnedOff As Boolean
        Public CF_IsVistaLuxe As Boolean
        Public CF_IsSubUnitIncludedGlass As Boolean
        Public CF_IsCGIMyQ As Boolean
        Public CF_IsCompleteUnit As Boolean
        Public CF_IsLooseSash As Boolean
        Public CF_IsLooseCombination As Boolean
        Public CF_IsNewKDoorPanels As Boolean
        Public CF_IsStandAloneComponentPartsGlass As Boolean
        Public CF_UnitNotAvailableWithGlass As Boolean
        Public CF_InsulatedGlassUnit As Boolean
        Public CF_IsTripleGlazed As Boolean
        Public CF_IsLooseFrame As Boolean
        Public CF_IsVivante As Boolean
        Public CF_IsForgent As Boolean
        Public CF_Is4500 As Boolean
        Public CF_IsFSCSlidingDoor As Boolean
        Public CF_IsFSCSlidingDoorTransom As Boolean
        ''' <summary>
        ''' Sets iSeriesID from the window and sets iGPI from the grille pattern found on this
        ''' window or one of its parents.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitOtherFields()
            If oWindow Is Nothing Then Exit Sub
            Me.iSeriesID = oWindow.SeriesID
            ' When neither this window nor any parent has a grille pattern, iGPI keeps its default
            ' of 0.
            Dim Grille As AGrillePattern = oWindow.GetGrillePatternFromThisOrParent
            If Not Grille Is Nothing Then iGPI = Grille.GPI
        End Sub
        Public Group40_Unit As QuestionGroup
        Public Q41_Unit_ComponentPart As Question
        Public QV41_Unit_ComponentPartAnswer As String
        Public Q44_Unit_ReplacementComponentPart As Question
        Public QV44_Unit_ReplacementComponentPartAnswer As String
        Public Q80_Unit_Model As Question
        Public QV80_Unit_ModelAnswer As String
        Public Q83_Unit_PricingLookup As Question
        Public QV83_Unit_PricingLookupAnswer As String
        Public Q185_Unit_FrameType As Question
        Public QV185_Unit_FrameTypeAnswer As String
        Public Q189_Unit_PanelStyle As Question
        Public QV189_Unit_PanelStyleAnswer As String
        ''' <summary>
        ''' Gathers six Unit questions, including the component part and replacement component part.
        ''' It looks in this window's "Unit" group first, then asks the parent for any that are
        ''' still missing, then copies the answers.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then Exit Sub
            Group40_Unit = oWindow.QuestionGroups("Unit")
            If Group40_Unit IsNot Nothing Then
                Q41_Unit_ComponentPart = Group40_Unit.Questions("Component Part")
                Q44_Unit_ReplacementComponentPart = Group40_Unit.Questions("Replacement Component Part")
                Q80_Unit_Model = Group40_Unit.Questions("Model")
                Q83_Unit_PricingLookup = Group40_Unit.Questions("Pricing Lookup")
                Q185_Unit_FrameType = Group40_Unit.Questions("Frame Type")
                Q189_Unit_PanelStyle = Group40_Unit.Questions("Panel Style")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                ' Only questions still missing after the own-group lookup are sent to the parent
                ' search, so a value already found on this window takes precedence over the
                ' parent's.
                If Q41_Unit_ComponentPart Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Component Part", ParentGroup, Q41_Unit_ComponentPart)
                If Q44_Unit_ReplacementComponentPart Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Replacement Component Part", ParentGroup, Q44_Unit_ReplacementComponentPart)
                If Q80_Unit_Model Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Model", ParentGroup, Q80_Unit_Model)
                If Q83_Unit_PricingLookup Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Pricing Lookup", ParentGroup, Q83_Unit_PricingLookup)
                If Q185_Unit_FrameType Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Frame Type", ParentGroup, Q185_Unit_FrameType)
                If Q189_Unit_PanelStyle Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Panel Style", ParentGroup, Q189_Unit_PanelStyle)
            End If
            If Q41_Unit_ComponentPart IsNot Nothing Then
                QV41_Unit_ComponentPartAnswer = Q41_Unit_ComponentPart.CurrentAnswerBackendName
            End If
            If Q44_Unit_ReplacementComponentPart IsNot Nothing Then
                QV44_Unit_ReplacementComponentPartAnswer = Q44_Unit_ReplacementComponentPart.CurrentAnswerBackendName
            End If
            If Q80_Unit_Model IsNot Nothing Then
                QV80_Unit_ModelAnswer = Q80_Unit_Model.CurrentAnswerBackendName
            End If
            If Q83_Unit_PricingLookup IsNot Nothing Then
                QV83_Unit_PricingLookupAnswer = Q83_Unit_PricingLookup.CurrentAnswerBackendName
            End If
            If Q185_Unit_FrameType IsNot Nothing Then
                QV185_Unit_FrameTypeAnswer = Q185_Unit_FrameType.CurrentAnswerBackendName
            End If
            If Q189_Unit_PanelStyle IsNot Nothing Then
                QV189_Unit_PanelStyleAnswer = Q189_Unit_PanelStyle.CurrentAnswerBackendName
            End If
        End Sub
        Public Group42_InternalUse As QuestionGroup
        Public Q43_InternalUse_Chargeable As Question
        Public QV43_InternalUse_ChargeableAnswer As String
        ''' <summary>
        ''' Reads the Chargeable question from the "Internal Use" group, with the same fallback to
        ''' the parent window and the same rule that its answer is filled only when the question
        ''' exists.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions2()
            If oWindow Is Nothing Then Exit Sub
            Group42_InternalUse = oWindow.QuestionGroups("Internal Use")
            If Group42_InternalUse IsNot Nothing Then
                Q43_InternalUse_Chargeable = Group42_InternalUse.Questions("Chargeable")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                If Q43_InternalUse_Chargeable Is Nothing Then oWindow.ParentWindow.FindQuestion("Internal Use", "Chargeable", ParentGroup, Q43_InternalUse_Chargeable)
            End If
            If Q43_InternalUse_Chargeable IsNot Nothing Then
                QV43_InternalUse_ChargeableAnswer = Q43_InternalUse_Chargeable.CurrentAnswerBackendName
            End If
        End Sub
        Public Group81_Glass As QuestionGroup
        Public Q82_Glass_GlazingBead As Question
        Public QV82_Glass_GlazingBeadAnswer As String
        Public Q194_Glass_HighAltitude As Question
        Public QV194_Glass_HighAltitudeAnswer As String
        Public Q195_Glass_LaminateColorGlassTint As Question
        Public QV195_Glass_LaminateColorGlassTintAnswer As String
        Public Q196_Glass_GlassSpacer As Question
        Public QV196_Glass_GlassSpacerAnswer As String
        Public Q277_Glass_Glass As Question
        Public QV277_Glass_GlassAnswer As String
        ''' <summary>
        ''' Gathers five Glass questions. The question "Glass" lives in a group that is also named
        ''' "Glass", so both names appear in the lookups below.
        ''' </summary>
        <JitInPKCaching()>
        Private Sub InitQuestions3()
            If oWindow Is Nothing Then Exit Sub
            Group81_Glass = oWindow.QuestionGroups("Glass")
            If Group81_Glass IsNot Nothing Then
                Q82_Glass_GlazingBead = Group81_Glass.Questions("Glazing Bead")
                Q194_Glass_HighAltitude = Group81_Glass.Questions("High Altitude")
                ' This display name contains " / " with spaces on both sides, and any difference
                ' in spacing or characters makes the lookup return Nothing.
                Q195_Glass_LaminateColorGlassTint = Group81_Glass.Questions("Laminate Color / Glass Tint")
                Q196_Glass_GlassSpacer = Group81_Glass.Questions("Glass Spacer")
                Q277_Glass_Glass = Group81_Glass.Questions("Glass")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim ParentGroup As QuestionGroup = Nothing
                If Q82_Glass_GlazingBead Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", ParentGroup, Q82_Glass_GlazingBead)
                If Q194_Glass_HighAltitude Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "High Altitude", ParentGroup, Q194_Glass_HighAltitude)
                If Q195_Glass_LaminateColorGlassTint Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Laminate Color / Glass Tint", ParentGroup, Q195_Glass_LaminateColorGlassTint)
                If Q196_Glass_GlassSpacer Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass Spacer", ParentGroup, Q196_Glass_GlassSpacer)
                If Q277_Glass_Glass Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass", ParentGroup, Q277_Glass_Glass)
            End If
            If Q82_Glass_GlazingBead IsNot Nothing Then
                QV82_Glass_GlazingBeadAnswer = Q82_Glass_GlazingBead.CurrentAnswerBackendName
            End If
            If Q194_Glass_HighAltitude IsNot Nothing Then
                QV194_Glass_HighAltitudeAnswer = Q194_Glass_HighAltitude.CurrentAnswerBackendName
            End If
            If Q195_Glass_LaminateColorGlassTint IsNot Nothing Then
                QV195_Glass_LaminateColorGlassTintAnswer = Q195_Glass_LaminateColorGlassTint.CurrentAnswerBackendName
            End If
            If Q196_Glass_GlassSpacer IsNot Nothing Then
                QV196_Glass_GlassSpacerAnswer = Q196_Glass_GlassSpacer.CurrentAnswerBackendName
            End If
            If Q277_Glass_Glass IsNot Nothing Then
                QV277_Glass_GlassAnswer = Q277_Glass_Glass.CurrentAnswerBackendName
            End If
        End Sub
        ''' <summary>
        ''' Declared with the same Q/QV pairing as the groups above, but no method in this file
        ''' assigns these fields, so they hold Nothing after construction.
        ''' </summary>
        Public Group90_Performance As QuestionGroup
        Public Q91_Performance_Performance As Question
        Public QV91_Performance_PerformanceAnswer As String
        Public Group130_HardwareAccessories As QuestionGroup
        Public Q131_HardwareAccessories_CrankCoverandHandle As Question
        Public QV131_HardwareAccessories_CrankCoverandHandleAnswer As String
        Public Q132_HardwareAccessories_HardwareColor As Question
        Public QV132_HardwareAccessories_HardwareColorAnswer As String
        ''' <summary>
        ''' A Dimension field paired with a string answer field, following the same
        ''' object-and-answer convention that the question fields use.
        ''' </summary>
        Public D190_ModifyStilesandRails As Dimension
        Public DV190_ModifyStilesandRailsAnswer As String
    End Class

#End Region

End Class
